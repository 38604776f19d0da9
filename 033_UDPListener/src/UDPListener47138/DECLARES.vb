'Declares
Option Strict Off
Option Explicit On
Namespace UDPListener47138
Module DECLARES
    '.ConstantsService
    Public Const SW_HIDE As Integer = 0
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const SW_SHOWMINIMIZED As Integer = 2
    Public Const SW_SHOWMAXIMIZED As Integer = 3
    Public Const SW_SHOWNOACTIVATE As Integer = 4
    Public Const SW_SHOW As Integer = 5
    Public Const SW_MINIMIZE As Integer = 6
    Public Const SW_SHOWMINNOACTIVE As Integer = 7
    Public Const SW_SHOWNA As Integer = 8
    Public Const SW_RESTORE As Integer = 9
    Public Const SW_SHOWDEFAULT As Integer = 10
    ''' <summary>
    ''' Flag for the dwFlags argument of FormatMessage, asking for system message text for
    ''' dwMessageId.
    ''' </summary>
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000

    ''' <summary>
    ''' Service names used with the vbntsvc.dll functions that take szServiceName.
    ''' INIFILE_SERVICENAME is a key name, not a service name.
    ''' </summary>
    Public Const ASANY_DEFAULT_SERVICENAME As String = "ASANYs_els5dbsvc"
    Public Const LINE_SERVICENAME  As String = "els5line#svc"
    Public Const PSRV_SERVICENAME  As String = "els5psrv#svc"
    Public Const SERVICE_DLLNAME   As String = "vbntsvc.dll"
    Public Const INIFILE_SERVICENAME As String = "ServiceName"

    ''' <summary>
    ''' STOP (1) and SHUTDOWN (5) equal the standard Windows service control codes. USERSTOP
    ''' (&amp;H81 = 129) lies in the 128–255 range Windows leaves for application-defined control
    ''' codes.
    ''' </summary>
    Public Const SERVICE_CONTROL_STOP As Integer = &H1
    Public Const SERVICE_CONTROL_SHUTDOWN As Integer = &H5
    Public Const SERVICE_CONTROL_USERSTOP As Integer = &H81

    ''' <summary>
    ''' These equal the standard Windows service states 1 to 7, so they can be compared directly
    ''' against a reported service state.
    ''' </summary>
    Public Const SERVICE_STOPPED As Integer = &H1
    Public Const SERVICE_START_PENDING As Integer = &H2
    Public Const SERVICE_STOP_PENDING As Integer = &H3
    Public Const SERVICE_RUNNING As Integer = &H4
    Public Const SERVICE_CONTINUE_PENDING As Integer = &H5
    Public Const SERVICE_PAUSE_PENDING As Integer = &H6
    Public Const SERVICE_PAUSED As Integer = &H7

    ''' <summary>
    ''' Window message numbers in two bands: &amp;H3E8–&amp;H3EC (1000–1004) and &amp;H7D0–&amp;H851
    ''' (2000–2129).
    ''' </summary>
    Public Const WM_SERVICE_THREAD_FAILED As Integer = &H3E8
    Public Const WM_SERVICE_STOPPED As Integer = &H3E9
    Public Const WM_SERVICE_START_PENDING As Integer = &H3EA
    Public Const WM_SERVICE_RUNNING As Integer = &H3EC
    Public Const WM_SERVICE_THREAD_DONE As Integer = &H7D0
    Public Const WM_SERVICE_STOP_PENDING As Integer = &H7D1
    Public Const WM_SERVICE_SHUTDOWN_PENDING As Integer = &H7D5
    Public Const WM_SERVICE_USERSTOP_PENDING As Integer = &H851

    '.ConstantsMisc
    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' lpString is a ByVal String into which the ANSI API writes, so the caller must pass a string
    ''' already as long as cch. EnumWindowsProc fills one with vbNullChar for this.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Integer
    Public Delegate Function EnumWindowsDelegate(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
    ''' <summary>
    ''' The delegate is only used while EnumWindows runs, which is synchronous, so a delegate
    ''' created with AddressOf for the call stays alive long enough. A callback return of 0 stops
    ''' the enumeration.
    ''' </summary>
    Public Declare Function EnumWindows Lib "user32" Alias "EnumWindows" (ByVal lpEnumFunc As EnumWindowsDelegate, ByVal lParam As Integer) As Integer
    Public Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal hwnd As Integer) As Integer
    Public Declare Function IsWindowVisible Lib "user32" Alias "IsWindowVisible" (ByVal hwnd As Integer) As Integer
    Public Declare Function IsIconic Lib "user32" Alias "IsIconic" (ByVal hwnd As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function BringWindowToTop Lib "user32" Alias "BringWindowToTop" (ByVal hwnd As Integer) As Integer
    Public Declare Function SetActiveWindow Lib "user32" Alias "SetActiveWindow" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' Atoms are 16-bit values, hence the Short return and parameter types.
    ''' </summary>
    Public Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
    Public Declare Function GlobalDeleteAtom Lib "kernel32" Alias "GlobalDeleteAtom" (ByVal nAtom As Short) As Short
    Public Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal lpString As String) As Short
    ''' <summary>
    ''' As with GetWindowText, lpReturnedString must be pre-sized to nSize characters; the return
    ''' value is the number of characters copied.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    ''' <summary>
    ''' Declared as a Sub, so the API's success result is discarded; WriteIniString in PsrvTcpMain
    ''' wraps it.
    ''' </summary>
    Public Declare Sub WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String)
    ''' <summary>
    ''' nSize is ByRef: the caller passes the buffer size in and gets the length written back.
    ''' </summary>
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds; on a UI thread, the window stops
    ''' responding for that time.
    ''' </summary>
    Public Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    '.Declares_CryptproC
    Public Declare Function DIALOGS_packPacket3 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data7_0 As Byte, ByVal packet_data7_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Public Declare Function DIALOGS_unpackPacket3 Lib "vbntsvc5.dll" (ByRef pData7Buf_0 As Byte, ByVal iData7BufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Public Declare Function DIALOGS_packPacket4 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal subcnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data_0 As Byte, ByVal packet_data_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Public Declare Function DIALOGS_unpackPacket4 Lib "vbntsvc5.dll" (ByRef pDataBuf_0 As Byte, ByVal iDataBufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByRef packet_timeout As Integer, ByRef pTypSnr_0 As Byte, ByRef pNonce_0 As Byte) As Integer

    '.Declares_vbntsvcSERVICE
    Public Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
    Public Declare Function InstallService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByVal szDisplayName As String, ByVal szFileName As String, ByVal szzDependOnService As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function UnInstallService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function StartInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function FindInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function RunTheService Lib "vbntsvc.dll" (ByVal hVbForm As Integer, ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function CurrentServiceState Lib "vbntsvc.dll" () As Integer
    Public Declare Function ServiceStateStopOk Lib "vbntsvc.dll" () As Integer
    Public Declare Sub ServiceHandler Lib "vbntsvc.dll" (ByVal dwOpCode As Integer)
    ''' <summary>
    ''' Takes one byte and a 16-bit running value and returns a 16-bit value, so a buffer is handled
    ''' one byte per call.
    ''' </summary>
    Public Declare Function M16C_crc16 Lib "vbntsvc.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    ''' <summary>
    ''' Ends the process at once, without running .NET shutdown or form closing code.
    ''' </summary>
    Public Declare Sub ExitProcess Lib "kernel32" (ByVal uExitCode As Integer)
    ''' <summary>
    ''' With ABM_GETTASKBARPOS the call fills pData.rc with the taskbar rectangle; cbSize must hold
    ''' the structure size before the call.
    ''' </summary>
    Public Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer
    Public Const ABM_GETTASKBARPOS As Integer = 5

    ''' <summary>
    ''' Field order left, top, right, bottom matches the Windows RECT layout and must not be
    ''' rearranged, since it is marshalled by position.
    ''' </summary>
    Public Structure RECT
        Public xLeft As Integer
        Public xTop As Integer
        Public xRight As Integer
        Public xBottom As Integer
    End Structure

    Public Structure APPBARDATA
        Public cbSize As Integer
        Public hwnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        Public rc As RECT
        Public lParam As Integer
    End Structure

End Module
End Namespace
