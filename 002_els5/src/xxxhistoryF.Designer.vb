<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xxxhistoryF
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lvHist As cyvilor.ctrl_lv
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents lblInfo As System.Windows.Forms.Label
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xxxhistoryF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvHist = New cyvilor.ctrl_lv
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.lblInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lvHist
        '
        Me.lvHist.AllowDrag = False
        Me.lvHist.AutoFocus = False
        Me.lvHist.BackColor = System.Drawing.Color.Ivory
        Me.lvHist.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvHist.DisableBackColorAutoSet = False
        Me.lvHist.DisplayFind = True
        Me.lvHist.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvHist.FullRowSelect = True
        Me.lvHist.HideSelection = False
        Me.lvHist.Icons = Nothing
        Me.lvHist.lKey = Nothing
        Me.lvHist.Location = New System.Drawing.Point(10, 30)
        Me.lvHist.Name = "lvHist"
        Me.lvHist.Size = New System.Drawing.Size(633, 205)
        Me.lvHist.SmallIcons = Nothing
        Me.lvHist.SortKey = -1
        Me.lvHist.TabIndex = 1
        Me.lvHist.ToolTipText = ""
        Me.lvHist.UseCompatibleStateImageBehavior = False
        Me.lvHist.View = System.Windows.Forms.View.Details
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(268, 244)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(121, 23)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(10, 10)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(633, 17)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "lblInfo"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'xxxhistoryF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(654, 275)
        Me.Controls.Add(Me.lvHist)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.lblInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "xxxhistoryF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "xxxhistoryF"
        Me.ResumeLayout(False)

    End Sub
End Class
