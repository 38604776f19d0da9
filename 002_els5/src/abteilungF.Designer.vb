<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class abteilungF
#Region "Vom Windows Form-Designer generierter Code "

	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'Hinweis: Die folgende Prozedur wird vom Windows Form-Designer benötigt
	'Sie kann mit dem Windows Form-Designer bearbeitet werden.
	'Die Bearbeitung mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(abteilungF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmFound = New System.Windows.Forms.GroupBox
        Me.lstFound = New cyvilor.ctrl_lst
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.frmFound.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmFound
        '
        Me.frmFound.BackColor = System.Drawing.SystemColors.Control
        Me.frmFound.Controls.Add(Me.lstFound)
        Me.frmFound.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmFound.Location = New System.Drawing.Point(4, 6)
        Me.frmFound.Name = "frmFound"
        Me.frmFound.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmFound.Size = New System.Drawing.Size(265, 199)
        Me.frmFound.TabIndex = 1
        Me.frmFound.TabStop = False
        Me.frmFound.Text = "found"
        '
        'lstFound
        '
        Me.lstFound.AutoFocus = False
        Me.lstFound.BackColor = System.Drawing.Color.Ivory
        Me.lstFound.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstFound.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstFound.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstFound.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstFound.ListIndex = -1
        Me.lstFound.Location = New System.Drawing.Point(14, 22)
        Me.lstFound.Name = "lstFound"
        Me.lstFound.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstFound.Size = New System.Drawing.Size(237, 160)
        Me.lstFound.Sorted = True
        Me.lstFound.TabIndex = 0
        Me.lstFound.ToolTipText = ""
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(32, 218)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(142, 218)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'abteilungF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(275, 256)
        Me.Controls.Add(Me.frmFound)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(55, 74)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "abteilungF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "abteilungF"
        Me.frmFound.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lstFound As cyvilor.ctrl_lst
    Public WithEvents frmFound As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
#End Region
End Class
