<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class alarmviewF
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
    Public WithEvents Timer2 As System.Windows.Forms.Timer
    Public WithEvents lvAlarms As galrarel.ctrl_lv
    Public WithEvents lvEvents As galrarel.ctrl_lv
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Public WithEvents _stb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents _stb2_Panel2 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents _stb2_Panel3 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents _stb2_Panel4 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents stb2 As System.Windows.Forms.StatusStrip
    Public WithEvents sh1 As System.Windows.Forms.Label
    Public WithEvents sh2 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(alarmviewF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.lvAlarms = New galrarel.ctrl_lv
        Me.lvEvents = New galrarel.ctrl_lv
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.stb2 = New System.Windows.Forms.StatusStrip
        Me._stb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me.sh1 = New System.Windows.Forms.Label
        Me.sh2 = New System.Windows.Forms.Label
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.stb2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer2
        '
        Me.Timer2.Interval = 1
        '
        'lvAlarms
        '
        Me.lvAlarms.AllowDrag = False
        Me.lvAlarms.AutoFocus = False
        Me.lvAlarms.BackColor = System.Drawing.Color.Ivory
        Me.lvAlarms.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvAlarms.DisableBackColorAutoSet = False
        Me.lvAlarms.DisplayFind = True
        Me.lvAlarms.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvAlarms.FullRowSelect = True
        Me.lvAlarms.HideSelection = False
        Me.lvAlarms.Icons = Nothing
        Me.lvAlarms.lKey = Nothing
        Me.lvAlarms.Location = New System.Drawing.Point(22, 152)
        Me.lvAlarms.MultiSelect = False
        Me.lvAlarms.Name = "lvAlarms"
        Me.lvAlarms.ShowGroups = False
        Me.lvAlarms.Size = New System.Drawing.Size(531, 89)
        Me.lvAlarms.SmallIcons = Nothing
        Me.lvAlarms.SortKey = -1
        Me.lvAlarms.TabIndex = 0
        Me.lvAlarms.ToolTipText = ""
        Me.lvAlarms.UseCompatibleStateImageBehavior = False
        Me.lvAlarms.View = System.Windows.Forms.View.Details
        '
        'lvEvents
        '
        Me.lvEvents.AllowDrag = False
        Me.lvEvents.AutoFocus = False
        Me.lvEvents.BackColor = System.Drawing.Color.Ivory
        Me.lvEvents.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvEvents.DisableBackColorAutoSet = False
        Me.lvEvents.DisplayFind = True
        Me.lvEvents.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvEvents.FullRowSelect = True
        Me.lvEvents.HideSelection = False
        Me.lvEvents.Icons = Nothing
        Me.lvEvents.lKey = Nothing
        Me.lvEvents.Location = New System.Drawing.Point(22, 2)
        Me.lvEvents.MultiSelect = False
        Me.lvEvents.Name = "lvEvents"
        Me.lvEvents.ShowGroups = False
        Me.lvEvents.Size = New System.Drawing.Size(531, 89)
        Me.lvEvents.SmallIcons = Nothing
        Me.lvEvents.SortKey = -1
        Me.lvEvents.TabIndex = 2
        Me.lvEvents.ToolTipText = ""
        Me.lvEvents.UseCompatibleStateImageBehavior = False
        Me.lvEvents.View = System.Windows.Forms.View.Details
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgSmallIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgSmallIcons.Images.SetKeyName(1, "sort-desc.ico")
        Me.imgSmallIcons.Images.SetKeyName(2, "")
        Me.imgSmallIcons.Images.SetKeyName(3, "")
        Me.imgSmallIcons.Images.SetKeyName(4, "")
        Me.imgSmallIcons.Images.SetKeyName(5, "")
        Me.imgSmallIcons.Images.SetKeyName(6, "")
        Me.imgSmallIcons.Images.SetKeyName(7, "")
        '
        'stb2
        '
        Me.stb2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel1, Me._stb2_Panel2, Me._stb2_Panel3, Me._stb2_Panel4})
        Me.stb2.Location = New System.Drawing.Point(0, 417)
        Me.stb2.Name = "stb2"
        Me.stb2.Size = New System.Drawing.Size(687, 22)
        Me.stb2.TabIndex = 1
        '
        '_stb2_Panel1
        '
        Me._stb2_Panel1.AutoSize = False
        Me._stb2_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel1.Name = "_stb2_Panel1"
        Me._stb2_Panel1.Size = New System.Drawing.Size(506, 22)
        Me._stb2_Panel1.Spring = True
        '
        '_stb2_Panel2
        '
        Me._stb2_Panel2.AutoSize = False
        Me._stb2_Panel2.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel2.Name = "_stb2_Panel2"
        Me._stb2_Panel2.Size = New System.Drawing.Size(94, 22)
        '
        '_stb2_Panel3
        '
        Me._stb2_Panel3.AutoSize = False
        Me._stb2_Panel3.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel3.Name = "_stb2_Panel3"
        Me._stb2_Panel3.Size = New System.Drawing.Size(54, 22)
        '
        '_stb2_Panel4
        '
        Me._stb2_Panel4.AutoSize = False
        Me._stb2_Panel4.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel4.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me._stb2_Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel4.Name = "_stb2_Panel4"
        Me._stb2_Panel4.Size = New System.Drawing.Size(18, 22)
        '
        'sh1
        '
        Me.sh1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sh1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.sh1.Location = New System.Drawing.Point(0, 2)
        Me.sh1.Name = "sh1"
        Me.sh1.Size = New System.Drawing.Size(20, 89)
        Me.sh1.TabIndex = 3
        Me.sh1.UseMnemonic = False
        '
        'sh2
        '
        Me.sh2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sh2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.sh2.ForeColor = System.Drawing.Color.White
        Me.sh2.Location = New System.Drawing.Point(0, 152)
        Me.sh2.Name = "sh2"
        Me.sh2.Size = New System.Drawing.Size(20, 89)
        Me.sh2.TabIndex = 4
        Me.sh2.UseMnemonic = False
        '
        'Timer3
        '
        '
        'Timer4
        '
        Me.Timer4.Interval = 1
        '
        'alarmviewF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(687, 439)
        Me.Controls.Add(Me.lvAlarms)
        Me.Controls.Add(Me.lvEvents)
        Me.Controls.Add(Me.stb2)
        Me.Controls.Add(Me.sh1)
        Me.Controls.Add(Me.sh2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "alarmviewF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "alarmviewF"
        Me.stb2.ResumeLayout(False)
        Me.stb2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
#End Region
End Class
