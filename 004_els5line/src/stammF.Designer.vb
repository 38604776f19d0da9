<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class stammF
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(stammF))
        Me.frmInfo = New System.Windows.Forms.GroupBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblZeit = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.picUser = New System.Windows.Forms.PictureBox()
        Me.lblDateTime = New System.Windows.Forms.Label()
        Me.frmInfo.SuspendLayout()
        CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmInfo
        '
        Me.frmInfo.BackColor = System.Drawing.Color.LightYellow
        Me.frmInfo.Controls.Add(Me.lblName)
        Me.frmInfo.Controls.Add(Me.lblZeit)
        Me.frmInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.frmInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmInfo.Location = New System.Drawing.Point(104, 10)
        Me.frmInfo.Name = "frmInfo"
        Me.frmInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmInfo.Size = New System.Drawing.Size(275, 124)
        Me.frmInfo.TabIndex = 1
        Me.frmInfo.TabStop = False
        Me.frmInfo.Text = "frmInfo"
        '
        'lblName
        '
        Me.lblName.BackColor = System.Drawing.SystemColors.Control
        Me.lblName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.Color.Blue
        Me.lblName.Location = New System.Drawing.Point(10, 18)
        Me.lblName.Name = "lblName"
        Me.lblName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblName.Size = New System.Drawing.Size(255, 73)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "lblName"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblZeit
        '
        Me.lblZeit.BackColor = System.Drawing.SystemColors.Control
        Me.lblZeit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZeit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZeit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblZeit.Location = New System.Drawing.Point(10, 92)
        Me.lblZeit.Name = "lblZeit"
        Me.lblZeit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZeit.Size = New System.Drawing.Size(255, 21)
        Me.lblZeit.TabIndex = 1
        Me.lblZeit.Text = "lblZeit"
        Me.lblZeit.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(196, 138)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(89, 27)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'picUser
        '
        Me.picUser.BackColor = System.Drawing.SystemColors.Control
        Me.picUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.picUser.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picUser.Image = CType(resources.GetObject("picUser.Image"), System.Drawing.Image)
        Me.picUser.Location = New System.Drawing.Point(8, 16)
        Me.picUser.Name = "picUser"
        Me.picUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picUser.Size = New System.Drawing.Size(90, 117)
        Me.picUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picUser.TabIndex = 2
        Me.picUser.TabStop = False
        Me.picUser.Visible = False
        '
        'lblDateTime
        '
        Me.lblDateTime.BackColor = System.Drawing.SystemColors.Control
        Me.lblDateTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDateTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDateTime.Location = New System.Drawing.Point(8, 144)
        Me.lblDateTime.Name = "lblDateTime"
        Me.lblDateTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDateTime.Size = New System.Drawing.Size(173, 17)
        Me.lblDateTime.TabIndex = 2
        Me.lblDateTime.Text = "lblDateTime"
        Me.lblDateTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'stammF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(390, 176)
        Me.ControlBox = False
        Me.Controls.Add(Me.frmInfo)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.picUser)
        Me.Controls.Add(Me.lblDateTime)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.ForeColor = System.Drawing.Color.Red
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "stammF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "stammF"
        Me.frmInfo.ResumeLayout(False)
        CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picUser As System.Windows.Forms.PictureBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblZeit As System.Windows.Forms.Label
    Friend WithEvents frmInfo As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
End Class
