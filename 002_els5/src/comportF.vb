' A Windows Forms dialog for choosing COM ports 1 to 8 for three device groups and an IR dongle
' type for two of them, saving the choices to the ini file and to the shared xxCOM and IRDongle
' values. Load creates an xcomm object used only for probing, sets captions and decides which
' group frames are enabled, or sets DialogResult to Abort if the object cannot be created. Shown
' probes every port and enables options from the results. cmdOk writes the checked, enabled
' choices and returns OK; cmdEsc returns Cancel.
Option Strict Off
Option Explicit On

Imports skwcomm4

Friend Class comportF
#Region "form init"
	
	Private testcomm As skwcomm4.xcomm
	''' <summary>
	''' UnloadMode records how the dialog is ending: Load sets ulLoading, Shown resets it to ulUser,
	''' the buttons set ulOk or ulCancel, and Unload sets ulUnload.
	''' </summary>
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormMousePtr As Integer
    ''' <summary>
    ''' Set by Load and cleared by Disposed, so Load runs its setup once per form instance and
    ''' Unload only closes a loaded form.
    ''' </summary>
    Private FormLoaded As Boolean '  form and controls loaded

	Public Sub Unload()
        If FormLoaded Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
	End Sub
	
	''' <summary>
	''' Accepts only the codes 0, 11 and 13, mapped to cursors; any other value raises error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0
					Me.Cursor = Cursors.Default 'Pfeil
				Case 11
					Me.Cursor = Cursors.WaitCursor 'Eieruhr
				Case 13
					Me.Cursor = Cursors.AppStarting 'Pfeil und Eieruhr
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Returns False, its default value, when construction fails, after showing a message with the
	''' error description; Load then aborts the dialog.
	''' </summary>
	Private Function Create_TestComm() As Boolean
		On Error GoTo ErrHandler
		
		testcomm = New xcomm
		Create_TestComm = True
		Exit Function
		
ErrHandler: 
		MsgBoxDbg(using2S( LG(851), "xcomm", "skwcomm4.dll") & vbNewLine & "(" & Err.Description & ")", MsgBoxStyle.Exclamation, "")
	End Function
#End Region
	
#Region "Open Comm, Get ErrNo"
	''' <summary>
	''' Probes a port by opening and at once closing it, so True means the port could be opened. If
	''' opening fails, xErr gets the error number, keeping only its low 16 bits when all bits of
	''' &amp;H80040000 are set, e.g. &amp;H80041F45 becomes &amp;H1F45.
	''' </summary>
	Private Function OpenComm(ByVal COMx As Integer, ByRef xErr As Integer) As Boolean
		xErr = 0
		On Error GoTo ErrHandler
		
		With testcomm
			.CommPort = COMx
			.PortOpen = True
			.PortOpen = False
		End With
		OpenComm = True
		Exit Function
		
ErrHandler: 
		If (Err.Number And &H80040000) = &H80040000 Then
			xErr = Err.Number And &HFFFF
		Else
			xErr = Err.Number
		End If
	End Function
#End Region
	
#Region "cmdEsc"
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
#End Region
	
#Region "cmdOk"
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim I As Short
        Dim C2Changed As Boolean
        Dim C3Changed As Boolean

        ' Each frame is saved only if it is enabled and only from an option that is both enabled
        ' and checked, so disabled ports are never written.
        For I = 1 To 8
            If frmCom1.Enabled Then
                If optCom1(I - 1).Enabled Then
                    If optCom1(I - 1).Checked Then
                        WriteIniString(ELS5_Inifile, "Settings", "Handheld_ComPort", CStr(I))
                        xxCOM(1) = I
                    End If
                End If
            End If
            If frmCom2.Enabled Then
                If optCom2(I - 1).Enabled Then
                    If optCom2(I - 1).Checked Then
                        WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_ComPort", CStr(I))
                        ' Compared before xxCOM(2) is overwritten so the change can be detected
                        ' for the notice below.
                        C2Changed = (xxCOM(2) <> I)
                        xxCOM(2) = I
                    End If
                End If
            End If
            If frmCom3.Enabled Then
                If optCom3(I - 1).Enabled Then
                    If optCom3(I - 1).Checked Then
                        WriteIniString(ELS5_Inifile, "Settings", "Mod_ISDN_ComPort", CStr(I))
                        C3Changed = (xxCOM(3) <> I)
                        xxCOM(3) = I
                    End If
                End If
            End If
        Next

        ' A dongle setting is written only when the selection differs; with no item selected,
        ' SelectedIndex is -1 and that value is stored.
        If IRDongle1 <> cbIRDongle1.SelectedIndex Then
            IRDongle1 = cbIRDongle1.SelectedIndex
            WriteIniString(ELS5_Inifile, "Settings", "Handheld_IRDongle", CStr(IRDongle1))
        End If

        If IRDongle2 <> cbIRDongle2.SelectedIndex Then
            IRDongle2 = cbIRDongle2.SelectedIndex
            WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_IRDongle", CStr(IRDongle2))
        End If

        ' The notice appears only while ELSLINE_ONLINE2 is True and the group 2 or group 3 port
        ' actually changed.
        If (ELSLINE_ONLINE2 = True) And (C2Changed Or C3Changed) Then
            MsgBox1(using1S(LG(788), AddHk("ELS5 LINE")), MsgBoxStyle.Information, "")
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
	End Sub
#End Region
	
#Region "Form Key Down"
    Private Sub comportF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = e.KeyCode
        ' The modifier flags sit in the high word of KeyData: Shift, Control and Alt become bits
        ' 1, 2 and 4, so any held modifier exits and only a plain F1 opens help.
        Dim Shift As Short = e.KeyData \ &H10000
        If Shift And 7 Then Exit Sub

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(6610)

        End Select
    End Sub
#End Region

    Private Sub comportF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Indexed 1 to 8 to match the port numbers; element 0 is unused.
        Dim xOnline(8) As Boolean
        Dim ErrNo As Integer, I As Short

        Me.Refresh()
        MousePointer = 11

        'PORT SETTINGS----------------------------------------------------------------------
        CloseComm(xcomm1)
        ' For groups 2 and 3, a port is also enabled while ELSLINE_ONLINE2 is True when the probe
        ' failed with error &H1F45.
        For I = 1 To 8
            xOnline(I) = OpenComm(I, ErrNo)
            If frmCom1.Enabled Then optCom1(I - 1).Enabled = xOnline(I)
            If frmCom2.Enabled Then optCom2(I - 1).Enabled = xOnline(I) Or (ELSLINE_ONLINE2 = True And ErrNo = &H1F45)
            If frmCom3.Enabled Then optCom3(I - 1).Enabled = xOnline(I) Or (ELSLINE_ONLINE2 = True And ErrNo = &H1F45)
            ' The stored port is checked even when the probe disabled its option, but cmdOk then
            ' ignores it.
            If frmCom1.Enabled = True Then If I = xxCOM(1) Then optCom1(I - 1).Checked = True
            If frmCom2.Enabled = True Then If I = xxCOM(2) Then optCom2(I - 1).Checked = True
            If frmCom3.Enabled = True Then If I = xxCOM(3) Then optCom3(I - 1).Checked = True
        Next

        ' Only 0 or 1 matches the two items added in Load; any other value leaves the combo box
        ' unselected.
        Select Case IRDongle1
            Case 0 To 1 : cbIRDongle1.SelectedIndex = IRDongle1
        End Select

        Select Case IRDongle2
            Case 0 To 1 : cbIRDongle2.SelectedIndex = IRDongle2
        End Select

        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
	
    Private Sub comportF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I As Short
        Dim b As Boolean

        If (FormLoaded = True) Then exit sub

        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        CenterToParent()

        If Not Create_TestComm() Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        ' b is True when ELSDB_ONLINE1 is set without the line online, or when the line is online
        ' with mLineStartVisible and a non-MultiLine LINE1. It chooses the caption and enables
        ' frames 2 and 3.
        b = ELSDB_ONLINE1 And (ELSLINE_ONLINE2 = False)
        If b = False Then
            b = ELSLINE_ONLINE2 And mLineStartVisible
            If b Then b = (LINE1.MultiLine = False)
        End If
        If b Then
            Me.Text = LG(681)
        Else
            Me.Text = LG(680)
        End If

        frmCom1.Text = LG(561)
        frmCom2.Text = LG(560)
        frmCom3.Text = RemoveShortCut(LG(812))

        If (ELSLINE_ONLINE2 = True) And (LINE1.MultiLine = False) Then
            frmCom2.Text = frmCom2.Text & " [ELS5 LINE]"
            frmCom3.Text = frmCom3.Text & " [ELS5 LINE]"
        End If

        For I = 1 To 8
            optCom1(I - 1).Text = using1S(LG(682), CStr(I))
            optCom2(I - 1).Text = using1S(LG(682), CStr(I))
            optCom3(I - 1).Text = using1S(LG(682), CStr(I))
        Next

        ' Frame 3 additionally requires AUSSENSTELLEN; frame 1 is independent of b.
        frmCom1.Enabled = (PentagonOnly = False) Or XXX_ACM_LESER
        frmCom2.Enabled = b
        frmCom3.Enabled = b And AUSSENSTELLEN

        cbIRDongle1.Items.Add(LG(1178))
        cbIRDongle1.Items.Add("ACT-IR 220L+")
        cbIRDongle1.Visible = XXX_PDA_DEVICES

        cbIRDongle2.Items.Add(LG(1178))
        cbIRDongle2.Items.Add("ACT-IR 220L+")
        cbIRDongle2.Visible = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) And (ELSLINE_ONLINE2 = False)

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
    End Sub

    ''' <summary>
    ''' Clearing the flag lets a later Load on this instance run its setup again.
    ''' </summary>
    Private Sub comportF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
