' Edits the extra readers of the terminal held in the global device, stored as rows of
' quadalin.Device_OtherData keyed by DeviceNr, DeviceTyp and LeserIdx. Load picks the reader type
' from the terminal type and calls Get_AdditionalReaders, which fills the controls.
' UpdateOrInsertReaders later compares each control with its Tag to find edits, validates them,
' writes only changed columns and then refreshes the Tags. Delete removes one row, LE reads the
' reader list back from the terminal into the dialog, and Prog saves before sending the list to
' the terminal. A MousePointer value other than 0 marks the dialog as busy; every button handler
' except LE returns at once while it is set.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Dialog for up to three extra readers of one terminal. Slot i uses the controls at index i and
''' the quadalin.Device_OtherData row with LeserIdx i+1. Each text box's Tag holds the value last
''' loaded or saved.
''' </summary>
Friend Class conf_lemfF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Two-character reader type code chosen in Load ("25" or "61"); it is written as DeviceTyp of
	''' every row and prefixed to serials sent to or read from the terminal.
	''' </summary>
	Private AcmLeserTyp As String
	
    ''' <summary>
    ''' Checked in FormClosing; Load sets it to ulLoading and Shown resets it to ulUser once focus
    ''' is placed.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
	
	Private DeviceNr As Integer
	
	''' <summary>
	''' Number of slots in use: 3, or 1 for terminal type "2E"; it also caps the row count read from
	''' the table and the count reported by the terminal.
	''' </summary>
	Private MaxExtReader As Integer
	
	''' <summary>
	''' True when the ini setting Device_KomGeh is "1"; it makes the booking-type combo visible and
	''' is passed on when the combo list is filled.
	''' </summary>
	Private DeviceKomGeh As Boolean
	
	''' <summary>
	''' Makes Load run only once per instance and lets Unload close only a form that was loaded;
	''' Disposed clears it.
	''' </summary>
	Private FormLoaded As Boolean
	
	''' <summary>
	''' Closes the dialog with UnloadMode set to ulUnload, so the busy check in FormClosing, which
	''' only acts when UnloadMode is 0, does not block it.
	''' </summary>
	Public Sub Unload()
        If FormLoaded Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
	End Sub
	
	Private Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property
	
    ''' <summary>
    ''' Also acts as the busy flag: 11 (wait cursor) while work runs, 0 when idle.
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
                    ' Any value other than 0, 11 or 13 raises run-time error 5; the field keeps
                    ' the bad value.
                    Err.Raise(5)
            End Select
        End Set
    End Property

	''' <summary>
	''' Returns True when some row of this reader type with the given serial, in any slot 1 to 3,
	''' has a non-empty description. There is no DeviceNr filter, so rows of every terminal count.
	''' On a database error DbError is set and the result stays False, so callers must test DbError
	''' first.
	''' </summary>
	Private Function CheckIfReaderExists(ByVal DeviceSNr As String, ByRef DeviceDesc As String, ByRef DbError As Boolean) As Boolean
		Dim SqlStmnt As String
		Dim TblCols As String
		Dim WhereClause As String
		
		TblCols = "Beschreibung"
		SqlStmnt = "quadalin.Device_OtherData"
		' Single quotes in the serial are doubled so it stays inside the quoted SQL literal.
		WhereClause = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", AcmLeserTyp, Replace(DeviceSNr, "'", "''"))
		WhereClause = WhereClause & " and LeserIdx in (1,2,3)"
		DeviceDesc = Get_Field(SqlStmnt, TblCols, WhereClause, DbError, False)
		If Not DbError Then CheckIfReaderExists = (DeviceDesc <> "")
	End Function
	
	''' <summary>
	''' Reloads all slots from the table. It first clears every slot and sets each Tag to the
	''' cleared value, so a slot with no row reads as empty and unchanged. It then fills each slot
	''' that has a row. It returns False, with the slots left cleared, when the read fails.
	''' </summary>
	Private Function Get_AdditionalReaders() As Boolean
		Dim TblData(,) As String
		Dim TblCols As String
		Dim WhereClause As String
		Dim SortClause As String
		Dim SqlStmnt As String
		Dim LastDataIdx As Integer
        Dim LeserIdx As Short
		Dim BufIdx As Integer
		Dim BufJdx As Integer
		Dim DelEnabled As Boolean
		
        ' txtTyp always shows and keeps AcmLeserTyp, because the type is fixed per dialog.
        For LeserIdx = 0 To 2
            txtDesc(LeserIdx).Tag = ""
            txtTyp(LeserIdx).Tag = AcmLeserTyp
            txtSNr(LeserIdx).Tag = ""
            txtKBez(LeserIdx).Tag = ""
			txtDesc(LeserIdx).Text = CStr(txtDesc(LeserIdx).Tag)
			txtTyp(LeserIdx).Text = CStr(txtTyp(LeserIdx).Tag)
			txtSNr(LeserIdx).Text = CStr(txtSNr(LeserIdx).Tag)
			txtKBez(LeserIdx).Text = CStr(txtKBez(LeserIdx).Tag)
            txtSNr(LeserIdx).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
			cbKomGeh(LeserIdx).SelectedIndex = -1
			' The combo Tag stores the selected index as a string; -1 means no booking type.
			cbKomGeh(LeserIdx).Tag = CStr(cbKomGeh(LeserIdx).SelectedIndex)
        Next LeserIdx
		
        SqlStmnt = "quadalin.Device_OtherData"
        TblCols = "LeserIdx,Beschreibung,DeviceSerienNr,KBez20,ZE_Buchung"
        WhereClause = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp)
        WhereClause = WhereClause & " and LeserIdx in (1,2,3)"
        SortClause = "order by LeserIdx"
        ' The buffer is indexed from 1 by row and from 1 by column, matching the five columns in
        ' TblCols.
        ReDim TblData(MaxExtReader, 5)
        If Not ReadXRowsXFields(SqlStmnt, TblCols, WhereClause, SortClause, 5, MaxExtReader, TblData, 100, LastDataIdx, False, 0, 0) Then
            Erase TblData
            Exit Function
        End If

        For BufIdx = 1 To LastDataIdx
            ' Column 1 holds the 1-based LeserIdx, so a row with LeserIdx 3 fills slot 2. Rows are
            ' mapped by this value, not by their position in the result.
            LeserIdx = CShort(valB(TblData(BufIdx, 1)) - 1)
            txtDesc(LeserIdx).Tag = TblData(BufIdx, 2)
            txtDesc(LeserIdx).Text = CStr(txtDesc(LeserIdx).Tag)
            txtSNr(LeserIdx).Tag = TblData(BufIdx, 3)
            txtSNr(LeserIdx).Text = CStr(txtSNr(LeserIdx).Tag)
            txtKBez(LeserIdx).Tag = TblData(BufIdx, 4)
            txtKBez(LeserIdx).Text = CStr(txtKBez(LeserIdx).Tag)
            ' Selects the entry whose ItemData equals the stored ZE_Buchung; when none matches,
            ' the selection stays at -1.
            For BufJdx = 0 To cbKomGeh(LeserIdx).Items.Count - 1
                If CStr(VB6.GetItemData(cbKomGeh(LeserIdx), BufJdx)) = TblData(BufIdx, 5) Then cbKomGeh(LeserIdx).SelectedIndex = BufJdx : Exit For
            Next BufJdx
            cbKomGeh(LeserIdx).Tag = CStr(cbKomGeh(LeserIdx).SelectedIndex)
            DelEnabled = (txtSNr(LeserIdx).Text <> "")
            cmdDel(LeserIdx).Enabled = DelEnabled
            ' Rows arrive ordered by LeserIdx, so each filled slot disables the delete button of
            ' the slot before it. Only the last filled slot can be deleted, which keeps the filled
            ' slots contiguous. Example: rows 1 and 2 leave only cmdDel(1) enabled.
            If LeserIdx > 0 And DelEnabled Then cmdDel(LeserIdx - 1).Enabled = False
        Next BufIdx
        Erase TblData

        Get_AdditionalReaders = True
	End Function
	
	''' <summary>
	''' Builds the request as a two-character reader count followed by three 10-character entries. A
	''' filled slot gives type plus serial; an empty one gives ten zeros. Example: one reader "25"
	''' with serial "1234ABCD" gives count 1, then "251234ABCD", "0000000000", "0000000000". The
	''' request goes out with command XA* at data address 16, then T6* with data "00" at address 1.
	''' The success message and the True result come only when both sends succeed.
	''' </summary>
	Private Function Prog_AdditionalReaders() As Boolean
		Dim ReaderArr(2) As String
		Dim Rqst As String
        Dim AnswerStr As String = ""
        Dim LeserIdx As Short
		Dim LeserAnz As Integer
		With device
			For LeserIdx = 0 To 2
				If txtSNr(LeserIdx).Text = "" Then
					ReaderArr(LeserIdx) = StringS("0", 10)
				Else
					ReaderArr(LeserIdx) = txtTyp(LeserIdx).Text & txtSNr(LeserIdx).Text
					LeserAnz = LeserAnz + 1
				End If
			Next LeserIdx
			Rqst = hex0(LeserAnz, 2) & ReaderArr(0) & ReaderArr(1) & ReaderArr(2)
			domcom5e.Set_DataAddr(16, -1)
			domcom5e.Set_DataHexBuf(Rqst)
			If Not Send_DomCom(.IP_Adresse, .IP_Port, CStr(.DeviceTyp.Value), CStr(.DeviceSNr.Value), .DeviceDesc, "XA*", -2, 2, False, AnswerStr) Then Exit Function
			domcom5e.Set_DataAddr(1, -1)
			domcom5e.Set_DataHexBuf("00")
			If Not Send_DomCom(.IP_Adresse, .IP_Port, CStr(.DeviceTyp.Value), CStr(.DeviceSNr.Value), .DeviceDesc, "T6*", -2, 2, False, AnswerStr) Then Exit Function
			Call MsgBox1(LG(790), MsgBoxStyle.Information, "")
			Prog_AdditionalReaders = True
		End With
	End Function
	
	''' <summary>
	''' Works in two passes. The first validates all slots and records which fields differ from
	''' their Tags. The second writes only the changed slots. Any rejection focuses the field at
	''' fault and returns False before anything is written. UpdInsDone reports whether a row was
	''' written. A True result with UpdInsDone False means nothing had changed.
	''' </summary>
	Private Function UpdateOrInsertReaders(ByRef UpdInsDone As Boolean) As Boolean
		Dim TmpStr As String
		Dim TblName As String
		Dim SqlStmnt As String
		Dim TblCols As String
		Dim TblVals As String
		Dim TblSet As String
		Dim TxtInfo As String
		Dim TmpBediener As String
		Dim DeviceDesc As String = ""
		Dim DescHasBeenChanged() As Boolean
		Dim SNrHasBeenChanged() As Boolean
		Dim KBezHasBeenChanged() As Boolean
		Dim KomGehHasBeenChanged() As Boolean
		Dim SNrExists() As Boolean
		Dim DataHasBeenChanged As Boolean
		Dim CheckError As Boolean
		Dim ReaderExists As Boolean
		Dim AnswerOK As Boolean
		Dim DbError As Boolean
        Dim LeserIdx As Short
        Dim LeserIdx2 As Integer
        Dim SNrIdx As Integer
		Dim ZE_Buchung As Integer
		
        ReDim DescHasBeenChanged(2)
        ReDim SNrHasBeenChanged(2)
        ReDim KBezHasBeenChanged(2)
        ReDim KomGehHasBeenChanged(2)
        ReDim SNrExists(2)

        For LeserIdx = 0 To 2
            LeserIdx2 = LeserIdx + 1

            ' Description and short name are passed through CheckSql before being checked or
            ' stored. The result is written back to the text box, so the compare with Tag below
            ' uses the processed text.
            txtDesc(LeserIdx).Text = CheckSql(txtDesc(LeserIdx).Text, True)
            txtKBez(LeserIdx).Text = CheckSql(txtKBez(LeserIdx).Text, True)
            ' A slot with any text needs both description and serial; the short name is optional.
            If txtDesc(LeserIdx).Text <> "" Or txtSNr(LeserIdx).Text <> "" Or txtKBez(LeserIdx).Text <> "" Then
                If txtDesc(LeserIdx).Text = "" Then
                    CtrlsEnabled = True
                    Call BeepZ()
                    xSetFocus(txtDesc(LeserIdx), False)
                    Exit Function
                ElseIf txtSNr(LeserIdx).Text = "" Then
                    CtrlsEnabled = True
                    Call BeepZ()
                    xSetFocus(txtSNr(LeserIdx), False)
                    Exit Function
                End If
            ElseIf CStr(txtSNr(LeserIdx).Tag) <> "" Then 'see Get_AdditionalReaders()
                CtrlsEnabled = True
                System.Windows.Forms.Application.DoEvents()
                txtDesc(LeserIdx).Text = CStr(txtDesc(LeserIdx).Tag)
                txtSNr(LeserIdx).Text = CStr(txtSNr(LeserIdx).Tag)
                txtKBez(LeserIdx).Text = CStr(txtKBez(LeserIdx).Tag)
                Call BeepZ()
                xSetFocus(txtDesc(LeserIdx), False)
                Exit Function
            Else
                ' A booking type alone does not fill a slot, so an empty slot keeps no selection.
                cbKomGeh(LeserIdx).SelectedIndex = -1
                ' An empty slot may not precede a filled one: slot 0 empty with slot 1 or 2
                ' filled, or slot 1 empty with slot 2 filled, is rejected. This keeps readers
                ' packed from the first slot.
                Select Case LeserIdx
                    Case 0
                        If txtSNr(1).Text <> "" Or txtSNr(2).Text <> "" Then
                            CtrlsEnabled = True
                            Call BeepZ()
                            xSetFocus(txtDesc(LeserIdx), False)
                            Exit Function
                        End If
                    Case 1
                        If txtSNr(2).Text <> "" Then
                            CtrlsEnabled = True
                            Call BeepZ()
                            xSetFocus(txtDesc(LeserIdx), False)
                            Exit Function
                        End If
                End Select
            End If

            DescHasBeenChanged(LeserIdx) = (txtDesc(LeserIdx).Text <> CStr(txtDesc(LeserIdx).Tag))
            SNrHasBeenChanged(LeserIdx) = (txtSNr(LeserIdx).Text <> CStr(txtSNr(LeserIdx).Tag))
            KBezHasBeenChanged(LeserIdx) = (txtKBez(LeserIdx).Text <> CStr(txtKBez(LeserIdx).Tag))
            KomGehHasBeenChanged(LeserIdx) = (CStr(cbKomGeh(LeserIdx).SelectedIndex) <> CStr(cbKomGeh(LeserIdx).Tag))
            ' Once any slot shows a change this stays True; it only decides whether the write pass
            ' runs at all.
            If Not DataHasBeenChanged Then DataHasBeenChanged = (DescHasBeenChanged(LeserIdx) Or SNrHasBeenChanged(LeserIdx) Or KBezHasBeenChanged(LeserIdx) Or KomGehHasBeenChanged(LeserIdx))

            ' Duplicate checks run only for a new or changed, non-empty serial. The same serial in
            ' two slots of this dialog is rejected first, then any serial already stored in the
            ' table.
            If SNrHasBeenChanged(LeserIdx) And txtSNr(LeserIdx).Text <> "" Then
                Select Case LeserIdx
                    Case 0
                        SNrExists(1) = (txtSNr(0).Text = txtSNr(1).Text)
                        SNrExists(2) = (txtSNr(0).Text = txtSNr(2).Text)
                    Case 1
                        SNrExists(0) = (txtSNr(1).Text = txtSNr(0).Text)
                        SNrExists(2) = (txtSNr(1).Text = txtSNr(2).Text)
                    Case 2
                        SNrExists(0) = (txtSNr(2).Text = txtSNr(0).Text)
                        SNrExists(1) = (txtSNr(2).Text = txtSNr(1).Text)
                End Select
                ' The array is not cleared per slot, so a match found while checking an earlier
                ' slot still counts here.
                For SNrIdx = 2 To 0 Step -1
                    If SNrExists(SNrIdx) Then
                        CtrlsEnabled = True
                        Call BeepZ()
                        xSetFocus(txtSNr(LeserIdx), False)
                        Exit Function
                    End If
                Next SNrIdx
                ReaderExists = CheckIfReaderExists(txtSNr(LeserIdx).Text, DeviceDesc, CheckError)
                ' A failed lookup aborts without a message of its own.
                If CheckError Then Exit Function
                If ReaderExists Then
                    TmpStr = using2S(LG(306), txtSNr(LeserIdx).Text, DeviceDesc)
                    Call MsgBox1(TmpStr, MsgBoxStyle.Exclamation, "")
                    CtrlsEnabled = True
                    xSetFocus(txtSNr(LeserIdx), False)
                    Exit Function
                End If
            End If
        Next LeserIdx

        ' Nothing differs from the loaded values, so the call succeeds without touching the
        ' database.
        If Not DataHasBeenChanged Then
            UpdateOrInsertReaders = True
            Exit Function
        End If

        TblName = "quadalin.Device_OtherData"
        For LeserIdx = 0 To 2
            LeserIdx2 = LeserIdx + 1
            TblSet = ""
            If DescHasBeenChanged(LeserIdx) Then
                TmpStr = "Beschreibung=" & EncloseOrNull(txtDesc(LeserIdx).Text)
                TblSet = AddByComma1(TblSet, TmpStr)
            End If
            ' A changed serial on any slot makes the CT online command go out after all slots are
            ' written.
            If SNrHasBeenChanged(LeserIdx) Then
                TmpStr = "DeviceSerienNr=" & EncloseOrNull(txtSNr(LeserIdx).Text)
                TblSet = AddByComma1(TblSet, TmpStr)
                AnswerOK = True
            End If
            If KBezHasBeenChanged(LeserIdx) Then
                TmpStr = "KBez20=" & EncloseOrNull(txtKBez(LeserIdx).Text)
                TblSet = AddByComma1(TblSet, TmpStr)
            End If
            If KomGehHasBeenChanged(LeserIdx) Then
                With cbKomGeh(LeserIdx)
                    ' Clearing the booking type (index -1) writes no ZE_Buchung change, so the
                    ' stored value stays.
                    If .SelectedIndex >= 0 Then
                        TmpStr = "ZE_Buchung=" & CStr(VB6.GetItemData(cbKomGeh(LeserIdx), .SelectedIndex))
                        TblSet = AddByComma1(TblSet, TmpStr)
                    End If
                End With
            End If
            ' Only slots with at least one changed column are written, each stamped with now(*)
            ' and the operator name cut to 20 characters.
            If TblSet <> "" Then
                TmpBediener = AddHk(Mid(bediener, 1, 20))
                TmpStr = "LetzteAenderung_am=now(*),LetzteAenderung_von=" & TmpBediener
                TblSet = AddByComma1(TblSet, TmpStr)
                SqlStmnt = using2S("update # set # ", TblName, TblSet)
                SqlStmnt = SqlStmnt & WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp) & " and LeserIdx=" & CStr(LeserIdx2)
                TxtInfo = LeserName50(DeviceNr, device.LeserNr, device.DeviceDesc, CStr(device.DeviceTyp.Value)) & " : "
                TxtInfo = AddByComma(TxtInfo, Trim(frmx(LeserIdx).Text))
                If Not SQL_ExecUpdateStatement(TBL_LESER, CStr(device.DeviceTyp.Value), TxtInfo, SqlStmnt, 100100, DbError, bediener, device.DeviceMndt, True) Then Exit Function
                ' When the update call succeeds but reports DbError, the slot is written as a new
                ' row with all columns instead. ZE_Buchung then becomes "0" when no booking type
                ' is selected.
                If DbError Then
                    TblCols = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,ZE_Buchung,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
                    If cbKomGeh(LeserIdx).SelectedIndex >= 0 Then
                        TmpStr = CStr(VB6.GetItemData(cbKomGeh(LeserIdx), cbKomGeh(LeserIdx).SelectedIndex))
                    Else
                        TmpStr = "0"
                    End If
                    TblVals = CStr(DeviceNr) & ","
                    TblVals = TblVals & AddHk(AcmLeserTyp) & ","
                    TblVals = TblVals & EncloseOrNull(txtSNr(LeserIdx).Text) & ","
                    TblVals = TblVals & CStr(LeserIdx2) & ","
                    TblVals = TblVals & EncloseOrNull(txtDesc(LeserIdx).Text) & ","
                    TblVals = TblVals & EncloseOrNull(txtKBez(LeserIdx).Text) & ","
                    TblVals = TblVals & TmpStr & ","
                    TblVals = TblVals & "now(*)," & TmpBediener & ","
                    TblVals = TblVals & CStr(device.DeviceMndt)
                    TmpStr = Format2(TblName, TblCols)
                    SqlStmnt = using2S("insert into # values (#)", TmpStr, TblVals)
                    If Not SQL_ExecInsertStatement(TBL_LESER, CStr(device.DeviceTyp.Value), TxtInfo, SqlStmnt, 0, DbError, bediener, device.DeviceMndt, True) Then Exit Function
                End If
                ' Tags now mirror what was saved, so a repeated OK finds no change on this slot.
                txtDesc(LeserIdx).Tag = txtDesc(LeserIdx).Text
                txtSNr(LeserIdx).Tag = txtSNr(LeserIdx).Text
                txtKBez(LeserIdx).Tag = txtKBez(LeserIdx).Text
                cbKomGeh(LeserIdx).Tag = CStr(cbKomGeh(LeserIdx).SelectedIndex)
                txtSNr(LeserIdx).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
                ' History is written only for a full 8-character serial. The key is the reader
                ' type followed by the slot number formatted to 8 characters, 10 in total.
                ' ZE_Buchung here is the combo list index, floored at 0, not its ItemData.
                If Len(txtSNr(LeserIdx).Text) = 8 Then
                    TmpStr = AcmLeserTyp & str0(LeserIdx2, 8)
                    ZE_Buchung = MaxI(cbKomGeh(LeserIdx).SelectedIndex, 0)
                    If Not Write_DeviceHistory(TmpStr, txtKBez(LeserIdx).Text, txtDesc(LeserIdx).Text, DeviceNr, ZE_Buchung, bediener, device.DeviceMndt, True) Then Exit Function
                End If
                If Not Update_DeviceAenderung(CStr(device.DeviceTyp.Value), CStr(DeviceNr), "", bediener, -1, True) Then Exit Function
                ' Set only after the change mark succeeds, so a later failure can return False
                ' with earlier slots already written and UpdInsDone True.
                UpdInsDone = True
            End If
        Next LeserIdx

        If AnswerOK Then
            Call Send_OnlineCmd("CT", DeviceNr, 0, "null", True, 0, False)
        End If
        UpdateOrInsertReaders = True
	End Function
	
	''' <summary>
	''' LeserIdx is the 1-based table index; BufIdx is the matching 0-based control slot. Once the
	''' delete call succeeds, the slot is cleared and its delete button disabled.
	''' </summary>
	Private Function DeleteAdditionalReader(ByVal LeserIdx As Integer) As Boolean
		Dim SqlStmnt As String
		Dim WhereClause As String
		Dim LitStr As String
		Dim TxtInfo As String
		Dim TmpStr As String
		Dim BufIdx As Short
		Dim DbError As Boolean
		
		BufIdx = LeserIdx - 1
		TmpStr = ""
		LitStr = ""
        ' History key and text are prepared before the slot is cleared, and only for an
        ' 8-character serial. The Len = 10 test below then stands for "history wanted".
        If Len(txtSNr(BufIdx).Text) = 8 Then
            TmpStr = AcmLeserTyp & str0(LeserIdx, 8)
            LitStr = AcmLeserTyp & "." & txtSNr(BufIdx).Text & " " & CheckSql(LG(719), True)
        End If
		SqlStmnt = "quadalin.Device_OtherData"
		WhereClause = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp) & " and LeserIdx=" & CStr(LeserIdx)
		SqlStmnt = using2S("delete from # #", SqlStmnt, WhereClause)
		TxtInfo = LeserName50(DeviceNr, device.LeserNr, device.DeviceDesc, CStr(device.DeviceTyp.Value)) & " : "
		TxtInfo = AddByComma(TxtInfo, Trim(frmx(BufIdx).Text))
		If Not SQL_ExecDeleteStatement(TBL_LESER, CStr(device.DeviceTyp.Value), TxtInfo, SqlStmnt, 100100, DbError, bediener, device.DeviceMndt, True) Then Exit Function
		lblInfo(BufIdx).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
		lblInfo(BufIdx).Text = ".........."
		
        txtDesc(BufIdx).Tag = ""
		txtDesc(BufIdx).Text = CStr(txtDesc(BufIdx).Tag)
        txtSNr(BufIdx).Tag = ""
        txtSNr(BufIdx).Text = CStr(txtSNr(BufIdx).Tag)
        txtKBez(BufIdx).Tag = ""
        txtKBez(BufIdx).Text = CStr(txtKBez(BufIdx).Tag)
        cbKomGeh(BufIdx).SelectedIndex = -1
        cbKomGeh(BufIdx).Tag = CStr(cbKomGeh(BufIdx).SelectedIndex) 'should be -1
        cmdDel(BufIdx).Enabled = False
		
        ' When the delete call succeeds but flags DbError, no history, change mark or CT command
        ' is sent, yet the method still returns True.
        If Not DbError Then
            If Len(TmpStr) = 10 Then
                If Not Write_DeviceHistory(TmpStr, "", LitStr, DeviceNr, 0, bediener, device.DeviceMndt, True) Then Exit Function
                If Not Update_DeviceAenderung(CStr(device.DeviceTyp.Value), CStr(DeviceNr), "", bediener, -1, True) Then Exit Function
            End If
            Call Send_OnlineCmd("CT", DeviceNr, 0, "null", True, 0, False)
        End If
        DeleteAdditionalReader = True
	End Function
	
	''' <summary>
	''' Disables the main buttons and the three slot frames while work runs. LE and Prog stay
	''' disabled in the demo version even when Value is True.
	''' </summary>
	Private WriteOnly Property CtrlsEnabled() As Boolean
		Set(ByVal Value As Boolean)
            Dim CtrlIdx As Short
			cmdLE.Enabled = (Value And Not DEMO_VERSION)
			cmdProg.Enabled = (Value And Not DEMO_VERSION)
			cmdOk.Enabled = Value
			cmdEsc.Enabled = Value
			For CtrlIdx = 0 To 2
				frmx(CtrlIdx).Enabled = Value
			Next CtrlIdx
		End Set
	End Property

    Private Sub cmdDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        ' Index is the 0-based slot of the clicked button.
        Dim Index As Short = cmdDel.GetIndex(sender)
        Dim LeserName As String
        Dim QueryText As String
        Dim LeserIdx As Integer

        If MousePointer <> 0 Then Exit Sub
        LeserIdx = Index + 1
        LeserName = LG(13) & ": " & CStr(LeserIdx)
        ' The prompt names the stored description (Tag), not unsaved edits in the box.
        QueryText = using2S(LG(999), LeserName, CStr(txtDesc(Index).Tag)) & Space(10)
        If MsgBox1(QueryText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then Exit Sub
        MousePointer = 11
        CtrlsEnabled = False
        ' After a successful delete, the reload re-enables the delete button on the new last
        ' filled slot.
        If DeleteAdditionalReader(LeserIdx) Then Call Get_AdditionalReaders()
        CtrlsEnabled = True
        MousePointer = 0
    End Sub
	
	Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        If MousePointer <> 0 Then
            ' While busy, DialogResult None keeps the form open.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
	
	''' <summary>
	''' Saves; when rows were written, waits 1000 ms and reloads from the table so the dialog shows
	''' what was stored. When nothing had changed, it closes the dialog as Cancel. A failed
	''' validation leaves it open for correction.
	''' </summary>
	Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim UpdInsDone As Boolean
        Dim Result As Boolean

        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        CtrlsEnabled = False
        Result = UpdateOrInsertReaders(UpdInsDone)
        If Result And UpdInsDone Then
            Call pause(1000)
            Call Get_AdditionalReaders()
        End If
        CtrlsEnabled = True
        MousePointer = 0
        If Result AndAlso Not UpdInsDone Then
            Call cmdEsc_Click(cmdEsc, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Reads the reader list from the terminal into the serial boxes without saving; OK or Prog
    ''' must follow to store it. U* is sent first, and YA* only when U* succeeds. The answer uses
    ''' the layout that Prog sends: a two-character count, then 10-character entries at positions 3,
    ''' 13 and 23.
    ''' </summary>
    Private Sub cmdLE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLE.Click
        Dim DeviceSNr() As String
        Dim DeviceChanged() As Boolean
        Dim AnswerStr As String
        Dim UAnswerStr As String = ""
        Dim DeviceSNr0 As String
        Dim LeserIdx As Short
        Dim LeserAnz As Short
        Dim i As Short

        ReDim DeviceSNr(3)
        ReDim DeviceChanged(3)
        AnswerStr = ""
        MousePointer = 11
        CtrlsEnabled = False
        For LeserIdx = 0 To 2
            lblInfo(LeserIdx).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
            lblInfo(LeserIdx).Text = ".........."
        Next LeserIdx
        With device
            domcom5e.Set_DataAddr(0, -1)
            If Send_DomCom(.IP_Adresse, .IP_Port, CStr(.DeviceTyp.Value), CStr(.DeviceSNr.Value), .DeviceDesc, "U*", -2, 2, False, UAnswerStr) Then
                domcom5e.Set_DataAddr(0, -1)
                If Send_DomCom(.IP_Adresse, .IP_Port, CStr(.DeviceTyp.Value), CStr(.DeviceSNr.Value), .DeviceDesc, "YA*", -2, 2, False, AnswerStr) Then
                    LeserAnz = valHexStrI16(Mid(AnswerStr, 1, 2))
                    ' A count above the slot limit is logged and clipped, so only existing
                    ' controls are touched.
                    If LeserAnz > MaxExtReader Then
                        DebugInfo(using1I("Falsche LeserAnz=# in cmdLE_Click", LeserAnz))
                        LeserAnz = MaxExtReader
                    End If
                    DeviceSNr(1) = Mid(AnswerStr, 3, 10)
                    DeviceSNr(2) = Mid(AnswerStr, 13, 10)
                    DeviceSNr(3) = Mid(AnswerStr, 23, 10)
                    DeviceSNr0 = StringS("0", 10)
                    DeviceChanged(1) = (DeviceSNr(1) <> DeviceSNr0)
                    DeviceChanged(2) = (DeviceSNr(2) <> DeviceSNr0)
                    DeviceChanged(3) = (DeviceSNr(3) <> DeviceSNr0)
                    For i = 1 To LeserAnz
                        LeserIdx = i - 1
                        ' Each entry drops its first two type characters to leave the 8-character
                        ' serial. A value that differs from the stored Tag turns blue to flag an
                        ' unsaved change.
                        txtSNr(LeserIdx).Text = Mid(DeviceSNr(i), 3)
                        If txtSNr(LeserIdx).Text <> CStr(txtSNr(LeserIdx).Tag) Then
                            txtSNr(LeserIdx).ForeColor = System.Drawing.Color.Blue
                        Else
                            txtSNr(LeserIdx).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
                        End If
                        ' An all-zero entry inside the reported count gets a red warning label
                        ' instead of the blue one.
                        If DeviceChanged(i) Then
                            lblInfo(LeserIdx).ForeColor = System.Drawing.Color.Blue
                            lblInfo(LeserIdx).Text = LG(13) & " -> " & LG(9)
                        Else
                            lblInfo(LeserIdx).ForeColor = System.Drawing.Color.Red
                            lblInfo(LeserIdx).Text = "<!> " & LG(13) & " <!>"
                        End If
                    Next i
                    ' After the loop, i is LeserAnz + 1, so slots beyond the reported count get a
                    ' dashed label. Example: count 1 dashes slots 1 and 2.
                    For LeserIdx = i To 3
                        lblInfo(LeserIdx - 1).Text = StringS("-", 32)
                    Next LeserIdx
                    If LeserAnz = 0 Then
                        Call MsgBox1(LG(1335) & Space(10), MsgBoxStyle.Information, "")
                    End If
                End If
            End If
        End With
        CtrlsEnabled = True
        MousePointer = 0
        xSetFocus(cmdLE, False)
    End Sub
	
	''' <summary>
	''' Saves as OK does. When rows were written, it waits 400 ms and reloads. It programs the
	''' terminal only when both steps succeed. With no changes, it programs the current values
	''' directly.
	''' </summary>
	Private Sub cmdProg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProg.Click
		Dim UpdInsDone As Boolean
		Dim Result As Boolean
		
		If MousePointer <> 0 Then Exit Sub
		MousePointer = 11
		CtrlsEnabled = False
		Result = UpdateOrInsertReaders(UpdInsDone)
		If Result And UpdInsDone Then
			Call pause(400)
			Result = Get_AdditionalReaders()
		End If
		If Result Then Result = Prog_AdditionalReaders()
		CtrlsEnabled = True
		MousePointer = 0
	End Sub

    Private Sub conf_lemfF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 opens help only when no Shift, Ctrl or Alt is held.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    Call els5F.ShowHelpContextID(HelpContextID)
            End Select
        End If
    End Sub
	
    ''' <summary>
    ''' Focuses the first slot without a description. From here on UnloadMode is ulUser, so
    ''' FormClosing can block closing while busy.
    ''' </summary>
    Private Sub conf_lemfF_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        If txtDesc(0).Text = "" Then Call xSetFocus(txtDesc(0), False) : GoTo Show_End
        If txtDesc(1).Text = "" Then Call xSetFocus(txtDesc(1), False) : GoTo Show_End
        If txtDesc(2).Text = "" Then Call xSetFocus(txtDesc(2), False) : GoTo Show_End

Show_End:
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

	Private Sub conf_lemfF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim LeserIdx As Short
        Dim LeserIdx2 As Integer
        Dim MitKomGeh As Boolean
		
		' Guards against running setup twice on one instance.
		If FormLoaded Then Exit Sub
		FormLoaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		MaxExtReader = 3
		' The terminal's secondary type selects the reader type and the type named in the title.
		' "2E" allows one reader only, so frames 1 and 2 are hidden and the form is shortened. Any
		' other type beeps and aborts before data is loaded.
		Select Case device.DeviceTyp2.Value
			Case "26"
				AcmLeserTyp = "25"
				LeserIdx2 = valHexStrB("26")
			Case "62"
				AcmLeserTyp = "61"
				LeserIdx2 = valHexStrB("62")
			Case "2E"
                AcmLeserTyp = "25"
				LeserIdx2 = valHexStrB("2E")
				MaxExtReader = 1
                _frmx_1.Visible = False
                _frmx_2.Visible = False
				Me.Height = 204
			Case Else
				Call BeepX()
				UnloadMode = CONSTS.UnloadModeEnum.ulCancel
				Me.DialogResult = Windows.Forms.DialogResult.Abort
				Exit Sub
		End Select
		Me.Text = Format2(LG(1334), xDeviceTypen(LeserIdx2))
        Me.Icon = deviceF.Icon

		Call CenterToParent()
		DeviceKomGeh = (SearchIniString(ELS5_Inifile, "Settings", "Device_KomGeh", "@") = "1")
		DeviceNr = device.DeviceNr
		For LeserIdx = 0 To 2
            ' LeserIdx2 is reused here as the 1-based slot number for the frame caption.
            LeserIdx2 = LeserIdx + 1
            frmx(LeserIdx).Text = " " & Format2(LG(494), LG(13) & ": " & CStr(LeserIdx2)) & " "
            frmx(LeserIdx).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            lblInfo(LeserIdx).Text = ".........."
            pic(LeserIdx).Image = els5F.imgLargeIcons.Images.Item(57)
            lblDesc(LeserIdx).Text = LG(120) & " :"
            lblSNr(LeserIdx).Text = LG(205) & " :"
            lblKBez(LeserIdx).Text = LG(226) & " :"
            lblKomGeh(LeserIdx).Text = LG(227) & " :"
            ' With EXTERN_KOMGEH the short name accepts integers of at most 3 digits; otherwise
            ' free text up to 20 characters.
            If EXTERN_KOMGEH Then
                CType(txtKBez(LeserIdx), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
                txtKBez(LeserIdx).MaxLength = 3
            Else
                CType(txtKBez(LeserIdx), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
                txtKBez(LeserIdx).MaxLength = 20
            End If
            ' The serial box takes at most 8 characters, matching the 8-character serials that the
            ' history and terminal code expect.
            txtSNr(LeserIdx).MaxLength = 8
            CType(txtSNr(LeserIdx), cyvilor.ctrl_txt).HexLength = 8
            CType(txtSNr(LeserIdx), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
            ' The booking-type combo shows when either the global KOMGEH flag or the ini setting
            ' is on.
            MitKomGeh = (KOMGEH Or DeviceKomGeh)
            lblKomGeh(LeserIdx).Visible = MitKomGeh
            cbKomGeh(LeserIdx).Visible = MitKomGeh
            If MitKomGeh Then Call Get_KomGeh_cb(cbKomGeh(LeserIdx), DeviceKomGeh)
            cmdDel(LeserIdx).Text = LG(27)
            ' All delete buttons start disabled; Get_AdditionalReaders enables the one for the
            ' last filled slot.
            cmdDel(LeserIdx).Enabled = False
        Next LeserIdx
		
        cmdLE.Text = "&" & LG(13) & " ?"
        cmdLE.Visible = Not ELSLINE_ONLINE2
        cmdProg.Text = LG(44)
        cmdProg.Visible = Not ELSLINE_ONLINE2
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
        ' Loads the stored readers last, after every control is configured and each booking-type
        ' list is filled.
        Call Get_AdditionalReaders()
        HelpContextID = 1295 + 2926
    End Sub

    Private Sub conf_lemfF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close while work runs is cancelled; programmatic unloads carry a different mode
        ' and pass.
        If UnloadMode = 0 Then
            If MousePointer <> 0 Then
                eventArgs.Cancel = True
            End If
        End If
    End Sub
	
	Private Sub conf_lemfF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' Allows Unload to tell that this instance is no longer open.
        FormLoaded = False
	End Sub
End Class
