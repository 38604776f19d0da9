<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class evtexportF
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents _pic1_1 As System.Windows.Forms.PictureBox
	Public WithEvents cmdEvtDb As System.Windows.Forms.Button
	Public WithEvents txtEvtDb As System.Windows.Forms.TextBox
	Public WithEvents cmdNew As System.Windows.Forms.Button
	Public WithEvents pb As System.Windows.Forms.ProgressBar
	Public cDlg1Open As System.Windows.Forms.OpenFileDialog
	Public cDlg1Save As System.Windows.Forms.SaveFileDialog
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents lblEvtDb As System.Windows.Forms.Label
	Public WithEvents lblCount As System.Windows.Forms.Label
	Public WithEvents lblStatus As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents cmdConfig As System.Windows.Forms.Button
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Public WithEvents pic1 As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(evtexportF))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.Frame1 = New System.Windows.Forms.GroupBox
Me._pic1_1 = New System.Windows.Forms.PictureBox
Me.cmdEvtDb = New System.Windows.Forms.Button
Me.txtEvtDb = New System.Windows.Forms.TextBox
Me.cmdNew = New System.Windows.Forms.Button
Me.pb = New System.Windows.Forms.ProgressBar
Me.lblInfo = New System.Windows.Forms.Label
Me.lblEvtDb = New System.Windows.Forms.Label
Me.lblCount = New System.Windows.Forms.Label
Me.lblStatus = New System.Windows.Forms.Label
Me.cDlg1Open = New System.Windows.Forms.OpenFileDialog
Me.cDlg1Save = New System.Windows.Forms.SaveFileDialog
Me.cmdConfig = New System.Windows.Forms.Button
Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
Me.cmdOk = New System.Windows.Forms.Button
Me.cmdEsc = New System.Windows.Forms.Button
Me.pic1 = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
Me.Frame1.SuspendLayout()
CType(Me._pic1_1, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
Me.SuspendLayout()
'
'Frame1
'
Me.Frame1.BackColor = System.Drawing.SystemColors.Window
Me.Frame1.Controls.Add(Me._pic1_1)
Me.Frame1.Controls.Add(Me.cmdEvtDb)
Me.Frame1.Controls.Add(Me.txtEvtDb)
Me.Frame1.Controls.Add(Me.cmdNew)
Me.Frame1.Controls.Add(Me.pb)
Me.Frame1.Controls.Add(Me.lblInfo)
Me.Frame1.Controls.Add(Me.lblEvtDb)
Me.Frame1.Controls.Add(Me.lblCount)
Me.Frame1.Controls.Add(Me.lblStatus)
Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Frame1.Location = New System.Drawing.Point(10, 10)
Me.Frame1.Name = "Frame1"
Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame1.Size = New System.Drawing.Size(431, 215)
Me.Frame1.TabIndex = 0
Me.Frame1.TabStop = False
Me.Frame1.Text = "Frame1"
'
'_pic1_1
'
Me._pic1_1.BackColor = System.Drawing.SystemColors.Control
Me._pic1_1.Cursor = System.Windows.Forms.Cursors.Default
Me._pic1_1.ForeColor = System.Drawing.SystemColors.WindowText
Me._pic1_1.Image = CType(resources.GetObject("_pic1_1.Image"), System.Drawing.Image)
Me.pic1.SetIndex(Me._pic1_1, CType(1, Short))
Me._pic1_1.Location = New System.Drawing.Point(10, 42)
Me._pic1_1.Name = "_pic1_1"
Me._pic1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._pic1_1.Size = New System.Drawing.Size(32, 32)
Me._pic1_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
Me._pic1_1.TabIndex = 5
Me._pic1_1.TabStop = False
'
'cmdEvtDb
'
Me.cmdEvtDb.BackColor = System.Drawing.SystemColors.Control
Me.cmdEvtDb.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdEvtDb.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdEvtDb.Location = New System.Drawing.Point(304, 48)
Me.cmdEvtDb.Name = "cmdEvtDb"
Me.cmdEvtDb.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdEvtDb.Size = New System.Drawing.Size(109, 23)
Me.cmdEvtDb.TabIndex = 4
Me.cmdEvtDb.Text = "cmdEvtDb"
Me.cmdEvtDb.UseVisualStyleBackColor = True
'
'txtEvtDb
'
Me.txtEvtDb.AcceptsReturn = True
Me.txtEvtDb.BackColor = System.Drawing.SystemColors.Window
Me.txtEvtDb.Cursor = System.Windows.Forms.Cursors.Default
Me.txtEvtDb.ForeColor = System.Drawing.SystemColors.WindowText
Me.txtEvtDb.Location = New System.Drawing.Point(48, 48)
Me.txtEvtDb.MaxLength = 0
Me.txtEvtDb.Name = "txtEvtDb"
Me.txtEvtDb.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.txtEvtDb.Size = New System.Drawing.Size(251, 20)
Me.txtEvtDb.TabIndex = 2
Me.txtEvtDb.Text = "txtEvtDb"
'
'cmdNew
'
Me.cmdNew.BackColor = System.Drawing.SystemColors.Control
Me.cmdNew.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdNew.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdNew.Location = New System.Drawing.Point(304, 22)
Me.cmdNew.Name = "cmdNew"
Me.cmdNew.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdNew.Size = New System.Drawing.Size(109, 23)
Me.cmdNew.TabIndex = 3
Me.cmdNew.Text = "cmdNew"
Me.cmdNew.UseVisualStyleBackColor = True
'
'pb
'
Me.pb.Location = New System.Drawing.Point(70, 170)
Me.pb.Name = "pb"
Me.pb.Size = New System.Drawing.Size(281, 25)
Me.pb.Style = System.Windows.Forms.ProgressBarStyle.Continuous
Me.pb.TabIndex = 8
'
'lblInfo
'
Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
Me.lblInfo.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblInfo.ForeColor = System.Drawing.Color.Blue
Me.lblInfo.Location = New System.Drawing.Point(4, 82)
Me.lblInfo.Name = "lblInfo"
Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblInfo.Size = New System.Drawing.Size(422, 72)
Me.lblInfo.TabIndex = 6
Me.lblInfo.Text = "lblInfo"
Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
Me.lblInfo.UseMnemonic = False
'
'lblEvtDb
'
Me.lblEvtDb.BackColor = System.Drawing.SystemColors.Control
Me.lblEvtDb.Cursor = System.Windows.Forms.Cursors.Default
Me.lblEvtDb.ForeColor = System.Drawing.SystemColors.ControlText
Me.lblEvtDb.Location = New System.Drawing.Point(51, 32)
Me.lblEvtDb.Name = "lblEvtDb"
Me.lblEvtDb.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblEvtDb.Size = New System.Drawing.Size(245, 15)
Me.lblEvtDb.TabIndex = 1
Me.lblEvtDb.Text = "lblEvtDb"
Me.lblEvtDb.UseMnemonic = False
'
'lblCount
'
Me.lblCount.BackColor = System.Drawing.SystemColors.Control
Me.lblCount.Cursor = System.Windows.Forms.Cursors.Default
Me.lblCount.ForeColor = System.Drawing.SystemColors.ControlText
Me.lblCount.Location = New System.Drawing.Point(354, 177)
Me.lblCount.Name = "lblCount"
Me.lblCount.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblCount.Size = New System.Drawing.Size(55, 15)
Me.lblCount.TabIndex = 9
Me.lblCount.Text = "lblCount"
Me.lblCount.TextAlign = System.Drawing.ContentAlignment.TopCenter
Me.lblCount.UseMnemonic = False
'
'lblStatus
'
Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
Me.lblStatus.Location = New System.Drawing.Point(76, 154)
Me.lblStatus.Name = "lblStatus"
Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblStatus.Size = New System.Drawing.Size(271, 15)
Me.lblStatus.TabIndex = 7
Me.lblStatus.Text = "lblStatus"
Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
Me.lblStatus.UseMnemonic = False
'
'cmdConfig
'
Me.cmdConfig.BackColor = System.Drawing.SystemColors.Control
Me.cmdConfig.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdConfig.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdConfig.Location = New System.Drawing.Point(162, 236)
Me.cmdConfig.Name = "cmdConfig"
Me.cmdConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdConfig.Size = New System.Drawing.Size(131, 25)
Me.cmdConfig.TabIndex = 11
Me.cmdConfig.Text = "cmdConfig"
Me.cmdConfig.UseVisualStyleBackColor = True
'
'Timer1
'
Me.Timer1.Interval = 1
'
'cmdOk
'
Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdOk.Location = New System.Drawing.Point(56, 236)
Me.cmdOk.Name = "cmdOk"
Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdOk.Size = New System.Drawing.Size(101, 25)
Me.cmdOk.TabIndex = 10
Me.cmdOk.Text = "cmdOk"
Me.cmdOk.UseVisualStyleBackColor = True
'
'cmdEsc
'
Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdEsc.Location = New System.Drawing.Point(298, 236)
Me.cmdEsc.Name = "cmdEsc"
Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
Me.cmdEsc.TabIndex = 12
Me.cmdEsc.Text = "cmdEsc"
Me.cmdEsc.UseVisualStyleBackColor = True
'
'evtexportF
'
Me.AcceptButton = Me.cmdOk
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.Control
Me.CancelButton = Me.cmdEsc
Me.ClientSize = New System.Drawing.Size(452, 269)
Me.Controls.Add(Me.Frame1)
Me.Controls.Add(Me.cmdConfig)
Me.Controls.Add(Me.cmdOk)
Me.Controls.Add(Me.cmdEsc)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.DoubleBuffered = True
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.KeyPreview = True
Me.Location = New System.Drawing.Point(3, 22)
Me.MaximizeBox = False
Me.Name = "evtexportF"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Text = "evtexportF"
Me.Frame1.ResumeLayout(False)
Me.Frame1.PerformLayout()
CType(Me._pic1_1, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
Me.ResumeLayout(False)

End Sub
#End Region 
End Class
