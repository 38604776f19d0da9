' Part of a configuration dialog: the designer code builds an info box, a list and four buttons,
' with cmdRFNM hidden, and the logic code keeps a module's row in quadalin.Devices in line with
' the current device. InsertOrUpdate_RFNM finds or creates that row by type suffix and serial,
' compares ten stored fields with values computed from device, IPF, UDP_DevicePort and
' Build_LabelNrI, and writes one update only on a difference. IsELSTW selects the suffix and tree
' class for that path. Set_SM_PrivateKey_X chooses a key from two table lookups, and
' Random_AliveOffset derives a tick-based offset. Unload releases the shared references and marks
' UnloadMode before closing.
Imports System.Net.Sockets

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form

    Private Const IP_NONE As String = "0.0.0.0"
    Private Const BROADCAST_IP As String = "255.255.255.255"

    Private Const IP_A_TXT As Integer = 5
    Private Const IP_P_TXT As Integer = 6
    Private Const IP_M_TXT As Integer = 15
    Private Const IP_G_TXT As Integer = 16

    ''' <summary>
    ''' Declared WithEvents so handlers with Handles clauses receive its events; setting it to
    ''' Nothing in Unload detaches them.
    ''' </summary>
    Private WithEvents wsock As skwsock5.winsock
    ''' <summary>
    ''' Converts dotted addresses to integers for the mask and gateway comparisons in
    ''' InsertOrUpdate_RFNM; Unload sets it to Nothing.
    ''' </summary>
    Private IPF As IP_FCT

    Private AcmRFNM_Assigned As Boolean

    Private RTI_1(12) As String
    Private RTI_2(12) As String
    Private RTI_3(12) As String
    Private RTI_4(12) As String
    Private RTI_1_retinfo As String = ""

    Private bcData_RFNM As RFSTICK2.BroadcastDataType
    Private bcData_XDEV As RFSTICK2.BroadcastDataType

    Private rtiData_RFNM As CONSTS.RTIDataType
    Private rtiData_XDEV As CONSTS.RTIDataType

    ''' <summary>
    ''' Source of LabelNr for Build_LabelNrI, so it must be filled before InsertOrUpdate_RFNM runs.
    ''' </summary>
    Private IPDevice As CONSTS.IPDeviceType

    Private LineData As CONSTS.LineDataType
    ''' <summary>
    ''' Starts empty and is set only by Set_SM_PrivateKey_X.
    ''' </summary>
    Private SM_PrivateKey_X As String = ""
    Private IPHostname As String
    Private LocalHostIP As String

    Private wsock_xdata As String = ""
    Private wsock_cmd As Byte

    ''' <summary>
    ''' Only Unload changes this to ulUnload, so a close through the window frame or the cancel
    ''' button leaves ulUser.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing value of MousePointer.
    ''' </summary>
    Private FormMousePtr As Integer
    Private DeviceFoundCnt As Integer

    ''' <summary>
    ''' Written to TCP_HostPort and compared with the stored text through CStr, so "5000" matches
    ''' 5000 but "05000" does not.
    ''' </summary>
    Private UDP_DevicePort As Integer

    Private IsHostname As Boolean
    Private AcmRFNM_TypSNr As String = ""
    Private AcmRFNM_HostIP4P2 As String = ""

    Private DeviceTyp As String = "FF"
    Private DeviceTyp2 As String = "FF"
    Private DeviceSNr As String = "FFFFFFFF"
    Private DeviceDesc As String = ""

    Private SocketError As Boolean
    Private IsRFIPConfig As Boolean
    Private DHCP_Enabled As Boolean
    Private PortRedirected As Boolean

    Private DoubleIpAddrLineNr As Integer
    Private ConfigErrorBefore As Boolean
    Private ShiftPressed As Boolean

    ''' <summary>
    ''' True selects table suffix "2D" and the clsElsRfnm tree class; False selects "6D" and
    ''' clsEniqRfnm.
    ''' </summary>
    Private IsELSTW As Boolean

    Private RFNM_TYP As String
    Private RFNM_DESC As String
    Private RFNM_ShortDesc As String

    Private CPUidAndSharedKey_Changed As Boolean
    Private ConfigViaPSRV As Boolean

    ''' <summary>
    ''' MyBase.New runs before InitializeComponent, so the controls are created on an initialized
    ''' form.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' With disposing False only the base class runs, and the components container, which owns
        ' ToolTip1, is left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Created on the components container, so Dispose releases it together with the form.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(conf_ipmfF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdChangeIP = New System.Windows.Forms.Button
        Me.lstInfo = New cyvilor.ctrl_lst
        Me.cmdConfig = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.frmInfo = New System.Windows.Forms.GroupBox
        Me.pic = New System.Windows.Forms.PictureBox
        Me.lblInfo = New System.Windows.Forms.Label
        Me.cmdRFNM = New System.Windows.Forms.Button
        Me.frmInfo.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdChangeIP
        '
        Me.cmdChangeIP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdChangeIP.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChangeIP.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangeIP.Location = New System.Drawing.Point(8, 350)
        Me.cmdChangeIP.Name = "cmdChangeIP"
        Me.cmdChangeIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChangeIP.Size = New System.Drawing.Size(147, 27)
        Me.cmdChangeIP.TabIndex = 5
        Me.cmdChangeIP.Text = "cmdChangeIP"
        Me.cmdChangeIP.UseVisualStyleBackColor = True
        '
        'lstInfo
        '
        Me.lstInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstInfo.AutoFocus = False
        Me.lstInfo.BackColor = System.Drawing.Color.Ivory
        Me.lstInfo.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstInfo.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstInfo.HorizontalScrollbar = True
        Me.lstInfo.ListIndex = -1
        Me.lstInfo.Location = New System.Drawing.Point(6, 76)
        Me.lstInfo.Name = "lstInfo"
        Me.lstInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstInfo.Size = New System.Drawing.Size(513, 264)
        Me.lstInfo.TabIndex = 4
        Me.lstInfo.ToolTipText = ""
        '
        'cmdConfig
        '
        Me.cmdConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdConfig.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConfig.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConfig.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConfig.Location = New System.Drawing.Point(160, 350)
        Me.cmdConfig.Name = "cmdConfig"
        Me.cmdConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConfig.Size = New System.Drawing.Size(237, 27)
        Me.cmdConfig.TabIndex = 0
        Me.cmdConfig.Text = "cmdConfig"
        Me.cmdConfig.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(402, 350)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(117, 27)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'frmInfo
        '
        Me.frmInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frmInfo.BackColor = System.Drawing.SystemColors.Window
        Me.frmInfo.Controls.Add(Me.pic)
        Me.frmInfo.Controls.Add(Me.lblInfo)
        Me.frmInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmInfo.Location = New System.Drawing.Point(6, 6)
        Me.frmInfo.Name = "frmInfo"
        Me.frmInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmInfo.Size = New System.Drawing.Size(513, 67)
        Me.frmInfo.TabIndex = 3
        Me.frmInfo.TabStop = False
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Location = New System.Drawing.Point(16, 16)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(35, 37)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic.TabIndex = 3
        Me.pic.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.Blue
        Me.lblInfo.Location = New System.Drawing.Point(54, 13)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(421, 51)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "lblInfo"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'cmdRFNM
        '
        Me.cmdRFNM.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRFNM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRFNM.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRFNM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRFNM.Image = CType(resources.GetObject("cmdRFNM.Image"), System.Drawing.Image)
        Me.cmdRFNM.Location = New System.Drawing.Point(370, 340)
        Me.cmdRFNM.Name = "cmdRFNM"
        Me.cmdRFNM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRFNM.Size = New System.Drawing.Size(27, 27)
        Me.cmdRFNM.TabIndex = 1
        Me.cmdRFNM.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdRFNM.UseVisualStyleBackColor = True
        Me.cmdRFNM.Visible = False
        '
        'conf_ipmfF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(524, 386)
        Me.Controls.Add(Me.cmdChangeIP)
        Me.Controls.Add(Me.lstInfo)
        Me.Controls.Add(Me.cmdConfig)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.frmInfo)
        Me.Controls.Add(Me.cmdRFNM)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(540, 420)
        Me.Name = "conf_ipmfF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "conf_ipmfF"
        Me.frmInfo.ResumeLayout(False)
        Me.frmInfo.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Designer-created controls; WithEvents lets handlers elsewhere in the class attach with
    ''' Handles clauses.
    ''' </summary>
    Public WithEvents cmdChangeIP As System.Windows.Forms.Button
    Public WithEvents lstInfo As cyvilor.ctrl_lst
    Public WithEvents cmdConfig As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents frmInfo As System.Windows.Forms.GroupBox
    Public WithEvents cmdRFNM As System.Windows.Forms.Button

    ''' <summary>
    ''' Releases the list items and object references first, then flags the unload and closes, so
    ''' close handlers see the released state.
    ''' </summary>
    Public Sub Unload()

        lstInfo.Items.Clear()
        wsock = Nothing

        IPF = Nothing

        IPDevice = Nothing

        ' UnloadMode is set before Close, so it already reads ulUnload while the form closes.
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()

    End Sub
    ''' <summary>
    ''' Only 0, 11 and 13 are accepted. Any other value raises error 5. The list gets the same
    ''' cursor as the form.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            ' The value is stored before it is checked, so after a rejected code the getter
            ' returns that code.
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                    ' The list gets its own cursor because a child control does not take the
                    ' form's Cursor while it has its own set.
                    lstInfo.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    lstInfo.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                    lstInfo.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Error 5 is the runtime's invalid procedure call or argument error.
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The default key from MIFARE1 stays unless the device's DX_I5 names a Stamms row whose ST_C3
    ''' is exactly 64 characters. In that case the decrypted value replaces it.
    ''' </summary>
    Private Sub Set_SM_PrivateKey_X()

        Dim ret_val As String
        Dim StammNr As String
        Dim FieldnameString As String
        Dim WhereString As String
        Dim noData As Boolean

        ' The default is set first, so every path that skips the lookups leaves the MIFARE1 key in
        ' place.
        SM_PrivateKey_X = MIFARE1.SM_PrivateKey

        FieldnameString = "DX_I5"
        WhereString = "where " & "DeviceNr=" & CStr(device.DeviceNr)
        ' noData marks a missing row; a missing row and an empty field both skip the second
        ' lookup.
        StammNr = Get_Field("quadalin.Devices", FieldnameString, WhereString, noData, False)
        If Not noData AndAlso StammNr <> "" Then

            FieldnameString = "ST_C3"
            ' StammNr is inserted without quotes, so it must be numeric text.
            WhereString = "where " & "StammNr=" & StammNr
            ret_val = Get_Field("quadalin.Stamms", FieldnameString, WhereString, noData, False)
            If Not noData AndAlso ret_val <> "" Then
                ' Values of any other length are ignored, and the default key stays.
                If ret_val.Length = 64 Then
                    SM_PrivateKey_X = Decrypt64(ret_val)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Serial characters 3 to 10 of DallevexPara and the table type "2D" or "6D" pick the module's
    ''' record. The record is written only when a stored field differs from the computed value.
    ''' </summary>
    Private Sub InsertOrUpdate_RFNM(ByVal DallevexPara As String)

        Dim DeviceNr As Integer
        Dim WhereString As String
        Dim OrderByString As String
        Dim FieldnameString As String
        Dim TableSuffix As String
        Dim RFNM_SNr As String

        Dim IP_SubnetMask As Integer
        Dim IP_Gateway As Integer
        Dim LineNr As Integer
        Dim StatusCnt As Integer
        Dim LBLNR_DX_I3 As Integer
        Dim Desc_RFNM As String
        Dim RFNM_IdentReference As String
        Dim RFNM_Data As String
        Dim RFNM_Prefix As String

        Dim ret_val As String

        Dim dummy_bool As Boolean
        Dim dummy_bool1 As Boolean
        Dim dummy_bool2 As Boolean
        Dim n As Integer
        Dim MaxRows As Integer
        Dim MaxFields As Integer

        Dim SQL_ExecUpdateStatement As String

        ' The suffix is both the DeviceTyp value in the lookup and the table argument of the
        ' update.
        If IsELSTW Then
            TableSuffix = "2D"
        Else
            TableSuffix = "6D"
        End If

        ' Mid$ is 1-based, so "AB12345678..." gives "12345678"; a shorter parameter gives a
        ' shorter serial.
        RFNM_SNr = Mid$(DallevexPara, 3, 8)
        WhereString = using2S("where DeviceTyp=# and DeviceSerienNr=#", _
            AddHk(TableSuffix), AddHk(RFNM_SNr))

        ' If the lookup reports no data, the method ends without inserting or updating anything.
        ret_val = Get_Field("quadalin.Devices", "DeviceNr", WhereString, dummy_bool, False)
        If Not dummy_bool Then

            'device von diesem Typ/device_seriennummer vorhanden?
            If ret_val <> "" Then
                ' DeviceNr is an Integer local starting at 0, so an empty result leaves it 0 and
                ' the dummy insert is tried.
                DeviceNr = valI(ret_val, False)
            End If

            ' OrElse means the dummy device is inserted only when no row with this type and serial
            ' was found.
            If (DeviceNr <> 0) OrElse Insert_Device_Dummy(TableSuffix, RFNM_SNr, _
                    LG(201), 0, bediener, device.DeviceMndt, 0, DeviceNr, True) Then

                FieldnameString = "TCP_HostAdresse,TCP_HostPort,DX_S0,DX_I1,DX_I2,DX_I3,DX_C1,DX_C3,LineNr,Status"
                WhereString = "where DeviceNr=" & CStr(DeviceNr)
                OrderByString = ""
                ' The array is declared (1, 10), so indexes start at 0, and only row 1 and columns
                ' 1 to 10 are read.
                MaxRows = 1
                MaxFields = 10

                Dim aryList2(MaxRows, MaxFields) As String
                ' A failed read leaves the record unchanged and shows nothing.
                If ReadXRowsXFields("quadalin.Devices", FieldnameString, WhereString, OrderByString, MaxFields, MaxRows, aryList2, 100, n, dummy_bool1, 0, 0) Then

                    ' Anything but exactly one row leaves the record untouched; the message box
                    ' appears only in debug mode.
                    If n <> 1 Then
                        If DO_DEBUGMODE Then
                            MsgBox1("Internal error: ACM RFNM not found.!", _
                                MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "DEBUGMODE")
                            Exit Sub
                        End If
                    Else

                        ' Mask and gateway are compared and stored as the integer from IpToLong.
                        ' The database text must equal CStr of that integer to count as unchanged.
                        IP_SubnetMask = IPF.IpToLong(device.IP_SubnetMask)
                        IP_Gateway = IPF.IpToLong(device.IP_Gateway)
                        ' Build_LabelNrI reads IPDevice.LabelNr, so IPDevice must hold the current
                        ' device's label here.
                        LBLNR_DX_I3 = CInt(Build_LabelNrI())
                        ' LineNr and Status are always written as 0, so a stored line or status
                        ' other than 0 forces an update.
                        LineNr = 0
                        StatusCnt = 0

                        ' A 74-character parameter is 2 + 8 serial characters plus a 64-character
                        ' description from position 11. DX_C1 becomes 24 zeros followed by that
                        ' description, and DX_C3 becomes the table suffix plus serial, e.g. 10
                        ' characters. Any other length stores empty values for both.
                        If DallevexPara.Length = 74 Then
                            RFNM_Prefix = StringS("0", 24)
                            Desc_RFNM = Mid$(DallevexPara, 11)
                            RFNM_Data = RFNM_Prefix & Desc_RFNM
                            RFNM_IdentReference = TableSuffix & RFNM_SNr
                        Else
                            RFNM_Data = ""
                            RFNM_IdentReference = ""
                        End If

                        ' aryList2 row 1, columns 1 to 10, follow the order of FieldnameString.
                        ' Reordering that list breaks these comparisons and the update below.
                        ret_val = aryList2(1, 1)
                        ' The first field that differs falls through to the full update; only when
                        ' all ten match does the Exit Sub skip it.
                        If ret_val = device.IP_Adresse Then
                            ret_val = aryList2(1, 2)
                            If ret_val = CStr(UDP_DevicePort) Then
                                ret_val = aryList2(1, 3)
                                ' DX_S0 stores ProgFlag offset by 2, and the update writes the
                                ' same offset.
                                If ret_val = CStr(device.ProgFlag + 2) Then
                                    ret_val = aryList2(1, 4)
                                    If ret_val = CStr(IP_SubnetMask) Then
                                        ret_val = aryList2(1, 5)
                                        If ret_val = CStr(IP_Gateway) Then
                                            ret_val = aryList2(1, 6)
                                            If ret_val = CStr(LBLNR_DX_I3) Then
                                                ret_val = aryList2(1, 7)
                                                ' Changes only within the first 24 characters of
                                                ' DX_C1 do not force an update. The stored text must
                                                ' have the same length and match from character 25
                                                ' on. For a 74-character parameter, both values are
                                                ' 88 characters and only the 64-character
                                                ' description is compared.
                                                If ret_val = RFNM_Data OrElse _
                                                    (ret_val.Length = RFNM_Data.Length AndAlso Mid(ret_val, 25) = Mid(RFNM_Data, 25)) Then
                                                    ret_val = aryList2(1, 8)
                                                    If ret_val = RFNM_IdentReference Then
                                                        ret_val = aryList2(1, 9)
                                                        If ret_val = CStr(LineNr) Then
                                                            ret_val = aryList2(1, 10)
                                                            If ret_val = CStr(StatusCnt) Then
                                                                'bereits aktuell
                                                                Exit Sub
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' All ten fields are rewritten from the computed values, whatever field
                        ' differed, together with DX_I5 and the two letzteaenderung columns.
                        SQL_ExecUpdateStatement = using1S("update # set ", "quadalin.Devices")
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using2S("TCP_HostAdresse=#,TCP_HostPort=#,", _
                            AddHk(device.IP_Adresse), CStr(UDP_DevicePort))
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1I("DX_S0=#,", CInt(device.ProgFlag + 2))
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1I("DX_I1=#,", IP_SubnetMask)
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1I("DX_I2=#,", IP_Gateway)
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1I("DX_I3=#,", LBLNR_DX_I3)
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1S("DX_C1=#,", EncloseOrNull(RFNM_Data))
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1S("DX_C3=#,", EncloseOrNull(RFNM_IdentReference))
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1I("LineNr=#,", LineNr)
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1I("Status=#,", StatusCnt)
                        ' DX_I5 is copied from the current device's row. Set_SM_PrivateKey_X reads
                        ' DX_I5 as the Stamm number.
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using2S("DX_I5=(select DX_I5 from # where devicenr=#),", "quadalin.Devices", CStr(device.DeviceNr))
                        ' now(*) is evaluated by the database, so the stored time is the server's.
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & "letzteaenderung_am=now(*),"
                        ' Quotes in the operator name are doubled because it is placed inside a
                        ' quoted literal.
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))

                        ' WhereString still holds the DeviceNr condition from the field read, so
                        ' only the module's own row is updated; reusing WhereString in between
                        ' would change the target row.
                        SQL_ExecUpdateStatement = SQL_ExecUpdateStatement & " " & WhereString

                        ' If the update fails, the tree and menu stay unchanged.
                        If DATABASE.SQL_ExecUpdateStatement(TBL_LESER, TableSuffix, "", SQL_ExecUpdateStatement, 0, dummy_bool2, "", -1, True) Then

                            ' After a successful update, the tree class node is inserted under the
                            ' first root node and the module menu entry is shown. This happens in
                            ' both branches.
                            If IsELSTW Then

                                ' Nodes.Item(0) throws when the tree has no root node, so
                                ' els5F.tv1 must already be filled.
                                If TVLV_FCT.clsElsRfnm.Class_Insert(els5F.tv1.Nodes.Item(0)) Then

                                    els5F.mConfig_RFNM_6D.Visible = True
                                    Exit Sub

                                End If

                            Else

                                If TVLV_FCT.clsEniqRfnm.Class_Insert(els5F.tv1.Nodes.Item(0)) Then

                                    ' Both branches show mConfig_RFNM_6D, including the "2D" case.
                                    els5F.mConfig_RFNM_6D.Visible = True

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' The result is a multiple of 1024 no larger than AliveIntv. It is taken from the low 12 tick
    ''' bits, halved until it fits. Example: 60000 gives a limit of 58. Ticks 3000 halve to 46,
    ''' giving 47104. An AliveIntv below 1024 always gives 0.
    ''' </summary>
    Private Function Random_AliveOffset(ByVal AliveIntv As Integer) As Integer

        ' The parameter is reused as the limit in units of 1024, and integer division drops the
        ' remainder, so 2047 gives 1.
        AliveIntv = AliveIntv \ 1024
        ' Masking keeps only the low 12 bits, giving 0 to 4095, also for a negative tick count.
        Random_AliveOffset = Get_TickCount() And &HFFF
        ' Each pass halves the value; from 4095 it takes at most 12 passes to reach 0, which stops
        ' the loop for a limit of 0.
        Do While Random_AliveOffset > AliveIntv
            Random_AliveOffset = Random_AliveOffset \ 2
        Loop
        ' Scaling back by 1024 keeps the result at or below the original AliveIntv, because the
        ' value is at most AliveIntv \ 1024.
        Random_AliveOffset = Random_AliveOffset * 1024

    End Function
    ''' <summary>
    ''' Characters 2, 4, 8-9, 11-12 and 14-15 of LabelNr are joined into 8 hex digits, e.g.
    ''' "12345678" gives 305419896. An empty LabelNr gives 0.
    ''' </summary>
    Private Function Build_LabelNrI() As Integer

        ' The empty case returns early, because the Mid$ calls below would only produce an empty
        ' hex string.
        If IPDevice.LabelNr = "" Then

            Build_LabelNrI = 0

        Else
            ' Example: LabelNr "X1X2XXX34X56X78" gives characters 2="1", 4="2", 8-9="34",
            ' 11-12="56", 14-15="78", so "12345678" is parsed as hex. A LabelNr shorter than 15
            ' characters gives fewer than 8 digits.
            Build_LabelNrI = CInt(valHexStrI(Mid$(IPDevice.LabelNr, 2, 1) & Mid$(IPDevice.LabelNr, 4, 1) & _
                Mid$(IPDevice.LabelNr, 8, 2) & Mid$(IPDevice.LabelNr, 11, 2) & Mid$(IPDevice.LabelNr, 14, 2)))

        End If

    End Function
End Class
