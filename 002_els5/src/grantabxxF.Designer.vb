<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class grantabxxF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public WithEvents frm1 As System.Windows.Forms.GroupBox
    Public WithEvents fg1 As System.Windows.Forms.DataGridView
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.fg1 = New System.Windows.Forms.DataGridView
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.frm1.SuspendLayout()
        CType(Me.fg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.fg1)
        Me.frm1.Location = New System.Drawing.Point(6, 4)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(420, 260)
        Me.frm1.TabIndex = 0
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'fg1
        '
        Me.fg1.AllowUserToAddRows = False
        Me.fg1.AllowUserToDeleteRows = False
        Me.fg1.AllowUserToResizeRows = False
        Me.fg1.Location = New System.Drawing.Point(10, 20)
        Me.fg1.Name = "fg1"
        Me.fg1.RowHeadersVisible = False
        Me.fg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.fg1.Size = New System.Drawing.Size(400, 230)
        Me.fg1.TabIndex = 0
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(108, 272)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(222, 272)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'grantabxxF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(432, 306)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "grantabxxF"
        Me.ShowInTaskbar = False
        Me.Text = "grantabxxF"
        Me.frm1.ResumeLayout(False)
        CType(Me.fg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
