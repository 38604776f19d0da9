' Wraps a Windows Forms combo box so that it raises VB6-style events and shows focus with two
' background colors. Key events are forwarded with the key code and a Shift bitmask. Selection
' changes become ClickX unless they are suppressed. The background switches to the edit color on
' focus and back to the default color when focus leaves. Index-based helpers read and write items,
' their text and their attached integer data, and return neutral values for out-of-range indexes.
' To change the selection without a ClickX, call NoClickOnListIndex and then assign ListIndex,
' which clears the suppression afterwards.
Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class ctrl_cb
    Inherits System.Windows.Forms.ComboBox
    Public Event ClickX()
    Public Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    Public Event KeyPressX(ByRef KeyAscii As Integer)
    Public Event KeyUpX(ByVal KeyCode As Integer, ByVal Shift As Integer)

    Private cbToolTip As String = ""
    Private cb1DefBackColor As Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    Private cb1EditBackColor As Color = System.Drawing.SystemColors.Window

    Private cb1HasFocus As Boolean
    Private cb1AutoFocus As Boolean
    ''' <summary>
    ''' Set by NoClickOnListIndex and cleared by the ListIndex setter; while it is True, no
    ''' selection change raises ClickX, including changes the user makes.
    ''' </summary>
    Private NoClickEvent As Boolean

    Private Sub cb_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.SelectedIndexChanged
        If Not NoClickEvent Then RaiseEvent ClickX()
    End Sub

    Private Sub cb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Colors are compared through their OLE values, and BackColor is assigned only when they
        ' differ, which avoids a repaint when the color is already in place.
        If Not System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) = System.Drawing.ColorTranslator.ToOle(cb1EditBackColor) Then MyBase.BackColor = cb1EditBackColor

        cb1HasFocus = True
    End Sub

    Private Sub cb_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim Shift As Integer
        ' Shift is a bitmask with Shift=1, Ctrl=2 and Alt=4, so Ctrl+Alt gives 2 Or 4 = 6.
        If e.Shift Then Shift = 1
        If e.Control Then Shift = Shift Or 2
        If e.Alt Then Shift = Shift Or 4

        RaiseEvent KeyDownX(e.KeyCode, Shift)
    End Sub

    Private Sub cb_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim intKeyAscii As Integer = Asc(e.KeyChar)

        RaiseEvent KeyPressX(intKeyAscii)

        ' The handler may change KeyAscii by reference, but only a change to 0 has an effect: it
        ' swallows the key, because other values are never written back to e.KeyChar.
        If intKeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub cb_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim Shift As Integer
        If e.Shift Then Shift = 1
        If e.Control Then Shift = Shift Or 2
        If e.Alt Then Shift = Shift Or 4

        RaiseEvent KeyUpX(e.KeyCode, Shift)
    End Sub

    Private Sub cb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        If Not System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) = System.Drawing.ColorTranslator.ToOle(cb1DefBackColor) Then MyBase.BackColor = cb1DefBackColor
        cb1HasFocus = False
    End Sub

    Private Sub cb_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' While the control has focus, hovering reasserts the edit color; while it has none and
        ' AutoFocus is on, just moving the mouse over it takes focus, and any error from Focus is
        ' ignored.
        If cb1HasFocus Then
            If Not System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) = System.Drawing.ColorTranslator.ToOle(cb1EditBackColor) Then MyBase.BackColor = cb1EditBackColor
        Else
            If cb1AutoFocus = True Then
                On Error Resume Next
                MyBase.Focus()
                On Error GoTo 0
            End If
        End If
    End Sub

    Public Property ToolTipText() As String
        Set(ByVal Value As String)
            cbToolTip = Value
        End Set
        Get
            ToolTipText = cbToolTip
        End Get
    End Property

    Public Property BackColorDefault() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            cb1DefBackColor = value
        End Set
        Get
            Return cb1DefBackColor
        End Get
    End Property

    Public Property EditBackColor() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            cb1EditBackColor = value
        End Set
        Get
            Return cb1EditBackColor
        End Get
    End Property

    Public Property AutoFocus() As Boolean
        Set(value As Boolean)
            cb1AutoFocus = value
        End Set
        Get
            Return cb1AutoFocus
        End Get
    End Property

    ''' <summary>
    ''' An Index of -1 appends and returns the position Items.Add reports; any other Index is passed
    ''' to Insert as is and returned unchanged.
    ''' </summary>
    Public Function AddItem(ByVal xItem As String, Optional ByVal Index As Integer = -1) As Integer
        If Index = -1 Then
            Return MyBase.Items.Add(xItem)
        Else
            Call MyBase.Items.Insert(Index, xItem)
            Return Index
        End If
    End Function

    ''' <summary>
    ''' Default property, so cb(2) reads the text of item 2; an out-of-range index returns an empty
    ''' string instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property List(ByVal xIndex As Integer) As String
        Get
            If xIndex < 0 Or xIndex >= MyBase.Items.Count Then Return ""

            Return GetItemString(Me, xIndex)
        End Get
    End Property

    Public Property ListIndex() As Integer
        Get
            Return MyBase.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ' -1 is accepted and clears the selection; values below -1 or past the last item are
            ' ignored, and they also leave NoClickEvent unchanged.
            If Value < -1 Or Value >= MyBase.Items.Count Then Exit Property

            MyBase.SelectedIndex = Value
            ' The flag is cleared after the assignment, so a suppression from NoClickOnListIndex
            ' covers only this one change; if the index was already selected, no change event
            ' fires and the flag is still cleared.
            NoClickEvent = False
        End Set
    End Property

    Public Property ItemData(ByVal xIndex As Integer) As Integer
        Get
            ' Item data goes through the VB6 compatibility helpers; reads out of range return 0
            ' and writes out of range are dropped.
            If xIndex < 0 Or xIndex >= MyBase.Items.Count Then Return 0
            Return GetItemData(Me, xIndex)
        End Get
        Set(ByVal Value As Integer)
            If xIndex < 0 Or xIndex >= MyBase.Items.Count Then Exit Property
            SetItemData(Me, xIndex, Value)
        End Set
    End Property

    Public ReadOnly Property ListCount() As Integer
        Get
            Return MyBase.Items.Count
        End Get
    End Property

    Public Sub Clear()
        MyBase.Items.Clear()
    End Sub

    Public Sub NoClickOnListIndex()
        NoClickEvent = True
    End Sub

    Public Sub New()
        MyBase.New()
        Me.EditBackColor = cb1EditBackColor
        ' The control starts in the unfocused default color.
        MyBase.BackColor = cb1DefBackColor
    End Sub
End Class
