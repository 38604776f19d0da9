<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class captpsrvF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public WithEvents rtText1 As System.Windows.Forms.RichTextBox
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(captpsrvF))
        Me.rtText1 = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'rtText1
        '
        Me.rtText1.BackColor = System.Drawing.Color.White
        Me.rtText1.DetectUrls = False
        Me.rtText1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtText1.Location = New System.Drawing.Point(0, 0)
        Me.rtText1.Name = "rtText1"
        Me.rtText1.ReadOnly = True
        Me.rtText1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtText1.ShortcutsEnabled = False
        Me.rtText1.Size = New System.Drawing.Size(592, 300)
        Me.rtText1.TabIndex = 0
        Me.rtText1.Text = ""
        '
        'captpsrvF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(592, 300)
        Me.Controls.Add(Me.rtText1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "captpsrvF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "captpsrvF"
        Me.ResumeLayout(False)

    End Sub
End Class
