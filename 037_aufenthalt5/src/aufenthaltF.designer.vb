<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class aufenthaltF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents _optRefresh_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optRefresh_0 As System.Windows.Forms.RadioButton
    Public WithEvents _frame_1 As System.Windows.Forms.GroupBox
    Public WithEvents _optSort_0 As System.Windows.Forms.RadioButton
    Public WithEvents _optSort_1 As System.Windows.Forms.RadioButton
    Public WithEvents _frame_0 As System.Windows.Forms.GroupBox
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents _lst_1 As System.Windows.Forms.ListBox
    Public WithEvents _lst_0 As System.Windows.Forms.ListBox
    Public WithEvents _lbl_10 As System.Windows.Forms.Label
    Public WithEvents _lbl_9 As System.Windows.Forms.Label
    Public WithEvents _lbl_8 As System.Windows.Forms.Label
    Public WithEvents _lbl_7 As System.Windows.Forms.Label
    Public WithEvents _lbl_6 As System.Windows.Forms.Label
    Public WithEvents _lbl_5 As System.Windows.Forms.Label
    Public WithEvents _lbl_3 As System.Windows.Forms.Label
    Public WithEvents _lbl_2 As System.Windows.Forms.Label
    Public WithEvents _lbl_1 As System.Windows.Forms.Label
    Public WithEvents _lbl_0 As System.Windows.Forms.Label
    Public WithEvents _lbl_4 As System.Windows.Forms.Label
	Public WithEvents frame As Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray
	Public WithEvents lbl As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lst As Microsoft.VisualBasic.Compatibility.VB6.ListBoxArray
    Public WithEvents optRefresh As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    Public WithEvents optSort As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'Diese Prozedur ist für den Windows Form-Designer erforderlich.
    'Die Bearbeitung ist mit dem Windows Form-Designer möglich.  
    'Die Bearbeitung mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(aufenthaltF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._frame_1 = New System.Windows.Forms.GroupBox()
        Me._optRefresh_1 = New System.Windows.Forms.RadioButton()
        Me._optRefresh_0 = New System.Windows.Forms.RadioButton()
        Me._frame_0 = New System.Windows.Forms.GroupBox()
        Me._optSort_0 = New System.Windows.Forms.RadioButton()
        Me._optSort_1 = New System.Windows.Forms.RadioButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me._lst_1 = New System.Windows.Forms.ListBox()
        Me._lst_0 = New System.Windows.Forms.ListBox()
        Me._lbl_10 = New System.Windows.Forms.Label()
        Me._lbl_9 = New System.Windows.Forms.Label()
        Me._lbl_8 = New System.Windows.Forms.Label()
        Me._lbl_7 = New System.Windows.Forms.Label()
        Me._lbl_6 = New System.Windows.Forms.Label()
        Me._lbl_5 = New System.Windows.Forms.Label()
        Me._lbl_3 = New System.Windows.Forms.Label()
        Me._lbl_2 = New System.Windows.Forms.Label()
        Me._lbl_1 = New System.Windows.Forms.Label()
        Me._lbl_0 = New System.Windows.Forms.Label()
        Me._lbl_4 = New System.Windows.Forms.Label()
        Me.frame = New Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray(Me.components)
        Me.lbl = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lst = New Microsoft.VisualBasic.Compatibility.VB6.ListBoxArray(Me.components)
        Me.optRefresh = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.optSort = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me._frame_1.SuspendLayout()
        Me._frame_0.SuspendLayout()
        CType(Me.frame, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lst, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_frame_1
        '
        Me._frame_1.BackColor = System.Drawing.SystemColors.Control
        Me._frame_1.Controls.Add(Me._optRefresh_1)
        Me._frame_1.Controls.Add(Me._optRefresh_0)
        Me._frame_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frame.SetIndex(Me._frame_1, CType(1, Short))
        Me._frame_1.Location = New System.Drawing.Point(6, 326)
        Me._frame_1.Name = "_frame_1"
        Me._frame_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frame_1.Size = New System.Drawing.Size(303, 63)
        Me._frame_1.TabIndex = 11
        Me._frame_1.TabStop = False
        Me._frame_1.Text = "frame(1)"
        '
        '_optRefresh_1
        '
        Me._optRefresh_1.BackColor = System.Drawing.SystemColors.Control
        Me._optRefresh_1.Checked = True
        Me._optRefresh_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optRefresh_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optRefresh.SetIndex(Me._optRefresh_1, CType(1, Short))
        Me._optRefresh_1.Location = New System.Drawing.Point(30, 36)
        Me._optRefresh_1.Name = "_optRefresh_1"
        Me._optRefresh_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optRefresh_1.Size = New System.Drawing.Size(199, 15)
        Me._optRefresh_1.TabIndex = 3
        Me._optRefresh_1.TabStop = True
        Me._optRefresh_1.Text = "optRefresh(1)"
        Me._optRefresh_1.UseVisualStyleBackColor = False
        '
        '_optRefresh_0
        '
        Me._optRefresh_0.BackColor = System.Drawing.SystemColors.Control
        Me._optRefresh_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optRefresh_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optRefresh.SetIndex(Me._optRefresh_0, CType(0, Short))
        Me._optRefresh_0.Location = New System.Drawing.Point(30, 18)
        Me._optRefresh_0.Name = "_optRefresh_0"
        Me._optRefresh_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optRefresh_0.Size = New System.Drawing.Size(199, 15)
        Me._optRefresh_0.TabIndex = 2
        Me._optRefresh_0.TabStop = True
        Me._optRefresh_0.Text = "optRefresh(0)"
        Me._optRefresh_0.UseVisualStyleBackColor = False
        '
        '_frame_0
        '
        Me._frame_0.BackColor = System.Drawing.SystemColors.Control
        Me._frame_0.Controls.Add(Me._optSort_0)
        Me._frame_0.Controls.Add(Me._optSort_1)
        Me._frame_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frame.SetIndex(Me._frame_0, CType(0, Short))
        Me._frame_0.Location = New System.Drawing.Point(318, 326)
        Me._frame_0.Name = "_frame_0"
        Me._frame_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frame_0.Size = New System.Drawing.Size(325, 63)
        Me._frame_0.TabIndex = 10
        Me._frame_0.TabStop = False
        Me._frame_0.Text = "frame(0)"
        '
        '_optSort_0
        '
        Me._optSort_0.BackColor = System.Drawing.SystemColors.Control
        Me._optSort_0.Checked = True
        Me._optSort_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optSort_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSort.SetIndex(Me._optSort_0, CType(0, Short))
        Me._optSort_0.Location = New System.Drawing.Point(30, 18)
        Me._optSort_0.Name = "_optSort_0"
        Me._optSort_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optSort_0.Size = New System.Drawing.Size(199, 15)
        Me._optSort_0.TabIndex = 4
        Me._optSort_0.TabStop = True
        Me._optSort_0.Text = "optSort(0)"
        Me._optSort_0.UseVisualStyleBackColor = False
        '
        '_optSort_1
        '
        Me._optSort_1.BackColor = System.Drawing.SystemColors.Control
        Me._optSort_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optSort_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSort.SetIndex(Me._optSort_1, CType(1, Short))
        Me._optSort_1.Location = New System.Drawing.Point(30, 36)
        Me._optSort_1.Name = "_optSort_1"
        Me._optSort_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optSort_1.Size = New System.Drawing.Size(199, 15)
        Me._optSort_1.TabIndex = 5
        Me._optSort_1.TabStop = True
        Me._optSort_1.Text = "optSort(1)"
        Me._optSort_1.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        '_lst_1
        '
        Me._lst_1.BackColor = System.Drawing.SystemColors.Window
        Me._lst_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lst_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lst.SetIndex(Me._lst_1, CType(1, Short))
        Me._lst_1.Location = New System.Drawing.Point(316, 82)
        Me._lst_1.Name = "_lst_1"
        Me._lst_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lst_1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me._lst_1.Size = New System.Drawing.Size(329, 238)
        Me._lst_1.TabIndex = 1
        '
        '_lst_0
        '
        Me._lst_0.BackColor = System.Drawing.SystemColors.Window
        Me._lst_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lst_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lst.SetIndex(Me._lst_0, CType(0, Short))
        Me._lst_0.Location = New System.Drawing.Point(4, 82)
        Me._lst_0.Name = "_lst_0"
        Me._lst_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lst_0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me._lst_0.Size = New System.Drawing.Size(307, 238)
        Me._lst_0.TabIndex = 0
        '
        '_lbl_10
        '
        Me._lbl_10.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_10, CType(10, Short))
        Me._lbl_10.Location = New System.Drawing.Point(410, 68)
        Me._lbl_10.Name = "_lbl_10"
        Me._lbl_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_10.Size = New System.Drawing.Size(233, 15)
        Me._lbl_10.TabIndex = 18
        Me._lbl_10.Text = "lbl(10)"
        '
        '_lbl_9
        '
        Me._lbl_9.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_9, CType(9, Short))
        Me._lbl_9.Location = New System.Drawing.Point(372, 68)
        Me._lbl_9.Name = "_lbl_9"
        Me._lbl_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_9.Size = New System.Drawing.Size(35, 15)
        Me._lbl_9.TabIndex = 17
        Me._lbl_9.Text = "lbl(9)"
        '
        '_lbl_8
        '
        Me._lbl_8.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_8, CType(8, Short))
        Me._lbl_8.Location = New System.Drawing.Point(322, 68)
        Me._lbl_8.Name = "_lbl_8"
        Me._lbl_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_8.Size = New System.Drawing.Size(47, 15)
        Me._lbl_8.TabIndex = 16
        Me._lbl_8.Text = "lbl(8)"
        '
        '_lbl_7
        '
        Me._lbl_7.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_7, CType(7, Short))
        Me._lbl_7.Location = New System.Drawing.Point(50, 68)
        Me._lbl_7.Name = "_lbl_7"
        Me._lbl_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_7.Size = New System.Drawing.Size(259, 15)
        Me._lbl_7.TabIndex = 15
        Me._lbl_7.Text = "lbl(7)"
        '
        '_lbl_6
        '
        Me._lbl_6.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_6, CType(6, Short))
        Me._lbl_6.Location = New System.Drawing.Point(10, 68)
        Me._lbl_6.Name = "_lbl_6"
        Me._lbl_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_6.Size = New System.Drawing.Size(37, 15)
        Me._lbl_6.TabIndex = 14
        Me._lbl_6.Text = "lbl(6)"
        '
        '_lbl_5
        '
        Me._lbl_5.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._lbl_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_5.ForeColor = System.Drawing.Color.Blue
        Me.lbl.SetIndex(Me._lbl_5, CType(5, Short))
        Me._lbl_5.Location = New System.Drawing.Point(504, 20)
        Me._lbl_5.Name = "_lbl_5"
        Me._lbl_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_5.Size = New System.Drawing.Size(138, 41)
        Me._lbl_5.TabIndex = 13
        Me._lbl_5.Text = "lbl(5)"
        Me._lbl_5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lbl_3
        '
        Me._lbl_3.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._lbl_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_3.ForeColor = System.Drawing.Color.White
        Me.lbl.SetIndex(Me._lbl_3, CType(3, Short))
        Me._lbl_3.Location = New System.Drawing.Point(318, 20)
        Me._lbl_3.Name = "_lbl_3"
        Me._lbl_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_3.Size = New System.Drawing.Size(185, 41)
        Me._lbl_3.TabIndex = 9
        Me._lbl_3.Text = "lbl(3)"
        Me._lbl_3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lbl_2
        '
        Me._lbl_2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._lbl_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_2.ForeColor = System.Drawing.Color.White
        Me.lbl.SetIndex(Me._lbl_2, CType(2, Short))
        Me._lbl_2.Location = New System.Drawing.Point(4, 30)
        Me._lbl_2.Name = "_lbl_2"
        Me._lbl_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_2.Size = New System.Drawing.Size(305, 23)
        Me._lbl_2.TabIndex = 8
        Me._lbl_2.Text = "lbl(2)"
        Me._lbl_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lbl_1
        '
        Me._lbl_1.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_1, CType(1, Short))
        Me._lbl_1.Location = New System.Drawing.Point(316, 6)
        Me._lbl_1.Name = "_lbl_1"
        Me._lbl_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_1.Size = New System.Drawing.Size(325, 15)
        Me._lbl_1.TabIndex = 7
        Me._lbl_1.Text = "lbl(1)"
        Me._lbl_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lbl_0
        '
        Me._lbl_0.BackColor = System.Drawing.SystemColors.Control
        Me._lbl_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl.SetIndex(Me._lbl_0, CType(0, Short))
        Me._lbl_0.Location = New System.Drawing.Point(4, 6)
        Me._lbl_0.Name = "_lbl_0"
        Me._lbl_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_0.Size = New System.Drawing.Size(305, 15)
        Me._lbl_0.TabIndex = 6
        Me._lbl_0.Text = "lbl(0)"
        Me._lbl_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lbl_4
        '
        Me._lbl_4.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._lbl_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_4.ForeColor = System.Drawing.Color.White
        Me.lbl.SetIndex(Me._lbl_4, CType(4, Short))
        Me._lbl_4.Location = New System.Drawing.Point(4, 20)
        Me._lbl_4.Name = "_lbl_4"
        Me._lbl_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_4.Size = New System.Drawing.Size(305, 41)
        Me._lbl_4.TabIndex = 12
        Me._lbl_4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'aufenthaltF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(650, 395)
        Me.Controls.Add(Me._frame_1)
        Me.Controls.Add(Me._frame_0)
        Me.Controls.Add(Me._lst_1)
        Me.Controls.Add(Me._lst_0)
        Me.Controls.Add(Me._lbl_10)
        Me.Controls.Add(Me._lbl_9)
        Me.Controls.Add(Me._lbl_8)
        Me.Controls.Add(Me._lbl_7)
        Me.Controls.Add(Me._lbl_6)
        Me.Controls.Add(Me._lbl_5)
        Me.Controls.Add(Me._lbl_3)
        Me.Controls.Add(Me._lbl_2)
        Me.Controls.Add(Me._lbl_1)
        Me.Controls.Add(Me._lbl_0)
        Me.Controls.Add(Me._lbl_4)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.Name = "aufenthaltF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "aufenthaltF"
        Me._frame_1.ResumeLayout(False)
        Me._frame_0.ResumeLayout(False)
        CType(Me.frame, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lst, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optRefresh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
