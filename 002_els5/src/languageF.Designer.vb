<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class languageF
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(languageF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.frmLgDB = New System.Windows.Forms.GroupBox
		Me._optLgDB_5 = New System.Windows.Forms.RadioButton
		Me._optLgDB_4 = New System.Windows.Forms.RadioButton
		Me._optLgDB_0 = New System.Windows.Forms.RadioButton
		Me._optLgDB_1 = New System.Windows.Forms.RadioButton
		Me._optLgDB_2 = New System.Windows.Forms.RadioButton
		Me._optLgDB_3 = New System.Windows.Forms.RadioButton
		Me.picFlag = New System.Windows.Forms.PictureBox
		Me.frmLgPG = New System.Windows.Forms.GroupBox
		Me._optLgPG_5 = New System.Windows.Forms.RadioButton
		Me._optLgPG_4 = New System.Windows.Forms.RadioButton
		Me._optLgPG_3 = New System.Windows.Forms.RadioButton
		Me._optLgPG_2 = New System.Windows.Forms.RadioButton
		Me._optLgPG_1 = New System.Windows.Forms.RadioButton
		Me._optLgPG_0 = New System.Windows.Forms.RadioButton
		Me.cmdOk = New System.Windows.Forms.Button
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.imgFlags = New System.Windows.Forms.ImageList(Me.components)
		Me.lblInfo = New System.Windows.Forms.Label
		Me.optLgDB = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
		Me.optLgPG = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
		Me.frmLgDB.SuspendLayout()
		CType(Me.picFlag, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.frmLgPG.SuspendLayout()
		CType(Me.optLgDB, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optLgPG, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'frmLgDB
		'
		Me.frmLgDB.BackColor = System.Drawing.SystemColors.Control
		Me.frmLgDB.Controls.Add(Me._optLgDB_5)
		Me.frmLgDB.Controls.Add(Me._optLgDB_4)
		Me.frmLgDB.Controls.Add(Me._optLgDB_0)
		Me.frmLgDB.Controls.Add(Me._optLgDB_1)
		Me.frmLgDB.Controls.Add(Me._optLgDB_2)
		Me.frmLgDB.Controls.Add(Me._optLgDB_3)
		Me.frmLgDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmLgDB.Location = New System.Drawing.Point(228, 56)
		Me.frmLgDB.Name = "frmLgDB"
		Me.frmLgDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmLgDB.Size = New System.Drawing.Size(209, 153)
		Me.frmLgDB.TabIndex = 3
		Me.frmLgDB.TabStop = False
		Me.frmLgDB.Text = "lgDB"
		'
		'_optLgDB_5
		'
		Me._optLgDB_5.BackColor = System.Drawing.SystemColors.Control
		Me._optLgDB_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgDB_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgDB.SetIndex(Me._optLgDB_5, CType(5, Short))
		Me._optLgDB_5.Location = New System.Drawing.Point(40, 124)
		Me._optLgDB_5.Name = "_optLgDB_5"
		Me._optLgDB_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgDB_5.Size = New System.Drawing.Size(157, 17)
		Me._optLgDB_5.TabIndex = 5
		Me._optLgDB_5.TabStop = True
		Me._optLgDB_5.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgDB_5.UseVisualStyleBackColor = False
		'
		'_optLgDB_4
		'
		Me._optLgDB_4.BackColor = System.Drawing.SystemColors.Control
		Me._optLgDB_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgDB_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgDB.SetIndex(Me._optLgDB_4, CType(4, Short))
		Me._optLgDB_4.Location = New System.Drawing.Point(40, 104)
		Me._optLgDB_4.Name = "_optLgDB_4"
		Me._optLgDB_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgDB_4.Size = New System.Drawing.Size(157, 17)
		Me._optLgDB_4.TabIndex = 4
		Me._optLgDB_4.TabStop = True
		Me._optLgDB_4.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgDB_4.UseVisualStyleBackColor = False
		'
		'_optLgDB_0
		'
		Me._optLgDB_0.BackColor = System.Drawing.SystemColors.Control
		Me._optLgDB_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgDB_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgDB.SetIndex(Me._optLgDB_0, CType(0, Short))
		Me._optLgDB_0.Location = New System.Drawing.Point(40, 24)
		Me._optLgDB_0.Name = "_optLgDB_0"
		Me._optLgDB_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgDB_0.Size = New System.Drawing.Size(157, 17)
		Me._optLgDB_0.TabIndex = 0
		Me._optLgDB_0.TabStop = True
		Me._optLgDB_0.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgDB_0.UseVisualStyleBackColor = False
		'
		'_optLgDB_1
		'
		Me._optLgDB_1.BackColor = System.Drawing.SystemColors.Control
		Me._optLgDB_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgDB_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgDB.SetIndex(Me._optLgDB_1, CType(1, Short))
		Me._optLgDB_1.Location = New System.Drawing.Point(40, 44)
		Me._optLgDB_1.Name = "_optLgDB_1"
		Me._optLgDB_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgDB_1.Size = New System.Drawing.Size(157, 17)
		Me._optLgDB_1.TabIndex = 1
		Me._optLgDB_1.TabStop = True
		Me._optLgDB_1.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgDB_1.UseVisualStyleBackColor = False
		'
		'_optLgDB_2
		'
		Me._optLgDB_2.BackColor = System.Drawing.SystemColors.Control
		Me._optLgDB_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgDB_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgDB.SetIndex(Me._optLgDB_2, CType(2, Short))
		Me._optLgDB_2.Location = New System.Drawing.Point(40, 64)
		Me._optLgDB_2.Name = "_optLgDB_2"
		Me._optLgDB_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgDB_2.Size = New System.Drawing.Size(157, 17)
		Me._optLgDB_2.TabIndex = 2
		Me._optLgDB_2.TabStop = True
		Me._optLgDB_2.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgDB_2.UseVisualStyleBackColor = False
		'
		'_optLgDB_3
		'
		Me._optLgDB_3.BackColor = System.Drawing.SystemColors.Control
		Me._optLgDB_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgDB_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgDB.SetIndex(Me._optLgDB_3, CType(3, Short))
		Me._optLgDB_3.Location = New System.Drawing.Point(40, 84)
		Me._optLgDB_3.Name = "_optLgDB_3"
		Me._optLgDB_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgDB_3.Size = New System.Drawing.Size(157, 17)
		Me._optLgDB_3.TabIndex = 3
		Me._optLgDB_3.TabStop = True
		Me._optLgDB_3.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgDB_3.UseVisualStyleBackColor = False
		'
		'picFlag
		'
		Me.picFlag.BackColor = System.Drawing.SystemColors.Control
		Me.picFlag.Cursor = System.Windows.Forms.Cursors.Default
		Me.picFlag.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picFlag.Location = New System.Drawing.Point(12, 16)
		Me.picFlag.Name = "picFlag"
		Me.picFlag.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picFlag.Size = New System.Drawing.Size(29, 25)
		Me.picFlag.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picFlag.TabIndex = 12
		Me.picFlag.TabStop = False
		'
		'frmLgPG
		'
		Me.frmLgPG.BackColor = System.Drawing.SystemColors.Control
		Me.frmLgPG.Controls.Add(Me._optLgPG_5)
		Me.frmLgPG.Controls.Add(Me._optLgPG_4)
		Me.frmLgPG.Controls.Add(Me._optLgPG_3)
		Me.frmLgPG.Controls.Add(Me._optLgPG_2)
		Me.frmLgPG.Controls.Add(Me._optLgPG_1)
		Me.frmLgPG.Controls.Add(Me._optLgPG_0)
		Me.frmLgPG.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmLgPG.Location = New System.Drawing.Point(8, 56)
		Me.frmLgPG.Name = "frmLgPG"
		Me.frmLgPG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmLgPG.Size = New System.Drawing.Size(209, 153)
		Me.frmLgPG.TabIndex = 2
		Me.frmLgPG.TabStop = False
		Me.frmLgPG.Text = "lgPG"
		'
		'_optLgPG_5
		'
		Me._optLgPG_5.BackColor = System.Drawing.SystemColors.Control
		Me._optLgPG_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgPG_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgPG.SetIndex(Me._optLgPG_5, CType(5, Short))
		Me._optLgPG_5.Location = New System.Drawing.Point(40, 124)
		Me._optLgPG_5.Name = "_optLgPG_5"
		Me._optLgPG_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgPG_5.Size = New System.Drawing.Size(157, 17)
		Me._optLgPG_5.TabIndex = 5
		Me._optLgPG_5.TabStop = True
		Me._optLgPG_5.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgPG_5.UseVisualStyleBackColor = False
		'
		'_optLgPG_4
		'
		Me._optLgPG_4.BackColor = System.Drawing.SystemColors.Control
		Me._optLgPG_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgPG_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgPG.SetIndex(Me._optLgPG_4, CType(4, Short))
		Me._optLgPG_4.Location = New System.Drawing.Point(40, 104)
		Me._optLgPG_4.Name = "_optLgPG_4"
		Me._optLgPG_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgPG_4.Size = New System.Drawing.Size(157, 17)
		Me._optLgPG_4.TabIndex = 4
		Me._optLgPG_4.TabStop = True
		Me._optLgPG_4.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgPG_4.UseVisualStyleBackColor = False
		'
		'_optLgPG_3
		'
		Me._optLgPG_3.BackColor = System.Drawing.SystemColors.Control
		Me._optLgPG_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgPG_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgPG.SetIndex(Me._optLgPG_3, CType(3, Short))
		Me._optLgPG_3.Location = New System.Drawing.Point(40, 84)
		Me._optLgPG_3.Name = "_optLgPG_3"
		Me._optLgPG_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgPG_3.Size = New System.Drawing.Size(157, 17)
		Me._optLgPG_3.TabIndex = 3
		Me._optLgPG_3.TabStop = True
		Me._optLgPG_3.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgPG_3.UseVisualStyleBackColor = False
		'
		'_optLgPG_2
		'
		Me._optLgPG_2.BackColor = System.Drawing.SystemColors.Control
		Me._optLgPG_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgPG_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgPG.SetIndex(Me._optLgPG_2, CType(2, Short))
		Me._optLgPG_2.Location = New System.Drawing.Point(40, 64)
		Me._optLgPG_2.Name = "_optLgPG_2"
		Me._optLgPG_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgPG_2.Size = New System.Drawing.Size(157, 17)
		Me._optLgPG_2.TabIndex = 2
		Me._optLgPG_2.TabStop = True
		Me._optLgPG_2.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgPG_2.UseVisualStyleBackColor = False
		'
		'_optLgPG_1
		'
		Me._optLgPG_1.BackColor = System.Drawing.SystemColors.Control
		Me._optLgPG_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgPG_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgPG.SetIndex(Me._optLgPG_1, CType(1, Short))
		Me._optLgPG_1.Location = New System.Drawing.Point(40, 44)
		Me._optLgPG_1.Name = "_optLgPG_1"
		Me._optLgPG_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgPG_1.Size = New System.Drawing.Size(157, 17)
		Me._optLgPG_1.TabIndex = 1
		Me._optLgPG_1.TabStop = True
		Me._optLgPG_1.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgPG_1.UseVisualStyleBackColor = False
		'
		'_optLgPG_0
		'
		Me._optLgPG_0.BackColor = System.Drawing.SystemColors.Control
		Me._optLgPG_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._optLgPG_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optLgPG.SetIndex(Me._optLgPG_0, CType(0, Short))
		Me._optLgPG_0.Location = New System.Drawing.Point(40, 24)
		Me._optLgPG_0.Name = "_optLgPG_0"
		Me._optLgPG_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optLgPG_0.Size = New System.Drawing.Size(157, 17)
		Me._optLgPG_0.TabIndex = 0
		Me._optLgPG_0.TabStop = True
		Me._optLgPG_0.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me._optLgPG_0.UseVisualStyleBackColor = False
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(118, 222)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(101, 25)
		Me.cmdOk.TabIndex = 4
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(228, 222)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
		Me.cmdEsc.TabIndex = 0
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'imgFlags
		'
		Me.imgFlags.ImageStream = CType(resources.GetObject("imgFlags.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgFlags.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.imgFlags.Images.SetKeyName(0, "event32.ico")
		Me.imgFlags.Images.SetKeyName(1, "")
		Me.imgFlags.Images.SetKeyName(2, "")
		Me.imgFlags.Images.SetKeyName(3, "")
		Me.imgFlags.Images.SetKeyName(4, "")
		Me.imgFlags.Images.SetKeyName(5, "")
		Me.imgFlags.Images.SetKeyName(6, "")
		'
		'lblInfo
		'
		Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInfo.Location = New System.Drawing.Point(50, 8)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(349, 45)
		Me.lblInfo.TabIndex = 1
		Me.lblInfo.Text = "info"
		Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblInfo.UseMnemonic = False
		'
		'languageF
		'
		Me.AcceptButton = Me.cmdOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(447, 257)
		Me.Controls.Add(Me.frmLgDB)
		Me.Controls.Add(Me.picFlag)
		Me.Controls.Add(Me.frmLgPG)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.lblInfo)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "languageF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "languageF"
		Me.frmLgDB.ResumeLayout(False)
		CType(Me.picFlag, System.ComponentModel.ISupportInitialize).EndInit()
		Me.frmLgPG.ResumeLayout(False)
		CType(Me.optLgDB, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optLgPG, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents _optLgDB_5 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgDB_4 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgDB_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgDB_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgDB_2 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgDB_3 As System.Windows.Forms.RadioButton
	Public WithEvents frmLgDB As System.Windows.Forms.GroupBox
	Public WithEvents picFlag As System.Windows.Forms.PictureBox
	Public WithEvents _optLgPG_5 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgPG_4 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgPG_3 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgPG_2 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgPG_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optLgPG_0 As System.Windows.Forms.RadioButton
	Public WithEvents frmLgPG As System.Windows.Forms.GroupBox
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents imgFlags As System.Windows.Forms.ImageList
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents optLgDB As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
	Public WithEvents optLgPG As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
#End Region 
End Class
