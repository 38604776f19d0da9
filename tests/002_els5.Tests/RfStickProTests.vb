Imports System.Windows.Forms
Imports Xunit

' Device > Write data (progselF, progdevF) to a PRO lock without an address goes over the RF stick
' (the stick stand-in on the device stand-in's radio port) on the stick's sync word, D391 after a
' start, which the lock 47:0096D391 (device 96791, its key stored as els5 keeps it) takes; its
' version is stored (DX_S3) and the write stamped (DX_T2). Numbers 96700-96799 are this file's own.
<Collection("els5")>
Public Class RfStickProTests

    <Fact>
    Public Sub WriteData_ToAProLockOverTheRfStick_Completes()
        LoginAsAdmin("O")
        els5.My.MyProject.Forms.els5F.Show()
        Const LockKey As String = "00112233445566778899AABBCCDDEEFF"
        Dim aes As New AES128
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & devices.NetManager.Start({"0", "47:0096D391:" & LockKey}))
        Sql("delete from Devices where DeviceNr=96791;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr, DX_C1) values " &
            "(96791, '47', '0096D391', '', 'Lock 96791', 0, 1, 100, repeat('1', 16), repeat('1', 256), 1, '" & aes.Encrypt4_32(LockKey, aes.ELS2Key) & "');")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"progselF", Sub(f) CType(f, els5.progselF).cmdOk.PerformClick()}},
              Sub() els5.DEVICE1.Execute_Progdev("96791", "47", "<Lock 96791>"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("30 1", Sql("select concat(DX_S3, ' ', DX_T2 is not null) from Devices where DeviceNr=96791;"))
    End Sub

End Class
