' Runs the login dialog for the application: it checks the entered user name, checks the ODBC data
' sources when MSSQL is used, connects, then hands over to the main form els5F. A successful login
' hides the form and starts els5Timer, so els5F is shown after the click handler has returned.
' Ending the dialog always goes through Unload, which starts ExitTimer; the timer then closes the
' form or exits the application. UnloadMode is shared state that tells FormClosing whether a close
' came from the user, so it can be cancelled and routed through Unload, or from the code, so it is
' let through. xTry limits failed attempts per showing and is reset in loginF_Shown.
Option Strict Off
Option Explicit On
Friend Class loginF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Delays the real close by one timer tick, so it runs outside the current event, for example
    ''' outside a FormClosing whose close has just been cancelled.
    ''' </summary>
    Private WithEvents ExitTimer As New Timer
    ''' <summary>
    ''' It is ulLoading during Load and ulUser while the form is shown. It is ulOk after a
    ''' successful login and ulUnload once Unload has started; only ulUser makes FormClosing cancel
    ''' the close.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Counts failed connect attempts since the form was last shown.
    ''' </summary>
    Dim xTry As Integer

    ''' <summary>
    ''' Backing field for MousePointer; it holds the last code assigned, even one that was rejected.
    ''' </summary>
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Set once the last user name has been loaded from the saved settings, so later showings keep
    ''' what the box holds.
    ''' </summary>
    Dim InitDone As Boolean

    '--------------------------------------------------------------------------------
    Public Sub Unload()
        If Me.Visible Then
            Call Stop_els5db()
            DATABASE.HLI = Nothing
        End If

        UnloadMode = UnloadModeEnum.ulUnload
        ExitTimer.Interval = 100
        ExitTimer.Enabled = True
    End Sub

    '====================================================================
    Private Property MousePointer() As Integer
        '====================================================================
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value

            ' Maps the numeric pointer codes to WinForms cursors; the field is stored before the
            ' check, so a rejected code still remains in FormMousePtr.
            Select Case FormMousePtr
                Case 0 ' default
                    Me.Cursor = Cursors.Default
                Case 11 ' hourglass
                    Me.Cursor = Cursors.WaitCursor
                Case 13 ' arrow and hourglass
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    ' Any code other than 0, 11 or 13 raises runtime error 5.
                    Err.Raise(5)
            End Select
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' PROCEDURE : DoLogin
    ' DateTime  : 22.01.24
    ' Purpose   : automatic Login 
    '---------------------------------------------------------------------------------------
    Public Sub DoLogin(ByVal uid As String, ByVal pwd As String)
        ' Fills the boxes and calls the click handler directly, so an automatic login passes the
        ' same checks and try counting as a manual one. Refresh paints the text before the
        ' blocking connect.
        txtUsername.Text = uid
        txtUsername.Refresh()
        txtPassword.Text = pwd
        txtPassword.Refresh()
        cmdLogin_Click(cmdLogin, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Returns True when MSSQL is not in use or every check passes. Each failure returns the
    ''' default False, usually after a message; when the els5 DSN check fails while the system flag
    ''' is set, it returns False with no message.
    ''' </summary>
    Private Function MS_CheckOdbcDSN() As Boolean
        Dim odbc_dsn_name, odbc_dsn_name2, ermsg, server1, server2 As String
        Dim exist_sys1_odbc_dsn_name As Boolean
        Dim exist_usr1_odbc_dsn_name As Boolean

        If Not USE_MSSQL Then
            MS_CheckOdbcDSN = True
            Exit Function
        End If

        ' els5
        odbc_dsn_name = Replace(DB_START, ":els5", "-els5", 1, 1, CompareMethod.Text)
        If Not REGISTRY1.CheckIfOdbcDsnExists(odbc_dsn_name, exist_sys1_odbc_dsn_name, exist_usr1_odbc_dsn_name) Then
            If exist_sys1_odbc_dsn_name Then
                Exit Function
            End If

            ' xLG_PG = 1 selects the German messages; any other value selects English.
            If xLG_PG = 1 Then
                ermsg = USINGX.using1S("Die ODBC-Datenquelle (DSN): # wurde nicht gefunden.!", DATABASE.AddChr34(odbc_dsn_name))
            Else
                ermsg = using1S("ODBC Data Source (DSN): # has not been found.!", AddChr34(odbc_dsn_name))
            End If
            Call MsgBox1(ermsg, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        ' A user DSN takes precedence over a system DSN when the settings are read from the
        ' registry.
        Dim regi_key As Integer
        If exist_usr1_odbc_dsn_name Then
            regi_key = HKEY_CURRENT_USER
        Else
            regi_key = HKEY_LOCAL_MACHINE
        End If
        Dim sub_key As String
        sub_key = USINGX.using1S("SOFTWARE\ODBC\ODBC.INI\#", odbc_dsn_name)
        Dim value As String
        value = ""
        ' Any non-empty Trusted_Connection value counts as Windows authentication and fails the
        ' check.
        Call DECLARES.GetKeyValue(regi_key, sub_key, "Trusted_Connection", value)
        If value <> "" Then
            If xLG_PG = 1 Then
                ermsg = USINGX.using1S("In der ODBC-Datenquelle (DSN): # ist die 'Integrierte Windows Authentifizierung' aktiviert.!", DATABASE.AddChr34(odbc_dsn_name)) & vbCrLf
                ermsg = ermsg & "(Bitte auf SQL Server Authentifizierung mit Name und Kennwort ändern)"
            Else
                ermsg = using1S("ODBC Data Source (DSN): # - 'Integrated Windows authentication' is selected.!", AddChr34(odbc_dsn_name)) & vbCrLf
                ermsg = ermsg & "(Please change to SQL Server authentication with Name and Password)"
            End If
            Call MsgBox1(ermsg, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        ' Likewise, any non-empty Regional value fails the check.
        Call GetKeyValue(regi_key, sub_key, "Regional", value)
        If value <> "" Then
            If xLG_PG = 1 Then
                ermsg = USINGX.using1S("In der ODBC-Datenquelle (DSN): # ist 'Regionale Einstellungen benutzen' aktiviert.!", DATABASE.AddChr34(odbc_dsn_name)) & vbCrLf
                ermsg = ermsg & "(Bitte ändern)"
            Else
                ermsg = using1S("ODBC Data Source (DSN): # - 'Use regional settings' is selected.!", AddChr34(odbc_dsn_name)) & vbCrLf
                ermsg = ermsg & "(Please change)"
            End If
            Call MsgBox1(ermsg, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        Call GetKeyValue(regi_key, sub_key, "Server", value)
        If value = "" Then
            If xLG_PG = 1 Then
                ermsg = USINGX.using1S("In der ODBC-Datenquelle (DSN): # wurde der Eintrag: 'Server' nicht gefunden.!", DATABASE.AddChr34(odbc_dsn_name)) & vbCrLf
                ermsg = ermsg & "(Bitte überprüfen)"
            Else
                ermsg = using1S("ODBC Data Source (DSN): # - Entry: 'Server' has not been found.!", AddChr34(odbc_dsn_name)) & vbCrLf
                ermsg = ermsg & "(Please check)"
            End If
            Call MsgBox1(ermsg, MsgBoxStyle.Exclamation, "")
            Exit Function
        Else
            ' Local server names are normalised to the PC name so both DSNs can be compared.
            ' ".\INST" becomes PC_NAME & "\INST" (Mid from 2), and "(local)\INST" becomes PC_NAME
            ' & "\INST" (Mid from 8 keeps the backslash).
            If Mid(value, 1, 2) = ".\" Then
                server1 = PC_NAME & Mid(value, 2)
            ElseIf LCase(Mid(value, 1, 8)) = "(local)\" Then
                server1 = PC_NAME & Mid(value, 8)
            Else
                server1 = value
            End If
        End If

        ' els5-evt5
        odbc_dsn_name2 = Replace(DB_START, ":els5", "-evt5", 1, 1, CompareMethod.Text)
        sub_key = USINGX.using1S("SOFTWARE\ODBC\ODBC.INI\#", odbc_dsn_name2)
        ' The existence flags are refreshed by this call, so regi_key is chosen from the second
        ' DSN's location.
        If REGISTRY1.CheckIfOdbcDsnExists(odbc_dsn_name2, exist_sys1_odbc_dsn_name, exist_usr1_odbc_dsn_name) Then
            If exist_usr1_odbc_dsn_name Then
                regi_key = HKEY_CURRENT_USER
            Else
                regi_key = HKEY_LOCAL_MACHINE
            End If
            Call GetKeyValue(regi_key, sub_key, "Server", value)
            If value = "" Then
                If xLG_PG = 1 Then
                    ermsg = USINGX.using1S("In der ODBC-Datenquelle (DSN): # wurde der Eintrag: 'Server' nicht gefunden.!", DATABASE.AddChr34(odbc_dsn_name2)) & vbCrLf
                    ermsg = ermsg & "(Bitte überprüfen)"
                Else
                    ermsg = using1S("ODBC Data Source (DSN): # - Entry: 'Server' has not been found.!", AddChr34(odbc_dsn_name2)) & vbCrLf
                    ermsg = ermsg & "(Please check)"
                End If
                Call MsgBox1(ermsg, MsgBoxStyle.Exclamation, "")
                Exit Function
            Else
                If Mid(value, 1, 2) = ".\" Then
                    server2 = PC_NAME & Mid(value, 2)
                ElseIf LCase(Mid(value, 1, 8)) = "(local)\" Then
                    server2 = PC_NAME & Mid(value, 8)
                Else
                    server2 = value
                End If
            End If

            ' The comparison uses the normalised names, so ".\INST" and the matching PC_NAME &
            ' "\INST" are treated as the same server.
            If StrUnEqual(server1, server2) Then
                If xLG_PG = 1 Then
                    ermsg = USINGX.using2S("Fehler beim Vergleich der MSSQL-Servernamen in den ODBC-Datenquellen (DSN): # und #", DATABASE.AddChr34(odbc_dsn_name), DATABASE.AddChr34(odbc_dsn_name2)) & vbCrLf
                    ermsg = ermsg & using2S("(# ist ungleich #)", AddChr34(server1), AddChr34(server2))
                Else
                    ermsg = using2S("Error comparing MSSQL Server names - ODBC Data Sources (DSN): # und #", AddChr34(odbc_dsn_name), AddChr34(odbc_dsn_name2)) & vbCrLf
                    ermsg = ermsg & using2S("(# is unequal to #)", AddChr34(server1), AddChr34(server2))
                End If
                Call MsgBox1(ermsg, MsgBoxStyle.Exclamation, "")
                Exit Function
            End If
        End If

        ' Reached only when no check above has exited.
        MS_CheckOdbcDSN = True
    End Function

    '--------------------------------------------------------------------------------
    Private Function Get_LongDate() As String
        Dim s As String

' Retries the long-date format until it raises no error; the error handler is switched off again
' before returning.
REIN:
        On Error Resume Next
        s = Format(Today, "Long Date")
        If Err.Number <> 0 Then
            GoTo REIN
        End If
        On Error GoTo 0

        Get_LongDate = s
    End Function

    '--------------------------------------------------------------------------------
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Unload()
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub cmdLogin_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLogin.Click
        Dim IgnoreRetDone, Connected As Boolean

        ' A blank or all-space name is cleared and rejected without counting as a failed try.
        If Trim(txtUsername.Text) = "" Then
            txtUsername.Text = ""
            txtUsername.Focus()
            BeepZ()
            Exit Sub
        End If

        ' The stored name is trimmed and uppercased, while the reserved names are matched in lower
        ' case, so any casing such as "ElsZA" is refused.
        ELS_5.bediener = UCase(Trim(txtUsername.Text))
        Select Case LCase(ELS_5.bediener)
            Case "elsline", "elsza", "domelsdba"
                Call MsgBox1(using1S(LG(395), txtUsername.Text), MsgBoxStyle.Information, "")
                txtUsername.Focus()
                Exit Sub
        End Select
        ELS_5.kennwort = Trim(txtPassword.Text)

        UserConnName = ConnectionName()

        ' A DSN problem ends the dialog at once instead of counting as a failed try.
        If MS_CheckOdbcDSN() = False Then
            Call Unload()
            Exit Sub
        End If

        MousePointer = 11 ' hourglass
        ' AndAlso makes the configuration and user checks run only after a successful connect, and
        ' the user check only after the configuration loaded. The hourglass covers the whole
        ' chain.
        Connected = ConnectAsUser(ELS_5.bediener, ELS_5.kennwort, 0, IgnoreRetDone) AndAlso Get_ELS_Config() AndAlso Check_User(ELS_5.bediener)
        MousePointer = 0 ' default
        If Connected Then
            txtUsername.Text = ""
            txtPassword.Text = ""
            ' ulOk means a later close of this hidden form is not cancelled. The short els5Timer
            ' tick opens els5F after this handler returns.
            UnloadMode = UnloadModeEnum.ulOk

            Me.Hide()

            els5Timer.Interval = 10
            els5Timer.Enabled = True
        Else
            ' The counter is reset in loginF_Shown. Since xTry > 2 ends the dialog, the third
            ' failed connect closes it.
            ' A connection that the licence or user check refused is closed for the next try.
            If UserConnected Then DisconnectUser()
            xTry = xTry + 1

            If xTry > 2 Then
                Call MsgBox1(ELS_5.LG(1), MsgBoxStyle.Critical, "") 'Login not possible
                cmdEsc_Click(cmdEsc, New System.EventArgs())
            Else
                txtUsername.Focus()
            End If

        End If
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub loginF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help only when no Shift, Ctrl or Alt is held.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode

                Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(0)
            End Select
        End If
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub loginF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim m_SavePath As String

        ' Builds the title from the base caption kept in Tag by Load, so repeated showings do not
        ' stack the version text.
        Text = CStr(Me.Tag) & " - V" & CStr(ELS_5.AppVersionMajor) & "." & CStr(ELS_5.AppVersionMinor) & "." & CStr(ELS_5.AppVersionBuild) & "." & CStr(ELS_5.AppVersionRevision)
        Me.Refresh()
        ' Each showing starts with three fresh attempts.
        xTry = 0
        Call DECLARES.SetForegroundWindow(Me.Handle.ToInt32)

        ' The last user is restored only into an empty box, either on the first showing or when
        ' EngineSelection is set. The setting is kept per DB_SERV value.
        If txtUsername.Text = "" AndAlso (Not InitDone Or ELS_5.EngineSelection) Then
            InitDone = True
            m_SavePath = ELS_5.DB_SERV & "_LastUser"
            txtUsername.Text = GetSetting(AppTitle, "Settings", m_SavePath, "")
        End If

        If txtUsername.Text = "" Then
            txtUsername.Focus()
        Else
            txtPassword.Focus()
        End If

        ' From here on, a close by the user is intercepted in FormClosing.
        UnloadMode = UnloadModeEnum.ulUser

    End Sub

    '--------------------------------------------------------------------------------
    Private Sub loginF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' loginF_loaded makes the setup run once per form instance; Disposed clears it again.
        If ELS_5.loginF_loaded Then Exit Sub

        ELS_5.loginF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        Me.CenterToScreen()
        ' Tag keeps this base caption for loginF_Shown.
        Text = ELS_5.LG(2) & " " & AppTitle
        Me.Tag = CStr(Text)

        lblUsername.Text = ELS_5.LG(3) & " :"
        lblPassword.Text = ELS_5.LG(4) & " :"
        txtUsername.DefaultForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
        txtPassword.DefaultForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)

        cmdLogin.Text = ELS_5.LG(5)
        cmdEsc.Text = ELS_5.LG(6)

        Call pause(200)

    End Sub

    ''' <summary>
    ''' A close by the user is cancelled and turned into Unload; the timer's later Close then runs
    ''' with ulUnload and goes through.
    ''' </summary>
    Private Sub loginF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = UnloadModeEnum.ulUser Then
            Call Unload()
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing the flag lets a new instance run its Load setup again.
    ''' </summary>
    Private Sub loginF_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ELS_5.loginF_loaded = False
    End Sub


    '------------------Form PREVIEW----------------------------------
    ' TAB
    ' ENTER   CR (vkReturn)
    ' LF (vbKeyLineFeed)
    ' CTRL-ENTER (vbKeyEnter), LF (vbKeyLineFeed)
    Private Sub txtPassword_KeyPressX(ByRef KeyAscii As Integer) Handles txtPassword.KeyPressX
        Select Case KeyAscii
            ' Enter in the password box moves focus to the button and starts the login, the same
            ' as a click.
            Case 13  ' VK_RETURN
                Call cmdLogin.Focus()
                Call cmdLogin_Click(cmdLogin, New System.EventArgs())
                KeyAscii = 0 ' no beep
            Case Else
        End Select
    End Sub

    '====================================================================
    Private Sub txtUsername_KeyPressX(ByRef KeyAscii As Integer) Handles txtUsername.KeyPressX
        '====================================================================
        ' TAB
        ' ENTER   CR (vkReturn)
        ' LF (vbKeyLineFeed)
        ' CTRL-ENTER (vbKeyEnter), LF (vbKeyLineFeed)
        Select Case KeyAscii
            ' Enter in the user box only moves to the password box; it does not start the login.
            Case 13  ' VK_RETURN
                Call txtPassword.Focus()
                KeyAscii = 0 ' no beep
            Case Else
        End Select

    End Sub
    '--------------------------------------------------------------------------------
    Private Sub ExitTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitTimer.Tick
        ' Disabled first so the exit runs only once. A remote application closes just this form;
        ' otherwise the whole application exits.
        ExitTimer.Enabled = False
        If ELS_5.IsRemoteApplication Then
            Me.Close()
        Else
            System.Windows.Forms.Application.Exit()
        End If
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub els5Timer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles els5Timer.Tick
        ' One-shot: the timer is disabled before els5F is shown, so the main form is opened only
        ' once per successful login.
        els5Timer.Enabled = False

        els5F.Show()

    End Sub
End Class
