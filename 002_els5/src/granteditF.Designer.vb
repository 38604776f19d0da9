<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class granteditF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(granteditF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvDevices = New cyvilor.ctrl_lv()
        Me.cmdUnSetAll = New System.Windows.Forms.Button()
        Me.cmdSetAll = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cbZzone = New cyvilor.ctrl_cb()
        Me.lvZeitzonen = New cyvilor.ctrl_lv()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lvDevices
        '
        Me.lvDevices.AllowDrag = False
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
        Me.lvDevices.Location = New System.Drawing.Point(12, 12)
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(367, 160)
        Me.lvDevices.SmallIcons = Nothing
        Me.lvDevices.SortKey = -1
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.ToolTipText = ""
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'cmdUnSetAll
        '
        Me.cmdUnSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUnSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnSetAll.Location = New System.Drawing.Point(14, 172)
        Me.cmdUnSetAll.Name = "cmdUnSetAll"
        Me.cmdUnSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnSetAll.Size = New System.Drawing.Size(177, 21)
        Me.cmdUnSetAll.TabIndex = 1
        Me.cmdUnSetAll.TabStop = False
        Me.cmdUnSetAll.Text = "cmdUnSetAll"
        Me.cmdUnSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUnSetAll.UseVisualStyleBackColor = True
        '
        'cmdSetAll
        '
        Me.cmdSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetAll.Location = New System.Drawing.Point(192, 172)
        Me.cmdSetAll.Name = "cmdSetAll"
        Me.cmdSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetAll.Size = New System.Drawing.Size(185, 21)
        Me.cmdSetAll.TabIndex = 2
        Me.cmdSetAll.TabStop = False
        Me.cmdSetAll.Text = "cmdSetAll"
        Me.cmdSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSetAll.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(202, 356)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 6
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(90, 356)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 5
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cbZzone
        '
        Me.cbZzone.AutoFocus = False
        Me.cbZzone.BackColor = System.Drawing.Color.Ivory
        Me.cbZzone.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbZzone.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbZzone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbZzone.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbZzone.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbZzone.ListIndex = -1
        Me.cbZzone.Location = New System.Drawing.Point(16, 364)
        Me.cbZzone.Name = "cbZzone"
        Me.cbZzone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbZzone.Size = New System.Drawing.Size(79, 21)
        Me.cbZzone.TabIndex = 7
        Me.cbZzone.TabStop = False
        Me.cbZzone.ToolTipText = ""
        Me.cbZzone.Visible = False
        '
        'lvZeitzonen
        '
        Me.lvZeitzonen.AllowDrag = False
        Me.lvZeitzonen.AutoFocus = False
        Me.lvZeitzonen.BackColor = System.Drawing.Color.Ivory
        Me.lvZeitzonen.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvZeitzonen.DisableBackColorAutoSet = False
        Me.lvZeitzonen.DisplayFind = True
        Me.lvZeitzonen.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvZeitzonen.FullRowSelect = True
        Me.lvZeitzonen.HideSelection = False
        Me.lvZeitzonen.Icons = Nothing
        Me.lvZeitzonen.lKey = Nothing
        Me.lvZeitzonen.Location = New System.Drawing.Point(12, 198)
        Me.lvZeitzonen.MultiSelect = False
        Me.lvZeitzonen.Name = "lvZeitzonen"
        Me.lvZeitzonen.Size = New System.Drawing.Size(367, 89)
        Me.lvZeitzonen.SmallIcons = Nothing
        Me.lvZeitzonen.SortKey = -1
        Me.lvZeitzonen.TabIndex = 3
        Me.lvZeitzonen.ToolTipText = ""
        Me.lvZeitzonen.UseCompatibleStateImageBehavior = False
        Me.lvZeitzonen.View = System.Windows.Forms.View.Details
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(14, 292)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(363, 63)
        Me.lblInfo.TabIndex = 4
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'granteditF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(395, 392)
        Me.Controls.Add(Me.lvDevices)
        Me.Controls.Add(Me.cmdUnSetAll)
        Me.Controls.Add(Me.cmdSetAll)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cbZzone)
        Me.Controls.Add(Me.lvZeitzonen)
        Me.Controls.Add(Me.lblInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "granteditF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "granteditF"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lvDevices As cyvilor.ctrl_lv
    Public WithEvents cmdUnSetAll As System.Windows.Forms.Button
    Public WithEvents cmdSetAll As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cbZzone As cyvilor.ctrl_cb
    Public WithEvents lvZeitzonen As cyvilor.ctrl_lv
    Public WithEvents lblInfo As System.Windows.Forms.Label
End Class
