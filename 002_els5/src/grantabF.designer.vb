<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class grantabF
#Region "Windows Form Designer generated code "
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
	Public WithEvents _chkSBits_0 As System.Windows.Forms.CheckBox
	Public WithEvents _lblSBits_0 As System.Windows.Forms.Label
	Public WithEvents frmAB As System.Windows.Forms.GroupBox
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Public WithEvents chkSBits As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Public WithEvents lblSBits As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(grantabF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmAB = New System.Windows.Forms.GroupBox
        Me._chkSBits_0 = New System.Windows.Forms.CheckBox
        Me._lblSBits_0 = New System.Windows.Forms.Label
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.chkSBits = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.lblSBits = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.frmAB.SuspendLayout()
        CType(Me.chkSBits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSBits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmAB
        '
        Me.frmAB.BackColor = System.Drawing.SystemColors.Control
        Me.frmAB.Controls.Add(Me._chkSBits_0)
        Me.frmAB.Controls.Add(Me._lblSBits_0)
        Me.frmAB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmAB.Location = New System.Drawing.Point(6, 8)
        Me.frmAB.Name = "frmAB"
        Me.frmAB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmAB.Size = New System.Drawing.Size(365, 44)
        Me.frmAB.TabIndex = 2
        Me.frmAB.TabStop = False
        Me.frmAB.Text = "frmAB"
        '
        '_chkSBits_0
        '
        Me._chkSBits_0.BackColor = System.Drawing.SystemColors.Window
        Me._chkSBits_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSBits_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSBits.SetIndex(Me._chkSBits_0, CType(0, Short))
        Me._chkSBits_0.Location = New System.Drawing.Point(48, 15)
        Me._chkSBits_0.Name = "_chkSBits_0"
        Me._chkSBits_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSBits_0.Size = New System.Drawing.Size(307, 18)
        Me._chkSBits_0.TabIndex = 1
        Me._chkSBits_0.Text = "chkSBits"
        Me._chkSBits_0.UseVisualStyleBackColor = False
        Me._chkSBits_0.Visible = False
        '
        '_lblSBits_0
        '
        Me._lblSBits_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblSBits_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSBits_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSBits.SetIndex(Me._lblSBits_0, CType(0, Short))
        Me._lblSBits_0.Location = New System.Drawing.Point(6, 16)
        Me._lblSBits_0.Name = "_lblSBits_0"
        Me._lblSBits_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSBits_0.Size = New System.Drawing.Size(29, 15)
        Me._lblSBits_0.TabIndex = 0
        Me._lblSBits_0.Text = "SBits"
        Me._lblSBits_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblSBits_0.UseMnemonic = False
        Me._lblSBits_0.Visible = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(194, 60)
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
        Me.cmdOk.Location = New System.Drawing.Point(82, 60)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'grantabF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(378, 92)
        Me.Controls.Add(Me.frmAB)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "grantabF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "grantabF"
        Me.frmAB.ResumeLayout(False)
        CType(Me.chkSBits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSBits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
