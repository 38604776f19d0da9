<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class msgbox4F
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Public WithEvents pic1 As System.Windows.Forms.PictureBox
	Public WithEvents cmdNoAll As System.Windows.Forms.Button
	Public WithEvents cmdNo As System.Windows.Forms.Button
	Public WithEvents cmdYesAll As System.Windows.Forms.Button
	Public WithEvents cmdYes As System.Windows.Forms.Button
	Public WithEvents lblText As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(msgbox4F))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.pic1 = New System.Windows.Forms.PictureBox
		Me.cmdNoAll = New System.Windows.Forms.Button
		Me.cmdNo = New System.Windows.Forms.Button
		Me.cmdYesAll = New System.Windows.Forms.Button
		Me.cmdYes = New System.Windows.Forms.Button
		Me.lblText = New System.Windows.Forms.Label
		CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.pic1.BackColor = System.Drawing.SystemColors.Control
		Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
		Me.pic1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.pic1.Image = CType(resources.GetObject("pic1.Image"), System.Drawing.Image)
		Me.pic1.Location = New System.Drawing.Point(28, 20)
		Me.pic1.Name = "pic1"
		Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pic1.Size = New System.Drawing.Size(32, 32)
		Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pic1.TabIndex = 5
		Me.pic1.TabStop = False
		Me.cmdNoAll.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNoAll.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNoAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdNoAll.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNoAll.Location = New System.Drawing.Point(292, 74)
		Me.cmdNoAll.Name = "cmdNoAll"
		Me.cmdNoAll.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNoAll.Size = New System.Drawing.Size(85, 23)
		Me.cmdNoAll.TabIndex = 3
		Me.cmdNoAll.Text = "cmdNoAll"
		Me.cmdNoAll.UseVisualStyleBackColor = False
		Me.cmdNo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNo.Location = New System.Drawing.Point(202, 74)
		Me.cmdNo.Name = "cmdNo"
		Me.cmdNo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNo.Size = New System.Drawing.Size(85, 23)
		Me.cmdNo.TabIndex = 2
		Me.cmdNo.Text = "cmdNo"
		Me.cmdNo.UseVisualStyleBackColor = False
		Me.cmdYesAll.BackColor = System.Drawing.SystemColors.Control
		Me.cmdYesAll.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYesAll.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYesAll.Location = New System.Drawing.Point(98, 74)
		Me.cmdYesAll.Name = "cmdYesAll"
		Me.cmdYesAll.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdYesAll.Size = New System.Drawing.Size(85, 23)
		Me.cmdYesAll.TabIndex = 1
		Me.cmdYesAll.Text = "cmdYesAll"
		Me.cmdYesAll.UseVisualStyleBackColor = False
		Me.cmdYes.BackColor = System.Drawing.SystemColors.Control
		Me.cmdYes.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYes.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYes.Location = New System.Drawing.Point(8, 74)
		Me.cmdYes.Name = "cmdYes"
		Me.cmdYes.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdYes.Size = New System.Drawing.Size(85, 23)
		Me.cmdYes.TabIndex = 0
		Me.cmdYes.Text = "cmdYes"
		Me.cmdYes.UseVisualStyleBackColor = False
		Me.lblText.AutoSize = True
		Me.lblText.BackColor = System.Drawing.SystemColors.Control
		Me.lblText.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblText.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblText.Location = New System.Drawing.Point(86, 26)
		Me.lblText.Name = "lblText"
		Me.lblText.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblText.Size = New System.Drawing.Size(301, 13)
		Me.lblText.TabIndex = 4
		Me.lblText.Text = "+++++++++++++++++++++++++++++++++++++++++++++++++"
		Me.AcceptButton = Me.cmdYes
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdNoAll
		Me.ClientSize = New System.Drawing.Size(385, 105)
		Me.ControlBox = False
		Me.Controls.Add(Me.pic1)
		Me.Controls.Add(Me.cmdNoAll)
		Me.Controls.Add(Me.cmdNo)
		Me.Controls.Add(Me.cmdYesAll)
		Me.Controls.Add(Me.cmdYes)
		Me.Controls.Add(Me.lblText)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "msgbox4F"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Form1"
		CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
