<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fieldzuoF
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbTrsSNr = New galrarel.ctrl_cb()
        Me.lblTrsSNr = New System.Windows.Forms.Label()
        Me.lblCSVFields = New System.Windows.Forms.Label()
        Me.lblDBFields = New System.Windows.Forms.Label()
        Me.cbAbteilung = New galrarel.ctrl_cb()
        Me.lblAbteilung = New System.Windows.Forms.Label()
        Me.cbFunktion = New galrarel.ctrl_cb()
        Me.lblFunktion = New System.Windows.Forms.Label()
        Me.cbPersNum = New galrarel.ctrl_cb()
        Me.lblPersNum = New System.Windows.Forms.Label()
        Me.cbVorname = New galrarel.ctrl_cb()
        Me.lblVorname = New System.Windows.Forms.Label()
        Me.cbName = New galrarel.ctrl_cb()
        Me.lblName = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cbKartenNr = New galrarel.ctrl_cb()
        Me.lblKartenNr = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbKartenNr)
        Me.GroupBox1.Controls.Add(Me.lblKartenNr)
        Me.GroupBox1.Controls.Add(Me.cbTrsSNr)
        Me.GroupBox1.Controls.Add(Me.lblTrsSNr)
        Me.GroupBox1.Controls.Add(Me.lblCSVFields)
        Me.GroupBox1.Controls.Add(Me.lblDBFields)
        Me.GroupBox1.Controls.Add(Me.cbAbteilung)
        Me.GroupBox1.Controls.Add(Me.lblAbteilung)
        Me.GroupBox1.Controls.Add(Me.cbFunktion)
        Me.GroupBox1.Controls.Add(Me.lblFunktion)
        Me.GroupBox1.Controls.Add(Me.cbPersNum)
        Me.GroupBox1.Controls.Add(Me.lblPersNum)
        Me.GroupBox1.Controls.Add(Me.cbVorname)
        Me.GroupBox1.Controls.Add(Me.lblVorname)
        Me.GroupBox1.Controls.Add(Me.cbName)
        Me.GroupBox1.Controls.Add(Me.lblName)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(350, 258)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'cbTrsSNr
        '
        Me.cbTrsSNr.AutoFocus = False
        Me.cbTrsSNr.BackColor = System.Drawing.Color.Ivory
        Me.cbTrsSNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbTrsSNr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTrsSNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbTrsSNr.FormattingEnabled = True
        Me.cbTrsSNr.ListIndex = -1
        Me.cbTrsSNr.Location = New System.Drawing.Point(152, 222)
        Me.cbTrsSNr.Name = "cbTrsSNr"
        Me.cbTrsSNr.Size = New System.Drawing.Size(188, 21)
        Me.cbTrsSNr.TabIndex = 15
        Me.cbTrsSNr.ToolTipText = ""
        '
        'lblTrsSNr
        '
        Me.lblTrsSNr.ForeColor = System.Drawing.Color.DarkRed
        Me.lblTrsSNr.Location = New System.Drawing.Point(6, 221)
        Me.lblTrsSNr.Name = "lblTrsSNr"
        Me.lblTrsSNr.Size = New System.Drawing.Size(144, 22)
        Me.lblTrsSNr.TabIndex = 14
        Me.lblTrsSNr.Text = "lblTrsSNr"
        Me.lblTrsSNr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCSVFields
        '
        Me.lblCSVFields.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCSVFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblCSVFields.Location = New System.Drawing.Point(156, 18)
        Me.lblCSVFields.Name = "lblCSVFields"
        Me.lblCSVFields.Size = New System.Drawing.Size(176, 34)
        Me.lblCSVFields.TabIndex = 1
        Me.lblCSVFields.Text = "lblCSVFields"
        '
        'lblDBFields
        '
        Me.lblDBFields.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBFields.ForeColor = System.Drawing.Color.DarkRed
        Me.lblDBFields.Location = New System.Drawing.Point(6, 18)
        Me.lblDBFields.Name = "lblDBFields"
        Me.lblDBFields.Size = New System.Drawing.Size(144, 34)
        Me.lblDBFields.TabIndex = 0
        Me.lblDBFields.Text = "lblDBFields"
        Me.lblDBFields.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbAbteilung
        '
        Me.cbAbteilung.AutoFocus = False
        Me.cbAbteilung.BackColor = System.Drawing.Color.Ivory
        Me.cbAbteilung.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbAbteilung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAbteilung.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbAbteilung.FormattingEnabled = True
        Me.cbAbteilung.ListIndex = -1
        Me.cbAbteilung.Location = New System.Drawing.Point(152, 194)
        Me.cbAbteilung.Name = "cbAbteilung"
        Me.cbAbteilung.Size = New System.Drawing.Size(188, 21)
        Me.cbAbteilung.TabIndex = 13
        Me.cbAbteilung.ToolTipText = ""
        '
        'lblAbteilung
        '
        Me.lblAbteilung.ForeColor = System.Drawing.Color.DarkRed
        Me.lblAbteilung.Location = New System.Drawing.Point(6, 193)
        Me.lblAbteilung.Name = "lblAbteilung"
        Me.lblAbteilung.Size = New System.Drawing.Size(144, 22)
        Me.lblAbteilung.TabIndex = 12
        Me.lblAbteilung.Text = "lblAbteilung"
        Me.lblAbteilung.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbFunktion
        '
        Me.cbFunktion.AutoFocus = False
        Me.cbFunktion.BackColor = System.Drawing.Color.Ivory
        Me.cbFunktion.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbFunktion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFunktion.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbFunktion.FormattingEnabled = True
        Me.cbFunktion.ListIndex = -1
        Me.cbFunktion.Location = New System.Drawing.Point(152, 166)
        Me.cbFunktion.Name = "cbFunktion"
        Me.cbFunktion.Size = New System.Drawing.Size(188, 21)
        Me.cbFunktion.TabIndex = 11
        Me.cbFunktion.ToolTipText = ""
        '
        'lblFunktion
        '
        Me.lblFunktion.ForeColor = System.Drawing.Color.DarkRed
        Me.lblFunktion.Location = New System.Drawing.Point(6, 165)
        Me.lblFunktion.Name = "lblFunktion"
        Me.lblFunktion.Size = New System.Drawing.Size(144, 22)
        Me.lblFunktion.TabIndex = 10
        Me.lblFunktion.Text = "lblFunktion"
        Me.lblFunktion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbPersNum
        '
        Me.cbPersNum.AutoFocus = False
        Me.cbPersNum.BackColor = System.Drawing.Color.Ivory
        Me.cbPersNum.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbPersNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPersNum.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbPersNum.FormattingEnabled = True
        Me.cbPersNum.ListIndex = -1
        Me.cbPersNum.Location = New System.Drawing.Point(152, 138)
        Me.cbPersNum.Name = "cbPersNum"
        Me.cbPersNum.Size = New System.Drawing.Size(188, 21)
        Me.cbPersNum.TabIndex = 9
        Me.cbPersNum.ToolTipText = ""
        '
        'lblPersNum
        '
        Me.lblPersNum.ForeColor = System.Drawing.Color.DarkRed
        Me.lblPersNum.Location = New System.Drawing.Point(6, 137)
        Me.lblPersNum.Name = "lblPersNum"
        Me.lblPersNum.Size = New System.Drawing.Size(144, 22)
        Me.lblPersNum.TabIndex = 8
        Me.lblPersNum.Text = "lblPersNum"
        Me.lblPersNum.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbVorname
        '
        Me.cbVorname.AutoFocus = False
        Me.cbVorname.BackColor = System.Drawing.Color.Ivory
        Me.cbVorname.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbVorname.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbVorname.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbVorname.FormattingEnabled = True
        Me.cbVorname.ListIndex = -1
        Me.cbVorname.Location = New System.Drawing.Point(152, 82)
        Me.cbVorname.Name = "cbVorname"
        Me.cbVorname.Size = New System.Drawing.Size(188, 21)
        Me.cbVorname.TabIndex = 5
        Me.cbVorname.ToolTipText = ""
        '
        'lblVorname
        '
        Me.lblVorname.ForeColor = System.Drawing.Color.DarkRed
        Me.lblVorname.Location = New System.Drawing.Point(6, 81)
        Me.lblVorname.Name = "lblVorname"
        Me.lblVorname.Size = New System.Drawing.Size(144, 22)
        Me.lblVorname.TabIndex = 4
        Me.lblVorname.Text = "lblVorname"
        Me.lblVorname.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbName
        '
        Me.cbName.AutoFocus = False
        Me.cbName.BackColor = System.Drawing.Color.Ivory
        Me.cbName.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbName.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbName.FormattingEnabled = True
        Me.cbName.ListIndex = -1
        Me.cbName.Location = New System.Drawing.Point(152, 54)
        Me.cbName.Name = "cbName"
        Me.cbName.Size = New System.Drawing.Size(188, 21)
        Me.cbName.TabIndex = 3
        Me.cbName.ToolTipText = ""
        '
        'lblName
        '
        Me.lblName.ForeColor = System.Drawing.Color.DarkRed
        Me.lblName.Location = New System.Drawing.Point(6, 53)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(144, 22)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "lblName"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(182, 278)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(86, 24)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(274, 278)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(86, 24)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cbKartenNr
        '
        Me.cbKartenNr.AutoFocus = False
        Me.cbKartenNr.BackColor = System.Drawing.Color.Ivory
        Me.cbKartenNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbKartenNr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbKartenNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbKartenNr.FormattingEnabled = True
        Me.cbKartenNr.ListIndex = -1
        Me.cbKartenNr.Location = New System.Drawing.Point(152, 110)
        Me.cbKartenNr.Name = "cbKartenNr"
        Me.cbKartenNr.Size = New System.Drawing.Size(188, 21)
        Me.cbKartenNr.TabIndex = 7
        Me.cbKartenNr.ToolTipText = ""
        '
        'lblKartenNr
        '
        Me.lblKartenNr.ForeColor = System.Drawing.Color.DarkRed
        Me.lblKartenNr.Location = New System.Drawing.Point(6, 109)
        Me.lblKartenNr.Name = "lblKartenNr"
        Me.lblKartenNr.Size = New System.Drawing.Size(144, 22)
        Me.lblKartenNr.TabIndex = 6
        Me.lblKartenNr.Text = "lblKartenNr"
        Me.lblKartenNr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fieldzuoF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(369, 308)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fieldzuoF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fieldzuoF"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbName As galrarel.ctrl_cb
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblDBFields As System.Windows.Forms.Label
    Friend WithEvents cbAbteilung As galrarel.ctrl_cb
    Friend WithEvents lblAbteilung As System.Windows.Forms.Label
    Friend WithEvents cbFunktion As galrarel.ctrl_cb
    Friend WithEvents lblFunktion As System.Windows.Forms.Label
    Friend WithEvents cbPersNum As galrarel.ctrl_cb
    Friend WithEvents lblPersNum As System.Windows.Forms.Label
    Friend WithEvents cbVorname As galrarel.ctrl_cb
    Friend WithEvents lblVorname As System.Windows.Forms.Label
    Friend WithEvents lblCSVFields As System.Windows.Forms.Label
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents cbTrsSNr As galrarel.ctrl_cb
    Friend WithEvents lblTrsSNr As System.Windows.Forms.Label
    Friend WithEvents cbKartenNr As galrarel.ctrl_cb
    Friend WithEvents lblKartenNr As System.Windows.Forms.Label
End Class
