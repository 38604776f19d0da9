<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class eventxdevF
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
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents lvEvents As System.Windows.Forms.ListView
	Public WithEvents imgEventIcons As System.Windows.Forms.ImageList
	Public WithEvents lblEvents As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(eventxdevF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOk = New System.Windows.Forms.Button
		Me.lvEvents = New System.Windows.Forms.ListView
		Me.imgEventIcons = New System.Windows.Forms.ImageList(components)
		Me.lblEvents = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(226, 366)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(107, 26)
		Me.cmdEsc.TabIndex = 2
		Me.cmdEsc.Text = "Escape"
		Me.cmdEsc.UseVisualStyleBackColor = True
		Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(106, 366)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(107, 26)
		Me.cmdOk.TabIndex = 1
		Me.cmdOk.Text = "Ok"
		Me.cmdOk.UseVisualStyleBackColor = True
		Me.lvEvents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lvEvents.BackColor = System.Drawing.SystemColors.Window
		Me.lvEvents.CheckBoxes = True
		Me.lvEvents.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvEvents.FullRowSelect = True
		Me.lvEvents.HideSelection = False
		Me.lvEvents.Location = New System.Drawing.Point(8, 28)
		Me.lvEvents.Name = "lvEvents"
		Me.lvEvents.Size = New System.Drawing.Size(425, 331)
		Me.lvEvents.TabIndex = 0
		Me.lvEvents.UseCompatibleStateImageBehavior = False
		Me.lvEvents.View = System.Windows.Forms.View.Details
		Me.imgEventIcons.ImageStream = CType(resources.GetObject("imgEventIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgEventIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.imgEventIcons.Images.SetKeyName(0, "sort-asc.ico")
		Me.imgEventIcons.Images.SetKeyName(1, "sort-des.ico")
		Me.imgEventIcons.Images.SetKeyName(2, "")
		Me.imgEventIcons.Images.SetKeyName(3, "")
		Me.imgEventIcons.Images.SetKeyName(4, "")
		Me.imgEventIcons.Images.SetKeyName(5, "")
		Me.imgEventIcons.Images.SetKeyName(6, "")
		Me.imgEventIcons.Images.SetKeyName(7, "")
		Me.lblEvents.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lblEvents.BackColor = System.Drawing.SystemColors.Control
		Me.lblEvents.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEvents.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.lblEvents.Location = New System.Drawing.Point(14, 12)
		Me.lblEvents.Name = "lblEvents"
		Me.lblEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEvents.Size = New System.Drawing.Size(415, 15)
		Me.lblEvents.TabIndex = 3
		Me.lblEvents.Text = "Events"
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(440, 399)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.lvEvents)
		Me.Controls.Add(Me.lblEvents)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "eventxdevF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "eventxdevF"
		Me.ResumeLayout(False)

	End Sub

#End Region 
End Class
