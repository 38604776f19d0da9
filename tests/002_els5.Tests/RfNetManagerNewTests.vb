Imports System.Windows.Forms
Imports Xunit

' A new RF NetManager V7/V8 (type 2D) from els5's main window: the stand-in's NetManager 2D
' 00966001 (on its own port 29780, the stick's too) is found by its broadcast on the air and asked
' for its role over the stick; serial numbers 00966xxx are this file's own.
<Collection("els5")>
Public Class RfNetManagerNewTests

    ' Config > RF NetManager V7/V8, Edit > New: geraetenrF waits for the device's broadcast
    ' (waitbroadcast2F), which gives its serial number, and asks its role (an RF NetManager);
    ' deviceF stores it under that number, and its authentication (a second broadcast) stores its
    ' CPU id and the key agreed with its public key; it shows in the list.
    <Fact>
    Public Sub NewRfNetManager_TakesTheNumberItReports()
        LoginAsAdmin("J")
        Sql("delete from Devices where DeviceSerienNr='00966001';")
        devices.NetManager.Start({"29780", "2D:00966001"})
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:29780")
        els5.RFSTICK1.stkcom2 = Nothing
        Dim m = els5.My.MyProject.Forms.els5F
        m.Show()
        Application.DoEvents()
        m.mConfig_RFNM.PerformClick()
        Dim heard As New HashSet(Of Form)
        DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"selectF", Sub(f)
                              Dim s = CType(f, els5.selectF)
                              For Each it As ListViewItem In s.lvSelect.Items
                                  it.Selected = it.SubItems(1).Text = "2D"
                              Next
                              s.cmdOK.PerformClick()
                          End Sub},
              {"waitbroadcast2F", Sub(f)
                                      If Not heard.Add(f) Then Return
                                      Dim res As UInteger
                                      els5.RFSTICK1.stkcom2.SendRawPacket({&H10, 4}, 2, res, False)
                                      Threading.Thread.Sleep(200)
                                      devices.RadioLink.Broadcast(devices.Dialogs.Alive(devices.NetManager.Find(&H2D, &H966001UI), True), &HFFFF)
                                  End Sub},
              {"geraetenrF", Sub(f)
                                 Dim g = CType(f, els5.geraetenrF)
                                 If g.cbDeviceTyp.SelectedIndex >= 0 AndAlso g.txtDeviceSNr.Text <> "" Then g.cmdOK.PerformClick()
                             End Sub},
              {"deviceF", Sub(f)
                              CType(f, els5.deviceF).txtEdit(1).Text = "RFNM 96601"
                              CType(f, els5.deviceF).cmdOk.PerformClick()
                          End Sub}},
              Sub()
                  m.mEdit_EditMode_New.PerformClick()
                  WaitFor(Function() m.MousePointer = 0 AndAlso heard.Count = 2)
              End Sub)
        Assert.Equal("2D RFNM 96601 000000000000000000966001 88", Sql("select concat_ws(' ', DeviceTyp, Beschreibung, left(DX_C1, 24), length(DX_C1)) from Devices where DeviceSerienNr='00966001';"))
        Assert.Contains(m.lv2.Items.Cast(Of ListViewItem), Function(i) i.Text = "RFNM 96601")
    End Sub

End Class
