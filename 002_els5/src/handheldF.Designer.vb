<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class handheldF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public ToolTip1 As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(handheldF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.txt1 = New System.Windows.Forms.RichTextBox()
        Me._pb1_0 = New System.Windows.Forms.ProgressBar()
        Me.lv1 = New cyvilor.ctrl_lv()
        Me.imgTreeIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.Line1 = New System.Windows.Forms.Label()
        Me.Line2 = New System.Windows.Forms.Label()
        Me.pb1 = New Microsoft.VisualBasic.Compatibility.VB6.ProgressBarArray(Me.components)
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdPrint
        '
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(40, 270)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(89, 27)
        Me.cmdPrint.TabIndex = 1
        Me.cmdPrint.Text = "cmdPrint"
        Me.cmdPrint.UseVisualStyleBackColor = True
        Me.cmdPrint.Visible = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(400, 270)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 5
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'txt1
        '
        Me.txt1.Location = New System.Drawing.Point(4, 14)
        Me.txt1.Name = "txt1"
        Me.txt1.ReadOnly = True
        Me.txt1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txt1.Size = New System.Drawing.Size(541, 245)
        Me.txt1.TabIndex = 0
        Me.txt1.Text = ""
        '
        '_pb1_0
        '
        Me.pb1.SetIndex(Me._pb1_0, CType(0, Short))
        Me._pb1_0.Location = New System.Drawing.Point(48, 274)
        Me._pb1_0.Name = "_pb1_0"
        Me._pb1_0.Size = New System.Drawing.Size(341, 19)
        Me._pb1_0.TabIndex = 4
        '
        'lv1
        '
        Me.lv1.AllowControlA = True
        Me.lv1.AllowDetectSubItem = True
        Me.lv1.AllowDrag = False
        Me.lv1.AutoFocus = False
        Me.lv1.BackColor = System.Drawing.Color.Ivory
        Me.lv1.BackColorDefault = System.Drawing.Color.Ivory
        Me.lv1.DisableBackColorAutoSet = False
        Me.lv1.DisplayFind = True
        Me.lv1.EditBackColor = System.Drawing.SystemColors.Window
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Icons = Nothing
        Me.lv1.lKey = Nothing
        Me.lv1.Location = New System.Drawing.Point(502, 268)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(41, 31)
        Me.lv1.SmallIcons = Nothing
        Me.lv1.SortKey = -1
        Me.lv1.TabIndex = 6
        Me.lv1.ToolTipText = ""
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        Me.lv1.Visible = False
        '
        'imgTreeIcons
        '
        Me.imgTreeIcons.ImageStream = CType(resources.GetObject("imgTreeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTreeIcons.TransparentColor = System.Drawing.Color.White
        Me.imgTreeIcons.Images.SetKeyName(0, "event16.ico")
        Me.imgTreeIcons.Images.SetKeyName(1, "new16.ico")
        Me.imgTreeIcons.Images.SetKeyName(2, "knauf-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(3, "pg16.ico")
        Me.imgTreeIcons.Images.SetKeyName(4, "lse-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(5, "mfs-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(6, "stg_oem-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(7, "stg-oem-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(8, "butler16.ico")
        Me.imgTreeIcons.Images.SetKeyName(9, "acm-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(10, "knauf_16x16_3D_gruen.ico")
        Me.imgTreeIcons.Images.SetKeyName(11, "pelsazo16.ico")
        Me.imgTreeIcons.Images.SetKeyName(12, "pro-bsl-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(13, "knauf_16x16_blau.ico")
        Me.imgTreeIcons.Images.SetKeyName(14, "ICON_GUARD_28.png")
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.White
        Me.Line1.Location = New System.Drawing.Point(46, 272)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(340, 1)
        Me.Line1.TabIndex = 2
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.Color.White
        Me.Line2.Location = New System.Drawing.Point(46, 274)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(1, 16)
        Me.Line2.TabIndex = 3
        '
        'handheldF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(551, 307)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.txt1)
        Me.Controls.Add(Me._pb1_0)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.Line2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "handheldF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "handheldF"
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdPrint As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents txt1 As System.Windows.Forms.RichTextBox
    Public WithEvents _pb1_0 As System.Windows.Forms.ProgressBar
    Public WithEvents lv1 As cyvilor.ctrl_lv
    Public WithEvents imgTreeIcons As System.Windows.Forms.ImageList
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents pb1 As Microsoft.VisualBasic.Compatibility.VB6.ProgressBarArray
End Class
