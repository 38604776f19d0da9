Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class selectF
#Region "Windows Form-Designer-generierter Code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Wird vom Windows Form-Designer benötigt
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lstSort As cyvilor.ctrl_lst
	Public WithEvents lvSelect As cyvilor.ctrl_lv
	Public WithEvents lvX As cyvilor.ctrl_lv
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents imgTreeIcons As System.Windows.Forms.ImageList
	Public WithEvents lblSelect As System.Windows.Forms.Label
	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
	'Kann mit dem Windows Form-Designer modifiziert werden.
	'Die Methode darf nicht mit dem Code-Editor modifiziert werden.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(selectF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lstSort = New cyvilor.ctrl_lst()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.imgTreeIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.lvSelect = New cyvilor.ctrl_lv()
        Me.lvX = New cyvilor.ctrl_lv()
        Me.SuspendLayout()
        '
        'lstSort
        '
        Me.lstSort.AutoFocus = False
        Me.lstSort.BackColor = System.Drawing.Color.Ivory
        Me.lstSort.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstSort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSort.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstSort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSort.ListIndex = -1
        Me.lstSort.Location = New System.Drawing.Point(316, 260)
        Me.lstSort.Name = "lstSort"
        Me.lstSort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSort.Size = New System.Drawing.Size(61, 30)
        Me.lstSort.Sorted = True
        Me.lstSort.TabIndex = 5
        Me.lstSort.TabStop = False
        Me.lstSort.ToolTipText = ""
        Me.lstSort.Visible = False
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(216, 273)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(108, 273)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'imgTreeIcons
        '
        Me.imgTreeIcons.ImageStream = CType(resources.GetObject("imgTreeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTreeIcons.TransparentColor = System.Drawing.Color.White
        Me.imgTreeIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgTreeIcons.Images.SetKeyName(1, "sort-des.ico")
        Me.imgTreeIcons.Images.SetKeyName(2, "new16.ico")
        Me.imgTreeIcons.Images.SetKeyName(3, "")
        Me.imgTreeIcons.Images.SetKeyName(4, "pg16.ico")
        Me.imgTreeIcons.Images.SetKeyName(5, "trspndr16.ico")
        Me.imgTreeIcons.Images.SetKeyName(6, "switch1-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(7, "modem5-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(8, "mandant-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(9, "printer16.ico")
        Me.imgTreeIcons.Images.SetKeyName(10, "lse-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(11, "")
        Me.imgTreeIcons.Images.SetKeyName(12, "area16.ico")
        Me.imgTreeIcons.Images.SetKeyName(13, "line16.ico")
        Me.imgTreeIcons.Images.SetKeyName(14, "zeitzone16.ico")
        Me.imgTreeIcons.Images.SetKeyName(15, "user16.ico")
        Me.imgTreeIcons.Images.SetKeyName(16, "")
        Me.imgTreeIcons.Images.SetKeyName(17, "stg-oem-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(18, "pda-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(19, "butler16-2.ico")
        Me.imgTreeIcons.Images.SetKeyName(20, "butlertrsp16.ico")
        Me.imgTreeIcons.Images.SetKeyName(21, "kds-mio16.ico")
        Me.imgTreeIcons.Images.SetKeyName(22, "deister16.ico")
        Me.imgTreeIcons.Images.SetKeyName(23, "deister16-2.ico")
        Me.imgTreeIcons.Images.SetKeyName(24, "ptg-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(25, "hitag2-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(26, "hitag1-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(27, "hitagS-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(28, "pc04-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(29, "dallevex.ico")
        Me.imgTreeIcons.Images.SetKeyName(30, "acm-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(31, "em410-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(32, "em415-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(33, "knauf_16x16_3D_gruen.ico")
        Me.imgTreeIcons.Images.SetKeyName(34, "pelsazo16.ico")
        Me.imgTreeIcons.Images.SetKeyName(35, "pro-bsl-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(36, "chamelion2.ico")
        Me.imgTreeIcons.Images.SetKeyName(37, "knauf_16x16_blau.ico")
        Me.imgTreeIcons.Images.SetKeyName(38, "acm-16-RFNM.ico")
        Me.imgTreeIcons.Images.SetKeyName(39, "ICON_GUARD_28.png")
        '
        'lblSelect
        '
        Me.lblSelect.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblSelect.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelect.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelect.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSelect.Location = New System.Drawing.Point(4, 12)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelect.Size = New System.Drawing.Size(409, 17)
        Me.lblSelect.TabIndex = 1
        Me.lblSelect.Text = "Select"
        Me.lblSelect.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblSelect.UseMnemonic = False
        '
        'lvSelect
        '
        Me.lvSelect.AllowControlA = True
        Me.lvSelect.AllowDetectSubItem = True
        Me.lvSelect.AllowDrag = False
        Me.lvSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvSelect.AutoFocus = False
        Me.lvSelect.BackColor = System.Drawing.Color.Ivory
        Me.lvSelect.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvSelect.DisableBackColorAutoSet = False
        Me.lvSelect.DisplayFind = True
        Me.lvSelect.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvSelect.FullRowSelect = True
        Me.lvSelect.HideSelection = False
        Me.lvSelect.Icons = Nothing
        Me.lvSelect.lKey = Nothing
        Me.lvSelect.Location = New System.Drawing.Point(8, 36)
        Me.lvSelect.MultiSelect = False
        Me.lvSelect.Name = "lvSelect"
        Me.lvSelect.Size = New System.Drawing.Size(401, 225)
        Me.lvSelect.SmallIcons = Nothing
        Me.lvSelect.SortKey = -1
        Me.lvSelect.TabIndex = 2
        Me.lvSelect.ToolTipText = ""
        Me.lvSelect.UseCompatibleStateImageBehavior = False
        Me.lvSelect.View = System.Windows.Forms.View.Details
        '
        'lvX
        '
        Me.lvX.AllowControlA = True
        Me.lvX.AllowDetectSubItem = True
        Me.lvX.AllowDrag = False
        Me.lvX.AutoFocus = False
        Me.lvX.BackColor = System.Drawing.Color.Ivory
        Me.lvX.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvX.DisableBackColorAutoSet = False
        Me.lvX.DisplayFind = True
        Me.lvX.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvX.FullRowSelect = True
        Me.lvX.HideSelection = False
        Me.lvX.Icons = Nothing
        Me.lvX.lKey = Nothing
        Me.lvX.Location = New System.Drawing.Point(20, 248)
        Me.lvX.MultiSelect = False
        Me.lvX.Name = "lvX"
        Me.lvX.Size = New System.Drawing.Size(67, 39)
        Me.lvX.SmallIcons = Nothing
        Me.lvX.SortKey = -1
        Me.lvX.TabIndex = 3
        Me.lvX.ToolTipText = ""
        Me.lvX.UseCompatibleStateImageBehavior = False
        Me.lvX.View = System.Windows.Forms.View.Details
        Me.lvX.Visible = False
        '
        'selectF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(418, 308)
        Me.Controls.Add(Me.lstSort)
        Me.Controls.Add(Me.lvSelect)
        Me.Controls.Add(Me.lvX)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblSelect)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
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
