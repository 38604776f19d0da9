Imports System.Windows.Forms
Imports Xunit
Imports aufenthalt5

' Runs on the MariaDB of db/setup.sh. It begins behind MainInit's atom and licence checks: what
' MainInit sets, then the program's own Start_els5db and ConnectAsQuadalin; the rows it needs are
' its own (devices and StammNr 77101-77199).
Public Class AufenthaltTests

    Shared Sub New()
        AppDir = IO.Path.GetDirectoryName(GetType(aufenthaltF).Assembly.Location) & "/"
        ELS5_IniFile = AppDir & "els5.ini"
        AppTitle = "AUFENTHALT"
        Assert.True(LoadTextFile(AppDir & "els5-aufenthalt.lg", "UK", MAX_SZ))
        AppTitle = lg(1)
        AufenthaltLogFile = AppDir & lg(36)
        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"
        Assert.True(Start_els5db())
        Assert.True(ConnectAsQuadalin())
    End Sub

    Private Shared Sub Exec(ByVal sql As String)
        Dim done As Boolean
        Assert.True(SQL_ExecSqlStatement(sql, IGNORE_NOTHING, done, True))
    End Sub

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim t = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Sub Raise(ByVal f As Form, ByVal name As String, ByVal key As Keys)
        f.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub PersonsAtTheChosenDevicesShowAndF10WritesTheirList()
        Exec("delete from quadalin.Aufenthalt where StammNr between 77101 and 77199")
        Exec("delete from quadalin.Devices where DeviceNr between 77101 and 77199")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, LeserNr, Beschreibung, status) values " &
             "(77101, '11', '1', 'Test gate', 1), (77102, '12', '2', 'Test door', 1), (77103, '13', '3', 'Test lift', 1)")
        Exec("insert into quadalin.Aufenthalt (StammNr, Datum, DeviceNr, DV_Beschreibung, Name_Vorname) values " &
             "(77101, now(), 77101, 'Test gate', 'Gast, Gabi'), (77102, now() - interval 1 day, 77102, 'Test door', 'Tor, Theo'), " &
             "(77103, now(), 77103, 'Test lift', 'Lift, Lea')")
        SaveSetting(AppTitle, "Settings", "DeviceList", "")
        IO.File.Delete(AufenthaltLogFile)

        ' a Notepad on the PATH, ahead of stubs/notepad's, records the file it is asked to open
        Dim bin = IO.Path.Combine(IO.Path.GetTempPath(), "aufenthalt-editor")
        IO.Directory.CreateDirectory(bin)
        IO.File.WriteAllText(IO.Path.Combine(bin, "NOTEPAD.EXE"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & bin & "/opened""" & vbLf)
        Shell("chmod +x " & IO.Path.Combine(bin, "NOTEPAD.EXE"), AppWinStyle.Hide, True)
        IO.File.Delete(IO.Path.Combine(bin, "opened"))
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))

        Dim f As New aufenthaltF
        f.Show()
        Pump(1000)
        Dim devices = f.lst(0)
        For i = 0 To devices.Items.Count - 1
            Dim nr = Microsoft.VisualBasic.Compatibility.VB6.GetItemData(devices, i)
            If nr = 77101 Or nr = 77102 Then devices.SetSelected(i, True)
        Next
        Pump(1000)
        Dim shown As New List(Of String)
        For Each o In f.lst(1).Items
            shown.Add(o.ToString())
        Next
        ' several devices: each line names its device; the newest first
        Assert.Equal(2, shown.Count)
        Assert.EndsWith("Gast, Gabi (Test gate)", shown(0))
        Assert.EndsWith("Tor, Theo (Test door)", shown(1))
        Assert.Equal("1", f.lbl(3).Text)
        Assert.Equal("2", f.lbl(5).Text)

        Raise(f, "OnKeyDown", Keys.F10)
        Raise(f, "OnKeyUp", Keys.F10)
        Dim text = IO.File.ReadAllText(AufenthaltLogFile)
        Assert.Contains("77101 - Test gate", text)
        Assert.Contains(shown(1), text)
        Assert.DoesNotContain("Lift, Lea", text)
        Pump(1000)
        Assert.Equal(AufenthaltLogFile, IO.File.ReadAllText(IO.Path.Combine(bin, "opened")).Trim())
        f.Dispose()
    End Sub

End Class
