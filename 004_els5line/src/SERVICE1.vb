' Decides at startup whether the program installs, uninstalls, runs as or starts a Windows
' service. The choice comes from switches in the text handed to CheckMyService and from entries in
' two ini files. CheckMyService fills the module-level service names first, then takes one path.
' The install, uninstall and start helpers read MyServiceName, so it must be set before they are
' called. Failing API results become messages built by Get_ApiErrMsg, and the chosen service name
' is written back to the line ini file so a later plain start can find it.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module SERVICE1
    ''' <summary>
    ''' Set to True by RunMyService before it asks for the service to run, even if that request then
    ''' fails; nothing here resets it.
    ''' </summary>
    Public RUN_SERVICE As Boolean
    ''' <summary>
    ''' Name of the service the installed service is made to depend on; read from the ELS5 ini with
    ''' a default, and blanked when installing without it.
    ''' </summary>
    Private ASANYServiceName As String
    Private DisplayName As String
    ''' <summary>
    ''' Shared with the helpers below; cleared to "" and saved to the line ini once the service is
    ''' uninstalled or no longer found.
    ''' </summary>
    Public MyServiceName As String

    ''' <summary>
    ''' Two-step lookup: Settings/SQLservername names a section whose SQLstart entry must contain
    ''' "$(CLIENT)" in any letter case, e.g. SQLservername=db1 with [db1] SQLstart=x $(client) gives
    ''' True; an empty entry at either step gives False.
    ''' </summary>
    Private Function SqlStartAsClient() As Boolean
        Dim sec As String = SearchIniString(ELS5_Inifile, "Settings", _
                   "SQLservername", "")
        If sec = "" Then Return False
        Dim sz As String = SearchIniString(ELS5_Inifile, sec, "SQLstart", "")
        If sz = "" Then Return False
        Return InStr(1, sz, "$(CLIENT)", CompareMethod.Text) > 0
    End Function

    Public Function TaskbarExists() As Boolean
        Dim abd As APPBARDATA
        ' cbSize must hold the structure size before the call; only a return of exactly 1 counts
        ' as True.
        abd.cbSize = Len(abd)
        TaskbarExists = (SHAppBarMessage(5, abd) = 1)
    End Function

    Private Function IsWinNT() As Boolean
        IsWinNT = (System.Environment.OSVersion.Platform = _
                 System.PlatformID.Win32NT)
    End Function

    Private Function LoggedUser() As String
        Dim temp As New FixedLengthString(256)
        temp.Value = New String(CChar(Chr(0)), 256)

        ' GetUserName gets the buffer size and hands back the length including the closing null,
        ' hence the -1: "abc" plus null gives 4, so Left takes 3 characters; a failed call or a
        ' length of 1 or less yields "".
        Dim userNameLen As Integer = Len(temp.Value)
        Dim ret As Integer = GetUserName(temp.Value, userNameLen)
        If ret = 1 AndAlso userNameLen > 1 Then
            LoggedUser = LCase(Left(temp.Value, userNameLen - 1))
        Else
            LoggedUser = ""
        End If
    End Function

    Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
        Dim Buff As String
        Dim TmpStr As String
        Dim L As Integer
        Buff = Space(512)
        ' FormatMessage returns the number of characters written into the 512-space buffer, or 0
        ' on failure, which leaves the system text empty.
        L = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, _
            ErrCode, 0, Buff, Len(Buff), 0)
        TmpStr = Left(Buff, L)
        If Right(TmpStr, 2) = vbCrLf Then
            Buff = Left(TmpStr, L - 2)
        Else
            Buff = TmpStr
        End If
        ' The prefix from lg(145) plus the numeric code is combined with the system text by
        ' Format2.
        TmpStr = lg(145) + ": " + CStr(ErrCode)
        Return Format2(TmpStr, Buff)
    End Function

    Private Function ServiceExists(ByVal ServiceName As String, _
                      ByVal DoErrMsg As Boolean) As Boolean
        Dim ErrorCode As Integer
        Dim Installed As Boolean
        ' A nonzero result means installed; ErrorCode is only used for the optional message.
        Installed = SP_FindInstalledService(ServiceName, _
                    ErrorCode) <> 0
        If Installed Then Return True
        If DoErrMsg Then
            MsgBoxDbg("Find Service: """ & ServiceName _
                & """" & vbCrLf & Get_ApiErrMsg(ErrorCode), _
                 MsgBoxStyle.Exclamation)
        End If
        Return False
    End Function

    Private Function RunMyService(ByVal ServiceName As String, _
                     ByVal DoErrMsg As Boolean) As Boolean
        RUN_SERVICE = True
        DesktopOk = TaskbarExists()
        Dim ErrorCode As Integer
        Dim started As Boolean
        started = RunTheService(0, ServiceName, ErrorCode) <> 0
        If started = False Then
            If DoErrMsg Then
                MsgBoxDbg("Run Service: """ & ServiceName _
                & """" & vbCrLf & Get_ApiErrMsg(ErrorCode), _
                 MsgBoxStyle.Exclamation)
            End If
            Return False
        End If
        ' After a successful start request, polls every 100 ms until xTimer1(0, 2) reports true,
        ' returning True as soon as CurrentServiceState() gives 4; otherwise a message with the
        ' fixed code 1063 is shown and the function falls through, returning False.
        xTimer1(5000, 1)

        Do While Not xTimer1(0, 2)
            pause(100)
            If CurrentServiceState() = 4 Then
                Return True
            End If
        Loop
        If DoErrMsg Then
            MsgBoxDbg("Run Service: """ & ServiceName _
            & """" & vbCrLf & Get_ApiErrMsg(1063), _
            MsgBoxStyle.Exclamation)
        End If
    End Function

    Private Function StartMyService(ByVal DoErrMsg As Boolean) As Boolean
        Dim ErrorCode As Integer
        If StartInstalledService(MyServiceName, _
            ErrorCode) <> 0 Then Return True
        If DoErrMsg Then
            Dim s As String = "Start Service: """ & MyServiceName _
            & """" & vbCrLf & Get_ApiErrMsg(ErrorCode)
            MsgBoxDbg(s, MsgBoxStyle.Exclamation)
        End If
        Return False
    End Function

    Private Function InstallMyService() As Boolean
        Dim ServiceDependencies As String
        Dim CommandLine As String
        Dim ErrorCode As Integer
        Dim s As String
        Dim result As Integer

        ' The service command line relaunches this same executable with the /runservice switch.
        CommandLine = AppDir & My.Application.Info.AssemblyName & ".exe /runservice"

        ' The dependency list is null-separated and ends in two nulls; with ASANYServiceName blank
        ' it is just the two nulls, an empty list.
        ServiceDependencies = ASANYServiceName & vbNullChar & vbNullChar
        result = InstallService(MyServiceName, DisplayName, _
                    CommandLine, ServiceDependencies, ErrorCode)
        s = "Install Service: """ & MyServiceName & """" & vbCrLf
        s += Get_ApiErrMsg(ErrorCode)
        ' The message is shown on both outcomes; only a result of 1 counts as success, anything
        ' else shows a warning and returns False by default.
        If result = 1 Then
            MsgBox1(s, MsgBoxStyle.Information, "")
            Return True
        End If
        MsgBoxDbg(s, MsgBoxStyle.Exclamation)
    End Function

    Private Sub UninstallMyService()
        Dim ErrorCode As Integer
        Dim s As String
        Dim result As Integer
        result = UnInstallService(MyServiceName, ErrorCode)
        s = "Uninstall Service: """ & MyServiceName & """" & vbCrLf
        s += Get_ApiErrMsg(ErrorCode)
        If result = 1 Then
            MsgBox1(s, MsgBoxStyle.Information, "")
        Else
            MsgBoxDbg(s, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Public Function CheckMyService(ByVal para As String) As Boolean
        ' Non-NT systems and debug mode skip all service handling and return True.
        If (Not IsWinNT()) Or DebugOn Then Return True
        ASANYServiceName = SearchIniString(ELS5_Inifile, "Settings", _
            "ServiceName", "ASANYs_els5dbsvc")
        MyServiceName = USING1I("els5line#svc", xLineNr)
        DisplayName = USING1I("Contoso ELS LINE# Service", xLineNr)
        ' Without vbntsvc.dll in AppDir, returns True before any switch is checked.
        If Not FileExists(AppDir & "vbntsvc.dll", True) Then Return True

        Dim pos As Integer
        ' Switches match case-sensitively with a space on each side, so para must be padded, e.g.
        ' " /INSTALLSERVICE "; the first switch found wins, and install and uninstall always
        ' return False.
        pos = InStr(1, para, " /INSTALLSERVICE ", _
        CompareMethod.Binary)

        If pos > 0 Then
            ' Installs with the dependency when that service exists, otherwise only when SQL
            ' starts as a client, then without a dependency; the name is saved only on success.
            If ServiceExists(ASANYServiceName, True) Then
                If InstallMyService() Then
                    WriteIniString(LINE_Inifile, "Settings", _
                       "ServiceName", MyServiceName)
                End If
            ElseIf SqlStartAsClient() Then
                ASANYServiceName = ""
                If InstallMyService() Then
                    WriteIniString(LINE_Inifile, "Settings", _
                       "ServiceName", MyServiceName)
                End If
            End If
            Return False
        End If

        pos = InStr(1, para, " /UNINSTALLSERVICE ", _
            CompareMethod.Binary)
        If pos > 0 Then
            If ServiceExists(MyServiceName, True) Then
                UninstallMyService()
                MyServiceName = ""
                WriteIniString(LINE_Inifile, "Settings", _
                "ServiceName", MyServiceName)
            End If
            Return False
        End If

        pos = InStr(1, para, " /RUNSERVICE ", _
        CompareMethod.Binary)
        ' On a successful run the saved window state becomes minimized and True is returned; any
        ' failure returns False.
        If pos > 0 Then
            If ServiceExists(MyServiceName, True) Then
                WriteIniString(LINE_Inifile, "Settings", _
                    "ServiceName", MyServiceName)
                If RunMyService(MyServiceName, True) Then
                    SaveSetting(AppTitle, "Settings", _
                        "onlineF_WindowState", _
                        CStr(FormWindowState.Minimized))
                    Return True
                End If
            End If
            Return False
        End If

        ' "-hv" must open the command line; the name runs from the fourth character up to the next
        ' " /", right-trimmed. E.g. "-hvsvc2 /x" gives pos2 = 8 and Mid(cmd, 4, 4) = "svc2".
        pos = InStr(1, Command(), "-hv", _
            CompareMethod.Binary)
        If pos = 1 Then
            Dim pos2 As Integer
            pos2 = InStr(pos + 4, Command(), " /", _
            CompareMethod.Binary)
            If pos2 > 0 Then
                MyServiceName = RTrim(Mid(Command(), pos + 3, _
                    pos2 - (pos + 3)))
            Else
                MyServiceName = RTrim(Mid(Command(), pos + 3))
            End If
            If ServiceExists(MyServiceName, True) Then
                WriteIniString(LINE_Inifile, "Settings", _
                "ServiceName", MyServiceName)
                If RunMyService(MyServiceName, True) Then
                    SaveSetting(AppTitle, "Settings", _
                        "onlineF_WindowState", _
                        CStr(FormWindowState.Minimized))
                    Return True
                End If
            End If
            Return False
        End If

        ' Plain start: no saved name returns True; an existing service sets AppTitle, requests a
        ' start and returns False whatever the start result; a vanished service clears the ini and
        ' returns True.
        MyServiceName = SearchIniString(LINE_Inifile, "Settings", _
            "ServiceName", "")
        If MyServiceName = "" Then Return True
        If ServiceExists(MyServiceName, True) Then
            AppTitle = "ELS5LINE-SERVICE"
            StartMyService(True)
            Exit Function
        End If
        MyServiceName = ""
        WriteIniString(LINE_Inifile, "Settings", _
        "ServiceName", MyServiceName)
        Return True
    End Function

End Module
