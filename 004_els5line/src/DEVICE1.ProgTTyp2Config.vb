' Sends a type-2 configuration to card readers and records handheld commands in the database.
' Prog_tTyp2_Config picks its targets from DeviceNr: -1 means each active device with ProgDeviceX
' set, 0 means every active device, and any other value means one device. Each device that passes
' the online check goes to Config_TTyp2. Otherwise an info line is written to onlineF and a failed
' "CT" command may be queued. Write_HandheldCmd inserts a row into quadalin.HandheldCmd, and for
' "ZU" it first aligns quadalin.HandheldStamm with the rights in Device_Rechte.
Option Strict Off
Option Explicit On
Imports System.Data.Odbc

Partial Module DEVICE1
	
	'+++V205
	
	'UPGRADE_NOTE: XDevice wurde aktualisiert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
	
	
	
	
	Public Sub Prog_tTyp2_Config(ByVal DeviceNr As Integer)
		Dim onlineState As Integer
		Dim typErr As Boolean
		
		' The cancel flag is read only here, so a cancel raised during the loops below does not
		' stop them.
		If CancelProgram Then Exit Sub
		
		Dim s As String
		Dim msg As String
		Dim x As Integer
		
		Select Case DeviceNr
			Case -1 'ALL
				' xDevice is walked from index 1 up to ActiveDevices inclusive.
				For x = 1 To ActiveDevices
					If ProgDeviceX(x) Then
						
						Select Case xDevice(x).DeviceTyp2.Value
							' Only these DeviceTyp2 codes are configured, and devices with any
							' other code are skipped without a message.
							Case "11", "13", "16", "26", "32", "34", "36", "3C", "3E", "3F"
								If SetOnlineOnlineOk("11", xDevice(x).OnlineStatus, onlineState) Then
									' A False result ends the whole sub, so the devices after this
									' one are not processed.
									If Not Config_TTyp2(x, False) Then Exit Sub
								Else
									msg = Config_TTyp2Info(x)
									onlineF.AddToText(msg, 9, False, False)
									s = LeserNameX(xDevice(x))
									If Display_NotOnline(xDevice(x).DeviceTyp1.Value, s) Then
										' While local programming is active, the failure is marked
										' in ProgFailed instead of being queued.
										If LocalProgIsActive Then
											'+++V204b
											ProgFailed(x) = True
										Else
											' Insert CmdFailed in OnlineCmdBuffer
											'UPGRADE_WARNING: Der niedrigere Grenzwert des Arrays xDevice wurde von 1 auf 0 geändert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AF33-40C2-8CC2-FB0AFCB017A7"'
											Insert_OnlineCmdFailed(x, "CT", xDevice(x).DeviceNr, 0, "")
										End If
									End If
								End If
						End Select
					End If
				Next x
			' Unlike case -1, this case applies no ProgDeviceX filter and has no ProgFailed
			' branch.
			Case 0 'All
				For x = 1 To ActiveDevices
					
					Select Case xDevice(x).DeviceTyp2.Value
						Case "11", "13", "16", "26", "32", "34", "36", "3C", "3E", "3F"
							If SetOnlineOnlineOk("11", xDevice(x).OnlineStatus, onlineState) Then
								If Not Config_TTyp2(x, False) Then Exit Sub
							Else
								
								msg = Config_TTyp2Info(x)
								onlineF.AddToText(msg, 9, False, False)
								s = LeserNameX(xDevice(x))
								If Display_NotOnline(xDevice(x).DeviceTyp1.Value, s) Then
									' Insert CmdFailed in OnlineCmdBuffer
									Insert_OnlineCmdFailed(x, "CT", xDevice(x).DeviceNr, 0, "")
								End If
							End If
					End Select
				Next x
			Case Else
				' A result of 0 or less is treated as a device outside the active list, and no
				' DeviceTyp2 filter is applied here.
				x = Get_DeviceIndex(DeviceNr)
				If x > 0 Then
					If SetOnlineOnlineOk("11", xDevice(x).OnlineStatus, onlineState) Then
						Config_TTyp2(x, True)
					Else
						msg = Config_TTyp2Info(x)
						onlineF.AddToText(msg, 9, False, False)
						s = LeserNameX(xDevice(x))
						If Display_NotOnline(xDevice(x).DeviceTyp1.Value, s) Then
							' Insert CmdFailed in OnlineCmdBuffer
							Insert_OnlineCmdFailed(x, "CT", xDevice(x).DeviceNr, 0, "")
						End If
					End If
					
				Else
					' Lesenamen aus Datenbank suchen
					msg = lg(105)
					' With no xDevice entry, the name and type come from the database, and the
					' failed command is queued with index 0.
					s = Get_LeserName50(DeviceNr)
					onlineF.AddToText(using1S(msg, s), 9, False, False)
					
					s = Get_LeserName(DeviceNr)
					If Display_NotOnline(Get_DeviceTyp(DeviceNr, typErr), s) Then
						' Insert CmdFailed in OnlineCmdBuffer
						Insert_OnlineCmdFailed(0, "CT", DeviceNr, 0, "")
					End If
				End If
		End Select
	End Sub
	
	Public Function Write_HandheldCmd(ByVal kommando As String, ByVal HandheldNr As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal Parameter As String, ByVal DoCommit As Boolean) As Boolean
		Dim dbErr As Boolean
		Dim sqlErr As Boolean
		Dim subSql As String
		Dim tbl As String
		Dim fld As String
		Dim where As String
		Dim values As String
		Dim sql As String
		Dim hasStamm As Boolean
		Dim hasRights As Boolean
		
		' Every Exit Function below therefore reports failure, except the early success in the
		' "ZU" branch.
		Write_HandheldCmd = False
		
		Select Case kommando
			Case "ZU"
				tbl = "quadalin.Device_Rechte"
				fld = "Count(StammNr)"
				subSql = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & CStr(HandheldNr)
				where = "where DeviceNr in (" & subSql & ")"
				where = where & " and StammNr=" & CStr(StammNr)
				' hasRights is True when the StammNr has a rights row on any device assigned to
				' this handheld.
				hasRights = Get_Result(tbl, fld, where, dbErr) > 0
				If dbErr Then Exit Function
				
				tbl = "quadalin.HandheldStamm"
				fld = "StammNr"
				where = "where HandheldNr=" & CStr(HandheldNr) & " and StammNr=" & CStr(StammNr)
				hasStamm = Get_Field(tbl, fld, where, dbErr) = CStr(StammNr)
				If dbErr Then Exit Function
				
				' When the entry is neither stored nor entitled and DeviceNr is 0, nothing is
				' synced and no command row is written, yet the call succeeds.
				If Not (hasStamm Or hasRights) AndAlso DeviceNr = 0 Then
					Write_HandheldCmd = True
					Exit Function
				End If
				
				' Example: HandheldNr 5 with StammNr 1234 entitled but not stored inserts
				' "5,1234", then the recursive "SN+" call writes an "SN" row with a null
				' parameter.
				If Not hasStamm And hasRights Then
					values = CStr(HandheldNr) & ","
					values = values & CStr(StammNr)
					sql = using2S("insert into # values(#)", tbl, values)
					If Not SQL_ExecInsertStatement(TBL_HANDHELD_STAMM, "", sql, 0, sqlErr, "", -1, DoCommit) Then Exit Function
					If kommando = "ZU" AndAlso Not Write_HandheldCmd("SN+", HandheldNr, DeviceNr, StammNr, "null", DoCommit) Then Exit Function
				ElseIf hasStamm And Not hasRights Then
					' This reuses the where clause built for the HandheldStamm lookup, so it
					' deletes only that one pair.
					sql = using2S("DELETE FROM # #", tbl, where)
					If Not SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", sql, 0, sqlErr, "", -1, DoCommit) Then Exit Function
				End If
			Case "SN+"
				' "SN+" skips the rights sync and is stored as a plain "SN" command.
				kommando = "SN"
		End Select
		
		If USE_MSSQL Then
			values = ""
		Else
			values = "null,"
		End If
		' The columns follow this order: time, command, handheld, device, stamm, and parameter.
		values = values & "now(*)," & AddHk(kommando) & ","
		values = values & CStr(HandheldNr) & ","
		values = values & CStr(DeviceNr) & ","
		values = values & CStr(StammNr) & ","
		' The literal text "null" becomes SQL NULL, and any other value passes through AddHk.
		If Parameter = "null" Then
			values = values & "null"
		Else
			values = values & AddHk(Parameter)
		End If
		tbl = "quadalin.HandheldCmd"
		sql = using2S("insert into # values(#)", tbl, values)
		If SQL_ExecInsertStatement(TBL_HANDHELD_CMD, "", sql, 0, sqlErr, "", -1, DoCommit) Then
			Write_HandheldCmd = True
		End If
	End Function
	
End Module
