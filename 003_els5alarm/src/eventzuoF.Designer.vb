<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class eventzuoF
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
  Public WithEvents lvEvents As galrarel.ctrl_lv
  Public WithEvents lvDevices As galrarel.ctrl_lv
  Public WithEvents cmdEsc As System.Windows.Forms.Button
  Public WithEvents cmdChg As System.Windows.Forms.Button
  Public WithEvents imgDeviceIcons As System.Windows.Forms.ImageList
  Public WithEvents imgEventIcons As System.Windows.Forms.ImageList
  Public WithEvents lblEvents As System.Windows.Forms.Label
  Public WithEvents lblDevices As System.Windows.Forms.Label
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(eventzuoF))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
    Me.lvEvents = New galrarel.ctrl_lv
    Me.lvDevices = New galrarel.ctrl_lv
    Me.cmdEsc = New System.Windows.Forms.Button
    Me.cmdChg = New System.Windows.Forms.Button
    Me.imgDeviceIcons = New System.Windows.Forms.ImageList(components)
    Me.imgEventIcons = New System.Windows.Forms.ImageList(components)
    Me.lblEvents = New System.Windows.Forms.Label
    Me.lblDevices = New System.Windows.Forms.Label
    Me.Timer1 = New System.Windows.Forms.Timer(components)
    Me.cmdSave = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'lvEvents
    '
    Me.lvEvents.AllowDrag = False
    Me.lvEvents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
    Me.lvEvents.Location = New System.Drawing.Point(8, 242)
    Me.lvEvents.MultiSelect = False
    Me.lvEvents.Name = "lvEvents"
    Me.lvEvents.Size = New System.Drawing.Size(425, 127)
    Me.lvEvents.SmallIcons = Nothing
    Me.lvEvents.SortKey = -1
    Me.lvEvents.TabIndex = 2
    Me.lvEvents.ToolTipText = ""
    Me.lvEvents.UseCompatibleStateImageBehavior = False
    Me.lvEvents.View = System.Windows.Forms.View.Details
    '
    'lvDevices
    '
    Me.lvDevices.AllowDrag = False
    Me.lvDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lvDevices.AutoFocus = False
    Me.lvDevices.BackColor = System.Drawing.Color.Ivory
    Me.lvDevices.BackColorDefault = System.Drawing.Color.Ivory
    Me.lvDevices.DisableBackColorAutoSet = False
    Me.lvDevices.DisplayFind = True
    Me.lvDevices.EditBackColor = System.Drawing.SystemColors.Window
    Me.lvDevices.FullRowSelect = True
    Me.lvDevices.HideSelection = False
    Me.lvDevices.Icons = Nothing
    Me.lvDevices.lKey = Nothing
    Me.lvDevices.Location = New System.Drawing.Point(8, 26)
    Me.lvDevices.MultiSelect = False
    Me.lvDevices.Name = "lvDevices"
    Me.lvDevices.Size = New System.Drawing.Size(425, 193)
    Me.lvDevices.SmallIcons = Nothing
    Me.lvDevices.SortKey = -1
    Me.lvDevices.TabIndex = 0
    Me.lvDevices.ToolTipText = ""
    Me.lvDevices.UseCompatibleStateImageBehavior = False
    Me.lvDevices.View = System.Windows.Forms.View.Details
    '
    'cmdEsc
    '
    Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
    Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdEsc.Location = New System.Drawing.Point(226, 379)
    Me.cmdEsc.Name = "cmdEsc"
    Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdEsc.Size = New System.Drawing.Size(107, 26)
    Me.cmdEsc.TabIndex = 5
    Me.cmdEsc.Text = "Escape"
    Me.cmdEsc.UseVisualStyleBackColor = True
    '
    'cmdChg
    '
    Me.cmdChg.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.cmdChg.BackColor = System.Drawing.SystemColors.Control
    Me.cmdChg.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdChg.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdChg.Location = New System.Drawing.Point(106, 379)
    Me.cmdChg.Name = "cmdChg"
    Me.cmdChg.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdChg.Size = New System.Drawing.Size(107, 26)
    Me.cmdChg.TabIndex = 4
    Me.cmdChg.Text = "Change"
    Me.cmdChg.UseVisualStyleBackColor = True
    '
    'imgDeviceIcons
    '
    Me.imgDeviceIcons.ImageStream = CType(resources.GetObject("imgDeviceIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.imgDeviceIcons.TransparentColor = System.Drawing.Color.Transparent
    Me.imgDeviceIcons.Images.SetKeyName(0, "sort-asc.ico")
    Me.imgDeviceIcons.Images.SetKeyName(1, "sort-des.ico")
    Me.imgDeviceIcons.Images.SetKeyName(2, "")
    Me.imgDeviceIcons.Images.SetKeyName(3, "")
    Me.imgDeviceIcons.Images.SetKeyName(4, "")
    Me.imgDeviceIcons.Images.SetKeyName(5, "new16.ico")
    Me.imgDeviceIcons.Images.SetKeyName(6, "")
    Me.imgDeviceIcons.Images.SetKeyName(7, "")
    Me.imgDeviceIcons.Images.SetKeyName(8, "")
    Me.imgDeviceIcons.Images.SetKeyName(9, "")
    Me.imgDeviceIcons.Images.SetKeyName(10, "")
    Me.imgDeviceIcons.Images.SetKeyName(11, "knauf_16x16_3D_gruen.ico")
    Me.imgDeviceIcons.Images.SetKeyName(12, "pro-bsl-16.ico")
    Me.imgDeviceIcons.Images.SetKeyName(13, "pelsazo16.ico")
    Me.imgDeviceIcons.Images.SetKeyName(14, "knauf_16x16_blau.ico")
    Me.imgDeviceIcons.Images.SetKeyName(15, "acm-16-RFNM.ico")
    Me.imgDeviceIcons.Images.SetKeyName(16, "ICON_GUARD_28.png")
    '
    'imgEventIcons
    '
    Me.imgEventIcons.ImageStream = CType(resources.GetObject("imgEventIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.imgEventIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.imgEventIcons.Images.SetKeyName(0, "sort-asc.ico")
    Me.imgEventIcons.Images.SetKeyName(1, "sort-des.ico")
    Me.imgEventIcons.Images.SetKeyName(2, "")
    Me.imgEventIcons.Images.SetKeyName(3, "")
    Me.imgEventIcons.Images.SetKeyName(4, "")
    Me.imgEventIcons.Images.SetKeyName(5, "")
    Me.imgEventIcons.Images.SetKeyName(6, "")
    Me.imgEventIcons.Images.SetKeyName(7, "")
    '
    'lblEvents
    '
    Me.lblEvents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblEvents.BackColor = System.Drawing.SystemColors.Control
    Me.lblEvents.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblEvents.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.lblEvents.Location = New System.Drawing.Point(14, 228)
    Me.lblEvents.Name = "lblEvents"
    Me.lblEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblEvents.Size = New System.Drawing.Size(415, 15)
    Me.lblEvents.TabIndex = 1
    Me.lblEvents.Text = "Events"
    '
    'lblDevices
    '
    Me.lblDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblDevices.BackColor = System.Drawing.SystemColors.Control
    Me.lblDevices.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblDevices.ForeColor = System.Drawing.Color.Blue
    Me.lblDevices.Location = New System.Drawing.Point(14, 12)
    Me.lblDevices.Name = "lblDevices"
    Me.lblDevices.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblDevices.Size = New System.Drawing.Size(415, 15)
    Me.lblDevices.TabIndex = 6
    Me.lblDevices.Text = "Devices"
    '
    'cmdSave
    '
    Me.cmdSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
    Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdSave.Location = New System.Drawing.Point(164, 356)
    Me.cmdSave.Name = "cmdSave"
    Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdSave.Size = New System.Drawing.Size(107, 26)
    Me.cmdSave.TabIndex = 3
    Me.cmdSave.Text = "Save"
    Me.cmdSave.UseVisualStyleBackColor = True
    Me.cmdSave.Visible = False
    '
    'eventzuoF
    '
    Me.AcceptButton = Me.cmdChg
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.CancelButton = Me.cmdEsc
    Me.ClientSize = New System.Drawing.Size(442, 413)
    Me.Controls.Add(Me.cmdSave)
    Me.Controls.Add(Me.lvEvents)
    Me.Controls.Add(Me.lvDevices)
    Me.Controls.Add(Me.cmdEsc)
    Me.Controls.Add(Me.cmdChg)
    Me.Controls.Add(Me.lblEvents)
    Me.Controls.Add(Me.lblDevices)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.DoubleBuffered = True
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Location = New System.Drawing.Point(3, 22)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "eventzuoF"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "eventzuoF"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Public WithEvents cmdSave As System.Windows.Forms.Button
#End Region
End Class
