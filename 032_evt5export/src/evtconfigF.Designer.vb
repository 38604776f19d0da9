<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class evtconfigF
	Inherits System.Windows.Forms.Form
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
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents _chkEventGroup_4 As System.Windows.Forms.CheckBox
	Public WithEvents _chkEventGroup_3 As System.Windows.Forms.CheckBox
	Public WithEvents _chkEventGroup_2 As System.Windows.Forms.CheckBox
	Public WithEvents _chkEventGroup_1 As System.Windows.Forms.CheckBox
	Public WithEvents _chkEventGroup_0 As System.Windows.Forms.CheckBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents cbMaxEvents As System.Windows.Forms.ComboBox
	Public WithEvents txtAutoTime As System.Windows.Forms.TextBox
	Public WithEvents chkAutoMode As System.Windows.Forms.CheckBox
	Public WithEvents cbMonths As System.Windows.Forms.ComboBox
	Public WithEvents lblX As System.Windows.Forms.Label
	Public WithEvents lblMaxEvents As System.Windows.Forms.Label
	Public WithEvents lblExportDate As System.Windows.Forms.Label
	Public WithEvents lblEventDate As System.Windows.Forms.Label
	Public WithEvents lblListMonths As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents chkEventGroup As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(evtconfigF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me._chkEventGroup_4 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_3 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_2 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_1 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_0 = New System.Windows.Forms.CheckBox
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.cbMaxEvents = New System.Windows.Forms.ComboBox
        Me.txtAutoTime = New System.Windows.Forms.TextBox
        Me.chkAutoMode = New System.Windows.Forms.CheckBox
        Me.cbMonths = New System.Windows.Forms.ComboBox
        Me.lblX = New System.Windows.Forms.Label
        Me.lblMaxEvents = New System.Windows.Forms.Label
        Me.lblExportDate = New System.Windows.Forms.Label
        Me.lblEventDate = New System.Windows.Forms.Label
        Me.lblListMonths = New System.Windows.Forms.Label
        Me.chkEventGroup = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.chkEventGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'cmdEsc
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(178, 332)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 17
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        'cmdOk
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(64, 332)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 16
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        'Frame2
        Me.Frame2.BackColor = System.Drawing.SystemColors.Window
        Me.Frame2.Controls.Add(Me._chkEventGroup_4)
        Me.Frame2.Controls.Add(Me._chkEventGroup_3)
        Me.Frame2.Controls.Add(Me._chkEventGroup_2)
        Me.Frame2.Controls.Add(Me._chkEventGroup_1)
        Me.Frame2.Controls.Add(Me._chkEventGroup_0)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(12, 182)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(317, 139)
        Me.Frame2.TabIndex = 10
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '_chkEventGroup_4
        Me._chkEventGroup_4.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_4, CType(4, Short))
        Me._chkEventGroup_4.Location = New System.Drawing.Point(26, 102)
        Me._chkEventGroup_4.Name = "_chkEventGroup_4"
        Me._chkEventGroup_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_4.Size = New System.Drawing.Size(261, 18)
        Me._chkEventGroup_4.TabIndex = 15
        Me._chkEventGroup_4.Text = "chkEventGroup(4)"
        Me._chkEventGroup_4.UseVisualStyleBackColor = False
        '_chkEventGroup_3
        Me._chkEventGroup_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_3, CType(3, Short))
        Me._chkEventGroup_3.Location = New System.Drawing.Point(26, 82)
        Me._chkEventGroup_3.Name = "_chkEventGroup_3"
        Me._chkEventGroup_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_3.Size = New System.Drawing.Size(261, 18)
        Me._chkEventGroup_3.TabIndex = 14
        Me._chkEventGroup_3.Text = "chkEventGroup(3)"
        Me._chkEventGroup_3.UseVisualStyleBackColor = False
        '_chkEventGroup_2
        Me._chkEventGroup_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_2, CType(2, Short))
        Me._chkEventGroup_2.Location = New System.Drawing.Point(26, 62)
        Me._chkEventGroup_2.Name = "_chkEventGroup_2"
        Me._chkEventGroup_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_2.Size = New System.Drawing.Size(261, 18)
        Me._chkEventGroup_2.TabIndex = 13
        Me._chkEventGroup_2.Text = "chkEventGroup(2)"
        Me._chkEventGroup_2.UseVisualStyleBackColor = False
        '_chkEventGroup_1
        Me._chkEventGroup_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_1, CType(1, Short))
        Me._chkEventGroup_1.Location = New System.Drawing.Point(26, 42)
        Me._chkEventGroup_1.Name = "_chkEventGroup_1"
        Me._chkEventGroup_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_1.Size = New System.Drawing.Size(261, 18)
        Me._chkEventGroup_1.TabIndex = 12
        Me._chkEventGroup_1.Text = "chkEventGroup(1)"
        Me._chkEventGroup_1.UseVisualStyleBackColor = False
        '_chkEventGroup_0
        Me._chkEventGroup_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_0, CType(0, Short))
        Me._chkEventGroup_0.Location = New System.Drawing.Point(26, 22)
        Me._chkEventGroup_0.Name = "_chkEventGroup_0"
        Me._chkEventGroup_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_0.Size = New System.Drawing.Size(261, 18)
        Me._chkEventGroup_0.TabIndex = 11
        Me._chkEventGroup_0.Text = "chkEventGroup(0)"
        Me._chkEventGroup_0.UseVisualStyleBackColor = False
        'Frame1
        Me.Frame1.BackColor = System.Drawing.SystemColors.Window
        Me.Frame1.Controls.Add(Me.cbMaxEvents)
        Me.Frame1.Controls.Add(Me.txtAutoTime)
        Me.Frame1.Controls.Add(Me.chkAutoMode)
        Me.Frame1.Controls.Add(Me.cbMonths)
        Me.Frame1.Controls.Add(Me.lblX)
        Me.Frame1.Controls.Add(Me.lblMaxEvents)
        Me.Frame1.Controls.Add(Me.lblExportDate)
        Me.Frame1.Controls.Add(Me.lblEventDate)
        Me.Frame1.Controls.Add(Me.lblListMonths)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(12, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(317, 169)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        'cbMaxEvents
        Me.cbMaxEvents.BackColor = System.Drawing.SystemColors.Window
        Me.cbMaxEvents.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbMaxEvents.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMaxEvents.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbMaxEvents.Location = New System.Drawing.Point(236, 82)
        Me.cbMaxEvents.Name = "cbMaxEvents"
        Me.cbMaxEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMaxEvents.Size = New System.Drawing.Size(71, 21)
        Me.cbMaxEvents.TabIndex = 7
        'txtAutoTime
        Me.txtAutoTime.AcceptsReturn = True
        Me.txtAutoTime.BackColor = System.Drawing.SystemColors.Window
        Me.txtAutoTime.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAutoTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAutoTime.Location = New System.Drawing.Point(236, 130)
        Me.txtAutoTime.MaxLength = 5
        Me.txtAutoTime.Name = "txtAutoTime"
        Me.txtAutoTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAutoTime.Size = New System.Drawing.Size(39, 20)
        Me.txtAutoTime.TabIndex = 9
        'chkAutoMode
        Me.chkAutoMode.BackColor = System.Drawing.SystemColors.Control
        Me.chkAutoMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoMode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoMode.Location = New System.Drawing.Point(26, 114)
        Me.chkAutoMode.Name = "chkAutoMode"
        Me.chkAutoMode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoMode.Size = New System.Drawing.Size(201, 50)
        Me.chkAutoMode.TabIndex = 8
        Me.chkAutoMode.Text = "chkAutoMode"
        Me.chkAutoMode.UseVisualStyleBackColor = False
        'cbMonths
        Me.cbMonths.BackColor = System.Drawing.SystemColors.Window
        Me.cbMonths.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbMonths.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMonths.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbMonths.Location = New System.Drawing.Point(236, 37)
        Me.cbMonths.Name = "cbMonths"
        Me.cbMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMonths.Size = New System.Drawing.Size(49, 21)
        Me.cbMonths.TabIndex = 3
        'lblX
        Me.lblX.BackColor = System.Drawing.SystemColors.Control
        Me.lblX.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblX.Location = New System.Drawing.Point(288, 40)
        Me.lblX.Name = "lblX"
        Me.lblX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblX.Size = New System.Drawing.Size(19, 15)
        Me.lblX.TabIndex = 4
        Me.lblX.Text = "x"
        Me.lblX.UseMnemonic = False
        'lblMaxEvents
        Me.lblMaxEvents.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxEvents.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxEvents.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxEvents.Location = New System.Drawing.Point(26, 84)
        Me.lblMaxEvents.Name = "lblMaxEvents"
        Me.lblMaxEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxEvents.Size = New System.Drawing.Size(201, 29)
        Me.lblMaxEvents.TabIndex = 6
        Me.lblMaxEvents.Text = "lblMaxEvents"
        Me.lblMaxEvents.UseMnemonic = False
        'lblExportDate
        Me.lblExportDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblExportDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExportDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblExportDate.Location = New System.Drawing.Point(230, 62)
        Me.lblExportDate.Name = "lblExportDate"
        Me.lblExportDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExportDate.Size = New System.Drawing.Size(79, 15)
        Me.lblExportDate.TabIndex = 5
        Me.lblExportDate.Text = "lblExportDate"
        Me.lblExportDate.UseMnemonic = False
        'lblEventDate
        Me.lblEventDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblEventDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEventDate.ForeColor = System.Drawing.Color.Blue
        Me.lblEventDate.Location = New System.Drawing.Point(26, 20)
        Me.lblEventDate.Name = "lblEventDate"
        Me.lblEventDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEventDate.Size = New System.Drawing.Size(279, 15)
        Me.lblEventDate.TabIndex = 1
        Me.lblEventDate.Text = "lblEventDate"
        Me.lblEventDate.UseMnemonic = False
        'lblListMonths
        Me.lblListMonths.BackColor = System.Drawing.SystemColors.Control
        Me.lblListMonths.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblListMonths.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblListMonths.Location = New System.Drawing.Point(26, 40)
        Me.lblListMonths.Name = "lblListMonths"
        Me.lblListMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblListMonths.Size = New System.Drawing.Size(201, 43)
        Me.lblListMonths.TabIndex = 2
        Me.lblListMonths.Text = "lblListMonths"
        Me.lblListMonths.UseMnemonic = False
        'evtconfigF
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(341, 365)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "evtconfigF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "evtconfigF"
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.chkEventGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
