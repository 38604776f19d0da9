<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class searchF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents cmdDB As System.Windows.Forms.Button
    Public WithEvents cbDB As cyvilor.ctrl_cb
    Public WithEvents lblDB As System.Windows.Forms.Label
    Public WithEvents frmDB As System.Windows.Forms.GroupBox
    Public WithEvents cbEreignisNr As cyvilor.ctrl_cb
    Public WithEvents _optSort_2 As System.Windows.Forms.RadioButton
    Public WithEvents _optSort_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optSort_0 As System.Windows.Forms.RadioButton
    Public WithEvents frmSort As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents chkErInfoDevAll As System.Windows.Forms.CheckBox
    Public WithEvents chkErInfoAll As System.Windows.Forms.CheckBox
    Public WithEvents lvEreignisInfo As cyvilor.ctrl_lv
    Public WithEvents txtZeitBis As cyvilor.ctrl_txt
    Public WithEvents txtDatumBis As cyvilor.ctrl_txt
    Public WithEvents txtZeitVon As cyvilor.ctrl_txt
    Public WithEvents txtDatumVon As cyvilor.ctrl_txt
    Public WithEvents lvEreigInfoDevice As cyvilor.ctrl_lv
    Public cDlg1Open As System.Windows.Forms.OpenFileDialog
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblVonBis As System.Windows.Forms.Label
    Public WithEvents lblEreignisNr As System.Windows.Forms.Label
    Public WithEvents frmSearch As System.Windows.Forms.GroupBox
    Public WithEvents optSort As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    Friend WithEvents imgEreigInfo16 As System.Windows.Forms.ImageList
    Public ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(searchF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmDB = New System.Windows.Forms.GroupBox
        Me.cmdDB = New System.Windows.Forms.Button
        Me.cbDB = New cyvilor.ctrl_cb
        Me.lblDB = New System.Windows.Forms.Label
        Me.frmSearch = New System.Windows.Forms.GroupBox
        Me.cbEreignisNr = New cyvilor.ctrl_cb
        Me.frmSort = New System.Windows.Forms.GroupBox
        Me._optSort_2 = New System.Windows.Forms.RadioButton
        Me._optSort_1 = New System.Windows.Forms.RadioButton
        Me._optSort_0 = New System.Windows.Forms.RadioButton
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.chkErInfoDevAll = New System.Windows.Forms.CheckBox
        Me.chkErInfoAll = New System.Windows.Forms.CheckBox
        Me.lvEreignisInfo = New cyvilor.ctrl_lv
        Me.txtZeitBis = New cyvilor.ctrl_txt
        Me.txtDatumBis = New cyvilor.ctrl_txt
        Me.txtZeitVon = New cyvilor.ctrl_txt
        Me.txtDatumVon = New cyvilor.ctrl_txt
        Me.lvEreigInfoDevice = New cyvilor.ctrl_lv
        Me.Line1 = New System.Windows.Forms.Label
        Me.lblVonBis = New System.Windows.Forms.Label
        Me.lblEreignisNr = New System.Windows.Forms.Label
        Me.cDlg1Open = New System.Windows.Forms.OpenFileDialog
        Me.optSort = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.imgEreigInfo16 = New System.Windows.Forms.ImageList(Me.components)
        Me.frmDB.SuspendLayout()
        Me.frmSearch.SuspendLayout()
        Me.frmSort.SuspendLayout()
        CType(Me.optSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmDB
        '
        Me.frmDB.BackColor = System.Drawing.SystemColors.Control
        Me.frmDB.Controls.Add(Me.cmdDB)
        Me.frmDB.Controls.Add(Me.cbDB)
        Me.frmDB.Controls.Add(Me.lblDB)
        Me.frmDB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmDB.Location = New System.Drawing.Point(6, 6)
        Me.frmDB.Name = "frmDB"
        Me.frmDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmDB.Size = New System.Drawing.Size(567, 39)
        Me.frmDB.TabIndex = 1
        Me.frmDB.TabStop = False
        Me.frmDB.Text = "db"
        '
        'cmdDB
        '
        Me.cmdDB.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDB.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDB.Location = New System.Drawing.Point(522, 12)
        Me.cmdDB.Name = "cmdDB"
        Me.cmdDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDB.Size = New System.Drawing.Size(27, 21)
        Me.cmdDB.TabIndex = 2
        Me.cmdDB.Text = "..."
        Me.cmdDB.UseVisualStyleBackColor = False
        '
        'cbDB
        '
        Me.cbDB.AutoFocus = False
        Me.cbDB.BackColor = System.Drawing.Color.Ivory
        Me.cbDB.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbDB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDB.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbDB.ListIndex = -1
        Me.cbDB.Location = New System.Drawing.Point(152, 12)
        Me.cbDB.Name = "cbDB"
        Me.cbDB.Size = New System.Drawing.Size(352, 21)
        Me.cbDB.TabIndex = 1
        Me.cbDB.ToolTipText = ""
        '
        'lblDB
        '
        Me.lblDB.BackColor = System.Drawing.SystemColors.Control
        Me.lblDB.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDB.Location = New System.Drawing.Point(4, 16)
        Me.lblDB.Name = "lblDB"
        Me.lblDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDB.Size = New System.Drawing.Size(145, 17)
        Me.lblDB.TabIndex = 0
        Me.lblDB.Text = "db"
        Me.lblDB.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblDB.UseMnemonic = False
        '
        'frmSearch
        '
        Me.frmSearch.BackColor = System.Drawing.SystemColors.Control
        Me.frmSearch.Controls.Add(Me.cbEreignisNr)
        Me.frmSearch.Controls.Add(Me.frmSort)
        Me.frmSearch.Controls.Add(Me.cmdEsc)
        Me.frmSearch.Controls.Add(Me.cmdOk)
        Me.frmSearch.Controls.Add(Me.chkErInfoDevAll)
        Me.frmSearch.Controls.Add(Me.chkErInfoAll)
        Me.frmSearch.Controls.Add(Me.lvEreignisInfo)
        Me.frmSearch.Controls.Add(Me.txtZeitBis)
        Me.frmSearch.Controls.Add(Me.txtDatumBis)
        Me.frmSearch.Controls.Add(Me.txtZeitVon)
        Me.frmSearch.Controls.Add(Me.txtDatumVon)
        Me.frmSearch.Controls.Add(Me.lvEreigInfoDevice)
        Me.frmSearch.Controls.Add(Me.Line1)
        Me.frmSearch.Controls.Add(Me.lblVonBis)
        Me.frmSearch.Controls.Add(Me.lblEreignisNr)
        Me.frmSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSearch.Location = New System.Drawing.Point(6, 48)
        Me.frmSearch.Name = "frmSearch"
        Me.frmSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSearch.Size = New System.Drawing.Size(567, 452)
        Me.frmSearch.TabIndex = 0
        Me.frmSearch.TabStop = False
        Me.frmSearch.Text = "search"
        '
        'cbEreignisNr
        '
        Me.cbEreignisNr.AutoFocus = False
        Me.cbEreignisNr.BackColor = System.Drawing.Color.Ivory
        Me.cbEreignisNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEreignisNr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEreignisNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEreignisNr.ListIndex = -1
        Me.cbEreignisNr.Location = New System.Drawing.Point(152, 16)
        Me.cbEreignisNr.MaxDropDownItems = 16
        Me.cbEreignisNr.Name = "cbEreignisNr"
        Me.cbEreignisNr.Size = New System.Drawing.Size(352, 21)
        Me.cbEreignisNr.TabIndex = 1
        Me.cbEreignisNr.ToolTipText = ""
        '
        'frmSort
        '
        Me.frmSort.BackColor = System.Drawing.SystemColors.Control
        Me.frmSort.Controls.Add(Me._optSort_2)
        Me.frmSort.Controls.Add(Me._optSort_1)
        Me.frmSort.Controls.Add(Me._optSort_0)
        Me.frmSort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSort.Location = New System.Drawing.Point(418, 278)
        Me.frmSort.Name = "frmSort"
        Me.frmSort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSort.Size = New System.Drawing.Size(133, 93)
        Me.frmSort.TabIndex = 12
        Me.frmSort.TabStop = False
        Me.frmSort.Text = "frmSort"
        '
        '_optSort_2
        '
        Me._optSort_2.BackColor = System.Drawing.SystemColors.Control
        Me._optSort_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optSort_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSort.SetIndex(Me._optSort_2, CType(2, Short))
        Me._optSort_2.Location = New System.Drawing.Point(8, 66)
        Me._optSort_2.Name = "_optSort_2"
        Me._optSort_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optSort_2.Size = New System.Drawing.Size(118, 22)
        Me._optSort_2.TabIndex = 2
        Me._optSort_2.TabStop = True
        Me._optSort_2.Text = "optSort(2)"
        Me._optSort_2.UseVisualStyleBackColor = False
        '
        '_optSort_1
        '
        Me._optSort_1.BackColor = System.Drawing.SystemColors.Control
        Me._optSort_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optSort_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSort.SetIndex(Me._optSort_1, CType(1, Short))
        Me._optSort_1.Location = New System.Drawing.Point(8, 42)
        Me._optSort_1.Name = "_optSort_1"
        Me._optSort_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optSort_1.Size = New System.Drawing.Size(118, 22)
        Me._optSort_1.TabIndex = 1
        Me._optSort_1.TabStop = True
        Me._optSort_1.Text = "optSort(1)"
        Me._optSort_1.UseVisualStyleBackColor = False
        '
        '_optSort_0
        '
        Me._optSort_0.BackColor = System.Drawing.SystemColors.Control
        Me._optSort_0.Checked = True
        Me._optSort_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optSort_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSort.SetIndex(Me._optSort_0, CType(0, Short))
        Me._optSort_0.Location = New System.Drawing.Point(8, 18)
        Me._optSort_0.Name = "_optSort_0"
        Me._optSort_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optSort_0.Size = New System.Drawing.Size(118, 22)
        Me._optSort_0.TabIndex = 0
        Me._optSort_0.TabStop = True
        Me._optSort_0.Text = "optSort(0)"
        Me._optSort_0.UseVisualStyleBackColor = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(434, 414)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 14
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(434, 384)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 13
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'chkErInfoDevAll
        '
        Me.chkErInfoDevAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkErInfoDevAll.Checked = True
        Me.chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkErInfoDevAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkErInfoDevAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkErInfoDevAll.Location = New System.Drawing.Point(152, 264)
        Me.chkErInfoDevAll.Name = "chkErInfoDevAll"
        Me.chkErInfoDevAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkErInfoDevAll.Size = New System.Drawing.Size(347, 19)
        Me.chkErInfoDevAll.TabIndex = 10
        Me.chkErInfoDevAll.Text = "chkErInfoDevAll"
        Me.chkErInfoDevAll.UseVisualStyleBackColor = False
        '
        'chkErInfoAll
        '
        Me.chkErInfoAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkErInfoAll.Checked = True
        Me.chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkErInfoAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkErInfoAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkErInfoAll.Location = New System.Drawing.Point(152, 76)
        Me.chkErInfoAll.Name = "chkErInfoAll"
        Me.chkErInfoAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkErInfoAll.Size = New System.Drawing.Size(347, 19)
        Me.chkErInfoAll.TabIndex = 8
        Me.chkErInfoAll.Text = "chkErInfoAll"
        Me.chkErInfoAll.UseVisualStyleBackColor = False
        '
        'lvEreignisInfo
        '
        Me.lvEreignisInfo.AllowDrag = False
        Me.lvEreignisInfo.AutoFocus = False
        Me.lvEreignisInfo.BackColor = System.Drawing.Color.Ivory
        Me.lvEreignisInfo.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvEreignisInfo.DisableBackColorAutoSet = False
        Me.lvEreignisInfo.DisplayFind = True
        Me.lvEreignisInfo.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvEreignisInfo.FullRowSelect = True
        Me.lvEreignisInfo.HideSelection = False
        Me.lvEreignisInfo.Icons = Nothing
        Me.lvEreignisInfo.lKey = Nothing
        Me.lvEreignisInfo.Location = New System.Drawing.Point(12, 95)
        Me.lvEreignisInfo.Name = "lvEreignisInfo"
        Me.lvEreignisInfo.Size = New System.Drawing.Size(540, 158)
        Me.lvEreignisInfo.SmallIcons = Nothing
        Me.lvEreignisInfo.SortKey = -1
        Me.lvEreignisInfo.TabIndex = 9
        Me.lvEreignisInfo.ToolTipText = ""
        Me.lvEreignisInfo.UseCompatibleStateImageBehavior = False
        Me.lvEreignisInfo.View = System.Windows.Forms.View.Details
        '
        'txtZeitBis
        '
        Me.txtZeitBis.AutoFocus = False
        Me.txtZeitBis.BackColor = System.Drawing.Color.Ivory
        Me.txtZeitBis.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtZeitBis.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZeitBis.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtZeitBis.ErrorForeColor = System.Drawing.Color.Red
        Me.txtZeitBis.HexLength = 0
        Me.txtZeitBis.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcTime
        Me.txtZeitBis.Location = New System.Drawing.Point(350, 46)
        Me.txtZeitBis.MaxLength = 5
        Me.txtZeitBis.MaxValue = 0
        Me.txtZeitBis.MinValue = 0
        Me.txtZeitBis.Name = "txtZeitBis"
        Me.txtZeitBis.SelLength = 0
        Me.txtZeitBis.SelStart = 0
        Me.txtZeitBis.Size = New System.Drawing.Size(37, 20)
        Me.txtZeitBis.TabIndex = 7
        Me.txtZeitBis.ToolTipText = ""
        Me.txtZeitBis.TrimText = False
        '
        'txtDatumBis
        '
        Me.txtDatumBis.AutoFocus = False
        Me.txtDatumBis.BackColor = System.Drawing.Color.Ivory
        Me.txtDatumBis.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDatumBis.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatumBis.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDatumBis.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDatumBis.HexLength = 0
        Me.txtDatumBis.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
        Me.txtDatumBis.Location = New System.Drawing.Point(284, 46)
        Me.txtDatumBis.MaxLength = 10
        Me.txtDatumBis.MaxValue = 0
        Me.txtDatumBis.MinValue = 0
        Me.txtDatumBis.Name = "txtDatumBis"
        Me.txtDatumBis.SelLength = 0
        Me.txtDatumBis.SelStart = 0
        Me.txtDatumBis.Size = New System.Drawing.Size(65, 20)
        Me.txtDatumBis.TabIndex = 6
        Me.txtDatumBis.ToolTipText = ""
        Me.txtDatumBis.TrimText = False
        '
        'txtZeitVon
        '
        Me.txtZeitVon.AutoFocus = False
        Me.txtZeitVon.BackColor = System.Drawing.Color.Ivory
        Me.txtZeitVon.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtZeitVon.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZeitVon.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtZeitVon.ErrorForeColor = System.Drawing.Color.Red
        Me.txtZeitVon.HexLength = 0
        Me.txtZeitVon.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcTime
        Me.txtZeitVon.Location = New System.Drawing.Point(218, 46)
        Me.txtZeitVon.MaxLength = 5
        Me.txtZeitVon.MaxValue = 0
        Me.txtZeitVon.MinValue = 0
        Me.txtZeitVon.Name = "txtZeitVon"
        Me.txtZeitVon.SelLength = 0
        Me.txtZeitVon.SelStart = 0
        Me.txtZeitVon.Size = New System.Drawing.Size(37, 20)
        Me.txtZeitVon.TabIndex = 4
        Me.txtZeitVon.ToolTipText = ""
        Me.txtZeitVon.TrimText = False
        '
        'txtDatumVon
        '
        Me.txtDatumVon.AutoFocus = False
        Me.txtDatumVon.BackColor = System.Drawing.Color.Ivory
        Me.txtDatumVon.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDatumVon.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatumVon.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDatumVon.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDatumVon.HexLength = 0
        Me.txtDatumVon.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
        Me.txtDatumVon.Location = New System.Drawing.Point(152, 46)
        Me.txtDatumVon.MaxLength = 10
        Me.txtDatumVon.MaxValue = 0
        Me.txtDatumVon.MinValue = 0
        Me.txtDatumVon.Name = "txtDatumVon"
        Me.txtDatumVon.SelLength = 0
        Me.txtDatumVon.SelStart = 0
        Me.txtDatumVon.Size = New System.Drawing.Size(65, 20)
        Me.txtDatumVon.TabIndex = 3
        Me.txtDatumVon.ToolTipText = ""
        Me.txtDatumVon.TrimText = False
        '
        'lvEreigInfoDevice
        '
        Me.lvEreigInfoDevice.AllowDrag = False
        Me.lvEreigInfoDevice.AutoFocus = False
        Me.lvEreigInfoDevice.BackColor = System.Drawing.Color.Ivory
        Me.lvEreigInfoDevice.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvEreigInfoDevice.DisableBackColorAutoSet = False
        Me.lvEreigInfoDevice.DisplayFind = True
        Me.lvEreigInfoDevice.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvEreigInfoDevice.FullRowSelect = True
        Me.lvEreigInfoDevice.HideSelection = False
        Me.lvEreigInfoDevice.Icons = Nothing
        Me.lvEreigInfoDevice.lKey = Nothing
        Me.lvEreigInfoDevice.Location = New System.Drawing.Point(12, 283)
        Me.lvEreigInfoDevice.Name = "lvEreigInfoDevice"
        Me.lvEreigInfoDevice.Size = New System.Drawing.Size(397, 158)
        Me.lvEreigInfoDevice.SmallIcons = Nothing
        Me.lvEreigInfoDevice.SortKey = -1
        Me.lvEreigInfoDevice.TabIndex = 11
        Me.lvEreigInfoDevice.ToolTipText = ""
        Me.lvEreigInfoDevice.UseCompatibleStateImageBehavior = False
        Me.lvEreigInfoDevice.View = System.Windows.Forms.View.Details
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(264, 56)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(12, 1)
        Me.Line1.TabIndex = 5
        '
        'lblVonBis
        '
        Me.lblVonBis.BackColor = System.Drawing.SystemColors.Control
        Me.lblVonBis.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVonBis.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVonBis.Location = New System.Drawing.Point(4, 49)
        Me.lblVonBis.Name = "lblVonBis"
        Me.lblVonBis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVonBis.Size = New System.Drawing.Size(145, 17)
        Me.lblVonBis.TabIndex = 2
        Me.lblVonBis.Text = "vonbis"
        Me.lblVonBis.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblVonBis.UseMnemonic = False
        '
        'lblEreignisNr
        '
        Me.lblEreignisNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblEreignisNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEreignisNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEreignisNr.Location = New System.Drawing.Point(4, 20)
        Me.lblEreignisNr.Name = "lblEreignisNr"
        Me.lblEreignisNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEreignisNr.Size = New System.Drawing.Size(145, 17)
        Me.lblEreignisNr.TabIndex = 0
        Me.lblEreignisNr.Text = "ereignisnr"
        Me.lblEreignisNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblEreignisNr.UseMnemonic = False
        '
        'imgEreigInfo16
        '
        Me.imgEreigInfo16.ImageStream = CType(resources.GetObject("imgEreigInfo16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgEreigInfo16.TransparentColor = System.Drawing.Color.Transparent
        Me.imgEreigInfo16.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgEreigInfo16.Images.SetKeyName(1, "sort-des.ico")
        Me.imgEreigInfo16.Images.SetKeyName(2, "play2-16.ico")
        '
        'searchF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(579, 508)
        Me.Controls.Add(Me.frmDB)
        Me.Controls.Add(Me.frmSearch)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "searchF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "searchF"
        Me.frmDB.ResumeLayout(False)
        Me.frmSearch.ResumeLayout(False)
        Me.frmSearch.PerformLayout()
        Me.frmSort.ResumeLayout(False)
        CType(Me.optSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
