' Holds the COM-visible device-programming state of the partial class domcom. It defines
' device-type constants, command codes and wait constants. A set of Comm_ members sends every
' transport call to a TCP socket object or to a serial port object, chosen by IsTCP. Connection
' settings fall back to per-family defaults, and AES key slots and buffers (keys, holidays, time
' zones, descriptions, EEPROM bytes) are filled through Set_ methods and read back through Get_
' methods. Callers must hand in the transport objects through CommObject or SockObject before any
' Comm_ member is used. Each buffer must be sized through its count property before it is filled,
' because every count setter uses ReDim without Preserve and so clears the array. Option Compare
' Text makes all string comparisons here case-insensitive.
Option Compare Text
<System.Runtime.InteropServices.ProgId("dalbevio_NET.dalbevio")> _
Partial Public Class domcom
#Region "dalbevio interface"

    Public Event BI_BeforeSendData As BI_BeforeSendDataEventHandler
    Public Event BI_ReceivedData As BI_ReceivedDataEventHandler

    ' *************************************
    ' ****** Handheld typen *******
    ' *************************************
    Private Const TTYP_BUTLER As Integer = 10
    Private Const TYP_PC_03 As Integer = 3
    Private Const TYP_HHELD_04 As Integer = 4
    Private Const TYP_HHELD_05 As Integer = 5
    Private Const TYP_HHELD_06 As Integer = 6
    Private Const TYP_HHELD_07 As Integer = 7
    Private Const TYP_HHELD_08 As Integer = 8
    Private Const TYP_HHELD_09 As Integer = 9
    Private Const TYP_MODEM As Integer = 10
    Private Const TYP_ISDN_TA As Integer = 11
    Private Const TYP_BUTLER_READER As Integer = 14
    Private Const TYP_ZYLINDER As Integer = 17
    Private Const TYP_SWITCHBOX As Integer = 18
    Private Const TYP_READER_UNIT As Integer = 19
    Private Const TYP_STG_V10 As Integer = 20
    Private Const TYP_STG_OEM As Integer = 21
    Private Const TYP_STG_BUT As Integer = 22
    Private Const TYP_STG_KDS As Integer = 23
    Private Const TYP_PTG_RDR As Integer = 24
    Private Const TYP_BSL_PRO_20 As Integer = 32
    Private Const TYP_BSL_PRO_21 As Integer = 33
    Private Const TYP_BSL_PRO_22 As Integer = 34
    Private Const TYP_ACM1_READER As Integer = 49
    Private Const TYP_STG_ACM1 As Integer = 50
    Private Const TYP_ACM2_READER As Integer = 51
    Private Const TYP_STG_ACM2 As Integer = 52
    Private Const TYP_ACM3_READER_35 As Integer = 53
    Private Const TYP_STG_ACM3 As Integer = 54
    Private Const TYP_ACM3_READER_3B As Integer = 59
    Private Const TYP_PTG_ACM3C As Integer = 60
    Private Const TYP_ACM3_READER_3D As Integer = 61
    Private Const TYP_ACM3_TERMINAL As Integer = 62
    Private Const TYP_ACM3_PELSAZO As Integer = 63
    ''' <summary>
    ''' PRO types occupy &amp;H40..&amp;H4F and Dallevex types occupy &amp;HC0..&amp;HCF. The low
    ''' nibble is the device number 0..15.
    ''' </summary>
    Private Const TYP_PRO_0 As Integer = &H40       ' 064 - PRO F 0
    ''' <summary>
    ''' Worked example for the ranges described above: &amp;H4A lies between TYP_PRO_0 and
    ''' TYP_PRO_F, and &amp;H4A And &amp;HF gives 10, so it is PRO device 10.
    ''' </summary>
    Private Const TYP_PRO_F As Integer = &H4F       ' 079 - PRO F 15
    Private Const TYP_DALLEVEX_0 As Integer = &HC0    ' 192 - Dallevex-0 (212.1)
    ''' <summary>
    ''' Likewise &amp;HC3 lies in the Dallevex range, and its low nibble 3 is the device number.
    ''' </summary>
    Private Const TYP_DALLEVEX_F As Integer = &HCF    ' 207 - Dallevex-15
    ' **************************
    ' ****** Befehlsliste ******
    ' **************************

    Private Const BI_CMD_READ_RAM_16 As Integer = 0
    ''' <summary>
    ''' Command codes are plain Integer constants with gaps between them, so no code can be worked
    ''' out by arithmetic from another.
    ''' </summary>
    Private Const BI_CMD_READ_RAM_8 As Integer = 1
    Private Const BI_CMD_WRITE_RAM_16 As Integer = 2
    Private Const BI_CMD_WRITE_RAM_8 As Integer = 3
    Private Const BI_CMD_READ_EEPROM_8 As Integer = 8
    Private Const BI_CMD_WRITE_EEPROM_8 As Integer = 9
    Private Const BI_CMD_READ_EVENT As Integer = 10
    Private Const BI_CMD_LOGIN As Integer = 20
    Private Const BI_CMD_LOGOUT As Integer = 21
    Private Const BI_CMD_SET_HARDWARE As Integer = 22
    Private Const BI_CMD_READ_INPUTS As Integer = 23
    Private Const BI_CMD_DEL_ALLKEYS As Integer = 24
    Private Const BI_CMD_SET_DOORSTATE As Integer = 25
    Private Const BI_CMD_SET_DOORSTATE_AC As Integer = 26
    Private Const BI_CMD_TESTMODE_STG_ON As Integer = 64
    Private Const BI_CMD_TESTMODE_STG_OFF As Integer = 65
    Private Const BI_CMD_TESTMODE_RDR_ON As Integer = 66
    Private Const BI_CMD_TESTMODE_RDR_OFF As Integer = 67
    Private Const BI_CMD_READ_STG_VERSION As Integer = 70
    Private Const BI_CMD_WRITE_IDG_PRODDATA As Integer = 80
    Private Const BI_CMD_READ_IDG_PRODDATA As Integer = 81
    Private Const BI_CMD_READ_IDG_SW_VERSION As Integer = 82
    Private Const BI_CMD_WRITE_IDG_TYP As Integer = 85
    Private Const BI_CMD_READ_IDG_TYP As Integer = 86
    Private Const BI_CMD_READ_MID_COUNTER As Integer = 89
    Private Const BI_CMD_WRITE_OBJECT_ID_5B As Integer = 91
    Private Const BI_CMD_WRITE_OBJECT_ID As Integer = 92
    Private Const BI_CMD_READ_OBJECT_ID As Integer = 93
    Private Const BI_CMD_WRITE_IDG_ID As Integer = 94
    Private Const BI_CMD_READ_IDG_ID As Integer = 95
    Private Const BI_CMD_WRITE_SECRETKEY As Integer = 96
    Private Const BI_CMD_WRITE_MASTER_ID As Integer = 101
    Private Const BI_CMD_READ_MASTER_ID As Integer = 102
    Private Const BI_CMD_INITIALIZE_IDG As Integer = 105
    Private Const BI_CMD_READ_RDR_VERSION As Integer = 113
    Private Const BI_CMD_READ_RDR_SW_VERSION As Integer = 114
    Private Const BI_CMD_INITIALIZE_RDR As Integer = 121

    Private Const WAIT_OK As Integer = 2000
    Private Const WAIT_CONNECT As Integer = 60000
    Private Const WAIT_CANCEL As Integer = 4000
    Private Const WAIT_HANGUP As Integer = 4000
    Private Const TIMER_START As Integer = 1
    Private Const TIMER_DONE As Integer = 2

    ''' <summary>
    ''' Binds the Win32 Sleep function from kernel32. It blocks the calling thread for the given
    ''' milliseconds, so calling it on a UI thread freezes that UI for the whole wait.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="Sleep", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Sub DoWait(ByVal dwMilliseconds As Integer)
    End Sub

    ''' <summary>
    ''' The native signature takes one byte and the current CRC and returns a Short. A CRC over a
    ''' buffer therefore needs one call per byte, passing the previous result back in each time.
    ''' Because Short is signed, CRC values above &amp;H7FFF show up as negative numbers.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("vbntsvc.dll", EntryPoint:="M16C_crc16", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function M16C_crc16(ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    End Function

    Public Property TestModeRandomCmd As Boolean
    Public Property ProgReaderActive As Boolean

    ''' <summary>
    ''' Returns count copies of c. New String gives an empty string for count 0 and throws
    ''' ArgumentOutOfRangeException for a negative count.
    ''' </summary>
    Private Function StringC(ByVal c As Char, ByVal count As Integer) As String
        Dim a As New String(c, count)
        StringC = a
    End Function

    ''' <summary>
    ''' CChar turns s into its first character, so only that character is repeated; StringS("AB", 3)
    ''' returns "AAA".
    ''' </summary>
    Private Function StringS(ByVal s As String, ByVal count As Integer) As String
        Dim a As New String(CChar(s), count)
        StringS = a
    End Function

    ''' <summary>
    ''' Each Comm_ member uses only one of these two objects, picked by IsTCP. The object that
    ''' matches IsTCP must be assigned first, or the access throws NullReferenceException.
    ''' </summary>
    Private ComObject As skwcomm4.xcomm
    Private TcpObject As sylevio.xsock

    ' Com-Port Functions
    Private Property Comm_Settings() As String
        Get
            ' Every Comm_ member repeats this branch, so changing IsTCP switches all transport
            ' calls together. The settings text must be in whatever form the chosen object
            ' accepts.
            If IsTCP Then
                Comm_Settings = TcpObject.Settings
            Else
                Comm_Settings = ComObject.Settings
            End If
        End Get
        Set(ByVal value As String)
            If IsTCP Then
                TcpObject.Settings = value
            Else
                ComObject.Settings = value
            End If
        End Set
    End Property
    Private Property Comm_PortOpen() As Boolean
        Get
            ' Setting True opens the selected transport and False closes it; the other transport
            ' keeps whatever state it had.
            If IsTCP Then
                Comm_PortOpen = TcpObject.PortOpen
            Else
                Comm_PortOpen = ComObject.PortOpen
            End If
        End Get
        Set(ByVal value As Boolean)
            If IsTCP Then
                TcpObject.PortOpen = value
            Else
                ComObject.PortOpen = value
            End If
        End Set
    End Property
    Private ReadOnly Property Comm_InBufferCount() As Integer
        Get
            ' Number of received bytes waiting in the selected transport, which can be polled
            ' before reading Comm_Input.
            If IsTCP Then
                Comm_InBufferCount = TcpObject.InBufferCount
            Else
                Comm_InBufferCount = ComObject.InBufferCount
            End If
        End Get
    End Property
    Private ReadOnly Property Comm_Input() As String
        Get
            ' The socket object exposes its input as xInput while the serial object uses Input,
            ' and both are read through this one property.
            If IsTCP Then
                Comm_Input = TcpObject.xInput
            Else
                Comm_Input = ComObject.Input
            End If
        End Get
    End Property
    Private WriteOnly Property Comm_Output() As String
        Set(ByVal value As String)
            If IsTCP Then
                ' Writing a string hands it to the selected transport for sending.
                TcpObject.Output = value
            Else
                ComObject.Output = value
            End If
        End Set
    End Property
    Public WriteOnly Property CommObject() As skwcomm4.xcomm
        Set(ByVal value As skwcomm4.xcomm)
            ' Plain assignment with no open or close, so swapping objects while a port is open
            ' leaves the old object as it was.
            ComObject = value
        End Set
    End Property
    Public WriteOnly Property SockObject() As sylevio.xsock
        Set(ByVal value As sylevio.xsock)
            TcpObject = value
        End Set
    End Property

    '----------------------
    'DALBEVIO_NET Essentials
    '----------------------
    Public Property OEM_ComSettings() As String
        Get
            ' An empty stored string falls back to the default, written in the usual
            ' baud,parity,data bits,stop bits notation. In VB string comparison Nothing equals "",
            ' so a never-set field also yields the default.
            If OEMComSettings = "" Then
                OEM_ComSettings = "38400,n,8,1"
                Exit Property
            End If
            OEM_ComSettings = OEMComSettings
        End Get
        Set(ByVal ComSettings As String)
            ' Assigning an empty string brings the default back on the next read, because the
            ' getter cannot tell an empty setting from an unset one.
            OEMComSettings = ComSettings
        End Set
    End Property
    Public Property BUT_ComSettings() As String
        Get
            If BUTComSettings = "" Then
                BUT_ComSettings = "38400,n,8,1"
                Exit Property
            End If
            BUT_ComSettings = BUTComSettings
        End Get
        Set(ByVal ComSettings As String)
            BUTComSettings = ComSettings
        End Set
    End Property
    Public Property KDS_ComSettings() As String
        Get
            If KDSComSettings = "" Then
                ' KDS and PTG default to 4800 baud, while every other family here defaults to
                ' 38400.
                KDS_ComSettings = "4800,n,8,1"
                Exit Property
            End If
            KDS_ComSettings = KDSComSettings
        End Get
        Set(ByVal ComSettings As String)
            KDSComSettings = ComSettings
        End Set
    End Property
    Public Property PTG_ComSettings() As String
        Get
            If PTGComSettings = "" Then
                PTG_ComSettings = "4800,n,8,1"
                Exit Property
            End If
            PTG_ComSettings = PTGComSettings
        End Get
        Set(ByVal ComSettings As String)
            PTGComSettings = ComSettings
        End Set
    End Property
    Public Property ACM_ComSettings() As String
        Get
            If ACMComSettings = "" Then
                ACM_ComSettings = "38400,n,8,1"
                Exit Property
            End If
            ACM_ComSettings = ACMComSettings
        End Get
        Set(ByVal ComSettings As String)
            ACMComSettings = ComSettings
        End Set
    End Property
    Public Property PRO_ComSettings() As String
        Get
            If PROComSettings = "" Then
                PRO_ComSettings = "38400,n,8,1"
                Exit Property
            End If
            PRO_ComSettings = PROComSettings
        End Get
        Set(ByVal ComSettings As String)
            PROComSettings = ComSettings
        End Set
    End Property
    Public Property THK_ComSettings() As String
        Get
            If THKComSettings = "" Then
                THK_ComSettings = "38400,n,8,1"
                Exit Property
            End If
            THK_ComSettings = THKComSettings
        End Get
        Set(ByVal ComSettings As String)
            THKComSettings = ComSettings
        End Set
    End Property

    Public Property PTG_CustomData() As Integer
        Get
            ' Parses the stored text as hexadecimal by prefixing "&H" for Val. For example, stored
            ' "00FF" gives 255.
            PTG_CustomData = Val("&H" & PTGCustomData4.Value)
        End Get
        Set(ByVal CustomData As Integer)
            ' Stored as the text hex0 produces with width 4, which the getter parses back as
            ' hexadecimal.
            PTGCustomData4.Value = Me.hex0(CustomData, 4)
        End Set
    End Property
    Dim PTGUnknownData As String
    Public ReadOnly Property PTG_UnknownData() As String
        Get
            PTG_UnknownData = PTGUnknownData
        End Get
    End Property

    ''' <summary>
    ''' One slot per key, each a 16-character string whose characters carry the 16 key bytes
    ''' produced by Chr.
    ''' </summary>
    Private DallevexAESKey16Buf() As String       'AES128 Keys Bin 16Byte
    Private AES As AES128
    Private DallevexAESCount As Integer
    Private DallevexAESIndex As Integer
    Private ProtectorAESKey As String
    Public WriteOnly Property THK_AESIndex() As Integer
        Set(ByVal value As Integer)
            ' Only values above the count are rejected. An index equal to DallevexAESCount passes
            ' and is a real slot, because THK_AESCount sizes the array 0..count.
            If value > DallevexAESCount Then
                RaiseError(100, "DALBEVIO.DeviceAESIndex(" & value & ") - Overflow.!")
            End If
            DallevexAESIndex = value
        End Set
    End Property
    Public WriteOnly Property THK_AESCount() As Integer
        Set(ByVal value As Integer)
            ' Resets the index to 0 and uses ReDim without Preserve, which discards every stored
            ' key, so set the count before any THK_SetAESKeyBuf32 call. A count of n gives slots
            ' 0..n; a count of 0 still leaves slot 0.
            DallevexAESCount = value
            DallevexAESIndex = 0
            If DallevexAESCount = 0 Then
                ReDim DallevexAESKey16Buf(0)
                Exit Property
            End If
            ReDim DallevexAESKey16Buf(DallevexAESCount)
        End Set
    End Property
    Public Sub THK_SetAESKeyBuf32(ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)
        Dim AESKey16(15) As Byte
        Dim Buffer16 As New VB6.FixedLengthString(16)
        Dim i As Integer
        Dim j As Integer
        Dim z As Byte

        If DecryptWithELS2Key Then
            j = 0
            i = 1
            Do
                ' Each pass reads the two hex digits at odd position i (1, 3, …, 31), so 16 passes
                ' fill AESKey16(0..15). For example, "0A1B…" gives 10 and then 27.
                z = CByte(Val("&H" & Mid(AESKey32, i, 2)))
                AESKey16(j) = z
                j = j + 1
                i = i + 2
            Loop While i <= 32
            ' The loop below reads AESKey16 after this call, so whatever the call leaves in the
            ' array is what gets stored. AES must already be assigned, or this line throws
            ' NullReferenceException.
            AES.Decrypt4(AESKey16, AES.ELS2Key, 10)

            j = 1
            For i = 0 To 15
                ' Replaces character j of the buffer with Chr of the byte; the Mid parts before
                ' and after keep the rest, so the length stays 16. Chr maps values above 127
                ' through the system ANSI code page.
                Buffer16.Value = Mid(Buffer16.Value, 1, j - 1) & Chr(AESKey16(i)) & Mid(Buffer16.Value, j + 1)
                j = j + 1
            Next i
            DallevexAESKey16Buf(DallevexAESIndex) = Buffer16.Value
            Exit Sub
        End If

        ' Without decryption, each hex pair goes straight into the buffer, one character per pair
        ' as above.
        j = 1
        i = 1
        Do
            z = CByte(Val("&H" & Mid(AESKey32, i, 2)))
            Buffer16.Value = Mid(Buffer16.Value, 1, j - 1) & Chr(z) & Mid(Buffer16.Value, j + 1)
            j = j + 1
            i = i + 2
        Loop While i <= 32
        ' Stores the key at the current DallevexAESIndex without moving the index, so THK_AESIndex
        ' must be set before each key.
        DallevexAESKey16Buf(DallevexAESIndex) = Buffer16.Value
    End Sub

    '-------------------------
    ' Common Private Buffers
    '-------------------------
    Private sendbufXLen As Integer
    Private Eprom_dAdr As Integer                    ' Epromadresse für Lesen/Schreiben
    Private Eprom_dLen As Byte                       ' Datenlaenge

    '---------------------------
    ' Bluechip SXX Programmierung
    '---------------------------
    Private xKeyBuf(,) As xKeyType
    Private xFTagBuf() As xFTagType
    Private xZzoneBuf() As xZzoneType
    Private xDescBuf() As xDescType
    Private xDevKeyCntBuf() As Integer
    Private xFTagCnt As Integer
    Private xZzoneCnt As Integer
    Private xDescCnt As Integer
    Private xDevCnt As Integer
    Private xTrsCnt As Integer
    Private xdev As Integer
    Private MaxPtgCardNr As Integer

    '---------------------------
    ' Comon Public Variables
    '---------------------------
    Public WriteOnly Property KeyDevice() As Integer
        Set(ByVal Index As Integer)
            ' Picks which device's entry DeviceKeyCount returns.
            xdev = Index
        End Set
    End Property
    Public WriteOnly Property DeviceCount() As Integer
        Set(ByVal Value As Integer)
            ' Zero devices still gets usable buffers: xDevKeyCntBuf 0..1, key count 1 and
            ' xKeyBuf(0..1, 0..1). Otherwise only xDevKeyCntBuf is resized to 0..xDevCnt, and
            ' xKeyBuf waits for KeyCount.
            xDevCnt = Value
            If xDevCnt = 0 Then
                ReDim xDevKeyCntBuf(1)
                xTrsCnt = 1             ' Key-Count
                ReDim xKeyBuf(1, 1)     ' Key-Buffer
            Else
                ReDim xDevKeyCntBuf(xDevCnt)
            End If
        End Set
    End Property
    Public ReadOnly Property DeviceKeyCount() As Integer
        Get
            ' Throws IndexOutOfRangeException when xdev is beyond the bound set by DeviceCount.
            DeviceKeyCount = xDevKeyCntBuf(xdev)
        End Get
    End Property
    Public Property KeyCount() As Integer
        Get
            KeyCount = xTrsCnt
        End Get
        Set(ByVal Value As Integer)
            xTrsCnt = Value
            ' Uses the current xDevCnt, so DeviceCount must be set first, and resizing discards
            ' all keys already stored. For example, 3 devices and 50 keys give xKeyBuf(0..3,
            ' 0..50).
            ReDim xKeyBuf(xDevCnt, Value) ' Key-Buffer
        End Set
    End Property
    Public Property FTagCount() As Integer
        Get
            FTagCount = xFTagCnt
        End Get
        Set(ByVal Value As Integer)
            xFTagCnt = Value
            ' A count of 0 still dimensions slots 0..1; a count of n gives 0..n.
            If xFTagCnt = 0 Then
                ReDim xFTagBuf(1)
            Else
                ReDim xFTagBuf(xFTagCnt)
            End If
        End Set
    End Property
    Public WriteOnly Property ZZoneCount() As Integer
        Set(ByVal Value As Integer)
            Dim i As Integer
            Dim j As Integer

            ' Clamps the value to 0..31, and the array then holds Value+1 zones. For example, 40
            ' becomes 31 and gives slots 0..31.
            If Value < 0 Then
                Value = 0
            Else
                If Value > 31 Then
                    Value = 31
                End If
            End If
            xZzoneCnt = Value
            ReDim xZzoneBuf(xZzoneCnt)
            For i = 0 To Value
                ' Each zone's day arrays are initialized first, then each day's interval array.
                ' The loops visit xtag 0..7 and ftag 0..4, which Set_ZZoneBuf7 and Set_ZZoneBuf4
                ' later fill at 1..7 and 1..4.
                xZzoneBuf(i).Initialize_xtag7()
                For j = 0 To 7
                    xZzoneBuf(i).xtag(j).Initialize_intv3()
                Next j
                xZzoneBuf(i).Initialize_ftag4()
                For j = 0 To 4
                    xZzoneBuf(i).ftag(j).Initialize_intv3()
                Next j
            Next i
        End Set
    End Property
    Public WriteOnly Property DescCount() As Integer
        Set(ByVal value As Integer)
            ' Negative counts become 0, which still leaves one slot.
            If value < 0 Then
                value = 0
            End If
            xDescCnt = value
            ReDim xDescBuf(xDescCnt)
        End Set
    End Property
    Public WriteOnly Property DialNumber() As String
        Set(ByVal Value As String)
            Dim i As Integer
            Dim j As Integer

            ' Clears the whole send buffer first, so bytes from an earlier command cannot trail
            ' the number. Element 0 then gets the length plus 200, and elements 1..len get each
            ' character's code masked to one byte. For example, "0123" stores 204, then 48, 49,
            ' 50, 51.
            Array.Clear(sendbuf, 0, sendbuf.Length)
            j = Len(Value)
            sendbuf(0) = j + 200
            For i = 1 To j
                sendbuf(i) = Asc(Mid(Value, i, 1)) And 255
            Next i
        End Set
    End Property

    Private CancelRequest As Boolean
    Public Property Cancel_Request() As Boolean
        Set(ByVal Value As Boolean)
            CancelRequest = Value
        End Set
        Get
            Cancel_Request = CancelRequest
        End Get
    End Property
    Private IsTCP As Boolean '=true TCP-Verbindung aktiv
    Private IsModem As Boolean '= true Modemverbindung aktiv
    Private IsOemDevice As Boolean 'Selecton of Modem/Radar-Baustelle 
    Private IsButReader As Boolean
    Private IsButDevice As Boolean 'Selection of Butler
    Private IsKdsDevice As Boolean 'Selection of Key.Del.Strom
    Private IsPtgDevice As Boolean
    Private IsAcmReader As Boolean 'Selection of ACM1
    Private IsAcmDevice As Boolean 'Selection of ACM2 SW20/23
    Private IsAcm3Reader As Boolean
    Private IsAcm3Device As Boolean
    Private IsDallevex As Boolean
    Private IsProDevice As Boolean
    Private ProTestModeEnabled As Boolean
    Private Crypto_Handheld As Boolean

    Private DisableProSNrCheck As Boolean

    Private HandheldTyp As Byte
    Private HandheldSNr As Integer
    Private HandheldVer2 As Integer
    Private AnlagenTyp As Byte
    Private AnlagenSNr As Integer
    Private SPS_ConfigNr As Byte
    Private SequenceNr As Integer
    Private RFSequenceNr As Integer
    Public Sub Set_AnlagenDevice(ByVal hTyp As Byte, ByVal hNum As Integer)
        AnlagenTyp = hTyp
        AnlagenSNr = hNum
    End Sub
    Public Sub Set_HandheldDevice(ByVal hTyp As Byte, ByVal hNum As Integer)
        HandheldTyp = hTyp
        HandheldSNr = hNum
        ' Setting a handheld resets its version to 0, so Set_HandheldVersion must be called after
        ' Set_HandheldDevice, not before.
        HandheldVer2 = 0
    End Sub
    Public Sub Set_HandheldVersion(ByVal hVer2 As Integer)
        HandheldVer2 = hVer2
    End Sub
    Public Sub Get_HandheldDevice(ByRef hTyp As Byte, ByRef hNum As Integer, ByRef hVer2 As Integer)
        hTyp = HandheldTyp
        hNum = HandheldSNr
        hVer2 = HandheldVer2
    End Sub
    Public Sub Set_SPS_ConfigNr(ByVal New_SPS_ConfigNr As Byte)
        SPS_ConfigNr = New_SPS_ConfigNr
    End Sub
    ''' <summary>
    ''' When dAdr is omitted it stays -1, so a caller reading Get_EpromAddr can tell an unset
    ''' address from address 0.
    ''' </summary>
    Public Sub Set_EpromAddr(ByVal dLen As Byte, Optional ByVal dAdr As Integer = -1)
        Eprom_dLen = dLen
        Eprom_dAdr = dAdr
    End Sub
    Public Sub Set_EpromHexBuf(ByVal hBuf As String)
        Dim i As Integer
        Dim j As Integer

        ' Clears Eprom_dBuf, then writes one byte per hex pair starting at index 1, leaving index
        ' 0 unused. For example, "1AFF" sets elements 1 and 2 to 26 and 255. An odd-length string
        ' makes the last pair a single digit.
        Array.Clear(Eprom_dBuf, 0, Eprom_dBuf.Length)
        j = 0
        For i = 1 To Len(hBuf) Step 2
            j += 1
            Eprom_dBuf(j) = CByte(Val("&H" & Mid(hBuf, i, 2)))
        Next i
    End Sub
    Public Sub Get_EpromAddr(ByRef dataLen As Byte, ByRef dataAdr As Integer)
        dataLen = Eprom_dLen
        dataAdr = Eprom_dAdr
    End Sub
    Public Sub Get_EpromHexBuf(ByVal dataLen As Integer, ByRef xdata() As Byte)
        Dim i As Integer
        ' Copies 1-based: xdata needs an upper bound of at least dataLen, and xdata(0) is left
        ' untouched.
        For i = 1 To dataLen
            xdata(i) = Eprom_dBuf(i)
        Next i
    End Sub
    Public Sub Get_RecvBuf(ByVal dataLen As Integer, ByRef xdata() As Byte)
        Dim i As Integer
        For i = 1 To dataLen
            ' Same 1-based copy, taken from the receive buffer instead.
            xdata(i) = recvbuf(i)
        Next i
    End Sub
    Public Sub Set_DevKeyCntBuf(ByVal i As Integer, ByVal vdata As Integer)
        xDevKeyCntBuf(i) = vdata
    End Sub
    ''' <summary>
    ''' x is the device index (0..DeviceCount) and i the key index (0..KeyCount), matching the two
    ''' dimensions of xKeyBuf.
    ''' </summary>
    Public Sub Set_KeyBuf(ByVal x As Integer, ByVal i As Integer, ByVal tTyp As Byte, ByVal tNum As Integer, ByVal zzone As Byte)
        xKeyBuf(x, i).tNum = tNum
        xKeyBuf(x, i).tTyp = tTyp
        xKeyBuf(x, i).zzone = zzone
    End Sub
    'Daten auch weitergeben
    Public Sub Set_KeyBuf_OEM(ByVal x As Integer, ByVal i As Integer, ByVal tMode As Byte, ByVal guVon As Double, ByVal guBis As Double, ByVal sBytesDevice As Integer, ByVal sBytesStamm As Integer)
        Dim a As String

        xKeyBuf(x, i).tMode = tMode
        xKeyBuf(x, i).guVon = guVon
        xKeyBuf(x, i).guBis = guBis
        ' Joins the low 24 bits of sBytesDevice with the top 8 bits of sBytesStamm, renders the
        ' result through hex0 at width 8, and splits it into four bytes, most significant first.
        ' For example, &H00123456 and &H7F000000 give "7F123456", so sByte1..sByte4 become 127,
        ' 18, 52 and 86.
        a = Me.hex0((sBytesDevice And &HFFFFFF) Or (sBytesStamm And &HFF000000), 8)
        xKeyBuf(x, i).sByte1 = CInt(Val("&H" & Mid(a, 1, 2)))
        xKeyBuf(x, i).sByte2 = CInt(Val("&H" & Mid(a, 3, 2)))
        xKeyBuf(x, i).sByte3 = CInt(Val("&H" & Mid(a, 5, 2)))
        xKeyBuf(x, i).sByte4 = CInt(Val("&H" & Mid(a, 7, 2)))
    End Sub
    Public Sub Get_FTagBuf(ByVal i As Integer, ByRef xtag As Byte, ByRef monat As Byte, ByRef jhdrt As Byte, ByRef jahr As Byte)
        ' Returns the four date fields of holiday slot i, which must lie within the bound set by
        ' FTagCount.
        jahr = xFTagBuf(i).jahr
        jhdrt = xFTagBuf(i).jhdrt
        monat = xFTagBuf(i).monat
        xtag = xFTagBuf(i).xtag
    End Sub
    Public Sub Set_FTagBuf(ByVal i As Integer, ByVal xtag As Byte, ByVal monat As Byte, ByVal jhdrt As Byte, ByVal jahr As Byte)
        xFTagBuf(i).jahr = jahr
        xFTagBuf(i).jhdrt = jhdrt
        xFTagBuf(i).monat = monat
        xFTagBuf(i).xtag = xtag
    End Sub

    Public Sub Set_ZZoneBuf7(ByVal zznr As Byte, ByVal i As Integer, ByRef ZzoneArray7(,,) As Byte)
        Dim x As Integer
        Dim j As Integer

        ' Reads a 1-based array indexed [day, interval, field], where fields 1..4 are from-hour,
        ' from-minute, to-hour and to-minute. The array must allow indices up to (7, 3, 4); index
        ' 0 of each dimension is not read, so xtag(0) and intv(0) keep their initialized state.
        xZzoneBuf(i).zznr = zznr
        For x = 1 To 7
            For j = 1 To 3
                xZzoneBuf(i).xtag(x).intv(j).vonZeitHH = ZzoneArray7(x, j, 1)
                xZzoneBuf(i).xtag(x).intv(j).vonZeitMM = ZzoneArray7(x, j, 2)
                xZzoneBuf(i).xtag(x).intv(j).bisZeitHH = ZzoneArray7(x, j, 3)
                xZzoneBuf(i).xtag(x).intv(j).bisZeitMM = ZzoneArray7(x, j, 4)
            Next j
        Next x
    End Sub
    Public Sub Set_ZZoneBuf4(ByVal i As Integer, ByRef ZzoneArray4(,,) As Byte)
        Dim x As Integer
        Dim j As Integer

        ' Same layout for the four extra days, with indices up to (4, 3, 4). Unlike Set_ZZoneBuf7,
        ' this does not set zznr.
        For x = 1 To 4
            For j = 1 To 3
                xZzoneBuf(i).ftag(x).intv(j).vonZeitHH = ZzoneArray4(x, j, 1)

                xZzoneBuf(i).ftag(x).intv(j).vonZeitMM = ZzoneArray4(x, j, 2)
                xZzoneBuf(i).ftag(x).intv(j).bisZeitHH = ZzoneArray4(x, j, 3)
                xZzoneBuf(i).ftag(x).intv(j).bisZeitMM = ZzoneArray4(x, j, 4)
            Next j
        Next x
    End Sub
    Public Sub Set_DescBuf(ByVal i As Integer, ByVal xTyp As Byte, ByVal xSNr As Integer, ByVal xDesc1 As String, ByVal xDesc2 As String, ByVal xdata1 As String, ByVal xdata2 As String)
        ' i must lie within 0..DescCount as sized by the DescCount setter, or this throws
        ' IndexOutOfRangeException.
        xDescBuf(i).xTyp = xTyp
        xDescBuf(i).xSNr = xSNr
        xDescBuf(i).Text1 = xDesc1
        xDescBuf(i).Text2 = xDesc2
        xDescBuf(i).xdata1 = xdata1
        xDescBuf(i).xdata2 = xdata2

    End Sub

    Private Function HexAsciiStr(ByVal s As String) As String
        Dim i As Integer
        Dim c As Integer
        Dim a As String

        ' Formats the string as "[length]" followed by each character's two-digit hex code from
        ' hex0, with a space before the first code and dots between the rest. For example, "AB"
        ' gives "[2] 41.42".
        a = "[" & Len(s) & "]"
        For i = 1 To Len(s)
            c = Asc(Mid(s, i, 1))
            If i = 1 Then
                a = a & " "
            Else
                a = a & "."
            End If
            a = a & Me.hex0(c, 2)
        Next i
        HexAsciiStr = a
    End Function
#End Region

End Class
