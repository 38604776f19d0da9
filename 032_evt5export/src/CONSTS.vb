' Gathers the program's shared constants and Win32 declarations in one module: database file names
' and schema-qualified table and view names, message box styles, window-positioning values,
' language and event-type codes, setting keys, cursor statements, string fragments and API
' signatures from user32, kernel32 and advapi32. Nothing here holds state or runs logic, so each
' value gains its meaning only where other code puts it into SQL text, a MsgBox call or one of the
' declared functions. Option Strict Off lets the untyped and %-suffixed Integer values mix with
' other numeric types without explicit conversions.
Option Strict Off
Option Explicit On

Module CONSTS

    ' tables, views  ' contents
    Public Const XX_EVT5_DB = "evt5.db"
    Public Const XX_EVT5_DB0 = "evt5.db0"
    Public Const XX_EVT5_FDB = "evt5.fdb"
    Public Const XX_EVT5x0_FDB = "evt5!0.fdb"


    ''' <summary>
    ''' rdb$database is the single-row system relation of InterBase-family databases such as
    ''' Firebird, whose file extension fdb appears above, so a select from it returns exactly one
    ''' row.
    ''' </summary>
    Public Const RDB_DATABASE = "rdb$database"

    Public Const ELS5_CON = "Els4ExportCon"

    Public Const QUADALIN = "quadalin"
    Public Const PELROFEN = "PELROFEN"

    Public Const DEBUGstr = "DEBUG"

    ''' <summary>
    ''' These names already carry the quadalin qualifier, so prefixing QUADALIN again would give an
    ''' invalid name.
    ''' </summary>
    Public Const TABLE_EREIGNISSE = "quadalin.Ereignisse"
    Public Const VIEW_vEREIGNISSE = "quadalin.VEreignisse"
    Public Const TABLE_EREIGNIS_INFOS = "quadalin.Ereignis_Infos"
    Public Const TABLE_EREIGNIS_INFO_DEVICES = "quadalin.Ereignis_Info_Devices"
    Public Const TABLE_EREIGNIS_LOCKNR = "quadalin.Ereignis_LockNr"
    Public Const TABLE_EREIGNIS_NUMMERN = "quadalin.Ereignis_Nummern"
    Public Const TABLE_MANDANTEN = "quadalin.Mandanten"
    Public Const TABLE_DEVICES = "quadalin.Devices"
    Public Const VIEW_USERS = "quadalin.VUsers"
    Public Const TABLE_LINES = "quadalin.Lines"
    Public Const TABLE_ONLINECMD = "quadalin.OnlineCmd"

    ''' <summary>
    ''' Also schema-qualified, so the same rule holds: it must not be prefixed with QUADALIN again.
    ''' </summary>
    Public Const VIEW_DATABASE_USER = "quadalin.VBediener2"


    ' Message Box Styles
    '''<summary>Indicates Yes, No, and Cancel buttons.</summary>
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    '''<summary>Indicates Yes and No buttons.</summary>
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    '''<summary>Indicates a critical message.</summary>
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    '''<summary>Indicates a warning query.</summary>
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    '''<summary>Indicates a warning message.</summary>
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    '''<summary>Indicates an information message.</summary>
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    '''<summary>Indicates that the second button is the default.</summary>
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

    'sets it on top most
    Public Const HWND_TOP = 0
    Public Const HWND_BOTTOM = 1
    ''' <summary>
    ''' As hWndInsertAfter for SetWindowPos, -1 places the window above all non-topmost windows and
    ''' keeps it there, while -2 moves it back behind every topmost window.
    ''' </summary>
    Public Const HWND_TOPMOST = -1
    Public Const HWND_NOTOPMOST = -2

    'prevents the window from resizing
    Public Const SWP_NOSIZE = &H1
    'prevents the window from moving
    Public Const SWP_NOMOVE = &H2

    Public Const SWP_NOZORDER = &H4
    Public Const SWP_NOACTIVATE = &H10
    ''' <summary>
    ''' These bits are combined with Or; FLAGS below is SWP_NOMOVE Or SWP_NOSIZE = &amp;H3, so
    ''' SetWindowPos ignores X, Y, cx and cy and changes only the Z order.
    ''' </summary>
    Public Const SWP_SHOWWINDOW = &H40

    'used to apply the flags
    Public Const FLAGS = SWP_NOMOVE Or SWP_NOSIZE

    'shows the current window status
    Public Const SW_SHOW = 5
    ''' <summary>
    ''' SW_SHOW (5) shows a window in its current state, while SW_RESTORE (9) brings a minimized
    ''' window, as IsIconic reports it, back to its previous size and position.
    ''' </summary>
    Public Const SW_RESTORE = 9


    ''' <summary>
    ''' Makes FormatMessage look up dwMessageId in the system message table, so lpSource is ignored
    ''' and a Win32 error code yields its text.
    ''' </summary>
    Public Const FORMAT_MESSAGE_FROM_SYSTEM = &H1000

    ' CONSTS TIMER--------------------------------------------------------------
    ' measuring several durations 
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2

    '___________________________________________________________________________
    ' CONSTS Languages 
    Public Const LG_GR As Integer = 1
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6

    '___________________________________________________________________________
    ' CONSTS EREIGNISTYP--------------------------------------------------------------
    ' 0=SYSTEM  1=ZUTRITT  2=ZUTRITTVERSUCH  3=ALARM  4=SONSTIG
    Public Const LOG_SYSTEM As Integer = 0
    Public Const LOG_ZUTRITT As Integer = 1
    Public Const LOG_ZVERSUCH As Integer = 2
    Public Const LOG_ALARM As Integer = 3
    Public Const LOG_SONSTIG As Integer = 4
    '___________________________________________________________________________

    Public Const MAX_EREIGNISNR As Integer = 299
    Public Const MAX_ZUGRIFFSRECHTE As Integer = 60


    ' Maximal number of months in LIST OF EVENTS
    Public Const MAX_LIST_MONTHS = "S2"

    ' EvT5 Settings
    Public Const EREIGNIS_EXPORT_ZEIT = "S6"
    Public Const MAX_EVT_EREIGNISSE = "I5"
    Public Const DB_I8_VERSION = "I8"    ' Version of Data Base

    Public Const EVENTS_DELETED_DATE = "D1"
    Public Const EREIGNIS_EXPORT_FILTER = "C4"
    Public Const EREIGNIS_EXPORT_ORDNER = "C5"

    Public Const NEW_OBJECT_ID = "I3"

    Public Const SQL_servername = "SQLservername"
    Public Const SQL_start = "SQLstart"


    ' WSQL Statements and messages regarding SQL
    Public Const WSQL_C1 = 1
    ''' <summary>
    ''' Cursor C1 is declared over prepared statement S1, so the statements run in the listed order,
    ''' and S1 is dropped only after C1 is closed.
    ''' </summary>
    Public Const WSQL_C1_DECL = "DECLARE C1 CURSOR FOR S1"
    Public Const WSQL_C1_OPEN = "OPEN C1"
    Public Const WSQL_C1_CLOSE = "CLOSE C1"
    Public Const WSQL_C1_DROP = "DROP STATEMENT S1"

    ''' <summary>
    ''' Gives the second cursor its own names C2 and S2, so two result sets can be open at once;
    ''' MAX_CURSORS matches these two sets.
    ''' </summary>
    Public Const WSQL_C2 = 2
    Public Const WSQL_C2_DECL = "DECLARE C2 CURSOR FOR S2"
    Public Const WSQL_C2_OPEN = "OPEN C2"
    Public Const WSQL_C2_CLOSE = "CLOSE C2"
    Public Const WSQL_C2_DROP = "DROP STATEMENT S2"

    Public Const MAX_CURSORS = 2

    ''' <summary>
    ''' The trailing space lets this prefix be joined directly to message text.
    ''' </summary>
    Public Const ELS5_INFO = "ELS5 "

    ''' <summary>
    ''' Holds the same text as xSETTINGS, so the two are interchangeable.
    ''' </summary>
    Public Const AppSettings = "Settings"

    ' ------- String constants: numbers and characters
    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const sp_2 As String = "  "
    Public Const dp_1 As String = ":"
    ''' <summary>
    ''' Several fragments already carry their spaces, such as ": ", " - " and ", ", so pieces join
    ''' without extra spacing.
    ''' </summary>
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
    Public Const hk_1 As String = "'"
    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"
    Public Const und_1 As String = "&"
    Public Const hd_1l As String = "<"
    Public Const hd_1r As String = ">"
    Public Const star_1 As String = "*"
    Public Const tr2_hdr As String = " --> "
    Public Const bs_1 As String = "\"

    ''' <summary>
    ''' These are one-character Strings, not Char values, so they join with &amp; without
    ''' conversion.
    ''' </summary>
    Public Const char_0 As String = "0"
    Public Const char_1 As String = "1"
    Public Const char_2 As String = "2"
    Public Const char_3 As String = "3"
    Public Const char_4 As String = "4"
    Public Const char_5 As String = "5"
    Public Const char_6 As String = "6"
    Public Const char_7     As String = "7"
    Public Const char_8     As String = "8"
    Public Const char_9     As String = "9"
    Public Const char_a     As String = "a"
    Public Const char_b     As String = "b"
    Public Const char_c     As String = "c"
    Public Const char_d     As String = "d"
    Public Const char_e     As String = "e"
    Public Const char_i     As String = "i"
    Public Const char_k     As String = "k"
    Public Const char_l     As String = "l"
    Public Const char_m     As String = "m"
    Public Const char_n     As String = "n"
    Public Const char_o     As String = "o"
    Public Const char_p     As String = "p"
    Public Const char_r     As String = "r"
    Public Const char_s     As String = "s"
    Public Const char_t     As String = "t"
    Public Const char_x     As String = "x"
    Public Const char_z     As String = "z"

    ' ------- String constants: SQL separator constants
    Public Const x_where_x          As String = " where "
    ''' <summary>
    ''' Spaces on both sides let these go straight between SQL fragments.
    ''' </summary>
    Public Const x_and_x            As String = " and "

    ' ------- String constants: PROFILE Files constants
    Public Const xSETTINGS          As String = "Settings"


    ' API functions -----------------------------
    Public Declare Function SetWindowPos% Lib "user32" (ByVal hwnd%, ByVal hWndInsertAfter%, ByVal X%, ByVal Y%, ByVal cx%, ByVal cy%, ByVal wFlags%)

    ''' <summary>
    ''' The ANSI function writes into lpBuffer, so the caller passes a string already padded to
    ''' nSize; nSize is in/out, and on return it counts the name plus its terminating null, so a
    ''' name of 3 characters gives 4.
    ''' </summary>
    Public Declare Function GetUserName% Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer$, ByRef nSize As Integer)

    ''' <summary>
    ''' Unlike GetUserName, the returned nSize excludes the null, so a 3-character computer name
    ''' gives 3.
    ''' </summary>
    Public Declare Function GetComputerName% Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer$, ByRef nSize As Integer)

    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds; on the UI thread, windows do not
    ''' repaint meanwhile.
    ''' </summary>
    Public Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' Returns 0 when no window matches; passing Nothing for lpClassName matches by title alone.
    ''' </summary>
    Public Declare Function FindWindow% Lib "user32" Alias "FindWindowA" (ByVal lpClassName$, ByVal lpWindowName$)

    Public Declare Function IsWindowVisible% Lib "user32" (ByVal hwnd%)

    Public Declare Function GetWindowTextLength% Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd%)

    ''' <summary>
    ''' cch must be the length from GetWindowTextLength plus one for the null: a title "Abc" needs a
    ''' buffer of 4, and the call returns 3.
    ''' </summary>
    Public Declare Function GetWindowText% Lib "user32" Alias "GetWindowTextA" (ByVal hwnd%, ByVal lpString$, ByVal cch%)

    ''' <summary>
    ''' EnumWindows calls the delegate once per top-level window and passes lParam through as its
    ''' second argument, named ProcID here; returning 0 stops the enumeration and nonzero continues
    ''' it.
    ''' </summary>
    Public Declare Function EnumWindows% Lib "user32" (ByVal lpEnumFunc As EnumWindowsDelegate, ByVal lParam As Int32)
    Public Delegate Function EnumWindowsDelegate(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer

    ''' <summary>
    ''' Returns the number of characters copied, excluding the null, and copies lpDefault when the
    ''' key is missing; with a 255-character buffer and stored value "abc", it returns 3, and the
    ''' result is the first 3 characters.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer

    ''' <summary>
    ''' Creates the file, section and key as needed; passing Nothing as lpString deletes the key,
    ''' and Nothing as lpKeyName deletes the section.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer


    Public Declare Function IsIconic% Lib "user32" (ByVal hwnd%)

    Public Declare Function ShowWindow% Lib "user32" (ByVal hwnd%, ByVal nCmdShow%)

    ''' <summary>
    ''' Windows may refuse to bring another process's window to the foreground; the call then
    ''' returns 0.
    ''' </summary>
    Public Declare Function SetForegroundWindow% Lib "user32" (ByVal hwnd%)

    ''' <summary>
    ''' Atoms are reference-counted system-wide: each add raises the count, GlobalDeleteAtom lowers
    ''' it, and GlobalFindAtom returns 0 for an unregistered string without changing it. String
    ''' atoms lie in &amp;HC000 to &amp;HFFFF, so as Short a found atom is nonzero but negative.
    ''' </summary>
    Public Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString$) As Short

    Public Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal nAtom As Short) As Short

    Public Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal lpString$) As Short

    ''' <summary>
    ''' Returns the number of characters written to the preallocated lpBuffer, or 0 on failure;
    ''' system message text normally ends with a carriage return and line feed.
    ''' </summary>
    Public Declare Function FormatMessage% Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags%, ByVal lpSource%, ByVal dwMessageId%, ByVal dwLanguageId%, ByVal lpBuffer$, ByVal nSize%, ByVal Arguments%)

End Module
