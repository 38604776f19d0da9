' Edits which add-on modules sit in a device's four slots and the description of each module
' output, then saves them to the device tables. Each of the four combo boxes picks a module type
' per slot. The chosen types decide how many of the sixteen label/text pairs are enabled and which
' module and output each pair stands for. Descriptions live in ZMAusgDesc: Load and the combo
' handler fill it and txt_Leave writes edits back. cmdZM can query the live device to preset the
' slots, and cmdOk writes the slot code, the optional device reply and the descriptions. The
' MousePointer value doubles as a busy flag that blocks OK, Cancel and closing.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class conf_zmF
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Description text indexed by module slot (1 to 4) and output within that module (1 to 4); it
    ''' survives layout changes, so a slot keeps its texts when later slots are switched.
    ''' </summary>
    Private ZMAusgDesc(4, 4) As String
	''' <summary>
	''' Label colour per slot; slots 1 and 3 share one value and slots 2 and 4 another, so
	''' neighbouring modules alternate colour.
	''' </summary>
	Private bCol(4) As Integer
    ''' <summary>
    ''' Slot code read from DX_I4: one digit per used slot, "3" for combo item 1 and "1" for item 2,
    ''' or "0" when empty; cmdOk compares its new code with it.
    ''' </summary>
    Private zmconfX As String
    ''' <summary>
    ''' Device reply from cmdZM; it stays empty unless the device was queried, and only a
    ''' 20-character value makes cmdOk write Max_Transponder and DX_C1.
    ''' </summary>
    Private zmconf20 As String
	'----------------------------------------------------------------------
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormMousePtr As Integer
    Private FormLoaded As Boolean
	Private LoadingForm As Boolean 
	''' <summary>
	''' Only the runtime-loaded elements (index 1 and up) are removed, from the highest index down;
	''' element 0 of each control array stays.
	''' </summary>
	Public Sub Unload()
        If FormLoaded Then
            On Error Resume Next
            For iIndex As Short = 16 To 1 Step -1
                txt.Unload(iIndex)
                lblZM.Unload(iIndex)
            Next
            For iIndex As Short = 4 To 1 Step -1
                cb.Unload(iIndex)
            Next
            Array.Clear(ZMAusgDesc, 0, ZMAusgDesc.Length)
            On Error GoTo 0
            ' Setting ulUnload before Close means FormClosing does not cancel the close even while
            ' the form is busy.
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
	End Sub
    ''' <summary>
    ''' Any nonzero value means busy, and callers test it as a Boolean; only 0, 11 and 13 are
    ''' accepted, and anything else raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Dim FormHelpContextID As Integer
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    Private Sub cb_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cb.SelectedIndexChanged
        ' --- 3 - reset TXT-felder
        Dim Index As Short = cb.GetIndex(eventSender)
        ' Setting SelectedIndex on later combos below raises this event again; the static flag
        ' makes those nested calls return at once, so only the outer call lays out the fields.
        Static inCall As Boolean
        If inCall Then Exit Sub
        inCall = True
        On Error GoTo Err_Renamed
        Dim iFocusTxt As Short

		' Choosing item 0 ends the module chain: all later slots are forced to item 0 and
		' disabled, so their ItemData of 0 gives them no outputs in the loop below.
		If cb(Index).SelectedIndex = 0 Then
            cb(Index).BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
			For i As Short = Index + 1 To 4
                cb(i).BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                cb(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
					cb(i).SelectedIndex = 0
					cb(i).Enabled = False
			Next 
		Else
            cb(Index).BackColor = System.Drawing.ColorTranslator.FromOle(bCol(Index))
		End If
        Dim iTagPos As Short
        ' ItemData is the output count of a slot (0, 2 or 4), and iTagPos sums the counts of
        ' earlier slots. Example: slot 1 with 2 outputs and slot 2 with 4 gives fields 1-2 tagged
        ' "1.1","1.2" and fields 3-6 tagged "2.1" to "2.4". Only slots from Index on are
        ' rewritten.
        For i As Short = 1 To 4
            '.............. Position in Feldtext ermitteln
            Dim iItemData As Integer = VB6.GetItemData(cb(i), cb(i).SelectedIndex)
            If i >= Index Then
                For iPos As Short = iTagPos + 1 To iTagPos + iItemData
                    lblZM(iPos).Tag = i & "." & iPos - iTagPos
                    lblZM(iPos).BackColor = System.Drawing.ColorTranslator.FromOle(bCol(i))
                    lblZM(iPos).Text = LG(1277) & ": " & i & " - " & LG(1265) & ": " & iPos - iTagPos
                    lblZM(iPos).Enabled = True
                    '.............. das array nur laden, wenn forms Load ist.
                    If LoadingForm Then
                        If CStr(txt(iPos).Tag) <> "" Then
                            ZMAusgDesc(i, iPos - iTagPos) = CStr(txt(iPos).Tag)
                        End If
                    End If
                    txt(iPos).Text = ZMAusgDesc(i, iPos - iTagPos)
                    txt(iPos).BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
                    txt(iPos).Enabled = True
                Next iPos
                ' Focus goes to the first output of the slot just changed, and only once the form
                ' is shown and that slot has outputs.
                If Me.Visible Then
                    If i = Index Then
                        If iItemData <> 0 Then iFocusTxt = iTagPos + 1
                    End If
                End If
            End If
            iTagPos = iTagPos + iItemData
        Next i
		' Fields after the last used output are cleared and disabled, and their label Tag is
		' emptied.
		For iPos As Short = iTagPos + 1 To 16
            lblZM(iPos).Tag = ""
            lblZM(iPos).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
            lblZM(iPos).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0E0FF)
            lblZM(iPos).Text = "....."
            lblZM(iPos).Enabled = False
            txt(iPos).Text = ""
            txt(iPos).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0E0FF)
            txt(iPos).Enabled = False
		Next 
        If iFocusTxt > 0 Then
            xSetFocus(txt(iFocusTxt), False)
        End If
Exit_Sub:
        inCall = False
        Exit Sub
' Resume Exit_Sub also clears inCall, so the handler is not locked out after an error.
Err_Renamed:
        Display_ErrMsg(Err, Me.Name, "cb_Click", CStr(Index), False)
        Resume Exit_Sub
	End Sub
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' A busy form keeps its dialog open by setting DialogResult to None.
        If MousePointer Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
	End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim SQLcommand, ld, WhereStr As String
        Dim Auftrag, Ausgabe, AusgabeX, Beschreibung As String
        Dim fcMax_transponder As String
        Dim Mindest, Mindesttaste As Integer
        Dim Changed, recCount, lhsChangeOnly As Boolean
        ' Ignored while busy, so a second click cannot start a second save.
        If MousePointer Then Exit Sub
        MousePointer = 11
        Auftrag = ""
        Beschreibung = ""
        ' Builds the same digit code Load parses, stopping at the first slot set to item 0; e.g.
        ' items 1,2,0,0 give "31".
        For iCB As Short = 1 To 4
            Select Case cb(iCB).SelectedIndex
                Case 1
                    Auftrag = Auftrag & "3"
                Case 2
                    Auftrag = Auftrag & "1"
                Case Else
                    Exit For
            End Select
        Next
		If Auftrag = "" Then Auftrag = "0"
		' zmconf20 has 20 characters only after cmdZM ran, so without a device query neither field
		' is written.
		If Len(zmconf20) = 20 Then
			fcMax_transponder = Mid(zmconf20, 1, 2)
			' Example: the reply "0301" followed by 16 zeros starts with "03", so Max_Transponder
			' becomes 1000.
			If fcMax_transponder = "3F" Then
				Mindest = 3000
			Else
				Mindest = 1000
			End If
			If Not UpdateX_DeviceFeldX(device.DeviceNr, "Max_Transponder", CStr(Mindest), False) Then GoTo Err_
            If Not UpdateX_DeviceFeldX(device.DeviceNr, "DX_C1", zmconf20, True) Then
                Rollback()
                GoTo Err_
            End If
		End If
		' Only a changed slot code is written; setting lhsChangeOnly here makes the change record
		' below use -1 and no reader-name prefix.
		If Auftrag <> zmconfX Then
			WhereStr = "DX_I4"
            Beschreibung = LG(1276)
            If Not Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, WhereStr, Auftrag, Beschreibung, bediener, False) Then GoTo Err_
            Changed = True
            lhsChangeOnly = True
        End If
        ' Every enabled text is sanitised and written back even after a change is found; Changed
        ' compares against the stored description in Tag.
        For iTXT As Short = 1 To 16
            If Not txt(iTXT).Enabled Then Exit For
            Ausgabe = CheckSql(txt(iTXT).Text, True)
            txt(iTXT).Text = Ausgabe
            If Not Changed Then
                Changed = (Ausgabe <> CStr(txt(iTXT).Tag))
            End If
        Next
        If Changed Then
            '..... löschen of Descriptions
            Const tabname As String = "quadalin.IO_Device_OutputDesc"
            ' The descriptions are replaced as a whole: all rows of this device are deleted, then
            ' one row is inserted per enabled field, in field order.
            SQLcommand = using2S("delete from # where DeviceNr=#", tabname, CStr(device.DeviceNr))
            If Not SQL_ExecDeleteStatement(tabname, "", "", SQLcommand, 100, recCount, "", -1, False) Then
                Rollback()
                GoTo Err_
            End If
            For iTXT As Short = 1 To 16
                If Not txt(iTXT).Enabled Then Exit For
                ' Row values: device number, field number 1 to 16, then the text passed through
                ' AddHk.
                AusgabeX = device.DeviceNr & "," & iTXT & "," & AddHk(txt(iTXT).Text)
                SQLcommand = using2S("insert into # values (#)", tabname, AusgabeX)
                If Not SQL_ExecInsertStatement(tabname, "", "", SQLcommand, 0, recCount, "", -1, False) Then
                    Rollback()
                    GoTo Err_
                End If
            Next
            ' Mindesttaste is -1 when the slot code changed; for description-only changes it is
            ' device.DeviceMndt, and the reader name is prefixed to the description.
            If lhsChangeOnly Then '....... only lhs_num change
                Mindesttaste = -1
            Else
                ld = Get_LeserName50(device.DeviceNr) & " : "
                Beschreibung = ld & LG(1276)
                Mindesttaste = device.DeviceMndt
            End If
            If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), Beschreibung, bediener, Mindesttaste, True) Then
                Rollback()
                GoTo Err_
            End If
        End If
		MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
' On failure the busy flag is cleared but DialogResult is not set, so the dialog stays open for
' another try.
Err_: 
		MousePointer = 0
	End Sub
	Private Sub cmdZM_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZM.Click
        '.. Zusatzmodule abfragen
        Dim IPADR_Port_4Byte, ld, Auftrag As String
        Dim Drivermsg As Boolean
        MousePointer = 11
        Auftrag = ""
        frm2.Enabled = False
        cmdZM.Enabled = False
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
        With device
            ' Buttons and the field frame stay disabled during the device exchange; the "Q" reply
            ' comes back in Auftrag.
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "Q", -1, 2, False, Auftrag) Then
                ' A reply starting with "V1" means modules are not supported; zmconf20 then gets a
                ' fixed 20-character value whose slot characters are all "0", so no module is
                ' preselected.
                If VB.Left(Auftrag, 2) = "V1" Then
                    If xLG_PG = 1 Then
                        ld = using1S("Firmwareversion: '" & "#" & "' unterstützt keine Zusatzmodule.!", Auftrag)
                    Else
                        ld = using1S("Firmware version: '" & "#" & "' doesn't support Add-On-Modules.!", Auftrag)
                    End If
                    MsgBox1(ld, MsgBoxStyle.Exclamation, "")
                    zmconf20 = "0301" & StringS("0", 16)
                Else
                    If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "S8X", -1, 2, False, zmconf20) Then GoTo Exit_Sub
                    Drivermsg = True
                End If
                ' Characters 5 to 14 of the reply are taken, and the first four of them are read
                ' as slot digits with the same "3"/"1" coding as DX_I4.
                IPADR_Port_4Byte = Mid(zmconf20, 5, 10)
                ' Resetting slot 1 to item 0 first clears and disables all later slots through the
                ' combo handler, before the reply digits are applied.
                cb(1).SelectedIndex = 0
                pause(300)
                For iCB As Short = 1 To 4
                    Select Case Mid(IPADR_Port_4Byte, iCB, 1)
                        Case "3"
                            cb(iCB).SelectedIndex = 1
                        Case "1"
                            cb(iCB).SelectedIndex = 2
                        Case Else
                            Exit For
                    End Select
                Next
                ' The info message appears only when the "S8X" query answered and still no module
                ' was found.
                If cb(1).SelectedIndex = 0 Then
                    If Drivermsg Then
                        MsgBox1(LG(1278) & Space(10), MsgBoxStyle.Information, "")
                    End If
                End If
            End If
        End With
        '....... finally
Exit_Sub:
        cmdEsc.Enabled = True
        cmdOk.Enabled = True
        cmdZM.Enabled = True
        frm2.Enabled = True
        MousePointer = 0
        xSetFocus(cmdZM, False)
    End Sub

    Private Sub conf_zmF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        With eventArgs
            ' F1 without Shift, Control or Alt opens help for HelpContextID, which Load sets to
            ' 4222.
            If Not (.Shift Or .Control Or .Alt) Then
                Select Case .KeyCode
                    Case System.Windows.Forms.Keys.F1
                        els5F.ShowHelpContextID(Me.HelpContextID)

                End Select
            End If
		End With
	End Sub
    Private Sub conf_zmF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        ' The closing guard only applies from now on, after Load has set ulLoading.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub conf_zmF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Dim Satzvorhanden As Boolean
        ' Load runs only once per form instance; Disposed clears the flag.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        LoadingForm = True
        Me.Text = Format2(LG(1276), xDeviceTypen(21)) : Me.Icon = deviceF.Icon
        frm1.Text = Format2(LG(1276), LG(494))
        frm2.Text = ""
        '...............................................................
        bCol(1) = &HD0FF
        bCol(2) = &HB0FF
        bCol(3) = &HD0FF
        bCol(4) = &HB0FF

        ' Element 0 is a disabled template moved up one step, so slot 1 takes its old place and
        ' each loaded combo sits 34 below the previous one.
        cb(0).Enabled = False : cb(0).Top = cb(0).Top - 34
        For iIDX As Short = 1 To 4
            cb.Load(iIDX) : cb(iIDX).Top = cb(iIDX - 1).Top + 34
            cb(iIDX).Items.Add("  " & iIDX & " - " & LG(1278))
            cb(iIDX).Items.Add("  " & iIDX & " - " & LG(1279))
            cb(iIDX).Items.Add("  " & iIDX & " - " & LG(1280))
            ' ItemData holds each item's output count: item 0 has 0, item 1 has 2, item 2 has 4,
            ' so four slots give at most 16 outputs, one per text field.
            VB6.SetItemData(cb(iIDX), 0, 0)
            VB6.SetItemData(cb(iIDX), 1, 2)
            VB6.SetItemData(cb(iIDX), 2, 4)
            cb(iIDX).Visible = True
        Next
        cmdZM.Text = LG(1276) & " ?"
        cmdZM.Visible = (Not ELSLINE_ONLINE2)
        '... initialize ZM-features
        lblZM(0).Top = lblZM(0).Top - 17 : txt(0).Top = txt(0).Top - 17
        lbl2.Text = LG(1277) & " - " & LG(1265) : lbl3.Text = LG(120)
        For iIDX As Short = 1 To 16
            lblZM.Load(iIDX) : lblZM(iIDX).Top = lblZM(iIDX - 1).Top + 17
            lblZM(iIDX).Text = "....." : lblZM(iIDX).Enabled = False : lblZM(iIDX).Visible = True
            txt.Load(iIDX) : txt(iIDX).Top = txt(iIDX - 1).Top + 17
            txt(iIDX).Text = ""
            txt(iIDX).Enabled = False : txt(iIDX).Visible = True
        Next
        cmdOk.Text = LG(97) : cmdEsc.Text = LG(10)
        Dim FldName, WhereStr, WhereStrX As String
        FldName = "DX_I4"
        WhereStr = "where DeviceNr=" & device.DeviceNr
        ' An empty DX_I4 becomes "0", which equals the code cmdOk builds when no slot is used, so
        ' nothing is written in that case.
        zmconfX = Get_Field("quadalin.Devices", FldName, WhereStr, Satzvorhanden, False)
        If zmconfX = "" Then zmconfX = "0"
        If Not Satzvorhanden Then
            FldName = "Beschreibung"
            WhereStrX = WhereStr & " and Ausgang="
            For iIDX As Short = 1 To 16
                WhereStr = WhereStrX & iIDX
                ' The stored description goes into the text box Tag, where the combo handler picks
                ' it up during Load and cmdOk compares edits against it.
                txt(iIDX).Tag = Get_Field("quadalin.IO_Device_OutputDesc", FldName, WhereStr, Satzvorhanden, False)
                If Satzvorhanden Then Exit For
            Next
        End If

		' The new combos start with no selection, so this assignment runs the handler; the digits
		' of zmconfX then select the slots one by one while LoadingForm is still set.
		cb(1).SelectedIndex = 0
        For iIDX As Short = 1 To 4 '......... Zusatzmodule ermittlen
            Select Case Mid(zmconfX, iIDX, 1)
                Case "3"
                    cb(iIDX).SelectedIndex = 1
                Case "1"
                    cb(iIDX).SelectedIndex = 2
                Case Else
                    Exit For
            End Select
        Next
        ' Cleared so that cmdOk writes no device reply unless cmdZM ran in this session.
        zmconf20 = ""
        HelpContextID = 4222
        LoadingForm = False
    End Sub

    Private Sub conf_zmF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close is cancelled while busy; closes started in code set another UnloadMode
        ' first.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            If MousePointer Then
                eventArgs.Cancel = True
            End If
        End If
    End Sub

    Private Sub conf_zmF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' Lets a new instance run Load again.
        FormLoaded = False
    End Sub

    Private Sub txt_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txt.KeyPress
        ' Enter moves to the next field like Tab and is not passed on to the text box.
        If Asc(eventArgs.KeyChar) = 13 Then
            SendKeys.SendWait("{Tab}")
            eventArgs.Handled = True
        End If
    End Sub
    Private Sub txt_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txt.Leave
        Dim Index As Short = txt.GetIndex(eventSender)
        On Error Resume Next
        Dim i As Integer
        ' The label Tag has the form "module.output" with a one-digit module, so the search starts
        ' at position 2; e.g. "2.3" stores the text in ZMAusgDesc(2, 3). Errors from an empty Tag
        ' are ignored by On Error Resume Next.
        Dim p1 As Integer = InStr(2, CStr(lblZM(Index).Tag), ".", CompareMethod.Text)
        i = valI(Mid(CStr(lblZM(Index).Tag), 1, p1 - 1), False)
        Dim j As Integer = valI(Mid(CStr(lblZM(Index).Tag), p1 + 1), False)
        ZMAusgDesc(i, j) = txt(Index).Text
        On Error GoTo 0
	End Sub
End Class
