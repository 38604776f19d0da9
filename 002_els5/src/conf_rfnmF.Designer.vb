<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class conf_rfnmF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(conf_rfnmF))
        Me.frmFound = New System.Windows.Forms.GroupBox
        Me.cmdDown = New System.Windows.Forms.Button
        Me.cmdUp = New System.Windows.Forms.Button
        Me.lvDevices = New cyvilor.ctrl_lv
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdProg = New System.Windows.Forms.Button
        Me.cmdDX = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmFound.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmFound
        '
        Me.frmFound.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frmFound.Controls.Add(Me.cmdDown)
        Me.frmFound.Controls.Add(Me.cmdUp)
        Me.frmFound.Controls.Add(Me.lvDevices)
        Me.frmFound.Location = New System.Drawing.Point(6, 6)
        Me.frmFound.Name = "frmFound"
        Me.frmFound.Size = New System.Drawing.Size(585, 276)
        Me.frmFound.TabIndex = 0
        Me.frmFound.TabStop = False
        Me.frmFound.Text = "frmFound"
        '
        'cmdDown
        '
        Me.cmdDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDown.Image = CType(resources.GetObject("cmdDown.Image"), System.Drawing.Image)
        Me.cmdDown.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDown.Location = New System.Drawing.Point(552, 68)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDown.Size = New System.Drawing.Size(26, 26)
        Me.cmdDown.TabIndex = 2
        Me.cmdDown.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDown.UseVisualStyleBackColor = True
        '
        'cmdUp
        '
        Me.cmdUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUp.Image = CType(resources.GetObject("cmdUp.Image"), System.Drawing.Image)
        Me.cmdUp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUp.Location = New System.Drawing.Point(552, 40)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUp.Size = New System.Drawing.Size(26, 26)
        Me.cmdUp.TabIndex = 1
        Me.cmdUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUp.UseVisualStyleBackColor = True
        '
        'lvDevices
        '
        Me.lvDevices.AllowDrag = False
        Me.lvDevices.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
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
        Me.lvDevices.Location = New System.Drawing.Point(6, 18)
        Me.lvDevices.MultiSelect = False
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(540, 252)
        Me.lvDevices.SmallIcons = Nothing
        Me.lvDevices.SortKey = -1
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.ToolTipText = ""
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(337, 288)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(105, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(449, 288)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(105, 25)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdProg
        '
        Me.cmdProg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdProg.BackColor = System.Drawing.SystemColors.Control
        Me.cmdProg.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdProg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdProg.Location = New System.Drawing.Point(222, 288)
        Me.cmdProg.Name = "cmdProg"
        Me.cmdProg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdProg.Size = New System.Drawing.Size(109, 25)
        Me.cmdProg.TabIndex = 1
        Me.cmdProg.Text = "cmdProg"
        Me.cmdProg.UseVisualStyleBackColor = True
        '
        'cmdDX
        '
        Me.cmdDX.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDX.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDX.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDX.Location = New System.Drawing.Point(106, 288)
        Me.cmdDX.Name = "cmdDX"
        Me.cmdDX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDX.Size = New System.Drawing.Size(109, 25)
        Me.cmdDX.TabIndex = 0
        Me.cmdDX.Text = "cmdDX"
        Me.cmdDX.UseVisualStyleBackColor = True
        '
        'conf_rfnmF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(595, 319)
        Me.Controls.Add(Me.cmdDX)
        Me.Controls.Add(Me.cmdProg)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmFound)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(611, 357)
        Me.Name = "conf_rfnmF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frm_conf_rfnm"
        Me.frmFound.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents frmFound As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents lvDevices As cyvilor.ctrl_lv
    Public WithEvents cmdProg As System.Windows.Forms.Button
    Public WithEvents cmdDX As System.Windows.Forms.Button
    Public WithEvents cmdUp As System.Windows.Forms.Button
    Public WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
