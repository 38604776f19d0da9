' Shared constants and native declarations: string fragments for building display text and SQL,
' device type and command codes, language numbers, message-box style aliases, schema-qualified
' table names, and Win32 and helper DLL functions for INI files, windows, sleeping, computer name,
' services and CRC. Every member is Public in a Module, so other code uses it without
' qualification.
Option Explicit On
Option Strict On

Module CONSTS1
    Public Const SPI_SCREENSAVERRUNNING As Integer = 114
    Public Const XSETTINGS As String = "Settings"
    Public Const DEBUGstr As String = "DEBUG"
    Public Const RUN_SERVICE As Boolean = False
    Public Const TYP_PELSAZO As String = "CF"
    Public Const TYP_ACM3_PELSAZO As String = "3F"
    Public Const TYP_AREA As String = "FF"
    ''' <summary>
    ''' Each code is in single quotes and separated by commas, so the whole string can go straight
    ''' inside an SQL IN (...) list.
    ''' </summary>
    Public Const INTELLIGENT_DEVICE_ALL As String = "'21','22','36','3F','41','47','49','4B','4D','4F'"
    Public Const MAX_RTBTEXTLEN As Integer = 60000
    Public Const CLR_RTBTEXTLEN As Integer = 20000
    Public Const FIREBIRD_SERVER As String = "Firebird Server"
    Public Const DOMITTDBA As String = "DOMITTDBA"
    Public Const DOMELSDBA As String = "DOMELSDBA"
    Public Const PARAMETER As String = "Parameter"
    Public Const ITT4_DBN As String = "itt4db"
    Public Const ITT4_DBF As String = "itt4"
    Public Const ELS4_DBN As String = "els4db"
    Public Const ELS4_DBF As String = "els4"
    Public Const TEMP_EVENT_DAT As String = "temp-event.dat"
    ''' <summary>
    ''' The punctuation constants below are named by a short tag plus the character count, for
    ''' example pkt_3 is three dots and tr_8 is eight dashes; l, r or m marks where the symbol sits
    ''' beside its padding space, so dp_2l is ": " and dp_2r is " :".
    ''' </summary>
    Public Const ZE0 As String = "---"
    Public Const star_1 As String = "*"
    Public Const und_1 As String = "&"
    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const sp_2 As String = "  "
    Public Const sp_3 As String = "   "
    Public Const ul_1 As String = "_"
    Public Const ul_2 As String = "__"
    Public Const tr_1 As String = "-"
    Public Const tr_2 As String = "--"
    Public Const tr_3 As String = " - "
    Public Const tr_8 As String = "--------"
    Public Const bs_1 As String = "\"
    Public Const bs_2 As String = "\\"
    Public Const sl_1 As String = "/"
    Public Const sl_3 As String = " / "
    Public Const skl_1 As String = ";"
    Public Const dp_1 As String = ":"
    Public Const dp_2r As String = " :"
    Public Const dp_2l As String = ": "
    Public Const dp_3m As String = " : "
    Public Const pkt_1 As String = "."
    Public Const pkt_2 As String = ".."
    Public Const pkt_3 As String = "..."
    Public Const pkt_5 As String = "....."
    Public Const pkt_10 As String = ".........."
    Public Const az_1 As String = "!"
    Public Const hdaz_3 As String = "<!>"
    Public Const qm_1 As String = "?"
    Public Const hk_1 As String = "'"
    ''' <summary>
    ''' Two apostrophes is the form SQL uses for one apostrophe inside a quoted literal.
    ''' </summary>
    Public Const hk_2 As String = "''"
    Public Const ko_1 As String = ","
    Public Const ko_2l As String = ", "
    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"
    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"
    Public Const prz_1 As String = "%"
    Public Const xZUOx As String = "# --> #"
    Public Const hd_1l As String = "<"
    Public Const hd_1r As String = ">"
    Public Const hd_2l As String = "<<"
    Public Const hd_2r As String = ">>"
    Public Const pf_4r As String = " -> "
    Public Const gl_1 As String = "="
    Public Const gl_3 As String = " = "
    ''' <summary>
    ''' Eight hex digits, all F and all 0.
    ''' </summary>
    Public Const x8xF As String = "FFFFFFFF"
    Public Const x8x0 As String = "00000000"
    Public Const char_0 As String = "0"
    Public Const char_1 As String = "1"
    Public Const char_2 As String = "2"
    Public Const char_3 As String = "3"
    Public Const char_4 As String = "4"
    Public Const char_5 As String = "5"
    Public Const char_6 As String = "6"
    Public Const char_7 As String = "7"
    Public Const char_8 As String = "8"
    Public Const char_9 As String = "9"
    Public Const char_a As String = "a"
    Public Const char_b As String = "b"
    Public Const char_c As String = "c"
    Public Const char_d As String = "d"
    Public Const char_e As String = "e"
    Public Const char_f As String = "f"
    Public Const char_h As String = "h"
    Public Const char_i As String = "i"
    Public Const char_l As String = "l"
    Public Const char_m As String = "m"
    Public Const char_n As String = "n"
    Public Const char_o As String = "o"
    Public Const char_r As String = "r"
    Public Const char_s As String = "s"
    Public Const char_t As String = "t"
    Public Const char_x As String = "x"
    Public Const char_y As String = "y"
    ''' <summary>
    ''' Padded with a space on both sides, so they can be placed between SQL fragments without extra
    ''' spacing.
    ''' </summary>
    Public Const x_where_x As String = " where "
    Public Const x_and_x As String = " and "
    Public Const x_or_x As String = " or "
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    ''' <summary>
    ''' Language numbers run from 1 to 7, with LG_UNDEF as the last value.
    ''' </summary>
    Public Const LG_GR As Integer = 1
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6
    Public Const LG_UNDEF As Integer = 7
    ''' <summary>
    ''' Each name ends in the numeric value of its MsgBoxStyle member, for example mbs_48 is
    ''' Exclamation (48) and mbs_256 is DefaultButton2 (256). The values are bit flags and can be
    ''' combined with Or.
    ''' </summary>
    Public Const mbs_1 As MsgBoxStyle = MsgBoxStyle.OkCancel
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2
    Public Const mbs_512 As MsgBoxStyle = MsgBoxStyle.DefaultButton3
    ''' <summary>
    ''' Command codes are single characters, except DC_CMD_WRITEPAGE_4, which is "Z" followed by
    ''' "8". The ACM3 commands use digits instead of letters.
    ''' </summary>
    Public Const DC_CMD_SETEPROM As String = "B"
    Public Const DC_CMD_GETSERIALNO As String = "N"
    Public Const DC_CMD_TUERSTATUS As String = "R"
    Public Const DC_CMD_GETVERSION As String = "Q"
    Public Const DC_CMD_GETHIGHLEVEL As String = "V"
    Public Const DC_CMD_GETLOWLEVEL As String = "W"
    Public Const DC_CMD_WRITEPAGE As String = "Z"
    Public Const DC_CMD_WRITEPAGE_4 As String = "Z8"
    Public Const DC_CMD_ACM3_WRITEBLOCK_224 As String = "1"
    Public Const DC_CMD_ACM3_WRITETRSACTION As String = "2"
    Public Const CHECK_HIGH_LEVEL As Integer = 2
    Public Const TTYP_HITAG_S As String = "0C"
    ''' <summary>
    ''' Table and view names carry the quadalin schema prefix and are meant for direct use in SQL
    ''' text.
    ''' </summary>
    Public Const TABLE_ITT_CONFIG As String = "quadalin.ITT_Config"
    Public Const TABLE_ITT_VARCONFIG As String = "quadalin.ITT_VarConfig"
    Public Const TABLE_ITT_STAMMS As String = "quadalin.ITT_Stamms"
    Public Const TABLE_DELETEDSTAMMS As String = "quadalin.DeletedStamms"
    Public Const TABLE_TRSPROGDATA As String = "quadalin.TrsProgData"
    Public Const TABLE_ZEITZONEN As String = "quadalin.Zeitzonen"
    Public Const TABLE_FEIERTAGE As String = "quadalin.Feiertage"
    Public Const TABLE_FERIENTAGE As String = "quadalin.Ferientage"
    Public Const TABLE_ELS_CONFIG As String = "quadalin.ELS_Config"
    Public Const VIEW_VELS_CONFIG As String = "quadalin.VELS_Config"
    Public Const TABLE_ELS_VARCONFIG As String = "quadalin.ELS_VarConfig"
    Public Const TABLE_STAMMS As String = "quadalin.Stamms"
    Public Const VIEW_vSTAMMS_GPZUORDNUNG As String = "quadalin.VStamms_GpZuordnung"
    Public Const TABLE_DEVICES As String = "quadalin.Devices"
    Public Const TABLE_DEVICE_ZUORDNUNG As String = "quadalin.Device_Zuordnung"
    Public Const VIEW_vDEVICE_ZUORDNUNG As String = "quadalin.VDevice_Zuordnung"
    Public Const TABLE_DEVICE_RECHTE As String = "quadalin.Device_Rechte"
    Public Const VIEW_vDEVICE_RECHTE As String = "quadalin.VDevice_Rechte"
    Public Const TABLE_GRUPPEN As String = "quadalin.Gruppen"

    ''' <summary>
    ''' The caller must pass a string already filled to nSize characters as the buffer. The return
    ''' value is the number of characters copied, and the caller cuts the buffer to that length.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' This binds the same WritePrivateProfileStringA export, but lpString is typed Integer so that
    ''' passing 0 sends a null pointer, which makes Windows delete the key.
    ''' </summary>
    Public Declare Function DeletePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpNull As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Sleep blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Public Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    Public Declare Function GetForegroundWindow Lib "user32" () As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' nSize is in/out: it holds the buffer size on entry and the length of the returned name on
    ''' exit.
    ''' </summary>
    Public Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' dwErrCode is ByRef, so the DLL can return an error code alongside the Integer result.
    ''' </summary>
    Public Declare Function FindInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function StartInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    ''' <summary>
    ''' Takes one byte plus the running 16-bit value and returns the new value, so a checksum over a
    ''' buffer feeds each result into the next call.
    ''' </summary>
    Public Declare Function M16C_crc16 Lib "vbntsvc.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    ''' <summary>
    ''' lpvParam is ByRef Integer, so a query action writes its answer directly into the caller's
    ''' Integer variable.
    ''' </summary>
    Public Declare Function SystemParametersInfoSS Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByRef lpvParam As Integer, ByVal fuWinIni As Integer) As Integer
End Module
