Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module SPS1

#Region "SPS"
	' DESCLEN: Laenge ein Beschreibung

	Private Function SqlLiteral(ByVal s As String) As String
		Return Replace(s, "'", "''")
	End Function
	Private Function Get_FirstFree_ConfigNr(ByVal DeviceTyp As String) As String
		Dim serr As String
		Dim servar1 As String
		Dim QSTR As String
		Dim SERVARX(,) As String
		Dim DBTBL As String
		Dim DBFLD As String
		Dim DBTXT As String
		Dim DBWHR As String
		Dim DBODR As String
		Dim DBTBL2 As String
		Dim DBFLD2 As String
		Dim DBWHR2 As String
		Dim DBODR2 As String
		Dim nrTBL1 As Integer
		Dim X As Integer
		Dim MaxSPS_ConfigNr As Integer
		Dim ANZ As Integer
		Dim idx As Integer
		Dim MXF As Integer
		Dim V As Boolean
		Dim upd As Boolean
		Dim ZuordNr As Integer
		Dim CompResult As Integer
		Dim CompResult2 As Integer
		Dim IsMFS As Boolean
		Dim IsOEM As Boolean
		Dim IsACM As Boolean
		Dim DbError As Boolean
		Dim NoData As Boolean

		IsMFS = (DeviceTyp = "12")
		IsOEM = (DeviceTyp = "15")
		Select Case DeviceTyp
			Case "32", "34", "36", "3C", "3E", "3F"
				IsACM = True
		End Select

		If Not (IsMFS Or IsOEM Or IsACM) Then
			BeepX()
			servar1 = ""
			GoTo EXIT_FUNCTION
		End If

		If (IsMFS = True) Then
			DBTBL = "quadalin.SPS_Config"
			DBFLD = "SPS_ConfigNr"
			DBTXT = ""
			DBODR = "order by SPS_ConfigNr"

			'#2129 - Falscher Wert nach Installation #
			nrTBL1 = Get_Count(DBTBL, "", 1, DbError)
			If (DbError = True) Then
				servar1 = "null"
				GoTo EXIT_FUNCTION
			End If

			X = 1
			ReDim SERVARX(nrTBL1, X)
			If ReadXRowsXFields(DBTBL, DBFLD, DBTXT, DBODR, X, nrTBL1, SERVARX, 100, ANZ, NoData, 0, 0) = False Then
				SERVARX = Nothing
				servar1 = "null"
				GoTo EXIT_FUNCTION
			Else
				If (ANZ = 0) Then
					SERVARX = Nothing
					servar1 = "1"
					GoTo EXIT_FUNCTION
				End If

				For MXF = 1 To ANZ
					incrI(MaxSPS_ConfigNr, 1)
					If (valI(SERVARX(MXF, 1), False) > MaxSPS_ConfigNr) Then
						servar1 = CStr(MaxSPS_ConfigNr)
						GoTo EXIT_FUNCTION
					End If
				Next MXF
				servar1 = CStr(valI(SERVARX(ANZ, 1), False) + 1)
				SERVARX = Nothing
				GoTo EXIT_FUNCTION
			End If
		Else
			DBTBL = "quadalin.SPS_Config_OEM"
			DBFLD = "SPS_ConfigNr_OEM"
			DBWHR = "where SPS_ConfigNr_OEM=#"
			DBTBL2 = "quadalin.SPS_Config_ACM"
			DBFLD2 = "SPS_ConfigNr_ACM"
			DBWHR2 = "where SPS_ConfigNr_ACM=#"
			idx = 1
			Do
				QSTR = using1I(DBWHR, idx)
				CompResult = Get_Result(DBTBL, DBFLD, QSTR, DbError)

				If (DbError = True) Then
					servar1 = "null"
					GoTo EXIT_FUNCTION
				End If

				QSTR = using1I(DBWHR2, idx)
				CompResult2 = Get_Result(DBTBL2, DBFLD2, QSTR, DbError)

				If (DbError = True) Then
					servar1 = "null"
					GoTo EXIT_FUNCTION
				End If

				If CompResult = 0 And CompResult2 = 0 Then
					Exit Do
				End If
				idx = idx + 1
			Loop Until idx > MAX_SPS_OEM_ACM
			If (idx > MAX_SPS_OEM_ACM) Then
				MsgBox1(LG(212) + " > " & MAX_SPS_OEM_ACM & vbCrLf & LG(1262), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
				servar1 = "null"
				GoTo EXIT_FUNCTION

			Else
				servar1 = CStr(idx)
				Return servar1
			End If
		End If
EXIT_FUNCTION:
		Get_FirstFree_ConfigNr = servar1
	End Function

	Public Function Get_SPS_ConfigNr(ByVal DeviceTyp2 As String, ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
		Dim servar1 As String
		Dim servar2 As String
		Dim DBTBL As String
		Dim DBFLD As String
		Dim DBWHR As String
		Dim IsMFS As Boolean
		Dim IsOEM As Boolean
		Dim IsACM As Boolean
		Dim V As Boolean

		IsMFS = (DeviceTyp2 = "12")
		IsOEM = (DeviceTyp2 = "15")
		Select Case DeviceTyp2
			Case "32", "34", "36", "3C", "3E", "3F"
				IsACM = True
		End Select

		If Not (IsMFS Or IsOEM Or IsACM) Then
			BeepX()
			Exit Function
		End If

		If (IsOEM = True) Then
			DBTBL = "quadalin.OEM_SPS_Zuordnung"
			DBFLD = "SPS_ConfigNr_OEM"
		ElseIf (IsACM = True) Then
			DBTBL = "quadalin.ACM_SPS_Zuordnung"
			DBFLD = "SPS_ConfigNr_ACM"
		Else
			DBTBL = "quadalin.MFS_SPS_Zuordnung"
			DBFLD = "SPS_ConfigNr"
		End If

		DBWHR = "where DeviceNr=" & DeviceNr
		Get_SPS_ConfigNr = Get_Result(DBTBL, DBFLD, DBWHR, DbError)
	End Function

	Public Function Get_SPS_IO_Desc(ByVal DeviceTyp2 As String, ByVal SPS_ConfigNr As Integer, ByVal idx As Integer, ByVal status As Integer) As String
		Dim servar1 As String
		Dim servar2 As String
		Dim DBTBL As String
		Dim DBFLD As String
		Dim orgDBFLD As String
		Dim DBWHR As String
		Dim servar10 As String
		Dim servar11 As String
		Dim X As Integer
		Dim V As Boolean
		Dim IsMFS As Boolean
		Dim IsOEM As Boolean
		Dim IsACM As Boolean
		Dim DbError As Boolean

		IsMFS = (DeviceTyp2 = "12") Or (DeviceTyp2 = "14")
		IsOEM = (DeviceTyp2 = "15")
		Select Case DeviceTyp2
			Case "32", "34", "36", "3C", "3E", "3F"
				IsACM = True
		End Select

		If Not (IsMFS Or IsOEM Or IsACM) Then
			BeepX()
			Get_SPS_IO_Desc = ""
			Exit Function
		End If

		If (IsOEM = True) Then
			Select Case idx
				Case 1, 2
					orgDBFLD = "E" & CStr(idx)
					DBFLD = "E_Beschreibung"
					If (xLG_DB = 1) Then
						servar10 = orgDBFLD
					Else
						servar10 = "I" & CStr(idx)
					End If
				Case 3, 4
					idx = idx - 2
					orgDBFLD = "A" & CStr(idx)
					DBFLD = "A_Beschreibung"
					If (xLG_DB = 1) Then
						servar10 = orgDBFLD
					Else
						servar10 = "O" & CStr(idx)
					End If
				Case Else
					Get_SPS_IO_Desc = ""
					Exit Function

			End Select
			DBTBL = "quadalin.SPS_Config_OEM"
			DBWHR = "where SPS_ConfigNr_OEM=" & SPS_ConfigNr

		ElseIf (IsACM = True) Then
			Select Case idx
				Case 1, 2
					orgDBFLD = "E" & CStr(idx)
					DBFLD = "E_Beschreibung"
					If (xLG_DB = 1) Then
						servar10 = orgDBFLD
					Else
						servar10 = "I" & CStr(idx)
					End If
				Case 3
					idx = idx - 2
					orgDBFLD = "A" & CStr(idx)
					DBFLD = "A_Beschreibung"
					If (xLG_DB = 1) Then
						servar10 = orgDBFLD
					Else
						servar10 = "O" & CStr(idx)
					End If
				Case Else
					Get_SPS_IO_Desc = ""
					Exit Function

			End Select
			DBTBL = "quadalin.SPS_Config_ACM"
			DBWHR = "where SPS_ConfigNr_ACM=" & SPS_ConfigNr

		Else '	 MFS
			Select Case idx
				Case 1, 2, 3, 4
					orgDBFLD = "E" & CStr(idx)
					DBFLD = orgDBFLD & "_Beschreibung"
					If (xLG_DB = 1) Then
						servar10 = orgDBFLD
					Else
						servar10 = "I" & CStr(idx)
					End If
				Case 5, 6, 7, 8
					idx = idx - 4
					orgDBFLD = "A" & CStr(idx)
					DBFLD = orgDBFLD & "_Beschreibung"
					If (xLG_DB = 1) Then
						servar10 = orgDBFLD
					Else
						servar10 = "O" & CStr(idx)
					End If
				Case Else
					Get_SPS_IO_Desc = ""
					Exit Function
			End Select

			DBTBL = "quadalin.SPS_Config"
			DBWHR = "where SPS_ConfigNr=" & SPS_ConfigNr
		End If

		'#1381 - SPS_ConfigNr_OEM="0"
		If (SPS_ConfigNr = 0) Then
			servar1 = ""
		Else
			servar1 = Get_Field(DBTBL, DBFLD, DBWHR, DbError, False)
			If (DbError = True) Then
				Get_SPS_IO_Desc = ""
				Exit Function
			End If
		End If

		If (servar1 = "") Then
			servar1 = servar10
		Else
			If (IsOEM = True) Or (IsACM = True) Then
				servar2 = RTrim(Mid(servar1, (idx - 1) * DESCLEN + 1, DESCLEN))
				If (servar2 = "") Then
					servar1 = servar10
				Else
					servar1 = servar2
				End If
			End If
			X = InStr(servar1, "/")
			If (X > 0) Then
				If (status = 0) Then
					If (X >= Len(servar1)) Then
						servar1 = Mid(servar1, 1, X - 1)
					Else
						Get_SPS_IO_Desc = Mid(servar1, X + 1)
						Exit Function
					End If
				Else
					If (X > 1) Then
						Get_SPS_IO_Desc = Mid(servar1, 1, X - 1)
						Exit Function
					End If
				End If
			End If
		End If
		Get_SPS_IO_Desc = servar1 & " -> " & status
	End Function

	Public Function Get_SPS_Config_cb(ByVal DeviceTyp As String, ByVal DeviceTyp2 As String, ByRef xSPS_ConfigNr As Integer, ByVal cb As ComboBox) As Boolean
		Dim nrTBL1 As Integer
		Dim DBTBL As String
		Dim DBFLD As String
		Dim DBTXT As String
		Dim DBWHR As String
		Dim DBODR As String
		Dim FLDIDX As Integer
		Dim NR As Integer
		Dim itemnr As Integer
		Dim cbsubitem As Integer
		Dim MXF As Integer
		Dim X As Integer
		Dim SERVARX(,) As String
		Dim V As Boolean
		Dim uNoData As Boolean
		Dim uDbError As Boolean
		Dim IsMFS As Boolean
		Dim IsOEM As Boolean
		Dim IsACM As Boolean
		Dim IsACMx As Boolean
		Dim IsACMx2 As Boolean

		IsMFS = (DeviceTyp2 = "12")
		IsOEM = (DeviceTyp2 = "15")
		IsACMx = (DeviceTyp2 = "32") '  Eingangsmodul
		IsACMx2 = (DeviceTyp2 = "34") ' Ausgangsmodul
		Select Case DeviceTyp2
			Case "36", "3C", "3E", "3F"
				IsACM = True
		End Select

		If Not (IsMFS Or IsOEM Or IsACM Or IsACMx Or IsACMx2) Then
			BeepX()
			Exit Function
		End If

		If (cb.Items.Count > 0) Then cb.Items.Clear()

		If (IsOEM) Then
			DBTBL = "quadalin.SPS_Config_OEM"
			DBFLD = "SPS_ConfigNr_OEM" & ",Beschreibung"
			DBTXT = ""
			DBODR = "order by SPS_ConfigNr_OEM"

		Else
			If (IsACMx) Then
				DBTBL = "quadalin.SPS_Config_ACM"
				DBFLD = "SPS_ConfigNr_ACM" & ",Beschreibung"
				'27817 - Allen Eingabegeräten einen Typ zuweisen
				DBTXT = "where SPS_S1=0"
				DBODR = "order by SPS_ConfigNr_ACM"
			ElseIf (IsACMx2) Then
				DBTBL = "quadalin.SPS_Config_ACM"
				DBFLD = "SPS_ConfigNr_ACM" & ",Beschreibung"
				DBTXT = "where SPS_S1=2"
				DBODR = "order by SPS_ConfigNr_ACM"
			ElseIf (IsACM) Then
				DBTBL = "quadalin.SPS_Config_ACM"
				DBFLD = "SPS_ConfigNr_ACM" & ",Beschreibung"
				DBTXT = "where SPS_S1=3"
				DBODR = "order by SPS_ConfigNr_ACM"
				If (PRO_TRSMODE_INTELLIGENT) Then
					If (DeviceTyp <> "42") Then
						DBTXT = DBTXT & " and not (SPS_S2=-1)"
					End If
				End If
			Else 'MFS
				DBTBL = "quadalin.SPS_Config"
				DBFLD = "SPS_ConfigNr" & ",Beschreibung"
				DBTXT = ""
				DBODR = "order by SPS_ConfigNr"
			End If
		End If

		FLDIDX = 2

		MXF = Get_Count(DBTBL, DBTXT, 0, uDbError)

		If (uDbError = True Or MXF = 0) Then
			Exit Function
		End If
		ReDim SERVARX(MXF, FLDIDX)

		If ReadXRowsXFields(DBTBL, DBFLD, DBTXT, DBODR, FLDIDX, MXF, SERVARX, 100, NR, uNoData, 0, 0) = False Then
			'UPGRADE_NOTE: Object SERVARX may not be destroyed until it is garbage collected.
			SERVARX = Nothing
			Exit Function
		End If
		For X = 1 To NR
			itemnr = valI(SERVARX(X, 1), False)
			cbsubitem = cb.Items.Add(Format2(strSpace(itemnr, 4), SERVARX(X, 2)))
			VB6.SetItemData(cb, cbsubitem, itemnr)
			If (itemnr = xSPS_ConfigNr) Then
				cb.SelectedIndex = cbsubitem
			End If
		Next X
		'UPGRADE_NOTE: Object SERVARX may not be destroyed until it is garbage collected.
		SERVARX = Nothing

		If (cb.SelectedIndex < 0) Then
			xSPS_ConfigNr = 0
		Else
			xSPS_ConfigNr = VB6.GetItemData(cb, cb.SelectedIndex)
		End If

		Get_SPS_Config_cb = True
	End Function

	Public Function Insert_SPS_Config_ACM(ByVal DeviceTyp As String, ByRef SPS_ConfigNr As Integer, ByVal EepData As String) As Boolean
		'insert SPS-Konfiguration ACM-Gerät
		Dim servar1 As String
		Dim servar2 As String
		Dim servar3 As String
		Dim DBTBL As String
		Dim DBFLD As String
		Dim DBTXT As String
		Dim uDbError As Boolean
		Dim uNoData As Boolean
		Dim X As Integer

		servar1 = Get_FirstFree_ConfigNr(DeviceTyp)
		If (servar1 = "null") Then
			Exit Function
		End If
		servar2 = ""
		servar2 = servar1 & ","
		X = 1
		Do

			If (insSPS(X) = "") Then  ' zB für dbNULL wenn SPS_S2=null
				servar2 = servar2 & "null" & ","
			Else
				servar2 = servar2 & AddHk(insSPS(X)) & ","
			End If
			X = X + 1
		Loop Until X > 22
		servar2 = servar2 & "now(*)," & AddHk(bediener)

		DBTBL = "quadalin.SPS_Config_ACM"

		servar3 = using2S("insert into # values(#)", DBTBL, servar2)

		If (SQL_ExecInsertStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, -196, uNoData, bediener, device.DeviceMndt, True) = True) Then
			If (uNoData = True) Then
				servar2 = "where Beschreibung='" & SqlLiteral(insSPS(1)) & "'"
				servar1 = Get_Field(DBTBL, "SPS_ConfigNr_ACM", servar2, uDbError, False)
				If (uDbError = True) Then
					GoTo ExitFct
				End If
				servar2 = "where SPS_ConfigNr_ACM=" & servar1
				servar3 = Get_Field(DBTBL, "SPS_S1", servar2, uDbError, False)
				If (uDbError = True) Then
					GoTo ExitFct
				End If

				If (servar3 <> insSPS(SPS_ZZ_OFS_ACM)) Then
					' Datensatz vorhanden, SPS_S1 anders
					servar2 = using1S(LG(347), insSPS(1)) & vbCrLf
					Select Case servar3
						Case "0"
							servar2 = servar2 & " -> " & xDeviceTypen(50)
						Case "2"
							servar2 = servar2 & " -> " & xDeviceTypen(52)
						Case "3"
							servar2 = servar2 & " -> " & xDeviceTypen(54)
						Case Else
							servar2 = servar2 & " -> <!><!><!>"
					End Select

					MsgBox1(servar2, MsgBoxStyle.Exclamation, "")
					' wird nicht geändert SPS_S1
					GoTo ExitFct
				End If

				' Datensatz vorhanden, SPS_S1 identisch
				servar2 = using1S(LG(347), insSPS(1)) & vbCrLf
				servar2 = servar2 & LG(348) ' SPS_ConfigNr ändern:

				'#6861, #4425 5.6.00_15 - wenn ja, wird der Datensatz aktualisiert
				If (MsgBox1(servar2, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes) Then
					GoTo ExitFct
				End If

				servar2 = "set Beschreibung='" & SqlLiteral(insSPS(1))
				servar2 = servar2 & "',E_Beschreibung='" & SqlLiteral(insSPS(2))
				servar2 = servar2 & "',A_Beschreibung='" & SqlLiteral(insSPS(3))
				servar2 = servar2 & "',Z66='" & SqlLiteral(insSPS(4))
				servar2 = servar2 & "',Z1_Edit='" & SqlLiteral(insSPS(6))
				servar2 = servar2 & "',Z2_Edit='" & SqlLiteral(insSPS(7))
				servar2 = servar2 & "',Z3_Edit='" & SqlLiteral(insSPS(8))
				servar2 = servar2 & "',Z4_Edit='" & SqlLiteral(insSPS(9))
				servar2 = servar2 & "',Z1_Beschreibung='" & SqlLiteral(insSPS(10))
				servar2 = servar2 & "',Z2_Beschreibung='" & SqlLiteral(insSPS(11))
				servar2 = servar2 & "',Z3_Beschreibung='" & SqlLiteral(insSPS(12))
				servar2 = servar2 & "',Z4_Beschreibung='" & SqlLiteral(insSPS(13))
				servar2 = servar2 & "',ExternalReaders=" & insSPS(14)
				servar2 = servar2 & ",SPS_S1=" & insSPS(SPS_ZZ_OFS_ACM)
				servar2 = servar2 & ",SPS_S2=" & insSPS(16)
				servar2 = servar2 & ",SPS_I1=" & insSPS(SPS_ZZ_OFS_MFS)
				servar2 = servar2 & ",SPS_I2=" & insSPS(18)
				servar2 = servar2 & ",SPS_C1=" & EncloseOrNull(insSPS(19))
				servar2 = servar2 & ",SPS_C2=" & EncloseOrNull(insSPS(20))
				servar2 = servar2 & ",SPS_C3=" & EncloseOrNull(insSPS(21))
				servar2 = servar2 & ",SPS_C4=" & EncloseOrNull(insSPS(22))
				servar2 = servar2 & ",LetzteAenderung_am=now(*)"
				servar2 = servar2 & ",LetzteAenderung_von='" & SqlLiteral(bediener) & "'"
				DBTXT = "where SPS_ConfigNr_ACM=" & servar1
				servar3 = "update " & DBTBL & " " & servar2 & " " & DBTXT

				If (SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, 0, uNoData, bediener, device.DeviceMndt, True) = False) Then
					GoTo ExitFct
				End If

			End If
		Else
			GoTo ExitFct
		End If

		'#1170
		servar2 = "set HexData='" & SqlLiteral(EepData) & "'"
		DBTXT = "where SPS_ConfigNr_ACM=" & servar1
		servar3 = "update " & DBTBL & " " & servar2 & " " & DBTXT

		If (SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, 0, uNoData, bediener, device.DeviceMndt, True) = False) Then
			GoTo ExitFct
		End If

		SPS_ConfigNr = valI(servar1, False)
		Insert_SPS_Config_ACM = True
ExitFct:

	End Function

	Public Function Insert_SPS_Config_OEM(ByRef SPS_ConfigNr As Integer, ByVal EepData As String) As Boolean
		'#12528
		Dim servar1 As String
		Dim servar2 As String
		Dim servar3 As String
		Dim DBTBL As String
		Dim DBFLD As String
		Dim DBTXT As String
		Dim uDbError As Boolean
		Dim uNoData As Boolean
		Dim X As Integer

		servar1 = Get_FirstFree_ConfigNr("15")
		If (servar1 = "null") Then
			GoTo ExitFct
		End If
		servar2 = ""
		servar2 = servar1 & ","
		X = 1
		Do
			servar2 = servar2 & "'" & SqlLiteral(insSPS(X)) & "',"
			X = X + 1
		Loop Until X > 21
		servar2 = servar2 & "now(*)," & AddHk(bediener)

		DBTBL = "quadalin.SPS_Config_OEM"

		servar3 = using2S("insert into # values(#)", DBTBL, servar2)

		If (SQL_ExecInsertStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, -196, uNoData, bediener, device.DeviceMndt, True) = True) Then
			If (uNoData = True) Then
				servar2 = using1S(LG(347), insSPS(1)) & vbCrLf
				servar2 = servar2 & LG(348) ' "SPS_ConfigNr_OEM ändern:"

				If (MsgBox1(servar2, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes) Then
					GoTo ExitFct
				End If

				servar2 = "where Beschreibung='" & SqlLiteral(insSPS(1)) & "'"
				servar1 = Get_Field(DBTBL, "SPS_ConfigNr_OEM", servar2, uDbError, False)
				If (uDbError = True) Then
					GoTo ExitFct
				End If

				servar2 = "set Beschreibung='" & SqlLiteral(insSPS(1))
				servar2 = servar2 & "',E_Beschreibung='" & SqlLiteral(insSPS(2))
				servar2 = servar2 & "',A_Beschreibung='" & SqlLiteral(insSPS(3))
				servar2 = servar2 & "',ZeitzonenNr='" & SqlLiteral(insSPS(4))
				servar2 = servar2 & "',Z1='" & SqlLiteral(insSPS(5))
				servar2 = servar2 & "',Z2='" & SqlLiteral(insSPS(6))
				servar2 = servar2 & "',Z3='" & SqlLiteral(insSPS(7))
				servar2 = servar2 & "',Z4='" & SqlLiteral(insSPS(8))
				servar2 = servar2 & "',Z1_Edit_Ok='" & SqlLiteral(insSPS(10))
				servar2 = servar2 & "',Z2_Edit_Ok='" & SqlLiteral(insSPS(11))
				servar2 = servar2 & "',Z3_Edit_Ok='" & SqlLiteral(insSPS(12))
				servar2 = servar2 & "',Z4_Edit_Ok='" & SqlLiteral(insSPS(13))
				servar2 = servar2 & "',Z1_Beschreibung='" & SqlLiteral(insSPS(14))
				servar2 = servar2 & "',Z2_Beschreibung='" & SqlLiteral(insSPS(SPS_ZZ_OFS_ACM))
				servar2 = servar2 & "',Z3_Beschreibung='" & SqlLiteral(insSPS(16))
				servar2 = servar2 & "',Z4_Beschreibung='" & SqlLiteral(insSPS(SPS_ZZ_OFS_MFS))
				servar2 = servar2 & "',ZM_Eingaenge='" & SqlLiteral(insSPS(18))
				servar2 = servar2 & "',ZM_Ausgaenge='" & SqlLiteral(insSPS(19))
				servar2 = servar2 & "',SPS_I1='" & SqlLiteral(insSPS(20))
				servar2 = servar2 & "',SPS_I2='" & SqlLiteral(insSPS(21))
				servar2 = servar2 & "',LetzteAenderung_am=now(*)"
				servar2 = servar2 & ",LetzteAenderung_von='" & SqlLiteral(bediener) & "'"
				DBTXT = "where SPS_ConfigNr_OEM=" & servar1
				servar3 = "update " & DBTBL & " " & servar2 & " " & DBTXT

				If (SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, 0, uNoData, bediener, device.DeviceMndt, True) = False) Then
					GoTo ExitFct
				End If
			End If
		Else
			GoTo ExitFct
		End If

		'#1170
		servar2 = "set HexData='" & SqlLiteral(EepData) & "'"
		DBTXT = "where SPS_ConfigNr_OEM=" & servar1
		servar3 = "update " & DBTBL & " " & servar2 & " " & DBTXT

		If (SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, 0, uNoData, bediener, device.DeviceMndt, True) = False) Then
			GoTo ExitFct
		End If

		SPS_ConfigNr = valI(servar1, False)
		Insert_SPS_Config_OEM = True
ExitFct:
	End Function
	Public Function Insert_SPS_Config_MFS(ByRef SPS_ConfigNr As Integer) As Boolean
		Dim servar1 As String
		Dim servar2 As String
		Dim servar3 As String
		Dim DBTBL As String
		Dim DBFLD As String
		Dim DBTXT As String
		Dim uDbError As Boolean
		Dim uNoData As Boolean
		Dim X As Integer

		servar1 = Get_FirstFree_ConfigNr("12")
		If (servar1 = "null") Then
			GoTo ExitFct
		End If

		servar2 = servar1 & ","
		X = 1
		Do
			servar2 = servar2 & "'" & SqlLiteral(insSPS(X)) & "',"
			X = X + 1
		Loop Until X > 22
		servar2 = servar2 & "now(*)," & AddHk(bediener)

		DBTBL = "quadalin.SPS_Config"

		servar3 = using2S("insert into # values(#)", DBTBL, servar2)

		If (SQL_ExecInsertStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, -196, uNoData, bediener, device.DeviceMndt, True) = True) Then
			If (uNoData = True) Then
				servar2 = using1S(LG(347), insSPS(1)) & vbCrLf
				servar2 = servar2 & LG(348) ' SPS_ConfigNr_MFS ändern:

				If (MsgBox1(servar2, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes) Then
					GoTo ExitFct
				End If

				servar2 = "where Beschreibung='" & SqlLiteral(insSPS(1)) & "'"
				servar1 = Get_Field(DBTBL, "SPS_ConfigNr", servar2, uDbError, False)
				If (uDbError = True) Then
					GoTo ExitFct
				End If

				servar2 = "set Beschreibung='" & SqlLiteral(insSPS(1))
				servar2 = servar2 & "',E1_Beschreibung='" & SqlLiteral(insSPS(2))
				servar2 = servar2 & "',E2_Beschreibung='" & SqlLiteral(insSPS(3))
				servar2 = servar2 & "',E3_Beschreibung='" & SqlLiteral(insSPS(4))
				servar2 = servar2 & "',E4_Beschreibung='" & SqlLiteral(insSPS(5))
				servar2 = servar2 & "',A1_Beschreibung='" & SqlLiteral(insSPS(6))
				servar2 = servar2 & "',A2_Beschreibung='" & SqlLiteral(insSPS(7))
				servar2 = servar2 & "',A3_Beschreibung='" & SqlLiteral(insSPS(8))
				servar2 = servar2 & "',A4_Beschreibung='" & SqlLiteral(insSPS(9))
				servar2 = servar2 & "',TAB_VZ='" & SqlLiteral(insSPS(10))
				servar2 = servar2 & "',TAB_UND='" & SqlLiteral(insSPS(11))
				servar2 = servar2 & "',TAB_UNDINV='" & SqlLiteral(insSPS(12))
				servar2 = servar2 & "',TAB_ODER='" & SqlLiteral(insSPS(13))
				servar2 = servar2 & "',TAB_ODERINV='" & SqlLiteral(insSPS(14))
				servar2 = servar2 & "',Z1_Edit_Ok='" & SqlLiteral(insSPS(SPS_ZZ_OFS_ACM))
				servar2 = servar2 & "',Z2_Edit_Ok='" & SqlLiteral(insSPS(16))
				servar2 = servar2 & "',Z3_Edit_Ok='" & SqlLiteral(insSPS(SPS_ZZ_OFS_MFS))
				servar2 = servar2 & "',Z4_Edit_Ok='" & SqlLiteral(insSPS(18))
				servar2 = servar2 & "',Z1_Beschreibung='" & SqlLiteral(insSPS(19))
				servar2 = servar2 & "',Z2_Beschreibung='" & SqlLiteral(insSPS(20))
				servar2 = servar2 & "',Z3_Beschreibung='" & SqlLiteral(insSPS(21))
				servar2 = servar2 & "',Z4_Beschreibung='" & SqlLiteral(insSPS(22))
				servar2 = servar2 & "',LetzteAenderung_am=now(*)"
				servar2 = servar2 & ",LetzteAenderung_von='" & SqlLiteral(bediener) & "'"
				DBTXT = "where SPS_ConfigNr=" & servar1
				servar3 = "update " & DBTBL & " " & servar2 & " " & DBTXT

				If (SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", insSPS(1), servar3, 0, uNoData, bediener, device.DeviceMndt, True) = False) Then
					GoTo ExitFct
				End If
			End If
		Else
			GoTo ExitFct
		End If

		SPS_ConfigNr = valI(servar1, False)
		Insert_SPS_Config_MFS = True
ExitFct:
	End Function

#End Region '/ SPS

    ''' <summary>Description of an add-on input of a device; without one, the input label and its number (e.g. "Eingang X3").</summary>
    Public Function Get_AddInputDesc(ByVal DeviceNr As Integer, ByVal AddOnInput As Integer, ByRef DbError As Boolean) As String
        Dim Ret As String = Get_Field("quadalin.IO_Device_InputDesc", "Beschreibung", "where DeviceNr=" & DeviceNr & " and Eingang=" & AddOnInput, DbError)
        If DbError Then Return ""
        If Ret = "" Then Ret = LG(178) & " X" & AddOnInput
        Return Ret
    End Function

    ''' <summary>Description of an add-on output of a device; status 0 is marked with " -> 0".</summary>
    Public Function Get_AddOutputDesc(ByVal DeviceNr As Integer, ByVal AddOnOutput As Integer, ByVal status As Integer, ByRef DbError As Boolean) As String
        Dim Ret As String = Get_Field("quadalin.IO_Device_OutputDesc", "Beschreibung", "where DeviceNr=" & DeviceNr & " and Ausgang=" & AddOnOutput, DbError)
        If DbError Then Return ""
        If Ret = "" Then Ret = LG(179) & " X" & AddOnOutput
        If status = 0 Then Ret = Ret & " -> 0"
        Return Ret
    End Function

End Module
