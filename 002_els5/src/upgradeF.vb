' Runs a licence upgrade dialog that takes either a chosen .els file or a customer serial and name
' typed into two text boxes. Handle_UpgradeFile picks the file, reads its ini keys into lic, and
' runs Check_KundenSerienNr, which compares lic with the current licence globals and writes a list
' of changes into lblInfo. UpgradeFromFile is set only when both steps pass, and it must be set
' before the form loads for the load event to leave the entry boxes unprepared. OK first checks
' typed input; once the boxes are hidden, it asks for confirmation and applies the upgrade.
' UnloadMode records how the form closes.
Option Strict Off
Option Explicit On

Friend Class upgradeF
	Inherits System.Windows.Forms.Form
	'UPGRADE_NOTE: DefInt A-Z statement was removed. Variables were explicitly declared as type Short. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="92AFACB6-ABA5-476D-8628-34143F80207F"'
	
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	''' <summary>
	''' Persisted in the registry under upgradeF_LastUsedDir so the open dialog starts where the
	''' last upgrade file was found.
	''' </summary>
	Private LastUsedDir As String
	Private UpgradeFile As String
	Private UpgradeFromFile As Boolean
	
	Private FormMousePtr As Integer
	''' <summary>
	''' Maps pointer codes to cursors: 0 is default, 11 is wait and 13 is app-starting. Any other
	''' value raises error 5, but only after FormMousePtr already holds it. cmdOk_Click uses 13 as a
	''' busy flag.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0
					Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Clears file mode and marks the close as ulUnload, so closing code can tell a programmatic
	''' close from a user close.
	''' </summary>
	Public Sub Unload()
		UpgradeFromFile = False
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Close()
	End Sub
	
  ''' <summary>
  ''' Stops at the first failing step. For example, a cancelled dialog returns False and leaves
  ''' UpgradeFromFile unchanged.
  ''' </summary>
  Public Function Handle_UpgradeFile() As Boolean
    If Not Select_UpgradeFile() Then
      Return False
    End If
    If Not Check_UpgradeFile() Then
      Return False
    End If
    UpgradeFromFile = True
    Return True
	End Function
	
	Private Function Select_UpgradeFile() As Boolean
		' An error in the dialog setup is shown only in debug mode, and execution then resumes at
		' the statement after the failing one.
		On Error GoTo Select_UpgradeFileError
		
		cDlg2Open.Title = LG(476) ' Upgrade auswählen
		Dim Filter As String
		Filter = "# (*.els)|*.els|# (*.*)|*.*"
		cDlg2Open.Filter = using2S(Filter, LG(477), LG(345))
		cDlg2Open.FilterIndex = 1
		cDlg2Open.ShowReadOnly = False
		cDlg2Open.CheckFileExists = True
		cDlg2Open.CheckPathExists = True
		
		' An empty setting starts in AppDir and an existing folder is reused. A stale folder
		' resets LastUsedDir to AppDir but leaves InitialDirectory unset.
		LastUsedDir = GetSetting(ELS_5.AppTitle, "Settings", "upgradeF_LastUsedDir", "")
		If LastUsedDir = "" Then
			cDlg2Open.InitialDirectory = ELS_5.AppDir
		ElseIf System.IO.Directory.Exists(LastUsedDir) Then 
			cDlg2Open.InitialDirectory = LastUsedDir
		Else
			LastUsedDir = ELS_5.AppDir
		End If
		'UPGRADE_WARNING: Action has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3998A8CC"'
    Dim dlgresult As System.Windows.Forms.DialogResult = cDlg2Open.ShowDialog()
    DoEvents(False)
		' The open dialog can change the process working directory, so drive and folder are reset
		' to AppDir0 whatever the user chose.
		ChDrive(ELS_5.AppDir0)
		ChDir(ELS_5.AppDir0)
		
		' On cancel the function returns False and UpgradeFile keeps its old value.
		If dlgresult <> System.Windows.Forms.DialogResult.OK Then Exit Function
		LastUsedDir = Extract_Pathname(cDlg2Open.FileName)
		If LastUsedDir <> "" Then
			SaveSetting(ELS_5.AppTitle, "Settings", "upgradeF_LastUsedDir", LastUsedDir)
		End If
		UpgradeFile = cDlg2Open.FileName
		Select_UpgradeFile = True
    Exit Function
		
		Select_UpgradeFileError: 
		If ELS_5.DO_DEBUGMODE Then
			MsgBox1(Err.Description, MsgBoxStyle.Exclamation, "DEBUGMODE")
		End If
    Resume Next
	End Function
	
	''' <summary>
	''' Returns False after showing a message at the first rule that fails. On success it fills
	''' lblInfo and returns True, with n counting the changed items.
	''' </summary>
	Private Function Check_KundenSerienNr() As Boolean
		
    Dim Msg As String
		
    Dim n As Integer

    Dim msg2, msg3, msg4, msg_a, msg_b As String
		Dim Kundennr As String = ""
		Dim Resp668 As Integer
		Dim tmp_ As String
		
		
		msg2 = using1S(LG(478), lic.xKUNDEN_SERIENNR) & vbCrLf ' "Achtung: die eingabe ist nicht korrekt." & vbNewLine
		
		' A 15-character serial equal to the string built from ANLAGEN_NR and OBJECT_PWD goes to
		' Check_ObjectPWD and leaves with False, without showing an upgrade summary.
		If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) And UserIsDBA Then
			If Len(lic.xKUNDEN_SERIENNR) = 15 Then ' TERMIN
				tmp_ = str0(ANLAGEN_NR, 6) & "-" & hex0(OBJECT_PWD, 8)
				If lic.xKUNDEN_SERIENNR = tmp_ Then
          Check_ObjectPWD(True) ''muss zumindest schon TERMINSERIENNUMMER eingegeben werden
          Exit Function
        End If
			End If
		End If
		
		' On failure the message shows the customer part together with the numeric part that
		' Split_KSNr produced.
		If Not Split_KSNr(lic.xKUNDEN_SERIENNR, Resp668, Kundennr) Then
			
			msg3 = msg2 & using1S(LG(479), Format2(CStr(Resp668), Kundennr)) ' "Diese Kundennummer ist ungeültig! ( %1 )" & vbNewLine
			MsgBox1(msg3, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		
		' Demo builds skip the plant number check. When ANLAGEN_NR_ALT is nonzero, lic must match
		' that old number, and a match jumps past the ANLAGEN_NR comparison.
		If Not DEMO_VERSION Then
			If ANLAGEN_NR_ALT <> 0 Then
				If lic.xANLAGEN_NR = ANLAGEN_NR_ALT Then GoTo lblupg
				msg3 = msg2 & using1I(LG(480), lic.xANLAGEN_NR) ' "Diese Anlagennummer ist ungeültig! ( %1 )" & vbNewLine
				MsgBox1(msg3, MsgBoxStyle.Exclamation, "")
				Exit Function
			End If
			If lic.xANLAGEN_NR <> ANLAGEN_NR Then
				msg3 = msg2 & using1I(LG(480), lic.xANLAGEN_NR) ' "Diese Anlagennummer ist ungeültig! ( %1 )" & vbNewLine
				MsgBox1(msg3, MsgBoxStyle.Exclamation, "")
				Exit Function
			End If
		End If
lblupg: 
		' Each differing field adds one line, showing the current value before the licence value,
		' and raises n by one.
		msg3 = ""
		If lic.xKUNDEN_NAME <> KUNDEN_NAME Then
			msg3 = msg3 & using1S(LG(481), lic.xKUNDEN_NAME) & vbNewLine
			n = n + 1
		End If
		
		If lic.xMAX_LESER <> MAX_LESER Then
			msg3 = msg3 & using2I(LG(482), MAX_LESER, lic.xMAX_LESER) & vbNewLine
			n = n + 1
		End If
		If lic.xMAX_MANDANT <> MAX_MANDANT Then
			msg3 = msg3 & using2I(LG(483), MAX_MANDANT, lic.xMAX_MANDANT) & vbNewLine
			n = n + 1
		End If
		If lic.xMAX_USER <> MAX_USER Then
			msg3 = msg3 & using2I(LG(484), MAX_USER, lic.xMAX_USER) & vbNewLine
			n = n + 1
		End If
		If lic.xMAX_PERSON <> MAX_PERSON Then
			msg3 = msg3 & using2I(LG(485), MAX_PERSON, lic.xMAX_PERSON) & vbNewLine
			n = n + 1
		End If
		
		' Bits 32 and 64 of the options are judged per build. Example: xOPTIONEN = 64 under V10
		' gives 64 And 32 = 0 and 64 And 64 = 64, so it is accepted. In the last branch, 64 And 64
		' is not 0, so it is refused.
		If lic.xOPTIONEN <> OPTIONEN Then
      Dim lic_DEMO_AREA_AVAIL As Boolean
      Dim lic_KALK_AREA_AVAIL As Boolean
      If DEMO_VERSION Then
        lic_DEMO_AREA_AVAIL = True
        lic_KALK_AREA_AVAIL = True
      Else
        If V10_VERSION Then
          lic_DEMO_AREA_AVAIL = (lic.xOPTIONEN And 32) = 0 'Demoversion nur für ABI/Realschule/Hauptschule möglich
          lic_KALK_AREA_AVAIL = (lic.xOPTIONEN And 64) = 64
        ElseIf USE_AREA_ZUO Then
          lic_DEMO_AREA_AVAIL = (lic.xOPTIONEN And 32) = 32
          lic_KALK_AREA_AVAIL = (lic.xOPTIONEN And 64) = 0 'Die Klassen sind einem Sammelbereich zugeordnet,wird im Moment nur von RS/HS/Volksschule benötigt.
        Else
          lic_DEMO_AREA_AVAIL = (lic.xOPTIONEN And 32) = 0 'Demoversion nur für ABI/Realschule/Hauptschule möglich
          lic_KALK_AREA_AVAIL = (lic.xOPTIONEN And 64) = 0 'Kalkulation ist möglich
        End If
      End If
      ' A refusal replaces msg3 with the error prefix, dropping the lines collected so far, and
      ' shows both option values in hex.
      If Not (lic_DEMO_AREA_AVAIL And lic_KALK_AREA_AVAIL) Then
        msg_a = hex0(OPTIONEN, 4)
        msg_b = hex0(lic.xOPTIONEN, 4)
        msg3 = msg2 & using2S(LG(992), msg_a, msg_b)
        MsgBox1(msg3, MsgBoxStyle.Exclamation, "")
        Exit Function

      End If
      msg_a = hex0(OPTIONEN, 4)
      msg_b = hex0(lic.xOPTIONEN, 4)
      msg3 = msg3 & using2S(LG(486), msg_a, msg_b) & vbNewLine
      n = n + 1
    End If
		
		' When nothing differs and no licence update is needed, the user sees an info message and
		' the function returns False.
		If (n = 0) And Not LicenseUpdateRequired Then ' KEIN Upgrade
			msg4 = LG(487) ' "Es sind keine Erweiterungen vorhanden."
			MsgBox1(msg4, MsgBoxStyle.Information, "")
			Exit Function
		End If
		' A required licence update adds a version line and counts as a change even when n was 0.
		If LicenseUpdateRequired Then ' LICENSE - UPDATE
			msg3 = msg3 & Me.Text & " -> V" & lic.xDB_VERSION
			n = n + 1
		End If
		
		Frame1.Text = KUNDEN_NAME
		Msg = LG(488) & vbNewLine & vbNewLine '"Diese Upgrades können Sie im Moment vornehmen:" & vbNewLine & vbNewLine
    Msg = Msg & msg3 & vbNewLine
		
		' Frame mit Leerzeilen auffüllen:
		Dim i As Integer
		' Pads the text so the frame keeps its height. For n = 2, passes 3 to 6 add four blank
		' lines; n of 6 or more adds none.
		For i = 1 To 6
			If i > n Then Msg = Msg & vbNewLine
		Next 
		Msg = Msg & LG(489) 'Dieses Fenster verlassen mit ¿¿ (Esc)
		
		' In manual mode a passed check hides the entry boxes, so the next OK click in cmdOk_Click
		' takes the confirm-and-apply branch.
		If Not UpgradeFromFile Then
			lblUpg(0).Visible = False
			lblUpg(1).Visible = False
			txtUpg(0).Visible = False
			txtUpg(1).Visible = False
		End If
		
		lblInfo.Text = Msg
		
		Check_KundenSerienNr = True
  End Function
	
	''' <summary>
	''' "@" as the default marks a missing key. AnlagenNr and Kunden_SerienNr are required, while a
	''' missing Kunden_Name falls back to the current name so it does not count as a change.
	''' </summary>
	Private Function Check_UpgradeFile() As Boolean
		
		Dim Section As String
		Dim Key As String
		Dim Value As String
		
		Section = "ELS-Software-Upgrade"
		
		Key = "AnlagenNr"
		Value = SearchIniString(UpgradeFile, Section, Key, "@")
		If Value = "@" Then
			MsgBox1(using1S(LG(491), UpgradeFile), MsgBoxStyle.Exclamation, "") ' "Keine gültige Upgrade datei ( %1 )"
			Exit Function
		ElseIf Not DEMO_VERSION AndAlso (Value <> CStr(ANLAGEN_NR)) Then
			MsgBox1(using2S(LG(490), Value, UpgradeFile), MsgBoxStyle.Exclamation, "") ' "Diese Datei ist für die Anlage Nr.:%1 nicht gültig!  ( %2 )" & vbNewLine
			Exit Function
		End If
		
		Key = "Kunden_Name"
		Value = SearchIniString(UpgradeFile, Section, Key, "@")
		If Value = "@" Then
			lic.xKUNDEN_NAME = KUNDEN_NAME
		Else
			lic.xKUNDEN_NAME = Value
		End If
		
		Key = "Kunden_SerienNr"
		Value = SearchIniString(UpgradeFile, Section, Key, "@")
		If Value = "@" Then
			MsgBox1(using1S(LG(491), UpgradeFile), MsgBoxStyle.Exclamation, "") ' "Keine gültige Upgrade datei ( %1 )"
			Exit Function
		Else
			lic.xKUNDEN_SERIENNR = Value
		End If
		Check_UpgradeFile = Check_KundenSerienNr()
	End Function
	
	''' <summary>
	''' Setting DialogResult closes the modal form.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		
		' While the confirmation is pending the pointer is 13, so a second click only beeps.
		If MousePointer = 13 Then
			BeepZ()
			Exit Sub
		End If
		
		' A visible serial box means typed input that has not yet been checked.
		If txtUpg(0).Visible Then 'ohne file direkt aus den textboxen
			'UPGRADE_WARNING: Couldn't resolve default property of object lic.xKUNDEN_SERIENNR. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			lic.xKUNDEN_SERIENNR = Trim(txtUpg(0).Text)
			'UPGRADE_WARNING: Couldn't resolve default property of object lic.xKUNDEN_SERIENNR. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If lic.xKUNDEN_SERIENNR = "" Then
				BeepZ()
				xSetFocus(txtUpg(0), False)
				Exit Sub
			End If
			lic.xKUNDEN_NAME = CheckSql(Trim(txtUpg(1).Text), True)
			' The name is required only when its box is enabled; Load disables it for users other
			' than Quadalin outside demo builds.
			If txtUpg(1).Enabled Then
				If lic.xKUNDEN_NAME = "" Then
					BeepZ()
					xSetFocus(txtUpg(1), False)
					Exit Sub
				End If
			End If
			' On failure focus returns to the serial box. On success the summary is shown and the
			' form stays open.
			If Not Check_KundenSerienNr() Then
				xSetFocus(txtUpg(0), False)
				Exit Sub
			End If
			
		Else
			' The busy pointer is reset to 0 on No or failure. On success it stays at 13 while the
			' form closes.
			MousePointer = 13
			If MsgBox1(LG(492) & Space(10), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
				MousePointer = 0
				Exit Sub
			End If
			' Reruns the same comparison, rebuilding lblInfo before the upgrade is accepted.
			If Not DoSoftwareUpgrade() Then
				MousePointer = 0
				Exit Sub
			End If
			pause(500)
			
      If LicenseUpdateRequired Then
        ' "Die Upgrade Schlüsseldatei ist für die falsche %1 -Version!"
        MsgBox1(using1S(LG(788), AddHk("DOM ELS5")), MsgBoxStyle.Information, "")
      End If

			' The OK result closes the modal form; UnloadMode tells later code that it ended
			' through OK.
			UnloadMode = CONSTS.UnloadModeEnum.ulOk
			Me.DialogResult = System.Windows.Forms.DialogResult.OK ' cmdOk 'Damit wird der code in den event gchupft ...
		End If
	End Sub
	
	Private Sub upgradeF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    ' F1 with no modifier keys opens help context 4610.
    If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
      Select Case eventArgs.KeyCode
        Case System.Windows.Forms.Keys.F1
          els5F.ShowHelpContextID(4610)
      End Select
    End If
	End Sub
	
	Private Sub upgradeF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
    'UPGRADE_WARNING: Event upgradeF.Activate may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	Private FormLoaded As Boolean
	Private Sub upgradeF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Runs once per instance; Disposed clears the flag.
		If FormLoaded Then Exit Sub
		FormLoaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		Me.CenterToParent()
		' Only manual entry mode sets up the boxes. Demo builds show just an info text, and
		' otherwise the name is prefilled and locked for users other than Quadalin.
		If Not UpgradeFromFile Then
			lblUpg(0).Text = LG(495) & " :" ' Kundenserienummer
			lblUpg(1).Text = LG(63) & " :" ' Kunden
			lblUpg(0).Visible = True
			lblUpg(1).Visible = True
			txtUpg(0).Visible = True
			txtUpg(1).Visible = True
			If DEMO_VERSION Then
				lblInfo.Text = LG(496) ' DEMO Version...
			Else
				lblInfo.Text = LG(497) & vbNewLine & "( " & LG(60) & " : " & CStr(ANLAGEN_NR) & " )"
				txtUpg(1).Text = KUNDEN_NAME
				If UserIsQuadalin Then
					txtUpg(0).Text = KUNDEN_SERIENNR
				Else
					txtUpg(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
					txtUpg(1).Enabled = False
				End If
			End If
		End If
		
		Me.Text = ELS5_INFO & LG(498) ' "Software Upgrade"
		cmdOk.Text = LG(9) ' "OK"
		cmdEsc.Text = LG(10) ' "ESC"
	End Sub
	
	Private Sub upgradeF_Disposed(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	Private Sub txtUpg_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtUpg.KeyPress
		' For the serial box only, allows backspace, dash, digits and A to H, with letters turned
		' to upper case. For example "b" becomes "B", while "z" is swallowed with a beep. The name
		' box is not filtered.
		Select Case txtUpg.GetIndex(eventSender)
			Case 0
				Dim A As String = UCase(CStr(eventArgs.KeyChar))
				Select Case A
					Case vbBack, "-"
					Case "0" To "9"
					Case "A" To "F"
						eventArgs.KeyChar = CChar(A)
					Case "G"
						eventArgs.KeyChar = CChar(A)
					Case "H"
						eventArgs.KeyChar = CChar(A)
					Case Else
						eventArgs.Handled = True
						BeepZ()
				End Select
		End Select
	End Sub

	' The customer serial is "Kundennr-Resp" with a numeric response part, split for the message.
	' The maker's check of a serial is not in the code and no key is made for it: each is refused.
	Private Function Split_KSNr(ByVal KSNr As String, ByRef Resp668 As Integer, ByRef Kundennr As String) As Boolean
		Dim p As Integer = InStr(KSNr, "-")
		Kundennr = KSNr
		' A position below 2 means there is no dash or it is the first character. For "1234-56", p
		' is 5, so Kundennr is "1234" and Resp668 is 56.
		If p < 2 Then Return False
		Kundennr = Microsoft.VisualBasic.Strings.Left(KSNr, p - 1)
		If Not IsNumeric(Mid(KSNr, p + 1)) Then Return False
		Resp668 = CInt(Val(Mid(KSNr, p + 1)))
		Return False
	End Function

	' The upgrade goes on only with the licence file that Check_KundenSerienNr accepts.
	Private Function DoSoftwareUpgrade() As Boolean
		Return Check_KundenSerienNr()
	End Function

End Class
