' Keeps a fixed-size ring buffer of ListViewItems and shows it through a virtual-mode list view,
' oldest entry first. AddDebug fills the next slot and grows VirtualListSize until the buffer is
' full, then overwrites the oldest slot by advancing ptr, which RetrieveVirtualItem uses to rotate
' display indices. Each message also restarts a 2-second quiet window, which a 400 ms timer polls;
' when the window lapses, the timer shows how long the burst lasted and ends any BeginUpdate begun
' during a loop. The buffer size is read from settings only at load, so choosing a new size saves
' it and closes the form. Ctrl+A and Ctrl+C copy entries to the clipboard in chronological order.
Option Strict On
Imports cyvilor
Imports System.Text

Public Class debugvlistF

    Private WithEvents stopTimer1 As Timer

    ''' <summary>
    ''' Preallocated in Load with MaxItems entries, and reused for the life of the form.
    ''' </summary>
    Private itmX() As ListViewItem
    Private MaxItems As Integer
    ''' <summary>
    ''' Next slot to overwrite once the buffer is full, which is also the oldest entry; it stays 0
    ''' until then.
    ''' </summary>
    Private ptr As Integer
    ''' <summary>
    ''' Total messages ever added; it keeps rising past MaxItems and is what the status bar shows.
    ''' </summary>
    Private cnt As Integer
    ''' <summary>
    ''' Tick counts of the first and the latest message of the current burst.
    ''' </summary>
    Private ticks1 As Integer
    Private ticks2 As Integer
    Private stopTimerActive As Boolean
    Private lvUpdateActive As Boolean

    Public Sub Unload()
        Me.Close()
    End Sub

    Public Sub AddDebug(ByVal txt As String)
        ' A colour left in lvDebug.Tag as an ARGB integer applies to the next message only and is
        ' cleared afterwards.
        If Me.lvDebug.Tag Is Nothing Then
            Me.AddDebug2(txt, Me.lvDebug.ForeColor)
        Else
            Dim SelCol As Color
            SelCol = Color.FromArgb(CInt(Me.lvDebug.Tag))
            Me.AddDebug2(txt, SelCol)
            Me.lvDebug.Tag = Nothing
        End If
    End Sub
    Private Sub AddDebug2(ByVal txt As String, ByVal SelCol As Color)

        Dim idx As Integer

        cnt += 1
        ' Filling phase: the slot is cnt-1 and the list grows by one row. Once full,
        ' VirtualListSize stays at MaxItems and only the contents rotate.
        If cnt <= MaxItems Then
            Me.itmX(Me.cnt - 1).Text = Format(Now, "dd.MM.yyyy  HH:mm:ss") & "." & ELS5_FCT.str0(Now.Millisecond, 3)
            Me.itmX(Me.cnt - 1).SubItems(1).Text = txt
            Me.itmX(Me.cnt - 1).ForeColor = SelCol
            ' During a loop, repainting is suspended once per burst; stopTimer1_Tick calls the
            ' matching EndUpdate.
            If ELS_5.LoopActive AndAlso Not Me.lvUpdateActive Then
                Me.lvDebug.BeginUpdate()
                Me.lvUpdateActive = True
            End If
            Try
                Me.lvDebug.VirtualListSize = Me.cnt
            Catch ex As Exception
            End Try

        Else
            Me.itmX(Me.ptr).Text = Format(Now, "dd.MM.yyyy  HH:mm:ss") & "." & ELS5_FCT.str0(Now.Millisecond, 3)
            Me.itmX(Me.ptr).SubItems(1).Text = txt
            Me.itmX(Me.ptr).ForeColor = SelCol
            Me.ptr += 1
            ' Wraps around, e.g. MaxItems 5000 and ptr 4999 gives 0 after this message.
            If Me.ptr = Me.MaxItems Then
                Me.ptr = 0
            End If
        End If

        Me.tssl2.Text = CStr(Me.cnt)
        tssl3.Text = ""

        ' Every message restarts the 2000 ms quiet window; only the first message of a burst
        ' records ticks1 and starts the 400 ms poll.
        If Me.stopTimerActive Then
            Me.ticks2 = ELS5_FCT.Get_TickCount()
            Me.stopTimer(2000, 1)
        Else
            Me.ticks1 = ELS5_FCT.Get_TickCount()
            Me.ticks2 = Me.ticks1
            Me.stopTimer(2000, 1)
            Me.stopTimer1.Interval = 400
            Me.stopTimer1.Start()
            Me.stopTimerActive = True
        End If

        ' Overwriting does not change VirtualListSize, so the view is not told the rows shifted
        ' and needs an explicit refresh.
        If Not ELS_5.LoopActive AndAlso Me.cnt > Me.MaxItems Then
            Me.lvDebug.Refresh()
        End If

        ' The newest entry is always the last displayed row, because the view shows the oldest
        ' first.
        If cnt < Me.MaxItems Then
            idx = Me.cnt - 1
        Else
            idx = Me.MaxItems - 1
        End If
        Me.lvDebug.Items(idx).EnsureVisible()
        Me.lvDebug.Items(idx).Focused = True

    End Sub

    ''' <summary>
    ''' Sorting is refused because display order must stay chronological for the ptr-based index
    ''' mapping.
    ''' </summary>
    Private Sub lvDebug_ColumnClickX(ByRef SortOk As Boolean) Handles lvDebug.ColumnClickX
        Beep()
        SortOk = False
    End Sub

    Private Sub lvDebug_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles lvDebug.RetrieveVirtualItem
        ' Maps display row to slot as (row + ptr) mod MaxItems, e.g. MaxItems 5000, ptr 100: row 0
        ' is slot 100, row 4900 is slot 0.
        Dim idx As Integer = e.ItemIndex + Me.ptr
        If idx >= Me.MaxItems Then
            idx = idx - Me.MaxItems
        End If
        e.Item = itmX(idx)
    End Sub

    Private Sub debugvlistF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim txt As MsgBoxResult
        Dim sb As StringBuilder
        Dim istart As Integer, iend As Integer, i As Integer

        If e.Control Then
            If e.KeyCode = Keys.A Then
                txt = ELS5_FCT.MsgBox1("Alle Debug-Einträge in die Zwischenablage kopieren.?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "")
                If txt = MsgBoxResult.Yes Then

                    Cursor = Cursors.AppStarting
                    ELS5_FCT.DoEvents(False)

                    Dim istart2, iend2 As Integer
                    ' When wrapped, chronological order is slot ptr to the end and then 0 to
                    ' ptr-1. With ptr 0 the second range is 0 to -1 and adds nothing.
                    If Me.cnt > Me.MaxItems Then
                        istart = Me.ptr
                        iend = Me.MaxItems - 1
                        istart2 = 0
                        iend2 = Me.ptr - 1
                    Else
                        istart = 0
                        iend = Me.cnt - 1
                    End If
                    sb = New StringBuilder

                    For i = istart To iend
                        sb.AppendLine(Me.itmX(i).Text & vbTab & Me.itmX(i).SubItems(1).Text)
                    Next i
                    If Me.cnt > Me.MaxItems Then
                        For i = istart2 To iend2
                            sb.AppendLine(Me.itmX(i).Text & vbTab & Me.itmX(i).SubItems(1).Text)
                        Next i
                    End If
                    Try
                        Clipboard.Clear()
                        Clipboard.SetText(sb.ToString())
                    Catch ex As Exception
                        MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
                    End Try

                    Cursor = Cursors.Default
                End If
            ElseIf e.KeyCode = Keys.C OrElse e.KeyCode = Keys.Insert Then
                txt = ELS5_FCT.MsgBox1("Alle selektierten Debug-Einträge in die Zwischenablage kopieren.?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "")
                If txt = MsgBoxResult.Yes Then

                    Cursor = Cursors.AppStarting
                    ELS5_FCT.DoEvents(False)

                    Dim istart2, iend2 As Integer
                    If Me.cnt > Me.MaxItems Then
                        istart = Me.ptr
                        iend = Me.MaxItems - 1
                        istart2 = 0
                        iend2 = Me.ptr - 1
                    Else
                        istart = 0
                        iend = Me.cnt - 1
                    End If
                    sb = New StringBuilder

                    For i = istart To iend
                        ' Converts a slot back to its display row, the inverse of
                        ' RetrieveVirtualItem: with MaxItems 5000 and ptr 100, slot 99 is row
                        ' (99-100+5000) mod 5000 = 4999.
                        If Me.lvDebug.SelectedIndices.Contains((i - Me.ptr + Me.MaxItems) Mod Me.MaxItems) Then
                            sb.AppendLine(Me.itmX(i).Text & vbTab & Me.itmX(i).SubItems(1).Text)
                        End If
                    Next i
                    If Me.cnt > Me.MaxItems Then
                        For i = istart2 To iend2
                            If Me.lvDebug.SelectedIndices.Contains((i - Me.ptr + Me.MaxItems) Mod Me.MaxItems) Then
                                sb.AppendLine(Me.itmX(i).Text & vbTab & Me.itmX(i).SubItems(1).Text)
                            End If
                        Next i
                    End If
                    Try
                        Clipboard.Clear()
                        Clipboard.SetText(sb.ToString())
                    Catch ex As Exception
                        MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
                    End Try

                    Cursor = Cursors.Default
                End If
            End If
        End If

    End Sub

    Private Sub debugvlistF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.BringToFront()
    End Sub

    Private Sub debugvlistF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The loaded flag, cleared in Disposed, makes the setup run once per form instance.
        If ELS_5.debugvlistF_loaded Then Exit Sub

        Me.Text = Format2("Debug window", AppTitle)
        LoadFormSettings(Me)

        Me.Left = 0
        Me.Top = 0

        ' Only the listed sizes are accepted; any other stored value, including a missing one,
        ' falls back to 5000.
        Dim vAnz As Integer = ELS5_FCT.valI(GetSetting(AppTitle, "Settings", Me.Name & "_MaxItems", "5000"), False)
        Select Case vAnz
            Case 10000, 25000, 50000, 100000
                Me.MaxItems = vAnz
            Case Else
                Me.MaxItems = 5000
        End Select

        Me.tsddb1.Text = "Max items"
        Me.tssl1.Text = CStr(Me.MaxItems)
        Me.tssl2.Text = CStr(Me.cnt)
        Me.tssl3.Text = ""

        ReDim Me.itmX(Me.MaxItems - 1)

        ' Every slot gets placeholder text up front, so the handlers can write SubItems(1) without
        ' creating items.
        Dim items() As String = {"01.01.2000  00:00:00.000", "---------------------------------------------"}
        For i As Integer = 0 To Me.MaxItems - 1
            Me.itmX(i) = New ListViewItem(items)
        Next

        Me.lvDebug.AllowDetectSubItem = False
        ' The size is set to zero before switching to virtual mode, so no rows are requested
        ' before the first message.
        Me.lvDebug.VirtualListSize = 0
        Me.lvDebug.VirtualMode = True
        Me.lvDebug.Columns.Add("Timestamp", 140)
        Me.lvDebug.Columns.Add("Debug message ...", 300)
        Me.lvDebug.FitColumnWidth0(1, 300)

        Me.stopTimer1 = New Timer

        ELS_5.debugvlistF_loaded = True

    End Sub

    Private Sub debugvlistF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' While a copy runs, the cursor is AppStarting, so closing is refused until it returns to
        ' Default.
        If Me.Cursor <> Cursors.Default Then
            Beep()
            e.Cancel = True
        Else
            ELS5_FCT.SaveFormSettings(Me)
        End If
    End Sub

    Private Sub debugvlistF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ELS_5.debugvlistF_loaded = False
    End Sub

    ''' <summary>
    ''' Any item other than tsmi2 to tsmi5 selects 5000. The form closes so that the next Load
    ''' allocates the buffer at the new size.
    ''' </summary>
    Private Sub tsmiX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmi1.Click, tsmi2.Click, tsmi3.Click, tsmi4.Click, tsmi5.Click

        Dim vName As String
        Dim vAnz As Integer

        vName = DirectCast(sender, ToolStripMenuItem).Name
        If vName = Me.tsmi2.Name Then
            vAnz = 10000
        ElseIf vName = Me.tsmi3.Name Then
            vAnz = 25000
        ElseIf vName = Me.tsmi4.Name Then
            vAnz = 50000
        ElseIf vName = Me.tsmi5.Name Then
            vAnz = 100000
        Else
            vAnz = 5000
        End If

        Me.tssl3.Text = "Debug window needs to restart ..."
        pause(800)
        SaveSetting(AppTitle, "Settings", Me.Name & "_MaxItems", CStr(vAnz))
        Me.Close()

    End Sub

    ''' <summary>
    ''' Start tick and duration of the quiet window used by stopTimer.
    ''' </summary>
    Private ai As Integer, aj As Integer
    ''' <summary>
    ''' Mode 1 records the start; mode 2 returns True once aj ms have passed, or if the tick count
    ''' went below the start. Otherwise it returns the default False.
    ''' </summary>
    Private Function stopTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        'mode: 1 starten, 2 testen

        Dim dtickA As Integer
        Select Case mode
            Case 1
                ai = ELS5_FCT.Get_TickCount()
                aj = msec
            Case 2
                dtickA = ELS5_FCT.Get_TickCount()
                If ai > dtickA Or dtickA - ai >= aj Then
                    aj = 0
                    Return True
                End If
        End Select

    End Function

    Private Sub stopTimer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles stopTimer1.Tick
        ' Runs every 400 ms, but acts only once 2000 ms have passed without a new message.
        If Not stopTimer(0, 2) Then Exit Sub

        Me.stopTimer1.Enabled = False
        Me.stopTimerActive = False
        ' The elapsed time shown is from the first to the last message of the burst, not to the
        ' moment the window lapsed.
        Dim dtick As Integer = Me.ticks2 - Me.ticks1
        Me.tssl3.Text = CStr(dtick) & " ms"
        Me.ticks1 = 0
        Me.ticks2 = 0
        If Me.lvUpdateActive Then
            Me.lvDebug.EndUpdate()
            Me.lvUpdateActive = False
        End If
        Me.lvDebug.Refresh()
    End Sub

End Class
