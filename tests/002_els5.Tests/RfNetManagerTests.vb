Imports System.Windows.Forms
Imports Xunit

' The RF NetManager jobs of els5's main window: the RF NetManager V7/V8 (type 2D, device 95801)
' with the ELS ACM V7 readers (type 48) 95802 and 95803 on its address (127.0.0.58) and 95804
' without one; numbers 95800-95899 are this file's own.
<Collection("els5")>
Public Class RfNetManagerTests

    Private Shared Started As Boolean

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("M")
        Sql("delete from Device_OtherData where DeviceNr between 95800 and 95899;" &
            "delete from Devices where DeviceNr between 95800 and 95899;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, Beschreibung, LineNr, Status, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis, FTagKalenderNr, DX_C3) values " &
            "(95801, '2D', '00958001', '127.0.0.58', 'RFNM 95801', 0, 1, 7, 2130706490, 0, repeat('1', 16), repeat('1', 256), 1, null)," &
            "(95802, '48', '00958002', '127.0.0.58', 'Reader 95802', 0, 1, 5, 2130706490, 0, repeat('1', 16), repeat('1', 256), 1, repeat('0', 74))," &
            "(95803, '48', '00958003', '127.0.0.58', 'Reader 95803', 0, 1, 5, 2130706490, 0, repeat('1', 16), repeat('1', 256), 1, repeat('0', 74))," &
            "(95804, '48', '00958004', '', 'Reader 95804', 0, 1, 5, 0, 0, repeat('1', 16), repeat('1', 256), 1, null);")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Config > RF NetManager V7/V8, Edit (Handle_RFNM_2D) opens the NetManager's record; its
    ' reader configuration (conf_rfnmF) lists the readers on its address; the second, moved up,
    ' is stored as the first, which the next opening shows (without the licence's line online
    ' option, with which els5 offers to write the NetManager itself).
    <Fact>
    Public Sub ConfRfnm_WritesTheReaderOrder()
        StartEls5()
        Dim listed As New List(Of String)
        els5.ELS_5.ELSLINE_ONLINE2 = False
        For Each first In {True, False}
            DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
                  {"deviceF", Sub(f)
                                  CType(f, els5.deviceF).cmdConfZMLE.PerformClick()
                                  CType(f, els5.deviceF).cmdEsc.PerformClick()
                              End Sub},
                  {"conf_rfnmF", Sub(c)
                                     Dim r = CType(c, els5.conf_rfnmF)
                                     listed.Add(String.Join(",", r.lvDevices.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text)))
                                     If Not first Then r.cmdEsc.PerformClick() : Return
                                     r.lvDevices.Items(1).Selected = True
                                     r.cmdUp.PerformClick()
                                     r.cmdOk.PerformClick()
                                 End Sub}},
                  Sub()
                      els5.ELS_5.SelectedKey = "RF2D-95801"
                      els5.AcmRFNM.Handle_RFNM_2D(Nothing, Nothing, Nothing, 1)
                  End Sub)
        Next
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal({"95802,95803", "95803,95802"}, listed)
        Assert.Equal("00958003 1,00958002 2", Sql("select group_concat(concat(DeviceSerienNr, ' ', LeserIdx) order by LeserIdx) from Device_OtherData where DeviceNr=95801;"))
    End Sub

    ' Device > Properties of an ACM V7 reader, IP tab: the RF NetManager button (acm_rfnmF) lists
    ' the RF NetManagers; the one picked gives the reader its address, which OK stores.
    <Fact>
    Public Sub AcmRfnm_GivesTheReaderTheNetManagersAddress()
        StartEls5()
        DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", Sub(f)
                              Dim d = CType(f, els5.deviceF)
                              d.TabX.SelectedTab = d._TabX_IP
                              d.cmdRFNM.PerformClick()
                              d.txtEdit(6).Text = "10002"
                              d.cmdOk.PerformClick()
                          End Sub},
              {"acm_rfnmF", Sub(a)
                                Dim r = CType(a, els5.acm_rfnmF)
                                Dim li = r.lvDevices.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = "RFNM 95801")
                                li.Selected = True : li.Focused = True      ' as a click does
                                r.cmdOk.PerformClick()
                            End Sub}},
              Sub()
                  els5.ELS_5.SelectedKey = "ge48_95804"
                  DeviceProperties()
              End Sub)
        Assert.Equal("127.0.0.58", Sql("select TCP_HostAdresse from Devices where DeviceNr=95804;"))
    End Sub

End Class
