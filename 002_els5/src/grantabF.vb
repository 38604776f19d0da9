' A dialog that edits two switch bits, stored as a hex value in the sBytes field of
' quadalin.Device_Rechte, for every card selected in cardshowF's list on the first device in
' DEVICE1. Load creates the two checkbox and label rows. Shown fills the captions and merges each
' selected card's bits into sBitArray, so a box can show that the cards disagree. OK records the
' boxes the user changed in sBitUpdate and rewrites each card whose value then differs, committing
' or rolling back once at the end. The caller reads the outcome from Me.Tag ("ok" or "cancel") and
' the update count from cmdOk.Tag.
Option Strict Off
Option Explicit On

Friend Class grantabF
	Inherits System.Windows.Forms.Form
	
	Dim lv1 As cyvilor.ctrl_lv
	
	''' <summary>
	''' Merged state per bit (indices 1 and 2): -1 no card merged yet, 0 all cards off, 1 all on, 2
	''' mixed. These match the CheckState numbers, which cmdOk_Click relies on when it compares
	''' them.
	''' </summary>
	Dim sBitArray(2) As Integer
	''' <summary>
	''' Target per bit for the update: -1 leaves the bit untouched, 0 clears it, and any other value
	''' sets it.
	''' </summary>
	Dim sBitUpdate(2) As Integer
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormLoaded As Boolean
	
	''' <summary>
	''' Removes the rows added in Load, highest first, ignoring errors for rows already gone. It
	''' then marks the close as a programmatic one so FormClosing skips its cancel handling.
	''' </summary>
	Public Overloads Sub Unload()
		If Not FormLoaded Then Exit Sub
		Dim I As Short
		On Error Resume Next
		For I = 2 To 1 Step -1
			Call chkSBits.Unload(I)
			Call lblSBits.Unload(I)
		Next I
		On Error GoTo 0
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Close()
	End Sub
	
	Private FormMousePtr As Integer
	''' <summary>
	''' Also serves as a busy flag: nonzero while loading or saving, and OK, Esc and closing are
	''' refused meanwhile. Values other than 0, 11 and 13 raise error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0 'Default
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'Hourglass
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 'Arrow + Hourglass
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	Private Sub Get_OutputDescAll()
		Dim Query As String
		Dim Fields As String
		Dim Condition As String
		Dim I As Short
		Dim recordset As String
		Dim nodata As Boolean
		Fields = "Beschreibung"
		Condition = "where DeviceNr=" & DEVICE1.xdevice(1).DeviceNr & " and Ausgang="
		For I = 1 To 2
			Query = Condition & I
			recordset = ELS_5.Get_Field("quadalin.IO_Device_OutputDesc", Fields, Query, nodata, False)
			' The first output without a description stops the loop, so later boxes keep the LG
			' caption set in Shown.
			If nodata Then Exit For 
			chkSBits(I).Text = recordset
		Next I
	End Sub
	
	''' <summary>
	''' Merges one card's value into sBitArray, low bit to index 1. Example: 3 (binary 11) on a
	''' fresh array gives 1,1; a later card with 2 turns index 1 into 2 (mixed) and leaves index 2
	''' at 1.
	''' </summary>
	Private Sub Set_SBytesDevice(ByVal sBytesDevice As Integer)
		Dim I As Integer
		Dim J As Integer
		J = sBytesDevice
		For I = 1 To 2
			If (J And 1) = 1 Then
				If sBitArray(I) = -1 Then
					sBitArray(I) = 1
				ElseIf sBitArray(I) <> 1 Then 
					sBitArray(I) = 2
				End If
			Else
				If sBitArray(I) = -1 Then
					sBitArray(I) = 0
				ElseIf sBitArray(I) <> 0 Then 
					sBitArray(I) = 2
				End If
			End If
			J = J \ 2
		Next I
	End Sub
	
	Private Sub Get_SBits_Array()
		Dim RecordIndex As Integer
		Dim li As System.Windows.Forms.ListViewItem
		Dim Condition As String
		Dim Fields As String
		Dim recordset As String
		Dim StammNr As Integer
		Dim DeviceNr As Integer
		Dim mK As Integer
		Dim sBytes As Integer
		Dim I As Short
		Dim nodata As Boolean
		lv1 = cardshowF.lvCardShow
		Fields = "sBytes"
		DeviceNr = DEVICE1.xdevice(1).DeviceNr
		Do 
			li = lv1.Get_NextSelected(RecordIndex)
			If li Is Nothing Then Exit Do
			' Characters 3–4 of the item name give the card type; Mifare names are 6 characters
			' longer before the StammNr, which starts at position 15 or 21.
			If IsMifareTransponder(Mid(li.Name, 3, 2)) Then
				'Card: MifareClassic
				mK = 6
			Else
				mK = 0
			End If
			StammNr = valI(Mid(li.Name, 15 + mK), False)
			Condition = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
			recordset = ELS_5.Get_Field("quadalin.Device_Rechte", Fields, Condition, nodata, False)
			' A card without a rights row ends the whole scan, so later selected cards are not
			' merged.
			If nodata Then Exit Do 
			sBytes = valHexStrI(recordset)
			' Values outside 1..2, including a stored 0, count as 3 (both bits on).
			If sBytes < 1 Or sBytes > 2 Then sBytes = 3
			Call Set_SBytesDevice(sBytes)
		Loop 
		'Set CheckBoxState chkSBits
		For I = 1 To 2
			chkSBits(I).CheckState = CCheckBoxState(sBitArray(I))
		Next I
		lv1 = Nothing
	End Sub
	
	Private Function Set_SBits_Update() As Integer
		
		Dim RecordIndex As Integer
		Dim li As System.Windows.Forms.ListViewItem
		Dim Condition As String
		Dim Fields As String
		Dim recordset As String
		Dim StammNr As Integer
		Dim DeviceNr As Integer
		Dim mK As Integer
		Dim UpdateFlag As Boolean
		Dim sBytes As Integer
		Dim NewBytes As Integer
		Dim BitTest As Integer
		Dim RechteTest As Integer
		Dim J As Integer
		Dim nodata As Boolean
		Dim UpdateCount As Integer
		Dim rechte As Integer
		
		lv1 = cardshowF.lvCardShow
		Fields = "sBytes"
		DeviceNr = DEVICE1.xdevice(1).DeviceNr
		UpdateCount = 0
		rechte = DEVICE1.xdevice(1).DeviceMndt
		Do 
			li = lv1.Get_NextSelected(RecordIndex)
			If li Is Nothing Then Exit Do
			If IsMifareTransponder(Mid(li.Name, 3, 2)) Then
				'Card: MifareClassic
				mK = 6
			Else
				mK = 0
			End If
			StammNr = valI(Mid(li.Name, 15 + mK), False)
			
			' Cards without rights on this device are skipped and not counted.
			If Not STAMM1.Get_Device_Rechte(StammNr, DeviceNr, RechteTest) Then
				'########   keine Rechte !
			Else
				Condition = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
				recordset = ELS_5.Get_Field("quadalin.Device_Rechte", Fields, Condition, nodata, False)
				If nodata Then Exit Do 
				sBytes = valHexStrI(recordset)
				If sBytes < 1 Or sBytes > 2 Then sBytes = 3
				NewBytes = sBytes
				
				' For each bit with a target, OR sets it and XOR clears it again when the target
				' is 0. Example: sBytes 3, sBitUpdate(1)=0, sBitUpdate(2)=-1 gives 3 Or 1 = 3,
				' then Xor 1 = 2.
				BitTest = 1
				For J = 1 To 2
					If sBitUpdate(J) <> -1 Then
						NewBytes = NewBytes Or BitTest
						If sBitUpdate(J) = 0 Then NewBytes = NewBytes Xor BitTest
					End If
					BitTest = BitTest * 2
				Next J
				
				If NewBytes <> sBytes Then
					' Both bits on (3) is stored as 0, the inverse of the read-side mapping of 0
					' to 3. The change test above runs before this mapping.
					If NewBytes > 2 Then NewBytes = 0
					UpdateFlag = STAMM1.Update_Device_Rechte_OEM(StammNr, DeviceNr, 0, 0, 0, 0, 0, 0, 0, NewBytes, 0, ELS_5.bediener, rechte, False, True, False)
					If Not UpdateFlag Then
						nodata = True
						Exit Do 
					Else
						
						UpdateCount = UpdateCount + 1
					End If
				End If
			End If
			
		Loop 
		' Commit happens once for all cards. A failed update, or a missing rights row after at
		' least one update, rolls back every earlier update and reports 0. With no updates,
		' neither commit nor rollback is called.
		If UpdateCount > 0 Then
			If nodata Then
				Call DATABASE.Rollback()
				UpdateCount = 0
			ElseIf Not DATABASE.Commit() Then
				Call DATABASE.Rollback()
				UpdateCount = 0
			End If
		End If
		lv1 = Nothing
		Set_SBits_Update = UpdateCount
	End Function
	
	Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		If MousePointer <> 0 Then
			' While busy, resetting DialogResult keeps the form open.
			DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If
		Me.Tag = "cancel"
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		If MousePointer <> 0 Then Exit Sub
		MousePointer = 11
		cmdOk.Enabled = False
		cmdEsc.Enabled = False
		Dim I As Short
		Dim UpdateCount As Integer
		For I = 1 To 2
			' Only boxes the user moved away from the merged state get a target; the others stay
			' at -1 from Load.
			If CInt(chkSBits(I).CheckState) <> sBitArray(I) Then
				sBitUpdate(I) = chkSBits(I).CheckState
			End If
		Next I
		UpdateCount = Set_SBits_Update()
		cmdOk.Tag = CStr(UpdateCount)
		Me.Tag = "ok"
		MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub grantabF_KeyDown(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' Only plain F1 opens help; any modifier key is ignored.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
		
		Select Case KeyCode
			Case System.Windows.Forms.Keys.F1 'HELP!!
				els5F.ShowHelpContextID(0)
		End Select
	End Sub
	
	Private Sub grantabF_Shown(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		' The database reads run with the buttons still disabled from Load; they are enabled only
		' after both reads finish.
		MousePointer = 11
		Me.Refresh()
		chkSBits(1).Text = LG(1452)
		chkSBits(2).Text = LG(1453)
		Call Get_OutputDescAll()
		Call Get_SBits_Array()
		cmdOk.Enabled = True
		cmdEsc.Enabled = True
		MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	
	Private Sub grantabF_Load(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim I As Short
		Dim Aufzuege As Integer

		
		' FormLoaded keeps this setup from running twice; Disposed clears it.
		If FormLoaded = False Then
			FormLoaded = True
			UnloadMode = CONSTS.UnloadModeEnum.ulLoading
			
			Aufzuege = 18
			' The form, frame and buttons grow by one 18-pixel row. Aufzuege is then reused as the
			' top of each new row, starting from element 0.
			Me.Height = Me.Height + Aufzuege
			
			frmAB.Height = frmAB.Height + Aufzuege
			cmdOk.Top = cmdOk.Top + Aufzuege
			cmdEsc.Top = cmdEsc.Top + Aufzuege
			
			CenterToParent()
			Me.Text = Format2(LG(380), LG(1452) & " - " & LG(1453))
			frmAB.Text = " " & Format2(LG(1172), DEVICE1.xdevice(1).DeviceDesc) & " "
			
			Aufzuege = chkSBits(0).Top
			For I = 1 To 2
				sBitArray(I) = -1
				sBitUpdate(I) = 0
			Next I
			For I = 1 To 2
				sBitUpdate(I) = -1
				lblSBits.Load(I)
				lblSBits(I).Top = Aufzuege
				' Labels read "[A]" and "[B]".
				lblSBits(I).Text = "[" & Chr(64 + I) & "]"
				lblSBits(I).Visible = True
				chkSBits.Load(I)
				chkSBits(I).Top = Aufzuege
				chkSBits(I).Text = ".........."
				chkSBits(I).Visible = True
				Aufzuege = Aufzuege + 18
			Next I
			cmdOk.Text = LG(9)
			cmdEsc.Text = LG(10)
			cmdOk.Enabled = False
			cmdEsc.Enabled = False
		End If
	End Sub
	
	Private Sub grantabF_FormClosing(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' Handles only closes not started by the buttons or Unload: refused while busy, otherwise
		' reported as cancel.
		If UnloadMode = 0 Then 'X  oder System-Menü
			If MousePointer <> 0 Then
				eventArgs.Cancel = True
				Exit Sub
			End If
			Me.Tag = "cancel"
		End If
	End Sub
	
	Private Sub grantabF_Disposed(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	''' <summary>
	''' Keeps at least one bit checked: clearing one box while the other is clear checks the other.
	''' This fits the store, where no value means both bits off.
	''' </summary>
	Private Sub chkSBits_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSBits.CheckStateChanged
		Dim Index As Short
		Index = chkSBits.GetIndex(eventSender)
		If chkSBits(Index).CheckState = 0 Then
			If Index = 1 Then
				If chkSBits(2).CheckState = 0 Then
					chkSBits(2).CheckState = System.Windows.Forms.CheckState.Checked
				End If
			Else
				If chkSBits(1).CheckState = 0 Then
					chkSBits(1).CheckState = System.Windows.Forms.CheckState.Checked
				End If
			End If
		End If
	End Sub
End Class
