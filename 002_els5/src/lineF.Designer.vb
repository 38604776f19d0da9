<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class lineF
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(lineF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvDevices = New cyvilor.ctrl_lv()
        Me.cmdLine = New System.Windows.Forms.Button()
        Me._cbCOM_0 = New cyvilor.ctrl_cb()
        Me.cmdNet = New System.Windows.Forms.Button()
        Me.picLine = New System.Windows.Forms.PictureBox()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.lblAction = New System.Windows.Forms.Label()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.cmdStartStop = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdUM = New System.Windows.Forms.Button()
        Me._txtEdit_1 = New cyvilor.ctrl_txt()
        Me._txtEdit_2 = New cyvilor.ctrl_txt()
        Me._txtEdit_0 = New cyvilor.ctrl_txt()
        Me._txtEdit_3 = New cyvilor.ctrl_txt()
        Me._cbCOM_1 = New cyvilor.ctrl_cb()
        Me._lblEdit_6 = New System.Windows.Forms.Label()
        Me._lblEdit_5 = New System.Windows.Forms.Label()
        Me._lblEdit_4 = New System.Windows.Forms.Label()
        Me._lblEdit_3 = New System.Windows.Forms.Label()
        Me._lblEdit_0 = New System.Windows.Forms.Label()
        Me._lblEdit_1 = New System.Windows.Forms.Label()
        Me.lblLastChanged = New System.Windows.Forms.Label()
        Me._lblEdit_2 = New System.Windows.Forms.Label()
        Me.lblChanged = New System.Windows.Forms.Label()
        Me.cbCOM = New Microsoft.VisualBasic.Compatibility.VB6.ComboBoxArray(Me.components)
        Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.cmsLine = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmLine_Activate = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmLine_Inactivate = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmLine_x1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmLine_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmLine_Assign = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.cmdRecvRtf = New System.Windows.Forms.Button()
        CType(Me.picLine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        Me.Frame2.SuspendLayout()
        CType(Me.cbCOM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLine.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvDevices
        '
        Me.lvDevices.AllowDrag = False
        Me.lvDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvDevices.AutoFocus = False
        Me.lvDevices.BackColor = System.Drawing.Color.Ivory
        Me.lvDevices.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvDevices.DisableBackColorAutoSet = False
        Me.lvDevices.DisplayFind = True
        Me.lvDevices.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.HideSelection = False
        Me.lvDevices.Icons = Nothing
        Me.lvDevices.lKey = Nothing
        Me.lvDevices.Location = New System.Drawing.Point(8, 200)
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(511, 145)
        Me.lvDevices.SmallIcons = Nothing
        Me.lvDevices.SortKey = -1
        Me.lvDevices.TabIndex = 20
        Me.lvDevices.ToolTipText = ""
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'cmdLine
        '
        Me.cmdLine.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLine.Image = CType(resources.GetObject("cmdLine.Image"), System.Drawing.Image)
        Me.cmdLine.Location = New System.Drawing.Point(432, 126)
        Me.cmdLine.Name = "cmdLine"
        Me.cmdLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLine.Size = New System.Drawing.Size(27, 23)
        Me.cmdLine.TabIndex = 12
        Me.cmdLine.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdLine.UseVisualStyleBackColor = True
        '
        '_cbCOM_0
        '
        Me._cbCOM_0.AutoFocus = False
        Me._cbCOM_0.BackColor = System.Drawing.Color.Ivory
        Me._cbCOM_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._cbCOM_0.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbCOM.SetIndex(Me._cbCOM_0, CType(0, Short))
        Me._cbCOM_0.ListIndex = -1
        Me._cbCOM_0.Location = New System.Drawing.Point(210, 152)
        Me._cbCOM_0.Name = "_cbCOM_0"
        Me._cbCOM_0.Size = New System.Drawing.Size(67, 21)
        Me._cbCOM_0.TabIndex = 15
        Me._cbCOM_0.ToolTipText = ""
        '
        'cmdNet
        '
        Me.cmdNet.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNet.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNet.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNet.Image = CType(resources.GetObject("cmdNet.Image"), System.Drawing.Image)
        Me.cmdNet.Location = New System.Drawing.Point(432, 100)
        Me.cmdNet.Name = "cmdNet"
        Me.cmdNet.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNet.Size = New System.Drawing.Size(27, 23)
        Me.cmdNet.TabIndex = 9
        Me.cmdNet.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNet.UseVisualStyleBackColor = True
        '
        'picLine
        '
        Me.picLine.BackColor = System.Drawing.SystemColors.Control
        Me.picLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.picLine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picLine.Image = CType(resources.GetObject("picLine.Image"), System.Drawing.Image)
        Me.picLine.Location = New System.Drawing.Point(12, 58)
        Me.picLine.Name = "picLine"
        Me.picLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picLine.Size = New System.Drawing.Size(32, 32)
        Me.picLine.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLine.TabIndex = 23
        Me.picLine.TabStop = False
        '
        'Frame1
        '
        Me.Frame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.lblAction)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(6, 6)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(513, 35)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'lblAction
        '
        Me.lblAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAction.BackColor = System.Drawing.SystemColors.Control
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAction.Location = New System.Drawing.Point(8, 14)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(495, 15)
        Me.lblAction.TabIndex = 0
        Me.lblAction.Text = "lblAction"
        Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblAction.UseMnemonic = False
        '
        'Frame2
        '
        Me.Frame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.cmdStartStop)
        Me.Frame2.Controls.Add(Me.cmdEsc)
        Me.Frame2.Controls.Add(Me.cmdOk)
        Me.Frame2.Controls.Add(Me.cmdUM)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(6, 348)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(513, 45)
        Me.Frame2.TabIndex = 21
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '
        'cmdStartStop
        '
        Me.cmdStartStop.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdStartStop.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStartStop.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStartStop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStartStop.Location = New System.Drawing.Point(92, 14)
        Me.cmdStartStop.Name = "cmdStartStop"
        Me.cmdStartStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStartStop.Size = New System.Drawing.Size(101, 23)
        Me.cmdStartStop.TabIndex = 1
        Me.cmdStartStop.Text = "cmdStartStop"
        Me.cmdStartStop.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(312, 14)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 23)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(202, 14)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 23)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdUM
        '
        Me.cmdUM.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdUM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUM.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUM.Location = New System.Drawing.Point(30, 14)
        Me.cmdUM.Name = "cmdUM"
        Me.cmdUM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUM.Size = New System.Drawing.Size(101, 23)
        Me.cmdUM.TabIndex = 0
        Me.cmdUM.Text = "cmdUM"
        Me.cmdUM.UseVisualStyleBackColor = True
        Me.cmdUM.Visible = False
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
        Me._txtEdit_1.KeyCheck = CType(0, cyvilor.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_1.Location = New System.Drawing.Point(210, 74)
        Me._txtEdit_1.MaxLength = 60
        Me._txtEdit_1.MaxValue = 0
        Me._txtEdit_1.MinValue = 0
        Me._txtEdit_1.Name = "_txtEdit_1"
        Me._txtEdit_1.SelLength = 0
        Me._txtEdit_1.SelStart = 0
        Me._txtEdit_1.ShortcutsEnabled = False
        Me._txtEdit_1.Size = New System.Drawing.Size(249, 20)
        Me._txtEdit_1.TabIndex = 6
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
        Me._txtEdit_2.KeyCheck = CType(0, cyvilor.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_2.Location = New System.Drawing.Point(210, 100)
        Me._txtEdit_2.MaxLength = 60
        Me._txtEdit_2.MaxValue = 0
        Me._txtEdit_2.MinValue = 0
        Me._txtEdit_2.Name = "_txtEdit_2"
        Me._txtEdit_2.SelLength = 0
        Me._txtEdit_2.SelStart = 0
        Me._txtEdit_2.ShortcutsEnabled = False
        Me._txtEdit_2.Size = New System.Drawing.Size(219, 20)
        Me._txtEdit_2.TabIndex = 8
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
        Me._txtEdit_0.Enabled = False
        Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_0.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
        Me._txtEdit_0.KeyCheck = CType(0, cyvilor.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_0.Location = New System.Drawing.Point(210, 50)
        Me._txtEdit_0.MaxValue = 0
        Me._txtEdit_0.MinValue = 0
        Me._txtEdit_0.Name = "_txtEdit_0"
        Me._txtEdit_0.ReadOnly = True
        Me._txtEdit_0.SelLength = 0
        Me._txtEdit_0.SelStart = 0
        Me._txtEdit_0.ShortcutsEnabled = False
        Me._txtEdit_0.Size = New System.Drawing.Size(35, 20)
        Me._txtEdit_0.TabIndex = 2
        Me._txtEdit_0.TabStop = False
        Me._txtEdit_0.ToolTipText = ""
        Me._txtEdit_0.TrimText = False
        '
        '_txtEdit_3
        '
        Me._txtEdit_3.AutoFocus = False
        Me._txtEdit_3.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_3.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_3.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_3.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_3.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_3, CType(3, Short))
        Me._txtEdit_3.KeyCheck = CType(0, cyvilor.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_3.Location = New System.Drawing.Point(210, 126)
        Me._txtEdit_3.MaxLength = 256
        Me._txtEdit_3.MaxValue = 0
        Me._txtEdit_3.MinValue = 0
        Me._txtEdit_3.Name = "_txtEdit_3"
        Me._txtEdit_3.SelLength = 0
        Me._txtEdit_3.SelStart = 0
        Me._txtEdit_3.ShortcutsEnabled = False
        Me._txtEdit_3.Size = New System.Drawing.Size(219, 20)
        Me._txtEdit_3.TabIndex = 11
        Me._txtEdit_3.ToolTipText = ""
        Me._txtEdit_3.TrimText = False
        '
        '_cbCOM_1
        '
        Me._cbCOM_1.AutoFocus = False
        Me._cbCOM_1.BackColor = System.Drawing.Color.Ivory
        Me._cbCOM_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._cbCOM_1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbCOM.SetIndex(Me._cbCOM_1, CType(1, Short))
        Me._cbCOM_1.ListIndex = -1
        Me._cbCOM_1.Location = New System.Drawing.Point(392, 152)
        Me._cbCOM_1.Name = "_cbCOM_1"
        Me._cbCOM_1.Size = New System.Drawing.Size(67, 21)
        Me._cbCOM_1.TabIndex = 17
        Me._cbCOM_1.ToolTipText = ""
        '
        '_lblEdit_6
        '
        Me._lblEdit_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_6, CType(6, Short))
        Me._lblEdit_6.Location = New System.Drawing.Point(14, 186)
        Me._lblEdit_6.Name = "_lblEdit_6"
        Me._lblEdit_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_6.Size = New System.Drawing.Size(217, 13)
        Me._lblEdit_6.TabIndex = 18
        Me._lblEdit_6.Text = "lblEdit(6)"
        Me._lblEdit_6.UseMnemonic = False
        '
        '_lblEdit_5
        '
        Me._lblEdit_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_5, CType(5, Short))
        Me._lblEdit_5.Location = New System.Drawing.Point(280, 156)
        Me._lblEdit_5.Name = "_lblEdit_5"
        Me._lblEdit_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_5.Size = New System.Drawing.Size(107, 17)
        Me._lblEdit_5.TabIndex = 16
        Me._lblEdit_5.Text = "lblEdit(5)"
        Me._lblEdit_5.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_5.UseMnemonic = False
        '
        '_lblEdit_4
        '
        Me._lblEdit_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_4, CType(4, Short))
        Me._lblEdit_4.Location = New System.Drawing.Point(6, 155)
        Me._lblEdit_4.Name = "_lblEdit_4"
        Me._lblEdit_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_4.Size = New System.Drawing.Size(199, 17)
        Me._lblEdit_4.TabIndex = 14
        Me._lblEdit_4.Text = "lblEdit(4)"
        Me._lblEdit_4.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_4.UseMnemonic = False
        '
        '_lblEdit_3
        '
        Me._lblEdit_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_3, CType(3, Short))
        Me._lblEdit_3.Location = New System.Drawing.Point(6, 129)
        Me._lblEdit_3.Name = "_lblEdit_3"
        Me._lblEdit_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_3.Size = New System.Drawing.Size(199, 17)
        Me._lblEdit_3.TabIndex = 10
        Me._lblEdit_3.Text = "lblEdit(3)"
        Me._lblEdit_3.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_3.UseMnemonic = False
        '
        '_lblEdit_0
        '
        Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
        Me._lblEdit_0.Location = New System.Drawing.Point(46, 53)
        Me._lblEdit_0.Name = "_lblEdit_0"
        Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_0.Size = New System.Drawing.Size(159, 17)
        Me._lblEdit_0.TabIndex = 1
        Me._lblEdit_0.Text = "lblEdit(0)"
        Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_0.UseMnemonic = False
        '
        '_lblEdit_1
        '
        Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
        Me._lblEdit_1.Location = New System.Drawing.Point(46, 77)
        Me._lblEdit_1.Name = "_lblEdit_1"
        Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_1.Size = New System.Drawing.Size(159, 17)
        Me._lblEdit_1.TabIndex = 5
        Me._lblEdit_1.Text = "lblEdit(1)"
        Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_1.UseMnemonic = False
        '
        'lblLastChanged
        '
        Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLastChanged.Location = New System.Drawing.Point(370, 46)
        Me.lblLastChanged.Name = "lblLastChanged"
        Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLastChanged.Size = New System.Drawing.Size(110, 27)
        Me.lblLastChanged.TabIndex = 4
        Me.lblLastChanged.Text = "lastchanged"
        Me.lblLastChanged.UseMnemonic = False
        '
        '_lblEdit_2
        '
        Me._lblEdit_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_2, CType(2, Short))
        Me._lblEdit_2.Location = New System.Drawing.Point(6, 103)
        Me._lblEdit_2.Name = "_lblEdit_2"
        Me._lblEdit_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_2.Size = New System.Drawing.Size(199, 17)
        Me._lblEdit_2.TabIndex = 7
        Me._lblEdit_2.Text = "lblEdit(2)"
        Me._lblEdit_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_2.UseMnemonic = False
        '
        'lblChanged
        '
        Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblChanged.ForeColor = System.Drawing.Color.Black
        Me.lblChanged.Location = New System.Drawing.Point(252, 46)
        Me.lblChanged.Name = "lblChanged"
        Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblChanged.Size = New System.Drawing.Size(115, 27)
        Me.lblChanged.TabIndex = 3
        Me.lblChanged.Text = "changed"
        Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblChanged.UseMnemonic = False
        '
        'cmsLine
        '
        Me.cmsLine.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmLine_Activate, Me.tsmLine_Inactivate, Me.tsmLine_x1, Me.tsmLine_Delete, Me.tsmLine_Assign})
        Me.cmsLine.Name = "cmsLine"
        Me.cmsLine.Size = New System.Drawing.Size(133, 98)
        '
        'tsmLine_Activate
        '
        Me.tsmLine_Activate.Image = CType(resources.GetObject("tsmLine_Activate.Image"), System.Drawing.Image)
        Me.tsmLine_Activate.Name = "tsmLine_Activate"
        Me.tsmLine_Activate.Size = New System.Drawing.Size(132, 22)
        Me.tsmLine_Activate.Text = "activate"
        '
        'tsmLine_Inactivate
        '
        Me.tsmLine_Inactivate.Image = CType(resources.GetObject("tsmLine_Inactivate.Image"), System.Drawing.Image)
        Me.tsmLine_Inactivate.Name = "tsmLine_Inactivate"
        Me.tsmLine_Inactivate.Size = New System.Drawing.Size(132, 22)
        Me.tsmLine_Inactivate.Text = "inactivate"
        '
        'tsmLine_x1
        '
        Me.tsmLine_x1.Name = "tsmLine_x1"
        Me.tsmLine_x1.Size = New System.Drawing.Size(129, 6)
        '
        'tsmLine_Delete
        '
        Me.tsmLine_Delete.Image = CType(resources.GetObject("tsmLine_Delete.Image"), System.Drawing.Image)
        Me.tsmLine_Delete.Name = "tsmLine_Delete"
        Me.tsmLine_Delete.Size = New System.Drawing.Size(132, 22)
        Me.tsmLine_Delete.Text = "delete"
        '
        'tsmLine_Assign
        '
        Me.tsmLine_Assign.Image = CType(resources.GetObject("tsmLine_Assign.Image"), System.Drawing.Image)
        Me.tsmLine_Assign.Name = "tsmLine_Assign"
        Me.tsmLine_Assign.Size = New System.Drawing.Size(132, 22)
        Me.tsmLine_Assign.Text = "assign"
        '
        'lblIPAddress
        '
        Me.lblIPAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIPAddress.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPAddress.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIPAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPAddress.ForeColor = System.Drawing.Color.Blue
        Me.lblIPAddress.Location = New System.Drawing.Point(282, 186)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPAddress.Size = New System.Drawing.Size(238, 14)
        Me.lblIPAddress.TabIndex = 19
        Me.lblIPAddress.Text = "169.254.103.23"
        Me.lblIPAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblIPAddress.UseMnemonic = False
        '
        'cmdRecvRtf
        '
        Me.cmdRecvRtf.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRecvRtf.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRecvRtf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRecvRtf.Image = CType(resources.GetObject("cmdRecvRtf.Image"), System.Drawing.Image)
        Me.cmdRecvRtf.Location = New System.Drawing.Point(464, 126)
        Me.cmdRecvRtf.Name = "cmdRecvRtf"
        Me.cmdRecvRtf.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRecvRtf.Size = New System.Drawing.Size(27, 23)
        Me.cmdRecvRtf.TabIndex = 13
        Me.cmdRecvRtf.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdRecvRtf.UseVisualStyleBackColor = True
        '
        'lineF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(527, 400)
        Me.Controls.Add(Me.cmdRecvRtf)
        Me.Controls.Add(Me.lvDevices)
        Me.Controls.Add(Me.cmdLine)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me._cbCOM_0)
        Me.Controls.Add(Me.cmdNet)
        Me.Controls.Add(Me.picLine)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me._txtEdit_1)
        Me.Controls.Add(Me._txtEdit_2)
        Me.Controls.Add(Me._txtEdit_0)
        Me.Controls.Add(Me._txtEdit_3)
        Me.Controls.Add(Me._cbCOM_1)
        Me.Controls.Add(Me._lblEdit_6)
        Me.Controls.Add(Me._lblEdit_5)
        Me.Controls.Add(Me._lblEdit_4)
        Me.Controls.Add(Me._lblEdit_3)
        Me.Controls.Add(Me._lblEdit_0)
        Me.Controls.Add(Me._lblEdit_1)
        Me.Controls.Add(Me.lblLastChanged)
        Me.Controls.Add(Me._lblEdit_2)
        Me.Controls.Add(Me.lblChanged)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(535, 427)
        Me.Name = "lineF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "lineF"
        CType(Me.picLine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        CType(Me.cbCOM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLine.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lvDevices As cyvilor.ctrl_lv
    Public WithEvents cmdLine As System.Windows.Forms.Button
    Public WithEvents _cbCOM_0 As cyvilor.ctrl_cb
    Public WithEvents cmdNet As System.Windows.Forms.Button
    Public WithEvents picLine As System.Windows.Forms.PictureBox
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdStartStop As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdUM As System.Windows.Forms.Button
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents _txtEdit_1 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_2 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_0 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_3 As cyvilor.ctrl_txt
    Public WithEvents _cbCOM_1 As cyvilor.ctrl_cb
    Public WithEvents _lblEdit_6 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_5 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_4 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_3 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_0 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_1 As System.Windows.Forms.Label
    Public WithEvents lblLastChanged As System.Windows.Forms.Label
    Public WithEvents _lblEdit_2 As System.Windows.Forms.Label
    Public WithEvents lblChanged As System.Windows.Forms.Label
    Public WithEvents cbCOM As Microsoft.VisualBasic.Compatibility.VB6.ComboBoxArray
    Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Friend WithEvents cmsLine As System.Windows.Forms.ContextMenuStrip
    Public WithEvents tsmLine_Activate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tsmLine_Inactivate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tsmLine_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsmLine_Delete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tsmLine_Assign As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lblIPAddress As System.Windows.Forms.Label
    Public WithEvents cmdRecvRtf As System.Windows.Forms.Button
End Class
