<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class aufenthaltF
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Windows Form overrides dispose to clean up the component list.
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
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents lvStamms As galrarel.ctrl_lv
Public WithEvents _tbToolBar_Button1 As System.Windows.Forms.ToolStripSeparator
Public WithEvents _tbToolBar_Button2 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button3 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button4 As System.Windows.Forms.ToolStripSeparator
Public WithEvents _tbToolBar_Button5 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button6 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button7 As System.Windows.Forms.ToolStripSeparator
Public WithEvents _tbToolBar_Button8 As System.Windows.Forms.ToolStripButton
Public WithEvents tbToolBar As System.Windows.Forms.ToolStrip
Public WithEvents _sb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _sb1_Panel2 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _sb1_Panel3 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents sb1 As System.Windows.Forms.StatusStrip
Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Public WithEvents imgButtonIcons As System.Windows.Forms.ImageList
    Public WithEvents lblTitle As System.Windows.Forms.Label
Public WithEvents mFile_Print As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mFile_x1 As System.Windows.Forms.ToolStripSeparator
Public WithEvents mFile_Exit As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mFile As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mEdit_Remove As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mEdit_Search As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mEdit_x1 As System.Windows.Forms.ToolStripSeparator
Public WithEvents mEdit_Refresh As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mEdit As System.Windows.Forms.ToolStripMenuItem
Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents cmStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MEdit2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mEdit2_Remove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mEdit2_Search As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mEdit2_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mEdit2_Refresh As System.Windows.Forms.ToolStripMenuItem
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(aufenthaltF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.lvStamms = New galrarel.ctrl_lv()
		Me.tbToolBar = New System.Windows.Forms.ToolStrip()
		Me.imgButtonIcons = New System.Windows.Forms.ImageList(Me.components)
		Me._tbToolBar_Button1 = New System.Windows.Forms.ToolStripSeparator()
		Me._tbToolBar_Button2 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button3 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button4 = New System.Windows.Forms.ToolStripSeparator()
		Me._tbToolBar_Button5 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button6 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button7 = New System.Windows.Forms.ToolStripSeparator()
		Me._tbToolBar_Button8 = New System.Windows.Forms.ToolStripButton()
		Me.sb1 = New System.Windows.Forms.StatusStrip()
		Me._sb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
		Me._sb1_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
		Me._sb1_Panel3 = New System.Windows.Forms.ToolStripStatusLabel()
		Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
		Me.mFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mFile_Print = New System.Windows.Forms.ToolStripMenuItem()
		Me.mFile_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mFile_Exit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit_Remove = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit_Search = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mEdit_Refresh = New System.Windows.Forms.ToolStripMenuItem()
		Me.MEdit2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit2_Remove = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit2_Search = New System.Windows.Forms.ToolStripMenuItem()
		Me.mEdit2_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mEdit2_Refresh = New System.Windows.Forms.ToolStripMenuItem()
		Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
		Me.cmStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.tbToolBar.SuspendLayout()
		Me.sb1.SuspendLayout()
		Me.MainMenu1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Timer1
		'
		Me.Timer1.Interval = 1
		'
		'lvStamms
		'
		Me.lvStamms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lvStamms.AutoFocus = False
		Me.lvStamms.BackColor = System.Drawing.Color.Ivory
		Me.lvStamms.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvStamms.DisableBackColorAutoSet = False
		Me.lvStamms.DisplayFind = True
		Me.lvStamms.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvStamms.FullRowSelect = True
		Me.lvStamms.HideSelection = False
		Me.lvStamms.Icons = Nothing
		Me.lvStamms.lKey = Nothing
		Me.lvStamms.Location = New System.Drawing.Point(0, 72)
		Me.lvStamms.MultiSelect = False
		Me.lvStamms.Name = "lvStamms"
		Me.lvStamms.Size = New System.Drawing.Size(617, 286)
		Me.lvStamms.SmallIcons = Nothing
		Me.lvStamms.TabIndex = 0
		Me.lvStamms.ToolTipText = ""
		Me.lvStamms.UseCompatibleStateImageBehavior = False
		Me.lvStamms.View = System.Windows.Forms.View.Details
		'
		'tbToolBar
		'
		Me.tbToolBar.AllowMerge = False
		Me.tbToolBar.ImageList = Me.imgButtonIcons
		Me.tbToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._tbToolBar_Button1, Me._tbToolBar_Button2, Me._tbToolBar_Button3, Me._tbToolBar_Button4, Me._tbToolBar_Button5, Me._tbToolBar_Button6, Me._tbToolBar_Button7, Me._tbToolBar_Button8})
		Me.tbToolBar.Location = New System.Drawing.Point(0, 24)
		Me.tbToolBar.Name = "tbToolBar"
		Me.tbToolBar.Size = New System.Drawing.Size(617, 25)
		Me.tbToolBar.TabIndex = 3
		'
		'imgButtonIcons
		'
		Me.imgButtonIcons.ImageStream = CType(resources.GetObject("imgButtonIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgButtonIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.imgButtonIcons.Images.SetKeyName(0, "")
		Me.imgButtonIcons.Images.SetKeyName(1, "")
		Me.imgButtonIcons.Images.SetKeyName(2, "")
		Me.imgButtonIcons.Images.SetKeyName(3, "")
		Me.imgButtonIcons.Images.SetKeyName(4, "")
		Me.imgButtonIcons.Images.SetKeyName(5, "")
		Me.imgButtonIcons.Images.SetKeyName(6, "")
		Me.imgButtonIcons.Images.SetKeyName(7, "")
		Me.imgButtonIcons.Images.SetKeyName(8, "")
		'
		'_tbToolBar_Button1
		'
		Me._tbToolBar_Button1.AutoSize = False
		Me._tbToolBar_Button1.Name = "_tbToolBar_Button1"
		Me._tbToolBar_Button1.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button1.Visible = False
		'
		'_tbToolBar_Button2
		'
		Me._tbToolBar_Button2.AutoSize = False
		Me._tbToolBar_Button2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button2.Name = "_tbToolBar_Button2"
		Me._tbToolBar_Button2.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button2.Tag = "Print"
		Me._tbToolBar_Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button2.ToolTipText = "Print"
		Me._tbToolBar_Button2.Visible = False
		'
		'_tbToolBar_Button3
		'
		Me._tbToolBar_Button3.AutoSize = False
		Me._tbToolBar_Button3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button3.Name = "_tbToolBar_Button3"
		Me._tbToolBar_Button3.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button3.Tag = "Exit"
		Me._tbToolBar_Button3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button3.ToolTipText = "Exit"
		'
		'_tbToolBar_Button4
		'
		Me._tbToolBar_Button4.AutoSize = False
		Me._tbToolBar_Button4.Name = "_tbToolBar_Button4"
		Me._tbToolBar_Button4.Size = New System.Drawing.Size(0, 22)
		'
		'_tbToolBar_Button5
		'
		Me._tbToolBar_Button5.AutoSize = False
		Me._tbToolBar_Button5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button5.Name = "_tbToolBar_Button5"
		Me._tbToolBar_Button5.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button5.Tag = "Remove"
		Me._tbToolBar_Button5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button5.ToolTipText = "Remove"
		'
		'_tbToolBar_Button6
		'
		Me._tbToolBar_Button6.AutoSize = False
		Me._tbToolBar_Button6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button6.Name = "_tbToolBar_Button6"
		Me._tbToolBar_Button6.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button6.Tag = "Search"
		Me._tbToolBar_Button6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button6.ToolTipText = "Search"
		'
		'_tbToolBar_Button7
		'
		Me._tbToolBar_Button7.AutoSize = False
		Me._tbToolBar_Button7.Name = "_tbToolBar_Button7"
		Me._tbToolBar_Button7.Size = New System.Drawing.Size(24, 22)
		'
		'_tbToolBar_Button8
		'
		Me._tbToolBar_Button8.AutoSize = False
		Me._tbToolBar_Button8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button8.Name = "_tbToolBar_Button8"
		Me._tbToolBar_Button8.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button8.Tag = "Refresh"
		Me._tbToolBar_Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button8.ToolTipText = "Refresh"
		'
		'sb1
		'
		Me.sb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb1_Panel1, Me._sb1_Panel2, Me._sb1_Panel3})
		Me.sb1.Location = New System.Drawing.Point(0, 360)
		Me.sb1.Name = "sb1"
		Me.sb1.Size = New System.Drawing.Size(617, 22)
		Me.sb1.TabIndex = 1
		'
		'_sb1_Panel1
		'
		Me._sb1_Panel1.AutoSize = False
		Me._sb1_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb1_Panel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._sb1_Panel1.Margin = New System.Windows.Forms.Padding(0)
		Me._sb1_Panel1.Name = "_sb1_Panel1"
		Me._sb1_Panel1.Size = New System.Drawing.Size(460, 22)
		Me._sb1_Panel1.Spring = True
		'
		'_sb1_Panel2
		'
		Me._sb1_Panel2.AutoSize = False
		Me._sb1_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb1_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb1_Panel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._sb1_Panel2.Margin = New System.Windows.Forms.Padding(0)
		Me._sb1_Panel2.Name = "_sb1_Panel2"
		Me._sb1_Panel2.Size = New System.Drawing.Size(81, 22)
		'
		'_sb1_Panel3
		'
		Me._sb1_Panel3.AutoSize = False
		Me._sb1_Panel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb1_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb1_Panel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._sb1_Panel3.Margin = New System.Windows.Forms.Padding(0)
		Me._sb1_Panel3.Name = "_sb1_Panel3"
		Me._sb1_Panel3.Size = New System.Drawing.Size(61, 22)
		'
		'imgSmallIcons
		'
		Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgSmallIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.imgSmallIcons.Images.SetKeyName(0, "sort-asc.ico")
		Me.imgSmallIcons.Images.SetKeyName(1, "sort-des.ico")
		Me.imgSmallIcons.Images.SetKeyName(2, "")
		Me.imgSmallIcons.Images.SetKeyName(3, "")
		Me.imgSmallIcons.Images.SetKeyName(4, "")
		Me.imgSmallIcons.Images.SetKeyName(5, "")
		Me.imgSmallIcons.Images.SetKeyName(6, "")
		Me.imgSmallIcons.Images.SetKeyName(7, "")
		Me.imgSmallIcons.Images.SetKeyName(8, "")
		Me.imgSmallIcons.Images.SetKeyName(9, "")
		Me.imgSmallIcons.Images.SetKeyName(10, "")
		'
		'lblTitle
		'
		Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
		Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTitle.Location = New System.Drawing.Point(0, 52)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTitle.Size = New System.Drawing.Size(617, 17)
		Me.lblTitle.TabIndex = 4
		Me.lblTitle.Tag = " ListView:"
		Me.lblTitle.Text = "title"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mEdit, Me.MEdit2ToolStripMenuItem})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(617, 24)
		Me.MainMenu1.TabIndex = 2
		'
		'mFile
		'
		Me.mFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile_Print, Me.mFile_x1, Me.mFile_Exit})
		Me.mFile.Name = "mFile"
		Me.mFile.Size = New System.Drawing.Size(43, 20)
		Me.mFile.Text = "mFile"
		'
		'mFile_Print
		'
		Me.mFile_Print.Name = "mFile_Print"
		Me.mFile_Print.ShortcutKeys = System.Windows.Forms.Keys.F4
		Me.mFile_Print.Size = New System.Drawing.Size(147, 22)
		Me.mFile_Print.Text = "print"
		'
		'mFile_x1
		'
		Me.mFile_x1.Name = "mFile_x1"
		Me.mFile_x1.Size = New System.Drawing.Size(144, 6)
		'
		'mFile_Exit
		'
		Me.mFile_Exit.Name = "mFile_Exit"
		Me.mFile_Exit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
		Me.mFile_Exit.Size = New System.Drawing.Size(147, 22)
		Me.mFile_Exit.Text = "exit"
		'
		'mEdit
		'
		Me.mEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mEdit_Remove, Me.mEdit_Search, Me.mEdit_x1, Me.mEdit_Refresh})
		Me.mEdit.Name = "mEdit"
		Me.mEdit.Size = New System.Drawing.Size(45, 20)
		Me.mEdit.Text = "mEdit"
		'
		'mEdit_Remove
		'
		Me.mEdit_Remove.Name = "mEdit_Remove"
		Me.mEdit_Remove.Size = New System.Drawing.Size(139, 22)
		Me.mEdit_Remove.Text = "remove"
		'
		'mEdit_Search
		'
		Me.mEdit_Search.Name = "mEdit_Search"
		Me.mEdit_Search.Size = New System.Drawing.Size(139, 22)
		Me.mEdit_Search.Text = "search"
		'
		'mEdit_x1
		'
		Me.mEdit_x1.Name = "mEdit_x1"
		Me.mEdit_x1.Size = New System.Drawing.Size(136, 6)
		'
		'mEdit_Refresh
		'
		Me.mEdit_Refresh.Name = "mEdit_Refresh"
		Me.mEdit_Refresh.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.mEdit_Refresh.Size = New System.Drawing.Size(139, 22)
		Me.mEdit_Refresh.Text = "refresh"
		'
		'MEdit2ToolStripMenuItem
		'
		Me.MEdit2ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mEdit2_Remove, Me.mEdit2_Search, Me.mEdit2_x1, Me.mEdit2_Refresh})
		Me.MEdit2ToolStripMenuItem.Name = "MEdit2ToolStripMenuItem"
		Me.MEdit2ToolStripMenuItem.Size = New System.Drawing.Size(51, 20)
		Me.MEdit2ToolStripMenuItem.Text = "mEdit2"
		Me.MEdit2ToolStripMenuItem.Visible = False
		'
		'mEdit2_Remove
		'
		Me.mEdit2_Remove.Name = "mEdit2_Remove"
		Me.mEdit2_Remove.Size = New System.Drawing.Size(121, 22)
		Me.mEdit2_Remove.Text = "remove"
		'
		'mEdit2_Search
		'
		Me.mEdit2_Search.Name = "mEdit2_Search"
		Me.mEdit2_Search.Size = New System.Drawing.Size(121, 22)
		Me.mEdit2_Search.Text = "search"
		'
		'mEdit2_x1
		'
		Me.mEdit2_x1.Name = "mEdit2_x1"
		Me.mEdit2_x1.Size = New System.Drawing.Size(118, 6)
		'
		'mEdit2_Refresh
		'
		Me.mEdit2_Refresh.Name = "mEdit2_Refresh"
		Me.mEdit2_Refresh.Size = New System.Drawing.Size(121, 22)
		Me.mEdit2_Refresh.Text = "refresh"
		'
		'cmStrip
		'
		Me.cmStrip.Name = "cmStrip"
		Me.cmStrip.Size = New System.Drawing.Size(61, 4)
		'
		'aufenthaltF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(617, 382)
		Me.Controls.Add(Me.lvStamms)
		Me.Controls.Add(Me.tbToolBar)
		Me.Controls.Add(Me.sb1)
		Me.Controls.Add(Me.lblTitle)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(11, 30)
		Me.MinimizeBox = False
		Me.Name = "aufenthaltF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "aufenthaltF"
		Me.tbToolBar.ResumeLayout(False)
		Me.tbToolBar.PerformLayout()
		Me.sb1.ResumeLayout(False)
		Me.sb1.PerformLayout()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region
End Class
