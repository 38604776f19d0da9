Imports System.Windows.Forms
Imports Xunit

' The device writes of the ACM MF terminals (26, 2E, 2F) once they are coupled as a user couples
' them: the IP configuration (conf_ipmfF) first, then the dialog's write and read on the device
' stand-in at 127.0.0.3:29750 (els5.ini [UDP_Settings] UDP_DevicePort 29750 meanwhile), without
' the licence's line online option, so els5 writes itself; devices 96200-96299 are this file's own.
<Collection("els5")>
Public Class DeviceMfKeyTests

    Private Shared Started As Boolean

    ' Device nr (type typ, serial 000nr) in the database and coupled by conf_ipmfF; els5 started once.
    Private Shared Sub AddCoupledDevice(nr As Integer, typ As String)
        If Not Started Then
            Started = True
            LoginAsAdmin("V")
            Assert.True(els5.DOMCOM1.Create_DomCom())
            devices.NetManager.Start({"127.0.0.3:29750", "26:00096201", "2E:00096202", "2F:00096203"})
            els5.My.MyProject.Forms.els5F.Show()
            Application.DoEvents()
        End If
        Sql("delete from Devices where DeviceNr=" & nr & "; delete from Device_OtherData where DeviceNr=" & nr & ";" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, DX_S0, DX_I1, DX_I2, SP_EreigLogs, SP_Ereignis, FTagKalenderNr) values " &
            "(" & nr & ", '" & typ & "', '000" & nr & "', '127.0.0.3', 29750, 'Terminal " & nr & "', 0, 1, 100, 7, -256, 0, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender));")
        Run(nr, typ, Function(d) d.cmdConfigIPDevice, "conf_ipmfF",
            Sub(f)
                Dim c = CType(f, els5.conf_ipmfF)
                c.cmdConfig.PerformClick()
                c.cmdEsc.PerformClick()
            End Sub)
        Assert.Equal("88", Sql("select length(DX_C1) from Devices where DeviceNr=" & nr & ";"))
    End Sub

    ' ReaderConfigTests' driver, with els5.ini [UDP_Settings] UDP_DevicePort at the stand-in's port meanwhile.
    Private Shared Sub Run(nr As Integer, typ As String, button As Func(Of els5.deviceF, Button), dialog As String, act As Action(Of Form))
        Dim ini = els5.ELS_5.ELS5_Inifile
        els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "29750")
        Try
            ReaderConfigTests.Run(nr, typ, button, dialog, act)
        Finally
            els5.ELS_5.WriteIniString(ini, "UDP_Settings", "UDP_DevicePort", "47138")
        End Try
    End Sub

    ' ACM MF terminal (26), conf_lemfF: Program sends the extra reader (XA*, T6*) to the coupled
    ' terminal, and the reader query (U*, YA*) reads it back from it.
    <Fact>
    Public Sub AcmMfReaders_AreProgrammedAndReadBack()
        AddCoupledDevice(96201, "26")
        Dim read As String = ""
        Run(96201, "26", Function(d) d.cmdConfZMLE, "conf_lemfF",
            Sub(f)
                Dim c = CType(f, els5.conf_lemfF)
                c.txtDesc(0).Text = "Entry 96201"
                c.txtSNr(0).Text = "00962011"
                c.cmdProg.PerformClick()
                c.txtSNr(0).Text = ""
                c.cmdLE.PerformClick()
                read = c.txtSNr(0).Text & " " & c.lblInfo(0).Text
                c.cmdEsc.PerformClick()
            End Sub)
        Assert.Equal("00962011 " & els5.ELS_5.LG(13) & " -> " & els5.ELS_5.LG(9), read)
    End Sub

    ' ACM IO terminal (2E), validconfigF: Write sends the validity as the terminal's profile (CA*),
    ' Read takes it back from it (DA*).
    <Fact>
    Public Sub AcmIoValidity_IsWrittenAndReadBack()
        AddCoupledDevice(96202, "2E")
        Dim read As String = ""
        Run(96202, "2E", Function(d) d.cmdRFIO, "validconfigF",
            Sub(f)
                Dim c = CType(f, els5.validconfigF)
                c.optHours.Checked = True
                c.txtHours.Text = "12"
                c.cmdWrite.PerformClick()
                c.txtHours.Text = ""
                c.cmdRead.PerformClick()
                read = c.txtHours.Text
                c.Close()
            End Sub)
        Assert.Equal("12", read)
    End Sub

    ' ACM ITT terminal (2F), validconfig3F: Write sends the offline validity to the terminal, Read
    ' takes it back from it.
    <Fact>
    Public Sub AcmIttValidity_IsWrittenAndReadBack()
        AddCoupledDevice(96203, "2F")
        Dim read As String = ""
        Run(96203, "2F", Function(d) d.cmdRFIO, "validconfig3F",
            Sub(f)
                Dim c = CType(f, els5.validconfig3F)
                c.optHhmmX.Checked = True
                c.txtHhmmX.Text = "08:30"
                c.cmdWrite.PerformClick()
                c.txtHhmmX.Text = ""
                c.cmdRead.PerformClick()
                read = c.txtHhmmX.Text
                c.Close()
            End Sub)
        Assert.Equal("08:30", read)
    End Sub

End Class
