<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class optiondeviceF
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(optiondeviceF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frmOption = New System.Windows.Forms.GroupBox()
        Me._optDevice_0 = New System.Windows.Forms.RadioButton()
        Me.optDevice = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.frmOption.SuspendLayout()
        CType(Me.optDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(154, 182)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(44, 182)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmOption
        '
        Me.frmOption.BackColor = System.Drawing.SystemColors.Control
        Me.frmOption.Controls.Add(Me._optDevice_0)
        Me.frmOption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmOption.Location = New System.Drawing.Point(12, 14)
        Me.frmOption.Name = "frmOption"
        Me.frmOption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmOption.Size = New System.Drawing.Size(271, 153)
        Me.frmOption.TabIndex = 2
        Me.frmOption.TabStop = False
        Me.frmOption.Text = "option"
        '
        '_optDevice_0
        '
        Me._optDevice_0.BackColor = System.Drawing.SystemColors.Control
        Me._optDevice_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optDevice_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDevice.SetIndex(Me._optDevice_0, CType(0, Short))
        Me._optDevice_0.Location = New System.Drawing.Point(40, 32)
        Me._optDevice_0.Name = "_optDevice_0"
        Me._optDevice_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optDevice_0.Size = New System.Drawing.Size(185, 15)
        Me._optDevice_0.TabIndex = 0
        Me._optDevice_0.TabStop = True
        Me._optDevice_0.UseVisualStyleBackColor = False
        '
        'optiondeviceF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(298, 223)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmOption)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "optiondeviceF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "optiondeviceF"
        Me.frmOption.ResumeLayout(False)
        CType(Me.optDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents _optDevice_0 As System.Windows.Forms.RadioButton
    Public WithEvents frmOption As System.Windows.Forms.GroupBox
    Public WithEvents optDevice As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
#End Region 
End Class
