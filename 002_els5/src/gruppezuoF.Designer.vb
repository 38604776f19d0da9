<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gruppezuoF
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
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me._pic_2 = New System.Windows.Forms.PictureBox
		Me._pic_1 = New System.Windows.Forms.PictureBox
		Me._pic_0 = New System.Windows.Forms.PictureBox
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOk = New System.Windows.Forms.Button
		Me.cbZzone = New cyvilor.ctrl_cb
		Me.lvZeitzonen = New cyvilor.ctrl_lv
		Me._lblInfo_1 = New System.Windows.Forms.Label
		Me._lblInfo_2 = New System.Windows.Forms.Label
		Me._lblInfo_0 = New System.Windows.Forms.Label
		Me.lblInfo = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(components)
		Me.pic = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(components)
		CType(Me._pic_2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me._pic_1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me._pic_0, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblInfo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'_pic_2
		'
		Me._pic_2.BackColor = System.Drawing.SystemColors.Control
		Me._pic_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._pic_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pic.SetIndex(Me._pic_2, CType(2, Short))
		Me._pic_2.Location = New System.Drawing.Point(26, 150)
		Me._pic_2.Name = "_pic_2"
		Me._pic_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._pic_2.Size = New System.Drawing.Size(37, 37)
		Me._pic_2.TabIndex = 9
		Me._pic_2.TabStop = False
		'
		'_pic_1
		'
		Me._pic_1.BackColor = System.Drawing.SystemColors.Control
		Me._pic_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._pic_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pic.SetIndex(Me._pic_1, CType(1, Short))
		Me._pic_1.Location = New System.Drawing.Point(26, 82)
		Me._pic_1.Name = "_pic_1"
		Me._pic_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._pic_1.Size = New System.Drawing.Size(37, 37)
		Me._pic_1.TabIndex = 8
		Me._pic_1.TabStop = False
		'
		'_pic_0
		'
		Me._pic_0.BackColor = System.Drawing.SystemColors.Control
		Me._pic_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._pic_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pic.SetIndex(Me._pic_0, CType(0, Short))
		Me._pic_0.Location = New System.Drawing.Point(26, 14)
		Me._pic_0.Name = "_pic_0"
		Me._pic_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._pic_0.Size = New System.Drawing.Size(37, 37)
		Me._pic_0.TabIndex = 3
		Me._pic_0.TabStop = False
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(208, 210)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
		Me.cmdEsc.TabIndex = 2
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(100, 210)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(101, 25)
		Me.cmdOk.TabIndex = 1
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'cbZzone
		'
		Me.cbZzone.AutoFocus = False
		Me.cbZzone.BackColor = System.Drawing.Color.Ivory
		Me.cbZzone.BackColorDefault = System.Drawing.Color.Ivory
		Me.cbZzone.Cursor = System.Windows.Forms.Cursors.Default
		Me.cbZzone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbZzone.EditBackColor = System.Drawing.SystemColors.Window
		Me.cbZzone.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cbZzone.ListIndex = -1
		Me.cbZzone.Location = New System.Drawing.Point(290, 110)
		Me.cbZzone.Name = "cbZzone"
		Me.cbZzone.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cbZzone.Size = New System.Drawing.Size(97, 21)
		Me.cbZzone.TabIndex = 5
		Me.cbZzone.TabStop = False
		Me.cbZzone.ToolTipText = ""
		Me.cbZzone.Visible = False
		'
		'lvZeitzonen
		'
		Me.lvZeitzonen.AllowDrag = False
		Me.lvZeitzonen.AutoFocus = False
		Me.lvZeitzonen.BackColor = System.Drawing.Color.Ivory
		Me.lvZeitzonen.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvZeitzonen.DisableBackColorAutoSet = False
		Me.lvZeitzonen.DisplayFind = True
		Me.lvZeitzonen.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvZeitzonen.FullRowSelect = True
		Me.lvZeitzonen.HideSelection = False
		Me.lvZeitzonen.Icons = Nothing
		Me.lvZeitzonen.lKey = Nothing
		Me.lvZeitzonen.Location = New System.Drawing.Point(90, 76)
		Me.lvZeitzonen.Name = "lvZeitzonen"
		Me.lvZeitzonen.Size = New System.Drawing.Size(251, 73)
		Me.lvZeitzonen.SmallIcons = Nothing
		Me.lvZeitzonen.SortKey = -1
		Me.lvZeitzonen.TabIndex = 0
		Me.lvZeitzonen.ToolTipText = ""
		Me.lvZeitzonen.UseCompatibleStateImageBehavior = False
		Me.lvZeitzonen.View = System.Windows.Forms.View.Details
		'
		'_lblInfo_1
		'
		Me._lblInfo_1.BackColor = System.Drawing.SystemColors.Control
		Me._lblInfo_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblInfo_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.SetIndex(Me._lblInfo_1, CType(1, Short))
		Me._lblInfo_1.Location = New System.Drawing.Point(92, 60)
		Me._lblInfo_1.Name = "_lblInfo_1"
		Me._lblInfo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblInfo_1.Size = New System.Drawing.Size(313, 15)
		Me._lblInfo_1.TabIndex = 4
		Me._lblInfo_1.Text = "lblInfo"
		Me._lblInfo_1.UseMnemonic = False
		'
		'_lblInfo_2
		'
		Me._lblInfo_2.BackColor = System.Drawing.SystemColors.Control
		Me._lblInfo_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblInfo_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.SetIndex(Me._lblInfo_2, CType(2, Short))
		Me._lblInfo_2.Location = New System.Drawing.Point(92, 152)
		Me._lblInfo_2.Name = "_lblInfo_2"
		Me._lblInfo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblInfo_2.Size = New System.Drawing.Size(313, 53)
		Me._lblInfo_2.TabIndex = 6
		Me._lblInfo_2.Text = "lblInfo"
		Me._lblInfo_2.UseMnemonic = False
		'
		'_lblInfo_0
		'
		Me._lblInfo_0.BackColor = System.Drawing.SystemColors.Control
		Me._lblInfo_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblInfo_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.SetIndex(Me._lblInfo_0, CType(0, Short))
		Me._lblInfo_0.Location = New System.Drawing.Point(92, 14)
		Me._lblInfo_0.Name = "_lblInfo_0"
		Me._lblInfo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblInfo_0.Size = New System.Drawing.Size(313, 41)
		Me._lblInfo_0.TabIndex = 3
		Me._lblInfo_0.Text = "lblInfo"
		Me._lblInfo_0.UseMnemonic = False
		'
		'gruppezuoF
		'
		Me.AcceptButton = Me.cmdOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(413, 242)
		Me.Controls.Add(Me._pic_2)
		Me.Controls.Add(Me._pic_1)
		Me.Controls.Add(Me._pic_0)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.cbZzone)
		Me.Controls.Add(Me.lvZeitzonen)
		Me.Controls.Add(Me._lblInfo_1)
		Me.Controls.Add(Me._lblInfo_2)
		Me.Controls.Add(Me._lblInfo_0)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "gruppezuoF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Form1"
		CType(Me._pic_2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me._pic_1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me._pic_0, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblInfo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents _pic_2 As System.Windows.Forms.PictureBox
	Public WithEvents _pic_1 As System.Windows.Forms.PictureBox
	Public WithEvents _pic_0 As System.Windows.Forms.PictureBox
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cbZzone As cyvilor.ctrl_cb
	Public WithEvents lvZeitzonen As cyvilor.ctrl_lv
	Public WithEvents _lblInfo_1 As System.Windows.Forms.Label
	Public WithEvents _lblInfo_2 As System.Windows.Forms.Label
	Public WithEvents _lblInfo_0 As System.Windows.Forms.Label
	Public WithEvents lblInfo As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents pic As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
#End Region
End Class
