Imports System.Windows.Forms
Imports Xunit

' deviceF's IO config button (cmdConfigSPS) as the main window runs it: Config > devices, Edit >
' Edit on an MFS lock (type 12, serial 00956001, device 95601) whose address is the device
' stand-in on 127.0.0.1; numbers 95601-95699 are this file's own.
<Collection("els5")>
Public Class DeviceSpsTests

    Private Shared ReadOnly Errors As New List(Of String)

    ' Config > devices, Edit > Edit, the IO config button on the Switch tab: the changed record is
    ' saved, and progselF/progdevF write the lock's IO config (95601: zone block F8, logic tables
    ' G8) to it. The stand-in listens below 32768, the highest port deviceF's OK takes.
    <Fact>
    Public Sub ConfigSps_SavesAndWritesTheLock()
        AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
        LoginAsAdmin("S")
        Dim port = devices.NetManager.Start({"29601", "12:00956001"})
        Sql("delete from Devices where DeviceNr between 95601 and 95699;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr) values " &
            "(95601, '12', '00956001', '127.0.0.1', " & port & ", 'Door 95601', 0, 1, 100, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender));" &
            "delete from sps_config where SPS_ConfigNr=95601; delete from mfs_sps_zuordnung where DeviceNr=95601;" &
            "insert into sps_config (SPS_ConfigNr, Beschreibung, TAB_VZ, TAB_UND, TAB_UNDINV, TAB_ODER, TAB_ODERINV) values (95601, 'IO 95601', repeat('A', 18), repeat('1', 83), repeat('2', 83), repeat('3', 83), repeat('4', 83));" &
            "insert into mfs_sps_zuordnung (DeviceNr, SPS_ConfigNr, ZeitzonenNr, Z1, Z2, Z3, Z4) values (95601, 95601, 0, 0, 0, 0, 0);")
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
                                           If f.GetType().Name.Contains("MessageBox") Then
                                               f.DialogResult = BoxAnswer(f)
                                           ElseIf TypeOf f Is els5.deviceF Then
                                               done.Add(f)
                                               Dim d = CType(f, els5.deviceF)
                                               Post(f, Sub()
                                                                 d.txtEdit(1).Text = "Door 95601 IO"
                                                                 Dim page = d.cmdConfigSPS.Parent
                                                                 Do Until TypeOf page Is TabPage
                                                                     page = page.Parent
                                                                 Loop
                                                                 CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
                                                                 d.cmdConfigSPS.PerformClick()
                                                                 d.cmdEsc.PerformClick()
                                                             End Sub)
                                           ElseIf TypeOf f Is els5.progselF Then
                                               done.Add(f)
                                               Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick())
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            DeviceProperties()
        End Using
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Empty(Errors)
        Assert.Equal("Door 95601 IO", Sql("select Beschreibung from Devices where DeviceNr=95601;"))
        Dim lock = devices.NetManager.Find(&H12, &H956001UI)
        Assert.Equal({&HAA, &HAA, &HAA, &HAA, &HAA, &HAA, &HAA, &HAA, 0}, lock.Conf(&HC6).Select(Function(b) CInt(b)))
        Assert.Equal({1, &H33, &H33}, lock.Conf(&HC7).Take(3).Select(Function(b) CInt(b)))
    End Sub

End Class
