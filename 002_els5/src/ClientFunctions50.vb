#Region "Imports"
Imports System.Runtime.InteropServices
#End Region 'Imports

''' <summary>
''' The ProgId attribute fixes the name that COM clients use to create this class. Changing it
''' breaks every client that creates the object by that name.
''' </summary>
<ProgId("ClientFunctions50_NET.ClientFunctions50")> _
Public Class ClientFunctions50
    ''' <summary>
    ''' Maximum number of remote connections. ELS_Login refuses with 16 once RemoteUserConnectCnt
    ''' reaches this value, and it is also the upper bound of the ConnectionInfo rows that are
    ''' scanned.
    ''' </summary>
    Private Const MAX_CON As Integer = 8

#Region "Declarations"
    ''' <summary>
    ''' Created on first use by DeviceNetManagerAliveI or DeviceNetManagerConfigI and then kept for
    ''' later calls, so settings from one call stay in it until they are overwritten. If
    ''' construction throws, those methods report OtherErrorCode 100.
    ''' </summary>
    Private netcfg As calderio.NETCONF = Nothing
    ''' <summary>
    ''' Created on first use by the IP parameter and NetManager methods. It converts between dotted
    ''' addresses and the integers stored in DX_I1 and DX_I2, and it validates addresses and host
    ''' names.
    ''' </summary>
    Private IPF As IP_FCT = Nothing
    ''' <summary>
    ''' Connection table with rows 0 to MAX_CON. Column 0 holds the connection name, column 1 the
    ''' user id and column 2 the password. Only rows 1 to MAX_CON serve as slots, and an empty name
    ''' marks a free row. ELS_SetConnection reads columns 1 and 2 back into bediener and kennwort.
    ''' </summary>
    Private ConnectionInfo(MAX_CON, 2) As String
    ''' <summary>
    ''' Last FunctionResult code written by any method. Several callers test this field instead of
    ''' their own xErr, so it has to be set together with xErr whenever an error is reported.
    ''' </summary>
    Private enumAppErr As FunctionResult
    ''' <summary>
    ''' Number of remote connections opened through this object. ConnectAsRemoteUser raises it,
    ''' DisconnectRemoteUser lowers it, and RemoteUserConnected is derived from it.
    ''' </summary>
    Private RemoteUserConnectCnt As Integer
#End Region 'Declarations

    ''' <summary>
    ''' Takes effect only while IsRemoteApplication is already True. ELS_Login raises that flag and
    ''' then calls this with True as the default. DO_SILENTMODE later makes the select, insert and
    ''' program calls refuse dialogs in invisible mode.
    ''' </summary>
    Public Sub app_SilentMode(ByVal SilentMode As Boolean)
        If Not (IsRemoteApplication) Then : Exit Sub
        End If
        DO_SILENTMODE = SilentMode
    End Sub

    ''' <summary>
    ''' Packs the version into one integer by joining three zero-padded two-digit parts. For
    ''' example, version 5.1.12 gives "050112", which valI turns into 50112.
    ''' </summary>
    Public Sub app_Info(ByRef elsVersion As Integer)
        Dim ElsVers As String
        ElsVers = str0(AppVersionMajor, 2) + _
                  str0(AppVersionMinor, 2) + _
                  str0(AppVersionRevision, 2)
        elsVersion = valI(ElsVers)
    End Sub

    ''' <summary>
    ''' Copies build-time limits and feature switches to the caller. Nothing is read from the
    ''' database, so no login or connection check is needed.
    ''' </summary>
    Public Sub app_InfoEx(ByRef elsSystemNr As Integer, ByRef MaxStammCount As Integer, ByRef MaxDeviceCount As Integer, _
                          ByRef OnlineVersion As Boolean, ByRef MandantenVersion As Boolean)
        elsSystemNr = ANLAGEN_NR
        MaxStammCount = MAX_PERSON
        MaxDeviceCount = MAX_LESER
        OnlineVersion = ELSLINE_ONLINE2
        MandantenVersion = MANDANTEN_VERSION
    End Sub

    ''' <summary>
    ''' Passes its own return variable as xErr. The caller therefore gets 0 on success, or 5
    ''' (app_DatabaseError) when the commit failed and a rollback was attempted.
    ''' </summary>
    Public Function app_Commit() As Integer
        Call app_CommitI(app_Commit)
    End Function

    ''' <summary>
    ''' If the commit fails, this rolls back first and then overwrites xErr with app_DatabaseError,
    ''' so a failure of the rollback itself is not reported separately.
    ''' </summary>
    Private Function app_CommitI(ByRef xErr As Integer) As Boolean
        xErr = 0
        ' Raised only for the duration of the database call and then reset to ELS_NoVisible. The
        ' flag therefore ends up True in invisible mode and False when the UI is shown.
        IsRemoteApplication = True
        If Not DATABASE.Commit Then
            Call app_RollbackI(xErr)
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr
        Else
            app_CommitI = True
        End If
        IsRemoteApplication = ELS_NoVisible
    End Function

    ''' <summary>
    ''' Same shape as app_Commit. The result is 0 when DATABASE.Rollback succeeds and 5 otherwise.
    ''' </summary>
    Public Function app_Rollback() As Integer
        Call app_RollbackI(app_Rollback)
    End Function

    ''' <summary>
    ''' Mirrors app_CommitI without the nested rollback. xErr is 0 and the result True on success;
    ''' on failure xErr and enumAppErr are set to app_DatabaseError.
    ''' </summary>
    Private Function app_RollbackI(ByRef xErr As Integer) As Boolean
        xErr = 0
        IsRemoteApplication = True
        If Not DATABASE.Rollback Then
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr
        Else
            app_RollbackI = True
        End If
        IsRemoteApplication = ELS_NoVisible
    End Function

    ''' <summary>
    ''' Central read helper used by nearly every query in this class. It hands table, field list,
    ''' where text and order text to Get_FieldWithOrderX and maps the outcome to FunctionResult. The
    ''' result is False with app_DatabaseError when the mandant restriction applied, with
    ''' app_NotFound when the returned text is empty, and with app_MoreDataAvailable when Count is
    ''' above 1 and more rows exist. In that last case app_Field still holds the rows, which is why
    ''' the paging callers accept that code as success.
    ''' </summary>
    Private Function app_Get_Field(ByVal xtable As String, ByVal xfield As String, _
                                   ByVal xwhere As String, ByVal xorder As String, _
                                   ByVal MandantCheckOk As Boolean, ByRef app_Field As String, _
                                   ByRef xErr As Integer, Optional ByVal Count As Integer = 1) As Boolean
        Dim MandantLimited As Boolean
        Dim MoreDataAvailable As Boolean
        xErr = 0
        IsRemoteApplication = True
        ' xfield may name several columns joined by tab characters. Callers that request several
        ' split the returned text on vbTab. Paging callers also prefix xfield with a TOP or FIRST
        ' row limit.
        app_Field = Get_FieldWithOrderX(xtable, xfield, xwhere, xorder, _
                                        MandantCheckOk, MandantLimited, Count, MoreDataAvailable)
        IsRemoteApplication = ELS_NoVisible

        If MandantLimited Then
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
        End If
        ' An empty result counts as not found. A column whose stored value is empty therefore
        ' cannot be told apart from a missing row.
        If app_Field = "" Then
            enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
        End If
        ' The more-data check applies only to paged reads. A single-row read with the default
        ' Count of 1 ignores MoreDataAvailable.
        If Count > 1 Then
            If MoreDataAvailable Then
                enumAppErr = FunctionResult.app_MoreDataAvailable : xErr = enumAppErr : Exit Function
            End If
        End If
        app_Get_Field = True
    End Function

    ''' <summary>
    ''' Gate at the top of nearly every API call. In invisible mode it only asks the database
    ''' whether a remote user is connected, and returns 15 if not. With the UI shown it uses
    ''' ConnectState: 1 gives app_Isbusy, 2 succeeds, and 0 gives app_NotRunning. ELS_MainInit tests
    ''' for that last value.
    ''' </summary>
    Private Function CheckConnect2(ByRef xErr As Integer) As Boolean
        xErr = 0
        If ELS_NoVisible Then
            If Not DATABASE.RemoteUserConnected Then
                enumAppErr = FunctionResult.app_NotLoggedIn : xErr = enumAppErr : Exit Function
            End If
            CheckConnect2 = True : Exit Function
        End If

        Select Case ConnectState()
            Case 1 'app_loginfenster geoffnet!
                enumAppErr = FunctionResult.app_Isbusy : xErr = enumAppErr
            Case 2
                CheckConnect2 = True
            Case Else 'els nicht gestartet!
                enumAppErr = FunctionResult.app_NotRunning : xErr = enumAppErr
        End Select
    End Function

    ''' <summary>
    ''' Accepts only a bare column name. An empty string, or one containing a comma, a single quote
    ''' or a space, is rejected with app_IllegalValue. For example "Name" passes, while
    ''' "Name,Vorname" and "Name where x" fail. The Set_*FeldX methods and the search paging call
    ''' this before putting the name into SQL text.
    ''' </summary>
    Private Function CheckFeldX(ByVal feldX As String, ByRef xErr As Integer) As Boolean
        xErr = 0
        If feldX <> "" Then
            If InStr(1, feldX, ",") = 0 Then
                If InStr(1, feldX, "'") = 0 Then
                    If InStr(1, feldX, " ") = 0 Then
                        CheckFeldX = True
                    End If
                End If
            End If
        End If
        If CheckFeldX Then : Exit Function
        End If
        enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr
    End Function

    Private Function CheckActiveForm(ByRef xErr As Integer) As Boolean
        CheckActiveForm = True
    End Function

    ''' <summary>
    ''' Accepts Stamm types 0 to 4 only. The type must also be marked available in the main form's
    ''' type table (otherwise app_NotFound) and enabled (otherwise app_NoPermission). On success
    ''' sTyp2 holds the two-digit text used in WHERE clauses; for example, type 3 gives "03".
    ''' </summary>
    Private Function CheckStammTypNr(ByVal sTypNr As Byte, ByRef sTyp2 As String, ByRef xErr As Integer) As Boolean
        xErr = 0
        Select Case sTypNr
            Case 0 To 4
                If Not els5F.mStamm_Typen(sTypNr).Available Then
                    enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
                End If
                If Not els5F.mStamm_Typen(sTypNr).Enabled Then
                    enumAppErr = FunctionResult.app_NoPermission : xErr = enumAppErr : Exit Function
                End If
            Case Else
                enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
        End Select

        sTyp2 = str0(sTypNr, 2)
        CheckStammTypNr = True
    End Function

    ''' <summary>
    ''' Validates a transponder type and serial and turns both into quoted SQL literals. Types in
    ''' the first case list need an 8-character serial, and types 9 and 69 need 14 characters. Type
    ''' 255 returns at once with tTyp2 set to the quoted "FF" and the serial left as passed in. For
    ''' example, type 1 with "00ab12cd" yields tTyp2 "'01'" and tSNrX "'00AB12CD'", while "00AB12CG"
    ''' fails with app_IllegalValue.
    ''' </summary>
    Private Function Check_Transponder(ByVal tTypNr As Byte, ByRef tTyp2 As String, ByRef tSNrX As String, ByRef xErr As Integer) As Boolean
        Dim tTypStr As String
        Dim xTagMaxLen As Integer = 8
        Dim Cnt As Integer
        Dim TsnrOk As Boolean

        Select Case tTypNr
            Case 0, 1, 2, 3, 10, 12, 42, 43
                tTypStr = "'" + hex0(tTypNr, 2) + "'"
            Case 9, 69
                tTypStr = AddHk(hex0(tTypNr, 2))
                xTagMaxLen = 14
            Case 255  '"UND" - "undefinierter" Transpondertyp
                tTyp2 = AddHk("FF") : Check_Transponder = True : Exit Function
            Case Else
                enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
        End Select
        ' Upper-casing happens before the character test, so lower-case hex digits are accepted.
        ' Because tSNrX is ByRef, the caller sees the upper-cased value even when validation
        ' fails.
        tSNrX = UCase$(tSNrX)
        ' TsnrOk starts from the exact length test. For example, type 9 with an 8-character serial
        ' fails here before any character is checked.
        TsnrOk = (Len(tSNrX) = xTagMaxLen)
        If TsnrOk Then
            For Cnt = 1 To xTagMaxLen
                Select Case Mid$(tSNrX, Cnt, 1)
                    Case "0" To "9", "A" To "F"
                    Case Else
                        TsnrOk = False : Exit For
                End Select
            Next
        End If
        If Not TsnrOk Then
            enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
        End If
        tTyp2 = tTypStr
        ' tSNrX is handed back with quotes added, so callers can place it straight into SQL text.
        ' StammInsertI strips the quotes again before returning the serial to its caller.
        tSNrX = AddHk(tSNrX)
        Check_Transponder = True
    End Function

    ''' <summary>
    ''' Reads the StammTyp column of one Stamm row without a mandant check. A value that is not
    ''' exactly two characters long is reported as app_NotFound, so callers can rely on valI of a
    ''' two-digit type.
    ''' </summary>
    Private Function Get_StammTyp(ByVal StammNr As Integer, ByRef StammTyp As String, ByRef xErr As Integer) As Boolean
        If app_Get_Field("quadalin.Stamms", "StammTyp", _
                                            "where StammNr=" + CStr(StammNr), "", False, StammTyp, xErr) Then
            If Len(StammTyp) <> 2 Then
                enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
            End If
            Get_StammTyp = True
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Get_StammTyp, but for the TransponderTyp column. GruppenZuoInsertI passes the
    ''' result on to Check_Gruppen_Rechte.
    ''' </summary>
    Private Function Get_TransponderTyp(ByVal StammNr As Integer, ByRef TransponderTyp As String, ByRef xErr As Integer) As Boolean
        If app_Get_Field("quadalin.Stamms", "TransponderTyp", _
                                            "where StammNr=" + CStr(StammNr), "", False, TransponderTyp, xErr) Then
            If Len(TransponderTyp) <> 2 Then
                enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
            End If
            Get_TransponderTyp = True
        End If
    End Function

    ''' <summary>
    ''' Reads the two-character DeviceTyp of a device. Most device methods call this first, both as
    ''' an existence check and to branch on the type code it returns.
    ''' </summary>
    Private Function Get_DeviceTyp(ByVal DeviceNr As Integer, ByRef DeviceTyp As String, ByRef xErr As Integer) As Boolean
        If app_Get_Field("quadalin.Devices", "DeviceTyp", _
                                            "where DeviceNr=" + CStr(DeviceNr), "", False, DeviceTyp, xErr) Then
            If Len(DeviceTyp) <> 2 Then
                enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
            End If
            Get_DeviceTyp = True
        End If
    End Function

    ''' <summary>
    ''' Tests the rights entry for area zgr against the bit mask xAccess with a bitwise And; any
    ''' non-zero result grants access. For example, rights 5 against mask 4 give 4 and pass, while
    ''' against mask 2 they give 0 and fail with app_NoPermission.
    ''' </summary>
    Private Function AccessCheck(ByVal zgr As Integer, ByVal xAccess As Integer, ByRef xErr As Integer) As Boolean
        If ZUGRIFFSRECHT(zgr) And xAccess Then
            AccessCheck = True
        Else
            enumAppErr = FunctionResult.app_NoPermission : xErr = enumAppErr
        End If
    End Function

    ''' <summary>
    ''' The connect state comes back through ConState. The function's own result is never assigned
    ''' and so stays 0.
    ''' </summary>
    Public Function ELS_ConnectState(ByRef ConState As Integer) As Integer
        ConState = ConnectState()
    End Function

    ''' <summary>
    ''' Returns 0 when neither form is loaded and visible, 1 while the login form shows, and 2 when
    ''' the main form shows. The login form is tested first, so it wins when both are visible.
    ''' </summary>
    Private Function ConnectState() As Integer
        If loginF_loaded AndAlso loginF.Visible Then
            ConnectState = 1 'app_loginfenster geoffnet!
        ElseIf els5F_loaded AndAlso els5F.Visible Then
            ConnectState = 2
        End If
    End Function

    ''' <summary>
    ''' Opens a named database connection for the given user. On success it records the connection
    ''' in the first free ConnectionInfo row, raises the counter and makes the connection current.
    ''' If the SQL layer has not been set up yet, InitSQL runs first, and a failure there returns
    ''' False before any command is sent.
    ''' </summary>
    Private Function ConnectAsRemoteUser(ByVal pn As String, ByVal pw As String, ByVal xcon As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim dbStart As String
        Dim DumErr As Integer
        Dim cmd As String
        If HLI Is Nothing Then
            If Not InitSQL() Then
                Exit Function
            End If
        End If

        StartDatabase = True

        dbStart = DB_START
        ' With FBSQL and a configured FB_DBNAME, the database name is appended to the start string
        ' as ";DBNAME=" followed by the name.
        If USE_FBSQL Then
            If FB_DBNAME <> "" Then dbStart = DB_START & ";DBNAME=" & FB_DBNAME
        End If

        ' Two quoting styles are used for user and password: braces on the MSSQL and FBSQL paths,
        ' double quotes otherwise. In each style the closing delimiter inside a value is doubled,
        ' so a password a}b becomes {a}}b} and a"b becomes "a""b".
        If USE_MSSQL Or USE_FBSQL Then
            cmd = "START USING DATABASE " & dbStart & " as " & xcon & " user {" & Replace(pn, "}", "}}") & "} identified by {" & Replace(pw, "}", "}}") & "}"
        Else
            cmd = "START USING DATABASE " & dbStart & " as " & xcon & " user """ & Replace(pn, """", """""") & """ identified by """ & Replace(pw, """", """""") & """"
        End If
        ' If SendWsqlExec succeeds but sets IgnoreRetDone, nothing is registered and False is
        ' returned. ELS_Login maps that outcome to 14.
        If SendWsqlExec(cmd, DumErr, IgnoreRet, IgnoreRetDone, "") Then
            If Not IgnoreRetDone Then
                If SetConnection(xcon) Then
                    RemoteConnectionName = xcon
                    RemoteUserConnectCnt += 1
                    RemoteUserConnected = True
                    Dim xcnt As Integer
                    ' Takes the first row whose name is empty. Row 0 is never used as a slot.
                    For xcnt = 1 To MAX_CON
                        If ConnectionInfo(xcnt, 0) = "" Then
                            ConnectionInfo(xcnt, 0) = xcon
                            ConnectionInfo(xcnt, 1) = pn
                            ConnectionInfo(xcnt, 2) = pw
                            Exit For
                        End If
                    Next
                    ConnectAsRemoteUser = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Stops the named connection and frees its ConnectionInfo rows. If no remote user is connected
    ''' at all, it returns True at once. When the stop command succeeds only by way of return code
    ''' -108, reported through IgnoreRetDone, CheckOnly mode returns True without touching any
    ''' state. ELS_Login uses this to probe a name before reusing it. In normal mode that same case
    ''' returns False but still clears the bookkeeping.
    ''' </summary>
    Private Function DisconnectRemoteUser(ByVal xcon As String, ByVal CheckOnly As Boolean) As Boolean
        Dim DumErr As Integer
        Dim Retc As Boolean
        Dim IgnoreRetDone As Boolean

        If Not RemoteUserConnected Then
            DisconnectRemoteUser = True : Exit Function
        End If
        Retc = SendWsqlExec("STOP USING DATABASE " + xcon, DumErr, -108, IgnoreRetDone, "")
        If Retc Then
            If IgnoreRetDone Then
                If CheckOnly Then
                    DisconnectRemoteUser = True : Exit Function
                Else
                    Retc = False
                End If
            End If
        End If
        ' The counter never goes below zero, and RemoteUserConnected stays True while other
        ' connections remain open. RemoteConnectionName is cleared even when the stopped
        ' connection was not the current one.
        If RemoteUserConnectCnt > 0 Then RemoteUserConnectCnt -= 1
        RemoteUserConnected = (RemoteUserConnectCnt > 0)
        RemoteConnectionName = ""

        Dim xcnt As Integer
        ' Clears every row carrying this name, so a name registered twice is wiped in one pass.
        For xcnt = 1 To MAX_CON
            If ConnectionInfo(xcnt, 0) = xcon Then
                ConnectionInfo(xcnt, 0) = ""
                ConnectionInfo(xcnt, 1) = ""
                ConnectionInfo(xcnt, 2) = ""
            End If
        Next xcnt
        DisconnectRemoteUser = Retc
    End Function

    ''' <summary>
    ''' Logs a remote user in under the connection name ConName and makes that connection current.
    ''' It refuses with 8 when running inside the els5 application itself, and also when the UI is
    ''' visible unless DO_DEBUGMODE is set. It refuses with 16 once MAX_CON connections are open.
    ''' Other results are 0 for success, 5 for database errors, 14 when the connect hit the
    ''' tolerated -103 code, and 18 for the listed login errors.
    ''' </summary>
    Public Function ELS_Login(ByVal uid As String, ByVal pwd As String, ByVal ConName As String) As Integer
        Dim IgnoreRetDone As Boolean
        If My.Application.Info.Title = "els5" Then
            ELS_Login = 8 : Exit Function
        End If
        If Not ELS_NoVisible AndAlso Not DO_DEBUGMODE Then
            ELS_Login = 8 : Exit Function
        End If
        If RemoteUserConnectCnt = MAX_CON Then
            ELS_Login = 16 : Exit Function
        End If
        IsRemoteApplication = True
        app_SilentMode(True) 'default
        ' Probe-closes any earlier connection with the same name first. Logging in twice under one
        ' name therefore replaces the old connection instead of occupying a second row.
        Call DisconnectRemoteUser(ConName, True)
        ' Before a new connection is opened, pending work on the current one is committed. A
        ' failed commit aborts with 5 and the new connection is not opened.
        If RemoteUserConnected Then
            If CommitPending Then
                If Not DATABASE.Commit Then
                    ELS_Login = 5 : Exit Function
                End If
            End If
        End If
        If Not ConnectAsRemoteUser(uid, pwd, ConName, -103, IgnoreRetDone) Then
            If IgnoreRetDone Then
                ELS_Login = 14 : Exit Function
            End If
            Select Case DATABASE.LastSqlError
                Case -100, -85, -83
                    'SQL ERROR: User name and/or password are not correct. (cod -100)
                    'SQL ERROR: User ID is unknown. (cod -85 / -83)  'fb
                    ELS_Login = 18  'login wasn't successful
                Case Else
                    ELS_Login = 5
            End Select
            Exit Function
        End If
        ' The upper-cased user id and the password become the current login for the rest of the
        ' program. ELS_SetConnection later swaps both per connection.
        bediener = UCase$(uid)
        kennwort = pwd

        ' In invisible mode the main form is loaded but stays hidden. Calls that rely on els5F,
        ' such as CheckStammTypNr with its type table, need it loaded after login.
        If ELS_NoVisible Then
            els5F.LoadForm()  'VISIBLE(FALSE)
        End If

        ELS_Login = 0
    End Function

    ''' <summary>
    ''' Applies the same host and visibility guards as ELS_Login. On a successful disconnect the
    ''' current user and password are cleared; otherwise 5 is returned and both are kept.
    ''' </summary>
    Public Function ELS_Logout(ByVal ConName As String) As Integer
        If My.Application.Info.Title = "els5" Then
            ELS_Logout = 8 : Exit Function
        End If
        If Not ELS_NoVisible AndAlso Not DO_DEBUGMODE Then
            ELS_Logout = 8 : Exit Function
        End If
        IsRemoteApplication = True
        If DisconnectRemoteUser(ConName, False) Then
            bediener = "" 'DEFAULTVALUES
            kennwort = ""
            ELS_Logout = 0
        Else
            ELS_Logout = 5
        End If
    End Function

    ''' <summary>
    ''' Hands back the name of the current remote connection. After the guards pass, the result
    ''' stays 0, and an empty name means no connection is current.
    ''' </summary>
    Public Function ELS_GetConnection(ByRef ConName As String) As Integer
        If My.Application.Info.Title = "els5" Then
            ELS_GetConnection = 8 : Exit Function
        End If
        If Not ELS_NoVisible AndAlso Not DO_DEBUGMODE Then
            ELS_GetConnection = 8 : Exit Function
        End If
        IsRemoteApplication = True
        ConName = RemoteConnectionName
    End Function

    ''' <summary>
    ''' Switches the active database connection to ConName after committing any pending work on the
    ''' current one. It then restores that connection's user and password from ConnectionInfo. If
    ''' the name is not in the table, bediener and kennwort stay unchanged while
    ''' RemoteConnectionName still switches.
    ''' </summary>
    Public Function ELS_SetConnection(ByVal ConName As String) As Integer
        Dim xcnt As Integer
        If My.Application.Info.Title = "els5" Then
            ELS_SetConnection = 8 : Exit Function
        End If
        If Not ELS_NoVisible AndAlso Not DO_DEBUGMODE Then
            ELS_SetConnection = 8 : Exit Function
        End If
        IsRemoteApplication = True
        If CommitPending Then
            If Not DATABASE.Commit Then
                ELS_SetConnection = 5 : Exit Function
            End If
        End If
        If Not DATABASE.SetConnection(ConName) Then
            ELS_SetConnection = 5 : Exit Function
        End If
        For xcnt = 1 To MAX_CON
            If ConnectionInfo(xcnt, 0) = ConName Then
                bediener = ConnectionInfo(xcnt, 1)
                kennwort = ConnectionInfo(xcnt, 2)
            End If
        Next
        RemoteConnectionName = ConName
        ELS_SetConnection = 0
    End Function

    ''' <summary>
    ''' Valid only while the login form is showing; otherwise it returns 9. It brings the login form
    ''' to the front and, when a user id is given, runs the login with uid and pwd. Any runtime
    ''' error in these steps jumps to L1 and returns 10.
    ''' </summary>
    Public Function Login_SetFocus(ByVal uid As String, ByVal pwd As String) As Integer
        If My.Application.Info.Title = "els5" Then
            Login_SetFocus = 8 : Exit Function
        End If
        If ConnectState() <> 1 Then
            Login_SetFocus = 9 : Exit Function 'app_login NICHT gestartet!
        End If
        On Error GoTo L1
        loginF.Focus()
        If uid <> "" Then
            IsRemoteApplication = True
            loginF.DoLogin(uid, pwd)
        End If
        Login_SetFocus = 0 : Exit Function
L0:
        Exit Function
' Error handler: sets 10 and resumes at L0, which leaves the function so that the pending error is
' cleared.
L1:
        Login_SetFocus = 10
        Resume L0
    End Function

    ''' <summary>
    ''' Meaningful only inside the els5 application. Anywhere else it returns 0 instead of a window
    ''' handle.
    ''' </summary>
    Public Function ELS_GetHWnd() As Integer
        If My.Application.Info.Title <> "els5" Then
            ELS_GetHWnd = 0 : Exit Function
        End If
        ELS_GetHWnd = els5F.Handle.ToInt32  'Hwnd
    End Function

    ''' <summary>
    ''' Minimizes the main form after the connection guard. On failure, the code from the connection
    ''' check is returned unchanged.
    ''' </summary>
    Public Function ELS_SetMinimized() As Integer
        Dim xErr As Integer
        If Not CheckConnect2(xErr) Then
            ELS_SetMinimized = xErr : Exit Function 'Return
        End If
        If Not CheckActiveForm(xErr) Then
            ELS_SetMinimized = xErr : Exit Function 'Return
        End If
        els5F.WindowState = FormWindowState.Minimized
        ELS_SetMinimized = 0
    End Function

    ''' <summary>
    ''' The result is 0 on success. IsMinimized is left unchanged when the connection check fails.
    ''' </summary>
    Public Function ELS_IsMinimized(ByRef IsMinimized As Boolean) As Integer
        Dim xErr As Integer
        If Not CheckConnect2(xErr) Then
            ELS_IsMinimized = xErr : Exit Function
        End If
        IsMinimized = els5F.WindowState = FormWindowState.Minimized
    End Function

    ''' <summary>
    ''' Runs only inside the els5 application and returns 8 elsewhere. It looks up the client whose
    ''' window handle matches, drops that client's object and zeroes its handle so the slot reads as
    ''' free. A result of 3 means no slot held that handle.
    ''' </summary>
    Public Function Dispose_ELS_Client(ByVal Hwnd As IntPtr) As Integer
        If My.Application.Info.Title <> "els5" Then
            Dispose_ELS_Client = 8 : Exit Function
        End If
        Dim xcnt As Integer
        For xcnt = 0 To UBound(clntHWnd)
            If Hwnd = clntHWnd(xcnt) Then
                clntApp(xcnt) = Nothing  '.free
                clntHWnd(xcnt) = New System.IntPtr(0)
                Dispose_ELS_Client = 0 : Exit Function
            End If
        Next
        Dispose_ELS_Client = 3 'Window handle was not found.
    End Function

    ''' <summary>
    ''' Shuts down the forms on behalf of a client. With the UI visible it first requires a working
    ''' connection and a minimized main form, and returns 6 (app_IsNotMinimized) otherwise.
    ''' Invisible mode skips these checks entirely.
    ''' </summary>
    Public Function ELS_Quit() As Integer
        Dim xErr As Integer
        Dim IsMinimized As Boolean
        If My.Application.Info.Title = "els5" Then
            ELS_Quit = 8 : Exit Function
        End If

        If Not ELS_NoVisible Then
            If Not CheckConnect2(xErr) Then
                ELS_Quit = xErr : Exit Function 'Return
            End If
            If Not CheckActiveForm(xErr) Then
                ELS_Quit = xErr : Exit Function 'Return
            End If

            ' ELS_IsMinimized repeats the connection check and returns that check's code, which is
            ' passed on here when it is non-zero.
            xErr = ELS_IsMinimized(IsMinimized)
            If xErr Then
                ELS_Quit = xErr : Exit Function 'Return
            End If

            If Not IsMinimized Then : ELS_Quit = 6 : Exit Function 'Return
            End If
        End If

        IsRemoteApplication = True

        ' The main form is unloaded before the login form, each only if it was loaded.
        If els5F_loaded Then
            els5F.Unload()
        End If
        If loginF_loaded Then
            loginF.Unload()
        End If

        ELS_Quit = 0
        ' Gives the unloads 200 ms of message processing before IsRemoteApplication is cleared.
        ' The result has already been set to 0 at this point.
        Call Pause(200)
        IsRemoteApplication = False
    End Function

    ''' <summary>
    ''' The user id comes back through uid and the error code as the result, because the function's
    ''' own return variable is passed in as xErr.
    ''' </summary>
    Public Function LoggedUser(ByRef uid As String) As Integer
        uid = LoggedUserI(LoggedUser)
    End Function

    ''' <summary>
    ''' Returns the current login user, which ELS_Login upper-cased, or an empty string when the
    ''' connection check fails.
    ''' </summary>
    Private Function LoggedUserI(ByRef xErr As Integer) As String
        If Not CheckConnect2(xErr) Then LoggedUserI = "" : Exit Function
        LoggedUserI = bediener
    End Function

    ''' <summary>
    ''' The count comes back through Count and the error code as the result. The same out-parameter
    ''' pattern is used by every counting and lookup wrapper below.
    ''' </summary>
    Public Function Stamm_Count(ByVal sTypNr As Byte, ByRef Count As Integer) As Integer
        Count = Stamm_CountI(sTypNr, Stamm_Count)
    End Function

    ''' <summary>
    ''' Counts the Stamm rows of one type after the connection, type and select-right checks. The
    ''' read passes MandantCheckOk True, so a mandant restriction ends as app_DatabaseError. Any
    ''' failure returns 0 with xErr set.
    ''' </summary>
    Private Function Stamm_CountI(ByVal sTypNr As Byte, ByRef xErr As Integer) As Integer
        Dim sTyp2 As String = ""
        Dim xStr As String = ""
        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckStammTypNr(sTypNr, sTyp2, xErr) Then Exit Function
        ' Rights areas for Stamm types are consecutive from ZGR_STAMMTYP_0, so type 3 is checked
        ' against ZGR_STAMMTYP_0 + 3.
        If Not AccessCheck(ZGR_STAMMTYP_0 + sTypNr, ACCESS_SELECT, xErr) Then Exit Function
        If app_Get_Field("quadalin.Stamms", "count(StammNr)", "where StammTyp = '" & sTyp2 & "'", "", True, xStr, xErr) Then
            Stamm_CountI = valI(xStr) : Exit Function
        End If
    End Function

    ''' <summary>
    ''' xNextStammData goes in as the field list, where empty means StammNr, and comes back as the
    ''' page of results. The error code is the result.
    ''' </summary>
    Public Function Get_NextStammData(ByVal sTypNr As Byte, ByVal StammNr As Integer, ByRef xNextStammData As String, ByVal Count As Integer) As Integer
        xNextStammData = Get_NextStammDataI(sTypNr, StammNr, xNextStammData, Get_NextStammData, Count)
    End Function

    ''' <summary>
    ''' Pages through one Stamm type in StammNr order. Pass the last StammNr seen, or 0 to start,
    ''' and get up to Count rows with a larger StammNr. The caller keeps paging while the result is
    ''' 17 (app_MoreDataAvailable), which still returns data, and stops when it is 0.
    ''' </summary>
    Private Function Get_NextStammDataI(ByVal sTypNr As Byte, ByVal StammNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim sTyp2 As String = ""
        If Not CheckConnect2(xErr) Then Get_NextStammDataI = "" : Exit Function
        If Not CheckStammTypNr(sTypNr, sTyp2, xErr) Then Get_NextStammDataI = "" : Exit Function
        If Not AccessCheck(ZGR_STAMMTYP_0 + sTypNr, ACCESS_SELECT, xErr) Then Get_NextStammDataI = "" : Exit Function

        If Trim(xfield) = "" Then xfield = "StammNr"
        Dim xwhere As String = "where StammTyp = '" & sTyp2 & "' and StammNr >" & StammNr
        Dim xorder As String = "order by StammNr"
        ' A Count below 1 is treated as 1. Under ODBC the field list gets a row limit one higher
        ' than Count: Count 50 gives "top 51 StammNr", or "first 51 StammNr" with FBSQL, so one
        ' row beyond the page can be seen.
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        ' More data is not an error here. xResult is returned while xErr still holds
        ' app_MoreDataAvailable, and that code becomes the public result.
        If Not app_Get_Field("quadalin.Stamms", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextStammDataI = "" : Exit Function
        End If
        Get_NextStammDataI = xResult
    End Function

    Public Function Get_StammNr_ByTrs(ByVal tTypNr As Byte, ByVal tSNrX As String, ByRef StammNr As Integer) As Integer
        StammNr = Get_StammNr_ByTrsI(tTypNr, tSNrX, Get_StammNr_ByTrs)
    End Function

    ''' <summary>
    ''' Finds the Stamm that owns a transponder. Check_Transponder validates and quotes type and
    ''' serial, so both go into the WHERE clause as literals, and no mandant check is made. Any
    ''' failure returns 0 with xErr set, including app_NotFound when no Stamm holds that
    ''' transponder.
    ''' </summary>
    Private Function Get_StammNr_ByTrsI(ByVal tTypNr As Byte, ByVal tSNrX As String, ByRef xErr As Integer) As Integer
        Dim xStr As String = ""
        Dim tTyp2 As String = ""
        If Not CheckConnect2(xErr) Then Exit Function
        If Not Check_Transponder(tTypNr, tTyp2, tSNrX, xErr) Then Exit Function
        If app_Get_Field("quadalin.Stamms", "StammNr", _
                         "where TransponderTyp = " + tTyp2 + _
                         " and TransponderSNr = " + tSNrX, "", False, xStr, xErr) Then
            Get_StammNr_ByTrsI = valI(xStr) : Exit Function
        End If
    End Function

    Public Function Get_StammtypDesc(ByVal sTypNr As Byte, ByRef StammtypDesc As String) As Integer
        StammtypDesc = Get_StammtypDescI(sTypNr, Get_StammtypDesc)
    End Function

    ''' <summary>
    ''' Reads the description straight from the main form's Stamm type table, without a connection
    ''' check. A type that is not available yields app_NotFound and an empty string.
    ''' </summary>
    Private Function Get_StammtypDescI(ByVal sTypNr As Byte, ByRef xErr As Integer) As String
        xErr = 0
        If Not els5F.mStamm_Typen(sTypNr).Available Then
            enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Get_StammtypDescI = "" : Exit Function
        End If
        Get_StammtypDescI = els5F.mStamm_Typen(sTypNr).Text
    End Function

    Public Function Get_StammFeldX(ByVal StammNr As Integer, ByVal xfield As String, ByRef FieldData As String) As Integer
        FieldData = Get_StammFeldXI(StammNr, xfield, Get_StammFeldX)
    End Function

    ''' <summary>
    ''' Reads one or more columns of a Stamm. With StammNr = -1, the caller may append its own where
    ''' clause to xfield, and select rights on all five Stamm types are required. Otherwise the
    ''' row's type is looked up and only that type's select right is checked. A missing row or an
    ''' empty value is reported as success with an empty string, not as app_NotFound.
    ''' </summary>
    Private Function Get_StammFeldXI(ByVal StammNr As Integer, ByVal xfield As String, ByRef xErr As Integer) As String
        Dim xResult As String = ""
        Dim xStr As String = ""
        Dim xwhere As String = ""

        If Not CheckConnect2(xErr) Then Get_StammFeldXI = "" : Exit Function
        If StammNr = -1 Then
            For t As Integer = 0 To 4
                If Not AccessCheck(ZGR_STAMMTYP_0 + t, ACCESS_SELECT, xErr) Then Get_StammFeldXI = "" : Exit Function
            Next
            ' The split point is the space before "where", found case-insensitively. For example,
            ' "Name where StammNr>5" gives xfield "Name" and xwhere "where StammNr>5".
            Dim i As Integer = InStr(xfield, " where ", CompareMethod.Text)
            If i = 0 Then
                xwhere = ""
            Else
                xwhere = Mid$(xfield, i + 1)
                xfield = Mid$(xfield, 1, i - 1)
            End If
        Else
            If Not Get_StammTyp(StammNr, xStr, xErr) Then Get_StammFeldXI = "" : Exit Function
            Dim StammType As Integer = valI(xStr)
            If Not AccessCheck(ZGR_STAMMTYP_0 + StammType, ACCESS_SELECT, xErr) Then Get_StammFeldXI = "" : Exit Function
            xwhere = "where StammNr=" + CStr(StammNr)
        End If

        If Not app_Get_Field("quadalin.Stamms", xfield, xwhere, "", False, xResult, xErr) Then  'nur werte aus string
            ' enumAppErr is copied from xErr so that the not-found test here and later callers see
            ' the same code.
            enumAppErr = xErr
            If enumAppErr = FunctionResult.app_NotFound Then xErr = FunctionResult.app_NoError : Get_StammFeldXI = "" : Exit Function
        End If
        Get_StammFeldXI = xResult
    End Function

    ''' <summary>
    ''' Returns 0 on success and otherwise the FunctionResult code of the step that failed. Every
    ''' Boolean-returning twin below is wrapped the same way.
    ''' </summary>
    Public Function Set_StammFeldX(ByVal StammNr As Integer, ByVal xfield As String, ByVal xset As String, _
                                   ByVal journal As String, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not Set_StammFeldXI(StammNr, xfield, xset, journal, ClientUid, DoCommit, xErr) Then Set_StammFeldX = xErr Else Set_StammFeldX = 0
    End Function

    ''' <summary>
    ''' Writes one column of a Stamm, with a journal text and the client user id. After the guards
    ''' and an update-right check for the row's type, the current value is read; an unchanged value
    ''' skips all writes and only commits if asked. Otherwise the field update, the change stamp
    ''' and, for the names listed below, a history record are written in that order without
    ''' committing. A single commit or rollback at the end then covers the whole group.
    ''' </summary>
    Private Function Set_StammFeldXI(ByVal StammNr As Integer, ByVal xfield As String, ByVal xset As String, _
                                     ByVal journal As String, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim StammType As Integer
        Dim Uid As String
        Dim xStr As String = ""
        Dim xStr2 As String
        Dim JobResult As Boolean

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not CheckFeldX(xfield, xErr) Then Exit Function
        If Not Get_StammTyp(StammNr, xStr, xErr) Then Exit Function
        StammType = valI(xStr)
        ' The parentheses make the bitwise And run before the comparison with 0, and Not then
        ' applies to the whole comparison, so this tests whether the update bit is set.
        If Not (ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + StammType) And ACCESS_UPDATE) > 0 Then
            enumAppErr = FunctionResult.app_NoPermission : xErr = enumAppErr : Exit Function
        End If

        xStr2 = ""
        If Not app_Get_Field("quadalin.Stamms", xfield, _
                             "where StammNr=" + CStr(StammNr), "", False, xStr2, xErr) Then
            ' A missing current value is not an error here. It only means the value will differ
            ' from xset, unless xset is empty too.
            If xErr <> FunctionResult.app_NotFound Then Exit Function
            xErr = 0
        End If

        ' Nothing needs writing. With DoCommit the open transaction is still committed, so
        ' uncommitted work the caller did earlier is flushed by this call.
        If xStr2 = xset Then
            If Not DoCommit OrElse app_CommitI(xErr) Then
                Set_StammFeldXI = True
            End If
            Exit Function
        End If

        Dim ErrFound As Boolean
        ' The client user id is cut to 20 characters and passed through CheckSql before it is
        ' written into change stamps and journals.
        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        'transaction
        IsRemoteApplication = True
        ' The final False on each shared routine keeps it from committing, so all writes of this
        ' call form one transaction.
        JobResult = Update_StammFeldX(StammNr, xfield, xset, journal, Uid, False)
        IsRemoteApplication = ELS_NoVisible
        If Not JobResult Then
            ErrFound = True
        Else
            IsRemoteApplication = True
            JobResult = Update_StammAenderung(StammNr, Uid, False)
            IsRemoteApplication = ELS_NoVisible
            If Not JobResult Then
                ErrFound = True
            Else
                Select Case LCase$(Trim$(xfield))
                    ' Only these columns trigger a history record. The comparison ignores case and
                    ' surrounding spaces.
                    Case "name", "vorname", "kartennr", "stammtyp"
                        IsRemoteApplication = True
                        JobResult = Write_StammHistory_X(StammNr, Uid, False)
                        IsRemoteApplication = ELS_NoVisible
                        If Not JobResult Then
                            ErrFound = True
                        End If
                End Select
            End If
        End If

        If ErrFound Then
            ' Any failed write returns 5 (app_DatabaseError). The rollback runs only when this
            ' call owns the transaction through DoCommit; otherwise the open work is left to the
            ' caller.
            xErr = 5 : If DoCommit Then Call app_Rollback()
        Else
            If Not DoCommit OrElse app_CommitI(xErr) Then
                Set_StammFeldXI = True
            End If
        End If
    End Function

    Public Function Get_NextStammDataFeldX(ByVal feldX As String, ByVal xsearch As String, _
                                           ByVal StammNr As Integer, ByRef xNextStammDataFeldX As String, ByVal Count As Integer) As Integer
        xNextStammDataFeldX = Get_NextStammDataFeldXI(feldX, xsearch, StammNr, xNextStammDataFeldX, Get_NextStammDataFeldX, Count)
    End Function

    ''' <summary>
    ''' Pages through Stamms whose column feldX matches xsearch, in StammNr order after the given
    ''' StammNr. A search text containing SQL wildcards uses LIKE; otherwise it uses equality. The
    ''' special feldX "STRING(TransponderTyp,TransponderSNr)" instead splits xsearch into a
    ''' two-character type and an eight-character serial and returns at most one row. For example,
    ''' "0112345678" gives TransponderTyp '01' and TransponderSNr '12345678'.
    ''' </summary>
    Private Function Get_NextStammDataFeldXI(ByVal feldX As String, ByVal xsearch As String, _
                                             ByRef StammNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String

        If Not CheckConnect2(xErr) Then Get_NextStammDataFeldXI = "" : Exit Function
        Dim RefineTransponderS As Boolean = StrEqual(feldX, "STRING(TransponderTyp,TransponderSNr)")
        If Trim(xfield) = "" Then xfield = "StammNr"
        If RefineTransponderS Then
            xwhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", _
                             DATABASE.CheckSql(Mid$(xsearch, 1, 2), True), DATABASE.CheckSql(Mid$(xsearch, 3, 8), True))
            xorder = ""
            Count = 1
        Else
            ' feldX is placed into SQL without quoting, so it has to pass CheckFeldX as a bare
            ' column name. The search text goes through CheckSql.
            If Not CheckFeldX(feldX, xErr) Then Get_NextStammDataFeldXI = "" : Exit Function
            If SQLWildCardInString(xsearch) Then
                xwhere = using2S("where # like #", feldX, SQLAppendWildCard(DATABASE.CheckSql(xsearch, True)))
            Else
                xwhere = using2S("where #='#'", feldX, DATABASE.CheckSql(xsearch, True))
            End If
            ' The StammNr cursor is appended after the search condition. Callers pass the last
            ' StammNr of the previous page.
            xwhere = xwhere & " and StammNr >" & StammNr
            xorder = "order by StammNr"
            If Count < 1 Then Count = 1
            If USE_ODBC Then
                If USE_FBSQL Then
                    xfield = "first " & Count + 1 & " " & xfield  'firebird
                Else
                    xfield = "top " & Count + 1 & " " & xfield
                End If
            End If
        End If
        If Not app_Get_Field("quadalin.Stamms", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextStammDataFeldXI = "" : Exit Function
        End If
        Get_NextStammDataFeldXI = xResult
    End Function

    Public Function StammDelete(ByVal StammNr As Integer, ByVal abfragen As Boolean) As Integer
        Dim xErr As Integer
        If Not StammDeleteI(StammNr, abfragen, xErr) Then StammDelete = xErr Else StammDelete = 0
    End Function

    ''' <summary>
    ''' Deletes a Stamm through Delete_Stamm after the delete-right check for its type. When the
    ''' main list shows Stamm items, the row's list index and its tree view key are captured first.
    ''' After a successful delete, both entries are removed from lv2 and lv1 so the views match the
    ''' database without a reload. A delete that returns False or reports the job as not done yields
    ''' app_OtherError.
    ''' </summary>
    Private Function StammDeleteI(ByVal StammNr As Integer, ByVal abfragen As Boolean, ByRef xErr As Integer) As Boolean
        Dim sTypStr As String = ""
        Dim StammType As Integer
        Dim TsnrStr As String = ""
        Dim slvKey As String
        Dim i As Integer = -1
        Dim StckResult As Boolean
        Dim JobDone As Boolean
        Dim Selected As Boolean
        Dim VwName As String = ""
        Dim xStr As String

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not Get_StammTyp(StammNr, sTypStr, xErr) Then Exit Function
        StammType = valI(sTypStr)
        If Not AccessCheck(ZGR_STAMMTYP_0 + StammType, ACCESS_DELETE, xErr) Then Exit Function
        If Not app_Get_Field("quadalin.Stamms", "TransponderTyp", _
                             "where StammNr=" & CStr(StammNr), "", False, TsnrStr, xErr) Then Exit Function

        If Len(TsnrStr) <> 2 Then
            enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
        End If

        ' The list key has the form S-<transponder type>-<StammNr>; for example, type "01" with
        ' StammNr 42 gives "S-01-42". Delete_Stamm takes the same key.
        slvKey = using2S("S-#-#", TsnrStr, CStr(StammNr))
        xStr = els5F.lv2.Tag
        If xStr = "Key_Stamms" Or xStr = "Key_SelStamms" Then
            If els5F.lv2.ItemExists(slvKey) Then
                i = els5F.lv2.ListItems.Item(slvKey).Index
                VwName = TVLV_FCT.tvlvStammKey(slvKey, Selected)
            End If
        End If
        IsRemoteApplication = True
        StckResult = Delete_Stamm(slvKey, abfragen, True, JobDone)
        IsRemoteApplication = ELS_NoVisible
        If StckResult And JobDone Then
            If i >= 0 Then
                ' Errors while removing list entries are ignored, so a view that is out of step
                ' with the database cannot turn a completed delete into a failure.
                On Error Resume Next
                els5F.lv2.ListItems.RemoveAt(i)
                If els5F.lv1.ItemExists(VwName) Then
                    i = els5F.lv1.ListItems.Item(VwName).Index
                    els5F.lv1.ListItems.RemoveAt(i)
                End If
            End If
        End If
        'RETURN
        If Not StckResult OrElse Not JobDone Then
            enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
        Else
            StammDeleteI = True
        End If
    End Function

    Public Function StammInsert(ByVal sTypNr As Byte, ByVal abfragen As Boolean, ByRef tTypNr As Byte, ByRef tSNrX As String, _
                                ByVal xName As String, ByVal Vorname As String, ByVal f1 As String, ByVal f2 As String, ByVal f3 As String, _
                                ByVal ClientUid As String, ByRef StammNr As Integer, ByVal DoCommit As Boolean, Optional ByVal tMode As Integer = -1) As Integer
        Dim xErr As Integer
        If Not StammInsertI(sTypNr, abfragen, tTypNr, tSNrX, xName, Vorname, f1, f2, f3, ClientUid, StammNr, DoCommit, xErr, tMode) Then StammInsert = xErr Else StammInsert = 0
    End Function

    ''' <summary>
    ''' Creates a Stamm in one of two ways. With abfragen, the main form is brought up, the tree
    ''' moves to the type's node and the interactive Insert_Stamm dialog runs; its results are read
    ''' from the global stamm record. Without abfragen, the transponder is validated and a duplicate
    ''' is reported as app_ItemAlreadyExists, with StammNr set to the existing Stamm. Otherwise
    ''' Insert_Stamm_Dummy writes the row directly.
    ''' </summary>
    Private Function StammInsertI(ByVal sTypNr As Byte, ByVal abfragen As Boolean, ByRef tTypNr As Byte, ByRef tSNrX As String, _
                                  ByVal xName As String, ByVal Vorname As String, ByVal f1 As String, ByVal f2 As String, ByVal f3 As String, _
                                  ByVal ClientUid As String, ByRef StammNr As Integer, ByVal DoCommit As Boolean, ByRef xErr As Integer, ByVal tMode As Integer) As Boolean
        Dim sTyp As String = ""
        Dim tTyp As String = ""
        Dim Uid As String
        Dim Fld As String
        Dim xStr As String = ""
        Dim xTsnr As String
        Dim TsnrVal As String = ""

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not CheckStammTypNr(sTypNr, sTyp, xErr) Then Exit Function

        If Not AccessCheck(ZGR_STAMMTYP_0 + sTypNr, ACCESS_INSERT, xErr) Then Exit Function

        Dim MinimizedForm As Boolean
        ' A minimized main form is restored for the dialog and minimized again afterwards, after a
        ' 200 ms pause.
        If abfragen Then
            MinimizedForm = (els5F.WindowState = FormWindowState.Minimized)
            If MinimizedForm Then els5F.WindowState = FormWindowState.Normal
            If Not ELS_NoVisible Then : SetForegroundWindow(els5F.Handle.ToInt32)
            End If

            IsRemoteApplication = True 'SENDING ERRORMESSAGES

            xUsedStammTypNr = sTypNr
            xUsedStammTyp = xFeld(sTypNr, 4)
            xStr = "tvlv-trspndr_" + str0(sTypNr, 2)
            ' When the type's node is missing, the parent node is selected and messages are
            ' processed before the type node itself is selected.
            If Not els5F.tv1.NodeExists(xStr) Then
                Call Select_RootItem("tvlv-trspndr")
                Call DoEvents(False)
            End If

            Call Select_RootItem("tvlv-trspndr_" + str0(sTypNr, 2))
            Call DoEvents(False)

            If Not ELS_NoVisible Then
                With els5F
                    If .lv1.Visible Then
                        Call xSetFocus(.lv1, False)
                    ElseIf .lv2.Visible Then
                        Call xSetFocus(.lv2, False)
                    End If
                End With
            End If

            ' Insert_Stamm returns False when the dialog did not create a Stamm. Only then are
            ' StammNr, tTypNr and tSNrX left as passed in.
            Dim StammInsert_abgebrochen As Boolean = Not Insert_Stamm(sTypNr)
            If Not StammInsert_abgebrochen Then
                StammNr = stamm.StammNr
                tTypNr = valHexStrB(stamm.TransponderTyp.Value)
                tSNrX = stamm.TransponderSNrX
            End If
            IsRemoteApplication = ELS_NoVisible
            If MinimizedForm Then
                Call Pause(200)
                els5F.WindowState = FormWindowState.Minimized
            End If
            If Not StammInsert_abgebrochen Then
                StammInsertI = True
            Else
                enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
            End If

        Else
            If Not Check_Transponder(tTypNr, tTyp, tSNrX, xErr) Then Exit Function
            Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)
            Fld = "StammNr"
            ' For transponder type FF, the StammNr passed in serves as the serial, zero-padded to
            ' eight digits. For example, StammNr 1234 gives '00001234'.
            If tTyp = AddHk("FF") Then
                xTsnr = AddHk(str0(StammNr, 8))
            Else
                xTsnr = AddHk(tSNrX)
            End If

            Dim xwhere As String = using2S("where TransponderTyp=# and TransponderSNr=#", tTyp, xTsnr)
            If Not app_Get_Field("quadalin.Stamms", Fld, _
                                 xwhere, "", False, TsnrVal, xErr) Then
                If enumAppErr <> FunctionResult.app_NotFound Then Exit Function
            End If

            ' A non-empty TsnrVal is the StammNr of an existing Stamm that already holds this
            ' transponder.
            If TsnrVal <> "" Then
                StammNr = valI(TsnrVal)
                enumAppErr = FunctionResult.app_ItemAlreadyExists : xErr = enumAppErr : Exit Function
            End If

            xErr = 0
            ' tMode values outside -1 to 1 and other than 255 fall back to -1.
            Select Case tMode
                Case -1 To 1, 255
                Case Else : tMode = -1
            End Select

            xStr = els5F.lv2.Tag
            ' When the list currently shows Stamm items, the root node is selected first, which
            ' takes the views off the Stamm list before the new row is written.
            If xStr = "Key_Stamms" Or xStr = "Key_SelStamms" Then
                Select_RootItem("tvlv-root")
                Call DoEvents(False)
            End If

            Dim InsertOk As Boolean
            IsRemoteApplication = True
            ' mandant.MandantNr ties the new Stamm to the current mandant. The final False leaves
            ' the commit to the DoCommit step below.
            InsertOk = Insert_Stamm_Dummy(tMode, sTyp, tTyp, xTsnr, xName, Vorname, f1, f2, f3, "", Uid, mandant.MandantNr, StammNr, False)
            IsRemoteApplication = ELS_NoVisible
            If Not InsertOk Then
                enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
            End If
            If DoCommit Then
                If Not app_CommitI(xErr) Then Exit Function
            End If

            ' Hands the serial back without the quotes that Check_Transponder or AddHk added.
            tSNrX = Replace(xTsnr, "'", "")
            StammInsertI = True
        End If
    End Function

    Public Function StammSelect(ByVal StammAnz As Integer, ByVal xStammNr As String, ByVal ShowForm As Boolean) As Integer
        Dim xErr As Integer
        If Not StammSelectI(StammAnz, xStammNr, ShowForm, xErr) Then StammSelect = xErr Else StammSelect = 0
    End Function

    ''' <summary>
    ''' Selects one or more Stamms in the main form's lists and, for a single Stamm with ShowForm
    ''' set, opens its edit form. Invisible mode allows only that single-Stamm edit case and refuses
    ''' even that in silent mode. The selected list item is focused and clicked. When several are
    ''' selected or ShowForm is off, the selection is cleared again after the click.
    ''' </summary>
    Private Function StammSelectI(ByVal StammAnz As Integer, ByVal xStammNr As String, ByVal ShowForm As Boolean, ByRef xErr As Integer) As Boolean

        If ELS_NoVisible Then
            If StammAnz <> 1 OrElse Not ShowForm OrElse DO_SILENTMODE Then
                enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
            End If
        End If

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function

        If els5F.WindowState = FormWindowState.Minimized Then
            els5F.WindowState = FormWindowState.Normal
        End If

        If Not ELS_NoVisible Then : SetForegroundWindow(els5F.Handle.ToInt32)
        End If

        IsRemoteApplication = True

        Dim Selected As Boolean
        With els5F
            ' xStammNr is passed on unchanged. In the single-Stamm case it has to hold one number,
            ' since valI reads it below.
            Selected = Get_Selected_Stamms_lv12(.lv1, .lv2, StammAnz, xStammNr)
            Call DoEvents(False)
            If Selected Then
                Dim SelItem As ListViewItem
                SelItem = .lv2.SelectedItem
                Selected = (SelItem IsNot Nothing)
                If Selected Then
                    Call xSetFocused(SelItem, True)
                    Call .lv2.DoClick(True)

                    If Not ELS_NoVisible Then
                        If .lv1.Visible Then
                            Call xSetFocus(.lv1, False)
                        ElseIf .lv2.Visible Then
                            Call xSetFocus(.lv2, False)
                        End If
                    End If

                    If StammAnz = 1 AndAlso ShowForm Then
                        Dim StammNr As Integer = valI(xStammNr)
                        Dim StammTyp As String = ""
                        ' If the type cannot be read, the edit form is skipped and failure is
                        ' reported through Selected.
                        If Not Get_StammTyp(StammNr, StammTyp, xErr) Then
                            Selected = False : GoTo L0
                        End If
                        Call Edit_Stamm(StammNr, StammTyp, False)
                    Else
                        Call .lv12_Unselect(False)
                    End If
                End If
            End If
L0:
        End With

        IsRemoteApplication = ELS_NoVisible

        If Not Selected Then
            enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
        End If
        StammSelectI = True
    End Function

    Public Function Get_NextZutrittData(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef xNextZutrittData As String, ByVal Count As Integer) As Integer
        xNextZutrittData = Get_NextZutrittDataI(StammNr, DeviceNr, xNextZutrittData, Get_NextZutrittData, Count)
    End Function

    ''' <summary>
    ''' Pages through the device access entries of one Stamm, in DeviceNr order after the given
    ''' DeviceNr, from the VDevice_Rechte view. The default columns DeviceNr and ZeitzonenNr come
    ''' back tab-separated. The select right on the Stamm's type is required.
    ''' </summary>
    Private Function Get_NextZutrittDataI(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String

        Dim sTyp As String = ""
        If Not CheckConnect2(xErr) Then Get_NextZutrittDataI = "" : Exit Function
        If Not Get_StammTyp(StammNr, sTyp, xErr) Then Get_NextZutrittDataI = "" : Exit Function
        Dim StammType As Integer = valI(sTyp)
        If Not AccessCheck(ZGR_STAMMTYP_0 + StammType, ACCESS_SELECT, xErr) Then Get_NextZutrittDataI = "" : Exit Function

        ' An empty field list defaults to DeviceNr and ZeitzonenNr, joined by a tab, so each row
        ' returns both values.
        If Trim(xfield) = "" Then xfield = "DeviceNr" + vbTab + "ZeitzonenNr"
        xwhere = "where StammNr=" + CStr(StammNr) + " and DeviceNr >" + CStr(DeviceNr)
        xorder = "order by DeviceNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field("quadalin.VDevice_Rechte", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextZutrittDataI = "" : Exit Function
        End If
        Get_NextZutrittDataI = xResult
    End Function

    Public Function Get_ZutrittZZoneNr(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef ZZoneNr As Byte) As Integer
        ZZoneNr = Get_ZutrittZZoneNrI(StammNr, DeviceNr, Get_ZutrittZZoneNr)
    End Function

    ''' <summary>
    ''' Returns the time zone number a Stamm has on a device. A missing entry is not an error: the
    ''' result is then 0 with xErr app_NoError. Set_ZutrittZZoneNrI relies on this to treat 0 as no
    ''' access.
    ''' </summary>
    Private Function Get_ZutrittZZoneNrI(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef xErr As Integer) As Byte
        Dim xStr As String = ""
        Dim sTyp As String = ""
        If Not CheckConnect2(xErr) Then Exit Function
        If Not Get_StammTyp(StammNr, sTyp, xErr) Then Exit Function

        Dim StammType As Integer = valI(sTyp)
        If Not AccessCheck(ZGR_STAMMTYP_0 + StammType, ACCESS_SELECT, xErr) Then Exit Function
        If Not app_Get_Field("quadalin.Device_Rechte", "ZeitzonenNr", _
                             "where StammNr=" + CStr(StammNr) + " and DeviceNr=" + CStr(DeviceNr), "", False, xStr, xErr) Then
            enumAppErr = xErr
            ' Only not-found maps to zone 0 with app_NoError. Any other read error returns 0 and
            ' keeps its code.
            If enumAppErr = FunctionResult.app_NotFound Then xErr = FunctionResult.app_NoError : Get_ZutrittZZoneNrI = 0 : Exit Function
            Exit Function
        End If
        Get_ZutrittZZoneNrI = valB(xStr)
    End Function

    Public Function Set_ZutrittZZoneNr(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZZoneNr As Byte, _
                                       ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not Set_ZutrittZZoneNrI(StammNr, DeviceNr, ZZoneNr, ClientUid, DoCommit, xErr) Then Set_ZutrittZZoneNr = xErr Else Set_ZutrittZZoneNr = 0
    End Function

    ''' <summary>
    ''' Sets or removes a Stamm's access to a device. ZZoneNr 0 deletes the entry; any other value
    ''' inserts it after a check on the device's transponder limit. A Stamm with transponder type FF
    ''' is refused, and an unchanged zone counts as success without any write. Otherwise success
    ''' needs Delete_Device_Rechte or Insert_Device_Rechte to report that they changed something; if
    ''' not, the result is app_NotAllowed.
    ''' </summary>
    Private Function Set_ZutrittZZoneNrI(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZZoneNr As Byte, _
                                         ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim StammType As Integer
        Dim xStr As String = ""
        Dim sTyp As String = ""
        Dim Uid As String
        Dim TsnrStr As String = ""

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not Get_StammTyp(StammNr, sTyp, xErr) Then Exit Function
        StammType = valI(sTyp)

        If app_Get_Field("quadalin.Stamms", "TransponderTyp", _
                              "where StammNr=" + CStr(StammNr), "", False, TsnrStr, xErr) Then

            ' Compared without quotes, because app_Get_Field returns the bare column value.
            If TsnrStr = "FF" Then enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
            If Not (ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + StammType) And ACCESS_UPDATE) > 0 Then
                enumAppErr = FunctionResult.app_NoPermission : xErr = enumAppErr : Exit Function
            End If

            ' The mandant number read from the device row is passed on as StammMandant to the
            ' rights routines.
            If app_Get_Field("quadalin.Devices", "MandantNr", _
                             "where DeviceNr=" + CStr(DeviceNr), "", False, xStr, xErr) Then
                Dim StammMandant As Integer = valI(xStr)

                Dim OldZ As Byte
                ' A missing entry reads as 0, so OldZ = 0 together with ZZoneNr = 0 means there is
                ' nothing to delete, and that counts as success.
                OldZ = Get_ZutrittZZoneNrI(StammNr, DeviceNr, xErr)
                Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

                Dim StammGueltig As Boolean
                Dim StammJobErr As Boolean
                Dim MaxTsnrOk As Boolean
                Dim JobResult As Boolean
                Dim DeviceRechteDeleted As Boolean
                Dim DeviceRechteInserted As Boolean
                Dim DoTransaction As Boolean

                ' Unchanged zone: marked as done without touching the database.
                If OldZ = ZZoneNr Then
                    DoTransaction = True
                Else
                    IsRemoteApplication = True
                    ' Check_Stamm_Gueltig supplies a validity flag, which is passed on to the
                    ' rights routines, and an error flag, which stops the change.
                    StammGueltig = Check_Stamm_Gueltig(StammNr, StammJobErr)
                    IsRemoteApplication = ELS_NoVisible
                    If Not StammJobErr Then
                        If ZZoneNr = 0 Then 'delete_device_rechte
                            IsRemoteApplication = True
                            JobResult = Delete_Device_Rechte(StammNr, DeviceNr, Uid, StammMandant, _
                                                             True, StammGueltig, True, DoCommit, DeviceRechteDeleted)
                            IsRemoteApplication = ELS_NoVisible
                            If Not JobResult Then
                                StammJobErr = True
                            End If
                        Else 'insert_device_rechte
                            IsRemoteApplication = True
                            ' A False result from Check_MaxTransponder is reported as
                            ' app_NotAllowed before anything is written.
                            JobResult = Check_MaxTransponder(DeviceNr, StammNr, MaxTsnrOk)
                            IsRemoteApplication = ELS_NoVisible
                            If Not JobResult Then
                                enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                            End If
                            IsRemoteApplication = True
                            ' Unlike in the Set_*FeldX methods, DoCommit goes straight into the
                            ' rights routine. DoTransaction is handed in as well and is read again
                            ' below.
                            JobResult = Insert_Device_Rechte(StammNr, DeviceNr, ZZoneNr, Uid, StammMandant, True, True, StammGueltig, DoCommit, DeviceRechteInserted, DoTransaction)
                            IsRemoteApplication = ELS_NoVisible
                            If Not JobResult Then
                                StammJobErr = True
                            End If
                        End If
                    End If
                End If

                If StammJobErr Then
                    enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
                Else
                    ' Success needs at least one of the three flags. A routine that returned True
                    ' without changing anything ends in app_NotAllowed.
                    If DeviceRechteInserted Or DeviceRechteDeleted Or DoTransaction Then
                        Set_ZutrittZZoneNrI = True
                    Else
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                    End If
                End If
            End If
        End If
    End Function

    Public Function Group_Count(ByRef Count As Integer) As Integer
        Count = Group_CountI(Group_Count)
    End Function

    ''' <summary>
    ''' Counts all groups, with no where clause and no rights check.
    ''' </summary>
    Private Function Group_CountI(ByRef xErr As Integer) As Integer
        Dim xStr As String = ""
        If Not CheckConnect2(xErr) Then Exit Function
        If app_Get_Field("quadalin.Gruppen", "count(GruppenNr)", "", "", True, xStr, xErr) Then
            Group_CountI = valI(xStr)
        End If
    End Function

    Public Function Get_NextGroupData(ByVal xGroupNr As Integer, ByRef xNextGroupData As String, ByVal Count As Integer) As Integer
        xNextGroupData = Get_NextGroupDataI(xGroupNr, xNextGroupData, Get_NextGroupData, Count)
    End Function

    ''' <summary>
    ''' Pages through groups in GruppenNr order after xGroupNr. It uses the same Count+1 row limit
    ''' and the same more-data handling as the Stamm paging.
    ''' </summary>
    Private Function Get_NextGroupDataI(ByVal xGroupNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String

        If Not CheckConnect2(xErr) Then Get_NextGroupDataI = "" : Exit Function
        If Trim(xfield) = "" Then xfield = "GruppenNr"
        xwhere = "where GruppenNr >" + CStr(xGroupNr)
        xorder = "order by GruppenNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field("quadalin.Gruppen", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextGroupDataI = "" : Exit Function
        End If
        Get_NextGroupDataI = xResult
    End Function

    Public Function Check_StammGruppenZuordnung(ByVal StammNr As Integer, ByVal xGroupNr As Integer) As Integer
        Dim xErr As Integer
        If Not Check_StammGruppenZuordnungI(StammNr, xGroupNr, xErr) Then Check_StammGruppenZuordnung = xErr Else Check_StammGruppenZuordnung = 0
    End Function

    ''' <summary>
    ''' Succeeds only when the Stamm is assigned to the group. A missing assignment is reported as
    ''' app_NotFound (3); any other read error keeps its own code.
    ''' </summary>
    Private Function Check_StammGruppenZuordnungI(ByVal StammNr As Integer, ByVal xGroupNr As Integer, ByRef xErr As Integer) As Boolean
        Dim xwhere As String
        Dim xStr As String = ""
        If Not CheckConnect2(xErr) Then Exit Function
        xwhere = "where StammNr=" + CStr(StammNr) + " and GruppenNr=" + CStr(xGroupNr)
        If Not app_Get_Field("quadalin.Gruppen_Zuordnung", "StammNr", xwhere, "", True, xStr, xErr) Then
            ' Any read error, including not found, ends here with its code.
            If xErr <> 0 Then Exit Function
        End If
        If xStr = "" Then enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Exit Function
        Check_StammGruppenZuordnungI = True
    End Function

    Public Function Get_Group_ByShortDesc(ByVal ShortDesc As String, ByRef xGroupNr As Integer) As Integer
        xGroupNr = Get_Group_ByShortDescI(ShortDesc, Get_Group_ByShortDesc)
    End Function

    ''' <summary>
    ''' Looks up a group by its GP_C4 column. The text is escaped with CheckSql and then quoted.
    ''' Returns 0 with xErr set when no group matches.
    ''' </summary>
    Private Function Get_Group_ByShortDescI(ByVal ShortDesc As String, ByRef xErr As Integer) As Integer
        Dim xStr As String = "" 'NVL
        Dim xShortDesc As String
        If Not CheckConnect2(xErr) Then Exit Function
        xShortDesc = AddHk(DATABASE.CheckSql(ShortDesc, True))
        If app_Get_Field("quadalin.Gruppen", "GruppenNr", _
                         "where GP_C4=" + xShortDesc, "", True, xStr, xErr) Then
            Get_Group_ByShortDescI = valI(xStr)
        End If
    End Function

    Public Function Get_NextGroupDeviceData(ByVal xGroupNr As Integer, ByVal DeviceNr As Integer, ByRef xNextGroupDeviceData As String, ByVal Count As Integer) As Integer
        xNextGroupDeviceData = Get_NextGroupDeviceDataI(xGroupNr, DeviceNr, xNextGroupDeviceData, Get_NextGroupDeviceData, Count)
    End Function

    ''' <summary>
    ''' Pages through the devices assigned to a group, in DeviceNr order after the given DeviceNr.
    ''' BEREICHGRUPPEN decides which of the two assignment views is read. Default columns are
    ''' DeviceNr and ZeitzonenNr.
    ''' </summary>
    Private Function Get_NextGroupDeviceDataI(ByVal xGroupNr As Integer, ByVal DeviceNr As Integer, ByRef xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xvdev As String
        Dim xwhere As String
        Dim xorder As String

        If Not CheckConnect2(xErr) Then Get_NextGroupDeviceDataI = "" : Exit Function
        If BEREICHGRUPPEN Then
            xvdev = "quadalin.VDevice_BE_GpZuordnung"
        Else
            xvdev = "quadalin.VDevice_GpZuordnung"
        End If
        If Trim(xfield) = "" Then xfield = "DeviceNr" + vbTab + "ZeitzonenNr"
        xwhere = "where GruppenNr=" + CStr(xGroupNr) + " and DeviceNr >" + CStr(DeviceNr)
        xorder = "order by DeviceNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field(xvdev, xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextGroupDeviceDataI = "" : Exit Function
        End If
        Get_NextGroupDeviceDataI = xResult
    End Function

    Public Function GruppenZuoInsert(ByVal StammNr As Integer, ByVal xGroupNr As Integer, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not GruppenZuoInsertI(StammNr, xGroupNr, ClientUid, DoCommit, xErr) Then GruppenZuoInsert = xErr Else GruppenZuoInsert = 0
    End Function

    ''' <summary>
    ''' Assigns a Stamm to a group. It first checks the update right of the Stamm's type and lets
    ''' Check_Gruppen_Rechte judge the assignment from the transponder type. A False result from
    ''' that check is a database error, and a True result with StammJobdone False means the
    ''' assignment is not allowed.
    ''' </summary>
    Private Function GruppenZuoInsertI(ByVal StammNr As Integer, ByVal xGroupNr As Integer, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim sTyp As String = ""
        Dim TsnrStr As String = ""
        Dim StammType As Integer
        Dim StammCheckOk As Boolean
        Dim StammJobdone As Boolean
        Dim Uid As String
        Dim JobResult As Boolean

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not Get_StammTyp(StammNr, sTyp, xErr) Then Exit Function
        StammType = valI(sTyp)

        If Not Get_TransponderTyp(StammNr, TsnrStr, xErr) Then Exit Function
        If Not (ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + StammType) And ACCESS_UPDATE) > 0 Then
            enumAppErr = FunctionResult.app_NoPermission : xErr = enumAppErr : Exit Function
        End If

        StammCheckOk = True
        If Not Check_Gruppen_Rechte(TsnrStr, StammNr, xGroupNr, StammJobdone, StammCheckOk) Then
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
        ElseIf Not StammJobdone Then
            enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
        End If

        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        IsRemoteApplication = True
        ' DoCommit goes straight to Insert_Gruppen_Zuordnung, which handles the commit for this
        ' call.
        JobResult = Insert_Gruppen_Zuordnung(StammNr, xGroupNr, Uid, DoCommit)
        IsRemoteApplication = ELS_NoVisible

        If Not JobResult Then
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
        End If

        GruppenZuoInsertI = True
    End Function

    Public Function Get_ZuoDeviceCount(ByRef Count As Integer) As Integer
        Count = Get_ZuoDeviceCountI(Get_ZuoDeviceCount)
    End Function

    ''' <summary>
    ''' Counts devices of the three type codes listed in sTypStr. Get_NextZuoDeviceDataI pages over
    ''' the same set, so both lists have to stay equal for the count to match the pages.
    ''' </summary>
    Private Function Get_ZuoDeviceCountI(ByRef xErr As Integer) As Integer
        Dim xStr As String = "" 'NVL
        Dim sTypStr As String
        If Not CheckConnect2(xErr) Then Exit Function
        sTypStr = "'0A','0B'," + AddHk("FF")
        If app_Get_Field("quadalin.Devices", "count(DeviceNr)", _
                         "where DeviceTyp in (" + sTypStr + ")", "", True, xStr, xErr) Then
            Get_ZuoDeviceCountI = valI(xStr)
        End If
    End Function

    Public Function Get_NextZuoDeviceData(ByVal DeviceNr As Integer, ByRef xNextZuoDeviceData As String, ByVal Count As Integer) As Integer
        xNextZuoDeviceData = Get_NextZuoDeviceDataI(DeviceNr, xNextZuoDeviceData, Get_NextZuoDeviceData, Count)
    End Function

    ''' <summary>
    ''' Uses the same type filter as Get_ZuoDeviceCountI. The default columns return DeviceTyp and
    ''' DeviceNr, tab-separated.
    ''' </summary>
    Private Function Get_NextZuoDeviceDataI(ByVal DeviceNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String
        Dim sTypStr As String

        If Not CheckConnect2(xErr) Then Get_NextZuoDeviceDataI = "" : Exit Function
        sTypStr = "'0A','0B'," + AddHk("FF")
        If Trim(xfield) = "" Then xfield = "DeviceTyp" + vbTab + "DeviceNr"
        xwhere = "where DeviceTyp in (" & sTypStr & ") and DeviceNr >" & DeviceNr
        xorder = "order by DeviceNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field("quadalin.Devices", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextZuoDeviceDataI = "" : Exit Function
        End If
        Get_NextZuoDeviceDataI = xResult
    End Function

    Public Function Get_PrgDeviceCount(ByRef Count As Integer) As Integer
        Count = Get_PrgDeviceCountI(Get_PrgDeviceCount)
    End Function

    ''' <summary>
    ''' Counts devices whose type is in this list. Get_NextPrgDeviceDataI repeats the list for
    ''' paging and has to match it.
    ''' </summary>
    Private Function Get_PrgDeviceCountI(ByRef xErr As Integer) As Integer
        Dim xStr As String = "" 'NVL
        Dim sTypStr As String
        If Not CheckConnect2(xErr) Then Exit Function
        sTypStr = "'04','05','06','07','08','09','0E','25','31','33','35','3B','3D','63'"
        If app_Get_Field("quadalin.Devices", "count(DeviceNr)", _
                         "where DeviceTyp in (" + sTypStr + ")", "", True, xStr, xErr) Then
            Get_PrgDeviceCountI = valI(xStr)
        End If
    End Function

    Public Function Get_NextPrgDeviceData(ByVal DeviceNr As Integer, ByRef xNextPrgDeviceData As String, ByVal Count As Integer) As Integer
        xNextPrgDeviceData = Get_NextPrgDeviceDataI(DeviceNr, xNextPrgDeviceData, Get_NextPrgDeviceData, Count)
    End Function

    ''' <summary>
    ''' Pages over the same device types as Get_PrgDeviceCountI, in DeviceNr order after the given
    ''' DeviceNr.
    ''' </summary>
    Private Function Get_NextPrgDeviceDataI(ByVal DeviceNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String
        Dim sTypStr As String

        If Not CheckConnect2(xErr) Then Get_NextPrgDeviceDataI = "" : Exit Function
        sTypStr = "'04','05','06','07','08','09','0E','25','31','33','35','3B','3D','63'"
        If Trim(xfield) = "" Then xfield = "DeviceTyp" + vbTab + "DeviceNr"
        xwhere = "where DeviceTyp in (" & sTypStr & ") and DeviceNr >" & DeviceNr
        xorder = "order by DeviceNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field("quadalin.Devices", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextPrgDeviceDataI = "" : Exit Function
        End If
        Get_NextPrgDeviceDataI = xResult
    End Function

    Public Function Device_Count(ByRef Count As Integer) As Integer
        Count = Device_CountI(Device_Count)
    End Function

    ''' <summary>
    ''' Counts devices whose type is in the long IN list. Get_NextDeviceDataI carries the same list,
    ''' and the two have to match for the count to agree with the paged rows.
    ''' </summary>
    Private Function Device_CountI(ByRef xErr As Integer) As Integer
        Dim xStr As String = ""
        Dim xfield As String
        Dim xwhere As String
        Dim xorder As String
        If Not CheckConnect2(xErr) Then Exit Function
        xfield = "count(DeviceNr)"
        xwhere = "where DeviceTyp in ('11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71')"
        xorder = ""
        If app_Get_Field("quadalin.Devices", xfield, xwhere, xorder, True, xStr, xErr) Then
            Device_CountI = valI(xStr)
        End If
    End Function

    Public Function Get_NextDeviceData(ByVal DeviceNr As Integer, ByRef xNextDeviceData As String, ByVal Count As Integer) As Integer
        xNextDeviceData = Get_NextDeviceDataI(DeviceNr, xNextDeviceData, Get_NextDeviceData, Count)
    End Function

    ''' <summary>
    ''' Pages over the same device types as Device_CountI. The default column is DeviceNr only.
    ''' </summary>
    Private Function Get_NextDeviceDataI(ByVal DeviceNr As Integer, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String

        If Not CheckConnect2(xErr) Then Get_NextDeviceDataI = "" : Exit Function
        If Trim(xfield) = "" Then xfield = "DeviceNr"
        xwhere = "where DeviceTyp in ('11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71') and DeviceNr >" + CStr(DeviceNr)
        xorder = "order by DeviceNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field("quadalin.Devices", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextDeviceDataI = "" : Exit Function
        End If
        Get_NextDeviceDataI = xResult
    End Function

    Public Function Get_DeviceName(ByVal DeviceNr As Integer, ByRef DeviceName As String) As Integer
        DeviceName = Get_DeviceNameI(DeviceNr, Get_DeviceName)
    End Function

    ''' <summary>
    ''' Returns the Beschreibung column of a device. A missing device gives an empty string with
    ''' app_NotFound.
    ''' </summary>
    Private Function Get_DeviceNameI(ByVal DeviceNr As Integer, ByRef xErr As Integer) As String
        Dim xStr As String = "" 'NVL
        If Not CheckConnect2(xErr) Then Get_DeviceNameI = "" : Exit Function
        If Not app_Get_Field("quadalin.Devices", "Beschreibung", _
                             "where DeviceNr=" + CStr(DeviceNr), "", False, xStr, xErr) Then
            Get_DeviceNameI = "" : Exit Function
        End If
        Get_DeviceNameI = xStr
    End Function

    Public Function Get_DeviceFeldX(ByVal DeviceNr As Integer, ByVal xfield As String, ByRef DeviceFeldX As String) As Integer
        DeviceFeldX = Get_DeviceFeldXI(DeviceNr, xfield, Get_DeviceFeldX)
    End Function

    ''' <summary>
    ''' Device counterpart of Get_StammFeldXI. DeviceNr -1 allows a where clause appended to xfield;
    ''' any other number must exist with a two-character type. The device select right is needed in
    ''' both cases, and an empty value is returned as an empty string with app_NoError.
    ''' </summary>
    Private Function Get_DeviceFeldXI(ByVal DeviceNr As Integer, ByVal xfield As String, ByRef xErr As Integer) As String
        Dim xStr As String = "" 'NVL
        Dim DeviceFeldX As String = "" 'NVL
        Dim xwhere As String = ""
        If Not CheckConnect2(xErr) Then Get_DeviceFeldXI = "" : Exit Function
        If DeviceNr = -1 Then
            If Not AccessCheck(ZGR_GERAETE, ACCESS_SELECT, xErr) Then Get_DeviceFeldXI = "" : Exit Function
            Dim i As Integer
            i = InStr(xfield, " where ", CompareMethod.Text)
            ' Both assignments after Else belong to the else part of the single-line If. For
            ' example, "Beschreibung where LineNr=2" gives xfield "Beschreibung" and xwhere "where
            ' LineNr=2".
            If i = 0 Then xwhere = "" Else xwhere = Mid$(xfield, i + 1) : xfield = Mid$(xfield, 1, i - 1)
        Else
            If Not app_Get_Field("quadalin.Devices", "DeviceTyp", "where DeviceNr=" + CStr(DeviceNr), "", False, xStr, xErr) Then Get_DeviceFeldXI = "" : Exit Function
            If Len(xStr) <> 2 Then
                enumAppErr = FunctionResult.app_NotFound : xErr = enumAppErr : Get_DeviceFeldXI = "" : Exit Function
            End If
            If Not AccessCheck(ZGR_GERAETE, ACCESS_SELECT, xErr) Then Get_DeviceFeldXI = "" : Exit Function
            xwhere = "where DeviceNr=" + CStr(DeviceNr)
        End If
        If Not app_Get_Field("quadalin.Devices", xfield, xwhere, "", False, DeviceFeldX, xErr) Then  'nur werte aus string
            enumAppErr = xErr
            If enumAppErr = FunctionResult.app_NotFound Then xErr = FunctionResult.app_NoError : Get_DeviceFeldXI = "" : Exit Function
        End If
        Get_DeviceFeldXI = DeviceFeldX
    End Function

    Public Function Set_DeviceFeldX(ByVal DeviceNr As Integer, ByVal xfield As String, ByVal xset As String, _
                                    ByVal journal As String, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not Set_DeviceFeldXI(DeviceNr, xfield, xset, journal, ClientUid, DoCommit, xErr) Then Set_DeviceFeldX = xErr Else Set_DeviceFeldX = 0
    End Function

    ''' <summary>
    ''' Writes one device column, with extra rules for a few columns. A new TCP_HostAdresse must not
    ''' already be used by another device, and changes to LineNr and Status are checked against each
    ''' other and against ELSLINE_ONLINE2 before anything is written. The write updates the field,
    ''' the change stamp and, for some columns, a history record, and then sends online commands for
    ''' line and status changes. With DoCommit, all of it commits or rolls back together.
    ''' </summary>
    Private Function Set_DeviceFeldXI(ByVal DeviceNr As Integer, ByVal xfield As String, ByVal xset As String, _
                                      ByVal journal As String, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim Uid As String
        Dim xStr As String = ""

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_UPDATE, xErr) Then Exit Function
        If Not CheckFeldX(xfield, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function

        Dim TestResult As Boolean
        Dim ErrFound As Boolean
        Dim DoubleDeviceNr As Integer
        Dim DoubleLineNr As Integer
        If StrEqual(xfield, "TCP_HostAdresse") AndAlso xset <> "" Then
            IsRemoteApplication = True
            ' CheckForDoubleIPAddress returning True makes TestResult False, which leads to
            ' app_NotAllowed. ErrFound reports a query failure and is tested first. Both paths set
            ' xErr only, not enumAppErr.
            TestResult = Not CheckForDoubleIPAddress(xset, CStr(DeviceNr), DoubleDeviceNr, DoubleLineNr, ErrFound)
            IsRemoteApplication = ELS_NoVisible
            If ErrFound Then
                xErr = FunctionResult.app_DatabaseError : Exit Function
            End If
            If Not TestResult Then
                xErr = FunctionResult.app_NotAllowed : Exit Function
            End If
        End If

        Dim NodeLine As Boolean = StrEqual(xfield, "LineNr")
        Dim NodeOnline As Boolean = StrEqual(xfield, "Status")
        Dim OldVal As String, OldLine As Integer, NewLine As Integer
        Dim OldOnline As String
        Dim OldLineStr As String

        OldVal = "" 'NVL
        If Not app_Get_Field("quadalin.Devices", xfield, _
                             "where DeviceNr=" + CStr(DeviceNr), "", False, OldVal, xErr) Then
            If xErr <> FunctionResult.app_NotFound Then
                Exit Function
            End If
            xErr = 0
        End If

        ' Unchanged value: nothing is written. Setting Status to 1 again under ELSLINE_ONLINE2
        ' still sends an RD command for the device, and Set_DeviceIpParameterI relies on this to
        ' re-send an online status. With DoCommit the open transaction is committed as usual.
        If OldVal = xset Then
            If NodeOnline AndAlso xset = "1" AndAlso ELSLINE_ONLINE2 Then
                IsRemoteApplication = True
                TestResult = Send_OnlineCmd("RD", DeviceNr, 0, "null", False, 0, False)
                IsRemoteApplication = ELS_NoVisible
                If Not TestResult Then
                    enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
                End If
            End If
            If Not DoCommit OrElse app_CommitI(xErr) Then
                Set_DeviceFeldXI = True
            End If
            Exit Function
        End If

        If NodeLine Then
            OldLine = valI(OldVal)
            NewLine = valI(xset)
            Select Case NewLine
                Case 0
                    If Not ELSLINE_ONLINE2 Then
                        GoTo ReStart1
                    End If
                    OldOnline = "" 'NVL
                    If Not app_Get_Field("quadalin.Devices", "Status", _
                         "where DeviceNr=" + CStr(DeviceNr), "", False, OldOnline, xErr) Then
                        Exit Function
                    End If
                    If OldOnline = "0" Then
                        GoTo ReStart1
                    End If
                    enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
                    Exit Function
                Case 1 To LineArray(xLineCount)
                    If ELSLINE_ONLINE2 Then
                        If OldLine <> 0 OrElse Device_IsOnline2Device(xStr, DeviceNr, True) Then
                            GoTo ReStart1
                        End If
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
                        Exit Function
                    Else
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
                        Exit Function
                    End If
                Case Else
                    enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr
                    Exit Function
            End Select
        End If
ReStart1:
        ' Status rules. "0" is always accepted. "1" is refused for type FF and accepted outright
        ' without ELSLINE_ONLINE2. With ELSLINE_ONLINE2, an online2 device needs a LineNr other
        ' than 0, while other devices are refused for the five listed types. Any value other than
        ' "0" or "1" is app_IllegalValue.
        If NodeOnline Then
            Select Case xset
                Case "0"
                Case "1"
                    If xStr = "FF" Then
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                    End If
                    If Not ELSLINE_ONLINE2 Then
                        GoTo ReStart2
                    End If
                    If Device_IsOnline2Device(xStr, DeviceNr, True) Then
                        OldLineStr = ""  'NVL
                        If Not app_Get_Field("quadalin.Devices", "LineNr", _
                                            "where DeviceNr=" + CStr(DeviceNr), "", False, OldLineStr, xErr) Then
                            Exit Function
                        End If
                        If OldLineStr <> "0" Then
                            GoTo ReStart2
                        End If
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                    Else
                        Select Case xStr
                            Case "21", "40", "41", "49", "4D"
                                'EL+ not allowed for asd+, notmanager
                                enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                            Case Else
                                GoTo ReStart2
                        End Select
                    End If
                Case Else
                    enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
            End Select
        End If
ReStart2:   'for online2 without lineno

        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        'transaction
        IsRemoteApplication = True
        ' xStr still holds the device type from Get_DeviceTyp, and both the field update and the
        ' change stamp take it.
        TestResult = Update_DeviceFeldX(xStr, DeviceNr, xfield, xset, journal, Uid, False)
        IsRemoteApplication = ELS_NoVisible
        If Not TestResult Then
            ErrFound = True
        Else
            IsRemoteApplication = True
            TestResult = Update_DeviceAenderung(xStr, CStr(DeviceNr), "", Uid, -1, False)
            IsRemoteApplication = ELS_NoVisible
            If Not TestResult Then
                ErrFound = True
            Else
                ' Only Beschreibung and LeserNr changes write a history record. A failure there
                ' jumps past the online commands straight to the rollback.
                Select Case LCase$(Trim$(xfield))
                    Case "beschreibung", "lesernr"
                        IsRemoteApplication = True
                        TestResult = Write_DeviceHistory_X(DeviceNr, Uid, False)
                        IsRemoteApplication = ELS_NoVisible
                        If Not TestResult Then
                            ErrFound = True : GoTo L0  'continue_error
                        End If
                End Select
                ' After a line change, the old line and the new line are each addressed with RD,
                ' passing the line number negated, and then the device itself gets R3. A zero line
                ' is skipped, and the first failure stops the sequence.
                If NodeLine AndAlso ELSLINE_ONLINE2 Then
                    IsRemoteApplication = True
                    TestResult = True
                    If OldLine > 0 Then TestResult = Send_OnlineCmd("RD", -OldLine, 0, "null", False, 0, False)
                    If TestResult AndAlso NewLine > 0 Then
                        TestResult = Send_OnlineCmd("RD", -NewLine, 0, "null", False, 0, False)
                        If TestResult Then TestResult = Send_OnlineCmd("R3", DeviceNr, 0, "null", False, 0, False)
                    End If
                    IsRemoteApplication = ELS_NoVisible
                    If Not TestResult Then
                        ErrFound = True : GoTo L0 'continue_error
                    End If
                End If
                ' A Status change under ELSLINE_ONLINE2 sends RD for the device.
                If NodeOnline AndAlso ELSLINE_ONLINE2 Then
                    IsRemoteApplication = True
                    TestResult = Send_OnlineCmd("RD", DeviceNr, 0, "null", False, 0, False)
                    IsRemoteApplication = ELS_NoVisible
                    If Not TestResult Then ErrFound = True
                End If
            End If
        End If

L0:
        If ErrFound Then
            ' 5 is the value of app_DatabaseError. The rollback runs only when this call owns the
            ' transaction through DoCommit.
            xErr = 5 : If DoCommit Then Call app_Rollback()
        Else
            If Not DoCommit OrElse app_CommitI(xErr) Then
                Set_DeviceFeldXI = True
            End If
        End If
    End Function

    ''' <summary>
    ''' OtherErrorCode is not used by the read. The other out-parameters are filled only on success.
    ''' </summary>
    Public Function Get_DeviceIpParameter(ByVal DeviceNr As Integer, ByRef IpAddress As String, ByRef SubnetMask As String, _
                                          ByRef Gateway As String, ByRef LabelNrStr As String, ByRef LineNr As Integer, ByRef OnlineStatus As Integer) As Integer
        Dim xErr As Integer
        If Not Get_DeviceIpParameterI(DeviceNr, IpAddress, SubnetMask, Gateway, LabelNrStr, LineNr, OnlineStatus, xErr) Then Get_DeviceIpParameter = xErr Else Get_DeviceIpParameter = 0
    End Function

    ''' <summary>
    ''' Reads a device's IP settings with one query of seven tab-joined columns and converts them.
    ''' Subnet and gateway are stored as integers and turned back into dotted addresses by IP_FCT,
    ''' while LineNr and Status are parsed as numbers. The label number is built from DX_I3 and the
    ''' first two characters of DX_C3. A reply that does not split into exactly seven parts is
    ''' treated as a database error.
    ''' </summary>
    Private Function Get_DeviceIpParameterI(ByVal DeviceNr As Integer, ByRef IpAddress As String, ByRef SubnetMask As String, _
                                            ByRef Gateway As String, ByRef LabelNrStr As String, ByRef LineNr As Integer, _
                                            ByRef OnlineStatus As Integer, ByRef xErr As Integer) As Boolean
        Dim xStr As String = ""
        Dim xwhere As String
        Dim DeviceIpParameter As String
        Dim Para() As String
        Dim LblNr As Integer
        Dim Isssl As String
        Dim Ausl As String

        If Not CheckConnect2(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_SELECT, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function
        xwhere = DATABASE.WhereDeviceNr(DeviceNr)
        DeviceIpParameter = "TCP_HostAdresse" + vbTab + _
                            "LineNr" + vbTab + _
                            "DX_I1" + vbTab + "DX_I2" + vbTab + _
                            "DX_I3" + vbTab + "DX_C3" + vbTab + _
                            "Status"
        ' The column list and the returned values share the variable DeviceIpParameter; the reply
        ' replaces the list.
        If app_Get_Field("quadalin.Devices", _
                         DeviceIpParameter, xwhere, "", False, DeviceIpParameter, xErr) Then
            Para = Split(DeviceIpParameter, vbTab)
            If UBound(Para) <> 6 Then  'tagparameterfehler beim splitten!
                xErr = FunctionResult.app_DatabaseError : Exit Function
            End If

            If IPF Is Nothing Then IPF = New IP_FCT
            IpAddress = Para(0)
            LineNr = valI(Para(1))
            SubnetMask = IPF.LongToIP(valI(Para(2)))
            Gateway = IPF.LongToIP(valI(Para(3)))
            LblNr = valI(Para(4))
            Isssl = Trim$(Para(5))
            OnlineStatus = valI(Para(6))

            ' A DX_I3 of 0 yields eleven zeros when the trimmed DX_C3 is exactly 46 characters
            ' long, and an empty label otherwise.
            If LblNr = 0 Then
                If Len(Isssl) = 46 Then 'ASD, NM
                    LabelNrStr = StringS("0", 11)
                Else
                    LabelNrStr = ""
                End If
            Else
                ' Otherwise the label is four hex characters, a two-digit prefix and five decimal
                ' digits. For example, a value whose eight hex digits are 12000041 becomes "12??",
                ' with the 00 in positions 3 to 4 shown as ??. The prefix is "01", or "05" when
                ' DX_C3 starts with C1. The last four hex digits 0041 equal 65, written as
                ' "00065", giving "12??0100065".
                Dim xmsg As String
                Dim Prefix As String
                xmsg = hex0(LblNr, 8)
                If Mid$(xmsg, 3, 2) = "00" Then
                    Mid$(xmsg, 3, 2) = "??"
                End If
                Ausl = Mid$(Isssl, 1, 2)
                If Ausl = "C1" Then Prefix = "05" Else Prefix = "01"
                LabelNrStr = Mid$(xmsg, 1, 4) & Prefix & _
                             str0(valHexStrI(Mid$(xmsg, 5, 4)), 5)
            End If
            Get_DeviceIpParameterI = True
        End If
    End Function

    ''' <summary>
    ''' OtherErrorCode is passed through ByRef, so the caller gets the detail code alongside the
    ''' main result.
    ''' </summary>
    Public Function Set_DeviceIpParameter(ByVal DeviceNr As Integer, ByVal IpAddress As String, _
                                           ByVal SubnetMask As String, ByVal Gateway As String, _
                                           ByVal LineNr As Integer, ByVal OnlineStatus As Integer, _
                                           ByVal ClientUid As String, ByRef OtherErrorCode As Integer) As Integer
        Dim xErr As Integer
        If Not Set_DeviceIpParameterI(DeviceNr, IpAddress, SubnetMask, Gateway, LineNr, OnlineStatus, ClientUid, OtherErrorCode, xErr) Then Set_DeviceIpParameter = xErr Else Set_DeviceIpParameter = 0
    End Function

    ''' <summary>
    ''' Applies a full set of IP parameters to an online2 device, or returns OtherErrorCode 101 for
    ''' any other device. Only the columns that differ are written, each through Set_DeviceFeldXI so
    ''' that its rules and journal apply. An empty xip means no network address: port and NetManager
    ''' parameter become 0, line and status are cleared for IP devices, and stored keys and DX_I3
    ''' are nulled. Detail codes 101, 103, 104, 105, 109 and 110 come back in OtherErrorCode, with
    ''' xErr set to app_OtherError.
    ''' </summary>
    Private Function Set_DeviceIpParameterI(ByVal DeviceNr As Integer, ByVal xip As String, _
                                            ByVal xmask As String, ByVal xgate As String, ByVal xLineNr As Integer, _
                                            ByVal xOnlineStatus As Integer, ByVal ClientUid As String, ByRef OtherErrorCode As Integer, ByRef xErr As Integer) As Boolean

        Dim xTrsType As Boolean
        Dim xNotPresent As Boolean
        Dim OldPort As Integer
        Dim NewPort As Integer
        Dim OldNetManagerPara As Integer
        Dim NewNetManagerPara As Integer
        Dim OldLine As Integer
        Dim OldStatus As Integer
        Dim OldI3 As Integer
        Dim ParaAdr() As String
        Dim rAdr As String
        Dim rMask As String
        Dim rGate As String
        Dim rProtKey As String
        Dim rNetMngKey As String
        Dim ipEQ As Boolean
        Dim prtEQ As Boolean
        Dim nmpEQ As Boolean
        Dim msEQ As Boolean
        Dim gtEQ As Boolean
        Dim lnEQ As Boolean
        Dim stEQ As Boolean
        Dim xwhere As String
        Dim j As String
        Dim TxtHost As String = ""
        Dim TxtMask As String = ""
        Dim TxtGate As String = ""
        Dim TxtI3 As String = ""
        Dim TxtPort As String = ""
        Dim TxtLine As String = ""
        Dim TxtStatus As String = ""
        Dim TxtNmPara As String = ""
        Dim xfield As String
        Dim NewVal As String
        Dim OldVal As String
        Dim Uid As String
        Dim xStr As String = ""

        OtherErrorCode = 0
        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_UPDATE, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function

        If Not Device_IsOnline2Device(xStr, DeviceNr, False) Then
            OtherErrorCode = 101 : xErr = FunctionResult.app_OtherError : Exit Function
        End If

        ' The NetManager parameter is 2 by default and 4 for the four listed device types. Those
        ' types also have their Protector key cleared when the address is removed.
        NewNetManagerPara = 2
        Select Case xStr 'xDeviceTyp -> 1 oder 3 Parameter
            Case "22", "47", "4B", "4F"
                xTrsType = True : NewNetManagerPara = 4
        End Select

        If IPF Is Nothing Then IPF = New IP_FCT
        xNotPresent = (xip = "")
        ' Port 10002 is written whenever an address is given. Without an address, port and
        ' NetManager parameter become 0.
        NewPort = 10002

        If xNotPresent Then
            NewNetManagerPara = 0 : NewPort = 0
            If Not IPF.IsIpAddr(xmask) Then xmask = "255.255.255.0"
            If Not IPF.IsIpAddr(xgate) Then xgate = "0.0.0.0"
            If Device_IsOnline2IpDevice(xStr, DeviceNr) Then
                xLineNr = 0 : xOnlineStatus = 0
            End If
        ElseIf Not IPF.IsIpAddr(xip) Then
            If IPF.IsInvalidHostname(xip) Then
                OtherErrorCode = 103 : xErr = FunctionResult.app_OtherError : Exit Function
            End If
        End If
        If Not IPF.IsIpAddr(xmask) Then
            OtherErrorCode = 104 : xErr = FunctionResult.app_OtherError : Exit Function
        ElseIf Not IPF.IsIpAddr(xgate) Then
            OtherErrorCode = 105 : xErr = FunctionResult.app_OtherError : Exit Function
        End If

        ' The line must lie between 0 and LineArray(xLineCount), otherwise 109; the status must be
        ' 0 or 1, otherwise 110.
        Select Case xLineNr
            Case Is < 0, Is > LineArray(xLineCount)
                OtherErrorCode = 109 : xErr = FunctionResult.app_OtherError : Exit Function
        End Select

        Select Case xOnlineStatus
            Case 0 To 1
            Case Else
                OtherErrorCode = 110 : xErr = FunctionResult.app_OtherError : Exit Function
        End Select

        xwhere = DATABASE.WhereDeviceNr(DeviceNr)
        j = "TCP_HostAdresse" + vbTab + _
            "TCP_HostPort" + vbTab + _
            "LineNr" + vbTab + _
            "DX_S0" + vbTab + _
            "DX_I1" + vbTab + "DX_I2" + vbTab + _
            "DX_I3" + vbTab + "DX_C1" + vbTab + _
            "DX_C3" + vbTab + _
            "Status"
        ' As in Get_DeviceIpParameterI, j holds the column names going in and the tab-joined
        ' values coming out. Ten parts are required.
        If Not app_Get_Field("quadalin.Devices", _
                             j, xwhere, "", False, j, xErr) Then
            Exit Function
        End If
        ParaAdr = Split(j, vbTab)
        If UBound(ParaAdr) <> 9 Then
            'tagparameterfehler beim splitten!
            xErr = FunctionResult.app_DatabaseError : Exit Function
        End If

        rAdr = ParaAdr(0)
        OldPort = valI(ParaAdr(1))
        OldLine = valI(ParaAdr(2))
        OldNetManagerPara = valI(ParaAdr(3))
        rMask = IPF.LongToIP(valI(ParaAdr(4)))
        rGate = IPF.LongToIP(valI(ParaAdr(5)))
        OldI3 = valI(ParaAdr(6))
        rProtKey = Trim$(ParaAdr(7))
        rNetMngKey = Trim$(ParaAdr(8))
        OldStatus = valI(ParaAdr(9))

        ipEQ = (xip = rAdr) : prtEQ = (NewPort = OldPort)
        nmpEQ = (NewNetManagerPara = OldNetManagerPara)
        msEQ = (xmask = rMask) : gtEQ = (xgate = rGate)
        lnEQ = (xLineNr = OldLine) : stEQ = (xOnlineStatus = OldStatus)

        ' When nothing differs, status 0 ends here with success. Status 1 instead forces a Status
        ' write, which Set_DeviceFeldXI turns into an RD command for the device under
        ' ELSLINE_ONLINE2.
        If ipEQ AndAlso prtEQ AndAlso nmpEQ AndAlso msEQ AndAlso gtEQ AndAlso lnEQ AndAlso stEQ Then
            If xOnlineStatus = 0 Then Set_DeviceIpParameterI = True : Exit Function
            stEQ = False
        End If
        ' Translate1IP and Translate2IP fill the label texts used to build the journal entries
        ' below.
        Call Translate1IP(TxtHost, TxtMask, TxtGate, TxtI3)
        Call Translate2IP(TxtPort, TxtLine, TxtStatus, TxtNmPara)

        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        ' A switch to status 0 is written and committed first (DoCommit True), before any other
        ' column changes.
        If Not stEQ AndAlso xOnlineStatus = 0 Then
            xfield = "Status"
            NewVal = CStr(xOnlineStatus)
            OldVal = TxtStatus & "=" & CStr(xOnlineStatus)
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, True, xErr) Then
                Exit Function
            End If
            stEQ = True
        End If
        ' The remaining writes run uncommitted, and any failure rolls all of them back and returns
        ' the inner code. The address case additionally maps app_NotAllowed, which a duplicate
        ' address produces, to OtherErrorCode 103.
        If Not ipEQ Then
            xfield = "TCP_HostAdresse"
            NewVal = xip
            OldVal = using2S("#=#", TxtHost, xip)
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                If xErr = FunctionResult.app_NotAllowed Then OtherErrorCode = 103 : xErr = FunctionResult.app_OtherError
                Call app_Rollback()
                Exit Function
            End If
        End If
        If Not prtEQ Then
            xfield = "TCP_HostPort"
            NewVal = CStr(NewPort)
            OldVal = TxtPort & "=" & NewVal
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                Call app_Rollback()
                Exit Function
            End If
        End If
        If Not nmpEQ Then
            xfield = "DX_S0"
            NewVal = CStr(NewNetManagerPara)
            OldVal = TxtNmPara & "=" & NewVal
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                Call app_Rollback()
                Exit Function
            End If
            ' Removing the address also nulls DX_I3, the NetManager key in DX_C3 and, for the
            ' listed types, the Protector key in DX_C1, each only when a value is stored. The
            ' journal texts show # instead of the key values.
            If xNotPresent Then
                If OldI3 <> 0 Then
                    xfield = "DX_I3"
                    NewVal = "null"
                    OldVal = TxtI3 & "=#"
                    If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                        Call app_Rollback()
                        Exit Function
                    End If
                End If
                If rNetMngKey <> "" Then
                    xfield = "DX_C3"
                    NewVal = "null"
                    OldVal = "NetManager AES key=#"
                    If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                        Call app_Rollback()
                        Exit Function
                    End If
                End If
                If xTrsType AndAlso rProtKey <> "" Then
                    xfield = "DX_C1"
                    NewVal = "null"
                    OldVal = "Protector AES key=#"
                    If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                        Call app_Rollback()
                        Exit Function
                    End If
                End If
            End If
        End If

        'IpSubnet
        If Not msEQ Then
            xfield = "DX_I1"
            ' Mask and gateway are stored as integers from IpToLong, the reverse of the LongToIP
            ' used when reading.
            NewVal = CStr(IPF.IpToLong(xmask))
            OldVal = TxtMask & "=" & xmask
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                Call app_Rollback()
                Exit Function
            End If
        End If
        'IpDefGateway
        If Not gtEQ Then
            xfield = "DX_I2"
            NewVal = CStr(IPF.IpToLong(xgate))
            OldVal = TxtGate & "=" & xgate
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                Call app_Rollback()
                Exit Function
            End If
        End If
        If Not lnEQ Then
            xfield = "LineNr"
            NewVal = CStr(xLineNr)
            OldVal = TxtLine & "=" & CStr(xLineNr)
            ' A refused line or status change (app_NotAllowed) does not undo the other changes. It
            ' is recorded as OtherErrorCode 109 or 110, and processing goes on.
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                If xErr <> FunctionResult.app_NotAllowed Then
                    Call app_Rollback()
                    Exit Function
                Else
                    OtherErrorCode = 109
                End If
            End If
        End If
        If Not stEQ Then
            xfield = "Status"
            NewVal = CStr(xOnlineStatus)
            OldVal = TxtStatus & "=" & CStr(xOnlineStatus)
            If Not Set_DeviceFeldXI(DeviceNr, xfield, NewVal, OldVal, Uid, False, xErr) Then
                If xErr <> FunctionResult.app_NotAllowed Then
                    Call app_Rollback()
                    Exit Function
                Else
                    OtherErrorCode = 110
                End If
            End If
        End If
        ' With a recorded refusal, the accepted changes are still committed, and the caller gets
        ' app_OtherError with the refusal code in OtherErrorCode.
        If OtherErrorCode > 0 Then
            Call app_Commit()
            xErr = FunctionResult.app_OtherError : Exit Function
        End If
        Set_DeviceIpParameterI = app_CommitI(xErr)

    End Function

    Public Function DeviceDelete(ByVal DeviceNr As Integer, ByVal abfragen As Boolean) As Integer
        Dim xErr As Integer
        If Not DeviceDeleteI(DeviceNr, abfragen, xErr) Then DeviceDelete = xErr Else DeviceDelete = 0
    End Function

    ''' <summary>
    ''' Deletes a device through Delete_Device after the delete-right check and mirrors the delete
    ''' in the list views, as StammDeleteI does. For an online2 device that sat on a line, it then
    ''' sends RD together with that line number.
    ''' </summary>
    Private Function DeviceDeleteI(ByVal DeviceNr As Integer, ByVal abfragen As Boolean, ByRef xErr As Integer) As Boolean
        Dim xStr As String = ""

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_DELETE, xErr) Then Exit Function

        Dim slvKey As String
        ' The list key has the form D-<device type>-<DeviceNr>; for example, type "12" with device
        ' 7 gives "D-12-7".
        slvKey = using2S("D-#-#", xStr, CStr(DeviceNr))

        Dim i As Integer = -1
        Dim VwName As String = ""

        Dim StckResult As Boolean
        Dim Jobdone As Boolean
        Dim Selected As Boolean
        Select Case els5F.lv2.Tag
            Case "Key_Devices", "Key_Area_Devices"
                If els5F.lv2.ItemExists(slvKey) Then
                    i = els5F.lv2.ListItems.Item(slvKey).Index
                    VwName = TVLV_FCT.tvlvDeviceKey(slvKey, els5F.lv1.lKey, Selected)
                End If
        End Select

        Dim LineNr As Integer
        ' Read before the delete, while the device row still exists, because the RD command sent
        ' afterwards needs it.
        LineNr = Get_LineNr(DeviceNr, Selected)
        IsRemoteApplication = True
        StckResult = Delete_Device(slvKey, abfragen, True, Jobdone)
        IsRemoteApplication = ELS_NoVisible
        If StckResult Then
            If Jobdone AndAlso i >= 0 Then
                On Error Resume Next
                els5F.lv2.ListItems.RemoveAt(i)
                If els5F.lv1.ItemExists(VwName) Then
                    i = els5F.lv1.ListItems.Item(VwName).Index
                    els5F.lv1.ListItems.RemoveAt(i)
                End If
            End If
        End If

        If Not StckResult OrElse Not Jobdone Then
            enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
        Else
            If LineNr > 0 AndAlso Device_IsOnline2Device(xStr, DeviceNr, True) Then
                IsRemoteApplication = True
                StckResult = Send_OnlineCmd("RD", DeviceNr, 0, "null", True, LineNr, False)
                IsRemoteApplication = ELS_NoVisible
                If Not StckResult Then
                    enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
                End If
            End If
            DeviceDeleteI = True
        End If
    End Function

    Public Function DeviceInsert(ByVal abfragen As Boolean, ByRef dTypNr As Byte, ByRef dSNr8 As String, _
                                 ByRef DeviceDesc As String, ByVal ClientUid As String, ByRef DeviceNr As Integer, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not DeviceInsertI(abfragen, dTypNr, dSNr8, DeviceDesc, ClientUid, DeviceNr, DoCommit, xErr) Then DeviceInsert = xErr Else DeviceInsert = 0
    End Function

    ''' <summary>
    ''' Creates a device either through the interactive Insert_Device dialog (abfragen) or directly.
    ''' The dialog path selects the tree node that matches the requested type and passes a list of
    ''' allowed type codes built from the XXX_ feature switches; an empty list fails with
    ''' app_OtherError. The direct path checks that the type exists in Device_Typen, that its
    ''' feature switch is on and that no device with the same type and serial exists, then writes
    ''' the row with Insert_Device_Dummy.
    ''' </summary>
    Private Function DeviceInsertI(ByVal abfragen As Boolean, ByRef dTypNr As Byte, ByRef dSNr8 As String, _
                                   ByRef DeviceDesc As String, ByVal ClientUid As String, ByRef DeviceNr As Integer, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim xStr As String = ""
        Dim xfield As String
        Dim xwhere As String
        Dim xvwTyp As String
        Dim AddDevice As Boolean
        Dim Uid As String
        Dim dTypStr As String

        Dim dTypDefault As Integer
        Dim n2ii As Integer

        ' dTypNr as two hex digits; for example, 18 gives "12". Both paths branch on this text.
        dTypStr = hex0(dTypNr, 2)

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_INSERT, xErr) Then Exit Function

        Dim MinimizedForm As Boolean
        If abfragen Then
            MinimizedForm = (els5F.WindowState = FormWindowState.Minimized)
            If MinimizedForm Then els5F.WindowState = FormWindowState.Normal
            If Not ELS_NoVisible Then : SetForegroundWindow(els5F.Handle.ToInt32)
            End If

            IsRemoteApplication = True
            xwhere = ""
            xvwTyp = ""
            Select Case dTypStr
                Case "08"  'handheld
                    Call Select_RootItem("tvlv-hheld")
                    ' The allowed codes are collected quoted and comma-separated. For example,
                    ' with only XXX_PDA_DEVICES set the list is "'08'".
                    If XXX_PG1_DEVICES Then
                        xvwTyp = AddByComma1(xvwTyp, AddHk("04"))
                        If UserIsQuadalin Then xvwTyp = AddByComma1(xvwTyp, AddHk("05"))
                    End If
                    If XXX_PDA_DEVICES Then
                        xvwTyp = AddByComma1(xvwTyp, AddHk("08"))
                    End If
                    If XXX_BUT_LESER Then
                        xvwTyp = AddByComma1(xvwTyp, AddHk("0E"))
                    End If
                    If XXX_ACM_LESER Then
                        xvwTyp = AddByComma1(xvwTyp, AddHk("24"))
                        xvwTyp = AddByComma1(xvwTyp, AddHk("31"))
                    End If
                    If xvwTyp = "" Then
                        enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
                    End If
                Case "FF"
                    Call Select_RootItem("tvlv-area")
                    xvwTyp = "FF"
                Case Else
                    Call Select_RootItem("tvlv-geraet_X0")
                    xwhere = "X0"
                    If XXX_ELS_DEVICES Then xvwTyp = "'11','12','13'"
                    If XXX_V10_DEVICES Then xvwTyp = AddByComma1(xvwTyp, "'14'")
                    If XXX_OEM_DEVICES Then xvwTyp = AddByComma1(xvwTyp, "'15'")
                    If XXX_BUT_DEVICES Then xvwTyp = AddByComma1(xvwTyp, "'16'")
                    If XXX_PTG_DEVICES Then
                        xvwTyp = AddByComma1(xvwTyp, "'18'")
                        xvwTyp = AddByComma1(xvwTyp, "'3C'")
                    End If
                    If XXX_ACM_DEVICES Then
                        xvwTyp = AddByComma1(xvwTyp, "'26'")
                        xvwTyp = AddByComma1(xvwTyp, "'32'")
                        If PRO_TRSMODE_INTELLIGENT Then
                            xvwTyp = AddByComma1(xvwTyp, "'2E'")
                            xvwTyp = AddByComma1(xvwTyp, "'3E'")
                            If UserIsQuadalin Then
                                xvwTyp = AddByComma1(xvwTyp, "'2F'")
                                xvwTyp = AddByComma1(xvwTyp, "'3F'")
                            ElseIf ELSLINE_ONLINE2 AndAlso Not IsRuntimeEngine AndAlso Not SQLANY1201_OEM Then
                                xvwTyp = AddByComma1(xvwTyp, "'2F'")
                                xvwTyp = AddByComma1(xvwTyp, "'3F'")
                            End If
                        End If
                    End If
                    If XXX_PRO_DEVICES Then
                        xvwTyp = AddByComma1(xvwTyp, "'21'")
                        xvwTyp = AddByComma1(xvwTyp, "'47'")
                        xvwTyp = AddByComma1(xvwTyp, "'48'")
                        xvwTyp = AddByComma1(xvwTyp, "'49'")
                    End If
                    If xvwTyp = "" Then
                        enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
                    End If
            End Select
            Call DoEvents(False)

            If Not ELS_NoVisible Then
                With els5F
                    If .lv1.Visible Then
                        Call xSetFocus(.lv1, False)
                    ElseIf .lv2.Visible Then
                        Call xSetFocus(.lv2, False)
                    End If
                End With
            End If

            AddDevice = Insert_Device(xwhere, xvwTyp)
            If AddDevice Then
                DeviceNr = device.DeviceNr
                dTypNr = valHexStrB(device.DeviceTyp.Value)
                dSNr8 = device.DeviceSNr.Value
                DeviceDesc = device.DeviceDesc
            End If
            IsRemoteApplication = ELS_NoVisible
            If MinimizedForm Then
                Call Pause(200)
                els5F.WindowState = FormWindowState.Minimized
            End If

            If AddDevice Then
                DeviceInsertI = True
            Else
                enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr
            End If
        Else
            Select Case els5F.lv2.Tag
                Case "Key_Handhelds", "Key_Devices", "Key_Area_Devices"
                    Select_RootItem("tvlv-root")
                    Call DoEvents(False)
            End Select
            xfield = "DeviceTyp"
            xwhere = "where DeviceTyp=" + AddHk(dTypStr)
            If app_Get_Field("quadalin.Device_Typen", _
                             xfield, xwhere, "", False, xStr, xErr) = False Then
                ' A type missing from Device_Typen is reported as app_IllegalValue rather than
                ' app_NotFound.
                If enumAppErr = FunctionResult.app_NotFound Then
                    enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr
                End If
            Else
                Select Case xStr
                    Case "04", "05"   'pg1, pg1+n2
                        AddDevice = XXX_ELS_DEVICES Or ELS_VERSION
                    Case "06", "07"   'pi1, pi1+n2
                        AddDevice = XXX_V10_DEVICES Or V10_VERSION
                    Case "08", "09"    'mc1, hhld
                        AddDevice = XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES
                        If AddDevice = False Then
                            AddDevice = OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION
                        End If
                    Case "0A", "0B"    'oem
                        AddDevice = AUSSENSTELLEN
                    Case "11", "12", "13"    'ntr1, com1, ltr1
                        AddDevice = XXX_ELS_DEVICES Or ELS_VERSION
                    Case "14"    'rtr
                        AddDevice = XXX_V10_DEVICES Or V10_VERSION
                    Case "15"    'ltr2
                        AddDevice = XXX_OEM_DEVICES Or OEM_VERSION
                    Case "16"    'butr
                        AddDevice = XXX_BUT_DEVICES Or BUT_VERSION
                    Case "18"    'netmdm
                        AddDevice = XXX_PTG_DEVICES
                    Case "21", "22"    'asd, vds1
                        AddDevice = XXX_PRO_DEVICES Or PRO_VERSION
                    Case "24", "26", "2D"    'acm, nas1
                        AddDevice = XXX_ACM_DEVICES Or ACM_VERSION
                    Case "2E", "2F"    'acm simu
                        AddDevice = (PRO_TRSMODE_INTELLIGENT AndAlso (XXX_ACM_DEVICES Or ACM_VERSION))
                    Case "31", "33", "35"
                        AddDevice = XXX_ACM_DEVICES Or ACM_VERSION
                    Case "32", "34", "36"    'acm+n2, sluz1, iusz1
                        AddDevice = XXX_ACM_DEVICES Or ACM_VERSION
                    Case "3C"
                        AddDevice = XXX_PTG_DEVICES
                    Case "3E", "3F"
                        AddDevice = (PRO_TRSMODE_INTELLIGENT AndAlso (XXX_ACM_DEVICES Or ACM_VERSION))
                    Case "40", "41", "49", "4D"  'asd+, notmanager, asd+n2
                        AddDevice = XXX_PRO_DEVICES Or PRO_VERSION
                    Case "47", "4B", "4F"  'asd+extp, vds3, asd+extp+n2
                        AddDevice = XXX_PRO_DEVICES Or PRO_VERSION
                    Case "48", "28", "29"  'tms, mcem, harz
                        AddDevice = XXX_PRO_DEVICES Or PRO_VERSION
                    Case "FF"
                        AddDevice = USE_AREA_ZUO
                    Case Else
                        AddDevice = False
                End Select
                ' A switched-off type is app_IllegalValue, except 2E and 2F, which give
                ' app_NotAllowed.
                If AddDevice = False Then
                    If xStr = "2E" OrElse xStr = "2F" Then
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
                    Else
                        enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr
                    End If
                Else

                    Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

                    xfield = "DeviceNr"
                    xwhere = using2S("where DeviceTyp=# and DeviceSerienNr=#", AddHk(dTypStr), AddHk(DATABASE.CheckSql(dSNr8, True)))
                    If app_Get_Field("quadalin.Devices", _
                                     xfield, xwhere, "", False, xStr, xErr) = False Then
                        If enumAppErr <> FunctionResult.app_NotFound Then
                            Exit Function
                        End If
                    End If

                    ' An existing device with the same type and serial is reported with its
                    ' DeviceNr and app_ItemAlreadyExists.
                    If xStr <> "" Then
                        DeviceNr = valI(xStr)
                        enumAppErr = FunctionResult.app_ItemAlreadyExists : xErr = enumAppErr : Exit Function
                    End If

                    xErr = 0
                    n2ii = 0
                    dTypDefault = 0

                    IsRemoteApplication = True
                    ' Written with default type options and n2ii 0 for the current mandant,
                    ' without committing. DeviceNr is passed in and returned to the caller.
                    AddDevice = Insert_Device_Dummy(dTypStr, dSNr8, DeviceDesc, dTypDefault, Uid, mandant.MandantNr, n2ii, DeviceNr, False)
                    IsRemoteApplication = ELS_NoVisible
                    If Not AddDevice Then
                        enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
                    End If

                    ' Nested single-line If: the commit runs only with DoCommit, and if it fails
                    ' xErr keeps the code from app_CommitI.
                    If DoCommit Then If Not app_CommitI(xErr) Then Exit Function
                    DeviceInsertI = True
                End If
            End If
        End If
    End Function

    Public Function DeviceSelect(ByVal DeviceNr As Integer, ByVal ShowForm As Boolean) As Integer
        Dim xErr As Integer
        If Not DeviceSelectI(DeviceNr, ShowForm, xErr) Then DeviceSelect = xErr Else DeviceSelect = 0
    End Function

    ''' <summary>
    ''' Finds a device in the main form with Search_Device and opens its edit form when ShowForm is
    ''' set. Types 0A, 0B and FF are checked as selected nodes on tv1; all others as selected items
    ''' on lv2. Invisible mode allows only the ShowForm case, and only outside silent mode.
    ''' </summary>
    Private Function DeviceSelectI(ByVal DeviceNr As Integer, ByVal ShowForm As Boolean, ByRef xErr As Integer) As Boolean
        Dim xStr As String = ""

        If ELS_NoVisible Then
            If Not ShowForm OrElse DO_SILENTMODE Then : enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
            End If
        End If

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function

        If els5F.WindowState = FormWindowState.Minimized Then
            els5F.WindowState = FormWindowState.Normal
        End If
        If Not ELS_NoVisible Then : SetForegroundWindow(els5F.Handle.ToInt32)
        End If
        IsRemoteApplication = True

        Dim Selected As Boolean
        Selected = Search_Device(DeviceNr, False)

        Call DoEvents(False)
        If Selected Then
            Select Case xStr
                Case "0A", "0B", "FF"
                    With els5F
                        If Not ELS_NoVisible Then
                            Call xSetFocus(.tv1, False)
                        End If
                        Selected = (.tv1.SelectedNode IsNot Nothing)
                        If Selected Then
                            If ShowForm Then
                                Call Edit_Device(DeviceNr)
                            End If
                        End If
                    End With
                Case Else
                    With els5F
                        If Not ELS_NoVisible Then
                            If .lv1.Visible Then
                                Call xSetFocus(.lv1, False)
                            ElseIf .lv2.Visible Then
                                Call xSetFocus(.lv2, False)
                            End If
                        End If
                        Selected = (.lv2.SelectedItem IsNot Nothing)
                        If Selected Then
                            If ShowForm Then
                                Call Edit_Device(DeviceNr)
                            End If
                        End If
                    End With
            End Select
        End If

        IsRemoteApplication = ELS_NoVisible

        If Not Selected Then
            enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
        End If
        DeviceSelectI = True
    End Function

    Public Function DeviceProg(ByVal DeviceNr As Integer) As Integer
        Dim xErr As Integer
        If Not DeviceProgI(DeviceNr, xErr) Then DeviceProg = xErr Else DeviceProg = 0
    End Function

    ''' <summary>
    ''' Starts programming a device. Types 04 and 08 go through the program-selection form and
    ''' Execute_ProgdevX; other types must appear in the allowed list. Under ELSLINE_ONLINE2, a
    ''' device on a line gets a PR command when it is online (app_OtherError otherwise), and a
    ''' device without a line is programmed through the direct-connect dialog. Without
    ''' ELSLINE_ONLINE2, an online device goes through the selection form.
    ''' </summary>
    Private Function DeviceProgI(ByVal DeviceNr As Integer, ByRef xErr As Integer) As Boolean
        Dim xStr As String = ""
        Dim xsnr As String = ""
        Dim ProgdevAllowed As Boolean
        Dim tagprojectpers As Boolean
        Dim xwhere As String

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_UPDATE, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function
        If Not app_Get_Field("quadalin.Devices", "Beschreibung", _
                             "where DeviceNr=" + CStr(DeviceNr), "", False, xsnr, xErr) Then Exit Function

        Select Case xStr
            Case "04", "08"
                If ELS_NoVisible AndAlso DO_SILENTMODE Then
                    enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                End If
                ' Option checkboxes 3 and 4 are shown and ticked before SelectProgOptions runs.
                ' tagprojectpers is True only for type 08.
                With progselF
                    .Text = "Programmiergerät neu laden ..."
                    .frmSelect.Text = "Aktionen"
                    .frmSelect.Text = .frmSelect.Text & " <" & xsnr & ">"
                    .chkSelect(3).Visible = True  'daten uebertragen
                    .chkSelect(3).CheckState = System.Windows.Forms.CheckState.Checked
                    .chkSelect(4).Visible = True  'daten uebertragen
                    .chkSelect(4).CheckState = System.Windows.Forms.CheckState.Checked
                    tagprojectpers = (xStr = "08")
                    .SelectProgOptions(0, 0, 0, 0, 0, tagprojectpers)
                End With
                IsRemoteApplication = True
                Call Execute_ProgdevX(CStr(DeviceNr))
                IsRemoteApplication = ELS_NoVisible
                DeviceProgI = True : Exit Function
            Case "11", "12", "13"
                ProgdevAllowed = True : tagprojectpers = False
            Case "15"
                ProgdevAllowed = True : tagprojectpers = True
            Case "16"
                ProgdevAllowed = True : tagprojectpers = True
            Case "18"
                ProgdevAllowed = XXX_PTG_DEVICES : tagprojectpers = False
            Case "21", "22"
                ProgdevAllowed = True : tagprojectpers = True
            Case "26", "2E", "2F"
                ProgdevAllowed = True : tagprojectpers = True
            Case "32", "34", "36", "3C", "3E", "3F"
                ProgdevAllowed = True : tagprojectpers = True
            Case "40", "41", "47", "49", "4B", "4D", "4F"
                ProgdevAllowed = True : tagprojectpers = True
            Case "48", "28", "29"
                ProgdevAllowed = True : tagprojectpers = True
            Case Else
                ProgdevAllowed = False
        End Select
        If Not ProgdevAllowed Then
            enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
        End If
        xwhere = "where DeviceNr=" + CStr(DeviceNr)
        Dim xline As String = ""
        If Not app_Get_Field("quadalin.Devices", "LineNr", xwhere, "", False, xline, xErr) Then Exit Function

        Dim xLineNr As Integer = valI(xline)  'notpresent=0
        Dim xonline As String = ""
        If Not app_Get_Field("quadalin.Devices", "Status", xwhere, "", False, xonline, xErr) Then Exit Function
        Dim RefreshOnline As Integer = valI(xonline)

        If ELSLINE_ONLINE2 Then
            If xLineNr > 0 Then
                ' Not online: app_OtherError is set and the function returns False with no further
                ' action.
                If RefreshOnline = 0 Then 'NOTonline
                    enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr
                Else
                    IsRemoteApplication = True
                    ProgdevAllowed = Send_OnlineCmd("PR", DeviceNr, 0, "null", True, 0, False)
                    IsRemoteApplication = ELS_NoVisible
                    If Not ProgdevAllowed Then
                        enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
                    End If
                    DeviceProgI = True
                End If
            Else
                If ELS_NoVisible Then  'VISIBLE(FALSE)
                    If DO_SILENTMODE Then
                        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
                    End If
                Else
                    ' With the UI visible, the device is first selected in the lists without
                    ' opening its form, and a failed selection stops here.
                    If Not DeviceSelectI(DeviceNr, False, xErr) Then Exit Function
                End If

                ' The device number is passed to the dialog in its Tag, and the main form is
                ' hidden while the modal dialog runs.
                directconnectF.Tag = CStr(DeviceNr)
                els5F.Visible = False
                IsRemoteApplication = True
                directconnectF.ShowDialog()
                Call DoEvents(False)
                directconnectF.Unload()
                IsRemoteApplication = ELS_NoVisible
                UserConnected = UserConnected
                DeviceProgI = True
            End If
        Else
            'online 1.0
            If RefreshOnline = 0 Then 'NOTonline
                enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr
            ElseIf ELS_NoVisible AndAlso DO_SILENTMODE Then
                enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
            Else
                With progselF
                    .Text = "Gerät(e) programmieren ..."
                    .frmSelect.Text = "Aktionen"
                    .frmSelect.Text = .frmSelect.Text & " <" & xsnr & ">"
                    .SelectProgOptions(0, 0, 0, 0, 0, tagprojectpers)
                End With
                IsRemoteApplication = True
                Call Execute_ProgdevX(CStr(DeviceNr))
                IsRemoteApplication = ELS_NoVisible
                DeviceProgI = True
            End If
        End If
    End Function

    Public Function DeviceNetManagerAlive(ByVal DeviceNr As Integer, ByRef AliveStatus As Integer, ByRef OtherErrorCode As Integer) As Integer
        Dim xErr As Integer
        If Not DeviceNetManagerAliveI(DeviceNr, AliveStatus, OtherErrorCode, xErr) Then DeviceNetManagerAlive = xErr Else DeviceNetManagerAlive = 0
    End Function

    ''' <summary>
    ''' Asks the device's network module whether it is alive. Nine tab-joined device columns are
    ''' read, the address goes through IP_FCT.Get_RemoteIP, and mask and gateway are converted back
    ''' to dotted form. All of it is handed to the NETCONF helper, and NetManagerAlive then fills
    ''' AliveStatus. Helper failures return app_OtherError with the helper's own OtherErrorCode.
    ''' </summary>
    Private Function DeviceNetManagerAliveI(ByVal DeviceNr As Integer, ByRef AliveStatus As Integer, ByRef OtherErrorCode As Integer, ByRef xErr As Integer) As Boolean
        Dim xwhere As String
        Dim dpsstr As String
        Dim strdp1 As String
        Dim xip As String
        Dim xvers As Integer
        Dim xarray() As String
        Dim xsrmask As String
        Dim xgateway As String
        Dim xStr As String = ""

        AliveStatus = 0 : OtherErrorCode = 0
        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_UPDATE, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function

        xwhere = DATABASE.WhereDeviceNr(DeviceNr)
        dpsstr = "DeviceSerienNr" + vbTab + "TCP_HostAdresse" + vbTab + "LineNr" + vbTab + "DX_S0" + vbTab + "DX_I1" + vbTab + "DX_I2" + vbTab + "DX_C1" + vbTab + "DX_C3" + vbTab + "Status"
        If Not app_Get_Field("quadalin.Devices", dpsstr, xwhere, "", False, dpsstr, xErr) Then
            Exit Function
        End If
        xarray = Split(dpsstr, vbTab)

        If UBound(xarray) <> 8 Then 'tagparameterfehler beim splitten!
            xErr = FunctionResult.app_DatabaseError : Exit Function
        End If
        If IPF Is Nothing Then IPF = New IP_FCT
        strdp1 = xarray(0)  'sn
        ' The stored TCP_HostAdresse, which Set_DeviceIpParameterI allows to be a host name, goes
        ' through Get_RemoteIP before it reaches the helper.
        xip = IPF.Get_RemoteIP(xarray(1), 0)
        Dim xline As Integer = valI(xarray(2))
        Dim xport As Integer = valI(xarray(3))
        xsrmask = IPF.LongToIP(valI(xarray(4)))
        xgateway = IPF.LongToIP(valI(xarray(5)))
        Dim onlydp4 As String = Trim$(xarray(6))
        Dim serveradrc13 As String = Trim$(xarray(7))
        xvers = valI(xarray(8))
        If ELSLINE_ONLINE2 Then xvers = xvers Or 2  ' $ 2 = online2 feature

        ' Created once per object and reused afterwards. A constructor failure gives
        ' OtherErrorCode 100.
        If netcfg Is Nothing Then
            Try
                netcfg = New calderio.NETCONF
            Catch
                OtherErrorCode = 100 : xErr = FunctionResult.app_OtherError : Exit Function
            End Try
        End If
        If Not netcfg.Set_DeviceData(xStr, strdp1, xip, xsrmask, xgateway, _
                                     serveradrc13, onlydp4, xport, xline, xvers, OtherErrorCode) Then
            xErr = FunctionResult.app_OtherError : Exit Function
        End If
        If Not netcfg.NetManagerAlive(AliveStatus, OtherErrorCode) Then
            xErr = FunctionResult.app_OtherError : Exit Function
        Else
            DeviceNetManagerAliveI = True : Exit Function
        End If
    End Function

    Public Function DeviceNetManagerConfig(ByVal DeviceNr As Integer, ByVal ClientUid As String, ByRef AliveStatus As Integer, ByRef OtherErrorCode As Integer) As Integer
        Dim xErr As Integer
        If Not DeviceNetManagerConfigI(DeviceNr, ClientUid, AliveStatus, OtherErrorCode, xErr) Then DeviceNetManagerConfig = xErr Else DeviceNetManagerConfig = 0
    End Function

    ''' <summary>
    ''' Configures the network module and copies what it reports back into the database. It reads
    ''' the same columns as DeviceNetManagerAliveI plus DX_I3, and gets the line's server address
    ''' and port from Get_LineIPData. The helper then receives the device data, the server data and,
    ''' for type 3F only, the database server names from configuration entry C7, before
    ''' NetManagerConfig runs. Values read back with Get_DeviceData that differ from the stored ones
    ''' are written one at a time, each committed on its own.
    ''' </summary>
    Private Function DeviceNetManagerConfigI(ByVal DeviceNr As Integer, ByVal ClientUid As String, ByRef AliveStatus As Integer, ByRef OtherErrorCode As Integer, ByRef xErr As Integer) As Boolean
        Dim dpsstr As String
        Dim strdp1 As String
        Dim xip As String
        Dim xsrmask As String
        Dim xgate As String
        Dim onlydp4 As String
        Dim serveradrc13 As String
        Dim vers As Integer
        Dim xI3 As Integer
        Dim xarray() As String
        Dim xwhere As String
        Dim SrvAdr As String = ""
        Dim SrvPort As Integer
        Dim ErrFound As Boolean
        Dim ValChanged As Boolean
        Dim DbServerNames As String
        Dim Uid As String
        Dim OldVal As String
        Dim NewVal As String
        Dim TxtHost As String = ""
        Dim TxtMask As String = ""
        Dim TxtGate As String = ""
        Dim TxtI3 As String = ""
        Dim xStr As String = ""

        AliveStatus = 0
        OtherErrorCode = 0
        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_UPDATE, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function
        xwhere = DATABASE.WhereDeviceNr(DeviceNr)
        dpsstr = "DeviceSerienNr" + vbTab + _
                 "TCP_HostAdresse" + vbTab + _
                 "LineNr" + vbTab + _
                 "DX_S0" + vbTab + _
                 "DX_I1" + vbTab + _
                 "DX_I2" + vbTab + _
                 "DX_I3" + vbTab + _
                 "DX_C1" + vbTab + _
                 "DX_C3" + vbTab + _
                 "Status"
        If Not app_Get_Field("quadalin.Devices", dpsstr, xwhere, "", False, dpsstr, xErr) Then
            Exit Function
        End If
        xarray = Split(dpsstr, vbTab)

        ' Ten columns are requested, so exactly ten parts are required.
        If UBound(xarray) <> 9 Then 'tagparameterfehler beim splitten!
            xErr = FunctionResult.app_DatabaseError : Exit Function
        End If
        If IPF Is Nothing Then IPF = New IP_FCT
        strdp1 = xarray(0)  'sn
        xip = IPF.Get_RemoteIP(xarray(1), 0)
        Dim xline As Integer = valI(xarray(2))
        Dim xport As Integer = valI(xarray(3))
        xsrmask = IPF.LongToIP(valI(xarray(4))) 'tagSubnetMask
        xgate = IPF.LongToIP(valI(xarray(5))) 'tagDefaultGateway
        xI3 = valI(xarray(6))
        onlydp4 = Trim$(xarray(7))  'tagprotectorencryptkey
        serveradrc13 = Trim$(xarray(8))  'enckey2
        vers = valI(xarray(9))
        If ELSLINE_ONLINE2 = True Then vers = vers Or 2       ' $ 2 = online2 feature

        IsRemoteApplication = True
        ' Fills SrvAdr and SrvPort from the line number and the DX_S0 value; they reach the helper
        ' through Set_PSrvData. ErrFound stops the call as a database error.
        Get_LineIPData(xline, xport, SrvAdr, SrvPort, ErrFound)
        IsRemoteApplication = ELS_NoVisible
        If ErrFound Then
            xErr = FunctionResult.app_DatabaseError : Exit Function
        End If

        If netcfg Is Nothing Then
            Try
                netcfg = New calderio.NETCONF
            Catch
                OtherErrorCode = 100 : xErr = FunctionResult.app_OtherError : Exit Function
            End Try
        End If
        If Not netcfg.Set_DeviceData(xStr, strdp1, xip, xsrmask, xgate, _
                                     serveradrc13, onlydp4, xport, xline, vers, OtherErrorCode) Then
            xErr = FunctionResult.app_OtherError : Exit Function
        End If
        If Not netcfg.Set_PSrvData(SrvAdr, SrvPort, OtherErrorCode) Then
            xErr = FunctionResult.app_OtherError : Exit Function
        End If

        ' Only type 3F gets server names. Every other type has them reset to empty, so names set
        ' on the shared helper by an earlier call are not reused.
        If xStr = "3F" Then
            IsRemoteApplication = True
            DbServerNames = Read_VarConfig("C7", ErrFound)
            IsRemoteApplication = ELS_NoVisible
            If ErrFound Then
                xErr = FunctionResult.app_DatabaseError : Exit Function
            End If
            netcfg.Set_DbServerNames(DbServerNames)
        Else
            netcfg.Set_DbServerNames("")
        End If

        If Not netcfg.NetManagerConfig(OtherErrorCode) Then
            xErr = FunctionResult.app_OtherError : Exit Function
        End If

        Dim IpAdr1 As String = ""
        Dim IpMask1 As String = ""
        Dim IpGate1 As String = ""
        Dim NmKey1 As String = ""
        Dim PrtKey1 As String = ""
        Dim I3Str1 As String = ""
        Dim I3Val1 As Integer

        ' The helper returns the values it configured: address, mask, gateway, NetManager key,
        ' Protector key, DX_I3 as text and as a number, and AliveStatus.
        If Not netcfg.Get_DeviceData(xStr, strdp1, _
                                     IpAdr1, IpMask1, _
                                     IpGate1, NmKey1, _
                                     PrtKey1, I3Str1, _
                                     I3Val1, AliveStatus, OtherErrorCode) Then
            xErr = FunctionResult.app_OtherError : Exit Function
        End If

        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        Call Translate1IP(TxtHost, TxtMask, TxtGate, TxtI3)
        ' Each differing value is written through Set_DeviceFeldXI with DoCommit True, so a
        ' failure midway leaves the earlier columns committed.
        If IpMask1 <> xsrmask Then
            NewVal = CStr(IPF.IpToLong(IpMask1))
            OldVal = TxtMask & "=" & IpMask1
            If Not Set_DeviceFeldXI(DeviceNr, "DX_I1", NewVal, OldVal, Uid, True, xErr) Then
                Exit Function
            End If
            ValChanged = True
        End If
        If IpGate1 <> xgate Then
            NewVal = CStr(IPF.IpToLong(IpGate1))
            OldVal = TxtGate & "=" & IpGate1
            If Not Set_DeviceFeldXI(DeviceNr, "DX_I2", NewVal, OldVal, Uid, True, xErr) Then
                Exit Function
            End If
            ValChanged = True
        End If
        ' When no NetManager key was stored before, the journal records the reported address and
        ' the first ten key characters split 2 + 8 with a dot, so a key starting "0A12345678"
        ' gives "0A.12345678". DEVICE2.RenameIfRFOrITTNM may then rewrite that text for the device
        ' type.
        If NmKey1 <> serveradrc13 Then
            NewVal = AddHk(NmKey1)
            If serveradrc13 = "" Then
                OldVal = TxtHost & "=" & IpAdr1
                OldVal = AddByComma(OldVal, using1S("Orvex NetManager=#", Mid$(NmKey1, 1, 2) & "." & Mid$(NmKey1, 3, 8)))
                OldVal = DEVICE2.RenameIfRFOrITTNM(xStr, OldVal)
            Else
                OldVal = "NetManager AES key=..."
            End If
            If Not Set_DeviceFeldXI(DeviceNr, "DX_C3", NewVal, OldVal, Uid, True, xErr) Then
                Exit Function
            End If
            ValChanged = True
        End If
        If PrtKey1 <> onlydp4 Then
            NewVal = AddHk(PrtKey1)
            OldVal = "Protector AES key=..."
            If Not Set_DeviceFeldXI(DeviceNr, "DX_C1", NewVal, OldVal, Uid, True, xErr) Then
                Exit Function
            End If
            ValChanged = True
        End If
        ' A reported DX_I3 of 0 is not written back, and this change on its own does not set
        ' ValChanged.
        If I3Val1 <> 0 AndAlso I3Val1 <> xI3 Then
            NewVal = CStr(I3Val1)
            OldVal = TxtI3 & "=" & I3Str1
            If Not Set_DeviceFeldXI(DeviceNr, "DX_I3", NewVal, OldVal, Uid, True, xErr) Then
                Exit Function
            End If
        End If
        ' When something changed and the device sits on a line under ELSLINE_ONLINE2, an RD
        ' command is sent for the device.
        If ValChanged AndAlso ELSLINE_ONLINE2 AndAlso xline > 0 Then
            Dim SendOk As Boolean
            IsRemoteApplication = True
            SendOk = Send_OnlineCmd("RD", DeviceNr, 0, "null", True, 0, False)
            IsRemoteApplication = ELS_NoVisible
            If Not SendOk Then
                xErr = FunctionResult.app_DatabaseError : Exit Function
            End If
        End If
        DeviceNetManagerConfigI = True
    End Function

    Public Function Get_OnlineStatFields(ByVal DeviceNr As Integer, ByRef Datum As String, ByRef Status As String, ByRef Version As String) As Integer
        Dim xErr As Integer
        If Not Get_OnlineStatFieldsI(DeviceNr, Datum, Status, Version, xErr) Then Get_OnlineStatFields = xErr Else Get_OnlineStatFields = 0
    End Function

    ''' <summary>
    ''' Reads date, status and version from the device's OnlineStat row. The date text is cut to its
    ''' first 19 characters, and a reply without exactly three parts is a database error.
    ''' </summary>
    Private Function Get_OnlineStatFieldsI(ByVal DeviceNr As Integer, ByRef Datum As String, ByRef Status As String, ByRef Version As String, ByRef xErr As Integer) As Boolean
        Dim xwhere As String
        Dim Para As String
        Dim Para2() As String
        Dim xStr As String = ""

        If Not CheckConnect2(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_SELECT, xErr) Then Exit Function
        If Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then Exit Function
        xwhere = DATABASE.WhereDeviceNr(DeviceNr)
        Para = "Datum" + vbTab + "Status" + vbTab + "Version"
        If app_Get_Field("quadalin.OnlineStat", Para, xwhere, "", False, Para, xErr) Then
            Para2 = Split(Para, vbTab)
            If UBound(Para2) <> 2 Then xErr = FunctionResult.app_DatabaseError : Exit Function
            Datum = Mid$(Para2(0), 1, 19)
            Status = Para2(1)
            Version = Para2(2)
            Get_OnlineStatFieldsI = True
        End If
    End Function

    Public Function Get_DeviceZuordnung(ByVal DeviceNr As Integer, ByRef ZuoDeviceNr As Integer) As Integer
        ZuoDeviceNr = Get_DeviceZuordnungI(DeviceNr, Get_DeviceZuordnung)
    End Function

    ''' <summary>
    ''' Returns the HandheldNr assigned to the device in Device_Zuordnung, or 0 with xErr
    ''' app_NotFound when it has none.
    ''' </summary>
    Private Function Get_DeviceZuordnungI(ByVal DeviceNr As Integer, ByRef xErr As Integer) As Integer
        Dim xStr As String = ""  'NVL

        If Not CheckConnect2(xErr) Then Exit Function
        If app_Get_Field("quadalin.Device_Zuordnung", _
                         "HandheldNr", "where DeviceNr=" + CStr(DeviceNr), "", False, xStr, xErr) Then
            Get_DeviceZuordnungI = valI(xStr)
        End If
    End Function

    Public Function DeviceZuoInsert(ByVal ZuoDeviceNr As Integer, ByVal DeviceNr As Integer, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not DeviceZuoInsertI(ZuoDeviceNr, DeviceNr, ClientUid, DoCommit, xErr) Then DeviceZuoInsert = xErr Else DeviceZuoInsert = 0
    End Function

    ''' <summary>
    ''' Assigns a device to a target device ZuoDeviceNr. The target must be one of the listed types
    ''' with its feature switch on, and the device's own type must be enabled; both failures give
    ''' app_IllegalValue. An existing assignment to a different target is deleted first, and a new
    ''' one is inserted when none remains. An existing assignment to the same target is left as it
    ''' is.
    ''' </summary>
    Private Function DeviceZuoInsertI(ByVal ZuoDeviceNr As Integer, ByVal DeviceNr As Integer, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim ZuoDevice As CONSTS.ZuoDeviceType : ZuoDevice.Initialize()
        Dim Uid As String
        Dim ZuoDeviceErr As Boolean
        Dim xStr As String = ""
        Dim DeviceZuoInserted As Integer
        Dim OldZuoDeleted As Integer
        Dim ZuoDeleted As Integer

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_INSERT, xErr) Then Exit Function
        If Not AccessCheck(ZGR_GERAETE, ACCESS_UPDATE, xErr) Then Exit Function
        If Not Get_DeviceTyp(ZuoDeviceNr, xStr, xErr) Then Exit Function

        Dim Given As Boolean
        Select Case xStr
            Case "0A", "0B"
                Given = AUSSENSTELLEN
            Case "04", "05"  'pg1, pg1+n2
                ' The bitwise And with DEFAULT_ELS_VERSION accepts the target only when that flag
                ' and the device switch are both set.
                Given = DEFAULT_ELS_VERSION And XXX_ELS_DEVICES
            Case "06", "07"  'pi1, pi1+n2
                Given = DEFAULT_ELS_VERSION And XXX_V10_DEVICES
            Case "08", "09"  'handheld
                Given = DEFAULT_ELS_VERSION And (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)
            Case "FF"
                Given = USE_AREA_ZUO
            Case Else
                Given = False
        End Select

        If Not Given Then
            enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function

        ElseIf Not Get_DeviceTyp(DeviceNr, xStr, xErr) Then
            Exit Function

        End If

        Select Case xStr 'IS DEVICE IMPLEMENTED?
            Case "11", "12", "13"    'ntr1, com1, ltr1
                Given = XXX_ELS_DEVICES Or ELS_VERSION
            Case "14"    'rtr
                Given = XXX_V10_DEVICES Or V10_VERSION
            Case "15"    'ltr2
                Given = XXX_OEM_DEVICES Or OEM_VERSION
            Case "16"    'butr
                Given = XXX_BUT_DEVICES Or BUT_VERSION
            Case "18"    'netmdm
                Given = XXX_PTG_DEVICES
            Case "21", "22"    'asd, vds1
                Given = XXX_PRO_DEVICES Or PRO_VERSION
            Case "26", "2E", "2F"    'acm, acm simu
                Given = XXX_ACM_DEVICES Or ACM_VERSION
            Case "32", "34", "36", "3E", "3F"    'acm+n2, sluz1, iusz1, +n2
                Given = XXX_ACM_DEVICES Or ACM_VERSION
            Case "3C"
                Given = XXX_PTG_DEVICES
            Case "40", "41", "49", "4D"  'asd+, notmanager, asd+n2
                Given = XXX_PRO_DEVICES Or PRO_VERSION
            Case "47", "4B", "4F"  'asd+extp, vds3, asd+extp+n2
                Given = XXX_PRO_DEVICES Or PRO_VERSION
            Case "48", "28", "29"  'tms+, mcem, harz
                Given = XXX_PRO_DEVICES Or PRO_VERSION
            Case Else
                Given = False
        End Select

        If Not Given Then
            enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
        End If

        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        'GET EXISTING (ONLY ONE POSSIBLE)
        IsRemoteApplication = True
        ' Reads the device's current assignment into ZuoDevice. ZuoDevice.DeviceNr is tested
        ' below, where 0 means there is no assignment.
        Get_Device_Zuordnung(DeviceNr, ZuoDevice, ZuoDeviceErr)
        IsRemoteApplication = ELS_NoVisible
        If ZuoDeviceErr Then
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
        End If

        ' Only an assignment to another target is removed. Afterwards DeviceNr is set to 0 so the
        ' insert step below runs.
        If ZuoDevice.DeviceNr > 0 AndAlso ZuoDevice.DeviceNr <> ZuoDeviceNr Then
            IsRemoteApplication = True
            Given = Delete_Device_Zuordnung(DeviceNr, Uid, mandant.MandantNr, False, ZuoDeleted)
            IsRemoteApplication = ELS_NoVisible
            If Not Given Then
                enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
            End If
            ZuoDevice.DeviceNr = 0
        End If

        If ZuoDevice.DeviceNr = 0 Then
            IsRemoteApplication = True
            Given = Insert_Device_Zuordnung(ZuoDeviceNr, DeviceNr, Uid, mandant.MandantNr, False, DeviceZuoInserted, OldZuoDeleted)
            IsRemoteApplication = ELS_NoVisible
            If Not Given Then
                enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
            End If
        End If

        If DoCommit Then
            If Not app_CommitI(xErr) Then Exit Function
        End If
        DeviceZuoInsertI = True
    End Function

    Public Function ZZone_Count(ByRef Count As Integer) As Integer
        Count = ZZone_CountI(ZZone_Count)
    End Function

    ''' <summary>
    ''' Counts all time zones, with no where clause.
    ''' </summary>
    Private Function ZZone_CountI(ByRef xErr As Integer) As Integer
        Dim xStr As String = ""
        If Not CheckConnect2(xErr) Then Exit Function
        If app_Get_Field("quadalin.Zeitzonen", "count(ZeitzonenNr)", "", "", False, xStr, xErr) Then
            ZZone_CountI = valI(xStr)
        End If
    End Function

    Public Function Get_NextZZoneData(ByVal ZZoneNr As Byte, ByRef xNextZZoneData As String, ByVal Count As Integer) As Integer
        xNextZZoneData = Get_NextZZoneDataI(ZZoneNr, xNextZZoneData, Get_NextZZoneData, Count)
    End Function

    ''' <summary>
    ''' Pages through time zones in ZeitzonenNr order after ZZoneNr, with the same Count+1 row limit
    ''' and the same more-data handling as the other paging methods.
    ''' </summary>
    Private Function Get_NextZZoneDataI(ByVal ZZoneNr As Byte, ByVal xfield As String, ByRef xErr As Integer, ByVal Count As Integer) As String
        Dim xResult As String = ""
        Dim xwhere As String
        Dim xorder As String

        If Not CheckConnect2(xErr) Then Get_NextZZoneDataI = "" : Exit Function
        If Trim(xfield) = "" Then xfield = "ZeitzonenNr"
        xwhere = "where ZeitzonenNr >" + CStr(ZZoneNr)
        xorder = "order by ZeitzonenNr"
        If Count < 1 Then Count = 1
        If USE_ODBC Then
            If USE_FBSQL Then
                xfield = "first " & Count + 1 & " " & xfield  'firebird
            Else
                xfield = "top " & Count + 1 & " " & xfield
            End If
        End If
        If Not app_Get_Field("quadalin.Zeitzonen", xfield, xwhere, xorder, True, xResult, xErr, Count) Then
            If xErr <> FunctionResult.app_MoreDataAvailable Then Get_NextZZoneDataI = "" : Exit Function
        End If
        Get_NextZZoneDataI = xResult
    End Function

    Public Function Get_ZZoneName(ByVal ZZoneNr As Byte, ByRef ZZoneName As String) As Integer
        ZZoneName = Get_ZZoneNameI(ZZoneNr, Get_ZZoneName)
    End Function

    ''' <summary>
    ''' Returns the Beschreibung of a time zone, or an empty string with xErr set when it is
    ''' missing.
    ''' </summary>
    Private Function Get_ZZoneNameI(ByVal ZZoneNr As Byte, ByRef xErr As Integer) As String
        Dim xStr As String = "" 'NVL
        If Not CheckConnect2(xErr) Then Get_ZZoneNameI = "" : Exit Function
        If Not app_Get_Field("quadalin.Zeitzonen", "Beschreibung", "where ZeitzonenNr=" + CStr(ZZoneNr), "", False, xStr, xErr) Then
            Get_ZZoneNameI = "" : Exit Function
        End If
        Get_ZZoneNameI = xStr
    End Function

    Public Function ZZoneDelete(ByVal ZZoneNr As Byte, ByVal abfragen As Boolean) As Integer
        Dim xErr As Integer
        If Not ZZoneDeleteI(ZZoneNr, abfragen, xErr) Then ZZoneDelete = xErr Else ZZoneDelete = 0
    End Function

    ''' <summary>
    ''' Deletes a time zone through Delete_Zeitzone. When the list shows time zones, its entries are
    ''' removed from lv2 and lv1 afterwards. The list key is "Z-" plus the number padded to three
    ''' digits; for example, zone 5 gives "Z-005".
    ''' </summary>
    Private Function ZZoneDeleteI(ByVal ZZoneNr As Byte, ByVal abfragen As Boolean, ByRef xErr As Integer) As Boolean
        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_ZEITZONEN, ACCESS_DELETE, xErr) Then Exit Function

        Dim slvKey As String
        slvKey = "Z-" & str0(ZZoneNr, 3)
        Dim i As Integer = -1
        Dim VwName As String = ""
        Dim StckResult As Boolean

        With els5F.lv2
            If .Tag = "Key_Zeitzonen" Then
                If .ItemExists(slvKey) Then
                    i = .ListItems.Item(slvKey).Index
                    VwName = TVLV_FCT.tvlvZzoneKey(slvKey)
                End If
            End If
        End With
        IsRemoteApplication = True
        StckResult = Delete_Zeitzone(slvKey, abfragen, True)
        IsRemoteApplication = ELS_NoVisible
        If StckResult Then
            If i >= 0 Then
                Dim ilv As Integer
                On Error Resume Next
                els5F.lv2.ListItems.RemoveAt(i)
                If els5F.lv1.ItemExists(VwName) Then
                    ilv = els5F.lv1.ListItems.Item(VwName).Index
                    els5F.lv1.ListItems.RemoveAt(ilv)
                End If
            End If
        End If
        If Not StckResult Then
            enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
        End If
        ZZoneDeleteI = True 'Return TRUE
    End Function

    Public Function ZZoneInsert(ByVal abfragen As Boolean, ByRef ZZoneNr As Byte, ByRef ZZoneDesc As String, ByRef ZeitenString As String, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not ZZoneInsertI(abfragen, ZZoneNr, ZZoneDesc, ZeitenString, ClientUid, DoCommit, xErr) Then ZZoneInsert = xErr Else ZZoneInsert = 0
    End Function

    ''' <summary>
    ''' Creates a time zone, either interactively or from parameters. With abfragen, the
    ''' Insert_Zeitzone dialog runs and Beschreibung and ZeitenString are read back. The parameter
    ''' path requires a zone number from 1 to 31, a valid ZeitenString and a free number, then
    ''' inserts a placeholder row and sets description and times through Set_ZZoneFeldXI without
    ''' committing. One commit or rollback covers all three writes.
    ''' </summary>
    Private Function ZZoneInsertI(ByVal abfragen As Boolean, ByRef ZZoneNr As Byte, ByRef ZZoneDesc As String, _
                                  ByRef ZeitenString As String, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim xStr As String = "" 'NVL
        Dim xfield As String
        Dim xwhere As String
        Dim Uid As String
        Dim MinCiiVal(5) As Integer
        Dim starin As Integer
        Dim MinCiiEmpty(2) As Boolean
        Dim StringOkay As Boolean
        Dim i As Integer
        Dim ErrFound As Boolean

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not AccessCheck(ZGR_ZEITZONEN, ACCESS_INSERT, xErr) Then Exit Function

        Dim MinimizedForm As Boolean
        If abfragen Then
            MinimizedForm = (els5F.WindowState = FormWindowState.Minimized)
            If MinimizedForm Then els5F.WindowState = FormWindowState.Normal
            If Not ELS_NoVisible Then : SetForegroundWindow(els5F.Handle.ToInt32)
            End If

            IsRemoteApplication = True
            Call Select_RootItem("tvlv-zzone")
            Call DoEvents(False)

            If Not ELS_NoVisible Then
                With els5F
                    If .lv1.Visible Then
                        Call xSetFocus(.lv1, False)
                    ElseIf .lv2.Visible Then
                        Call xSetFocus(.lv2, False)
                    End If
                End With
            End If

            Dim InsertedOk As Boolean = Insert_Zeitzone()
            If InsertedOk Then
                ZZoneNr = CByte(zeitzoneF.ZZoneNr)
                xfield = "Beschreibung"
                ' The dialog's number comes from zeitzoneF.ZZoneNr. Any read error after the
                ' dialog turns into app_OtherError.
                ZZoneDesc = Get_ZZoneFeldXI(ZZoneNr, xfield, xErr)
                InsertedOk = (xErr = 0)
                If InsertedOk Then
                    xfield = "ZeitenString"
                    ZeitenString = Get_ZZoneFeldXI(ZZoneNr, xfield, xErr)
                    InsertedOk = (xErr = 0)
                End If
            End If

            IsRemoteApplication = ELS_NoVisible
            If MinimizedForm Then
                Call Pause(200)
                els5F.WindowState = FormWindowState.Minimized
            End If
            If InsertedOk Then
                ZZoneInsertI = True
            Else
                enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr
            End If
        Else
            'PURE PARAMETER-CALL
            Select Case ZZoneNr
                Case 1 To 31

                Case Else
                    enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
            End Select

            'START: EINGABE DATEN NEU CHECKEN
            StringOkay = (Len(ZeitenString) = 168)
            ' ZeitenString is 168 digits: 7 days, each with 6 values of 4 digits (7 × 6 × 4 =
            ' 168). Any non-digit fails.
            If StringOkay Then
                For i = 1 To Len(ZeitenString)
                    Select Case Mid$(ZeitenString, i, 1)
                        Case "0" To "9"
                        Case Else
                            StringOkay = False : Exit For
                    End Select
                Next
            End If

            If StringOkay Then

                ' Each day's six values form three start/end pairs, and a pair of two zeros is
                ' empty. A day that is not entirely empty needs a non-empty first pair with end
                ' above start. An empty second pair requires an empty third pair, and the values
                ' must rise strictly through every pair in use. For example, "0800120013001700"
                ' followed by "00000000" passes, since 800 < 1200 < 1300 < 1700 and the third pair
                ' is empty.
                i = 1
                For starin = 1 To 7
                    MinCiiVal(0) = valI(Mid$(ZeitenString, i, 4)) : i += 4
                    MinCiiVal(1) = valI(Mid$(ZeitenString, i, 4)) : i += 4
                    MinCiiVal(2) = valI(Mid$(ZeitenString, i, 4)) : i += 4
                    MinCiiVal(3) = valI(Mid$(ZeitenString, i, 4)) : i += 4
                    MinCiiVal(4) = valI(Mid$(ZeitenString, i, 4)) : i += 4
                    MinCiiVal(5) = valI(Mid$(ZeitenString, i, 4)) : i += 4

                    MinCiiEmpty(0) = (MinCiiVal(0) = 0 AndAlso MinCiiVal(1) = 0)
                    MinCiiEmpty(1) = (MinCiiVal(2) = 0 AndAlso MinCiiVal(3) = 0)
                    MinCiiEmpty(2) = (MinCiiVal(4) = 0 AndAlso MinCiiVal(5) = 0)

                    If Not MinCiiEmpty(0) OrElse Not MinCiiEmpty(1) OrElse Not MinCiiEmpty(2) Then
                        If MinCiiVal(1) = 0 Then : StringOkay = (False) : Exit For
                        End If
                        If MinCiiVal(1) <= MinCiiVal(0) Then : StringOkay = (False) : Exit For
                        End If
                        If MinCiiEmpty(1) Then
                            If Not MinCiiEmpty(2) Then
                                StringOkay = False : Exit For
                            Else
                                ' Only the first pair is set, so the day is valid and its
                                ' remaining checks are skipped.
                                GoTo NextZsp
                            End If
                        End If

                        If MinCiiVal(2) <= MinCiiVal(1) Then : StringOkay = (False) : Exit For
                        End If
                        If MinCiiVal(3) <= MinCiiVal(2) Then : StringOkay = (False) : Exit For
                        End If
                        If Not MinCiiEmpty(2) Then 'zweite prüfen
                            If MinCiiVal(4) <= MinCiiVal(3) Then : StringOkay = (False) : Exit For
                            End If
                            If MinCiiVal(5) <= MinCiiVal(4) Then : StringOkay = (False) : Exit For
                            End If
                        End If
                    End If
NextZsp:
                Next
            End If

            If Not StringOkay Then
                enumAppErr = FunctionResult.app_IllegalValue : xErr = enumAppErr : Exit Function
            End If

            Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

            xfield = "ZeitzonenNr"
            xwhere = using1I("where ZeitzonenNr=#", (ZZoneNr))
            If app_Get_Field("quadalin.Zeitzonen", _
                             xfield, xwhere, "", False, xStr, xErr) = False Then
                If enumAppErr <> FunctionResult.app_NotFound Then
                    Exit Function
                End If
            End If

            ' The zone number is already taken: app_ItemAlreadyExists.
            If xStr <> "" Then
                enumAppErr = FunctionResult.app_ItemAlreadyExists : xErr = enumAppErr : Exit Function
            End If

            IsRemoteApplication = True
            StringOkay = (Insert_Zeitzone_Dummy(ZZoneNr, Uid, False))
            IsRemoteApplication = ELS_NoVisible
            If Not StringOkay Then
                xErr = 5 : ErrFound = True
            Else
                'CHANGE_ZZONE1:
                xfield = "Beschreibung"
                Dim d1 As String
                d1 = DATABASE.CheckSql(ZZoneDesc, True)
                ' Journal text for the description: "5 : " joined by AddByComma with "Zeitzone: 5
                ' -> <description>".
                Dim OldP As String = CStr(ZZoneNr) & " : "
                Dim NewP As String = using1I("Zeitzone: #", ZZoneNr)
                OldP = AddByComma(OldP, using2S("# -> #", NewP, ZZoneDesc))
                IsRemoteApplication = True
                StringOkay = (Set_ZZoneFeldXI(ZZoneNr, xfield, d1, OldP, Uid, False, xErr))
                IsRemoteApplication = False
                If Not StringOkay Then
                    ErrFound = True
                Else
                    xfield = "ZeitenString"
                    d1 = ZeitenString
                    IsRemoteApplication = True
                    StringOkay = (Set_ZZoneFeldXI(ZZoneNr, xfield, d1, "", "", False, xErr))
                    IsRemoteApplication = False
                    If Not StringOkay Then
                        ErrFound = True
                    End If
                End If
            End If

            If ErrFound Then
                If DoCommit Then Call app_Rollback()
            Else
                If Not DoCommit OrElse app_CommitI(xErr) Then
                    ZZoneInsertI = True
                End If
            End If
        End If
    End Function

    Public Function ZZoneSelect(ByVal ZZoneNr As Byte, ByVal ShowForm As Boolean) As Integer
        Dim xErr As Integer
        If Not ZZoneSelectI(ZZoneNr, ShowForm, xErr) Then ZZoneSelect = xErr Else ZZoneSelect = 0
    End Function

    ''' <summary>
    ''' Selects a time zone in the main form's time zone list and opens its edit form when ShowForm
    ''' is set. If the item is not found, the tree is switched to the root and back to the time zone
    ''' node to rebuild the list, and the selection is tried once more.
    ''' </summary>
    Private Function ZZoneSelectI(ByVal ZZoneNr As Byte, ByVal ShowForm As Boolean, ByRef xErr As Integer) As Boolean
        Dim Selected As Boolean

        If ELS_NoVisible Then
            If Not ShowForm OrElse DO_SILENTMODE Then
                enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr : Exit Function
            End If
        End If

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function

        If els5F.WindowState = FormWindowState.Minimized Then
            els5F.WindowState = FormWindowState.Normal
        End If

        If Not ELS_NoVisible Then : SetForegroundWindow(els5F.Handle.ToInt32)
        End If

        IsRemoteApplication = True

        Call Select_RootItem("tvlv-zzone")
        Call DoEvents(False)
        With els5F
            If Not ELS_NoVisible Then
                If .lv1.Visible Then
                    Call xSetFocus(.lv1, False)
                ElseIf .lv2.Visible Then
                    Call xSetFocus(.lv2, False)
                End If
            End If

            ' The key has the form tvlv-zzone_<number>, without padding; for example, zone 5 gives
            ' "tvlv-zzone_5".
            Dim SelectKey As String = "tvlv-zzone_" & CStr(ZZoneNr)
            .lv1.SelectKeyItem(SelectKey, False, False, True)
            Selected = (.lv1.SelectCount > 0)
            If Not Selected Then
                Call Select_RootItem("tvlv-root")
                Call DoEvents(False)
                Select_RootItem("tvlv-zzone")
                Call DoEvents(False)

                .lv1.SelectKeyItem(SelectKey, False, False, True)
                Selected = (.lv1.SelectCount > 0)
            End If
            If Selected Then
                els5F.lv1.DoClick(True)
                Call DoEvents(False)
                If .lv2.SelectedItem IsNot Nothing Then
                    If ShowForm Then
                        Call Edit_Zeitzone(ZZoneNr)
                    End If
                End If
            End If
        End With

        IsRemoteApplication = ELS_NoVisible

        If Not Selected Then
            enumAppErr = FunctionResult.app_OtherError : xErr = enumAppErr : Exit Function
        End If
        ZZoneSelectI = True 'Return TRUE
    End Function

    Public Function Get_ZZoneFeldX(ByVal ZZoneNr As Byte, ByVal xfield As String, ByRef ZZoneFeldX As String) As Integer
        ZZoneFeldX = Get_ZZoneFeldXI(ZZoneNr, xfield, Get_ZZoneFeldX)
    End Function

    ''' <summary>
    ''' Reads time zone columns. ZZoneNr 0 allows a where clause appended to xfield, split as in
    ''' Get_StammFeldXI, and an empty value is returned with app_NoError. The rights check uses the
    ''' literal area 2 with mask 1.
    ''' </summary>
    Private Function Get_ZZoneFeldXI(ByVal ZZoneNr As Byte, ByVal xfield As String, ByRef xErr As Integer) As String
        Dim ZZoneFeldX As String = "" 'NVL
        Dim xwhere As String
        If Not CheckConnect2(xErr) Then Get_ZZoneFeldXI = "" : Exit Function
        If Not AccessCheck(2, 1, xErr) Then Get_ZZoneFeldXI = "" : Exit Function
        If ZZoneNr = 0 Then
            Dim i As Integer
            i = InStr(xfield, " where ", CompareMethod.Text)
            If i = 0 Then xwhere = "" Else xwhere = Mid$(xfield, i + 1) : xfield = Mid$(xfield, 1, i - 1)
        Else
            xwhere = "where ZeitzonenNr=" + CStr(ZZoneNr)
        End If
        If app_Get_Field("quadalin.Zeitzonen", xfield, xwhere, "", False, ZZoneFeldX, xErr) = False Then
            enumAppErr = xErr
            If enumAppErr = FunctionResult.app_NotFound Then xErr = FunctionResult.app_NoError : Get_ZZoneFeldXI = "" : Exit Function
        End If
        Get_ZZoneFeldXI = ZZoneFeldX
    End Function

    Public Function Set_ZZoneFeldX(ByVal ZZoneNr As Byte, ByVal xfield As String, ByVal xset As String, _
                                   ByVal journal As String, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not Set_ZZoneFeldXI(ZZoneNr, xfield, xset, journal, ClientUid, DoCommit, xErr) Then Set_ZZoneFeldX = xErr Else Set_ZZoneFeldX = 0
    End Function

    ''' <summary>
    ''' Writes one time zone column as a quoted, escaped literal. A second update then sets the
    ''' change time through now(*) and records the changing user, and only this second update gets
    ''' DoCommit. A failed first update always rolls back; a failed second update rolls back only
    ''' with DoCommit.
    ''' </summary>
    Private Function Set_ZZoneFeldXI(ByVal ZZoneNr As Byte, ByVal xfield As String, ByVal xset As String, _
                                     ByVal journal As String, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim zgr1 As Boolean
        Dim zgr2 As String
        Dim Uid As String

        If Not CheckConnect2(xErr) Then Exit Function
        If Not CheckActiveForm(xErr) Then Exit Function
        If Not CheckFeldX(xfield, xErr) Then Exit Function
        zgr1 = (ZUGRIFFSRECHT(2) And 4) > 0
        If Not zgr1 Then
            enumAppErr = FunctionResult.app_NoPermission : xErr = enumAppErr : Exit Function
        End If

        Uid = DATABASE.CheckSql(StringMaxChars(ClientUid, 20), True)

        IsRemoteApplication = True
        zgr2 = xfield & "=" & AddHk(DATABASE.CheckSql(xset, True))
        zgr1 = Update_ZZoneFeldX(ZZoneNr, zgr2, journal, Uid, False)
        If zgr1 Then
            zgr2 = "LetzteAenderung_am=now(*),LetzteAenderung_von=" & AddHk(Uid)
            zgr1 = Update_ZZoneFeldX(ZZoneNr, zgr2, "", Uid, DoCommit)
            If Not zgr1 Then
                If DoCommit Then Call app_Rollback()
            End If
        Else
            Call app_Rollback()
        End If
        IsRemoteApplication = ELS_NoVisible

        If Not zgr1 Then
            enumAppErr = FunctionResult.app_DatabaseError : xErr = enumAppErr : Exit Function
        Else
            Set_ZZoneFeldXI = True
        End If
    End Function

    Public Function Get_NextGueltigX(ByVal StammNr As Integer, ByRef GUvon As String, ByRef GUbis As String) As Integer
        Dim xErr As Integer
        If Not Get_NextGueltigXI(StammNr, GUvon, GUbis, xErr) Then Get_NextGueltigX = xErr Else Get_NextGueltigX = 0
    End Function

    Private Function Get_NextGueltigXI(ByVal StammNr As Integer, ByRef GUvon As String, ByRef GUbis As String, ByRef xErr As Integer) As Boolean
        Dim xStr As String = "" 'NVL
        Dim xdatum As String = ""
        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
    End Function

    Public Function GueltigXInsert(ByVal StammNr As Integer, ByVal GUvon As String, ByVal GUbis As String, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not GueltigXInsertI(StammNr, GUvon, GUbis, ClientUid, DoCommit, xErr) Then GueltigXInsert = xErr Else GueltigXInsert = 0
    End Function

    Private Function GueltigXInsertI(ByVal StammNr As Integer, ByVal GUvon As String, ByVal GUbis As String, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim xStr As String = "" 'NVL
        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
    End Function

    Public Function GueltigXDelete(ByVal StammNr As Integer, ByVal GUvon As String, ByVal GUbis As String, ByVal ClientUid As String, ByVal DoCommit As Boolean) As Integer
        Dim xErr As Integer
        If Not GueltigXDeleteI(StammNr, GUvon, GUbis, ClientUid, DoCommit, xErr) Then GueltigXDelete = xErr Else GueltigXDelete = 0
    End Function

    Private Function GueltigXDeleteI(ByVal StammNr As Integer, ByVal GUvon As String, ByVal GUbis As String, ByVal ClientUid As String, ByVal DoCommit As Boolean, ByRef xErr As Integer) As Boolean
        Dim xStr As String = "" 'NVL
        enumAppErr = FunctionResult.app_NotAllowed : xErr = enumAppErr
    End Function

    ''' <summary>
    ''' Waits msec milliseconds while processing messages in a loop. The start tick and duration
    ''' live in PauseTimer's static variables, which every caller shares.
    ''' </summary>
    Private Sub Pause(ByVal msec As Integer)
        Call PauseTimer(msec, 1)
        Do
            If PauseTimer(0, 2) Then Exit Do
            Call DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' Mode 1 starts the timer and mode 2 reports whether it has run out. A tick count below the
    ''' start value, as after a wrap-around, also ends the wait. For example, started at tick 1000
    ''' with 200, mode 2 returns False at tick 1150 and True at tick 1200.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static t0 As Integer
        Static t1 As Integer
        Dim xTime As Integer
        Select Case mode
            Case 1
                t0 = Get_TickCount() : t1 = msec
            Case 2
                xTime = Get_TickCount()
                If t0 > xTime OrElse xTime - t0 >= t1 Then t1 = 0 : PauseTimer = True
        End Select
    End Function

    ''' <summary>
    ''' Starts the services for a client program and, unless invisible, shows the login form. It
    ''' refuses with 8 inside the els5 application itself. If AppTitle is already set, only a
    ''' visible instance whose main form is not showing may continue to the login form; anything
    ''' else returns 13. A failed MainInit returns 12.
    ''' </summary>
    Public Function ELS_MainInit(ByVal CommandPara As String) As Integer
        Dim xErr As Integer
        Dim xbool As Boolean
        Dim xint As Integer
        If My.Application.Info.Title = "els5" Then
            ELS_MainInit = 8 : Exit Function
        End If

        If AppTitle <> "" Then
            ' The switch is matched as a whole word by padding with spaces and upper-casing. For
            ' example, "a /novisible" becomes " A /NOVISIBLE " and matches, while "/NOVISIBLEX"
            ' does not.
            ELS_NoVisible = (InStr(" " & UCase$(CommandPara) & " ", " /NOVISIBLE ") > 0)
            If Not ELS_NoVisible Then
                ' When the UI is already started and the main form is not showing, CheckConnect2
                ' gives 2 (app_NotRunning), and the login form is shown again.
                Call CheckConnect2(xErr)
                If xErr = 2 Then GoTo CheckResult
            End If
            ELS_MainInit = 13 : Exit Function  'Invalid operation, services had been allready started.
        End If

        IsRemoteApplication = True
        xbool = MainInit(CommandPara)
        Call DoEvents(False)
        IsRemoteApplication = ELS_NoVisible
        If Not xbool Then ELS_MainInit = 12 : Exit Function  'Services-Start failure.

        If ELS_NoVisible Then
            ELS_MainInit = 0 : Exit Function
        End If
CheckResult:
        IsRemoteApplication = True
        loginF.Show()
        ' Waits up to 20 × 100 ms = 2 s for the login form to load, and returns 9 if it never
        ' does.
        For xint = 1 To 20
            Call Pause(100)
            If loginF_loaded Then
                ELS_MainInit = 0 : Exit Function
            End If
        Next
        ELS_MainInit = 9 'Invalid operation, Login window is not active.
    End Function

    ''' <summary>
    ''' Selects the tree node with the given key, expands it when it has children and collapses it
    ''' otherwise, then clicks the tree so the lists follow and scrolls the node into view. A
    ''' missing key only beeps.
    ''' </summary>
    Private Sub Select_RootItem(ByVal NodeKey As String)
        Dim Node As System.Windows.Forms.TreeNode
        With els5F.tv1
            Node = .FindNode(NodeKey)
            If Node Is Nothing Then Call BeepZ() : Exit Sub
            .NodeSelect(Node)
            If Node.GetNodeCount(False) > 0 Then
                NodeExpand(Node)
            Else
                Call NodeUnExpand(Node)
            End If
            .DoClick()
        End With
        Node.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Outside the els5 application, this clears every ConnectionInfo row, including row 0, and
    ''' counts the instance in els5ClientCount.
    ''' </summary>
    Private Sub ClassInitialize()
        Dim i As Integer
        If My.Application.Info.Title <> "els5" Then
            For i = 0 To MAX_CON
                ConnectionInfo(i, 0) = ""
                ConnectionInfo(i, 1) = ""
                ConnectionInfo(i, 2) = ""
            Next
            els5ClientCount += 1
        End If
    End Sub

    ''' <summary>
    ''' Lowers the count raised by ClassInitialize under the same title condition, and never lets it
    ''' fall below zero.
    ''' </summary>
    Private Sub ClassTerminate()
        If My.Application.Info.Title <> "els5" AndAlso els5ClientCount > 0 Then
            els5ClientCount -= 1
        End If
    End Sub

    ''' <summary>
    ''' Each new instance runs ClassInitialize, so outside els5 it starts with a cleared connection
    ''' table and is counted.
    ''' </summary>
    Public Sub New()
        ClassInitialize()
    End Sub

    ''' <summary>
    ''' Codes returned by the public methods. Several methods use the literal values directly (3, 5,
    ''' 6, 8, 9, 10, 12, 13, 14, 16 and 18), and these must stay in step with the members.
    ''' </summary>
    Private Enum FunctionResult As Integer
        app_NoError = 0
        app_Isbusy = 1
        app_NotRunning = 2
        app_NotFound = 3
        app_NoPermission = 4
        app_DatabaseError = 5
        app_IsNotMinimized = 6
        app_IllegalValue = 7
        app_NotAllowed = 8
        app_LoginNotActive = 9
        app_OtherError = 10
        app_ItemAlreadyExists = 11
        app_InitError = 12
        app_InitAlreadyDone = 13
        app_LoginFailed = 14
        app_NotLoggedIn = 15
        app_TooMuchConnections = 16
        app_MoreDataAvailable = 17
        app_DatabaseNotFound = 18
    End Enum

End Class
