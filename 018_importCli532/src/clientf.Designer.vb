<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clientF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clientF))
        Me.lv1 = New galrarel.ctrl_lv()
        Me.cmdOpenCSV = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.dlgOpenCSV = New System.Windows.Forms.OpenFileDialog()
        Me.cmdImp = New System.Windows.Forms.Button()
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblCount = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lv1
        '
        Me.lv1.AllowDrag = False
        Me.lv1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
        Me.lv1.Location = New System.Drawing.Point(8, 20)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(755, 346)
        Me.lv1.SmallIcons = Nothing
        Me.lv1.SortKey = -1
        Me.lv1.TabIndex = 0
        Me.lv1.ToolTipText = ""
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'cmdOpenCSV
        '
        Me.cmdOpenCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpenCSV.Location = New System.Drawing.Point(312, 372)
        Me.cmdOpenCSV.Name = "cmdOpenCSV"
        Me.cmdOpenCSV.Size = New System.Drawing.Size(200, 28)
        Me.cmdOpenCSV.TabIndex = 1
        Me.cmdOpenCSV.Text = "cmdOpenCSV"
        Me.cmdOpenCSV.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(641, 372)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(122, 28)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'dlgOpenCSV
        '
        Me.dlgOpenCSV.DefaultExt = "csv"
        Me.dlgOpenCSV.Filter = "CSV-Dateien|*.csv|Alle Dateien|*.*"
        Me.dlgOpenCSV.ShowReadOnly = True
        Me.dlgOpenCSV.SupportMultiDottedExtensions = True
        '
        'cmdImp
        '
        Me.cmdImp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdImp.Location = New System.Drawing.Point(516, 372)
        Me.cmdImp.Name = "cmdImp"
        Me.cmdImp.Size = New System.Drawing.Size(122, 28)
        Me.cmdImp.TabIndex = 2
        Me.cmdImp.Text = "cmdImp"
        Me.cmdImp.UseVisualStyleBackColor = True
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSmallIcons.Images.SetKeyName(0, "sort_asc")
        Me.imgSmallIcons.Images.SetKeyName(1, "sort_des")
        Me.imgSmallIcons.Images.SetKeyName(2, "new")
        Me.imgSmallIcons.Images.SetKeyName(3, "stop")
        Me.imgSmallIcons.Images.SetKeyName(4, "attention")
        Me.imgSmallIcons.Images.SetKeyName(5, "pg1")
        Me.imgSmallIcons.Images.SetKeyName(6, "pda")
        Me.imgSmallIcons.Images.SetKeyName(7, "knauf")
        Me.imgSmallIcons.Images.SetKeyName(8, "mfs")
        Me.imgSmallIcons.Images.SetKeyName(9, "lse")
        Me.imgSmallIcons.Images.SetKeyName(10, "els_p")
        Me.imgSmallIcons.Images.SetKeyName(11, "butler")
        Me.imgSmallIcons.Images.SetKeyName(12, "acm")
        Me.imgSmallIcons.Images.SetKeyName(13, "pro")
        Me.imgSmallIcons.Images.SetKeyName(14, "checkmrk")
        Me.imgSmallIcons.Images.SetKeyName(15, "pro_bsl")
        Me.imgSmallIcons.Images.SetKeyName(16, "els_pro")
        '
        'lblCount
        '
        Me.lblCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblCount.Location = New System.Drawing.Point(558, 4)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(180, 14)
        Me.lblCount.TabIndex = 4
        Me.lblCount.Text = "lblCount"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'clientF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(773, 405)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.cmdImp)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOpenCSV)
        Me.Controls.Add(Me.lv1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "clientF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frm_Client"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lv1 As galrarel.ctrl_lv
    Friend WithEvents cmdOpenCSV As System.Windows.Forms.Button
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents dlgOpenCSV As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmdImp As System.Windows.Forms.Button
    Friend WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Friend WithEvents lblCount As System.Windows.Forms.Label

End Class
