<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class loginF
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
Public WithEvents txtPassword As cyvilor.ctrl_txt
Public WithEvents txtUsername As cyvilor.ctrl_txt
Public WithEvents cmdEsc As System.Windows.Forms.Button
Public WithEvents cmdLogin As System.Windows.Forms.Button
Public WithEvents picDOM As System.Windows.Forms.PictureBox
Public WithEvents _Line1_1 As System.Windows.Forms.Label
Public WithEvents _Line1_0 As System.Windows.Forms.Label
Public WithEvents lblPassword As System.Windows.Forms.Label
Public WithEvents lblUsername As System.Windows.Forms.Label
Public WithEvents Line1 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
'NOTE: The following procedure is required by the Windows Form Designer
'It can be modified using the Windows Form Designer.
'Do not modify it using the code editor.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(loginF))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
    Me.txtPassword = New cyvilor.ctrl_txt
    Me.txtUsername = New cyvilor.ctrl_txt
    Me.cmdEsc = New System.Windows.Forms.Button
    Me.cmdLogin = New System.Windows.Forms.Button
    Me.picDOM = New System.Windows.Forms.PictureBox
    Me._Line1_1 = New System.Windows.Forms.Label
    Me._Line1_0 = New System.Windows.Forms.Label
    Me.lblPassword = New System.Windows.Forms.Label
    Me.lblUsername = New System.Windows.Forms.Label
    Me.Line1 = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(components)
    Me.pic1 = New System.Windows.Forms.PictureBox
    CType(Me.picDOM, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Line1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'txtPassword
    '
    Me.txtPassword.AutoFocus = False
    Me.txtPassword.BackColor = System.Drawing.Color.Ivory
    Me.txtPassword.BackColorDefault = System.Drawing.Color.Ivory
    Me.txtPassword.DefaultForeColor = System.Drawing.SystemColors.WindowText
    Me.txtPassword.EditBackColor = System.Drawing.SystemColors.Window
    Me.txtPassword.ErrorForeColor = System.Drawing.Color.Red
    Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtPassword.HexLength = 0
    Me.txtPassword.KeyCheck = 0
    Me.txtPassword.Location = New System.Drawing.Point(174, 160)
    Me.txtPassword.MaxLength = 0
    Me.txtPassword.MaxValue = 0
    Me.txtPassword.MinValue = 0
    Me.txtPassword.Name = "txtPassword"
    Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.txtPassword.SelLength = 0
    Me.txtPassword.SelStart = 0
    Me.txtPassword.Size = New System.Drawing.Size(159, 22)
    Me.txtPassword.TabIndex = 3
    Me.txtPassword.ToolTipText = ""
    Me.txtPassword.TrimText = False
    '
    'txtUsername
    '
    Me.txtUsername.AutoFocus = False
    Me.txtUsername.BackColor = System.Drawing.Color.Ivory
    Me.txtUsername.BackColorDefault = System.Drawing.Color.Ivory
    Me.txtUsername.DefaultForeColor = System.Drawing.SystemColors.WindowText
    Me.txtUsername.EditBackColor = System.Drawing.SystemColors.Window
    Me.txtUsername.ErrorForeColor = System.Drawing.Color.Red
    Me.txtUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtUsername.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtUsername.HexLength = 0
    Me.txtUsername.KeyCheck = 0
    Me.txtUsername.Location = New System.Drawing.Point(174, 136)
    Me.txtUsername.Margin = New System.Windows.Forms.Padding(4)
    Me.txtUsername.MaxLength = 0
    Me.txtUsername.MaxValue = 0
    Me.txtUsername.MinValue = 0
    Me.txtUsername.Name = "txtUsername"
    Me.txtUsername.SelLength = 0
    Me.txtUsername.SelStart = 0
    Me.txtUsername.Size = New System.Drawing.Size(159, 22)
    Me.txtUsername.TabIndex = 1
    Me.txtUsername.ToolTipText = ""
    Me.txtUsername.TrimText = False
    '
    'cmdEsc
    '
    Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
    Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdEsc.Location = New System.Drawing.Point(180, 194)
    Me.cmdEsc.Name = "cmdEsc"
    Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdEsc.Size = New System.Drawing.Size(149, 25)
    Me.cmdEsc.TabIndex = 5
    Me.cmdEsc.Text = "esc"
    Me.cmdEsc.UseVisualStyleBackColor = True
    '
    'cmdLogin
    '
    Me.cmdLogin.BackColor = System.Drawing.SystemColors.Control
    Me.cmdLogin.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdLogin.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdLogin.Location = New System.Drawing.Point(24, 194)
    Me.cmdLogin.Name = "cmdLogin"
    Me.cmdLogin.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdLogin.Size = New System.Drawing.Size(149, 25)
    Me.cmdLogin.TabIndex = 4
    Me.cmdLogin.Text = "login"
    Me.cmdLogin.UseVisualStyleBackColor = True
    '
    'picDOM
    '
    Me.picDOM.BackColor = System.Drawing.SystemColors.Control
    Me.picDOM.Cursor = System.Windows.Forms.Cursors.Default
    Me.picDOM.ForeColor = System.Drawing.SystemColors.WindowText
    Me.picDOM.Image = CType(resources.GetObject("picDOM.Image"), System.Drawing.Image)
    Me.picDOM.Location = New System.Drawing.Point(34, 6)
    Me.picDOM.Name = "picDOM"
    Me.picDOM.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.picDOM.Size = New System.Drawing.Size(108, 108)
    Me.picDOM.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
    Me.picDOM.TabIndex = 3
    Me.picDOM.TabStop = False
    '
    '_Line1_1
    '
    Me._Line1_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.Line1.SetIndex(Me._Line1_1, CType(1, Short))
    Me._Line1_1.Location = New System.Drawing.Point(6, 118)
    Me._Line1_1.Name = "_Line1_1"
    Me._Line1_1.Size = New System.Drawing.Size(344, 1)
    Me._Line1_1.TabIndex = 9
    Me._Line1_1.UseMnemonic = False
    '
    '_Line1_0
    '
    Me._Line1_0.BackColor = System.Drawing.SystemColors.WindowText
    Me.Line1.SetIndex(Me._Line1_0, CType(0, Short))
    Me._Line1_0.Location = New System.Drawing.Point(4, 120)
    Me._Line1_0.Name = "_Line1_0"
    Me._Line1_0.Size = New System.Drawing.Size(344, 1)
    Me._Line1_0.TabIndex = 10
    Me._Line1_0.UseMnemonic = False
    '
    'lblPassword
    '
    Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
    Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblPassword.Location = New System.Drawing.Point(12, 162)
    Me.lblPassword.Name = "lblPassword"
    Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblPassword.Size = New System.Drawing.Size(157, 17)
    Me.lblPassword.TabIndex = 2
    Me.lblPassword.Text = "password"
    Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblUsername
    '
    Me.lblUsername.BackColor = System.Drawing.SystemColors.Control
    Me.lblUsername.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblUsername.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblUsername.Location = New System.Drawing.Point(12, 138)
    Me.lblUsername.Name = "lblUsername"
    Me.lblUsername.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblUsername.Size = New System.Drawing.Size(157, 17)
    Me.lblUsername.TabIndex = 0
    Me.lblUsername.Text = "username"
    Me.lblUsername.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'pic1
    '
    Me.pic1.Image = CType(resources.GetObject("pic1.Image"), System.Drawing.Image)
    Me.pic1.Location = New System.Drawing.Point(170, 6)
    Me.pic1.Name = "pic1"
    Me.pic1.Size = New System.Drawing.Size(168, 108)
    Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
    Me.pic1.TabIndex = 11
    Me.pic1.TabStop = False
    '
    'loginF
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.CancelButton = Me.cmdEsc
    Me.ClientSize = New System.Drawing.Size(354, 230)
    Me.Controls.Add(Me.pic1)
    Me.Controls.Add(Me.txtPassword)
    Me.Controls.Add(Me.txtUsername)
    Me.Controls.Add(Me.cmdEsc)
    Me.Controls.Add(Me.cmdLogin)
    Me.Controls.Add(Me.picDOM)
    Me.Controls.Add(Me._Line1_1)
    Me.Controls.Add(Me._Line1_0)
    Me.Controls.Add(Me.lblPassword)
    Me.Controls.Add(Me.lblUsername)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.DoubleBuffered = True
    Me.ForeColor = System.Drawing.SystemColors.Control
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Location = New System.Drawing.Point(3, 22)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "loginF"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "loginF"
    CType(Me.picDOM, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Line1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub
#End Region
    Friend WithEvents pic1 As System.Windows.Forms.PictureBox
    Public WithEvents els5Timer As New System.Windows.Forms.Timer
End Class
