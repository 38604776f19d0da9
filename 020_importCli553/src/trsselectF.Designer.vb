<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class trsselectF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(trsselectF))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkTrsMode = New System.Windows.Forms.CheckBox()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.chkReverse = New System.Windows.Forms.CheckBox()
        Me.rbHitagS = New System.Windows.Forms.RadioButton()
        Me.rbEM2 = New System.Windows.Forms.RadioButton()
        Me.rbEM1 = New System.Windows.Forms.RadioButton()
        Me.rbDeister3 = New System.Windows.Forms.RadioButton()
        Me.rbDeister2 = New System.Windows.Forms.RadioButton()
        Me.rbHitag2 = New System.Windows.Forms.RadioButton()
        Me.rbHitag1 = New System.Windows.Forms.RadioButton()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkTrsMode)
        Me.GroupBox1.Controls.Add(Me.Line1)
        Me.GroupBox1.Controls.Add(Me.chkReverse)
        Me.GroupBox1.Controls.Add(Me.rbHitagS)
        Me.GroupBox1.Controls.Add(Me.rbEM2)
        Me.GroupBox1.Controls.Add(Me.rbEM1)
        Me.GroupBox1.Controls.Add(Me.rbDeister3)
        Me.GroupBox1.Controls.Add(Me.rbDeister2)
        Me.GroupBox1.Controls.Add(Me.rbHitag2)
        Me.GroupBox1.Controls.Add(Me.rbHitag1)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(396, 192)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = false
        Me.GroupBox1.Text = "GroupBox1"
        '
        'chkTrsMode
        '
        Me.chkTrsMode.Image = CType(resources.GetObject("chkTrsMode.Image"),System.Drawing.Image)
        Me.chkTrsMode.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkTrsMode.Location = New System.Drawing.Point(25, 150)
        Me.chkTrsMode.Name = "chkTrsMode"
        Me.chkTrsMode.Size = New System.Drawing.Size(352, 24)
        Me.chkTrsMode.TabIndex = 9
        Me.chkTrsMode.Text = "chkTrsMode"
        Me.chkTrsMode.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkTrsMode.UseVisualStyleBackColor = true
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.Gray
        Me.Line1.Location = New System.Drawing.Point(18, 113)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(364, 1)
        Me.Line1.TabIndex = 8
        '
        'chkReverse
        '
        Me.chkReverse.Image = CType(resources.GetObject("chkReverse.Image"),System.Drawing.Image)
        Me.chkReverse.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkReverse.Location = New System.Drawing.Point(25, 124)
        Me.chkReverse.Name = "chkReverse"
        Me.chkReverse.Size = New System.Drawing.Size(352, 24)
        Me.chkReverse.TabIndex = 7
        Me.chkReverse.Text = "chkReverse"
        Me.chkReverse.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkReverse.UseVisualStyleBackColor = true
        '
        'rbHitagS
        '
        Me.rbHitagS.Image = CType(resources.GetObject("rbHitagS.Image"),System.Drawing.Image)
        Me.rbHitagS.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbHitagS.Location = New System.Drawing.Point(266, 22)
        Me.rbHitagS.Name = "rbHitagS"
        Me.rbHitagS.Size = New System.Drawing.Size(120, 24)
        Me.rbHitagS.TabIndex = 2
        Me.rbHitagS.TabStop = true
        Me.rbHitagS.Text = "rbHitagS"
        Me.rbHitagS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbHitagS.UseVisualStyleBackColor = true
        '
        'rbEM2
        '
        Me.rbEM2.Image = CType(resources.GetObject("rbEM2.Image"),System.Drawing.Image)
        Me.rbEM2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbEM2.Location = New System.Drawing.Point(204, 74)
        Me.rbEM2.Name = "rbEM2"
        Me.rbEM2.Size = New System.Drawing.Size(182, 24)
        Me.rbEM2.TabIndex = 6
        Me.rbEM2.TabStop = true
        Me.rbEM2.Text = "rbEM2"
        Me.rbEM2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbEM2.UseVisualStyleBackColor = true
        '
        'rbEM1
        '
        Me.rbEM1.Image = CType(resources.GetObject("rbEM1.Image"),System.Drawing.Image)
        Me.rbEM1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbEM1.Location = New System.Drawing.Point(18, 74)
        Me.rbEM1.Name = "rbEM1"
        Me.rbEM1.Size = New System.Drawing.Size(182, 24)
        Me.rbEM1.TabIndex = 5
        Me.rbEM1.TabStop = true
        Me.rbEM1.Text = "rbEM1"
        Me.rbEM1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbEM1.UseVisualStyleBackColor = true
        '
        'rbDeister3
        '
        Me.rbDeister3.Image = CType(resources.GetObject("rbDeister3.Image"),System.Drawing.Image)
        Me.rbDeister3.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbDeister3.Location = New System.Drawing.Point(204, 48)
        Me.rbDeister3.Name = "rbDeister3"
        Me.rbDeister3.Size = New System.Drawing.Size(182, 24)
        Me.rbDeister3.TabIndex = 4
        Me.rbDeister3.TabStop = true
        Me.rbDeister3.Text = "rbDeister3"
        Me.rbDeister3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbDeister3.UseVisualStyleBackColor = true
        '
        'rbDeister2
        '
        Me.rbDeister2.Image = CType(resources.GetObject("rbDeister2.Image"),System.Drawing.Image)
        Me.rbDeister2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbDeister2.Location = New System.Drawing.Point(18, 48)
        Me.rbDeister2.Name = "rbDeister2"
        Me.rbDeister2.Size = New System.Drawing.Size(182, 24)
        Me.rbDeister2.TabIndex = 3
        Me.rbDeister2.TabStop = true
        Me.rbDeister2.Text = "rbDeister2"
        Me.rbDeister2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbDeister2.UseVisualStyleBackColor = true
        '
        'rbHitag2
        '
        Me.rbHitag2.Image = CType(resources.GetObject("rbHitag2.Image"),System.Drawing.Image)
        Me.rbHitag2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbHitag2.Location = New System.Drawing.Point(142, 22)
        Me.rbHitag2.Name = "rbHitag2"
        Me.rbHitag2.Size = New System.Drawing.Size(120, 24)
        Me.rbHitag2.TabIndex = 1
        Me.rbHitag2.TabStop = true
        Me.rbHitag2.Text = "rbHitag2"
        Me.rbHitag2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbHitag2.UseVisualStyleBackColor = true
        '
        'rbHitag1
        '
        Me.rbHitag1.Image = CType(resources.GetObject("rbHitag1.Image"),System.Drawing.Image)
        Me.rbHitag1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbHitag1.Location = New System.Drawing.Point(18, 22)
        Me.rbHitag1.Name = "rbHitag1"
        Me.rbHitag1.Size = New System.Drawing.Size(120, 24)
        Me.rbHitag1.TabIndex = 0
        Me.rbHitag1.TabStop = true
        Me.rbHitag1.Text = "rbHitag1"
        Me.rbHitag1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbHitag1.UseVisualStyleBackColor = true
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(320, 210)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(86, 24)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = true
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(228, 210)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(86, 24)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = true
        '
        'trsselectF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(415, 239)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = true
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "trsselectF"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "trsselectF"
        Me.GroupBox1.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents rbHitag1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbHitag2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbEM2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbEM1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbDeister3 As System.Windows.Forms.RadioButton
    Friend WithEvents rbDeister2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbHitagS As System.Windows.Forms.RadioButton
    Friend WithEvents chkReverse As System.Windows.Forms.CheckBox
    Public WithEvents Line1 As System.Windows.Forms.Label
    Friend WithEvents chkTrsMode As System.Windows.Forms.CheckBox
End Class
