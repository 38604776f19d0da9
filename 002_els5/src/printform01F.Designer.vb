<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class printform01F
#Region "Windows-Programmbenotete-Generierung"

	'Form überschreibt den Löschvorgang der Basisklasse.
	'Wird verwendet, um Komponentenklasse zu bereinigen.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Wird vom Windows-Formular-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	Public ToolTip1 As System.Windows.Forms.ToolTip

	'Hinweis: Die folgende Prozedur ist für den Windows-Formular-Designer erforderlich.
	'Kann mit dem Windows-Formular-Designer bearbeitet werden.
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(printform01F))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.rtb = New cyvilor.ctrl_rtb()
		Me.frmPaperX = New System.Windows.Forms.GroupBox()
		Me.chkFileRTF = New System.Windows.Forms.CheckBox()
		Me.chkOrientation = New System.Windows.Forms.CheckBox()
		Me.chkSecondCopy = New System.Windows.Forms.CheckBox()
		Me.frmPaperBin = New System.Windows.Forms.GroupBox()
		Me._optPaperBin_0 = New System.Windows.Forms.RadioButton()
		Me._optPaperBin_1 = New System.Windows.Forms.RadioButton()
		Me._optPaperBin_2 = New System.Windows.Forms.RadioButton()
		Me._optPaperBin_3 = New System.Windows.Forms.RadioButton()
		Me._optPaperBin_4 = New System.Windows.Forms.RadioButton()
		Me.picPrinter = New System.Windows.Forms.PictureBox()
		Me.cmdEsc = New System.Windows.Forms.Button()
		Me.cmdOk = New System.Windows.Forms.Button()
		Me.cbPrinter = New cyvilor.ctrl_cb()
		Me.lblInfo = New System.Windows.Forms.Label()
		Me.optPaperBin = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
		Me.frmPaperX.SuspendLayout()
		Me.frmPaperBin.SuspendLayout()
		CType(Me.picPrinter, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optPaperBin, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'rtb
		'
		Me.rtb.BackColor = System.Drawing.Color.Ivory
		Me.rtb.BackColorDefault = System.Drawing.Color.Ivory
		Me.rtb.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.rtb.EditBackColor = System.Drawing.SystemColors.Window
		Me.rtb.Location = New System.Drawing.Point(56, 2)
		Me.rtb.Name = "rtb"
		Me.rtb.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
		Me.rtb.Size = New System.Drawing.Size(359, 21)
		Me.rtb.TabIndex = 2
		Me.rtb.TabStop = False
		Me.rtb.Text = ""
		Me.rtb.Visible = False
		'
		'frmPaperX
		'
		Me.frmPaperX.BackColor = System.Drawing.SystemColors.Window
		Me.frmPaperX.Controls.Add(Me.chkFileRTF)
		Me.frmPaperX.Controls.Add(Me.chkOrientation)
		Me.frmPaperX.Controls.Add(Me.chkSecondCopy)
		Me.frmPaperX.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmPaperX.Location = New System.Drawing.Point(218, 68)
		Me.frmPaperX.Name = "frmPaperX"
		Me.frmPaperX.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmPaperX.Size = New System.Drawing.Size(197, 121)
		Me.frmPaperX.TabIndex = 5
		Me.frmPaperX.TabStop = False
		Me.frmPaperX.Text = "frmPaperX"
		'
		'chkFileRTF
		'
		Me.chkFileRTF.BackColor = System.Drawing.SystemColors.Control
		Me.chkFileRTF.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkFileRTF.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkFileRTF.Location = New System.Drawing.Point(26, 74)
		Me.chkFileRTF.Name = "chkFileRTF"
		Me.chkFileRTF.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkFileRTF.Size = New System.Drawing.Size(165, 17)
		Me.chkFileRTF.TabIndex = 2
		Me.chkFileRTF.Text = "chkFileRTF"
		Me.chkFileRTF.UseVisualStyleBackColor = False
		'
		'chkOrientation
		'
		Me.chkOrientation.BackColor = System.Drawing.SystemColors.Control
		Me.chkOrientation.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkOrientation.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkOrientation.Location = New System.Drawing.Point(26, 38)
		Me.chkOrientation.Name = "chkOrientation"
		Me.chkOrientation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkOrientation.Size = New System.Drawing.Size(165, 17)
		Me.chkOrientation.TabIndex = 0
		Me.chkOrientation.Text = "chkOrientation"
		Me.chkOrientation.UseVisualStyleBackColor = False
		'
		'chkSecondCopy
		'
		Me.chkSecondCopy.BackColor = System.Drawing.SystemColors.Control
		Me.chkSecondCopy.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkSecondCopy.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkSecondCopy.Location = New System.Drawing.Point(26, 56)
		Me.chkSecondCopy.Name = "chkSecondCopy"
		Me.chkSecondCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkSecondCopy.Size = New System.Drawing.Size(165, 17)
		Me.chkSecondCopy.TabIndex = 1
		Me.chkSecondCopy.Text = "chkSecondCopy"
		Me.chkSecondCopy.UseVisualStyleBackColor = False
		'
		'frmPaperBin
		'
		Me.frmPaperBin.BackColor = System.Drawing.SystemColors.Window
		Me.frmPaperBin.Controls.Add(Me._optPaperBin_0)
		Me.frmPaperBin.Controls.Add(Me._optPaperBin_1)
		Me.frmPaperBin.Controls.Add(Me._optPaperBin_2)
		Me.frmPaperBin.Controls.Add(Me._optPaperBin_3)
		Me.frmPaperBin.Controls.Add(Me._optPaperBin_4)
		Me.frmPaperBin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmPaperBin.Location = New System.Drawing.Point(14, 68)
		Me.frmPaperBin.Name = "frmPaperBin"
		Me.frmPaperBin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmPaperBin.Size = New System.Drawing.Size(197, 121)
		Me.frmPaperBin.TabIndex = 4
		Me.frmPaperBin.TabStop = False
		Me.frmPaperBin.Text = "frmPaperBin"
		'
		'_optPaperBin_0
		'
		Me._optPaperBin_0.BackColor = System.Drawing.SystemColors.Control
		Me._optPaperBin_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._optPaperBin_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPaperBin.SetIndex(Me._optPaperBin_0, CType(0, Short))
		Me._optPaperBin_0.Location = New System.Drawing.Point(26, 20)
		Me._optPaperBin_0.Name = "_optPaperBin_0"
		Me._optPaperBin_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optPaperBin_0.Size = New System.Drawing.Size(165, 17)
		Me._optPaperBin_0.TabIndex = 0
		Me._optPaperBin_0.TabStop = True
		Me._optPaperBin_0.Text = "OptPaperBin"
		Me._optPaperBin_0.UseVisualStyleBackColor = False
		'
		'_optPaperBin_1
		'
		Me._optPaperBin_1.BackColor = System.Drawing.SystemColors.Control
		Me._optPaperBin_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._optPaperBin_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPaperBin.SetIndex(Me._optPaperBin_1, CType(1, Short))
		Me._optPaperBin_1.Location = New System.Drawing.Point(26, 38)
		Me._optPaperBin_1.Name = "_optPaperBin_1"
		Me._optPaperBin_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optPaperBin_1.Size = New System.Drawing.Size(165, 17)
		Me._optPaperBin_1.TabIndex = 1
		Me._optPaperBin_1.TabStop = True
		Me._optPaperBin_1.Text = "OptPaperBin"
		Me._optPaperBin_1.UseVisualStyleBackColor = False
		'
		'_optPaperBin_2
		'
		Me._optPaperBin_2.BackColor = System.Drawing.SystemColors.Control
		Me._optPaperBin_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._optPaperBin_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPaperBin.SetIndex(Me._optPaperBin_2, CType(2, Short))
		Me._optPaperBin_2.Location = New System.Drawing.Point(26, 56)
		Me._optPaperBin_2.Name = "_optPaperBin_2"
		Me._optPaperBin_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optPaperBin_2.Size = New System.Drawing.Size(165, 17)
		Me._optPaperBin_2.TabIndex = 2
		Me._optPaperBin_2.TabStop = True
		Me._optPaperBin_2.Text = "OptPaperBin"
		Me._optPaperBin_2.UseVisualStyleBackColor = False
		'
		'_optPaperBin_3
		'
		Me._optPaperBin_3.BackColor = System.Drawing.SystemColors.Control
		Me._optPaperBin_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._optPaperBin_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPaperBin.SetIndex(Me._optPaperBin_3, CType(3, Short))
		Me._optPaperBin_3.Location = New System.Drawing.Point(26, 74)
		Me._optPaperBin_3.Name = "_optPaperBin_3"
		Me._optPaperBin_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optPaperBin_3.Size = New System.Drawing.Size(165, 17)
		Me._optPaperBin_3.TabIndex = 3
		Me._optPaperBin_3.TabStop = True
		Me._optPaperBin_3.Text = "OptPaperBin"
		Me._optPaperBin_3.UseVisualStyleBackColor = False
		'
		'_optPaperBin_4
		'
		Me._optPaperBin_4.BackColor = System.Drawing.SystemColors.Control
		Me._optPaperBin_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._optPaperBin_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPaperBin.SetIndex(Me._optPaperBin_4, CType(4, Short))
		Me._optPaperBin_4.Location = New System.Drawing.Point(26, 92)
		Me._optPaperBin_4.Name = "_optPaperBin_4"
		Me._optPaperBin_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optPaperBin_4.Size = New System.Drawing.Size(165, 17)
		Me._optPaperBin_4.TabIndex = 4
		Me._optPaperBin_4.TabStop = True
		Me._optPaperBin_4.Text = "OptPaperBin"
		Me._optPaperBin_4.UseVisualStyleBackColor = False
		'
		'picPrinter
		'
		Me.picPrinter.BackColor = System.Drawing.SystemColors.Control
		Me.picPrinter.Cursor = System.Windows.Forms.Cursors.Default
		Me.picPrinter.ForeColor = System.Drawing.SystemColors.ControlText
		Me.picPrinter.Image = CType(resources.GetObject("picPrinter.Image"), System.Drawing.Image)
		Me.picPrinter.Location = New System.Drawing.Point(20, 14)
		Me.picPrinter.Name = "picPrinter"
		Me.picPrinter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picPrinter.Size = New System.Drawing.Size(32, 32)
		Me.picPrinter.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picPrinter.TabIndex = 3
		Me.picPrinter.TabStop = False
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(222, 236)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(129, 25)
		Me.cmdEsc.TabIndex = 1
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(80, 236)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(129, 25)
		Me.cmdOk.TabIndex = 0
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'cbPrinter
		'
		Me.cbPrinter.AutoFocus = False
		Me.cbPrinter.BackColor = System.Drawing.Color.Ivory
		Me.cbPrinter.BackColorDefault = System.Drawing.Color.Ivory
		Me.cbPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbPrinter.EditBackColor = System.Drawing.SystemColors.Window
		Me.cbPrinter.ListIndex = -1
		Me.cbPrinter.Location = New System.Drawing.Point(62, 24)
		Me.cbPrinter.Name = "cbPrinter"
		Me.cbPrinter.Size = New System.Drawing.Size(353, 21)
		Me.cbPrinter.TabIndex = 3
		Me.cbPrinter.ToolTipText = ""
		'
		'lblInfo
		'
		Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.lblInfo.Location = New System.Drawing.Point(20, 202)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(389, 33)
		Me.lblInfo.TabIndex = 6
		Me.lblInfo.Text = "lblInfo"
		Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblInfo.UseMnemonic = False
		'
		'printform01F
		'
		Me.AcceptButton = Me.cmdOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(429, 274)
		Me.Controls.Add(Me.rtb)
		Me.Controls.Add(Me.frmPaperX)
		Me.Controls.Add(Me.frmPaperBin)
		Me.Controls.Add(Me.picPrinter)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.cbPrinter)
		Me.Controls.Add(Me.lblInfo)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "printform01F"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "printform01F"
		Me.frmPaperX.ResumeLayout(False)
		Me.frmPaperBin.ResumeLayout(False)
		CType(Me.picPrinter, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optPaperBin, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents rtb As cyvilor.ctrl_rtb
	Public WithEvents chkFileRTF As System.Windows.Forms.CheckBox
	Public WithEvents chkOrientation As System.Windows.Forms.CheckBox
	Public WithEvents chkSecondCopy As System.Windows.Forms.CheckBox
	Public WithEvents frmPaperX As System.Windows.Forms.GroupBox
	Public WithEvents _optPaperBin_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaperBin_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaperBin_2 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaperBin_3 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaperBin_4 As System.Windows.Forms.RadioButton
	Public WithEvents frmPaperBin As System.Windows.Forms.GroupBox
	Public WithEvents picPrinter As System.Windows.Forms.PictureBox
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cbPrinter As cyvilor.ctrl_cb
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents optPaperBin As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
#End Region
End Class
