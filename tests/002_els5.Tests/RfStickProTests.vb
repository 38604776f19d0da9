Imports System.Windows.Forms
Imports Xunit

' Device > Write data (progselF, progdevF) to a PRO lock without an address goes over the RF stick
' (the stick stand-in on the device stand-in's radio port) on the stick's sync word, D391 after a
' start, which the lock 47:0096D391 (device 96791, its key stored as els5 keeps it) takes: the
' holiday periods of its calendar (P8), then the keys of the persons with a right on it; its
' version is stored (DX_S3) and the write stamped (DX_T2). Numbers 96700-96799 are this file's own.
<Collection("els5")>
Public Class RfStickProTests

    <Fact>
    Public Sub WriteData_ToAProLockOverTheRfStick_TakesItsHolidaysAndKeys()
        LoginAsAdmin("O")
        els5.My.MyProject.Forms.els5F.Show()
        Const LockKey As String = "00112233445566778899AABBCCDDEEFF"
        Dim aes As New AES128
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & devices.NetManager.Start({"0", "47:0096D391:" & LockKey}))
        Sql("delete from Devices where DeviceNr=96791;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr, DX_C1) values " &
            "(96791, '47', '0096D391', '', 'Lock 96791', 0, 1, 100, repeat('1', 16), repeat('1', 256), 967, '" & aes.Encrypt4_32(LockKey, aes.ELS2Key) & "');" &
            "delete from ftagkalender where FTagKalenderNr=967; delete from ferientage where FTagKalenderNr=967;" &
            "insert into ftagkalender (FTagKalenderNr, Beschreibung) values (967, 'Calendar 967');" &
            "insert into ferientage (DatumVon, DatumBis, FTagKalenderNr, Beschreibung) values (curdate() + interval 10 day, curdate() + interval 20 day, 967, 'Holidays 967');" &
            "delete from stamms where StammNr=96791; delete from device_rechte where StammNr=96791;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (96791, '00', '00', '00967077', 'Person 96791', 0, '2000-01-01', '2099-12-31', 0);" &
            "insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (96791, 96791, 0);")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        DeviceIpTests.Drive(New Dictionary(Of String, Action(Of Form)) From {
              {"progselF", Sub(f) CType(f, els5.progselF).cmdOk.PerformClick()}},
              Sub() els5.DEVICE1.Execute_Progdev("96791", "47", "<Lock 96791>"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("30 1", Sql("select concat(DX_S3, ' ', DX_T2 is not null) from Devices where DeviceNr=96791;"))
        Dim lock = devices.NetManager.Find(&H47, &H96D391UI)
        Dim d1 = Today.AddDays(10), d2 = Today.AddDays(20)
        Assert.Equal({CByte(d1.Day), CByte(d1.Month), CByte(d1.Year Mod 100), CByte(d2.Day), CByte(d2.Month), CByte(d2.Year Mod 100)}, lock.Conf(&HD0))
        Assert.Contains(lock.Keys, Function(k) k.Skip(1).Take(4).SequenceEqual(New Byte() {0, &H96, &H70, &H77}))
    End Sub

End Class
