<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class zeitzoneF

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		AddHandler Me.Shown, AddressOf zeitzoneF_Shown
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdIOZuo As System.Windows.Forms.Button
	Public WithEvents _intv_0 As cyvilor.ctrl_txt
	Public WithEvents cmdDelIntv As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents lblAction As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents _txtEdit_1 As cyvilor.ctrl_txt
	Public WithEvents _txtEdit_0 As cyvilor.ctrl_txt
	Public WithEvents picUser As System.Windows.Forms.PictureBox
	Public WithEvents _lblTag_1 As System.Windows.Forms.Label
	Public WithEvents lblInterval As System.Windows.Forms.Label
	Public WithEvents _lblTag_0 As System.Windows.Forms.Label
	Public WithEvents Line1 As System.Windows.Forms.Label
	Public WithEvents Line2 As System.Windows.Forms.Label
	Public WithEvents lblChanged As System.Windows.Forms.Label
	Public WithEvents lblLastChanged As System.Windows.Forms.Label
	Public WithEvents _lblEdit_1 As System.Windows.Forms.Label
	Public WithEvents _lblEdit_0 As System.Windows.Forms.Label
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents intv As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblTag As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(zeitzoneF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdIOZuo = New System.Windows.Forms.Button()
		Me._intv_0 = New cyvilor.ctrl_txt()
		Me.Frame2 = New System.Windows.Forms.GroupBox()
		Me.cmdDelIntv = New System.Windows.Forms.Button()
		Me.cmdOk = New System.Windows.Forms.Button()
		Me.cmdEsc = New System.Windows.Forms.Button()
		Me.Frame1 = New System.Windows.Forms.GroupBox()
		Me.lblAction = New System.Windows.Forms.Label()
		Me._txtEdit_1 = New cyvilor.ctrl_txt()
		Me._txtEdit_0 = New cyvilor.ctrl_txt()
		Me.picUser = New System.Windows.Forms.PictureBox()
		Me._lblTag_1 = New System.Windows.Forms.Label()
		Me.lblInterval = New System.Windows.Forms.Label()
		Me._lblTag_0 = New System.Windows.Forms.Label()
		Me.Line1 = New System.Windows.Forms.Label()
		Me.Line2 = New System.Windows.Forms.Label()
		Me.lblChanged = New System.Windows.Forms.Label()
		Me.lblLastChanged = New System.Windows.Forms.Label()
		Me._lblEdit_1 = New System.Windows.Forms.Label()
		Me._lblEdit_0 = New System.Windows.Forms.Label()
		Me.lblInfo = New System.Windows.Forms.Label()
		Me.intv = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
		Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.lblTag = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
		Me.Frame2.SuspendLayout()
		Me.Frame1.SuspendLayout()
		CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.intv, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblTag, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdIOZuo
		'
		Me.cmdIOZuo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdIOZuo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdIOZuo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdIOZuo.Image = CType(resources.GetObject("cmdIOZuo.Image"), System.Drawing.Image)
		Me.cmdIOZuo.Location = New System.Drawing.Point(8, 82)
		Me.cmdIOZuo.Name = "cmdIOZuo"
		Me.cmdIOZuo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdIOZuo.Size = New System.Drawing.Size(41, 37)
		Me.cmdIOZuo.TabIndex = 8
		Me.cmdIOZuo.TabStop = False
		Me.cmdIOZuo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdIOZuo.UseVisualStyleBackColor = False
		Me.cmdIOZuo.Visible = False
		'
		'_intv_0
		'
		Me._intv_0.AutoFocus = False
		Me._intv_0.BackColor = System.Drawing.Color.Ivory
		Me._intv_0.BackColorDefault = System.Drawing.Color.Ivory
		Me._intv_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._intv_0.EditBackColor = System.Drawing.SystemColors.Window
		Me._intv_0.ErrorForeColor = System.Drawing.Color.Red
		Me._intv_0.HexLength = 0
		Me.intv.SetIndex(Me._intv_0, CType(0, Short))
		Me._intv_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
		Me._intv_0.Location = New System.Drawing.Point(128, 133)
		Me._intv_0.MaxLength = 4
		Me._intv_0.MaxValue = 0
		Me._intv_0.MinValue = 0
		Me._intv_0.Name = "_intv_0"
		Me._intv_0.SelLength = 0
		Me._intv_0.SelStart = 0
		Me._intv_0.ShortcutsEnabled = False
		Me._intv_0.Size = New System.Drawing.Size(33, 20)
		Me._intv_0.TabIndex = 15
		Me._intv_0.ToolTipText = ""
		Me._intv_0.TrimText = False
		Me._intv_0.Visible = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.cmdDelIntv)
		Me.Frame2.Controls.Add(Me.cmdOk)
		Me.Frame2.Controls.Add(Me.cmdEsc)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(4, 332)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(432, 55)
		Me.Frame2.TabIndex = 0
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "Frame2"
		'
		'cmdDelIntv
		'
		Me.cmdDelIntv.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDelIntv.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDelIntv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDelIntv.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDelIntv.Location = New System.Drawing.Point(56, 16)
		Me.cmdDelIntv.Name = "cmdDelIntv"
		Me.cmdDelIntv.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDelIntv.Size = New System.Drawing.Size(101, 25)
		Me.cmdDelIntv.TabIndex = 0
		Me.cmdDelIntv.Text = "cmdDelIntv"
		Me.cmdDelIntv.UseVisualStyleBackColor = True
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(166, 16)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(101, 25)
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
		Me.cmdEsc.Location = New System.Drawing.Point(276, 16)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
		Me.cmdEsc.TabIndex = 2
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.lblAction)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(4, 4)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(432, 31)
		Me.Frame1.TabIndex = 1
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "Frame1"
		'
		'lblAction
		'
		Me.lblAction.BackColor = System.Drawing.SystemColors.Control
		Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAction.Location = New System.Drawing.Point(8, 12)
		Me.lblAction.Name = "lblAction"
		Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAction.Size = New System.Drawing.Size(418, 15)
		Me.lblAction.TabIndex = 0
		Me.lblAction.Text = "lblAction"
		Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblAction.UseMnemonic = False
		'
		'_txtEdit_1
		'
		Me._txtEdit_1.AutoFocus = False
		Me._txtEdit_1.BackColor = System.Drawing.Color.Ivory
		Me._txtEdit_1.BackColorDefault = System.Drawing.Color.Ivory
		Me._txtEdit_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_1.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_1.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_1.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_1, CType(1, Short))
		Me._txtEdit_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
		Me._txtEdit_1.Location = New System.Drawing.Point(168, 70)
		Me._txtEdit_1.MaxLength = 60
		Me._txtEdit_1.MaxValue = 0
		Me._txtEdit_1.MinValue = 0
		Me._txtEdit_1.Name = "_txtEdit_1"
		Me._txtEdit_1.SelLength = 0
		Me._txtEdit_1.SelStart = 0
		Me._txtEdit_1.ShortcutsEnabled = False
		Me._txtEdit_1.Size = New System.Drawing.Size(256, 20)
		Me._txtEdit_1.TabIndex = 7
		Me._txtEdit_1.ToolTipText = ""
		Me._txtEdit_1.TrimText = False
		'
		'_txtEdit_0
		'
		Me._txtEdit_0.AutoFocus = False
		Me._txtEdit_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me._txtEdit_0.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me._txtEdit_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_0.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_0.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
		Me._txtEdit_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
		Me._txtEdit_0.Location = New System.Drawing.Point(168, 46)
		Me._txtEdit_0.MaxValue = 0
		Me._txtEdit_0.MinValue = 0
		Me._txtEdit_0.Name = "_txtEdit_0"
		Me._txtEdit_0.ReadOnly = True
		Me._txtEdit_0.SelLength = 0
		Me._txtEdit_0.SelStart = 0
		Me._txtEdit_0.ShortcutsEnabled = False
		Me._txtEdit_0.Size = New System.Drawing.Size(35, 20)
		Me._txtEdit_0.TabIndex = 3
		Me._txtEdit_0.TabStop = False
		Me._txtEdit_0.ToolTipText = ""
		Me._txtEdit_0.TrimText = False
		'
		'picUser
		'
		Me.picUser.BackColor = System.Drawing.SystemColors.Control
		Me.picUser.Cursor = System.Windows.Forms.Cursors.Default
		Me.picUser.ForeColor = System.Drawing.SystemColors.ControlText
		Me.picUser.Image = CType(resources.GetObject("picUser.Image"), System.Drawing.Image)
		Me.picUser.Location = New System.Drawing.Point(10, 48)
		Me.picUser.Name = "picUser"
		Me.picUser.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picUser.Size = New System.Drawing.Size(37, 37)
		Me.picUser.TabIndex = 8
		Me.picUser.TabStop = False
		'
		'_lblTag_1
		'
		Me._lblTag_1.BackColor = System.Drawing.SystemColors.Control
		Me._lblTag_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblTag_1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblTag.SetIndex(Me._lblTag_1, CType(1, Short))
		Me._lblTag_1.Location = New System.Drawing.Point(12, 136)
		Me._lblTag_1.Name = "_lblTag_1"
		Me._lblTag_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblTag_1.Size = New System.Drawing.Size(107, 15)
		Me._lblTag_1.TabIndex = 13
		Me._lblTag_1.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblTag_1.UseMnemonic = False
		'
		'lblInterval
		'
		Me.lblInterval.BackColor = System.Drawing.SystemColors.Control
		Me.lblInterval.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInterval.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblInterval.Location = New System.Drawing.Point(132, 112)
		Me.lblInterval.Name = "lblInterval"
		Me.lblInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInterval.Size = New System.Drawing.Size(308, 15)
		Me.lblInterval.TabIndex = 10
		Me.lblInterval.Text = "INTV"
		Me.lblInterval.UseMnemonic = False
		'
		'_lblTag_0
		'
		Me._lblTag_0.BackColor = System.Drawing.SystemColors.Control
		Me._lblTag_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblTag_0.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblTag.SetIndex(Me._lblTag_0, CType(0, Short))
		Me._lblTag_0.Location = New System.Drawing.Point(12, 112)
		Me._lblTag_0.Name = "_lblTag_0"
		Me._lblTag_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblTag_0.Size = New System.Drawing.Size(107, 15)
		Me._lblTag_0.TabIndex = 9
		Me._lblTag_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblTag_0.UseMnemonic = False
		'
		'Line1
		'
		Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
		Me.Line1.Location = New System.Drawing.Point(18, 128)
		Me.Line1.Name = "Line1"
		Me.Line1.Size = New System.Drawing.Size(402, 1)
		Me.Line1.TabIndex = 12
		'
		'Line2
		'
		Me.Line2.BackColor = System.Drawing.SystemColors.WindowText
		Me.Line2.Location = New System.Drawing.Point(124, 110)
		Me.Line2.Name = "Line2"
		Me.Line2.Size = New System.Drawing.Size(1, 166)
		Me.Line2.TabIndex = 11
		'
		'lblChanged
		'
		Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
		Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblChanged.ForeColor = System.Drawing.Color.Black
		Me.lblChanged.Location = New System.Drawing.Point(208, 42)
		Me.lblChanged.Name = "lblChanged"
		Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblChanged.Size = New System.Drawing.Size(115, 27)
		Me.lblChanged.TabIndex = 4
		Me.lblChanged.Text = "changed"
		Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lblChanged.UseMnemonic = False
		'
		'lblLastChanged
		'
		Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
		Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLastChanged.Location = New System.Drawing.Point(326, 42)
		Me.lblLastChanged.Name = "lblLastChanged"
		Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLastChanged.Size = New System.Drawing.Size(110, 27)
		Me.lblLastChanged.TabIndex = 5
		Me.lblLastChanged.Text = "lastchanged"
		Me.lblLastChanged.UseMnemonic = False
		'
		'_lblEdit_1
		'
		Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
		Me._lblEdit_1.Location = New System.Drawing.Point(50, 73)
		Me._lblEdit_1.Name = "_lblEdit_1"
		Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_1.Size = New System.Drawing.Size(113, 17)
		Me._lblEdit_1.TabIndex = 6
		Me._lblEdit_1.Text = "lblEdit(1)"
		Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_1.UseMnemonic = False
		'
		'_lblEdit_0
		'
		Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
		Me._lblEdit_0.Location = New System.Drawing.Point(50, 49)
		Me._lblEdit_0.Name = "_lblEdit_0"
		Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_0.Size = New System.Drawing.Size(113, 17)
		Me._lblEdit_0.TabIndex = 2
		Me._lblEdit_0.Text = "lblEdit(0)"
		Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_0.UseMnemonic = False
		'
		'lblInfo
		'
		Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInfo.Location = New System.Drawing.Point(54, 282)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(379, 53)
		Me.lblInfo.TabIndex = 14
		Me.lblInfo.Text = "lblInfo" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "lblInfo" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "lblInfo" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "lblInfo"
		Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblInfo.UseMnemonic = False
		'
		'zeitzoneF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(441, 393)
		Me.Controls.Add(Me.lblInfo)
		Me.Controls.Add(Me.cmdIOZuo)
		Me.Controls.Add(Me._intv_0)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me._txtEdit_1)
		Me.Controls.Add(Me._txtEdit_0)
		Me.Controls.Add(Me.picUser)
		Me.Controls.Add(Me._lblTag_1)
		Me.Controls.Add(Me.lblInterval)
		Me.Controls.Add(Me._lblTag_0)
		Me.Controls.Add(Me.Line1)
		Me.Controls.Add(Me.Line2)
		Me.Controls.Add(Me.lblChanged)
		Me.Controls.Add(Me.lblLastChanged)
		Me.Controls.Add(Me._lblEdit_1)
		Me.Controls.Add(Me._lblEdit_0)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 24)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "zeitzoneF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "zeitzoneF"
		Me.Frame2.ResumeLayout(False)
		Me.Frame1.ResumeLayout(False)
		CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.intv, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTag, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
