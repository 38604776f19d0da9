' Sends commands to configured devices and keeps their online and message-check state consistent.
' Send_DeviceCmd finds a device's xDevice slot and checks that it can be reached. It then stages
' an EPROM address and hex buffer in domcom, calls progdev, and for "M" on some types runs a
' second exchange with a time value patched into the reply. Send_DateTime_All sends "D" to
' reachable devices, then queues a second pass through the DC threads. Set_LoHi_CheckValue derives
' CheckForMsg bits, and SetNoConnection moves a device into an error state and writes a history
' entry.
Option Strict Off
Option Explicit On

Partial Module DEVICE1
    
	''' <summary>
	''' "0³" is treated as a quiet command: its description and the not-online notice appear only
	''' when DebugOn. OnlineStatus is changed for the duration of the call and set back at the end.
	''' </summary>
	Sub Send_DeviceCmd(ByVal DeviceNr As Integer, ByVal cmd As String, ByVal CmdDesc As String)
		Dim IsModemConnected As Boolean
		Dim k As Integer
		Dim SetOnlineDoneNow, SendSeriel As Boolean
		Dim s, LNam, DTyp, hexBuf As String
		' Created only for "M" on DeviceTyp2 34/36/3C/3E/3F, the same values under which the reply
		' handling uses it, so it is set whenever it is used.
		Dim AES128X As AES128 = Nothing
		' The key from CmdKey must be the same for encrypting the request and for decrypting both
		' replies.
		Dim rep As String = ""
		
		' Outside debug mode a runtime error skips to the next statement, so a failing call leaves
		' values such as DTyp unchanged instead of aborting.
		If (Not DebugOn) Then
			On Error Resume Next
		End If
		
		k = Get_DeviceIndex(DeviceNr)
		If k > 0 Then
			With xDevice(k)
				If CmdDesc <> "" Then
					If cmd = "0³" Then
						If DebugOn Then
							s = LeserNameX50(xDevice(k))
							onlineF.AddToText(using2S("# - #.", s, CmdDesc), Color_Command, True, BOLD_NO)
						End If
					Else
						s = LeserNameX50(xDevice(k))
						onlineF.AddToText(using2S("# - #.", s, CmdDesc), Color_Char, False, BOLD_NO)
					End If
				End If
				' A busy device is set to ONLINE_STAT so SetOnlineProgDev can accept it, and
				' SetOnlineDoneNow records that it must be set back to busy at the end.
				If xDevice(k).OnlineStatus = ONLINE_BUSY Then
					xDevice(k).OnlineStatus = ONLINE_STAT
					SetOnlineDoneNow = True
				End If
				If SetOnlineProgDev(xDevice(k).DeviceTyp1.Value, xDevice(k).OnlineStatus) Then
					IsModemConnected = True
				Else
					If cmd = "0³" Then
						If DebugOn Then
							s = LeserNameX(xDevice(k))
							Display_NotOnline(xDevice(k).DeviceTyp1.Value, s)
						End If
					Else 
						s = LeserNameX(xDevice(k))
						Display_NotOnline(xDevice(k).DeviceTyp1.Value, s)
					End If
				End If
			End With
		Else
			If CmdDesc <> "" Then
				LNam = Get_LeserName50(DeviceNr)
				onlineF.AddToText(using2S("# - #.", LNam, CmdDesc), Color_Char, False, BOLD_NO)
			End If
			LNam = Get_LeserName(DeviceNr)
			DTyp = Get_DeviceTyp(DeviceNr, SendSeriel)
			Call Display_NotOnline(DTyp, LNam)
		End If

        If IsModemConnected Then
            s = cmd
            ' For "M", AES types get str0(0, 32) encrypted with the command key at offset 16. The
            ' 22/47/4B/4F group sends "M8°" instead, with an unencrypted buffer.
            If cmd = "M" Then
                With xDevice(k)
                    Select Case .DeviceTyp2.Value
                        Case "34", "36", "3C", "3E", "3F"
                            AES128X = New AES128
                            rep = AES128X.CmdKey(False)
                            hexBuf = AES128X.Encrypt4_32(str0(0, 32), rep)
                            domcom.Set_EpromAddr(EPROM_HEX_OFFSET_16, -1)
                            domcom.Set_EpromHexBuf(hexBuf)
                        Case "22", "47", "4B", "4F"
                            '(3B,7F,W4P-System)
                            s = "M8°"
                            hexBuf = str0(0, 32)
                            ShutDownRF = False
                            domcom.Set_EpromAddr(EPROM_HEX_OFFSET_16, -1)
                            domcom.Set_EpromHexBuf(hexBuf)
                    End Select
                End With
            ElseIf cmd = "0³" Then
                With xDevice(k)
                    ' This branch tests DeviceTyp1, while the "M" branch tests DeviceTyp2; only
                    ' type 3F with an IP address gets a buffer at offset 6.
                    Select Case .DeviceTyp1.Value
                        Case "3F"'Opus und ?
                            If .IP_Adresse <> "" Then
                                domcom.Set_EpromAddr(EPROM_HEX_OFFSET_6, -1)
                                domcom.Set_EpromHexBuf("FFFFFFFFFF" & hex0(32, 2))
                            End If
                    End Select
                End With
            End If

            ' DTyp is reused for the reply text; s is either cmd or the substituted "M8°".
            DTyp = progdev(1, s, -1)
            If ProgFailed(k) = False Then
                If cmd = "M" Then
                    With xDevice(k)
                        Select Case .DeviceTyp2.Value
                            Case "26", "2E", "2F", "48", "28", "50", "53", "58", "5C", "62", "71"
                            Case "34", "36", "3C", "3E", "3F"
                                ' A reply that is not exactly 32 characters skips the follow-up
                                ' exchange.
                                If DTyp.Length = 32 Then
                                    'DTyp.length != 32, falls Pro zu neu!
                                    hexBuf = AES128X.Decrypt4_32(DTyp, rep)
                                    ' Replaces characters 27 to 32 of the decrypted block with a
                                    ' 6-character value from TimeToLong; the first 26 characters
                                    ' go back as received.
                                    Mid(hexBuf, 27, 6) = str0(TimeToLong(), 6)
                                    hexBuf = AES128X.Encrypt4_32(hexBuf, rep)
                                    domcom.Set_EpromAddr(EPROM_HEX_OFFSET_16, -1)
                                    domcom.Set_EpromHexBuf(hexBuf)
                                    .OnlineStatus = ONLINE_XOR
                                    ' The resend uses the original cmd while status is ONLINE_XOR,
                                    ' which is turned back into ONLINE_STAT at the end.
                                    DTyp = progdev(1, cmd, -1)
                                    If ProgFailed(k) = False Then
                                        If DTyp.Length = 32 Then
                                            hexBuf = AES128X.Decrypt4_32(DTyp, rep)
                                        End If
                                    End If
                                End If
                            Case "22", "47", "4B", "4F"
                                If DTyp.Length = 32 Then
                                    hexBuf = DTyp
                                    Mid(hexBuf, 27, 6) = str0(TimeToLong(), 6)
                                    domcom.Set_EpromAddr(EPROM_HEX_OFFSET_16, -1)
                                    domcom.Set_EpromHexBuf(hexBuf)
                                    .OnlineStatus = ONLINE_XOR
                                    ' This group resends s ("M8°") with the patched buffer, and
                                    ' ProgFailed is not checked for this reply.
                                    DTyp = progdev(1, s, -1)
                                    hexBuf = DTyp
                                End If
                        End Select
                    End With
                End If
            End If
        End If
		' A device moved from busy to ONLINE_STAT and then to ONLINE_XOR fails this test, so after
		' the next step it ends as ONLINE_STAT rather than busy.
		If SetOnlineDoneNow Then
			If xDevice(k).OnlineStatus = ONLINE_STAT Then
				xDevice(k).OnlineStatus = ONLINE_BUSY
			End If
		End If
		If xDevice(k).OnlineStatus = ONLINE_XOR Then
			xDevice(k).OnlineStatus = ONLINE_STAT
		End If
        If AES128X IsNot Nothing Then
            AES128X = Nothing
        End If
    End Sub
	
	
	''' <summary>
	''' Returns False only when Prepare_Sommerzeit fails. The second pass covers indices 1 to k,
	''' where k is the last device whose first step succeeded, so later devices are not revisited.
	''' </summary>
	Function Send_DateTime_All() As Boolean
		Dim i, k, MinArrayKey As Integer
		Dim kmd, mAntw As String
		
		'SharedKey immer löschen, wenn nächster Schritt nicht für alle!
		'(nach Kommando "A" löschen, vor mehreren "A")
		PRO_SetSharedKey_ClearLast()
		
		domcom5e.ACM_RFNM_SharedKeyIndex = 0
		If ActiveDevices = 0 Then
			Send_DateTime_All = True
			Exit Function
		End If
		onlineF.AddToText(lg(95), Color_Status, False, BOLD_NO)
		If Prepare_Sommerzeit() = False Then
			Exit Function
		End If
		mAntw = ""
		kmd = "D"
		k = 0
		For i = 1 To ActiveDevices
			If SetOnlineOnlineOk(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus, MinArrayKey) Then
				If Send_DomCom(xDevice(i), kmd, -1, 1, mAntw, DOMCOM_QUIET) Then
					' k holds the highest successful index, not a count; Do_WaitData waits on that
					' device.
					k = i
					xDevice(i).Step1Done = True
				ElseIf ModemProgIsActive Then 
					xDevice(i).OnlineStatus = 0
				Else 
					xDevice(i).OnlineStatus = 1
				End If
			End If
			' Cancelling ends only this loop; the second pass and thread run below still execute
			' up to k.
			If CancelProgram Then
				Exit For
			End If
		Next i
		If k > 0 Then
			Do_WaitData(kmd, k)
		End If
		If Udp4DeviceCnt > 0 Then
			ShutDownRF = True
		End If
		domcom.Set_EpromAddr(EPROM_HEX_OFFSET_0, -1)
		SetDCThreadsSendDataAll()
		For i = 1 To k
			With xDevice(i)
				If .DeviceTyp1.Value <> "17" Then 
					If .OnlineStatus = ONLINE_STAT Then
						' If queueing for a DC thread fails, the second step is sent directly, and
						' the status is lowered only when that also fails.
						If SetDCThreadSendStruc(i, kmd, -1, False) = False Then
							If Send_DomCom(xDevice(i), kmd, -1, 2, mAntw, DOMCOM_QUIET) = False Then
								If ModemProgIsActive Then 
									.OnlineStatus = 0
								Else 
									.OnlineStatus = 1
								End If
							End If
						End If
					End If
				End If
			End With
		Next i
		For i = 1 To ActiveDevices
			If xDevice(i).OnlineStatus = ONLINE_BUSY Then
				xDevice(i).OnlineStatus = ONLINE_STAT
			End If
		Next i
		RunDCThreads(False, 1, False)
		' ShutDownRF was raised only when UDP4 devices exist and is cleared after the threads run.
		ShutDownRF = False
		If DebugOn Then
			If MinArrayKey = 0 Then
				onlineF.AddToText(vbTab & lg(159), 12, False, BOLD_NO)
			End If
		End If
		Send_DateTime_All = True
	End Function

	''' <summary>
	''' Kept across calls: recomputed only when LowHighDoAll is set or IsFirstDevice is True, so
	''' later devices in a run reuse the first device's value.
	''' </summary>
	Private LoHi_All As Boolean
	
    ''' <summary>
    ''' sol collects bits for CheckForMsg: &amp;H3 sets bits 0 and 1, &amp;H2 only bit 1, and
    ''' unlisted types leave it at 0. An unknown version on an ONLINE_STAT device sets
    ''' ReadVersionRequired.
    ''' </summary>
    Sub Set_LoHi_CheckValue(ByRef xdev As CONFIG.DeviceType, ByVal IsFirstDevice As Boolean)
        Dim sol As Integer
        If LowHighDoAll Then
            LoHi_All = True
        ElseIf IsFirstDevice Then
            ' LoHi_All becomes True when CheckMsgDone was not set, and CheckMsgDone is cleared for
            ' the next run.
            LoHi_All = Not CheckMsgDone
            CheckMsgDone = False
        End If
        With xdev
            Select Case .DeviceTyp2.Value
                Case "11" 'AÖffnerPro, DEV_EinPunktLeser
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                    End If
                    sol = &H3
                Case "12" 'Oeffner_V2
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H3
                    Else
                        If LoHi_All Then
                            sol = &H3
                        Else
                            ' Joins characters 2 and 4 of the version: "V1.4" gives 14, below 15,
                            ' so both bits are set; "V1.5" gives 15 and leaves sol at 0.
                            If valI(Mid(xdev.DeviceVersion, 2, 1) & Mid(xdev.DeviceVersion, 4, 1)) < 15 Then
                                sol = &H3
                            End If
                        End If
                    End If
                Case "13"
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H3
                    ElseIf LoHi_All Then 
                        sol = &H3
                    End If
                Case "14" 'DEV_Mifare
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    Else
                        sol = &H2
                    End If
                Case "15" 'DEV_AccessManagerII
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    ElseIf LoHi_All Then 
                        sol = &H2
                    End If
                Case "32"
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    ElseIf LoHi_All Then 
                        sol = &H2
                    End If
                Case "34", "36", "3C", "3E", "3F"
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    ElseIf LoHi_All Then 
                        sol = &H2
                    End If
                Case "16"
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    Else
                        If LoHi_All Then
                            sol = &H2
                        Else
                            ' Same digit extraction with threshold 12: "V1.1" gives 11 and sets
                            ' bit 1.
                            If valI(Mid(xdev.DeviceVersion, 2, 1) & Mid(xdev.DeviceVersion, 4, 1)) < 12 Then
                                sol = &H2
                            End If
                        End If
                    End If
                ' sol stays 0, so the merge below adds nothing to the cleared CheckForMsg.
                Case "17" 'AccessManagerLT
                    xdev.EpromType = "FF"
                    xdev.CheckForMsg = 0
                    sol = 0
                Case "18"
                    'Offline-Update, noch nicht bekannt, ob TLT oder AML!!
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    ElseIf LoHi_All Then 
                        sol = &H2
                    End If
                    ' EpromType is defaulted only when empty, whereas the other groups overwrite
                    ' it.
                    If xdev.EpromType = "" Then xdev.EpromType = "FF"
                Case "22", "47", "4B", "4F" 'DEV_AccessManager, DEV_ReadFromMifare, HandyIKT, HandyXXX
                    xdev.EpromType = "FF"
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                        sol = &H2
                    ElseIf LoHi_All Then 
                        sol = &H2
                    End If
                Case "26", "2E", "2F", "48", _
                     "28", "50", "53", "58", _
                     "5C", "62", "71"
                    xdev.EpromType = "FF"
                    If xdev.DeviceVersion = "" Then
                        If xdev.OnlineStatus = ONLINE_STAT Then
                            ReadVersionRequired = True
                        End If
                    End If
            End Select
        End With
        ' On UDP2 devices only DeviceTyp1 16 merges sol. For the others, bits 0 and 1 are cleared,
        ' and each Xor runs only when its bit is set, so it cannot turn the bit on.
        If xdev.IsUdp2Device Then
            If xdev.DeviceTyp1.Value = "16" Then
                'SuperMaster
                xdev.CheckForMsg = xdev.CheckForMsg Or sol
            Else
                If (xdev.CheckForMsg And &H1S) > 0 Then
                    xdev.CheckForMsg = xdev.CheckForMsg Xor &H1S
                End If
                If (xdev.CheckForMsg And &H2S) > 0 Then
                    xdev.CheckForMsg = xdev.CheckForMsg Xor &H2S
                End If
            End If
        Else
            If xdev.IsUdp56Device OrElse xdev.IsUdp78Device Then
                xdev.CheckForMsg = 0
            Else
                ' Bits are only added here, so bits left by earlier calls stay set.
                xdev.CheckForMsg = xdev.CheckForMsg Or sol
            End If
        End If
    End Sub
	
	
	''' <summary>
	''' DeviceTyp2 48 or 28 gets ONLINE_ERROR_PRO_TW, others ONLINE_ERROR_OTHER. The result is
	''' whatever Write_HistoryX returns for entry 257, with DoCommit passed through.
	''' </summary>
	Function SetNoConnection(ByRef xdev As CONFIG.DeviceType, ByVal DoCommit As Boolean) As Boolean
		Dim s As String
		
		If xdev.DeviceTyp2.Value = "48" Or xdev.DeviceTyp2.Value = "28" Then
			xdev.OnlineStatus = ONLINE_ERROR_PRO_TW
		Else
			xdev.OnlineStatus = ONLINE_ERROR_OTHER
		End If
		xdev.OfflineStatus = OFFLINE_ERROR
		xdev.BusyStatus = NOBUS
		xdev.BusyPending = False
		xdev.LowHighLevelDone = 0
		
		s = LeserNameX(xdev)
		onlineF.AddToText(using1S(lg(96), s), 12, False, BOLD_NO)
		Set_TuerStat(xdev.DeviceNr, "''", True)
		xdev.TuerStatus = ""
		
		Return Write_HistoryX(xdev, 257, "null", 0, DoCommit, True, "")
		
	End Function
	
End Module
