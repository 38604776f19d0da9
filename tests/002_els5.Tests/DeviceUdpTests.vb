Imports System.Windows.Forms
Imports Xunit

' The UDP device jobs of els5 as its main window runs them, behind the licence (what a licensed
' admin login sets, no licence row): the MF IP configuration of an ACM terminal (type 26, device
' 96001) against the device stand-in on 127.0.0.2:29730, the device port of els5.ini's
' [UDP_Settings] UDP_DevicePort (which els5 binds locally), and the device options of several
' devices; numbers 96001-96099 are this file's own.
<Collection("els5")>
Public Class DeviceUdpTests

    Private Shared Started As Boolean

    Private Shared Function StartEls5() As els5.els5F
        Dim m = els5.My.MyProject.Forms.els5F
        If Started Then Return m
        Started = True
        LoginAsAdmin("U")
        Assert.True(els5.DOMCOM1.Create_DomCom())      ' the device objects as MainInit made them (a class before may have replaced them)
        devices.NetManager.Start({"127.0.0.2:29730", "26:00960001"})
        Sql("delete from Devices where DeviceNr between 96001 and 96099;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, Beschreibung, LineNr, Status, Max_Transponder, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis) values " &
            "(96001, '26', '00960001', '127.0.0.2', 'Terminal 96001', 0, 0, 100, 7, -256, 0, repeat('1', 16), repeat('1', 256))," &
            "(96011, '11', '00960011', '127.0.0.1', 'Door 96011', 0, 1, 100, 0, -256, 0, repeat('1', 16), repeat('1', 256))," &
            "(96012, '11', '00960012', '127.0.0.1', 'Door 96012', 0, 1, 100, 0, -256, 0, repeat('1', 16), repeat('1', 256));")
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ' Device > Properties > IP configuration (deviceF.cmdConfigIPDevice, conf_ipmfF): the first
    ' configuration finds the terminal by its alive, which els5 hears on the device port, couples
    ' it (routing FE: key agreement), points its service master at this PC and gives it the
    ' device's address, mask and gateway; its type, serial number, CPU id and shared key are
    ' stored with the device, and the next configuration reads its address back from it.
    <Fact>
    Public Sub MfIpConfig_FindsConfiguresAndReadsBackTheTerminal()
        StartEls5()
        Dim ini = els5.ELS_5.ELS5_Inifile, info As String = ""
        els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "29730")
        Try
            For Each first In {True, False}
                WithDialog("deviceF", Sub(f) Post(f, Sub()
                                                                Dim d = CType(f, els5.deviceF)
                                                                d.TabX.SelectedTab = d._TabX_IP
                                                                WithDialog("conf_ipmfF", Sub(c) Post(c, Sub()
                                                                                                                  Dim p = CType(c, els5.conf_ipmfF)
                                                                                                                  p.cmdConfig.PerformClick()
                                                                                                                  info = String.Join(vbLf, p.lstInfo.Items.Cast(Of Object))
                                                                                                                  p.cmdEsc.PerformClick()
                                                                                                              End Sub), Sub() d.cmdConfigIPDevice.PerformClick())
                                                                d.cmdEsc.PerformClick()
                                                            End Sub),
                           Sub()
                               els5.ELS_5.SelectedKey = "ge26_96001"
                               DeviceProperties()
                           End Sub)
                If first Then Assert.Contains("(UDP: Set device online config)", info)
            Next
        Finally
            els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "47138")
        End Try
        Assert.DoesNotContain("Set device online config", info)
        Assert.Contains(">>>>: 127.0.0.2, 255.255.255.0, 0.0.0.0", info)
        Assert.Equal("2600960001 88", Sql("select concat(DX_C3, ' ', length(DX_C1)) from Devices where DeviceNr=96001;"))
    End Sub

    ' Config > Devices, two locks selected, Edit (with the licence's database online option): the
    ' device options (optiondeviceF) take both out of operation (Status 0), which the database
    ' holds and the refreshed list shows as changed by ADMIN.
    <Fact>
    Public Sub DeviceOptions_TakeTheSelectedDevicesOutOfOperation()
        Dim m = StartEls5()
        m.mConfig_Device.PerformClick()
        WaitFor(Function() m.lv2.ListItems("D-11-96012") IsNot Nothing)
        m.lv2.SelectedItems.Clear()
        For Each k In {"D-11-96011", "D-11-96012"}
            m.lv2.ListItems(k).Selected = True
        Next
        m.lv2.ListItems("D-11-96011").Focused = True
        m.lv2.DoClick(True)
        Application.DoEvents()
        WithDialog("optiondeviceF", Sub(f) Post(f, Sub()
                                                              Dim o = CType(f, els5.optiondeviceF)
                                                              o.optDevice(2).Checked = True
                                                              o.cmdOk.PerformClick()
                                                              o.cmdEsc.PerformClick()
                                                          End Sub),
                   Sub()
                       els5.ELS_5.ELSDB_ONLINE1 = True
                       m.mEdit_EditMode_Edit.PerformClick()
                       WaitFor(Function() Not m.Timer1.Enabled AndAlso m.MousePointer = 0 AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Name = "optiondeviceF" AndAlso f.Visible))
                   End Sub)
        els5.ELS_5.ELSDB_ONLINE1 = False
        Assert.Equal("0 0", Sql("select group_concat(Status separator ' ') from Devices where DeviceNr in (96011, 96012);"))
        Dim row = m.lv2.ListItems("D-11-96012").SubItems
        Assert.Equal("ADMIN", row(row.Count - 1).Text)
    End Sub

End Class
