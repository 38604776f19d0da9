<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class abteilungF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public WithEvents frmFound As System.Windows.Forms.GroupBox
    Public WithEvents lstFound As cyvilor.ctrl_lst
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(abteilungF))
        Me.frmFound = New System.Windows.Forms.GroupBox
        Me.lstFound = New cyvilor.ctrl_lst
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.frmFound.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmFound
        '
        Me.frmFound.Controls.Add(Me.lstFound)
        Me.frmFound.Location = New System.Drawing.Point(4, 6)
        Me.frmFound.Name = "frmFound"
        Me.frmFound.Size = New System.Drawing.Size(265, 199)
        Me.frmFound.TabIndex = 1
        Me.frmFound.TabStop = False
        '
        'lstFound
        '
        Me.lstFound.BackColor = System.Drawing.Color.Ivory
        Me.lstFound.Location = New System.Drawing.Point(14, 22)
        Me.lstFound.Name = "lstFound"
        Me.lstFound.Size = New System.Drawing.Size(237, 160)
        Me.lstFound.Sorted = True
        Me.lstFound.TabIndex = 0
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(32, 218)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(142, 218)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'abteilungF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(275, 256)
        Me.Controls.Add(Me.frmFound)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "abteilungF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.frmFound.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
