Imports wsock = sylevio

Partial Class pelsazoF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pelsazoF))
		Me.stb2 = New System.Windows.Forms.StatusStrip
		Me._stb2_Panel0 = New System.Windows.Forms.ToolStripStatusLabel
		Me._stb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.stb1 = New System.Windows.Forms.StatusStrip
		Me._stb1_Panel0 = New System.Windows.Forms.ToolStripStatusLabel
		Me._stb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
		Me._stb1_Panel2 = New System.Windows.Forms.ToolStripStatusLabel
		Me._stb1_Panel3 = New System.Windows.Forms.ToolStripStatusLabel
		Me._stb1_Panel4 = New System.Windows.Forms.ToolStripStatusLabel
		Me._stb1_Panel5 = New System.Windows.Forms.ToolStripStatusLabel
		Me.rtb0 = New galrarel.ctrl_rtb
		Me.rtb1 = New galrarel.ctrl_rtb
		Me.rtb2 = New galrarel.ctrl_rtb
		Me.rtb3 = New galrarel.ctrl_rtb
		Me.sc0 = New System.Windows.Forms.SplitContainer
		Me.sc1 = New System.Windows.Forms.SplitContainer
		Me.sc2 = New System.Windows.Forms.SplitContainer
		Me.txt2 = New System.Windows.Forms.TextBox
		Me.txt3 = New System.Windows.Forms.TextBox
		Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
		Me.stb2.SuspendLayout()
		Me.stb1.SuspendLayout()
		Me.sc0.Panel1.SuspendLayout()
		Me.sc0.Panel2.SuspendLayout()
		Me.sc0.SuspendLayout()
		Me.sc1.Panel1.SuspendLayout()
		Me.sc1.Panel2.SuspendLayout()
		Me.sc1.SuspendLayout()
		Me.sc2.Panel1.SuspendLayout()
		Me.sc2.Panel2.SuspendLayout()
		Me.sc2.SuspendLayout()
		Me.SuspendLayout()
		'
		'stb2
		'
		Me.stb2.AllowMerge = False
		Me.stb2.BackColor = System.Drawing.SystemColors.Control
		Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel0, Me._stb2_Panel1})
		Me.stb2.Location = New System.Drawing.Point(0, 490)
		Me.stb2.Name = "stb2"
		Me.stb2.ShowItemToolTips = True
		Me.stb2.Size = New System.Drawing.Size(396, 22)
		Me.stb2.TabIndex = 2
		'
		'_stb2_Panel0
		'
		Me._stb2_Panel0.AutoSize = False
		Me._stb2_Panel0.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb2_Panel0.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._stb2_Panel0.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb2_Panel0.DoubleClickEnabled = True
		Me._stb2_Panel0.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb2_Panel0.Margin = New System.Windows.Forms.Padding(0)
		Me._stb2_Panel0.Name = "_stb2_Panel0"
		Me._stb2_Panel0.Size = New System.Drawing.Size(236, 22)
		Me._stb2_Panel0.Spring = True
		'
		'_stb2_Panel1
		'
		Me._stb2_Panel1.AutoSize = False
		Me._stb2_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._stb2_Panel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb2_Panel1.DoubleClickEnabled = True
		Me._stb2_Panel1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
		Me._stb2_Panel1.Name = "_stb2_Panel1"
		Me._stb2_Panel1.Size = New System.Drawing.Size(145, 22)
		'
		'stb1
		'
		Me.stb1.AllowMerge = False
		Me.stb1.BackColor = System.Drawing.SystemColors.Control
		Me.stb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb1_Panel0, Me._stb1_Panel1, Me._stb1_Panel2, Me._stb1_Panel3, Me._stb1_Panel4, Me._stb1_Panel5})
		Me.stb1.Location = New System.Drawing.Point(0, 468)
		Me.stb1.Name = "stb1"
		Me.stb1.ShowItemToolTips = True
		Me.stb1.Size = New System.Drawing.Size(396, 22)
		Me.stb1.SizingGrip = False
		Me.stb1.TabIndex = 3
		'
		'_stb1_Panel0
		'
		Me._stb1_Panel0.AutoSize = False
		Me._stb1_Panel0.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb1_Panel0.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._stb1_Panel0.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb1_Panel0.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb1_Panel0.Margin = New System.Windows.Forms.Padding(0)
		Me._stb1_Panel0.Name = "_stb1_Panel0"
		Me._stb1_Panel0.Size = New System.Drawing.Size(151, 22)
		Me._stb1_Panel0.Spring = True
		Me._stb1_Panel0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'_stb1_Panel1
		'
		Me._stb1_Panel1.AutoSize = False
		Me._stb1_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._stb1_Panel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb1_Panel1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb1_Panel1.Margin = New System.Windows.Forms.Padding(0)
		Me._stb1_Panel1.Name = "_stb1_Panel1"
		Me._stb1_Panel1.Size = New System.Drawing.Size(30, 22)
		'
		'_stb1_Panel2
		'
		Me._stb1_Panel2.AutoSize = False
		Me._stb1_Panel2.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb1_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._stb1_Panel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb1_Panel2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb1_Panel2.Margin = New System.Windows.Forms.Padding(0)
		Me._stb1_Panel2.Name = "_stb1_Panel2"
		Me._stb1_Panel2.Size = New System.Drawing.Size(30, 22)
		'
		'_stb1_Panel3
		'
		Me._stb1_Panel3.AutoSize = False
		Me._stb1_Panel3.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb1_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
		Me._stb1_Panel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb1_Panel3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb1_Panel3.Margin = New System.Windows.Forms.Padding(0)
		Me._stb1_Panel3.Name = "_stb1_Panel3"
		Me._stb1_Panel3.Size = New System.Drawing.Size(25, 22)
		'
		'_stb1_Panel4
		'
		Me._stb1_Panel4.AutoSize = False
		Me._stb1_Panel4.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb1_Panel4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._stb1_Panel4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb1_Panel4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb1_Panel4.Margin = New System.Windows.Forms.Padding(0)
		Me._stb1_Panel4.Name = "_stb1_Panel4"
		Me._stb1_Panel4.Size = New System.Drawing.Size(120, 22)
		Me._stb1_Panel4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'_stb1_Panel5
		'
		Me._stb1_Panel5.AutoSize = False
		Me._stb1_Panel5.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me._stb1_Panel5.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
		Me._stb1_Panel5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me._stb1_Panel5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._stb1_Panel5.Margin = New System.Windows.Forms.Padding(0)
		Me._stb1_Panel5.Name = "_stb1_Panel5"
		Me._stb1_Panel5.Size = New System.Drawing.Size(25, 22)
		'
		'rtb0
		'
		Me.rtb0.BackColor = System.Drawing.Color.Ivory
		Me.rtb0.BackColorDefault = System.Drawing.Color.Ivory
		Me.rtb0.DetectUrls = False
		Me.rtb0.Dock = System.Windows.Forms.DockStyle.Fill
		Me.rtb0.EditBackColor = System.Drawing.SystemColors.Window
		Me.rtb0.HideSelection = False
		Me.rtb0.Location = New System.Drawing.Point(0, 0)
		Me.rtb0.Name = "rtb0"
		Me.rtb0.ReadOnly = True
		Me.rtb0.ShortcutsEnabled = False
		Me.rtb0.Size = New System.Drawing.Size(396, 109)
		Me.rtb0.TabIndex = 4
		Me.rtb0.Text = ""
		'
		'rtb1
		'
		Me.rtb1.BackColor = System.Drawing.Color.Ivory
		Me.rtb1.BackColorDefault = System.Drawing.Color.Ivory
		Me.rtb1.DetectUrls = False
		Me.rtb1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.rtb1.EditBackColor = System.Drawing.SystemColors.Window
		Me.rtb1.HideSelection = False
		Me.rtb1.Location = New System.Drawing.Point(0, 0)
		Me.rtb1.Name = "rtb1"
		Me.rtb1.ReadOnly = True
		Me.rtb1.ShortcutsEnabled = False
		Me.rtb1.Size = New System.Drawing.Size(396, 114)
		Me.rtb1.TabIndex = 5
		Me.rtb1.Text = ""
		'
		'rtb2
		'
		Me.rtb2.BackColor = System.Drawing.Color.Ivory
		Me.rtb2.BackColorDefault = System.Drawing.Color.Ivory
		Me.rtb2.DetectUrls = False
		Me.rtb2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.rtb2.EditBackColor = System.Drawing.SystemColors.Window
		Me.rtb2.HideSelection = False
		Me.rtb2.Location = New System.Drawing.Point(0, 0)
		Me.rtb2.Name = "rtb2"
		Me.rtb2.ReadOnly = True
		Me.rtb2.ShortcutsEnabled = False
		Me.rtb2.Size = New System.Drawing.Size(396, 160)
		Me.rtb2.TabIndex = 6
		Me.rtb2.Text = ""
		'
		'rtb3
		'
		Me.rtb3.BackColor = System.Drawing.Color.Ivory
		Me.rtb3.BackColorDefault = System.Drawing.Color.Ivory
		Me.rtb3.DetectUrls = False
		Me.rtb3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.rtb3.EditBackColor = System.Drawing.SystemColors.Window
		Me.rtb3.HideSelection = False
		Me.rtb3.Location = New System.Drawing.Point(0, 0)
		Me.rtb3.Name = "rtb3"
		Me.rtb3.ReadOnly = True
		Me.rtb3.ShortcutsEnabled = False
		Me.rtb3.Size = New System.Drawing.Size(396, 73)
		Me.rtb3.TabIndex = 7
		Me.rtb3.Text = ""
		'
		'sc0
		'
		Me.sc0.Dock = System.Windows.Forms.DockStyle.Fill
		Me.sc0.Location = New System.Drawing.Point(0, 0)
		Me.sc0.Name = "sc0"
		Me.sc0.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'sc0.Panel1
		'
		Me.sc0.Panel1.Controls.Add(Me.rtb0)
		'
		'sc0.Panel2
		'
		Me.sc0.Panel2.Controls.Add(Me.sc1)
		Me.sc0.Size = New System.Drawing.Size(396, 468)
		Me.sc0.SplitterDistance = 109
		Me.sc0.TabIndex = 8
		'
		'sc1
		'
		Me.sc1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.sc1.Location = New System.Drawing.Point(0, 0)
		Me.sc1.Name = "sc1"
		Me.sc1.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'sc1.Panel1
		'
		Me.sc1.Panel1.Controls.Add(Me.rtb1)
		'
		'sc1.Panel2
		'
		Me.sc1.Panel2.Controls.Add(Me.sc2)
		Me.sc1.Size = New System.Drawing.Size(396, 355)
		Me.sc1.SplitterDistance = 114
		Me.sc1.TabIndex = 0
		'
		'sc2
		'
		Me.sc2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.sc2.Location = New System.Drawing.Point(0, 0)
		Me.sc2.Name = "sc2"
		Me.sc2.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'sc2.Panel1
		'
		Me.sc2.Panel1.Controls.Add(Me.txt2)
		Me.sc2.Panel1.Controls.Add(Me.txt3)
		Me.sc2.Panel1.Controls.Add(Me.rtb2)
		'
		'sc2.Panel2
		'
		Me.sc2.Panel2.Controls.Add(Me.rtb3)
		Me.sc2.Size = New System.Drawing.Size(396, 237)
		Me.sc2.SplitterDistance = 160
		Me.sc2.TabIndex = 0
		'
		'txt2
		'
		Me.txt2.Location = New System.Drawing.Point(120, 24)
		Me.txt2.Name = "txt2"
		Me.txt2.Size = New System.Drawing.Size(100, 20)
		Me.txt2.TabIndex = 8
		Me.txt2.Visible = False
		'
		'txt3
		'
		Me.txt3.Location = New System.Drawing.Point(120, 48)
		Me.txt3.Name = "txt3"
		Me.txt3.Size = New System.Drawing.Size(100, 20)
		Me.txt3.TabIndex = 7
		Me.txt3.Visible = False
		'
		'pelsazoF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(396, 512)
		Me.Controls.Add(Me.sc0)
		Me.Controls.Add(Me.stb1)
		Me.Controls.Add(Me.stb2)
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "pelsazoF"
		Me.Text = "pelsazoF"
		Me.stb2.ResumeLayout(False)
		Me.stb2.PerformLayout()
		Me.stb1.ResumeLayout(False)
		Me.stb1.PerformLayout()
		Me.sc0.Panel1.ResumeLayout(False)
		Me.sc0.Panel2.ResumeLayout(False)
		Me.sc0.ResumeLayout(False)
		Me.sc1.Panel1.ResumeLayout(False)
		Me.sc1.Panel2.ResumeLayout(False)
		Me.sc1.ResumeLayout(False)
		Me.sc2.Panel1.ResumeLayout(False)
		Me.sc2.Panel1.PerformLayout()
		Me.sc2.Panel2.ResumeLayout(False)
		Me.sc2.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

End Sub
	Public WithEvents stb2 As System.Windows.Forms.StatusStrip
	Public WithEvents _stb2_Panel0 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents Timer1 As System.Windows.Forms.Timer
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents stb1 As System.Windows.Forms.StatusStrip
	Public WithEvents _stb1_Panel0 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb1_Panel4 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb1_Panel5 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb1_Panel3 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb1_Panel2 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents rtb0 As galrarel.ctrl_rtb
	Friend WithEvents rtb1 As galrarel.ctrl_rtb
	Friend WithEvents rtb2 As galrarel.ctrl_rtb
	Friend WithEvents rtb3 As galrarel.ctrl_rtb
	Friend WithEvents sc0 As System.Windows.Forms.SplitContainer
	Friend WithEvents sc1 As System.Windows.Forms.SplitContainer
	Friend WithEvents sc2 As System.Windows.Forms.SplitContainer
	Friend WithEvents txt3 As System.Windows.Forms.TextBox
	Friend WithEvents txt2 As System.Windows.Forms.TextBox
	Friend WithEvents Timer2 As System.Windows.Forms.Timer
#End Region
    Private WithEvents udpSock1 As wsock.winsock
End Class
