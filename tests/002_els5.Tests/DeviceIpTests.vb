Imports System.Windows.Forms
Imports Xunit

' The IP configuration of a device, the UDP monitor, battery depassivation and the RF NetManagers
' as els5's main window runs them, behind the licence (what a licensed admin login sets), against
' the device stand-in on 127.0.0.1: the NetManager C0/00952001 on its port 19000, a lock behind it
' (device 95201; numbers 95201-95299 are this file's own).
<Collection("els5")>
Public Class DeviceIpTests

    Private Shared Started As Boolean

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("I")
        els5.ELS_5.XXX_PRO_DEVICES = True : els5.ELS_5.UserIsDBA = True
        devices.NetManager.Start({"19000", "C0:00952001"})
        els5.ELS_5.WriteIniString(els5.ELS_5.ELS5_Inifile, "Settings", "BroadcastIP", "127.0.0.1")
        Sql("delete from Devices where DeviceNr between 95201 and 95299;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis) values " &
            "(95201, '11', '00952011', '127.0.0.1', 19000, 'Door 95201', 0, 0, 100, 2, -256, 0, repeat('1', 16), repeat('1', 256));")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' deviceF's act for the IP configuration: the IP tab, its configuration button, then Esc.
    Friend Shared ReadOnly OpenIpConfig As Action(Of Form) = Sub(f)
                                                                 Dim d = CType(f, els5.deviceF)
                                                                 d.TabX.SelectedTab = d._TabX_IP
                                                                 d.cmdConfigIPDevice.PerformClick()
                                                                 d.cmdEsc.PerformClick()
                                                             End Sub

    ' Runs run while a timer acts on each visible form of a name in acts, once at a time (each act
    ' in a timer of its own, so that the dialog it opens gets its turn); message boxes are
    ' answered Yes/OK, after 90 s No (so that a job that asks again and again ends).
    Friend Shared Sub Drive(acts As Dictionary(Of String, Action(Of Form)), run As Action)
        Dim until = Now.AddSeconds(90), busy As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       Dim name = f.GetType().Name
                                       If name.Contains("MessageBox") Then
                                           f.DialogResult = If(Now > until, DialogResult.No, BoxAnswer(f))
                                       ElseIf acts.ContainsKey(name) AndAlso busy.Add(f) Then
                                           Dim once As New Timer With {.Interval = 50}
                                           AddHandler once.Tick, Sub()
                                                                     once.Stop()
                                                                     Post(f, Sub()
                                                                                 acts(name)(f)
                                                                                 busy.Remove(f)
                                                                             End Sub)
                                                                 End Sub
                                           once.Start()
                                       End If
                                   Next
                               End Sub
            t.Start()
            run()
        End Using
    End Sub

    ' Device > Properties > IP configuration (deviceF.cmdConfigIPDevice, conf_ipF): the first
    ' configuration finds the NetManager by the search, picked in selectF, and gives it its
    ' address, key and settings, stored with the device; after a new start the next one reads them
    ' back; Change IP (ipdataF) refuses an incomplete address, then sends the new gateway, which
    ' the NetManager holds and the third run reads back, and stores it.
    <Fact>
    Public Sub IpConfig_ChangesTheNetManagersGateway()
        StartEls5()
        Dim info As String = "", refused As Boolean
        For Each first In {True, False}
            Drive(New Dictionary(Of String, Action(Of Form)) From {
                  {"deviceF", OpenIpConfig},
                  {"conf_ipF", Sub(f)
                                   Dim c = CType(f, els5.conf_ipF)
                                   c.cmdConfig.PerformClick()
                                   If Not first Then
                                       c.cmdChangeIP.PerformClick()
                                       c.lstInfo.Items.Clear()
                                       c.cmdConfig.PerformClick()
                                       info = String.Join(vbLf, c.lstInfo.Items.Cast(Of Object))
                                   End If
                                   c.cmdEsc.PerformClick()
                               End Sub},
                  {"selectF", Sub(f) CType(f, els5.selectF).cmdOK.PerformClick()},
                  {"ipdataF", Sub(f)
                                  Dim i = CType(f, els5.ipdataF)
                                  i.txtIPAddr.Text = "127.0.0"
                                  i.cmdOk.PerformClick()
                                  refused = i.Visible
                                  i.txtIPAddr.Text = "127.0.0.1"
                                  i.txtGateway.Text = "127.0.0.254"
                                  i.cmdOk.PerformClick()
                              End Sub}},
                  Sub()
                      els5.ELS_5.SelectedKey = "ge11_95201"
                      DeviceProperties()
                  End Sub)
            els5.ELS_5.device.DallevexPara = ""     ' what a new start of els5 holds
        Next
        Assert.True(refused)
        Assert.Contains(">>>>: 127.0.0.1, 255.255.255.0, 127.0.0.254", info)
        Assert.Equal("2130706686 46", Sql("select concat(DX_I2, ' ', length(DX_C3)) from Devices where DeviceNr=95201;"))
    End Sub

    ' The UDP monitor (udpListenerF, started with the main window; shown in debug mode): a
    ' device's plain alive on port 47138 shows with its sender, and lands in UDPListener.log,
    ' where the MF IP configuration (conf_ipmfF) finds the device's address.
    <Fact>
    Public Sub UdpMonitor_ShowsTheDevicesAlive()
        StartEls5()
        Dim m = els5.My.MyProject.Forms.udpListenerF
        Dim ip = Split(m.Text, """")(1)
        Dim alive(&HBE) As Byte
        Array.Copy(New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &H26, 0, &H95, &H22, 2}, alive, 10)
        alive(13) = &H61
        els5.ELS_5.DO_DEBUGMODE = True
        Using u As New Net.Sockets.UdpClient
            u.Send(alive, alive.Length, ip, 47138)
        End Using
        Dim until = Now.AddSeconds(5)
        Dim logged = Function() els5.ELS_5.SearchIniString(m.tssl2.Text, "2600952202", "IPAddress", "")     ' the log the window names
        While Not (m.rtb1.Text.Contains("ALIVE") AndAlso logged() = ip) AndAlso Now < until   ' its thread logs after the line
            Application.DoEvents()
        End While
        els5.ELS_5.DO_DEBUGMODE = False
        Assert.Contains("Plain ALIVE received from: 2600952202", m.rtb1.Text)
        Assert.Equal(ip, logged())
    End Sub

    ' The monitor's status bar names its log as a link: a click opens UDPListener.log in Notepad
    ' (the stand-in that db/setup.sh puts on the PATH).
    <Fact>
    Public Sub UdpMonitor_LogLinkOpensTheLogInNotepad()
        StartEls5()
        Dim m = els5.My.MyProject.Forms.udpListenerF
        Dim notepad = "Notepad.exe" & vbNullChar & els5.ELS_5.AppDir & "UDPListener.log"
        WithDialog("", Nothing, AddressOf m.tssl2.PerformClick)     ' closes the box of a failed start
        WaitFor(Function() SiblingStartTests.Running(notepad).Length > 0)
        Dim ids = SiblingStartTests.Running(notepad)
        For Each p In ids
            Process.GetProcessById(p).Kill()
        Next
        Assert.Single(ids)
    End Sub

    ' File > Properties > More > battery depassivation (propertiesF, properties1F,
    ' BatteryDepassivF): the hour and weekday of the four channels and the service events of the
    ' first are stored as the configuration C6, and shown again when the dialog opens.
    <Fact>
    Public Sub BatteryDepassivation_IsStored()
        StartEls5()
        Sql("update els_varconfig set C6=repeat('0', 48);")
        els5.ELS_5.BattDepassivParams4 = els5.ELS_5.Read_VarConfig("C6", False)
        Dim shown As Boolean
        For Each save In {True, False}
            Drive(New Dictionary(Of String, Action(Of Form)) From {
                  {"propertiesF", Sub(f)
                                      CType(f, els5.propertiesF).cmdMore.PerformClick()
                                      CType(f, els5.propertiesF).cmdEsc.PerformClick()
                                  End Sub},
                  {"properties1F", Sub(f)
                                       CType(f, els5.properties1F).cmdBattDepassiv.PerformClick()
                                       CType(f, els5.properties1F).cmdEsc.PerformClick()
                                   End Sub},
                  {"BatteryDepassivF", Sub(f)
                                           Dim b = CType(f, els5.BatteryDepassivF)
                                           shown = b.cbHour1.Text = "05" AndAlso b.chkServiceEvents1.Checked
                                           For Each c In {b.cbHour1, b.cbHour2, b.cbHour3, b.cbHour4}
                                               c.SelectedIndex = 4
                                           Next
                                           For Each c In {b.cbWeekday1, b.cbWeekday2, b.cbWeekday3, b.cbWeekday4}
                                               c.SelectedIndex = 2
                                           Next
                                           b.chkServiceEvents1.Checked = True
                                           If save Then b.btnSave.PerformClick() Else b.btnBack.PerformClick()
                                       End Sub}},
                  Sub() els5.My.MyProject.Forms.els5F.mFile_Properties.PerformClick())
        Next
        Assert.Equal("1001051E0702" & "0001051E0702" & "0001051E0702" & "0001051E0702", Sql("select C6 from els_varconfig;"))
        Assert.True(shown)
    End Sub

    ' Config > RF NetManager V7/V8 (tree root tvlv-rfnm, AcmRFNM): the root lists its NetManagers
    ' (type 2D, not the ENiQ 6D) with their address; Edit (Handle_RFNM_2D) opens the NetManager's
    ' record in deviceF.
    <Fact>
    Public Sub RfnmRoots_ListAndEditTheNetManagers()
        StartEls5()
        Sql("delete from Devices where DeviceNr=95203;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, Beschreibung, LineNr, Status, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis) values " &
            "(95203, '2D', '00952203', '127.0.0.3', 'RFNM 95203', 0, 1, 7, -256, 0, repeat('1', 16), repeat('1', 256));")
        Dim e = els5.My.MyProject.Forms.els5F
        Dim listed = Function() String.Join(",", e.lv2.ListItems.Cast(Of ListViewItem).Select(Function(i) i.Name & " " & i.SubItems(3).Text))
        e.mConfig_RFNM.PerformClick()
        Assert.Contains("RF2D-95203 127.0.0.3", listed())
        Dim shown As String = ""
        Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", Sub(f)
                              shown = CType(f, els5.deviceF).txtEdit(5).Text
                              CType(f, els5.deviceF).cmdEsc.PerformClick()
                          End Sub}},
              Sub()
                  els5.ELS_5.SelectedKey = "RF2D-95203"
                  els5.AcmRFNM.Handle_RFNM_2D(e.tv1, e.lv1, e.lv2, 1)
              End Sub)
        Assert.Equal("127.0.0.3", shown)
    End Sub

End Class
