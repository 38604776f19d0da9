Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports els5alarm

' Runs on the MariaDB of db/setup.sh. It begins behind MainInit's atom and licence checks
' (Check_Online2 and Check_TcpIpOnAlarm_IniFile): what MainInit sets, then the program's own
' Start_els5db, ConnectAsQuadalin and Initialize_SendDevice. Its rows are its own: device 93001,
' an earlier event of it, event 42; the bookings are those db/schema.sql ships.
Public Class AlarmTests

    Private Shared ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)
    Private Shared ReadOnly View As alarmviewF

    Shared Sub New()
        Dim exeDir As String = IO.Path.GetDirectoryName(GetType(alarmviewF).Assembly.Location) & "/"
        AppDir = IO.Path.Combine(IO.Path.GetTempPath(), "els5alarm-" & Process.GetCurrentProcess().Id) & "/"
        IO.Directory.CreateDirectory(AppDir)
        ELS5_IniFile = exeDir & "els5.ini"
        AppTitle = "ELSALARM"
        Assert.True(LOAD_LG.LoadTextFile(exeDir & "els5-alarm.lg", "UK", MAX_SZ))
        xLG_PG = LG_UK
        AppTitle = "ELS5 " & lg(52)
        LogAlarmData = True
        Listener.Start()
        Alarm_IniFile = AppDir & "els5-alarm.ini"
        IO.File.WriteAllText(Alarm_IniFile, "[TCP_IP_ON_ALARM]" & vbLf & "SendDevice=93001" & vbLf & "SendWhat=ER" & vbLf &
            "RemoteHost=127.0.0.1" & vbLf & "RemotePort=" & CType(Listener.LocalEndpoint, IPEndPoint).Port & vbLf &
            "IncludeDateTime=1" & vbLf & "IncludeDeviceID=1" & vbLf & "IncludeEventNr=1" & vbLf &
            "FieldSeparator=;" & vbLf & "EndMessageWith=13,10" & vbLf)
        Initialize_SendDevice()
        Assert.True(Start_els5db())
        Assert.True(ConnectAsQuadalin())
        Exec("delete from quadalin.Ereignisse where DeviceNr = 93001")
        ' The view's first pass (Load) lists what is stored as history and starts after its last
        ' number; on an empty table it would take the test's first alarm as history too.
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, EreignisLogNr, DeviceNr) values (now(), '2024-05-06 07:00:00', 0, 0, 93001)")
        Exec("delete from quadalin.Devices where DeviceNr = 93001")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, LeserNr, Beschreibung, LineNr, DX_C4) values (93001, '11', '1', 'Door 93001', 1, '2A')")
        Exec("delete from quadalin.Ereignis_Nummern where EreignisNr = 42")
        Exec("insert into quadalin.Ereignis_Nummern (EreignisNr, Beschreibung_1, Beschreibung_2, EreignisLogNr, LetzteAenderung_am) values (42, 'Sabotage', 'Tamper alarm', 2, now(*))")
        View = Global.els5alarm.My.MyProject.Forms.alarmviewF
        View.Show()
        Pump(500)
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

    ' One poll as Timer1 runs it every 10 s
    Private Shared Sub Poll()
        GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(View.Timer1, {EventArgs.Empty})
        Pump(300)
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Function NewAlarm() As Integer
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, EreignisLogNr, DeviceNr, DeviceTyp, LeserNr, DeviceDesc, KartenNr) " &
             "values (now(), '2024-05-06 07:08:09', 42, 2, 93001, '11', '1', 'Door 93001', '4711')")
        Return CInt(Get_Field("quadalin.Ereignisse", "max(LfdNr)", "where DeviceNr = 93001", False))
    End Function

    <Fact>
    Public Sub AnAlarmEventShowsAfterOnePollIsForwardedAndIsAcknowledged()
        Dim nr As Integer = NewAlarm()
        Dim accept = Listener.AcceptTcpClientAsync()
        Poll()
        Assert.Equal(1, View.lvAlarms.ListItems.Count)
        Dim it = View.lvAlarms.ListItems(0)
        Assert.Equal(CStr(nr), it.SubItems(5).Text)
        Assert.Equal("Tamper alarm", it.SubItems(3).Text)
        Assert.Equal("Ok", it.SubItems(6).Text)
        Assert.Contains("Tamper alarm", View.ReadAlarmFile(nr, "AlarmText"))

        ' the line the code writes: date;device;event;text CR LF
        Assert.True(accept.Wait(5000))
        Using c = accept.Result, r As New IO.StreamReader(c.GetStream(), Text.Encoding.Default)
            Assert.Equal("2024-05-06 07:08;93001;042;Tamper alarm" & vbCrLf, r.ReadToEnd())
        End Using

        it.Selected = True
        View.GetType().GetMethod("lvAlarmsDblClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(View, {False})
        Assert.Equal(0, View.lvAlarms.ListItems.Count)
        Assert.NotEqual("", View.ReadAlarmFile(nr, "AckDateTime"))
        Dim last = View.lvEvents.ListItems(View.lvEvents.ListItems.Count - 1)
        Assert.Equal(CStr(nr), last.SubItems(5).Text)
    End Sub

    <Fact>
    Public Sub ANoteOnAnAcknowledgedAlarmIsSavedAndShownAgain()
        Dim nr As Integer = NewAlarm()
        Dim accept = Listener.AcceptTcpClientAsync()
        Poll()
        accept.Result.Close()
        View.lvAlarms.ListItems(0).Selected = True
        View.GetType().GetMethod("lvAlarmsDblClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(View, {False})
        View.lvEvents.ListItems(View.lvEvents.ListItems.Count - 1).Selected = True

        Dim f As New alarmtextF
        f.Show()
        Pump(200)
        Assert.Equal(CStr(nr), f._lblAlarm_5.Text)
        f.txtText.Text = "Guard sent" & vbCrLf & "door closed"
        f.cmdOk.PerformClick()
        Assert.Equal(DialogResult.OK, f.DialogResult)
        f.Dispose()
        Assert.Equal("Guard sent{CrLf}door closed", View.ReadAlarmFile(nr, "XxxText"))
        Assert.NotEqual("", View.ReadAlarmFile(nr, "XxxDateTime"))

        f = New alarmtextF
        f.Show()
        Pump(200)
        Assert.Equal("Guard sent" & vbCrLf & "door closed", f.txtText.Text)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub AnOutputOfTheMkcIoNetModuleIsSwitchedAndStaysSwitched()
        Dim port As Integer = FreePort()
        devices.NetManager.Start({"0", "IONET:" & port})
        SendDeviceMKC.RemoteHost = "127.0.0.1"
        SendDeviceMKC.RemotePort = port
        Dim msg As String = ""
        Assert.True(Set_D_OUT_MKC_IONet(1, True, msg))
        Assert.Equal(6, D_OUT_cnt)
        Assert.Equal(1, D_OUT_data(1).IO_Value)
        ' a new connection reads the module's outputs back
        Assert.True(Set_D_OUT_MKC_IONet(3, True, msg))
        Assert.Equal(1, D_OUT_data(1).IO_Value)
        Assert.True(Set_D_OUT_MKC_IONet(1, False, msg))
        Assert.Equal(0, D_OUT_data(1).IO_Value)
        Assert.Equal(1, D_OUT_data(3).IO_Value)
        ' an output the module lacks
        Assert.False(Set_D_OUT_MKC_IONet(6, True, msg))
        Assert.Equal("<D-OUT: 6 not available>", msg)
    End Sub

    <Fact>
    Public Sub AnMkcIoNetModuleWhoseRepliesComeInTwoSegmentsIsSwitched()
        Dim port As Integer = FreePort()
        devices.IONet.Start({"IONET:" & port})
        ' between the program and the module: each piece the module sends goes on in two segments
        Dim relay As New TcpListener(IPAddress.Loopback, 0)
        relay.Start()
        Dim t As New Threading.Thread(Sub()
                                          Dim c As TcpClient = relay.AcceptTcpClient()
                                          Dim m As New TcpClient("127.0.0.1", port)
                                          c.NoDelay = True
                                          c.GetStream().CopyToAsync(m.GetStream())
                                          Dim b(1023) As Byte, n As Integer = m.GetStream().Read(b, 0, b.Length)
                                          Do While n > 0
                                              c.GetStream().Write(b, 0, n \ 2)
                                              Threading.Thread.Sleep(150)
                                              c.GetStream().Write(b, n \ 2, n - n \ 2)
                                              n = m.GetStream().Read(b, 0, b.Length)
                                          Loop
                                      End Sub) With {.IsBackground = True}
        t.Start()
        SendDeviceMKC.RemoteHost = "127.0.0.1"
        SendDeviceMKC.RemotePort = CType(relay.LocalEndpoint, IPEndPoint).Port
        Dim msg As String = ""
        Assert.True(Set_D_OUT_MKC_IONet(2, True, msg), msg)
        Assert.Equal(1, D_OUT_data(2).IO_Value)
        relay.Stop()
    End Sub

    <Fact>
    Public Sub TheLoginBeforeTheEventSetupChecksTheUserAndLeavesThePollRunning()
        Dim f As New loginF
        f.Show()
        f.txtUserName.Text = "admin"
        f.txtPassword.Text = "els5admin"
        f.cmdOk.PerformClick()
        Assert.True(LoginOk)
        Assert.Equal("ADMIN", bediener)
        Assert.False(UserConnected)
        Assert.NotEqual("", Get_Field("quadalin.Devices", "DX_C4", "where DeviceNr = 93001", False))
        f.Dispose()
    End Sub

    ' A device of type 42 keeps its kind in Device_OtherData (LeserIdx 300): the event setup lists
    ' it with that kind's icon, 14 for a 47.
    <Fact>
    Public Sub TheEventSetupShowsADeviceOfType42WithTheIconOfItsKind()
        Exec("delete from quadalin.Device_OtherData where DeviceNr = 93042")
        Exec("delete from quadalin.Devices where DeviceNr = 93042")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, LeserNr, Beschreibung, LineNr) values (93042, '42', '1', 'Actor 93042', 1)")
        Exec("insert into quadalin.Device_OtherData (DeviceNr, LeserIdx, DeviceTyp) values (93042, 300, '47')")
        Dim f As New eventzuoF
        Try
            f.Show()
            Pump(200)
            Assert.Equal(14, f.lvDevices.ListItems("DX-42-93042").ImageIndex)
        Finally
            f.Dispose()
            Exec("delete from quadalin.Device_OtherData where DeviceNr = 93042")
            Exec("delete from quadalin.Devices where DeviceNr = 93042")
        End Try
    End Sub

End Class
