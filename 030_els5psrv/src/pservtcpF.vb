''' <summary>
''' Main window of els5psrv, captioned "ELS5 PSRV&lt;n&gt;" (the name els5line looks for): the log
''' txt1 and the status bar stb2. On load it checks the event file psrv-ev&lt;n&gt;.dat, reads the
''' device list psrv-dx&lt;n&gt;.dat and opens the UDP listener udpListenerF. Its timer shows the
''' listener's messages, reads the device list again when els5line sets CHECK_PSRV5_FILE_&lt;n&gt;,
''' saves the log to els5psrv&lt;n&gt;.rtf when it sets SAVE_PSRV5_RTF_&lt;n&gt;, and ends the program
''' on the listener's stop request or a failed log file.
''' </summary>
Public Class pservtcpF
    Inherits Form

    Friend WithEvents txt1 As New RichTextBox
    Friend WithEvents stb2 As New StatusStrip
    Private WithEvents Timer1 As New Timer

    Public Sub New()
        txt1.Dock = DockStyle.Fill
        txt1.ReadOnly = True
        txt1.BackColor = Color.White
        txt1.DetectUrls = False
        For i As Integer = 0 To 4
            stb2.Items.Add(New ToolStripStatusLabel With {.Spring = (i = 4), .TextAlign = ContentAlignment.MiddleLeft})
        Next
        Controls.Add(txt1)
        Controls.Add(stb2)
        Name = "pservtcpF"
        ClientSize = New Size(640, 400)
    End Sub

    ''' <summary>
    ''' Adds a line in the QBColor colour col (COL_* of CONSTS).
    ''' </summary>
    Public Sub AddToText(ByVal s As String, ByVal col As Integer)
        If txt1.InvokeRequired Then
            txt1.Invoke(New Action(Of String, Integer)(AddressOf AddToText), s, col)
            Return
        End If
        txt1.SelectionStart = txt1.TextLength
        txt1.SelectionColor = ColorTranslator.FromOle(QBColor(col))
        txt1.SelectedText = TimeString & "  " & s & vbCrLf
    End Sub

    Private Sub pservtcpF_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = AppTitle
        LoadFormSettings(Me)
        If StartMinimized Then WindowState = FormWindowState.Minimized
        stb2.Items(0).Text = "UDP " & PServIP & ":" & CStr(xPortNr)
        InitProgramDone = True
        If Not PSTCP_ER.CheckTcpEventDat() OrElse Not CheckPSrvFileDat() Then
            StartUnloadTimer = True
        Else
            udpListenerF.Show()
        End If
        Timer1.Interval = 500
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Do While UdpMessages.Count > 0
            AddToText(CStr(UdpMessages.Dequeue()), COL_D_BLAU)
        Loop
        stb2.Items(1).Text = USINGX.using2I("Events: # (#)", EventsToday, StatusEventsToday)
        If GlobalFindAtom(USINGX.using1I(CHECK_PSRV_FILE, xLineNr) & vbNullChar) <> 0 Then CheckPSrvFileDat()
        Dim w As Short = GlobalFindAtom(USINGX.using1I(SAVE_PSRV_RTF, xLineNr) & vbNullChar)
        If w <> 0 Then
            txt1.SaveFile(PSrvRtfFile, RichTextBoxStreamType.RichText)
            GlobalDeleteAtom(w)
        End If
        If StopListenerRequest OrElse StartUnloadTimer Then Close()
    End Sub

    Private Sub pservtcpF_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Timer1.Stop()
        If udpListenerF_loaded Then udpListenerF.Unload()
        SaveFormSettings(Me)
    End Sub
End Class
