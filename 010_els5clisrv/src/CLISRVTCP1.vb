''' <summary>
''' Main module of els5clisrv: the globals that CLISRV_FCT and LOAD_LG use, and the start (MainInit,
''' called by My.MyApplication), which reads els5clisrv.ini and the language file els5clisrv.lg beside the exe.
''' </summary>
Module CLISRVTCP1
    Private Const MAX_SZ As Integer = 34

    Public lg(0 To MAX_SZ) As String

    Public AppDir As String
    Public AppTitle As String
    Public CliSrvLogFile As String = ""
    Public CheckLogFile As Boolean
    Public DisableLogFile As Boolean
    Public DO_DEBUGMODE As Boolean
    Public DesktopOk As Boolean
    Public RUN_SERVICE As Boolean

    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    Private Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer

    Private Structure APPBARDATA
        Public cbSize As Integer
        Public hwnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        Public rcLeft As Integer
        Public rcTop As Integer
        Public rcRight As Integer
        Public rcBottom As Integer
        Public lParam As Integer
    End Structure

    Public Function TaskbarExists() As Boolean
        Dim abd As APPBARDATA
        abd.cbSize = Len(abd)
        TaskbarExists = (SHAppBarMessage(5, abd) = 1)       'ABM_GETTASKBARPOS
    End Function

    Public Function Get_TickCount() As Integer
        Return My.Computer.Clock.TickCount And &H3FFFFFFF
    End Function

    ''' <summary>
    ''' Returns False when the start must stop: the language file is missing or incomplete.
    ''' </summary>
    Public Function MainInit() As Boolean
        Dim fn As String
        Dim CommandLine As String
        Dim X1 As String
        Dim IniFile As String

        AppTitle = "ELS5 CLISRV"

        CommandLine = " " & UCase(Command()) & " "            '" <COMMAND1> <COMMAND2> ..."
        DO_DEBUGMODE = (InStr(1, CommandLine, " /DEBUGMODE ", CompareMethod.Text) > 0)

        AppDir = Add_BS(My.Application.Info.DirectoryPath)         'basis-pfad mit backslash
        IniFile = AppDir & "els5clisrv.ini"

        X1 = UCase(SearchIniString(IniFile, AppSettings, "Language", "GR"))   'LANGUAGE auslesen

        'LANGUAGE-FILE laden:
        fn = AppDir & "els5clisrv.lg"
        If Not FileExists(fn, False) Then
            MsgBox(USINGX.using1S("Language file: # not found !", fn), MsgBoxStyle.Critical, AppTitle)
            Return False
        End If
        If Not LoadTextFile(fn, X1, MAX_SZ) Then
            Return False
        End If

        'logfile einschalten, jeder Wert ausser "0"
        DisableLogFile = (SearchIniString(IniFile, AppSettings, "WriteLogFile", "0") = "0")
        Return True
    End Function

End Module
