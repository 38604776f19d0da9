' Checks at start-up whether the database's Windows service is installed and, if it is stopped,
' tries to start it. The service name comes from the INI file, or from a default name, with a
' second default name tried when the first is not installed. Check_ASANYservice reports through
' its ByRef argument: 0 when nothing was done or the status is unknown, 4 when the service was
' already running, and 2 after a successful start request. It also sets ASANYServiceFound for
' other callers.
Imports System.ServiceProcess

Module DB_SERVICE

    Declare Function StartInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer
    Const ASANY_DEFAULT_SERVICENAME = "ASANYs_els5dbsvc"
    Const SQLANY_DEFAULT_SERVICENAME = "SQLANYs_els5dbsvc"
    Const INIFILE_SERVICENAME = "ServiceName"

    Const SERVICE_STOPPED As Integer = 1
    Const SERVICE_START_PENDING = 2
    Const SERVICE_RUNNING = 4

    Public ASANYServiceFound As Boolean
    Dim ASANYServiceName As String

    Private Function IsWinNT() As Boolean
        Dim p As PlatformID
        p = System.Environment.OSVersion.Platform
        IsWinNT = (p = PlatformID.Win32NT)
    End Function

    ''' <summary>
    ''' Returns the ServiceControllerStatus value, where Stopped is 1, StartPending is 2 and Running
    ''' is 4. When the service is missing, reading Status throws, ErrCode receives the error number
    ''' and the function keeps its default of 0. The controller is disposed on both paths.
    ''' </summary>
    Private Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        On Error GoTo L1
        Dim SrvController As ServiceController
        SrvController = New ServiceController(ServiceName)
        With SrvController
            If .ServiceName <> "" Then
                SP_FindInstalledService = .Status
            End If
        End With
L0:
        If SrvController IsNot Nothing Then SrvController.Dispose()
        Exit Function
L1:
        ErrCode = Err.Number
        Resume L0
    End Function

    Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
        ASANYServiceFound = False
        DbServiceStatus = 0

        If IsWinNT() = False Then
            Exit Sub
        End If
        Dim ErrCode As Integer
        Dim Msg As String
        Dim res As Integer
        Dim DisbService As String
        DisbService = SearchIniString(ELS5_IniFile, AppSettings, "DisableService", "0")

        If DisbService = "1" Then
            Exit Sub
        End If

        ASANYServiceName = SearchIniString(ELS5_IniFile, _
                                            AppSettings, _
                                            INIFILE_SERVICENAME, _
                                            ASANY_DEFAULT_SERVICENAME)

        res = SP_FindInstalledService(ASANYServiceName, ErrCode)

        ' Only an unchanged default name gets the second try: with no INI entry,
        ' "ASANYs_els5dbsvc" is tried first and then "SQLANYs_els5dbsvc", whereas a name set in
        ' the INI file gets no fallback.
        If res = 0 Then
            If ASANYServiceName = ASANY_DEFAULT_SERVICENAME Then
                ASANYServiceName = SQLANY_DEFAULT_SERVICENAME
                res = SP_FindInstalledService(ASANYServiceName, ErrCode)
            End If
        End If

        If res = 0 Then
            Exit Sub
        End If

        ASANYServiceFound = True

        ' Any other status, such as StartPending (2), leaves the service marked as found but
        ' DbServiceStatus at 0, and no start is tried.
        If res = SERVICE_RUNNING Then
            DbServiceStatus = 4
            Exit Sub
        End If

        If res = SERVICE_STOPPED Then
            res = StartInstalledService(ASANYServiceName, ErrCode)
            ' A nonzero result counts as success; pause(5000) runs before 2 is reported, and on
            ' failure the API error text for ErrCode is shown instead.
            If res Then
                pause(5000)
                DbServiceStatus = 2
            Else
                Msg = "Start Service: " & Chr(34) & ASANYServiceName & Chr(34) & vbCrLf
                Msg = Msg & Get_ApiErrMsg(ErrCode)
                MsgBoxDbg(Msg, mbs_48, "")
            End If
        End If

    End Sub
End Module
