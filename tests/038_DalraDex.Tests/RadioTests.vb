Imports Xunit

' The RF stick path of 002 (DOMCOM1.DomCom5AndDalraDex Send_DalraDex): 001 builds the radio packet, DalraDexDll
' sends it through the stick stand-in to a PRO lock of the device stand-in and checks the answer.
Public Class RadioTests

    Private Const Key As String = "00112233445566778899AABBCCDDEEFF"

    Private Shared Function Stick(ByVal dev As String) As DalraDex.DalraDexDll
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & devices.NetManager.Start({"0", dev}))
        Dim s As New DalraDex.DalraDexDll()
        Dim regs() As Byte = Split("06.2E.00.01.D3.91.FF.A4.45.00.00.0A.00.21.65.6A.3C.C6.16.32.F8.56.07.00.18.1D.1C.07.05.B3.87.6B.F8.B6.17.EA.2A.00.1F.41.00.59.7F.3F.88.31.09", ".").Select(Function(x) Convert.ToByte(x, 16)).ToArray()
        Dim res As UInteger
        Assert.True(s.OpenPortNameAndInit("COM1", regs, {&H19, &H23, &H33, &H27, &H8F, &H3C, &H52, &H8C}, res, &HD391))
        Return s
    End Function

    ' As Send_DalraDex: build with 001, send with the sequence numbers it returns, read the reply.
    Private Shared Function Send(ByVal s As DalraDex.DalraDexDll, ByVal d As dalvobex.domcom, ByVal cmd As Char, ByVal sync As Integer, ByVal recv() As Byte, ByRef err As UInteger) As Boolean
        Dim buf(255) As Byte
        Dim rfSeq As Byte, aesSeq, xwait As Integer
        If s.ReadSyncWordX() <> sync Then s.WriteSyncWord(CUShort(sync), err)
        d.Build_PRO_RFCommand(&H47, &H21234, CByte(Asc(cmd)), 0, sync, buf, rfSeq, aesSeq, xwait)
        Return s.SendCmdPacket(255, buf, buf(0) + 1, err, recv, 1000, False, rfSeq, aesSeq)
    End Function

    <Fact>
    Public Sub RadioCommand_MemoryWrittenIsReadBack()
        Dim s As DalraDex.DalraDexDll = Stick("47:00021234:" & Key)
        Dim d As New dalvobex.domcom
        d.PRO_SetAESKeyBuf32(Key)
        s.AESKey32 = Key
        Dim recv(255) As Byte, err As UInteger
        d.Set_EpromAddr(20, &H123)
        d.Set_EpromHexBuf("000102030405060708090A0B0C0D0E0F10111213")
        Assert.True(Send(s, d, "B"c, &H1234, recv, err))
        Assert.Equal(0, CInt(recv(1)))
        d.Set_EpromAddr(4, &H131)
        Assert.True(Send(s, d, "C"c, &H1234, recv, err))
        Assert.Equal(0UI, err)
        Assert.Equal("0E0F1011", d.Build_PRO_RFReturnData(CByte(Asc("C"c)), recv, recv(2)))
        s.CleanUp()
    End Sub

    ' An answer that the stick's key does not decrypt is refused; a lock out of reach gives no Phy-ACK.
    <Fact>
    Public Sub RadioCommand_WrongKeyOrSyncWordFails()
        Dim s As DalraDex.DalraDexDll = Stick("47:00025678:" & Key)
        Dim d As New dalvobex.domcom
        d.PRO_SetAESKeyBuf32(Key)
        s.AESKey32 = "FF112233445566778899AABBCCDDEEFF"
        Dim recv(255) As Byte, err As UInteger
        d.Set_EpromAddr(4, &H131)
        Assert.False(Send(s, d, "C"c, &H5678, recv, err))
        Assert.Equal(&H30001000UI, err And &HFFFFF000UI)
        Assert.False(Send(s, d, "C"c, &H5679, recv, err))
        Assert.Equal(&H2000000AUI, err)
        s.CleanUp()
    End Sub

End Class
