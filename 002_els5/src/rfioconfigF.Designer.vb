<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rfioconfigF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public WithEvents frmX As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.frmX = New System.Windows.Forms.GroupBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'frmX
        '
        Me.frmX.Location = New System.Drawing.Point(6, 4)
        Me.frmX.Name = "frmX"
        Me.frmX.Size = New System.Drawing.Size(320, 40)
        Me.frmX.TabIndex = 0
        Me.frmX.TabStop = False
        Me.frmX.Text = "frmX"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.Location = New System.Drawing.Point(58, 52)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(172, 52)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'rfioconfigF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(332, 86)
        Me.Controls.Add(Me.frmX)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "rfioconfigF"
        Me.ShowInTaskbar = False
        Me.Text = "rfioconfigF"
        Me.ResumeLayout(False)

    End Sub
End Class
