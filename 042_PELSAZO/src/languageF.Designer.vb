Imports Microsoft.VisualBasic.Compatibility
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class languageF
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
    Public WithEvents picFlag As System.Windows.Forms.PictureBox
    Public WithEvents _optLg_5 As System.Windows.Forms.RadioButton
    Public WithEvents _optLg_4 As System.Windows.Forms.RadioButton
    Public WithEvents _optLg_3 As System.Windows.Forms.RadioButton
    Public WithEvents _optLg_2 As System.Windows.Forms.RadioButton
    Public WithEvents _optLg_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optLg_0 As System.Windows.Forms.RadioButton
    Public WithEvents frmLg As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents imgFlags As System.Windows.Forms.ImageList
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents optLg As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(languageF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picFlag = New System.Windows.Forms.PictureBox
        Me.frmLg = New System.Windows.Forms.GroupBox
        Me._optLg_5 = New System.Windows.Forms.RadioButton
        Me._optLg_4 = New System.Windows.Forms.RadioButton
        Me._optLg_3 = New System.Windows.Forms.RadioButton
        Me._optLg_2 = New System.Windows.Forms.RadioButton
        Me._optLg_1 = New System.Windows.Forms.RadioButton
        Me._optLg_0 = New System.Windows.Forms.RadioButton
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.imgFlags = New System.Windows.Forms.ImageList(Me.components)
        Me.lblInfo = New System.Windows.Forms.Label
        Me.optLg = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        CType(Me.picFlag, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmLg.SuspendLayout()
        CType(Me.optLg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picFlag
        '
        Me.picFlag.BackColor = System.Drawing.SystemColors.Control
        Me.picFlag.Cursor = System.Windows.Forms.Cursors.Default
        Me.picFlag.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picFlag.Location = New System.Drawing.Point(12, 16)
        Me.picFlag.Name = "picFlag"
        Me.picFlag.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picFlag.Size = New System.Drawing.Size(29, 25)
        Me.picFlag.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picFlag.TabIndex = 12
        Me.picFlag.TabStop = False
        '
        'frmLg
        '
        Me.frmLg.BackColor = System.Drawing.SystemColors.Control
        Me.frmLg.Controls.Add(Me._optLg_5)
        Me.frmLg.Controls.Add(Me._optLg_4)
        Me.frmLg.Controls.Add(Me._optLg_3)
        Me.frmLg.Controls.Add(Me._optLg_2)
        Me.frmLg.Controls.Add(Me._optLg_1)
        Me.frmLg.Controls.Add(Me._optLg_0)
        Me.frmLg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmLg.Location = New System.Drawing.Point(8, 56)
        Me.frmLg.Name = "frmLg"
        Me.frmLg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmLg.Size = New System.Drawing.Size(244, 153)
        Me.frmLg.TabIndex = 3
        Me.frmLg.TabStop = False
        Me.frmLg.Text = "lgPG"
        '
        '_optLg_5
        '
        Me._optLg_5.BackColor = System.Drawing.SystemColors.Control
        Me._optLg_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLg_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLg.SetIndex(Me._optLg_5, CType(5, Short))
        Me._optLg_5.Location = New System.Drawing.Point(40, 124)
        Me._optLg_5.Name = "_optLg_5"
        Me._optLg_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLg_5.Size = New System.Drawing.Size(180, 17)
        Me._optLg_5.TabIndex = 5
        Me._optLg_5.TabStop = True
        Me._optLg_5.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._optLg_5.UseVisualStyleBackColor = False
        '
        '_optLg_4
        '
        Me._optLg_4.BackColor = System.Drawing.SystemColors.Control
        Me._optLg_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLg_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLg.SetIndex(Me._optLg_4, CType(4, Short))
        Me._optLg_4.Location = New System.Drawing.Point(40, 104)
        Me._optLg_4.Name = "_optLg_4"
        Me._optLg_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLg_4.Size = New System.Drawing.Size(180, 17)
        Me._optLg_4.TabIndex = 4
        Me._optLg_4.TabStop = True
        Me._optLg_4.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._optLg_4.UseVisualStyleBackColor = False
        '
        '_optLg_3
        '
        Me._optLg_3.BackColor = System.Drawing.SystemColors.Control
        Me._optLg_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLg_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLg.SetIndex(Me._optLg_3, CType(3, Short))
        Me._optLg_3.Location = New System.Drawing.Point(40, 84)
        Me._optLg_3.Name = "_optLg_3"
        Me._optLg_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLg_3.Size = New System.Drawing.Size(180, 17)
        Me._optLg_3.TabIndex = 3
        Me._optLg_3.TabStop = True
        Me._optLg_3.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._optLg_3.UseVisualStyleBackColor = False
        '
        '_optLg_2
        '
        Me._optLg_2.BackColor = System.Drawing.SystemColors.Control
        Me._optLg_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLg_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLg.SetIndex(Me._optLg_2, CType(2, Short))
        Me._optLg_2.Location = New System.Drawing.Point(40, 64)
        Me._optLg_2.Name = "_optLg_2"
        Me._optLg_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLg_2.Size = New System.Drawing.Size(180, 17)
        Me._optLg_2.TabIndex = 2
        Me._optLg_2.TabStop = True
        Me._optLg_2.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._optLg_2.UseVisualStyleBackColor = False
        '
        '_optLg_1
        '
        Me._optLg_1.BackColor = System.Drawing.SystemColors.Control
        Me._optLg_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLg_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLg.SetIndex(Me._optLg_1, CType(1, Short))
        Me._optLg_1.Location = New System.Drawing.Point(40, 44)
        Me._optLg_1.Name = "_optLg_1"
        Me._optLg_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLg_1.Size = New System.Drawing.Size(180, 17)
        Me._optLg_1.TabIndex = 1
        Me._optLg_1.TabStop = True
        Me._optLg_1.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._optLg_1.UseVisualStyleBackColor = False
        '
        '_optLg_0
        '
        Me._optLg_0.BackColor = System.Drawing.SystemColors.Control
        Me._optLg_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLg_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLg.SetIndex(Me._optLg_0, CType(0, Short))
        Me._optLg_0.Location = New System.Drawing.Point(40, 24)
        Me._optLg_0.Name = "_optLg_0"
        Me._optLg_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLg_0.Size = New System.Drawing.Size(180, 17)
        Me._optLg_0.TabIndex = 0
        Me._optLg_0.TabStop = True
        Me._optLg_0.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._optLg_0.UseVisualStyleBackColor = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(26, 220)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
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
        Me.cmdEsc.Location = New System.Drawing.Point(136, 220)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'imgFlags
        '
        Me.imgFlags.ImageStream = CType(resources.GetObject("imgFlags.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgFlags.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgFlags.Images.SetKeyName(0, "event32.ico")
        Me.imgFlags.Images.SetKeyName(1, "")
        Me.imgFlags.Images.SetKeyName(2, "")
        Me.imgFlags.Images.SetKeyName(3, "")
        Me.imgFlags.Images.SetKeyName(4, "")
        Me.imgFlags.Images.SetKeyName(5, "")
        Me.imgFlags.Images.SetKeyName(6, "")
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(50, 8)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(170, 45)
        Me.lblInfo.TabIndex = 2
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'languageF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(261, 257)
        Me.Controls.Add(Me.picFlag)
        Me.Controls.Add(Me.frmLg)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.lblInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "languageF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "languageF"
        CType(Me.picFlag, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmLg.ResumeLayout(False)
        CType(Me.optLg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
