Partial Class els5F
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(els5F))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.sb2 = New System.Windows.Forms.StatusStrip
		Me._sb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
		Me._sb2_Panel2 = New System.Windows.Forms.ToolStripStatusLabel
		Me._sb2_Panel3 = New System.Windows.Forms.ToolStripStatusLabel
		Me._sb2_Panel4 = New System.Windows.Forms.ToolStripStatusLabel
		Me._sb2_Panel5 = New System.Windows.Forms.ToolStripStatusLabel
		Me._sb2_Panel6 = New System.Windows.Forms.ToolStripStatusLabel
		Me._sb2_Panel7 = New System.Windows.Forms.ToolStripStatusLabel
		Me.Timer3 = New System.Windows.Forms.Timer(components)
		Me.Timer1 = New System.Windows.Forms.Timer(components)
		Me.lvX = New cyvilor.ctrl_lv
		Me.lvCol = New cyvilor.ctrl_lv
		Me.Timer2 = New System.Windows.Forms.Timer(components)
		Me.imgSmallIcons = New System.Windows.Forms.ImageList(components)
		Me.imgLargeIcons = New System.Windows.Forms.ImageList(components)
		Me.imgButtonIcons = New System.Windows.Forms.ImageList(components)
		Me.cDlg1Save = New System.Windows.Forms.SaveFileDialog
		Me.tbToolBar = New System.Windows.Forms.ToolStrip
		Me._tbToolBar_Button0 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button1 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button2 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button3 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button4 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button5 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button6 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button7 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button8 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button9 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button10 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button11 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button12 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button13 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button14 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button15 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button16 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button17 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button18 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button19 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button20 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button21 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button22 = New System.Windows.Forms.ToolStripDropDownButton
		Me._tbToolBar_Button23 = New System.Windows.Forms.ToolStripDropDownButton
		Me._tbToolBar_Button24 = New System.Windows.Forms.ToolStripSeparator
		Me._tbToolBar_Button25 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button26 = New System.Windows.Forms.ToolStripButton
		Me._tbToolBar_Button27 = New System.Windows.Forms.ToolStripSeparator
		Me.lblTitle = New System.Windows.Forms.Label
		Me.mEdit_EditMode_New = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_EditMode_Edit = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_EditMode_Cut = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_EditMode_Copy = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_EditMode_Paste = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_EditMode_Delete = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_Typen = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
		Me._mStamm_Typen_0 = New System.Windows.Forms.ToolStripMenuItem
		Me._mStamm_Typen_1 = New System.Windows.Forms.ToolStripMenuItem
		Me._mStamm_Typen_2 = New System.Windows.Forms.ToolStripMenuItem
		Me._mStamm_Typen_3 = New System.Windows.Forms.ToolStripMenuItem
		Me._mStamm_Typen_4 = New System.Windows.Forms.ToolStripMenuItem
		Me.mView_ListMode = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
		Me._mView_ListMode_0 = New System.Windows.Forms.ToolStripMenuItem
		Me._mView_ListMode_1 = New System.Windows.Forms.ToolStripMenuItem
		Me._mView_ListMode_2 = New System.Windows.Forms.ToolStripMenuItem
		Me._mView_ListMode_3 = New System.Windows.Forms.ToolStripMenuItem
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip
		Me.mFile = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mFile_PrnSelect = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Print = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Properties = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Language = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Login = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mFile_Import = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Import_DLLClient1 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Import_DLLClient2 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Import_DLLClient3 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_Import_DLLClient4 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mFile_ELS_Client1 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_ELS_Client2 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_ELS_Client3 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_ELS_Client4 = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x3 = New System.Windows.Forms.ToolStripSeparator
		Me.mFile_SelectMandant = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_InsertMandant = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x4 = New System.Windows.Forms.ToolStripSeparator
		Me.mFile_DbBackup = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x5 = New System.Windows.Forms.ToolStripSeparator
		Me.mFile_Exit = New System.Windows.Forms.ToolStripMenuItem
		Me.mFile_x6 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_Connect = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_PrintForm = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x3 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_ShowCards = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x4 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_WriteData = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_ReadEvents = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x5 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_GroupMembers = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x6 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_HheldMode = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x7 = New System.Windows.Forms.ToolStripSeparator
		Me.mEdit_PrintCSV = New System.Windows.Forms.ToolStripMenuItem
		Me.mEdit_x8 = New System.Windows.Forms.ToolStripSeparator
		Me.mView = New System.Windows.Forms.ToolStripMenuItem
		Me.mView_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mView_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mView_lv2Visible = New System.Windows.Forms.ToolStripMenuItem
		Me.mView_lv2Maximized = New System.Windows.Forms.ToolStripMenuItem
		Me.mView_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mView_Refresh = New System.Windows.Forms.ToolStripMenuItem
		Me.mView_x3 = New System.Windows.Forms.ToolStripSeparator
		Me.mConfig = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mConfig_Timezone = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Line = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Hheld = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Area = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Device = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Device_AS = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Device_X1 = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Device_X0 = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_RFNM = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_RFNM_6D = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Group = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_User = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Holiday = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_Summertime = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mConfig_MasterCard = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mConfig_Upgrade = New System.Windows.Forms.ToolStripMenuItem
		Me.mConfig_x3 = New System.Windows.Forms.ToolStripSeparator
		Me.mStamm = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mStamm_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mStamm_Search = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mStamm_KomGeh = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_KomGeh_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_Aufenthalt = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_Aufenthalt_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_TempRechte = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_TempRechte_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_x3 = New System.Windows.Forms.ToolStripSeparator
		Me.mStamm_TrsProgCheck = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_Blacklist = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_x4 = New System.Windows.Forms.ToolStripSeparator
		Me.mStamm_MastercardDelete = New System.Windows.Forms.ToolStripMenuItem
		Me.mStamm_x5 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_WriteData = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_PDAGate = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_PDAGate_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_Handheld = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_ReadEvents = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_History = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_EvtExport = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_EvtExport_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_ReadCards = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_ShowCards = New System.Windows.Forms.ToolStripMenuItem
		Me.mExcCom_ShowCards = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x3 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_KdsZuo = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x4 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_SetPort = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_SetNetCard = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x5 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_Search = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x6 = New System.Windows.Forms.ToolStripSeparator
		Me.mDomCom_Alarm = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_Alarm_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mDomCom_x7 = New System.Windows.Forms.ToolStripSeparator
		Me.mJournal = New System.Windows.Forms.ToolStripMenuItem
		Me.mJournal_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mJournal_Anzeigen = New System.Windows.Forms.ToolStripMenuItem
		Me.mJournal_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mZeitausw = New System.Windows.Forms.ToolStripMenuItem
		Me.mZeitausw_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mZeitausw_Anzeigen = New System.Windows.Forms.ToolStripMenuItem
		Me.mZeitausw_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mLine = New System.Windows.Forms.ToolStripMenuItem
		Me.mLine_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mLine_Start = New System.Windows.Forms.ToolStripMenuItem
		Me.mLine_Stop = New System.Windows.Forms.ToolStripMenuItem
		Me.mLine_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mLine_Properties = New System.Windows.Forms.ToolStripMenuItem
		Me.mLine_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.mHelp = New System.Windows.Forms.ToolStripMenuItem
		Me.mHelp_x0 = New System.Windows.Forms.ToolStripSeparator
		Me.mHelp_Contents = New System.Windows.Forms.ToolStripMenuItem
		Me.mHelp_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.mHelp_Info1 = New System.Windows.Forms.ToolStripMenuItem
		Me.mHelp_License = New System.Windows.Forms.ToolStripMenuItem
		Me.mHelp_x2 = New System.Windows.Forms.ToolStripSeparator
		Me.cbVonBis = New cyvilor.ctrl_cb()
		Me.sc2 = New System.Windows.Forms.SplitContainer
		Me.sc1 = New System.Windows.Forms.SplitContainer
		Me.tv1 = New cyvilor.ctrl_tv()
		Me.lv1 = New cyvilor.ctrl_lv
		Me.picELS = New System.Windows.Forms.PictureBox
		Me.lv2 = New cyvilor.ctrl_lv
		Me.sb2.SuspendLayout()
		Me.tbToolBar.SuspendLayout()
		CType(Me.mStamm_Typen, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.MainMenu1.SuspendLayout()
		Me.sc2.Panel1.SuspendLayout()
		Me.sc2.Panel2.SuspendLayout()
		Me.sc2.SuspendLayout()
		Me.sc1.Panel1.SuspendLayout()
		Me.sc1.Panel2.SuspendLayout()
		Me.sc1.SuspendLayout()
		CType(Me.picELS, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'sb2
		'
		Me.sb2.AllowMerge = False
		Me.sb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb2_Panel1, Me._sb2_Panel2, Me._sb2_Panel3, Me._sb2_Panel4, Me._sb2_Panel5, Me._sb2_Panel6, Me._sb2_Panel7})
		Me.sb2.Location = New System.Drawing.Point(0, 452)
		Me.sb2.Name = "sb2"
		Me.sb2.Size = New System.Drawing.Size(745, 22)
		Me.sb2.TabIndex = 5
		'
		'_sb2_Panel1
		'
		Me._sb2_Panel1.AutoSize = False
		Me._sb2_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel1.Name = "_sb2_Panel1"
		Me._sb2_Panel1.Size = New System.Drawing.Size(190, 22)
		'
		'_sb2_Panel2
		'
		Me._sb2_Panel2.AutoSize = False
		Me._sb2_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel2.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel2.Name = "_sb2_Panel2"
		Me._sb2_Panel2.Size = New System.Drawing.Size(296, 22)
		Me._sb2_Panel2.Spring = True
		'
		'_sb2_Panel3
		'
		Me._sb2_Panel3.AutoSize = False
		Me._sb2_Panel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel3.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel3.Name = "_sb2_Panel3"
		Me._sb2_Panel3.Size = New System.Drawing.Size(67, 22)
		'
		'_sb2_Panel4
		'
		Me._sb2_Panel4.AutoSize = False
		Me._sb2_Panel4.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel4.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel4.Name = "_sb2_Panel4"
		Me._sb2_Panel4.Size = New System.Drawing.Size(81, 22)
		'
		'_sb2_Panel5
		'
		Me._sb2_Panel5.AutoSize = False
		Me._sb2_Panel5.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel5.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel5.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel5.Name = "_sb2_Panel5"
		Me._sb2_Panel5.Size = New System.Drawing.Size(48, 22)
		'
		'_sb2_Panel6
		'
		Me._sb2_Panel6.AutoSize = False
		Me._sb2_Panel6.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel6.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel6.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel6.Name = "_sb2_Panel6"
		Me._sb2_Panel6.Size = New System.Drawing.Size(48, 22)
		'
		'_sb2_Panel7
		'
		Me._sb2_Panel7.AutoSize = False
		Me._sb2_Panel7.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb2_Panel7.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb2_Panel7.Margin = New System.Windows.Forms.Padding(0)
		Me._sb2_Panel7.Name = "_sb2_Panel7"
		Me._sb2_Panel7.Size = New System.Drawing.Size(48, 22)
		'
		'Timer3
		'
		Me.Timer3.Interval = 1
		'
		'Timer1
		'
		Me.Timer1.Interval = 1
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
		Me.lvX.Location = New System.Drawing.Point(544, 312)
		Me.lvX.MultiSelect = False
		Me.lvX.Name = "lvX"
		Me.lvX.Size = New System.Drawing.Size(83, 72)
		Me.lvX.SmallIcons = Nothing
		Me.lvX.SortKey = -1
		Me.lvX.TabIndex = 4
		Me.lvX.TabStop = False
		Me.lvX.ToolTipText = ""
		Me.lvX.UseCompatibleStateImageBehavior = False
		Me.lvX.View = System.Windows.Forms.View.Details
		Me.lvX.Visible = False
		'
		'lvCol
		'
		Me.lvCol.AllowControlA = True
		Me.lvCol.AllowDetectSubItem = True
		Me.lvCol.AllowDrag = False
		Me.lvCol.AutoFocus = False
		Me.lvCol.BackColor = System.Drawing.Color.Ivory
		Me.lvCol.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvCol.DisableBackColorAutoSet = False
		Me.lvCol.DisplayFind = True
		Me.lvCol.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvCol.FullRowSelect = True
		Me.lvCol.HideSelection = False
		Me.lvCol.Icons = Nothing
		Me.lvCol.lKey = Nothing
		Me.lvCol.Location = New System.Drawing.Point(544, 224)
		Me.lvCol.MultiSelect = False
		Me.lvCol.Name = "lvCol"
		Me.lvCol.Size = New System.Drawing.Size(83, 76)
		Me.lvCol.SmallIcons = Nothing
		Me.lvCol.SortKey = -1
		Me.lvCol.TabIndex = 3
		Me.lvCol.TabStop = False
		Me.lvCol.ToolTipText = ""
		Me.lvCol.UseCompatibleStateImageBehavior = False
		Me.lvCol.View = System.Windows.Forms.View.Details
		Me.lvCol.Visible = False
		'
		'Timer2
		'
		Me.Timer2.Interval = 1
		'
		'imgSmallIcons
		'
		Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgSmallIcons.TransparentColor = System.Drawing.Color.Transparent
		Me.imgSmallIcons.Images.SetKeyName(0, "")
		Me.imgSmallIcons.Images.SetKeyName(1, "")
		Me.imgSmallIcons.Images.SetKeyName(2, "")
		Me.imgSmallIcons.Images.SetKeyName(3, "")
		Me.imgSmallIcons.Images.SetKeyName(4, "")
		Me.imgSmallIcons.Images.SetKeyName(5, "")
		Me.imgSmallIcons.Images.SetKeyName(6, "")
		Me.imgSmallIcons.Images.SetKeyName(7, "")
		Me.imgSmallIcons.Images.SetKeyName(8, "new0-16.ico")
		Me.imgSmallIcons.Images.SetKeyName(9, "")
		Me.imgSmallIcons.Images.SetKeyName(10, "")
		Me.imgSmallIcons.Images.SetKeyName(11, "")
		Me.imgSmallIcons.Images.SetKeyName(12, "")
		Me.imgSmallIcons.Images.SetKeyName(13, "")
		Me.imgSmallIcons.Images.SetKeyName(14, "")
		Me.imgSmallIcons.Images.SetKeyName(15, "")
		Me.imgSmallIcons.Images.SetKeyName(16, "")
		Me.imgSmallIcons.Images.SetKeyName(17, "modem5-16.ico ")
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
		Me.imgSmallIcons.Images.SetKeyName(30, "")
		Me.imgSmallIcons.Images.SetKeyName(31, "")
		Me.imgSmallIcons.Images.SetKeyName(32, "")
		Me.imgSmallIcons.Images.SetKeyName(33, "")
		Me.imgSmallIcons.Images.SetKeyName(34, "")
		Me.imgSmallIcons.Images.SetKeyName(35, "")
		Me.imgSmallIcons.Images.SetKeyName(36, "modem5-16-ze0.ico")
		Me.imgSmallIcons.Images.SetKeyName(37, "")
		Me.imgSmallIcons.Images.SetKeyName(38, "")
		Me.imgSmallIcons.Images.SetKeyName(39, "")
		Me.imgSmallIcons.Images.SetKeyName(40, "")
		Me.imgSmallIcons.Images.SetKeyName(41, "")
		Me.imgSmallIcons.Images.SetKeyName(42, "")
		Me.imgSmallIcons.Images.SetKeyName(43, "")
		Me.imgSmallIcons.Images.SetKeyName(44, "")
		Me.imgSmallIcons.Images.SetKeyName(45, "")
		Me.imgSmallIcons.Images.SetKeyName(46, "")
		Me.imgSmallIcons.Images.SetKeyName(47, "")
		Me.imgSmallIcons.Images.SetKeyName(48, "")
		Me.imgSmallIcons.Images.SetKeyName(49, "")
		Me.imgSmallIcons.Images.SetKeyName(50, "")
		Me.imgSmallIcons.Images.SetKeyName(51, "")
		Me.imgSmallIcons.Images.SetKeyName(52, "")
		Me.imgSmallIcons.Images.SetKeyName(53, "")
		Me.imgSmallIcons.Images.SetKeyName(54, "")
		Me.imgSmallIcons.Images.SetKeyName(55, "")
		Me.imgSmallIcons.Images.SetKeyName(56, "")
		Me.imgSmallIcons.Images.SetKeyName(57, "")
		Me.imgSmallIcons.Images.SetKeyName(58, "")
		Me.imgSmallIcons.Images.SetKeyName(59, "")
		Me.imgSmallIcons.Images.SetKeyName(60, "")
		Me.imgSmallIcons.Images.SetKeyName(61, "")
		Me.imgSmallIcons.Images.SetKeyName(62, "")
		Me.imgSmallIcons.Images.SetKeyName(63, "")
		Me.imgSmallIcons.Images.SetKeyName(64, "")
		Me.imgSmallIcons.Images.SetKeyName(65, "")
		Me.imgSmallIcons.Images.SetKeyName(66, "area-itlg-16-ze0.ico")
		Me.imgSmallIcons.Images.SetKeyName(67, "pelsazo16.ico")
		Me.imgSmallIcons.Images.SetKeyName(68, "pelsazo16-ze0.ico")
		Me.imgSmallIcons.Images.SetKeyName(69, "pro-bsl-16.ico")
		Me.imgSmallIcons.Images.SetKeyName(70, "pro-bsl-16-ze0.ico")
		Me.imgSmallIcons.Images.SetKeyName(71, "chamelion2.ico")
		Me.imgSmallIcons.Images.SetKeyName(72, "knauf_16x16_blau.ico")
		Me.imgSmallIcons.Images.SetKeyName(73, "knauf_16x16_blau-ze0.ico")
		Me.imgSmallIcons.Images.SetKeyName(74, "acm-16-RFNM.ico")
		Me.imgSmallIcons.Images.SetKeyName(75, "ICON_GUARD_28.png")
		Me.imgSmallIcons.Images.SetKeyName(76, "ICON_GUARD_28_ZE0.png")
		'
		'imgLargeIcons
		'
		Me.imgLargeIcons.ImageStream = CType(resources.GetObject("imgLargeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgLargeIcons.TransparentColor = System.Drawing.Color.Transparent
		Me.imgLargeIcons.Images.SetKeyName(0, "")
		Me.imgLargeIcons.Images.SetKeyName(1, "")
		Me.imgLargeIcons.Images.SetKeyName(2, "")
		Me.imgLargeIcons.Images.SetKeyName(3, "")
		Me.imgLargeIcons.Images.SetKeyName(4, "")
		Me.imgLargeIcons.Images.SetKeyName(5, "")
		Me.imgLargeIcons.Images.SetKeyName(6, "")
		Me.imgLargeIcons.Images.SetKeyName(7, "")
		Me.imgLargeIcons.Images.SetKeyName(8, "")
		Me.imgLargeIcons.Images.SetKeyName(9, "")
		Me.imgLargeIcons.Images.SetKeyName(10, "")
		Me.imgLargeIcons.Images.SetKeyName(11, "")
		Me.imgLargeIcons.Images.SetKeyName(12, "")
		Me.imgLargeIcons.Images.SetKeyName(13, "")
		Me.imgLargeIcons.Images.SetKeyName(14, "")
		Me.imgLargeIcons.Images.SetKeyName(15, "")
		Me.imgLargeIcons.Images.SetKeyName(16, "")
		Me.imgLargeIcons.Images.SetKeyName(17, "")
		Me.imgLargeIcons.Images.SetKeyName(18, "")
		Me.imgLargeIcons.Images.SetKeyName(19, "")
		Me.imgLargeIcons.Images.SetKeyName(20, "")
		Me.imgLargeIcons.Images.SetKeyName(21, "")
		Me.imgLargeIcons.Images.SetKeyName(22, "")
		Me.imgLargeIcons.Images.SetKeyName(23, "")
		Me.imgLargeIcons.Images.SetKeyName(24, "")
		Me.imgLargeIcons.Images.SetKeyName(25, "")
		Me.imgLargeIcons.Images.SetKeyName(26, "")
		Me.imgLargeIcons.Images.SetKeyName(27, "")
		Me.imgLargeIcons.Images.SetKeyName(28, "users-32.ico")
		Me.imgLargeIcons.Images.SetKeyName(29, "")
		Me.imgLargeIcons.Images.SetKeyName(30, "")
		Me.imgLargeIcons.Images.SetKeyName(31, "")
		Me.imgLargeIcons.Images.SetKeyName(32, "")
		Me.imgLargeIcons.Images.SetKeyName(33, "")
		Me.imgLargeIcons.Images.SetKeyName(34, "")
		Me.imgLargeIcons.Images.SetKeyName(35, "")
		Me.imgLargeIcons.Images.SetKeyName(36, "")
		Me.imgLargeIcons.Images.SetKeyName(37, "")
		Me.imgLargeIcons.Images.SetKeyName(38, "")
		Me.imgLargeIcons.Images.SetKeyName(39, "")
		Me.imgLargeIcons.Images.SetKeyName(40, "")
		Me.imgLargeIcons.Images.SetKeyName(41, "")
		Me.imgLargeIcons.Images.SetKeyName(42, "")
		Me.imgLargeIcons.Images.SetKeyName(43, "")
		Me.imgLargeIcons.Images.SetKeyName(44, "")
		Me.imgLargeIcons.Images.SetKeyName(45, "")
		Me.imgLargeIcons.Images.SetKeyName(46, "")
		Me.imgLargeIcons.Images.SetKeyName(47, "")
		Me.imgLargeIcons.Images.SetKeyName(48, "")
		Me.imgLargeIcons.Images.SetKeyName(49, "")
		Me.imgLargeIcons.Images.SetKeyName(50, "")
		Me.imgLargeIcons.Images.SetKeyName(51, "")
		Me.imgLargeIcons.Images.SetKeyName(52, "")
		Me.imgLargeIcons.Images.SetKeyName(53, "")
		Me.imgLargeIcons.Images.SetKeyName(54, "")
		Me.imgLargeIcons.Images.SetKeyName(55, "")
		Me.imgLargeIcons.Images.SetKeyName(56, "")
		Me.imgLargeIcons.Images.SetKeyName(57, "")
		Me.imgLargeIcons.Images.SetKeyName(58, "")
		Me.imgLargeIcons.Images.SetKeyName(59, "")
		Me.imgLargeIcons.Images.SetKeyName(60, "")
		Me.imgLargeIcons.Images.SetKeyName(61, "")
		Me.imgLargeIcons.Images.SetKeyName(62, "")
		Me.imgLargeIcons.Images.SetKeyName(63, "")
		Me.imgLargeIcons.Images.SetKeyName(64, "")
		Me.imgLargeIcons.Images.SetKeyName(65, "area-itlg-32.ico")
		Me.imgLargeIcons.Images.SetKeyName(66, "area-itlg-32-ze0.ico")
		Me.imgLargeIcons.Images.SetKeyName(67, "pelsazo32.ico")
		Me.imgLargeIcons.Images.SetKeyName(68, "pelsazo32-ze0.ico")
		Me.imgLargeIcons.Images.SetKeyName(69, "pro-bsl-32.ico")
		Me.imgLargeIcons.Images.SetKeyName(70, "pro-bsl-32-ze0.ico")
		Me.imgLargeIcons.Images.SetKeyName(71, "chamelion2.ico")
		Me.imgLargeIcons.Images.SetKeyName(72, "knauf_32x32_blau.ico")
		Me.imgLargeIcons.Images.SetKeyName(73, "knauf_32x32_blau-ze0.ico")
		Me.imgLargeIcons.Images.SetKeyName(74, "acm-32-RFNM.ico")
		Me.imgLargeIcons.Images.SetKeyName(75, "ICON_GUARD_28.png")
		'
		'imgButtonIcons
		'
		Me.imgButtonIcons.ImageStream = CType(resources.GetObject("imgButtonIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgButtonIcons.TransparentColor = System.Drawing.Color.Transparent
		Me.imgButtonIcons.Images.SetKeyName(0, "grau16.ico")
		Me.imgButtonIcons.Images.SetKeyName(1, "")
		Me.imgButtonIcons.Images.SetKeyName(2, "")
		Me.imgButtonIcons.Images.SetKeyName(3, "")
		Me.imgButtonIcons.Images.SetKeyName(4, "")
		Me.imgButtonIcons.Images.SetKeyName(5, "")
		Me.imgButtonIcons.Images.SetKeyName(6, "new16.ico")
		Me.imgButtonIcons.Images.SetKeyName(7, "")
		Me.imgButtonIcons.Images.SetKeyName(8, "")
		Me.imgButtonIcons.Images.SetKeyName(9, "")
		Me.imgButtonIcons.Images.SetKeyName(10, "del16.ico")
		Me.imgButtonIcons.Images.SetKeyName(11, "")
		Me.imgButtonIcons.Images.SetKeyName(12, "")
		Me.imgButtonIcons.Images.SetKeyName(13, "")
		Me.imgButtonIcons.Images.SetKeyName(14, "")
		Me.imgButtonIcons.Images.SetKeyName(15, "")
		Me.imgButtonIcons.Images.SetKeyName(16, "refresh16.ico")
		Me.imgButtonIcons.Images.SetKeyName(17, "")
		Me.imgButtonIcons.Images.SetKeyName(18, "")
		Me.imgButtonIcons.Images.SetKeyName(19, "")
		Me.imgButtonIcons.Images.SetKeyName(20, "")
		Me.imgButtonIcons.Images.SetKeyName(21, "")
		Me.imgButtonIcons.Images.SetKeyName(22, "")
		Me.imgButtonIcons.Images.SetKeyName(23, "knauf_16x16_3D_gruen.ico")
		Me.imgButtonIcons.Images.SetKeyName(24, "acm-16.ico")
		'
		'tbToolBar
		'
		Me.tbToolBar.AllowMerge = False
		Me.tbToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tbToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._tbToolBar_Button0, Me._tbToolBar_Button1, Me._tbToolBar_Button2, Me._tbToolBar_Button3, Me._tbToolBar_Button4, Me._tbToolBar_Button5, Me._tbToolBar_Button6, Me._tbToolBar_Button7, Me._tbToolBar_Button8, Me._tbToolBar_Button9, Me._tbToolBar_Button10, Me._tbToolBar_Button11, Me._tbToolBar_Button12, Me._tbToolBar_Button13, Me._tbToolBar_Button14, Me._tbToolBar_Button15, Me._tbToolBar_Button16, Me._tbToolBar_Button17, Me._tbToolBar_Button18, Me._tbToolBar_Button19, Me._tbToolBar_Button20, Me._tbToolBar_Button21, Me._tbToolBar_Button22, Me._tbToolBar_Button23, Me._tbToolBar_Button24, Me._tbToolBar_Button25, Me._tbToolBar_Button26, Me._tbToolBar_Button27})
		Me.tbToolBar.Location = New System.Drawing.Point(0, 24)
		Me.tbToolBar.Name = "tbToolBar"
		Me.tbToolBar.Size = New System.Drawing.Size(745, 25)
		Me.tbToolBar.TabIndex = 7
		'
		'_tbToolBar_Button0
		'
		Me._tbToolBar_Button0.AutoSize = False
		Me._tbToolBar_Button0.Name = "_tbToolBar_Button0"
		Me._tbToolBar_Button0.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button1
		'
		Me._tbToolBar_Button1.AutoSize = False
		Me._tbToolBar_Button1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button1.Name = "_tbToolBar_Button1"
		Me._tbToolBar_Button1.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button1.Visible = False
		'
		'_tbToolBar_Button2
		'
		Me._tbToolBar_Button2.AutoSize = False
		Me._tbToolBar_Button2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button2.Name = "_tbToolBar_Button2"
		Me._tbToolBar_Button2.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button2.Visible = False
		'
		'_tbToolBar_Button3
		'
		Me._tbToolBar_Button3.AutoSize = False
		Me._tbToolBar_Button3.Name = "_tbToolBar_Button3"
		Me._tbToolBar_Button3.Size = New System.Drawing.Size(6, 25)
		Me._tbToolBar_Button3.Visible = False
		'
		'_tbToolBar_Button4
		'
		Me._tbToolBar_Button4.AutoSize = False
		Me._tbToolBar_Button4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button4.Name = "_tbToolBar_Button4"
		Me._tbToolBar_Button4.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button4.Tag = "Print"
		Me._tbToolBar_Button4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button4.ToolTipText = "Print"
		'
		'_tbToolBar_Button5
		'
		Me._tbToolBar_Button5.AutoSize = False
		Me._tbToolBar_Button5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button5.Name = "_tbToolBar_Button5"
		Me._tbToolBar_Button5.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button5.Tag = "Properties"
		Me._tbToolBar_Button5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button5.ToolTipText = "Properties"
		Me._tbToolBar_Button5.Visible = False
		'
		'_tbToolBar_Button6
		'
		Me._tbToolBar_Button6.AutoSize = False
		Me._tbToolBar_Button6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button6.Name = "_tbToolBar_Button6"
		Me._tbToolBar_Button6.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button6.Tag = "Login"
		Me._tbToolBar_Button6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button6.ToolTipText = "Login"
		'
		'_tbToolBar_Button7
		'
		Me._tbToolBar_Button7.AutoSize = False
		Me._tbToolBar_Button7.Name = "_tbToolBar_Button7"
		Me._tbToolBar_Button7.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button8
		'
		Me._tbToolBar_Button8.AutoSize = False
		Me._tbToolBar_Button8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button8.Name = "_tbToolBar_Button8"
		Me._tbToolBar_Button8.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button8.Tag = "New"
		Me._tbToolBar_Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button8.ToolTipText = "New"
		'
		'_tbToolBar_Button9
		'
		Me._tbToolBar_Button9.AutoSize = False
		Me._tbToolBar_Button9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button9.Name = "_tbToolBar_Button9"
		Me._tbToolBar_Button9.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button9.Tag = "Edit"
		Me._tbToolBar_Button9.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button9.ToolTipText = "Edit"
		'
		'_tbToolBar_Button10
		'
		Me._tbToolBar_Button10.AutoSize = False
		Me._tbToolBar_Button10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button10.Name = "_tbToolBar_Button10"
		Me._tbToolBar_Button10.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button10.Tag = "Cut"
		Me._tbToolBar_Button10.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button10.ToolTipText = "Cut"
		Me._tbToolBar_Button10.Visible = False
		'
		'_tbToolBar_Button11
		'
		Me._tbToolBar_Button11.AutoSize = False
		Me._tbToolBar_Button11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button11.Name = "_tbToolBar_Button11"
		Me._tbToolBar_Button11.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button11.Tag = "Copy"
		Me._tbToolBar_Button11.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button11.ToolTipText = "Copy"
		Me._tbToolBar_Button11.Visible = False
		'
		'_tbToolBar_Button12
		'
		Me._tbToolBar_Button12.AutoSize = False
		Me._tbToolBar_Button12.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button12.Name = "_tbToolBar_Button12"
		Me._tbToolBar_Button12.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button12.Tag = "Paste"
		Me._tbToolBar_Button12.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button12.ToolTipText = "Paste"
		Me._tbToolBar_Button12.Visible = False
		'
		'_tbToolBar_Button13
		'
		Me._tbToolBar_Button13.AutoSize = False
		Me._tbToolBar_Button13.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button13.Name = "_tbToolBar_Button13"
		Me._tbToolBar_Button13.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button13.Tag = "Delete"
		Me._tbToolBar_Button13.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button13.ToolTipText = "Delete"
		'
		'_tbToolBar_Button14
		'
		Me._tbToolBar_Button14.AutoSize = False
		Me._tbToolBar_Button14.Name = "_tbToolBar_Button14"
		Me._tbToolBar_Button14.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button15
		'
		Me._tbToolBar_Button15.AutoSize = False
		Me._tbToolBar_Button15.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button15.Name = "_tbToolBar_Button15"
		Me._tbToolBar_Button15.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button15.Tag = "ViewLarge"
		Me._tbToolBar_Button15.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button15.ToolTipText = "Large Icon View"
		'
		'_tbToolBar_Button16
		'
		Me._tbToolBar_Button16.AutoSize = False
		Me._tbToolBar_Button16.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button16.Name = "_tbToolBar_Button16"
		Me._tbToolBar_Button16.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button16.Tag = "ViewSmall"
		Me._tbToolBar_Button16.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button16.ToolTipText = "Small Icon View"
		Me._tbToolBar_Button16.Visible = False
		'
		'_tbToolBar_Button17
		'
		Me._tbToolBar_Button17.AutoSize = False
		Me._tbToolBar_Button17.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button17.Name = "_tbToolBar_Button17"
		Me._tbToolBar_Button17.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button17.Tag = "ViewList"
		Me._tbToolBar_Button17.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button17.ToolTipText = "List View"
		'
		'_tbToolBar_Button18
		'
		Me._tbToolBar_Button18.AutoSize = False
		Me._tbToolBar_Button18.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button18.Name = "_tbToolBar_Button18"
		Me._tbToolBar_Button18.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button18.Tag = "ViewDetails"
		Me._tbToolBar_Button18.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button18.ToolTipText = "Details View"
		'
		'_tbToolBar_Button19
		'
		Me._tbToolBar_Button19.AutoSize = False
		Me._tbToolBar_Button19.Name = "_tbToolBar_Button19"
		Me._tbToolBar_Button19.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button20
		'
		Me._tbToolBar_Button20.AutoSize = False
		Me._tbToolBar_Button20.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button20.Name = "_tbToolBar_Button20"
		Me._tbToolBar_Button20.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button20.Tag = "Refresh"
		Me._tbToolBar_Button20.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button20.ToolTipText = "Refresh"
		'
		'_tbToolBar_Button21
		'
		Me._tbToolBar_Button21.AutoSize = False
		Me._tbToolBar_Button21.Name = "_tbToolBar_Button21"
		Me._tbToolBar_Button21.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button22
		'
		Me._tbToolBar_Button22.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me._tbToolBar_Button22.Image = CType(resources.GetObject("_tbToolBar_Button22.Image"), System.Drawing.Image)
		Me._tbToolBar_Button22.ImageTransparentColor = System.Drawing.Color.Magenta
		Me._tbToolBar_Button22.Name = "_tbToolBar_Button22"
		Me._tbToolBar_Button22.Size = New System.Drawing.Size(29, 22)
		Me._tbToolBar_Button22.Tag = "ReadTrsp"
		Me._tbToolBar_Button22.ToolTipText = "ReadTrsp"
		'
		'_tbToolBar_Button23
		'
		Me._tbToolBar_Button23.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me._tbToolBar_Button23.Image = CType(resources.GetObject("_tbToolBar_Button23.Image"), System.Drawing.Image)
		Me._tbToolBar_Button23.ImageTransparentColor = System.Drawing.Color.Magenta
		Me._tbToolBar_Button23.Name = "_tbToolBar_Button23"
		Me._tbToolBar_Button23.Size = New System.Drawing.Size(29, 22)
		Me._tbToolBar_Button23.Tag = "WriteTrsp"
		Me._tbToolBar_Button23.ToolTipText = "WriteTrsp"
		'
		'_tbToolBar_Button24
		'
		Me._tbToolBar_Button24.AutoSize = False
		Me._tbToolBar_Button24.Name = "_tbToolBar_Button24"
		Me._tbToolBar_Button24.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button25
		'
		Me._tbToolBar_Button25.AutoSize = False
		Me._tbToolBar_Button25.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button25.Name = "_tbToolBar_Button25"
		Me._tbToolBar_Button25.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button25.Tag = "SearchName"
		Me._tbToolBar_Button25.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'_tbToolBar_Button26
		'
		Me._tbToolBar_Button26.AutoSize = False
		Me._tbToolBar_Button26.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button26.Name = "_tbToolBar_Button26"
		Me._tbToolBar_Button26.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button26.Tag = "SearchDevice"
		Me._tbToolBar_Button26.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'_tbToolBar_Button27
		'
		Me._tbToolBar_Button27.AutoSize = False
		Me._tbToolBar_Button27.Name = "_tbToolBar_Button27"
		Me._tbToolBar_Button27.Size = New System.Drawing.Size(6, 25)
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
		Me.lblTitle.Size = New System.Drawing.Size(745, 18)
		Me.lblTitle.TabIndex = 9
		Me.lblTitle.Tag = " ListView:"
		Me.lblTitle.Text = " ListView"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblTitle.UseMnemonic = False
		'
		'mEdit_EditMode_New
		'
		Me.mEdit_EditMode_New.Image = CType(resources.GetObject("mEdit_EditMode_New.Image"), System.Drawing.Image)
		Me.mEdit_EditMode_New.Name = "mEdit_EditMode_New"
		Me.mEdit_EditMode_New.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_EditMode_New.Tag = "1"
		Me.mEdit_EditMode_New.Text = "New"
		'
		'mEdit_EditMode_Edit
		'
		Me.mEdit_EditMode_Edit.Image = CType(resources.GetObject("mEdit_EditMode_Edit.Image"), System.Drawing.Image)
		Me.mEdit_EditMode_Edit.Name = "mEdit_EditMode_Edit"
		Me.mEdit_EditMode_Edit.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_EditMode_Edit.Tag = "1"
		Me.mEdit_EditMode_Edit.Text = "Edit"
		'
		'mEdit_EditMode_Cut
		'
		Me.mEdit_EditMode_Cut.Name = "mEdit_EditMode_Cut"
		Me.mEdit_EditMode_Cut.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_EditMode_Cut.Tag = "0"
		Me.mEdit_EditMode_Cut.Text = "Cut"
		Me.mEdit_EditMode_Cut.Visible = False
		'
		'mEdit_EditMode_Copy
		'
		Me.mEdit_EditMode_Copy.Name = "mEdit_EditMode_Copy"
		Me.mEdit_EditMode_Copy.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_EditMode_Copy.Tag = "0"
		Me.mEdit_EditMode_Copy.Text = "Copy"
		Me.mEdit_EditMode_Copy.Visible = False
		'
		'mEdit_EditMode_Paste
		'
		Me.mEdit_EditMode_Paste.Name = "mEdit_EditMode_Paste"
		Me.mEdit_EditMode_Paste.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_EditMode_Paste.Tag = "0"
		Me.mEdit_EditMode_Paste.Text = "Paste"
		Me.mEdit_EditMode_Paste.Visible = False
		'
		'mEdit_EditMode_Delete
		'
		Me.mEdit_EditMode_Delete.Image = CType(resources.GetObject("mEdit_EditMode_Delete.Image"), System.Drawing.Image)
		Me.mEdit_EditMode_Delete.Name = "mEdit_EditMode_Delete"
		Me.mEdit_EditMode_Delete.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_EditMode_Delete.Tag = "1"
		Me.mEdit_EditMode_Delete.Text = "Delete"
		'
		'mStamm_Typen
		'
		'
		'_mStamm_Typen_0
		'
		Me.mStamm_Typen.SetIndex(Me._mStamm_Typen_0, CType(0, Short))
		Me._mStamm_Typen_0.Name = "_mStamm_Typen_0"
		Me._mStamm_Typen_0.Size = New System.Drawing.Size(166, 22)
		Me._mStamm_Typen_0.Tag = "1"
		Me._mStamm_Typen_0.Text = "typ_0"
		'
		'_mStamm_Typen_1
		'
		Me.mStamm_Typen.SetIndex(Me._mStamm_Typen_1, CType(1, Short))
		Me._mStamm_Typen_1.Name = "_mStamm_Typen_1"
		Me._mStamm_Typen_1.Size = New System.Drawing.Size(166, 22)
		Me._mStamm_Typen_1.Tag = "0"
		Me._mStamm_Typen_1.Text = "typ_1"
		Me._mStamm_Typen_1.Visible = False
		'
		'_mStamm_Typen_2
		'
		Me.mStamm_Typen.SetIndex(Me._mStamm_Typen_2, CType(2, Short))
		Me._mStamm_Typen_2.Name = "_mStamm_Typen_2"
		Me._mStamm_Typen_2.Size = New System.Drawing.Size(166, 22)
		Me._mStamm_Typen_2.Tag = "0"
		Me._mStamm_Typen_2.Text = "typ_2"
		Me._mStamm_Typen_2.Visible = False
		'
		'_mStamm_Typen_3
		'
		Me.mStamm_Typen.SetIndex(Me._mStamm_Typen_3, CType(3, Short))
		Me._mStamm_Typen_3.Name = "_mStamm_Typen_3"
		Me._mStamm_Typen_3.Size = New System.Drawing.Size(166, 22)
		Me._mStamm_Typen_3.Tag = "0"
		Me._mStamm_Typen_3.Text = "typ_3"
		Me._mStamm_Typen_3.Visible = False
		'
		'_mStamm_Typen_4
		'
		Me.mStamm_Typen.SetIndex(Me._mStamm_Typen_4, CType(4, Short))
		Me._mStamm_Typen_4.Name = "_mStamm_Typen_4"
		Me._mStamm_Typen_4.Size = New System.Drawing.Size(166, 22)
		Me._mStamm_Typen_4.Tag = "0"
		Me._mStamm_Typen_4.Text = "typ_4"
		Me._mStamm_Typen_4.Visible = False
		'
		'mView_ListMode
		'
		'
		'_mView_ListMode_0
		'
		Me._mView_ListMode_0.Image = CType(resources.GetObject("_mView_ListMode_0.Image"), System.Drawing.Image)
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_0, CType(0, Short))
		Me._mView_ListMode_0.Name = "_mView_ListMode_0"
		Me._mView_ListMode_0.Size = New System.Drawing.Size(165, 22)
		Me._mView_ListMode_0.Text = "large"
		'
		'_mView_ListMode_1
		'
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_1, CType(1, Short))
		Me._mView_ListMode_1.Name = "_mView_ListMode_1"
		Me._mView_ListMode_1.Size = New System.Drawing.Size(165, 22)
		Me._mView_ListMode_1.Text = "small"
		Me._mView_ListMode_1.Visible = False
		'
		'_mView_ListMode_2
		'
		Me._mView_ListMode_2.Image = CType(resources.GetObject("_mView_ListMode_2.Image"), System.Drawing.Image)
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_2, CType(2, Short))
		Me._mView_ListMode_2.Name = "_mView_ListMode_2"
		Me._mView_ListMode_2.Size = New System.Drawing.Size(165, 22)
		Me._mView_ListMode_2.Text = "list"
		'
		'_mView_ListMode_3
		'
		Me._mView_ListMode_3.Image = CType(resources.GetObject("_mView_ListMode_3.Image"), System.Drawing.Image)
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_3, CType(3, Short))
		Me._mView_ListMode_3.Name = "_mView_ListMode_3"
		Me._mView_ListMode_3.Size = New System.Drawing.Size(165, 22)
		Me._mView_ListMode_3.Text = "details"
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mEdit, Me.mView, Me.mConfig, Me.mStamm, Me.mDomCom, Me.mJournal, Me.mZeitausw, Me.mLine, Me.mHelp})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(745, 24)
		Me.MainMenu1.TabIndex = 6
		'
		'mFile
		'
		Me.mFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile_x0, Me.mFile_PrnSelect, Me.mFile_Print, Me.mFile_Properties, Me.mFile_Language, Me.mFile_Login, Me.mFile_x1, Me.mFile_Import, Me.mFile_x2, Me.mFile_ELS_Client1, Me.mFile_ELS_Client2, Me.mFile_ELS_Client3, Me.mFile_ELS_Client4, Me.mFile_x3, Me.mFile_SelectMandant, Me.mFile_InsertMandant, Me.mFile_x4, Me.mFile_DbBackup, Me.mFile_x5, Me.mFile_Exit, Me.mFile_x6})
		Me.mFile.Name = "mFile"
		Me.mFile.Size = New System.Drawing.Size(37, 20)
		Me.mFile.Text = "File"
		'
		'mFile_x0
		'
		Me.mFile_x0.Name = "mFile_x0"
		Me.mFile_x0.Size = New System.Drawing.Size(169, 6)
		'
		'mFile_PrnSelect
		'
		Me.mFile_PrnSelect.Name = "mFile_PrnSelect"
		Me.mFile_PrnSelect.Size = New System.Drawing.Size(172, 22)
		Me.mFile_PrnSelect.Text = "PrinterSelect"
		'
		'mFile_Print
		'
		Me.mFile_Print.Image = CType(resources.GetObject("mFile_Print.Image"), System.Drawing.Image)
		Me.mFile_Print.Name = "mFile_Print"
		Me.mFile_Print.ShortcutKeys = System.Windows.Forms.Keys.F4
		Me.mFile_Print.Size = New System.Drawing.Size(172, 22)
		Me.mFile_Print.Text = "Print"
		'
		'mFile_Properties
		'
		Me.mFile_Properties.Image = CType(resources.GetObject("mFile_Properties.Image"), System.Drawing.Image)
		Me.mFile_Properties.Name = "mFile_Properties"
		Me.mFile_Properties.Size = New System.Drawing.Size(172, 22)
		Me.mFile_Properties.Text = "Properties"
		'
		'mFile_Language
		'
		Me.mFile_Language.Name = "mFile_Language"
		Me.mFile_Language.Size = New System.Drawing.Size(172, 22)
		Me.mFile_Language.Text = "Language"
		'
		'mFile_Login
		'
		Me.mFile_Login.Image = CType(resources.GetObject("mFile_Login.Image"), System.Drawing.Image)
		Me.mFile_Login.Name = "mFile_Login"
		Me.mFile_Login.ShortcutKeys = System.Windows.Forms.Keys.F11
		Me.mFile_Login.Size = New System.Drawing.Size(172, 22)
		Me.mFile_Login.Text = "Login"
		'
		'mFile_x1
		'
		Me.mFile_x1.Name = "mFile_x1"
		Me.mFile_x1.Size = New System.Drawing.Size(169, 6)
		'
		'mFile_Import
		'
		Me.mFile_Import.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile_Import_DLLClient1, Me.mFile_Import_DLLClient2, Me.mFile_Import_DLLClient3, Me.mFile_Import_DLLClient4})
		Me.mFile_Import.Image = CType(resources.GetObject("mFile_Import.Image"), System.Drawing.Image)
		Me.mFile_Import.Name = "mFile_Import"
		Me.mFile_Import.Size = New System.Drawing.Size(172, 22)
		Me.mFile_Import.Text = "Import"
		'
		'mFile_Import_DLLClient1
		'
		Me.mFile_Import_DLLClient1.Image = CType(resources.GetObject("mFile_Import_DLLClient1.Image"), System.Drawing.Image)
		Me.mFile_Import_DLLClient1.Name = "mFile_Import_DLLClient1"
		Me.mFile_Import_DLLClient1.Size = New System.Drawing.Size(131, 22)
		Me.mFile_Import_DLLClient1.Text = "DLLClient1"
		Me.mFile_Import_DLLClient1.Visible = False
		'
		'mFile_Import_DLLClient2
		'
		Me.mFile_Import_DLLClient2.Image = CType(resources.GetObject("mFile_Import_DLLClient2.Image"), System.Drawing.Image)
		Me.mFile_Import_DLLClient2.Name = "mFile_Import_DLLClient2"
		Me.mFile_Import_DLLClient2.Size = New System.Drawing.Size(131, 22)
		Me.mFile_Import_DLLClient2.Text = "DLLClient2"
		Me.mFile_Import_DLLClient2.Visible = False
		'
		'mFile_Import_DLLClient3
		'
		Me.mFile_Import_DLLClient3.Image = CType(resources.GetObject("mFile_Import_DLLClient3.Image"), System.Drawing.Image)
		Me.mFile_Import_DLLClient3.Name = "mFile_Import_DLLClient3"
		Me.mFile_Import_DLLClient3.Size = New System.Drawing.Size(131, 22)
		Me.mFile_Import_DLLClient3.Text = "DLLClient3"
		Me.mFile_Import_DLLClient3.Visible = False
		'
		'mFile_Import_DLLClient4
		'
		Me.mFile_Import_DLLClient4.Image = CType(resources.GetObject("mFile_Import_DLLClient4.Image"), System.Drawing.Image)
		Me.mFile_Import_DLLClient4.Name = "mFile_Import_DLLClient4"
		Me.mFile_Import_DLLClient4.Size = New System.Drawing.Size(131, 22)
		Me.mFile_Import_DLLClient4.Text = "DLLClient4"
		Me.mFile_Import_DLLClient4.Visible = False
		'
		'mFile_x2
		'
		Me.mFile_x2.Name = "mFile_x2"
		Me.mFile_x2.Size = New System.Drawing.Size(169, 6)
		Me.mFile_x2.Visible = False
		'
		'mFile_ELS_Client1
		'
		Me.mFile_ELS_Client1.Name = "mFile_ELS_Client1"
		Me.mFile_ELS_Client1.Size = New System.Drawing.Size(172, 22)
		Me.mFile_ELS_Client1.Text = "ELS_Client1"
		Me.mFile_ELS_Client1.Visible = False
		'
		'mFile_ELS_Client2
		'
		Me.mFile_ELS_Client2.Name = "mFile_ELS_Client2"
		Me.mFile_ELS_Client2.Size = New System.Drawing.Size(172, 22)
		Me.mFile_ELS_Client2.Text = "ELS_Client2"
		Me.mFile_ELS_Client2.Visible = False
		'
		'mFile_ELS_Client3
		'
		Me.mFile_ELS_Client3.Name = "mFile_ELS_Client3"
		Me.mFile_ELS_Client3.Size = New System.Drawing.Size(172, 22)
		Me.mFile_ELS_Client3.Text = "ELS_Client3"
		Me.mFile_ELS_Client3.Visible = False
		'
		'mFile_ELS_Client4
		'
		Me.mFile_ELS_Client4.Name = "mFile_ELS_Client4"
		Me.mFile_ELS_Client4.Size = New System.Drawing.Size(172, 22)
		Me.mFile_ELS_Client4.Text = "ELS_Client4"
		Me.mFile_ELS_Client4.Visible = False
		'
		'mFile_x3
		'
		Me.mFile_x3.Name = "mFile_x3"
		Me.mFile_x3.Size = New System.Drawing.Size(169, 6)
		Me.mFile_x3.Visible = False
		'
		'mFile_SelectMandant
		'
		Me.mFile_SelectMandant.Image = CType(resources.GetObject("mFile_SelectMandant.Image"), System.Drawing.Image)
		Me.mFile_SelectMandant.Name = "mFile_SelectMandant"
		Me.mFile_SelectMandant.ShortcutKeys = System.Windows.Forms.Keys.F2
		Me.mFile_SelectMandant.Size = New System.Drawing.Size(172, 22)
		Me.mFile_SelectMandant.Text = "SelectMandant"
		Me.mFile_SelectMandant.Visible = False
		'
		'mFile_InsertMandant
		'
		Me.mFile_InsertMandant.Name = "mFile_InsertMandant"
		Me.mFile_InsertMandant.Size = New System.Drawing.Size(172, 22)
		Me.mFile_InsertMandant.Text = "InsertMandant"
		Me.mFile_InsertMandant.Visible = False
		'
		'mFile_x4
		'
		Me.mFile_x4.Name = "mFile_x4"
		Me.mFile_x4.Size = New System.Drawing.Size(169, 6)
		Me.mFile_x4.Visible = False
		'
		'mFile_DbBackup
		'
		Me.mFile_DbBackup.Image = CType(resources.GetObject("mFile_DbBackup.Image"), System.Drawing.Image)
		Me.mFile_DbBackup.Name = "mFile_DbBackup"
		Me.mFile_DbBackup.Size = New System.Drawing.Size(172, 22)
		Me.mFile_DbBackup.Text = "DbBackup"
		'
		'mFile_x5
		'
		Me.mFile_x5.Name = "mFile_x5"
		Me.mFile_x5.Size = New System.Drawing.Size(169, 6)
		'
		'mFile_Exit
		'
		Me.mFile_Exit.Image = CType(resources.GetObject("mFile_Exit.Image"), System.Drawing.Image)
		Me.mFile_Exit.Name = "mFile_Exit"
		Me.mFile_Exit.Size = New System.Drawing.Size(172, 22)
		Me.mFile_Exit.Text = "Exit"
		'
		'mFile_x6
		'
		Me.mFile_x6.Name = "mFile_x6"
		Me.mFile_x6.Size = New System.Drawing.Size(169, 6)
		'
		'mEdit
		'
		Me.mEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mEdit_x0, Me.mEdit_EditMode_New, Me.mEdit_EditMode_Edit, Me.mEdit_EditMode_Cut, Me.mEdit_EditMode_Copy, Me.mEdit_EditMode_Paste, Me.mEdit_EditMode_Delete, Me.mEdit_x1, Me.mEdit_Connect, Me.mEdit_x2, Me.mEdit_PrintForm, Me.mEdit_x3, Me.mEdit_ShowCards, Me.mEdit_x4, Me.mEdit_WriteData, Me.mEdit_ReadEvents, Me.mEdit_x5, Me.mEdit_GroupMembers, Me.mEdit_x6, Me.mEdit_HheldMode, Me.mEdit_x7, Me.mEdit_PrintCSV, Me.mEdit_x8})
		Me.mEdit.Name = "mEdit"
		Me.mEdit.Size = New System.Drawing.Size(50, 20)
		Me.mEdit.Text = "mEdit"
		'
		'mEdit_x0
		'
		Me.mEdit_x0.Name = "mEdit_x0"
		Me.mEdit_x0.Size = New System.Drawing.Size(154, 6)
		'
		'mEdit_x1
		'
		Me.mEdit_x1.Name = "mEdit_x1"
		Me.mEdit_x1.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x1.Tag = "0"
		Me.mEdit_x1.Visible = False
		'
		'mEdit_Connect
		'
		Me.mEdit_Connect.Image = CType(resources.GetObject("mEdit_Connect.Image"), System.Drawing.Image)
		Me.mEdit_Connect.Name = "mEdit_Connect"
		Me.mEdit_Connect.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_Connect.Tag = "0"
		Me.mEdit_Connect.Text = "Connect"
		Me.mEdit_Connect.Visible = False
		'
		'mEdit_x2
		'
		Me.mEdit_x2.Name = "mEdit_x2"
		Me.mEdit_x2.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x2.Tag = "0"
		Me.mEdit_x2.Visible = False
		'
		'mEdit_PrintForm
		'
		Me.mEdit_PrintForm.Image = CType(resources.GetObject("mEdit_PrintForm.Image"), System.Drawing.Image)
		Me.mEdit_PrintForm.Name = "mEdit_PrintForm"
		Me.mEdit_PrintForm.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_PrintForm.Tag = "0"
		Me.mEdit_PrintForm.Text = "PrintForm"
		Me.mEdit_PrintForm.Visible = False
		'
		'mEdit_x3
		'
		Me.mEdit_x3.Name = "mEdit_x3"
		Me.mEdit_x3.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x3.Tag = "0"
		Me.mEdit_x3.Visible = False
		'
		'mEdit_ShowCards
		'
		Me.mEdit_ShowCards.Name = "mEdit_ShowCards"
		Me.mEdit_ShowCards.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_ShowCards.Tag = "0"
		Me.mEdit_ShowCards.Text = "ShowCards"
		Me.mEdit_ShowCards.Visible = False
		'
		'mEdit_x4
		'
		Me.mEdit_x4.Name = "mEdit_x4"
		Me.mEdit_x4.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x4.Tag = "0"
		Me.mEdit_x4.Visible = False
		'
		'mEdit_WriteData
		'
		Me.mEdit_WriteData.Name = "mEdit_WriteData"
		Me.mEdit_WriteData.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_WriteData.Tag = "0"
		Me.mEdit_WriteData.Text = "WriteData"
		Me.mEdit_WriteData.Visible = False
		'
		'mEdit_ReadEvents
		'
		Me.mEdit_ReadEvents.Name = "mEdit_ReadEvents"
		Me.mEdit_ReadEvents.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_ReadEvents.Tag = "0"
		Me.mEdit_ReadEvents.Text = "ReadEvents"
		Me.mEdit_ReadEvents.Visible = False
		'
		'mEdit_x5
		'
		Me.mEdit_x5.Name = "mEdit_x5"
		Me.mEdit_x5.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x5.Tag = "0"
		Me.mEdit_x5.Visible = False
		'
		'mEdit_GroupMembers
		'
		Me.mEdit_GroupMembers.Image = CType(resources.GetObject("mEdit_GroupMembers.Image"), System.Drawing.Image)
		Me.mEdit_GroupMembers.Name = "mEdit_GroupMembers"
		Me.mEdit_GroupMembers.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_GroupMembers.Tag = "0"
		Me.mEdit_GroupMembers.Text = "GroupMembers"
		Me.mEdit_GroupMembers.Visible = False
		'
		'mEdit_x6
		'
		Me.mEdit_x6.Name = "mEdit_x6"
		Me.mEdit_x6.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x6.Tag = "0"
		Me.mEdit_x6.Visible = False
		'
		'mEdit_HheldMode
		'
		Me.mEdit_HheldMode.Name = "mEdit_HheldMode"
		Me.mEdit_HheldMode.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_HheldMode.Tag = "0"
		Me.mEdit_HheldMode.Text = "HheldMode"
		Me.mEdit_HheldMode.Visible = False
		'
		'mEdit_x7
		'
		Me.mEdit_x7.Name = "mEdit_x7"
		Me.mEdit_x7.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x7.Tag = "0"
		Me.mEdit_x7.Visible = False
		'
		'mEdit_PrintCSV
		'
		Me.mEdit_PrintCSV.Name = "mEdit_PrintCSV"
		Me.mEdit_PrintCSV.Size = New System.Drawing.Size(157, 22)
		Me.mEdit_PrintCSV.Tag = "0"
		Me.mEdit_PrintCSV.Text = "PrintCSV"
		Me.mEdit_PrintCSV.Visible = False
		'
		'mEdit_x8
		'
		Me.mEdit_x8.Name = "mEdit_x8"
		Me.mEdit_x8.Size = New System.Drawing.Size(154, 6)
		Me.mEdit_x8.Tag = "1"
		'
		'mView
		'
		Me.mView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mView_x0, Me._mView_ListMode_0, Me._mView_ListMode_1, Me._mView_ListMode_2, Me._mView_ListMode_3, Me.mView_x1, Me.mView_lv2Visible, Me.mView_lv2Maximized, Me.mView_x2, Me.mView_Refresh, Me.mView_x3})
		Me.mView.Name = "mView"
		Me.mView.Size = New System.Drawing.Size(55, 20)
		Me.mView.Text = "mView"
		'
		'mView_x0
		'
		Me.mView_x0.Name = "mView_x0"
		Me.mView_x0.Size = New System.Drawing.Size(162, 6)
		'
		'mView_x1
		'
		Me.mView_x1.Name = "mView_x1"
		Me.mView_x1.Size = New System.Drawing.Size(162, 6)
		'
		'mView_lv2Visible
		'
		Me.mView_lv2Visible.Name = "mView_lv2Visible"
		Me.mView_lv2Visible.ShortcutKeys = System.Windows.Forms.Keys.F8
		Me.mView_lv2Visible.Size = New System.Drawing.Size(165, 22)
		Me.mView_lv2Visible.Text = "lv2Visible"
		'
		'mView_lv2Maximized
		'
		Me.mView_lv2Maximized.Name = "mView_lv2Maximized"
		Me.mView_lv2Maximized.ShortcutKeys = System.Windows.Forms.Keys.F9
		Me.mView_lv2Maximized.Size = New System.Drawing.Size(165, 22)
		Me.mView_lv2Maximized.Text = "lv2Maximized"
		'
		'mView_x2
		'
		Me.mView_x2.Name = "mView_x2"
		Me.mView_x2.Size = New System.Drawing.Size(162, 6)
		'
		'mView_Refresh
		'
		Me.mView_Refresh.Image = CType(resources.GetObject("mView_Refresh.Image"), System.Drawing.Image)
		Me.mView_Refresh.Name = "mView_Refresh"
		Me.mView_Refresh.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.mView_Refresh.Size = New System.Drawing.Size(165, 22)
		Me.mView_Refresh.Text = "refresh"
		'
		'mView_x3
		'
		Me.mView_x3.Name = "mView_x3"
		Me.mView_x3.Size = New System.Drawing.Size(162, 6)
		'
		'mConfig
		'
		Me.mConfig.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mConfig_x0, Me.mConfig_Timezone, Me.mConfig_Line, Me.mConfig_Hheld, Me.mConfig_Area, Me.mConfig_Device, Me.mConfig_Device_AS, Me.mConfig_Device_X1, Me.mConfig_Device_X0, Me.mConfig_RFNM, Me.mConfig_RFNM_6D, Me.mConfig_Group, Me.mConfig_User, Me.mConfig_Holiday, Me.mConfig_Summertime, Me.mConfig_x1, Me.mConfig_MasterCard, Me.mConfig_x2, Me.mConfig_Upgrade, Me.mConfig_x3})
		Me.mConfig.Name = "mConfig"
		Me.mConfig.Size = New System.Drawing.Size(66, 20)
		Me.mConfig.Text = "mConfig"
		'
		'mConfig_x0
		'
		Me.mConfig_x0.Name = "mConfig_x0"
		Me.mConfig_x0.Size = New System.Drawing.Size(140, 6)
		'
		'mConfig_Timezone
		'
		Me.mConfig_Timezone.Image = CType(resources.GetObject("mConfig_Timezone.Image"), System.Drawing.Image)
		Me.mConfig_Timezone.Name = "mConfig_Timezone"
		Me.mConfig_Timezone.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Timezone.Text = "Timezone"
		'
		'mConfig_Line
		'
		Me.mConfig_Line.Image = CType(resources.GetObject("mConfig_Line.Image"), System.Drawing.Image)
		Me.mConfig_Line.Name = "mConfig_Line"
		Me.mConfig_Line.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Line.Text = "Line"
		Me.mConfig_Line.Visible = False
		'
		'mConfig_Hheld
		'
		Me.mConfig_Hheld.Name = "mConfig_Hheld"
		Me.mConfig_Hheld.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Hheld.Text = "Hheld"
		Me.mConfig_Hheld.Visible = False
		'
		'mConfig_Area
		'
		Me.mConfig_Area.Image = CType(resources.GetObject("mConfig_Area.Image"), System.Drawing.Image)
		Me.mConfig_Area.Name = "mConfig_Area"
		Me.mConfig_Area.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Area.Text = "Area"
		Me.mConfig_Area.Visible = False
		'
		'mConfig_Device
		'
		Me.mConfig_Device.Name = "mConfig_Device"
		Me.mConfig_Device.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Device.Text = "Device"
		'
		'mConfig_Device_AS
		'
		Me.mConfig_Device_AS.Image = CType(resources.GetObject("mConfig_Device_AS.Image"), System.Drawing.Image)
		Me.mConfig_Device_AS.Name = "mConfig_Device_AS"
		Me.mConfig_Device_AS.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Device_AS.Text = "Device_AS"
		Me.mConfig_Device_AS.Visible = False
		'
		'mConfig_Device_X1
		'
		Me.mConfig_Device_X1.Name = "mConfig_Device_X1"
		Me.mConfig_Device_X1.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Device_X1.Text = "Device_X1"
		Me.mConfig_Device_X1.Visible = False
		'
		'mConfig_Device_X0
		'
		Me.mConfig_Device_X0.Name = "mConfig_Device_X0"
		Me.mConfig_Device_X0.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Device_X0.Text = "Device_X0"
		Me.mConfig_Device_X0.Visible = False
		'
		'mConfig_RFNM
		'
		Me.mConfig_RFNM.Image = CType(resources.GetObject("mConfig_RFNM.Image"), System.Drawing.Image)
		Me.mConfig_RFNM.Name = "mConfig_RFNM"
		Me.mConfig_RFNM.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_RFNM.Text = "RFNM"
		Me.mConfig_RFNM.Visible = False
		'
		'mConfig_RFNM_6D
		'
		Me.mConfig_RFNM_6D.Image = CType(resources.GetObject("mConfig_RFNM_6D.Image"), System.Drawing.Image)
		Me.mConfig_RFNM_6D.Name = "mConfig_RFNM_6D"
		Me.mConfig_RFNM_6D.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_RFNM_6D.Text = "RFNM_6D"
		Me.mConfig_RFNM_6D.Visible = False
		'
		'mConfig_Group
		'
		Me.mConfig_Group.Image = CType(resources.GetObject("mConfig_Group.Image"), System.Drawing.Image)
		Me.mConfig_Group.Name = "mConfig_Group"
		Me.mConfig_Group.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Group.Text = "Group"
		'
		'mConfig_User
		'
		Me.mConfig_User.Image = CType(resources.GetObject("mConfig_User.Image"), System.Drawing.Image)
		Me.mConfig_User.Name = "mConfig_User"
		Me.mConfig_User.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_User.Text = "User"
		'
		'mConfig_Holiday
		'
		Me.mConfig_Holiday.Image = CType(resources.GetObject("mConfig_Holiday.Image"), System.Drawing.Image)
		Me.mConfig_Holiday.Name = "mConfig_Holiday"
		Me.mConfig_Holiday.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Holiday.Text = "Holiday"
		'
		'mConfig_Summertime
		'
		Me.mConfig_Summertime.Name = "mConfig_Summertime"
		Me.mConfig_Summertime.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Summertime.Text = "Summertime"
		'
		'mConfig_x1
		'
		Me.mConfig_x1.Name = "mConfig_x1"
		Me.mConfig_x1.Size = New System.Drawing.Size(140, 6)
		Me.mConfig_x1.Visible = False
		'
		'mConfig_MasterCard
		'
		Me.mConfig_MasterCard.Name = "mConfig_MasterCard"
		Me.mConfig_MasterCard.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_MasterCard.Text = "MasterCard"
		Me.mConfig_MasterCard.Visible = False
		'
		'mConfig_x2
		'
		Me.mConfig_x2.Name = "mConfig_x2"
		Me.mConfig_x2.Size = New System.Drawing.Size(140, 6)
		'
		'mConfig_Upgrade
		'
		Me.mConfig_Upgrade.Name = "mConfig_Upgrade"
		Me.mConfig_Upgrade.Size = New System.Drawing.Size(143, 22)
		Me.mConfig_Upgrade.Text = "Upgrade"
		'
		'mConfig_x3
		'
		Me.mConfig_x3.Name = "mConfig_x3"
		Me.mConfig_x3.Size = New System.Drawing.Size(140, 6)
		'
		'mStamm
		'
		Me.mStamm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mStamm_x0, Me._mStamm_Typen_0, Me._mStamm_Typen_1, Me._mStamm_Typen_2, Me._mStamm_Typen_3, Me._mStamm_Typen_4, Me.mStamm_x1, Me.mStamm_Search, Me.mStamm_x2, Me.mStamm_KomGeh, Me.mStamm_Aufenthalt, Me.mStamm_TempRechte, Me.mStamm_x3, Me.mStamm_TrsProgCheck, Me.mStamm_Blacklist, Me.mStamm_x4, Me.mStamm_MastercardDelete, Me.mStamm_x5})
		Me.mStamm.Name = "mStamm"
		Me.mStamm.Size = New System.Drawing.Size(68, 20)
		Me.mStamm.Text = "mStamm"
		Me.mStamm.Visible = False
		'
		'mStamm_x0
		'
		Me.mStamm_x0.Name = "mStamm_x0"
		Me.mStamm_x0.Size = New System.Drawing.Size(163, 6)
		'
		'mStamm_x1
		'
		Me.mStamm_x1.Name = "mStamm_x1"
		Me.mStamm_x1.Size = New System.Drawing.Size(163, 6)
		'
		'mStamm_Search
		'
		Me.mStamm_Search.Image = CType(resources.GetObject("mStamm_Search.Image"), System.Drawing.Image)
		Me.mStamm_Search.Name = "mStamm_Search"
		Me.mStamm_Search.ShortcutKeys = System.Windows.Forms.Keys.F6
		Me.mStamm_Search.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_Search.Text = "Search"
		'
		'mStamm_x2
		'
		Me.mStamm_x2.Name = "mStamm_x2"
		Me.mStamm_x2.Size = New System.Drawing.Size(163, 6)
		Me.mStamm_x2.Visible = False
		'
		'mStamm_KomGeh
		'
		Me.mStamm_KomGeh.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mStamm_KomGeh_Start})
		Me.mStamm_KomGeh.Name = "mStamm_KomGeh"
		Me.mStamm_KomGeh.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_KomGeh.Text = "KomGeh"
		Me.mStamm_KomGeh.Visible = False
		'
		'mStamm_KomGeh_Start
		'
		Me.mStamm_KomGeh_Start.Name = "mStamm_KomGeh_Start"
		Me.mStamm_KomGeh_Start.Size = New System.Drawing.Size(98, 22)
		Me.mStamm_KomGeh_Start.Text = "Start"
		'
		'mStamm_Aufenthalt
		'
		Me.mStamm_Aufenthalt.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mStamm_Aufenthalt_Start})
		Me.mStamm_Aufenthalt.Name = "mStamm_Aufenthalt"
		Me.mStamm_Aufenthalt.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_Aufenthalt.Text = "Aufenthalt"
		Me.mStamm_Aufenthalt.Visible = False
		'
		'mStamm_Aufenthalt_Start
		'
		Me.mStamm_Aufenthalt_Start.Name = "mStamm_Aufenthalt_Start"
		Me.mStamm_Aufenthalt_Start.Size = New System.Drawing.Size(98, 22)
		Me.mStamm_Aufenthalt_Start.Text = "Start"
		'
		'mStamm_TempRechte
		'
		Me.mStamm_TempRechte.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mStamm_TempRechte_Start})
		Me.mStamm_TempRechte.Name = "mStamm_TempRechte"
		Me.mStamm_TempRechte.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_TempRechte.Text = "TempRechte"
		Me.mStamm_TempRechte.Visible = False
		'
		'mStamm_TempRechte_Start
		'
		Me.mStamm_TempRechte_Start.Name = "mStamm_TempRechte_Start"
		Me.mStamm_TempRechte_Start.Size = New System.Drawing.Size(98, 22)
		Me.mStamm_TempRechte_Start.Text = "Start"
		'
		'mStamm_x3
		'
		Me.mStamm_x3.Name = "mStamm_x3"
		Me.mStamm_x3.Size = New System.Drawing.Size(163, 6)
		Me.mStamm_x3.Visible = False
		'
		'mStamm_TrsProgCheck
		'
		Me.mStamm_TrsProgCheck.Name = "mStamm_TrsProgCheck"
		Me.mStamm_TrsProgCheck.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_TrsProgCheck.Text = "TrsProgCheck"
		Me.mStamm_TrsProgCheck.Visible = False
		'
		'mStamm_Blacklist
		'
		Me.mStamm_Blacklist.Image = CType(resources.GetObject("mStamm_Blacklist.Image"), System.Drawing.Image)
		Me.mStamm_Blacklist.Name = "mStamm_Blacklist"
		Me.mStamm_Blacklist.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_Blacklist.Text = "Blacklist"
		Me.mStamm_Blacklist.Visible = False
		'
		'mStamm_x4
		'
		Me.mStamm_x4.Name = "mStamm_x4"
		Me.mStamm_x4.Size = New System.Drawing.Size(163, 6)
		Me.mStamm_x4.Visible = False
		'
		'mStamm_MastercardDelete
		'
		Me.mStamm_MastercardDelete.Name = "mStamm_MastercardDelete"
		Me.mStamm_MastercardDelete.Size = New System.Drawing.Size(166, 22)
		Me.mStamm_MastercardDelete.Text = "MastercardDelete"
		Me.mStamm_MastercardDelete.Visible = False
		'
		'mStamm_x5
		'
		Me.mStamm_x5.Name = "mStamm_x5"
		Me.mStamm_x5.Size = New System.Drawing.Size(163, 6)
		'
		'mDomCom
		'
		Me.mDomCom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mDomCom_x0, Me.mDomCom_WriteData, Me.mDomCom_PDAGate, Me.mDomCom_Handheld, Me.mDomCom_x1, Me.mDomCom_ReadEvents, Me.mDomCom_History, Me.mDomCom_EvtExport, Me.mDomCom_x2, Me.mDomCom_ReadCards, Me.mDomCom_ShowCards, Me.mExcCom_ShowCards, Me.mDomCom_x3, Me.mDomCom_KdsZuo, Me.mDomCom_x4, Me.mDomCom_SetPort, Me.mDomCom_SetNetCard, Me.mDomCom_x5, Me.mDomCom_Search, Me.mDomCom_x6, Me.mDomCom_Alarm, Me.mDomCom_x7})
		Me.mDomCom.Name = "mDomCom"
		Me.mDomCom.Size = New System.Drawing.Size(82, 20)
		Me.mDomCom.Text = "mDomCom"
		'
		'mDomCom_x0
		'
		Me.mDomCom_x0.Name = "mDomCom_x0"
		Me.mDomCom_x0.Size = New System.Drawing.Size(167, 6)
		'
		'mDomCom_WriteData
		'
		Me.mDomCom_WriteData.Name = "mDomCom_WriteData"
		Me.mDomCom_WriteData.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_WriteData.Text = "WriteData"
		'
		'mDomCom_PDAGate
		'
		Me.mDomCom_PDAGate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mDomCom_PDAGate_Start})
		Me.mDomCom_PDAGate.Name = "mDomCom_PDAGate"
		Me.mDomCom_PDAGate.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_PDAGate.Text = "PDAGate"
		Me.mDomCom_PDAGate.Visible = False
		'
		'mDomCom_PDAGate_Start
		'
		Me.mDomCom_PDAGate_Start.Name = "mDomCom_PDAGate_Start"
		Me.mDomCom_PDAGate_Start.Size = New System.Drawing.Size(98, 22)
		Me.mDomCom_PDAGate_Start.Text = "Start"
		'
		'mDomCom_Handheld
		'
		Me.mDomCom_Handheld.Name = "mDomCom_Handheld"
		Me.mDomCom_Handheld.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_Handheld.Text = "Handheld"
		Me.mDomCom_Handheld.Visible = False
		'
		'mDomCom_x1
		'
		Me.mDomCom_x1.Name = "mDomCom_x1"
		Me.mDomCom_x1.Size = New System.Drawing.Size(167, 6)
		'
		'mDomCom_ReadEvents
		'
		Me.mDomCom_ReadEvents.Name = "mDomCom_ReadEvents"
		Me.mDomCom_ReadEvents.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_ReadEvents.Text = "ReadEvents"
		'
		'mDomCom_History
		'
		Me.mDomCom_History.Image = CType(resources.GetObject("mDomCom_History.Image"), System.Drawing.Image)
		Me.mDomCom_History.Name = "mDomCom_History"
		Me.mDomCom_History.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_History.Text = "History"
		'
		'mDomCom_EvtExport
		'
		Me.mDomCom_EvtExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mDomCom_EvtExport_Start})
		Me.mDomCom_EvtExport.Image = CType(resources.GetObject("mDomCom_EvtExport.Image"), System.Drawing.Image)
		Me.mDomCom_EvtExport.Name = "mDomCom_EvtExport"
		Me.mDomCom_EvtExport.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_EvtExport.Text = "EvtExport"
		Me.mDomCom_EvtExport.Visible = False
		'
		'mDomCom_EvtExport_Start
		'
		Me.mDomCom_EvtExport_Start.Name = "mDomCom_EvtExport_Start"
		Me.mDomCom_EvtExport_Start.Size = New System.Drawing.Size(98, 22)
		Me.mDomCom_EvtExport_Start.Text = "Start"
		'
		'mDomCom_x2
		'
		Me.mDomCom_x2.Name = "mDomCom_x2"
		Me.mDomCom_x2.Size = New System.Drawing.Size(167, 6)
		'
		'mDomCom_ReadCards
		'
		Me.mDomCom_ReadCards.Name = "mDomCom_ReadCards"
		Me.mDomCom_ReadCards.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_ReadCards.Text = "ReadCards"
		'
		'mDomCom_ShowCards
		'
		Me.mDomCom_ShowCards.Name = "mDomCom_ShowCards"
		Me.mDomCom_ShowCards.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_ShowCards.Text = "ShowCards (els)"
		'
		'mExcCom_ShowCards
		'
		Me.mExcCom_ShowCards.Image = CType(resources.GetObject("mExcCom_ShowCards.Image"), System.Drawing.Image)
		Me.mExcCom_ShowCards.Name = "mExcCom_ShowCards"
		Me.mExcCom_ShowCards.Size = New System.Drawing.Size(170, 22)
		Me.mExcCom_ShowCards.Text = "ShowCards (Excel)"
		Me.mExcCom_ShowCards.Visible = False
		'
		'mDomCom_x3
		'
		Me.mDomCom_x3.Name = "mDomCom_x3"
		Me.mDomCom_x3.Size = New System.Drawing.Size(167, 6)
		Me.mDomCom_x3.Visible = False
		'
		'mDomCom_KdsZuo
		'
		Me.mDomCom_KdsZuo.Name = "mDomCom_KdsZuo"
		Me.mDomCom_KdsZuo.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_KdsZuo.Text = "KdsZuo"
		Me.mDomCom_KdsZuo.Visible = False
		'
		'mDomCom_x4
		'
		Me.mDomCom_x4.Name = "mDomCom_x4"
		Me.mDomCom_x4.Size = New System.Drawing.Size(167, 6)
		'
		'mDomCom_SetPort
		'
		Me.mDomCom_SetPort.Image = CType(resources.GetObject("mDomCom_SetPort.Image"), System.Drawing.Image)
		Me.mDomCom_SetPort.Name = "mDomCom_SetPort"
		Me.mDomCom_SetPort.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_SetPort.Text = "SetPort"
		'
		'mDomCom_SetNetCard
		'
		Me.mDomCom_SetNetCard.Name = "mDomCom_SetNetCard"
		Me.mDomCom_SetNetCard.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_SetNetCard.Text = "SetNetCard"
		Me.mDomCom_SetNetCard.Visible = False
		'
		'mDomCom_x5
		'
		Me.mDomCom_x5.Name = "mDomCom_x5"
		Me.mDomCom_x5.Size = New System.Drawing.Size(167, 6)
		'
		'mDomCom_Search
		'
		Me.mDomCom_Search.Image = CType(resources.GetObject("mDomCom_Search.Image"), System.Drawing.Image)
		Me.mDomCom_Search.Name = "mDomCom_Search"
		Me.mDomCom_Search.ShortcutKeys = System.Windows.Forms.Keys.F7
		Me.mDomCom_Search.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_Search.Text = "Search"
		'
		'mDomCom_x6
		'
		Me.mDomCom_x6.Name = "mDomCom_x6"
		Me.mDomCom_x6.Size = New System.Drawing.Size(167, 6)
		Me.mDomCom_x6.Visible = False
		'
		'mDomCom_Alarm
		'
		Me.mDomCom_Alarm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mDomCom_Alarm_Start})
		Me.mDomCom_Alarm.Name = "mDomCom_Alarm"
		Me.mDomCom_Alarm.Size = New System.Drawing.Size(170, 22)
		Me.mDomCom_Alarm.Text = "Alarm"
		Me.mDomCom_Alarm.Visible = False
		'
		'mDomCom_Alarm_Start
		'
		Me.mDomCom_Alarm_Start.Name = "mDomCom_Alarm_Start"
		Me.mDomCom_Alarm_Start.Size = New System.Drawing.Size(98, 22)
		Me.mDomCom_Alarm_Start.Text = "Start"
		'
		'mDomCom_x7
		'
		Me.mDomCom_x7.Name = "mDomCom_x7"
		Me.mDomCom_x7.Size = New System.Drawing.Size(167, 6)
		'
		'mJournal
		'
		Me.mJournal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mJournal_x0, Me.mJournal_Anzeigen, Me.mJournal_x1})
		Me.mJournal.Name = "mJournal"
		Me.mJournal.Size = New System.Drawing.Size(68, 20)
		Me.mJournal.Text = "mJournal"
		'
		'mJournal_x0
		'
		Me.mJournal_x0.Name = "mJournal_x0"
		Me.mJournal_x0.Size = New System.Drawing.Size(120, 6)
		'
		'mJournal_Anzeigen
		'
		Me.mJournal_Anzeigen.Name = "mJournal_Anzeigen"
		Me.mJournal_Anzeigen.Size = New System.Drawing.Size(123, 22)
		Me.mJournal_Anzeigen.Text = "Anzeigen"
		'
		'mJournal_x1
		'
		Me.mJournal_x1.Name = "mJournal_x1"
		Me.mJournal_x1.Size = New System.Drawing.Size(120, 6)
		'
		'mZeitausw
		'
		Me.mZeitausw.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mZeitausw_x0, Me.mZeitausw_Anzeigen, Me.mZeitausw_x1})
		Me.mZeitausw.Name = "mZeitausw"
		Me.mZeitausw.Size = New System.Drawing.Size(77, 20)
		Me.mZeitausw.Text = "mZeitausw"
		Me.mZeitausw.Visible = False
		'
		'mZeitausw_x0
		'
		Me.mZeitausw_x0.Name = "mZeitausw_x0"
		Me.mZeitausw_x0.Size = New System.Drawing.Size(120, 6)
		'
		'mZeitausw_Anzeigen
		'
		Me.mZeitausw_Anzeigen.Name = "mZeitausw_Anzeigen"
		Me.mZeitausw_Anzeigen.Size = New System.Drawing.Size(123, 22)
		Me.mZeitausw_Anzeigen.Text = "Anzeigen"
		'
		'mZeitausw_x1
		'
		Me.mZeitausw_x1.Name = "mZeitausw_x1"
		Me.mZeitausw_x1.Size = New System.Drawing.Size(120, 6)
		'
		'mLine
		'
		Me.mLine.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mLine_x0, Me.mLine_Start, Me.mLine_Stop, Me.mLine_x1, Me.mLine_Properties, Me.mLine_x2})
		Me.mLine.Name = "mLine"
		Me.mLine.Size = New System.Drawing.Size(52, 20)
		Me.mLine.Text = "mLine"
		Me.mLine.Visible = False
		'
		'mLine_x0
		'
		Me.mLine_x0.Name = "mLine_x0"
		Me.mLine_x0.Size = New System.Drawing.Size(124, 6)
		'
		'mLine_Start
		'
		Me.mLine_Start.Image = CType(resources.GetObject("mLine_Start.Image"), System.Drawing.Image)
		Me.mLine_Start.Name = "mLine_Start"
		Me.mLine_Start.Size = New System.Drawing.Size(127, 22)
		Me.mLine_Start.Text = "Start"
		'
		'mLine_Stop
		'
		Me.mLine_Stop.Image = CType(resources.GetObject("mLine_Stop.Image"), System.Drawing.Image)
		Me.mLine_Stop.Name = "mLine_Stop"
		Me.mLine_Stop.Size = New System.Drawing.Size(127, 22)
		Me.mLine_Stop.Text = "Stop"
		'
		'mLine_x1
		'
		Me.mLine_x1.Name = "mLine_x1"
		Me.mLine_x1.Size = New System.Drawing.Size(124, 6)
		Me.mLine_x1.Visible = False
		'
		'mLine_Properties
		'
		Me.mLine_Properties.Image = CType(resources.GetObject("mLine_Properties.Image"), System.Drawing.Image)
		Me.mLine_Properties.Name = "mLine_Properties"
		Me.mLine_Properties.Size = New System.Drawing.Size(127, 22)
		Me.mLine_Properties.Text = "Properties"
		Me.mLine_Properties.Visible = False
		'
		'mLine_x2
		'
		Me.mLine_x2.Name = "mLine_x2"
		Me.mLine_x2.Size = New System.Drawing.Size(124, 6)
		'
		'mHelp
		'
		Me.mHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mHelp_x0, Me.mHelp_Contents, Me.mHelp_x1, Me.mHelp_Info1, Me.mHelp_License, Me.mHelp_x2})
		Me.mHelp.Name = "mHelp"
		Me.mHelp.Size = New System.Drawing.Size(55, 20)
		Me.mHelp.Text = "mHelp"
		'
		'mHelp_x0
		'
		Me.mHelp_x0.Name = "mHelp_x0"
		Me.mHelp_x0.Size = New System.Drawing.Size(119, 6)
		'
		'mHelp_Contents
		'
		Me.mHelp_Contents.Name = "mHelp_Contents"
		Me.mHelp_Contents.Size = New System.Drawing.Size(122, 22)
		Me.mHelp_Contents.Text = "Contents"
		'
		'mHelp_x1
		'
		Me.mHelp_x1.Name = "mHelp_x1"
		Me.mHelp_x1.Size = New System.Drawing.Size(119, 6)
		'
		'mHelp_Info1
		'
		Me.mHelp_Info1.Name = "mHelp_Info1"
		Me.mHelp_Info1.Size = New System.Drawing.Size(122, 22)
		Me.mHelp_Info1.Text = "Info1"
		'
		'mHelp_License
		'
		Me.mHelp_License.Name = "mHelp_License"
		Me.mHelp_License.Size = New System.Drawing.Size(122, 22)
		Me.mHelp_License.Text = "License"
		'
		'mHelp_x2
		'
		Me.mHelp_x2.Name = "mHelp_x2"
		Me.mHelp_x2.Size = New System.Drawing.Size(119, 6)
		'
		'cbVonBis
		'
		Me.cbVonBis.AutoFocus = False
		Me.cbVonBis.BackColor = System.Drawing.Color.Ivory
		Me.cbVonBis.BackColorDefault = System.Drawing.Color.Ivory
		Me.cbVonBis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbVonBis.EditBackColor = System.Drawing.SystemColors.Window
		Me.cbVonBis.ListIndex = -1
		Me.cbVonBis.Location = New System.Drawing.Point(586, 26)
		Me.cbVonBis.MaxDropDownItems = 10
		Me.cbVonBis.Name = "cbVonBis"
		Me.cbVonBis.Size = New System.Drawing.Size(151, 21)
		Me.cbVonBis.TabIndex = 8
		Me.cbVonBis.ToolTipText = ""
		Me.cbVonBis.TrimText = False
		Me.cbVonBis.Visible = False
		'
		'sc2
		'
		Me.sc2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.sc2.Location = New System.Drawing.Point(10, 100)
		Me.sc2.Name = "sc2"
		Me.sc2.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'sc2.Panel1
		'
		Me.sc2.Panel1.Controls.Add(Me.sc1)
		'
		'sc2.Panel2
		'
		Me.sc2.Panel2.Controls.Add(Me.picELS)
		Me.sc2.Panel2.Controls.Add(Me.lv2)
		Me.sc2.Size = New System.Drawing.Size(512, 260)
		Me.sc2.SplitterDistance = 200
		Me.sc2.TabIndex = 11
		Me.sc2.TabStop = False
		'
		'sc1
		'
		Me.sc1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.sc1.Location = New System.Drawing.Point(0, 0)
		Me.sc1.Name = "sc1"
		'
		'sc1.Panel1
		'
		Me.sc1.Panel1.Controls.Add(Me.tv1)
		'
		'sc1.Panel2
		'
		Me.sc1.Panel2.Controls.Add(Me.lv1)
		Me.sc1.Size = New System.Drawing.Size(512, 200)
		Me.sc1.SplitterDistance = 171
		Me.sc1.TabIndex = 10
		Me.sc1.TabStop = False
		'
		'tv1
		'
		Me.tv1.AllowDrop = True
		Me.tv1.AutoFocus = False
		Me.tv1.BackColor = System.Drawing.Color.Ivory
		Me.tv1.BackColorDefault = System.Drawing.Color.Ivory
		Me.tv1.DisableBackColorAutoSet = False
		Me.tv1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tv1.EditBackColor = System.Drawing.SystemColors.Window
		Me.tv1.HideSelection = False
		Me.tv1.Location = New System.Drawing.Point(0, 0)
		Me.tv1.Name = "tv1"
		Me.tv1.PopupMenu = Nothing
		Me.tv1.Size = New System.Drawing.Size(171, 200)
		Me.tv1.SmallIcons = Nothing
		Me.tv1.TabIndex = 0
		Me.tv1.ToolTipText = ""
		'
		'lv1
		'
		Me.lv1.AllowControlA = True
		Me.lv1.AllowDetectSubItem = True
		Me.lv1.AllowDrag = True
		Me.lv1.AllowDrop = True
		Me.lv1.AutoFocus = False
		Me.lv1.BackColor = System.Drawing.Color.Ivory
		Me.lv1.BackColorDefault = System.Drawing.Color.Ivory
		Me.lv1.DisableBackColorAutoSet = False
		Me.lv1.DisplayFind = True
		Me.lv1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lv1.EditBackColor = System.Drawing.SystemColors.Window
		Me.lv1.FullRowSelect = True
		Me.lv1.HideSelection = False
		Me.lv1.Icons = Nothing
		Me.lv1.lKey = Nothing
		Me.lv1.Location = New System.Drawing.Point(0, 0)
		Me.lv1.MultiSelect = False
		Me.lv1.Name = "lv1"
		Me.lv1.Size = New System.Drawing.Size(337, 200)
		Me.lv1.SmallIcons = Nothing
		Me.lv1.SortKey = -1
		Me.lv1.TabIndex = 0
		Me.lv1.ToolTipText = ""
		Me.lv1.UseCompatibleStateImageBehavior = False
		Me.lv1.View = System.Windows.Forms.View.Details
		'
		'picELS
		'
		Me.picELS.BackColor = System.Drawing.SystemColors.Window
		Me.picELS.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.picELS.Cursor = System.Windows.Forms.Cursors.Default
		Me.picELS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.picELS.Location = New System.Drawing.Point(190, 15)
		Me.picELS.Name = "picELS"
		Me.picELS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picELS.Size = New System.Drawing.Size(49, 27)
		Me.picELS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
		Me.picELS.TabIndex = 8
		Me.picELS.TabStop = False
		Me.picELS.Visible = False
		'
		'lv2
		'
		Me.lv2.AllowControlA = True
		Me.lv2.AllowDetectSubItem = True
		Me.lv2.AllowDrag = False
		Me.lv2.AutoFocus = False
		Me.lv2.BackColor = System.Drawing.Color.Ivory
		Me.lv2.BackColorDefault = System.Drawing.Color.Ivory
		Me.lv2.DisableBackColorAutoSet = False
		Me.lv2.DisplayFind = True
		Me.lv2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lv2.EditBackColor = System.Drawing.SystemColors.Window
		Me.lv2.FullRowSelect = True
		Me.lv2.HideSelection = False
		Me.lv2.Icons = Nothing
		Me.lv2.lKey = Nothing
		Me.lv2.Location = New System.Drawing.Point(0, 0)
		Me.lv2.MultiSelect = False
		Me.lv2.Name = "lv2"
		Me.lv2.Size = New System.Drawing.Size(512, 56)
		Me.lv2.SmallIcons = Nothing
		Me.lv2.SortKey = -1
		Me.lv2.TabIndex = 0
		Me.lv2.ToolTipText = ""
		Me.lv2.UseCompatibleStateImageBehavior = False
		Me.lv2.View = System.Windows.Forms.View.Details
		Me.lv2.Visible = False
		'
		'els5F
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(745, 474)
		Me.Controls.Add(Me.sc2)
		Me.Controls.Add(Me.lblTitle)
		Me.Controls.Add(Me.cbVonBis)
		Me.Controls.Add(Me.sb2)
		Me.Controls.Add(Me.lvX)
		Me.Controls.Add(Me.tbToolBar)
		Me.Controls.Add(Me.lvCol)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(11, 49)
		Me.MinimumSize = New System.Drawing.Size(600, 400)
		Me.Name = "els5F"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "els5F"
		Me.sb2.ResumeLayout(False)
		Me.sb2.PerformLayout()
		Me.tbToolBar.ResumeLayout(False)
		Me.tbToolBar.PerformLayout()
		CType(Me.mStamm_Typen, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).EndInit()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.sc2.Panel1.ResumeLayout(False)
		Me.sc2.Panel2.ResumeLayout(False)
		Me.sc2.ResumeLayout(False)
		Me.sc1.Panel1.ResumeLayout(False)
		Me.sc1.Panel2.ResumeLayout(False)
		Me.sc1.ResumeLayout(False)
		CType(Me.picELS, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
