' Connects application startup and network-availability events to the ONLINE1 state, and supplies
' shared helpers for strings, screen units and the database service. Startup runs ONLINE1.MainInit
' first and cancels the run if it fails. Otherwise it either makes area configuration the main
' form or records the initial network state, which the availability handler then keeps current
' through NetworkAvailable and NetworkStateChanged. Check_ASANYservice takes the service name from
' the ELS5 ini file, looks it up through SP_FindInstalledService, and starts the service when it
' is stopped, reporting the outcome through its ByRef status.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace My
#Region "Startup code"

    Partial Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' A failed MainInit sets e.Cancel, so no main form is shown and the application ends.
            If Not ONLINE1.MainInit Then
                e.Cancel = True
                Return
            End If

            ' In area-configuration mode the network state is left unset, because this Return
            ' skips the two lines below.
            If ONLINE1.DoAreaConfig Then Me.MainForm = areaconfigF : Return
            ONLINE1.NetworkAvailable = My.Computer.Network.IsAvailable()
            ' Starting offline counts as a state change, so consumers of NetworkStateChanged react
            ' to it once. Starting online leaves the flag False.
            ONLINE1.NetworkStateChanged = Not ONLINE1.NetworkAvailable

        End Sub

        Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
            ONLINE1.NetworkAvailable = e.IsNetworkAvailable
            ' Any availability event raises the flag, whatever the direction of the change. The
            ' new state is in NetworkAvailable.
            ONLINE1.NetworkStateChanged = True
        End Sub

    End Class

#End Region

End Namespace

Module FUNCTIONS

    Private ScrMousePtr As Integer      ' <-- Standard Mousepointer in screen 


    ''' <summary>
    ''' Measures the string's pixel width in the control's font. If measuring fails, it falls back
    ''' to 7 pixels per character, so "abc" gives 21.
    ''' </summary>
    Public Function TextWidth(ByVal ctrl As Control, ByVal s As String) As Integer
        On Error GoTo L1
        Dim g As System.Drawing.Graphics = ctrl.CreateGraphics
        Dim SizeF As New System.Drawing.SizeF
        SizeF = g.MeasureString(s, ctrl.Font)
        g.Dispose()
        Return CInt(SizeF.Width)
L0:
        Exit Function

L1:
        If DebugOn Then
            MsgBox(using1S("Error in function TextWidth(#)", s) & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        End If
        TextWidth = Len(s) * 7                ' <-- Approx only
        Resume L0
    End Function


    ''' <summary>
    ''' Accepts only the VB6 pointer codes 0, 11 and 13 and maps them to WinForms cursors. The value
    ''' is stored before it is checked, so an unlisted code is kept and error 5 is raised.
    ''' </summary>
    Public Property ScreenMousePointer() As Integer
        Get
            Return ScrMousePtr
        End Get

        Set(ByVal Enabled As Integer)
            ScrMousePtr = Enabled
            Select Case ScrMousePtr
                ' vbDefault
                Case 0
                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default


                    ' vbHourglass
                Case 11
                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

                    ' vbArrowHourglass
                Case 13
                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.AppStarting

                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Shortens to MaxChars with ".." as the last two characters: "abcdef" with 5 gives "abc..". A
    ''' MaxChars below 3 always gives "..", except for an empty input, which stays "".
    ''' </summary>
    Public Function StringMaxChars(ByVal s As String, ByVal MaxChars As Integer) As String
        Dim ret As String
        Dim lens As Integer = Len(s)

        If lens = 0 Then
            StringMaxChars = ""
        ElseIf MaxChars < 3 Then
            StringMaxChars = ".."
        Else
            If lens > MaxChars Then
                ret = Mid(s, 1, MaxChars - 2) : ret = ret & ".."
            Else
                ret = s
            End If
            StringMaxChars = ret
        End If
    End Function

    ''' <summary>
    ''' Adds a double quote only on the side that lacks one: abc" becomes "abc". An empty string
    ''' becomes two quotes.
    ''' </summary>
    Public Function AddChr34(ByVal s As String) As String
        Dim ret As String

        If s = "" Then
            AddChr34 = Chr(34) & Chr(34)
        Else
            If Left(s, 1) <> Chr(34) Then ret = Chr(34) & s Else ret = s
            If Right(s, 1) <> Chr(34) Then ret = ret & Chr(34)
            AddChr34 = ret
        End If
    End Function

    ''' <summary>
    ''' Adds "&lt;" and "&gt;" only where missing. Empty input becomes "&lt;?&gt;" so the result is
    ''' never bare brackets.
    ''' </summary>
    Public Function AddHdLR(ByVal s As String) As String
        Dim ret As String

        If s = "" Then
            AddHdLR = "<?>"
        Else
            If Left(s, 1) <> "<" Then ret = "<" & s Else ret = s
            If Right(s, 1) <> ">" Then ret = ret & ">"
            AddHdLR = ret
        End If
    End Function

    ''' <summary>
    ''' Works like AddChr34 but with single quotes. Empty input gives two single quotes.
    ''' </summary>
    Public Function AddHk(ByVal s As String) As String
        Dim ret As String

        If s = "" Then
            AddHk = Chr(39) & Chr(39)
        Else
            If Left(s, 1) <> Chr(39) Then ret = Chr(39) & s Else ret = s
            If Right(s, 1) <> Chr(39) Then ret = ret & Chr(39)
            AddHk = ret
        End If
    End Function

    ''' <summary>
    ''' Changes the caller's variable in place and leaves an empty path empty, so no root "\" is
    ''' created. Add_BS is the returning variant.
    ''' </summary>
    Public Sub AddBS(ByRef f As String)
        If f <> "" Then
            If Right(f, 1) <> "\" Then
                f = f & "\"
            End If
        End If
    End Sub

    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then
            Add_BS = ""
        ElseIf Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function

    ''' <summary>
    ''' Returns exactly w characters. Shorter input is padded with spaces ("ab" with 4 gives "ab
    ''' "). Longer input is cut and marked with dots, for example "abcdefgh" with 6 gives "abc...".
    ''' </summary>
    Public Function fmStrL(ByVal s As String, ByVal w As Integer) As String
        Dim lens As Integer = Len(s)

        If lens = w Then
            fmStrL = s
        ElseIf lens > w Then
            Select Case w
                Case 0
                    fmStrL = ""
                Case 1
                    fmStrL = Mid(s, 1, 1)
                Case 2
                    fmStrL = Mid(s, 1, 1) & "."
                Case 3
                    fmStrL = Mid(s, 1, 2) & "."
                Case 4
                    fmStrL = Mid(s, 1, 2) & ".."
                Case Else
                    fmStrL = Mid(s, 1, w - 3) & "..."
            End Select
        Else
            fmStrL = Left(s & Space(w), w)
        End If
    End Function

    ''' <summary>
    ''' Only when both parts are non-empty is the second part put in parentheses after the first,
    ''' using the "#" placeholders of using2S.
    ''' </summary>
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        ElseIf s1 = "" Then
            Format2 = s2
        Else
            Format2 = using2S("# (#)", s1, s2)
        End If
    End Function

    ''' <summary>
    ''' Stops at the first NUL character (vbNullChar), wherever it is: "A1" & vbNullChar & "B" gives
    ''' "A1". Without a NUL the whole string is returned.
    ''' </summary>
    Public Function RemoveEndingNull(ByVal sxx As String) As String
        Dim s1 As String, ss As String = "", i As Integer

        For i = 1 To Len(sxx)
            s1 = Mid(sxx, i, 1)
            If s1 = vbNullChar Then Exit For
            ss = ss & s1
        Next i

        RemoveEndingNull = ss
    End Function

    Public Sub incrI(ByRef i As Integer, Optional ByVal xvalue As Integer = 1)
        ' An overflow is swallowed, so i keeps its old value instead of raising an error.
        On Error Resume Next
        i = i + xvalue
        On Error GoTo 0
    End Sub


    '---Pixelgrösse Bildschirm
    Public Function ScreenWidth() As Integer
        ScreenWidth = Windows.Forms.Screen.PrimaryScreen.Bounds.Width ' Pixelgrösse
    End Function

    Public Function ScreenHeight() As Integer
        ScreenHeight = Windows.Forms.Screen.PrimaryScreen.Bounds.Height
    End Function

    ''' <summary>
    ''' These four wrappers convert between pixels and twips with the VB6 compatibility library, for
    ''' code that still works in twips.
    ''' </summary>
    Public Function CTwipsX(ByVal PixelsX As Integer) As Integer
        Return VB6.PixelsToTwipsX(PixelsX)
    End Function

    Public Function CTwipsY(ByVal PixelsY As Integer) As Integer
        Return VB6.PixelsToTwipsY(PixelsY)
    End Function

    Public Function CPixelsX(ByVal TwipsX As Integer) As Integer
        Return VB6.TwipsToPixelsX(TwipsX)
    End Function

    Public Function CPixelsY(ByVal TwipsY As Integer) As Integer
        Return (VB6.TwipsToPixelsY(TwipsY))
    End Function

    ''' <summary>
    ''' Compares ignoring leading and trailing spaces and letter case, so " Abc" equals "abc ".
    ''' </summary>
    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        Return LCase(Trim(s1)) = LCase(Trim(s2))
    End Function

    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        Return LCase(Trim(s1)) <> LCase(Trim(s2))
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        StringC = New String(c, count)
    End Function

    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        ' Only the first character of c is repeated.
        StringS = New String(CChar(c), count)
    End Function

    ''' <summary>
    ''' Maps VB6 window-state codes. Any code other than 1 or 2 becomes Normal.
    ''' </summary>
    Public Function CFormWindowState(ByVal fState As Integer) As System.Windows.Forms.FormWindowState
        Const vbMinimized = 1
        Const vbMaximized = 2
        Select Case fState
            Case vbMinimized
                CFormWindowState = System.Windows.Forms.FormWindowState.Minimized
            Case vbMaximized
                CFormWindowState = System.Windows.Forms.FormWindowState.Maximized
            Case Else
                CFormWindowState = System.Windows.Forms.FormWindowState.Normal
        End Select
    End Function

    ''' <summary>
    ''' Any value other than 1 or 2 counts as unchecked.
    ''' </summary>
    Public Function CCheckBoxState(ByVal cState As Integer) As CheckState
        Const vbChecked = 1
        Const vbGrayed = 2
        Select Case cState
            Case vbChecked
                Return CheckState.Checked
            Case vbGrayed
                Return CheckState.Indeterminate
            Case Else
                Return CheckState.Unchecked
        End Select
    End Function

    ''' <summary>
    ''' Only the first "&amp;" is removed, so "&amp;&amp;Save" becomes "&amp;Save".
    ''' </summary>
    Public Function RemoveShortCut(ByVal s As String) As String
        If InStr(1, s, "&", CompareMethod.Text) = 0 Then
            RemoveShortCut = s
        Else
            RemoveShortCut = Replace(s, "&", "", 1, 1, CompareMethod.Text)
        End If
    End Function

End Module

''' <summary>
''' Finds the database service, with a fallback name, and starts it when it is stopped.
''' </summary>
Module DB_SERVICE

    Private Const SQLANY_DEFAULT_SERVICENAME As String = "SQLANYs_els5dbsvc"

    ''' <summary>
    ''' Set when either service name resolves to an installed service, even if starting it later
    ''' fails.
    ''' </summary>
    Public ASANYServiceFound As Boolean
    Private ASANYServiceName As String

    Private Function IsWinNT() As Boolean
        IsWinNT = Environment.OSVersion.Platform = PlatformID.Win32NT
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Diese Funktion holt sich den Status des Services (ServiceControllerStatus)...
    '   Return-Code's: 4=Running, 1=Stopped, ...; 0=Service nicht gefunden (ErrCode gesetzt)
    '----------------------------------------------------------------------------------------------------
    Public Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        Dim S As System.ServiceProcess.ServiceController

        On Error GoTo L1
        S = New System.ServiceProcess.ServiceController(ServiceName)
        If S.ServiceName <> "" Then
            SP_FindInstalledService = S.Status
        End If
L0:
        ' Runs on both the success path and the error path, so the controller is always released.
        If S IsNot Nothing Then S.Dispose()
        S = Nothing
        Exit Function

L1:
        ErrCode = Err.Number
        If ErrCode = 5 Then
            ErrCode = 1060           ' Service does not exist!
        End If
        Resume L0
    End Function

    '***************************************************
    ' Datenbank-Service prüfen und ggf. starten
    '
    '***************************************************
    Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
        Dim srv As Integer, ErrCode As Integer
        ASANYServiceFound = False
        DbServiceStatus = 0
        ' Setting DisableService=1 in the ini file skips every service check and leaves the status
        ' at 0.
        If IsWinNT() AndAlso SearchIniString(ELS5_Inifile, "Settings", "DisableService", "0") <> "1" Then
            ASANYServiceName = SearchIniString(ELS5_Inifile, "Settings", "ServiceName", "ASANYs_els5dbsvc")  ' new name since 2004-10
            srv = SP_FindInstalledService(ASANYServiceName, ErrCode)
            ' The fallback name is tried only when the configured name is the default one, so a
            ' custom name that is not found is not replaced.
            If srv = 0 AndAlso ASANYServiceName = "ASANYs_els5dbsvc" Then       ' backward compatibility
                ASANYServiceName = SQLANY_DEFAULT_SERVICENAME
                srv = SP_FindInstalledService(ASANYServiceName, ErrCode)
            End If

            ' Any nonzero status counts as found. Pending states fall through with DbServiceStatus
            ' still 0.
            If srv Then                   ' Service is / should be present
                ASANYServiceFound = True
                If srv = 4 Then ' running
                    DbServiceStatus = 4
                ElseIf srv = 1 Then ' stopped -> start it
                    srv = StartInstalledService(ASANYServiceName, ErrCode)
                    If srv Then
                        ' Waits after starting so the database can come up. Status 2 tells the
                        ' caller that the service was just started.
                        Call pause(5000) 'delay .. amend 2007.09.06 for compatibility with Win.Vista ?
                        DbServiceStatus = 2 'brauch Zeit
                    Else
                        ' MsgBoxDbg reports the start failure together with the text that
                        ' Get_ApiErrMsg gives for ErrCode.
                        MsgBoxDbg("Start Service: " & Chr(34) & ASANYServiceName & Chr(34) & vbCrLf & Get_ApiErrMsg(ErrCode), MsgBoxStyle.Exclamation)
                    End If
                End If
            End If
        End If
    End Sub

End Module
