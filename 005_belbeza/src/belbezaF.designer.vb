<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class belbezaF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(belbezaF))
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
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblInfo = New System.Windows.Forms.Label
        Me.pic1 = New System.Windows.Forms.PictureBox
        Me.rtb2 = New galrarel.ctrl_rtb
        Me.cmStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmStrip1_exit = New System.Windows.Forms.ToolStripMenuItem
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ExitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.stb2.SuspendLayout()
        Me.stb1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'stb2
        '
        Me.stb2.AllowMerge = False
        Me.stb2.BackColor = System.Drawing.SystemColors.Control
        Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel0, Me._stb2_Panel1})
        Me.stb2.Location = New System.Drawing.Point(0, 336)
        Me.stb2.Name = "stb2"
        Me.stb2.ShowItemToolTips = True
        Me.stb2.Size = New System.Drawing.Size(624, 22)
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
        Me._stb2_Panel0.Size = New System.Drawing.Size(464, 22)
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
        'Timer1
        '
        '
        'stb1
        '
        Me.stb1.AllowMerge = False
        Me.stb1.BackColor = System.Drawing.SystemColors.Control
        Me.stb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb1_Panel0, Me._stb1_Panel1, Me._stb1_Panel2, Me._stb1_Panel3, Me._stb1_Panel4, Me._stb1_Panel5})
        Me.stb1.Location = New System.Drawing.Point(0, 314)
        Me.stb1.Name = "stb1"
        Me.stb1.ShowItemToolTips = True
        Me.stb1.Size = New System.Drawing.Size(624, 22)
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
        Me._stb1_Panel0.Size = New System.Drawing.Size(379, 22)
        Me._stb1_Panel0.Spring = True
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
        'Timer2
        '
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblInfo)
        Me.Panel1.Controls.Add(Me.pic1)
        Me.Panel1.Controls.Add(Me.rtb2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(624, 314)
        Me.Panel1.TabIndex = 4
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(86, 242)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(464, 82)
        Me.lblInfo.TabIndex = 5
        Me.lblInfo.Text = "lblInfo"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.Visible = False
        '
        'pic1
        '
        Me.pic1.BackColor = System.Drawing.Color.White
        Me.pic1.Image = CType(resources.GetObject("pic1.Image"), System.Drawing.Image)
        Me.pic1.Location = New System.Drawing.Point(94, 38)
        Me.pic1.Name = "pic1"
        Me.pic1.Size = New System.Drawing.Size(504, 204)
        Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic1.TabIndex = 5
        Me.pic1.TabStop = False
        Me.pic1.Visible = False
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
        Me.rtb2.Size = New System.Drawing.Size(624, 314)
        Me.rtb2.TabIndex = 8
        Me.rtb2.Text = ""
        '
        'cmStrip1
        '
        Me.cmStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmStrip1_exit})
        Me.cmStrip1.Name = "cmStrip1"
        Me.cmStrip1.Size = New System.Drawing.Size(93, 26)
        '
        'cmStrip1_exit
        '
        Me.cmStrip1_exit.Image = CType(resources.GetObject("cmStrip1_exit.Image"), System.Drawing.Image)
        Me.cmStrip1_exit.Name = "cmStrip1_exit"
        Me.cmStrip1_exit.Size = New System.Drawing.Size(92, 22)
        Me.cmStrip1_exit.Text = "exit"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.cmStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "NotifyIcon1"
        '
        'ExitTimer
        '
        '
        'belbezaF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(624, 358)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.stb1)
        Me.Controls.Add(Me.stb2)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(480, 240)
        Me.Name = "belbezaF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "belbezaF"
        Me.stb2.ResumeLayout(False)
        Me.stb2.PerformLayout()
        Me.stb1.ResumeLayout(False)
        Me.stb1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmStrip1.ResumeLayout(False)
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
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rtb2 As galrarel.ctrl_rtb
    Friend WithEvents cmStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmStrip1_exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ExitTimer As System.Windows.Forms.Timer
    Friend WithEvents pic1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label

End Class
