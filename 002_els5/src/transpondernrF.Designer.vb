<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class transpondernrF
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
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents txtTrspSNr As cyvilor.ctrl_txt
    Public WithEvents txtTrspTyp As cyvilor.ctrl_txt
    Public WithEvents lblTrspNr As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(transpondernrF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.txtTrspSNr = New cyvilor.ctrl_txt()
        Me.txtTrspTyp = New cyvilor.ctrl_txt()
        Me.lblTrspNr = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.Frame1.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Window
        Me.Frame1.Controls.Add(Me.pic)
        Me.Frame1.Controls.Add(Me.txtTrspSNr)
        Me.Frame1.Controls.Add(Me.txtTrspTyp)
        Me.Frame1.Controls.Add(Me.lblTrspNr)
        Me.Frame1.Controls.Add(Me.lblInfo)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(6, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(381, 109)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Location = New System.Drawing.Point(12, 18)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(37, 40)
        Me.pic.TabIndex = 3
        Me.pic.TabStop = False
        '
        'txtTrspSNr
        '
        Me.txtTrspSNr.AutoFocus = False
        Me.txtTrspSNr.BackColor = System.Drawing.Color.Ivory
        Me.txtTrspSNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTrspSNr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTrspSNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTrspSNr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTrspSNr.HexLength = 0
        Me.txtTrspSNr.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtTrspSNr.Location = New System.Drawing.Point(232, 69)
        Me.txtTrspSNr.MaxLength = 8
        Me.txtTrspSNr.MaxValue = 0
        Me.txtTrspSNr.MinValue = 0
        Me.txtTrspSNr.Name = "txtTrspSNr"
        Me.txtTrspSNr.SelLength = 0
        Me.txtTrspSNr.SelStart = 0
        Me.txtTrspSNr.Size = New System.Drawing.Size(85, 20)
        Me.txtTrspSNr.TabIndex = 3
        Me.txtTrspSNr.ToolTipText = ""
        Me.txtTrspSNr.TrimText = False
        '
        'txtTrspTyp
        '
        Me.txtTrspTyp.AutoFocus = False
        Me.txtTrspTyp.BackColor = System.Drawing.Color.Ivory
        Me.txtTrspTyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTrspTyp.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTrspTyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTrspTyp.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTrspTyp.HexLength = 0
        Me.txtTrspTyp.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtTrspTyp.Location = New System.Drawing.Point(200, 69)
        Me.txtTrspTyp.MaxValue = 0
        Me.txtTrspTyp.MinValue = 0
        Me.txtTrspTyp.Name = "txtTrspTyp"
        Me.txtTrspTyp.SelLength = 0
        Me.txtTrspTyp.SelStart = 0
        Me.txtTrspTyp.Size = New System.Drawing.Size(30, 20)
        Me.txtTrspTyp.TabIndex = 2
        Me.txtTrspTyp.ToolTipText = ""
        Me.txtTrspTyp.TrimText = False
        '
        'lblTrspNr
        '
        Me.lblTrspNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblTrspNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTrspNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrspNr.Location = New System.Drawing.Point(6, 71)
        Me.lblTrspNr.Name = "lblTrspNr"
        Me.lblTrspNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTrspNr.Size = New System.Drawing.Size(191, 19)
        Me.lblTrspNr.TabIndex = 1
        Me.lblTrspNr.Text = "trspnr"
        Me.lblTrspNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblTrspNr.UseMnemonic = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(54, 18)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(313, 51)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(100, 122)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(204, 122)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'transpondernrF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(393, 158)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "transpondernrF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "transpondernrF"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
