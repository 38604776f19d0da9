Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows.Forms

''' <summary>
''' A ListBox with VB6-style members: ItemData, List, ListIndex, Selected and NextSelected.
''' Ctrl+A selects all, and Ctrl+C or Ctrl+Insert copies. The background is EditBackColor while
''' focused and BackColorDefault otherwise.
''' </summary>
Public Class ctrl_lst
    Inherits System.Windows.Forms.ListBox
    ' This ListBox replacement is intended to be comparable to the VB6 list control.
    ' It uses system colors for the edit background.


    '  Member variables and their interaction through properties

    Private lstToolTip As String = "" ' ToolTipText
    ''' <summary>
    ''' OLE colour value used as the background while the list does not have focus.
    ''' </summary>
    Private lst1DefBackColor As Color = System.Drawing.ColorTranslator.FromOle(15794175) ' BackColorDefault
    Private lst1EditBackColor As Color = SystemColors.Window ' EditBackColor

    ''' <summary>
    ''' The start tick and the length are Static, so one pause is shared by every call on this
    ''' instance. Mode 2 returns False until the length has passed, and any other mode returns
    ''' False.
    ''' </summary>
    Private Function xTimer_Pause(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' mode 1 starts a pause of msec milliseconds
        ' mode 2 returns True once the pause has elapsed
        Static StartTick As Integer
        Static PauseLength As Integer
        Dim NowTick As Integer
        Select Case mode
            Case 1
                StartTick = ConstsAndFunctions.GetTickCount()
                PauseLength = msec
            Case 2
                NowTick = ConstsAndFunctions.GetTickCount()
                ' A tick count below the start, as after the counter wraps, ends the pause at
                ' once instead of waiting. PauseLength is then zeroed, so later mode 2 calls
                ' return True straight away.
                If StartTick > NowTick Or NowTick - StartTick >= PauseLength Then
                    PauseLength = 0
                    xTimer_Pause = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Copies the selected items to the clipboard, one per line with a trailing line break.
    ''' Example: with "a" and "c" selected the text is "a", newline, "c", newline. With nothing
    ''' selected the clipboard is only cleared.
    ''' </summary>
    Private Sub CopyItems()
        Dim x As String = "" ' string being generated in loop
        Dim y As String = "" ' final string and the variable returned to the clipboard
        Dim tL As Integer ' temp storage for ListCount
        Dim sCursor As System.Windows.Forms.Cursor  ' temp storage for the mouse pointer
        Dim I As Integer

        tL = Items.Count
        If ListCount = 0 Then Return ' no items in this control, so nothing to copy

        If SelectedItems.Count = 0 Then ' no items selected, so clear the clipboard and get out
            Clipboard.Clear()
            Exit Sub
        End If

        sCursor = System.Windows.Forms.Cursor.Current
        ' The pause starts before the text is built, so the building time counts toward the
        ' 300 ms shown with the busy cursor.
        xTimer_Pause(300, 1)
        System.Windows.Forms.Cursor.Current = Cursors.AppStarting
        For I = 0 To tL - 1
            If GetSelected(I) Then
                x = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me, I)
                If (y = "") Then
                    y = x
                Else
                    y = y & vbNewLine & x
                End If
            End If
        Next
        Clipboard.Clear()
        Clipboard.SetText(y & vbNewLine)
        ' pause, just for the visual interest of it

        Do Until xTimer_Pause(0, 2)
            ' DoEvents keeps the form responsive while waiting, but it can dispatch further
            ' key presses into this control. The flag in KeyCodeCheck_lst1 stops a second copy
            ' from starting.
            System.Windows.Forms.Application.DoEvents()
        Loop

        System.Windows.Forms.Cursor.Current = sCursor
    End Sub

    Private Sub KeyCodeCheck_lst1(ByVal KeyCode As Integer, ByVal Shift As Integer)
        ' adds a Select All (Ctrl+A) for lists with MultiExtended or MultiSimple selection
        ' and a copy to clipboard (Ctrl+C, Ctrl+Insert)
        '
        Static InCopyProcess As Boolean ' to prevent repeated calls
        If InCopyProcess = True Then Exit Sub
        InCopyProcess = True

        ' handle select all requests and copy to clipboard
        If ((Shift And 2) = 2) Then
            If (KeyCode = Keys.A) Then
                ' select all
                Dim I As Integer
                ' In One or None selection mode Ctrl+A does nothing, while copying works in
                ' any mode.
                Select Case Me.SelectionMode
                    Case System.Windows.Forms.SelectionMode.MultiExtended, System.Windows.Forms.SelectionMode.MultiSimple
                        For I = 0 To Items.Count - 1
                            If GetSelected(I) = False Then SetSelected(I, True)
                        Next I
                End Select
            ElseIf (KeyCode = Keys.Insert) Or (KeyCode = Keys.C) Then
                CopyItems()
            End If
        End If
        InCopyProcess = False
    End Sub

    Private NoClickEvent As Boolean
    Public Event ClickX()
    ''' <summary>
    ''' ClickX fires on every selection change, including changes made in code, unless
    ''' NoClickOnListIndex was called first.
    ''' </summary>
    Private Sub lst_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.SelectedIndexChanged
        If NoClickEvent = False Then RaiseEvent ClickX()
    End Sub

    Public Event DblClick()
    Private Sub lst_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    Public Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    Public Event KeyPressX(ByRef KeyAscii As Integer)
    Public Event KeyUpX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    Private Sub lst_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim Shift As Integer
        If eventArgs.Shift Then Shift = 1
        If eventArgs.Control Then Shift = Shift Or 2
        If eventArgs.Alt Then Shift = Shift Or 4
        ' Handlers of KeyDownX run before the built-in shortcuts are checked.
        RaiseEvent KeyDownX(eventArgs.KeyCode, Shift)
        KeyCodeCheck_lst1(eventArgs.KeyCode, Shift)
    End Sub
    Private Sub lst_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        RaiseEvent KeyPressX(KeyAscii)
        ' A KeyPressX handler that sets KeyAscii to 0 swallows the key.
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub
    Private Sub lst_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim Shift As Integer
        If eventArgs.Shift Then Shift = 1
        If eventArgs.Control Then Shift = Shift Or 2
        If eventArgs.Alt Then Shift = Shift Or 4
        RaiseEvent KeyUpX(eventArgs.KeyCode, Shift)
    End Sub

    Private Sub lst_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.GotFocus
        ' Colours are compared as OLE values rather than with Color equality, which also
        ' weighs the colour's name.
        If System.Drawing.ColorTranslator.ToOle(Me.BackColor) = System.Drawing.ColorTranslator.ToOle(lst1EditBackColor) Then
            lst1HasFocus = True
        Else
            ' background is not the edit color, so set it
            Me.BackColor = lst1EditBackColor
            lst1HasFocus = True
        End If
    End Sub
    Private Sub lst_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.LostFocus
        If System.Drawing.ColorTranslator.ToOle(Me.BackColor) = System.Drawing.ColorTranslator.ToOle(lst1DefBackColor) Then
            lst1HasFocus = False
        Else
            ' background is not the default color, so set it
            Me.BackColor = lst1DefBackColor
            lst1HasFocus = False
        End If
    End Sub


    Public Event MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    Private Sub lst_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim Button As Integer
        ' new code provides same functionality as VB6 MouseDown event
        Select Case eventArgs.Button
            Case Windows.Forms.MouseButtons.Left
                Button = 1
            Case Windows.Forms.MouseButtons.Right
                Button = 2 ' right mouse event (context menu)
            Case Windows.Forms.MouseButtons.Middle
                Button = 4
        End Select
        ' Modifier state is read from the keyboard when the event is handled. It uses the same
        ' bits as KeyDownX: 1 Shift, 2 Ctrl, 4 Alt.
        Dim shift As Integer = (If(My.Computer.Keyboard.ShiftKeyDown, 1, 0) Or If(My.Computer.Keyboard.CtrlKeyDown, 2, 0)) Or If(My.Computer.Keyboard.AltKeyDown, 4, 0)

        RaiseEvent MouseDownX(Button, shift, eventArgs.X, eventArgs.Y)
    End Sub

    Private lst1HasFocus As Boolean
    Private lst1AutoFocus As Boolean
    Private lst1MultiSelect As Boolean
    Private Sub lst_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' While the mouse moves over the list, a focused list gets its edit colour back if the
        ' background was changed. An unfocused list takes focus when AutoFocus is set, and
        ' lst_GotFocus then sets the colour.
        If System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) <> System.Drawing.ColorTranslator.ToOle(lst1EditBackColor) Then
            If lst1HasFocus = True Then
                MyBase.BackColor = lst1EditBackColor
            Else
                If lst1AutoFocus Then
                    On Error Resume Next ' in case the control is disabled
                    Focus()
                    On Error GoTo 0
                End If
            End If
        End If
    End Sub

    Public Property ToolTipText() As String
        Get
            ToolTipText = lstToolTip
        End Get
        Set(ByVal Value As String)
            lstToolTip = Value
        End Set
    End Property

    Property BackColorDefault() As System.Drawing.Color
        Get
            BackColorDefault = lst1DefBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            lst1DefBackColor = Value
        End Set
    End Property

    Property EditBackColor() As System.Drawing.Color
        Get
            EditBackColor = lst1EditBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            lst1EditBackColor = Value
        End Set
    End Property
    Property AutoFocus() As Boolean
        Get
            AutoFocus = lst1AutoFocus
        End Get
        Set(ByVal Value As Boolean)
            lst1AutoFocus = Value
        End Set
    End Property
    Public Function AddItem(ByVal xItem As String) As Integer
        AddItem = Items.Add(xItem)
    End Function

    Default Public ReadOnly Property List(ByVal xIndex As Integer) As String
        Get
            ' if an item doesn't exist, return an empty string
            If xIndex < 0 Or xIndex >= ListCount Then
                List = ""
            Else
                List = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me, xIndex)
            End If
        End Get
    End Property

    Property ListIndex() As Integer
        Get
            ListIndex = SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ' if NoClickEvent is set to true, the click event caused by this change is ignored
            ' this serves to prevent a click event being caused by the Click Event Handler itself
            If Value < -1 Or Value >= ListCount Then Exit Property

            ' -1 is accepted and clears the selection, while values outside -1 to ListCount -
            ' 1 are ignored.
            SelectedIndex = Value
            ' NoClickEvent is cleared after the change, so NoClickOnListIndex suppresses
            ' ClickX only for this one assignment.
            NoClickEvent = False

        End Set
    End Property

    ''' <summary>
    ''' Out-of-range reads return 0, and writes to them are ignored.
    ''' </summary>
    Property ItemData(ByVal xIndex As Integer) As Integer
        Get
            ' if an item doesn't exist, return 0
            If xIndex < 0 Or xIndex >= ListCount Then
                ItemData = 0
            Else
                ItemData = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me, xIndex)
            End If
        End Get
        Set(ByVal Value As Integer)
            ' if an item doesn't exist, do nothing
            If xIndex < 0 Or xIndex >= ListCount Then Exit Property
            Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(Me, xIndex, Value)
        End Set
    End Property

    ReadOnly Property ListCount() As Integer
        Get
            ListCount = Items.Count
        End Get
    End Property

    ReadOnly Property SelCount() As Integer
        Get
            SelCount = SelectedItems.Count
        End Get
    End Property

    Property Selected(ByVal xIndex As Integer) As Boolean
        Get
            ' if an item doesn't exist, return False
            If xIndex < 0 Or xIndex >= ListCount Then
                Selected = False
            Else
                Selected = GetSelected(xIndex)
            End If
        End Get
        Set(ByVal Value As Boolean)
            If xIndex < 0 Or xIndex >= ListCount Then Exit Property
            ' if an item doesn't exist, do nothing
            SetSelected(xIndex, Value)
            ' As with ListIndex, this clears a pending NoClickOnListIndex after the change.
            NoClickEvent = False
        End Set
    End Property

    ''' <summary>
    ''' Start with xIndex = -1 to get the first selected item. Example: with items 2 and 5
    ''' selected, successive calls return item 2, then item 5, then "" with xIndex back at -1,
    ''' ready to start over.
    ''' </summary>
    Public Function NextSelected(ByRef xIndex As Integer) As String
        ' find the next Selected item after the value of xIndex
        ' if one exists, return it and the Index
        ' if one doesn't exist, return "" and set xIndex to -1
        Dim nL As Integer
        nL = ListCount
        Do
            xIndex = xIndex + 1
            If xIndex >= nL Then
                xIndex = -1
                NextSelected = ""
                Exit Function
            End If
        Loop While GetSelected(xIndex) = False
        NextSelected = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me, xIndex)
    End Function

    Public Sub Clear()
        Items.Clear()
    End Sub

    Public Sub NoClickOnListIndex()
        ' sets up to ignore the next click event 
        NoClickEvent = True
    End Sub
    Sub New()
        MyBase.New()
        ' set default property values
        EditBackColor = lst1EditBackColor
        ' The control starts in the unfocused colour until lst_GotFocus switches it to
        ' EditBackColor.
        BackColor = lst1DefBackColor
    End Sub
End Class
