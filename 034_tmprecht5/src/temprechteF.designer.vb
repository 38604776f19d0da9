<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class temprechteF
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
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents lstTemp As System.Windows.Forms.ListBox
	Public WithEvents cmdPrint As System.Windows.Forms.Button
	Public WithEvents cmdRefresh As System.Windows.Forms.Button
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdNew As System.Windows.Forms.Button
	Public WithEvents cmdDelete As System.Windows.Forms.Button
	Public WithEvents lvTempRechte As galrarel.ctrl_lv
	Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
	Public WithEvents _stb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents stb2 As System.Windows.Forms.StatusStrip
	Public WithEvents mEdit_Delete As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mEdit_Props As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mEdit_New As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mEdit_x1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mEdit_Refresh As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mEdit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStrip As System.Windows.Forms.MenuStrip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(temprechteF))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lstTemp = New System.Windows.Forms.ListBox
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.stb2 = New System.Windows.Forms.StatusStrip
        Me._stb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.mStrip = New System.Windows.Forms.MenuStrip
        Me.mEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.mEdit_Delete = New System.Windows.Forms.ToolStripMenuItem
        Me.mEdit_Props = New System.Windows.Forms.ToolStripMenuItem
        Me.mEdit_New = New System.Windows.Forms.ToolStripMenuItem
        Me.mEdit_x1 = New System.Windows.Forms.ToolStripSeparator
        Me.mEdit_Refresh = New System.Windows.Forms.ToolStripMenuItem
        Me.cmStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.lvTempRechte = New galrarel.ctrl_lv
        Me.stb2.SuspendLayout()
        Me.mStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'lstTemp
        '
        Me.lstTemp.BackColor = System.Drawing.SystemColors.Window
        Me.lstTemp.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstTemp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstTemp.Location = New System.Drawing.Point(390, 150)
        Me.lstTemp.Name = "lstTemp"
        Me.lstTemp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstTemp.Size = New System.Drawing.Size(117, 43)
        Me.lstTemp.TabIndex = 7
        Me.lstTemp.Visible = False
        '
        'cmdPrint
        '
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(390, 326)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(100, 27)
        Me.cmdPrint.TabIndex = 4
        Me.cmdPrint.Text = "cmdPrint"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdRefresh
        '
        Me.cmdRefresh.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefresh.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefresh.Location = New System.Drawing.Point(314, 292)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefresh.Size = New System.Drawing.Size(100, 27)
        Me.cmdRefresh.TabIndex = 3
        Me.cmdRefresh.Text = "cmdRefresh"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(442, 362)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(100, 27)
        Me.cmdEsc.TabIndex = 5
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdNew
        '
        Me.cmdNew.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNew.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNew.Location = New System.Drawing.Point(248, 258)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNew.Size = New System.Drawing.Size(100, 27)
        Me.cmdNew.TabIndex = 2
        Me.cmdNew.Text = "cmdNew"
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDelete.Location = New System.Drawing.Point(178, 226)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelete.Size = New System.Drawing.Size(100, 27)
        Me.cmdDelete.TabIndex = 1
        Me.cmdDelete.Text = "cmdDelete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSmallIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgSmallIcons.Images.SetKeyName(1, "sort-des.ico")
        Me.imgSmallIcons.Images.SetKeyName(2, "hitag2-16.ico")
        Me.imgSmallIcons.Images.SetKeyName(3, "")
        Me.imgSmallIcons.Images.SetKeyName(4, "")
        Me.imgSmallIcons.Images.SetKeyName(5, "")
        Me.imgSmallIcons.Images.SetKeyName(6, "")
        Me.imgSmallIcons.Images.SetKeyName(7, "")
        Me.imgSmallIcons.Images.SetKeyName(8, "")
        Me.imgSmallIcons.Images.SetKeyName(9, "")
        Me.imgSmallIcons.Images.SetKeyName(10, "")
        Me.imgSmallIcons.Images.SetKeyName(11, "")
        Me.imgSmallIcons.Images.SetKeyName(12, "")
        Me.imgSmallIcons.Images.SetKeyName(13, "")
        Me.imgSmallIcons.Images.SetKeyName(14, "")
        Me.imgSmallIcons.Images.SetKeyName(15, "")
        Me.imgSmallIcons.Images.SetKeyName(16, "")
        Me.imgSmallIcons.Images.SetKeyName(17, "")
        Me.imgSmallIcons.Images.SetKeyName(18, "")
        Me.imgSmallIcons.Images.SetKeyName(19, "")
        Me.imgSmallIcons.Images.SetKeyName(20, "")
        Me.imgSmallIcons.Images.SetKeyName(21, "")
        Me.imgSmallIcons.Images.SetKeyName(22, "")
        Me.imgSmallIcons.Images.SetKeyName(23, "")
        Me.imgSmallIcons.Images.SetKeyName(24, "")
        Me.imgSmallIcons.Images.SetKeyName(25, "")
        Me.imgSmallIcons.Images.SetKeyName(26, "")
        Me.imgSmallIcons.Images.SetKeyName(27, "")
        Me.imgSmallIcons.Images.SetKeyName(28, "")
        Me.imgSmallIcons.Images.SetKeyName(29, "")
        Me.imgSmallIcons.Images.SetKeyName(30, "knauf_16x16_3D_gruen.ico")
        Me.imgSmallIcons.Images.SetKeyName(31, "pro-bsl-16.ico")
        Me.imgSmallIcons.Images.SetKeyName(32, "knauf_16x16_blau.ico")
        Me.imgSmallIcons.Images.SetKeyName(33, "pelsazo16.ico")
        '
        'stb2
        '
        Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel1})
        Me.stb2.Location = New System.Drawing.Point(0, 417)
        Me.stb2.Name = "stb2"
        Me.stb2.Size = New System.Drawing.Size(687, 22)
        Me.stb2.TabIndex = 6
        '
        '_stb2_Panel1
        '
        Me._stb2_Panel1.AutoSize = False
        Me._stb2_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel1.Name = "_stb2_Panel1"
        Me._stb2_Panel1.Size = New System.Drawing.Size(672, 22)
        Me._stb2_Panel1.Spring = True
        '
        'mStrip
        '
        Me.mStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mEdit})
        Me.mStrip.Location = New System.Drawing.Point(0, 0)
        Me.mStrip.Name = "mStrip"
        Me.mStrip.Size = New System.Drawing.Size(687, 24)
        Me.mStrip.TabIndex = 8
        Me.mStrip.Visible = False
        '
        'mEdit
        '
        Me.mEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mEdit_Delete, Me.mEdit_Props, Me.mEdit_New, Me.mEdit_x1, Me.mEdit_Refresh})
        Me.mEdit.Name = "mEdit"
        Me.mEdit.Size = New System.Drawing.Size(50, 20)
        Me.mEdit.Text = "mEdit"
        Me.mEdit.Visible = False
        '
        'mEdit_Delete
        '
        Me.mEdit_Delete.Image = CType(resources.GetObject("mEdit_Delete.Image"), System.Drawing.Image)
        Me.mEdit_Delete.Name = "mEdit_Delete"
        Me.mEdit_Delete.Size = New System.Drawing.Size(110, 22)
        Me.mEdit_Delete.Text = "delete"
        '
        'mEdit_Props
        '
        Me.mEdit_Props.Image = CType(resources.GetObject("mEdit_Props.Image"), System.Drawing.Image)
        Me.mEdit_Props.Name = "mEdit_Props"
        Me.mEdit_Props.Size = New System.Drawing.Size(110, 22)
        Me.mEdit_Props.Text = "props"
        Me.mEdit_Props.Visible = False
        '
        'mEdit_New
        '
        Me.mEdit_New.Image = CType(resources.GetObject("mEdit_New.Image"), System.Drawing.Image)
        Me.mEdit_New.Name = "mEdit_New"
        Me.mEdit_New.Size = New System.Drawing.Size(110, 22)
        Me.mEdit_New.Text = "new"
        '
        'mEdit_x1
        '
        Me.mEdit_x1.Name = "mEdit_x1"
        Me.mEdit_x1.Size = New System.Drawing.Size(107, 6)
        '
        'mEdit_Refresh
        '
        Me.mEdit_Refresh.Image = CType(resources.GetObject("mEdit_Refresh.Image"), System.Drawing.Image)
        Me.mEdit_Refresh.Name = "mEdit_Refresh"
        Me.mEdit_Refresh.Size = New System.Drawing.Size(110, 22)
        Me.mEdit_Refresh.Text = "refresh"
        '
        'cmStrip
        '
        Me.cmStrip.Name = "ContextMenuStrip1"
        Me.cmStrip.Size = New System.Drawing.Size(61, 4)
        '
        'lvTempRechte
        '
        Me.lvTempRechte.AllowDrag = False
        Me.lvTempRechte.AutoFocus = False
        Me.lvTempRechte.BackColor = System.Drawing.Color.Ivory
        Me.lvTempRechte.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvTempRechte.DisableBackColorAutoSet = False
        Me.lvTempRechte.DisplayFind = True
        Me.lvTempRechte.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvTempRechte.FullRowSelect = True
        Me.lvTempRechte.HideSelection = False
        Me.lvTempRechte.Icons = Nothing
        Me.lvTempRechte.lKey = Nothing
        Me.lvTempRechte.Location = New System.Drawing.Point(4, 36)
        Me.lvTempRechte.MultiSelect = False
        Me.lvTempRechte.Name = "lvTempRechte"
        Me.lvTempRechte.Size = New System.Drawing.Size(531, 89)
        Me.lvTempRechte.SmallIcons = Nothing
        Me.lvTempRechte.SortKey = -1
        Me.lvTempRechte.TabIndex = 0
        Me.lvTempRechte.ToolTipText = ""
        Me.lvTempRechte.UseCompatibleStateImageBehavior = False
        Me.lvTempRechte.View = System.Windows.Forms.View.Details
        '
        'temprechteF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(687, 439)
        Me.Controls.Add(Me.lstTemp)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.lvTempRechte)
        Me.Controls.Add(Me.stb2)
        Me.Controls.Add(Me.mStrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "temprechteF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "temprechteF"
        Me.stb2.ResumeLayout(False)
        Me.stb2.PerformLayout()
        Me.mStrip.ResumeLayout(False)
        Me.mStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
	Friend WithEvents cmStrip As System.Windows.Forms.ContextMenuStrip
#End Region 
End Class
