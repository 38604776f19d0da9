<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class licenseF
#Region "Vom Windows Form-Designer generierter Code "
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents rtbLicense As Global.cyvilor.ctrl_rtb
    Friend WithEvents llblDatasheet As System.Windows.Forms.LinkLabel
    Friend WithEvents llblAGB As System.Windows.Forms.LinkLabel
    Friend WithEvents llblPrivacyPolicy As System.Windows.Forms.LinkLabel
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(licenseF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.rtbLicense = New Global.cyvilor.ctrl_rtb
        Me.llblDatasheet = New System.Windows.Forms.LinkLabel
        Me.llblAGB = New System.Windows.Forms.LinkLabel
        Me.llblPrivacyPolicy = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(322, 496)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(127, 27)
        Me.cmdEsc.TabIndex = 5
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(184, 496)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(127, 27)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'rtbLicense
        '
        Me.rtbLicense.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbLicense.BackColor = System.Drawing.Color.Ivory
        Me.rtbLicense.BackColorDefault = System.Drawing.Color.Ivory
        Me.rtbLicense.EditBackColor = System.Drawing.SystemColors.Window
        Me.rtbLicense.Location = New System.Drawing.Point(6, 6)
        Me.rtbLicense.Name = "rtbLicense"
        Me.rtbLicense.ReadOnly = True
        Me.rtbLicense.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbLicense.Size = New System.Drawing.Size(624, 462)
        Me.rtbLicense.TabIndex = 0
        Me.rtbLicense.Text = ""
        '
        'llblDatasheet
        '
        Me.llblDatasheet.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.llblDatasheet.AutoSize = True
        Me.llblDatasheet.Location = New System.Drawing.Point(208, 476)
        Me.llblDatasheet.Name = "llblDatasheet"
        Me.llblDatasheet.Size = New System.Drawing.Size(68, 13)
        Me.llblDatasheet.TabIndex = 2
        Me.llblDatasheet.TabStop = True
        Me.llblDatasheet.Text = "llblDatasheet"
        '
        'llblAGB
        '
        Me.llblAGB.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.llblAGB.AutoSize = True
        Me.llblAGB.Location = New System.Drawing.Point(372, 476)
        Me.llblAGB.Name = "llblAGB"
        Me.llblAGB.Size = New System.Drawing.Size(41, 13)
        Me.llblAGB.TabIndex = 3
        Me.llblAGB.TabStop = True
        Me.llblAGB.Text = "llblAGB"
        '
        'llblPrivacyPolicy
        '
        Me.llblPrivacyPolicy.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.llblPrivacyPolicy.AutoSize = True
        Me.llblPrivacyPolicy.Location = New System.Drawing.Point(52, 476)
        Me.llblPrivacyPolicy.Name = "llblPrivacyPolicy"
        Me.llblPrivacyPolicy.Size = New System.Drawing.Size(82, 13)
        Me.llblPrivacyPolicy.TabIndex = 1
        Me.llblPrivacyPolicy.TabStop = True
        Me.llblPrivacyPolicy.Text = "llblPrivacyPolicy"
        '
        'licenseF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(636, 530)
        Me.Controls.Add(Me.llblPrivacyPolicy)
        Me.Controls.Add(Me.llblAGB)
        Me.Controls.Add(Me.llblDatasheet)
        Me.Controls.Add(Me.rtbLicense)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "licenseF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "licenseF"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
