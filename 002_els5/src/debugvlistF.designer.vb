<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class debugvlistF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub 'New
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(debugvlistF))
        Me.lvDebug = New cyvilor.ctrl_lv()
        Me.ss1 = New System.Windows.Forms.StatusStrip()
        Me.tsddb1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmi1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssl1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssl2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssl3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ss1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvDebug
        '
        Me.lvDebug.AllowControlA = True
        Me.lvDebug.AllowDetectSubItem = True
        Me.lvDebug.AllowDrag = False
        Me.lvDebug.AutoFocus = False
        Me.lvDebug.BackColor = System.Drawing.Color.Ivory
        Me.lvDebug.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvDebug.DisableBackColorAutoSet = False
        Me.lvDebug.DisplayFind = True
        Me.lvDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDebug.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvDebug.FullRowSelect = True
        Me.lvDebug.HideSelection = False
        Me.lvDebug.Icons = Nothing
        Me.lvDebug.lKey = Nothing
        Me.lvDebug.Location = New System.Drawing.Point(0, 0)
        Me.lvDebug.Name = "lvDebug"
        Me.lvDebug.Size = New System.Drawing.Size(511, 131)
        Me.lvDebug.SmallIcons = Nothing
        Me.lvDebug.SortKey = -1
        Me.lvDebug.TabIndex = 0
        Me.lvDebug.ToolTipText = ""
        Me.lvDebug.UseCompatibleStateImageBehavior = False
        Me.lvDebug.View = System.Windows.Forms.View.Details
        '
        'ss1
        '
        Me.ss1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddb1, Me.tssl1, Me.tssl2, Me.tssl3})
        Me.ss1.Location = New System.Drawing.Point(0, 131)
        Me.ss1.Name = "ss1"
        Me.ss1.Size = New System.Drawing.Size(511, 22)
        Me.ss1.TabIndex = 1
        Me.ss1.Text = "StatusStrip1"
        '
        'tsddb1
        '
        Me.tsddb1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsddb1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmi1, Me.tsmi2, Me.tsmi3, Me.tsmi4, Me.tsmi5})
        Me.tsddb1.Image = CType(resources.GetObject("tsddb1.Image"), System.Drawing.Image)
        Me.tsddb1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddb1.Name = "tsddb1"
        Me.tsddb1.Size = New System.Drawing.Size(53, 20)
        Me.tsddb1.Tag = ""
        Me.tsddb1.Text = "tsddb1"
        '
        'tsmi1
        '
        Me.tsmi1.Name = "tsmi1"
        Me.tsmi1.Size = New System.Drawing.Size(152, 22)
        Me.tsmi1.Text = "5.000"
        '
        'tsmi2
        '
        Me.tsmi2.Name = "tsmi2"
        Me.tsmi2.Size = New System.Drawing.Size(152, 22)
        Me.tsmi2.Text = "10.000"
        '
        'tsmi3
        '
        Me.tsmi3.Name = "tsmi3"
        Me.tsmi3.Size = New System.Drawing.Size(152, 22)
        Me.tsmi3.Text = "25.000"
        '
        'tsmi4
        '
        Me.tsmi4.Name = "tsmi4"
        Me.tsmi4.Size = New System.Drawing.Size(152, 22)
        Me.tsmi4.Text = "50.000"
        '
        'tsmi5
        '
        Me.tsmi5.Name = "tsmi5"
        Me.tsmi5.Size = New System.Drawing.Size(152, 22)
        Me.tsmi5.Text = "100.000"
        '
        'tssl1
        '
        Me.tssl1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tssl1.Name = "tssl1"
        Me.tssl1.Size = New System.Drawing.Size(41, 17)
        Me.tssl1.Text = "25000"
        '
        'tssl2
        '
        Me.tssl2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tssl2.Name = "tssl2"
        Me.tssl2.Size = New System.Drawing.Size(17, 17)
        Me.tssl2.Text = "0"
        '
        'tssl3
        '
        Me.tssl3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tssl3.Name = "tssl3"
        Me.tssl3.Size = New System.Drawing.Size(35, 17)
        Me.tssl3.Text = "xxxx"
        '
        'debugvlistF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(511, 153)
        Me.Controls.Add(Me.lvDebug)
        Me.Controls.Add(Me.ss1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "debugvlistF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "debugvlistF"
        Me.ss1.ResumeLayout(False)
        Me.ss1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvDebug As cyvilor.ctrl_lv
    Friend WithEvents ss1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tsddb1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmi1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssl1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssl2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssl3 As System.Windows.Forms.ToolStripStatusLabel
#End Region 
End Class
