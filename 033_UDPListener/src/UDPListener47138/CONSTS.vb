' Shared constants and record layouts. Several constant groups share one numbering space: the
' PERR_ codes fall into bands (0–3 file, 11 socket, 101–107 device checks), and the LG_ values run
' 1 to 7 with LG_UNDEF last. The structures are plain value types. Their arrays and strings start
' as Nothing until the matching Initialize is called, so callers must initialize a value before
' indexing or reading its arrays.
Namespace UDPListener47138
Module CONSTS

    Public Const CHECK_TCP_EVENT As String = "CHECK_TCP_EVENT5_#"
    Public Const CHECK_PSRV_FILE As String = "CHECK_PSRV5_FILE_#"
    Public Const SAVE_PSRV_RTF   As String = "SAVE_PSRV5_RTF_#"
    Public Const LINE_X_UMMELD   As String = "LINE5_#_UMMELD"
    Public Const ELS5_LINE As String = "ELS5 LINE"
    ''' <summary>
    ''' Placeholder text laid out as four dotted groups of dashes.
    ''' </summary>
    Public Const EMPTY_IP_STRING As String = "- - -. - - -. - - -. - - -"

    ''' <summary>
    ''' Same text as xSettings. PsrvTcpMain.MainInit writes PSTCP_WINDOWSTATE under this section,
    ''' and SaveFormSettings and LoadFormSettings use the literal "Settings", so all of them meet in
    ''' one registry section.
    ''' </summary>
    Public Const AppSettings As String = "Settings"
    Public Const PSTCP_LEFT As String = "pservtcpF_Left"
    Public Const PSTCP_TOP As String = "pservtcpF_Top"
    Public Const PSTCP_WIDTH As String = "pservtcpF_Width"
    Public Const PSTCP_HEIGHT As String = "pservtcpF_Height"
    Public Const PSTCP_WINDOWSTATE As String = "pservtcpF_WindowState"
    Public Const PSTCP_RUNNING As String = "pservtcpF_Running"

    Public Const MAX_TEXTLEN As Integer = 60000
    ''' <summary>
    ''' CLR_TEXTLEN is one tenth of MAX_TEXTLEN (6000 vs 60000).
    ''' </summary>
    Public Const CLR_TEXTLEN As Integer = 6000

    Public Const mbs_3  As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4  As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

    Public Const COL_SCHWARZ As Integer = 0
    Public Const COL_D_BLAU As Integer = 1
    Public Const COL_D_GRUEN As Integer = 2
    Public Const COL_TUERKIS As Integer = 3
    Public Const COL_D_ROT As Integer = 4
    Public Const COL_D_VIOLETT As Integer = 5
    Public Const COL_OCKER As Integer = 6
    ''' <summary>
    ''' The colour indices are not contiguous: 7, 8, 10 and 11 have no constant here.
    ''' </summary>
    Public Const COL_BLAU As Integer = 9
    Public Const COL_ROT As Integer = 12
    Public Const COL_VIOLETT As Integer = 13
    Public Const COL_GELB As Integer = 14
    Public Const COL_WEISS As Integer = 15

    Public Const FINFO_OPEN As String = "(open)"
    Public Const FINFO_PRINT As String = "(print)"
    Public Const FINFO_CLOSE As String = "(close)"

    ''' <summary>
    ''' Mode values for xTimer1 and xTimer2 in PsrvTcpMain: TIMER_START arms a timer and TIMER_DONE
    ''' polls it; any other mode makes both return False.
    ''' </summary>
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2

    Public Const LG_GR As Integer = 1
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6
    Public Const LG_UNDEF As Integer = 7

    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const dp_1 As String = ":"
    Public Const dp_2l As String = ": "
    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"
    Public Const bs_1 As String = "\"
    Public Const pkt_1 As String = "."
    Public Const tr_1 As String = "-"
    Public Const tr_3 As String = " - "
    Public Const pkt_3 As String = "..."
    Public Const ko_1 As String = ","
    Public Const ko_2l As String = ", "
    Public Const hd_1l As String = "<"
    Public Const hd_1r As String = ">"
    Public Const char_0 As String = "0"
    Public Const char_1 As String = "1"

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

    Public Const xSettings As String = "Settings"

    ''' <summary>
    ''' Address and port are both kept as strings; Initialize sets the two fields in one call.
    ''' </summary>
    Public Structure _IPSendTo
        Public _ipAddr As String
        Public _xPort As String

        Public Sub Initialize(ByVal ipAddr As String, ByVal xPort As String)
            _ipAddr = ipAddr : _xPort = xPort
        End Sub
    End Structure

    ''' <summary>
    ''' VBFixedArray(15) gives upper bound 15, so each field is 16 bytes and the ten fields make a
    ''' 160-byte record for FileGet/FilePut. The attribute does not allocate anything, so Initialize
    ''' must ReDim every field before the record is read, written or indexed.
    ''' </summary>
    Public Structure PSrvFileType
        <VBFixedArray(15)> Public tf1_TypSNrAk() As Byte
        <VBFixedArray(15)> Public tf2_IPAddr() As Byte
        <VBFixedArray(15)> Public tf3_xdesc() As Byte
        <VBFixedArray(15)> Public tf4_xdesc() As Byte
        <VBFixedArray(15)> Public tf5_xdesc() As Byte
        <VBFixedArray(15)> Public tf6_xdesc() As Byte
        <VBFixedArray(15)> Public tf7_AESKey() As Byte
        <VBFixedArray(15)> Public tf8_AESKey() As Byte
        <VBFixedArray(15)> Public tf9_AESKey() As Byte
        <VBFixedArray(15)> Public tfA_AESKey() As Byte

        Public Sub Initialize()
            ReDim tf1_TypSNrAk(15)
            ReDim tf2_IPAddr(15)
            ReDim tf3_xdesc(15)
            ReDim tf4_xdesc(15)
            ReDim tf5_xdesc(15)
            ReDim tf6_xdesc(15)
            ReDim tf7_AESKey(15)
            ReDim tf8_AESKey(15)
            ReDim tf9_AESKey(15)
            ReDim tfA_AESKey(15)
        End Sub
    End Structure

    Public Structure DeviceType
        Public DeviceTyp As String
        Public DeviceSNr As String
        Public AkStatus As Boolean
        Public IsHTDevice As Boolean
        Public IsMF5Device As Boolean
        Public IsMF7Device As Boolean
        Public Cancel6NextOk As Boolean
        Public Cancel6ErrCnt2 As Integer
        Public CancelTimer As Integer
        Public ReceiveErrPort As Integer
        Public IPAddr As String
        Public DeviceDesc As String
        Public AESKey32 As String
        Public ACM_RFNM_SNr As String
        Public ACM_RFNM_SharedKey64 As String       'Shared AES Key 64 Zeichen abgeleitet aus CRAESKey der RFNEU Map
        Public DEV_SharedKey64 As String            'Shared AES Key 64 Zeichen abgeleitet aus TypSNr
        Public RFNM_DL_Counter As Integer
        Public XDEV_DL_Counter As Integer
        Public HTEventCounter1() As Byte
        Public HTEventCounter2() As Byte

        ''' <summary>
        ''' Only the strings are reset to sp_0 (empty, not Nothing), and the two counters are sized
        ''' to four bytes each (ReDim 3). The Boolean and Integer fields keep whatever they held, so
        ''' reusing a value through Initialize does not clear flags, counters or ports.
        ''' </summary>
        Public Sub Initialize()
            DeviceTyp = CONSTS.sp_0 : DeviceSNr = CONSTS.sp_0
            IPAddr = CONSTS.sp_0 : DeviceDesc = CONSTS.sp_0 : AESKey32 = CONSTS.sp_0
            ACM_RFNM_SNr = CONSTS.sp_0 : ACM_RFNM_SharedKey64 = CONSTS.sp_0
            DEV_SharedKey64 = CONSTS.sp_0
            ReDim HTEventCounter1(3) : ReDim HTEventCounter2(3)
        End Sub
    End Structure

    ''' <summary>
    ''' Has no Initialize, so IPAddr and IPData are Nothing and the numeric and Boolean fields are
    ''' zero or False on a fresh value.
    ''' </summary>
    Public Structure CtrlSockType                   'ControlSocket UDP-Sender
        Public HasBeenUsed As Boolean
        Public Connected As Boolean
        Public DeviceIndex As Integer
        Public IPPort As Integer
        Public IPAddr As String
        Public IPData As String
    End Structure

End Module
End Namespace
