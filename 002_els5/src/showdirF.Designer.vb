<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class showdirF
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
    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(showdirF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.imgDrive = New System.Windows.Forms.ImageList(Me.components)
        Me.Dir1 = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox
        Me.Drive1 = New Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.tv1 = New cyvilor.ctrl_tv
        Me.lblInfo = New System.Windows.Forms.Label
        Me.lblFile = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'imgDrive
        '
        Me.imgDrive.ImageStream = CType(resources.GetObject("imgDrive.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgDrive.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgDrive.Images.SetKeyName(0, "grau16.ico")
        Me.imgDrive.Images.SetKeyName(1, "drive2.ico")
        Me.imgDrive.Images.SetKeyName(2, "drive1.ico")
        Me.imgDrive.Images.SetKeyName(3, "dir16.ico")
        '
        'Dir1
        '
        Me.Dir1.BackColor = System.Drawing.SystemColors.Window
        Me.Dir1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Dir1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Dir1.FormattingEnabled = True
        Me.Dir1.IntegralHeight = False
        Me.Dir1.Location = New System.Drawing.Point(306, 212)
        Me.Dir1.Name = "Dir1"
        Me.Dir1.Size = New System.Drawing.Size(107, 51)
        Me.Dir1.TabIndex = 5
        Me.Dir1.TabStop = False
        Me.Dir1.Visible = False
        '
        'Drive1
        '
        Me.Drive1.BackColor = System.Drawing.SystemColors.Window
        Me.Drive1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Drive1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Drive1.FormattingEnabled = True
        Me.Drive1.Location = New System.Drawing.Point(306, 188)
        Me.Drive1.Name = "Drive1"
        Me.Drive1.Size = New System.Drawing.Size(107, 21)
        Me.Drive1.TabIndex = 4
        Me.Drive1.TabStop = False
        Me.Drive1.Visible = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(312, 128)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(93, 25)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdNew
        '
        Me.cmdNew.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNew.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.Location = New System.Drawing.Point(312, 98)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNew.Size = New System.Drawing.Size(93, 25)
        Me.cmdNew.TabIndex = 2
        Me.cmdNew.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(312, 68)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(93, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'tv1
        '
        Me.tv1.AutoFocus = False
        Me.tv1.BackColor = System.Drawing.Color.Ivory
        Me.tv1.BackColorDefault = System.Drawing.Color.Ivory
        Me.tv1.DisableBackColorAutoSet = False
        Me.tv1.EditBackColor = System.Drawing.SystemColors.Window
        Me.tv1.Location = New System.Drawing.Point(10, 42)
        Me.tv1.Name = "tv1"
        Me.tv1.PopupMenu = Nothing
        Me.tv1.Size = New System.Drawing.Size(289, 309)
        Me.tv1.SmallIcons = Nothing
        Me.tv1.TabIndex = 0
        Me.tv1.ToolTipText = ""
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(20, 10)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(383, 27)
        Me.lblInfo.TabIndex = 7
        Me.lblInfo.Text = "lblInfo"
        Me.lblInfo.UseMnemonic = False
        '
        'lblFile
        '
        Me.lblFile.BackColor = System.Drawing.SystemColors.Control
        Me.lblFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblFile.Location = New System.Drawing.Point(20, 356)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFile.Size = New System.Drawing.Size(383, 19)
        Me.lblFile.TabIndex = 6
        Me.lblFile.Text = "lblFile"
        Me.lblFile.UseMnemonic = False
        '
        'showdirF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(417, 379)
        Me.Controls.Add(Me.Dir1)
        Me.Controls.Add(Me.Drive1)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.tv1)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblFile)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "showdirF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "showdirF"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents imgDrive As System.Windows.Forms.ImageList
    Public WithEvents Dir1 As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Public WithEvents Drive1 As Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdNew As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents tv1 As cyvilor.ctrl_tv
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblFile As System.Windows.Forms.Label
End Class
