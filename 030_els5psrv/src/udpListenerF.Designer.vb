<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class udpListenerF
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(udpListenerF))
        Me.rtb1 = New System.Windows.Forms.RichTextBox()
        Me.lvIPData = New System.Windows.Forms.ListView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ss1 = New System.Windows.Forms.StatusStrip()
        Me.tssl1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ss1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtb1
        '
        Me.rtb1.BackColor = System.Drawing.Color.White
        Me.rtb1.DetectUrls = False
        Me.rtb1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtb1.HideSelection = False
        Me.rtb1.Location = New System.Drawing.Point(0, 0)
        Me.rtb1.MaxLength = 0
        Me.rtb1.Name = "rtb1"
        Me.rtb1.ReadOnly = True
        Me.rtb1.Size = New System.Drawing.Size(925, 298)
        Me.rtb1.TabIndex = 0
        Me.rtb1.Text = ""
        '
        'lvIPData
        '
        Me.lvIPData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvIPData.FullRowSelect = True
        Me.lvIPData.HideSelection = False
        Me.lvIPData.Location = New System.Drawing.Point(0, 0)
        Me.lvIPData.Name = "lvIPData"
        Me.lvIPData.Size = New System.Drawing.Size(926, 174)
        Me.lvIPData.TabIndex = 0
        Me.lvIPData.UseCompatibleStateImageBehavior = False
        Me.lvIPData.View = System.Windows.Forms.View.Details
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.rtb1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lvIPData)
        Me.SplitContainer1.Size = New System.Drawing.Size(925, 497)
        Me.SplitContainer1.SplitterDistance = 298
        Me.SplitContainer1.TabIndex = 3
        '
        'ss1
        '
        Me.ss1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssl1})
        Me.ss1.Location = New System.Drawing.Point(0, 475)
        Me.ss1.Name = "ss1"
        Me.ss1.Size = New System.Drawing.Size(925, 22)
        Me.ss1.Stretch = False
        Me.ss1.TabIndex = 4
        Me.ss1.Text = "StatusStrip1"
        '
        'tssl1
        '
        Me.tssl1.Name = "tssl1"
        Me.tssl1.Size = New System.Drawing.Size(910, 17)
        Me.tssl1.Spring = True
        Me.tssl1.Text = "tssl1"
        '
        'udpListenerF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(925, 497)
        Me.Controls.Add(Me.ss1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "udpListenerF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "udplistenerF"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ss1.ResumeLayout(False)
        Me.ss1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtb1 As System.Windows.Forms.RichTextBox
    Friend WithEvents lvIPData As System.Windows.Forms.ListView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ss1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tssl1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
