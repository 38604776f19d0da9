<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mastercardF
#Region "Vom Windows Form-Designer generierter Code"
    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents frmFound As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents lvMasterCards As cyvilor.ctrl_lv
    Friend WithEvents cmsEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInactivate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Friend WithEvents tsmiActivate As System.Windows.Forms.ToolStripMenuItem
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mastercardF))
        Me.frmFound = New System.Windows.Forms.GroupBox
        Me.lvMasterCards = New cyvilor.ctrl_lv
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmsEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiProperties = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiInactivate = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiActivate = New System.Windows.Forms.ToolStripMenuItem
        Me.frmFound.SuspendLayout()
        Me.cmsEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmFound
        '
        Me.frmFound.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frmFound.Controls.Add(Me.lvMasterCards)
        Me.frmFound.Location = New System.Drawing.Point(6, 6)
        Me.frmFound.Name = "frmFound"
        Me.frmFound.Size = New System.Drawing.Size(490, 276)
        Me.frmFound.TabIndex = 0
        Me.frmFound.TabStop = False
        Me.frmFound.Text = "frmFound"
        '
        'lvMasterCards
        '
        Me.lvMasterCards.AllowControlA = True
        Me.lvMasterCards.AllowDetectSubItem = True
        Me.lvMasterCards.AllowDrag = False
        Me.lvMasterCards.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvMasterCards.AutoFocus = False
        Me.lvMasterCards.BackColor = System.Drawing.Color.Ivory
        Me.lvMasterCards.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvMasterCards.DisableBackColorAutoSet = False
        Me.lvMasterCards.DisplayFind = True
        Me.lvMasterCards.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvMasterCards.FullRowSelect = True
        Me.lvMasterCards.HideSelection = False
        Me.lvMasterCards.Icons = Nothing
        Me.lvMasterCards.lKey = Nothing
        Me.lvMasterCards.Location = New System.Drawing.Point(6, 18)
        Me.lvMasterCards.MultiSelect = False
        Me.lvMasterCards.Name = "lvMasterCards"
        Me.lvMasterCards.Size = New System.Drawing.Size(478, 252)
        Me.lvMasterCards.SmallIcons = Me.imgSmallIcons
        Me.lvMasterCards.SmallImageList = Me.imgSmallIcons
        Me.lvMasterCards.SortKey = -1
        Me.lvMasterCards.TabIndex = 0
        Me.lvMasterCards.ToolTipText = ""
        Me.lvMasterCards.UseCompatibleStateImageBehavior = False
        Me.lvMasterCards.View = System.Windows.Forms.View.Details
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSmallIcons.Images.SetKeyName(0, "hitag1-16-MCcard.ico")
        Me.imgSmallIcons.Images.SetKeyName(1, "del16.ico")
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(276, 288)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(105, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(388, 288)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(105, 25)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmsEdit
        '
        Me.cmsEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiProperties, Me.tsmiInactivate, Me.tsmiActivate})
        Me.cmsEdit.Name = "cmsEdit"
        Me.cmsEdit.Size = New System.Drawing.Size(153, 92)
        '
        'tsmiProperties
        '
        Me.tsmiProperties.Image = CType(resources.GetObject("tsmiProperties.Image"), System.Drawing.Image)
        Me.tsmiProperties.Name = "tsmiProperties"
        Me.tsmiProperties.Size = New System.Drawing.Size(152, 22)
        Me.tsmiProperties.Text = "properties"
        '
        'tsmiInactivate
        '
        Me.tsmiInactivate.Image = CType(resources.GetObject("tsmiInactivate.Image"), System.Drawing.Image)
        Me.tsmiInactivate.Name = "tsmiInactivate"
        Me.tsmiInactivate.Size = New System.Drawing.Size(152, 22)
        Me.tsmiInactivate.Text = "inactivate"
        '
        'tsmiActivate
        '
        Me.tsmiActivate.Name = "tsmiActivate"
        Me.tsmiActivate.Size = New System.Drawing.Size(152, 22)
        Me.tsmiActivate.Text = "activate"
        '
        'mastercardF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(500, 330)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmFound)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(466, 357)
        Me.Name = "mastercardF"
        Me.Text = "frm_MasterCard"
        Me.frmFound.ResumeLayout(False)
        Me.cmsEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
