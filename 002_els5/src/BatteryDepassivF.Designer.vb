<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class BatteryDepassivF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BatteryDepassivF))
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.lblTitle = New System.Windows.Forms.Label
        Me.PanelTopLine = New System.Windows.Forms.Panel
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.PanelBottomLine = New System.Windows.Forms.Panel
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.cbWeekday1 = New cyvilor.ctrl_cb
        Me.lblWeekday1 = New System.Windows.Forms.Label
        Me.cbHour1 = New cyvilor.ctrl_cb
        Me.lblHour1 = New System.Windows.Forms.Label
        Me.chkSignaling1 = New System.Windows.Forms.CheckBox
        Me.chkServiceEvents1 = New System.Windows.Forms.CheckBox
        Me.frm2 = New System.Windows.Forms.GroupBox
        Me.cbWeekday2 = New cyvilor.ctrl_cb
        Me.lblWeekday2 = New System.Windows.Forms.Label
        Me.cbHour2 = New cyvilor.ctrl_cb
        Me.lblHour2 = New System.Windows.Forms.Label
        Me.chkSignaling2 = New System.Windows.Forms.CheckBox
        Me.chkServiceEvents2 = New System.Windows.Forms.CheckBox
        Me.frm3 = New System.Windows.Forms.GroupBox
        Me.cbWeekday3 = New cyvilor.ctrl_cb
        Me.lblWeekday3 = New System.Windows.Forms.Label
        Me.cbHour3 = New cyvilor.ctrl_cb
        Me.lblHour3 = New System.Windows.Forms.Label
        Me.chkSignaling3 = New System.Windows.Forms.CheckBox
        Me.chkServiceEvents3 = New System.Windows.Forms.CheckBox
        Me.frm4 = New System.Windows.Forms.GroupBox
        Me.cbWeekday4 = New cyvilor.ctrl_cb
        Me.lblWeekday4 = New System.Windows.Forms.Label
        Me.cbHour4 = New cyvilor.ctrl_cb
        Me.lblHour4 = New System.Windows.Forms.Label
        Me.chkSignaling4 = New System.Windows.Forms.CheckBox
        Me.chkServiceEvents4 = New System.Windows.Forms.CheckBox
        Me.PanelTop.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.frm1.SuspendLayout()
        Me.frm2.SuspendLayout()
        Me.frm3.SuspendLayout()
        Me.frm4.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.lblTitle)
        Me.PanelTop.Controls.Add(Me.PanelTopLine)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(552, 48)
        Me.PanelTop.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Window
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(27, 19)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(503, 25)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Title"
        '
        'PanelTopLine
        '
        Me.PanelTopLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.PanelTopLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelTopLine.Location = New System.Drawing.Point(0, 47)
        Me.PanelTopLine.Name = "PanelTopLine"
        Me.PanelTopLine.Size = New System.Drawing.Size(552, 1)
        Me.PanelTopLine.TabIndex = 1
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.btnSave)
        Me.PanelBottom.Controls.Add(Me.btnBack)
        Me.PanelBottom.Controls.Add(Me.PanelBottomLine)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 321)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(552, 48)
        Me.PanelBottom.TabIndex = 5
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSave.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.Black
        Me.btnSave.Location = New System.Drawing.Point(292, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSave.Size = New System.Drawing.Size(129, 33)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "save"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnBack.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBack.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack.ForeColor = System.Drawing.Color.Black
        Me.btnBack.Location = New System.Drawing.Point(426, 8)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnBack.Size = New System.Drawing.Size(100, 33)
        Me.btnBack.TabIndex = 2
        Me.btnBack.Text = "back"
        Me.btnBack.UseVisualStyleBackColor = False
        '
        'PanelBottomLine
        '
        Me.PanelBottomLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.PanelBottomLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBottomLine.Location = New System.Drawing.Point(0, 0)
        Me.PanelBottomLine.Name = "PanelBottomLine"
        Me.PanelBottomLine.Size = New System.Drawing.Size(552, 1)
        Me.PanelBottomLine.TabIndex = 0
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.cbWeekday1)
        Me.frm1.Controls.Add(Me.lblWeekday1)
        Me.frm1.Controls.Add(Me.cbHour1)
        Me.frm1.Controls.Add(Me.lblHour1)
        Me.frm1.Controls.Add(Me.chkSignaling1)
        Me.frm1.Controls.Add(Me.chkServiceEvents1)
        Me.frm1.Location = New System.Drawing.Point(18, 62)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(250, 120)
        Me.frm1.TabIndex = 1
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'cbWeekday1
        '
        Me.cbWeekday1.AutoFocus = False
        Me.cbWeekday1.BackColor = System.Drawing.Color.Ivory
        Me.cbWeekday1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbWeekday1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbWeekday1.FormattingEnabled = True
        Me.cbWeekday1.ListIndex = -1
        Me.cbWeekday1.Location = New System.Drawing.Point(180, 88)
        Me.cbWeekday1.Name = "cbWeekday1"
        Me.cbWeekday1.Size = New System.Drawing.Size(52, 21)
        Me.cbWeekday1.TabIndex = 5
        Me.cbWeekday1.ToolTipText = ""
        '
        'lblWeekday1
        '
        Me.lblWeekday1.Location = New System.Drawing.Point(18, 88)
        Me.lblWeekday1.Name = "lblWeekday1"
        Me.lblWeekday1.Size = New System.Drawing.Size(160, 20)
        Me.lblWeekday1.TabIndex = 4
        Me.lblWeekday1.Text = "lblWeekday1"
        Me.lblWeekday1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbHour1
        '
        Me.cbHour1.AutoFocus = False
        Me.cbHour1.BackColor = System.Drawing.Color.Ivory
        Me.cbHour1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbHour1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbHour1.FormattingEnabled = True
        Me.cbHour1.ListIndex = -1
        Me.cbHour1.Location = New System.Drawing.Point(180, 66)
        Me.cbHour1.Name = "cbHour1"
        Me.cbHour1.Size = New System.Drawing.Size(52, 21)
        Me.cbHour1.TabIndex = 3
        Me.cbHour1.ToolTipText = ""
        '
        'lblHour1
        '
        Me.lblHour1.Location = New System.Drawing.Point(18, 66)
        Me.lblHour1.Name = "lblHour1"
        Me.lblHour1.Size = New System.Drawing.Size(160, 20)
        Me.lblHour1.TabIndex = 2
        Me.lblHour1.Text = "lblHour1"
        Me.lblHour1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSignaling1
        '
        Me.chkSignaling1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSignaling1.Location = New System.Drawing.Point(14, 44)
        Me.chkSignaling1.Name = "chkSignaling1"
        Me.chkSignaling1.Size = New System.Drawing.Size(180, 20)
        Me.chkSignaling1.TabIndex = 1
        Me.chkSignaling1.Text = "chkSignaling1"
        Me.chkSignaling1.UseVisualStyleBackColor = True
        '
        'chkServiceEvents1
        '
        Me.chkServiceEvents1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkServiceEvents1.Location = New System.Drawing.Point(14, 22)
        Me.chkServiceEvents1.Name = "chkServiceEvents1"
        Me.chkServiceEvents1.Size = New System.Drawing.Size(180, 20)
        Me.chkServiceEvents1.TabIndex = 0
        Me.chkServiceEvents1.Text = "chkServiceEvents1"
        Me.chkServiceEvents1.UseVisualStyleBackColor = True
        '
        'frm2
        '
        Me.frm2.Controls.Add(Me.cbWeekday2)
        Me.frm2.Controls.Add(Me.lblWeekday2)
        Me.frm2.Controls.Add(Me.cbHour2)
        Me.frm2.Controls.Add(Me.lblHour2)
        Me.frm2.Controls.Add(Me.chkSignaling2)
        Me.frm2.Controls.Add(Me.chkServiceEvents2)
        Me.frm2.Location = New System.Drawing.Point(276, 62)
        Me.frm2.Name = "frm2"
        Me.frm2.Size = New System.Drawing.Size(250, 120)
        Me.frm2.TabIndex = 2
        Me.frm2.TabStop = False
        Me.frm2.Text = "frm2"
        '
        'cbWeekday2
        '
        Me.cbWeekday2.AutoFocus = False
        Me.cbWeekday2.BackColor = System.Drawing.Color.Ivory
        Me.cbWeekday2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbWeekday2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbWeekday2.FormattingEnabled = True
        Me.cbWeekday2.ListIndex = -1
        Me.cbWeekday2.Location = New System.Drawing.Point(180, 88)
        Me.cbWeekday2.Name = "cbWeekday2"
        Me.cbWeekday2.Size = New System.Drawing.Size(52, 21)
        Me.cbWeekday2.TabIndex = 5
        Me.cbWeekday2.ToolTipText = ""
        '
        'lblWeekday2
        '
        Me.lblWeekday2.Location = New System.Drawing.Point(18, 88)
        Me.lblWeekday2.Name = "lblWeekday2"
        Me.lblWeekday2.Size = New System.Drawing.Size(160, 20)
        Me.lblWeekday2.TabIndex = 4
        Me.lblWeekday2.Text = "lblWeekday2"
        Me.lblWeekday2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbHour2
        '
        Me.cbHour2.AutoFocus = False
        Me.cbHour2.BackColor = System.Drawing.Color.Ivory
        Me.cbHour2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbHour2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbHour2.FormattingEnabled = True
        Me.cbHour2.ListIndex = -1
        Me.cbHour2.Location = New System.Drawing.Point(180, 66)
        Me.cbHour2.Name = "cbHour2"
        Me.cbHour2.Size = New System.Drawing.Size(52, 21)
        Me.cbHour2.TabIndex = 3
        Me.cbHour2.ToolTipText = ""
        '
        'lblHour2
        '
        Me.lblHour2.Location = New System.Drawing.Point(18, 66)
        Me.lblHour2.Name = "lblHour2"
        Me.lblHour2.Size = New System.Drawing.Size(160, 20)
        Me.lblHour2.TabIndex = 2
        Me.lblHour2.Text = "lblHour2"
        Me.lblHour2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSignaling2
        '
        Me.chkSignaling2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSignaling2.Location = New System.Drawing.Point(14, 44)
        Me.chkSignaling2.Name = "chkSignaling2"
        Me.chkSignaling2.Size = New System.Drawing.Size(180, 20)
        Me.chkSignaling2.TabIndex = 1
        Me.chkSignaling2.Text = "chkSignaling2"
        Me.chkSignaling2.UseVisualStyleBackColor = True
        '
        'chkServiceEvents2
        '
        Me.chkServiceEvents2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkServiceEvents2.Location = New System.Drawing.Point(14, 22)
        Me.chkServiceEvents2.Name = "chkServiceEvents2"
        Me.chkServiceEvents2.Size = New System.Drawing.Size(180, 20)
        Me.chkServiceEvents2.TabIndex = 0
        Me.chkServiceEvents2.Text = "chkServiceEvents2"
        Me.chkServiceEvents2.UseVisualStyleBackColor = True
        '
        'frm3
        '
        Me.frm3.Controls.Add(Me.cbWeekday3)
        Me.frm3.Controls.Add(Me.lblWeekday3)
        Me.frm3.Controls.Add(Me.cbHour3)
        Me.frm3.Controls.Add(Me.lblHour3)
        Me.frm3.Controls.Add(Me.chkSignaling3)
        Me.frm3.Controls.Add(Me.chkServiceEvents3)
        Me.frm3.Location = New System.Drawing.Point(18, 188)
        Me.frm3.Name = "frm3"
        Me.frm3.Size = New System.Drawing.Size(250, 120)
        Me.frm3.TabIndex = 3
        Me.frm3.TabStop = False
        Me.frm3.Text = "frm3"
        '
        'cbWeekday3
        '
        Me.cbWeekday3.AutoFocus = False
        Me.cbWeekday3.BackColor = System.Drawing.Color.Ivory
        Me.cbWeekday3.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbWeekday3.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbWeekday3.FormattingEnabled = True
        Me.cbWeekday3.ListIndex = -1
        Me.cbWeekday3.Location = New System.Drawing.Point(180, 88)
        Me.cbWeekday3.Name = "cbWeekday3"
        Me.cbWeekday3.Size = New System.Drawing.Size(52, 21)
        Me.cbWeekday3.TabIndex = 5
        Me.cbWeekday3.ToolTipText = ""
        '
        'lblWeekday3
        '
        Me.lblWeekday3.Location = New System.Drawing.Point(18, 88)
        Me.lblWeekday3.Name = "lblWeekday3"
        Me.lblWeekday3.Size = New System.Drawing.Size(160, 20)
        Me.lblWeekday3.TabIndex = 4
        Me.lblWeekday3.Text = "lblWeekday3"
        Me.lblWeekday3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbHour3
        '
        Me.cbHour3.AutoFocus = False
        Me.cbHour3.BackColor = System.Drawing.Color.Ivory
        Me.cbHour3.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbHour3.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbHour3.FormattingEnabled = True
        Me.cbHour3.ListIndex = -1
        Me.cbHour3.Location = New System.Drawing.Point(180, 66)
        Me.cbHour3.Name = "cbHour3"
        Me.cbHour3.Size = New System.Drawing.Size(52, 21)
        Me.cbHour3.TabIndex = 3
        Me.cbHour3.ToolTipText = ""
        '
        'lblHour3
        '
        Me.lblHour3.Location = New System.Drawing.Point(18, 66)
        Me.lblHour3.Name = "lblHour3"
        Me.lblHour3.Size = New System.Drawing.Size(160, 20)
        Me.lblHour3.TabIndex = 2
        Me.lblHour3.Text = "lblHour3"
        Me.lblHour3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSignaling3
        '
        Me.chkSignaling3.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSignaling3.Location = New System.Drawing.Point(14, 44)
        Me.chkSignaling3.Name = "chkSignaling3"
        Me.chkSignaling3.Size = New System.Drawing.Size(180, 20)
        Me.chkSignaling3.TabIndex = 1
        Me.chkSignaling3.Text = "chkSignaling3"
        Me.chkSignaling3.UseVisualStyleBackColor = True
        '
        'chkServiceEvents3
        '
        Me.chkServiceEvents3.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkServiceEvents3.Location = New System.Drawing.Point(14, 22)
        Me.chkServiceEvents3.Name = "chkServiceEvents3"
        Me.chkServiceEvents3.Size = New System.Drawing.Size(180, 20)
        Me.chkServiceEvents3.TabIndex = 0
        Me.chkServiceEvents3.Text = "chkServiceEvents3"
        Me.chkServiceEvents3.UseVisualStyleBackColor = True
        '
        'frm4
        '
        Me.frm4.Controls.Add(Me.cbWeekday4)
        Me.frm4.Controls.Add(Me.lblWeekday4)
        Me.frm4.Controls.Add(Me.cbHour4)
        Me.frm4.Controls.Add(Me.lblHour4)
        Me.frm4.Controls.Add(Me.chkSignaling4)
        Me.frm4.Controls.Add(Me.chkServiceEvents4)
        Me.frm4.Location = New System.Drawing.Point(276, 188)
        Me.frm4.Name = "frm4"
        Me.frm4.Size = New System.Drawing.Size(250, 120)
        Me.frm4.TabIndex = 4
        Me.frm4.TabStop = False
        Me.frm4.Text = "frm4"
        '
        'cbWeekday4
        '
        Me.cbWeekday4.AutoFocus = False
        Me.cbWeekday4.BackColor = System.Drawing.Color.Ivory
        Me.cbWeekday4.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbWeekday4.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbWeekday4.FormattingEnabled = True
        Me.cbWeekday4.ListIndex = -1
        Me.cbWeekday4.Location = New System.Drawing.Point(180, 88)
        Me.cbWeekday4.Name = "cbWeekday4"
        Me.cbWeekday4.Size = New System.Drawing.Size(52, 21)
        Me.cbWeekday4.TabIndex = 5
        Me.cbWeekday4.ToolTipText = ""
        '
        'lblWeekday4
        '
        Me.lblWeekday4.Location = New System.Drawing.Point(18, 88)
        Me.lblWeekday4.Name = "lblWeekday4"
        Me.lblWeekday4.Size = New System.Drawing.Size(160, 20)
        Me.lblWeekday4.TabIndex = 4
        Me.lblWeekday4.Text = "lblWeekday4"
        Me.lblWeekday4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbHour4
        '
        Me.cbHour4.AutoFocus = False
        Me.cbHour4.BackColor = System.Drawing.Color.Ivory
        Me.cbHour4.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbHour4.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbHour4.FormattingEnabled = True
        Me.cbHour4.ListIndex = -1
        Me.cbHour4.Location = New System.Drawing.Point(180, 66)
        Me.cbHour4.Name = "cbHour4"
        Me.cbHour4.Size = New System.Drawing.Size(52, 21)
        Me.cbHour4.TabIndex = 3
        Me.cbHour4.ToolTipText = ""
        '
        'lblHour4
        '
        Me.lblHour4.Location = New System.Drawing.Point(18, 66)
        Me.lblHour4.Name = "lblHour4"
        Me.lblHour4.Size = New System.Drawing.Size(160, 20)
        Me.lblHour4.TabIndex = 2
        Me.lblHour4.Text = "lblHour4"
        Me.lblHour4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSignaling4
        '
        Me.chkSignaling4.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSignaling4.Location = New System.Drawing.Point(14, 44)
        Me.chkSignaling4.Name = "chkSignaling4"
        Me.chkSignaling4.Size = New System.Drawing.Size(180, 20)
        Me.chkSignaling4.TabIndex = 1
        Me.chkSignaling4.Text = "chkSignaling4"
        Me.chkSignaling4.UseVisualStyleBackColor = True
        '
        'chkServiceEvents4
        '
        Me.chkServiceEvents4.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkServiceEvents4.Location = New System.Drawing.Point(14, 22)
        Me.chkServiceEvents4.Name = "chkServiceEvents4"
        Me.chkServiceEvents4.Size = New System.Drawing.Size(180, 20)
        Me.chkServiceEvents4.TabIndex = 0
        Me.chkServiceEvents4.Text = "chkServiceEvents4"
        Me.chkServiceEvents4.UseVisualStyleBackColor = True
        '
        'BatteryDepassivF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnBack
        Me.ClientSize = New System.Drawing.Size(552, 369)
        Me.Controls.Add(Me.frm4)
        Me.Controls.Add(Me.frm3)
        Me.Controls.Add(Me.frm2)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BatteryDepassivF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "BatteryDepassivF"
        Me.PanelTop.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.frm1.ResumeLayout(False)
        Me.frm2.ResumeLayout(False)
        Me.frm3.ResumeLayout(False)
        Me.frm4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents PanelTopLine As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelBottomLine As System.Windows.Forms.Panel
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Public WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents chkSignaling1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkServiceEvents1 As System.Windows.Forms.CheckBox
    Friend WithEvents cbHour1 As cyvilor.ctrl_cb
    Friend WithEvents lblHour1 As System.Windows.Forms.Label
    Friend WithEvents cbWeekday1 As cyvilor.ctrl_cb
    Friend WithEvents lblWeekday1 As System.Windows.Forms.Label
    Friend WithEvents frm2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWeekday2 As cyvilor.ctrl_cb
    Friend WithEvents lblWeekday2 As System.Windows.Forms.Label
    Friend WithEvents cbHour2 As cyvilor.ctrl_cb
    Friend WithEvents lblHour2 As System.Windows.Forms.Label
    Friend WithEvents chkSignaling2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkServiceEvents2 As System.Windows.Forms.CheckBox
    Friend WithEvents frm3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWeekday3 As cyvilor.ctrl_cb
    Friend WithEvents lblWeekday3 As System.Windows.Forms.Label
    Friend WithEvents cbHour3 As cyvilor.ctrl_cb
    Friend WithEvents lblHour3 As System.Windows.Forms.Label
    Friend WithEvents chkSignaling3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkServiceEvents3 As System.Windows.Forms.CheckBox
    Friend WithEvents frm4 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWeekday4 As cyvilor.ctrl_cb
    Friend WithEvents lblWeekday4 As System.Windows.Forms.Label
    Friend WithEvents cbHour4 As cyvilor.ctrl_cb
    Friend WithEvents lblHour4 As System.Windows.Forms.Label
    Friend WithEvents chkSignaling4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkServiceEvents4 As System.Windows.Forms.CheckBox
    Public WithEvents btnSave As System.Windows.Forms.Button
End Class
