<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class selectF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public WithEvents lstSort As System.Windows.Forms.ListBox
    Public WithEvents lvSelect As galrarel.ctrl_lv
    Public WithEvents lvX As galrarel.ctrl_lv
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents imgTreeIcons As System.Windows.Forms.ImageList
    Public WithEvents lblSelect As System.Windows.Forms.Label
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(selectF))
        Me.lstSort = New System.Windows.Forms.ListBox
        Me.lvSelect = New galrarel.ctrl_lv
        Me.lvX = New galrarel.ctrl_lv
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.imgTreeIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.sb2 = New System.Windows.Forms.StatusStrip
        Me.lblSelect = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lstSort
        '
        Me.lstSort.BackColor = System.Drawing.SystemColors.Window
        Me.lstSort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSort.Location = New System.Drawing.Point(338, 256)
        Me.lstSort.Name = "lstSort"
        Me.lstSort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSort.Size = New System.Drawing.Size(61, 30)
        Me.lstSort.Sorted = True
        Me.lstSort.TabIndex = 6
        Me.lstSort.Visible = False
        '
        'lvSelect
        '
        Me.lvSelect.AllowDrag = False
        Me.lvSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvSelect.AutoFocus = False
        Me.lvSelect.BackColor = System.Drawing.Color.Ivory
        Me.lvSelect.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvSelect.DisableBackColorAutoSet = False
        Me.lvSelect.DisplayFind = True
        Me.lvSelect.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvSelect.FullRowSelect = True
        Me.lvSelect.HideSelection = False
        Me.lvSelect.Icons = Nothing
        Me.lvSelect.lKey = Nothing
        Me.lvSelect.Location = New System.Drawing.Point(8, 36)
        Me.lvSelect.MultiSelect = False
        Me.lvSelect.Name = "lvSelect"
        Me.lvSelect.Size = New System.Drawing.Size(401, 216)
        Me.lvSelect.SmallIcons = Nothing
        Me.lvSelect.SortKey = -1
        Me.lvSelect.TabIndex = 0
        Me.lvSelect.ToolTipText = ""
        Me.lvSelect.UseCompatibleStateImageBehavior = False
        Me.lvSelect.View = System.Windows.Forms.View.Details
        '
        'lvX
        '
        Me.lvX.AllowDrag = False
        Me.lvX.AutoFocus = False
        Me.lvX.BackColor = System.Drawing.Color.Ivory
        Me.lvX.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvX.DisableBackColorAutoSet = False
        Me.lvX.DisplayFind = True
        Me.lvX.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvX.FullRowSelect = True
        Me.lvX.HideSelection = False
        Me.lvX.Icons = Nothing
        Me.lvX.lKey = Nothing
        Me.lvX.Location = New System.Drawing.Point(20, 252)
        Me.lvX.MultiSelect = False
        Me.lvX.Name = "lvX"
        Me.lvX.Size = New System.Drawing.Size(67, 39)
        Me.lvX.SmallIcons = Nothing
        Me.lvX.SortKey = -1
        Me.lvX.TabIndex = 4
        Me.lvX.ToolTipText = ""
        Me.lvX.UseCompatibleStateImageBehavior = False
        Me.lvX.View = System.Windows.Forms.View.Details
        Me.lvX.Visible = False
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(220, 260)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(112, 260)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'imgTreeIcons
        '
        Me.imgTreeIcons.ImageStream = CType(resources.GetObject("imgTreeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTreeIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgTreeIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgTreeIcons.Images.SetKeyName(1, "sort-des.ico")
        Me.imgTreeIcons.Images.SetKeyName(2, "")
        Me.imgTreeIcons.Images.SetKeyName(3, "")
        Me.imgTreeIcons.Images.SetKeyName(4, "")
        Me.imgTreeIcons.Images.SetKeyName(5, "")
        Me.imgTreeIcons.Images.SetKeyName(6, "")
        Me.imgTreeIcons.Images.SetKeyName(7, "")
        Me.imgTreeIcons.Images.SetKeyName(8, "")
        Me.imgTreeIcons.Images.SetKeyName(9, "printer16.ico")
        Me.imgTreeIcons.Images.SetKeyName(10, "")
        Me.imgTreeIcons.Images.SetKeyName(11, "")
        Me.imgTreeIcons.Images.SetKeyName(12, "")
        Me.imgTreeIcons.Images.SetKeyName(13, "")
        Me.imgTreeIcons.Images.SetKeyName(14, "")
        Me.imgTreeIcons.Images.SetKeyName(15, "")
        Me.imgTreeIcons.Images.SetKeyName(16, "")
        Me.imgTreeIcons.Images.SetKeyName(17, "")
        Me.imgTreeIcons.Images.SetKeyName(18, "")
        Me.imgTreeIcons.Images.SetKeyName(19, "")
        Me.imgTreeIcons.Images.SetKeyName(20, "")
        Me.imgTreeIcons.Images.SetKeyName(21, "")
        Me.imgTreeIcons.Images.SetKeyName(22, "")
        Me.imgTreeIcons.Images.SetKeyName(23, "")
        Me.imgTreeIcons.Images.SetKeyName(24, "")
        Me.imgTreeIcons.Images.SetKeyName(25, "")
        Me.imgTreeIcons.Images.SetKeyName(26, "")
        Me.imgTreeIcons.Images.SetKeyName(27, "")
        Me.imgTreeIcons.Images.SetKeyName(28, "")
        Me.imgTreeIcons.Images.SetKeyName(29, "knauf_16x16_3D_gruen.ico")
        Me.imgTreeIcons.Images.SetKeyName(30, "pro-bsl-16.ico")
        Me.imgTreeIcons.Images.SetKeyName(31, "knauf_16x16_blau.ico")
        '
        'sb2
        '
        Me.sb2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.sb2.Location = New System.Drawing.Point(0, 294)
        Me.sb2.Name = "sb2"
        Me.sb2.Size = New System.Drawing.Size(418, 0)
        Me.sb2.TabIndex = 5
        '
        'lblSelect
        '
        Me.lblSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelect.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelect.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelect.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSelect.Location = New System.Drawing.Point(4, 12)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelect.Size = New System.Drawing.Size(409, 17)
        Me.lblSelect.TabIndex = 3
        Me.lblSelect.Text = "Select"
        Me.lblSelect.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'selectF
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(418, 294)
        Me.Controls.Add(Me.lstSort)
        Me.Controls.Add(Me.lvSelect)
        Me.Controls.Add(Me.lvX)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.sb2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "selectF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "selectF"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents sb2 As System.Windows.Forms.StatusStrip
End Class
