<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class validconfigF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(validconfigF))
        Me.frmX = New System.Windows.Forms.GroupBox()
        Me.cmdWrite = New System.Windows.Forms.Button()
        Me.cmdRead = New System.Windows.Forms.Button()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.txtHours = New cyvilor.ctrl_txt()
        Me.optHours = New System.Windows.Forms.RadioButton()
        Me.optHhmm = New System.Windows.Forms.RadioButton()
        Me.txtHhmm = New cyvilor.ctrl_txt()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmX.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmX
        '
        Me.frmX.Controls.Add(Me.cmdWrite)
        Me.frmX.Controls.Add(Me.cmdRead)
        Me.frmX.Controls.Add(Me.pic)
        Me.frmX.Controls.Add(Me.txtHours)
        Me.frmX.Controls.Add(Me.optHours)
        Me.frmX.Controls.Add(Me.optHhmm)
        Me.frmX.Controls.Add(Me.txtHhmm)
        Me.frmX.Location = New System.Drawing.Point(12, 10)
        Me.frmX.Name = "frmX"
        Me.frmX.Size = New System.Drawing.Size(340, 182)
        Me.frmX.TabIndex = 0
        Me.frmX.TabStop = False
        Me.frmX.Text = "frmX"
        '
        'cmdWrite
        '
        Me.cmdWrite.Location = New System.Drawing.Point(176, 136)
        Me.cmdWrite.Name = "cmdWrite"
        Me.cmdWrite.Size = New System.Drawing.Size(158, 38)
        Me.cmdWrite.TabIndex = 5
        Me.cmdWrite.Text = "cmdWrite"
        Me.cmdWrite.UseVisualStyleBackColor = True
        '
        'cmdRead
        '
        Me.cmdRead.Location = New System.Drawing.Point(8, 136)
        Me.cmdRead.Name = "cmdRead"
        Me.cmdRead.Size = New System.Drawing.Size(158, 38)
        Me.cmdRead.TabIndex = 4
        Me.cmdRead.Text = "cmdRead"
        Me.cmdRead.UseVisualStyleBackColor = True
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.Color.Transparent
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Image = CType(resources.GetObject("pic.Image"), System.Drawing.Image)
        Me.pic.Location = New System.Drawing.Point(20, 24)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(32, 32)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic.TabIndex = 62
        Me.pic.TabStop = False
        '
        'txtHours
        '
        Me.txtHours.AutoFocus = False
        Me.txtHours.BackColor = System.Drawing.Color.Ivory
        Me.txtHours.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHours.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHours.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHours.HexLength = 0
        Me.txtHours.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
        Me.txtHours.Location = New System.Drawing.Point(192, 86)
        Me.txtHours.MaxLength = 2
        Me.txtHours.MaxValue = 0
        Me.txtHours.MinValue = 0
        Me.txtHours.Name = "txtHours"
        Me.txtHours.SelLength = 0
        Me.txtHours.SelStart = 0
        Me.txtHours.ShortcutsEnabled = False
        Me.txtHours.Size = New System.Drawing.Size(28, 20)
        Me.txtHours.TabIndex = 3
        Me.txtHours.ToolTipText = ""
        Me.txtHours.TrimText = False
        '
        'optHours
        '
        Me.optHours.Location = New System.Drawing.Point(60, 88)
        Me.optHours.Name = "optHours"
        Me.optHours.Size = New System.Drawing.Size(130, 16)
        Me.optHours.TabIndex = 2
        Me.optHours.TabStop = True
        Me.optHours.Text = "optHours"
        Me.optHours.UseVisualStyleBackColor = True
        '
        'optHhmm
        '
        Me.optHhmm.Location = New System.Drawing.Point(60, 66)
        Me.optHhmm.Name = "optHhmm"
        Me.optHhmm.Size = New System.Drawing.Size(130, 16)
        Me.optHhmm.TabIndex = 0
        Me.optHhmm.TabStop = True
        Me.optHhmm.Text = "optHhmm"
        Me.optHhmm.UseVisualStyleBackColor = True
        '
        'txtHhmm
        '
        Me.txtHhmm.AutoFocus = False
        Me.txtHhmm.BackColor = System.Drawing.Color.Ivory
        Me.txtHhmm.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHhmm.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHhmm.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHhmm.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHhmm.HexLength = 0
        Me.txtHhmm.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcTime
        Me.txtHhmm.Location = New System.Drawing.Point(192, 64)
        Me.txtHhmm.MaxLength = 5
        Me.txtHhmm.MaxValue = 0
        Me.txtHhmm.MinValue = 0
        Me.txtHhmm.Name = "txtHhmm"
        Me.txtHhmm.SelLength = 0
        Me.txtHhmm.SelStart = 0
        Me.txtHhmm.ShortcutsEnabled = False
        Me.txtHhmm.Size = New System.Drawing.Size(44, 20)
        Me.txtHhmm.TabIndex = 1
        Me.txtHhmm.ToolTipText = ""
        Me.txtHhmm.TrimText = False
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(188, 200)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(101, 28)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(78, 200)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(101, 28)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'validconfigF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(364, 236)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmX)
        Me.Controls.Add(Me.cmdEsc)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "validconfigF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "validconfigF"
        Me.frmX.ResumeLayout(False)
        Me.frmX.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents frmX As System.Windows.Forms.GroupBox
    Private WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents txtHours As cyvilor.ctrl_txt
    Friend WithEvents optHours As System.Windows.Forms.RadioButton
    Friend WithEvents optHhmm As System.Windows.Forms.RadioButton
    Friend WithEvents txtHhmm As cyvilor.ctrl_txt
    Friend WithEvents cmdWrite As System.Windows.Forms.Button
    Friend WithEvents cmdRead As System.Windows.Forms.Button
End Class
