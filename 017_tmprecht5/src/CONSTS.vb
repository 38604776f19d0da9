' Shared compile-time values and Win32 imports used across the program: schema-qualified table and
' view names, Declare signatures for window, keyboard, INI-file, atom and user or computer name
' calls, message-box style aliases, language numbers, transponder type codes with their icon
' indices, access-right bits, fixed cursor statements, and short text fragments for building
' messages and SQL. The module holds no state and runs nothing. Callers combine its values
' themselves, for example styles with Or and SQL text with &.
Option Strict Off
Option Explicit On

Friend Module CONSTS
    ''' <summary>
    ''' Every object name carries the quadalin owner, the same text as QUADALIN, so moving the schema
    ''' means changing each entry here.
    ''' </summary>
    Public Const TABLE_STAMMS As String = "quadalin.Stamms"
    Public Const VIEW_STAMMS As String = "quadalin.VStamms"
    Public Const TABLE_STAMM_TYPEN As String = "quadalin.Stamm_Typen"
    Public Const VIEW_vSTAMMS_GPZUORDNUNG As String = "quadalin.VStamms_GpZuordnung"
    Public Const VIEW_vSTAMMS_BE_GPZUORDNUNG As String = "quadalin.VStamms_BE_GpZuordnung"
    Public Const TABLE_GRUPPEN_ZUORDNUNG As String = "quadalin.Gruppen_Zuordnung"
    Public Const TABLE_DEVICES As String = "quadalin.Devices"
    Public Const VIEW_DEVICES As String = "quadalin.VDevices"
    ''' <summary>
    ''' Unlike its neighbours, this value already carries the alias dx after the table name, so it
    ''' fits only where a table reference with an alias is allowed, such as right after FROM or
    ''' JOIN, and columns must then be written as dx.column.
    ''' </summary>
    Public Const TABLE_DEVICES_DX As String = "quadalin.Devices dx"
    Public Const TABLE_DEVICE_RECHTE As String = "quadalin.Device_Rechte"
    Public Const VIEW_DEVICE_RECHTE As String = "quadalin.VDevice_Rechte"
    Public Const VIEW_DEVICE_ZUORDNUNG As String = "quadalin.VDevice_Zuordnung"
    Public Const VIEW_DEVICE_ZUORDNUNG2 As String = "quadalin.VDevice_Zuordnung2"
    Public Const TABLE_DEVICE_TEMPRECHTE As String = "quadalin.Device_TempRechte"
    Public Const VIEW_DEVICE_TEMPRECHTE As String = "quadalin.VDevice_TempRechte"
    Public Const VIEW_EREIGNISSE As String = "quadalin.VEreignisse"
    Public Const TABLE_EREIGNIS_INFOS As String = "quadalin.Ereignis_Infos"
    Public Const VIEW_EREIGNIS_INFO_DEVICES As String = "quadalin.VEreignis_Info_Devices"
    Public Const VIEW_USERS As String = "quadalin.VUsers"
    Public Const TABLE_ZEITZONEN As String = "quadalin.Zeitzonen"
    Public Const TABLE_ONLINECMD As String = "quadalin.OnlineCmd"
    Public Const TABLE_DEVICE_OTHERDATA As String = "quadalin.Device_OtherData"

    ''' <summary>
    ''' The result is a Short whose high bit is set while the key is down, so a pressed key reads as
    ''' a negative number; test with &lt; 0 or And &amp;H8000 rather than comparing with 1.
    ''' </summary>
    Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short
    Public Const VK_LBUTTON As Integer = &H1 ' Left mouse button
    Public Const VK_RBUTTON As Integer = &H2 ' Right mouse button
    Public Const VK_CANCEL As Integer = &H3 ' Control-break processing
    Public Const VK_MBUTTON As Integer = &H4 ' Middle mouse button '(NT 4.0)
    ''' <summary>
    ''' VK_MENU is the Alt key; together with VK_SHIFT and VK_CONTROL these are the modifier codes
    ''' to pass to GetAsyncKeyState.
    ''' </summary>
    Public Const VK_SHIFT As Integer = &H10
    Public Const VK_CONTROL As Integer = &H11
    Public Const VK_MENU As Integer = &H12
    ''' <summary>
    ''' These are the hWndInsertAfter values for SetWindowPos; the two negative ones switch a window
    ''' into or out of the always-on-top band.
    ''' </summary>
    Public Const HWND_TOP As Integer = 0
    Public Const HWND_BOTTOM As Integer = 1
    Public Const HWND_TOPMOST As Integer = -1
    Public Const HWND_NOTOPMOST As Integer = -2
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_NOACTIVATE As Integer = &H10
    Public Const SWP_SHOWWINDOW As Integer = &H40
    ''' <summary>
    ''' SWP_NOMOVE Or SWP_NOSIZE gives &amp;H3, so a SetWindowPos call with FLAGS changes only the Z
    ''' order and ignores the X, Y, cx and cy arguments.
    ''' </summary>
    Public Const FLAGS As Integer = SWP_NOMOVE Or SWP_NOSIZE
    ''' <summary>
    ''' With this flag FormatMessage looks up the system text for dwMessageId and ignores lpSource.
    ''' </summary>
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' The ANSI variant writes into lpBuffer, so the caller must pre-size the string, for example
    ''' with Space(256), and pass that length in nSize; the return value is the number of characters
    ''' written, and 0 means failure.
    ''' </summary>
    Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
    ''' <summary>
    ''' nSize is in and out: the buffer size goes in and the length written comes back, so the
    ''' result must be cut to that length or at the first null before use.
    ''' </summary>
    Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' Sleep blocks the calling thread for the given milliseconds, so on the UI thread the window
    ''' stops repainting and responding for that time.
    ''' </summary>
    Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    ''' <summary>
    ''' The callback returns nonzero to continue the enumeration and zero to stop it early;
    ''' EnumWindows calls it synchronously, so the delegate only has to stay referenced until
    ''' EnumWindows returns.
    ''' </summary>
    Delegate Function EnumWindowsProcDelegate(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
    Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsProcDelegate, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Returns the number of characters copied, not counting the terminating null; when the key is
    ''' missing lpDefault is copied instead, and text longer than nSize is cut off.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    ''' <summary>
    ''' Passing Nothing as lpKeyName deletes the whole section, and Nothing as lpString deletes just
    ''' that key.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Fields declared with Dim inside a Structure are public, so every field here is readable and
    ''' writable by callers.
    ''' </summary>
    Public Structure MandantType
        Dim MandantNr As Integer
        Dim MandantDesc As String
        Dim MandantSel As Boolean
        Dim MandantSel2 As String
    End Structure
    ''' <summary>
    ''' IsIconic is nonzero for a minimized window; SW_RESTORE rather than SW_SHOW is the value that
    ''' returns such a window to its former size before SetForegroundWindow brings it forward.
    ''' </summary>
    Declare Function IsIconic Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' String atoms lie in the range &amp;HC000 to &amp;HFFFF, which a Short holds as a negative
    ''' number, so results must be tested against 0 rather than with &gt; 0. Each add raises the
    ''' atom's reference count, and only a matching GlobalDeleteAtom lowers it.
    ''' </summary>
    Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
    Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal nAtom As Short) As Short
    Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal lpString As String) As Short

    Public Const SW_SHOW As Integer = 5 '(* Activates the window and displays it in its'/* current size and position. *)/*
    Public Const SW_RESTORE As Integer = 9 '(* Activates and displays the window. If the window is minimized or' /* maximized, Windows restores it to its original size and position.' An application should specify this flag when restoring a minimized window.*)/*

    Public Const vbDarkMagenta As Integer = &HC000C0
    ''' <summary>
    ''' The number in each alias is the MsgBoxStyle value, and the values combine with Or: mbs_4 Or
    ''' mbs_32 Or mbs_256 gives 4 + 32 + 256 = 292, a Yes/No question box with No as the default
    ''' button.
    ''' </summary>
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    'Konstanten für Sprachauswahl
    Public Const LG_GR As Integer = 1 'Deutsch
    Public Const LG_UK As Integer = 2 'Englisch
    Public Const LG_NL As Integer = 3 'Niederländisch
    Public Const LG_FR As Integer = 4 'Französisch
    Public Const LG_SP As Integer = 5 'Spanisch
    Public Const LG_IT As Integer = 6 'Italienisch


    ': FIXED-START Transponder Typen
    '****************************************************************************
    '* WICHTIGER Hinweis: Jeder Transpondertyp sollte hier NUR einmal vorkommen *
    '*                  (dies ist eine notwendige Voraussetzung für das        *
    '*                   Malprotokoll und den Profilabgleich)                  *
    '*
    Public Const TTYP_HITAG_2 As String = "00"
    Public Const TTYP_HITAG_1 As String = "01"
    Public Const TTYP_DEISTER_ALT As String = "02" 'Transponder-Typ Deister RW 5600 (frühere Version)
    Public Const TTYP_DEISTER_NEU As String = "03" 'Transponder-Typ Deister RW 5610 (aktuelle Version)
    Public Const TTYP_DEISTER_0X As String = "0X" 'WIRD NOCH VERWENDET bei Suchlauf mit Steckereinsatz 0X
    Public Const TTYP_BUTLER As String = "0A"
    Public Const TTYP_HITAG_S As String = "0C"
    Public Const TTYP_EM_1 As String = "2A"
    Public Const TTYP_EM_2 As String = "2B"
    Public Const TTYP_MIFARE_C As String = "09"
    Public Const TTYP_MIFARE_D As String = "47"
    '# Nur sicherstellen, dass kein Leer-String in DB!
    Public Const TTYP_UNDEFINIERT As String = "FF"
    ': FIXED-ENDE
    '****************************************************************************
    '* Icon-Verzeichnis
    '*
    Public Const ICON_SORT_ASC As Integer = 0    ' Icon zum Sortieren
    Public Const ICON_SORT_DSC As Integer = 1    ' Icon zum Sortieren
    ''' <summary>
    ''' The plain and _ZE0 icons of the first seven transponder kinds are 7 apart (2 to 8 against 9
    ''' to 15), while the EM pairs sit next to each other (26/27, 28/29), so no single fixed offset
    ''' turns an icon into its _ZE0 variant.
    ''' </summary>
    Public Const ICON_HITAG_2 As Integer = 2 ' Transponder VeldaNorThermo
    Public Const ICON_HITAG_1 As Integer = 3 ' Transponder VeldaNor60/VeldaNorClassic
    Public Const ICON_HITAG_S As Integer = 4 ' Transponder VeldaNorSecure
    Public Const ICON_DEISTER_ALT As Integer = 5 ' Transponder Deister 5600
    Public Const ICON_DEISTER_NEU As Integer = 6 ' Transponder Deister 5610
    Public Const ICON_BUTLER As Integer = 7 ' Transponder DOMprotection
    Public Const ICON_TRSP_X As Integer = 8 ' Transponder, der weder Hitag 1/2 noch Deister NEU noch Buttler ist.
    Public Const ICON_HITAG_2_ZE0 As Integer = 9 ' Dto. mit Zeitzone 0
    Public Const ICON_HITAG_1_ZE0 As Integer = 10 ' Dto. mit Zeitzone 0
    Public Const ICON_HITAG_S_ZE0 As Integer = 11 ' Dto. mit Zeitzone 0
    Public Const ICON_DEISTER_ALT_ZE0 As Integer = 12 ' Dto. mit Zeitzone 0
    Public Const ICON_DEISTER_NEU_ZE0 As Integer = 13 ' Dto. mit Zeitzone 0
    Public Const ICON_BUTLER_ZE0 As Integer = 14 ' Dto. mit Zeitzone 0
    Public Const ICON_TRSP_X_ZE0 As Integer = 15 ' Dto. mit Zeitzone 0
    Public Const ICON_GESPERRT As Integer = 16 ' Transponder mit art="*xx" bzw. ort="*xx"
    Public Const ICON_KNAUFZYLINDER As Integer = 17 ' Knaufzylinder
    Public Const ICON_STG_MFS As Integer = 18 ' Erkennung wenn MFS gefunden wurde.
    Public Const ICON_LESE_STEUEREINHEIT As Integer = 19
    Public Const ICON_STG_OEM As Integer = 20
    Public Const ICON_STG_BUT As Integer = 21
    Public Const ICON_PTG_RDR As Integer = 22
    Public Const ICON_STG_UNDEF As Integer = 23
    Public Const ICON_ZEITZONE As Integer = 24
    Public Const ICON_STG_ACM As Integer = 25
    Public Const ICON_EM_1 As Integer = 26
    Public Const ICON_EM_1_ZE0 As Integer = 27
    Public Const ICON_EM_2 As Integer = 28
    Public Const ICON_EM_2_ZE0 As Integer = 29
    Public Const ICON_ZYL_PRO As Integer = 30
    Public Const ICON_BSL_PRO As Integer = 31
    Public Const ICON_ZYL_ELS_47 As Integer = 32
    Public Const ICON_PELSAZO As Integer = 33
    ': FIXED--------------------------------------------------

    Public Const USE_ZE0_ICON As Boolean = True

    ''' <summary>
    ''' The SEL_ICON numbers are counted separately from the ICON_ numbers above; 5, 9 and 20 also
    ''' occur there with other meanings, so the two sets cannot be swapped.
    ''' </summary>
    Public Const SEL_ICON_TRSP_HITAG As Integer = 5
    Public Const SEL_ICON_PRINTER As Integer = 9
    Public Const SEL_ICON_TRSP_BUTLER As Integer = 20

    '----------------------
    ': Fixed - Start
    Public Const DB_I8_VERSION As String = "I8" 'Version MIN db-version (CHAR4)
    Public Const KARTE_BEZEICHNER As String = "C1"
    Public Const LESER_BEZEICHNER As String = "C2"
    Public Const PTG_CUSTOM_NO As String = "I6"
    ': Fixed - Ende
    Public Const SQL_servername As String = "SQLservername"
    Public Const SQL_start As String = "SQLstart"

    ': Fixed - Start
    Public Const WSQL_C1 As Integer = 1
    ''' <summary>
    ''' S1 must already be prepared before C1 is declared on it; the order is declare, open, fetch,
    ''' close, then drop S1. With these fixed names only one such cursor can exist at a time, which
    ''' matches MAX_CURSORS.
    ''' </summary>
    Public Const WSQL_C1_DECL As String = "DECLARE C1 CURSOR FOR S1"
    Public Const WSQL_C1_OPEN As String = "OPEN C1"
    Public Const WSQL_C1_CLOSE As String = "CLOSE C1"
    Public Const WSQL_C1_DROP As String = "DROP STATEMENT S1"

    Public Const MAX_CURSORS As Integer = 1
    ': Fixed - ENDE

    Public Const QUADALIN As String = "quadalin"
    Public Const PELROFEN As String = "PELROFEN"
    ': ZUGRIFFSRECHTE 24.09.2013
    Public Const MAX_ZUGRIFFSRECHTE As Integer = 60
    '--------------------------------------

    Public Const ACCESS_OFFSET As Integer = 64

    ''' <summary>
    ''' The rights are single bits combined with Or, for example SELECT plus UPDATE gives 1 + 4 = 5,
    ''' and ACCESS_ALL is 15; test one right with (value And ACCESS_UPDATE) &lt;&gt; 0.
    ''' </summary>
    Public Const ACCESS_NONE As Integer = 0
    Public Const ACCESS_SELECT As Integer = 1
    Public Const ACCESS_INSERT As Integer = 2
    Public Const ACCESS_UPDATE As Integer = 4
    Public Const ACCESS_DELETE As Integer = 8
    Public Const ACCESS_ALL As Integer = 1 + 2 + 4 + 8

    '############################################
    Public Const ZGR_STAMMTYP_0 As Integer = 10
    '############################################

    Public Const KEY_CANCEL As String = "cancel"
    Public Const KEY_OK As String = "ok"
    Public Const ELS5_INFO As String = "ELS5 "
    '--------------------------------------------------------------
    Public Const AppSettings As String = "Settings"
    Public Const KEY_INSERT As String = "insert"
    Public Const KEY_UPDATE As String = "update"
    Public Const KEY_NOTHING As String = "nothing"

    ''' <summary>
    ''' The spacing in these fragments is part of the value: dp_2l is ": ", dp_2r is " :" and dp_3m
    ''' is " : ", so the right one decides how a message lines up.
    ''' </summary>
    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const sp_2 As String = "  "
    Public Const dp_1 As String = ":"
    Public Const dp_2l As String = ": "
    Public Const dp_2r As String = " :"
    Public Const tr_1 As String = "-"
    Public Const tr_3 As String = " - "
    Public Const tr_3x As String = "---"
    Public Const pkt_2 As String = ".."
    Public Const pkt_3 As String = "..."
    Public Const pkt_5 As String = "....."
    Public Const pkt_10 As String = ".........."
    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"
    Public Const pkt_1 As String = "."
    Public Const dp_3m As String = " : "
    Public Const ko_1 As String = ","
    Public Const ko_2l As String = ", "
    ''' <summary>
    ''' As the SQL string delimiter, wrapping a value as hk_1 &amp; v &amp; hk_1 only yields a valid
    ''' literal when every quote inside v has been doubled first.
    ''' </summary>
    Public Const hk_1 As String = "'"
    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"
    Public Const und_1 As String = "&"
    Public Const hd_1l As String = "<"
    Public Const hd_1r As String = ">"
    Public Const star_1 As String = "*"
    Public Const tr2_hdr As String = " --> "
    Public Const bs_1 As String = "\"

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

    ''' <summary>
    ''' Only the letters listed here exist as constants; letters such as f, g, h or u have none.
    ''' </summary>
    Public Const char_a As String = "a"
    Public Const char_b As String = "b"
    Public Const char_c As String = "c"
    Public Const char_d As String = "d"
    Public Const char_e As String = "e"
    Public Const char_i As String = "i"
    Public Const char_k As String = "k"
    Public Const char_l As String = "l"
    Public Const char_m As String = "m"
    Public Const char_n As String = "n"
    Public Const char_o As String = "o"
    Public Const char_p As String = "p"
    Public Const char_r As String = "r"
    Public Const char_s As String = "s"
    Public Const char_t As String = "t"
    Public Const char_x As String = "x"
    Public Const char_z As String = "z"
    '--------------------------------------------------------------
    Public Const x_where_x As String = " where "
    Public Const x_and_x As String = " and "
    Public Const x_or_x As String = " or "
    Public Const xSETTINGS As String = "Settings"

End Module
