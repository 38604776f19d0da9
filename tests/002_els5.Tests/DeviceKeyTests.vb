Imports System.Windows.Forms
Imports Xunit

' Device jobs of els5's main window at devices with keys of their own, against the device stand-in:
' an online PRO lock (type 47, device 95947, DX_S0 4: reached over UDP) whose record holds its key
' as els5 stores it (DX_C1, encrypted with the ELS2 key), the lock holding the plain key; a lock
' (type 11, device 95911) behind its NetManager's address; a USB reader (type 24, device 95924);
' numbers 95900-95999 are this file's own.
<Collection("els5")>
Public Class DeviceKeyTests

    Private Const LockKey As String = "00112233445566778899AABBCCDDEEFF"
    Private Shared Port As Integer
    Private Shared Started As Boolean

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("Q")
        Port = devices.NetManager.Start({"0", "47:00959547:" & LockKey, "11:00959511", "24:00959524"})
        Environment.SetEnvironmentVariable("ELS5_USB_HID", "127.0.0.1:" & Port)
        Dim aes As New AES128
        Sql("delete from Devices where DeviceNr between 95900 and 95999;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, DX_S0, DX_C1) values " &
            "(95947, '47', '00959547', '127.0.0.1', " & Port & ", 'Lock 95947', 0, 1, 100, repeat('1', 16), repeat('1', 256), 4, '" & aes.Encrypt4_32(LockKey, aes.ELS2Key) & "')," &
            "(95911, '11', '00959511', '127.0.0.1', " & Port & ", 'Door 95911', 0, 1, 100, repeat('1', 16), repeat('1', 256), null, null);" &
            "update Devices set DX_C3='C000959500' where DeviceNr=95911;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status) values (95924, '24', '00959524', 'Reader 95924', 0, 1);")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Device > Write data and Read events at the PRO lock with its stored key: every frame gets
    ' through (the version lands in DX_S3, the event shown at the lock in Ereignisse).
    <Fact>
    Public Sub WriteDataAndReadEvents_AtAProLockWithItsKey()
        StartEls5()
        Sql("update Devices set DX_S3=0, DX_T2=null where DeviceNr=95947; delete from Ereignisse where DeviceNr=95947;")
        devices.NetManager.Find(&H47, &H959547UI).Present(2, &H959555UI)
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("progselF", Sub(f) Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick()),
                   Sub() els5.DEVICE1.Execute_Progdev("95947", "47", "<Lock 95947>"))
        WithDialog("none", Sub(f) Return, Sub() els5.DEVICE1.Read_Events("95947"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("30 00959555", Sql("select concat(DX_S3, ' ', (select TransponderSNr from Ereignisse where DeviceNr=95947)) from Devices where DeviceNr=95947;"))
    End Sub

    ' Edit > address mode (directconnectF) on a lock on no line behind its NetManager (DX_C3): the
    ' dialog shows the lock's address and reads its events over IP into quadalin.Ereignisse.
    <Fact>
    Public Sub DirectConnect_ReadsTheEventsOverIP()
        StartEls5()
        Dim m = els5.My.MyProject.Forms.els5F
        Sql("delete from Ereignisse where DeviceNr=95911;")
        devices.NetManager.Find(&H11, &H959511UI).Present(1, &H959556UI)
        els5.LINE1.MultiLine = True
        Dim shown As String = ""
        Try
            m.mConfig_Device.PerformClick()
            m.mView_Refresh.PerformClick()      ' the device list brought up to date
            WaitFor(Function() m.lv2.ListItems("D-11-95911") IsNot Nothing)
            m.lv2.SelectedItems.Clear()
            m.lv2.ListItems("D-11-95911").Selected = True : m.lv2.ListItems("D-11-95911").Focused = True
            m.lv2.DoClick(True)
            m.mEdit_HheldMode.PerformClick()
            Dim d = els5.My.MyProject.Forms.directconnectF
            WaitFor(Function() d.Visible)
            shown = d.lblIP(1).Text & ":" & d.lblPort(1).Text
            WithDialog("-", Nothing, Sub() d.cmdAction(3).PerformClick())
            d.cmdEsc.PerformClick()
            WaitFor(Function() m.Visible)
        Finally
            els5.LINE1.MultiLine = False
        End Try
        Assert.Equal("127.0.0.1:" & Port, shown)
        Assert.Equal("00959556", Sql("select TransponderSNr from Ereignisse where DeviceNr=95911;"))
    End Sub

    ' deviceF's terminal button (cmdConfigTTyp2 on the tab Other, which the licence's database
    ' online option shows) on USB reader nr's record, once the record has shown a tick long and is
    ' not busy loading, as a user couples the reader (RFSTICK1.Handle_USB_DeviceAuthentication for
    ' types 24/63); then Esc, and the main window's loop unloads the record (its UnloadTimer).
    Friend Shared Sub PressTerminalButton(nr As Integer)
        Dim seen As New HashSet(Of Form)
        els5.ELS_5.ELSDB_ONLINE1 = True
        Try
            WithDialog("-", Nothing,
                       Sub()
                           Using t As New Timer With {.Interval = 300}
                               AddHandler t.Tick, Sub()
                                                      Dim d = Application.OpenForms.OfType(Of els5.deviceF).FirstOrDefault(Function(f) f.Visible)
                                                      If d Is Nothing OrElse d.Cursor IsNot Cursors.Default OrElse seen.Add(d) Then Return
                                                      t.Stop()
                                                      Post(d, Sub()
                                                                        d.TabX.SelectedTab = d._TabX_Other
                                                                        d.cmdConfigTTyp2.PerformClick()
                                                                        d.cmdEsc.PerformClick()
                                                                    End Sub)
                                                  End Sub
                               t.Start()
                               els5.DEVICE1.Edit_Device(nr)
                           End Using
                       End Sub)
            WaitFor(Function() Not els5.ELS_5.deviceF_loaded)
        Finally
            els5.ELS_5.ELSDB_ONLINE1 = False
        End Try
    End Sub

    ' The USB reader's authentication (deviceF's terminal button) through DOMHID: the alive
    ' request B2* over USB gives the reader's CPU id and public key, from which els5 stores the
    ' reader's key (DX_C1: CPU id and shared key).
    <Fact>
    Public Sub UsbReaderAuthentication_StoresItsKey()
        StartEls5()
        Sql("update Devices set DX_C1=null where DeviceNr=95924;")
        PressTerminalButton(95924)
        Assert.Equal("88 000000000000000000959524", Sql("select concat(length(DX_C1), ' ', left(DX_C1, 24)) from Devices where DeviceNr=95924;"))
    End Sub

End Class
