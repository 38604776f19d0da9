''' <summary>
''' Shows a label as a tooltip under a ListView column header when the header text is wider than its
''' column in Details view. The constructor subclasses the list's header window, so WndProc receives
''' the header's mouse moves. Each move re-arms a 300 ms rest countdown that a 10 ms timer polls.
''' When the cursor has rested, HandleMouseMoveDone measures the column text and places the label,
''' and a second countdown hides it after 4 seconds. ColumnIndexBefore, IgnoreNextMove and the two
''' tick-count countdowns are the state these handlers share.
''' </summary>
Friend Class ctrl_lv2
    Inherits NativeWindow

    Private lv As ListView = Nothing
    Private WithEvents ttDurationTimer As Timer
    Private WithEvents ttMouseMoveTimer As Timer
    Public WithEvents lblToolTip As Label
    Private pt As Point
    Private scrollX As Integer
    Private g As Graphics
    Private ColumnIndex As Integer
    ''' <summary>
    ''' The last column for which a show/hide decision was made; -1 means none, which lets the same
    ''' column show its tooltip again.
    ''' </summary>
    Public ColumnIndexBefore As Integer
    ''' <summary>
    ''' Set when the display countdown hides the label, so the next header mouse move is skipped and
    ''' does not immediately re-arm the rest countdown.
    ''' </summary>
    Private IgnoreNextMove As Boolean
    Public Sub New(ByVal list As ListView)
        lv = list

        Dim hdrHandle As IntPtr
        hdrHandle = GetHeaderControl()
        ' This subclasses the header window, not the list itself. It must follow the assignment of
        ' lv, because GetHeaderControl queries lv.Handle.
        AssignHandle(hdrHandle)

        ColumnIndex = -1
        ColumnIndexBefore = -1

        lblToolTip = New Label
        With lblToolTip
            ' Parented to the list, so its position is in list client coordinates and it draws
            ' over the items.
            .Parent = lv
            .AutoSize = True
            .BackColor = Color.BlanchedAlmond
            .BorderStyle = BorderStyle.FixedSingle
            .Text = "TOOLTIP"
            .TextAlign = ContentAlignment.MiddleCenter
            .Visible = False
        End With

        g = Nothing

        ttDurationTimer = New Timer
        ' The 10 ms interval only sets how often the timers poll; the real delays come from the
        ' xTimer_ tick-count countdowns.
        ttDurationTimer.Interval = 10

        ttMouseMoveTimer = New Timer
        ttMouseMoveTimer.Interval = 10
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Select Case (m.Msg)
            ' &H200 is WM_MOUSEMOVE. Every message still reaches MyBase.WndProc, so the header
            ' keeps its normal behavior.
            Case &H200 : HandleMouseMove(m)
        End Select

        MyBase.WndProc(m)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Protected Sub HandleMouseMove(ByRef m As System.Windows.Forms.Message)
        If IgnoreNextMove Then
            IgnoreNextMove = False
            Exit Sub
        End If

        ' Outside Details view there are no headers to explain, so any pending countdown is
        ' cancelled and the label is hidden.
        If lv Is Nothing OrElse lv.View <> View.Details Then
            ColumnIndexBefore = -1
            If ttMouseMoveTimer.Enabled Then
                ttMouseMoveTimer.Stop()
                lblToolTip.Visible = False
            End If
            Exit Sub
        End If

        ColumnIndex = ColumnIndexUnderCursor()

        If ColumnIndex < 0 Then


            ColumnIndexBefore = -1
            If ttMouseMoveTimer.Enabled Then
                ttMouseMoveTimer.Stop()
                lblToolTip.Visible = False
            End If
            Exit Sub
        Else

            If ColumnIndex <> ColumnIndexBefore Then
                ' Moving to a different column hides the old column's label at once instead of
                ' waiting for the rest delay.
                If lblToolTip.Visible Then lblToolTip.Visible = False
            End If

            ' The countdown is re-armed on every move, so it expires only after the cursor has
            ' stayed still for 300 ms.
            xTimer_MouseMove(300, 1)

            If Not ttMouseMoveTimer.Enabled Then ttMouseMoveTimer.Start()


        End If

    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub HandleMouseMoveDone()
        If lv.View <> View.Details Then
            ColumnIndex = -1
            Exit Sub
        End If

        ColumnIndex = ColumnIndexUnderCursor()

        If ColumnIndex < 0 Then
            Exit Sub
        End If
        ' If the column is the same as the last decision, nothing is redone, so resting again on
        ' one column does not re-show or move the label.
        If ColumnIndex = ColumnIndexBefore Then Exit Sub

        ColumnIndexBefore = ColumnIndex

        Try


            ' The Graphics object is used only for measuring text and is created once, on first
            ' need.
            If g Is Nothing Then g = lv.CreateGraphics

            Dim txt As String
            Dim textSize As SizeF
            Dim pt As Point
            txt = lv.Columns(ColumnIndexBefore).Text
            textSize = g.MeasureString(txt, lv.Font)
            ' The measured width is widened by ucaseCount(txt) integer-divided by 2, plus 2.
            textSize.Width += ucaseCount(txt) \ 2 + 2

            ' Example: a column 60 px wide with text measuring 55 and ucaseCount 4 gives
            ' 55+2+2=59, and 59+7=66 exceeds 60, so the tooltip is shown.
            If lv.Columns(ColumnIndexBefore).Width < textSize.Width + 7 Then

                With lblToolTip

                    Dim i As Integer, j As Integer
                    i = 0
                    j = 0

                    ' Y=18 places the label below the header. X starts at minus the scroll offset
                    ' that ColumnIndexUnderCursor recorded.
                    pt = New Point(0, 0 + 18)
                    pt.X -= scrollX

                    .Text = txt

                    ' Adding the widths of the earlier columns gives the column's left edge; for
                    ' example, widths 100 and 80 with scrollX 30 place column 2 at x=150.
                    For w As Integer = 0 To ColumnIndexBefore - 1
                        pt.X += lv.Columns(w).Width
                    Next

                    If lv.Scrollable Then
                        ' The label is kept inside the list, with 21 px of right margin when
                        ' scrollbars can appear and 4 px otherwise.
                        If pt.X + .Width > lv.Width - 21 Then pt.X = lv.Width - (.Width + 21)
                    Else
                        If pt.X + .Width > lv.Width - 4 Then pt.X = lv.Width - (.Width + 4)
                    End If
                    .Left = pt.X
                    .Top = pt.Y

                    .Visible = True
                    .BringToFront()

                End With

                xTimer_Duration(4000, 1)
                ttDurationTimer.Start()

            Else

                lblToolTip.Visible = False

                ' Arming with 0 makes any later poll of the display countdown time out
                ' immediately.
                xTimer_Duration(0, 1)

            End If

        Catch ex As Exception

        End Try

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Function GetHeaderControl() As IntPtr
        Const LVM_FIRST As Integer = &H1000
        Const LVM_GETHEADER As Integer = LVM_FIRST + 31

        Dim headerHandle As IntPtr
        ' LVM_GETHEADER (0x101F) asks the list view for the handle of its header control.
        headerHandle = SendMessage(lv.Handle, LVM_GETHEADER, 0, 0)

        Return headerHandle
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Private Function ColumnIndexUnderCursor() As Integer
        pt = lv.PointToClient(Cursor.Position)
        ' The horizontal offset is also stored in scrollX for HandleMouseMoveDone's label
        ' placement.
        scrollX = GetScrollPosition(True)
        pt.X += scrollX
        Return GetColumnUnderPoint(pt)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Private Function GetScrollPosition(ByVal horizontalBar As Boolean) As Integer
        Const SIF_POS As Integer = &H4

        Dim sbInfo As New SCROLLINFO
        Dim rv As Boolean
        Dim Kind As Integer
        If horizontalBar Then
            Kind = SB_HORZ
        Else
            Kind = SB_VERT
        End If

        sbInfo.fMask = SIF_POS

        rv = GetScrollInfo(lv.Handle, Kind, sbInfo.cbSize)

        If rv Then
            Return sbInfo.nPos
        Else
            ' Returns -1 when the scroll info query fails.
            Return -1
        End If
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Private Function GetColumnUnderPoint(ByVal pt As Point) As Integer
        ' A point counts only if it hits a header item or one of its dividers; anything else gives
        ' -1.
        Return HeaderControlHitTest(pt, HHT_ONHEADER Or HHT_ONDIVIDER)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Private Function HeaderControlHitTest(ByVal pt As Point, ByVal flag As Integer) As Integer
        Const HDM_HITTEST As Integer = &H1200 + 6

        Dim hti As New HDHITTESTINFO
        hti.pt_x = pt.X
        hti.pt_y = pt.Y

        SendMessageHITTESTINFO(Handle, HDM_HITTEST, 0, hti.pt_x)

        If (hti.flags And flag) Then
            Return hti.iItem
        Else
            Return -1
        End If

    End Function

    Private Function xTimer_MouseMove(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' Static locals persist between calls: mode 1 arms the countdown and mode 2 polls it,
        ' returning True once it expires. The two xTimer_ functions keep separate state.
        Static startTick As Integer
        Static timeoutMsec As Integer
        Select Case mode
            Case 1
                startTick = GetTickCount()
                timeoutMsec = msec
            Case 2
                Dim TickCnt As Integer
                TickCnt = GetTickCount()
                ' Example: armed at tick 1000 for 300, a poll at 1250 returns False and one at
                ' 1300 returns True. A start tick above the current tick is also treated as
                ' expired.
                If startTick > TickCnt Or (TickCnt - startTick >= timeoutMsec) Then
                    ' Zeroing the timeout makes every later poll return True until the countdown
                    ' is re-armed.
                    timeoutMsec = 0
                    Return True 'Timeout
                End If
            Case Else
                'programming error
        End Select
    End Function
    Private Sub ttMouseMoveTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ttMouseMoveTimer.Tick
        If xTimer_MouseMove(0, 2) = True Then
            Try
                ' The timer is disabled before the handler runs, so the next tick cannot re-enter
                ' it.
                ttMouseMoveTimer.Enabled = False
                HandleMouseMoveDone()
            Catch ex As Exception
                'ignore all errors
            End Try
        End If
    End Sub
    Private Function xTimer_Duration(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static startTick As Integer
        Static timeoutMsec As Integer
        Select Case mode
            Case 1
                startTick = GetTickCount()
                timeoutMsec = msec
            Case 2
                Dim TickCnt As Integer
                TickCnt = GetTickCount()
                If startTick > TickCnt Or (TickCnt - startTick >= timeoutMsec) Then
                    timeoutMsec = 0
                    Return True 'Timeout
                End If
            Case Else
                'programming error
        End Select
    End Function
    Private Sub ttDurationTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ttDurationTimer.Tick
        If xTimer_Duration(0, 2) = True Then
            ttDurationTimer.Enabled = False
            If lblToolTip.Visible Then
                lblToolTip.Visible = False
                IgnoreNextMove = True
                ' Resetting the last column lets the same column show its tooltip again after the
                ' next rest.
                ColumnIndexBefore = -1
            End If
        End If
    End Sub
    Private Sub lblToolTip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblToolTip.Click
        lblToolTip.Visible = False
        If ttDurationTimer.Enabled Then ttDurationTimer.Enabled = False
        ' Re-arming with 0 leaves the display countdown already expired.
        xTimer_Duration(0, 1)
    End Sub
End Class
