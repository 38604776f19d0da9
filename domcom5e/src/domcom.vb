' domcom5e.domcom: the device library for the UDP, RF and Mifare devices (types 26, 28, 2D-2F, 48,
' 50, 53, 58, 5C, 62, 6D, 71), written from what 002_els5 and 004_els5line call. A command goes out
' as a DIALOGS packet (vbntsvc5.dll DIALOGS_packPacket4: destination, source, packet type, timeout,
' cmd | LEN | data, nonce of time and packet counter, CRC-16) over the socket, RF stick, serial or
' USB object the caller hands in; the reply (cmd | LEN | status | data) is unpacked the same way.
' The routing info handed to the packet functions holds the RTI_* settings and the shared key.
' Keys are agreed by X25519 (32-byte keys as 64 hex digits) from BouncyCastle, as Mono has no
' managed ECDiffieHellman; with RTI_Crypto the packet's data is encrypted with the agreed key. A device side unpacks a request with Unpack_PacketData and builds its
' reply with Pack_PacketData.
Option Strict Off
Option Explicit On

Public Class domcom

    Private Declare Function DIALOGS_packPacket4 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal subcnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data_0 As Byte, ByVal packet_data_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Private Declare Function DIALOGS_unpackPacket4 Lib "vbntsvc5.dll" (ByRef pDataBuf_0 As Byte, ByVal iDataBufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByRef packet_timeout As Integer, ByRef pTypSnr_0 As Byte, ByRef pNonce_0 As Byte) As Integer

    ' Return codes of Send_Command; a positive value is the status byte of the device's reply.
    Public Const rcOK As Integer = 0
    Public Const rcTimeout As Integer = -2
    Public Const rcChkError As Integer = -3
    Public Const rcNoCommObject As Integer = -9
    Public Const rcStickError As Integer = -11
    Public Const rcNewerVersionExists As Integer = 3

    Public Event BeforeSendData(ByVal SendData As String)
    Public Event BeforeSendData2(ByVal RecvData As String)
    Public Event ReceivedData(ByVal RecvData As String)
    Public Event ReceivedDataInfo(ByVal RecvDataInfo As String)

    ' Links: Socket_Object sylevio.xsock or skwsock5.xsock, Comm_Object skwcomm4.xcomm, RF_Object
    ' the RF stick (STKCom2Dll), USB_Object the USB device channel. All are used late bound.
    Public Property Socket_Object As Object
    Public Property Comm_Object As Object
    Public Property RF_Object As Object
    Public Property USB_Object As Object

    Public Property DebugMode As Boolean
    Public Property ScrollLockEnabled As Boolean
    Public Property RF_SendWithoutWOR As Boolean
    ' The next Send_Command repeats the last one and sends it with the same packet counter.
    Public Property NextIsPacketRetry As Boolean

    Public Property RTI_PublicKey32 As String = New String("0"c, 64)
    Public Property RTI_SharedKey32 As String = New String("0"c, 64)
    Public Property RTI_PacketCounter As Integer
    Public Property RTI_AutoIncrPacketCounter As Boolean
    Public Property RTI_AliveTime As Integer
    Public Property RTI_Crypto As Byte
    Public Property RTI_Signature As Byte
    Public Property RTI_NonceEnabled As Boolean
    Public Property RTI_Interface As Byte
    Public Property RTI_InterfaceData6 As String = "0100FFFF0000"

    Private SourceTyp As Byte = 1
    Private SourceSNr As Integer = -1
    Private RTI_Rights As Byte = 1
    Private LastCounter As Integer
    Private _DLL_Mode As Integer

    Private DataLen As Integer
    Private DataAddr As Integer = -1
    Private DataBuf(255) As Byte
    Private LastRecv As String = ""

    ' The shared keys of the ACM RF NetManagers, one entry per device index.
    Private RfnmSNr(0) As String
    Private RfnmKey(0) As String
    Private RfnmIndex As Integer

    ' 001's class, for the code both libraries share.
    Private ReadOnly dalvobex1 As New Global.dalvobex.domcom

#Region "data"
    ''' <summary>
    ''' The length of the data that the next command sends; the address is kept, -1 for none.
    ''' </summary>
    Public Sub Set_DataAddr(ByVal dLen As Integer, ByVal dAddr As Integer)
        DataLen = dLen
        DataAddr = dAddr
    End Sub

    Public Sub Get_DataAddr(ByRef dLen As Byte, ByRef dAddr As Integer)
        dLen = CByte(DataLen And 255)
        dAddr = DataAddr
    End Sub

    ''' <summary>The data of the next command as hex text, two digits a byte.</summary>
    Public Sub Set_DataHexBuf(ByVal hexData As String)
        Dim b() As Byte = HexToBytes(hexData)
        Array.Copy(b, DataBuf, Math.Min(b.Length, DataBuf.Length))
    End Sub

    Public Sub Get_DataHexBuf(ByVal dLen As Integer, ByRef buf() As Byte)
        Array.Copy(DataBuf, buf, Math.Min(dLen, buf.Length))
    End Sub

    Public Function Get_RecvBufDebug() As String
        If DebugMode Then Return LastRecv
        Return "<no debug>"
    End Function
#End Region

#Region "routing"
    ''' <summary>Type and serial number joined by a dot, as "01.0000ABCD".</summary>
    Public Function Get_SourceDevice() As String
        Return SourceTyp.ToString("X2") & "." & SourceSNr.ToString("X8")
    End Function

    Public Sub Get_SourceDevice(ByRef sTyp As Byte, ByRef sNum As Integer)
        sTyp = SourceTyp
        sNum = SourceSNr
    End Sub

    ''' <summary>
    ''' Also sets the rights of the routing info: type 1 gives 1, &amp;H90 gives 0, any other 2.
    ''' </summary>
    Public Sub Set_SourceDevice(ByVal sTyp As Byte, Optional ByVal sNum As Integer = -1)
        SourceTyp = sTyp
        SourceSNr = sNum
        Select Case sTyp
            Case 1
                RTI_Rights = 1
            Case &H90
                RTI_Rights = 0
            Case Else
                RTI_Rights = 2
        End Select
    End Sub

    Public Property DLL_Mode As Integer
        Get
            Return _DLL_Mode
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case 0 To 2
                    _DLL_Mode = value
                Case Else
                    Err.Raise(vbObjectError + 100, "100", "Valid range for DLL_Mode: 0-2")
            End Select
        End Set
    End Property

    Public WriteOnly Property ACM_RFNM_SharedKeyCount As Integer
        Set(ByVal value As Integer)
            ReDim Preserve RfnmSNr(Math.Max(value, 0))
            ReDim Preserve RfnmKey(Math.Max(value, 0))
        End Set
    End Property

    Public Property ACM_RFNM_SharedKeyIndex As Integer
        Get
            Return RfnmIndex
        End Get
        Set(ByVal value As Integer)
            If value > UBound(RfnmSNr) Then ACM_RFNM_SharedKeyCount = value
            RfnmIndex = value
        End Set
    End Property

    Public Property ACM_RFNM_SNrBuf8 As String
        Get
            Return RfnmSNr(RfnmIndex) & ""
        End Get
        Set(ByVal value As String)
            RfnmSNr(RfnmIndex) = value
        End Set
    End Property

    Public Property ACM_RFNM_SharedKeyBuf64 As String
        Get
            Return RfnmKey(RfnmIndex) & ""
        End Get
        Set(ByVal value As String)
            RfnmKey(RfnmIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' 84 bytes: 0 type, 1-4 serial (high first), 5-36 public key, 37-40 alive time (low first),
    ''' 41 crypto, 42 signature, 43 nonce, 44 rights, 45 interface, 46-51 interface data, 52-83
    ''' shared key.
    ''' </summary>
    Private Function Build_RoutingInfo(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer) As Byte()
        Dim rinfo(83) As Byte
        rinfo(0) = DeviceTyp
        Array.Copy(TypSNr(DeviceTyp, DeviceSNr), 1, rinfo, 1, 4)
        Array.Copy(HexToBytes(RTI_PublicKey32, 32), 0, rinfo, 5, 32)
        Array.Copy(BitConverter.GetBytes(RTI_AliveTime), 0, rinfo, 37, 4)
        rinfo(41) = RTI_Crypto
        rinfo(42) = RTI_Signature
        rinfo(43) = If(RTI_NonceEnabled, CByte(1), CByte(0))
        rinfo(44) = RTI_Rights
        rinfo(45) = RTI_Interface
        Array.Copy(HexToBytes(RTI_InterfaceData6, 6), 0, rinfo, 46, 6)
        Array.Copy(HexToBytes(RTI_SharedKey32, 32), 0, rinfo, 52, 32)
        Return rinfo
    End Function
#End Region

#Region "keys"
    ''' <summary>The X25519 public key of a private key; both 64 hex digits.</summary>
    Public Function Create_PublicFromPrivateKey(ByVal PrivateKey As String) As String
        Dim priv As New X25519PrivateKeyParameters(HexToBytes(PrivateKey, 32), 0)
        Return BytesToHex(priv.GeneratePublicKey().GetEncoded())
    End Function

    ''' <summary>The key that both sides get from their private key and the other's public key.</summary>
    Public Function Create_SharedFromPublicAndPrivateKey(ByVal PublicKey As String, ByVal PrivateKey As String) As String
        Dim agree As New X25519Agreement
        Dim sharedKey(31) As Byte
        agree.Init(New X25519PrivateKeyParameters(HexToBytes(PrivateKey, 32), 0))
        agree.CalculateAgreement(New X25519PublicKeyParameters(HexToBytes(PublicKey, 32), 0), sharedKey, 0)
        Return BytesToHex(sharedKey)
    End Function
#End Region

#Region "packets"
    ''' <summary>
    ''' Packs cmd | LEN | [status] | data for the device DeviceTyp/DeviceSNr with this side as the
    ''' source; an empty string when it does not fit.
    ''' </summary>
    Private Function PackPacket(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal bCmd As Byte, ByVal bStat As Byte, ByVal data() As Byte, ByVal timeout As Integer) As String
        Dim buf(299) As Byte
        Dim hasStat As Integer = If(bStat = &H80, 0, 1)
        Dim pkt(data.Length + 1 + hasStat) As Byte
        pkt(0) = bCmd
        pkt(1) = CByte(data.Length And 255)
        If hasStat = 1 Then pkt(2) = bStat
        Array.Copy(data, 0, pkt, 2 + hasStat, data.Length)
        RaiseEvent BeforeSendData2(Chr(pkt.Length) & BytesToString(pkt, pkt.Length))

        Dim cnt As Integer = RTI_PacketCounter
        If NextIsPacketRetry Then
            cnt = LastCounter
            NextIsPacketRetry = False
        ElseIf RTI_AutoIncrPacketCounter Then
            RTI_PacketCounter += 1
        End If
        LastCounter = cnt

        Dim routing() As Byte = Build_RoutingInfo(DeviceTyp, DeviceSNr)
        Dim self() As Byte = TypSNr(SourceTyp, SourceSNr)
        Dim pktType As Byte = If(RTI_Crypto <> 0, CByte(5), CByte(0))
        Dim t As Long = UtcSeconds()
        If RTI_Crypto <> 0 Then Crypt(pkt, pkt.Length, BitConverter.GetBytes(t).Concat(BitConverter.GetBytes(cnt)).Concat(New Byte(3) {}).ToArray())
        Dim n As Integer = DIALOGS_packPacket4(buf(0), buf.Length, routing(0), t, cnt, 0, CByte(Math.Min(timeout \ 100, 255)), pktType, pkt(0), pkt.Length, self(0))
        If n <= 0 Then Return ""
        Return BytesToString(buf, n)
    End Function

    ''' <summary>
    ''' Unpacks a packet into cmd | LEN | data...; the count of bytes, negative when it is broken.
    ''' An encrypted packet (packet type bit 0) is decrypted with RTI_SharedKey32; -4 when its
    ''' LEN does not fit then (another key).
    ''' </summary>
    Private Function UnpackPacket(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal inbuf() As Byte, ByRef outbuf() As Byte) As Integer
        Dim routing() As Byte = Build_RoutingInfo(DeviceTyp, DeviceSNr)
        Dim self() As Byte = TypSNr(SourceTyp, SourceSNr)
        Dim nonce(15) As Byte
        Dim tmo As Integer
        ReDim outbuf(255)
        If inbuf.Length = 0 Then Return -1
        Dim n As Integer = DIALOGS_unpackPacket4(outbuf(0), outbuf.Length, inbuf(0), inbuf.Length, routing(0), UtcSeconds(), tmo, self(0), nonce(0))
        If n > 0 AndAlso (inbuf(10) And 1) = 1 Then
            Crypt(outbuf, n, nonce)
            If n - outbuf(1) < 2 OrElse n - outbuf(1) > 3 Then Return -4
        End If
        Return n
    End Function

    ''' <summary>
    ''' RTI_Crypto's encryption of cmd | LEN | data with the shared key: AES in counter mode, the
    ''' counter block the packet's nonce (time, counter, subcounter, low byte first) with the
    ''' block number in its last byte. Its own inverse.
    ''' </summary>
    Private Sub Crypt(ByVal b() As Byte, ByVal n As Integer, ByVal nonce() As Byte)
        Using c As Aes = Aes.Create()
            c.Mode = CipherMode.ECB
            c.Padding = PaddingMode.None
            c.Key = HexToBytes(RTI_SharedKey32, 32)
            Dim enc As ICryptoTransform = c.CreateEncryptor()
            Dim ctr(15) As Byte, ks(15) As Byte
            For i As Integer = 0 To n - 1
                If i Mod 16 = 0 Then
                    Array.Copy(nonce, ctr, 16)
                    ctr(15) = ctr(15) Xor CByte((i \ 16) And 255)
                    enc.TransformBlock(ctr, 0, 16, ks, 0)
                End If
                b(i) = b(i) Xor ks(i Mod 16)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Unpacks pktData (hex) from DeviceTyp/DeviceSNr; only in DLL_Mode 1. bStat &amp;H80 means the
    ''' packet has no status byte; otherwise bStat gets it. retinfo gets the data as hex, or the
    ''' error; -3 for a broken packet.
    ''' </summary>
    Public Function Unpack_PacketData(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal pktData As String, ByRef bCmd As Byte, ByRef bStat As Byte, ByRef retinfo As String) As Integer
        If _DLL_Mode <> 1 Then Err.Raise(5)
        Dim b() As Byte = Nothing
        Dim rc As Integer = UnpackPacket(DeviceTyp, DeviceSNr, HexToBytes(pktData), b)
        If rc < 0 Then
            retinfo = "Unpack error code: " & CStr(rc)
            Return -3
        End If
        bCmd = b(0)
        Dim pos As Integer = 3
        If bStat = &H80 Then
            pos = 2
        Else
            bStat = b(2)
        End If
        retinfo = ""
        For j As Integer = pos To rc - 1
            retinfo = retinfo & b(j).ToString("X2")
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The device side's reply to Unpack_PacketData: a packet (hex) of cmd | LEN | status | data
    ''' (no status byte when bStat is &amp;H80) for DeviceTyp/DeviceSNr, from the source device.
    ''' </summary>
    Public Function Pack_PacketData(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal bCmd As Byte, ByVal bStat As Byte, ByVal dataHex As String) As String
        Return BytesToHex(StringToBytes(PackPacket(DeviceTyp, DeviceSNr, bCmd, bStat, HexToBytes(dataHex), 0)))
    End Function
#End Region

#Region "send"
    ''' <summary>
    ''' Sends bCmd with the data set by Set_DataAddr/Set_DataHexBuf to DeviceTyp/DeviceSNr over
    ''' the socket (SendViaIP), the USB object (SendViaUSB), else the RF stick or the serial
    ''' object, and waits up to timeout ms for the reply. retinfo gets the reply's data as hex.
    ''' Returns rcOK, the reply's status byte, rcTimeout, rcChkError (broken reply), -6 (link
    ''' error, retinfo the text), rcNoCommObject, or rcStickError with the stick's error code.
    ''' </summary>
    Public Function Send_Command(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal bCmd As Byte, ByVal cmd2 As String, ByVal timeout As Integer, ByVal MultipleReadWait As Boolean, ByVal SendViaIP As Boolean, ByVal SendViaUSB As Boolean, ByVal FreeSyncWord As Boolean, ByRef retinfo As String) As Integer
        Dim data(DataLen - 1) As Byte
        Array.Copy(DataBuf, data, DataLen)
        Dim pkt As String = PackPacket(DeviceTyp, DeviceSNr, bCmd, &H80, data, timeout)
        Dim reply As String = ""
        Dim rc As Integer
        retinfo = ""
        If pkt = "" Then
            retinfo = "Packet too long"
            Return rcChkError
        End If

        Dim link As Object
        If SendViaIP Then
            link = Socket_Object
        ElseIf SendViaUSB Then
            link = USB_Object
        ElseIf RF_Object IsNot Nothing Then
            link = RF_Object
        Else
            link = Comm_Object
        End If
        If link Is Nothing Then
            retinfo = "No communication object"
            Return rcNoCommObject
        End If

        RaiseEvent BeforeSendData(pkt)
        If link Is RF_Object Then
            rc = SendViaRF(pkt, timeout, reply, retinfo)
        Else
            rc = Transfer(link, link Is Socket_Object, pkt, timeout, reply, retinfo)
        End If
        Dim r() As Byte = StringToBytes(reply)
        LastRecv = BytesToHex(r)
        RaiseEvent ReceivedData(reply)
        If rc <> 0 Then Return rc

        Dim b() As Byte = Nothing
        Dim n As Integer = UnpackPacket(DeviceTyp, DeviceSNr, r, b)
        If n < 3 Then
            retinfo = "Unpack error code: " & CStr(n)
            RaiseEvent ReceivedDataInfo(cmd2 & ": " & retinfo)
            Return rcChkError
        End If
        For j As Integer = 3 To n - 1
            retinfo = retinfo & b(j).ToString("X2")
        Next
        RaiseEvent ReceivedDataInfo(cmd2 & ": cmd " & b(0).ToString("X2") & ", status " & b(2).ToString("X2") & ", data " & retinfo)
        Return b(2)
    End Function

    ''' <summary>
    ''' Socket, serial or USB: clears what waits, sends the packet and collects the reply until it
    ''' is complete (13 header bytes, LEN data, 16 nonce, 2 CRC) or the time is up.
    ''' </summary>
    Private Function Transfer(ByVal link As Object, ByVal IsSocket As Boolean, ByVal pkt As String, ByVal timeout As Integer, ByRef reply As String, ByRef retinfo As String) As Integer
        On Error GoTo p_err
        If Not link.PortOpen Then link.PortOpen = True
        Do While link.InBufferCount > 0
            ReadLink(link, IsSocket)
        Loop
        link.Output = pkt
        Dim t0 As Integer = Environment.TickCount
        Do
            If link.InBufferCount > 0 Then
                reply = reply & ReadLink(link, IsSocket)
                If Len(reply) >= 13 AndAlso Len(reply) >= Asc(Mid(reply, 13, 1)) + 31 Then Return 0
            Else
                System.Threading.Thread.Sleep(1)
            End If
        Loop While Environment.TickCount - t0 < timeout
        Return rcTimeout
p_err:
        retinfo = "(" & Err.Description & ")"
        Return -6
    End Function

    Private Function ReadLink(ByVal link As Object, ByVal IsSocket As Boolean) As String
        If IsSocket Then Return link.xInput
        Return link.Input
    End Function

    ''' <summary>
    ''' The RF stick sends the packet and waits for the answer itself (STKCom2Dll sends RF_Output
    ''' in its RFStickTest mode only, which this caller sets). Over the air the packet follows the
    ''' radio header that the device's broadcast frame has (address 10, PhyCtrl, sequence, 0, sync
    ''' word, 0); the answer comes with the stick's count byte and such a header.
    ''' </summary>
    Private Function SendViaRF(ByVal pkt As String, ByVal timeout As Integer, ByRef reply As String, ByRef retinfo As String) As Integer
        RF_Object.RFStickTest = True
        RF_Object.RF_WaitTimeout = timeout
        RF_Object.RF_SendWithWOR = Not RF_SendWithoutWOR
        RF_Object.RF_Output = Chr(&H10) & New String(Chr(0), 6) & pkt
        Dim errNr As String = RF_Object.RF_ResultHexErrNr8
        If errNr <> "" Then
            retinfo = errNr
            Return rcStickError
        End If
        reply = Mid(RF_Object.RF_Input, 9)
        If reply = "" Then Return rcTimeout
        Return 0
    End Function
#End Region

#Region "helpers"
    ''' <summary>
    ''' Writes the date of gu (yyMMddHHmm, minutes rounded as for the PRO locks) to Buffer(idx..idx+4)
    ''' in the transponder's order: day, month, year, hour, minute.
    ''' </summary>
    Public Sub PRO_Insert_Gueltig(ByVal gu As Double, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim b(4) As Byte
        dalvobex1.PRO_Insert_Gueltig(gu, False, 0, b)
        Buffer(idx) = b(2)
        Buffer(idx + 1) = b(1)
        Buffer(idx + 2) = b(0)
        Buffer(idx + 3) = b(3)
        Buffer(idx + 4) = b(4)
    End Sub

    ' Type, then the serial number high byte first.
    Private Shared Function TypSNr(ByVal typ As Byte, ByVal snr As Integer) As Byte()
        Dim b() As Byte = BitConverter.GetBytes(snr)
        Return New Byte() {typ, b(3), b(2), b(1), b(0)}
    End Function

    Private Shared Function UtcSeconds() As Long
        Return CLng(Math.Max(0, (Date.UtcNow - New Date(1970, 1, 1)).TotalSeconds \ 1))
    End Function

    ' Two hex digits a byte; with size, cut or filled with zeros to size bytes.
    Private Shared Function HexToBytes(ByVal hexStr As String, Optional ByVal size As Integer = -1) As Byte()
        If hexStr Is Nothing Then hexStr = ""
        If size < 0 Then size = hexStr.Length \ 2
        Dim b(size - 1) As Byte
        For i As Integer = 0 To Math.Min(size, hexStr.Length \ 2) - 1
            b(i) = CByte(Val("&H" & Mid(hexStr, 2 * i + 1, 2)) And 255)
        Next
        Return b
    End Function

    Private Shared Function BytesToHex(ByVal b() As Byte) As String
        Return BitConverter.ToString(b).Replace("-", "")
    End Function

    ' A byte a character, as the socket and serial objects send and return them.
    Private Shared Function BytesToString(ByVal b() As Byte, ByVal n As Integer) As String
        Dim sb As New System.Text.StringBuilder(n)
        For i As Integer = 0 To n - 1
            sb.Append(Chr(b(i)))
        Next
        Return sb.ToString()
    End Function

    Private Shared Function StringToBytes(ByVal s As String) As Byte()
        Dim b(Len(s) - 1) As Byte
        For i As Integer = 0 To b.Length - 1
            b(i) = CByte(Asc(s.Chars(i)) And 255)
        Next
        Return b
    End Function
#End Region

End Class
