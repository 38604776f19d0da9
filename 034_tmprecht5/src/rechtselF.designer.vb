Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rechtselF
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
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents txtZeitBis As galrarel.ctrl_txt
	Public WithEvents txtDatumBis As galrarel.ctrl_txt
	Public WithEvents txtZeitVon As galrarel.ctrl_txt
	Public WithEvents txtDatumVon As galrarel.ctrl_txt
	Public WithEvents lvStamms As galrarel.ctrl_lv
	Public WithEvents lvDevices As galrarel.ctrl_lv
	Public WithEvents lvZeitzonen As galrarel.ctrl_lv
	Public WithEvents lblZeitzonen As System.Windows.Forms.Label
	Public WithEvents lblDevices As System.Windows.Forms.Label
	Public WithEvents lblStamms As System.Windows.Forms.Label
	Public WithEvents lblVonBis As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents frmRechte As System.Windows.Forms.GroupBox
    Public WithEvents _stb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents stb2 As System.Windows.Forms.StatusStrip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.frmRechte = New System.Windows.Forms.GroupBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.txtZeitBis = New galrarel.ctrl_txt
        Me.txtDatumBis = New galrarel.ctrl_txt
        Me.txtZeitVon = New galrarel.ctrl_txt
        Me.txtDatumVon = New galrarel.ctrl_txt
        Me.lvStamms = New galrarel.ctrl_lv
        Me.lvDevices = New galrarel.ctrl_lv
        Me.lvZeitzonen = New galrarel.ctrl_lv
        Me.lblZeitzonen = New System.Windows.Forms.Label
        Me.lblDevices = New System.Windows.Forms.Label
        Me.lblStamms = New System.Windows.Forms.Label
        Me.lblVonBis = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.stb2 = New System.Windows.Forms.StatusStrip
        Me._stb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.frmRechte.SuspendLayout()
        Me.stb2.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmRechte
        '
        Me.frmRechte.BackColor = System.Drawing.Color.White
        Me.frmRechte.Controls.Add(Me.cmdOk)
        Me.frmRechte.Controls.Add(Me.cmdEsc)
        Me.frmRechte.Controls.Add(Me.txtZeitBis)
        Me.frmRechte.Controls.Add(Me.txtDatumBis)
        Me.frmRechte.Controls.Add(Me.txtZeitVon)
        Me.frmRechte.Controls.Add(Me.txtDatumVon)
        Me.frmRechte.Controls.Add(Me.lvStamms)
        Me.frmRechte.Controls.Add(Me.lvDevices)
        Me.frmRechte.Controls.Add(Me.lvZeitzonen)
        Me.frmRechte.Controls.Add(Me.lblZeitzonen)
        Me.frmRechte.Controls.Add(Me.lblDevices)
        Me.frmRechte.Controls.Add(Me.lblStamms)
        Me.frmRechte.Controls.Add(Me.lblVonBis)
        Me.frmRechte.Controls.Add(Me.Line1)
        Me.frmRechte.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmRechte.Location = New System.Drawing.Point(4, 4)
        Me.frmRechte.Name = "frmRechte"
        Me.frmRechte.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmRechte.Size = New System.Drawing.Size(619, 515)
        Me.frmRechte.TabIndex = 0
        Me.frmRechte.TabStop = False
        Me.frmRechte.Text = "rights"
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(494, 424)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 12
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(494, 452)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 13
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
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
        Me.txtZeitBis.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtZeitBis.Location = New System.Drawing.Point(388, 20)
        Me.txtZeitBis.MaxValue = 0
        Me.txtZeitBis.MinValue = 0
        Me.txtZeitBis.Name = "txtZeitBis"
        Me.txtZeitBis.SelLength = 0
        Me.txtZeitBis.SelStart = 0
        Me.txtZeitBis.Size = New System.Drawing.Size(37, 20)
        Me.txtZeitBis.TabIndex = 5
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
        Me.txtDatumBis.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtDatumBis.Location = New System.Drawing.Point(322, 20)
        Me.txtDatumBis.MaxValue = 0
        Me.txtDatumBis.MinValue = 0
        Me.txtDatumBis.Name = "txtDatumBis"
        Me.txtDatumBis.SelLength = 0
        Me.txtDatumBis.SelStart = 0
        Me.txtDatumBis.Size = New System.Drawing.Size(65, 20)
        Me.txtDatumBis.TabIndex = 4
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
        Me.txtZeitVon.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtZeitVon.Location = New System.Drawing.Point(256, 20)
        Me.txtZeitVon.MaxValue = 0
        Me.txtZeitVon.MinValue = 0
        Me.txtZeitVon.Name = "txtZeitVon"
        Me.txtZeitVon.SelLength = 0
        Me.txtZeitVon.SelStart = 0
        Me.txtZeitVon.Size = New System.Drawing.Size(37, 20)
        Me.txtZeitVon.TabIndex = 3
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
        Me.txtDatumVon.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtDatumVon.Location = New System.Drawing.Point(190, 20)
        Me.txtDatumVon.MaxValue = 0
        Me.txtDatumVon.MinValue = 0
        Me.txtDatumVon.Name = "txtDatumVon"
        Me.txtDatumVon.SelLength = 0
        Me.txtDatumVon.SelStart = 0
        Me.txtDatumVon.Size = New System.Drawing.Size(65, 20)
        Me.txtDatumVon.TabIndex = 2
        Me.txtDatumVon.ToolTipText = ""
        Me.txtDatumVon.TrimText = False
        '
        'lvStamms
        '
        Me.lvStamms.AllowDrag = False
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
        Me.lvStamms.Location = New System.Drawing.Point(6, 68)
        Me.lvStamms.MultiSelect = False
        Me.lvStamms.Name = "lvStamms"
        Me.lvStamms.Size = New System.Drawing.Size(605, 153)
        Me.lvStamms.SmallIcons = Nothing
        Me.lvStamms.SortKey = -1
        Me.lvStamms.TabIndex = 7
        Me.lvStamms.ToolTipText = ""
        Me.lvStamms.UseCompatibleStateImageBehavior = False
        Me.lvStamms.View = System.Windows.Forms.View.Details
        '
        'lvDevices
        '
        Me.lvDevices.AllowDrag = False
        Me.lvDevices.AutoFocus = False
        Me.lvDevices.BackColor = System.Drawing.Color.Ivory
        Me.lvDevices.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvDevices.DisableBackColorAutoSet = False
        Me.lvDevices.DisplayFind = True
        Me.lvDevices.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.HideSelection = False
        Me.lvDevices.Icons = Nothing
        Me.lvDevices.lKey = Nothing
        Me.lvDevices.Location = New System.Drawing.Point(6, 240)
        Me.lvDevices.MultiSelect = False
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(605, 153)
        Me.lvDevices.SmallIcons = Nothing
        Me.lvDevices.SortKey = -1
        Me.lvDevices.TabIndex = 9
        Me.lvDevices.ToolTipText = ""
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'lvZeitzonen
        '
        Me.lvZeitzonen.AllowDrag = False
        Me.lvZeitzonen.AutoFocus = False
        Me.lvZeitzonen.BackColor = System.Drawing.Color.Ivory
        Me.lvZeitzonen.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvZeitzonen.DisableBackColorAutoSet = False
        Me.lvZeitzonen.DisplayFind = True
        Me.lvZeitzonen.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvZeitzonen.FullRowSelect = True
        Me.lvZeitzonen.HideSelection = False
        Me.lvZeitzonen.Icons = Nothing
        Me.lvZeitzonen.lKey = Nothing
        Me.lvZeitzonen.Location = New System.Drawing.Point(6, 412)
        Me.lvZeitzonen.MultiSelect = False
        Me.lvZeitzonen.Name = "lvZeitzonen"
        Me.lvZeitzonen.Size = New System.Drawing.Size(467, 85)
        Me.lvZeitzonen.SmallIcons = Nothing
        Me.lvZeitzonen.SortKey = -1
        Me.lvZeitzonen.TabIndex = 11
        Me.lvZeitzonen.ToolTipText = ""
        Me.lvZeitzonen.UseCompatibleStateImageBehavior = False
        Me.lvZeitzonen.View = System.Windows.Forms.View.Details
        '
        'lblZeitzonen
        '
        Me.lblZeitzonen.BackColor = System.Drawing.SystemColors.Control
        Me.lblZeitzonen.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZeitzonen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZeitzonen.Location = New System.Drawing.Point(6, 398)
        Me.lblZeitzonen.Name = "lblZeitzonen"
        Me.lblZeitzonen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZeitzonen.Size = New System.Drawing.Size(463, 14)
        Me.lblZeitzonen.TabIndex = 10
        Me.lblZeitzonen.Text = "lblZeitzonen"
        Me.lblZeitzonen.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblDevices
        '
        Me.lblDevices.BackColor = System.Drawing.SystemColors.Control
        Me.lblDevices.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDevices.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDevices.Location = New System.Drawing.Point(6, 226)
        Me.lblDevices.Name = "lblDevices"
        Me.lblDevices.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDevices.Size = New System.Drawing.Size(603, 14)
        Me.lblDevices.TabIndex = 8
        Me.lblDevices.Text = "lblDevices"
        Me.lblDevices.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblStamms
        '
        Me.lblStamms.BackColor = System.Drawing.SystemColors.Control
        Me.lblStamms.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStamms.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStamms.Location = New System.Drawing.Point(6, 54)
        Me.lblStamms.Name = "lblStamms"
        Me.lblStamms.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStamms.Size = New System.Drawing.Size(601, 14)
        Me.lblStamms.TabIndex = 6
        Me.lblStamms.Text = "lblStamms"
        Me.lblStamms.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVonBis
        '
        Me.lblVonBis.BackColor = System.Drawing.SystemColors.Control
        Me.lblVonBis.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVonBis.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVonBis.Location = New System.Drawing.Point(6, 23)
        Me.lblVonBis.Name = "lblVonBis"
        Me.lblVonBis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVonBis.Size = New System.Drawing.Size(181, 17)
        Me.lblVonBis.TabIndex = 1
        Me.lblVonBis.Text = "vonbis"
        Me.lblVonBis.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(302, 30)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(12, 1)
        Me.Line1.TabIndex = 14
        '
        'stb2
        '
        Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel1})
        Me.stb2.Location = New System.Drawing.Point(0, 522)
        Me.stb2.Name = "stb2"
        Me.stb2.Size = New System.Drawing.Size(627, 22)
        Me.stb2.TabIndex = 14
        '
        'stb2_Panel1
        '
        Me._stb2_Panel1.AutoSize = False
        Me._stb2_Panel1.BorderSides = CType(((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.None), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel1.Name = "_stb2_Panel1"
        Me._stb2_Panel1.Size = New System.Drawing.Size(612, 22)
        Me._stb2_Panel1.Spring = True
        '
        'rechtselF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(627, 544)
        Me.Controls.Add(Me.frmRechte)
        Me.Controls.Add(Me.stb2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MinimizeBox = False
        Me.Name = "rechtselF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "rechtselF"
        Me.frmRechte.ResumeLayout(False)
        Me.frmRechte.PerformLayout()
        Me.stb2.ResumeLayout(False)
        Me.stb2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
