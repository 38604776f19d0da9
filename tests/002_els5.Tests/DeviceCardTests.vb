Imports System.Windows.Forms
Imports Xunit

' The card, connect and upgrade jobs of els5 as its main window runs them, behind the licence
' (what a licensed admin login sets, no licence row), against the device stand-in on 127.0.0.1
' (a lock, type 11, serial 00953001, device 95301 of line 0; numbers 95301-95399 are this file's
' own).
<Collection("els5")>
Public Class DeviceCardTests
    Implements IClassFixture(Of SerialLine)

    ' The serial line of direct connect: COM14 (/dev/ttyS13), one end of a pty pair whose other
    ' end the stand-in serves.
    Public Class SerialLine
        Implements IDisposable
        Private ReadOnly Socat As Process = Process.Start("socat", "pty,link=/dev/ttyS13,raw,echo=0 pty,link=/tmp/devcards-ttyS13,raw,echo=0")
        Public Sub New()
            Do Until IO.File.Exists("/tmp/devcards-ttyS13") : Threading.Thread.Sleep(50) : Loop
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Socat.Kill()
        End Sub
    End Class

    Private Shared Port As Integer
    Private Shared ReadOnly Messages As New List(Of String)
    Private Shared Answer As DialogResult = DialogResult.Yes

    Private Shared Started As Boolean
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "C"
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.ELS_VERSION = True : els5.ELS_5.XXX_ELS_DEVICES = True : els5.ELS_5.MAX_PERSON = 1000
        els5.ELS_5.leser = els5.ELS_5.Read_VarConfig("C2", restricted)
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
        Port = devices.NetManager.Start({"0", "11:00953001", "11:00953002", "/tmp/devcards-ttyS13"})
        els5.LINE1.MultiLine = True
        Sql("delete from Devices where DeviceNr between 95301 and 95399;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(95301, '11', '00953001', '127.0.0.1', " & Port & ", 'Door 95301', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(95302, '11', '00953002', null, null, 'Door 95302', 0, 0, 100, repeat('1', 16), repeat('1', 256));")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Runs act on the first visible form of the given class while a modal dialog runs; message
    ' boxes get Answer where they ask (OK where not) and their texts are kept.
    Private Shared Sub WithDialog(formName As String, act As Action(Of Form), run As Action)
        Dim done As Boolean
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           f.DialogResult = If(f.Controls.Count > 1, Answer, DialogResult.OK)
                                       ElseIf f.GetType().Name = formName AndAlso Not done Then
                                           done = True
                                           act(f)
                                       End If
                                   Next
                               End Sub
            t.Start()
            run()
        End Using
    End Sub

    ' Picks device 95301 in the device choice (selectF) and confirms it.
    Private Shared Sub PickDevice(f As Form)
        Dim s = CType(f, els5.selectF)
        For i = 0 To s.lvSelect.ListItems.Count - 1
            s.lvSelect.ListItems(i).Selected = s.lvSelect.ListItems(i).Name.EndsWith("-95301")
        Next
        f.BeginInvoke(Sub() s.cmdOK.PerformClick())
    End Sub

    ' DomCom > Read cards (selectF, carddevF; els5 reads the device itself when the licence has no
    ' line online option): the key kept in the lock is read, stored as a person with its right
    ' on the lock and listed in cardreadF; DomCom > Show cards (cardshowF) shows it with its zone.
    <Fact>
    Public Sub ReadCards_TakesTheLocksKeyIntoTheDatabase()
        StartEls5()
        Sql("delete from device_rechte where DeviceNr=95301; delete from stamms where TransponderSNr='00953077';")
        devices.NetManager.Find(&H11, &H953001UI).Keys.Add({0, 0, &H95, &H30, &H77, 1})
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("selectF", AddressOf PickDevice, Sub() els5.My.MyProject.Forms.els5F.mDomCom_ReadCards.PerformClick())
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("ok", CStr(els5.My.MyProject.Forms.cardreadF.Tag))
        Assert.True(els5.My.MyProject.Forms.cardreadF.lvCardread.ItemExists("T-00.00953077.95301"))
        Assert.Equal("1", Sql("select r.ZeitzonenNr from stamms s join device_rechte r on r.StammNr=s.StammNr and r.DeviceNr=95301 where TransponderSNr='00953077';"))
        WithDialog("selectF", AddressOf PickDevice, Sub() els5.My.MyProject.Forms.els5F.mDomCom_ShowCards.PerformClick())
        Application.DoEvents()
        Dim shown = els5.My.MyProject.Forms.cardshowF.lvCardShow.ListItems.Cast(Of ListViewItem).Single(Function(i) i.Name.StartsWith("T-00.00953077-"))
        Assert.Equal("1", shown.SubItems(3).Text.Trim())
    End Sub

    ' Config > Upgrade (a demo licence: licenseF first, then upgradeF with the serial typed in):
    ' the terms are shown and accepted; a serial typed in is refused, since no key can be checked
    ' here, and the dialog stays at its input.
    <Fact>
    Public Sub Upgrade_StopsAtTheLicenceCheck()
        StartEls5()
        Dim terms As Boolean, stays As Boolean
        Dim maxLeser = els5.ELS_5.MAX_LESER
        els5.ELS_5.DEMO_VERSION = True
        Answer = DialogResult.No
        Try
            WithDialog("licenseF", Sub(f)
                                       terms = True
                                       f.BeginInvoke(Sub() CType(f, els5.licenseF).cmdOk.PerformClick())
                                   End Sub,
                       Sub() WithDialog("upgradeF", Sub(f)
                                                        Dim u = CType(f, els5.upgradeF)
                                                        u.txtUpg(0).Text = "95301-1234"
                                                        u.txtUpg(1).Text = "Firma 95301"
                                                        u.cmdOk.PerformClick()
                                                        stays = u.txtUpg(0).Visible
                                                        u.cmdEsc.PerformClick()
                                                    End Sub,
                                        Sub() els5.My.MyProject.Forms.els5F.mConfig_Upgrade.PerformClick()))
        Finally
            els5.ELS_5.DEMO_VERSION = False
            Answer = DialogResult.Yes
        End Try
        Assert.True(terms)
        Assert.True(stays)
        Assert.Equal(maxLeser, els5.ELS_5.MAX_LESER)
    End Sub

    ' Lets the main window's Timer1 run the command that a menu item started.
    Private Shared Sub Settle(Optional seconds As Double = 2)
        Dim t = Now.AddSeconds(seconds)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Edit > address mode (directconnectF) on a lock that is on no line (a line on another PC,
    ' els5line.ini MultiLine=1): the main window gives way to the dialog, which reads the lock's
    ' events over the serial line COM14 into quadalin.Ereignisse; Esc brings the main window back.
    <Fact>
    Public Sub DirectConnect_ReadsTheEventsOverTheSerialLine()
        StartEls5()
        Sql("delete from Ereignisse where DeviceNr=95302;")
        devices.NetManager.Find(&H11, &H953002UI).Present(1, &H953056UI)
        Dim m = els5.My.MyProject.Forms.els5F
        m.mConfig_Device.PerformClick()
        Settle()
        m.lv2.SelectedItems.Clear()
        Dim li = m.lv2.ListItems("D-11-95302")
        li.Selected = True : li.Focused = True
        m.lv2.DoClick(True)
        Assert.True(m.mEdit_HheldMode.Available)
        m.mEdit_HheldMode.PerformClick()
        Settle()
        Dim d = els5.My.MyProject.Forms.directconnectF
        Assert.True(d.Visible AndAlso Not m.Visible)
        d.cbCOM.SelectedIndex = 13
        WithDialog("-", Nothing, Sub() d.cmdAction(3).PerformClick())
        d.cmdEsc.PerformClick()
        Settle(1)
        Assert.Equal("00953056", Sql("select TransponderSNr from Ereignisse where DeviceNr=95302;"))
        Assert.True(m.Visible)
    End Sub

End Class
