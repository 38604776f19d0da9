' Shared constants and one device record used across the program: message-box styles, punctuation
' strings for building text, network ports, broadcast and command codes, frame delimiters and
' error texts. It also declares an external 16-bit checksum routine that takes one byte and a
' 16-bit value per call. DallevexType holds one device's address settings and identity fields, and
' its Initialize must run before those fields are read.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic.Compatibility

Module CONSTS

    ''' <summary>
    ''' Short is signed, so checksum results above &amp;H7FFF come back as negative numbers, for
    ''' example &amp;HFFFF arrives as -1.
    ''' </summary>
    Declare Function M16C_crc16 Lib "vbntsvc.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    Public Const AppTitle As String = "SolnoRio-IPConfig"

    ''' <summary>
    ''' Being a Const, switching debug mode means rebuilding rather than changing a setting at run
    ''' time.
    ''' </summary>
    Public Const DO_DEBUGMODE As Boolean = False
    Public Const DebugText As String = "DEBUG"

    Public Const EmptyString As String = ""
    ''' <summary>
    ''' Inside this module the name Space resolves to this one-character string rather than the
    ''' runtime Space function, which is what Initialize passes as fill text.
    ''' </summary>
    Public Const Space As String = " "
    Public Const Underscore As String = "_"
    Public Const Period As String = "."
    Public Const Dash As String = "-"
    Public Const SpacedDash As String = " - "
    Public Const SpacedSlash As String = " / "
    Public Const Colon As String = ":"
    Public Const ColonSpaceRight As String = ": "
    Public Const SpaceColon As String = " :"
    Public Const ExclamationMark As String = "!"
    Public Const Ampersand As String = "&"
    Public Const OpenParenthesis As String = "("
    Public Const CloseParenthesis As String = ")"
    Public Const OpenBracket As String = "["
    Public Const CloseBracket As String = "]"
    Public Const EqualsSign As String = "="
    Public Const SpacedEquals As String = " = "
    Public Const OpenAngleBrackets As String = "<<"
    Public Const CloseAngleBrackets As String = ">>"
    Public Const SpacedArrow As String = " -> "
    Public Const Ellipsis As String = "..."
    Public Const LongEllipsis As String = ".........."
    Public Const CommaSpace As String = ", "
    Public Const ZeroDigit As String = "0"
    Public Const EightDigit As String = "8"

    Public Const YesNoButtons As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const QuestionStyle As MsgBoxStyle = MsgBoxStyle.Question
    Public Const ExclamationStyle As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const InformationStyle As MsgBoxStyle = MsgBoxStyle.Information
    Public Const DefaultSecondButton As MsgBoxStyle = MsgBoxStyle.DefaultButton2
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    Public Const xSETTINGS As String = "Settings"
    Public Const DC_GET_DATA As Integer = 2
    Public Const DOM_NetManager As String = "DOM NetManager"
    Public Const DOM_RF_NetManager As String = "DOM RF NetManager"
    Public Const ELS_NetManager As String = "ELS NetManager"
    Public Const ELS_RF_NetManager As String = "ELS RF NetManager"
    Public Const TH_AES_RECV As String = "Error message: <AES> received.!"
    Public Const TH_BSY_RECV As String = "Error message: <BSY> received.!"

    ''' <summary>
    ''' Kept as Integer, so building a frame needs a conversion to Char or Byte, for example
    ''' ChrW(STX).
    ''' </summary>
    Public Const STX As Integer = &H2
    Public Const ETX As Integer = &H3

    ''' <summary>
    ''' IP_NONE is the all-zero address and BROADCAST_IP the limited broadcast address.
    ''' </summary>
    Public Const IP_NONE As String = "0.0.0.0"
    Public Const BROADCAST_IP As String = "255.255.255.255"

    Public Const MAX_BUSYCNT As Integer = 3

    'Network ports
    Public Const TH_CONFIG_PORT As Integer = 19000
    ''' <summary>
    ''' The two ports are adjacent, 19000 and 19001.
    ''' </summary>
    Public Const TH_NETWORK_PORT As Integer = 19001

    'Broadcast messages
    Public Const TH_BC_CMD_DEVICE As String = "D"
    ''' <summary>
    ''' Broadcast codes are bare single letters, unlike the command codes below, which carry a
    ''' trailing underscore.
    ''' </summary>
    Public Const TH_BC_CMD_ERROR As String = "E"
    Public Const TH_BC_CMD_IP_ASSIGN As String = "P"
    Public Const TH_BC_CMD_VIRGIN As String = "V"

    'Commands
    Public Const TH_CMD_ALIVE As String = "A" & Underscore
    ''' <summary>
    ''' Each command is its letter plus Underscore, so every prefix is two characters, for example
    ''' "B_".
    ''' </summary>
    Public Const TH_CMD_SETSTATUS As String = "B" & Underscore
    Public Const TH_CMD_GETDEVICE As String = "G" & Underscore
    Public Const TH_CMD_GETIPPARA As String = "H" & Underscore
    Public Const TH_CMD_LOGIN As String = "I" & Underscore
    Public Const TH_CMD_GETPUSHPARA As String = "J" & Underscore
    Public Const TH_CMD_AESKEY As String = "K" & Underscore
    Public Const TH_CMD_SETPUSHPARA As String = "L" & Underscore
    Public Const TH_CMD_LOGOUT As String = "O" & Underscore
    Public Const TH_CMD_SETPSRVIPPARA As String = "Q" & Underscore
    Public Const TH_CMD_GETPSRVIPPARA As String = "R" & Underscore
    Public Const TH_CMD_SETDEVICE As String = "S" & Underscore
    Public Const TH_CMD_IP_ASSIGN As String = "T" & Underscore
    Public Const TH_CMD_VERSION_IO As String = "U" & Underscore
    Public Const TH_CMD_GETPROAESKEY As String = "W" & Underscore

    ''' <summary>
    ''' The three fixed-length fields total 2 + 8 + 4 = 14 characters.
    ''' </summary>
    Structure DallevexType
        Dim IP_Addr As String
        Dim IP_AddrNM As String
        Dim IP_Mask As String
        Dim IP_Gate As String
        Dim Description As String
        Dim LabelNr As String
        ''' <summary>
        ''' FixedLengthString keeps its declared width, padding shorter values with spaces and
        ''' cutting longer ones to length.
        ''' </summary>
        <VBFixedString(2)> Dim DeviceType As VB6.FixedLengthString
        <VBFixedString(8)> Dim SerienNr As VB6.FixedLengthString
        <VBFixedString(4)> Dim Version As VB6.FixedLengthString

        ''' <summary>
        ''' A new DallevexType leaves every field Nothing, so call this before reading any field.
        ''' </summary>
        Public Sub Initialize()
            ' Empty strings instead of Nothing let callers concatenate or compare these fields
            ' without a null check.
            IP_Addr = ""
            IP_AddrNM = ""
            IP_Mask = ""
            IP_Gate = ""
            Description = ""
            LabelNr = ""
            ' The lengths here must match the VBFixedString attributes above; each field starts as
            ' that many spaces, for example eight for SerienNr.
            DeviceType = New VB6.FixedLengthString(2, Space)
            SerienNr = New VB6.FixedLengthString(8, Space)
            Version = New VB6.FixedLengthString(4, Space)
        End Sub

    End Structure

End Module
