<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class blacklistF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(blacklistF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lstM1 = New cyvilor.ctrl_lst()
        Me.lvBlackList = New cyvilor.ctrl_lv()
        Me.tbToolBar = New System.Windows.Forms.ToolStrip()
        Me.imgButtonIcons = New System.Windows.Forms.ImageList(Me.components)
        Me._tbToolBar_x0 = New System.Windows.Forms.ToolStripSeparator()
        Me._tbToolBar_Print = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_Exit = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_x1 = New System.Windows.Forms.ToolStripSeparator()
        Me._tbToolBar_ViewLarge = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_ViewSmall = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_ViewList = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_ViewDetails = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_x2 = New System.Windows.Forms.ToolStripSeparator()
        Me._tbToolBar_Refresh = New System.Windows.Forms.ToolStripButton()
        Me._tbToolBar_x3 = New System.Windows.Forms.ToolStripSeparator()
        Me.sb1 = New System.Windows.Forms.StatusStrip()
        Me._sb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._sb1_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.mView_ListMode = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me._mView_ListMode_0 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mView_ListMode_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mView_ListMode_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mView_ListMode_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mFile_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.mFile_x1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mFile_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mFile_x2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mView_x1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mView_Refresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.mView_x2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mStamm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mStamm_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mStamm_x1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsStamm = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsStamm_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbToolBar.SuspendLayout()
        Me.sb1.SuspendLayout()
        CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu1.SuspendLayout()
        Me.cmsStamm.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'lstM1
        '
        Me.lstM1.AutoFocus = False
        Me.lstM1.BackColor = System.Drawing.Color.Ivory
        Me.lstM1.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstM1.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstM1.ListIndex = -1
        Me.lstM1.Location = New System.Drawing.Point(46, 310)
        Me.lstM1.Name = "lstM1"
        Me.lstM1.Size = New System.Drawing.Size(73, 30)
        Me.lstM1.TabIndex = 1
        Me.lstM1.ToolTipText = ""
        Me.lstM1.Visible = False
        '
        'lvBlackList
        '
        Me.lvBlackList.AllowDrag = False
        Me.lvBlackList.AutoFocus = False
        Me.lvBlackList.BackColor = System.Drawing.Color.Ivory
        Me.lvBlackList.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvBlackList.DisableBackColorAutoSet = False
        Me.lvBlackList.DisplayFind = True
        Me.lvBlackList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvBlackList.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvBlackList.FullRowSelect = True
        Me.lvBlackList.HideSelection = False
        Me.lvBlackList.Icons = Nothing
        Me.lvBlackList.lKey = Nothing
        Me.lvBlackList.Location = New System.Drawing.Point(0, 66)
        Me.lvBlackList.Name = "lvBlackList"
        Me.lvBlackList.Size = New System.Drawing.Size(617, 294)
        Me.lvBlackList.SmallIcons = Nothing
        Me.lvBlackList.SortKey = -1
        Me.lvBlackList.TabIndex = 0
        Me.lvBlackList.ToolTipText = ""
        Me.lvBlackList.UseCompatibleStateImageBehavior = False
        Me.lvBlackList.View = System.Windows.Forms.View.Details
        '
        'tbToolBar
        '
        Me.tbToolBar.AllowMerge = False
        Me.tbToolBar.CanOverflow = False
        Me.tbToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbToolBar.ImageList = Me.imgButtonIcons
        Me.tbToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._tbToolBar_x0, Me._tbToolBar_Print, Me._tbToolBar_Exit, Me._tbToolBar_x1, Me._tbToolBar_ViewLarge, Me._tbToolBar_ViewSmall, Me._tbToolBar_ViewList, Me._tbToolBar_ViewDetails, Me._tbToolBar_x2, Me._tbToolBar_Refresh, Me._tbToolBar_x3})
        Me.tbToolBar.Location = New System.Drawing.Point(0, 24)
        Me.tbToolBar.Name = "tbToolBar"
        Me.tbToolBar.Size = New System.Drawing.Size(617, 25)
        Me.tbToolBar.TabIndex = 4
        '
        'imgButtonIcons
        '
        Me.imgButtonIcons.ImageStream = CType(resources.GetObject("imgButtonIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButtonIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgButtonIcons.Images.SetKeyName(0, "")
        Me.imgButtonIcons.Images.SetKeyName(1, "")
        Me.imgButtonIcons.Images.SetKeyName(2, "")
        Me.imgButtonIcons.Images.SetKeyName(3, "")
        Me.imgButtonIcons.Images.SetKeyName(4, "")
        Me.imgButtonIcons.Images.SetKeyName(5, "")
        Me.imgButtonIcons.Images.SetKeyName(6, "refresh16.ico")
        '
        '_tbToolBar_x0
        '
        Me._tbToolBar_x0.AutoSize = False
        Me._tbToolBar_x0.Name = "_tbToolBar_x0"
        Me._tbToolBar_x0.Size = New System.Drawing.Size(6, 25)
        '
        '_tbToolBar_Print
        '
        Me._tbToolBar_Print.AutoSize = False
        Me._tbToolBar_Print.ImageIndex = 0
        Me._tbToolBar_Print.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Print.Name = "_tbToolBar_Print"
        Me._tbToolBar_Print.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Print.Tag = "Print"
        Me._tbToolBar_Print.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Print.ToolTipText = "Print"
        '
        '_tbToolBar_Exit
        '
        Me._tbToolBar_Exit.AutoSize = False
        Me._tbToolBar_Exit.ImageIndex = 1
        Me._tbToolBar_Exit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Exit.Name = "_tbToolBar_Exit"
        Me._tbToolBar_Exit.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Exit.Tag = "Exit"
        Me._tbToolBar_Exit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Exit.ToolTipText = "Exit"
        '
        '_tbToolBar_x1
        '
        Me._tbToolBar_x1.AutoSize = False
        Me._tbToolBar_x1.Name = "_tbToolBar_x1"
        Me._tbToolBar_x1.Size = New System.Drawing.Size(6, 25)
        '
        '_tbToolBar_ViewLarge
        '
        Me._tbToolBar_ViewLarge.AutoSize = False
        Me._tbToolBar_ViewLarge.ImageIndex = 2
        Me._tbToolBar_ViewLarge.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_ViewLarge.Name = "_tbToolBar_ViewLarge"
        Me._tbToolBar_ViewLarge.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_ViewLarge.Tag = "ViewLarge"
        Me._tbToolBar_ViewLarge.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_ViewLarge.ToolTipText = "Large Icon View"
        Me._tbToolBar_ViewLarge.Visible = False
        '
        '_tbToolBar_ViewSmall
        '
        Me._tbToolBar_ViewSmall.AutoSize = False
        Me._tbToolBar_ViewSmall.ImageIndex = 3
        Me._tbToolBar_ViewSmall.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_ViewSmall.Name = "_tbToolBar_ViewSmall"
        Me._tbToolBar_ViewSmall.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_ViewSmall.Tag = "ViewSmall"
        Me._tbToolBar_ViewSmall.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_ViewSmall.ToolTipText = "Small Icon View"
        Me._tbToolBar_ViewSmall.Visible = False
        '
        '_tbToolBar_ViewList
        '
        Me._tbToolBar_ViewList.AutoSize = False
        Me._tbToolBar_ViewList.ImageIndex = 4
        Me._tbToolBar_ViewList.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_ViewList.Name = "_tbToolBar_ViewList"
        Me._tbToolBar_ViewList.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_ViewList.Tag = "ViewList"
        Me._tbToolBar_ViewList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_ViewList.ToolTipText = "List View"
        '
        '_tbToolBar_ViewDetails
        '
        Me._tbToolBar_ViewDetails.AutoSize = False
        Me._tbToolBar_ViewDetails.ImageIndex = 5
        Me._tbToolBar_ViewDetails.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_ViewDetails.Name = "_tbToolBar_ViewDetails"
        Me._tbToolBar_ViewDetails.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_ViewDetails.Tag = "ViewDetails"
        Me._tbToolBar_ViewDetails.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_ViewDetails.ToolTipText = "Details View"
        '
        '_tbToolBar_x2
        '
        Me._tbToolBar_x2.AutoSize = False
        Me._tbToolBar_x2.Name = "_tbToolBar_x2"
        Me._tbToolBar_x2.Size = New System.Drawing.Size(6, 25)
        '
        '_tbToolBar_Refresh
        '
        Me._tbToolBar_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._tbToolBar_Refresh.Image = CType(resources.GetObject("_tbToolBar_Refresh.Image"), System.Drawing.Image)
        Me._tbToolBar_Refresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._tbToolBar_Refresh.Name = "_tbToolBar_Refresh"
        Me._tbToolBar_Refresh.Size = New System.Drawing.Size(23, 22)
        Me._tbToolBar_Refresh.Tag = "Refresh"
        '
        '_tbToolBar_x3
        '
        Me._tbToolBar_x3.Name = "_tbToolBar_x3"
        Me._tbToolBar_x3.Size = New System.Drawing.Size(6, 25)
        '
        'sb1
        '
        Me.sb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb1_Panel1, Me._sb1_Panel2})
        Me.sb1.Location = New System.Drawing.Point(0, 360)
        Me.sb1.Name = "sb1"
        Me.sb1.Size = New System.Drawing.Size(617, 22)
        Me.sb1.TabIndex = 2
        '
        '_sb1_Panel1
        '
        Me._sb1_Panel1.AutoSize = False
        Me._sb1_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._sb1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sb1_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._sb1_Panel1.Name = "_sb1_Panel1"
        Me._sb1_Panel1.Size = New System.Drawing.Size(521, 22)
        Me._sb1_Panel1.Spring = True
        '
        '_sb1_Panel2
        '
        Me._sb1_Panel2.AutoSize = False
        Me._sb1_Panel2.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._sb1_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sb1_Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me._sb1_Panel2.Name = "_sb1_Panel2"
        Me._sb1_Panel2.Size = New System.Drawing.Size(81, 22)
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSmallIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgSmallIcons.Images.SetKeyName(1, "sort-des.ico")
        Me.imgSmallIcons.Images.SetKeyName(2, "tabelle1BL-16.ico")
        Me.imgSmallIcons.Images.SetKeyName(3, "tabelle2BL-16.ico")
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(0, 49)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(617, 17)
        Me.lblTitle.TabIndex = 5
        Me.lblTitle.Tag = " ListView:"
        Me.lblTitle.Text = "title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblTitle.UseMnemonic = False
        '
        'mView_ListMode
        '
        '
        '_mView_ListMode_0
        '
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_0, CType(0, Short))
        Me._mView_ListMode_0.Name = "_mView_ListMode_0"
        Me._mView_ListMode_0.Size = New System.Drawing.Size(139, 22)
        Me._mView_ListMode_0.Text = "large"
        Me._mView_ListMode_0.Visible = False
        '
        '_mView_ListMode_1
        '
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_1, CType(1, Short))
        Me._mView_ListMode_1.Name = "_mView_ListMode_1"
        Me._mView_ListMode_1.Size = New System.Drawing.Size(139, 22)
        Me._mView_ListMode_1.Text = "small"
        Me._mView_ListMode_1.Visible = False
        '
        '_mView_ListMode_2
        '
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_2, CType(2, Short))
        Me._mView_ListMode_2.Name = "_mView_ListMode_2"
        Me._mView_ListMode_2.Size = New System.Drawing.Size(139, 22)
        Me._mView_ListMode_2.Text = "list"
        '
        '_mView_ListMode_3
        '
        Me._mView_ListMode_3.Checked = True
        Me._mView_ListMode_3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_3, CType(3, Short))
        Me._mView_ListMode_3.Name = "_mView_ListMode_3"
        Me._mView_ListMode_3.Size = New System.Drawing.Size(139, 22)
        Me._mView_ListMode_3.Text = "details"
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mView, Me.mStamm})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(617, 24)
        Me.MainMenu1.TabIndex = 3
        '
        'mFile
        '
        Me.mFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile_Print, Me.mFile_x1, Me.mFile_Exit, Me.mFile_x2})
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
        'mFile_x2
        '
        Me.mFile_x2.Name = "mFile_x2"
        Me.mFile_x2.Size = New System.Drawing.Size(144, 6)
        '
        'mView
        '
        Me.mView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mView_ListMode_0, Me._mView_ListMode_1, Me._mView_ListMode_2, Me._mView_ListMode_3, Me.mView_x1, Me.mView_Refresh, Me.mView_x2})
        Me.mView.Name = "mView"
        Me.mView.Size = New System.Drawing.Size(49, 20)
        Me.mView.Text = "mView"
        '
        'mView_x1
        '
        Me.mView_x1.Name = "mView_x1"
        Me.mView_x1.Size = New System.Drawing.Size(136, 6)
        '
        'mView_Refresh
        '
        Me.mView_Refresh.Name = "mView_Refresh"
        Me.mView_Refresh.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.mView_Refresh.Size = New System.Drawing.Size(139, 22)
        Me.mView_Refresh.Text = "refresh"
        '
        'mView_x2
        '
        Me.mView_x2.Name = "mView_x2"
        Me.mView_x2.Size = New System.Drawing.Size(136, 6)
        '
        'mStamm
        '
        Me.mStamm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mStamm_Edit, Me.mStamm_x1})
        Me.mStamm.Name = "mStamm"
        Me.mStamm.Size = New System.Drawing.Size(59, 20)
        Me.mStamm.Text = "mStamm"
        Me.mStamm.Visible = False
        '
        'mStamm_Edit
        '
        Me.mStamm_Edit.Name = "mStamm_Edit"
        Me.mStamm_Edit.Size = New System.Drawing.Size(103, 22)
        Me.mStamm_Edit.Text = "edit"
        '
        'mStamm_x1
        '
        Me.mStamm_x1.Name = "mStamm_x1"
        Me.mStamm_x1.Size = New System.Drawing.Size(100, 6)
        '
        'cmsStamm
        '
        Me.cmsStamm.AllowMerge = False
        Me.cmsStamm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsStamm_Edit})
        Me.cmsStamm.Name = "cmsGrants"
        Me.cmsStamm.Size = New System.Drawing.Size(104, 26)
        '
        'cmsStamm_Edit
        '
        Me.cmsStamm_Edit.Image = CType(resources.GetObject("cmsStamm_Edit.Image"), System.Drawing.Image)
        Me.cmsStamm_Edit.Name = "cmsStamm_Edit"
        Me.cmsStamm_Edit.Size = New System.Drawing.Size(103, 22)
        Me.cmsStamm_Edit.Text = "edit"
        '
        'blacklistF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(617, 382)
        Me.Controls.Add(Me.lvBlackList)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.sb1)
        Me.Controls.Add(Me.lstM1)
        Me.Controls.Add(Me.tbToolBar)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(11, 49)
        Me.MinimizeBox = False
        Me.Name = "blacklistF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "blacklistF"
        Me.tbToolBar.ResumeLayout(False)
        Me.tbToolBar.PerformLayout()
        Me.sb1.ResumeLayout(False)
        Me.sb1.PerformLayout()
        CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.cmsStamm.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents lstM1 As cyvilor.ctrl_lst
    Public WithEvents lvBlackList As cyvilor.ctrl_lv
    Public WithEvents _tbToolBar_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _tbToolBar_Print As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Exit As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _tbToolBar_ViewLarge As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_ViewSmall As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_ViewList As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_ViewDetails As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_x2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tbToolBar As System.Windows.Forms.ToolStrip
    Public WithEvents _sb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents _sb1_Panel2 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents sb1 As System.Windows.Forms.StatusStrip
    Public WithEvents imgButtonIcons As System.Windows.Forms.ImageList
    Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents mView_ListMode As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
    Public WithEvents mFile_Print As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_Exit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mStamm_Edit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mStamm As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Friend WithEvents cmsStamm As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsStamm_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mFile_x2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mView_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mStamm_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _tbToolBar_Refresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents _tbToolBar_x3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mView_Refresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mView_x2 As System.Windows.Forms.ToolStripSeparator
End Class
