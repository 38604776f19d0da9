<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class enumnetF
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents imgNet As System.Windows.Forms.ImageList
	Public WithEvents tv1 As cyvilor.ctrl_tv
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(enumnetF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOk = New System.Windows.Forms.Button
		Me.imgNet = New System.Windows.Forms.ImageList(Me.components)
		Me.tv1 = New cyvilor.ctrl_tv
		Me.SuspendLayout()
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(194, 296)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(107, 26)
		Me.cmdEsc.TabIndex = 2
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(66, 296)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(107, 26)
		Me.cmdOk.TabIndex = 1
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'imgNet
		'
		Me.imgNet.ImageStream = CType(resources.GetObject("imgNet.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgNet.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.imgNet.Images.SetKeyName(0, "grau16.ico")
		Me.imgNet.Images.SetKeyName(1, "pc02-16.ico")
		Me.imgNet.Images.SetKeyName(2, "pc03-16.ico")
		Me.imgNet.Images.SetKeyName(3, "pc06-16.ico")
		Me.imgNet.Images.SetKeyName(4, "pc_01-16.ico")
		'
		'tv1
		'
		Me.tv1.AutoFocus = False
		Me.tv1.BackColor = System.Drawing.Color.Ivory
		Me.tv1.BackColorDefault = System.Drawing.Color.Ivory
		Me.tv1.DisableBackColorAutoSet = False
		Me.tv1.EditBackColor = System.Drawing.SystemColors.Window
		Me.tv1.Location = New System.Drawing.Point(10, 8)
		Me.tv1.Name = "tv1"
		Me.tv1.PopupMenu = Nothing
		Me.tv1.Size = New System.Drawing.Size(345, 277)
		Me.tv1.SmallIcons = Nothing
		Me.tv1.TabIndex = 0
		Me.tv1.ToolTipText = ""
		'
		'enumnetF
		'
		Me.AcceptButton = Me.cmdOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(368, 331)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.tv1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "enumnetF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "enumnetF"
		Me.ResumeLayout(False)

	End Sub
#End Region
End Class
