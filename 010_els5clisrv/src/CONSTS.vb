' Shared compile-time constants for the rest of the program: message-box style aliases, palette
' indices, parenthesised file-status tags, language codes, punctuation and single-character
' strings, numeric error codes, INI group and key names, and one structure for per-connection
' socket state. The module has no methods and no mutable state, so other modules only read these
' values by name.
Imports VB = Microsoft.VisualBasic
Module CONSTS

    Public Const MAX_TEXTLEN = 60000
    Public Const CLR_TEXTLEN = 6000

    ''' <summary>
    ''' Each mbs_ name carries the numeric value of the MsgBoxStyle member it aliases (3, 4, 16, 32,
    ''' 48, 64, 256), and the values can be combined with Or, e.g. mbs_4 Or mbs_32 Or mbs_256 gives
    ''' 292.
    ''' </summary>
    Public Const mbs_3 = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 = MsgBoxStyle.YesNo
    Public Const mbs_16 = MsgBoxStyle.Critical
    Public Const mbs_32 = MsgBoxStyle.Question
    Public Const mbs_48 = MsgBoxStyle.Exclamation
    Public Const mbs_64 = MsgBoxStyle.Information
    Public Const mbs_256 = MsgBoxStyle.DefaultButton2

    ''' <summary>
    ''' The indices are not contiguous: 7, 8, 10 and 11 have no name, so only these twelve values
    ''' are defined.
    ''' </summary>
    Public Const COL_SCHWARZ = 0
    Public Const COL_D_BLAU = 1
    Public Const COL_D_GRUEN = 2
    Public Const COL_TUERKIS = 3
    Public Const COL_D_ROT = 4
    Public Const COL_D_VIOLETT = 5
    Public Const COL_OCKER = 6
    Public Const COL_BLAU = 9
    Public Const COL_ROT = 12
    Public Const COL_VIOLETT = 13
    Public Const COL_GELB = 14
    Public Const COL_WEISS = 15

    Public Const FINFO_OPEN As String = "(open)"
    Public Const FINFO_PRINT As String = "(print)"
    Public Const FINFO_CLOSE As String = "(close)"

    ''' <summary>
    ''' Four dash groups separated by dots follow the dotted-quad layout of an IPv4 address, but the
    ''' text is not a parseable address.
    ''' </summary>
    Public Const EMPTY_IP_STRING As String = "- - -. - - -. - - -. - - -"

    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2


    '// Sprachen
    Public Const LG_GR As Integer = 1
    ''' <summary>
    ''' The language codes run consecutively from LG_GR = 1 up to LG_UNDEF = 7, which is the
    ''' highest.
    ''' </summary>
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6
    Public Const LG_UNDEF As Integer = 7

    '// standard parameter
    Public Const sp_0 = ""
    ''' <summary>
    ''' These Consts have no As clause, so each takes the type of its literal, which is String here.
    ''' </summary>
    Public Const sp_1 = " "
    Public Const dp_1 = ":"
    Public Const dp_2l = ": "
    Public Const kl_l = "("
    Public Const kl_r = ")"
    Public Const bs_1 = "\"
    Public Const pkt_1 = "."
    Public Const tr_1 = "-"
    Public Const tr_3 = " - "
    Public Const pkt_3 = "..."
    Public Const pkt_10 = ".........."
    Public Const ko_1 = ","
    Public Const ko_2l = ", "
    Public Const hd_1l = "<"
    Public Const hd_1r = ">"

    ''' <summary>
    ''' Each char_ value is a one-character String, not a Char, so it can be concatenated or
    ''' compared with strings directly.
    ''' </summary>
    Public Const char_0 = "0"
    Public Const char_1 = "1"
    Public Const char_3 = "3"
    Public Const char_4 = "4"
    Public Const char_7 = "7"
    Public Const char_9 = "9"
    Public Const char_b = "b"
    Public Const char_c = "c"
    Public Const char_d = "d"
    Public Const char_e = "e"
    Public Const char_i = "i"
    Public Const char_l = "l"
    Public Const char_m = "m"
    Public Const char_n = "n"
    Public Const char_o = "o"
    Public Const char_r = "r"
    Public Const char_s = "s"
    Public Const char_t = "t"

    ''' <summary>
    ''' The error codes fall into groups: 0 for no error, 1 to 3 for file conditions, 11 for a
    ''' socket condition, and 101 to 107 for address, device and data checks.
    ''' </summary>
    Public Const PERR_NO_ERROR As Integer = 0
    Public Const PERR_FILE_BUSY As Integer = 1
    Public Const PERR_FILE_OVERFLOW As Integer = 2
    Public Const PERR_FILE_OTHERERROR As Integer = 3
    Public Const PERR_SOCKET_NEXT_BUSY As Integer = 11

    Public Const PERR_UNKNOWN_IP_ADDR As Integer = 101
    Public Const PERR_WRONG_DEVICETYPE As Integer = 102
    Public Const PERR_INVALID_DEVICETYPE As Integer = 103
    Public Const PERR_WRONG_DEVICESNR As Integer = 104
    Public Const PERR_INVALID_DATA As Integer = 105
    Public Const PERR_WRONG_MODULO As Integer = 106
    Public Const PERR_INACTIVE_DEVICE As Integer = 107

#Region "Registrystrings und Inis"

    '// INI - Datei; Gruppe- und Spaltennamen
    Public Const AppSettings As String = "Settings"
    ''' <summary>
    ''' All key names share the prefix cliservtcpF_ and belong to the INI group named by
    ''' AppSettings.
    ''' </summary>
    Public Const CSTCP_LEFT As String = "cliservtcpF_Left"
    Public Const CSTCP_TOP As String = "cliservtcpF_Top"
    Public Const CSTCP_WIDTH As String = "cliservtcpF_Width"
    Public Const CSTCP_HEIGHT As String = "cliservtcpF_Height"
    Public Const CSTCP_WINDOWSTATE As String = "cliservtcpF_WindowState"
    Public Const CSTCP_RUNNING As String = "cliservtcpF_Running"

#End Region

#Region "Structures"

    ''' <summary>
    ''' The structure is a value type, so assigning it copies all fields. A new instance starts with
    ''' False flags, zero port and Nothing strings. RandomNumber is stored as a String, not a
    ''' number.
    ''' </summary>
    Public Structure CtrlSockType
        Dim HasBeenUsed As Boolean
        Dim Connected As Boolean
        Dim IPPort As Integer
        Dim IPAddr As String
        Dim LoginDone As Boolean
        Dim LogoutDone As Boolean
        Dim RandomNumber As String
    End Structure

#End Region

End Module
