<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class progselF
#Region "Windows Form Designer generated code "
	Public Sub New()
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
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(progselF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmSelect = New System.Windows.Forms.GroupBox
        Me.pic1 = New System.Windows.Forms.PictureBox
        Me._chkSelect_4 = New System.Windows.Forms.CheckBox
        Me._chkSelect_3 = New System.Windows.Forms.CheckBox
        Me._chkSelect_5 = New System.Windows.Forms.CheckBox
        Me._chkSelect_2 = New System.Windows.Forms.CheckBox
        Me._chkSelect_1 = New System.Windows.Forms.CheckBox
        Me._chkSelect_0 = New System.Windows.Forms.CheckBox
        Me._chkSelect_6 = New System.Windows.Forms.CheckBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.chkSelect = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.frmSelect.SuspendLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSelect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmSelect
        '
        Me.frmSelect.BackColor = System.Drawing.SystemColors.Control
        Me.frmSelect.Controls.Add(Me.pic1)
        Me.frmSelect.Controls.Add(Me._chkSelect_4)
        Me.frmSelect.Controls.Add(Me._chkSelect_3)
        Me.frmSelect.Controls.Add(Me._chkSelect_5)
        Me.frmSelect.Controls.Add(Me._chkSelect_2)
        Me.frmSelect.Controls.Add(Me._chkSelect_1)
        Me.frmSelect.Controls.Add(Me._chkSelect_0)
        Me.frmSelect.Controls.Add(Me._chkSelect_6)
        Me.frmSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSelect.Location = New System.Drawing.Point(4, 12)
        Me.frmSelect.Name = "frmSelect"
        Me.frmSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSelect.Size = New System.Drawing.Size(329, 212)
        Me.frmSelect.TabIndex = 0
        Me.frmSelect.TabStop = False
        Me.frmSelect.Text = "select"
        '
        'pic1
        '
        Me.pic1.BackColor = System.Drawing.SystemColors.Control
        Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic1.Location = New System.Drawing.Point(10, 16)
        Me.pic1.Name = "pic1"
        Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic1.Size = New System.Drawing.Size(29, 29)
        Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic1.TabIndex = 10
        Me.pic1.TabStop = False
        '
        '_chkSelect_4
        '
        Me._chkSelect_4.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_4, CType(4, Short))
        Me._chkSelect_4.Location = New System.Drawing.Point(76, 172)
        Me._chkSelect_4.Name = "_chkSelect_4"
        Me._chkSelect_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_4.Size = New System.Drawing.Size(250, 17)
        Me._chkSelect_4.TabIndex = 6
        Me._chkSelect_4.Text = "chkSelect(4)"
        Me._chkSelect_4.UseVisualStyleBackColor = False
        Me._chkSelect_4.Visible = False
        '
        '_chkSelect_3
        '
        Me._chkSelect_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_3, CType(3, Short))
        Me._chkSelect_3.Location = New System.Drawing.Point(76, 154)
        Me._chkSelect_3.Name = "_chkSelect_3"
        Me._chkSelect_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_3.Size = New System.Drawing.Size(250, 17)
        Me._chkSelect_3.TabIndex = 5
        Me._chkSelect_3.Text = "chkSelect(3)"
        Me._chkSelect_3.UseVisualStyleBackColor = False
        Me._chkSelect_3.Visible = False
        '
        '_chkSelect_5
        '
        Me._chkSelect_5.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_5.Checked = True
        Me._chkSelect_5.CheckState = System.Windows.Forms.CheckState.Checked
        Me._chkSelect_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_5, CType(5, Short))
        Me._chkSelect_5.Location = New System.Drawing.Point(46, 136)
        Me._chkSelect_5.Name = "_chkSelect_5"
        Me._chkSelect_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_5.Size = New System.Drawing.Size(279, 17)
        Me._chkSelect_5.TabIndex = 4
        Me._chkSelect_5.Text = "chkSelect(5)"
        Me._chkSelect_5.UseVisualStyleBackColor = False
        '
        '_chkSelect_2
        '
        Me._chkSelect_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_2.Checked = True
        Me._chkSelect_2.CheckState = System.Windows.Forms.CheckState.Checked
        Me._chkSelect_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_2.Enabled = False
        Me._chkSelect_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_2, CType(2, Short))
        Me._chkSelect_2.Location = New System.Drawing.Point(76, 106)
        Me._chkSelect_2.Name = "_chkSelect_2"
        Me._chkSelect_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_2.Size = New System.Drawing.Size(250, 17)
        Me._chkSelect_2.TabIndex = 3
        Me._chkSelect_2.Text = "chkSelect(2)"
        Me._chkSelect_2.UseVisualStyleBackColor = False
        '
        '_chkSelect_1
        '
        Me._chkSelect_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_1.Checked = True
        Me._chkSelect_1.CheckState = System.Windows.Forms.CheckState.Checked
        Me._chkSelect_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_1.Enabled = False
        Me._chkSelect_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_1, CType(1, Short))
        Me._chkSelect_1.Location = New System.Drawing.Point(76, 88)
        Me._chkSelect_1.Name = "_chkSelect_1"
        Me._chkSelect_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_1.Size = New System.Drawing.Size(250, 17)
        Me._chkSelect_1.TabIndex = 2
        Me._chkSelect_1.Text = "chkSelect(1)"
        Me._chkSelect_1.UseVisualStyleBackColor = False
        '
        '_chkSelect_0
        '
        Me._chkSelect_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_0.Checked = True
        Me._chkSelect_0.CheckState = System.Windows.Forms.CheckState.Checked
        Me._chkSelect_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_0.Enabled = False
        Me._chkSelect_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_0, CType(0, Short))
        Me._chkSelect_0.Location = New System.Drawing.Point(76, 70)
        Me._chkSelect_0.Name = "_chkSelect_0"
        Me._chkSelect_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_0.Size = New System.Drawing.Size(250, 17)
        Me._chkSelect_0.TabIndex = 1
        Me._chkSelect_0.Text = "chkSelect(0)"
        Me._chkSelect_0.UseVisualStyleBackColor = False
        '
        '_chkSelect_6
        '
        Me._chkSelect_6.BackColor = System.Drawing.SystemColors.Control
        Me._chkSelect_6.Checked = True
        Me._chkSelect_6.CheckState = System.Windows.Forms.CheckState.Checked
        Me._chkSelect_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSelect_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelect.SetIndex(Me._chkSelect_6, CType(6, Short))
        Me._chkSelect_6.Location = New System.Drawing.Point(46, 52)
        Me._chkSelect_6.Name = "_chkSelect_6"
        Me._chkSelect_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSelect_6.Size = New System.Drawing.Size(279, 17)
        Me._chkSelect_6.TabIndex = 0
        Me._chkSelect_6.Text = "chkSelect(6)"
        Me._chkSelect_6.UseVisualStyleBackColor = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(64, 236)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 27)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(176, 236)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 27)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'progselF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(338, 273)
        Me.Controls.Add(Me.frmSelect)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "progselF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "progselF"
        Me.frmSelect.ResumeLayout(False)
        Me.frmSelect.PerformLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSelect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents pic1 As System.Windows.Forms.PictureBox
    Public WithEvents _chkSelect_4 As System.Windows.Forms.CheckBox
    Public WithEvents _chkSelect_3 As System.Windows.Forms.CheckBox
    Public WithEvents _chkSelect_5 As System.Windows.Forms.CheckBox
    Public WithEvents _chkSelect_2 As System.Windows.Forms.CheckBox
    Public WithEvents _chkSelect_1 As System.Windows.Forms.CheckBox
    Public WithEvents _chkSelect_0 As System.Windows.Forms.CheckBox
    Public WithEvents _chkSelect_6 As System.Windows.Forms.CheckBox
    Public WithEvents frmSelect As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents chkSelect As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
#End Region
End Class
