<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class historyF
#Region "Windows-Formular-Designer generierter Code "
   Public Sub New()
      MyBase.New()
      'Hinweis: Die folgende Prozedur ist für den Windows-Formular-Designer erforderlich
      'Sie kann mit dem Windows-Formular-Designer modifiziert werden.
      'Das manuelle Modifizieren mit dem Code-Editor ist NICHT möglich.
      InitializeComponent()
   End Sub
   'Das Formular überschreibt den Löschvorgang der Basisklasse, um die Komponentenliste zu bereinigen.
   <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
      If Disposing Then
         If Not components Is Nothing Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(Disposing)
   End Sub
   'Wird vom Windows-Formular-Designer benötigt.
   Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'Hinweis: Die folgende Prozedur ist für den Windows-Formular-Designer erforderlich
	'Sie kann mit dem Windows-Formular-Designer modifiziert werden.
	'Das manuelle Modifizieren mit dem Code-Editor ist NICHT möglich.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(historyF))
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.tbToolBar = New System.Windows.Forms.ToolStrip
      Me._tbToolBar_Button1 = New System.Windows.Forms.ToolStripSeparator
      Me._tbToolBar_Button2 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button3 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button4 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button5 = New System.Windows.Forms.ToolStripSeparator
      Me._tbToolBar_Button6 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button7 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button8 = New System.Windows.Forms.ToolStripSeparator
      Me._tbToolBar_Button9 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button10 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button11 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button12 = New System.Windows.Forms.ToolStripButton
      Me._tbToolBar_Button13 = New System.Windows.Forms.ToolStripSeparator
      Me._tbToolBar_Button14 = New System.Windows.Forms.ToolStripButton
      Me.lvHistory = New cyvilor.ctrl_lv
      Me.sb1 = New System.Windows.Forms.StatusStrip
      Me._sb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
      Me._sb1_Panel2 = New System.Windows.Forms.ToolStripStatusLabel
      Me.imgButtonIcons = New System.Windows.Forms.ImageList(Me.components)
      Me.imgLargeIcons = New System.Windows.Forms.ImageList(Me.components)
      Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
      Me.lblTitle = New System.Windows.Forms.Label
      Me.mView_ListMode = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
      Me._mView_ListMode_0 = New System.Windows.Forms.ToolStripMenuItem
      Me._mView_ListMode_1 = New System.Windows.Forms.ToolStripMenuItem
      Me._mView_ListMode_2 = New System.Windows.Forms.ToolStripMenuItem
      Me._mView_ListMode_3 = New System.Windows.Forms.ToolStripMenuItem
      Me.MainMenu1 = New System.Windows.Forms.MenuStrip
      Me.mFile = New System.Windows.Forms.ToolStripMenuItem
      Me.mFile_Print = New System.Windows.Forms.ToolStripMenuItem
      Me.mFile_Delete = New System.Windows.Forms.ToolStripMenuItem
      Me.mFile_x1 = New System.Windows.Forms.ToolStripSeparator
      Me.mFile_Exit = New System.Windows.Forms.ToolStripMenuItem
      Me.mFile_x2 = New System.Windows.Forms.ToolStripSeparator
      Me.mSearch = New System.Windows.Forms.ToolStripMenuItem
      Me.mSearch_Find = New System.Windows.Forms.ToolStripMenuItem
      Me.mSearch_FindNext = New System.Windows.Forms.ToolStripMenuItem
      Me.mSearch_x1 = New System.Windows.Forms.ToolStripSeparator
      Me.mSearch_Search = New System.Windows.Forms.ToolStripMenuItem
      Me.mSearch_x2 = New System.Windows.Forms.ToolStripSeparator
      Me.mView = New System.Windows.Forms.ToolStripMenuItem
      Me.mView_x1 = New System.Windows.Forms.ToolStripSeparator
      Me.mView_Refresh = New System.Windows.Forms.ToolStripMenuItem
      Me.mView_x2 = New System.Windows.Forms.ToolStripSeparator
      Me.tbToolBar.SuspendLayout()
      Me.sb1.SuspendLayout()
      CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.MainMenu1.SuspendLayout()
      Me.SuspendLayout()
      '
      'tbToolBar
      '
      Me.tbToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
      Me.tbToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._tbToolBar_Button1, Me._tbToolBar_Button2, Me._tbToolBar_Button3, Me._tbToolBar_Button4, Me._tbToolBar_Button5, Me._tbToolBar_Button6, Me._tbToolBar_Button7, Me._tbToolBar_Button8, Me._tbToolBar_Button9, Me._tbToolBar_Button10, Me._tbToolBar_Button11, Me._tbToolBar_Button12, Me._tbToolBar_Button13, Me._tbToolBar_Button14})
      Me.tbToolBar.Location = New System.Drawing.Point(0, 24)
      Me.tbToolBar.Name = "tbToolBar"
      Me.tbToolBar.Size = New System.Drawing.Size(617, 25)
      Me.tbToolBar.TabIndex = 3
      '
      '_tbToolBar_Button1
      '
      Me._tbToolBar_Button1.AutoSize = False
      Me._tbToolBar_Button1.Name = "_tbToolBar_Button1"
      Me._tbToolBar_Button1.Size = New System.Drawing.Size(6, 25)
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
      '
      '_tbToolBar_Button3
      '
      Me._tbToolBar_Button3.AutoSize = False
      Me._tbToolBar_Button3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button3.Name = "_tbToolBar_Button3"
      Me._tbToolBar_Button3.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button3.Tag = "Delete"
      Me._tbToolBar_Button3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button3.ToolTipText = "Delete"
      Me._tbToolBar_Button3.Visible = False
      '
      '_tbToolBar_Button4
      '
      Me._tbToolBar_Button4.AutoSize = False
      Me._tbToolBar_Button4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button4.Name = "_tbToolBar_Button4"
      Me._tbToolBar_Button4.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button4.Tag = "Exit"
      Me._tbToolBar_Button4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button4.ToolTipText = "Exit"
      '
      '_tbToolBar_Button5
      '
      Me._tbToolBar_Button5.AutoSize = False
      Me._tbToolBar_Button5.Name = "_tbToolBar_Button5"
      Me._tbToolBar_Button5.Size = New System.Drawing.Size(6, 25)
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
      Me._tbToolBar_Button7.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button7.Name = "_tbToolBar_Button7"
      Me._tbToolBar_Button7.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button7.Tag = "Unused"
      Me._tbToolBar_Button7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button7.ToolTipText = "Free_Button"
      Me._tbToolBar_Button7.Visible = False
      '
      '_tbToolBar_Button8
      '
      Me._tbToolBar_Button8.AutoSize = False
      Me._tbToolBar_Button8.Name = "_tbToolBar_Button8"
      Me._tbToolBar_Button8.Size = New System.Drawing.Size(6, 25)
      '
      '_tbToolBar_Button9
      '
      Me._tbToolBar_Button9.AutoSize = False
      Me._tbToolBar_Button9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button9.Name = "_tbToolBar_Button9"
      Me._tbToolBar_Button9.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button9.Tag = "ViewLarge"
      Me._tbToolBar_Button9.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button9.ToolTipText = "Large Icon View"
      Me._tbToolBar_Button9.Visible = False
      '
      '_tbToolBar_Button10
      '
      Me._tbToolBar_Button10.AutoSize = False
      Me._tbToolBar_Button10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button10.Name = "_tbToolBar_Button10"
      Me._tbToolBar_Button10.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button10.Tag = "ViewSmall"
      Me._tbToolBar_Button10.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button10.ToolTipText = "Small Icon View"
      Me._tbToolBar_Button10.Visible = False
      '
      '_tbToolBar_Button11
      '
      Me._tbToolBar_Button11.AutoSize = False
      Me._tbToolBar_Button11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button11.Name = "_tbToolBar_Button11"
      Me._tbToolBar_Button11.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button11.Tag = "ViewList"
      Me._tbToolBar_Button11.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button11.ToolTipText = "List View"
      '
      '_tbToolBar_Button12
      '
      Me._tbToolBar_Button12.AutoSize = False
      Me._tbToolBar_Button12.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button12.Name = "_tbToolBar_Button12"
      Me._tbToolBar_Button12.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button12.Tag = "ViewDetails"
      Me._tbToolBar_Button12.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button12.ToolTipText = "Details View"
      '
      '_tbToolBar_Button13
      '
      Me._tbToolBar_Button13.AutoSize = False
      Me._tbToolBar_Button13.Name = "_tbToolBar_Button13"
      Me._tbToolBar_Button13.Size = New System.Drawing.Size(6, 25)
      '
      '_tbToolBar_Button14
      '
      Me._tbToolBar_Button14.AutoSize = False
      Me._tbToolBar_Button14.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
      Me._tbToolBar_Button14.Name = "_tbToolBar_Button14"
      Me._tbToolBar_Button14.Size = New System.Drawing.Size(24, 22)
      Me._tbToolBar_Button14.Tag = "Refresh"
      Me._tbToolBar_Button14.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me._tbToolBar_Button14.ToolTipText = "Refresh"
      '
      'lvHistory
      '
      Me.lvHistory.AllowDrag = False
      Me.lvHistory.AutoFocus = False
      Me.lvHistory.BackColor = System.Drawing.Color.Ivory
      Me.lvHistory.BackColorDefault = System.Drawing.Color.Ivory
      Me.lvHistory.DisableBackColorAutoSet = False
      Me.lvHistory.DisplayFind = True
      Me.lvHistory.Dock = System.Windows.Forms.DockStyle.Fill
      Me.lvHistory.EditBackColor = System.Drawing.SystemColors.Window
      Me.lvHistory.FullRowSelect = True
      Me.lvHistory.HideSelection = False
      Me.lvHistory.Icons = Nothing
      Me.lvHistory.lKey = Nothing
      Me.lvHistory.Location = New System.Drawing.Point(0, 66)
      Me.lvHistory.Name = "lvHistory"
      Me.lvHistory.Size = New System.Drawing.Size(617, 294)
      Me.lvHistory.SmallIcons = Nothing
      Me.lvHistory.SortKey = -1
      Me.lvHistory.TabIndex = 0
      Me.lvHistory.ToolTipText = ""
      Me.lvHistory.UseCompatibleStateImageBehavior = False
      Me.lvHistory.View = System.Windows.Forms.View.Details
      Me.lvHistory.Visible = False
      '
      'sb1
      '
      Me.sb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb1_Panel1, Me._sb1_Panel2})
      Me.sb1.Location = New System.Drawing.Point(0, 360)
      Me.sb1.Name = "sb1"
      Me.sb1.Size = New System.Drawing.Size(617, 22)
      Me.sb1.TabIndex = 1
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
      'imgLargeIcons
      '
      Me.imgLargeIcons.ImageStream = CType(resources.GetObject("imgLargeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
      Me.imgLargeIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
      Me.imgLargeIcons.Images.SetKeyName(0, "EmptyGray32.ico")
      Me.imgLargeIcons.Images.SetKeyName(1, "ereignis.ico")
      Me.imgLargeIcons.Images.SetKeyName(2, "")
      Me.imgLargeIcons.Images.SetKeyName(3, "")
      Me.imgLargeIcons.Images.SetKeyName(4, "")
      Me.imgLargeIcons.Images.SetKeyName(5, "hein05.ico")
      Me.imgLargeIcons.Images.SetKeyName(6, "event32.ico")
      '
      'imgSmallIcons
      '
      Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
      Me.imgSmallIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
      Me.imgSmallIcons.Images.SetKeyName(0, "EmptyGray16.ico")
      Me.imgSmallIcons.Images.SetKeyName(1, "ereignis16.ico")
      Me.imgSmallIcons.Images.SetKeyName(2, "tuere16.ico")
      Me.imgSmallIcons.Images.SetKeyName(3, "stop2.ico")
      Me.imgSmallIcons.Images.SetKeyName(4, "ra24auto.ico")
      Me.imgSmallIcons.Images.SetKeyName(5, "hein05-16.ico")
      Me.imgSmallIcons.Images.SetKeyName(6, "event16.ico")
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
      Me.lblTitle.TabIndex = 4
      Me.lblTitle.Tag = " ListView:"
      Me.lblTitle.Text = "title"
      Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
      Me.lblTitle.UseMnemonic = False
      '
      'mView_ListMode
      '
      Me.mView_ListMode.SetIndex(Me._mView_ListMode_0, CType(0, Short))
      Me._mView_ListMode_0.Name = "_mView_ListMode_0"
      Me._mView_ListMode_0.Size = New System.Drawing.Size(128, 22)
      Me._mView_ListMode_0.Text = "large"
      Me._mView_ListMode_0.Visible = False
      '
      '_mView_ListMode_1
      '
      Me.mView_ListMode.SetIndex(Me._mView_ListMode_1, CType(1, Short))
      Me._mView_ListMode_1.Name = "_mView_ListMode_1"
      Me._mView_ListMode_1.Size = New System.Drawing.Size(128, 22)
      Me._mView_ListMode_1.Text = "small"
      Me._mView_ListMode_1.Visible = False
      '
      '_mView_ListMode_2
      '
      Me.mView_ListMode.SetIndex(Me._mView_ListMode_2, CType(2, Short))
      Me._mView_ListMode_2.Name = "_mView_ListMode_2"
      Me._mView_ListMode_2.Size = New System.Drawing.Size(128, 22)
      Me._mView_ListMode_2.Text = "list"
      '
      '_mView_ListMode_3
      '
      Me._mView_ListMode_3.Checked = True
      Me._mView_ListMode_3.CheckState = System.Windows.Forms.CheckState.Checked
      Me.mView_ListMode.SetIndex(Me._mView_ListMode_3, CType(3, Short))
      Me._mView_ListMode_3.Name = "_mView_ListMode_3"
      Me._mView_ListMode_3.Size = New System.Drawing.Size(128, 22)
      Me._mView_ListMode_3.Text = "details"
      '
      'MainMenu1
      '
      Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mSearch, Me.mView})
      Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
      Me.MainMenu1.Name = "MainMenu1"
      Me.MainMenu1.Size = New System.Drawing.Size(617, 24)
      Me.MainMenu1.TabIndex = 2
      '
      'mFile
      '
      Me.mFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile_Print, Me.mFile_Delete, Me.mFile_x1, Me.mFile_Exit, Me.mFile_x2})
      Me.mFile.Name = "mFile"
      Me.mFile.Size = New System.Drawing.Size(43, 20)
      Me.mFile.Text = "mFile"
      '
      'mFile_Print
      '
      Me.mFile_Print.Name = "mFile_Print"
      Me.mFile_Print.ShortcutKeys = System.Windows.Forms.Keys.F4
      Me.mFile_Print.Size = New System.Drawing.Size(136, 22)
      Me.mFile_Print.Text = "print"
      '
      'mFile_Delete
      '
      Me.mFile_Delete.Name = "mFile_Delete"
      Me.mFile_Delete.Size = New System.Drawing.Size(136, 22)
      Me.mFile_Delete.Text = "delete"
      Me.mFile_Delete.Visible = False
      '
      'mFile_x1
      '
      Me.mFile_x1.Name = "mFile_x1"
      Me.mFile_x1.Size = New System.Drawing.Size(133, 6)
      '
      'mFile_Exit
      '
      Me.mFile_Exit.Name = "mFile_Exit"
      Me.mFile_Exit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
      Me.mFile_Exit.Size = New System.Drawing.Size(136, 22)
      Me.mFile_Exit.Text = "exit"
      '
      'mFile_x2
      '
      Me.mFile_x2.Name = "mFile_x2"
      Me.mFile_x2.Size = New System.Drawing.Size(133, 6)
      '
      'mSearch
      '
      Me.mSearch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mSearch_Find, Me.mSearch_FindNext, Me.mSearch_x1, Me.mSearch_Search, Me.mSearch_x2})
      Me.mSearch.Name = "mSearch"
      Me.mSearch.Size = New System.Drawing.Size(60, 20)
      Me.mSearch.Text = "mSearch"
      '
      'mSearch_Find
      '
      Me.mSearch_Find.Name = "mSearch_Find"
      Me.mSearch_Find.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
      Me.mSearch_Find.Size = New System.Drawing.Size(133, 22)
      Me.mSearch_Find.Text = "find"
      '
      'mSearch_FindNext
      '
      Me.mSearch_FindNext.Name = "mSearch_FindNext"
      Me.mSearch_FindNext.ShortcutKeys = System.Windows.Forms.Keys.F3
      Me.mSearch_FindNext.Size = New System.Drawing.Size(133, 22)
      Me.mSearch_FindNext.Text = "findnext"
      '
      'mSearch_x1
      '
      Me.mSearch_x1.Name = "mSearch_x1"
      Me.mSearch_x1.Size = New System.Drawing.Size(130, 6)
      '
      'mSearch_Search
      '
      Me.mSearch_Search.Name = "mSearch_Search"
      Me.mSearch_Search.ShortcutKeys = System.Windows.Forms.Keys.F6
      Me.mSearch_Search.Size = New System.Drawing.Size(133, 22)
      Me.mSearch_Search.Text = "search"
      '
      'mSearch_x2
      '
      Me.mSearch_x2.Name = "mSearch_x2"
      Me.mSearch_x2.Size = New System.Drawing.Size(130, 6)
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
      Me.mView_x1.Size = New System.Drawing.Size(125, 6)
      '
      'mView_Refresh
      '
      Me.mView_Refresh.Name = "mView_Refresh"
      Me.mView_Refresh.ShortcutKeys = System.Windows.Forms.Keys.F5
      Me.mView_Refresh.Size = New System.Drawing.Size(128, 22)
      Me.mView_Refresh.Text = "refresh"
      '
      'mView_x2
      '
      Me.mView_x2.Name = "mView_x2"
      Me.mView_x2.Size = New System.Drawing.Size(125, 6)
      '
      'historyF
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.ClientSize = New System.Drawing.Size(617, 382)
      Me.Controls.Add(Me.lvHistory)
      Me.Controls.Add(Me.lblTitle)
      Me.Controls.Add(Me.tbToolBar)
      Me.Controls.Add(Me.sb1)
      Me.Controls.Add(Me.MainMenu1)
      Me.Cursor = System.Windows.Forms.Cursors.Default
      Me.DoubleBuffered = True
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.KeyPreview = True
      Me.Location = New System.Drawing.Point(11, 49)
      Me.MinimizeBox = False
      Me.Name = "historyF"
      Me.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
      Me.Text = "historyF"
      Me.tbToolBar.ResumeLayout(False)
      Me.tbToolBar.PerformLayout()
      Me.sb1.ResumeLayout(False)
      Me.sb1.PerformLayout()
      CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).EndInit()
      Me.MainMenu1.ResumeLayout(False)
      Me.MainMenu1.PerformLayout()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
#End Region 
	Public WithEvents _tbToolBar_Button1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _tbToolBar_Button2 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button3 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button4 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button5 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _tbToolBar_Button6 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button7 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button8 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _tbToolBar_Button9 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button10 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button11 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button12 As System.Windows.Forms.ToolStripButton
	Public WithEvents _tbToolBar_Button13 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _tbToolBar_Button14 As System.Windows.Forms.ToolStripButton
	Public WithEvents tbToolBar As System.Windows.Forms.ToolStrip
	Public WithEvents lvHistory As cyvilor.ctrl_lv
	Public WithEvents _sb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _sb1_Panel2 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents sb1 As System.Windows.Forms.StatusStrip
	Public WithEvents imgButtonIcons As System.Windows.Forms.ImageList
	Public WithEvents imgLargeIcons As System.Windows.Forms.ImageList
	Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
	Public WithEvents lblTitle As System.Windows.Forms.Label
   Public WithEvents mView_ListMode As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
   Public WithEvents mFile_Print As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mFile_Delete As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mFile_x1 As System.Windows.Forms.ToolStripSeparator
   Public WithEvents mFile_Exit As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mFile As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mSearch_Find As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mSearch_FindNext As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mSearch_x1 As System.Windows.Forms.ToolStripSeparator
   Public WithEvents mSearch_Search As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mSearch As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents _mView_ListMode_0 As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents _mView_ListMode_1 As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents _mView_ListMode_2 As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents _mView_ListMode_3 As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mView_x1 As System.Windows.Forms.ToolStripSeparator
   Public WithEvents mView_Refresh As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents mView As System.Windows.Forms.ToolStripMenuItem
   Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
   Friend WithEvents mFile_x2 As System.Windows.Forms.ToolStripSeparator
   Friend WithEvents mSearch_x2 As System.Windows.Forms.ToolStripSeparator
   Friend WithEvents mView_x2 As System.Windows.Forms.ToolStripSeparator
End Class
