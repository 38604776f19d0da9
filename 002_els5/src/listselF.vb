''' <summary>
''' Shows a dialog with a checked list and reports how it was closed: the OK and Esc buttons set
''' Tag, DialogResult and UnloadMode, and FormClosing treats any other close as a cancel. The count
''' label is refreshed only through lstSelect_SelectedIndexChanged, which the check-all and
''' uncheck-all buttons and Shown call directly. The list's key events keep ShiftPressed current, so
''' moving the selection while Shift is held checks each item reached. FormLoaded limits Unload and
''' the Load setup to a loaded form and is cleared on Disposed.
''' </summary>
Friend Class listselF

#Region "DECLARATIONS"
#Region "Private"
    ''' <summary>
    ''' Holds the Shift state from the last key event in the list; while true, each selection change
    ''' also checks the newly selected item.
    ''' </summary>
    Private ShiftPressed As Boolean
#End Region
#Region "protected"
    ''' <summary>
    ''' FormClosing compares this with ulUser to tell a window close from a button or Unload close.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer

    ''' <summary>
    ''' Load skips its setup when the form is shown again before being disposed.
    ''' </summary>
    Private FormLoaded As Boolean
#End Region
#End Region

#Region "FORM EVENTS & METHODS"
    Public Property HelpContextID() As Integer
        Get
            Return FormHelpContextID
        End Get
        Set(ByVal NewHelpContextID As Integer)
            FormHelpContextID = NewHelpContextID
        End Set
    End Property

    Public Sub Unload()
        If (FormLoaded) Then
            ' Setting ulUnload before Close keeps FormClosing from overwriting Tag with "cancel".
            UnloadMode = UnloadModeEnum.ulUnload
            Me.Close()
        End If
    End Sub
#End Region

#Region "FORM/BLOCK/CONTROL-EVENTS"
    Private Sub cmdEsc_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        ' On a modal form, setting DialogResult closes it, and FormClosing keeps this Tag because
        ' UnloadMode is no longer ulUser.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOk.Click
        Me.Tag = "ok"
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdSetAll_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSetAll.Click
        Dim LastIndex As Integer
        Dim TopIndex As Integer
        Dim iItem As Integer
        With Me.lstSelect
            TopIndex = .TopIndex
            LastIndex = .SelectedIndex
            ' While hidden, the count handler skips the label, so the selection changes in the
            ' loop don't redraw it per item.
            .Visible = False
            For iItem = 0 To .Items.Count - 1
                If Not .GetItemChecked(iItem) Then
                    .SelectedIndex = iItem
                    .SetItemChecked(iItem, True)
                End If
            Next
            ' Clearing the selection, restoring the scroll position and then the old selection (-1
            ' when none) returns the view to where the user left it.
            .SelectedIndex = -1
            .TopIndex = TopIndex
            .Visible = True
            .SelectedIndex = LastIndex
            ' Refreshes the count now that the list is visible again, whether or not restoring the
            ' selection raised the event.
            Call lstSelect_SelectedIndexChanged(lstSelect, New System.EventArgs())
        End With
    End Sub

    Private Sub cmdUnSetAll_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdUnSetAll.Click
        Dim TopIndex As Integer
        Dim iItem As Integer
        With Me.lstSelect
            TopIndex = .TopIndex
            ' Hiding the list keeps it from redrawing once for each item unchecked.
            .Visible = False
            For iItem = 0 To .Items.Count - 1
                If .GetItemChecked(iItem) Then .SetItemChecked(iItem, False)
            Next
            .TopIndex = TopIndex
            .Visible = True
            Call lstSelect_SelectedIndexChanged(lstSelect, New System.EventArgs())
        End With
    End Sub

    Private Sub listselF_KeyDown(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only an unmodified F1 opens help; Shift, Ctrl or Alt with F1 is ignored.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1 '                   [HELP]
                    Call els5F.ShowHelpContextID(Me.HelpContextID)
            End Select
        End If
    End Sub

    Private Sub listselF_Shown(eventSender As System.Object, eventArgs As System.EventArgs) Handles Me.Shown
        If Me.lblCount.Visible Then
            Call lstSelect_SelectedIndexChanged(lstSelect, New System.EventArgs())
        End If
        ' From here on, a close not started by OK, Esc or Unload still reads ulUser and becomes a
        ' cancel.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub listselF_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles Me.Load
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = UnloadModeEnum.ulLoading
            Call Me.CenterToScreen()
            Me.lblCount.Text = ""
            Me.cmdUnSetAll.Text = LG(7)
            Me.cmdSetAll.Text = LG(8)
            Me.cmdOk.Text = LG(9)
            Me.cmdEsc.Text = LG(10)
        End If
    End Sub

    Private Sub listselF_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A title-bar close or similar leaves ulUser in place, so callers reading Tag see
        ' "cancel".
        If (UnloadMode = UnloadModeEnum.ulUser) Then
            Me.Tag = "cancel"
            UnloadMode = UnloadModeEnum.ulCancel
        End If
        ' Clears the count and help context so a reused instance starts empty.
        Me.lblCount.Text = ""
        Me.HelpContextID = 0
    End Sub

    Private Sub listselF_Disposed(eventSender As Object, eventArgs As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    Private Sub lstSelect_SelectedIndexChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles lstSelect.SelectedIndexChanged
        If (Me.Visible) AndAlso (Me.lstSelect.Visible) Then
            ' With 3 of 10 items checked, using2I gets the pattern "# / #" with 3 and 10.
            Me.lblCount.Text = using2I("# / #", Me.lstSelect.CheckedIndices.Count, Me.lstSelect.Items.Count)
        End If
        If (ShiftPressed) Then Call Me.lstSelect.SetItemChecked(Me.lstSelect.SelectedIndex, True)
    End Sub

    Private Sub lstSelect_KeyDown(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstSelect.KeyDown
        ShiftPressed = eventArgs.Shift
    End Sub

    Private Sub lstSelect_KeyUp(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstSelect.KeyUp
        ' Recording on KeyUp too clears the flag once Shift is released.
        ShiftPressed = eventArgs.Shift
    End Sub

    Private Sub lstSelect_Leave(eventSender As System.Object, eventArgs As System.EventArgs) Handles lstSelect.Leave
        ' Leaving the list resets the flag so it can't stay set after focus moves on.
        ShiftPressed = False
    End Sub
#End Region

End Class
