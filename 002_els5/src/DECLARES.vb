' Collects the Win32 and service-library entry points the program calls, with the constants and
' structures they take, plus three helpers built on them. IconOfBitmap turns a bitmap into an icon
' the caller owns and frees the temporary unmanaged handle. GetKeyValue reads a string or DWORD
' registry value by opening, querying and closing a key, using module-private result and type
' constants. SP_FindInstalledService asks ServiceController for a service's state and turns a
' failed lookup into an error code. Several declarations bind one export under different aliases
' so callers can pass an Integer or a String for the same parameter.
Option Strict Off
Option Explicit On
Module DECLARES


    ''' <summary>
    ''' ANSI form of SetDllDirectory: it adds a folder to the DLL search path, and Declare entries
    ''' are bound on first call, so setting it before the first vbntsvc5.dll call changes where that
    ''' DLL is looked for.
    ''' </summary>
    Declare Function SetDllDirectory Lib "kernel32" Alias "SetDllDirectoryA" (ByVal lpBuffer As String) As Integer
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean
    ''' <summary>
    ''' A window icon of its own made from a bitmap; the icon handle that GetHicon made is given
    ''' back at once.
    ''' </summary>
    Function IconOfBitmap(ByVal bmp As System.Drawing.Bitmap) As System.Drawing.Icon
        ' GetHicon creates an unmanaged icon handle that the Bitmap does not own; nothing frees it
        ' except the DestroyIcon call below.
        Dim hIcon As IntPtr = bmp.GetHicon
        ' FromHandle wraps the handle without owning it, so the clone is what gets returned; the
        ' wrapper is disposed before DestroyIcon so it is not left pointing at a freed handle.
        Using tmpIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
            IconOfBitmap = CType(tmpIcon.Clone(), System.Drawing.Icon)
        End Using
        ' Runs only after the clone exists; the Boolean result is ignored.
        DestroyIcon(hIcon)
    End Function
    'API function definitions
    'Window APIs

    'New Find API
    Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' Caller supplies a preallocated buffer string and its size in nSize; on return nSize holds
    ''' the length actually written.
    ''' </summary>
    Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds; on the UI thread no messages are
    ''' processed meanwhile.
    ''' </summary>
    Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' Same FindWindowA export as FindNamedWindow: passing 0 here gives a null window name, so only
    ''' the class name is matched.
    ''' </summary>
    Declare Function FindClassWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As Integer) As Integer
    ''' <summary>
    ''' String version of the window-name argument, so class and title can both be matched.
    ''' </summary>
    Declare Function FindNamedWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    ''' <summary>
    ''' lpResult must be a preallocated buffer; per the shell API a return above 32 means an
    ''' executable was found.
    ''' </summary>
    Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Integer
    ''' <summary>
    ''' The length excludes the terminating null, so a GetWindowText buffer needs one more character
    ''' and cch must count it.
    ''' </summary>
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Integer
    ''' <summary>
    ''' Returns the thread id; the process id comes back through lpdwProcessId.
    ''' </summary>
    Declare Function GetWindowThreadProcessId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer
    ''' <summary>
    ''' Two aliases of EnumWindows with different delegate types; the callback runs only during the
    ''' call and returns nonzero to continue, zero to stop.
    ''' </summary>
    Declare Function EnumProcessId Lib "user32" Alias "EnumWindows" (ByVal lpEnumFunc As EnumProcessIdDelegate, ByVal lParam As Integer) As Integer
    Declare Function EnumWindows Lib "user32" Alias "EnumWindows" (ByVal lpEnumFunc As EnumWindowsDelegate, ByVal lParam As Integer) As Integer
    Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal hwnd As Integer) As Integer
    Declare Function IsWindowVisible Lib "user32" Alias "IsWindowVisible" (ByVal hwnd As Integer) As Integer
    Declare Function IsIconic Lib "user32" Alias "IsIconic" (ByVal hwnd As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As Integer) As Integer
    Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' With HWND_TOPMOST or HWND_NOTOPMOST and FLAGS (no move, no size), only the z-order changes
    ''' and x, y, cx, cy are ignored.
    ''' </summary>
    Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    Declare Function BringWindowToTop Lib "user32" Alias "BringWindowToTop" (ByVal hwnd As Integer) As Integer
    Declare Function SetActiveWindow Lib "user32" Alias "SetActiveWindow" (ByVal hwnd As Integer) As Integer

    Declare Function GetActiveWindow Lib "user32" Alias "GetActiveWindow" () As Integer
    'INI-file APIs
    Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns the number of characters copied, excluding the null, which callers use to cut the
    ''' preallocated buffer.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' WritePrivateProfileStringA with a 0 value argument deletes the key instead of writing it.
    ''' </summary>
    Declare Function DeletePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpNull As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Same export with 0 for the key name, which removes the whole section.
    ''' </summary>
    Declare Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpNull As Integer, ByVal p2 As Integer, ByVal lpFileName As String) As Integer
    'Windows Help API
    Declare Function WinHelpID Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer
    ''' <summary>
    ''' String dwData form for keyword commands such as HELP_KEY; WinHelpID passes a numeric id for
    ''' HELP_CONTEXT.
    ''' </summary>
    Declare Sub WinHelp Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As String)
    'Windows Atom APIs
    Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
    ''' <summary>
    ''' Global atoms are reference counted, so each GlobalAddAtom needs a matching delete; the API
    ''' returns 0 on success.
    ''' </summary>
    Declare Function GlobalDeleteAtom Lib "kernel32" Alias "GlobalDeleteAtom" (ByVal nAtom As Short) As Short
    Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal lpString As String) As Short
    'Coordinate and Position APIs
    Declare Function GetCursorPos Lib "user32" Alias "GetCursorPos" (ByRef lpPoint As POINTAPI) As Integer
    ''' <summary>
    ''' Takes the point as two Integers, the same layout as the x and y of POINTAPI.
    ''' </summary>
    Declare Function WindowFromPoint Lib "user32" Alias "WindowFromPoint" (ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
    'MessageBox API
    Declare Function MessageBox Lib "user32" Alias "MessageBoxA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer
    'SendMessage API
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    'Memory (non-Program) APIs
    Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Integer, ByVal Source As Integer, ByVal Length As Integer)

    'API for the Keyboard
    Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Integer) As Short

    Public Const SWP_NOSIZE = &H1
    Public Const SWP_NOMOVE = &H2
    Public Const SWP_NOACTIVATE = &H10
    Public Const SWP_SHOWWINDOW = &H40
    ''' <summary>
    ''' SWP_NOMOVE Or SWP_NOSIZE = &amp;H3, the flags for a z-order-only SetWindowPos.
    ''' </summary>
    Public Const FLAGS = SWP_NOMOVE Or SWP_NOSIZE
    Public Const HWND_TOPMOST = -1
    Public Const HWND_NOTOPMOST = -2


    Public Const SW_HIDE = 0

    Public Const SW_SHOWNORMAL = 1
    Public Const SW_SHOWMINIMIZED = 2
    Public Const SW_SHOWMAXIMIZED = 3
    Public Const SW_SHOWNOACTIVATE = 4
    Public Const SW_SHOW = 5
    Public Const SW_MINIMIZE = 6
    Public Const SW_SHOWMINNOACTIVE = 7
    Public Const SW_SHOWNA = 8
    Public Const SW_RESTORE = 9
    Public Const SW_SHOWDEFAULT = 10

    'winhelp
    Public Const HELP_CONTEXT = &H1 'Display topic in ulTopic
    Public Const HELP_CONTENTS = &H3
    Public Const HELP_KEY = &H101 'Display topic for keyword in offabData
    Public Const HELP_COMMAND = &H102
    Public Const HELP_PARTIALKEY = &H105

    'virtual keys
    Public Const VK_LBUTTON = &H1
    Public Const VK_RBUTTON = &H2
    Public Const VK_CANCEL = &H3
    Public Const VK_MBUTTON = &H4
    Public Const VK_SHIFT = &H10
    Public Const VK_CONTROL = &H11
    Public Const VK_MENU = &H12


    ''' <summary>
    ''' Used as dwFlags of FormatMessage to look up the system text for an error code into a
    ''' preallocated buffer.
    ''' </summary>
    Public Const FORMAT_MESSAGE_FROM_SYSTEM = &H1000

    Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer

    Public Const ASANY_DEFAULT_SERVICENAME As String = "ASANYs_els5dbsvc"
    Public Const SQLANY_DEFAULT_SERVICENAME As String = "SQLANYs_els5dbsvc"
    Public Const LINE_SERVICENAME As String = "els5line#svc"
    ''' <summary>
    ''' Same name as the Lib of the declarations below; those bind by their literal, not through
    ''' this constant.
    ''' </summary>
    Public Const SERVICE_DLLNAME As String = "vbntsvc5.dll"
    Public Const INIFILE_SERVICENAME As String = "ServiceName"

    ''' <summary>
    ''' Control codes and states as the Windows service manager defines them; &amp;H81 (129) lies in
    ''' the range 128–255 left for service-defined controls.
    ''' </summary>
    Public Const SERVICE_CONTROL_STOP = 1
    Public Const SERVICE_CONTROL_SHUTDOWN = 5
    Public Const SERVICE_CONTROL_USERSTOP = &H81
    Public Const SERVICE_STOPPED = 1
    Public Const SERVICE_START_PENDING = 2
    Public Const SERVICE_STOP_PENDING = 3
    Public Const SERVICE_RUNNING = 4
    Public Const SERVICE_CONTINUE_PENDING = 5
    Public Const SERVICE_PAUSE_PENDING = 6
    Public Const SERVICE_PAUSED = 7

    ''' <summary>
    ''' Each 1000-series code is 1000 plus a SERVICE_ state: 1001 = 1000 + SERVICE_STOPPED (1), 1004
    ''' = 1000 + SERVICE_RUNNING (4).
    ''' </summary>
    Public Const WM_SERVICE_THREAD_FAILED As Integer = 1000
    Public Const WM_SERVICE_STOPPED As Integer = 1001
    Public Const WM_SERVICE_START_PENDING As Integer = 1002
    Public Const WM_SERVICE_RUNNING As Integer = 1004

    ''' <summary>
    ''' Each 2000-series code is 2000 plus a control code: 2001 = stop (1), 2005 = shutdown (5),
    ''' 2129 = 2000 + &amp;H81 (129).
    ''' </summary>
    Public Const WM_SERVICE_THREAD_DONE As Integer = 2000
    Public Const WM_SERVICE_STOP_PENDING As Integer = 2001
    Public Const WM_SERVICE_SHUTDOWN_PENDING As Integer = 2005
    Public Const WM_SERVICE_USERSTOP_PENDING As Integer = 2129

    ''' <summary>
    ''' Field order and 32-bit fields follow the shell APPBARDATA; cbSize must hold the structure
    ''' size before SHAppBarMessage.
    ''' </summary>
    Structure APPBARDATA
        Dim cbSize As Integer
        Dim hwnd As Integer
        Dim uCallbackMessage As Integer
        Dim uEdge As Integer
        Dim rc As RECT
        Dim lParam As Integer
    End Structure


    ''' <summary>
    ''' Ends the process at once, skipping the normal .NET shutdown and any pending Dispose or
    ''' finalizer work.
    ''' </summary>
    Declare Sub ExitProcess Lib "kernel32" Alias "ExitProcess" (ByVal uExitCode As Integer)
    ''' <summary>
    ''' With this message SHAppBarMessage fills rc with the taskbar bounds and uEdge with its screen
    ''' edge.
    ''' </summary>
    Public Const ABM_GETTASKBARPOS As Integer = &H5



    Declare Function SHAppBarMessage Lib "shell32.dll" Alias "SHAppBarMessage" (ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer

    Private Const READ_CONTROL As Integer = &H20000
    Private Const KEY_QUERY_VALUE As Integer = &H1
    Private Const KEY_SET_VALUE As Integer = &H2
    Private Const KEY_CREATE_SUB_KEY As Integer = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Private Const KEY_NOTIFY As Integer = &H10
    Private Const KEY_CREATE_LINK As Integer = &H20

    ''' <summary>
    ''' 1 Or 2 Or 4 Or 8 Or &amp;H10 Or &amp;H20 = &amp;H3F, Or READ_CONTROL gives &amp;H2003F.
    ''' </summary>
    Private Const KEY_ALL_ACCESS As Integer = ( _
            ( _
                KEY_QUERY_VALUE Or  _
                KEY_SET_VALUE Or  _
                KEY_CREATE_SUB_KEY Or  _
                KEY_ENUMERATE_SUB_KEYS Or  _
                KEY_NOTIFY Or  _
                KEY_CREATE_LINK _
            ) Or READ_CONTROL _
        )

    ''' <summary>
    ''' Predefined root keys; as Integer literals these are negative values, as RegOpenKeyEx expects
    ''' for hKey.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003

    'Registry Call
    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer

    Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer

    Private Declare Function RegCloseKey Lib "advapi32" Alias "RegCloseKey" (ByVal hKey As Integer) As Integer


    ''' <summary>
    ''' Returns True and sets KeyVal when the value is read, otherwise False with KeyVal empty;
    ''' REG_SZ comes back as text without its null, REG_DWORD is rebuilt from its bytes, other types
    ''' as raw characters.
    ''' </summary>
    Public Function GetKeyValue(ByVal KeyRoot As Integer, ByVal KeyName As String, ByVal SubKeyRef As String, ByRef KeyVal As String) As Boolean
        Dim hKey As Integer, lResult As Integer, lDataBufSize As Integer, lValueType As Integer
        Dim sBuffer As String

        ' Cleared first so every failure path leaves an empty result.
        KeyVal = ""

        ' Opened for query only, which is all RegQueryValueEx needs.
        If RegOpenKeyEx(KeyRoot, KeyName, 0, KEY_QUERY_VALUE, hKey) = ERROR_SUCCESS Then
            ' 1024 null characters form the buffer the ANSI API writes into.
            sBuffer = New String(Chr(0), 1024)

            ' In: buffer size in bytes. Out: bytes actually written, which the trimming below
            ' relies on.
            lDataBufSize = 1024

            lResult = RegQueryValueEx(hKey, SubKeyRef, 0, lValueType, sBuffer, lDataBufSize)

            If lResult = ERROR_SUCCESS Then
                If lValueType = REG_SZ Then
                    ' For REG_SZ the count includes the terminating null: "ABC" gives lDataBufSize
                    ' 4 with character 4 null, so 3 characters are kept.
                    If lDataBufSize > 0 AndAlso Asc(Mid(sBuffer, lDataBufSize, 1)) = 0 Then
                        sBuffer = Left(sBuffer, lDataBufSize - 1)
                    Else
                        sBuffer = Left(sBuffer, lDataBufSize)
                    End If
                Else
                    ' Other types keep exactly the byte count, one character per byte.
                    sBuffer = Left(sBuffer, lDataBufSize)
                End If

                If lValueType = REG_DWORD Then
                    Dim I As Integer

                    ' A DWORD is stored low byte first; walking from the last byte to the first
                    ' puts the high byte first, so bytes 10 27 00 00 are passed to hex0 in the
                    ' order 00, 00, 27, 10.
                    For I = Len(sBuffer) To 1 Step -1
                        KeyVal = KeyVal & ELS5_FCT.hex0(Asc(Mid(sBuffer, I, 1)), 2)
                    Next
                    ' The joined two-digit pieces are passed to ELS5_FCT.valHexStrI to form
                    ' KeyVal.
                    KeyVal = ELS5_FCT.valHexStrI(KeyVal)
                Else
                    KeyVal = sBuffer
                End If

                ' Success path closes the key and leaves before the failure code below runs.
                GetKeyValue = True
                Call RegCloseKey(hKey)
                Exit Function
            End If
        End If

        ' Reached when the open or the query fails.
        KeyVal = ""
        GetKeyValue = False
        Call RegCloseKey(hKey)
    End Function

    ''' <summary>
    ''' Declared after use, which a module allows; values match the Windows ERROR_SUCCESS, REG_SZ
    ''' and REG_DWORD codes.
    ''' </summary>
    Private Const ERROR_SUCCESS As Integer = 0
    Private Const REG_SZ As Integer = 1
    Private Const REG_DWORD As Integer = 4

    'lancio servizio core win2000/NT

    Public Delegate Function EnumProcessIdDelegate(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
    Public Delegate Function EnumWindowsDelegate(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer

    ''' <summary>
    ''' Same layout as the Windows POINT filled by GetCursorPos.
    ''' </summary>
    Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' Field order matches the Windows RECT: left, top, right, bottom.
    ''' </summary>
    Structure RECT
        Dim xLeft As Integer
        Dim xTop As Integer
        Dim xRight As Integer
        Dim xBottom As Integer
    End Structure

    ''' <summary>
    ''' On success returns the service status as an Integer and leaves ErrCode untouched; on error
    ''' returns 0 and sets ErrCode, so callers should clear ErrCode before calling.
    ''' </summary>
    Public Function SP_FindInstalledService( _
         ByVal ServiceName As String, _
         ByRef ErrCode As Integer _
       ) As Integer

        ' semplice interfaccia all' API ServiceProcess
        ' resistente ad errore "servizio non noto"

        ' 3 esempi di input:
        '    SP_FindInstalledService("Dhcp",l_lRet)
        '    SP_FindInstalledService("Browser",l_lRet)
        '    SP_FindInstalledService("RemoteAccess",l_lRet)
        ' valore di uscita nello stato del servizio 1..7 se presente e OPrerativo

        On Error GoTo ServNotFound

Z0:
        ' Constructing the controller does not look the service up; the error for an unknown name
        ' comes when ServiceName is read below.
        Dim l_oService As New ServiceProcess.ServiceController(ServiceName)

        ' il servizio e' installato
        If l_oService.ServiceName <> "" Then
            ' ServiceControllerStatus values 1..7 equal SERVICE_STOPPED..SERVICE_PAUSED above, so
            ' callers can compare against those constants.
            SP_FindInstalledService = l_oService.Status
        End If

Z1:
        ' Normal and error paths both end here, so the controller is always disposed.
        If l_oService IsNot Nothing Then l_oService.Dispose()
        l_oService = Nothing
        Exit Function

ServNotFound:
        ' Err.Number is VB's code for the caught exception.
        ErrCode = Err.Number
        If ErrCode = 5 Then
            ' di solito vorrebbe dire "servizio non trovato",
            ' nel dubbio forziamolo con il suo numero alto int64
            ErrCode = 1060 ' 0x426 = 1060dec -->ServiceError_ServiceDoesNotExist [1060]
        End If
        ' Clears the error and continues at the cleanup label, so no error reaches the caller.
        Resume Z1

    End Function


    ' function for installing a service.

    Declare Function InstallService Lib "vbntsvc5.dll" Alias "InstallService" ( _
        ByVal szServiceName As String, _
        ByVal szDisplayName As String, _
        ByVal szFileName As String, _
        ByVal szzDependOnService As String, _
        ByRef dwErrCode As Integer _
      ) As Integer


    ' function for uninstalling a service.  The service must be stopped before this will work.
    '''                                                             -----------------------------------------------------------------

    Declare Function UnInstallService Lib "vbntsvc5.dll" Alias "UnInstallService" ( _
        ByVal szServiceName As String, _
        ByRef dwErrCode As Integer _
      ) As Integer
    'function that starts an installed service.  will wait up to 45 seconds for the service to start,
    'checking every 2 seconds.  if the service has not been installed it returns VB_FALSE and sets
    'the dwErrCode to ERROR_SERVICE_DOES_NOT_EXIST.  if the service fails to start the function returns VB_FALSE.
    '''                                                             -----------------------------------------------------------------

    Declare Function StartInstalledService Lib "vbntsvc5.dll" Alias "StartInstalledService" ( _
        ByVal szServiceName As String, _
        ByRef dwErrCode As Integer _
      ) As Integer


    ' tells if a service has been installed
    '''                                                             -----------------------------------------------------------------

    Declare Function FindInstalledService Lib "vbntsvc5.dll" Alias "FindInstalledService" ( _
        ByVal szServiceName As String, _
        ByRef dwErrCode As Integer _
      ) As Integer

    'function that runs the service.  this function will not return until the service has stopped.
    '''                                                             -----------------------------------------------------------------

    Declare Function RunTheService Lib "vbntsvc5.dll" Alias "RunTheService" ( _
          ByVal hVbForm As Integer, _
          ByVal szServiceName As String, _
          ByRef dwErrCode As Integer _
        ) As Integer

    'function to report the current state of the service
    '''                                                             -----------------------------------------------------------------

    Declare Function CurrentServiceState Lib "vbntsvc5.dll" Alias "CurrentServiceState" ( _
        ) As Integer

    ''' <summary>
    ''' Takes no arguments, like CurrentServiceState, so what it reports comes from state kept
    ''' inside the DLL between calls.
    ''' </summary>
    Declare Function ServiceStateStopOk Lib "vbntsvc5.dll" Alias "ServiceStateStopOk" ( _
        ) As Integer

    Declare Sub ServiceHandler Lib "vbntsvc5.dll" Alias "ServiceHandler" (ByVal dwOpCode As Integer)

    Declare Function M16C_crc16 Lib "vbntsvc5.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    ''' <summary>
    ''' ByRef Byte passes the address of the byte given, so passing an array's first element hands
    ''' over the start of the array, with len as its length.
    ''' </summary>
    Declare Function CRC16_DataOnTransponder Lib "vbntsvc5.dll" (ByRef data_0 As Byte, ByVal len As Integer) As Short
    Declare Function VarPtr Lib "vbntsvc5.dll" (ByRef dwVarPtr As Integer) As Integer

End Module
