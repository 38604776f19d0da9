<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class grantgroupF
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
    Public WithEvents _opt1_1 As System.Windows.Forms.RadioButton
    Public WithEvents _opt1_0 As System.Windows.Forms.RadioButton
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents cmdUnSetAll As System.Windows.Forms.Button
	Public WithEvents cmdSetAll As System.Windows.Forms.Button
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents lstGroups As System.Windows.Forms.CheckedListBox
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents lblGroups As System.Windows.Forms.Label
    Public WithEvents opt1 As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    '*** NOTE: The following procedure is required by the Windows Form Designer
    '*** It can be modified using the Windows Form Designer.
    '*** Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(grantgroupF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me._opt1_1 = New System.Windows.Forms.RadioButton
        Me._opt1_0 = New System.Windows.Forms.RadioButton
        Me.cmdUnSetAll = New System.Windows.Forms.Button
        Me.cmdSetAll = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lstGroups = New System.Windows.Forms.CheckedListBox
        Me.lblInfo = New System.Windows.Forms.Label
        Me.lblGroups = New System.Windows.Forms.Label
        Me.opt1 = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.Frame1.SuspendLayout()
        CType(Me.opt1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me._opt1_1)
        Me.Frame1.Controls.Add(Me._opt1_0)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(17, 138)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(337, 57)
        Me.Frame1.TabIndex = 6
        Me.Frame1.TabStop = False
        '
        '_opt1_1
        '
        Me._opt1_1.BackColor = System.Drawing.SystemColors.Control
        Me._opt1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._opt1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.opt1.SetIndex(Me._opt1_1, CType(1, Short))
        Me._opt1_1.Location = New System.Drawing.Point(48, 32)
        Me._opt1_1.Name = "_opt1_1"
        Me._opt1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._opt1_1.Size = New System.Drawing.Size(249, 19)
        Me._opt1_1.TabIndex = 1
        Me._opt1_1.TabStop = True
        Me._opt1_1.Text = "opt1(1)"
        Me._opt1_1.UseVisualStyleBackColor = False
        '
        '_opt1_0
        '
        Me._opt1_0.BackColor = System.Drawing.SystemColors.Control
        Me._opt1_0.Checked = True
        Me._opt1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._opt1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.opt1.SetIndex(Me._opt1_0, CType(0, Short))
        Me._opt1_0.Location = New System.Drawing.Point(48, 12)
        Me._opt1_0.Name = "_opt1_0"
        Me._opt1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._opt1_0.Size = New System.Drawing.Size(249, 19)
        Me._opt1_0.TabIndex = 0
        Me._opt1_0.TabStop = True
        Me._opt1_0.Text = "opt1(0)"
        Me._opt1_0.UseVisualStyleBackColor = False
        '
        'cmdUnSetAll
        '
        Me.cmdUnSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUnSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnSetAll.Location = New System.Drawing.Point(20, 118)
        Me.cmdUnSetAll.Name = "cmdUnSetAll"
        Me.cmdUnSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnSetAll.Size = New System.Drawing.Size(165, 21)
        Me.cmdUnSetAll.TabIndex = 4
        Me.cmdUnSetAll.TabStop = False
        Me.cmdUnSetAll.Text = "cmdUnSetAll"
        Me.cmdUnSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUnSetAll.UseVisualStyleBackColor = False
        '
        'cmdSetAll
        '
        Me.cmdSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetAll.Location = New System.Drawing.Point(186, 118)
        Me.cmdSetAll.Name = "cmdSetAll"
        Me.cmdSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetAll.Size = New System.Drawing.Size(167, 21)
        Me.cmdSetAll.TabIndex = 5
        Me.cmdSetAll.TabStop = False
        Me.cmdSetAll.Text = "cmdSetAll"
        Me.cmdSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSetAll.UseVisualStyleBackColor = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(192, 266)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(80, 266)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'lstGroups
        '
        Me.lstGroups.BackColor = System.Drawing.Color.Ivory
        Me.lstGroups.CheckOnClick = True
        Me.lstGroups.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstGroups.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstGroups.Location = New System.Drawing.Point(18, 22)
        Me.lstGroups.Name = "lstGroups"
        Me.lstGroups.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstGroups.Size = New System.Drawing.Size(337, 94)
        Me.lstGroups.TabIndex = 3
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(18, 202)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(337, 63)
        Me.lblInfo.TabIndex = 7
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'lblGroups
        '
        Me.lblGroups.BackColor = System.Drawing.SystemColors.Control
        Me.lblGroups.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGroups.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGroups.Location = New System.Drawing.Point(20, 8)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGroups.Size = New System.Drawing.Size(333, 15)
        Me.lblGroups.TabIndex = 2
        Me.lblGroups.Text = "groups"
        Me.lblGroups.UseMnemonic = False
        '
        'grantgroupF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(378, 300)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdUnSetAll)
        Me.Controls.Add(Me.cmdSetAll)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lstGroups)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblGroups)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "grantgroupF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "grantgroupF"
        Me.Frame1.ResumeLayout(False)
        CType(Me.opt1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
