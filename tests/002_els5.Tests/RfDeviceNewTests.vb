Imports System.Windows.Forms
Imports Xunit

' Config > devices, Edit > New of a radio device with the device number query over the RF stick
' (geraetenrF, behind the licence: what a licensed admin login sets): the device's broadcast
' reaches the stick stand-in, its type and serial number fill the dialog, its production data come
' over the air; the new device shows in the list and the database (serials 0097xxxx are this
' file's own; New takes the next free device number).
<Collection("els5")>
Public Class RfDeviceNewTests

    Private Shared Port As Integer

    Private Shared Function Main() As els5.els5F
        If Port = 0 Then
            LoginAsAdmin("Z")
            els5.ELS_5.XXX_PRO_DEVICES = True
            Port = devices.NetManager.Start({"0", "47:00970047", "58:00970058"})
            Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & Port)
            els5.My.MyProject.Forms.els5F.Show()
            Application.DoEvents()
        End If
        Return els5.My.MyProject.Forms.els5F
    End Function

    Private Shared Function Stored(typ As String, snr As String) As String
        Return Sql("select Beschreibung from Devices where DeviceTyp='" & typ & "' and DeviceSerienNr='" & snr & "';")
    End Function

    ' Edit > New of type typ: selectF picks it; once the wait dialog (wait) listens, the stick
    ' sends (send, so that the stand-in knows where it is) and the device broadcasts packet once;
    ' geraetenrF's OK once the production data are read, deviceF's OK with a name.
    Private Shared Sub NewByBroadcast(typ As String, snr As String, wait As String, send As Action, packet As Byte())
        Dim m = Main()
        Sql("delete from Devices where DeviceSerienNr='" & snr & "';")
        m.mConfig_Device.PerformClick()
        Application.DoEvents()
        Dim heard As New HashSet(Of Form), info = "", shown = ""
        DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
            {"selectF", Sub(f)
                            Dim s = CType(f, els5.selectF)
                            For Each it As ListViewItem In s.lvSelect.Items
                                it.Selected = it.Name = "gtyp-" & typ
                            Next
                            s.cmdOK.PerformClick()
                        End Sub},
            {wait, Sub(f)
                       ' (its receive has begun when its progress timer runs)
                       Dim t = If(TypeOf f Is els5.waitbroadcast2F, CType(f, els5.waitbroadcast2F).Timer1, CType(f, els5.waitbroadcast4F).Timer1)
                       If Not t.Enabled OrElse Not heard.Add(f) Then Return
                       send()
                       Threading.Thread.Sleep(200)
                       devices.RadioLink.Broadcast(packet, &HFFFF)
                   End Sub},
            {"geraetenrF", Sub(f)
                               Dim g = CType(f, els5.geraetenrF)
                               ' (before its Shown clears them, the data are the last device's)
                               If els5.DEVICE1.DOMProddata._14_AIK = "" OrElse g.txtDeviceSNr.Text = "" Then Return
                               shown = g.txtDeviceSNr.Text : info = g.lblInfo.Text
                               g.cmdOK.PerformClick()
                           End Sub},
            {"deviceF", Sub(f)
                            Dim d = CType(f, els5.deviceF)
                            d.txtEdit(1).Text = "Door " & snr
                            d.cmdOk.PerformClick()
                        End Sub}},
            Sub()
                m.mEdit_EditMode_New.PerformClick()
                WaitFor(Function() Stored(typ, snr) <> "")
            End Sub)
        Assert.Equal(snr, shown)
        Assert.Contains("26123", info)
        Assert.Equal("Door " & snr, Stored(typ, snr))
        Assert.Contains(m.lv2.Items.Cast(Of ListViewItem), Function(i) i.Text = "Door " & snr)
    End Sub

    ' A PRO lock (47): STKCOM_4's query over the DalraDex stick (waitbroadcast4F); the production
    ' data (U6, R6) with the PRO service key.
    <Fact>
    Public Sub NewProLock_TakesTheSerialFromItsBroadcast()
        NewByBroadcast("47", "00970047", "waitbroadcast4F", Sub()
                                                              Dim res As UInteger
                                                              els5.STKCOM_4.dalradex.SendRawPacket({&H10, 4}, 2, res, False)
                                                          End Sub, devices.RadioLink.ProBroadcast(&H47, &H970047UI))
        ' As after a start: R6/U6 left the service key in dalvobex's key buffer, which els5's TCP
        ' path to a PRO lock without a key of its own does not reload, and the stick the new lock's sync word.
        els5.DOMCOM1.dalvobex.PRO_SetAESKeyBuf32(New String("0"c, 32))
        els5.STKCOM_4.DestSyncWord = &HD391
    End Sub

    ' A cylinder (58): RFSTICK1's query over the STKCom2 stick (waitbroadcast2F); the production
    ' data (Q*) through domcom5e over the air.
    <Fact>
    Public Sub NewCylinder_TakesTheSerialFromItsBroadcast()
        NewByBroadcast("58", "00970058", "waitbroadcast2F", Sub()
                                                              Dim res As UInteger
                                                              els5.RFSTICK1.stkcom2.SendRawPacket({&H10, 4}, 2, res, False)
                                                          End Sub, RfStickTests.DevicePacket("58", "00970058"))
    End Sub

    ' DomCom > Set port (comportF): the handheld port chosen (COM5, /dev/ttyS4, a pty here) is kept
    ' in els5.ini, which the next start reads (Read_ComPorts, as MainInit runs it); the device
    ' record's port hint (deviceF's txtEdit(14), an inactive lock 97001) opens it on that port.
    <Fact>
    Public Sub SetPort_IsKeptForTheNextStart()
        Dim m = Main()
        Dim ini = els5.ELS_5.ELS5_Inifile, kept = els5.ELS_5.SearchIniString(ini, "Settings", "Handheld_ComPort", "")
        Sql("delete from Devices where DeviceNr=97001;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values (97001, '11', '00970001', 'Door 97001', 0, 0, 100, repeat('1', 16), repeat('1', 256));")
        Dim offered = False, checkedAgain = -1
        Using New PtyPair("/dev/ttyS4", "/tmp/rfnew-ttyS4")
            els5.DOMCOM1.xxCOM(1) = 0
            DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
                {"comportF", Sub(f)
                                 Dim c = CType(f, els5.comportF)
                                 offered = c.optCom1(4).Enabled
                                 c.optCom1(4).Checked = True
                                 c.cmdOk.PerformClick()
                             End Sub}}, AddressOf m.mDomCom_SetPort.PerformClick)
            Assert.True(offered)
            Assert.Equal("5", els5.ELS_5.SearchIniString(ini, "Settings", "Handheld_ComPort", ""))
            els5.DOMCOM1.xxCOM(1) = 0
            els5.ELS5_FCT.Read_ComPorts()
            Assert.Equal(5, els5.DOMCOM1.xxCOM(1))
            els5.ELS_5.SelectedKey = "ge11_97001"
            DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
                {"deviceF", Sub(f)
                                Dim d = CType(f, els5.deviceF)
                                If checkedAgain = -1 Then checkedAgain = -2 : d.txtEdit(14).Focus() Else d.cmdEsc.PerformClick()
                            End Sub},
                {"comportF", Sub(f)
                                 Dim c = CType(f, els5.comportF)
                                 checkedAgain = Enumerable.Range(0, 8).FirstOrDefault(Function(i) c.optCom1(i).Checked)
                                 c.cmdEsc.PerformClick()
                             End Sub}}, Sub() DeviceProperties())
        End Using
        els5.ELS_5.WriteIniString(ini, "Settings", "Handheld_ComPort", kept)
        Assert.Equal(4, checkedAgain)
    End Sub

    ' Device > Properties > IP configuration (conf_ipF) of a lock behind a NetManager (97002) that
    ' the search does not find (BroadcastIP points where none answers): the module data are entered
    ' by hand (netmdataF); a serial too short for the 14 characters is refused and the run ends,
    ' the whole one is taken, and the login goes to the module at the device's address.
    <Fact>
    Public Sub IpConfig_TakesTheModuleDataEnteredByHand()
        Main()
        Dim ini = els5.ELS_5.ELS5_Inifile, bip = els5.ELS_5.SearchIniString(ini, "Settings", "BroadcastIP", "")
        els5.ELS_5.WriteIniString(ini, "Settings", "BroadcastIP", "127.0.0.9")
        Sql("delete from Devices where DeviceNr=97002;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis) values " &
            "(97002, '11', '00970002', '127.0.0.9', 19000, 'Door 97002', 0, 0, 100, 2, -256, 0, repeat('1', 16), repeat('1', 256));")
        Dim serials As New Queue(Of String)({"1234", "00970099"}), entered As New List(Of String), infos As New List(Of String)
        DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", DeviceIpTests.OpenIpConfig},
              {"conf_ipF", Sub(f)
                               Dim c = CType(f, els5.conf_ipF)
                               For i = 1 To 2
                                   c.lstInfo.Items.Clear()
                                   c.cmdConfig.PerformClick()
                                   infos.Add(String.Join(vbLf, c.lstInfo.Items.Cast(Of Object)))
                               Next
                               c.cmdEsc.PerformClick()
                           End Sub},
              {"netmdataF", Sub(f)
                                Dim n = CType(f, els5.netmdataF)
                                If serials.Count = 0 Then n.cmdEsc.PerformClick() : Return
                                n.txtNetMSNr.Text = serials.Dequeue()
                                n.cmdOk.PerformClick()
                                entered.Add(CStr(n.Tag))
                            End Sub}},
              Sub()
                  els5.ELS_5.SelectedKey = "ge11_97002"
                  DeviceProperties()
              End Sub)
        els5.ELS_5.WriteIniString(ini, "Settings", "BroadcastIP", bip)
        Assert.Equal({"C012340106", "C0009700990106"}, entered.Take(2))
        Assert.DoesNotContain("(TCP: Login)", infos(0))
        Assert.Contains("127.0.0.9:19000 - (TCP: Login)", infos(1))
    End Sub

End Class
