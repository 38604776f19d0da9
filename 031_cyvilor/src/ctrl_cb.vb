''' <summary>
''' Extends the WinForms combo box with VB6-style events and list members. Key, key-press and
''' selection events are re-raised with integer key codes and a Shift/Ctrl/Alt bitmask. The box
''' shows a default back color when unfocused and an edit color while focused, and the focus
''' handlers and MouseMove share the focus flag and both colors. LostFocus can optionally trim the
''' text. The list helpers wrap Items with range checks that return "" or 0 instead of throwing, and
''' calling NoClickOnListIndex before assigning ListIndex stops that assignment from raising ClickX.
''' </summary>
Public Class ctrl_cb
    Inherits System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Raised from SelectedIndexChanged, so it fires for selection changes made by code and by the
    ''' user alike, unless NoClickEvent is set.
    ''' </summary>
    Public Event ClickX()
    Public Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    ''' <summary>
    ''' KeyAscii is passed by reference so a handler can set it to 0 to swallow the keystroke.
    ''' </summary>
    Public Event KeyPressX(ByRef KeyAscii As Integer)
    Public Event KeyUpX(ByVal KeyCode As Integer, ByVal Shift As Integer)

    Private cbToolTip As String = "" 'D
    Private cb1DefBackColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF) 'D
    Private cb1EditBackColor As System.Drawing.Color = System.Drawing.SystemColors.Window
    Private cb1TrimText As Boolean 'D
    Private cb1HasFocus As Boolean
    Private cb1AutoFocus As Boolean 'D
    ''' <summary>
    ''' Set by NoClickOnListIndex and cleared by the ListIndex setter; while it is true, every
    ''' selection change raises no ClickX, including user changes made before the next ListIndex
    ''' assignment.
    ''' </summary>
    Private NoClickEvent As Boolean

    Private Sub cb_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.SelectedIndexChanged
        If NoClickEvent Then Exit Sub
        RaiseEvent ClickX()
    End Sub


    Private Sub cb_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.GotFocus
        ' Colors are compared through their OLE values, so BackColor is assigned only when the
        ' shown color really differs.
        If System.Drawing.ColorTranslator.ToOle(BackColor) <> System.Drawing.ColorTranslator.ToOle(cb1EditBackColor) Then BackColor = cb1EditBackColor
        cb1HasFocus = True
    End Sub

    Private Sub cb_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer, Shift As Integer
        KeyCode = e.KeyCode
        ' The modifiers build a bitmask with Shift=1, Ctrl=2 and Alt=4 combined by Or; for
        ' example, Ctrl+Alt gives 6.
        If e.Shift Then Shift = Shift Or 1
        If e.Control Then Shift = Shift Or 2
        If e.Alt Then Shift = Shift Or 4
        RaiseEvent KeyDownX(KeyCode, Shift)
    End Sub

    Private Sub cb_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)
        RaiseEvent KeyPressX(KeyAscii)
        ' Only a zero result has an effect: the key is marked handled and not entered. Other
        ' values a handler writes back are not copied into e.KeyChar.
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub cb_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        Dim KeyCode As Integer, Shift As Integer
        KeyCode = e.KeyCode
        If e.Shift Then Shift = Shift Or 1
        If e.Control Then Shift = Shift Or 2
        If e.Alt Then Shift = Shift Or 4
        RaiseEvent KeyUpX(KeyCode, Shift)
    End Sub

    Private Sub cb_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LostFocus
        If System.Drawing.ColorTranslator.ToOle(BackColor) <> System.Drawing.ColorTranslator.ToOle(cb1DefBackColor) Then BackColor = cb1DefBackColor
        cb1HasFocus = False
        ' With TrimText on, leading and trailing blanks are removed from the text each time focus
        ' leaves.
        If cb1TrimText Then
            Dim s As String
            s = Trim(Text)
            Text = s
        End If
    End Sub

    Private Sub cb_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
        If cb1HasFocus Then
            ' While focused, mouse movement re-applies the edit color in case something else
            ' changed BackColor.
            If System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) <> System.Drawing.ColorTranslator.ToOle(cb1EditBackColor) Then MyBase.BackColor = cb1EditBackColor
        ElseIf cb1AutoFocus Then
            ' With AutoFocus, hovering over an unfocused box moves focus to it; On Error Resume
            ' Next ignores any failure from Focus.
            On Error Resume Next
            Me.Focus()
            On Error GoTo 0
        End If
    End Sub

    Public Property TrimText() As Boolean
        Get
            TrimText = cb1TrimText
        End Get
        Set(ByVal TrimText As Boolean)
            cb1TrimText = TrimText
        End Set
    End Property
    Public Property ToolTipText() As String 'D
        Get
            ToolTipText = cbToolTip
        End Get
        Set(ByVal ToolTipText As String)
            cbToolTip = ToolTipText
        End Set
    End Property
    '07.03.05 v4.3.5
    Public Property BackColorDefault() As System.Drawing.Color
        Get
            Return cb1DefBackColor
        End Get
        Set(ByVal BackColorDefault As System.Drawing.Color)
            cb1DefBackColor = BackColorDefault
        End Set
    End Property
    Public Property EditBackColor() As System.Drawing.Color
        Get
            EditBackColor = cb1EditBackColor
        End Get
        Set(ByVal EditBackColor As System.Drawing.Color)
            cb1EditBackColor = EditBackColor
        End Set
    End Property


    Public Property AutoFocus() As Boolean
        Get
            AutoFocus = cb1AutoFocus
        End Get
        Set(ByVal AutoFocus As Boolean)
            cb1AutoFocus = AutoFocus
        End Set
    End Property

    '--- CB-ListBox-Funktionen, andere ---
    Public Function AddItem(ByVal xItem As String, Optional ByVal Index As Integer = -1) As Integer
        ' The value -1 appends and returns the index that Items.Add reports; any other value
        ' inserts at that position and is returned unchanged, so Insert decides what happens for
        ' an out-of-range index.
        If Index = -1 Then
            AddItem = MyBase.Items.Add(xItem)
        Else
            MyBase.Items.Insert(Index, xItem)
            AddItem = Index
        End If
    End Function
    Default Public ReadOnly Property List(ByVal xIndex As Integer) As String
        Get
            ' An out-of-range index yields "" instead of throwing; otherwise the item's display
            ' string comes from the VB6 compatibility library.
            If xIndex < 0 Or xIndex >= MyBase.Items.Count Then
                List = ""
            Else
                List = Compatibility.VB6.GetItemString(Me, xIndex)
            End If
        End Get
    End Property
    Public Property ListIndex() As Integer
        Get
            ListIndex = MyBase.SelectedIndex
        End Get
        Set(ByVal ListIndex As Integer)
            ' Values below -1 or at or above Count are ignored silently; -1 clears the selection.
            If ListIndex < -1 Or ListIndex >= MyBase.Items.Count Then Exit Property
            '-- WinForms: kein Click-Event
            MyBase.SelectedIndex = ListIndex
            ' The SelectedIndexChanged raised during the assignment above still sees the flag set,
            ' so clearing it here limits a NoClickOnListIndex request to this one change.
            NoClickEvent = False
        End Set
    End Property
    Public Property ItemData(ByVal xIndex As Integer) As Integer
        Get
            If xIndex < 0 Or xIndex >= MyBase.Items.Count Then
                ' Out-of-range reads return 0, which looks the same as a stored 0.
                ItemData = 0
            Else
                ItemData = Compatibility.VB6.GetItemData(Me, xIndex)
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Writes to an out-of-range index are dropped without error.
            If xIndex < 0 Or xIndex >= MyBase.Items.Count Then Exit Property
            Compatibility.VB6.SetItemData(Me, xIndex, Value)
        End Set
    End Property
    Public ReadOnly Property ListCount() As Integer
        Get
            ListCount = MyBase.Items.Count
        End Get
    End Property
    Public Sub Clear()
        MyBase.Items.Clear()
    End Sub

    ''' <summary>
    ''' Call this just before assigning ListIndex to keep that assignment from raising ClickX.
    ''' </summary>
    Public Sub NoClickOnListIndex()
        '-- WinForms: Click-Event
        NoClickEvent = True
    End Sub

    Public Sub New()
        EditBackColor = cb1EditBackColor
        ' The box starts in the unfocused color so it matches the state LostFocus restores.
        MyBase.BackColor = cb1DefBackColor
    End Sub
End Class
