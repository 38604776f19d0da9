<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class progdevF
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents pbProgdev As System.Windows.Forms.ProgressBar
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblProgdevInfo As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(progdevF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.pbProgdev = New System.Windows.Forms.ProgressBar
        Me.Line2 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.lblProgdevInfo = New System.Windows.Forms.Label
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(8, 22)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(33, 37)
        Me.Picture1.TabIndex = 3
        Me.Picture1.TabStop = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(158, 112)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'pbProgdev
        '
        Me.pbProgdev.Location = New System.Drawing.Point(10, 80)
        Me.pbProgdev.Name = "pbProgdev"
        Me.pbProgdev.Size = New System.Drawing.Size(389, 19)
        Me.pbProgdev.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbProgdev.TabIndex = 4
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.Color.White
        Me.Line2.Location = New System.Drawing.Point(8, 80)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(1, 16)
        Me.Line2.TabIndex = 3
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.White
        Me.Line1.Location = New System.Drawing.Point(8, 78)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(388, 1)
        Me.Line1.TabIndex = 2
        '
        'lblProgdevInfo
        '
        Me.lblProgdevInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblProgdevInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProgdevInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblProgdevInfo.Location = New System.Drawing.Point(44, 18)
        Me.lblProgdevInfo.Name = "lblProgdevInfo"
        Me.lblProgdevInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProgdevInfo.Size = New System.Drawing.Size(319, 59)
        Me.lblProgdevInfo.TabIndex = 1
        Me.lblProgdevInfo.Text = "ProgdevInfo"
        Me.lblProgdevInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblProgdevInfo.UseMnemonic = False
        '
        'progdevF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(411, 152)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.pbProgdev)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.lblProgdevInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "progdevF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "progdevF"
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
