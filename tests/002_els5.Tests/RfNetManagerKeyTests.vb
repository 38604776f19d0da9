Imports System.Windows.Forms
Imports Xunit

' Coupling an RF NetManager V7/V8 as a user couples it: the IP configuration (conf_ipmfF) of an ELS
' ACM V7 reader (48, 96502) whose IP device is the RF NetManager, the NetManager picked by its
' serial number (netmdatamfF), then the NetManager's reader order written to it (conf_rfnmF); the
' device stand-in at 127.0.0.4:29770 (els5.ini [UDP_Settings] UDP_DevicePort 29770 meanwhile)
' serves the NetManager 2D 00965001; devices 96500-96599 are this file's own.
<Collection("els5")>
Public Class RfNetManagerKeyTests

    Private Shared Started As Boolean
    Private Shared Log As String = ""

    ' els5 started once, the stand-in, the NetManager 96501 and its readers 96502, 96503.
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("B")
        Assert.True(els5.DOMCOM1.Create_DomCom())
        devices.NetManager.Start({"127.0.0.4:29770", "2D:00965001"})
        Sql("delete from Device_OtherData where DeviceNr between 96500 and 96599;" &
            "delete from Devices where DeviceNr between 96500 and 96599 or (DeviceTyp='2D' and DeviceSerienNr='00965001');" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis, FTagKalenderNr, DX_C3) values " &
            "(96501, '2D', '00965001', '127.0.0.4', 29770, 'RFNM 96501', 0, 1, 100, 7, -256, 0, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender), null)," &
            "(96502, '48', '00965002', '127.0.0.4', 29770, 'Reader 96502', 0, 1, 100, 5, -256, 0, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender), null)," &
            "(96503, '48', '00965003', '127.0.0.4', 29770, 'Reader 96503', 0, 1, 100, 5, -256, 0, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender), repeat('0', 74))," &
            "(96504, '48', '00965004', '127.0.0.4', 29770, 'Reader 96504', 0, 1, 100, 5, -256, 0, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender), repeat('0', 74));")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Runs run with els5.ini's UDP device port at the stand-in's.
    Private Shared Sub OnStandIn(acts As Dictionary(Of String, Action(Of Form)), run As Action)
        Dim ini = els5.ELS_5.ELS5_Inifile
        els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "29770")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Try
            DeviceIpTests.Drive(acts, run)
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
            els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "47138")
        End Try
    End Sub

    ' Device > Properties of the reader, IP tab, IP configuration: no NetManager answers the
    ' listening (Space ends it), the NetManager's serial number is entered (netmdatamfF); els5 gets
    ' its key over UDP, sets it up and stores it as the RF NetManager 2D 00965001 (DX_C1, DX_C3).
    Private Shared Sub Couple()
        OnStandIn(New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", Sub(f)
                              Dim d = CType(f, els5.deviceF)
                              d.TabX.SelectedTab = d._TabX_IP
                              d.cmdConfigIPDevice.PerformClick()
                              d.cmdEsc.PerformClick()
                          End Sub},
              {"conf_ipmfF", Sub(f)
                                 Dim c = CType(f, els5.conf_ipmfF)
                                 Dim space As New Timer With {.Interval = 1000}
                                 AddHandler space.Tick, Sub()
                                                            space.Stop()
                                                            GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New KeyEventArgs(Keys.Space)})
                                                        End Sub
                                 space.Start()
                                 c.cmdConfig.PerformClick()
                                 Log = String.Join(vbLf, c.lstInfo.Items.Cast(Of Object))
                                 c.cmdEsc.PerformClick()
                             End Sub},
              {"netmdatamfF", Sub(f)
                                  Dim n = CType(f, els5.netmdatamfF)
                                  n.txtNetMSNr.Text = "00965001"
                                  n.cmdOk.PerformClick()
                              End Sub}},
              Sub()
                  els5.ELS_5.SelectedKey = "ge48_96502"
                  els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1)
              End Sub)
    End Sub

    ' The NetManager's own IP configuration (conf_ipmfF, as a UDP access manager is coupled), then
    ' its reader configuration (conf_rfnmF): the second reader moved up, Program reads the
    ' NetManager's reader slots (FA*) and writes them in the new order (EA*), which a read shows.
    <Fact>
    Public Sub ConfRfnm_ProgramsTheReaderOrder()
        StartEls5()
        Dim order As String = ""
        OnStandIn(New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", Sub(f)
                              Dim d = CType(f, els5.deviceF)
                              d.TabX.SelectedTab = d._TabX_IP
                              d.cmdConfigIPDevice.PerformClick()
                              d.TabX.SelectedIndex = 0
                              d.cmdConfZMLE.PerformClick()
                              d.cmdEsc.PerformClick()
                          End Sub},
              {"conf_ipmfF", Sub(f)
                                 Dim c = CType(f, els5.conf_ipmfF)
                                 c.cmdConfig.PerformClick()
                                 Log = String.Join(vbLf, c.lstInfo.Items.Cast(Of Object))
                                 c.cmdEsc.PerformClick()
                             End Sub},
              {"conf_rfnmF", Sub(f)
                                 Dim r = CType(f, els5.conf_rfnmF)
                                 r.lvDevices.Items(1).Selected = True
                                 r.cmdUp.PerformClick()
                                 order = String.Concat(r.lvDevices.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text.Replace(".", "")))
                                 r.cmdProg.PerformClick()
                                 r.cmdEsc.PerformClick()
                             End Sub}},
              Sub()
                  els5.ELS_5.SelectedKey = "ge2D_96501"
                  els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1)
              End Sub)
        Dim read As String = ""
        els5.ELS_5.ELSLINE_ONLINE2 = False
        els5.DOMCOM1.domcom5e.Set_DataAddr(0, -1)
        els5.DOMCOM1.Send_DomCom("127.0.0.4", "29770", "2D", "00965001", "RFNM 96501", "FA*", -2, 2, False, read)
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.True(order.Length >= 20 AndAlso Mid(read, 55, order.Length) = order, order & vbLf & read & vbLf & Log)
    End Sub

    <Fact>
    Public Sub NetmdatamfF_CouplesTheRfNetManager()
        StartEls5()
        Couple()
        Dim got = Sql("select concat(length(DX_C1), ' ', DX_C3) from Devices where DeviceTyp='2D' and DeviceSerienNr='00965001';")
        Assert.True(got = "88 2D00965001", got & vbLf & Log)
    End Sub

End Class
