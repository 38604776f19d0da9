<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class conf_ipF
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
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdChangeIP = New System.Windows.Forms.Button
		Me.lstFound = New cyvilor.ctrl_lst
		Me.lstInfo = New cyvilor.ctrl_lst
		Me.cmdConfig = New System.Windows.Forms.Button
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.frmInfo = New System.Windows.Forms.GroupBox
		Me.pic = New System.Windows.Forms.PictureBox
		Me.lblInfo = New System.Windows.Forms.Label
		Me.frmInfo.SuspendLayout()
		CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdChangeIP
		'
		Me.cmdChangeIP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdChangeIP.BackColor = System.Drawing.SystemColors.Control
		Me.cmdChangeIP.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdChangeIP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdChangeIP.Location = New System.Drawing.Point(8, 324)
		Me.cmdChangeIP.Name = "cmdChangeIP"
		Me.cmdChangeIP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdChangeIP.Size = New System.Drawing.Size(147, 27)
		Me.cmdChangeIP.TabIndex = 5
		Me.cmdChangeIP.Text = "cmdChangeIP"
		Me.cmdChangeIP.UseVisualStyleBackColor = True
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
		Me.lstFound.Location = New System.Drawing.Point(362, 288)
		Me.lstFound.Name = "lstFound"
		Me.lstFound.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstFound.Size = New System.Drawing.Size(111, 43)
		Me.lstFound.TabIndex = 4
		Me.lstFound.TabStop = False
		Me.lstFound.ToolTipText = ""
		Me.lstFound.Visible = False
		'
		'lstInfo
		'
		Me.lstInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lstInfo.AutoFocus = False
		Me.lstInfo.BackColor = System.Drawing.Color.Ivory
		Me.lstInfo.BackColorDefault = System.Drawing.Color.Ivory
		Me.lstInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstInfo.EditBackColor = System.Drawing.SystemColors.Window
		Me.lstInfo.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstInfo.HorizontalScrollbar = True
		Me.lstInfo.ListIndex = -1
		Me.lstInfo.Location = New System.Drawing.Point(6, 76)
		Me.lstInfo.Name = "lstInfo"
		Me.lstInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstInfo.Size = New System.Drawing.Size(485, 238)
		Me.lstInfo.TabIndex = 3
		Me.lstInfo.ToolTipText = ""
		'
		'cmdConfig
		'
		Me.cmdConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdConfig.BackColor = System.Drawing.SystemColors.Control
		Me.cmdConfig.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdConfig.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdConfig.Location = New System.Drawing.Point(160, 324)
		Me.cmdConfig.Name = "cmdConfig"
		Me.cmdConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdConfig.Size = New System.Drawing.Size(209, 27)
		Me.cmdConfig.TabIndex = 0
		Me.cmdConfig.Text = "cmdConfig"
		Me.cmdConfig.UseVisualStyleBackColor = True
		'
		'cmdEsc
		'
		Me.cmdEsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(374, 324)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(117, 27)
		Me.cmdEsc.TabIndex = 1
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'frmInfo
		'
		Me.frmInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.frmInfo.BackColor = System.Drawing.SystemColors.Window
		Me.frmInfo.Controls.Add(Me.pic)
		Me.frmInfo.Controls.Add(Me.lblInfo)
		Me.frmInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmInfo.Location = New System.Drawing.Point(6, 6)
		Me.frmInfo.Name = "frmInfo"
		Me.frmInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmInfo.Size = New System.Drawing.Size(485, 67)
		Me.frmInfo.TabIndex = 2
		Me.frmInfo.TabStop = False
		'
		'pic
		'
		Me.pic.BackColor = System.Drawing.SystemColors.Control
		Me.pic.Cursor = System.Windows.Forms.Cursors.Default
		Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pic.Location = New System.Drawing.Point(16, 16)
		Me.pic.Name = "pic"
		Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pic.Size = New System.Drawing.Size(35, 37)
		Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pic.TabIndex = 3
		Me.pic.TabStop = False
		'
		'lblInfo
		'
		Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.ForeColor = System.Drawing.Color.Blue
		Me.lblInfo.Location = New System.Drawing.Point(54, 13)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(393, 51)
		Me.lblInfo.TabIndex = 0
		Me.lblInfo.Text = "lblInfo"
		Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblInfo.UseMnemonic = False
		'
		'conf_ipF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(496, 360)
		Me.Controls.Add(Me.cmdChangeIP)
		Me.Controls.Add(Me.lstFound)
		Me.Controls.Add(Me.lstInfo)
		Me.Controls.Add(Me.cmdConfig)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.frmInfo)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(480, 360)
		Me.Name = "conf_ipF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "conf_ipF"
		Me.frmInfo.ResumeLayout(False)
		Me.frmInfo.PerformLayout()
		CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
    Public WithEvents cmdChangeIP As System.Windows.Forms.Button
    Public WithEvents lstFound As cyvilor.ctrl_lst
    Public WithEvents lstInfo As cyvilor.ctrl_lst
    Public WithEvents cmdConfig As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents frmInfo As System.Windows.Forms.GroupBox
#End Region
End Class
