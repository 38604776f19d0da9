<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class listselF
#Region "Windows-Form-Desginer"
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdSetAll As System.Windows.Forms.Button
    Public WithEvents cmdUnSetAll As System.Windows.Forms.Button
    Public WithEvents lstSelect As System.Windows.Forms.CheckedListBox
    Public WithEvents frmSelect As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents lblCount As System.Windows.Forms.Label
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(listselF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmSelect = New System.Windows.Forms.GroupBox()
        Me.cmdSetAll = New System.Windows.Forms.Button()
        Me.cmdUnSetAll = New System.Windows.Forms.Button()
        Me.lstSelect = New System.Windows.Forms.CheckedListBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.frmSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmSelect
        '
        Me.frmSelect.BackColor = System.Drawing.SystemColors.Control
        Me.frmSelect.Controls.Add(Me.cmdSetAll)
        Me.frmSelect.Controls.Add(Me.cmdUnSetAll)
        Me.frmSelect.Controls.Add(Me.lstSelect)
        Me.frmSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSelect.Location = New System.Drawing.Point(4, 20)
        Me.frmSelect.Name = "frmSelect"
        Me.frmSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSelect.Size = New System.Drawing.Size(271, 201)
        Me.frmSelect.TabIndex = 0
        Me.frmSelect.TabStop = False
        Me.frmSelect.Text = "select"
        '
        'cmdSetAll
        '
        Me.cmdSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetAll.Location = New System.Drawing.Point(136, 174)
        Me.cmdSetAll.Name = "cmdSetAll"
        Me.cmdSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetAll.Size = New System.Drawing.Size(125, 20)
        Me.cmdSetAll.TabIndex = 3
        Me.cmdSetAll.TabStop = False
        Me.cmdSetAll.Text = "cmdSetAll"
        Me.cmdSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSetAll.UseVisualStyleBackColor = True
        '
        'cmdUnSetAll
        '
        Me.cmdUnSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUnSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnSetAll.Location = New System.Drawing.Point(10, 174)
        Me.cmdUnSetAll.Name = "cmdUnSetAll"
        Me.cmdUnSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnSetAll.Size = New System.Drawing.Size(125, 20)
        Me.cmdUnSetAll.TabIndex = 2
        Me.cmdUnSetAll.TabStop = False
        Me.cmdUnSetAll.Text = "cmdUnSetAll"
        Me.cmdUnSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUnSetAll.UseVisualStyleBackColor = True
        '
        'lstSelect
        '
        Me.lstSelect.BackColor = System.Drawing.SystemColors.Window
        Me.lstSelect.CheckOnClick = True
        Me.lstSelect.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSelect.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSelect.Location = New System.Drawing.Point(8, 18)
        Me.lstSelect.Name = "lstSelect"
        Me.lstSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSelect.Size = New System.Drawing.Size(255, 154)
        Me.lstSelect.TabIndex = 1
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(34, 232)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(146, 232)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 5
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'lblCount
        '
        Me.lblCount.BackColor = System.Drawing.SystemColors.Control
        Me.lblCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCount.Location = New System.Drawing.Point(162, 4)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCount.Size = New System.Drawing.Size(101, 15)
        Me.lblCount.TabIndex = 6
        Me.lblCount.Text = "lblCount"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblCount.UseMnemonic = False
        '
        'listselF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(281, 266)
        Me.Controls.Add(Me.frmSelect)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.lblCount)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "listselF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "listselF"
        Me.frmSelect.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
