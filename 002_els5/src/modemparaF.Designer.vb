<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class modemparaF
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(modemparaF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me._chkDay_6 = New System.Windows.Forms.CheckBox
        Me._chkDay_5 = New System.Windows.Forms.CheckBox
        Me._chkDay_4 = New System.Windows.Forms.CheckBox
        Me._chkDay_3 = New System.Windows.Forms.CheckBox
        Me._chkDay_2 = New System.Windows.Forms.CheckBox
        Me._chkDay_1 = New System.Windows.Forms.CheckBox
        Me._chkDay_0 = New System.Windows.Forms.CheckBox
        Me._chkTime_23 = New System.Windows.Forms.CheckBox
        Me._chkTime_22 = New System.Windows.Forms.CheckBox
        Me._chkTime_21 = New System.Windows.Forms.CheckBox
        Me._chkTime_20 = New System.Windows.Forms.CheckBox
        Me._chkTime_19 = New System.Windows.Forms.CheckBox
        Me._chkTime_18 = New System.Windows.Forms.CheckBox
        Me._chkTime_17 = New System.Windows.Forms.CheckBox
        Me._chkTime_16 = New System.Windows.Forms.CheckBox
        Me._chkTime_15 = New System.Windows.Forms.CheckBox
        Me._chkTime_14 = New System.Windows.Forms.CheckBox
        Me._chkTime_13 = New System.Windows.Forms.CheckBox
        Me._chkTime_12 = New System.Windows.Forms.CheckBox
        Me._chkTime_11 = New System.Windows.Forms.CheckBox
        Me._chkTime_10 = New System.Windows.Forms.CheckBox
        Me._chkTime_9 = New System.Windows.Forms.CheckBox
        Me._chkTime_8 = New System.Windows.Forms.CheckBox
        Me._chkTime_7 = New System.Windows.Forms.CheckBox
        Me._chkTime_6 = New System.Windows.Forms.CheckBox
        Me._chkTime_5 = New System.Windows.Forms.CheckBox
        Me._chkTime_4 = New System.Windows.Forms.CheckBox
        Me._chkTime_3 = New System.Windows.Forms.CheckBox
        Me._chkTime_2 = New System.Windows.Forms.CheckBox
        Me._chkTime_1 = New System.Windows.Forms.CheckBox
        Me._chkTime_0 = New System.Windows.Forms.CheckBox
        Me.Line1 = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me._txtPara_1 = New cyvilor.ctrl_txt
        Me._txtPara_0 = New cyvilor.ctrl_txt
        Me._lblPara_1 = New System.Windows.Forms.Label
        Me._lblPara_0 = New System.Windows.Forms.Label
        Me.pic = New System.Windows.Forms.PictureBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.chkDay = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.chkTime = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.lblPara = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.txtPara = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPara, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPara, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me._chkDay_6)
        Me.Frame2.Controls.Add(Me._chkDay_5)
        Me.Frame2.Controls.Add(Me._chkDay_4)
        Me.Frame2.Controls.Add(Me._chkDay_3)
        Me.Frame2.Controls.Add(Me._chkDay_2)
        Me.Frame2.Controls.Add(Me._chkDay_1)
        Me.Frame2.Controls.Add(Me._chkDay_0)
        Me.Frame2.Controls.Add(Me._chkTime_23)
        Me.Frame2.Controls.Add(Me._chkTime_22)
        Me.Frame2.Controls.Add(Me._chkTime_21)
        Me.Frame2.Controls.Add(Me._chkTime_20)
        Me.Frame2.Controls.Add(Me._chkTime_19)
        Me.Frame2.Controls.Add(Me._chkTime_18)
        Me.Frame2.Controls.Add(Me._chkTime_17)
        Me.Frame2.Controls.Add(Me._chkTime_16)
        Me.Frame2.Controls.Add(Me._chkTime_15)
        Me.Frame2.Controls.Add(Me._chkTime_14)
        Me.Frame2.Controls.Add(Me._chkTime_13)
        Me.Frame2.Controls.Add(Me._chkTime_12)
        Me.Frame2.Controls.Add(Me._chkTime_11)
        Me.Frame2.Controls.Add(Me._chkTime_10)
        Me.Frame2.Controls.Add(Me._chkTime_9)
        Me.Frame2.Controls.Add(Me._chkTime_8)
        Me.Frame2.Controls.Add(Me._chkTime_7)
        Me.Frame2.Controls.Add(Me._chkTime_6)
        Me.Frame2.Controls.Add(Me._chkTime_5)
        Me.Frame2.Controls.Add(Me._chkTime_4)
        Me.Frame2.Controls.Add(Me._chkTime_3)
        Me.Frame2.Controls.Add(Me._chkTime_2)
        Me.Frame2.Controls.Add(Me._chkTime_1)
        Me.Frame2.Controls.Add(Me._chkTime_0)
        Me.Frame2.Controls.Add(Me.Line1)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 120)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(503, 171)
        Me.Frame2.TabIndex = 1
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '
        '_chkDay_6
        '
        Me._chkDay_6.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_6, CType(6, Short))
        Me._chkDay_6.Location = New System.Drawing.Point(22, 142)
        Me._chkDay_6.Name = "_chkDay_6"
        Me._chkDay_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_6.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_6.TabIndex = 6
        Me._chkDay_6.Text = "chkDay"
        Me._chkDay_6.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_6.UseVisualStyleBackColor = False
        '
        '_chkDay_5
        '
        Me._chkDay_5.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_5, CType(5, Short))
        Me._chkDay_5.Location = New System.Drawing.Point(22, 122)
        Me._chkDay_5.Name = "_chkDay_5"
        Me._chkDay_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_5.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_5.TabIndex = 5
        Me._chkDay_5.Text = "chkDay"
        Me._chkDay_5.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_5.UseVisualStyleBackColor = False
        '
        '_chkDay_4
        '
        Me._chkDay_4.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_4, CType(4, Short))
        Me._chkDay_4.Location = New System.Drawing.Point(22, 102)
        Me._chkDay_4.Name = "_chkDay_4"
        Me._chkDay_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_4.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_4.TabIndex = 4
        Me._chkDay_4.Text = "chkDay"
        Me._chkDay_4.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_4.UseVisualStyleBackColor = False
        '
        '_chkDay_3
        '
        Me._chkDay_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_3, CType(3, Short))
        Me._chkDay_3.Location = New System.Drawing.Point(22, 82)
        Me._chkDay_3.Name = "_chkDay_3"
        Me._chkDay_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_3.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_3.TabIndex = 3
        Me._chkDay_3.Text = "chkDay"
        Me._chkDay_3.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_3.UseVisualStyleBackColor = False
        '
        '_chkDay_2
        '
        Me._chkDay_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_2, CType(2, Short))
        Me._chkDay_2.Location = New System.Drawing.Point(22, 62)
        Me._chkDay_2.Name = "_chkDay_2"
        Me._chkDay_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_2.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_2.TabIndex = 2
        Me._chkDay_2.Text = "chkDay"
        Me._chkDay_2.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_2.UseVisualStyleBackColor = False
        '
        '_chkDay_1
        '
        Me._chkDay_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_1, CType(1, Short))
        Me._chkDay_1.Location = New System.Drawing.Point(22, 42)
        Me._chkDay_1.Name = "_chkDay_1"
        Me._chkDay_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_1.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_1.TabIndex = 1
        Me._chkDay_1.Text = "chkDay"
        Me._chkDay_1.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_1.UseVisualStyleBackColor = False
        '
        '_chkDay_0
        '
        Me._chkDay_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkDay_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkDay_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDay.SetIndex(Me._chkDay_0, CType(0, Short))
        Me._chkDay_0.Location = New System.Drawing.Point(22, 22)
        Me._chkDay_0.Name = "_chkDay_0"
        Me._chkDay_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkDay_0.Size = New System.Drawing.Size(93, 17)
        Me._chkDay_0.TabIndex = 0
        Me._chkDay_0.Text = "chkDay"
        Me._chkDay_0.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkDay_0.UseVisualStyleBackColor = False
        '
        '_chkTime_23
        '
        Me._chkTime_23.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_23.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_23, CType(23, Short))
        Me._chkTime_23.Location = New System.Drawing.Point(414, 136)
        Me._chkTime_23.Name = "_chkTime_23"
        Me._chkTime_23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_23.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_23.TabIndex = 31
        Me._chkTime_23.Text = "chkTime"
        Me._chkTime_23.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_23.UseVisualStyleBackColor = False
        '
        '_chkTime_22
        '
        Me._chkTime_22.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_22.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_22, CType(22, Short))
        Me._chkTime_22.Location = New System.Drawing.Point(414, 114)
        Me._chkTime_22.Name = "_chkTime_22"
        Me._chkTime_22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_22.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_22.TabIndex = 30
        Me._chkTime_22.Text = "chkTime"
        Me._chkTime_22.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_22.UseVisualStyleBackColor = False
        '
        '_chkTime_21
        '
        Me._chkTime_21.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_21.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_21, CType(21, Short))
        Me._chkTime_21.Location = New System.Drawing.Point(414, 92)
        Me._chkTime_21.Name = "_chkTime_21"
        Me._chkTime_21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_21.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_21.TabIndex = 29
        Me._chkTime_21.Text = "chkTime"
        Me._chkTime_21.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_21.UseVisualStyleBackColor = False
        '
        '_chkTime_20
        '
        Me._chkTime_20.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_20.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_20, CType(20, Short))
        Me._chkTime_20.Location = New System.Drawing.Point(414, 70)
        Me._chkTime_20.Name = "_chkTime_20"
        Me._chkTime_20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_20.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_20.TabIndex = 28
        Me._chkTime_20.Text = "chkTime"
        Me._chkTime_20.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_20.UseVisualStyleBackColor = False
        '
        '_chkTime_19
        '
        Me._chkTime_19.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_19.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_19, CType(19, Short))
        Me._chkTime_19.Location = New System.Drawing.Point(414, 48)
        Me._chkTime_19.Name = "_chkTime_19"
        Me._chkTime_19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_19.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_19.TabIndex = 27
        Me._chkTime_19.Text = "chkTime"
        Me._chkTime_19.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_19.UseVisualStyleBackColor = False
        '
        '_chkTime_18
        '
        Me._chkTime_18.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_18.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_18, CType(18, Short))
        Me._chkTime_18.Location = New System.Drawing.Point(414, 26)
        Me._chkTime_18.Name = "_chkTime_18"
        Me._chkTime_18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_18.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_18.TabIndex = 26
        Me._chkTime_18.Text = "chkTime"
        Me._chkTime_18.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_18.UseVisualStyleBackColor = False
        '
        '_chkTime_17
        '
        Me._chkTime_17.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_17.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_17, CType(17, Short))
        Me._chkTime_17.Location = New System.Drawing.Point(322, 136)
        Me._chkTime_17.Name = "_chkTime_17"
        Me._chkTime_17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_17.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_17.TabIndex = 25
        Me._chkTime_17.Text = "chkTime"
        Me._chkTime_17.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_17.UseVisualStyleBackColor = False
        '
        '_chkTime_16
        '
        Me._chkTime_16.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_16.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_16, CType(16, Short))
        Me._chkTime_16.Location = New System.Drawing.Point(322, 114)
        Me._chkTime_16.Name = "_chkTime_16"
        Me._chkTime_16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_16.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_16.TabIndex = 24
        Me._chkTime_16.Text = "chkTime"
        Me._chkTime_16.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_16.UseVisualStyleBackColor = False
        '
        '_chkTime_15
        '
        Me._chkTime_15.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_15.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_15, CType(15, Short))
        Me._chkTime_15.Location = New System.Drawing.Point(322, 92)
        Me._chkTime_15.Name = "_chkTime_15"
        Me._chkTime_15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_15.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_15.TabIndex = 23
        Me._chkTime_15.Text = "chkTime"
        Me._chkTime_15.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_15.UseVisualStyleBackColor = False
        '
        '_chkTime_14
        '
        Me._chkTime_14.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_14.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_14, CType(14, Short))
        Me._chkTime_14.Location = New System.Drawing.Point(322, 70)
        Me._chkTime_14.Name = "_chkTime_14"
        Me._chkTime_14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_14.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_14.TabIndex = 22
        Me._chkTime_14.Text = "chkTime"
        Me._chkTime_14.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_14.UseVisualStyleBackColor = False
        '
        '_chkTime_13
        '
        Me._chkTime_13.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_13.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_13, CType(13, Short))
        Me._chkTime_13.Location = New System.Drawing.Point(322, 48)
        Me._chkTime_13.Name = "_chkTime_13"
        Me._chkTime_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_13.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_13.TabIndex = 21
        Me._chkTime_13.Text = "chkTime"
        Me._chkTime_13.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_13.UseVisualStyleBackColor = False
        '
        '_chkTime_12
        '
        Me._chkTime_12.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_12, CType(12, Short))
        Me._chkTime_12.Location = New System.Drawing.Point(322, 26)
        Me._chkTime_12.Name = "_chkTime_12"
        Me._chkTime_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_12.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_12.TabIndex = 20
        Me._chkTime_12.Text = "chkTime"
        Me._chkTime_12.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_12.UseVisualStyleBackColor = False
        '
        '_chkTime_11
        '
        Me._chkTime_11.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_11, CType(11, Short))
        Me._chkTime_11.Location = New System.Drawing.Point(230, 136)
        Me._chkTime_11.Name = "_chkTime_11"
        Me._chkTime_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_11.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_11.TabIndex = 19
        Me._chkTime_11.Text = "chkTime"
        Me._chkTime_11.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_11.UseVisualStyleBackColor = False
        '
        '_chkTime_10
        '
        Me._chkTime_10.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_10, CType(10, Short))
        Me._chkTime_10.Location = New System.Drawing.Point(230, 114)
        Me._chkTime_10.Name = "_chkTime_10"
        Me._chkTime_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_10.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_10.TabIndex = 18
        Me._chkTime_10.Text = "chkTime"
        Me._chkTime_10.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_10.UseVisualStyleBackColor = False
        '
        '_chkTime_9
        '
        Me._chkTime_9.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_9, CType(9, Short))
        Me._chkTime_9.Location = New System.Drawing.Point(230, 92)
        Me._chkTime_9.Name = "_chkTime_9"
        Me._chkTime_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_9.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_9.TabIndex = 17
        Me._chkTime_9.Text = "chkTime"
        Me._chkTime_9.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_9.UseVisualStyleBackColor = False
        '
        '_chkTime_8
        '
        Me._chkTime_8.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_8, CType(8, Short))
        Me._chkTime_8.Location = New System.Drawing.Point(230, 70)
        Me._chkTime_8.Name = "_chkTime_8"
        Me._chkTime_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_8.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_8.TabIndex = 16
        Me._chkTime_8.Text = "chkTime"
        Me._chkTime_8.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_8.UseVisualStyleBackColor = False
        '
        '_chkTime_7
        '
        Me._chkTime_7.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_7, CType(7, Short))
        Me._chkTime_7.Location = New System.Drawing.Point(230, 48)
        Me._chkTime_7.Name = "_chkTime_7"
        Me._chkTime_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_7.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_7.TabIndex = 15
        Me._chkTime_7.Text = "chkTime"
        Me._chkTime_7.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_7.UseVisualStyleBackColor = False
        '
        '_chkTime_6
        '
        Me._chkTime_6.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_6, CType(6, Short))
        Me._chkTime_6.Location = New System.Drawing.Point(230, 26)
        Me._chkTime_6.Name = "_chkTime_6"
        Me._chkTime_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_6.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_6.TabIndex = 14
        Me._chkTime_6.Text = "chkTime"
        Me._chkTime_6.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_6.UseVisualStyleBackColor = False
        '
        '_chkTime_5
        '
        Me._chkTime_5.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_5, CType(5, Short))
        Me._chkTime_5.Location = New System.Drawing.Point(138, 136)
        Me._chkTime_5.Name = "_chkTime_5"
        Me._chkTime_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_5.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_5.TabIndex = 13
        Me._chkTime_5.Text = "chkTime"
        Me._chkTime_5.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_5.UseVisualStyleBackColor = False
        '
        '_chkTime_4
        '
        Me._chkTime_4.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_4, CType(4, Short))
        Me._chkTime_4.Location = New System.Drawing.Point(138, 114)
        Me._chkTime_4.Name = "_chkTime_4"
        Me._chkTime_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_4.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_4.TabIndex = 12
        Me._chkTime_4.Text = "chkTime"
        Me._chkTime_4.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_4.UseVisualStyleBackColor = False
        '
        '_chkTime_3
        '
        Me._chkTime_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_3, CType(3, Short))
        Me._chkTime_3.Location = New System.Drawing.Point(138, 92)
        Me._chkTime_3.Name = "_chkTime_3"
        Me._chkTime_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_3.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_3.TabIndex = 11
        Me._chkTime_3.Text = "chkTime"
        Me._chkTime_3.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_3.UseVisualStyleBackColor = False
        '
        '_chkTime_2
        '
        Me._chkTime_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_2, CType(2, Short))
        Me._chkTime_2.Location = New System.Drawing.Point(138, 70)
        Me._chkTime_2.Name = "_chkTime_2"
        Me._chkTime_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_2.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_2.TabIndex = 10
        Me._chkTime_2.Text = "chkTime"
        Me._chkTime_2.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_2.UseVisualStyleBackColor = False
        '
        '_chkTime_1
        '
        Me._chkTime_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_1, CType(1, Short))
        Me._chkTime_1.Location = New System.Drawing.Point(138, 48)
        Me._chkTime_1.Name = "_chkTime_1"
        Me._chkTime_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_1.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_1.TabIndex = 9
        Me._chkTime_1.Text = "chkTime"
        Me._chkTime_1.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_1.UseVisualStyleBackColor = False
        '
        '_chkTime_0
        '
        Me._chkTime_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkTime_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTime_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTime.SetIndex(Me._chkTime_0, CType(0, Short))
        Me._chkTime_0.Location = New System.Drawing.Point(138, 26)
        Me._chkTime_0.Name = "_chkTime_0"
        Me._chkTime_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTime_0.Size = New System.Drawing.Size(86, 17)
        Me._chkTime_0.TabIndex = 8
        Me._chkTime_0.Text = "chkTime"
        Me._chkTime_0.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTime_0.UseVisualStyleBackColor = False
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(118, 16)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(1, 146)
        Me.Line1.TabIndex = 7
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me._txtPara_1)
        Me.Frame1.Controls.Add(Me._txtPara_0)
        Me.Frame1.Controls.Add(Me._lblPara_1)
        Me.Frame1.Controls.Add(Me._lblPara_0)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(60, 10)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(451, 101)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        '_txtPara_1
        '
        Me._txtPara_1.AutoFocus = False
        Me._txtPara_1.BackColor = System.Drawing.Color.Ivory
        Me._txtPara_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtPara_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtPara_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtPara_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtPara_1.HexLength = 0
        Me.txtPara.SetIndex(Me._txtPara_1, CType(1, Short))
        Me._txtPara_1.KeyCheck = CType(0, cyvilor.ctrl_txt.KeyCheckEnum)
        Me._txtPara_1.Location = New System.Drawing.Point(170, 52)
        Me._txtPara_1.MaxLength = 60
        Me._txtPara_1.MaxValue = 0
        Me._txtPara_1.MinValue = 0
        Me._txtPara_1.Name = "_txtPara_1"
        Me._txtPara_1.SelLength = 0
        Me._txtPara_1.SelStart = 0
        Me._txtPara_1.Size = New System.Drawing.Size(248, 20)
        Me._txtPara_1.TabIndex = 3
        Me._txtPara_1.ToolTipText = ""
        Me._txtPara_1.TrimText = False
        '
        '_txtPara_0
        '
        Me._txtPara_0.AutoFocus = False
        Me._txtPara_0.BackColor = System.Drawing.Color.Ivory
        Me._txtPara_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtPara_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtPara_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtPara_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtPara_0.HexLength = 0
        Me.txtPara.SetIndex(Me._txtPara_0, CType(0, Short))
        Me._txtPara_0.KeyCheck = CType(0, cyvilor.ctrl_txt.KeyCheckEnum)
        Me._txtPara_0.Location = New System.Drawing.Point(170, 30)
        Me._txtPara_0.MaxLength = 60
        Me._txtPara_0.MaxValue = 0
        Me._txtPara_0.MinValue = 0
        Me._txtPara_0.Name = "_txtPara_0"
        Me._txtPara_0.SelLength = 0
        Me._txtPara_0.SelStart = 0
        Me._txtPara_0.Size = New System.Drawing.Size(248, 20)
        Me._txtPara_0.TabIndex = 1
        Me._txtPara_0.ToolTipText = ""
        Me._txtPara_0.TrimText = False
        '
        '_lblPara_1
        '
        Me._lblPara_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblPara_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblPara_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPara.SetIndex(Me._lblPara_1, CType(1, Short))
        Me._lblPara_1.Location = New System.Drawing.Point(12, 55)
        Me._lblPara_1.Name = "_lblPara_1"
        Me._lblPara_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblPara_1.Size = New System.Drawing.Size(153, 17)
        Me._lblPara_1.TabIndex = 2
        Me._lblPara_1.Text = "lblPara(1)"
        Me._lblPara_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblPara_1.UseMnemonic = False
        '
        '_lblPara_0
        '
        Me._lblPara_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblPara_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblPara_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPara.SetIndex(Me._lblPara_0, CType(0, Short))
        Me._lblPara_0.Location = New System.Drawing.Point(12, 33)
        Me._lblPara_0.Name = "_lblPara_0"
        Me._lblPara_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblPara_0.Size = New System.Drawing.Size(153, 17)
        Me._lblPara_0.TabIndex = 0
        Me._lblPara_0.Text = "lblPara(0)"
        Me._lblPara_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblPara_0.UseMnemonic = False
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Image = CType(resources.GetObject("pic.Image"), System.Drawing.Image)
        Me.pic.Location = New System.Drawing.Point(16, 14)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(37, 45)
        Me.pic.TabIndex = 35
        Me.pic.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(162, 302)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(268, 302)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'modemparaF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(521, 340)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.pic)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "modemparaF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "modemparaF"
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPara, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPara, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
	Public WithEvents _chkDay_6 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDay_5 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDay_4 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDay_3 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDay_2 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDay_1 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDay_0 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_23 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_22 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_21 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_20 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_19 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_18 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_17 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_16 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_15 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_14 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_13 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_12 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_11 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_10 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_9 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_8 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_7 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_6 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_5 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_4 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_3 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_2 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_1 As System.Windows.Forms.CheckBox
	Public WithEvents _chkTime_0 As System.Windows.Forms.CheckBox
	Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents _txtPara_1 As cyvilor.ctrl_txt
	Public WithEvents _txtPara_0 As cyvilor.ctrl_txt
	Public WithEvents _lblPara_1 As System.Windows.Forms.Label
	Public WithEvents _lblPara_0 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents chkDay As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents chkTime As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents lblPara As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txtPara As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
#End Region
End Class
