<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_SelectMasterCard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_SelectMasterCard))
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.cmdMasterCard = New System.Windows.Forms.Button()
        Me.lblMasterCard = New System.Windows.Forms.Label()
        Me.txtMasterCard = New cyvilor.ctrl_txt()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.Frame1.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Window
        Me.Frame1.Controls.Add(Me.cmdMasterCard)
        Me.Frame1.Controls.Add(Me.lblMasterCard)
        Me.Frame1.Controls.Add(Me.txtMasterCard)
        Me.Frame1.Controls.Add(Me.pic)
        Me.Frame1.Controls.Add(Me.lblInfo)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(12, 12)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(381, 132)
        Me.Frame1.TabIndex = 5
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'cmdMasterCard
        '
        Me.cmdMasterCard.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMasterCard.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMasterCard.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMasterCard.Image = CType(resources.GetObject("cmdMasterCard.Image"), System.Drawing.Image)
        Me.cmdMasterCard.Location = New System.Drawing.Point(244, 87)
        Me.cmdMasterCard.Name = "cmdMasterCard"
        Me.cmdMasterCard.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMasterCard.Size = New System.Drawing.Size(26, 26)
        Me.cmdMasterCard.TabIndex = 24
        Me.cmdMasterCard.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMasterCard.UseVisualStyleBackColor = True
        '
        'lblMasterCard
        '
        Me.lblMasterCard.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMasterCard.Location = New System.Drawing.Point(114, 85)
        Me.lblMasterCard.Name = "lblMasterCard"
        Me.lblMasterCard.Size = New System.Drawing.Size(134, 12)
        Me.lblMasterCard.TabIndex = 23
        Me.lblMasterCard.Text = "lblMasterCard"
        Me.lblMasterCard.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblMasterCard.Visible = False
        '
        'txtMasterCard
        '
        Me.txtMasterCard.AutoFocus = False
        Me.txtMasterCard.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtMasterCard.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtMasterCard.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMasterCard.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtMasterCard.ErrorForeColor = System.Drawing.Color.Red
        Me.txtMasterCard.HexLength = 0
        Me.txtMasterCard.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
        Me.txtMasterCard.Location = New System.Drawing.Point(110, 89)
        Me.txtMasterCard.MaxLength = 20
        Me.txtMasterCard.MaxValue = 0
        Me.txtMasterCard.MinValue = 0
        Me.txtMasterCard.Name = "txtMasterCard"
        Me.txtMasterCard.ReadOnly = True
        Me.txtMasterCard.SelLength = 0
        Me.txtMasterCard.SelStart = 0
        Me.txtMasterCard.Size = New System.Drawing.Size(130, 20)
        Me.txtMasterCard.TabIndex = 25
        Me.txtMasterCard.ToolTipText = ""
        Me.txtMasterCard.TrimText = False
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Location = New System.Drawing.Point(21, 16)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(37, 40)
        Me.pic.TabIndex = 7
        Me.pic.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(57, 16)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(317, 56)
        Me.lblInfo.TabIndex = 4
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(106, 152)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(210, 152)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 4
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'frm_SelectMasterCard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(398, 190)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdEsc)
        Me.Name = "frm_SelectMasterCard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frm_SelectMasterCard"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents cmdMasterCard As System.Windows.Forms.Button
    Friend WithEvents lblMasterCard As System.Windows.Forms.Label
    Public WithEvents txtMasterCard As cyvilor.ctrl_txt
End Class
