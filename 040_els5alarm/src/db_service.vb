Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

Module DB_SERVICE

    ' ----------------------------------------------------------------------
    ' NT ServiceControl function
    '   dieser Teil wird aus Kompatibilitaetsgruenden beibehalten
    '

    Const ASANY_DEFAULT_SERVICENAME As String = "ASANYs_els5dbsvc"
    Const SQLANY_DEFAULT_SERVICENAME As String = "SQLANYs_els5dbsvc"
    Const INIFILE_SERVICENAME As String = "ServiceName"

    ''' <summary>
    ''' Same values as ServiceControllerStatus Stopped, StartPending and Running.
    ''' </summary>
    Const SERVICE_STOPPED As Integer = 1
    Const SERVICE_START_PENDING As Integer = 2
    Const SERVICE_RUNNING As Integer = 4

    Public ASANYServiceFound As Boolean
    Private ASANYServiceName As String
    ' ----------------------------------------------------------------------

    Private Function IsWinNT() As Boolean
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32NT
                IsWinNT = True
            Case Else
                IsWinNT = False
        End Select
    End Function

    Public Declare Function StartInstalledService Lib "vbntsvc.dll" (ByVal szServiceName As String, ByRef dwErrCode As Integer) As Integer

    ''' <summary>
    ''' Reading Status throws for a service that cannot be opened; the handler stores Err.Number in
    ''' ErrCode and the result keeps its default 0. ErrCode is left unchanged when no error occurs.
    ''' </summary>
    Private Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        ' --------------------------------------------------------------------------
        'Return Status of Windows Installed Service
        '  output:
        '   0               if no service is found
        '   or GetServiceStatus() Return Value
        ' --------------------------------------------------------------------------
        On Error GoTo L1

        Dim sc As System.ServiceProcess.ServiceController = New System.ServiceProcess.ServiceController(ServiceName)
        If sc.ServiceName <> "" Then
            SP_FindInstalledService = sc.Status
        End If

L0:
        If sc IsNot Nothing Then sc.Dispose()
        sc = Nothing
        Exit Function

L1:
        ErrCode = Err.Number
        Resume L0
    End Function

    Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
        ' ----------------------------------------------------------------------
        '   wenn ASANY Service vorhanden:
        '     Status auswerten
        '     SERVICE starten, falls es STOPPED ist
        '
        ' in:
        '   ASANYServiceName
        ' out:
        '   ASANYServiceFound
        '   DbServiceStatus
        '     0                     wenn kein service gefunden
        '     SERVICE_START_PENDING wenn der service wurde gestartet und laeuft
        '     SERVICE_RUNNING       wenn der service wurde normal gestartet
        ' ----------------------------------------------------------------------
        Dim rc As Integer
        Dim msg As String
        Dim hSCM As Integer
        Dim ii As String

        ASANYServiceFound = False
        DbServiceStatus = 0

        If IsWinNT() = False Then Exit Sub

        ' test if service should not be checked
        ii = SearchIniString(ELS5_IniFile, "Settings", "DisableService", "0") ' 2.1.5/5.3.0
        ' Only the exact value 1 skips the check; a missing key reads as 0.
        If ii = "1" Then Exit Sub

        ' Determine Name of Service to be tested (Default or SearchIniString)
        ASANYServiceName = SearchIniString(ELS5_IniFile, "Settings", INIFILE_SERVICENAME, ASANY_DEFAULT_SERVICENAME)

        ' Get Status of Service
        rc = SP_FindInstalledService(ASANYServiceName, hSCM)

        ' probeweise mit Service XYZ..
        If rc = 0 AndAlso ASANYServiceName = ASANY_DEFAULT_SERVICENAME Then
            ' The second default name is tried only when the name in use equals the first default,
            ' so a different name from the ini file gets no fallback.
            ASANYServiceName = SQLANY_DEFAULT_SERVICENAME
            rc = SP_FindInstalledService(ASANYServiceName, hSCM)
        End If

        If rc = 0 Then Exit Sub     ' Service not found

        ASANYServiceFound = True

        If rc = SERVICE_RUNNING Then
            DbServiceStatus = SERVICE_RUNNING
            Exit Sub
        End If

        ' States other than running and stopped, such as paused or stop pending, return with
        ' ASANYServiceFound True and DbServiceStatus 0.
        If rc <> SERVICE_STOPPED Then Exit Sub

        ' A nonzero result is taken as started; otherwise hSCM holds the error code shown in the
        ' message.
        rc = StartInstalledService(ASANYServiceName, hSCM)
        If rc <> 0 Then
            ' Start pending is reported after a fixed wait, without reading the service status
            ' again.
            pause(5000)
            DbServiceStatus = SERVICE_START_PENDING
        Else
            msg = "Start Service: """ & ASANYServiceName & """" & vbCrLf
            msg = msg & Get_ApiErrMsg((hSCM))
            MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
        End If

        ' prepare return code to select proper properties later
        ' (Connection to SQLAnywhere may theoretically need additional Waittime)

    End Sub

End Module
