Partial Class importF
    Inherits System.Windows.Forms.Form
#Region "Vom Windows Form-Designer generierter Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(importF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me._txtElsDb_0 = New System.Windows.Forms.TextBox
        Me._txtElsDb_1 = New System.Windows.Forms.TextBox
        Me._cmdElsDb_0 = New System.Windows.Forms.Button
        Me._cmdElsDb_1 = New System.Windows.Forms.Button
        Me._Picture1_0 = New System.Windows.Forms.PictureBox
        Me.lstTables = New System.Windows.Forms.ListBox
        Me._txtName_0 = New System.Windows.Forms.TextBox
        Me._txtName_1 = New System.Windows.Forms.TextBox
        Me._txtCode_0 = New System.Windows.Forms.TextBox
        Me._txtCode_1 = New System.Windows.Forms.TextBox
        Me._Picture1_1 = New System.Windows.Forms.PictureBox
        Me.cbDSN = New System.Windows.Forms.ComboBox
        Me.lstSort = New System.Windows.Forms.ListBox
        Me.cbEreignisse = New System.Windows.Forms.ComboBox
        Me.cbJournal = New System.Windows.Forms.ComboBox
        Me.pb1 = New System.Windows.Forms.ProgressBar
        Me._lblElsDb_6 = New System.Windows.Forms.Label
        Me._lblElsDb_0 = New System.Windows.Forms.Label
        Me._lblElsDb_1 = New System.Windows.Forms.Label
        Me._lblElsDb_2 = New System.Windows.Forms.Label
        Me._lblElsDb_3 = New System.Windows.Forms.Label
        Me._lblElsDb_7 = New System.Windows.Forms.Label
        Me._lblElsDb_8 = New System.Windows.Forms.Label
        Me._lblElsDb_9 = New System.Windows.Forms.Label
        Me._lblElsDb_4 = New System.Windows.Forms.Label
        Me._lblElsDb_5 = New System.Windows.Forms.Label
        Me.cDlg1Open = New System.Windows.Forms.OpenFileDialog
        Me.cDlg1Save = New System.Windows.Forms.SaveFileDialog
        Me.cDlg1Font = New System.Windows.Forms.FontDialog
        Me.cDlg1Color = New System.Windows.Forms.ColorDialog
        Me.cDlg1Print = New System.Windows.Forms.PrintDialog
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.Picture1 = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        Me.cmdElsDb = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.lblElsDb = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.txtCode = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.txtElsDb = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.txtName = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.Frame2.SuspendLayout()
        CType(Me._Picture1_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdElsDb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblElsDb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtElsDb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(296, 328)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(121, 31)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(422, 328)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(121, 31)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "esc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.Color.White
        Me.Frame2.Controls.Add(Me._txtElsDb_0)
        Me.Frame2.Controls.Add(Me._txtElsDb_1)
        Me.Frame2.Controls.Add(Me._cmdElsDb_0)
        Me.Frame2.Controls.Add(Me._cmdElsDb_1)
        Me.Frame2.Controls.Add(Me._Picture1_0)
        Me.Frame2.Controls.Add(Me.lstTables)
        Me.Frame2.Controls.Add(Me._txtName_0)
        Me.Frame2.Controls.Add(Me._txtName_1)
        Me.Frame2.Controls.Add(Me._txtCode_0)
        Me.Frame2.Controls.Add(Me._txtCode_1)
        Me.Frame2.Controls.Add(Me._Picture1_1)
        Me.Frame2.Controls.Add(Me.cbDSN)
        Me.Frame2.Controls.Add(Me.lstSort)
        Me.Frame2.Controls.Add(Me.cbEreignisse)
        Me.Frame2.Controls.Add(Me.cbJournal)
        Me.Frame2.Controls.Add(Me.pb1)
        Me.Frame2.Controls.Add(Me._lblElsDb_6)
        Me.Frame2.Controls.Add(Me._lblElsDb_0)
        Me.Frame2.Controls.Add(Me._lblElsDb_1)
        Me.Frame2.Controls.Add(Me._lblElsDb_2)
        Me.Frame2.Controls.Add(Me._lblElsDb_3)
        Me.Frame2.Controls.Add(Me._lblElsDb_7)
        Me.Frame2.Controls.Add(Me._lblElsDb_8)
        Me.Frame2.Controls.Add(Me._lblElsDb_9)
        Me.Frame2.Controls.Add(Me._lblElsDb_4)
        Me.Frame2.Controls.Add(Me._lblElsDb_5)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(10, 66)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(531, 253)
        Me.Frame2.TabIndex = 1
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '
        '_txtElsDb_0
        '
        Me._txtElsDb_0.AcceptsReturn = True
        Me._txtElsDb_0.BackColor = System.Drawing.SystemColors.Window
        Me._txtElsDb_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtElsDb_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtElsDb.SetIndex(Me._txtElsDb_0, CType(0, Short))
        Me._txtElsDb_0.Location = New System.Drawing.Point(166, 18)
        Me._txtElsDb_0.MaxLength = 0
        Me._txtElsDb_0.Name = "_txtElsDb_0"
        Me._txtElsDb_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtElsDb_0.Size = New System.Drawing.Size(251, 20)
        Me._txtElsDb_0.TabIndex = 1
        Me._txtElsDb_0.Text = "elsdb(0)"
        '
        '_txtElsDb_1
        '
        Me._txtElsDb_1.AcceptsReturn = True
        Me._txtElsDb_1.BackColor = System.Drawing.SystemColors.Window
        Me._txtElsDb_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtElsDb_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtElsDb.SetIndex(Me._txtElsDb_1, CType(1, Short))
        Me._txtElsDb_1.Location = New System.Drawing.Point(166, 176)
        Me._txtElsDb_1.MaxLength = 0
        Me._txtElsDb_1.Name = "_txtElsDb_1"
        Me._txtElsDb_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtElsDb_1.Size = New System.Drawing.Size(251, 20)
        Me._txtElsDb_1.TabIndex = 16
        Me._txtElsDb_1.Text = "elsdb(1)"
        '
        '_cmdElsDb_0
        '
        Me._cmdElsDb_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdElsDb_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdElsDb_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdElsDb.SetIndex(Me._cmdElsDb_0, CType(0, Short))
        Me._cmdElsDb_0.Location = New System.Drawing.Point(428, 18)
        Me._cmdElsDb_0.Name = "_cmdElsDb_0"
        Me._cmdElsDb_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdElsDb_0.Size = New System.Drawing.Size(87, 21)
        Me._cmdElsDb_0.TabIndex = 2
        Me._cmdElsDb_0.Text = "elsdb(0)"
        Me._cmdElsDb_0.UseVisualStyleBackColor = True
        '
        '_cmdElsDb_1
        '
        Me._cmdElsDb_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdElsDb_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdElsDb_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdElsDb.SetIndex(Me._cmdElsDb_1, CType(1, Short))
        Me._cmdElsDb_1.Location = New System.Drawing.Point(428, 176)
        Me._cmdElsDb_1.Name = "_cmdElsDb_1"
        Me._cmdElsDb_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdElsDb_1.Size = New System.Drawing.Size(87, 21)
        Me._cmdElsDb_1.TabIndex = 19
        Me._cmdElsDb_1.Text = "elsdb(1)"
        Me._cmdElsDb_1.UseVisualStyleBackColor = True
        '
        '_Picture1_0
        '
        Me._Picture1_0.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Picture1_0.Image = CType(resources.GetObject("_Picture1_0.Image"), System.Drawing.Image)
        Me.Picture1.SetIndex(Me._Picture1_0, CType(0, Short))
        Me._Picture1_0.Location = New System.Drawing.Point(454, 40)
        Me._Picture1_0.Name = "_Picture1_0"
        Me._Picture1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Picture1_0.Size = New System.Drawing.Size(32, 32)
        Me._Picture1_0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._Picture1_0.TabIndex = 9
        Me._Picture1_0.TabStop = False
        '
        'lstTables
        '
        Me.lstTables.BackColor = System.Drawing.SystemColors.Window
        Me.lstTables.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstTables.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstTables.Location = New System.Drawing.Point(50, 132)
        Me.lstTables.Name = "lstTables"
        Me.lstTables.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstTables.Size = New System.Drawing.Size(55, 43)
        Me.lstTables.TabIndex = 10
        Me.lstTables.TabStop = False
        Me.lstTables.Visible = False
        '
        '_txtName_0
        '
        Me._txtName_0.AcceptsReturn = True
        Me._txtName_0.BackColor = System.Drawing.SystemColors.Window
        Me._txtName_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtName_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtName_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtName.SetIndex(Me._txtName_0, CType(0, Short))
        Me._txtName_0.Location = New System.Drawing.Point(166, 40)
        Me._txtName_0.MaxLength = 0
        Me._txtName_0.Name = "_txtName_0"
        Me._txtName_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtName_0.Size = New System.Drawing.Size(133, 21)
        Me._txtName_0.TabIndex = 4
        Me._txtName_0.Text = "name(0)"
        '
        '_txtName_1
        '
        Me._txtName_1.AcceptsReturn = True
        Me._txtName_1.BackColor = System.Drawing.SystemColors.Window
        Me._txtName_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtName_1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtName_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtName.SetIndex(Me._txtName_1, CType(1, Short))
        Me._txtName_1.Location = New System.Drawing.Point(166, 198)
        Me._txtName_1.MaxLength = 0
        Me._txtName_1.Name = "_txtName_1"
        Me._txtName_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtName_1.Size = New System.Drawing.Size(133, 21)
        Me._txtName_1.TabIndex = 21
        Me._txtName_1.Text = "name(1)"
        '
        '_txtCode_0
        '
        Me._txtCode_0.AcceptsReturn = True
        Me._txtCode_0.BackColor = System.Drawing.SystemColors.Window
        Me._txtCode_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtCode_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtCode_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtCode_0.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtCode.SetIndex(Me._txtCode_0, CType(0, Short))
        Me._txtCode_0.Location = New System.Drawing.Point(300, 40)
        Me._txtCode_0.MaxLength = 0
        Me._txtCode_0.Name = "_txtCode_0"
        Me._txtCode_0.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me._txtCode_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtCode_0.Size = New System.Drawing.Size(117, 21)
        Me._txtCode_0.TabIndex = 5
        Me._txtCode_0.Text = "code(0)"
        '
        '_txtCode_1
        '
        Me._txtCode_1.AcceptsReturn = True
        Me._txtCode_1.BackColor = System.Drawing.SystemColors.Window
        Me._txtCode_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtCode_1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtCode_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtCode_1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtCode.SetIndex(Me._txtCode_1, CType(1, Short))
        Me._txtCode_1.Location = New System.Drawing.Point(300, 198)
        Me._txtCode_1.MaxLength = 0
        Me._txtCode_1.Name = "_txtCode_1"
        Me._txtCode_1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me._txtCode_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtCode_1.Size = New System.Drawing.Size(117, 21)
        Me._txtCode_1.TabIndex = 22
        Me._txtCode_1.Text = "code(1)"
        '
        '_Picture1_1
        '
        Me._Picture1_1.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Picture1_1.Image = CType(resources.GetObject("_Picture1_1.Image"), System.Drawing.Image)
        Me.Picture1.SetIndex(Me._Picture1_1, CType(1, Short))
        Me._Picture1_1.Location = New System.Drawing.Point(452, 198)
        Me._Picture1_1.Name = "_Picture1_1"
        Me._Picture1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Picture1_1.Size = New System.Drawing.Size(32, 32)
        Me._Picture1_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._Picture1_1.TabIndex = 27
        Me._Picture1_1.TabStop = False
        '
        'cbDSN
        '
        Me.cbDSN.BackColor = System.Drawing.SystemColors.Window
        Me.cbDSN.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbDSN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDSN.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbDSN.Location = New System.Drawing.Point(444, 82)
        Me.cbDSN.Name = "cbDSN"
        Me.cbDSN.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbDSN.Size = New System.Drawing.Size(55, 21)
        Me.cbDSN.TabIndex = 17
        Me.cbDSN.Visible = False
        '
        'lstSort
        '
        Me.lstSort.BackColor = System.Drawing.SystemColors.Window
        Me.lstSort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSort.Location = New System.Drawing.Point(444, 104)
        Me.lstSort.Name = "lstSort"
        Me.lstSort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSort.Size = New System.Drawing.Size(55, 17)
        Me.lstSort.Sorted = True
        Me.lstSort.TabIndex = 18
        Me.lstSort.TabStop = False
        Me.lstSort.Visible = False
        '
        'cbEreignisse
        '
        Me.cbEreignisse.BackColor = System.Drawing.SystemColors.Window
        Me.cbEreignisse.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbEreignisse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEreignisse.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbEreignisse.Location = New System.Drawing.Point(166, 78)
        Me.cbEreignisse.Name = "cbEreignisse"
        Me.cbEreignisse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbEreignisse.Size = New System.Drawing.Size(251, 21)
        Me.cbEreignisse.TabIndex = 7
        '
        'cbJournal
        '
        Me.cbJournal.BackColor = System.Drawing.SystemColors.Window
        Me.cbJournal.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbJournal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbJournal.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbJournal.Location = New System.Drawing.Point(166, 100)
        Me.cbJournal.Name = "cbJournal"
        Me.cbJournal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbJournal.Size = New System.Drawing.Size(251, 21)
        Me.cbJournal.TabIndex = 9
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(166, 144)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(251, 21)
        Me.pb1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pb1.TabIndex = 13
        '
        '_lblElsDb_6
        '
        Me._lblElsDb_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblElsDb.SetIndex(Me._lblElsDb_6, CType(6, Short))
        Me._lblElsDb_6.Location = New System.Drawing.Point(12, 222)
        Me._lblElsDb_6.Name = "_lblElsDb_6"
        Me._lblElsDb_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_6.Size = New System.Drawing.Size(503, 19)
        Me._lblElsDb_6.TabIndex = 23
        Me._lblElsDb_6.Text = "elsdb(6)"
        Me._lblElsDb_6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lblElsDb_0
        '
        Me._lblElsDb_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElsDb.SetIndex(Me._lblElsDb_0, CType(0, Short))
        Me._lblElsDb_0.Location = New System.Drawing.Point(12, 21)
        Me._lblElsDb_0.Name = "_lblElsDb_0"
        Me._lblElsDb_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_0.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_0.TabIndex = 0
        Me._lblElsDb_0.Text = "elsdb(0)"
        Me._lblElsDb_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_1
        '
        Me._lblElsDb_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElsDb.SetIndex(Me._lblElsDb_1, CType(1, Short))
        Me._lblElsDb_1.Location = New System.Drawing.Point(12, 179)
        Me._lblElsDb_1.Name = "_lblElsDb_1"
        Me._lblElsDb_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_1.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_1.TabIndex = 15
        Me._lblElsDb_1.Text = "elsdb(1)"
        Me._lblElsDb_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_2
        '
        Me._lblElsDb_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElsDb.SetIndex(Me._lblElsDb_2, CType(2, Short))
        Me._lblElsDb_2.Location = New System.Drawing.Point(12, 43)
        Me._lblElsDb_2.Name = "_lblElsDb_2"
        Me._lblElsDb_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_2.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_2.TabIndex = 3
        Me._lblElsDb_2.Text = "elsdb(2)"
        Me._lblElsDb_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_3
        '
        Me._lblElsDb_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElsDb.SetIndex(Me._lblElsDb_3, CType(3, Short))
        Me._lblElsDb_3.Location = New System.Drawing.Point(12, 201)
        Me._lblElsDb_3.Name = "_lblElsDb_3"
        Me._lblElsDb_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_3.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_3.TabIndex = 20
        Me._lblElsDb_3.Text = "elsdb(3)"
        Me._lblElsDb_3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_7
        '
        Me._lblElsDb_7.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblElsDb.SetIndex(Me._lblElsDb_7, CType(7, Short))
        Me._lblElsDb_7.Location = New System.Drawing.Point(166, 130)
        Me._lblElsDb_7.Name = "_lblElsDb_7"
        Me._lblElsDb_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_7.Size = New System.Drawing.Size(251, 15)
        Me._lblElsDb_7.TabIndex = 11
        Me._lblElsDb_7.Text = "elsdb(7)"
        Me._lblElsDb_7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lblElsDb_8
        '
        Me._lblElsDb_8.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElsDb.SetIndex(Me._lblElsDb_8, CType(8, Short))
        Me._lblElsDb_8.Location = New System.Drawing.Point(12, 81)
        Me._lblElsDb_8.Name = "_lblElsDb_8"
        Me._lblElsDb_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_8.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_8.TabIndex = 6
        Me._lblElsDb_8.Text = "elsdb(8)"
        Me._lblElsDb_8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_9
        '
        Me._lblElsDb_9.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElsDb.SetIndex(Me._lblElsDb_9, CType(9, Short))
        Me._lblElsDb_9.Location = New System.Drawing.Point(12, 103)
        Me._lblElsDb_9.Name = "_lblElsDb_9"
        Me._lblElsDb_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_9.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_9.TabIndex = 8
        Me._lblElsDb_9.Text = "elsdb(9)"
        Me._lblElsDb_9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_4
        '
        Me._lblElsDb_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblElsDb.SetIndex(Me._lblElsDb_4, CType(4, Short))
        Me._lblElsDb_4.Location = New System.Drawing.Point(12, 147)
        Me._lblElsDb_4.Name = "_lblElsDb_4"
        Me._lblElsDb_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_4.Size = New System.Drawing.Size(151, 19)
        Me._lblElsDb_4.TabIndex = 12
        Me._lblElsDb_4.Text = "elsdb(4)"
        Me._lblElsDb_4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblElsDb_5
        '
        Me._lblElsDb_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblElsDb_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblElsDb_5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblElsDb.SetIndex(Me._lblElsDb_5, CType(5, Short))
        Me._lblElsDb_5.Location = New System.Drawing.Point(429, 147)
        Me._lblElsDb_5.Name = "_lblElsDb_5"
        Me._lblElsDb_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblElsDb_5.Size = New System.Drawing.Size(85, 19)
        Me._lblElsDb_5.TabIndex = 14
        Me._lblElsDb_5.Text = "elsdb(5)"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.Color.White
        Me.Frame1.Controls.Add(Me.lblTitle)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(10, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(531, 59)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(12, 20)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(509, 35)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'importF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(551, 366)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.Name = "importF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "importF"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        CType(Me._Picture1_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdElsDb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblElsDb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtElsDb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 'Vom Windows Form-Designer generierter Code
End Class
