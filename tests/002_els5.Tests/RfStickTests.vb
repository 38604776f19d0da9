Imports Xunit

' The broadcast path of 002's V2/5e radio devices: a device's broadcast comes through the stick
' stand-in to STKCom2Dll's receive thread; RFSTICK1 unpacks it with domcom5e, passes over other
' device types and hands the address bytes and broadcast data on (as waitbroadcast2F reads them).
<Collection("els5")>
Public Class RfStickTests

    Private Const CpuId As String = "0102030405060708090A0B0C"
    Private Const PubKey As String = "A1A2A3A4A5A6A7A8A9AAABACADAEAFB0B1B2B3B4B5B6B7B8B9BABBBCBDBEBFC0"

    ' The device side: a DIALOGS packet from typ/snr to 01FFFFFFFF with cmd 61 and its data.
    Friend Shared Function DevicePacket(ByVal typ As String, ByVal snr As String) As Byte()
        Dim dev As New domcom5e.domcom
        dev.Set_SourceDevice(Convert.ToByte(typ, 16), Convert.ToInt32(snr, 16))
        Dim data As String = typ & snr & CpuId & PubKey & "03" & "05000000" & "07000000" & "000001"
        Dim h As String = dev.Pack_PacketData(1, -1, &H61, &H80, data)
        Return Enumerable.Range(0, h.Length \ 2).Select(Function(i) Convert.ToByte(h.Substring(2 * i, 2), 16)).ToArray()
    End Function

    <Fact>
    Public Sub Broadcast_OfTheWantedType_IsCopiedAndDecoded()
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & devices.NetManager.Start({"0"}))
        DOMCOM1.domcom5e = New domcom5e.domcom
        RFSTICK1.stkcom2 = New STKCom2.STKCom2Dll()
        Dim regs() As Byte = Split(RFSTICK2.REGSET47_0, ".").Select(Function(x) Convert.ToByte(x, 16)).ToArray()
        Dim res As UInteger
        Assert.True(RFSTICK1.stkcom2.OpenPortNameAndInit("COM1", regs, {&H19, &H23, &H33, &H27, &H8F, &H3C, &H52, &H8C}, res, &HFFFF))
        RFSTICK1.stkcom2.SendRawPacket({&H10, 4}, 2, res, False)
        Threading.Thread.Sleep(300)
        Dim dataErr, upgErr, syncErr As Boolean, sync As Integer, cmd As Byte
        devices.RadioLink.Broadcast(DevicePacket("26", "00031234"), &HFFFF)
        Dim b() As Byte = RFSTICK1.Wait_BroadcastPacket2(800, New String("0"c, 24), "50.58.5C", dataErr, upgErr, syncErr, sync, cmd)
        Assert.Single(b)
        devices.RadioLink.Broadcast(DevicePacket("58", "00021234"), &HFFFF)
        b = RFSTICK1.Wait_BroadcastPacket2(3000, New String("0"c, 24), "50.58.5C", dataErr, upgErr, syncErr, sync, cmd)
        RFSTICK1.stkcom2.CleanUp()

        Assert.False(dataErr)
        Assert.Equal(&H61, CInt(cmd))
        Assert.Equal(&HFFFF, sync)
        Dim hex As String = MIFARE1.ByteArrayToHexAscii(b, False)
        Assert.Equal("01FFFFFFFF" & "5800021234", hex.Substring(0, 20))
        Dim bc As RFSTICK2.BroadcastDataType = RFSTICK1.Copy_BroadcastData(RFSTICK1.Build_BroadcastData(hex.Substring(20)))
        Assert.Equal("5800021234", bc._02_DEVICE_TYP_SNR)
        Assert.Equal(CpuId, bc._03_CPU_ID)
        Assert.Equal(PubKey, bc._04_KEY_DEV_PUB)
        Assert.Equal(5, bc._06_CNT_SM_DL)
        Assert.Equal(7, bc._07_CNT_SM_UL)
        Assert.Equal(1, bc._10_NONCE)
    End Sub

End Class
