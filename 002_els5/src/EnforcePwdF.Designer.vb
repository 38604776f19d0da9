<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnforcePwdF
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EnforcePwdF))
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.lblTitle = New System.Windows.Forms.Label
        Me.PanelTopLine = New System.Windows.Forms.Panel
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.PanelBottomLine = New System.Windows.Forms.Panel
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.chkEnforcePwdAll = New System.Windows.Forms.CheckBox
        Me.nudExpirationDays = New System.Windows.Forms.NumericUpDown
        Me.nudMinPwdSize = New System.Windows.Forms.NumericUpDown
        Me.lblMinPwdSize = New System.Windows.Forms.Label
        Me.chkChangeNextLogin = New System.Windows.Forms.CheckBox
        Me.lblExpirationDays = New System.Windows.Forms.Label
        Me.chkEnforcePwdExp = New System.Windows.Forms.CheckBox
        Me.chkEnforcePwd = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelTop.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.frm1.SuspendLayout()
        CType(Me.nudExpirationDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMinPwdSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.lblTitle)
        Me.PanelTop.Controls.Add(Me.PanelTopLine)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(453, 48)
        Me.PanelTop.TabIndex = 1
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Window
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(27, 19)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(419, 25)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Title"
        '
        'PanelTopLine
        '
        Me.PanelTopLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.PanelTopLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelTopLine.Location = New System.Drawing.Point(0, 47)
        Me.PanelTopLine.Name = "PanelTopLine"
        Me.PanelTopLine.Size = New System.Drawing.Size(453, 1)
        Me.PanelTopLine.TabIndex = 1
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.btnSave)
        Me.PanelBottom.Controls.Add(Me.btnBack)
        Me.PanelBottom.Controls.Add(Me.PanelBottomLine)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 318)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(453, 48)
        Me.PanelBottom.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSave.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.Black
        Me.btnSave.Location = New System.Drawing.Point(210, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSave.Size = New System.Drawing.Size(129, 33)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "save"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnBack.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBack.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack.ForeColor = System.Drawing.Color.Black
        Me.btnBack.Location = New System.Drawing.Point(344, 8)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnBack.Size = New System.Drawing.Size(100, 33)
        Me.btnBack.TabIndex = 2
        Me.btnBack.Text = "back"
        Me.btnBack.UseVisualStyleBackColor = False
        '
        'PanelBottomLine
        '
        Me.PanelBottomLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.PanelBottomLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBottomLine.Location = New System.Drawing.Point(0, 0)
        Me.PanelBottomLine.Name = "PanelBottomLine"
        Me.PanelBottomLine.Size = New System.Drawing.Size(453, 1)
        Me.PanelBottomLine.TabIndex = 0
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.chkEnforcePwdAll)
        Me.frm1.Controls.Add(Me.nudExpirationDays)
        Me.frm1.Controls.Add(Me.nudMinPwdSize)
        Me.frm1.Controls.Add(Me.lblMinPwdSize)
        Me.frm1.Controls.Add(Me.chkChangeNextLogin)
        Me.frm1.Controls.Add(Me.lblExpirationDays)
        Me.frm1.Controls.Add(Me.chkEnforcePwdExp)
        Me.frm1.Controls.Add(Me.chkEnforcePwd)
        Me.frm1.Location = New System.Drawing.Point(46, 62)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(362, 244)
        Me.frm1.TabIndex = 1
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'chkEnforcePwdAll
        '
        Me.chkEnforcePwdAll.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnforcePwdAll.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnforcePwdAll.Location = New System.Drawing.Point(16, 196)
        Me.chkEnforcePwdAll.Name = "chkEnforcePwdAll"
        Me.chkEnforcePwdAll.Size = New System.Drawing.Size(294, 34)
        Me.chkEnforcePwdAll.TabIndex = 7
        Me.chkEnforcePwdAll.Text = "chkEnforcePwdAll"
        Me.chkEnforcePwdAll.UseVisualStyleBackColor = True
        '
        'nudExpirationDays
        '
        Me.nudExpirationDays.Enabled = False
        Me.nudExpirationDays.Location = New System.Drawing.Point(294, 118)
        Me.nudExpirationDays.Maximum = New Decimal(New Integer() {240, 0, 0, 0})
        Me.nudExpirationDays.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudExpirationDays.Name = "nudExpirationDays"
        Me.nudExpirationDays.Size = New System.Drawing.Size(50, 20)
        Me.nudExpirationDays.TabIndex = 5
        Me.nudExpirationDays.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'nudMinPwdSize
        '
        Me.nudMinPwdSize.Enabled = False
        Me.nudMinPwdSize.Location = New System.Drawing.Point(294, 48)
        Me.nudMinPwdSize.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudMinPwdSize.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.nudMinPwdSize.Name = "nudMinPwdSize"
        Me.nudMinPwdSize.Size = New System.Drawing.Size(50, 20)
        Me.nudMinPwdSize.TabIndex = 2
        Me.nudMinPwdSize.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'lblMinPwdSize
        '
        Me.lblMinPwdSize.Enabled = False
        Me.lblMinPwdSize.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinPwdSize.Location = New System.Drawing.Point(18, 42)
        Me.lblMinPwdSize.Name = "lblMinPwdSize"
        Me.lblMinPwdSize.Size = New System.Drawing.Size(276, 34)
        Me.lblMinPwdSize.TabIndex = 1
        Me.lblMinPwdSize.Text = "lblMinPwdSize"
        Me.lblMinPwdSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkChangeNextLogin
        '
        Me.chkChangeNextLogin.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkChangeNextLogin.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChangeNextLogin.Location = New System.Drawing.Point(16, 160)
        Me.chkChangeNextLogin.Name = "chkChangeNextLogin"
        Me.chkChangeNextLogin.Size = New System.Drawing.Size(294, 34)
        Me.chkChangeNextLogin.TabIndex = 6
        Me.chkChangeNextLogin.Text = "chkChangeNextLogin chkChangeNextLogin"
        Me.chkChangeNextLogin.UseVisualStyleBackColor = True
        '
        'lblExpirationDays
        '
        Me.lblExpirationDays.Enabled = False
        Me.lblExpirationDays.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpirationDays.Location = New System.Drawing.Point(18, 112)
        Me.lblExpirationDays.Name = "lblExpirationDays"
        Me.lblExpirationDays.Size = New System.Drawing.Size(276, 34)
        Me.lblExpirationDays.TabIndex = 4
        Me.lblExpirationDays.Text = "lblExpirationDays"
        Me.lblExpirationDays.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnforcePwdExp
        '
        Me.chkEnforcePwdExp.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnforcePwdExp.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnforcePwdExp.Location = New System.Drawing.Point(16, 90)
        Me.chkEnforcePwdExp.Name = "chkEnforcePwdExp"
        Me.chkEnforcePwdExp.Size = New System.Drawing.Size(294, 22)
        Me.chkEnforcePwdExp.TabIndex = 3
        Me.chkEnforcePwdExp.Text = "chkEnforcePwdExp"
        Me.chkEnforcePwdExp.UseVisualStyleBackColor = True
        '
        'chkEnforcePwd
        '
        Me.chkEnforcePwd.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnforcePwd.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnforcePwd.Location = New System.Drawing.Point(16, 20)
        Me.chkEnforcePwd.Name = "chkEnforcePwd"
        Me.chkEnforcePwd.Size = New System.Drawing.Size(294, 22)
        Me.chkEnforcePwd.TabIndex = 0
        Me.chkEnforcePwd.Text = "chkEnforcePwd"
        Me.chkEnforcePwd.UseVisualStyleBackColor = True
        '
        'EnforcePwdF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnBack
        Me.ClientSize = New System.Drawing.Size(453, 366)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EnforcePwdF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "EnforcePwdF"
        Me.PanelTop.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.frm1.ResumeLayout(False)
        CType(Me.nudExpirationDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMinPwdSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents PanelTopLine As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelBottomLine As System.Windows.Forms.Panel
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Public WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents chkEnforcePwdExp As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnforcePwd As System.Windows.Forms.CheckBox
    Friend WithEvents lblExpirationDays As System.Windows.Forms.Label
    Public WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkChangeNextLogin As System.Windows.Forms.CheckBox
    Friend WithEvents nudMinPwdSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMinPwdSize As System.Windows.Forms.Label
    Friend WithEvents nudExpirationDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkEnforcePwdAll As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
