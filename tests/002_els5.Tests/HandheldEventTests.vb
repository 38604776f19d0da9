Imports System.Windows.Forms
Imports Xunit

' Edit > Read events on a handheld, from els5's main window behind the licence, against the device
' stand-in on COM17 (/dev/ttyS16): handheld 96300 (type 04) was carried to lock 96301, which logged
' a key; numbers 96300-96399 are this file's own.
<Collection("els5")>
Public Class HandheldEventTests
    Implements IClassFixture(Of SerialLine)

    ' COM17 (/dev/ttyS16): one end of a pty pair whose other end the stand-in serves.
    Public Class SerialLine
        Inherits PtyPair
        Public Sub New()
            MyBase.New("/dev/ttyS16", "/tmp/hhevents-ttyS16")
        End Sub
    End Class

    ' Config > Devices > programming devices, the handheld picked, Edit > Read events (eventF over
    ' COM17): the handheld's new version is stored (DX_S3) on the connection the readout holds,
    ' it names the lock with events, the lock picked, its event record is stored in Ereignisse and
    ' the history shows it; the handheld then drops the events it handed over.
    <Fact>
    Public Sub ReadEvents_FromTheHandheld_StoresTheLocksEvent()
        LoginAsAdmin("W")
        devices.NetManager.Start({"0", "04:00963000", "11:00963001", "/tmp/hhevents-ttyS16"})
        Sql("delete from Devices where DeviceNr between 96300 and 96399; delete from Device_Zuordnung where HandheldNr between 96300 and 96399; delete from Ereignisse where DeviceNr between 96300 and 96399;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(96300, '04', '00963000', 'Handheld 96300', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(96301, '11', '00963001', 'Door 96301', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            "insert into Device_Zuordnung (HandheldNr, DeviceNr) values (96300, 96301);")
        Dim hh = devices.NetManager.Find(4, &H963000UI)
        hh.Carried("S 11-00-96-30-01") = Text.Encoding.ASCII.GetBytes("DOOR 96301")
        devices.NetManager.Find(&H11, &H963001UI).Present(1, &H963050UI)
        els5.DOMCOM1.xxCOM(1) = 17
        Sql("update Devices set DX_S3=null where DeviceNr=96300;")
        Dim shown As String = HandheldOldTests.Run(96300, "04", Function(m) m.mEdit_ReadEvents)
        Assert.Equal("30", Sql("select DX_S3 from Devices where DeviceNr=96300;"))
        Assert.Equal("00963050", Sql("select TransponderSNr from Ereignisse where DeviceNr=96301;"))
        Assert.Contains("11.00963001", shown)
        Assert.False(hh.Logged.ContainsKey("11-00-96-30-01"))
    End Sub

    ' An MF handheld's event record as the readout translates it (TranslateFromMifareEvent):
    ' InfoTyp 118 with info 1 (top bits of byte 2) is relay 2's automatic disable, event 184 at
    ' log level 0.
    <Fact>
    Public Sub MfEvent_Relay2AutomaticDisable_IsEvent184()
        Dim buf(15) As Byte, logNr As Integer, info As String = ""
        buf(1) = 118 : buf(2) = &H20
        Assert.Equal(184, els5.MIFARE1.TranslateFromMifareEvent(buf, logNr, "26", info, ""))
        Assert.Equal(0, logNr)
    End Sub

End Class
