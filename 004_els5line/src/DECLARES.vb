' Declares Win32 and service-DLL entry points, with the constants and structures they need, and
' adds one helper, GetKeyValue, that reads a registry value as a string. Each Declare binds
' directly to the named native export, so the order of parameters, their types and the ByVal/ByRef
' choices must match the native signature exactly. GetKeyValue works on its own: it opens a key,
' queries one value into a fixed buffer, converts the result by registry type, and then closes the
' key.
Option Strict Off
Option Explicit On
Module DECLARES

    ''' <summary>
    ''' The caller must fill lpBuffer with enough characters beforehand and pass that count in
    ''' nSize; the API writes into the string and updates nSize through the reference.
    ''' GetComputerName below follows the same pattern.
    ''' </summary>
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer


    Public Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

    Public Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)


    ''' <summary>
    ''' Both this and FindNamedWindow call FindWindowA. This Integer form lets a caller pass 0 as a
    ''' null window name, which matches any title for the given class, while the String form matches
    ''' a specific title.
    ''' </summary>
    Public Declare Function FindClassWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As Integer) As Integer

    Public Declare Function FindNamedWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

    Public Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Integer

    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Integer
    ''' <summary>
    ''' EnumWindows calls this once for each top-level window. A nonzero return continues the
    ''' enumeration and zero stops it early.
    ''' </summary>
    Public Delegate Function EnumWindowsDelegate(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
    Public Declare Function EnumWindows Lib "user32" Alias "EnumWindows" (ByVal lpEnumFunc As EnumWindowsDelegate, ByVal lParam As Integer) As Integer
    Public Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal hwnd As Integer) As Integer
    Public Declare Function IsWindowVisible Lib "user32" Alias "IsWindowVisible" (ByVal hwnd As Integer) As Integer
    Public Declare Function IsIconic Lib "user32" Alias "IsIconic" (ByVal hwnd As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function BringWindowToTop Lib "user32" Alias "BringWindowToTop" (ByVal hwnd As Integer) As Integer
    Public Declare Function SetActiveWindow Lib "user32" Alias "SetActiveWindow" (ByVal hwnd As Integer) As Integer
    Public Const SWP_NOSIZE As Integer = 1
    Public Const SWP_NOMOVE As Integer = 2
    Public Const SWP_NOACTIVATE As Integer = &H10
    Public Const SWP_SHOWWINDOW As Integer = &H40
    ''' <summary>
    ''' Evaluates to 3. Passed to SetWindowPos, it keeps the window's position and size, so only the
    ''' z-order changes, for example when hWndInsertAfter is HWND_TOPMOST or HWND_NOTOPMOST.
    ''' </summary>
    Public Const FLAGS As Integer = SWP_NOMOVE Or SWP_NOSIZE
    Public Const HWND_TOPMOST As Integer = -1
    Public Const HWND_NOTOPMOST As Integer = -2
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

    Public Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    Public Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Declared as a Sub, so the API's success result is discarded and a failed write cannot be
    ''' detected here.
    ''' </summary>
    Public Declare Sub WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String)

    Public Const HELP_CONTENTS As Integer = &H3
    Public Declare Sub WinHelp Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As String)
    Public Const HELP_PARTIALKEY As Integer = &H105&

    ''' <summary>
    ''' Atoms are returned as Short. String atoms lie in the upper half of the 16-bit range, so they
    ''' show up here as negative numbers, and zero means failure.
    ''' </summary>
    Public Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
    Public Declare Function GlobalDeleteAtom Lib "kernel32" Alias "GlobalDeleteAtom" (ByVal nAtom As Short) As Short
    Public Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal lpString As String) As Short
    Public Declare Function GetCursorPos Lib "user32" Alias "GetCursorPos" (ByRef lpPoint As POINTAPI) As Integer

    Public Declare Function WindowFromPoint Lib "user32" Alias "WindowFromPoint" (ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
    Public Declare Function MessageBox Lib "user32" Alias "MessageBoxA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer

    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    ''' <summary>
    ''' Copies Length bytes from the raw address in Source into the Integer passed by reference, so
    ''' Length must not exceed 4.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Integer, ByVal Source As Integer, ByVal Length As Integer)

    Public Const VK_LBUTTON As Integer = 1  '  Left mouse button
    Public Const VK_RBUTTON As Integer = 2  '  Right mouse button
    Public Const VK_CANCEL As Integer = 3  '  Cancel
    Public Const VK_MBUTTON As Integer = 4  '  Middle mouse button
    Public Const VK_SHIFT As Integer = 16 '  SHIFT key
    Public Const VK_CONTROL As Integer = 17 '  CTRL key
    Public Const VK_MENU As Integer = 18 '  ALT key
    ''' <summary>
    ''' The result is a Short whose high bit is set while the key is down, which means a pressed key
    ''' gives a negative value.
    ''' </summary>
    Public Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Integer) As Short

    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    ''' <summary>
    ''' With FORMAT_MESSAGE_FROM_SYSTEM, lpSource is ignored and the text for the system error code
    ''' dwMessageId is written into the caller-sized lpBuffer. The return value is the number of
    ''' characters written.
    ''' </summary>
    Public Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer

    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer

    Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer

    Private Declare Function RegCloseKey Lib "advapi32" Alias "RegCloseKey" (ByVal hKey As Integer) As Integer
    Private Const READ_CONTROL As Integer = &H20000
    Private Const KEY_QUERY_VALUE As Integer = (&H1)
    Private Const KEY_SET_VALUE As Integer = (&H2)
    Private Const KEY_CREATE_SUB_KEY As Integer = (&H4)
    Private Const KEY_ENUMERATE_SUB_KEYS As Integer = (&H8)
    Private Const KEY_NOTIFY As Integer = (&H10)
    Private Const KEY_CREATE_LINK As Integer = (&H20)

    ''' <summary>
    ''' The flags OR to &amp;H2003F. Clearing &amp;H100000 (SYNCHRONIZE) leaves that value
    ''' unchanged, because that bit is not part of the OR.
    ''' </summary>
    Private Const KEY_ALL_ACCESS As Integer = ((KEY_QUERY_VALUE Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY Or KEY_CREATE_LINK Or READ_CONTROL) And (Not CLng(&H100000)))
    ''' <summary>
    ''' These hex literals exceed the positive Integer range, so they are stored as negative
    ''' Integers, for example -2147483648 for HKEY_CLASSES_ROOT. That matches the bit pattern the
    ''' registry API expects.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003

    Private Const ERROR_SUCCESS As Integer = 0
    Private Const REG_SZ As Integer = 1
    Private Const REG_DWORD As Integer = 4

    ''' <summary>
    ''' Returns True and sets KeyVal when the value KeyName\SubKeyRef under KeyRoot can be read.
    ''' Otherwise it returns False with KeyVal empty. The key is opened with query rights only.
    ''' </summary>
    Public Function GetKeyValue(ByVal KeyRoot As Integer, ByVal KeyName As String, ByVal SubKeyRef As String, ByRef KeyVal As String) As Boolean
        Dim i As Integer
        Dim rc As Integer
        Dim hKey As Integer
        Dim keyValType As Integer
        Dim tmpVal As String
        Dim KeyValSize As Integer
        KeyVal = ""
        rc = RegOpenKeyEx(KeyRoot, KeyName, 0, KEY_QUERY_VALUE, hKey)
        If (rc = ERROR_SUCCESS) Then
            ' The buffer and KeyValSize both start at 1024. A value larger than this makes
            ' RegQueryValueEx return ERROR_MORE_DATA instead of ERROR_SUCCESS, so such values take
            ' the failure path. On success, KeyValSize holds the number of bytes actually written.
            tmpVal = New String(Chr(0), 1024)
            KeyValSize = 1024
            rc = RegQueryValueEx(hKey, SubKeyRef, 0, keyValType, tmpVal, KeyValSize)
            If (rc = ERROR_SUCCESS) Then
                If (keyValType = REG_SZ) Then
                    ' A REG_SZ size counts the terminating null. For "abc" the size is 4, and
                    ' character 4 is Chr(0), so the result is cut to "abc". The size > 0 test
                    ' keeps Mid from being called with a start position of 0, which would throw.
                    If (KeyValSize > 0 AndAlso Asc(Mid(tmpVal, KeyValSize, 1)) = 0) Then
                        tmpVal = Left(tmpVal, KeyValSize - 1)
                    Else
                        tmpVal = Left(tmpVal, KeyValSize)
                    End If
                Else
                    ' Any other type keeps exactly the reported bytes, one character per byte.
                    tmpVal = Left(tmpVal, KeyValSize)
                End If
                If (keyValType = REG_DWORD) Then
                    ' A DWORD arrives as 4 bytes, least significant first. Walking from the last
                    ' character back to the first puts the most significant byte first. For
                    ' example, stored bytes 02 01 00 00 are processed in the order 00, 00, 01, 02
                    ' before the joined text is handed to ONLINE1.valHexStrI.
                    For i = Len(tmpVal) To 1 Step -1
                        KeyVal = KeyVal + ONLINE1.hex0(Asc(Mid(tmpVal, i, 1)), 2)
                    Next i
                    KeyVal = CStr(ONLINE1.valHexStrI(KeyVal))
                Else
                    ' Strings and types other than DWORD are returned as the trimmed buffer text,
                    ' without any conversion.
                    KeyVal = tmpVal
                End If
                GetKeyValue = True
                ' On success the key is closed before the early exit, so the shared failure code
                ' below runs only when the open or the query did not succeed, for example when the
                ' value does not exist.
                rc = RegCloseKey(hKey)
                Exit Function
            End If
        End If

        KeyVal = ""
        GetKeyValue = False
        rc = RegCloseKey(hKey)
    End Function

    ''' <summary>
    ''' These entry points come from the service DLL named in SERVICE_DLLNAME. Each one that takes
    ''' dwErrCode reports a failure code through that reference in addition to its return value.
    ''' </summary>
    Public Declare Function InstallService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByVal szDisplayName As String, ByVal szFileName As String, ByVal szzDependOnService As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function UnInstallService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function StartInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function FindInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function RunTheService Lib "vbntsvc.dll" (ByVal hVbForm As Integer, ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Public Declare Function CurrentServiceState Lib "vbntsvc.dll" () As Integer
    Public Declare Function ServiceStateStopOk Lib "vbntsvc.dll" () As Integer
    Public Declare Sub ServiceHandler Lib "vbntsvc.dll" (ByVal dwOpCode As Integer)
    Public Const SERVICE_CONTROL_STOP As Integer = &H1
    Public Const SERVICE_CONTROL_SHUTDOWN As Integer = &H5
    Public Const SERVICE_CONTROL_USERSTOP As Integer = &H81
    Public Const SERVICE_STOPPED As Integer = &H1
    Public Const SERVICE_START_PENDING As Integer = &H2
    Public Const SERVICE_STOP_PENDING As Integer = &H3
    Public Const SERVICE_RUNNING As Integer = &H4
    Public Const SERVICE_CONTINUE_PENDING As Integer = &H5
    Public Const SERVICE_PAUSE_PENDING As Integer = &H6
    Public Const SERVICE_PAUSED As Integer = &H7
    Public Const WM_SERVICE_THREAD_FAILED As Integer = &H3E8
    Public Const WM_SERVICE_STOPPED As Integer = &H3E9
    Public Const WM_SERVICE_START_PENDING As Integer = &H3EA
    Public Const WM_SERVICE_RUNNING As Integer = &H3EC
    Public Const WM_SERVICE_THREAD_DONE As Integer = &H7D0
    Public Const WM_SERVICE_STOP_PENDING As Integer = &H7D1
    Public Const WM_SERVICE_SHUTDOWN_PENDING As Integer = &H7D5
    Public Const WM_SERVICE_USERSTOP_PENDING As Integer = &H851

    Public Const LINE_SERVICENAME As String = "els5line#svc"
    Public Const ASANY_DEFAULT_SERVICENAME As String = "ASANYs_els5dbsvc"

    Public Const SERVICE_DLLNAME As String = "vbntsvc.dll"
    Public Const INIFILE_SERVICENAME As String = "ServiceName"

    Public Declare Function M16C_crc16 Lib "vbntsvc.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short

    ''' <summary>
    ''' Ends the process at once with the given exit code. Managed shutdown code such as Finally
    ''' blocks or form closing events does not run.
    ''' </summary>
    Public Declare Sub ExitProcess Lib "kernel32" (ByVal uExitCode As Integer)

    Public Const ABM_GETTASKBARPOS As Integer = 5

    ''' <summary>
    ''' Before calling, the caller must set pData.cbSize to the structure's size. With
    ''' ABM_GETTASKBARPOS, the taskbar rectangle is returned in pData.rc.
    ''' </summary>
    Public Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer

    ''' <summary>
    ''' The fields are laid out in native order and must stay in this order, because the structure
    ''' is passed by reference straight to shell32.
    ''' </summary>
    Public Structure APPBARDATA
        Public cbSize As Integer
        Public hwnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer   ' not used here
        Public rc As RECT
        Public lParam As Integer   ' not used here
    End Structure

    ''' <summary>
    ''' The fields map positionally to left, top, right and bottom. Only their order matters for
    ''' marshalling, not their names.
    ''' </summary>
    Public Structure RECT
        Public xLeft As Integer
        Public xTop As Integer
        Public xRight As Integer
        Public xBottom As Integer
    End Structure

    ''' <summary>
    ''' Filled through GetCursorPos with screen coordinates, which can then be passed to
    ''' WindowFromPoint as separate x and y values.
    ''' </summary>
    Public Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure

End Module
