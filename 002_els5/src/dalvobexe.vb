' Keeps module-level routing state (source device, keys, crypto and signature bytes, nonce flag,
' alive time, rights and interface data) and uses it to unpack received RF packet data through
' CONSTS.DIALOGS_unpackPacket3. Callers set that state through the RTI_ properties,
' Set_SourceDevice or Set_DefaultService_47, then call Unpack_PacketData with the packet as a hex
' string. That call fills recvbufX, builds an 84-byte routing block from the state, and reads
' command, status and data back out of recvbuf as hex. Unpacking requires DLL_Mode to be 1.
Option Explicit On 
Option Strict On
Module dalvobexe
    '*************************************************************
    Dim recvbuf(255) As Byte
    Dim recvbufX(255) As Byte
    '*************************************************************
    Private _RTI_PublicKey32 As String
    Private _RTI_SharedKey32 As String
    Private _RTI_AutoIncrPacketCounter As Boolean
    Private _RTI_AliveTime As Integer
    Private _RTI_Crypto As Byte
    Private _RTI_Signature As Byte
    Private _RTI_NonceEnabled As Boolean
    Private _RTI_Rights As Byte
    Private _RTI_Interface As Byte
    Private _RTI_InterfaceData6 As String

    '*************************************************************
    Public Property RTI_PublicKey32() As String
        Get
            Return _RTI_PublicKey32
        End Get
        Set(ByVal value As String)
            _RTI_PublicKey32 = value
        End Set
    End Property

    Public Property RTI_AutoIncrPacketCounter() As Boolean
        Get
            Return _RTI_AutoIncrPacketCounter
        End Get
        Set(ByVal value As Boolean)
            _RTI_AutoIncrPacketCounter = value
        End Set
    End Property

    '*************************************************************
    Dim SourceTyp As Byte
    Dim SourceSNr As Integer

    ''' <summary>
    ''' Type as 2 hex digits, a dot, then the serial as 8; type 1 with serial 255 gives
    ''' "01.000000FF".
    ''' </summary>
    Function Get_SourceDevice() As String

        Return ELS5_FCT.Hex0(SourceTyp, 2) & "." & ELS5_FCT.Hex0(SourceSNr, 8)

    End Function

    Sub Get_SourceDevice(ByRef sTyp As Byte, ByRef sNum As Integer)

        sTyp = SourceTyp
        sNum = SourceSNr

    End Sub

    ''' <summary>
    ''' Also derives the rights byte from the source type: 1 gives 1, &amp;H90 gives 0, any other
    ''' type gives 2. This must run before a routing block is built.
    ''' </summary>
    Sub Set_SourceDevice(ByVal sTyp As Byte, ByVal sNum As Integer)

        SourceTyp = sTyp
        SourceSNr = sNum

        Select Case SourceTyp
            Case 1
                _RTI_Rights = 1
            Case &H90
                _RTI_Rights = 0
            Case Else
                _RTI_Rights = 2
        End Select

    End Sub

    '*************************************************************
    Public Property RTI_Crypto() As Byte
        Get
            Return _RTI_Crypto
        End Get
        Set(ByVal value As Byte)
            _RTI_Crypto = value
        End Set
    End Property

    Public Property RTI_Signature() As Byte
        Get
            Return _RTI_Signature
        End Get
        Set(ByVal value As Byte)
            _RTI_Signature = value
        End Set
    End Property

    Public Property RTI_NonceEnabled() As Boolean
        Get
            Return _RTI_NonceEnabled
        End Get
        Set(ByVal value As Boolean)
            _RTI_NonceEnabled = value
        End Set
    End Property

    Public Property RTI_AliveTime() As Integer
        Get
            Return _RTI_AliveTime
        End Get
        Set(ByVal value As Integer)
            _RTI_AliveTime = value
        End Set
    End Property

    Public Property RTI_Interface() As Byte
        Get
            Return _RTI_Interface
        End Get
        Set(ByVal value As Byte)
            _RTI_Interface = value
        End Set
    End Property

    Public Property RTI_InterfaceData6() As String
        Get
            Return _RTI_InterfaceData6
        End Get
        Set(ByVal value As String)
            _RTI_InterfaceData6 = value
        End Set
    End Property

    '*************************************************************
    Private _DLL_Mode As Integer

    Public Property DLL_Mode As Integer
        Get
            Return _DLL_Mode
        End Get
        Set(value As Integer)
            ' Only 0 to 2 are stored; any other value raises VBObjectError + 100 and leaves the
            ' old mode in place.
            Select Case value
                Case 0 To 2
                    _DLL_Mode = value
                Case Else
                    RaiseError(100, "Valid range for DLL_Mode: 0-2")
            End Select
        End Set
    End Property


    Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)

        Err.Raise(VBObjectError + eNumber, CStr(eNumber), eDesc)

    End Sub

    ''' <summary>
    ''' Whole seconds since 1970-01-01; earlier dates are clamped to 0. The unpack path passes UTC
    ''' time.
    ''' </summary>
    Private Function Set_DateTimeS_1970(ByVal dt As System.DateTime) As Int64

        Dim sd As System.DateTime = CDate("1970-01-01 00:00:00")
        Dim d As Int64

        d = DateDiff(DateInterval.Second, sd, dt)
        If d < 0 Then d = 0

        Return d

    End Function

    ''' <summary>
    ''' Reads dLen pairs of hex characters from the start of str into tBuf from idx; "0A1B" with
    ''' dLen 2 writes &amp;H0A and &amp;H1B.
    ''' </summary>
    Private Sub Insert_HexAscii(ByVal idx As Integer, ByVal dLen As Integer, ByVal str As String, ByRef tBuf() As Byte)

        Dim j, i As Integer
        i = 1
        For j = 1 To dLen
            tBuf(idx) = ELS5_FCT.valHexStrB(Mid(str, i, 2))
            idx += 1
            i = i + 2
        Next

    End Sub

    ''' <summary>
    ''' Little-endian: the 8-digit hex text is read from its last pair backwards, so &amp;H12345678
    ''' becomes 78 56 34 12.
    ''' </summary>
    Private Sub Insert_Int32LoHi(ByVal value As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)

        Dim temp As String
        Dim temp_tmp As String
        Dim i As Integer

        temp = ELS5_FCT.Hex0(value, 8)

        For i = 7 To 1 Step -2
            temp_tmp = Mid(temp, i, 2)
            Buffer(idx) = CByte(Val("&H" + temp_tmp))
            idx += 1
        Next i

    End Sub

    ''' <summary>
    ''' Big-endian: the pairs are read from the front, so &amp;H12345678 becomes 12 34 56 78.
    ''' </summary>
    Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)

        Dim temp As String
        Dim temp_tmp As String
        Dim i As Integer

        temp = ELS5_FCT.Hex0(DeviceSNr, 8)

        For i = 1 To 8 Step 2
            temp_tmp = Mid(temp, i, 2)
            Buffer(idx) = CByte(Val("&H" + temp_tmp))
            idx += 1
        Next i

    End Sub

    ''' <summary>
    ''' Layout: byte 0 type, 1-4 serial, 5-36 public key, 37-40 alive time, 41 crypto, 42 signature,
    ''' 43 nonce flag, 44 rights, 45 interface, 46-51 interface data, 52-83 shared key.
    ''' </summary>
    Private Function Build_RoutingInfo(ByVal DeviceTyp As Byte, _
                                       ByVal DeviceSNr As Integer, _
                                       Optional ByVal pkt_type As Byte = 0) As Byte()

        Dim rinfo(83) As Byte

        rinfo(0) = DeviceTyp
        Insert_DeviceSNr(DeviceSNr, 1, rinfo)

        Insert_HexAscii(5, 32, _RTI_PublicKey32, rinfo)

        Insert_Int32LoHi(_RTI_AliveTime, 37, rinfo)

        ' For packet type 32 the crypto, signature and nonce bytes are sent as zero whatever the
        ' settings are.
        If pkt_type = 32 Then
            rinfo(41) = 0
            rinfo(42) = 0
            rinfo(43) = 0
        Else
            rinfo(41) = _RTI_Crypto
            rinfo(42) = _RTI_Signature
            If _RTI_NonceEnabled Then
                rinfo(43) = 1
            Else
                rinfo(43) = 0
            End If
        End If

        rinfo(44) = _RTI_Rights
        rinfo(45) = _RTI_Interface
        Insert_HexAscii(46, 6, _RTI_InterfaceData6, rinfo)
        Insert_HexAscii(52, 32, _RTI_SharedKey32, rinfo)

        Return rinfo

    End Function

    ''' <summary>
    ''' The arguments do not change the result: the interface byte (0 as declared) and the fixed
    ''' six-byte data text are stored.
    ''' </summary>
    Private Sub Set_Interface(ByVal DeviceTyp As String, ByVal DeviceSNr As String)

        Dim iData As String = "0100FFFF0000"
        Dim iFace As Byte

        RTI_Interface = iFace
        RTI_InterfaceData6 = iData

    End Sub

#Region "unpack/open/push"

    Private Function UnpackPacket_RF(ByVal DeviceTyp As Byte, _
                                     ByVal DeviceSNr As Integer) As Integer
        Dim dec_seq_b(4) As Byte
        Dim routinginfo() As Byte
        Dim dec_tstamp As Long
        Dim dbg_seq As Integer
        Dim ln As Integer
        Dim res As Integer
        Dim slen As Integer

        ' The routing block describes the target device, while dec_seq_b carries the source type
        ' and big-endian serial.
        routinginfo = Build_RoutingInfo(DeviceTyp, DeviceSNr, 0)

        dec_seq_b(0) = SourceTyp
        Insert_DeviceSNr(SourceSNr, 1, dec_seq_b)

        dec_tstamp = Set_DateTimeS_1970(Date.UtcNow)

        ln = recvbufX(0)

        ' 250 bytes of recvbuf from index 1 are cleared before the call, so stale output from an
        ' earlier packet cannot remain.
        slen = recvbuf.Length - 6
        Array.Clear(recvbuf, 1, slen)

        res = CONSTS.DIALOGS_unpackPacket3(recvbuf(1), slen, recvbufX(1), ln, routinginfo(0), dec_tstamp, dbg_seq, dec_seq_b(0))

        Return res

    End Function
#End Region

    Function Unpack_PacketData(ByVal DeviceTyp As Byte, _
                               ByVal DeviceSNr As Integer, _
                               ByVal pktData As String, _
                               ByRef bCmd As Byte, _
                               ByRef bStat As Byte, _
                               ByRef retinfo As String) As Integer

        '-----------------------------------------------------------------------
        'idx-byte      0        1        2      3 ...                  end
        'disp          cmd      statex   offset data  ..
        '-----------------------------------------------------------------------

        Dim j, dataLen, pos As Integer
        Dim rc As Integer

        '-----------------------------------------------------------------------
        If _DLL_Mode <> 1 Then Err.Raise(5)
        '-----------------------------------------------------------------------

        dataLen = Len(pktData) \ 2

        recvbuf(0) = 0

        recvbufX(0) = CByte(dataLen And 255)

        Insert_HexAscii(1, dataLen, pktData, recvbufX)

        rc = UnpackPacket_RF(DeviceTyp, DeviceSNr)

        ' A negative result from the unpack call becomes -3, with its code in retinfo.
        If rc < 0 Then

            retinfo = "Unpack error code: " & CStr(rc)

            Return -3

        Else

            ' When bStat comes in as &H80 it is kept and the data starts at index 3; otherwise
            ' bStat is read from index 3 and the data starts at 4.
            bCmd = recvbuf(1)
            Select Case bStat
                Case &H80
                    pos = 3
                Case Else
                    bStat = recvbuf(3)
                    pos = 4
            End Select

            retinfo = ""
            ' rc serves as the last data index; rc = 6 with data from 4 gives three bytes, six hex
            ' digits.
            For j = pos To rc
                retinfo = retinfo & ELS5_FCT.Hex0(recvbuf(j), 2)
            Next j

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Resets the routing state to defaults: source type 1 with serial -1 (rights 1), crypto and
    ''' signature 0, nonce off, alive time 0, no packet-counter increment, and the fixed interface
    ''' data.
    ''' </summary>
    Public Sub Set_DefaultService_47(ByVal DeviceTyp As String, _
                                     ByVal DeviceSNr As String)

        Dim msg As String

        msg = TimeString & " - Set_DefaultService - " & DeviceTyp & "." & DeviceSNr

        Get_SourceDevice()

        Set_SourceDevice(1, -1)
        RTI_PublicKey32 = ELS5_FCT.StringS("0", 64)

        RTI_Crypto = &H0
        RTI_Signature = &H0
        RTI_NonceEnabled = False
        RTI_AliveTime = 0
        RTI_AutoIncrPacketCounter = False
        Set_Interface(DeviceTyp, DeviceSNr)

    End Sub

    '+++++++++++++++++++++++++++++++++++++
End Module
