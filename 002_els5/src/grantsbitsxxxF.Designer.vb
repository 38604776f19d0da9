<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class grantsbitsxxxF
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.fg1 = New System.Windows.Forms.DataGridView
        Me._lblZMInfo_0 = New System.Windows.Forms.Label
        Me._lblZMInfo_1 = New System.Windows.Forms.Label
        Me._lblZMInfo_2 = New System.Windows.Forms.Label
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.lblZMInfo = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.frm1.SuspendLayout()
        CType(Me.fg1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblZMInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frm1
        '
        Me.frm1.BackColor = System.Drawing.SystemColors.Control
        Me.frm1.Controls.Add(Me.fg1)
        Me.frm1.Controls.Add(Me._lblZMInfo_0)
        Me.frm1.Controls.Add(Me._lblZMInfo_1)
        Me.frm1.Controls.Add(Me._lblZMInfo_2)
        Me.frm1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm1.Location = New System.Drawing.Point(6, 4)
        Me.frm1.Name = "frm1"
        Me.frm1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm1.Size = New System.Drawing.Size(675, 349)
        Me.frm1.TabIndex = 0
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'fg1
        '
        Me.fg1.Location = New System.Drawing.Point(10, 32)
        Me.fg1.Name = "fg1"
        Me.fg1.Size = New System.Drawing.Size(657, 295)
        Me.fg1.TabIndex = 2
        '
        '_lblZMInfo_0
        '
        Me._lblZMInfo_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblZMInfo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblZMInfo_0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblZMInfo.SetIndex(Me._lblZMInfo_0, CType(0, Short))
        Me._lblZMInfo_0.Location = New System.Drawing.Point(18, 18)
        Me._lblZMInfo_0.Name = "_lblZMInfo_0"
        Me._lblZMInfo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblZMInfo_0.Size = New System.Drawing.Size(273, 16)
        Me._lblZMInfo_0.TabIndex = 6
        Me._lblZMInfo_0.Text = "lblZMInfo"
        Me._lblZMInfo_0.UseMnemonic = False
        '
        '_lblZMInfo_1
        '
        Me._lblZMInfo_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblZMInfo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblZMInfo_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblZMInfo.SetIndex(Me._lblZMInfo_1, CType(1, Short))
        Me._lblZMInfo_1.Location = New System.Drawing.Point(298, 18)
        Me._lblZMInfo_1.Name = "_lblZMInfo_1"
        Me._lblZMInfo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblZMInfo_1.Size = New System.Drawing.Size(361, 16)
        Me._lblZMInfo_1.TabIndex = 1
        Me._lblZMInfo_1.Text = "lblZMInfo"
        Me._lblZMInfo_1.UseMnemonic = False
        '
        '_lblZMInfo_2
        '
        Me._lblZMInfo_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblZMInfo_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblZMInfo_2.ForeColor = System.Drawing.Color.Blue
        Me.lblZMInfo.SetIndex(Me._lblZMInfo_2, CType(2, Short))
        Me._lblZMInfo_2.Location = New System.Drawing.Point(12, 329)
        Me._lblZMInfo_2.Name = "_lblZMInfo_2"
        Me._lblZMInfo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblZMInfo_2.Size = New System.Drawing.Size(607, 16)
        Me._lblZMInfo_2.TabIndex = 3
        Me._lblZMInfo_2.Text = "lblZMInfo"
        Me._lblZMInfo_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblZMInfo_2.UseMnemonic = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(464, 360)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(105, 25)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(576, 360)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(105, 25)
        Me.cmdEsc.TabIndex = 5
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'grantsbitsxxxF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(687, 391)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "grantsbitsxxxF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "grantsbitsxxxF"
        Me.frm1.ResumeLayout(False)
        CType(Me.fg1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblZMInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents fg1 As System.Windows.Forms.DataGridView
    Public WithEvents _lblZMInfo_0 As System.Windows.Forms.Label
    Public WithEvents _lblZMInfo_1 As System.Windows.Forms.Label
    Public WithEvents _lblZMInfo_2 As System.Windows.Forms.Label
    Public WithEvents frm1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents lblZMInfo As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
End Class
