''' <summary>
''' Shows a centred startup window with the application title, a version line and, when present, a
''' logo image from the application directory. The cursor is set to the app-starting shape once the
''' window is shown and restored after it closes.
''' </summary>
Friend Class loadinfoF

#Region "DECLARATIONS"
#Region "Private"
#End Region
#Region "Public"
#End Region
#End Region

#Region "FORM EVENTS & METHODS"
    Private Sub loadinfoF_Shown(eventSender As System.Object, eventArgs As System.EventArgs) Handles Me.Shown
        Me.Cursor = Cursors.AppStarting
    End Sub

    Private Sub loadinfoF_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles Me.Load
        Dim LogoFileName As String
        Dim AppVersion As String
        Dim IsTestVersion As Boolean = False
        CenterForm(Me, Nothing)
        Me.Text = AppTitle
        AppVersion = "V" & AppVersionMajor & "." & AppVersionMinor & "." & AppVersionBuild & "." & AppVersionRevision
        ' In debug mode two extra lines are appended after the version.
        If (DO_DEBUGMODE) Then
            AppVersion = AppVersion & " (nur Firmen-Intern.!)"
            AppVersion = AppVersion & vbCrLf & "(PRE-Release)"
        End If
        If IsTestVersion Then
            Me.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(255, 255, 224))
            Me.lblLoadInfo.Text = AppVersion & " - BETA-VERSION"
        Else
            Me.lblLoadInfo.Text = LG(957) & vbCrLf & AppVersion
            LogoFileName = AppDir & "loadinfo5.pic"
            ' The logo is optional; without the file the picture stays empty.
            If FileExists(LogoFileName, False) Then
                On Error Resume Next ' Fehlerhafte Grafikkonstellationen überspringen je eError.
                Me.pic1.Image = System.Drawing.Image.FromFile(LogoFileName)
                ' Restores normal error handling so later errors in this handler are raised again.
                On Error GoTo 0
            End If
        End If
    End Sub

    Private Sub loadinfoF_FormClosed(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        pause(2000)
        Me.Cursor = Cursors.Default
    End Sub
#End Region

End Class
