<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class elspdaF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(elspdaF))
        Me.lst1 = New System.Windows.Forms.ListBox
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmStrip1_show = New System.Windows.Forms.ToolStripMenuItem
        Me.cmStrip1_exit = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lst1
        '
        Me.lst1.FormattingEnabled = True
        Me.lst1.Location = New System.Drawing.Point(8, 6)
        Me.lst1.Name = "lst1"
        Me.lst1.Size = New System.Drawing.Size(484, 264)
        Me.lst1.TabIndex = 0
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        '
        'cmStrip1
        '
        Me.cmStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmStrip1_show, Me.cmStrip1_exit})
        Me.cmStrip1.Name = "cmStrip1"
        Me.cmStrip1.Size = New System.Drawing.Size(100, 48)
        '
        'cmStrip1_show
        '
        Me.cmStrip1_show.Image = CType(resources.GetObject("cmStrip1_show.Image"), System.Drawing.Image)
        Me.cmStrip1_show.Name = "cmStrip1_show"
        Me.cmStrip1_show.Size = New System.Drawing.Size(99, 22)
        Me.cmStrip1_show.Text = "show"
        '
        'cmStrip1_exit
        '
        Me.cmStrip1_exit.Image = CType(resources.GetObject("cmStrip1_exit.Image"), System.Drawing.Image)
        Me.cmStrip1_exit.Name = "cmStrip1_exit"
        Me.cmStrip1_exit.Size = New System.Drawing.Size(99, 22)
        Me.cmStrip1_exit.Text = "exit"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "pda-16.ico")
        Me.ImageList1.Images.SetKeyName(1, "pda1_16.ico")
        Me.ImageList1.Images.SetKeyName(2, "pda2_16.ico")
        Me.ImageList1.Images.SetKeyName(3, "pda3_16.ico")
        '
        'elspdaF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(500, 279)
        Me.Controls.Add(Me.lst1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "elspdaF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "elspdaF"
        Me.cmStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lst1 As System.Windows.Forms.ListBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmStrip1_exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmStrip1_show As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

End Class
