' A modal dialog for picking items from the lvSelect list. Its buttons confirm, cancel, select
' every item or clear the selection, and a label shows the selected count against the total.
' UnloadMode records why the form is closing: Load sets it to loading, Shown resets it to user,
' the buttons set ok or cancel, and FormClosing treats a close still marked as user as a cancel.
' Tag mirrors the outcome as "ok" or "cancel". Find requests from the list go through f1.
Option Strict On
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Friend Class lvselF
    Inherits System.Windows.Forms.Form
#Region "Form Variables"
    Dim f1 As findlvF 'find_f

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormLoaded As Boolean
#End Region

#Region "Form Functions"
    Public Sub Unload()
        ' The list and the find form are cleaned up only if Load has run. UnloadMode is set before
        ' Close so that FormClosing does not overwrite Tag with "cancel".
        If FormLoaded Then
            lvSelect.Clear(True)
            Call UnloadNewFindLvF(f1)
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

    Public Property HelpContextID() As Integer
        Get
            Return FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property
#End Region

#Region "Control Functions"
    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        With lvSelect
            ' An empty list may be confirmed. A list with items but no selection shows a message
            ' naming the first column header, and the dialog stays open.
            If .ListItems.Count > 0 AndAlso .SelectCount = 0 Then
                Call MsgBox1(using1S(LG(77), .ColumnHeaders(0).Text), MsgBoxStyle.Information, "")
                .Focus()

                Exit Sub
            End If
        End With

        Tag = "ok"
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdSetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click
        lvSelect.SelectAll()
        ' ClickX is called directly so the count label follows the new selection.
        Call lvSelect_ClickX()
        cmdOk.Focus()
    End Sub

    Private Sub cmdUnSetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUnSetAll.Click
        lvSelect.UnSelectAll()
        Call lvSelect_ClickX()
        lvSelect.Focus()
    End Sub
#End Region

#Region " Events "
    Private Sub lvselF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only F1 with no Shift, Ctrl or Alt opens help.
        If (e.Shift Or e.Control Or e.Alt) Then Exit Sub

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(HelpContextID)
        End Select
    End Sub

    Private Sub lvselF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If lblCount.Visible Then Call lvSelect_ClickX()

        ' Back to user after loading, so closing from the title bar is treated as a cancel in
        ' FormClosing.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub lvselF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centering and captions run once per instance. Disposed clears FormLoaded again.
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            Call CenterToScreen()

            lblCount.Text = ""
            cmdUnSetAll.Text = LG(7)
            cmdSetAll.Text = LG(8)
            cmdOk.Text = LG(9)
            cmdEsc.Text = LG(10)
        End If
    End Sub

    Private Sub lvselF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Any close not started by OK, Cancel or Unload counts as a cancel.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        End If

        lblCount.Text = ""
        ' Cleared so that each showing must set its own help topic.
        HelpContextID = 0
    End Sub

    Private Sub lvselF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    Private Sub lvSelect_ClickX() Handles lvSelect.ClickX
        ' While hidden, the label is not updated. Shown refreshes it once the form appears.
        If Visible AndAlso lvSelect.Visible Then
            ' Passes the selected count, then the total, into the "# / #" pattern.
            lblCount.Text = using2I("# / #", lvSelect.SelectCount, lvSelect.ListItems.Count)
        End If
    End Sub

    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
        ' A double-click goes through the same empty-selection check as OK.
        Call cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub

    Private Sub lvSelect_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvSelect.xStartFind
        Call Find_lv(Me, f1, lvSelect, FindNext)
        ' Tells the list that the find form is now loaded.
        findlvF_loaded = True
    End Sub
#End Region
End Class
