Option Strict On
Option Explicit On 
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class lvselF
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
    Public WithEvents lvSelect As cyvilor.ctrl_lv = New cyvilor.ctrl_lv
    Public WithEvents cmdSetAll As System.Windows.Forms.Button
    Public WithEvents cmdUnSetAll As System.Windows.Forms.Button
    Public WithEvents frmSelect As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents lblCount As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(lvselF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmSelect = New System.Windows.Forms.GroupBox
        Me.lvSelect = New cyvilor.ctrl_lv
        Me.cmdSetAll = New System.Windows.Forms.Button
        Me.cmdUnSetAll = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.lblCount = New System.Windows.Forms.Label
        Me.frmSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmSelect
        '
        Me.frmSelect.BackColor = System.Drawing.SystemColors.Control
        Me.frmSelect.Controls.Add(Me.lvSelect)
        Me.frmSelect.Controls.Add(Me.cmdSetAll)
        Me.frmSelect.Controls.Add(Me.cmdUnSetAll)
        Me.frmSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSelect.Location = New System.Drawing.Point(4, 20)
        Me.frmSelect.Name = "frmSelect"
        Me.frmSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSelect.Size = New System.Drawing.Size(489, 269)
        Me.frmSelect.TabIndex = 0
        Me.frmSelect.TabStop = False
        Me.frmSelect.Text = "select"
        '
        'lvSelect
        '
        Me.lvSelect.AllowDrag = False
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
        Me.lvSelect.Location = New System.Drawing.Point(6, 14)
        Me.lvSelect.Name = "lvSelect"
        Me.lvSelect.Size = New System.Drawing.Size(477, 229)
        Me.lvSelect.SmallIcons = Nothing
        Me.lvSelect.SortKey = -1
        Me.lvSelect.TabIndex = 1
        Me.lvSelect.ToolTipText = ""
        Me.lvSelect.UseCompatibleStateImageBehavior = False
        Me.lvSelect.View = System.Windows.Forms.View.Details
        '
        'cmdSetAll
        '
        Me.cmdSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetAll.Location = New System.Drawing.Point(246, 244)
        Me.cmdSetAll.Name = "cmdSetAll"
        Me.cmdSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetAll.Size = New System.Drawing.Size(179, 20)
        Me.cmdSetAll.TabIndex = 3
        Me.cmdSetAll.TabStop = False
        Me.cmdSetAll.Text = "cmdSetAll"
        Me.cmdSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSetAll.UseVisualStyleBackColor = True
        '
        'cmdUnSetAll
        '
        Me.cmdUnSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUnSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnSetAll.Location = New System.Drawing.Point(66, 244)
        Me.cmdUnSetAll.Name = "cmdUnSetAll"
        Me.cmdUnSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnSetAll.Size = New System.Drawing.Size(179, 20)
        Me.cmdUnSetAll.TabIndex = 2
        Me.cmdUnSetAll.TabStop = False
        Me.cmdUnSetAll.Text = "cmdUnSetAll"
        Me.cmdUnSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUnSetAll.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(142, 298)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 26)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(256, 298)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 26)
        Me.cmdEsc.TabIndex = 5
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'lblCount
        '
        Me.lblCount.BackColor = System.Drawing.SystemColors.Control
        Me.lblCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCount.Location = New System.Drawing.Point(378, 6)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCount.Size = New System.Drawing.Size(101, 15)
        Me.lblCount.TabIndex = 6
        Me.lblCount.Text = "lblCount"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblCount.UseMnemonic = False
        '
        'lvselF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(499, 332)
        Me.Controls.Add(Me.frmSelect)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.lblCount)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "lvselF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "lvselF"
        Me.frmSelect.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
