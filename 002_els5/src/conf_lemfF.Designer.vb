<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class conf_lemfF
#Region "Windows-Formular-Designer generierter Code "
    <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdProg = New System.Windows.Forms.Button
        Me._frmx_2 = New System.Windows.Forms.GroupBox
        Me._pic_2 = New System.Windows.Forms.PictureBox
        Me._cbKomGeh_2 = New cyvilor.ctrl_cb
        Me._cmdDel_2 = New System.Windows.Forms.Button
        Me._txtSNr_2 = New cyvilor.ctrl_txt
        Me._txtTyp_2 = New cyvilor.ctrl_txt
        Me._txtDesc_2 = New cyvilor.ctrl_txt
        Me._txtKBez_2 = New cyvilor.ctrl_txt
        Me._lblDesc_2 = New System.Windows.Forms.Label
        Me._lblSNr_2 = New System.Windows.Forms.Label
        Me._lblKBez_2 = New System.Windows.Forms.Label
        Me._lblKomGeh_2 = New System.Windows.Forms.Label
        Me._lblInfo_2 = New System.Windows.Forms.Label
        Me._frmx_1 = New System.Windows.Forms.GroupBox
        Me._pic_1 = New System.Windows.Forms.PictureBox
        Me._cbKomGeh_1 = New cyvilor.ctrl_cb
        Me._cmdDel_1 = New System.Windows.Forms.Button
        Me._txtSNr_1 = New cyvilor.ctrl_txt
        Me._txtTyp_1 = New cyvilor.ctrl_txt
        Me._txtDesc_1 = New cyvilor.ctrl_txt
        Me._txtKBez_1 = New cyvilor.ctrl_txt
        Me._lblDesc_1 = New System.Windows.Forms.Label
        Me._lblSNr_1 = New System.Windows.Forms.Label
        Me._lblKBez_1 = New System.Windows.Forms.Label
        Me._lblKomGeh_1 = New System.Windows.Forms.Label
        Me._lblInfo_1 = New System.Windows.Forms.Label
        Me.cmdLE = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me._frmx_0 = New System.Windows.Forms.GroupBox
        Me._cmdDel_0 = New System.Windows.Forms.Button
        Me._cbKomGeh_0 = New cyvilor.ctrl_cb
        Me._pic_0 = New System.Windows.Forms.PictureBox
        Me._txtSNr_0 = New cyvilor.ctrl_txt
        Me._txtTyp_0 = New cyvilor.ctrl_txt
        Me._txtDesc_0 = New cyvilor.ctrl_txt
        Me._txtKBez_0 = New cyvilor.ctrl_txt
        Me._lblInfo_0 = New System.Windows.Forms.Label
        Me._lblKomGeh_0 = New System.Windows.Forms.Label
        Me._lblKBez_0 = New System.Windows.Forms.Label
        Me._lblSNr_0 = New System.Windows.Forms.Label
        Me._lblDesc_0 = New System.Windows.Forms.Label
        Me.cbKomGeh = New Microsoft.VisualBasic.Compatibility.VB6.ComboBoxArray(Me.components)
        Me.cmdDel = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.frmx = New Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray(Me.components)
        Me.lblDesc = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblInfo = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblKBez = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblKomGeh = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblSNr = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.pic = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        Me.txtDesc = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.txtKBez = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.txtSNr = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.txtTyp = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me._frmx_2.SuspendLayout()
        CType(Me._pic_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._frmx_1.SuspendLayout()
        CType(Me._pic_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._frmx_0.SuspendLayout()
        CType(Me._pic_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbKomGeh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdDel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.frmx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblKBez, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblKomGeh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSNr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKBez, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSNr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTyp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdProg
        '
        Me.cmdProg.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.cmdProg.BackColor = System.Drawing.SystemColors.Control
        Me.cmdProg.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdProg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdProg.Location = New System.Drawing.Point(122, 436)
        Me.cmdProg.Name = "cmdProg"
        Me.cmdProg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdProg.Size = New System.Drawing.Size(109, 25)
        Me.cmdProg.TabIndex = 5
        Me.cmdProg.Text = "cmdProg"
        Me.cmdProg.UseVisualStyleBackColor = True
        '
        '_frmx_2
        '
        Me._frmx_2.BackColor = System.Drawing.Color.White
        Me._frmx_2.Controls.Add(Me._pic_2)
        Me._frmx_2.Controls.Add(Me._cbKomGeh_2)
        Me._frmx_2.Controls.Add(Me._cmdDel_2)
        Me._frmx_2.Controls.Add(Me._txtSNr_2)
        Me._frmx_2.Controls.Add(Me._txtTyp_2)
        Me._frmx_2.Controls.Add(Me._txtDesc_2)
        Me._frmx_2.Controls.Add(Me._txtKBez_2)
        Me._frmx_2.Controls.Add(Me._lblDesc_2)
        Me._frmx_2.Controls.Add(Me._lblSNr_2)
        Me._frmx_2.Controls.Add(Me._lblKBez_2)
        Me._frmx_2.Controls.Add(Me._lblKomGeh_2)
        Me._frmx_2.Controls.Add(Me._lblInfo_2)
        Me._frmx_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmx.SetIndex(Me._frmx_2, CType(2, Short))
        Me._frmx_2.Location = New System.Drawing.Point(4, 288)
        Me._frmx_2.Name = "_frmx_2"
        Me._frmx_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmx_2.Size = New System.Drawing.Size(449, 141)
        Me._frmx_2.TabIndex = 3
        Me._frmx_2.TabStop = False
        Me._frmx_2.Text = "frmx(2)"
        '
        '_pic_2
        '
        Me._pic_2.BackColor = System.Drawing.SystemColors.Control
        Me._pic_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._pic_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.SetIndex(Me._pic_2, CType(2, Short))
        Me._pic_2.Location = New System.Drawing.Point(8, 18)
        Me._pic_2.Name = "_pic_2"
        Me._pic_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._pic_2.Size = New System.Drawing.Size(37, 40)
        Me._pic_2.TabIndex = 28
        Me._pic_2.TabStop = False
        '
        '_cbKomGeh_2
        '
        Me._cbKomGeh_2.AutoFocus = False
        Me._cbKomGeh_2.BackColor = System.Drawing.SystemColors.Window
        Me._cbKomGeh_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._cbKomGeh_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._cbKomGeh_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cbKomGeh_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._cbKomGeh_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbKomGeh.SetIndex(Me._cbKomGeh_2, CType(2, Short))
        Me._cbKomGeh_2.ListIndex = -1
        Me._cbKomGeh_2.Location = New System.Drawing.Point(180, 108)
        Me._cbKomGeh_2.Name = "_cbKomGeh_2"
        Me._cbKomGeh_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cbKomGeh_2.Size = New System.Drawing.Size(139, 21)
        Me._cbKomGeh_2.TabIndex = 9
        Me._cbKomGeh_2.ToolTipText = ""
        Me._cbKomGeh_2.TrimText = False
        Me._cbKomGeh_2.Visible = False
        '
        '_cmdDel_2
        '
        Me._cmdDel_2.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDel_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDel_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDel.SetIndex(Me._cmdDel_2, CType(2, Short))
        Me._cmdDel_2.Location = New System.Drawing.Point(334, 108)
        Me._cmdDel_2.Name = "_cmdDel_2"
        Me._cmdDel_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDel_2.Size = New System.Drawing.Size(105, 24)
        Me._cmdDel_2.TabIndex = 10
        Me._cmdDel_2.Text = "cmdDel(2)"
        Me._cmdDel_2.UseVisualStyleBackColor = True
        '
        '_txtSNr_2
        '
        Me._txtSNr_2.AutoFocus = False
        Me._txtSNr_2.BackColor = System.Drawing.Color.Ivory
        Me._txtSNr_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtSNr_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtSNr_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtSNr_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtSNr_2.HexLength = 8
        Me.txtSNr.SetIndex(Me._txtSNr_2, CType(2, Short))
        Me._txtSNr_2.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtSNr_2.Location = New System.Drawing.Point(206, 60)
        Me._txtSNr_2.MaxLength = 0
        Me._txtSNr_2.MaxValue = 0
        Me._txtSNr_2.MinValue = 0
        Me._txtSNr_2.Name = "_txtSNr_2"
        Me._txtSNr_2.SelLength = 0
        Me._txtSNr_2.SelStart = 0
        Me._txtSNr_2.Size = New System.Drawing.Size(83, 20)
        Me._txtSNr_2.TabIndex = 5
        Me._txtSNr_2.ToolTipText = ""
        Me._txtSNr_2.TrimText = False
        '
        '_txtTyp_2
        '
        Me._txtTyp_2.AutoFocus = False
        Me._txtTyp_2.BackColor = System.Drawing.Color.FromARGB(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtTyp_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtTyp_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtTyp_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtTyp_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtTyp_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtTyp_2.HexLength = 2
        Me.txtTyp.SetIndex(Me._txtTyp_2, CType(2, Short))
        Me._txtTyp_2.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtTyp_2.Location = New System.Drawing.Point(180, 60)
        Me._txtTyp_2.MaxLength = 0
        Me._txtTyp_2.MaxValue = 0
        Me._txtTyp_2.MinValue = 0
        Me._txtTyp_2.Name = "_txtTyp_2"
        Me._txtTyp_2.ReadOnly = True
        Me._txtTyp_2.SelLength = 0
        Me._txtTyp_2.SelStart = 0
        Me._txtTyp_2.Size = New System.Drawing.Size(23, 20)
        Me._txtTyp_2.TabIndex = 4
        Me._txtTyp_2.TabStop = False
        Me._txtTyp_2.ToolTipText = ""
        Me._txtTyp_2.TrimText = False
        '
        '_txtDesc_2
        '
        Me._txtDesc_2.AutoFocus = False
        Me._txtDesc_2.BackColor = System.Drawing.Color.Ivory
        Me._txtDesc_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtDesc_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtDesc_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtDesc_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtDesc_2.HexLength = 0
        Me.txtDesc.SetIndex(Me._txtDesc_2, CType(2, Short))
        Me._txtDesc_2.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtDesc_2.Location = New System.Drawing.Point(180, 36)
        Me._txtDesc_2.MaxLength = 60
        Me._txtDesc_2.MaxValue = 0
        Me._txtDesc_2.MinValue = 0
        Me._txtDesc_2.Name = "_txtDesc_2"
        Me._txtDesc_2.SelLength = 0
        Me._txtDesc_2.SelStart = 0
        Me._txtDesc_2.Size = New System.Drawing.Size(247, 20)
        Me._txtDesc_2.TabIndex = 2
        Me._txtDesc_2.ToolTipText = ""
        Me._txtDesc_2.TrimText = False
        '
        '_txtKBez_2
        '
        Me._txtKBez_2.AutoFocus = False
        Me._txtKBez_2.BackColor = System.Drawing.Color.Ivory
        Me._txtKBez_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtKBez_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtKBez_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtKBez_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtKBez_2.HexLength = 0
        Me.txtKBez.SetIndex(Me._txtKBez_2, CType(2, Short))
        Me._txtKBez_2.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtKBez_2.Location = New System.Drawing.Point(180, 84)
        Me._txtKBez_2.MaxLength = 20
        Me._txtKBez_2.MaxValue = 0
        Me._txtKBez_2.MinValue = 0
        Me._txtKBez_2.Name = "_txtKBez_2"
        Me._txtKBez_2.SelLength = 0
        Me._txtKBez_2.SelStart = 0
        Me._txtKBez_2.Size = New System.Drawing.Size(139, 20)
        Me._txtKBez_2.TabIndex = 7
        Me._txtKBez_2.ToolTipText = ""
        Me._txtKBez_2.TrimText = False
        '
        '_lblDesc_2
        '
        Me._lblDesc_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblDesc_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblDesc_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.SetIndex(Me._lblDesc_2, CType(2, Short))
        Me._lblDesc_2.Location = New System.Drawing.Point(48, 39)
        Me._lblDesc_2.Name = "_lblDesc_2"
        Me._lblDesc_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblDesc_2.Size = New System.Drawing.Size(127, 17)
        Me._lblDesc_2.TabIndex = 1
        Me._lblDesc_2.Text = "lblDesc(2)"
        Me._lblDesc_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblSNr_2
        '
        Me._lblSNr_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblSNr_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSNr_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSNr.SetIndex(Me._lblSNr_2, CType(2, Short))
        Me._lblSNr_2.Location = New System.Drawing.Point(8, 63)
        Me._lblSNr_2.Name = "_lblSNr_2"
        Me._lblSNr_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSNr_2.Size = New System.Drawing.Size(167, 17)
        Me._lblSNr_2.TabIndex = 3
        Me._lblSNr_2.Text = "lblSNr(2)"
        Me._lblSNr_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblKBez_2
        '
        Me._lblKBez_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblKBez_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblKBez_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKBez.SetIndex(Me._lblKBez_2, CType(2, Short))
        Me._lblKBez_2.Location = New System.Drawing.Point(8, 87)
        Me._lblKBez_2.Name = "_lblKBez_2"
        Me._lblKBez_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblKBez_2.Size = New System.Drawing.Size(167, 17)
        Me._lblKBez_2.TabIndex = 6
        Me._lblKBez_2.Text = "lblKBez(2)"
        Me._lblKBez_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblKomGeh_2
        '
        Me._lblKomGeh_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblKomGeh_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblKomGeh_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKomGeh.SetIndex(Me._lblKomGeh_2, CType(2, Short))
        Me._lblKomGeh_2.Location = New System.Drawing.Point(8, 112)
        Me._lblKomGeh_2.Name = "_lblKomGeh_2"
        Me._lblKomGeh_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblKomGeh_2.Size = New System.Drawing.Size(167, 17)
        Me._lblKomGeh_2.TabIndex = 8
        Me._lblKomGeh_2.Text = "lblKomGeh(2)"
        Me._lblKomGeh_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblKomGeh_2.Visible = False
        '
        '_lblInfo_2
        '
        Me._lblInfo_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblInfo_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblInfo_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.SetIndex(Me._lblInfo_2, CType(2, Short))
        Me._lblInfo_2.Location = New System.Drawing.Point(48, 14)
        Me._lblInfo_2.Name = "_lblInfo_2"
        Me._lblInfo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblInfo_2.Size = New System.Drawing.Size(391, 17)
        Me._lblInfo_2.TabIndex = 0
        Me._lblInfo_2.Text = "lblInfo(2)"
        Me._lblInfo_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblInfo_2.UseMnemonic = False
        '
        '_frmx_1
        '
        Me._frmx_1.BackColor = System.Drawing.Color.White
        Me._frmx_1.Controls.Add(Me._pic_1)
        Me._frmx_1.Controls.Add(Me._cbKomGeh_1)
        Me._frmx_1.Controls.Add(Me._cmdDel_1)
        Me._frmx_1.Controls.Add(Me._txtSNr_1)
        Me._frmx_1.Controls.Add(Me._txtTyp_1)
        Me._frmx_1.Controls.Add(Me._txtDesc_1)
        Me._frmx_1.Controls.Add(Me._txtKBez_1)
        Me._frmx_1.Controls.Add(Me._lblDesc_1)
        Me._frmx_1.Controls.Add(Me._lblSNr_1)
        Me._frmx_1.Controls.Add(Me._lblKBez_1)
        Me._frmx_1.Controls.Add(Me._lblKomGeh_1)
        Me._frmx_1.Controls.Add(Me._lblInfo_1)
        Me._frmx_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmx.SetIndex(Me._frmx_1, CType(1, Short))
        Me._frmx_1.Location = New System.Drawing.Point(4, 144)
        Me._frmx_1.Name = "_frmx_1"
        Me._frmx_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmx_1.Size = New System.Drawing.Size(449, 141)
        Me._frmx_1.TabIndex = 2
        Me._frmx_1.TabStop = False
        Me._frmx_1.Text = "frmx(1)"
        '
        '_pic_1
        '
        Me._pic_1.BackColor = System.Drawing.SystemColors.Control
        Me._pic_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._pic_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.SetIndex(Me._pic_1, CType(1, Short))
        Me._pic_1.Location = New System.Drawing.Point(8, 18)
        Me._pic_1.Name = "_pic_1"
        Me._pic_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._pic_1.Size = New System.Drawing.Size(37, 40)
        Me._pic_1.TabIndex = 15
        Me._pic_1.TabStop = False
        '
        '_cbKomGeh_1
        '
        Me._cbKomGeh_1.AutoFocus = False
        Me._cbKomGeh_1.BackColor = System.Drawing.SystemColors.Window
        Me._cbKomGeh_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._cbKomGeh_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cbKomGeh_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cbKomGeh_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._cbKomGeh_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbKomGeh.SetIndex(Me._cbKomGeh_1, CType(1, Short))
        Me._cbKomGeh_1.ListIndex = -1
        Me._cbKomGeh_1.Location = New System.Drawing.Point(180, 108)
        Me._cbKomGeh_1.Name = "_cbKomGeh_1"
        Me._cbKomGeh_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cbKomGeh_1.Size = New System.Drawing.Size(139, 21)
        Me._cbKomGeh_1.TabIndex = 9
        Me._cbKomGeh_1.ToolTipText = ""
        Me._cbKomGeh_1.TrimText = False
        Me._cbKomGeh_1.Visible = False
        '
        '_cmdDel_1
        '
        Me._cmdDel_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDel_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDel_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDel.SetIndex(Me._cmdDel_1, CType(1, Short))
        Me._cmdDel_1.Location = New System.Drawing.Point(334, 108)
        Me._cmdDel_1.Name = "_cmdDel_1"
        Me._cmdDel_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDel_1.Size = New System.Drawing.Size(105, 24)
        Me._cmdDel_1.TabIndex = 10
        Me._cmdDel_1.Text = "cmdDel(1)"
        Me._cmdDel_1.UseVisualStyleBackColor = True
        '
        '_txtSNr_1
        '
        Me._txtSNr_1.AutoFocus = False
        Me._txtSNr_1.BackColor = System.Drawing.Color.Ivory
        Me._txtSNr_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtSNr_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtSNr_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtSNr_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtSNr_1.HexLength = 8
        Me.txtSNr.SetIndex(Me._txtSNr_1, CType(1, Short))
        Me._txtSNr_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtSNr_1.Location = New System.Drawing.Point(206, 60)
        Me._txtSNr_1.MaxLength = 0
        Me._txtSNr_1.MaxValue = 0
        Me._txtSNr_1.MinValue = 0
        Me._txtSNr_1.Name = "_txtSNr_1"
        Me._txtSNr_1.SelLength = 0
        Me._txtSNr_1.SelStart = 0
        Me._txtSNr_1.Size = New System.Drawing.Size(83, 20)
        Me._txtSNr_1.TabIndex = 5
        Me._txtSNr_1.ToolTipText = ""
        Me._txtSNr_1.TrimText = False
        '
        '_txtTyp_1
        '
        Me._txtTyp_1.AutoFocus = False
        Me._txtTyp_1.BackColor = System.Drawing.Color.FromARGB(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtTyp_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtTyp_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtTyp_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtTyp_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtTyp_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtTyp_1.HexLength = 2
        Me.txtTyp.SetIndex(Me._txtTyp_1, CType(1, Short))
        Me._txtTyp_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtTyp_1.Location = New System.Drawing.Point(180, 60)
        Me._txtTyp_1.MaxLength = 0
        Me._txtTyp_1.MaxValue = 0
        Me._txtTyp_1.MinValue = 0
        Me._txtTyp_1.Name = "_txtTyp_1"
        Me._txtTyp_1.ReadOnly = True
        Me._txtTyp_1.SelLength = 0
        Me._txtTyp_1.SelStart = 0
        Me._txtTyp_1.Size = New System.Drawing.Size(23, 20)
        Me._txtTyp_1.TabIndex = 4
        Me._txtTyp_1.TabStop = False
        Me._txtTyp_1.ToolTipText = ""
        Me._txtTyp_1.TrimText = False
        '
        '_txtDesc_1
        '
        Me._txtDesc_1.AutoFocus = False
        Me._txtDesc_1.BackColor = System.Drawing.Color.Ivory
        Me._txtDesc_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtDesc_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtDesc_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtDesc_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtDesc_1.HexLength = 0
        Me.txtDesc.SetIndex(Me._txtDesc_1, CType(1, Short))
        Me._txtDesc_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtDesc_1.Location = New System.Drawing.Point(180, 36)
        Me._txtDesc_1.MaxLength = 60
        Me._txtDesc_1.MaxValue = 0
        Me._txtDesc_1.MinValue = 0
        Me._txtDesc_1.Name = "_txtDesc_1"
        Me._txtDesc_1.SelLength = 0
        Me._txtDesc_1.SelStart = 0
        Me._txtDesc_1.Size = New System.Drawing.Size(247, 20)
        Me._txtDesc_1.TabIndex = 2
        Me._txtDesc_1.ToolTipText = ""
        Me._txtDesc_1.TrimText = False
        '
        '_txtKBez_1
        '
        Me._txtKBez_1.AutoFocus = False
        Me._txtKBez_1.BackColor = System.Drawing.Color.Ivory
        Me._txtKBez_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtKBez_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtKBez_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtKBez_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtKBez_1.HexLength = 0
        Me.txtKBez.SetIndex(Me._txtKBez_1, CType(1, Short))
        Me._txtKBez_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtKBez_1.Location = New System.Drawing.Point(180, 84)
        Me._txtKBez_1.MaxLength = 20
        Me._txtKBez_1.MaxValue = 0
        Me._txtKBez_1.MinValue = 0
        Me._txtKBez_1.Name = "_txtKBez_1"
        Me._txtKBez_1.SelLength = 0
        Me._txtKBez_1.SelStart = 0
        Me._txtKBez_1.Size = New System.Drawing.Size(139, 20)
        Me._txtKBez_1.TabIndex = 7
        Me._txtKBez_1.ToolTipText = ""
        Me._txtKBez_1.TrimText = False
        '
        '_lblDesc_1
        '
        Me._lblDesc_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblDesc_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblDesc_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.SetIndex(Me._lblDesc_1, CType(1, Short))
        Me._lblDesc_1.Location = New System.Drawing.Point(48, 39)
        Me._lblDesc_1.Name = "_lblDesc_1"
        Me._lblDesc_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblDesc_1.Size = New System.Drawing.Size(127, 17)
        Me._lblDesc_1.TabIndex = 1
        Me._lblDesc_1.Text = "lblDesc(1)"
        Me._lblDesc_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblSNr_1
        '
        Me._lblSNr_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblSNr_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSNr_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSNr.SetIndex(Me._lblSNr_1, CType(1, Short))
        Me._lblSNr_1.Location = New System.Drawing.Point(8, 63)
        Me._lblSNr_1.Name = "_lblSNr_1"
        Me._lblSNr_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSNr_1.Size = New System.Drawing.Size(167, 17)
        Me._lblSNr_1.TabIndex = 3
        Me._lblSNr_1.Text = "lblSNr(1)"
        Me._lblSNr_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblKBez_1
        '
        Me._lblKBez_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblKBez_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblKBez_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKBez.SetIndex(Me._lblKBez_1, CType(1, Short))
        Me._lblKBez_1.Location = New System.Drawing.Point(8, 87)
        Me._lblKBez_1.Name = "_lblKBez_1"
        Me._lblKBez_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblKBez_1.Size = New System.Drawing.Size(167, 17)
        Me._lblKBez_1.TabIndex = 6
        Me._lblKBez_1.Text = "lblKBez(1)"
        Me._lblKBez_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblKomGeh_1
        '
        Me._lblKomGeh_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblKomGeh_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblKomGeh_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKomGeh.SetIndex(Me._lblKomGeh_1, CType(1, Short))
        Me._lblKomGeh_1.Location = New System.Drawing.Point(8, 112)
        Me._lblKomGeh_1.Name = "_lblKomGeh_1"
        Me._lblKomGeh_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblKomGeh_1.Size = New System.Drawing.Size(167, 17)
        Me._lblKomGeh_1.TabIndex = 8
        Me._lblKomGeh_1.Text = "lblKomGeh(1)"
        Me._lblKomGeh_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblKomGeh_1.Visible = False
        '
        '_lblInfo_1
        '
        Me._lblInfo_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblInfo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblInfo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.SetIndex(Me._lblInfo_1, CType(1, Short))
        Me._lblInfo_1.Location = New System.Drawing.Point(48, 14)
        Me._lblInfo_1.Name = "_lblInfo_1"
        Me._lblInfo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblInfo_1.Size = New System.Drawing.Size(391, 17)
        Me._lblInfo_1.TabIndex = 0
        Me._lblInfo_1.Text = "lblInfo(1)"
        Me._lblInfo_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblInfo_1.UseMnemonic = False
        '
        'cmdLE
        '
        Me.cmdLE.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.cmdLE.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLE.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLE.Location = New System.Drawing.Point(8, 436)
        Me.cmdLE.Name = "cmdLE"
        Me.cmdLE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLE.Size = New System.Drawing.Size(109, 25)
        Me.cmdLE.TabIndex = 4
        Me.cmdLE.Text = "cmdLE"
        Me.cmdLE.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(346, 436)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(105, 25)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(236, 436)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(105, 25)
        Me.cmdOk.TabIndex = 6
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        '_frmx_0
        '
        Me._frmx_0.BackColor = System.Drawing.Color.White
        Me._frmx_0.Controls.Add(Me._cmdDel_0)
        Me._frmx_0.Controls.Add(Me._cbKomGeh_0)
        Me._frmx_0.Controls.Add(Me._pic_0)
        Me._frmx_0.Controls.Add(Me._txtSNr_0)
        Me._frmx_0.Controls.Add(Me._txtTyp_0)
        Me._frmx_0.Controls.Add(Me._txtDesc_0)
        Me._frmx_0.Controls.Add(Me._txtKBez_0)
        Me._frmx_0.Controls.Add(Me._lblInfo_0)
        Me._frmx_0.Controls.Add(Me._lblKomGeh_0)
        Me._frmx_0.Controls.Add(Me._lblKBez_0)
        Me._frmx_0.Controls.Add(Me._lblSNr_0)
        Me._frmx_0.Controls.Add(Me._lblDesc_0)
        Me._frmx_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmx.SetIndex(Me._frmx_0, CType(0, Short))
        Me._frmx_0.Location = New System.Drawing.Point(4, 0)
        Me._frmx_0.Name = "_frmx_0"
        Me._frmx_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmx_0.Size = New System.Drawing.Size(449, 141)
        Me._frmx_0.TabIndex = 1
        Me._frmx_0.TabStop = False
        Me._frmx_0.Text = "frmx(0)"
        '
        '_cmdDel_0
        '
        Me._cmdDel_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDel_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDel_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDel.SetIndex(Me._cmdDel_0, CType(0, Short))
        Me._cmdDel_0.Location = New System.Drawing.Point(334, 108)
        Me._cmdDel_0.Name = "_cmdDel_0"
        Me._cmdDel_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDel_0.Size = New System.Drawing.Size(105, 24)
        Me._cmdDel_0.TabIndex = 10
        Me._cmdDel_0.Text = "cmdDel(0)"
        Me._cmdDel_0.UseVisualStyleBackColor = True
        '
        '_cbKomGeh_0
        '
        Me._cbKomGeh_0.AutoFocus = False
        Me._cbKomGeh_0.BackColor = System.Drawing.SystemColors.Window
        Me._cbKomGeh_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._cbKomGeh_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cbKomGeh_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cbKomGeh_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._cbKomGeh_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbKomGeh.SetIndex(Me._cbKomGeh_0, CType(0, Short))
        Me._cbKomGeh_0.ListIndex = -1
        Me._cbKomGeh_0.Location = New System.Drawing.Point(180, 108)
        Me._cbKomGeh_0.Name = "_cbKomGeh_0"
        Me._cbKomGeh_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cbKomGeh_0.Size = New System.Drawing.Size(139, 21)
        Me._cbKomGeh_0.TabIndex = 9
        Me._cbKomGeh_0.ToolTipText = ""
        Me._cbKomGeh_0.TrimText = False
        Me._cbKomGeh_0.Visible = False
        '
        '_pic_0
        '
        Me._pic_0.BackColor = System.Drawing.SystemColors.Control
        Me._pic_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._pic_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.SetIndex(Me._pic_0, CType(0, Short))
        Me._pic_0.Location = New System.Drawing.Point(8, 18)
        Me._pic_0.Name = "_pic_0"
        Me._pic_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._pic_0.Size = New System.Drawing.Size(37, 40)
        Me._pic_0.TabIndex = 2
        Me._pic_0.TabStop = False
        '
        '_txtSNr_0
        '
        Me._txtSNr_0.AutoFocus = False
        Me._txtSNr_0.BackColor = System.Drawing.Color.Ivory
        Me._txtSNr_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtSNr_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtSNr_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtSNr_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtSNr_0.HexLength = 8
        Me.txtSNr.SetIndex(Me._txtSNr_0, CType(0, Short))
        Me._txtSNr_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtSNr_0.Location = New System.Drawing.Point(206, 60)
        Me._txtSNr_0.MaxLength = 0
        Me._txtSNr_0.MaxValue = 0
        Me._txtSNr_0.MinValue = 0
        Me._txtSNr_0.Name = "_txtSNr_0"
        Me._txtSNr_0.SelLength = 0
        Me._txtSNr_0.SelStart = 0
        Me._txtSNr_0.Size = New System.Drawing.Size(83, 20)
        Me._txtSNr_0.TabIndex = 5
        Me._txtSNr_0.ToolTipText = ""
        Me._txtSNr_0.TrimText = False
        '
        '_txtTyp_0
        '
        Me._txtTyp_0.AutoFocus = False
        Me._txtTyp_0.BackColor = System.Drawing.Color.FromARGB(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtTyp_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtTyp_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtTyp_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtTyp_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtTyp_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtTyp_0.HexLength = 2
        Me.txtTyp.SetIndex(Me._txtTyp_0, CType(0, Short))
        Me._txtTyp_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtTyp_0.Location = New System.Drawing.Point(180, 60)
        Me._txtTyp_0.MaxLength = 0
        Me._txtTyp_0.MaxValue = 0
        Me._txtTyp_0.MinValue = 0
        Me._txtTyp_0.Name = "_txtTyp_0"
        Me._txtTyp_0.ReadOnly = True
        Me._txtTyp_0.SelLength = 0
        Me._txtTyp_0.SelStart = 0
        Me._txtTyp_0.Size = New System.Drawing.Size(23, 20)
        Me._txtTyp_0.TabIndex = 4
        Me._txtTyp_0.TabStop = False
        Me._txtTyp_0.ToolTipText = ""
        Me._txtTyp_0.TrimText = False
        '
        '_txtDesc_0
        '
        Me._txtDesc_0.AutoFocus = False
        Me._txtDesc_0.BackColor = System.Drawing.Color.Ivory
        Me._txtDesc_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtDesc_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtDesc_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtDesc_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtDesc_0.HexLength = 0
        Me.txtDesc.SetIndex(Me._txtDesc_0, CType(0, Short))
        Me._txtDesc_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtDesc_0.Location = New System.Drawing.Point(180, 36)
        Me._txtDesc_0.MaxLength = 60
        Me._txtDesc_0.MaxValue = 0
        Me._txtDesc_0.MinValue = 0
        Me._txtDesc_0.Name = "_txtDesc_0"
        Me._txtDesc_0.SelLength = 0
        Me._txtDesc_0.SelStart = 0
        Me._txtDesc_0.Size = New System.Drawing.Size(247, 20)
        Me._txtDesc_0.TabIndex = 2
        Me._txtDesc_0.ToolTipText = ""
        Me._txtDesc_0.TrimText = False
        '
        '_txtKBez_0
        '
        Me._txtKBez_0.AutoFocus = False
        Me._txtKBez_0.BackColor = System.Drawing.Color.Ivory
        Me._txtKBez_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtKBez_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtKBez_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtKBez_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtKBez_0.HexLength = 0
        Me.txtKBez.SetIndex(Me._txtKBez_0, CType(0, Short))
        Me._txtKBez_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me._txtKBez_0.Location = New System.Drawing.Point(180, 84)
        Me._txtKBez_0.MaxLength = 20
        Me._txtKBez_0.MaxValue = 0
        Me._txtKBez_0.MinValue = 0
        Me._txtKBez_0.Name = "_txtKBez_0"
        Me._txtKBez_0.SelLength = 0
        Me._txtKBez_0.SelStart = 0
        Me._txtKBez_0.Size = New System.Drawing.Size(139, 20)
        Me._txtKBez_0.TabIndex = 7
        Me._txtKBez_0.ToolTipText = ""
        Me._txtKBez_0.TrimText = False
        '
        '_lblInfo_0
        '
        Me._lblInfo_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblInfo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblInfo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.SetIndex(Me._lblInfo_0, CType(0, Short))
        Me._lblInfo_0.Location = New System.Drawing.Point(48, 14)
        Me._lblInfo_0.Name = "_lblInfo_0"
        Me._lblInfo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblInfo_0.Size = New System.Drawing.Size(391, 17)
        Me._lblInfo_0.TabIndex = 0
        Me._lblInfo_0.Text = "lblInfo(0)"
        Me._lblInfo_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblInfo_0.UseMnemonic = False
        '
        '_lblKomGeh_0
        '
        Me._lblKomGeh_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblKomGeh_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblKomGeh_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKomGeh.SetIndex(Me._lblKomGeh_0, CType(0, Short))
        Me._lblKomGeh_0.Location = New System.Drawing.Point(8, 112)
        Me._lblKomGeh_0.Name = "_lblKomGeh_0"
        Me._lblKomGeh_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblKomGeh_0.Size = New System.Drawing.Size(167, 17)
        Me._lblKomGeh_0.TabIndex = 8
        Me._lblKomGeh_0.Text = "lblKomGeh(0)"
        Me._lblKomGeh_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblKomGeh_0.Visible = False
        '
        '_lblKBez_0
        '
        Me._lblKBez_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblKBez_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblKBez_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKBez.SetIndex(Me._lblKBez_0, CType(0, Short))
        Me._lblKBez_0.Location = New System.Drawing.Point(8, 87)
        Me._lblKBez_0.Name = "_lblKBez_0"
        Me._lblKBez_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblKBez_0.Size = New System.Drawing.Size(167, 17)
        Me._lblKBez_0.TabIndex = 6
        Me._lblKBez_0.Text = "lblKBez(0)"
        Me._lblKBez_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblSNr_0
        '
        Me._lblSNr_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblSNr_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSNr_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSNr.SetIndex(Me._lblSNr_0, CType(0, Short))
        Me._lblSNr_0.Location = New System.Drawing.Point(8, 63)
        Me._lblSNr_0.Name = "_lblSNr_0"
        Me._lblSNr_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSNr_0.Size = New System.Drawing.Size(167, 17)
        Me._lblSNr_0.TabIndex = 3
        Me._lblSNr_0.Text = "lblSNr(0)"
        Me._lblSNr_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblDesc_0
        '
        Me._lblDesc_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblDesc_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblDesc_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.SetIndex(Me._lblDesc_0, CType(0, Short))
        Me._lblDesc_0.Location = New System.Drawing.Point(48, 39)
        Me._lblDesc_0.Name = "_lblDesc_0"
        Me._lblDesc_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblDesc_0.Size = New System.Drawing.Size(127, 17)
        Me._lblDesc_0.TabIndex = 1
        Me._lblDesc_0.Text = "lblDesc(0)"
        Me._lblDesc_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'conf_lemfF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(457, 467)
        Me.Controls.Add(Me.cmdProg)
        Me.Controls.Add(Me._frmx_2)
        Me.Controls.Add(Me._frmx_1)
        Me.Controls.Add(Me.cmdLE)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me._frmx_0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "conf_lemfF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "conf_lemfF"
        Me._frmx_2.ResumeLayout(False)
        Me._frmx_2.PerformLayout()
        CType(Me._pic_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me._frmx_1.ResumeLayout(False)
        Me._frmx_1.PerformLayout()
        CType(Me._pic_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me._frmx_0.ResumeLayout(False)
        Me._frmx_0.PerformLayout()
        CType(Me._pic_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbKomGeh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdDel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.frmx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblKBez, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblKomGeh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSNr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKBez, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSNr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTyp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdProg As System.Windows.Forms.Button
    Public WithEvents _pic_2 As System.Windows.Forms.PictureBox
    Public WithEvents _cbKomGeh_2 As cyvilor.ctrl_cb
    Public WithEvents _cmdDel_2 As System.Windows.Forms.Button
    Public WithEvents _txtSNr_2 As cyvilor.ctrl_txt
    Public WithEvents _txtTyp_2 As cyvilor.ctrl_txt
    Public WithEvents _txtDesc_2 As cyvilor.ctrl_txt
    Public WithEvents _txtKBez_2 As cyvilor.ctrl_txt
    Public WithEvents _lblDesc_2 As System.Windows.Forms.Label
    Public WithEvents _lblSNr_2 As System.Windows.Forms.Label
    Public WithEvents _lblKBez_2 As System.Windows.Forms.Label
    Public WithEvents _lblKomGeh_2 As System.Windows.Forms.Label
    Public WithEvents _lblInfo_2 As System.Windows.Forms.Label
    Public WithEvents _frmx_2 As System.Windows.Forms.GroupBox
    Public WithEvents _pic_1 As System.Windows.Forms.PictureBox
    Public WithEvents _cbKomGeh_1 As cyvilor.ctrl_cb
    Public WithEvents _cmdDel_1 As System.Windows.Forms.Button
    Public WithEvents _txtSNr_1 As cyvilor.ctrl_txt
    Public WithEvents _txtTyp_1 As cyvilor.ctrl_txt
    Public WithEvents _txtDesc_1 As cyvilor.ctrl_txt
    Public WithEvents _txtKBez_1 As cyvilor.ctrl_txt
    Public WithEvents _lblDesc_1 As System.Windows.Forms.Label
    Public WithEvents _lblSNr_1 As System.Windows.Forms.Label
    Public WithEvents _lblKBez_1 As System.Windows.Forms.Label
    Public WithEvents _lblKomGeh_1 As System.Windows.Forms.Label
    Public WithEvents _lblInfo_1 As System.Windows.Forms.Label
    Public WithEvents _frmx_1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdLE As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents _cmdDel_0 As System.Windows.Forms.Button
    Public WithEvents _cbKomGeh_0 As cyvilor.ctrl_cb
    Public WithEvents _pic_0 As System.Windows.Forms.PictureBox
    Public WithEvents _txtSNr_0 As cyvilor.ctrl_txt
    Public WithEvents _txtTyp_0 As cyvilor.ctrl_txt
    Public WithEvents _txtDesc_0 As cyvilor.ctrl_txt
    Public WithEvents _txtKBez_0 As cyvilor.ctrl_txt
    Public WithEvents _lblInfo_0 As System.Windows.Forms.Label
    Public WithEvents _lblKomGeh_0 As System.Windows.Forms.Label
    Public WithEvents _lblKBez_0 As System.Windows.Forms.Label
    Public WithEvents _lblSNr_0 As System.Windows.Forms.Label
    Public WithEvents _lblDesc_0 As System.Windows.Forms.Label
    Public WithEvents _frmx_0 As System.Windows.Forms.GroupBox
    Public WithEvents cbKomGeh As Microsoft.VisualBasic.Compatibility.VB6.ComboBoxArray
    Public WithEvents cmdDel As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents frmx As Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray
    Public WithEvents lblDesc As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lblInfo As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lblKBez As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lblKomGeh As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lblSNr As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents pic As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
    Public WithEvents txtDesc As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Public WithEvents txtKBez As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Public WithEvents txtSNr As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Public WithEvents txtTyp As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
#End Region
End Class
