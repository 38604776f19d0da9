#Region "Global Imports"
Imports System.ComponentModel


#End Region


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class msgbox1F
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
	Private components As IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents img1 As System.Windows.Forms.ImageList
    Public WithEvents pic1 As System.Windows.Forms.PictureBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents lblText As System.Windows.Forms.Label
    ' NOTE: The following procedure is required by the Windows Form Designer
	' It can be modified using the Windows Form Designer.
	' Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(msgbox1F))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Timer1 = New System.Windows.Forms.Timer(components)
		Me.img1 = New System.Windows.Forms.ImageList(components)
		Me.pic1 = New System.Windows.Forms.PictureBox
		Me.cmdOk = New System.Windows.Forms.Button
		Me.lblText = New System.Windows.Forms.Label
		CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Timer1
		'
		Me.Timer1.Interval = 1
		'
		'img1
		'
		Me.img1.ImageStream = CType(resources.GetObject("img1.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.img1.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.img1.Images.SetKeyName(0, "new1.ico")
		Me.img1.Images.SetKeyName(1, "")
		Me.img1.Images.SetKeyName(2, "")
		Me.img1.Images.SetKeyName(3, "")
		Me.img1.Images.SetKeyName(4, "")
		Me.img1.Images.SetKeyName(5, "")
		Me.img1.Images.SetKeyName(6, "")
		'
		'pic1
		'
		Me.pic1.BackColor = System.Drawing.SystemColors.Control
		Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
		Me.pic1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.pic1.Location = New System.Drawing.Point(28, 20)
		Me.pic1.Name = "pic1"
		Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pic1.Size = New System.Drawing.Size(32, 32)
		Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pic1.TabIndex = 2
		Me.pic1.TabStop = False
		'
		'cmdOk
		'
		Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(64, 74)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(85, 25)
		Me.cmdOk.TabIndex = 0
		Me.cmdOk.Text = "Ok"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'lblText
		'
		Me.lblText.AutoSize = True
		Me.lblText.BackColor = System.Drawing.SystemColors.Control
		Me.lblText.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblText.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblText.Location = New System.Drawing.Point(76, 26)
		Me.lblText.MaximumSize = New System.Drawing.Size(700, 0)
		Me.lblText.Name = "lblText"
		Me.lblText.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblText.Size = New System.Drawing.Size(0, 13)
		Me.lblText.TabIndex = 1
		'
		'msgbox1F
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdOk
		Me.ClientSize = New System.Drawing.Size(212, 105)
		Me.Controls.Add(Me.pic1)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.lblText)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "msgbox1F"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.Text = "msgbox1F"
		CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region
End Class
