Imports System.Windows.Forms
Imports Xunit

' The add-on module query of an OEM reader's record (type 15, device 96915; conf_zmF) against the
' device stand-in on 127.0.0.1:29810; numbers 96900-96999 are this file's own.
<Collection("els5")>
Public Class ZmUsbTests

    Private Shared Started As Boolean

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("Y")
        devices.NetManager.Start({"29810", "15:00096915"})
        Sql("delete from Devices where DeviceNr between 96900 and 96999; delete from IO_Device_OutputDesc where DeviceNr between 96900 and 96999;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr) values " &
            "(96915, '15', '00096915', '127.0.0.1', 29810, 'Reader 96915', 0, 1, 100, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender));")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
        els5.My.MyProject.Forms.els5F.mConfig_Device.PerformClick()
        Application.DoEvents()
    End Sub

    ' OEM reader (15), conf_zmF's module query (cmdZM: Q, then S8X): the modules fitted to the
    ' reader (a 2-output and a 4-output one) show in the first two slots, and OK stores them (DX_I4)
    ' with the reader's reply (DX_C1).
    <Fact>
    Public Sub OemModuleQuery_ShowsTheReadersModules()
        StartEls5()
        devices.NetManager.Find(&H15, &H96915UI).Modules = "31"
        Dim shown As String = ""
        ReaderConfigTests.Run(96915, "15", Function(d) d.cmdConfZMLE, "conf_zmF",
            Sub(f)
                Dim c = CType(f, els5.conf_zmF)
                c.cmdZM.PerformClick()
                shown = c.cb(1).SelectedIndex & " " & c.cb(2).SelectedIndex & " " & c.cb(3).SelectedIndex
                c.cmdOk.PerformClick()
            End Sub)
        Assert.Equal("1 2 0", shown)
        Assert.Equal("31 00003100000000000000", Sql("select concat(DX_I4, ' ', DX_C1) from Devices where DeviceNr=96915;"))
    End Sub

End Class
