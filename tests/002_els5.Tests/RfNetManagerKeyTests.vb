Imports System.Windows.Forms
Imports Xunit

' The RF NetManager V7/V8 coupled as a user couples it, on the device stand-in at 127.0.0.4:29770
' (els5.ini [UDP_Settings] UDP_DevicePort 29770 meanwhile, without the licence's line online
' option, so els5 writes itself): the NetManager 2D 00965001 (device 96501) by its own IP
' configuration, a reader (48, 96502) through it (netmdatamfF), then the NetManager's reader
' order written to it (conf_rfnmF); devices 96500-96599 are this file's own.
<Collection("els5")>
Public Class RfNetManagerKeyTests

    Private Shared Started As Boolean

    ' els5 started once, the stand-in (the NetManager and the reader 96502 within its radio
    ' range), the NetManager 96501 and the readers 96502-96504 on its address in the database.
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("B")
        Assert.True(els5.DOMCOM1.Create_DomCom())
        devices.NetManager.Start({"127.0.0.4:29770", "2D:00965001", "48:00965002"})
        Dim rest = ", '127.0.0.4', 29770, 0, 1, 100, -256, 0, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender))"
        Sql("delete from Device_OtherData where DeviceNr between 96500 and 96599;" &
            "delete from Devices where DeviceNr between 96500 and 96599;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, DX_S0, TCP_HostAdresse, TCP_HostPort, LineNr, Status, Max_Transponder, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis, FTagKalenderNr) values " &
            "(96501, '2D', '00965001', 'RFNM 96501', 7" & rest & ", (96502, '48', '00965002', 'Reader 96502', 5" & rest &
            ", (96503, '48', '00965003', 'Reader 96503', 5" & rest & ", (96504, '48', '00965004', 'Reader 96504', 5" & rest & ";")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Device > Properties (key: the device's tree key), IP tab, IP configuration (conf_ipmfF),
    ' Configure; Space ends a listening for the device's alive after 3 s (an alive comes every 2 s),
    ' as a user does. The dialogs that opens are handled by more; returns conf_ipmfF's list.
    Private Shared Function IpConfig(key As String, Optional more As Dictionary(Of String, Action(Of Form)) = Nothing) As String
        Dim info As String = ""
        Dim acts As New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", DeviceIpTests.OpenIpConfig},
              {"conf_ipmfF", Sub(f)
                                 Dim c = CType(f, els5.conf_ipmfF), pressed = 0
                                 Using space As New Timer With {.Interval = 3000}
                                     AddHandler space.Tick, Sub()
                                                                If c.lstInfo.Items.Cast(Of Object).Count(Function(i) CStr(i).Contains("Listen for device alive")) <= pressed Then Return
                                                                pressed += 1
                                                                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New KeyEventArgs(Keys.Space)})
                                                            End Sub
                                     space.Start()
                                     c.cmdConfig.PerformClick()
                                 End Using
                                 info = String.Join(vbLf, c.lstInfo.Items.Cast(Of Object))
                                 c.cmdEsc.PerformClick()
                             End Sub}}
        If more IsNot Nothing Then
            For Each m In more
                acts.Add(m.Key, m.Value)
            Next
        End If
        Dim ini = els5.ELS_5.ELS5_Inifile
        els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "29770")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Try
            DeviceIpTests.Drive(acts, Sub()
                                          els5.ELS_5.SelectedKey = key
                                          DeviceProperties()
                                      End Sub)
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
            els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "47138")
        End Try
        Return info
    End Function

    ' The NetManager's own IP configuration (as a UDP access manager is coupled): it is heard
    ' (its alive, as 26), given the PC's key, and its key stored (DX_C1, DX_C3); once a process.
    Private Shared Sub CoupleNetManager()
        Static coupled As Boolean
        If coupled Then Return
        coupled = True
        Dim info = IpConfig("ge2D_96501")
        Assert.True("88 2D00965001" = Sql("select concat(length(DX_C1), ' ', DX_C3) from Devices where DeviceNr=96501;"), info)
    End Sub

    ' Config > RF NetManager V7/V8, Edit, reader configuration (conf_rfnmF) of the coupled
    ' NetManager, whose readers 96503 and 96504 are coupled through it; act runs on it.
    Private Shared Sub ConfRfnm(act As Action(Of els5.conf_rfnmF))
        StartEls5()
        CoupleNetManager()
        Sql("update Devices set DX_C3=concat('2600965001', repeat('0', 64)) where DeviceNr in (96503, 96504);")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Try
            DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
                  {"deviceF", Sub(f)
                                  CType(f, els5.deviceF).cmdConfZMLE.PerformClick()
                                  CType(f, els5.deviceF).cmdEsc.PerformClick()
                              End Sub},
                  {"conf_rfnmF", Sub(f)
                                     act(CType(f, els5.conf_rfnmF))
                                     CType(f, els5.conf_rfnmF).cmdEsc.PerformClick()
                                 End Sub}},
                  Sub()
                      els5.ELS_5.SelectedKey = "RF2D-96501"
                      els5.AcmRFNM.Handle_RFNM_2D(Nothing, Nothing, Nothing, 1)
                  End Sub)
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
        End Try
    End Sub

    ' What the NetManager answers to cmd (data: its hex).
    Private Shared Function Ask(cmd As String, Optional data As String = "") As String
        Dim read As String = ""
        els5.DOMCOM1.domcom5e.Set_DataAddr(data.Length \ 2, -1)
        If data <> "" Then els5.DOMCOM1.domcom5e.Set_DataHexBuf(data)
        els5.ELS_5.ELSLINE_ONLINE2 = False
        els5.DOMCOM1.Send_DomCom("127.0.0.4", "29770", "2D", "00965001", "RFNM 96501", cmd, -2, 2, False, read)
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Return read
    End Function

    ' The second reader moved up, Program reads the NetManager's reader slots (FA*) and writes
    ' them in the list's order (EA*), which a read shows.
    <Fact>
    Public Sub ConfRfnm_ProgramsTheReaderOrder()
        Dim order As String = ""
        ConfRfnm(Sub(r)
                     r.lvDevices.Items(1).Selected = True
                     r.cmdUp.PerformClick()
                     order = String.Concat(r.lvDevices.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text.Replace(".", "")))
                     r.cmdProg.PerformClick()
                 End Sub)
        Assert.StartsWith("4800965004", order)
        Assert.Equal(order, Mid(Ask("FA*"), 55, order.Length))
    End Sub

    ' Check: the NetManager's routing names the reader 96502, which the list lacks (no DX_C3);
    ' the question answered Yes deletes its entry (M2*), and its routing no longer names it.
    <Fact>
    Public Sub ConfRfnmCheck_DeletesAnUnlistedReadersRouting()
        StartEls5()
        CoupleNetManager()
        Sql("update Devices set DX_C3=null where DeviceNr=96502;")
        Dim routing = Function() String.Join(" ", Enumerable.Range(2, 9).Select(Function(i) Left(Ask("L2*", i.ToString("X2")), 10)))
        Assert.Contains("4800965002", routing())
        ConfRfnm(Sub(r) r.cmdDX.PerformClick())
        Assert.DoesNotContain("4800965002", routing())
    End Sub

    ' Device > Properties of the reader 96502 (IP device: the ELS ACM RF NetManager V7/V8), IP
    ' configuration: no alive of the reader is heard, the NetManager's serial number is entered
    ' (netmdatamfF); els5 reaches the NetManager with the key of its coupling, finds the reader in
    ' its routing and the NetManager in the reader's, gives the reader its key (DX_C1) and stores
    ' the NetManager (DX_C1: 24 zeros and its key, Status 0).
    <Fact>
    Public Sub NetmdatamfF_CouplesAReaderThroughTheRfNetManager()
        StartEls5()
        CoupleNetManager()
        Dim info = IpConfig("ge48_96502", New Dictionary(Of String, Action(Of Form)) From {
              {"netmdatamfF", Sub(f)
                                  Dim n = CType(f, els5.netmdatamfF)
                                  n.txtNetMSNr.Text = "00965001"
                                  n.cmdOk.PerformClick()
                              End Sub}})
        Assert.Contains("(ACM-RFNM) = 26.00965001", info)
        Assert.Equal("1 0 88", Sql("select concat(left(n.DX_C1, 24) = repeat('0', 24), ' ', n.Status, ' ', length(r.DX_C1)) from Devices n, Devices r where n.DeviceNr=96501 and r.DeviceNr=96502;"))
    End Sub

End Class
