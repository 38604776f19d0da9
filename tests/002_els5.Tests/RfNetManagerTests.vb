Imports System.Windows.Forms
Imports Xunit

' The RF NetManager jobs of els5's main window: the RF NetManager V7/V8 (type 2D, device 95801)
' with the ELS ACM V7 readers (type 48) 95802 and 95803 on its address (127.0.0.58) and 95804
' without one, and a PRO lock (device 95891) reached over the RF stick; numbers 95800-95899 are
' this file's own.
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

    ' Runs run while a timer hands each visible form of a name in acts to its act once, each in a
    ' timer of its own (so that the dialog it opens gets its turn); message boxes are answered
    ' Yes/OK, after 30 s No (so that a job that asks again and again ends).
    Private Shared Sub Drive(acts As Dictionary(Of String, Action(Of Form)), run As Action)
        Dim seen As New HashSet(Of Form), until = Now.AddSeconds(30)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       Dim name = f.GetType().Name
                                       If name.Contains("MessageBox") Then
                                           f.DialogResult = If(Now > until, DialogResult.No, BoxAnswer(f))
                                       ElseIf acts.ContainsKey(name) AndAlso seen.Add(f) Then
                                           Dim once As New Timer With {.Interval = 50}
                                           AddHandler once.Tick, Sub()
                                                                     once.Stop()
                                                                     acts(name)(f)
                                                                 End Sub
                                           once.Start()
                                       End If
                                   Next
                               End Sub
            t.Start()
            run()
        End Using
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
            Drive(New Dictionary(Of String, Action(Of Form)) From {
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
        Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"deviceF", Sub(f)
                              Dim d = CType(f, els5.deviceF)
                              d.TabX.SelectedTab = d._TabX_IP
                              d.cmdRFNM.PerformClick()
                              d.txtEdit(6).Text = "10002"
                              d.cmdOk.PerformClick()
                          End Sub},
              {"acm_rfnmF", Sub(a)
                                Dim r = CType(a, els5.acm_rfnmF)
                                r.lvDevices.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = "RFNM 95801").Selected = True
                                r.cmdOk.PerformClick()
                            End Sub}},
              Sub()
                  els5.ELS_5.SelectedKey = "ge48_95804"
                  els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1)
              End Sub)
        Assert.Equal("127.0.0.58", Sql("select TCP_HostAdresse from Devices where DeviceNr=95804;"))
    End Sub

    ' Device > Write data (progselF, progdevF) to a PRO lock without an address goes over the RF
    ' stick (the stick stand-in on the device stand-in's radio port) on the stick's sync word,
    ' D391 after a start, which the lock 47.0095D391 (device 95891, its key stored as els5 keeps
    ' it) takes; its version is stored
    ' (DX_S3) and the write stamped (DX_T2).
    <Fact>
    Public Sub WriteData_ToAProLockOverTheRfStick_Completes()
        StartEls5()
        Const LockKey As String = "00112233445566778899AABBCCDDEEFF"
        Dim aes As New AES128
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & devices.NetManager.Start({"0", "47:0095D391:" & LockKey}))
        Sql("delete from Devices where DeviceNr=95891;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr, DX_C1) values " &
            "(95891, '47', '0095D391', '', 'Lock 95891', 0, 1, 100, repeat('1', 16), repeat('1', 256), 1, '" & aes.Encrypt4_32(LockKey, aes.ELS2Key) & "');")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"progselF", Sub(f) CType(f, els5.progselF).cmdOk.PerformClick()}},
              Sub() els5.DEVICE1.Execute_Progdev("95891", "47", "<Lock 95891>"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("30 1", Sql("select concat(DX_S3, ' ', DX_T2 is not null) from Devices where DeviceNr=95891;"))
    End Sub

End Class
