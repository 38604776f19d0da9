<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class languageF
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(languageF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.picLangGerman = New System.Windows.Forms.PictureBox
		Me.picLangEnglish = New System.Windows.Forms.PictureBox
		Me.picLangItaliano = New System.Windows.Forms.PictureBox
		Me.picLangNederlands = New System.Windows.Forms.PictureBox
		Me.picLangEspanol = New System.Windows.Forms.PictureBox
		Me.picLangFrancais = New System.Windows.Forms.PictureBox
		Me.lblFrancais = New System.Windows.Forms.Label
		Me.lblEspanol = New System.Windows.Forms.Label
		Me.lblNederlands = New System.Windows.Forms.Label
		Me.lblItaliano = New System.Windows.Forms.Label
		Me.lblEnglish = New System.Windows.Forms.Label
		Me.lblGerman = New System.Windows.Forms.Label
		Me.picLangPolska = New System.Windows.Forms.PictureBox
		CType(Me.picLangGerman, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picLangEnglish, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picLangItaliano, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picLangNederlands, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picLangEspanol, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picLangFrancais, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picLangPolska, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.picLangGerman.BackColor = System.Drawing.SystemColors.Window
		Me.picLangGerman.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangGerman.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangGerman.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangGerman.Image = CType(resources.GetObject("picLangGerman.Image"), System.Drawing.Image)
		Me.picLangGerman.Location = New System.Drawing.Point(16, 16)
		Me.picLangGerman.Name = "picLangGerman"
		Me.picLangGerman.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangGerman.Size = New System.Drawing.Size(24, 14)
		Me.picLangGerman.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangGerman.TabIndex = 0
		Me.picLangGerman.TabStop = False
		Me.picLangEnglish.BackColor = System.Drawing.SystemColors.Window
		Me.picLangEnglish.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangEnglish.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangEnglish.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangEnglish.Image = CType(resources.GetObject("picLangEnglish.Image"), System.Drawing.Image)
		Me.picLangEnglish.Location = New System.Drawing.Point(16, 48)
		Me.picLangEnglish.Name = "picLangEnglish"
		Me.picLangEnglish.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangEnglish.Size = New System.Drawing.Size(24, 14)
		Me.picLangEnglish.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangEnglish.TabIndex = 1
		Me.picLangEnglish.TabStop = False
		Me.picLangItaliano.BackColor = System.Drawing.SystemColors.Window
		Me.picLangItaliano.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangItaliano.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangItaliano.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangItaliano.Image = CType(resources.GetObject("picLangItaliano.Image"), System.Drawing.Image)
		Me.picLangItaliano.Location = New System.Drawing.Point(16, 176)
		Me.picLangItaliano.Name = "picLangItaliano"
		Me.picLangItaliano.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangItaliano.Size = New System.Drawing.Size(23, 14)
		Me.picLangItaliano.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangItaliano.TabIndex = 5
		Me.picLangItaliano.TabStop = False
		Me.picLangNederlands.BackColor = System.Drawing.SystemColors.Window
		Me.picLangNederlands.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangNederlands.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangNederlands.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangNederlands.Image = CType(resources.GetObject("picLangNederlands.Image"), System.Drawing.Image)
		Me.picLangNederlands.Location = New System.Drawing.Point(16, 112)
		Me.picLangNederlands.Name = "picLangNederlands"
		Me.picLangNederlands.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangNederlands.Size = New System.Drawing.Size(24, 14)
		Me.picLangNederlands.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangNederlands.TabIndex = 7
		Me.picLangNederlands.TabStop = False
		Me.picLangEspanol.BackColor = System.Drawing.SystemColors.Window
		Me.picLangEspanol.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangEspanol.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangEspanol.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangEspanol.Image = CType(resources.GetObject("picLangEspanol.Image"), System.Drawing.Image)
		Me.picLangEspanol.Location = New System.Drawing.Point(16, 144)
		Me.picLangEspanol.Name = "picLangEspanol"
		Me.picLangEspanol.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangEspanol.Size = New System.Drawing.Size(24, 14)
		Me.picLangEspanol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangEspanol.TabIndex = 10
		Me.picLangEspanol.TabStop = False
		Me.picLangFrancais.BackColor = System.Drawing.SystemColors.Window
		Me.picLangFrancais.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangFrancais.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangFrancais.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangFrancais.Image = CType(resources.GetObject("picLangFrancais.Image"), System.Drawing.Image)
		Me.picLangFrancais.Location = New System.Drawing.Point(16, 80)
		Me.picLangFrancais.Name = "picLangFrancais"
		Me.picLangFrancais.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangFrancais.Size = New System.Drawing.Size(24, 14)
		Me.picLangFrancais.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangFrancais.TabIndex = 11
		Me.picLangFrancais.TabStop = False
		Me.lblFrancais.BackColor = System.Drawing.SystemColors.Window
		Me.lblFrancais.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFrancais.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFrancais.ForeColor = System.Drawing.Color.Black
		Me.lblFrancais.Location = New System.Drawing.Point(56, 80)
		Me.lblFrancais.Name = "lblFrancais"
		Me.lblFrancais.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFrancais.Size = New System.Drawing.Size(90, 25)
		Me.lblFrancais.TabIndex = 5
		Me.lblFrancais.Text = "Français"
		Me.lblEspanol.BackColor = System.Drawing.SystemColors.Window
		Me.lblEspanol.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEspanol.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEspanol.ForeColor = System.Drawing.Color.Black
		Me.lblEspanol.Location = New System.Drawing.Point(56, 144)
		Me.lblEspanol.Name = "lblEspanol"
		Me.lblEspanol.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEspanol.Size = New System.Drawing.Size(90, 25)
		Me.lblEspanol.TabIndex = 4
		Me.lblEspanol.Text = "Español"
		Me.lblNederlands.BackColor = System.Drawing.SystemColors.Window
		Me.lblNederlands.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblNederlands.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNederlands.ForeColor = System.Drawing.Color.Black
		Me.lblNederlands.Location = New System.Drawing.Point(56, 112)
		Me.lblNederlands.Name = "lblNederlands"
		Me.lblNederlands.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblNederlands.Size = New System.Drawing.Size(90, 25)
		Me.lblNederlands.TabIndex = 3
		Me.lblNederlands.Text = "Nederlands"
		Me.lblItaliano.BackColor = System.Drawing.SystemColors.Window
		Me.lblItaliano.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblItaliano.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblItaliano.ForeColor = System.Drawing.Color.Black
		Me.lblItaliano.Location = New System.Drawing.Point(56, 176)
		Me.lblItaliano.Name = "lblItaliano"
		Me.lblItaliano.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblItaliano.Size = New System.Drawing.Size(90, 25)
		Me.lblItaliano.TabIndex = 2
		Me.lblItaliano.Text = "Italiano"
		Me.lblEnglish.BackColor = System.Drawing.SystemColors.Window
		Me.lblEnglish.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEnglish.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEnglish.ForeColor = System.Drawing.Color.Black
		Me.lblEnglish.Location = New System.Drawing.Point(56, 48)
		Me.lblEnglish.Name = "lblEnglish"
		Me.lblEnglish.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEnglish.Size = New System.Drawing.Size(90, 25)
		Me.lblEnglish.TabIndex = 1
		Me.lblEnglish.Text = "English"
		Me.lblGerman.BackColor = System.Drawing.SystemColors.Window
		Me.lblGerman.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblGerman.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblGerman.ForeColor = System.Drawing.Color.Black
		Me.lblGerman.Location = New System.Drawing.Point(56, 16)
		Me.lblGerman.Name = "lblGerman"
		Me.lblGerman.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblGerman.Size = New System.Drawing.Size(90, 25)
		Me.lblGerman.TabIndex = 0
		Me.lblGerman.Text = "Deutsch"
		Me.picLangPolska.BackColor = System.Drawing.SystemColors.Window
		Me.picLangPolska.Cursor = System.Windows.Forms.Cursors.Default
		Me.picLangPolska.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picLangPolska.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picLangPolska.Image = CType(resources.GetObject("picLangPolska.Image"), System.Drawing.Image)
		Me.picLangPolska.Location = New System.Drawing.Point(112, 6)
		Me.picLangPolska.Name = "picLangPolska"
		Me.picLangPolska.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picLangPolska.Size = New System.Drawing.Size(24, 14)
		Me.picLangPolska.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLangPolska.TabIndex = 12
		Me.picLangPolska.TabStop = False
		Me.picLangPolska.Visible = False
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(163, 210)
		Me.Controls.Add(Me.picLangPolska)
		Me.Controls.Add(Me.picLangGerman)
		Me.Controls.Add(Me.picLangEnglish)
		Me.Controls.Add(Me.picLangItaliano)
		Me.Controls.Add(Me.picLangNederlands)
		Me.Controls.Add(Me.picLangEspanol)
		Me.Controls.Add(Me.picLangFrancais)
		Me.Controls.Add(Me.lblFrancais)
		Me.Controls.Add(Me.lblEspanol)
		Me.Controls.Add(Me.lblNederlands)
		Me.Controls.Add(Me.lblItaliano)
		Me.Controls.Add(Me.lblEnglish)
		Me.Controls.Add(Me.lblGerman)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(4, 4)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "languageF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		CType(Me.picLangGerman, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picLangEnglish, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picLangItaliano, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picLangNederlands, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picLangEspanol, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picLangFrancais, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picLangPolska, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents picLangGerman As System.Windows.Forms.PictureBox
	Public WithEvents picLangEnglish As System.Windows.Forms.PictureBox
	Public WithEvents picLangItaliano As System.Windows.Forms.PictureBox
	Public WithEvents picLangNederlands As System.Windows.Forms.PictureBox
	Public WithEvents picLangEspanol As System.Windows.Forms.PictureBox
	Public WithEvents picLangFrancais As System.Windows.Forms.PictureBox
	Public WithEvents lblFrancais As System.Windows.Forms.Label
	Public WithEvents lblEspanol As System.Windows.Forms.Label
	Public WithEvents lblNederlands As System.Windows.Forms.Label
	Public WithEvents lblItaliano As System.Windows.Forms.Label
	Public WithEvents lblEnglish As System.Windows.Forms.Label
	Public WithEvents lblGerman As System.Windows.Forms.Label
	Public WithEvents picLangPolska As System.Windows.Forms.PictureBox
#End Region
End Class
