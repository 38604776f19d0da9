''' <summary>
''' els5psrv as the Windows service els5psrv&lt;n&gt;#svc through vbntsvc.dll, started with
''' /RUNSERVICE by the service manager (els5line's SERVICE1 does the same for its line). Anywhere
''' else, and without vbntsvc.dll beside the exe, the program runs as a plain process.
''' </summary>
Module SERVICE1
    Public RUN_SERVICE As Boolean

    Public Function CheckMyService(ByVal para As String) As Boolean
        If Environment.OSVersion.Platform <> PlatformID.Win32NT OrElse DO_DEBUGMODE Then Return True
        If Not FileExists(AppDir & SERVICE_DLLNAME, False) Then Return True
        If InStr(1, para, " /RUNSERVICE ", CompareMethod.Binary) = 0 Then Return True
        Dim ErrorCode As Integer
        RUN_SERVICE = RunTheService(0, USINGX.using1I(PSRV_SERVICENAME, xLineNr), ErrorCode) <> 0
        Return RUN_SERVICE
    End Function
End Module
