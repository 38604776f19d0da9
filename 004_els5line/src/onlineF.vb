''' <summary>
''' Main window of the line: the log (txt1), the status bar (stb2: 0 message, 2 busy mark and
''' 3..6 persons per area, 8 busy and timeout counts, 9 re-registration) and Timer1, which runs one
''' step of ONLINE1.DoMainLoop per tick, raises the second, 5-second, minute, hour and day flags,
''' keeps today's date for HISTORY's event date check and, each minute, the alive time that els5's
''' lineF reads; the window closes when a command (XX) cancels the program.
''' </summary>
Public Class onlineF
    Inherits System.Windows.Forms.Form

    Friend WithEvents txt1 As RichTextBox
    Friend WithEvents stb2 As StatusStrip
    Friend WithEvents Timer1 As Timer
    Private components As System.ComponentModel.IContainer

    Private Structure TextListType
        Dim Text As String
        Dim ColorIdx As Integer
        Dim Bold As Boolean
    End Structure
    Private TextList As New Queue(Of TextListType)
    Private LastTick As Date

    Public Sub New()
        components = New System.ComponentModel.Container()
        txt1 = New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .BackColor = Color.White, .Font = New Font("Courier New", 9)}
        stb2 = New StatusStrip
        For i As Integer = 0 To 9
            stb2.Items.Add(New ToolStripStatusLabel With {.BorderSides = ToolStripStatusLabelBorderSides.All, .Visible = (i <> 9)})
            AddHandler stb2.Items(i).Click, AddressOf stb2_ItemClick
        Next
        CType(stb2.Items(0), ToolStripStatusLabel).Spring = True
        Timer1 = New Timer(components) With {.Interval = 100}
        ClientSize = New Size(640, 400)
        Controls.Add(txt1)
        Controls.Add(stb2)
        Name = "onlineF"
        ' The line's sockets that SOCKET1 uses from the start: TCP slot 0 (the overflow slot) and UDP.
        xsock4_TCP(0) = New sylevio.xsock
        xsock4_UDP = New sylevio.xsock With {.xProtocol = sylevio.xsock.ProtocolEnum.sckUDPProtocol}
    End Sub

    ''' <summary>
    ''' Queues a log line; DoTextList writes it. colorIdx is a QBColor index. Lines that start
    ''' with a tab are detail lines and get no time stamp.
    ''' </summary>
    Public Sub AddToText(ByVal Text As String, ByVal ColorIdx As Integer, ByVal IsDebugLine As Boolean, ByVal Bold As Boolean)
        Dim t As TextListType
        If Mid(Text, 1, 1) = vbTab Then
            t.Text = Text
        Else
            t.Text = VB6.Format(Now, "HH:mm:ss") & " - " & Text
        End If
        t.ColorIdx = ColorIdx And 15
        t.Bold = Bold
        SyncLock TextList
            TextList.Enqueue(t)
        End SyncLock
        If Not Timer1.Enabled AndAlso Not InvokeRequired Then DoTextList()
    End Sub

    ''' <summary>
    ''' Writes the next queued line into txt1 and returns True, or False when none is left. Past
    ''' MAX_TEXTLEN characters the log loses its beginning up to the first line end after CLR_TEXTLEN.
    ''' </summary>
    Public Function DoTextList() As Boolean
        Dim t As TextListType
        SyncLock TextList
            If TextList.Count = 0 Then Return False
            t = TextList.Dequeue()
        End SyncLock
        If Len(txt1.Text) > MAX_TEXTLEN Then
            Dim cmax As Integer = InStr(CLR_TEXTLEN, txt1.Text, vbLf)
            If cmax > 0 Then
                txt1.Select(0, cmax)
                txt1.SelectedText = ""
            Else
                txt1.Clear()
            End If
        End If
        txt1.Select(txt1.TextLength, 0)
        txt1.SelectionColor = ColorTranslator.FromOle(QBColor(t.ColorIdx))
        txt1.SelectionFont = New Font(txt1.Font, If(t.Bold, FontStyle.Bold, FontStyle.Regular))
        txt1.SelectedText = t.Text & vbLf
        txt1.ScrollToCaret()
        Return True
    End Function

    ''' <summary>
    ''' A separator line as long as s: "abc" gives "---".
    ''' </summary>
    Public Function BuildLineString(ByVal s As String) As String
        Return New String("-"c, Len(s))
    End Function

    Private Sub onlineF_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim DbError As Boolean
        Text = AppTitle
        LoadFormSettings(Me)
        WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", ONL_WINDOWSTATE, "0")))
        SaveSetting(AppTitle, "Settings", using1I(ONL_RUNNING, xLineNr), "1")
        Show()
        ' The event numbers' texts (Beschreibung_<n>) follow the program language, as in els5.
        xLG_DB = xLG_PG
        If ConnectAsELSline(DB_CONNECTION) AndAlso Get_ELS_Config() AndAlso Get_DB_I8_VERSION(DbError) _
                AndAlso Create_DalvoBex() AndAlso Create_DomCom5e() Then
            Read_Lines(True, DbError)
            If Not DbError AndAlso Get_ThisLineNr() AndAlso Check_PSrvPortDb() AndAlso Check_IPAddr2() _
                    AndAlso Read_Devices(0, "") AndAlso Read_EventDesc() AndAlso Read_ZEBucDesc() Then
                LastTick = Now
                SaveSetting(AppTitle, "Settings", using1I(ONL_RUNNING_1, xLineNr), Format(LastTick, "yyyy-MM-dd HH:mm:ss"))
                Timer1.Enabled = True
                Return
            End If
        End If
        Close()
    End Sub

    Private Sub onlineF_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Timer1.Enabled = False
        ' The line ends on els5's XX (lineF's Stop), whose row stays queued until now.
        If CancelProgram Then Execute_OnlineCmd("", "", "XX", 0, 0, "")
        CancelProgram = True
        If WindowState <> FormWindowState.Minimized Then SaveFormSettings(Me)
        SaveSetting(AppTitle, "Settings", ONL_WINDOWSTATE, CStr(If(WindowState = FormWindowState.Minimized, 1, 0)))
        SaveSetting(AppTitle, "Settings", using1I(ONL_RUNNING, xLineNr), "0")
        CloseSockets()
        DisconnectELSline(DB_CONNECTION)
        Stop_els5db()
    End Sub

    ' A click on an area's panel (3..6) has the polling loop show that area's persons (ShowAreaTrspList).
    Private Sub stb2_ItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer = stb2.Items.IndexOf(CType(sender, ToolStripItem))
        If i >= 3 AndAlso i <= 6 Then ShowAreaTrspListIdx = i - 2
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Dim t As Date = Now
        Timer1.Enabled = False
        If t.Second <> LastTick.Second Then
            Counter1 = True
            xActualDate = CInt(Format(t, "yyyyMMdd"))
            If t.Second Mod 5 = 0 Then
                If DisableNextCounter5 Then DisableNextCounter5 = False Else Counter5 = True
            End If
            If t.Minute <> LastTick.Minute Then
                SaveSetting(AppTitle, "Settings", using1I(ONL_RUNNING_1, xLineNr), Format(t, "yyyy-MM-dd HH:mm:ss"))
                Counter60xxx = True
                CheckAutoDial = True
                CheckAppendZLog = True
                CheckDallevexAlive = True
                If t.Hour <> LastTick.Hour Then
                    Counter60 = True
                    Counter60kds = True
                    If t.Date <> LastTick.Date Then
                        TagesWechselKds = True
                        SendDateTime = True
                    End If
                End If
            End If
            LastTick = t
        End If
        DoMainLoop()
        If CancelProgram Then Close() : Return
        Timer1.Interval = If(SuspendTimer1 > 0, SuspendTimer1 * 100, 100)
        Timer1.Enabled = True
    End Sub

End Class
