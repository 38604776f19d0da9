Imports System.Windows.Forms
Imports Xunit
Imports tmprecht5

' Runs on the MariaDB of db/setup.sh. It begins behind MainInit's atom and licence checks: what
' MainInit sets, then the program's own Start_els5db and ConnectAsQuadalin; the rows it needs are
' its own (StammNr, DeviceNr, UserNr 77101-77199). Message boxes are answered Yes/OK and kept.
Public Class TempRechteTests

    Private Shared ReadOnly Messages As New List(Of String)
    Private Shared WithEvents Answer As New Timer With {.Interval = 100}

    Shared Sub New()
        AppDir = IO.Path.GetDirectoryName(GetType(temprechteF).Assembly.Location) & "/"
        ELS5_IniFile = AppDir & "els5.ini"
        AppTitle = "TempRechte"
        Assert.True(LoadTextFile(AppDir & "els5-temprechte.lg", "UK", MAX_SZ))
        AppTitle = "ELS5 " & lg(14)
        TBL_LESER = lg(84) : TBL_ZUTRITTSRECHT = lg(85) : TBL_TEMPRECHT = lg(86)
        TBL_ONLINE_CMD = lg(87) : TBL_GRUPPENZUORDNUNG = lg(111)
        bediener = "TMPRECHT"
        Assert.True(Start_els5db())
        Assert.True(ConnectAsQuadalin())
        For Each t In {"Device_TempRechte", "Device_Rechte", "OnlineCmd"}
            Exec("delete from quadalin." & t & " where DeviceNr between 77101 and 77199")
        Next
        For Each t In {"Stamms where StammNr", "Devices where DeviceNr", "Zeitzonen where ZeitzonenNr", "Users where UserNr"}
            Exec("delete from quadalin." & t & " between 77101 and 77199")
        Next
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr in (71, 72)")
        Exec("delete from quadalin.Stamm_Typen where StammTyp='00'")
        Exec("insert into quadalin.Users (UserNr, user_name, Zugriffsrechte, MandantNr) values (77101, 'TMPRECHT', '" & New String("O"c, 60) & "', 0)")
        Exec("insert into quadalin.Stamm_Typen (StammTyp, Beschreibung, Feld1) values ('00', 'Persons', 'Dept')")
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, MandantNr) values (77101, '00', '01', '00077101', '7101', 'Temp', 'Tina', 0, 0)")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, Beschreibung, LineNr, Status, MandantNr) values (77101, '11', '00077101', '7101', 'Door 77101', 7, 1, 0)")
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung) values (71, 'Office hours')")
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung) values (72, 'Always')")
        ' the person's right at the door before any temporary one
        Exec("insert into quadalin.Device_Rechte (StammNr, DeviceNr, ZeitzonenNr) values (77101, 77101, 71)")
        Answer.Start()
    End Sub

    ' Answers each open message box Yes (or OK) and keeps its text.
    Private Shared Sub Answer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name.Contains("MessageBox") Then
                Messages.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & " " & TextOf(f))
                f.DialogResult = DialogResult.Yes
                f.Close()
            End If
        Next
    End Sub

    Private Shared Function TextOf(ByVal f As Form) As String
        For Each fi In f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If fi.FieldType Is GetType(String) Then TextOf &= CStr(fi.GetValue(f)) & " "
        Next
    End Function

    Private Shared Sub Exec(ByVal sql As String)
        Dim done As Boolean
        Assert.True(SQL_ExecSqlStatement(sql, IGNORE_NOTHING, done, True), sql)
    End Sub

    Private Shared Function Value(ByVal table As String, ByVal field As String, ByVal where As String) As String
        Dim err As Boolean
        Value = Get_Field("quadalin." & table, field, where, err)
        Assert.False(err)
    End Function

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim t = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' rechtselF as cmdNew opens it: person type 00, the lists filled when it is activated
    Private Shared Function NewRights() As rechtselF
        Dim f = Global.tmprecht5.My.MyProject.Forms.rechtselF
        f.Set_StammTyp(0, "Persons")
        f.Tag = "cancel"
        f.Show()
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        Pump(300)
        For Each lv In {f.lvStamms, f.lvDevices, f.lvZeitzonen}
            For Each it As ListViewItem In lv.ListItems
                it.Selected = it.Name.EndsWith("-77101") OrElse it.Name = "ZZNR-72"
            Next
        Next
        Return f
    End Function

    Private Shared Sub Period(ByVal f As rechtselF, ByVal von As Date, ByVal bis As Date)
        f.txtDatumVon.Text = von.ToString("dd.MM.yyyy") : f.txtZeitVon.Text = von.ToString("HH:mm")
        f.txtDatumBis.Text = bis.ToString("dd.MM.yyyy") : f.txtZeitBis.Text = bis.ToString("HH:mm")
    End Sub

    <Fact>
    Public Sub ATemporaryRightIsInsertedListedAndItsDeleteRestoresThePreviousRight()
        Dim main = Global.tmprecht5.My.MyProject.Forms.temprechteF
        main.Show()
        Pump(500)
        Assert.Empty(Messages)

        Dim f = NewRights()
        Period(f, Today.AddDays(1).AddHours(8), Today.AddDays(2).AddHours(17))
        f.cmdOk.PerformClick()
        Pump(300)
        Assert.True(CStr(f.Tag) = "ok", String.Join("|", Messages) & " " & f.lvStamms.SelectCount & f.lvDevices.SelectCount & f.lvZeitzonen.SelectCount & f.cmdOk.Enabled)
        Assert.Equal("71", Value("Device_TempRechte", "ZeitzonenNrZuvor", "where StammNr=77101 and DeviceNr=77101 and ZeitzonenNr=72"))

        main.cmdRefresh.PerformClick()
        Pump(800)
        Dim row = main.lvTempRechte.ListItems.Cast(Of ListViewItem).Single(Function(it) it.Text.StartsWith("Temp"))
        Assert.Contains("Door 77101", row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))

        ' the line service has activated it: the door holds the temporary time zone now
        Exec("update quadalin.Device_TempRechte set gu_von_aktivieren=0 where DeviceNr=77101")
        Exec("update quadalin.Device_Rechte set ZeitzonenNr=72 where DeviceNr=77101")
        main.cmdRefresh.PerformClick()
        Pump(800)
        main.lvTempRechte.UnSelectAll()
        main.lvTempRechte.ListItems.Cast(Of ListViewItem).Single(Function(it) it.Text.StartsWith("Temp")).Selected = True
        main.cmdDelete.PerformClick()
        Pump(800)
        Assert.True(Value("Device_TempRechte", "count(*)", "where DeviceNr=77101") = "0", String.Join("|", Messages))
        Assert.Equal("71", Value("Device_Rechte", "ZeitzonenNr", "where StammNr=77101 and DeviceNr=77101"))
        Assert.Equal("ZU", Value("OnlineCmd", "Kommando", "where DeviceNr=77101 and StammNr=77101 and LineNr=7"))
        Assert.DoesNotContain(main.lvTempRechte.ListItems.Cast(Of ListViewItem), Function(it) it.Text.StartsWith("Temp"))
    End Sub

    <Fact>
    Public Sub APeriodThatEndsBeforeItStartsIsRefused()
        Dim f = NewRights()
        Messages.Clear()
        Period(f, Today.AddDays(3).AddHours(8), Today.AddDays(2).AddHours(17))
        f.cmdOk.PerformClick()
        Pump(300)
        Assert.Equal("cancel", CStr(f.Tag))
        Assert.Contains(Messages, Function(m) m.Contains(" lies before the start "))
        Assert.Equal("0", Value("Device_TempRechte", "count(*)", "where DeviceNr=77101 and Gueltig_von > now() + interval 2 day"))
        f.Close()
    End Sub

    ' A user without update rights (Check_User leaves StammTypUpdateAllOk False) finds Delete
    ' disabled in the list's context menu too, so the selected entry stays.
    <Fact>
    Public Sub WithoutUpdateRightsTheContextMenuDeletesNothing()
        Dim main = Global.tmprecht5.My.MyProject.Forms.temprechteF
        main.Show()
        Pump(500)
        Dim rights = StammTypUpdateAllOk
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, MandantNr) values (77102, '00', '01', '00077102', '7102', 'Kept', 'Karl', 0, 0)")
        Exec("insert into quadalin.Device_TempRechte (StammNr, DeviceNr, ZeitzonenNrZuvor, ZeitzonenNr, Gueltig_von, Gueltig_bis, gu_von_aktivieren, gu_bis_deaktivieren) values (77102, 77101, 0, 72, now() + interval 1 day, now() + interval 2 day, 1, 1)")
        Try
            main.cmdRefresh.PerformClick()
            Pump(800)
            main.lvTempRechte.UnSelectAll()
            main.lvTempRechte.ListItems.Cast(Of ListViewItem).Single(Function(it) it.Text.StartsWith("Kept")).Selected = True
            StammTypUpdateAllOk = False
            main.cmStrip.Show(main.lvTempRechte, 10, 10)
            main.mEdit_Delete.PerformClick()
            main.cmStrip.Close()
            Pump(800)
            Assert.Equal("1", Value("Device_TempRechte", "count(*)", "where StammNr=77102"))
        Finally
            StammTypUpdateAllOk = rights
            Exec("delete from quadalin.Device_TempRechte where StammNr=77102")
            Exec("delete from quadalin.Stamms where StammNr=77102")
        End Try
    End Sub

End Class
