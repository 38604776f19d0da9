<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class selectF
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
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents lvSelect As galrarel.ctrl_lv
	Public WithEvents imgTreeIcons As System.Windows.Forms.ImageList
	Public WithEvents lblSelect As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(selectF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lvSelect = New galrarel.ctrl_lv
        Me.imgTreeIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblSelect = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(218, 250)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(110, 250)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lvSelect
        '
        Me.lvSelect.AllowDrag = False
        Me.lvSelect.AutoFocus = False
        Me.lvSelect.BackColor = System.Drawing.Color.Ivory
        Me.lvSelect.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvSelect.DisableBackColorAutoSet = False
        Me.lvSelect.DisplayFind = True
        Me.lvSelect.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvSelect.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvSelect.FullRowSelect = True
        Me.lvSelect.HideSelection = False
        Me.lvSelect.Icons = Nothing
        Me.lvSelect.lKey = Nothing
        Me.lvSelect.Location = New System.Drawing.Point(8, 38)
        Me.lvSelect.Name = "lvSelect"
        Me.lvSelect.Size = New System.Drawing.Size(399, 195)
        Me.lvSelect.SmallIcons = Nothing
        Me.lvSelect.SortKey = -1
        Me.lvSelect.TabIndex = 0
        Me.lvSelect.ToolTipText = ""
        Me.lvSelect.UseCompatibleStateImageBehavior = False
        Me.lvSelect.View = System.Windows.Forms.View.Details
        '
        'imgTreeIcons
        '
        Me.imgTreeIcons.ImageStream = CType(resources.GetObject("imgTreeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTreeIcons.TransparentColor = System.Drawing.Color.White
        Me.imgTreeIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgTreeIcons.Images.SetKeyName(1, "sort-desc.ico")
        Me.imgTreeIcons.Images.SetKeyName(2, "mandant-16.ico")
        '
        'lblSelect
        '
        Me.lblSelect.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelect.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelect.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSelect.Location = New System.Drawing.Point(4, 12)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelect.Size = New System.Drawing.Size(409, 17)
        Me.lblSelect.TabIndex = 3
        Me.lblSelect.Text = "Select"
        Me.lblSelect.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'selectF
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(418, 292)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lvSelect)
        Me.Controls.Add(Me.lblSelect)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "selectF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "selectF"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
