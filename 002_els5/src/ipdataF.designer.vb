<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ipdataF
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
    Public WithEvents txtIPAddr As cyvilor.ctrl_txt
    Public WithEvents txtIPMask As cyvilor.ctrl_txt
    Public WithEvents txtGateway As cyvilor.ctrl_txt
    Public WithEvents lblGateway As System.Windows.Forms.Label
    Public WithEvents lblIPMask As System.Windows.Forms.Label
    Public WithEvents lblIPAddr As System.Windows.Forms.Label
    Public WithEvents frmIP As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmIP = New System.Windows.Forms.GroupBox()
        Me.txtIPAddr = New cyvilor.ctrl_txt
        Me.txtIPMask = New cyvilor.ctrl_txt
        Me.txtGateway = New cyvilor.ctrl_txt
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblIPMask = New System.Windows.Forms.Label()
        Me.lblIPAddr = New System.Windows.Forms.Label()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frmIP.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmIP
        '
        Me.frmIP.BackColor = System.Drawing.SystemColors.Control
        Me.frmIP.Controls.Add(Me.txtIPAddr)
        Me.frmIP.Controls.Add(Me.txtIPMask)
        Me.frmIP.Controls.Add(Me.txtGateway)
        Me.frmIP.Controls.Add(Me.lblGateway)
        Me.frmIP.Controls.Add(Me.lblIPMask)
        Me.frmIP.Controls.Add(Me.lblIPAddr)
        Me.frmIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmIP.Location = New System.Drawing.Point(6, 6)
        Me.frmIP.Name = "frmIP"
        Me.frmIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmIP.Size = New System.Drawing.Size(291, 99)
        Me.frmIP.TabIndex = 0
        Me.frmIP.TabStop = False
        Me.frmIP.Text = "frmIP"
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
        Me.txtIPAddr.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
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
        Me.txtIPMask.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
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
        Me.txtGateway.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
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
        Me.lblGateway.Size = New System.Drawing.Size(142, 17)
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
        Me.lblIPMask.Size = New System.Drawing.Size(142, 17)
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
        Me.lblIPAddr.Size = New System.Drawing.Size(142, 17)
        Me.lblIPAddr.TabIndex = 0
        Me.lblIPAddr.Text = "lblIPAddr"
        Me.lblIPAddr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblIPAddr.UseMnemonic = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(158, 114)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(48, 114)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'ipdataF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(306, 145)
        Me.Controls.Add(Me.frmIP)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ipdataF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ipdataF"
        Me.frmIP.ResumeLayout(False)
        Me.frmIP.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
