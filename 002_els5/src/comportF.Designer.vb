<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class comportF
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
    Public WithEvents _optCom3_4 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_5 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_6 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_7 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_3 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_2 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom3_0 As System.Windows.Forms.RadioButton
    Public WithEvents frmCom3 As System.Windows.Forms.GroupBox
    Public WithEvents cbIRDongle2 As cyvilor.ctrl_cb
    Public WithEvents _optCom2_7 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_6 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_5 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_4 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_0 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_2 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom2_3 As System.Windows.Forms.RadioButton
    Public WithEvents frmCom2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cbIRDongle1 As cyvilor.ctrl_cb
    Public WithEvents _optCom1_4 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_5 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_6 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_7 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_3 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_2 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optCom1_0 As System.Windows.Forms.RadioButton
    Public WithEvents frmCom1 As System.Windows.Forms.GroupBox
    Public WithEvents optCom1 As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    Public WithEvents optCom2 As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    Public WithEvents optCom3 As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(comportF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmCom3 = New System.Windows.Forms.GroupBox
        Me._optCom3_4 = New System.Windows.Forms.RadioButton
        Me._optCom3_5 = New System.Windows.Forms.RadioButton
        Me._optCom3_6 = New System.Windows.Forms.RadioButton
        Me._optCom3_7 = New System.Windows.Forms.RadioButton
        Me._optCom3_3 = New System.Windows.Forms.RadioButton
        Me._optCom3_2 = New System.Windows.Forms.RadioButton
        Me._optCom3_1 = New System.Windows.Forms.RadioButton
        Me._optCom3_0 = New System.Windows.Forms.RadioButton
        Me.frmCom2 = New System.Windows.Forms.GroupBox
        Me.cbIRDongle2 = New cyvilor.ctrl_cb
        Me._optCom2_7 = New System.Windows.Forms.RadioButton
        Me._optCom2_6 = New System.Windows.Forms.RadioButton
        Me._optCom2_5 = New System.Windows.Forms.RadioButton
        Me._optCom2_4 = New System.Windows.Forms.RadioButton
        Me._optCom2_0 = New System.Windows.Forms.RadioButton
        Me._optCom2_1 = New System.Windows.Forms.RadioButton
        Me._optCom2_2 = New System.Windows.Forms.RadioButton
        Me._optCom2_3 = New System.Windows.Forms.RadioButton
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.frmCom1 = New System.Windows.Forms.GroupBox
        Me.cbIRDongle1 = New cyvilor.ctrl_cb
        Me._optCom1_4 = New System.Windows.Forms.RadioButton
        Me._optCom1_5 = New System.Windows.Forms.RadioButton
        Me._optCom1_6 = New System.Windows.Forms.RadioButton
        Me._optCom1_7 = New System.Windows.Forms.RadioButton
        Me._optCom1_3 = New System.Windows.Forms.RadioButton
        Me._optCom1_2 = New System.Windows.Forms.RadioButton
        Me._optCom1_1 = New System.Windows.Forms.RadioButton
        Me._optCom1_0 = New System.Windows.Forms.RadioButton
        Me.optCom1 = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.optCom2 = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.optCom3 = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.frmCom3.SuspendLayout()
        Me.frmCom2.SuspendLayout()
        Me.frmCom1.SuspendLayout()
        CType(Me.optCom1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optCom2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optCom3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmCom3
        '
        Me.frmCom3.BackColor = System.Drawing.SystemColors.Control
        Me.frmCom3.Controls.Add(Me._optCom3_4)
        Me.frmCom3.Controls.Add(Me._optCom3_5)
        Me.frmCom3.Controls.Add(Me._optCom3_6)
        Me.frmCom3.Controls.Add(Me._optCom3_7)
        Me.frmCom3.Controls.Add(Me._optCom3_3)
        Me.frmCom3.Controls.Add(Me._optCom3_2)
        Me.frmCom3.Controls.Add(Me._optCom3_1)
        Me.frmCom3.Controls.Add(Me._optCom3_0)
        Me.frmCom3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmCom3.Location = New System.Drawing.Point(360, 8)
        Me.frmCom3.Name = "frmCom3"
        Me.frmCom3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmCom3.Size = New System.Drawing.Size(165, 232)
        Me.frmCom3.TabIndex = 2
        Me.frmCom3.TabStop = False
        Me.frmCom3.Text = "com3"
        '
        'optCom3_4
        '
        Me._optCom3_4.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_4.Enabled = False
        Me._optCom3_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_4, CType(4, Short))
        Me._optCom3_4.Location = New System.Drawing.Point(34, 114)
        Me._optCom3_4.Name = "_optCom3_4"
        Me._optCom3_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_4.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_4.TabIndex = 4
        Me._optCom3_4.TabStop = True
        Me._optCom3_4.Text = "optCom3"
        Me._optCom3_4.UseVisualStyleBackColor = False
        '
        'optCom3_5
        '
        Me._optCom3_5.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_5.Enabled = False
        Me._optCom3_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_5, CType(5, Short))
        Me._optCom3_5.Location = New System.Drawing.Point(34, 134)
        Me._optCom3_5.Name = "_optCom3_5"
        Me._optCom3_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_5.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_5.TabIndex = 5
        Me._optCom3_5.TabStop = True
        Me._optCom3_5.Text = "optCom3"
        Me._optCom3_5.UseVisualStyleBackColor = False
        '
        'optCom3_6
        '
        Me._optCom3_6.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_6.Enabled = False
        Me._optCom3_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_6, CType(6, Short))
        Me._optCom3_6.Location = New System.Drawing.Point(34, 154)
        Me._optCom3_6.Name = "_optCom3_6"
        Me._optCom3_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_6.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_6.TabIndex = 6
        Me._optCom3_6.TabStop = True
        Me._optCom3_6.Text = "optCom3"
        Me._optCom3_6.UseVisualStyleBackColor = False
        '
        'optCom3_7
        '
        Me._optCom3_7.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_7.Enabled = False
        Me._optCom3_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_7, CType(7, Short))
        Me._optCom3_7.Location = New System.Drawing.Point(34, 174)
        Me._optCom3_7.Name = "_optCom3_7"
        Me._optCom3_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_7.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_7.TabIndex = 7
        Me._optCom3_7.TabStop = True
        Me._optCom3_7.Text = "optCom3"
        Me._optCom3_7.UseVisualStyleBackColor = False
        '
        'optCom3_3
        '
        Me._optCom3_3.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_3.Enabled = False
        Me._optCom3_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_3, CType(3, Short))
        Me._optCom3_3.Location = New System.Drawing.Point(34, 94)
        Me._optCom3_3.Name = "_optCom3_3"
        Me._optCom3_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_3.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_3.TabIndex = 3
        Me._optCom3_3.TabStop = True
        Me._optCom3_3.Text = "optCom3"
        Me._optCom3_3.UseVisualStyleBackColor = False
        '
        'optCom3_2
        '
        Me._optCom3_2.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_2.Enabled = False
        Me._optCom3_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_2, CType(2, Short))
        Me._optCom3_2.Location = New System.Drawing.Point(34, 74)
        Me._optCom3_2.Name = "_optCom3_2"
        Me._optCom3_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_2.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_2.TabIndex = 2
        Me._optCom3_2.TabStop = True
        Me._optCom3_2.Text = "optCom3"
        Me._optCom3_2.UseVisualStyleBackColor = False
        '
        'optCom3_1
        '
        Me._optCom3_1.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_1.Enabled = False
        Me._optCom3_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_1, CType(1, Short))
        Me._optCom3_1.Location = New System.Drawing.Point(34, 54)
        Me._optCom3_1.Name = "_optCom3_1"
        Me._optCom3_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_1.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_1.TabIndex = 1
        Me._optCom3_1.TabStop = True
        Me._optCom3_1.Text = "optCom3"
        Me._optCom3_1.UseVisualStyleBackColor = False
        '
        'optCom3_0
        '
        Me._optCom3_0.BackColor = System.Drawing.SystemColors.Control
        Me._optCom3_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom3_0.Enabled = False
        Me._optCom3_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom3.SetIndex(Me._optCom3_0, CType(0, Short))
        Me._optCom3_0.Location = New System.Drawing.Point(34, 34)
        Me._optCom3_0.Name = "_optCom3_0"
        Me._optCom3_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom3_0.Size = New System.Drawing.Size(127, 21)
        Me._optCom3_0.TabIndex = 0
        Me._optCom3_0.TabStop = True
        Me._optCom3_0.Text = "optCom3"
        Me._optCom3_0.UseVisualStyleBackColor = False
        '
        'frmCom2
        '
        Me.frmCom2.BackColor = System.Drawing.SystemColors.Control
        Me.frmCom2.Controls.Add(Me.cbIRDongle2)
        Me.frmCom2.Controls.Add(Me._optCom2_7)
        Me.frmCom2.Controls.Add(Me._optCom2_6)
        Me.frmCom2.Controls.Add(Me._optCom2_5)
        Me.frmCom2.Controls.Add(Me._optCom2_4)
        Me.frmCom2.Controls.Add(Me._optCom2_0)
        Me.frmCom2.Controls.Add(Me._optCom2_1)
        Me.frmCom2.Controls.Add(Me._optCom2_2)
        Me.frmCom2.Controls.Add(Me._optCom2_3)
        Me.frmCom2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmCom2.Location = New System.Drawing.Point(184, 8)
        Me.frmCom2.Name = "frmCom2"
        Me.frmCom2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmCom2.Size = New System.Drawing.Size(165, 232)
        Me.frmCom2.TabIndex = 1
        Me.frmCom2.TabStop = False
        Me.frmCom2.Text = "com2"
        '
        'cbIRDongle2
        '
        Me.cbIRDongle2.AutoFocus = False
        Me.cbIRDongle2.BackColor = System.Drawing.SystemColors.Window
        Me.cbIRDongle2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbIRDongle2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbIRDongle2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIRDongle2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbIRDongle2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbIRDongle2.ListIndex = -1
        Me.cbIRDongle2.Location = New System.Drawing.Point(12, 202)
        Me.cbIRDongle2.Name = "cbIRDongle2"
        Me.cbIRDongle2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbIRDongle2.Size = New System.Drawing.Size(145, 21)
        Me.cbIRDongle2.TabIndex = 8
        Me.cbIRDongle2.ToolTipText = ""
        '
        'optCom2_7
        '
        Me._optCom2_7.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_7.Enabled = False
        Me._optCom2_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_7, CType(7, Short))
        Me._optCom2_7.Location = New System.Drawing.Point(34, 174)
        Me._optCom2_7.Name = "_optCom2_7"
        Me._optCom2_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_7.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_7.TabIndex = 7
        Me._optCom2_7.TabStop = True
        Me._optCom2_7.Text = "optCom2"
        Me._optCom2_7.UseVisualStyleBackColor = False
        '
        'optCom2_6
        '
        Me._optCom2_6.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_6.Enabled = False
        Me._optCom2_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_6, CType(6, Short))
        Me._optCom2_6.Location = New System.Drawing.Point(34, 154)
        Me._optCom2_6.Name = "_optCom2_6"
        Me._optCom2_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_6.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_6.TabIndex = 6
        Me._optCom2_6.TabStop = True
        Me._optCom2_6.Text = "optCom2"
        Me._optCom2_6.UseVisualStyleBackColor = False
        '
        'optCom2_5
        '
        Me._optCom2_5.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_5.Enabled = False
        Me._optCom2_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_5, CType(5, Short))
        Me._optCom2_5.Location = New System.Drawing.Point(34, 134)
        Me._optCom2_5.Name = "_optCom2_5"
        Me._optCom2_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_5.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_5.TabIndex = 5
        Me._optCom2_5.TabStop = True
        Me._optCom2_5.Text = "optCom2"
        Me._optCom2_5.UseVisualStyleBackColor = False
        '
        'optCom2_4
        '
        Me._optCom2_4.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_4.Enabled = False
        Me._optCom2_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_4, CType(4, Short))
        Me._optCom2_4.Location = New System.Drawing.Point(34, 114)
        Me._optCom2_4.Name = "_optCom2_4"
        Me._optCom2_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_4.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_4.TabIndex = 4
        Me._optCom2_4.TabStop = True
        Me._optCom2_4.Text = "optCom2"
        Me._optCom2_4.UseVisualStyleBackColor = False
        '
        'optCom2_0
        '
        Me._optCom2_0.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_0.Enabled = False
        Me._optCom2_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_0, CType(0, Short))
        Me._optCom2_0.Location = New System.Drawing.Point(34, 34)
        Me._optCom2_0.Name = "_optCom2_0"
        Me._optCom2_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_0.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_0.TabIndex = 0
        Me._optCom2_0.TabStop = True
        Me._optCom2_0.Text = "optCom2"
        Me._optCom2_0.UseVisualStyleBackColor = False
        '
        'optCom2_1
        '
        Me._optCom2_1.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_1.Enabled = False
        Me._optCom2_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_1, CType(1, Short))
        Me._optCom2_1.Location = New System.Drawing.Point(34, 54)
        Me._optCom2_1.Name = "_optCom2_1"
        Me._optCom2_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_1.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_1.TabIndex = 1
        Me._optCom2_1.TabStop = True
        Me._optCom2_1.Text = "optCom2"
        Me._optCom2_1.UseVisualStyleBackColor = False
        '
        'optCom2_2
        '
        Me._optCom2_2.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_2.Enabled = False
        Me._optCom2_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_2, CType(2, Short))
        Me._optCom2_2.Location = New System.Drawing.Point(34, 74)
        Me._optCom2_2.Name = "_optCom2_2"
        Me._optCom2_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_2.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_2.TabIndex = 2
        Me._optCom2_2.TabStop = True
        Me._optCom2_2.Text = "optCom2"
        Me._optCom2_2.UseVisualStyleBackColor = False
        '
        'optCom2_3
        '
        Me._optCom2_3.BackColor = System.Drawing.SystemColors.Control
        Me._optCom2_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom2_3.Enabled = False
        Me._optCom2_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom2.SetIndex(Me._optCom2_3, CType(3, Short))
        Me._optCom2_3.Location = New System.Drawing.Point(34, 94)
        Me._optCom2_3.Name = "_optCom2_3"
        Me._optCom2_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom2_3.Size = New System.Drawing.Size(127, 21)
        Me._optCom2_3.TabIndex = 3
        Me._optCom2_3.TabStop = True
        Me._optCom2_3.Text = "optCom2"
        Me._optCom2_3.UseVisualStyleBackColor = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(270, 254)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 4
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(160, 254)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 3
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmCom1
        '
        Me.frmCom1.BackColor = System.Drawing.SystemColors.Control
        Me.frmCom1.Controls.Add(Me.cbIRDongle1)
        Me.frmCom1.Controls.Add(Me._optCom1_4)
        Me.frmCom1.Controls.Add(Me._optCom1_5)
        Me.frmCom1.Controls.Add(Me._optCom1_6)
        Me.frmCom1.Controls.Add(Me._optCom1_7)
        Me.frmCom1.Controls.Add(Me._optCom1_3)
        Me.frmCom1.Controls.Add(Me._optCom1_2)
        Me.frmCom1.Controls.Add(Me._optCom1_1)
        Me.frmCom1.Controls.Add(Me._optCom1_0)
        Me.frmCom1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmCom1.Location = New System.Drawing.Point(8, 8)
        Me.frmCom1.Name = "frmCom1"
        Me.frmCom1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmCom1.Size = New System.Drawing.Size(165, 232)
        Me.frmCom1.TabIndex = 0
        Me.frmCom1.TabStop = False
        Me.frmCom1.Text = "com1"
        '
        'cbIRDongle1
        '
        Me.cbIRDongle1.AutoFocus = False
        Me.cbIRDongle1.BackColor = System.Drawing.SystemColors.Window
        Me.cbIRDongle1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbIRDongle1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbIRDongle1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIRDongle1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbIRDongle1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbIRDongle1.ListIndex = -1
        Me.cbIRDongle1.Location = New System.Drawing.Point(12, 202)
        Me.cbIRDongle1.Name = "cbIRDongle1"
        Me.cbIRDongle1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbIRDongle1.Size = New System.Drawing.Size(145, 21)
        Me.cbIRDongle1.TabIndex = 8
        Me.cbIRDongle1.ToolTipText = ""
        '
        'optCom1_4
        '
        Me._optCom1_4.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_4.Enabled = False
        Me._optCom1_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_4, CType(4, Short))
        Me._optCom1_4.Location = New System.Drawing.Point(34, 114)
        Me._optCom1_4.Name = "_optCom1_4"
        Me._optCom1_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_4.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_4.TabIndex = 4
        Me._optCom1_4.TabStop = True
        Me._optCom1_4.Text = "optCom1"
        Me._optCom1_4.UseVisualStyleBackColor = False
        '
        'optCom1_5
        '
        Me._optCom1_5.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_5.Enabled = False
        Me._optCom1_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_5, CType(5, Short))
        Me._optCom1_5.Location = New System.Drawing.Point(34, 134)
        Me._optCom1_5.Name = "_optCom1_5"
        Me._optCom1_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_5.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_5.TabIndex = 5
        Me._optCom1_5.TabStop = True
        Me._optCom1_5.Text = "optCom1"
        Me._optCom1_5.UseVisualStyleBackColor = False
        '
        'optCom1_6
        '
        Me._optCom1_6.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_6.Enabled = False
        Me._optCom1_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_6, CType(6, Short))
        Me._optCom1_6.Location = New System.Drawing.Point(34, 154)
        Me._optCom1_6.Name = "_optCom1_6"
        Me._optCom1_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_6.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_6.TabIndex = 6
        Me._optCom1_6.TabStop = True
        Me._optCom1_6.Text = "optCom1"
        Me._optCom1_6.UseVisualStyleBackColor = False
        '
        'optCom1_7
        '
        Me._optCom1_7.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_7.Enabled = False
        Me._optCom1_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_7, CType(7, Short))
        Me._optCom1_7.Location = New System.Drawing.Point(34, 174)
        Me._optCom1_7.Name = "_optCom1_7"
        Me._optCom1_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_7.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_7.TabIndex = 7
        Me._optCom1_7.TabStop = True
        Me._optCom1_7.Text = "optCom1"
        Me._optCom1_7.UseVisualStyleBackColor = False
        '
        'optCom1_3
        '
        Me._optCom1_3.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_3.Enabled = False
        Me._optCom1_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_3, CType(3, Short))
        Me._optCom1_3.Location = New System.Drawing.Point(34, 94)
        Me._optCom1_3.Name = "_optCom1_3"
        Me._optCom1_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_3.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_3.TabIndex = 3
        Me._optCom1_3.TabStop = True
        Me._optCom1_3.Text = "optCom1"
        Me._optCom1_3.UseVisualStyleBackColor = False
        '
        'optCom1_2
        '
        Me._optCom1_2.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_2.Enabled = False
        Me._optCom1_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_2, CType(2, Short))
        Me._optCom1_2.Location = New System.Drawing.Point(34, 74)
        Me._optCom1_2.Name = "_optCom1_2"
        Me._optCom1_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_2.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_2.TabIndex = 2
        Me._optCom1_2.TabStop = True
        Me._optCom1_2.Text = "optCom1"
        Me._optCom1_2.UseVisualStyleBackColor = False
        '
        'optCom1_1
        '
        Me._optCom1_1.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_1.Enabled = False
        Me._optCom1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_1, CType(1, Short))
        Me._optCom1_1.Location = New System.Drawing.Point(34, 54)
        Me._optCom1_1.Name = "_optCom1_1"
        Me._optCom1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_1.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_1.TabIndex = 1
        Me._optCom1_1.TabStop = True
        Me._optCom1_1.Text = "optCom1"
        Me._optCom1_1.UseVisualStyleBackColor = False
        '
        'optCom1_0
        '
        Me._optCom1_0.BackColor = System.Drawing.SystemColors.Control
        Me._optCom1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optCom1_0.Enabled = False
        Me._optCom1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCom1.SetIndex(Me._optCom1_0, CType(0, Short))
        Me._optCom1_0.Location = New System.Drawing.Point(34, 34)
        Me._optCom1_0.Name = "_optCom1_0"
        Me._optCom1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optCom1_0.Size = New System.Drawing.Size(127, 21)
        Me._optCom1_0.TabIndex = 0
        Me._optCom1_0.TabStop = True
        Me._optCom1_0.Text = "optCom1"
        Me._optCom1_0.UseVisualStyleBackColor = False
        '
        'comportF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(536, 288)
        Me.Controls.Add(Me.frmCom3)
        Me.Controls.Add(Me.frmCom2)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmCom1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "comportF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "comportF"
        Me.frmCom3.ResumeLayout(False)
        Me.frmCom2.ResumeLayout(False)
        Me.frmCom1.ResumeLayout(False)
        CType(Me.optCom1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optCom2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optCom3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
