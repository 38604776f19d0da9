Imports System.Windows.Forms
Imports Xunit

' The card, connect and upgrade jobs of els5 as its main window runs them, behind the licence
' (what a licensed admin login sets, no licence row), against the device stand-in: locks of type
' 11 on 127.0.0.1 (device 95301) and on the serial line COM14 (95302 for direct connect, 95303
' behind the modem 95310); numbers 95301-95399 are this file's own.
<Collection("els5")>
Public Class DeviceCardTests
    Implements IClassFixture(Of SerialLine)

    ' COM14 (/dev/ttyS13): one end of a pty pair whose other end the stand-in serves.
    Public Class SerialLine
        Inherits PtyPair
        Public Sub New()
            MyBase.New("/dev/ttyS13", "/tmp/devcards-ttyS13")
        End Sub
    End Class


    Private Shared Started As Boolean
    Private Shared Function StartEls5() As els5.els5F
        Dim m = els5.My.MyProject.Forms.els5F
        If Started Then Return m
        Started = True
        LoginAsAdmin("C")
        els5.ELS_5.MAX_PERSON = 1000
        Dim port = devices.NetManager.Start({"0", "11:00953001", "11:00953002", "11:00953003", "/tmp/devcards-ttyS13"})
        Sql("delete from Devices where DeviceNr between 95301 and 95399; delete from Device_Zuordnung where HandheldNr=95310;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(95301, '11', '00953001', '127.0.0.1', " & port & ", 'Door 95301', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(95302, '11', '00953002', null, null, 'Door 95302', 0, 0, 100, repeat('1', 16), repeat('1', 256))," &
            "(95303, '11', '00953003', null, null, 'Door 95303', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status) values (95310, '0A', '00953010', 'Modem 95310', 0, 1);" &
            "insert into Device_Zuordnung (HandheldNr, DeviceNr) values (95310, 95303);")
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ' Selects the list item of the key in the list, as a click does.
    Private Shared Sub Click(lv As cyvilor.ctrl_lv, key As String)
        lv.SelectedItems.Clear()
        Dim li = lv.ListItems(key)
        li.Selected = True : li.Focused = True
        lv.DoClick(True)
        Application.DoEvents()
    End Sub

    ' DomCom > Read cards (selectF, carddevF; els5 reads the device itself when the licence has no
    ' line online option): the key kept in the lock is read, stored as a person with its right
    ' on the lock (which DomCom > Show cards then shows, as FileMenuTests tries) and listed in
    ' cardreadF.
    <Fact>
    Public Sub ReadCards_TakesTheLocksKeyIntoTheDatabase()
        Dim m = StartEls5()
        Sql("delete from device_rechte where DeviceNr=95301; delete from stamms where TransponderSNr='00953077';")
        devices.NetManager.Find(&H11, &H953001UI).Keys.Add({0, 0, &H95, &H30, &H77, 1})
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("selectF", Sub(f)
                                  Dim s = CType(f, els5.selectF)
                                  For i = 0 To s.lvSelect.ListItems.Count - 1
                                      s.lvSelect.ListItems(i).Selected = s.lvSelect.ListItems(i).Name = "D-11-95301"
                                  Next
                                  Post(f, Sub() s.cmdOK.PerformClick())
                              End Sub, Sub() m.mDomCom_ReadCards.PerformClick())
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("ok", CStr(els5.My.MyProject.Forms.cardreadF.Tag))
        Assert.True(els5.My.MyProject.Forms.cardreadF.lvCardread.ItemExists("T-00.00953077.95301"))
        Assert.Equal("1", Sql("select r.ZeitzonenNr from stamms s join device_rechte r on r.StammNr=s.StammNr and r.DeviceNr=95301 where TransponderSNr='00953077';"))
    End Sub

    ' Edit > address mode (directconnectF) on a lock that is on no line (a line on another PC,
    ' els5line.ini MultiLine=1): the main window gives way to the dialog, which reads the lock's
    ' events over the serial line COM14 into quadalin.Ereignisse; Esc brings the main window back.
    <Fact>
    Public Sub DirectConnect_ReadsTheEventsOverTheSerialLine()
        Dim m = StartEls5()
        Sql("delete from Ereignisse where DeviceNr=95302;")
        devices.NetManager.Find(&H11, &H953002UI).Present(1, &H953056UI)
        els5.LINE1.MultiLine = True
        Try
            m.mConfig_Device.PerformClick()
            WaitFor(Function() m.lv2.ListItems("D-11-95302") IsNot Nothing)
            Click(m.lv2, "D-11-95302")
            Assert.True(m.mEdit_HheldMode.Available)
            m.mEdit_HheldMode.PerformClick()
            Dim d = els5.My.MyProject.Forms.directconnectF
            WaitFor(Function() d.Visible)
            Assert.False(m.Visible)
            d.cbCOM.SelectedIndex = 13
            WithDialog("-", Nothing, Sub() d.cmdAction(3).PerformClick())
            d.cmdEsc.PerformClick()
            WaitFor(Function() m.Visible)
        Finally
            els5.LINE1.MultiLine = False
        End Try
        Assert.Equal("00953056", Sql("select TransponderSNr from Ereignisse where DeviceNr=95302;"))
        Assert.True(m.Visible)
    End Sub

    ' Config > Remote stations (a licence with them) lists the modem; Edit > Edit, its parameters
    ' (modemparaF) store the dial prefix and number; Edit > Connect (modemconnectF) dials over
    ' COM14 (the modem port), lists the lock behind the modem and reads its events into
    ' quadalin.Ereignisse; Disconnect hangs up and brings the main window back.
    <Fact>
    Public Sub ModemConnect_DialsAndReadsTheEventsBehindTheModem()
        Dim m = StartEls5()
        Sql("delete from Ereignisse where DeviceNr=95303; update Devices set DX_C1=null, DX_C2=null where DeviceNr=95310;")
        devices.NetManager.Find(&H11, &H953003UI).Present(1, &H953057UI)
        els5.DOMCOM1.xxCOM(3) = 14
        els5.ELS_5.AUSSENSTELLEN = True : els5.LINE1.MultiLine = True
        Dim connected As Boolean
        Try
            m.tv1.FindNode("tvlv-geraet").Collapse()
            m.mConfig_Device.PerformClick()
            WaitFor(Function() m.tv1.FindNode("tvlv-geraet_MX") IsNot Nothing)
            m.mConfig_Device_AS.PerformClick()
            WaitFor(Function() m.lv1.ListItems("tvlv-geraet_MX_0A_95310") IsNot Nothing)
            Click(m.lv1, "tvlv-geraet_MX_0A_95310")
            WithDialog("deviceF", Sub(f) Post(f, Sub()
                                                            Dim df = CType(f, els5.deviceF)
                                                            WithDialog("modemparaF", Sub(p) Post(p, Sub()
                                                                                                              Dim mp = CType(p, els5.modemparaF)
                                                                                                              mp.txtPara(1).Text = "0815 95310"
                                                                                                              mp.cmdOK.PerformClick()
                                                                                                              If mp.DialogResult = DialogResult.None Then mp.cmdEsc.PerformClick()
                                                                                                          End Sub), Sub() df.cmdGetVersion.PerformClick())
                                                            df.cmdEsc.PerformClick()
                                                        End Sub),
                       Sub()
                           m.mEdit_EditMode_Edit.PerformClick()
                           WaitFor(Function() Sql("select DX_C2 from Devices where DeviceNr=95310;") <> "NULL" AndAlso Not m.Timer1.Enabled AndAlso m.MousePointer = 0)
                       End Sub)
            Assert.Equal("at x3 dt 0,,,|0815 95310", Sql("select concat(DX_C1, '|', DX_C2) from Devices where DeviceNr=95310;"))
            Assert.True(m.mEdit_Connect.Available)
            m.mEdit_Connect.PerformClick()
            Dim d = els5.My.MyProject.Forms.modemconnectF
            WaitFor(Function() d.lvDevices.ListItems.Count > 0)
            connected = d.Visible AndAlso Not m.Visible
            d.lvDevices.ListItems(0).Selected = True
            WithDialog("-", Nothing, Sub() d.cmdAction(2).PerformClick())
            d.cmdAction(6).PerformClick()
            WaitFor(Function() m.Visible)
        Finally
            els5.ELS_5.AUSSENSTELLEN = False : els5.LINE1.MultiLine = False
            m.tv1.FindNode("tvlv-geraet")?.Collapse()
        End Try
        Assert.True(connected)
        Assert.Equal("00953057", Sql("select TransponderSNr from Ereignisse where DeviceNr=95303;"))
        Assert.True(m.Visible)
    End Sub

    ' Config > Upgrade (a demo licence: licenseF first, then upgradeF with the serial typed in):
    ' the terms are shown and accepted; a serial typed in is refused, since no key can be checked
    ' here, and the dialog stays at its input.
    <Fact>
    Public Sub Upgrade_StopsAtTheLicenceCheck()
        Dim m = StartEls5()
        Dim terms As Boolean, stays As Boolean
        Dim maxLeser = els5.ELS_5.MAX_LESER
        els5.ELS_5.DEMO_VERSION = True
        Try
            WithDialog("licenseF", Sub(f)
                                       terms = True
                                       Post(f, Sub() CType(f, els5.licenseF).cmdOk.PerformClick())
                                   End Sub,
                       Sub() WithDialog("upgradeF", Sub(f)
                                                        Dim u = CType(f, els5.upgradeF)
                                                        u.txtUpg(0).Text = "95301-1234"
                                                        u.txtUpg(1).Text = "Firma 95301"
                                                        u.cmdOk.PerformClick()
                                                        stays = u.txtUpg(0).Visible
                                                        u.cmdEsc.PerformClick()
                                                    End Sub,
                                        Sub() m.mConfig_Upgrade.PerformClick(), DialogResult.No), DialogResult.No)
        Finally
            els5.ELS_5.DEMO_VERSION = False
        End Try
        Assert.True(terms)
        Assert.True(stays)
        Assert.Equal(maxLeser, els5.ELS_5.MAX_LESER)
    End Sub

End Class
