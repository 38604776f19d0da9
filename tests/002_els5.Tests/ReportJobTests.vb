Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' els5's forms and modules are shared state: its tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' els5's journal, time evaluation, Excel export and database backup as a user runs them from the
' main window: els5 started and logged in as admin (db/setup.sh), with the rights a licensed admin
' login gives (no licence row is made). Dialogs are answered as a user would; message boxes OK/Yes.
' Number range of these tests: StammNr and EreignisInfoNr 97401-97402.
<Collection("els5")>
Public Class ReportJobTests

    Private Shared BackupDir As String = Path.Combine(Path.GetTempPath(), "els5-reportjobs-backup")
    Private Shared Started As Boolean

    Private Shared Function Field(o As Object, name As String, Optional t As Type = Nothing) As Object
        Return If(t, o.GetType()).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase).GetValue(o)
    End Function

    ' The backup's save dialog gets the backup folder; the journal search keeps all users and
    ' dates and picks the action "other changes"; message boxes are confirmed.
    Private Shared Sub Answer(sender As Object, e As EventArgs)
        Dim dlg As FileDialog = els5.My.MyProject.Forms.els5F.cDlg1Save
        If CType(Field(dlg, "form", GetType(FileDialog)), Form).Visible Then
            CType(Field(dlg, "fileNameComboBox", GetType(FileDialog)), ComboBox).Text = Path.Combine(BackupDir, "quadalin.db")
            CType(Field(dlg, "openSaveButton", GetType(FileDialog)), Button).PerformClick()
        End If
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible Then Continue For
            If TypeOf f Is els5.search1F Then
                CType(f, els5.search1F).cbAktion.SelectedIndex = 4
                CType(f, els5.search1F).cmdOk.PerformClick()
            ElseIf f.GetType().Name.Contains("MessageBox") Then
                f.DialogResult = BoxAnswer(f)
            End If
        Next
    End Sub

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        Assert.Equal("ELS5", els5.ELS_5.AppTitle)
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName()
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.kennwort = "els5admin"
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Runs a menu command with the dialogs answered.
    Private Shared Sub Run(item As ToolStripItem)
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, AddressOf Answer
            timer.Start()
            item.PerformClick()
            Dim t As Date = Now.AddSeconds(3)
            Do While Now < t
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        End Using
    End Sub

    ' File > database backup: the backup tool (its stand-in beside els5.exe) writes the database
    ' into the chosen folder; els5 copies its ini files there and journals the backup.
    Private Shared BackupDone As Boolean
    Private Shared Sub RunBackup()
        StartEls5()
        If BackupDone Then Return
        BackupDone = True
        If Directory.Exists(BackupDir) Then Directory.Delete(BackupDir, True)
        Directory.CreateDirectory(BackupDir)
        Run(els5.My.MyProject.Forms.els5F.mFile_DbBackup)
    End Sub

    <Fact>
    Public Sub Backup_WritesTheDatabaseAndTheIniFilesIntoTheChosenFolder()
        RunBackup()
        Dim dump = Path.Combine(BackupDir, "quadalin.db")
        Assert.True(File.Exists(dump))
        Assert.Contains("CREATE TABLE `journal`", File.ReadAllText(dump))
        Assert.True(File.Exists(Path.Combine(BackupDir, "els5.ini")))
    End Sub

    <Fact>
    Public Sub Journal_SearchFindsTheEntryTheBackupWrote()
        RunBackup()
        Run(els5.My.MyProject.Forms.els5F.mJournal_Anzeigen)
        Dim lv = els5.My.MyProject.Forms.journalF.lvJournal
        Try
            Assert.NotEqual(0, lv.ListItems.Count)
            ' Newest entry last: the backup of this run, by ADMIN, naming the folder.
            Dim last = lv.ListItems(lv.ListItems.Count - 1)
            Assert.Contains(BackupDir.TrimEnd("/"c), last.SubItems(1).Text)
            Assert.Equal("ADMIN", last.SubItems(2).Text)
            ' Only "other changes" are listed.
            Assert.Equal(CInt(Sql("select count(*) from journal where SQL_Aktion='O'")), lv.ListItems.Count)
        Finally
            els5.My.MyProject.Forms.journalF.Unload()
        End Try
    End Sub

    ' Two persons book in and out today; the time evaluation for all persons over today gives
    ' each one's time, and its Excel export writes a workbook whose cells hold those rows.
    <Fact>
    Public Sub TimeEvaluation_TwoPersonsOverADay_GivesTheirTimes_AndTheExcelExportWritesThem()
        StartEls5()
        Dim d = Today.ToString("yyyy-MM-dd")
        Sql("delete from ereignisse where StammNr in (97401,97402); delete from ereignis_infos where EreignisInfoNr in (97401,97402);" &
            "delete from stamms where StammNr in (97401,97402);" &
            "insert into stamms (StammNr,StammTyp,KartenNr,Name,Vorname,ZE_Buchung_Ok) values (97401,'00','97401','Zeit','Anna',1),(97402,'00','97402','Zeit','Bernd',1);" &
            "insert into ereignis_infos (EreignisInfoNr,StammNr,EreignisInfo) values (97401,97401,'Zeit, Anna'),(97402,97402,'Zeit, Bernd');" &
            $"insert into ereignisse (EreignisDatum,StammNr,EreignisInfoNr,ZE_Buchung) values ('{d} 08:00:00',97401,97401,1),('{d} 12:30:00',97401,97401,2)," &
            $"('{d} 09:15:00',97402,97402,1),('{d} 17:00:00',97402,97402,2);")
        Dim books = Directory.GetFiles(".", "Book*.xml")
        Array.ForEach(books, AddressOf File.Delete)
        Run(els5.My.MyProject.Forms.els5F.mZeitausw_Anzeigen)
        Dim f = els5.My.MyProject.Forms.zeitauswF
        Try
            f.cbTag1.ListIndex = Today.Day - 1
            f.cbTag2.ListIndex = 0
            f.cmdAll.PerformClick()
            Dim rows = f.lvZA.ListItems.Cast(Of ListViewItem).ToList()
            Dim anna = rows.Single(Function(r) r.Text.Contains("Zeit, Anna"))
            Dim bernd = rows.Single(Function(r) r.Text.Contains("Zeit, Bernd"))
            Assert.Equal("04:30", anna.SubItems(7).Text)
            Assert.Equal("07:45", bernd.SubItems(7).Text)

            Assert.True(f.cmdExcel.Enabled)
            f.cmdExcel.PerformClick()
            Dim book = Directory.GetFiles(".", "Book*.xml").Single()
            Dim cells = XDocument.Load(book).Descendants().Where(Function(x) x.Name.LocalName = "Data").Select(Function(x) x.Value).ToList()
            Assert.Contains(cells, Function(c) c.Contains("Zeit, Anna"))
            Assert.Contains(cells, Function(c) c.Contains("Zeit, Bernd"))
            Assert.Contains("04:30", cells)
            Assert.Contains("07:45", cells)
        Finally
            f.Unload()
        End Try
    End Sub

End Class
