Partial Friend Class stammF
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(stammF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdPicUser = New System.Windows.Forms.Button()
        Me.picTemp = New System.Windows.Forms.PictureBox()
        Me._txtEdit_1 = New cyvilor.ctrl_txt()
        Me._txtEdit_2 = New cyvilor.ctrl_txt()
        Me._txtEdit_3 = New cyvilor.ctrl_txt()
        Me._txtEdit_5 = New cyvilor.ctrl_txt()
        Me.cmdAbt = New System.Windows.Forms.Button()
        Me._txtEdit_4 = New cyvilor.ctrl_txt()
        Me.cmdFkt = New System.Windows.Forms.Button()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.cmdPaste = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.lblAction = New System.Windows.Forms.Label()
        Me._txtEdit_0 = New cyvilor.ctrl_txt()
        Me.TabStamm = New System.Windows.Forms.TabControl()
        Me._TabStamm_TabPage0 = New System.Windows.Forms.TabPage()
        Me._lblEdit_19 = New System.Windows.Forms.Label()
        Me.chkExtensionParticipation = New System.Windows.Forms.CheckBox()
        Me.llMaxGU = New System.Windows.Forms.LinkLabel()
        Me._txtEdit_11 = New cyvilor.ctrl_txt()
        Me._lblEdit_8 = New System.Windows.Forms.Label()
        Me._txtEdit_10 = New cyvilor.ctrl_txt()
        Me._txtEdit_9 = New cyvilor.ctrl_txt()
        Me._txtEdit_8 = New cyvilor.ctrl_txt()
        Me._lblEdit_7 = New System.Windows.Forms.Label()
        Me.txtBemerk = New cyvilor.ctrl_rtb()
        Me._lblEdit_9 = New System.Windows.Forms.Label()
        Me._lblEdit_18 = New System.Windows.Forms.Label()
        Me.picBlacklist1 = New System.Windows.Forms.PictureBox()
        Me.picBlacklist0 = New System.Windows.Forms.PictureBox()
        Me.cmdGUX = New System.Windows.Forms.Button()
        Me._lblEdit_6 = New System.Windows.Forms.Label()
        Me._lblEdit_16 = New System.Windows.Forms.Label()
        Me.chkGesperrt = New System.Windows.Forms.CheckBox()
        Me.picGesperrt = New System.Windows.Forms.PictureBox()
        Me._txtEdit_7 = New cyvilor.ctrl_txt()
        Me.picNichtGueltig = New System.Windows.Forms.PictureBox()
        Me._txtEdit_6 = New cyvilor.ctrl_txt()
        Me.chkZEBuc = New System.Windows.Forms.CheckBox()
        Me.cbDADZ = New cyvilor.ctrl_cb()
        Me._lblEdit_15 = New System.Windows.Forms.Label()
        Me._lblEdit_5 = New System.Windows.Forms.Label()
        Me._lblEdit_17 = New System.Windows.Forms.Label()
        Me.chkSetToFF = New System.Windows.Forms.CheckBox()
        Me.lblBLDatum = New System.Windows.Forms.Label()
        Me.lblTrsProgGU = New System.Windows.Forms.Label()
        Me._TabStamm_TabPage1 = New System.Windows.Forms.TabPage()
        Me._cmdGrpZuo_1 = New System.Windows.Forms.Button()
        Me._cmdGrpZuo_0 = New System.Windows.Forms.Button()
        Me._lvGroup_1 = New cyvilor.ctrl_lv()
        Me._lvGroup_0 = New cyvilor.ctrl_lv()
        Me._lblEdit_11 = New System.Windows.Forms.Label()
        Me._lblEdit_12 = New System.Windows.Forms.Label()
        Me._TabStamm_TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmdABZuo = New System.Windows.Forms.Button()
        Me.lvZzone = New cyvilor.ctrl_lv()
        Me.lvRechte = New cyvilor.ctrl_lv()
        Me.cmdZzoneZuo = New System.Windows.Forms.Button()
        Me.cbZzone = New cyvilor.ctrl_cb()
        Me.lstSort = New cyvilor.ctrl_lst()
        Me.cmdSBitsZuo = New System.Windows.Forms.Button()
        Me._TabStamm_TabPage3 = New System.Windows.Forms.TabPage()
        Me._lblEdit_13 = New System.Windows.Forms.Label()
        Me.lvAufenthalt = New cyvilor.ctrl_lv()
        Me._TabStamm_TabPage4 = New System.Windows.Forms.TabPage()
        Me._lblEdit_14 = New System.Windows.Forms.Label()
        Me._lblEdit_10 = New System.Windows.Forms.Label()
        Me.cbMandant = New cyvilor.ctrl_cb()
        Me.cDlg1Open = New System.Windows.Forms.OpenFileDialog()
        Me.picUser = New System.Windows.Forms.PictureBox()
        Me.cmsPicUser = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsPicUser_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsPicUser_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me._lblEdit_4 = New System.Windows.Forms.Label()
        Me._lblEdit_2 = New System.Windows.Forms.Label()
        Me._lblEdit_3 = New System.Windows.Forms.Label()
        Me.lblChanged = New System.Windows.Forms.Label()
        Me.lblLastChanged = New System.Windows.Forms.Label()
        Me._lblEdit_1 = New System.Windows.Forms.Label()
        Me._lblEdit_0 = New System.Windows.Forms.Label()
        Me.cmdGrpZuo = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lvGroup = New Microsoft.VisualBasic.Compatibility.VB6.ListViewArray(Me.components)
        Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.cmdBadge = New System.Windows.Forms.Button()
        Me.cmdForm01 = New System.Windows.Forms.Button()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdHTSPrgChk = New System.Windows.Forms.Button()
        CType(Me.picTemp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.TabStamm.SuspendLayout()
        Me._TabStamm_TabPage0.SuspendLayout()
        CType(Me.picBlacklist1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBlacklist0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picGesperrt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNichtGueltig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._TabStamm_TabPage1.SuspendLayout()
        Me._TabStamm_TabPage2.SuspendLayout()
        Me._TabStamm_TabPage3.SuspendLayout()
        Me._TabStamm_TabPage4.SuspendLayout()
        CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPicUser.SuspendLayout()
        CType(Me.cmdGrpZuo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lvGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'Timer2
        '
        Me.Timer2.Interval = 1
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'cmdPicUser
        '
        Me.cmdPicUser.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPicUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPicUser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPicUser.Image = CType(resources.GetObject("cmdPicUser.Image"), System.Drawing.Image)
        Me.cmdPicUser.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdPicUser.Location = New System.Drawing.Point(8, 50)
        Me.cmdPicUser.Name = "cmdPicUser"
        Me.cmdPicUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPicUser.Size = New System.Drawing.Size(67, 63)
        Me.cmdPicUser.TabIndex = 16
        Me.cmdPicUser.TabStop = False
        Me.cmdPicUser.Text = "cmd PicUser"
        Me.cmdPicUser.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdPicUser.UseVisualStyleBackColor = True
        Me.cmdPicUser.Visible = False
        '
        'picTemp
        '
        Me.picTemp.BackColor = System.Drawing.SystemColors.Control
        Me.picTemp.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTemp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picTemp.Location = New System.Drawing.Point(86, 36)
        Me.picTemp.Name = "picTemp"
        Me.picTemp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTemp.Size = New System.Drawing.Size(50, 20)
        Me.picTemp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picTemp.TabIndex = 40
        Me.picTemp.TabStop = False
        Me.picTemp.Visible = False
        '
        '_txtEdit_1
        '
        Me._txtEdit_1.AutoFocus = False
        Me._txtEdit_1.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_1.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_1, CType(1, Short))
        Me._txtEdit_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_1.Location = New System.Drawing.Point(216, 70)
        Me._txtEdit_1.MaxLength = 40
        Me._txtEdit_1.MaxValue = 0
        Me._txtEdit_1.MinValue = 0
        Me._txtEdit_1.Name = "_txtEdit_1"
        Me._txtEdit_1.SelLength = 0
        Me._txtEdit_1.SelStart = 0
        Me._txtEdit_1.Size = New System.Drawing.Size(133, 20)
        Me._txtEdit_1.TabIndex = 1
        Me._txtEdit_1.ToolTipText = ""
        Me._txtEdit_1.TrimText = False
        '
        '_txtEdit_2
        '
        Me._txtEdit_2.AutoFocus = False
        Me._txtEdit_2.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_2.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_2, CType(2, Short))
        Me._txtEdit_2.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_2.Location = New System.Drawing.Point(350, 70)
        Me._txtEdit_2.MaxLength = 40
        Me._txtEdit_2.MaxValue = 0
        Me._txtEdit_2.MinValue = 0
        Me._txtEdit_2.Name = "_txtEdit_2"
        Me._txtEdit_2.SelLength = 0
        Me._txtEdit_2.SelStart = 0
        Me._txtEdit_2.Size = New System.Drawing.Size(133, 20)
        Me._txtEdit_2.TabIndex = 2
        Me._txtEdit_2.ToolTipText = ""
        Me._txtEdit_2.TrimText = False
        '
        '_txtEdit_3
        '
        Me._txtEdit_3.AutoFocus = False
        Me._txtEdit_3.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_3.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_3.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_3.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_3.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_3, CType(3, Short))
        Me._txtEdit_3.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_3.Location = New System.Drawing.Point(216, 92)
        Me._txtEdit_3.MaxLength = 40
        Me._txtEdit_3.MaxValue = 0
        Me._txtEdit_3.MinValue = 0
        Me._txtEdit_3.Name = "_txtEdit_3"
        Me._txtEdit_3.SelLength = 0
        Me._txtEdit_3.SelStart = 0
        Me._txtEdit_3.Size = New System.Drawing.Size(133, 20)
        Me._txtEdit_3.TabIndex = 4
        Me._txtEdit_3.ToolTipText = ""
        Me._txtEdit_3.TrimText = False
        '
        '_txtEdit_5
        '
        Me._txtEdit_5.AutoFocus = False
        Me._txtEdit_5.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_5.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_5.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_5.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_5.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_5.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_5, CType(5, Short))
        Me._txtEdit_5.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_5.Location = New System.Drawing.Point(216, 136)
        Me._txtEdit_5.MaxValue = 0
        Me._txtEdit_5.MinValue = 0
        Me._txtEdit_5.Name = "_txtEdit_5"
        Me._txtEdit_5.SelLength = 0
        Me._txtEdit_5.SelStart = 0
        Me._txtEdit_5.Size = New System.Drawing.Size(199, 20)
        Me._txtEdit_5.TabIndex = 12
        Me._txtEdit_5.ToolTipText = ""
        Me._txtEdit_5.TrimText = False
        '
        'cmdAbt
        '
        Me.cmdAbt.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAbt.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAbt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAbt.Location = New System.Drawing.Point(416, 137)
        Me.cmdAbt.Name = "cmdAbt"
        Me.cmdAbt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAbt.Size = New System.Drawing.Size(27, 19)
        Me.cmdAbt.TabIndex = 13
        Me.cmdAbt.TabStop = False
        Me.cmdAbt.Text = "??"
        Me.cmdAbt.UseVisualStyleBackColor = True
        '
        '_txtEdit_4
        '
        Me._txtEdit_4.AutoFocus = False
        Me._txtEdit_4.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_4.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_4.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_4.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_4.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_4, CType(4, Short))
        Me._txtEdit_4.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_4.Location = New System.Drawing.Point(216, 114)
        Me._txtEdit_4.MaxValue = 0
        Me._txtEdit_4.MinValue = 0
        Me._txtEdit_4.Name = "_txtEdit_4"
        Me._txtEdit_4.SelLength = 0
        Me._txtEdit_4.SelStart = 0
        Me._txtEdit_4.Size = New System.Drawing.Size(199, 20)
        Me._txtEdit_4.TabIndex = 9
        Me._txtEdit_4.ToolTipText = ""
        Me._txtEdit_4.TrimText = False
        '
        'cmdFkt
        '
        Me.cmdFkt.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFkt.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFkt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFkt.Location = New System.Drawing.Point(416, 115)
        Me.cmdFkt.Name = "cmdFkt"
        Me.cmdFkt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFkt.Size = New System.Drawing.Size(27, 19)
        Me.cmdFkt.TabIndex = 10
        Me.cmdFkt.TabStop = False
        Me.cmdFkt.Text = "??"
        Me.cmdFkt.UseVisualStyleBackColor = True
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.cmdPaste)
        Me.Frame2.Controls.Add(Me.cmdCopy)
        Me.Frame2.Controls.Add(Me.cmdOk)
        Me.Frame2.Controls.Add(Me.cmdEsc)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(492, 36)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(120, 124)
        Me.Frame2.TabIndex = 21
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '
        'cmdPaste
        '
        Me.cmdPaste.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPaste.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPaste.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPaste.Location = New System.Drawing.Point(10, 66)
        Me.cmdPaste.Name = "cmdPaste"
        Me.cmdPaste.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPaste.Size = New System.Drawing.Size(102, 21)
        Me.cmdPaste.TabIndex = 2
        Me.cmdPaste.Text = "cmdPaste"
        Me.cmdPaste.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCopy.Location = New System.Drawing.Point(10, 44)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCopy.Size = New System.Drawing.Size(102, 21)
        Me.cmdCopy.TabIndex = 1
        Me.cmdCopy.Text = "cmdCopy"
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(10, 14)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(102, 25)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(10, 92)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(102, 25)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.lblAction)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(6, 2)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(606, 31)
        Me.Frame1.TabIndex = 15
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'lblAction
        '
        Me.lblAction.BackColor = System.Drawing.SystemColors.Control
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAction.Location = New System.Drawing.Point(8, 12)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(592, 15)
        Me.lblAction.TabIndex = 0
        Me.lblAction.Text = "lblAction"
        Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblAction.UseMnemonic = False
        '
        '_txtEdit_0
        '
        Me._txtEdit_0.AutoFocus = False
        Me._txtEdit_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_0.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_0.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
        Me._txtEdit_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_0.Location = New System.Drawing.Point(216, 46)
        Me._txtEdit_0.MaxValue = 0
        Me._txtEdit_0.MinValue = 0
        Me._txtEdit_0.Name = "_txtEdit_0"
        Me._txtEdit_0.SelLength = 0
        Me._txtEdit_0.SelStart = 0
        Me._txtEdit_0.Size = New System.Drawing.Size(45, 20)
        Me._txtEdit_0.TabIndex = 18
        Me._txtEdit_0.TabStop = False
        Me._txtEdit_0.ToolTipText = ""
        Me._txtEdit_0.TrimText = False
        '
        'TabStamm
        '
        Me.TabStamm.Controls.Add(Me._TabStamm_TabPage0)
        Me.TabStamm.Controls.Add(Me._TabStamm_TabPage1)
        Me.TabStamm.Controls.Add(Me._TabStamm_TabPage2)
        Me.TabStamm.Controls.Add(Me._TabStamm_TabPage3)
        Me.TabStamm.Controls.Add(Me._TabStamm_TabPage4)
        Me.TabStamm.ItemSize = New System.Drawing.Size(42, 18)
        Me.TabStamm.Location = New System.Drawing.Point(6, 168)
        Me.TabStamm.Name = "TabStamm"
        Me.TabStamm.SelectedIndex = 0
        Me.TabStamm.Size = New System.Drawing.Size(610, 275)
        Me.TabStamm.TabIndex = 14
        '
        '_TabStamm_TabPage0
        '
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_19)
        Me._TabStamm_TabPage0.Controls.Add(Me.chkExtensionParticipation)
        Me._TabStamm_TabPage0.Controls.Add(Me.llMaxGU)
        Me._TabStamm_TabPage0.Controls.Add(Me._txtEdit_11)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_8)
        Me._TabStamm_TabPage0.Controls.Add(Me._txtEdit_10)
        Me._TabStamm_TabPage0.Controls.Add(Me._txtEdit_9)
        Me._TabStamm_TabPage0.Controls.Add(Me._txtEdit_8)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_7)
        Me._TabStamm_TabPage0.Controls.Add(Me.txtBemerk)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_9)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_18)
        Me._TabStamm_TabPage0.Controls.Add(Me.picBlacklist1)
        Me._TabStamm_TabPage0.Controls.Add(Me.picBlacklist0)
        Me._TabStamm_TabPage0.Controls.Add(Me.cmdGUX)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_6)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_16)
        Me._TabStamm_TabPage0.Controls.Add(Me.chkGesperrt)
        Me._TabStamm_TabPage0.Controls.Add(Me.picGesperrt)
        Me._TabStamm_TabPage0.Controls.Add(Me._txtEdit_7)
        Me._TabStamm_TabPage0.Controls.Add(Me.picNichtGueltig)
        Me._TabStamm_TabPage0.Controls.Add(Me._txtEdit_6)
        Me._TabStamm_TabPage0.Controls.Add(Me.chkZEBuc)
        Me._TabStamm_TabPage0.Controls.Add(Me.cbDADZ)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_15)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_5)
        Me._TabStamm_TabPage0.Controls.Add(Me._lblEdit_17)
        Me._TabStamm_TabPage0.Controls.Add(Me.chkSetToFF)
        Me._TabStamm_TabPage0.Controls.Add(Me.lblBLDatum)
        Me._TabStamm_TabPage0.Controls.Add(Me.lblTrsProgGU)
        Me._TabStamm_TabPage0.Location = New System.Drawing.Point(4, 22)
        Me._TabStamm_TabPage0.Name = "_TabStamm_TabPage0"
        Me._TabStamm_TabPage0.Size = New System.Drawing.Size(602, 249)
        Me._TabStamm_TabPage0.TabIndex = 0
        Me._TabStamm_TabPage0.Tag = "TAB_DATA"
        Me._TabStamm_TabPage0.Text = "card properties"
        '
        '_lblEdit_19
        '
        Me._lblEdit_19.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_19.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_19, CType(19, Short))
        Me._lblEdit_19.Location = New System.Drawing.Point(20, 152)
        Me._lblEdit_19.Name = "_lblEdit_19"
        Me._lblEdit_19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_19.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_19.TabIndex = 58
        Me._lblEdit_19.Text = "lblEdit(19)"
        Me._lblEdit_19.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_19.UseMnemonic = False
        Me._lblEdit_19.Visible = False
        '
        'chkExtensionParticipation
        '
        Me.chkExtensionParticipation.BackColor = System.Drawing.SystemColors.Control
        Me.chkExtensionParticipation.Checked = True
        Me.chkExtensionParticipation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExtensionParticipation.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkExtensionParticipation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkExtensionParticipation.Location = New System.Drawing.Point(174, 151)
        Me.chkExtensionParticipation.Name = "chkExtensionParticipation"
        Me.chkExtensionParticipation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkExtensionParticipation.Size = New System.Drawing.Size(289, 17)
        Me.chkExtensionParticipation.TabIndex = 59
        Me.chkExtensionParticipation.Text = "CheckBox1"
        Me.chkExtensionParticipation.UseVisualStyleBackColor = False
        Me.chkExtensionParticipation.Visible = False
        '
        'llMaxGU
        '
        Me.llMaxGU.AutoSize = True
        Me.llMaxGU.Location = New System.Drawing.Point(438, 125)
        Me.llMaxGU.Name = "llMaxGU"
        Me.llMaxGU.Size = New System.Drawing.Size(47, 13)
        Me.llMaxGU.TabIndex = 57
        Me.llMaxGU.TabStop = True
        Me.llMaxGU.Text = "llMaxGU"
        '
        '_txtEdit_11
        '
        Me._txtEdit_11.AutoFocus = False
        Me._txtEdit_11.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_11.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_11.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_11.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_11.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_11.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_11, CType(11, Short))
        Me._txtEdit_11.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcArray
        Me._txtEdit_11.Location = New System.Drawing.Point(372, 122)
        Me._txtEdit_11.MaxLength = 5
        Me._txtEdit_11.MaxValue = 0
        Me._txtEdit_11.MinValue = 0
        Me._txtEdit_11.Name = "_txtEdit_11"
        Me._txtEdit_11.SelLength = 0
        Me._txtEdit_11.SelStart = 0
        Me._txtEdit_11.Size = New System.Drawing.Size(37, 20)
        Me._txtEdit_11.TabIndex = 18
        Me._txtEdit_11.ToolTipText = ""
        Me._txtEdit_11.TrimText = False
        '
        '_lblEdit_8
        '
        Me._lblEdit_8.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_8, CType(8, Short))
        Me._lblEdit_8.Location = New System.Drawing.Point(278, 125)
        Me._lblEdit_8.Name = "_lblEdit_8"
        Me._lblEdit_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_8.Size = New System.Drawing.Size(24, 17)
        Me._lblEdit_8.TabIndex = 16
        Me._lblEdit_8.Text = "e(8)"
        Me._lblEdit_8.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_8.UseMnemonic = False
        '
        '_txtEdit_10
        '
        Me._txtEdit_10.AutoFocus = False
        Me._txtEdit_10.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_10.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_10.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_10.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_10.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_10.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_10, CType(10, Short))
        Me._txtEdit_10.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
        Me._txtEdit_10.Location = New System.Drawing.Point(306, 122)
        Me._txtEdit_10.MaxLength = 10
        Me._txtEdit_10.MaxValue = 0
        Me._txtEdit_10.MinValue = 0
        Me._txtEdit_10.Name = "_txtEdit_10"
        Me._txtEdit_10.SelLength = 0
        Me._txtEdit_10.SelStart = 0
        Me._txtEdit_10.Size = New System.Drawing.Size(65, 20)
        Me._txtEdit_10.TabIndex = 17
        Me._txtEdit_10.ToolTipText = ""
        Me._txtEdit_10.TrimText = False
        '
        '_txtEdit_9
        '
        Me._txtEdit_9.AutoFocus = False
        Me._txtEdit_9.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_9.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_9.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_9.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_9.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_9.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_9, CType(9, Short))
        Me._txtEdit_9.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcArray
        Me._txtEdit_9.Location = New System.Drawing.Point(240, 122)
        Me._txtEdit_9.MaxLength = 5
        Me._txtEdit_9.MaxValue = 0
        Me._txtEdit_9.MinValue = 0
        Me._txtEdit_9.Name = "_txtEdit_9"
        Me._txtEdit_9.SelLength = 0
        Me._txtEdit_9.SelStart = 0
        Me._txtEdit_9.Size = New System.Drawing.Size(37, 20)
        Me._txtEdit_9.TabIndex = 15
        Me._txtEdit_9.ToolTipText = ""
        Me._txtEdit_9.TrimText = False
        '
        '_txtEdit_8
        '
        Me._txtEdit_8.AutoFocus = False
        Me._txtEdit_8.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_8.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_8.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_8.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_8.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_8.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_8, CType(8, Short))
        Me._txtEdit_8.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
        Me._txtEdit_8.Location = New System.Drawing.Point(174, 122)
        Me._txtEdit_8.MaxLength = 10
        Me._txtEdit_8.MaxValue = 0
        Me._txtEdit_8.MinValue = 0
        Me._txtEdit_8.Name = "_txtEdit_8"
        Me._txtEdit_8.SelLength = 0
        Me._txtEdit_8.SelStart = 0
        Me._txtEdit_8.Size = New System.Drawing.Size(65, 20)
        Me._txtEdit_8.TabIndex = 14
        Me._txtEdit_8.ToolTipText = ""
        Me._txtEdit_8.TrimText = False
        '
        '_lblEdit_7
        '
        Me._lblEdit_7.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_7, CType(7, Short))
        Me._lblEdit_7.Location = New System.Drawing.Point(20, 125)
        Me._lblEdit_7.Name = "_lblEdit_7"
        Me._lblEdit_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_7.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_7.TabIndex = 13
        Me._lblEdit_7.Text = "lblEdit(7)"
        Me._lblEdit_7.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_7.UseMnemonic = False
        '
        'txtBemerk
        '
        Me.txtBemerk.BackColor = System.Drawing.Color.Ivory
        Me.txtBemerk.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtBemerk.DetectUrls = False
        Me.txtBemerk.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtBemerk.Location = New System.Drawing.Point(174, 197)
        Me.txtBemerk.MaxLength = 400
        Me.txtBemerk.Name = "txtBemerk"
        Me.txtBemerk.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtBemerk.Size = New System.Drawing.Size(370, 42)
        Me.txtBemerk.TabIndex = 21
        Me.txtBemerk.Text = ""
        '
        '_lblEdit_9
        '
        Me._lblEdit_9.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_9, CType(9, Short))
        Me._lblEdit_9.Location = New System.Drawing.Point(18, 197)
        Me._lblEdit_9.Name = "_lblEdit_9"
        Me._lblEdit_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_9.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_9.TabIndex = 20
        Me._lblEdit_9.Text = "lblEdit(9)"
        Me._lblEdit_9.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_9.UseMnemonic = False
        '
        '_lblEdit_18
        '
        Me._lblEdit_18.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_18.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._lblEdit_18.ForeColor = System.Drawing.Color.Maroon
        Me.lblEdit.SetIndex(Me._lblEdit_18, CType(18, Short))
        Me._lblEdit_18.Location = New System.Drawing.Point(18, 171)
        Me._lblEdit_18.Name = "_lblEdit_18"
        Me._lblEdit_18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_18.Size = New System.Drawing.Size(244, 14)
        Me._lblEdit_18.TabIndex = 2
        Me._lblEdit_18.Text = "lblEdit(18)"
        Me._lblEdit_18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._lblEdit_18.UseMnemonic = False
        Me._lblEdit_18.Visible = False
        '
        'picBlacklist1
        '
        Me.picBlacklist1.BackColor = System.Drawing.SystemColors.Control
        Me.picBlacklist1.Cursor = System.Windows.Forms.Cursors.Default
        Me.picBlacklist1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picBlacklist1.Image = CType(resources.GetObject("picBlacklist1.Image"), System.Drawing.Image)
        Me.picBlacklist1.Location = New System.Drawing.Point(510, 52)
        Me.picBlacklist1.Name = "picBlacklist1"
        Me.picBlacklist1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picBlacklist1.Size = New System.Drawing.Size(32, 32)
        Me.picBlacklist1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBlacklist1.TabIndex = 55
        Me.picBlacklist1.TabStop = False
        Me.picBlacklist1.Visible = False
        '
        'picBlacklist0
        '
        Me.picBlacklist0.BackColor = System.Drawing.SystemColors.Control
        Me.picBlacklist0.Cursor = System.Windows.Forms.Cursors.Default
        Me.picBlacklist0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picBlacklist0.Image = CType(resources.GetObject("picBlacklist0.Image"), System.Drawing.Image)
        Me.picBlacklist0.Location = New System.Drawing.Point(510, 86)
        Me.picBlacklist0.Name = "picBlacklist0"
        Me.picBlacklist0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picBlacklist0.Size = New System.Drawing.Size(32, 32)
        Me.picBlacklist0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBlacklist0.TabIndex = 54
        Me.picBlacklist0.TabStop = False
        Me.picBlacklist0.Visible = False
        '
        'cmdGUX
        '
        Me.cmdGUX.Location = New System.Drawing.Point(448, 122)
        Me.cmdGUX.Name = "cmdGUX"
        Me.cmdGUX.Size = New System.Drawing.Size(96, 22)
        Me.cmdGUX.TabIndex = 19
        Me.cmdGUX.Text = "cmdGUX"
        Me.cmdGUX.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdGUX.UseVisualStyleBackColor = True
        Me.cmdGUX.Visible = False
        '
        '_lblEdit_6
        '
        Me._lblEdit_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_6, CType(6, Short))
        Me._lblEdit_6.Location = New System.Drawing.Point(20, 103)
        Me._lblEdit_6.Name = "_lblEdit_6"
        Me._lblEdit_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_6.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_6.TabIndex = 10
        Me._lblEdit_6.Text = "lblEdit(6)"
        Me._lblEdit_6.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_6.UseMnemonic = False
        '
        '_lblEdit_16
        '
        Me._lblEdit_16.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_16.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_16, CType(16, Short))
        Me._lblEdit_16.Location = New System.Drawing.Point(20, 81)
        Me._lblEdit_16.Name = "_lblEdit_16"
        Me._lblEdit_16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_16.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_16.TabIndex = 8
        Me._lblEdit_16.Text = "lblEdit(16)"
        Me._lblEdit_16.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_16.UseMnemonic = False
        Me._lblEdit_16.Visible = False
        '
        'chkGesperrt
        '
        Me.chkGesperrt.BackColor = System.Drawing.SystemColors.Control
        Me.chkGesperrt.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkGesperrt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkGesperrt.Location = New System.Drawing.Point(176, 102)
        Me.chkGesperrt.Name = "chkGesperrt"
        Me.chkGesperrt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkGesperrt.Size = New System.Drawing.Size(289, 17)
        Me.chkGesperrt.TabIndex = 11
        Me.chkGesperrt.Text = "chkGesperrt"
        Me.chkGesperrt.UseVisualStyleBackColor = False
        '
        'picGesperrt
        '
        Me.picGesperrt.BackColor = System.Drawing.SystemColors.Control
        Me.picGesperrt.Cursor = System.Windows.Forms.Cursors.Default
        Me.picGesperrt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picGesperrt.Image = CType(resources.GetObject("picGesperrt.Image"), System.Drawing.Image)
        Me.picGesperrt.Location = New System.Drawing.Point(476, 86)
        Me.picGesperrt.Name = "picGesperrt"
        Me.picGesperrt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picGesperrt.Size = New System.Drawing.Size(32, 32)
        Me.picGesperrt.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picGesperrt.TabIndex = 52
        Me.picGesperrt.TabStop = False
        Me.picGesperrt.Visible = False
        '
        '_txtEdit_7
        '
        Me._txtEdit_7.AutoFocus = False
        Me._txtEdit_7.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_7.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_7.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_7.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_7.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_7.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_7, CType(7, Short))
        Me._txtEdit_7.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_7.Location = New System.Drawing.Point(174, 34)
        Me._txtEdit_7.MaxValue = 0
        Me._txtEdit_7.MinValue = 0
        Me._txtEdit_7.Name = "_txtEdit_7"
        Me._txtEdit_7.SelLength = 0
        Me._txtEdit_7.SelStart = 0
        Me._txtEdit_7.Size = New System.Drawing.Size(246, 20)
        Me._txtEdit_7.TabIndex = 4
        Me._txtEdit_7.ToolTipText = ""
        Me._txtEdit_7.TrimText = False
        '
        'picNichtGueltig
        '
        Me.picNichtGueltig.BackColor = System.Drawing.SystemColors.Control
        Me.picNichtGueltig.Cursor = System.Windows.Forms.Cursors.Default
        Me.picNichtGueltig.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picNichtGueltig.Image = CType(resources.GetObject("picNichtGueltig.Image"), System.Drawing.Image)
        Me.picNichtGueltig.Location = New System.Drawing.Point(410, 116)
        Me.picNichtGueltig.Name = "picNichtGueltig"
        Me.picNichtGueltig.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picNichtGueltig.Size = New System.Drawing.Size(27, 29)
        Me.picNichtGueltig.TabIndex = 53
        Me.picNichtGueltig.TabStop = False
        Me.picNichtGueltig.Visible = False
        '
        '_txtEdit_6
        '
        Me._txtEdit_6.AutoFocus = False
        Me._txtEdit_6.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_6.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_6.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_6.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_6.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_6.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_6, CType(6, Short))
        Me._txtEdit_6.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtEdit_6.Location = New System.Drawing.Point(174, 12)
        Me._txtEdit_6.MaxLength = 20
        Me._txtEdit_6.MaxValue = 0
        Me._txtEdit_6.MinValue = 0
        Me._txtEdit_6.Name = "_txtEdit_6"
        Me._txtEdit_6.SelLength = 0
        Me._txtEdit_6.SelStart = 0
        Me._txtEdit_6.Size = New System.Drawing.Size(137, 20)
        Me._txtEdit_6.TabIndex = 1
        Me._txtEdit_6.ToolTipText = ""
        Me._txtEdit_6.TrimText = False
        '
        'chkZEBuc
        '
        Me.chkZEBuc.BackColor = System.Drawing.SystemColors.Control
        Me.chkZEBuc.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkZEBuc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkZEBuc.Location = New System.Drawing.Point(176, 80)
        Me.chkZEBuc.Name = "chkZEBuc"
        Me.chkZEBuc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkZEBuc.Size = New System.Drawing.Size(289, 17)
        Me.chkZEBuc.TabIndex = 9
        Me.chkZEBuc.Text = "chkZEBuc"
        Me.chkZEBuc.UseVisualStyleBackColor = False
        Me.chkZEBuc.Visible = False
        '
        'cbDADZ
        '
        Me.cbDADZ.AutoFocus = False
        Me.cbDADZ.BackColor = System.Drawing.Color.Ivory
        Me.cbDADZ.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbDADZ.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbDADZ.ListIndex = -1
        Me.cbDADZ.Location = New System.Drawing.Point(174, 56)
        Me.cbDADZ.Name = "cbDADZ"
        Me.cbDADZ.Size = New System.Drawing.Size(271, 21)
        Me.cbDADZ.TabIndex = 7
        Me.cbDADZ.ToolTipText = ""
        Me.cbDADZ.TrimText = False
        Me.cbDADZ.Visible = False
        '
        '_lblEdit_15
        '
        Me._lblEdit_15.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_15.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_15, CType(15, Short))
        Me._lblEdit_15.Location = New System.Drawing.Point(20, 15)
        Me._lblEdit_15.Name = "_lblEdit_15"
        Me._lblEdit_15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_15.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_15.TabIndex = 0
        Me._lblEdit_15.Text = "lblEdit(15)"
        Me._lblEdit_15.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_15.UseMnemonic = False
        '
        '_lblEdit_5
        '
        Me._lblEdit_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblEdit.SetIndex(Me._lblEdit_5, CType(5, Short))
        Me._lblEdit_5.Location = New System.Drawing.Point(20, 37)
        Me._lblEdit_5.Name = "_lblEdit_5"
        Me._lblEdit_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_5.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_5.TabIndex = 3
        Me._lblEdit_5.Text = "lblEdit(5)"
        Me._lblEdit_5.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_5.UseMnemonic = False
        '
        '_lblEdit_17
        '
        Me._lblEdit_17.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_17.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_17, CType(17, Short))
        Me._lblEdit_17.Location = New System.Drawing.Point(20, 59)
        Me._lblEdit_17.Name = "_lblEdit_17"
        Me._lblEdit_17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_17.Size = New System.Drawing.Size(150, 17)
        Me._lblEdit_17.TabIndex = 6
        Me._lblEdit_17.Text = "lblEdit(17)"
        Me._lblEdit_17.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_17.UseMnemonic = False
        Me._lblEdit_17.Visible = False
        '
        'chkSetToFF
        '
        Me.chkSetToFF.BackColor = System.Drawing.SystemColors.Control
        Me.chkSetToFF.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSetToFF.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSetToFF.Location = New System.Drawing.Point(428, 30)
        Me.chkSetToFF.Name = "chkSetToFF"
        Me.chkSetToFF.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSetToFF.Size = New System.Drawing.Size(167, 31)
        Me.chkSetToFF.TabIndex = 5
        Me.chkSetToFF.Text = "chkSetToFF"
        Me.chkSetToFF.UseVisualStyleBackColor = False
        Me.chkSetToFF.Visible = False
        '
        'lblBLDatum
        '
        Me.lblBLDatum.BackColor = System.Drawing.SystemColors.Control
        Me.lblBLDatum.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBLDatum.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBLDatum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblBLDatum.Location = New System.Drawing.Point(544, 90)
        Me.lblBLDatum.Name = "lblBLDatum"
        Me.lblBLDatum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBLDatum.Size = New System.Drawing.Size(54, 28)
        Me.lblBLDatum.TabIndex = 12
        Me.lblBLDatum.Text = "12.01.2007 14:54"
        Me.lblBLDatum.UseMnemonic = False
        Me.lblBLDatum.Visible = False
        '
        'lblTrsProgGU
        '
        Me.lblTrsProgGU.BackColor = System.Drawing.SystemColors.Control
        Me.lblTrsProgGU.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTrsProgGU.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblTrsProgGU.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTrsProgGU.Location = New System.Drawing.Point(303, 171)
        Me.lblTrsProgGU.Name = "lblTrsProgGU"
        Me.lblTrsProgGU.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTrsProgGU.Size = New System.Drawing.Size(260, 14)
        Me.lblTrsProgGU.TabIndex = 56
        Me.lblTrsProgGU.Text = "04.02.2007 08:10"
        Me.lblTrsProgGU.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTrsProgGU.UseMnemonic = False
        Me.lblTrsProgGU.Visible = False
        '
        '_TabStamm_TabPage1
        '
        Me._TabStamm_TabPage1.Controls.Add(Me._cmdGrpZuo_1)
        Me._TabStamm_TabPage1.Controls.Add(Me._cmdGrpZuo_0)
        Me._TabStamm_TabPage1.Controls.Add(Me._lvGroup_1)
        Me._TabStamm_TabPage1.Controls.Add(Me._lvGroup_0)
        Me._TabStamm_TabPage1.Controls.Add(Me._lblEdit_11)
        Me._TabStamm_TabPage1.Controls.Add(Me._lblEdit_12)
        Me._TabStamm_TabPage1.Location = New System.Drawing.Point(4, 22)
        Me._TabStamm_TabPage1.Name = "_TabStamm_TabPage1"
        Me._TabStamm_TabPage1.Size = New System.Drawing.Size(602, 249)
        Me._TabStamm_TabPage1.TabIndex = 1
        Me._TabStamm_TabPage1.Tag = "TAB_GROUP"
        Me._TabStamm_TabPage1.Text = "grp/sp rights"
        '
        '_cmdGrpZuo_1
        '
        Me._cmdGrpZuo_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdGrpZuo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdGrpZuo_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdGrpZuo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdGrpZuo_1.Image = CType(resources.GetObject("_cmdGrpZuo_1.Image"), System.Drawing.Image)
        Me._cmdGrpZuo_1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdGrpZuo.SetIndex(Me._cmdGrpZuo_1, CType(1, Short))
        Me._cmdGrpZuo_1.Location = New System.Drawing.Point(280, 118)
        Me._cmdGrpZuo_1.Name = "_cmdGrpZuo_1"
        Me._cmdGrpZuo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdGrpZuo_1.Size = New System.Drawing.Size(41, 57)
        Me._cmdGrpZuo_1.TabIndex = 5
        Me._cmdGrpZuo_1.Text = "GrpZuo"
        Me._cmdGrpZuo_1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdGrpZuo_1.UseVisualStyleBackColor = True
        '
        '_cmdGrpZuo_0
        '
        Me._cmdGrpZuo_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdGrpZuo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdGrpZuo_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdGrpZuo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdGrpZuo_0.Image = CType(resources.GetObject("_cmdGrpZuo_0.Image"), System.Drawing.Image)
        Me._cmdGrpZuo_0.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdGrpZuo.SetIndex(Me._cmdGrpZuo_0, CType(0, Short))
        Me._cmdGrpZuo_0.Location = New System.Drawing.Point(280, 58)
        Me._cmdGrpZuo_0.Name = "_cmdGrpZuo_0"
        Me._cmdGrpZuo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdGrpZuo_0.Size = New System.Drawing.Size(41, 57)
        Me._cmdGrpZuo_0.TabIndex = 4
        Me._cmdGrpZuo_0.Text = "GrpZuo"
        Me._cmdGrpZuo_0.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdGrpZuo_0.UseVisualStyleBackColor = True
        '
        '_lvGroup_1
        '
        Me._lvGroup_1.AllowControlA = True
        Me._lvGroup_1.AllowDetectSubItem = True
        Me._lvGroup_1.AllowDrag = False
        Me._lvGroup_1.AutoFocus = False
        Me._lvGroup_1.BackColor = System.Drawing.Color.Ivory
        Me._lvGroup_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._lvGroup_1.DisableBackColorAutoSet = False
        Me._lvGroup_1.DisplayFind = True
        Me._lvGroup_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._lvGroup_1.FullRowSelect = True
        Me._lvGroup_1.HideSelection = False
        Me._lvGroup_1.Icons = Nothing
        Me.lvGroup.SetIndex(Me._lvGroup_1, CType(1, Short))
        Me._lvGroup_1.lKey = Nothing
        Me._lvGroup_1.Location = New System.Drawing.Point(8, 30)
        Me._lvGroup_1.Name = "_lvGroup_1"
        Me._lvGroup_1.Size = New System.Drawing.Size(270, 209)
        Me._lvGroup_1.SmallIcons = Nothing
        Me._lvGroup_1.SortKey = -1
        Me._lvGroup_1.TabIndex = 1
        Me._lvGroup_1.ToolTipText = ""
        Me._lvGroup_1.UseCompatibleStateImageBehavior = False
        Me._lvGroup_1.View = System.Windows.Forms.View.Details
        '
        '_lvGroup_0
        '
        Me._lvGroup_0.AllowControlA = True
        Me._lvGroup_0.AllowDetectSubItem = True
        Me._lvGroup_0.AllowDrag = False
        Me._lvGroup_0.AutoFocus = False
        Me._lvGroup_0.BackColor = System.Drawing.Color.Ivory
        Me._lvGroup_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._lvGroup_0.DisableBackColorAutoSet = False
        Me._lvGroup_0.DisplayFind = True
        Me._lvGroup_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._lvGroup_0.FullRowSelect = True
        Me._lvGroup_0.HideSelection = False
        Me._lvGroup_0.Icons = Nothing
        Me.lvGroup.SetIndex(Me._lvGroup_0, CType(0, Short))
        Me._lvGroup_0.lKey = Nothing
        Me._lvGroup_0.Location = New System.Drawing.Point(322, 30)
        Me._lvGroup_0.Name = "_lvGroup_0"
        Me._lvGroup_0.Size = New System.Drawing.Size(270, 209)
        Me._lvGroup_0.SmallIcons = Nothing
        Me._lvGroup_0.SortKey = -1
        Me._lvGroup_0.TabIndex = 3
        Me._lvGroup_0.ToolTipText = ""
        Me._lvGroup_0.UseCompatibleStateImageBehavior = False
        Me._lvGroup_0.View = System.Windows.Forms.View.Details
        '
        '_lblEdit_11
        '
        Me._lblEdit_11.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_11, CType(11, Short))
        Me._lblEdit_11.Location = New System.Drawing.Point(10, 14)
        Me._lblEdit_11.Name = "_lblEdit_11"
        Me._lblEdit_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_11.Size = New System.Drawing.Size(256, 13)
        Me._lblEdit_11.TabIndex = 0
        Me._lblEdit_11.Text = "lblEdit(12)"
        Me._lblEdit_11.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_11.UseMnemonic = False
        '
        '_lblEdit_12
        '
        Me._lblEdit_12.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_12, CType(12, Short))
        Me._lblEdit_12.Location = New System.Drawing.Point(324, 14)
        Me._lblEdit_12.Name = "_lblEdit_12"
        Me._lblEdit_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_12.Size = New System.Drawing.Size(256, 13)
        Me._lblEdit_12.TabIndex = 2
        Me._lblEdit_12.Text = "lblEdit(13)"
        Me._lblEdit_12.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_12.UseMnemonic = False
        '
        '_TabStamm_TabPage2
        '
        Me._TabStamm_TabPage2.Controls.Add(Me.cmdABZuo)
        Me._TabStamm_TabPage2.Controls.Add(Me.lvZzone)
        Me._TabStamm_TabPage2.Controls.Add(Me.lvRechte)
        Me._TabStamm_TabPage2.Controls.Add(Me.cmdZzoneZuo)
        Me._TabStamm_TabPage2.Controls.Add(Me.cbZzone)
        Me._TabStamm_TabPage2.Controls.Add(Me.lstSort)
        Me._TabStamm_TabPage2.Controls.Add(Me.cmdSBitsZuo)
        Me._TabStamm_TabPage2.Location = New System.Drawing.Point(4, 22)
        Me._TabStamm_TabPage2.Name = "_TabStamm_TabPage2"
        Me._TabStamm_TabPage2.Size = New System.Drawing.Size(602, 249)
        Me._TabStamm_TabPage2.TabIndex = 2
        Me._TabStamm_TabPage2.Tag = "TAB_ZRECHTE"
        Me._TabStamm_TabPage2.Text = "indiv. rights"
        '
        'cmdABZuo
        '
        Me.cmdABZuo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdABZuo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdABZuo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdABZuo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdABZuo.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdABZuo.Location = New System.Drawing.Point(324, 217)
        Me.cmdABZuo.Name = "cmdABZuo"
        Me.cmdABZuo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdABZuo.Size = New System.Drawing.Size(34, 23)
        Me.cmdABZuo.TabIndex = 6
        Me.cmdABZuo.Text = "A-B"
        Me.cmdABZuo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdABZuo.UseVisualStyleBackColor = True
        Me.cmdABZuo.Visible = False
        '
        'lvZzone
        '
        Me.lvZzone.AllowControlA = True
        Me.lvZzone.AllowDetectSubItem = True
        Me.lvZzone.AllowDrag = False
        Me.lvZzone.AutoFocus = False
        Me.lvZzone.BackColor = System.Drawing.Color.Ivory
        Me.lvZzone.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvZzone.DisableBackColorAutoSet = False
        Me.lvZzone.DisplayFind = True
        Me.lvZzone.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvZzone.FullRowSelect = True
        Me.lvZzone.HideSelection = False
        Me.lvZzone.Icons = Nothing
        Me.lvZzone.lKey = Nothing
        Me.lvZzone.Location = New System.Drawing.Point(368, 8)
        Me.lvZzone.MultiSelect = False
        Me.lvZzone.Name = "lvZzone"
        Me.lvZzone.Size = New System.Drawing.Size(223, 231)
        Me.lvZzone.SmallIcons = Nothing
        Me.lvZzone.SortKey = -1
        Me.lvZzone.TabIndex = 1
        Me.lvZzone.ToolTipText = ""
        Me.lvZzone.UseCompatibleStateImageBehavior = False
        Me.lvZzone.View = System.Windows.Forms.View.Details
        '
        'lvRechte
        '
        Me.lvRechte.AllowControlA = True
        Me.lvRechte.AllowDetectSubItem = True
        Me.lvRechte.AllowDrag = False
        Me.lvRechte.AutoFocus = False
        Me.lvRechte.BackColor = System.Drawing.Color.Ivory
        Me.lvRechte.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvRechte.DisableBackColorAutoSet = False
        Me.lvRechte.DisplayFind = True
        Me.lvRechte.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvRechte.FullRowSelect = True
        Me.lvRechte.HideSelection = False
        Me.lvRechte.Icons = Nothing
        Me.lvRechte.lKey = Nothing
        Me.lvRechte.Location = New System.Drawing.Point(8, 8)
        Me.lvRechte.Name = "lvRechte"
        Me.lvRechte.Size = New System.Drawing.Size(315, 231)
        Me.lvRechte.SmallIcons = Nothing
        Me.lvRechte.SortKey = -1
        Me.lvRechte.TabIndex = 0
        Me.lvRechte.ToolTipText = ""
        Me.lvRechte.UseCompatibleStateImageBehavior = False
        Me.lvRechte.View = System.Windows.Forms.View.Details
        '
        'cmdZzoneZuo
        '
        Me.cmdZzoneZuo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZzoneZuo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZzoneZuo.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdZzoneZuo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZzoneZuo.Image = CType(resources.GetObject("cmdZzoneZuo.Image"), System.Drawing.Image)
        Me.cmdZzoneZuo.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdZzoneZuo.Location = New System.Drawing.Point(326, 74)
        Me.cmdZzoneZuo.Name = "cmdZzoneZuo"
        Me.cmdZzoneZuo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZzoneZuo.Size = New System.Drawing.Size(41, 57)
        Me.cmdZzoneZuo.TabIndex = 3
        Me.cmdZzoneZuo.Text = "Zzuo"
        Me.cmdZzoneZuo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdZzoneZuo.UseVisualStyleBackColor = True
        '
        'cbZzone
        '
        Me.cbZzone.AutoFocus = False
        Me.cbZzone.BackColor = System.Drawing.Color.Ivory
        Me.cbZzone.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbZzone.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbZzone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbZzone.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbZzone.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbZzone.ListIndex = -1
        Me.cbZzone.Location = New System.Drawing.Point(338, 40)
        Me.cbZzone.Name = "cbZzone"
        Me.cbZzone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbZzone.Size = New System.Drawing.Size(97, 21)
        Me.cbZzone.TabIndex = 2
        Me.cbZzone.TabStop = False
        Me.cbZzone.ToolTipText = ""
        Me.cbZzone.TrimText = False
        Me.cbZzone.Visible = False
        '
        'lstSort
        '
        Me.lstSort.AutoFocus = False
        Me.lstSort.BackColor = System.Drawing.SystemColors.Window
        Me.lstSort.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstSort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSort.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstSort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSort.ListIndex = -1
        Me.lstSort.Location = New System.Drawing.Point(256, 156)
        Me.lstSort.Name = "lstSort"
        Me.lstSort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSort.Size = New System.Drawing.Size(83, 17)
        Me.lstSort.Sorted = True
        Me.lstSort.TabIndex = 4
        Me.lstSort.TabStop = False
        Me.lstSort.ToolTipText = ""
        Me.lstSort.Visible = False
        '
        'cmdSBitsZuo
        '
        Me.cmdSBitsZuo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSBitsZuo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSBitsZuo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSBitsZuo.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSBitsZuo.Location = New System.Drawing.Point(324, 193)
        Me.cmdSBitsZuo.Name = "cmdSBitsZuo"
        Me.cmdSBitsZuo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSBitsZuo.Size = New System.Drawing.Size(34, 23)
        Me.cmdSBitsZuo.TabIndex = 5
        Me.cmdSBitsZuo.Text = "<+>"
        Me.cmdSBitsZuo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSBitsZuo.UseVisualStyleBackColor = True
        Me.cmdSBitsZuo.Visible = False
        '
        '_TabStamm_TabPage3
        '
        Me._TabStamm_TabPage3.Controls.Add(Me._lblEdit_13)
        Me._TabStamm_TabPage3.Controls.Add(Me.lvAufenthalt)
        Me._TabStamm_TabPage3.Location = New System.Drawing.Point(4, 22)
        Me._TabStamm_TabPage3.Name = "_TabStamm_TabPage3"
        Me._TabStamm_TabPage3.Size = New System.Drawing.Size(602, 249)
        Me._TabStamm_TabPage3.TabIndex = 3
        Me._TabStamm_TabPage3.Tag = "TAB_AUFENTHALT"
        Me._TabStamm_TabPage3.Text = "last access"
        '
        '_lblEdit_13
        '
        Me._lblEdit_13.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_13.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_13, CType(13, Short))
        Me._lblEdit_13.Location = New System.Drawing.Point(76, 16)
        Me._lblEdit_13.Name = "_lblEdit_13"
        Me._lblEdit_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_13.Size = New System.Drawing.Size(304, 13)
        Me._lblEdit_13.TabIndex = 0
        Me._lblEdit_13.Text = "lblEdit(13)"
        Me._lblEdit_13.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_13.UseMnemonic = False
        '
        'lvAufenthalt
        '
        Me.lvAufenthalt.AllowControlA = True
        Me.lvAufenthalt.AllowDetectSubItem = True
        Me.lvAufenthalt.AllowDrag = False
        Me.lvAufenthalt.AutoFocus = False
        Me.lvAufenthalt.BackColor = System.Drawing.Color.Ivory
        Me.lvAufenthalt.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvAufenthalt.DisableBackColorAutoSet = False
        Me.lvAufenthalt.DisplayFind = True
        Me.lvAufenthalt.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvAufenthalt.FullRowSelect = True
        Me.lvAufenthalt.HideSelection = False
        Me.lvAufenthalt.Icons = Nothing
        Me.lvAufenthalt.lKey = Nothing
        Me.lvAufenthalt.Location = New System.Drawing.Point(36, 34)
        Me.lvAufenthalt.MultiSelect = False
        Me.lvAufenthalt.Name = "lvAufenthalt"
        Me.lvAufenthalt.Size = New System.Drawing.Size(520, 65)
        Me.lvAufenthalt.SmallIcons = Nothing
        Me.lvAufenthalt.SortKey = -1
        Me.lvAufenthalt.TabIndex = 1
        Me.lvAufenthalt.ToolTipText = ""
        Me.lvAufenthalt.UseCompatibleStateImageBehavior = False
        Me.lvAufenthalt.View = System.Windows.Forms.View.Details
        '
        '_TabStamm_TabPage4
        '
        Me._TabStamm_TabPage4.Controls.Add(Me._lblEdit_14)
        Me._TabStamm_TabPage4.Controls.Add(Me._lblEdit_10)
        Me._TabStamm_TabPage4.Controls.Add(Me.cbMandant)
        Me._TabStamm_TabPage4.Location = New System.Drawing.Point(4, 22)
        Me._TabStamm_TabPage4.Name = "_TabStamm_TabPage4"
        Me._TabStamm_TabPage4.Size = New System.Drawing.Size(602, 249)
        Me._TabStamm_TabPage4.TabIndex = 4
        Me._TabStamm_TabPage4.Tag = "TAB_MANDANT"
        Me._TabStamm_TabPage4.Text = "mandant"
        '
        '_lblEdit_14
        '
        Me._lblEdit_14.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_14.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_14, CType(14, Short))
        Me._lblEdit_14.Location = New System.Drawing.Point(42, 24)
        Me._lblEdit_14.Name = "_lblEdit_14"
        Me._lblEdit_14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_14.Size = New System.Drawing.Size(195, 17)
        Me._lblEdit_14.TabIndex = 0
        Me._lblEdit_14.Text = "lblEdit(14)"
        Me._lblEdit_14.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_14.UseMnemonic = False
        '
        '_lblEdit_10
        '
        Me._lblEdit_10.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_10, CType(10, Short))
        Me._lblEdit_10.Location = New System.Drawing.Point(154, 56)
        Me._lblEdit_10.Name = "_lblEdit_10"
        Me._lblEdit_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_10.Size = New System.Drawing.Size(195, 17)
        Me._lblEdit_10.TabIndex = 2
        Me._lblEdit_10.Text = "lblEdit(10)"
        Me._lblEdit_10.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_10.UseMnemonic = False
        Me._lblEdit_10.Visible = False
        '
        'cbMandant
        '
        Me.cbMandant.AutoFocus = False
        Me.cbMandant.BackColor = System.Drawing.Color.Ivory
        Me.cbMandant.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbMandant.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbMandant.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMandant.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbMandant.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbMandant.ListIndex = -1
        Me.cbMandant.Location = New System.Drawing.Point(242, 20)
        Me.cbMandant.Name = "cbMandant"
        Me.cbMandant.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMandant.Size = New System.Drawing.Size(206, 21)
        Me.cbMandant.Sorted = True
        Me.cbMandant.TabIndex = 1
        Me.cbMandant.ToolTipText = ""
        Me.cbMandant.TrimText = False
        '
        'picUser
        '
        Me.picUser.BackColor = System.Drawing.SystemColors.Control
        Me.picUser.ContextMenuStrip = Me.cmsPicUser
        Me.picUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.picUser.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picUser.InitialImage = CType(resources.GetObject("picUser.InitialImage"), System.Drawing.Image)
        Me.picUser.Location = New System.Drawing.Point(7, 45)
        Me.picUser.Name = "picUser"
        Me.picUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picUser.Size = New System.Drawing.Size(71, 113)
        Me.picUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picUser.TabIndex = 41
        Me.picUser.TabStop = False
        Me.picUser.Visible = False
        '
        'cmsPicUser
        '
        Me.cmsPicUser.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsPicUser_Edit, Me.cmsPicUser_Delete})
        Me.cmsPicUser.Name = "cmsPicUser"
        Me.cmsPicUser.Size = New System.Drawing.Size(107, 48)
        '
        'cmsPicUser_Edit
        '
        Me.cmsPicUser_Edit.Name = "cmsPicUser_Edit"
        Me.cmsPicUser_Edit.Size = New System.Drawing.Size(106, 22)
        Me.cmsPicUser_Edit.Text = "edit"
        '
        'cmsPicUser_Delete
        '
        Me.cmsPicUser_Delete.Image = CType(resources.GetObject("cmsPicUser_Delete.Image"), System.Drawing.Image)
        Me.cmsPicUser_Delete.Name = "cmsPicUser_Delete"
        Me.cmsPicUser_Delete.Size = New System.Drawing.Size(106, 22)
        Me.cmsPicUser_Delete.Text = "delete"
        '
        '_lblEdit_4
        '
        Me._lblEdit_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_4, CType(4, Short))
        Me._lblEdit_4.Location = New System.Drawing.Point(78, 139)
        Me._lblEdit_4.Name = "_lblEdit_4"
        Me._lblEdit_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_4.Size = New System.Drawing.Size(133, 17)
        Me._lblEdit_4.TabIndex = 11
        Me._lblEdit_4.Text = "lblEdit(4)"
        Me._lblEdit_4.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_4.UseMnemonic = False
        '
        '_lblEdit_2
        '
        Me._lblEdit_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_2, CType(2, Short))
        Me._lblEdit_2.Location = New System.Drawing.Point(78, 95)
        Me._lblEdit_2.Name = "_lblEdit_2"
        Me._lblEdit_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_2.Size = New System.Drawing.Size(133, 17)
        Me._lblEdit_2.TabIndex = 3
        Me._lblEdit_2.Text = "lblEdit(2)"
        Me._lblEdit_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_2.UseMnemonic = False
        '
        '_lblEdit_3
        '
        Me._lblEdit_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_3, CType(3, Short))
        Me._lblEdit_3.Location = New System.Drawing.Point(78, 117)
        Me._lblEdit_3.Name = "_lblEdit_3"
        Me._lblEdit_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_3.Size = New System.Drawing.Size(133, 17)
        Me._lblEdit_3.TabIndex = 8
        Me._lblEdit_3.Text = "lblEdit(3)"
        Me._lblEdit_3.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_3.UseMnemonic = False
        '
        'lblChanged
        '
        Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblChanged.ForeColor = System.Drawing.Color.Black
        Me.lblChanged.Location = New System.Drawing.Point(264, 42)
        Me.lblChanged.Name = "lblChanged"
        Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblChanged.Size = New System.Drawing.Size(111, 27)
        Me.lblChanged.TabIndex = 19
        Me.lblChanged.Text = "changed"
        Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblChanged.UseMnemonic = False
        '
        'lblLastChanged
        '
        Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLastChanged.Location = New System.Drawing.Point(378, 42)
        Me.lblLastChanged.Name = "lblLastChanged"
        Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLastChanged.Size = New System.Drawing.Size(112, 27)
        Me.lblLastChanged.TabIndex = 20
        Me.lblLastChanged.Text = "lastchanged"
        Me.lblLastChanged.UseMnemonic = False
        '
        '_lblEdit_1
        '
        Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
        Me._lblEdit_1.Location = New System.Drawing.Point(78, 73)
        Me._lblEdit_1.Name = "_lblEdit_1"
        Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_1.Size = New System.Drawing.Size(133, 17)
        Me._lblEdit_1.TabIndex = 0
        Me._lblEdit_1.Text = "lblEdit(1)"
        Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_1.UseMnemonic = False
        '
        '_lblEdit_0
        '
        Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
        Me._lblEdit_0.Location = New System.Drawing.Point(78, 49)
        Me._lblEdit_0.Name = "_lblEdit_0"
        Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_0.Size = New System.Drawing.Size(133, 17)
        Me._lblEdit_0.TabIndex = 17
        Me._lblEdit_0.Text = "lblEdit(0)"
        Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_0.UseMnemonic = False
        '
        'cmdBadge
        '
        Me.cmdBadge.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBadge.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBadge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBadge.Image = CType(resources.GetObject("cmdBadge.Image"), System.Drawing.Image)
        Me.cmdBadge.Location = New System.Drawing.Point(385, 93)
        Me.cmdBadge.Name = "cmdBadge"
        Me.cmdBadge.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBadge.Size = New System.Drawing.Size(27, 19)
        Me.cmdBadge.TabIndex = 5
        Me.cmdBadge.UseVisualStyleBackColor = True
        Me.cmdBadge.Visible = False
        '
        'cmdForm01
        '
        Me.cmdForm01.BackColor = System.Drawing.SystemColors.Control
        Me.cmdForm01.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdForm01.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdForm01.Image = CType(resources.GetObject("cmdForm01.Image"), System.Drawing.Image)
        Me.cmdForm01.Location = New System.Drawing.Point(416, 93)
        Me.cmdForm01.Name = "cmdForm01"
        Me.cmdForm01.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdForm01.Size = New System.Drawing.Size(27, 19)
        Me.cmdForm01.TabIndex = 6
        Me.cmdForm01.UseVisualStyleBackColor = True
        '
        'Timer3
        '
        Me.Timer3.Interval = 1
        '
        'cmdHTSPrgChk
        '
        Me.cmdHTSPrgChk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHTSPrgChk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHTSPrgChk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHTSPrgChk.Image = CType(resources.GetObject("cmdHTSPrgChk.Image"), System.Drawing.Image)
        Me.cmdHTSPrgChk.Location = New System.Drawing.Point(447, 93)
        Me.cmdHTSPrgChk.Name = "cmdHTSPrgChk"
        Me.cmdHTSPrgChk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHTSPrgChk.Size = New System.Drawing.Size(27, 19)
        Me.cmdHTSPrgChk.TabIndex = 7
        Me.cmdHTSPrgChk.UseVisualStyleBackColor = True
        Me.cmdHTSPrgChk.Visible = False
        '
        'stammF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(623, 449)
        Me.Controls.Add(Me.cmdHTSPrgChk)
        Me.Controls.Add(Me.cmdForm01)
        Me.Controls.Add(Me.cmdBadge)
        Me.Controls.Add(Me.cmdPicUser)
        Me.Controls.Add(Me.picTemp)
        Me.Controls.Add(Me._txtEdit_1)
        Me.Controls.Add(Me._txtEdit_2)
        Me.Controls.Add(Me._txtEdit_3)
        Me.Controls.Add(Me._txtEdit_5)
        Me.Controls.Add(Me.cmdAbt)
        Me.Controls.Add(Me._txtEdit_4)
        Me.Controls.Add(Me.cmdFkt)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me._txtEdit_0)
        Me.Controls.Add(Me.TabStamm)
        Me.Controls.Add(Me.picUser)
        Me.Controls.Add(Me._lblEdit_4)
        Me.Controls.Add(Me._lblEdit_2)
        Me.Controls.Add(Me._lblEdit_3)
        Me.Controls.Add(Me.lblChanged)
        Me.Controls.Add(Me.lblLastChanged)
        Me.Controls.Add(Me._lblEdit_1)
        Me.Controls.Add(Me._lblEdit_0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 24)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "stammF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "stammF"
        CType(Me.picTemp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.TabStamm.ResumeLayout(False)
        Me._TabStamm_TabPage0.ResumeLayout(False)
        Me._TabStamm_TabPage0.PerformLayout()
        CType(Me.picBlacklist1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBlacklist0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picGesperrt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNichtGueltig, System.ComponentModel.ISupportInitialize).EndInit()
        Me._TabStamm_TabPage1.ResumeLayout(False)
        Me._TabStamm_TabPage2.ResumeLayout(False)
        Me._TabStamm_TabPage3.ResumeLayout(False)
        Me._TabStamm_TabPage4.ResumeLayout(False)
        CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPicUser.ResumeLayout(False)
        CType(Me.cmdGrpZuo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lvGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
