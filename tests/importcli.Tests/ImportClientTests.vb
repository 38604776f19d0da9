Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

' The three import clients as els5 runs them: els5 started and logged in as admin (db/setup.sh),
' its File > Import items shown for the client DLLs beside it, an item clicked (Run_ELS_Client:
' CreateObject, SetELS5AppObject(New ClientFunctions50)), then the client's own open and import
' on an ANSI CSV file. Message boxes are answered OK/Yes and their texts kept; the person type
' and column mapping dialogs are answered as a user would.
Public Class ImportClientTests

    Private Shared ReadOnly Messages As New List(Of String)
    Private Shared Mapping As Integer() ' Name, Vorname, KartenNr, PersNr, Funktion, Abteilung, Trs-SNr

    Private Shared Function Sql(text As String) As String
        Dim p As New ProcessStartInfo("mariadb", "-N quadalin") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using pr = Process.Start(p)
            pr.StandardInput.Write(text)
            pr.StandardInput.Close()
            Dim out = pr.StandardOutput.ReadToEnd()
            pr.WaitForExit()
            Return out.Trim()
        End Using
    End Function

    ' A control of a form (WithEvents: the field behind the property).
    Private Shared Function Field(o As Object, name As String) As Object
        Return o.GetType().GetField("_" & name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase).GetValue(o)
    End Function

    Private Shared Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible Then Continue For
            Select Case f.GetType().Name
                Case "selectF" ' the first person type, preselected
                    CType(Field(f, "cmdOK"), Button).PerformClick()
                Case "fieldzuoF"
                    Dim cbs = {"cbName", "cbVorname", "cbKartenNr", "cbPersNum", "cbFunktion", "cbAbteilung", "cbTrsSNr"}
                    For i = 0 To 6
                        CallByName(Field(f, cbs(i)), "ListIndex", CallType.Let, Mapping(i))
                    Next
                    CType(Field(f, "cmdOk"), Button).PerformClick()
                Case Else
                    If f.GetType().Name.Contains("MessageBox") Then
                        Messages.Add(String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))))
                        f.DialogResult = If(f.Controls.Cast(Of Control).Any(Function(c) c.Text.Contains("Yes") OrElse c.Text.Contains("Ja")), DialogResult.Yes, DialogResult.OK)
                    End If
            End Select
        Next
    End Sub

    ' els5 from its start to the main window, once: MainInit (els5.ini, els5.lg, database), the
    ' login's connection as admin; the rights and licence options a licensed admin login gives
    ' (no licence row is made); then els5F.
    Private Shared Started As Boolean
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        Assert.True(els5.ELS5_FCT.MainInit(""))
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName()
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.ELS_VERSION = True ' what a licence for ELS devices sets
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Clicks els5's File > Import item n and runs the client's open and import on the file.
    Private Shared Function RunImport(n As Integer, csv As String) As Form
        Messages.Clear()
        Dim f = Path.Combine(Path.GetTempPath(), "importcli" & n & ".csv")
        File.WriteAllText(f, csv.Replace(vbLf, vbCrLf), Encoding.GetEncoding(1252))
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, AddressOf Answer
            timer.Start()
            StartEls5()
            Dim el = els5.My.MyProject.Forms.els5F
            Dim item = CType(Field(el, "mFile_Import_DLLClient" & n), ToolStripMenuItem)
            Assert.True(item.Available)
            item.PerformClick()
            Dim client = Application.OpenForms.Cast(Of Form).SingleOrDefault(Function(x) x.GetType().Name = "clientF" AndAlso x.GetType().Namespace = "importCli55" & n)
            Assert.True(client IsNot Nothing, String.Join(" | ", Messages))
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Assert.True(CBool(client.GetType().GetMethod("ReadCsvFile", flags).Invoke(client, {f})))
            client.GetType().GetMethod("cmdImp_Click", flags).Invoke(client, {Field(client, "cmdImp"), EventArgs.Empty})
            client.Close()
            Return client
        End Using
    End Function

    <Fact>
    Public Sub TransponderCsv_CreatesAPersonARow()
        Sql("delete from Stamms where TransponderSNr in ('1A2B3C4D', '1A2B3C4E');")
        RunImport(1, "T.-Serien-Nr.;T.-Typ;Nummer;Crypto-Modus;Typbeschreibung;Einsatzort/Kommission;Händler" & vbLf &
                     "1A2B3C4D;00;1001;1;Hitag-2;Halle 1;Muster" & vbLf &
                     "1A2B3C4E;0C;1002;1;Hitag-S;Halle 1;Muster" & vbLf)
        Assert.Equal("1001 00" & vbLf & "1002 0C", Sql("select KartenNr, TransponderTyp from Stamms where TransponderSNr in ('1A2B3C4D', '1A2B3C4E') order by KartenNr;").Replace(vbTab, " "))
        ' The journal's "old -> new" text shows the missing old number as blanks.
        Assert.EndsWith(":   -> 1001", Sql("select Vorgang from journal where Vorgang like '%-> 1001' order by LfdNr desc limit 1;"))
    End Sub

    <Fact>
    Public Sub DeviceCsv_CreatesADeviceARow()
        Sql("delete from Devices where DeviceSerienNr in ('00C01234', '00C01235');")
        RunImport(2, "G.-Serien-Nr.;G.-Typ;Körper-Nr.;A-Länge;I-Länge;Bauart;Einsatzort/Kommission;Händler;Version" & vbLf &
                     "00C01234;11;GTE-30;30;35;Knaufzylinder;Tür 1;Muster;1.0" & vbLf &
                     "00C01235;11;GTE-35;35;30;Knaufzylinder;Tür 2;Muster;1.0" & vbLf)
        Assert.Equal("11 00C01234" & vbLf & "11 00C01235", Sql("select DeviceTyp, DeviceSerienNr from Devices where DeviceSerienNr in ('00C01234', '00C01235') order by DeviceSerienNr;").Replace(vbTab, " "))
        Assert.EndsWith(":   -> 30;35;30", Sql("select Vorgang from journal where Vorgang like '%-> 30;35;30' order by LfdNr desc limit 1;"))
    End Sub

    <Fact>
    Public Sub PersonCsv_FillsTheMappedFields()
        Sql("delete from Stamms where Name in ('Kessler', 'Lindner');")
        Mapping = {2, 3, 0, 1, 0, 4, 0}
        RunImport(3, "PersNr;Nachname;Vorname;Abteilung" & vbLf &
                     "P-901;Kessler;Jörg;Einkauf" & vbLf &
                     "P-902;Lindner;Anna;Verkauf" & vbLf)
        Assert.Equal("Kessler Jörg P-901 Einkauf" & vbLf & "Lindner Anna P-902 Verkauf", Sql("select Name, Vorname, Feld1, Feld3 from Stamms where Name in ('Kessler', 'Lindner') order by Name;").Replace(vbTab, " "))
    End Sub

    ' A card number given to a new person is journaled as "old -> new", the missing old number
    ' as blanks.
    <Fact>
    Public Sub PersonCsvWithCardNumber_JournalsTheCardNumber()
        Sql("delete from Stamms where Name = 'Hoffmann' or KartenNr = '90417';")
        Mapping = {2, 3, 4, 1, 0, 0, 0}
        RunImport(3, "PersNr;Nachname;Vorname;KartenNr" & vbLf &
                     "P-903;Hoffmann;Eva;90417" & vbLf)
        Assert.Equal("90417", Sql("select KartenNr from Stamms where Name = 'Hoffmann';"))
        Assert.EndsWith(":   -> 90417", Sql("select Vorgang from journal where Vorgang like '%-> 90417' order by LfdNr desc limit 1;"))
    End Sub

    ' A row without its last column is reported with its line number and skipped (OK); the
    ' other rows are imported.
    <Fact>
    Public Sub RowWithAMissingColumn_IsReportedAndSkipped()
        Sql("delete from Stamms where TransponderSNr in ('2A2B3C4D', '2A2B3C4E', '2A2B3C4F');")
        RunImport(1, "T.-Serien-Nr.;T.-Typ;Nummer;Crypto-Modus;Typbeschreibung;Einsatzort/Kommission;Händler" & vbLf &
                     "2A2B3C4D;00;2001;1;Hitag-2;Halle 1;Muster" & vbLf &
                     "2A2B3C4E;00;2002;1;Hitag-2;Halle 1" & vbLf &
                     "2A2B3C4F;00;2003;1;Hitag-2;Halle 1;Muster" & vbLf)
        Assert.Contains(Messages, Function(m) m.Contains(importCli551.USINGX.using1I(importCli551.LOAD_LG.lg(7), 3)))
        Assert.Equal("2A2B3C4D 2A2B3C4F", Sql("select TransponderSNr from Stamms where TransponderSNr like '2A2B3C4_' order by 1;").Replace(vbLf, " "))
    End Sub

    ' The same row answered with Cancel while the file is opened through the client's file
    ' dialog: loading stops there, and the import of the rows read so far stays disabled.
    <Fact>
    Public Sub LoadingCancelledAtABadRow_LeavesTheImportDisabled()
        Dim f = Path.Combine(Path.GetTempPath(), "importcli-cancel.csv")
        File.WriteAllText(f, ("T.-Serien-Nr.;T.-Typ;Nummer;Crypto-Modus;Typbeschreibung;Einsatzort/Kommission;Händler" & vbLf &
                             "3A2B3C4D;00;3001;1;Hitag-2;Halle 1;Muster" & vbLf &
                             "3A2B3C4E;00;3002;1;Hitag-2;Halle 1" & vbLf).Replace(vbLf, vbCrLf), Encoding.GetEncoding(1252))
        StartEls5()
        CType(Field(els5.My.MyProject.Forms.els5F, "mFile_Import_DLLClient1"), ToolStripMenuItem).PerformClick()
        Dim client = Application.OpenForms.Cast(Of Form).Single(Function(x) x.GetType().FullName = "importCli551.clientF")
        Dim dlg = Field(client, "dlgOpenCSV")
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim open = CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dlg), Button)
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       If open.Visible Then
                                           CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dlg), ComboBox).Text = f
                                           open.PerformClick()
                                       End If
                                       For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                           m.DialogResult = DialogResult.Cancel
                                       Next
                                   End Sub
            timer.Start()
            CType(Field(client, "cmdOpenCSV"), Button).PerformClick()
        End Using
        Assert.Equal(1, CInt(CallByName(Field(client, "lv1"), "Count", CallType.Get)))
        Assert.False(CType(Field(client, "cmdImp"), Button).Enabled)
        client.Close()
    End Sub

End Class
