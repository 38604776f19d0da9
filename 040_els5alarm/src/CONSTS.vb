' Collects the shared constants and Win32 declarations the program works with. These cover
' message-box style aliases and the MsgInfoType record that carries a dialog's caption, text,
' style and chosen answer. They also cover window-placement flags, ANSI (A-suffixed)
' user32/kernel32/advapi32 entry points, and fixed string tokens for logs, icons, settings, SQL
' and text building. The module holds no state, since every member is a constant, a type or an
' external declaration.
Option Explicit On

Friend Module CONSTS

    Public Const vbNormal As Integer = 0
    Public Const vbMinimized As Integer = 1
    Public Const vbMaximized As Integer = 2

    'Message box constants
    Public Structure MsgInfoType
        ''' <summary>
        ''' cpt is the caption and txt the body text; msgbox3F copies both onto its form when it
        ''' loads.
        ''' </summary>
        Dim cpt As String
        Dim txt As String
        ''' <summary>
        ''' Combines one button set, one icon bit and optionally DefaultButton2, e.g. YesNo +
        ''' Question + DefaultButton2 = 4 + 32 + 256 = 292.
        ''' </summary>
        Dim mbStyle As MsgBoxStyle
        ''' <summary>
        ''' The answer written back by the dialog: msgbox3F presets it to Cancel on load and
        ''' replaces it with Yes or No only when those buttons are clicked.
        ''' </summary>
        Dim mbRes As MsgBoxResult
    End Structure

    ''' <summary>
    ''' Each mbs_ name is the numeric value of the MsgBoxStyle member it aliases, so they can be
    ''' Or-ed together; the icon values 16, 32, 48 and 64 all lie inside the &amp;HF0 bits that
    ''' msgbox3F masks.
    ''' </summary>
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

    ''' <summary>
    ''' Special insert-after handles for SetWindowPos: TOPMOST (-1) keeps a window above non-topmost
    ''' windows, NOTOPMOST (-2) releases it.
    ''' </summary>
    Public Const HWND_TOP As Integer = 0
    Public Const HWND_BOTTOM As Integer = 1
    Public Const HWND_TOPMOST As Integer = -1
    Public Const HWND_NOTOPMOST As Integer = -2
    Public Const SWP_NOSIZE As Integer = 1
    Public Const SWP_NOMOVE As Integer = 2
    Public Const SWP_NOZORDER As Integer = 4
    Public Const SWP_NOACTIVATE As Integer = 16

    Public Const SWP_SHOWWINDOW As Integer = 64
    ''' <summary>
    ''' 2 Or 1 = 3, so SetWindowPos with FLAGS ignores X, Y, cx and cy and changes only the Z-order.
    ''' </summary>
    Public Const FLAGS As Integer = SWP_NOMOVE Or SWP_NOSIZE
    Public Const SW_SHOW As Integer = 5
    Public Const SW_RESTORE As Integer = 9


    Declare Function SetWindowPos Lib "user32" ( _
            ByVal hwnd As Integer, _
            ByVal hWndInsertAfter As Integer, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByVal cx As Integer, _
            ByVal cy As Integer, _
            ByVal wFlags As Integer) As Integer

    ''' <summary>
    ''' The caller passes a String already filled to the buffer size and that size in nSize; nSize
    ''' comes back updated, and the text ends at a null character that has to be trimmed off.
    ''' </summary>
    Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" ( _
        ByVal lpBuffer As String, _
        ByRef nSize As Integer) As Integer

    ''' <summary>
    ''' Same buffer contract as GetUserName: a preallocated String in, nSize updated by reference.
    ''' </summary>
    Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" ( _
        ByVal lpBuffer As String, _
        ByRef nSize As Integer) As Integer


    ''' <summary>
    ''' Sleep under another name: it blocks the calling thread, so calling it on the UI thread
    ''' freezes the forms for that time.
    ''' </summary>
    Declare Sub DoWait Lib "kernel32" Alias "Sleep" ( _
        ByVal dwMilliseconds As Integer)


    ''' <summary>
    ''' Called once per top-level window with the lParam given to EnumWindows as its second
    ''' argument; returning nonzero continues the enumeration, zero stops it.
    ''' </summary>
    Delegate Function EnumWindowsDelegate(
        ByVal hwnd As Integer,
        ByVal ProcID As Integer) As Integer

    ''' <summary>
    ''' The delegate instance passed here must stay referenced until EnumWindows returns, because
    ''' unmanaged code calls back into it.
    ''' </summary>
    Declare Function EnumWindows Lib "user32" ( _
        ByVal lpEnumFunc As EnumWindowsDelegate, _
        ByVal lParam As Integer) As Integer

    Declare Function FindWindow Lib "user32" Alias "FindWindowA" ( _
        ByVal lpClassName As String, _
        ByVal lpWindowName As String) As Integer

    Declare Function IsWindowVisible Lib "user32" ( _
        ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' The length excludes the terminating null, so GetWindowText needs a buffer of length + 1
    ''' passed as cch, e.g. a 5-character title needs cch = 6.
    ''' </summary>
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" ( _
        ByVal hwnd As Integer) As Integer

    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" ( _
        ByVal hwnd As Integer, _
        ByVal lpString As String, _
        ByVal cch As Integer) As Integer

    ''' <summary>
    ''' Returns the count of characters copied into the preallocated lpReturnedString, without the
    ''' null; a missing key yields lpDefault, and text longer than nSize - 1 is truncated.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileNameAs As String) As Integer
    ''' <summary>
    ''' Returns nonzero on success; Nothing as lpKeyName deletes the whole section, Nothing as
    ''' lpString deletes the key.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpString As String, _
        ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Nonzero when the window is minimized; ShowWindow with SW_RESTORE (9) returns it to its
    ''' previous size and position.
    ''' </summary>
    Declare Function IsIconic Lib "user32" ( _
        ByVal hwnd As Integer) As Integer

    Declare Function ShowWindow Lib "user32" ( _
        ByVal hwnd As Integer, _
        ByVal nCmdShow As Integer) As Integer

    Declare Function SetForegroundWindow Lib "user32" ( _
            ByVal hwnd As Integer) As Integer


#Region " global Atoms "


    ''' <summary>
    ''' Global atoms live in a system-wide, reference-counted table, so each GlobalAddAtom must be
    ''' balanced by one GlobalDeleteAtom; a return of 0 means failure.
    ''' </summary>
    Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" ( _
        ByVal lpString As String) As Short

    Declare Function GlobalDeleteAtom Lib "kernel32" ( _
        ByVal nAtom As Short) As Short

    ''' <summary>
    ''' Returns 0 when no atom exists for the string, so a name can be tested without creating it.
    ''' </summary>
    Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" ( _
        ByVal lpString As String) As Short


#End Region
    ''' <summary>
    ''' With FORMAT_MESSAGE_FROM_SYSTEM, lpSource is ignored and dwMessageId is a Windows error
    ''' code; the text goes into the preallocated lpBuffer of nSize characters, and the return is
    ''' its length, 0 on failure.
    ''' </summary>
    Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" ( _
        ByVal dwFlags As Integer, _
        ByVal lpSource As Integer, _
        ByVal dwMessageId As Integer, _
        ByVal dwLanguageId As Integer, _
        ByVal lpBuffer As String, _
        ByVal nSize As Integer, _
        ByVal Arguments As Integer _
        ) As Integer

    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000&

    Public Const MAX_EREIGNISNR As Integer = 299

    Public Const MAX_ZE_BUCHUNG As Integer = 4
    ' max. Anzahl der zeitaenderbaren Buchungspunkte

    'log-Typen
    Public Const LOG_SYSTEM As Integer = 0
    Public Const LOG_ZUTRITT As Integer = 1
    Public Const LOG_ZVERSUCH As Integer = 2
    Public Const LOG_ALARM As Integer = 3
    Public Const LOG_SONSTIG As Integer = 4

    'Parametertypindex von el_iconlist
    Public Const ICON_SORT_ASC As Integer = 0
    Public Const ICON_SORT_DSC As Integer = 1
    Public Const ICON_ALARM As Integer = 2
    Public Const ICON_ZUTRITT As Integer = 3
    Public Const ICON_ZVERSUCH As Integer = 4
    Public Const ICON_SYSTEM As Integer = 5
    Public Const ICON_STAMM As Integer = 6
    Public Const ICON_OTHEREVENT As Integer = 7


    Public Const DB_I8_VERSION As String = "I8"

    'Lesertypbezeichner
    Public Const KARTE_BEZEICHNER As String = "C1"
    Public Const LESER_BEZEICHNER As String = "C2"

    'registry switches
    Public Const SQL_servername As String = "SQLservername"
    Public Const SQL_start As String = "SQLstart"

    'sqledit handle
    Public Const TABLE_DEVICE_OTHERDATA As String = "quadalin.Device_OtherData"

    '--------------- Wincard SQL ---------------------
    '--------------- ACHTUNG: SQL-Builder wird nie i bekannt gemacht
    'Wincard SQL Befehle
    Public Const MAX_CURSORS As Integer = 1
    'Anzahl der maximal benötigten CURSORs
    Public Const WSQL_C1 As Integer = 1
    'Systemausweistabelle aktuell
    Public Const WSQL_C1_DECL As String = "DECLARE C1 CURSOR FOR S1"
    ''' <summary>
    ''' With the DECLARE above these follow the embedded-SQL order: declare C1 over prepared
    ''' statement S1, open C1, close it, then drop S1.
    ''' </summary>
    Public Const WSQL_C1_OPEN As String = "OPEN C1"
    Public Const WSQL_C1_CLOSE As String = "CLOSE C1"
    Public Const WSQL_C1_DROP As String = "DROP STATEMENT S1"

    '--------------- ende WIncard SQL ---------------------

    Public Const DOMELSDBA As String = "DOMELSDBA"
    ' userid name of ELS5 database in odbc-source

    Public Const MAX_ZUGRIFFSRECHTE As Integer = 60

    Public Const KEY_CANCEL As String = "cancel"
    Public Const KEY_OK As String = "ok"

    Public Const ELS5_INFO As String = "ELS5 "

    ''' <summary>
    ''' AppSettings and xSETTINGS hold the same text, so changing only one makes them differ.
    ''' </summary>
    Public Const AppSettings As String = "Settings"

    Public Const AlFile_CrLf As String = "{CrLf}"
    Public Const AlFile_SysDateTime As String = "SysDateTime"
    Public Const AlFile_AckDateTime As String = "AckDateTime"
    Public Const AlFile_XxxDateTime As String = "XxxDateTime"
    Public Const AlFile_Alarm As String = "AlarmText"
    Public Const AlFile_Xxxxx As String = "XxxText"
    Public Const AlFile_TcpIP As String = "TCP_IP"
    Public Const AlFile_IONet1 As String = "MKC_IONet1"
    Public Const AlFile_IONet0 As String = "MKC_IONet0"


#Region "String const --> replacing magic values"

    Public Const star_1 As String = "*"

    Public Const sp_0 As String = "" 'com empty/zero sysem
    Public Const sp_1 As String = " " 'sysem
    Public Const sp_2 As String = "  " 'sysem

    Public Const dp_1 As String = ":"
    Public Const dp_2l As String = ": "
    Public Const dp_2r As String = " :"

    Public Const tr_1 As String = "-" 'sysem
    Public Const tr_2 As String = "--" 'com
    Public Const plus_1 As String = "+" 'com

    ''' <summary>
    ''' tr_3 and dp_3m carry a space on each side, so they join two values without extra padding.
    ''' </summary>
    Public Const tr_3 As String = " - "

    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"

    Public Const pkt_1 As String = "." 'sysem

    Public Const dp_3m As String = " : "

    Public Const ko_1 As String = ","

    Public Const hk_1 As String = "'"

    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"

    Public Const bs_1 As String = "\" '--> Backslash in strings!

    Public Const pkt_10 As String = ".........."

    Public Const pf_3r As String = "--> " 'sysem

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


    ''' <summary>
    ''' The spaces on both sides let it be concatenated between a table name and a condition as is.
    ''' </summary>
    Public Const x_where_x As String = " where "
#End Region

    Public Const xSETTINGS As String = "Settings"

End Module
