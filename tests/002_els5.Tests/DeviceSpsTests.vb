Imports System.Windows.Forms
Imports Xunit

' deviceF's IO config button (cmdConfigSPS) as the main window runs it: Config > devices, Edit >
' Edit on an MFS lock (type 12, serial 00956001, device 95601) whose address is the device
' stand-in on 127.0.0.1; numbers 95601-95699 are this file's own.
<Collection("els5")>
Public Class DeviceSpsTests

    Private Shared ReadOnly Errors As New List(Of String)
    Private Shared ReadOnly Boxes As New List(Of String)

    ' Config > devices, Edit > Edit, the IO config button: the record is saved and the data
    ' written to the lock through progselF.
    <Fact>
    Public Sub ConfigSps_SavesAndWritesTheLock()
        AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "S"
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.ELS_VERSION = True : els5.ELS_5.XXX_ELS_DEVICES = True
        els5.ELS_5.leser = els5.ELS_5.Read_VarConfig("C2", restricted)
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
        Dim port = devices.NetManager.Start({"29601", "12:00956001"})
        Sql("delete from Devices where DeviceNr between 95601 and 95699;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr) values " &
            "(95601, '12', '00956001', '127.0.0.1', " & port & ", 'Door 95601', 0, 1, 100, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender));")
        Dim m = els5.My.MyProject.Forms.els5F
        m.Show()
        Application.DoEvents()
        m.mConfig_Device.PerformClick()
        Application.DoEvents()
        els5.ELS_5.ELSLINE_ONLINE2 = False
        els5.ELS_5.SelectedKey = "ge12_95601"
        Dim done As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Not f.Visible OrElse done.Contains(f) Then Continue For
                                           Console.WriteLine("FORM " & f.GetType().Name)
                                           If f.GetType().Name.Contains("MessageBox") Then
                                               Boxes.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)))
                                               f.DialogResult = If(f.Controls.Cast(Of Control).Any(Function(c) c.Text.Contains("Yes")), DialogResult.Yes, DialogResult.OK)
                                           ElseIf TypeOf f Is els5.deviceF Then
                                               done.Add(f)
                                               Dim d = CType(f, els5.deviceF)
                                               f.BeginInvoke(Sub()
                                                                 d.txtEdit(1).Text = "Door 95601 IO"
                                                                 Dim page = d.cmdConfigSPS.Parent
                                                                 Do Until TypeOf page Is TabPage
                                                                     page = page.Parent
                                                                 Loop
                                                                 CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
                                                                 Console.WriteLine("SPS " & d.cmdConfigSPS.Enabled & " " & d.cmdConfigSPS.Visible & " " & d.cbSPSConfig.Items.Count)
                                                                 d.cmdConfigSPS.PerformClick()
                                                                 Console.WriteLine("SPS done")
                                                                 d.cmdEsc.PerformClick()
                                                             End Sub)
                                           ElseIf TypeOf f Is els5.progselF Then
                                               done.Add(f)
                                               f.BeginInvoke(Sub() CType(f, els5.progselF).cmdOk.PerformClick())
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1)
        End Using
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Console.WriteLine("BOXES: " & String.Join(" | ", Boxes))
        Assert.Empty(Errors)
        Assert.Equal("Door 95601 IO", Sql("select Beschreibung from Devices where DeviceNr=95601;"))
    End Sub

End Class
