<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class komgehF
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
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(komgehF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.frame = New Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray(Me.components)
		Me._frame_1 = New System.Windows.Forms.GroupBox
		Me._cmdList_0 = New System.Windows.Forms.Button
		Me._optRefresh_2 = New System.Windows.Forms.RadioButton
		Me._optRefresh_1 = New System.Windows.Forms.RadioButton
		Me._optRefresh_0 = New System.Windows.Forms.RadioButton
		Me._frame_0 = New System.Windows.Forms.GroupBox
		Me._cmdList_1 = New System.Windows.Forms.Button
		Me._optSort_2 = New System.Windows.Forms.RadioButton
		Me._optSort_0 = New System.Windows.Forms.RadioButton
		Me._optSort_1 = New System.Windows.Forms.RadioButton
		Me.lbl = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me._lbl_2 = New System.Windows.Forms.Label
		Me._lbl_0 = New System.Windows.Forms.Label
		Me._lbl_4 = New System.Windows.Forms.Label
		Me._lbl_3 = New System.Windows.Forms.Label
		Me._lbl_1 = New System.Windows.Forms.Label
		Me.lst = New Microsoft.VisualBasic.Compatibility.VB6.ListViewArray(Me.components)
		Me._lst_0 = New galrarel.ctrl_lv
		Me._lst_1 = New galrarel.ctrl_lv
		Me.optRefresh = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
		Me.optSort = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
		Me.sc0 = New System.Windows.Forms.SplitContainer
		Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
		Me.cmdList = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
		CType(Me.frame, System.ComponentModel.ISupportInitialize).BeginInit()
		Me._frame_1.SuspendLayout()
		Me._frame_0.SuspendLayout()
		CType(Me.lbl, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lst, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optSort, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.sc0.Panel1.SuspendLayout()
		Me.sc0.Panel2.SuspendLayout()
		Me.sc0.SuspendLayout()
		CType(Me.cmdList, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Timer1
		'
		Me.Timer1.Interval = 1
		'
		'_frame_1
		'
		Me._frame_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._frame_1.BackColor = System.Drawing.SystemColors.Control
		Me._frame_1.Controls.Add(Me._cmdList_0)
		Me._frame_1.Controls.Add(Me._optRefresh_2)
		Me._frame_1.Controls.Add(Me._optRefresh_1)
		Me._frame_1.Controls.Add(Me._optRefresh_0)
		Me._frame_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frame.SetIndex(Me._frame_1, CType(1, Short))
		Me._frame_1.Location = New System.Drawing.Point(8, 402)
		Me._frame_1.Name = "_frame_1"
		Me._frame_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._frame_1.Size = New System.Drawing.Size(350, 81)
		Me._frame_1.TabIndex = 4
		Me._frame_1.TabStop = False
		Me._frame_1.Text = "frame(1)"
		'
		'_cmdList_0
		'
		Me._cmdList_0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._cmdList_0.BackColor = System.Drawing.SystemColors.Control
		Me._cmdList_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._cmdList_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._cmdList_0.Image = CType(resources.GetObject("_cmdList_0.Image"), System.Drawing.Image)
		Me._cmdList_0.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdList.SetIndex(Me._cmdList_0, CType(0, Short))
		Me._cmdList_0.Location = New System.Drawing.Point(304, 26)
		Me._cmdList_0.Name = "_cmdList_0"
		Me._cmdList_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._cmdList_0.Size = New System.Drawing.Size(39, 39)
		Me._cmdList_0.TabIndex = 3
		Me._cmdList_0.TabStop = False
		Me._cmdList_0.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me._cmdList_0.UseVisualStyleBackColor = True
		Me._cmdList_0.Visible = False
		'
		'_optRefresh_2
		'
		Me._optRefresh_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._optRefresh_2.BackColor = System.Drawing.SystemColors.Control
		Me._optRefresh_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._optRefresh_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optRefresh.SetIndex(Me._optRefresh_2, CType(2, Short))
		Me._optRefresh_2.Location = New System.Drawing.Point(30, 56)
		Me._optRefresh_2.Name = "_optRefresh_2"
		Me._optRefresh_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optRefresh_2.Size = New System.Drawing.Size(313, 17)
		Me._optRefresh_2.TabIndex = 2
		Me._optRefresh_2.TabStop = True
		Me._optRefresh_2.Text = "optRefresh(2)"
		Me._optRefresh_2.UseVisualStyleBackColor = True
		'
		'_optRefresh_1
		'
		Me._optRefresh_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._optRefresh_1.BackColor = System.Drawing.SystemColors.Control
		Me._optRefresh_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._optRefresh_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optRefresh.SetIndex(Me._optRefresh_1, CType(1, Short))
		Me._optRefresh_1.Location = New System.Drawing.Point(30, 37)
		Me._optRefresh_1.Name = "_optRefresh_1"
		Me._optRefresh_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optRefresh_1.Size = New System.Drawing.Size(313, 17)
		Me._optRefresh_1.TabIndex = 1
		Me._optRefresh_1.TabStop = True
		Me._optRefresh_1.Text = "optRefresh(1)"
		Me._optRefresh_1.UseVisualStyleBackColor = True
		'
		'_optRefresh_0
		'
		Me._optRefresh_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._optRefresh_0.BackColor = System.Drawing.SystemColors.Control
		Me._optRefresh_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._optRefresh_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optRefresh.SetIndex(Me._optRefresh_0, CType(0, Short))
		Me._optRefresh_0.Location = New System.Drawing.Point(30, 18)
		Me._optRefresh_0.Name = "_optRefresh_0"
		Me._optRefresh_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optRefresh_0.Size = New System.Drawing.Size(313, 17)
		Me._optRefresh_0.TabIndex = 0
		Me._optRefresh_0.TabStop = True
		Me._optRefresh_0.Text = "optRefresh(0)"
		Me._optRefresh_0.UseVisualStyleBackColor = True
		'
		'_frame_0
		'
		Me._frame_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._frame_0.BackColor = System.Drawing.SystemColors.Control
		Me._frame_0.Controls.Add(Me._cmdList_1)
		Me._frame_0.Controls.Add(Me._optSort_2)
		Me._frame_0.Controls.Add(Me._optSort_0)
		Me._frame_0.Controls.Add(Me._optSort_1)
		Me._frame_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frame.SetIndex(Me._frame_0, CType(0, Short))
		Me._frame_0.Location = New System.Drawing.Point(8, 402)
		Me._frame_0.Name = "_frame_0"
		Me._frame_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._frame_0.Size = New System.Drawing.Size(346, 82)
		Me._frame_0.TabIndex = 3
		Me._frame_0.TabStop = False
		Me._frame_0.Text = "frame(0)"
		'
		'_cmdList_1
		'
		Me._cmdList_1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._cmdList_1.BackColor = System.Drawing.SystemColors.Control
		Me._cmdList_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._cmdList_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me._cmdList_1.Image = CType(resources.GetObject("_cmdList_1.Image"), System.Drawing.Image)
		Me._cmdList_1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdList.SetIndex(Me._cmdList_1, CType(1, Short))
		Me._cmdList_1.Location = New System.Drawing.Point(298, 26)
		Me._cmdList_1.Name = "_cmdList_1"
		Me._cmdList_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._cmdList_1.Size = New System.Drawing.Size(39, 39)
		Me._cmdList_1.TabIndex = 3
		Me._cmdList_1.TabStop = False
		Me._cmdList_1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me._cmdList_1.UseVisualStyleBackColor = True
		Me._cmdList_1.Visible = False
		'
		'_optSort_2
		'
		Me._optSort_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._optSort_2.BackColor = System.Drawing.SystemColors.Control
		Me._optSort_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._optSort_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optSort.SetIndex(Me._optSort_2, CType(2, Short))
		Me._optSort_2.Location = New System.Drawing.Point(30, 56)
		Me._optSort_2.Name = "_optSort_2"
		Me._optSort_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optSort_2.Size = New System.Drawing.Size(308, 17)
		Me._optSort_2.TabIndex = 2
		Me._optSort_2.TabStop = True
		Me._optSort_2.Text = "optSort(2)"
		Me._optSort_2.UseVisualStyleBackColor = True
		'
		'_optSort_0
		'
		Me._optSort_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._optSort_0.BackColor = System.Drawing.SystemColors.Control
		Me._optSort_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._optSort_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optSort.SetIndex(Me._optSort_0, CType(0, Short))
		Me._optSort_0.Location = New System.Drawing.Point(30, 18)
		Me._optSort_0.Name = "_optSort_0"
		Me._optSort_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optSort_0.Size = New System.Drawing.Size(308, 17)
		Me._optSort_0.TabIndex = 0
		Me._optSort_0.TabStop = True
		Me._optSort_0.Text = "optSort(0)"
		Me._optSort_0.UseVisualStyleBackColor = True
		'
		'_optSort_1
		'
		Me._optSort_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._optSort_1.BackColor = System.Drawing.SystemColors.Control
		Me._optSort_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._optSort_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optSort.SetIndex(Me._optSort_1, CType(1, Short))
		Me._optSort_1.Location = New System.Drawing.Point(30, 37)
		Me._optSort_1.Name = "_optSort_1"
		Me._optSort_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._optSort_1.Size = New System.Drawing.Size(308, 17)
		Me._optSort_1.TabIndex = 1
		Me._optSort_1.TabStop = True
		Me._optSort_1.Text = "optSort(1)"
		Me._optSort_1.UseVisualStyleBackColor = True
		'
		'_lbl_2
		'
		Me._lbl_2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lbl_2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
		Me._lbl_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._lbl_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lbl_2.ForeColor = System.Drawing.Color.Blue
		Me.lbl.SetIndex(Me._lbl_2, CType(2, Short))
		Me._lbl_2.Location = New System.Drawing.Point(250, 26)
		Me._lbl_2.Name = "_lbl_2"
		Me._lbl_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lbl_2.Size = New System.Drawing.Size(106, 39)
		Me._lbl_2.TabIndex = 2
		Me._lbl_2.Text = "lbl(2)"
		Me._lbl_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'_lbl_0
		'
		Me._lbl_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lbl_0.BackColor = System.Drawing.SystemColors.Control
		Me._lbl_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lbl_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbl.SetIndex(Me._lbl_0, CType(0, Short))
		Me._lbl_0.Location = New System.Drawing.Point(10, 8)
		Me._lbl_0.Name = "_lbl_0"
		Me._lbl_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lbl_0.Size = New System.Drawing.Size(348, 15)
		Me._lbl_0.TabIndex = 0
		Me._lbl_0.Text = "lbl(0)"
		Me._lbl_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'_lbl_4
		'
		Me._lbl_4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lbl_4.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
		Me._lbl_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._lbl_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lbl_4.ForeColor = System.Drawing.Color.White
		Me.lbl.SetIndex(Me._lbl_4, CType(4, Short))
		Me._lbl_4.Location = New System.Drawing.Point(12, 26)
		Me._lbl_4.Name = "_lbl_4"
		Me._lbl_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lbl_4.Size = New System.Drawing.Size(236, 39)
		Me._lbl_4.TabIndex = 1
		Me._lbl_4.Text = "lbl(4)"
		Me._lbl_4.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'_lbl_3
		'
		Me._lbl_3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lbl_3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me._lbl_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._lbl_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lbl_3.ForeColor = System.Drawing.Color.White
		Me.lbl.SetIndex(Me._lbl_3, CType(3, Short))
		Me._lbl_3.Location = New System.Drawing.Point(8, 26)
		Me._lbl_3.Name = "_lbl_3"
		Me._lbl_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lbl_3.Size = New System.Drawing.Size(347, 39)
		Me._lbl_3.TabIndex = 1
		Me._lbl_3.Text = "lbl(3)"
		Me._lbl_3.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'_lbl_1
		'
		Me._lbl_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lbl_1.BackColor = System.Drawing.SystemColors.Control
		Me._lbl_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lbl_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbl.SetIndex(Me._lbl_1, CType(1, Short))
		Me._lbl_1.Location = New System.Drawing.Point(8, 8)
		Me._lbl_1.Name = "_lbl_1"
		Me._lbl_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lbl_1.Size = New System.Drawing.Size(348, 15)
		Me._lbl_1.TabIndex = 0
		Me._lbl_1.Text = "lbl(1)"
		Me._lbl_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'_lst_0
		'
		Me._lst_0.AllowDrag = False
		Me._lst_0.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		 Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lst_0.AutoFocus = False
		Me._lst_0.BackColor = System.Drawing.Color.Ivory
		Me._lst_0.BackColorDefault = System.Drawing.Color.Ivory
		Me._lst_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lst_0.DisableBackColorAutoSet = False
		Me._lst_0.DisplayFind = True
		Me._lst_0.EditBackColor = System.Drawing.SystemColors.Window
		Me._lst_0.ForeColor = System.Drawing.SystemColors.WindowText
		Me._lst_0.FullRowSelect = True
		Me._lst_0.HideSelection = False
		Me._lst_0.Icons = Nothing
		Me.lst.SetIndex(Me._lst_0, CType(0, Short))
		Me._lst_0.lKey = Nothing
		Me._lst_0.Location = New System.Drawing.Point(10, 68)
		Me._lst_0.Name = "_lst_0"
		Me._lst_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lst_0.Size = New System.Drawing.Size(348, 329)
		Me._lst_0.SmallIcons = Nothing
		Me._lst_0.SortKey = -1
		Me._lst_0.TabIndex = 3
		Me._lst_0.ToolTipText = ""
		Me._lst_0.UseCompatibleStateImageBehavior = False
		Me._lst_0.View = System.Windows.Forms.View.Details
		'
		'_lst_1
		'
		Me._lst_1.AllowDrag = False
		Me._lst_1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		 Or System.Windows.Forms.AnchorStyles.Left) _
		 Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lst_1.AutoFocus = False
		Me._lst_1.BackColor = System.Drawing.Color.Ivory
		Me._lst_1.BackColorDefault = System.Drawing.Color.Ivory
		Me._lst_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lst_1.DisableBackColorAutoSet = False
		Me._lst_1.DisplayFind = True
		Me._lst_1.EditBackColor = System.Drawing.SystemColors.Window
		Me._lst_1.ForeColor = System.Drawing.SystemColors.WindowText
		Me._lst_1.FullRowSelect = True
		Me._lst_1.HideSelection = False
		Me._lst_1.Icons = Nothing
		Me.lst.SetIndex(Me._lst_1, CType(1, Short))
		Me._lst_1.lKey = Nothing
		Me._lst_1.Location = New System.Drawing.Point(8, 68)
		Me._lst_1.Name = "_lst_1"
		Me._lst_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lst_1.Size = New System.Drawing.Size(347, 329)
		Me._lst_1.SmallIcons = Nothing
		Me._lst_1.SortKey = -1
		Me._lst_1.TabIndex = 2
		Me._lst_1.ToolTipText = ""
		Me._lst_1.UseCompatibleStateImageBehavior = False
		Me._lst_1.View = System.Windows.Forms.View.Details
		'
		'sc0
		'
		Me.sc0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.sc0.Dock = System.Windows.Forms.DockStyle.Fill
		Me.sc0.Location = New System.Drawing.Point(0, 0)
		Me.sc0.Name = "sc0"
		'
		'sc0.Panel1
		'
		Me.sc0.Panel1.Controls.Add(Me._lbl_2)
		Me.sc0.Panel1.Controls.Add(Me._lst_0)
		Me.sc0.Panel1.Controls.Add(Me._lbl_0)
		Me.sc0.Panel1.Controls.Add(Me._frame_1)
		Me.sc0.Panel1.Controls.Add(Me._lbl_4)
		Me.sc0.Panel1MinSize = 50
		'
		'sc0.Panel2
		'
		Me.sc0.Panel2.Controls.Add(Me._lst_1)
		Me.sc0.Panel2.Controls.Add(Me._lbl_3)
		Me.sc0.Panel2.Controls.Add(Me._lbl_1)
		Me.sc0.Panel2.Controls.Add(Me._frame_0)
		Me.sc0.Panel2MinSize = 50
		Me.sc0.Size = New System.Drawing.Size(738, 489)
		Me.sc0.SplitterDistance = 370
		Me.sc0.SplitterWidth = 2
		Me.sc0.TabIndex = 0
		Me.sc0.TabStop = False
		'
		'komgehF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(738, 489)
		Me.Controls.Add(Me.sc0)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Name = "komgehF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "komgehF"
		CType(Me.frame, System.ComponentModel.ISupportInitialize).EndInit()
		Me._frame_1.ResumeLayout(False)
		Me._frame_0.ResumeLayout(False)
		CType(Me.lbl, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lst, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optRefresh, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optSort, System.ComponentModel.ISupportInitialize).EndInit()
		Me.sc0.Panel1.ResumeLayout(False)
		Me.sc0.Panel2.ResumeLayout(False)
		Me.sc0.ResumeLayout(False)
		CType(Me.cmdList, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents frame As Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray
	Public WithEvents lbl As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lst As Microsoft.VisualBasic.Compatibility.VB6.ListViewArray
	Public WithEvents optRefresh As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
	Public WithEvents optSort As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
	Public WithEvents cmdList As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	Friend WithEvents sc0 As System.Windows.Forms.SplitContainer
	Public WithEvents _frame_1 As System.Windows.Forms.GroupBox
	Public WithEvents _optRefresh_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optRefresh_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optRefresh_2 As System.Windows.Forms.RadioButton
	Public WithEvents _frame_0 As System.Windows.Forms.GroupBox
	Public WithEvents _optSort_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optSort_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optSort_2 As System.Windows.Forms.RadioButton
	Public WithEvents _lst_0 As galrarel.ctrl_lv
	Public WithEvents _lst_1 As galrarel.ctrl_lv
	Public WithEvents _lbl_0 As System.Windows.Forms.Label
	Public WithEvents _lbl_1 As System.Windows.Forms.Label
	Public WithEvents _lbl_2 As System.Windows.Forms.Label
	Public WithEvents _lbl_3 As System.Windows.Forms.Label
	Public WithEvents _lbl_4 As System.Windows.Forms.Label
	Friend WithEvents Timer2 As System.Windows.Forms.Timer
	Public WithEvents _cmdList_0 As System.Windows.Forms.Button
	Public WithEvents _cmdList_1 As System.Windows.Forms.Button
#End Region 
End Class
