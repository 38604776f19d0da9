<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class findlvF
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdSearch As System.Windows.Forms.Button
	Public WithEvents cbFind As System.Windows.Forms.ComboBox
	Public WithEvents lblFind As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.cbFind = New System.Windows.Forms.ComboBox
        Me.lblFind = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(186, 42)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(123, 23)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "esc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearch.Location = New System.Drawing.Point(60, 42)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearch.Size = New System.Drawing.Size(123, 23)
        Me.cmdSearch.TabIndex = 1
        Me.cmdSearch.Text = "search"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'cbFind
        '
        Me.cbFind.BackColor = System.Drawing.SystemColors.Window
        Me.cbFind.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbFind.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbFind.Location = New System.Drawing.Point(118, 8)
        Me.cbFind.Name = "cbFind"
        Me.cbFind.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbFind.Size = New System.Drawing.Size(237, 21)
        Me.cbFind.TabIndex = 0
        '
        'lblFind
        '
        Me.lblFind.BackColor = System.Drawing.SystemColors.Control
        Me.lblFind.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFind.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFind.Location = New System.Drawing.Point(6, 11)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFind.Size = New System.Drawing.Size(107, 17)
        Me.lblFind.TabIndex = 3
        Me.lblFind.Text = "lblFind"
        Me.lblFind.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'findlvF
        '
        Me.AcceptButton = Me.cmdSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(367, 78)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.cbFind)
        Me.Controls.Add(Me.lblFind)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "findlvF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "findlvF"
        Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
