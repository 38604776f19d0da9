<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ummeldF
#Region "Vom Windows Form Designer generierter Code "
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ummeldF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.frm2 = New System.Windows.Forms.GroupBox()
		Me.cmdOk = New System.Windows.Forms.Button()
		Me._chkUM_1 = New System.Windows.Forms.CheckBox()
		Me._chkUM_0 = New System.Windows.Forms.CheckBox()
		Me.frm1 = New System.Windows.Forms.GroupBox()
		Me.lblAction = New System.Windows.Forms.Label()
		Me.frm3 = New System.Windows.Forms.GroupBox()
		Me.cmdEsc = New System.Windows.Forms.Button()
		Me.lvLeser = New cyvilor.ctrl_lv()
		Me.lvLeserZuo = New cyvilor.ctrl_lv()
		Me.lblLeserZuo = New System.Windows.Forms.Label()
		Me.lblLeser = New System.Windows.Forms.Label()
		Me.chkUM = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
		Me.cmsZuo = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.tsmZuo_Insert = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmZuo_Delete = New System.Windows.Forms.ToolStripMenuItem()
		Me.frm2.SuspendLayout()
		Me.frm1.SuspendLayout()
		Me.frm3.SuspendLayout()
		CType(Me.chkUM, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cmsZuo.SuspendLayout()
		Me.SuspendLayout()
		'
		'Timer1
		'
		Me.Timer1.Interval = 1
		'
		'frm2
		'
		Me.frm2.BackColor = System.Drawing.SystemColors.Control
		Me.frm2.Controls.Add(Me.cmdOk)
		Me.frm2.Controls.Add(Me._chkUM_1)
		Me.frm2.Controls.Add(Me._chkUM_0)
		Me.frm2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frm2.Location = New System.Drawing.Point(8, 326)
		Me.frm2.Name = "frm2"
		Me.frm2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frm2.Size = New System.Drawing.Size(551, 55)
		Me.frm2.TabIndex = 6
		Me.frm2.TabStop = False
		Me.frm2.Text = "frm2"
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.Enabled = False
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(418, 20)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(119, 23)
		Me.cmdOk.TabIndex = 2
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'_chkUM_1
		'
		Me._chkUM_1.BackColor = System.Drawing.SystemColors.Control
		Me._chkUM_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkUM_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkUM.SetIndex(Me._chkUM_1, CType(1, Short))
		Me._chkUM_1.Location = New System.Drawing.Point(120, 30)
		Me._chkUM_1.Name = "_chkUM_1"
		Me._chkUM_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkUM_1.Size = New System.Drawing.Size(271, 21)
		Me._chkUM_1.TabIndex = 1
		Me._chkUM_1.Text = "chkUM(1)"
		Me._chkUM_1.UseVisualStyleBackColor = False
		'
		'_chkUM_0
		'
		Me._chkUM_0.BackColor = System.Drawing.SystemColors.Control
		Me._chkUM_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkUM_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkUM.SetIndex(Me._chkUM_0, CType(0, Short))
		Me._chkUM_0.Location = New System.Drawing.Point(120, 10)
		Me._chkUM_0.Name = "_chkUM_0"
		Me._chkUM_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkUM_0.Size = New System.Drawing.Size(271, 21)
		Me._chkUM_0.TabIndex = 0
		Me._chkUM_0.Text = "chkUM(0)"
		Me._chkUM_0.UseVisualStyleBackColor = False
		'
		'frm1
		'
		Me.frm1.BackColor = System.Drawing.SystemColors.Control
		Me.frm1.Controls.Add(Me.lblAction)
		Me.frm1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frm1.Location = New System.Drawing.Point(8, 4)
		Me.frm1.Name = "frm1"
		Me.frm1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frm1.Size = New System.Drawing.Size(551, 31)
		Me.frm1.TabIndex = 0
		Me.frm1.TabStop = False
		'
		'lblAction
		'
		Me.lblAction.BackColor = System.Drawing.SystemColors.Control
		Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAction.Location = New System.Drawing.Point(8, 12)
		Me.lblAction.Name = "lblAction"
		Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAction.Size = New System.Drawing.Size(537, 15)
		Me.lblAction.TabIndex = 1
		Me.lblAction.Text = "lblAction"
		Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblAction.UseMnemonic = False
		'
		'frm3
		'
		Me.frm3.BackColor = System.Drawing.SystemColors.Control
		Me.frm3.Controls.Add(Me.cmdEsc)
		Me.frm3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frm3.Location = New System.Drawing.Point(8, 386)
		Me.frm3.Name = "frm3"
		Me.frm3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frm3.Size = New System.Drawing.Size(551, 45)
		Me.frm3.TabIndex = 10
		Me.frm3.TabStop = False
		Me.frm3.Text = "frm3"
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(216, 14)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(119, 23)
		Me.cmdEsc.TabIndex = 0
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'lvLeser
		'
		Me.lvLeser.AllowDrag = False
		Me.lvLeser.AutoFocus = False
		Me.lvLeser.BackColor = System.Drawing.Color.Ivory
		Me.lvLeser.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvLeser.DisableBackColorAutoSet = False
		Me.lvLeser.DisplayFind = True
		Me.lvLeser.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvLeser.FullRowSelect = True
		Me.lvLeser.HideSelection = False
		Me.lvLeser.Icons = Nothing
		Me.lvLeser.lKey = Nothing
		Me.lvLeser.Location = New System.Drawing.Point(8, 60)
		Me.lvLeser.Name = "lvLeser"
		Me.lvLeser.Size = New System.Drawing.Size(271, 261)
		Me.lvLeser.SmallIcons = Nothing
		Me.lvLeser.SortKey = -1
		Me.lvLeser.TabIndex = 3
		Me.lvLeser.ToolTipText = ""
		Me.lvLeser.UseCompatibleStateImageBehavior = False
		Me.lvLeser.View = System.Windows.Forms.View.Details
		'
		'lvLeserZuo
		'
		Me.lvLeserZuo.AllowDrag = False
		Me.lvLeserZuo.AutoFocus = False
		Me.lvLeserZuo.BackColor = System.Drawing.Color.Ivory
		Me.lvLeserZuo.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvLeserZuo.DisableBackColorAutoSet = False
		Me.lvLeserZuo.DisplayFind = True
		Me.lvLeserZuo.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvLeserZuo.FullRowSelect = True
		Me.lvLeserZuo.HideSelection = False
		Me.lvLeserZuo.Icons = Nothing
		Me.lvLeserZuo.lKey = Nothing
		Me.lvLeserZuo.Location = New System.Drawing.Point(288, 60)
		Me.lvLeserZuo.Name = "lvLeserZuo"
		Me.lvLeserZuo.Size = New System.Drawing.Size(271, 261)
		Me.lvLeserZuo.SmallIcons = Nothing
		Me.lvLeserZuo.SortKey = -1
		Me.lvLeserZuo.TabIndex = 5
		Me.lvLeserZuo.ToolTipText = ""
		Me.lvLeserZuo.UseCompatibleStateImageBehavior = False
		Me.lvLeserZuo.View = System.Windows.Forms.View.Details
		'
		'lblLeserZuo
		'
		Me.lblLeserZuo.BackColor = System.Drawing.SystemColors.Control
		Me.lblLeserZuo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLeserZuo.ForeColor = System.Drawing.Color.Blue
		Me.lblLeserZuo.Location = New System.Drawing.Point(292, 46)
		Me.lblLeserZuo.Name = "lblLeserZuo"
		Me.lblLeserZuo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLeserZuo.Size = New System.Drawing.Size(264, 13)
		Me.lblLeserZuo.TabIndex = 4
		Me.lblLeserZuo.Text = "lblLeserZuo"
		Me.lblLeserZuo.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblLeserZuo.UseMnemonic = False
		'
		'lblLeser
		'
		Me.lblLeser.BackColor = System.Drawing.SystemColors.Control
		Me.lblLeser.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLeser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLeser.Location = New System.Drawing.Point(12, 46)
		Me.lblLeser.Name = "lblLeser"
		Me.lblLeser.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLeser.Size = New System.Drawing.Size(266, 13)
		Me.lblLeser.TabIndex = 2
		Me.lblLeser.Text = "lblLeser"
		Me.lblLeser.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblLeser.UseMnemonic = False
		'
		'cmsZuo
		'
		Me.cmsZuo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmZuo_Insert, Me.tsmZuo_Delete})
		Me.cmsZuo.Name = "cmsZuo"
		Me.cmsZuo.Size = New System.Drawing.Size(158, 48)
		'
		'tsmZuo_Insert
		'
		Me.tsmZuo_Insert.Image = CType(resources.GetObject("tsmZuo_Insert.Image"), System.Drawing.Image)
		Me.tsmZuo_Insert.Name = "tsmZuo_Insert"
		Me.tsmZuo_Insert.Size = New System.Drawing.Size(157, 22)
		Me.tsmZuo_Insert.Text = "tsmZuo_Insert"
		'
		'tsmZuo_Delete
		'
		Me.tsmZuo_Delete.Image = CType(resources.GetObject("tsmZuo_Delete.Image"), System.Drawing.Image)
		Me.tsmZuo_Delete.Name = "tsmZuo_Delete"
		Me.tsmZuo_Delete.Size = New System.Drawing.Size(157, 22)
		Me.tsmZuo_Delete.Text = "tsmZuo_Delete"
		'
		'ummeldF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(567, 438)
		Me.Controls.Add(Me.frm2)
		Me.Controls.Add(Me.frm1)
		Me.Controls.Add(Me.frm3)
		Me.Controls.Add(Me.lvLeser)
		Me.Controls.Add(Me.lvLeserZuo)
		Me.Controls.Add(Me.lblLeserZuo)
		Me.Controls.Add(Me.lblLeser)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "ummeldF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "ummeldF"
		Me.frm2.ResumeLayout(False)
		Me.frm1.ResumeLayout(False)
		Me.frm3.ResumeLayout(False)
		CType(Me.chkUM, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cmsZuo.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents _chkUM_1 As System.Windows.Forms.CheckBox
	Public WithEvents _chkUM_0 As System.Windows.Forms.CheckBox
	Public WithEvents chkUM As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Public WithEvents lblAction As System.Windows.Forms.Label
	Public WithEvents frm1 As System.Windows.Forms.GroupBox
	Public WithEvents frm2 As System.Windows.Forms.GroupBox
	Public WithEvents frm3 As System.Windows.Forms.GroupBox
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents lvLeser As cyvilor.ctrl_lv
	Public WithEvents lvLeserZuo As cyvilor.ctrl_lv
	Public WithEvents lblLeserZuo As System.Windows.Forms.Label
	Public WithEvents lblLeser As System.Windows.Forms.Label
	Friend WithEvents cmsZuo As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents tsmZuo_Insert As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents tsmZuo_Delete As System.Windows.Forms.ToolStripMenuItem
#End Region 
End Class
