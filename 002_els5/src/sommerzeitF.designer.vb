<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sommerzeitF
#Region "Windows Form Designer generated code "
    Inherits System.Windows.Forms.Form
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents _txtEdit_1 As cyvilor.ctrl_txt
	Public WithEvents _txtEdit_2 As cyvilor.ctrl_txt
	Public WithEvents _txtEdit_0 As cyvilor.ctrl_txt
    Public WithEvents picUser As System.Windows.Forms.PictureBox
    Public WithEvents _lblEdit_4 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_3 As System.Windows.Forms.Label
    Public WithEvents lblChanged As System.Windows.Forms.Label
    Public WithEvents _lblEdit_2 As System.Windows.Forms.Label
    Public WithEvents lblLastChanged As System.Windows.Forms.Label
    Public WithEvents _lblEdit_1 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_0 As System.Windows.Forms.Label
	

	Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sommerzeitF))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.Frame2 = New System.Windows.Forms.GroupBox
    Me.cmdOk = New System.Windows.Forms.Button
    Me.cmdEsc = New System.Windows.Forms.Button
    Me.Frame1 = New System.Windows.Forms.GroupBox
    Me.lblAction = New System.Windows.Forms.Label
    Me._txtEdit_1 = New cyvilor.ctrl_txt
    Me._txtEdit_2 = New cyvilor.ctrl_txt
    Me._txtEdit_0 = New cyvilor.ctrl_txt
    Me.picUser = New System.Windows.Forms.PictureBox
    Me._lblEdit_4 = New System.Windows.Forms.Label
    Me._lblEdit_3 = New System.Windows.Forms.Label
    Me.lblChanged = New System.Windows.Forms.Label
    Me._lblEdit_2 = New System.Windows.Forms.Label
    Me.lblLastChanged = New System.Windows.Forms.Label
    Me._lblEdit_1 = New System.Windows.Forms.Label
    Me._lblEdit_0 = New System.Windows.Forms.Label
    Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
    Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
    Me.Frame2.SuspendLayout()
    Me.Frame1.SuspendLayout()
    CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Frame2
    '
    Me.Frame2.BackColor = System.Drawing.SystemColors.Control
    Me.Frame2.Controls.Add(Me.cmdOk)
    Me.Frame2.Controls.Add(Me.cmdEsc)
    Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Frame2.Location = New System.Drawing.Point(4, 124)
    Me.Frame2.Name = "Frame2"
    Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Frame2.Size = New System.Drawing.Size(419, 55)
    Me.Frame2.TabIndex = 6
    Me.Frame2.TabStop = False
    Me.Frame2.Text = "Frame2"
    '
    'cmdOk
    '
    Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
    Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdOk.Location = New System.Drawing.Point(100, 18)
    Me.cmdOk.Name = "cmdOk"
    Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdOk.Size = New System.Drawing.Size(101, 25)
    Me.cmdOk.TabIndex = 0
    Me.cmdOk.Text = "cmdOk"
    Me.cmdOk.UseVisualStyleBackColor = True
    '
    'cmdEsc
    '
    Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
    Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
    Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdEsc.Location = New System.Drawing.Point(218, 18)
    Me.cmdEsc.Name = "cmdEsc"
    Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
    Me.cmdEsc.TabIndex = 1
    Me.cmdEsc.Text = "cmdEsc"
    Me.cmdEsc.UseVisualStyleBackColor = True
    '
    'Frame1
    '
    Me.Frame1.BackColor = System.Drawing.SystemColors.Control
    Me.Frame1.Controls.Add(Me.lblAction)
    Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Frame1.Location = New System.Drawing.Point(4, 4)
    Me.Frame1.Name = "Frame1"
    Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Frame1.Size = New System.Drawing.Size(419, 31)
    Me.Frame1.TabIndex = 7
    Me.Frame1.TabStop = False
    Me.Frame1.Text = "Frame1"
    '
    'lblAction
    '
    Me.lblAction.BackColor = System.Drawing.SystemColors.Control
    Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAction.Location = New System.Drawing.Point(8, 12)
    Me.lblAction.Name = "lblAction"
    Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblAction.Size = New System.Drawing.Size(405, 15)
    Me.lblAction.TabIndex = 0
    Me.lblAction.Text = "lblAction"
    Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
    Me.lblAction.UseMnemonic = False
    '
    '_txtEdit_1
    '
    Me._txtEdit_1.AutoFocus = False
    Me._txtEdit_1.BackColor = System.Drawing.Color.Ivory
    Me._txtEdit_1.BackColorDefault = System.Drawing.Color.Ivory
    Me._txtEdit_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
    Me._txtEdit_1.EditBackColor = System.Drawing.SystemColors.Window
    Me._txtEdit_1.ErrorForeColor = System.Drawing.Color.Red
    Me._txtEdit_1.HexLength = 0
    Me.txtEdit.SetIndex(Me._txtEdit_1, CType(1, Short))
    Me._txtEdit_1.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
    Me._txtEdit_1.Location = New System.Drawing.Point(168, 70)
    Me._txtEdit_1.MaxLength = 10
    Me._txtEdit_1.MaxValue = 0
    Me._txtEdit_1.MinValue = 0
    Me._txtEdit_1.Name = "_txtEdit_1"
    Me._txtEdit_1.SelLength = 0
    Me._txtEdit_1.SelStart = 0
    Me._txtEdit_1.Size = New System.Drawing.Size(75, 20)
    Me._txtEdit_1.TabIndex = 1
    Me._txtEdit_1.ToolTipText = ""
    Me._txtEdit_1.TrimText = False
    '
    '_txtEdit_2
    '
    Me._txtEdit_2.AutoFocus = False
    Me._txtEdit_2.BackColor = System.Drawing.Color.Ivory
    Me._txtEdit_2.BackColorDefault = System.Drawing.Color.Ivory
    Me._txtEdit_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
    Me._txtEdit_2.EditBackColor = System.Drawing.SystemColors.Window
    Me._txtEdit_2.ErrorForeColor = System.Drawing.Color.Red
    Me._txtEdit_2.HexLength = 0
    Me.txtEdit.SetIndex(Me._txtEdit_2, CType(2, Short))
    Me._txtEdit_2.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
    Me._txtEdit_2.Location = New System.Drawing.Point(168, 94)
    Me._txtEdit_2.MaxLength = 10
    Me._txtEdit_2.MaxValue = 0
    Me._txtEdit_2.MinValue = 0
    Me._txtEdit_2.Name = "_txtEdit_2"
    Me._txtEdit_2.SelLength = 0
    Me._txtEdit_2.SelStart = 0
    Me._txtEdit_2.Size = New System.Drawing.Size(75, 20)
    Me._txtEdit_2.TabIndex = 4
    Me._txtEdit_2.ToolTipText = ""
    Me._txtEdit_2.TrimText = False
    '
    '_txtEdit_0
    '
    Me._txtEdit_0.AutoFocus = False
    Me._txtEdit_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
    Me._txtEdit_0.BackColorDefault = System.Drawing.Color.Ivory
    Me._txtEdit_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
    Me._txtEdit_0.EditBackColor = System.Drawing.SystemColors.Window
    Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
    Me._txtEdit_0.HexLength = 0
    Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
    Me._txtEdit_0.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
    Me._txtEdit_0.Location = New System.Drawing.Point(168, 46)
    Me._txtEdit_0.MaxValue = 0
    Me._txtEdit_0.MinValue = 0
    Me._txtEdit_0.Name = "_txtEdit_0"
    Me._txtEdit_0.ReadOnly = True
    Me._txtEdit_0.SelLength = 0
    Me._txtEdit_0.SelStart = 0
    Me._txtEdit_0.Size = New System.Drawing.Size(35, 20)
    Me._txtEdit_0.TabIndex = 9
    Me._txtEdit_0.ToolTipText = ""
    Me._txtEdit_0.TrimText = False
    Me._txtEdit_0.Visible = False
    '
    'picUser
    '
    Me.picUser.BackColor = System.Drawing.SystemColors.Control
    Me.picUser.Cursor = System.Windows.Forms.Cursors.Default
    Me.picUser.ForeColor = System.Drawing.SystemColors.ControlText
    Me.picUser.Image = CType(resources.GetObject("picUser.Image"), System.Drawing.Image)
    Me.picUser.Location = New System.Drawing.Point(10, 50)
    Me.picUser.Name = "picUser"
    Me.picUser.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.picUser.Size = New System.Drawing.Size(37, 37)
    Me.picUser.TabIndex = 5
    Me.picUser.TabStop = False
    '
    '_lblEdit_4
    '
    Me._lblEdit_4.BackColor = System.Drawing.SystemColors.Control
    Me._lblEdit_4.Cursor = System.Windows.Forms.Cursors.Default
    Me._lblEdit_4.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblEdit.SetIndex(Me._lblEdit_4, CType(4, Short))
    Me._lblEdit_4.Location = New System.Drawing.Point(246, 97)
    Me._lblEdit_4.Name = "_lblEdit_4"
    Me._lblEdit_4.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._lblEdit_4.Size = New System.Drawing.Size(73, 17)
    Me._lblEdit_4.TabIndex = 5
    Me._lblEdit_4.Text = "lblEdit(4)"
    Me._lblEdit_4.UseMnemonic = False
    '
    '_lblEdit_3
    '
    Me._lblEdit_3.BackColor = System.Drawing.SystemColors.Control
    Me._lblEdit_3.Cursor = System.Windows.Forms.Cursors.Default
    Me._lblEdit_3.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblEdit.SetIndex(Me._lblEdit_3, CType(3, Short))
    Me._lblEdit_3.Location = New System.Drawing.Point(246, 73)
    Me._lblEdit_3.Name = "_lblEdit_3"
    Me._lblEdit_3.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._lblEdit_3.Size = New System.Drawing.Size(73, 17)
    Me._lblEdit_3.TabIndex = 2
    Me._lblEdit_3.Text = "lblEdit(3)"
    Me._lblEdit_3.UseMnemonic = False
    '
    'lblChanged
    '
    Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
    Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblChanged.ForeColor = System.Drawing.Color.Black
    Me.lblChanged.Location = New System.Drawing.Point(208, 42)
    Me.lblChanged.Name = "lblChanged"
    Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblChanged.Size = New System.Drawing.Size(115, 27)
    Me.lblChanged.TabIndex = 10
    Me.lblChanged.Text = "changed"
    Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
    Me.lblChanged.UseMnemonic = False
    '
    '_lblEdit_2
    '
    Me._lblEdit_2.BackColor = System.Drawing.SystemColors.Control
    Me._lblEdit_2.Cursor = System.Windows.Forms.Cursors.Default
    Me._lblEdit_2.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblEdit.SetIndex(Me._lblEdit_2, CType(2, Short))
    Me._lblEdit_2.Location = New System.Drawing.Point(10, 97)
    Me._lblEdit_2.Name = "_lblEdit_2"
    Me._lblEdit_2.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._lblEdit_2.Size = New System.Drawing.Size(153, 17)
    Me._lblEdit_2.TabIndex = 3
    Me._lblEdit_2.Text = "lblEdit(2)"
    Me._lblEdit_2.TextAlign = System.Drawing.ContentAlignment.TopRight
    Me._lblEdit_2.UseMnemonic = False
    '
    'lblLastChanged
    '
    Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
    Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblLastChanged.Location = New System.Drawing.Point(326, 42)
    Me.lblLastChanged.Name = "lblLastChanged"
    Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblLastChanged.Size = New System.Drawing.Size(103, 27)
    Me.lblLastChanged.TabIndex = 11
    Me.lblLastChanged.Text = "lastchanged"
    Me.lblLastChanged.UseMnemonic = False
    '
    '_lblEdit_1
    '
    Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
    Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
    Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
    Me._lblEdit_1.Location = New System.Drawing.Point(50, 73)
    Me._lblEdit_1.Name = "_lblEdit_1"
    Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._lblEdit_1.Size = New System.Drawing.Size(113, 17)
    Me._lblEdit_1.TabIndex = 0
    Me._lblEdit_1.Text = "lblEdit(1)"
    Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
    Me._lblEdit_1.UseMnemonic = False
    '
    '_lblEdit_0
    '
    Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
    Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
    Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
    Me._lblEdit_0.Location = New System.Drawing.Point(50, 49)
    Me._lblEdit_0.Name = "_lblEdit_0"
    Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._lblEdit_0.Size = New System.Drawing.Size(113, 17)
    Me._lblEdit_0.TabIndex = 8
    Me._lblEdit_0.Text = "lblEdit(0)"
    Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
    Me._lblEdit_0.UseMnemonic = False
    '
    'sommerzeitF
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.CancelButton = Me.cmdEsc
    Me.ClientSize = New System.Drawing.Size(429, 185)
    Me.Controls.Add(Me.Frame2)
    Me.Controls.Add(Me.Frame1)
    Me.Controls.Add(Me._txtEdit_1)
    Me.Controls.Add(Me._txtEdit_2)
    Me.Controls.Add(Me._txtEdit_0)
    Me.Controls.Add(Me.picUser)
    Me.Controls.Add(Me._lblEdit_4)
    Me.Controls.Add(Me._lblEdit_3)
    Me.Controls.Add(Me.lblChanged)
    Me.Controls.Add(Me._lblEdit_2)
    Me.Controls.Add(Me.lblLastChanged)
    Me.Controls.Add(Me._lblEdit_1)
    Me.Controls.Add(Me._lblEdit_0)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Location = New System.Drawing.Point(3, 24)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "sommerzeitF"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "sommerzeitF"
    Me.Frame2.ResumeLayout(False)
    Me.Frame1.ResumeLayout(False)
    CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub
#End Region 
End Class
