<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPConfigF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPConfigF))
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frmX = New System.Windows.Forms.GroupBox()
        Me.lstInfo = New galrarel.ctrl_lst()
        Me.frmDallevex = New System.Windows.Forms.GroupBox()
        Me.txtDallevexSNr = New galrarel.ctrl_txt()
        Me.txtDallevexTyp = New galrarel.ctrl_txt()
        Me.txtDallevexVxx = New galrarel.ctrl_txt()
        Me.txtDallevexLNo = New galrarel.ctrl_txt()
        Me.lblDallevexVerLNo = New System.Windows.Forms.Label()
        Me.lblDallevexTypSNr = New System.Windows.Forms.Label()
        Me.frmIP = New System.Windows.Forms.GroupBox()
        Me.pbOk = New System.Windows.Forms.PictureBox()
        Me.txtIPAddr = New galrarel.ctrl_txt()
        Me.txtIPMask = New galrarel.ctrl_txt()
        Me.txtGateway = New galrarel.ctrl_txt()
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblIPMask = New System.Windows.Forms.Label()
        Me.lblIPAddr = New System.Windows.Forms.Label()
        Me.frmCOM = New System.Windows.Forms.GroupBox()
        Me.cbSolnoRio = New galrarel.ctrl_cb()
        Me.chkLAN = New System.Windows.Forms.CheckBox()
        Me.lblCOM = New System.Windows.Forms.Label()
        Me.cbCOM = New galrarel.ctrl_cb()
        Me.lstFound = New galrarel.ctrl_lst()
        Me.cmdOpenLogFile = New System.Windows.Forms.Button()
        Me.cmdLanguage = New System.Windows.Forms.Button()
        Me.img16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbLocalIP = New galrarel.ctrl_cb()
        Me.lblLocalIP = New System.Windows.Forms.Label()
        Me.frmX.SuspendLayout()
        Me.frmDallevex.SuspendLayout()
        Me.frmIP.SuspendLayout()
        CType(Me.pbOk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmCOM.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(608, 322)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 30)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(124, 322)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 30)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmX
        '
        Me.frmX.Controls.Add(Me.lstInfo)
        Me.frmX.Controls.Add(Me.frmDallevex)
        Me.frmX.Controls.Add(Me.frmIP)
        Me.frmX.Controls.Add(Me.frmCOM)
        Me.frmX.Location = New System.Drawing.Point(4, 2)
        Me.frmX.Name = "frmX"
        Me.frmX.Size = New System.Drawing.Size(796, 312)
        Me.frmX.TabIndex = 0
        Me.frmX.TabStop = False
        Me.frmX.Text = "frmX"
        '
        'lstInfo
        '
        Me.lstInfo.AutoFocus = False
        Me.lstInfo.BackColor = System.Drawing.Color.Ivory
        Me.lstInfo.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstInfo.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstInfo.HorizontalScrollbar = True
        Me.lstInfo.ListIndex = -1
        Me.lstInfo.Location = New System.Drawing.Point(304, 14)
        Me.lstInfo.Name = "lstInfo"
        Me.lstInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstInfo.Size = New System.Drawing.Size(485, 290)
        Me.lstInfo.TabIndex = 3
        Me.lstInfo.ToolTipText = ""
        '
        'frmDallevex
        '
        Me.frmDallevex.BackColor = System.Drawing.SystemColors.Control
        Me.frmDallevex.Controls.Add(Me.txtDallevexSNr)
        Me.frmDallevex.Controls.Add(Me.txtDallevexTyp)
        Me.frmDallevex.Controls.Add(Me.txtDallevexVxx)
        Me.frmDallevex.Controls.Add(Me.txtDallevexLNo)
        Me.frmDallevex.Controls.Add(Me.lblDallevexVerLNo)
        Me.frmDallevex.Controls.Add(Me.lblDallevexTypSNr)
        Me.frmDallevex.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmDallevex.Location = New System.Drawing.Point(8, 228)
        Me.frmDallevex.Name = "frmDallevex"
        Me.frmDallevex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmDallevex.Size = New System.Drawing.Size(291, 76)
        Me.frmDallevex.TabIndex = 2
        Me.frmDallevex.TabStop = False
        Me.frmDallevex.Text = "frmDallevex"
        '
        'txtDallevexSNr
        '
        Me.txtDallevexSNr.AutoFocus = False
        Me.txtDallevexSNr.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtDallevexSNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDallevexSNr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDallevexSNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDallevexSNr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDallevexSNr.HexLength = 0
        Me.txtDallevexSNr.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtDallevexSNr.Location = New System.Drawing.Point(184, 20)
        Me.txtDallevexSNr.MaxLength = 64
        Me.txtDallevexSNr.MaxValue = 0
        Me.txtDallevexSNr.MinValue = 0
        Me.txtDallevexSNr.Name = "txtDallevexSNr"
        Me.txtDallevexSNr.ReadOnly = True
        Me.txtDallevexSNr.SelLength = 0
        Me.txtDallevexSNr.SelStart = 0
        Me.txtDallevexSNr.Size = New System.Drawing.Size(88, 20)
        Me.txtDallevexSNr.TabIndex = 2
        Me.txtDallevexSNr.Text = "AABBCCDD"
        Me.txtDallevexSNr.ToolTipText = ""
        Me.txtDallevexSNr.TrimText = False
        '
        'txtDallevexTyp
        '
        Me.txtDallevexTyp.AutoFocus = False
        Me.txtDallevexTyp.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtDallevexTyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDallevexTyp.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDallevexTyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDallevexTyp.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDallevexTyp.HexLength = 0
        Me.txtDallevexTyp.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtDallevexTyp.Location = New System.Drawing.Point(152, 20)
        Me.txtDallevexTyp.MaxLength = 64
        Me.txtDallevexTyp.MaxValue = 0
        Me.txtDallevexTyp.MinValue = 0
        Me.txtDallevexTyp.Name = "txtDallevexTyp"
        Me.txtDallevexTyp.ReadOnly = True
        Me.txtDallevexTyp.SelLength = 0
        Me.txtDallevexTyp.SelStart = 0
        Me.txtDallevexTyp.Size = New System.Drawing.Size(32, 20)
        Me.txtDallevexTyp.TabIndex = 1
        Me.txtDallevexTyp.Text = "C0"
        Me.txtDallevexTyp.ToolTipText = ""
        Me.txtDallevexTyp.TrimText = False
        '
        'txtDallevexVxx
        '
        Me.txtDallevexVxx.AutoFocus = False
        Me.txtDallevexVxx.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtDallevexVxx.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDallevexVxx.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDallevexVxx.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDallevexVxx.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDallevexVxx.HexLength = 0
        Me.txtDallevexVxx.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtDallevexVxx.Location = New System.Drawing.Point(152, 42)
        Me.txtDallevexVxx.MaxLength = 15
        Me.txtDallevexVxx.MaxValue = 0
        Me.txtDallevexVxx.MinValue = 0
        Me.txtDallevexVxx.Name = "txtDallevexVxx"
        Me.txtDallevexVxx.ReadOnly = True
        Me.txtDallevexVxx.SelLength = 0
        Me.txtDallevexVxx.SelStart = 0
        Me.txtDallevexVxx.Size = New System.Drawing.Size(32, 20)
        Me.txtDallevexVxx.TabIndex = 4
        Me.txtDallevexVxx.Text = "V1.6"
        Me.txtDallevexVxx.ToolTipText = ""
        Me.txtDallevexVxx.TrimText = False
        '
        'txtDallevexLNo
        '
        Me.txtDallevexLNo.AutoFocus = False
        Me.txtDallevexLNo.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtDallevexLNo.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDallevexLNo.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDallevexLNo.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDallevexLNo.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDallevexLNo.HexLength = 0
        Me.txtDallevexLNo.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtDallevexLNo.Location = New System.Drawing.Point(184, 42)
        Me.txtDallevexLNo.MaxLength = 15
        Me.txtDallevexLNo.MaxValue = 0
        Me.txtDallevexLNo.MinValue = 0
        Me.txtDallevexLNo.Name = "txtDallevexLNo"
        Me.txtDallevexLNo.ReadOnly = True
        Me.txtDallevexLNo.SelLength = 0
        Me.txtDallevexLNo.SelStart = 0
        Me.txtDallevexLNo.Size = New System.Drawing.Size(88, 20)
        Me.txtDallevexLNo.TabIndex = 5
        Me.txtDallevexLNo.Text = "12345678901"
        Me.txtDallevexLNo.ToolTipText = ""
        Me.txtDallevexLNo.TrimText = False
        '
        'lblDallevexVerLNo
        '
        Me.lblDallevexVerLNo.BackColor = System.Drawing.SystemColors.Control
        Me.lblDallevexVerLNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDallevexVerLNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDallevexVerLNo.Location = New System.Drawing.Point(6, 45)
        Me.lblDallevexVerLNo.Name = "lblDallevexVerLNo"
        Me.lblDallevexVerLNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDallevexVerLNo.Size = New System.Drawing.Size(146, 17)
        Me.lblDallevexVerLNo.TabIndex = 3
        Me.lblDallevexVerLNo.Text = "lblDallevexVerLNo"
        Me.lblDallevexVerLNo.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblDallevexVerLNo.UseMnemonic = False
        '
        'lblDallevexTypSNr
        '
        Me.lblDallevexTypSNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblDallevexTypSNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDallevexTypSNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDallevexTypSNr.Location = New System.Drawing.Point(6, 23)
        Me.lblDallevexTypSNr.Name = "lblDallevexTypSNr"
        Me.lblDallevexTypSNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDallevexTypSNr.Size = New System.Drawing.Size(146, 17)
        Me.lblDallevexTypSNr.TabIndex = 0
        Me.lblDallevexTypSNr.Text = "lblDallevexTypSNr"
        Me.lblDallevexTypSNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblDallevexTypSNr.UseMnemonic = False
        '
        'frmIP
        '
        Me.frmIP.BackColor = System.Drawing.SystemColors.Control
        Me.frmIP.Controls.Add(Me.pbOk)
        Me.frmIP.Controls.Add(Me.txtIPAddr)
        Me.frmIP.Controls.Add(Me.txtIPMask)
        Me.frmIP.Controls.Add(Me.txtGateway)
        Me.frmIP.Controls.Add(Me.lblGateway)
        Me.frmIP.Controls.Add(Me.lblIPMask)
        Me.frmIP.Controls.Add(Me.lblIPAddr)
        Me.frmIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmIP.Location = New System.Drawing.Point(8, 128)
        Me.frmIP.Name = "frmIP"
        Me.frmIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmIP.Size = New System.Drawing.Size(291, 99)
        Me.frmIP.TabIndex = 1
        Me.frmIP.TabStop = False
        Me.frmIP.Text = "frmIP"
        '
        'pbOk
        '
        Me.pbOk.Image = CType(resources.GetObject("pbOk.Image"), System.Drawing.Image)
        Me.pbOk.Location = New System.Drawing.Point(272, 22)
        Me.pbOk.Name = "pbOk"
        Me.pbOk.Size = New System.Drawing.Size(16, 16)
        Me.pbOk.TabIndex = 5
        Me.pbOk.TabStop = False
        '
        'txtIPAddr
        '
        Me.txtIPAddr.AutoFocus = False
        Me.txtIPAddr.BackColor = System.Drawing.Color.Ivory
        Me.txtIPAddr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtIPAddr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIPAddr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtIPAddr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtIPAddr.HexLength = 0
        Me.txtIPAddr.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtIPAddr.Location = New System.Drawing.Point(152, 20)
        Me.txtIPAddr.MaxLength = 64
        Me.txtIPAddr.MaxValue = 0
        Me.txtIPAddr.MinValue = 0
        Me.txtIPAddr.Name = "txtIPAddr"
        Me.txtIPAddr.SelLength = 0
        Me.txtIPAddr.SelStart = 0
        Me.txtIPAddr.Size = New System.Drawing.Size(120, 20)
        Me.txtIPAddr.TabIndex = 1
        Me.txtIPAddr.ToolTipText = ""
        Me.txtIPAddr.TrimText = False
        '
        'txtIPMask
        '
        Me.txtIPMask.AutoFocus = False
        Me.txtIPMask.BackColor = System.Drawing.Color.Ivory
        Me.txtIPMask.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtIPMask.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIPMask.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtIPMask.ErrorForeColor = System.Drawing.Color.Red
        Me.txtIPMask.HexLength = 0
        Me.txtIPMask.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtIPMask.Location = New System.Drawing.Point(152, 42)
        Me.txtIPMask.MaxLength = 15
        Me.txtIPMask.MaxValue = 0
        Me.txtIPMask.MinValue = 0
        Me.txtIPMask.Name = "txtIPMask"
        Me.txtIPMask.SelLength = 0
        Me.txtIPMask.SelStart = 0
        Me.txtIPMask.Size = New System.Drawing.Size(120, 20)
        Me.txtIPMask.TabIndex = 3
        Me.txtIPMask.ToolTipText = ""
        Me.txtIPMask.TrimText = False
        '
        'txtGateway
        '
        Me.txtGateway.AutoFocus = False
        Me.txtGateway.BackColor = System.Drawing.Color.Ivory
        Me.txtGateway.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtGateway.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtGateway.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtGateway.ErrorForeColor = System.Drawing.Color.Red
        Me.txtGateway.HexLength = 0
        Me.txtGateway.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.None
        Me.txtGateway.Location = New System.Drawing.Point(152, 64)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.MaxValue = 0
        Me.txtGateway.MinValue = 0
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.SelLength = 0
        Me.txtGateway.SelStart = 0
        Me.txtGateway.Size = New System.Drawing.Size(120, 20)
        Me.txtGateway.TabIndex = 5
        Me.txtGateway.ToolTipText = ""
        Me.txtGateway.TrimText = False
        '
        'lblGateway
        '
        Me.lblGateway.BackColor = System.Drawing.SystemColors.Control
        Me.lblGateway.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGateway.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGateway.Location = New System.Drawing.Point(6, 67)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGateway.Size = New System.Drawing.Size(146, 17)
        Me.lblGateway.TabIndex = 4
        Me.lblGateway.Text = "lblGateway"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblGateway.UseMnemonic = False
        '
        'lblIPMask
        '
        Me.lblIPMask.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPMask.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIPMask.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPMask.Location = New System.Drawing.Point(6, 45)
        Me.lblIPMask.Name = "lblIPMask"
        Me.lblIPMask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPMask.Size = New System.Drawing.Size(146, 17)
        Me.lblIPMask.TabIndex = 2
        Me.lblIPMask.Text = "lblIPMask"
        Me.lblIPMask.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblIPMask.UseMnemonic = False
        '
        'lblIPAddr
        '
        Me.lblIPAddr.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPAddr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIPAddr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPAddr.Location = New System.Drawing.Point(6, 23)
        Me.lblIPAddr.Name = "lblIPAddr"
        Me.lblIPAddr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPAddr.Size = New System.Drawing.Size(146, 17)
        Me.lblIPAddr.TabIndex = 0
        Me.lblIPAddr.Text = "lblIPAddr"
        Me.lblIPAddr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblIPAddr.UseMnemonic = False
        '
        'frmCOM
        '
        Me.frmCOM.Controls.Add(Me.lblLocalIP)
        Me.frmCOM.Controls.Add(Me.cbLocalIP)
        Me.frmCOM.Controls.Add(Me.cbSolnoRio)
        Me.frmCOM.Controls.Add(Me.chkLAN)
        Me.frmCOM.Controls.Add(Me.lblCOM)
        Me.frmCOM.Controls.Add(Me.cbCOM)
        Me.frmCOM.Location = New System.Drawing.Point(8, 8)
        Me.frmCOM.Name = "frmCOM"
        Me.frmCOM.Size = New System.Drawing.Size(291, 120)
        Me.frmCOM.TabIndex = 0
        Me.frmCOM.TabStop = False
        Me.frmCOM.Text = "frmCOM"
        '
        'cbSolnoRio
        '
        Me.cbSolnoRio.AutoFocus = False
        Me.cbSolnoRio.BackColor = System.Drawing.Color.Ivory
        Me.cbSolnoRio.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbSolnoRio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSolnoRio.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbSolnoRio.FormattingEnabled = True
        Me.cbSolnoRio.ListIndex = -1
        Me.cbSolnoRio.Location = New System.Drawing.Point(120, 92)
        Me.cbSolnoRio.Name = "cbSolnoRio"
        Me.cbSolnoRio.Size = New System.Drawing.Size(151, 21)
        Me.cbSolnoRio.TabIndex = 5
        Me.cbSolnoRio.ToolTipText = ""
        '
        'chkLAN
        '
        Me.chkLAN.AutoSize = True
        Me.chkLAN.Location = New System.Drawing.Point(94, 68)
        Me.chkLAN.Name = "chkLAN"
        Me.chkLAN.Size = New System.Drawing.Size(65, 17)
        Me.chkLAN.TabIndex = 4
        Me.chkLAN.Text = "chkLAN"
        Me.chkLAN.UseVisualStyleBackColor = True
        '
        'lblCOM
        '
        Me.lblCOM.BackColor = System.Drawing.SystemColors.Control
        Me.lblCOM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCOM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCOM.Location = New System.Drawing.Point(6, 22)
        Me.lblCOM.Name = "lblCOM"
        Me.lblCOM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCOM.Size = New System.Drawing.Size(146, 17)
        Me.lblCOM.TabIndex = 0
        Me.lblCOM.Text = "lblCOM"
        Me.lblCOM.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblCOM.UseMnemonic = False
        '
        'cbCOM
        '
        Me.cbCOM.AutoFocus = False
        Me.cbCOM.BackColor = System.Drawing.Color.Ivory
        Me.cbCOM.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCOM.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbCOM.FormattingEnabled = True
        Me.cbCOM.ListIndex = -1
        Me.cbCOM.Location = New System.Drawing.Point(152, 19)
        Me.cbCOM.Name = "cbCOM"
        Me.cbCOM.Size = New System.Drawing.Size(66, 21)
        Me.cbCOM.TabIndex = 1
        Me.cbCOM.ToolTipText = ""
        '
        'lstFound
        '
        Me.lstFound.AutoFocus = False
        Me.lstFound.BackColor = System.Drawing.Color.Ivory
        Me.lstFound.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstFound.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstFound.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstFound.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstFound.ListIndex = -1
        Me.lstFound.Location = New System.Drawing.Point(682, 314)
        Me.lstFound.Name = "lstFound"
        Me.lstFound.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstFound.Size = New System.Drawing.Size(111, 43)
        Me.lstFound.TabIndex = 4
        Me.lstFound.TabStop = False
        Me.lstFound.ToolTipText = ""
        Me.lstFound.Visible = False
        '
        'cmdOpenLogFile
        '
        Me.cmdOpenLogFile.Location = New System.Drawing.Point(232, 322)
        Me.cmdOpenLogFile.Name = "cmdOpenLogFile"
        Me.cmdOpenLogFile.Size = New System.Drawing.Size(138, 30)
        Me.cmdOpenLogFile.TabIndex = 2
        Me.cmdOpenLogFile.Text = "cmdOpenLogFile"
        Me.cmdOpenLogFile.UseVisualStyleBackColor = True
        '
        'cmdLanguage
        '
        Me.cmdLanguage.ImageList = Me.img16
        Me.cmdLanguage.Location = New System.Drawing.Point(410, 322)
        Me.cmdLanguage.Name = "cmdLanguage"
        Me.cmdLanguage.Size = New System.Drawing.Size(190, 30)
        Me.cmdLanguage.TabIndex = 5
        Me.cmdLanguage.Text = "cmdLanguage"
        Me.cmdLanguage.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdLanguage.UseVisualStyleBackColor = True
        '
        'img16
        '
        Me.img16.ImageStream = CType(resources.GetObject("img16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16.TransparentColor = System.Drawing.Color.Transparent
        Me.img16.Images.SetKeyName(0, "GR")
        Me.img16.Images.SetKeyName(1, "UK")
        Me.img16.Images.SetKeyName(2, "FR")
        Me.img16.Images.SetKeyName(3, "NL")
        Me.img16.Images.SetKeyName(4, "SP")
        Me.img16.Images.SetKeyName(5, "IT")
        '
        'cbLocalIP
        '
        Me.cbLocalIP.AutoFocus = False
        Me.cbLocalIP.BackColor = System.Drawing.Color.Ivory
        Me.cbLocalIP.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbLocalIP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLocalIP.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbLocalIP.FormattingEnabled = True
        Me.cbLocalIP.ListIndex = -1
        Me.cbLocalIP.Location = New System.Drawing.Point(152, 42)
        Me.cbLocalIP.Name = "cbLocalIP"
        Me.cbLocalIP.Size = New System.Drawing.Size(119, 21)
        Me.cbLocalIP.TabIndex = 3
        Me.cbLocalIP.ToolTipText = ""
        '
        'lblLocalIP
        '
        Me.lblLocalIP.BackColor = System.Drawing.SystemColors.Control
        Me.lblLocalIP.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLocalIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLocalIP.Location = New System.Drawing.Point(6, 45)
        Me.lblLocalIP.Name = "lblLocalIP"
        Me.lblLocalIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLocalIP.Size = New System.Drawing.Size(146, 17)
        Me.lblLocalIP.TabIndex = 2
        Me.lblLocalIP.Text = "lblLocalIP"
        Me.lblLocalIP.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblLocalIP.UseMnemonic = False
        '
        'IPConfigF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(804, 358)
        Me.Controls.Add(Me.cmdLanguage)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOpenLogFile)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmX)
        Me.Controls.Add(Me.lstFound)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "IPConfigF"
        Me.Text = "IPConfigF"
        Me.frmX.ResumeLayout(False)
        Me.frmDallevex.ResumeLayout(False)
        Me.frmDallevex.PerformLayout()
        Me.frmIP.ResumeLayout(False)
        Me.frmIP.PerformLayout()
        CType(Me.pbOk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmCOM.ResumeLayout(False)
        Me.frmCOM.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents frmX As System.Windows.Forms.GroupBox
    Public WithEvents lstInfo As galrarel.ctrl_lst
    Public WithEvents frmDallevex As System.Windows.Forms.GroupBox
    Public WithEvents txtDallevexSNr As galrarel.ctrl_txt
    Public WithEvents txtDallevexTyp As galrarel.ctrl_txt
    Public WithEvents txtDallevexVxx As galrarel.ctrl_txt
    Public WithEvents txtDallevexLNo As galrarel.ctrl_txt
    Public WithEvents lblDallevexVerLNo As System.Windows.Forms.Label
    Public WithEvents lblDallevexTypSNr As System.Windows.Forms.Label
    Friend WithEvents frmCOM As System.Windows.Forms.GroupBox
    Friend WithEvents chkLAN As System.Windows.Forms.CheckBox
    Public WithEvents lblCOM As System.Windows.Forms.Label
    Friend WithEvents cbCOM As galrarel.ctrl_cb
    Public WithEvents frmIP As System.Windows.Forms.GroupBox
    Friend WithEvents pbOk As System.Windows.Forms.PictureBox
    Public WithEvents txtIPAddr As galrarel.ctrl_txt
    Public WithEvents txtIPMask As galrarel.ctrl_txt
    Public WithEvents txtGateway As galrarel.ctrl_txt
    Public WithEvents lblGateway As System.Windows.Forms.Label
    Public WithEvents lblIPMask As System.Windows.Forms.Label
    Public WithEvents lblIPAddr As System.Windows.Forms.Label
    Friend WithEvents cbSolnoRio As galrarel.ctrl_cb
    Public WithEvents lstFound As galrarel.ctrl_lst
    Friend WithEvents cmdOpenLogFile As System.Windows.Forms.Button
    Friend WithEvents cmdLanguage As System.Windows.Forms.Button
    Friend WithEvents img16 As System.Windows.Forms.ImageList
    Friend WithEvents cbLocalIP As galrarel.ctrl_cb
    Public WithEvents lblLocalIP As System.Windows.Forms.Label

End Class
