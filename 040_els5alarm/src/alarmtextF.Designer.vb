<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class alarmtextF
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
	Public WithEvents txtText As System.Windows.Forms.TextBox
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents _Line1_1 As System.Windows.Forms.Label
	Public WithEvents _Line1_0 As System.Windows.Forms.Label
	Public WithEvents _lblAlarm_5 As System.Windows.Forms.Label
	Public WithEvents _lblAlarm_4 As System.Windows.Forms.Label
	Public WithEvents _lblAlarm_3 As System.Windows.Forms.Label
	Public WithEvents _lblAlarm_2 As System.Windows.Forms.Label
	Public WithEvents _lblAlarm_1 As System.Windows.Forms.Label
	Public WithEvents _lblAlarm_0 As System.Windows.Forms.Label
	Public WithEvents _lblCol_5 As System.Windows.Forms.Label
	Public WithEvents _lblCol_4 As System.Windows.Forms.Label
	Public WithEvents _lblCol_3 As System.Windows.Forms.Label
	Public WithEvents _lblCol_2 As System.Windows.Forms.Label
	Public WithEvents _lblCol_1 As System.Windows.Forms.Label
	Public WithEvents lblText As System.Windows.Forms.Label
	Public WithEvents _lblCol_0 As System.Windows.Forms.Label
	Public WithEvents Line1 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblAlarm As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblCol As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.txtText = New System.Windows.Forms.TextBox
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOk = New System.Windows.Forms.Button
		Me._Line1_1 = New System.Windows.Forms.Label
		Me._Line1_0 = New System.Windows.Forms.Label
		Me._lblAlarm_5 = New System.Windows.Forms.Label
		Me._lblAlarm_4 = New System.Windows.Forms.Label
		Me._lblAlarm_3 = New System.Windows.Forms.Label
		Me._lblAlarm_2 = New System.Windows.Forms.Label
		Me._lblAlarm_1 = New System.Windows.Forms.Label
		Me._lblAlarm_0 = New System.Windows.Forms.Label
		Me._lblCol_5 = New System.Windows.Forms.Label
		Me._lblCol_4 = New System.Windows.Forms.Label
		Me._lblCol_3 = New System.Windows.Forms.Label
		Me._lblCol_2 = New System.Windows.Forms.Label
		Me._lblCol_1 = New System.Windows.Forms.Label
		Me.lblText = New System.Windows.Forms.Label
		Me._lblCol_0 = New System.Windows.Forms.Label
		Me.Line1 = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.lblAlarm = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.lblCol = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		CType(Me.Line1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblAlarm, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblCol, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.txtText.AcceptsReturn = True
		Me.txtText.BackColor = System.Drawing.SystemColors.Window
		Me.txtText.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtText.Font = New System.Drawing.Font("Verdana", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtText.ForeColor = System.Drawing.Color.Blue
		Me.txtText.Location = New System.Drawing.Point(8, 152)
		Me.txtText.MaxLength = 0
		Me.txtText.Multiline = True
		Me.txtText.Name = "txtText"
		Me.txtText.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtText.Size = New System.Drawing.Size(421, 110)
		Me.txtText.TabIndex = 0
		Me.txtText.Text = "xxx" & ChrW(13) & ChrW(10)
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(224, 274)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(107, 25)
		Me.cmdEsc.TabIndex = 2
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(108, 274)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(107, 25)
		Me.cmdOk.TabIndex = 1
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		Me._Line1_1.BackColor = System.Drawing.SystemColors.WindowText
		Me.Line1.SetIndex(Me._Line1_1, CType(1, Short))
		Me._Line1_1.Location = New System.Drawing.Point(10, 6)
		Me._Line1_1.Name = "_Line1_1"
		Me._Line1_1.Size = New System.Drawing.Size(418, 1)
		Me._Line1_1.TabIndex = 3
		Me._Line1_0.BackColor = System.Drawing.SystemColors.WindowText
		Me.Line1.SetIndex(Me._Line1_0, CType(0, Short))
		Me._Line1_0.Location = New System.Drawing.Point(10, 126)
		Me._Line1_0.Name = "_Line1_0"
		Me._Line1_0.Size = New System.Drawing.Size(418, 1)
		Me._Line1_0.TabIndex = 4
		Me._lblAlarm_5.BackColor = System.Drawing.SystemColors.Control
		Me._lblAlarm_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblAlarm_5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAlarm.SetIndex(Me._lblAlarm_5, CType(5, Short))
		Me._lblAlarm_5.Location = New System.Drawing.Point(184, 104)
		Me._lblAlarm_5.Name = "_lblAlarm_5"
		Me._lblAlarm_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblAlarm_5.Size = New System.Drawing.Size(253, 15)
		Me._lblAlarm_5.TabIndex = 15
		Me._lblAlarm_5.Text = "lblAlarm"
		Me._lblAlarm_4.BackColor = System.Drawing.SystemColors.Control
		Me._lblAlarm_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblAlarm_4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAlarm.SetIndex(Me._lblAlarm_4, CType(4, Short))
		Me._lblAlarm_4.Location = New System.Drawing.Point(184, 86)
		Me._lblAlarm_4.Name = "_lblAlarm_4"
		Me._lblAlarm_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblAlarm_4.Size = New System.Drawing.Size(253, 15)
		Me._lblAlarm_4.TabIndex = 14
		Me._lblAlarm_4.Text = "lblAlarm"
		Me._lblAlarm_3.BackColor = System.Drawing.SystemColors.Control
		Me._lblAlarm_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblAlarm_3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAlarm.SetIndex(Me._lblAlarm_3, CType(3, Short))
		Me._lblAlarm_3.Location = New System.Drawing.Point(184, 68)
		Me._lblAlarm_3.Name = "_lblAlarm_3"
		Me._lblAlarm_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblAlarm_3.Size = New System.Drawing.Size(253, 15)
		Me._lblAlarm_3.TabIndex = 13
		Me._lblAlarm_3.Text = "lblAlarm"
		Me._lblAlarm_2.BackColor = System.Drawing.SystemColors.Control
		Me._lblAlarm_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblAlarm_2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAlarm.SetIndex(Me._lblAlarm_2, CType(2, Short))
		Me._lblAlarm_2.Location = New System.Drawing.Point(184, 50)
		Me._lblAlarm_2.Name = "_lblAlarm_2"
		Me._lblAlarm_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblAlarm_2.Size = New System.Drawing.Size(253, 15)
		Me._lblAlarm_2.TabIndex = 12
		Me._lblAlarm_2.Text = "lblAlarm"
		Me._lblAlarm_1.BackColor = System.Drawing.SystemColors.Control
		Me._lblAlarm_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblAlarm_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAlarm.SetIndex(Me._lblAlarm_1, CType(1, Short))
		Me._lblAlarm_1.Location = New System.Drawing.Point(184, 32)
		Me._lblAlarm_1.Name = "_lblAlarm_1"
		Me._lblAlarm_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblAlarm_1.Size = New System.Drawing.Size(253, 15)
		Me._lblAlarm_1.TabIndex = 11
		Me._lblAlarm_1.Text = "lblAlarm"
		Me._lblAlarm_0.BackColor = System.Drawing.SystemColors.Control
		Me._lblAlarm_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblAlarm_0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAlarm.SetIndex(Me._lblAlarm_0, CType(0, Short))
		Me._lblAlarm_0.Location = New System.Drawing.Point(184, 14)
		Me._lblAlarm_0.Name = "_lblAlarm_0"
		Me._lblAlarm_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblAlarm_0.Size = New System.Drawing.Size(253, 15)
		Me._lblAlarm_0.TabIndex = 10
		Me._lblAlarm_0.Text = "lblAlarm"
		Me._lblCol_5.BackColor = System.Drawing.SystemColors.Control
		Me._lblCol_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblCol_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCol.SetIndex(Me._lblCol_5, CType(5, Short))
		Me._lblCol_5.Location = New System.Drawing.Point(2, 104)
		Me._lblCol_5.Name = "_lblCol_5"
		Me._lblCol_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblCol_5.Size = New System.Drawing.Size(177, 15)
		Me._lblCol_5.TabIndex = 9
		Me._lblCol_5.Text = "lblCol"
		Me._lblCol_5.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblCol_4.BackColor = System.Drawing.SystemColors.Control
		Me._lblCol_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblCol_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCol.SetIndex(Me._lblCol_4, CType(4, Short))
		Me._lblCol_4.Location = New System.Drawing.Point(2, 86)
		Me._lblCol_4.Name = "_lblCol_4"
		Me._lblCol_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblCol_4.Size = New System.Drawing.Size(177, 15)
		Me._lblCol_4.TabIndex = 8
		Me._lblCol_4.Text = "lblCol"
		Me._lblCol_4.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblCol_3.BackColor = System.Drawing.SystemColors.Control
		Me._lblCol_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblCol_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCol.SetIndex(Me._lblCol_3, CType(3, Short))
		Me._lblCol_3.Location = New System.Drawing.Point(2, 68)
		Me._lblCol_3.Name = "_lblCol_3"
		Me._lblCol_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblCol_3.Size = New System.Drawing.Size(177, 15)
		Me._lblCol_3.TabIndex = 7
		Me._lblCol_3.Text = "lblCol"
		Me._lblCol_3.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblCol_2.BackColor = System.Drawing.SystemColors.Control
		Me._lblCol_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblCol_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCol.SetIndex(Me._lblCol_2, CType(2, Short))
		Me._lblCol_2.Location = New System.Drawing.Point(2, 50)
		Me._lblCol_2.Name = "_lblCol_2"
		Me._lblCol_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblCol_2.Size = New System.Drawing.Size(177, 15)
		Me._lblCol_2.TabIndex = 6
		Me._lblCol_2.Text = "lblCol"
		Me._lblCol_2.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblCol_1.BackColor = System.Drawing.SystemColors.Control
		Me._lblCol_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblCol_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCol.SetIndex(Me._lblCol_1, CType(1, Short))
		Me._lblCol_1.Location = New System.Drawing.Point(2, 32)
		Me._lblCol_1.Name = "_lblCol_1"
		Me._lblCol_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblCol_1.Size = New System.Drawing.Size(177, 15)
		Me._lblCol_1.TabIndex = 5
		Me._lblCol_1.Text = "lblCol"
		Me._lblCol_1.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lblText.BackColor = System.Drawing.SystemColors.Control
		Me.lblText.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblText.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblText.Location = New System.Drawing.Point(14, 136)
		Me.lblText.Name = "lblText"
		Me.lblText.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblText.Size = New System.Drawing.Size(411, 15)
		Me.lblText.TabIndex = 4
		Me.lblText.Text = "lblText"
		Me._lblCol_0.BackColor = System.Drawing.SystemColors.Control
		Me._lblCol_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblCol_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCol.SetIndex(Me._lblCol_0, CType(0, Short))
		Me._lblCol_0.Location = New System.Drawing.Point(2, 14)
		Me._lblCol_0.Name = "_lblCol_0"
		Me._lblCol_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblCol_0.Size = New System.Drawing.Size(177, 15)
		Me._lblCol_0.TabIndex = 3
		Me._lblCol_0.Text = "lblCol"
		Me._lblCol_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(440, 305)
		Me.Controls.Add(Me.txtText)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me._Line1_1)
		Me.Controls.Add(Me._Line1_0)
		Me.Controls.Add(Me._lblAlarm_5)
		Me.Controls.Add(Me._lblAlarm_4)
		Me.Controls.Add(Me._lblAlarm_3)
		Me.Controls.Add(Me._lblAlarm_2)
		Me.Controls.Add(Me._lblAlarm_1)
		Me.Controls.Add(Me._lblAlarm_0)
		Me.Controls.Add(Me._lblCol_5)
		Me.Controls.Add(Me._lblCol_4)
		Me.Controls.Add(Me._lblCol_3)
		Me.Controls.Add(Me._lblCol_2)
		Me.Controls.Add(Me._lblCol_1)
		Me.Controls.Add(Me.lblText)
		Me.Controls.Add(Me._lblCol_0)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "alarmtextF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "alarmtextF"
		CType(Me.Line1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblAlarm, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblCol, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
