' Programs a time zone into one device, a selected set or all active devices, and writes the
' configuration data that depends on a device's DeviceTyp2 into its EEPROM. Prog_Zeitzone parses
' the zone number, gates on Prepare_Zeitzone, marks each reachable device for online programming
' and records each unreachable one as a failed "ZE" command; one progdev "L" call then programs
' every marked device. Config_TTyp2 either writes Transponder bytes through the shared
' xEpromLen/xEpromAdr/xEpromBuf and progdev "B", or hands ACM types to Config_AcmReader, which
' compares database serial numbers with the EEPROM and rewrites what differs. Before each progdev
' call the device's OnlineStatus is set to -3, and ProgFailed is read afterwards to decide whether
' to queue a failed "CT" command.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module DEVICE1
	
	
	
	
	' Deklaration für EEPROM Funktionen
	
	
	
	
	Public Sub Prog_Zeitzone(ByVal DeviceNr As Integer, ByVal CmdPara As String)
		' A pending cancel ends the call before the parameter is parsed or anything is logged.
		If CancelProgram Then Exit Sub
		
		Dim uhrProtTime As Boolean
		Dim xOK As Boolean
		Dim devTypFlag As Boolean
		Dim ZZoneNr As Integer
		Dim ix As Integer
		' A "Z-" prefix selects the second form: "Z-5" gives zone 5 with uhrProtTime True, which
		' is passed to Prepare_Zeitzone and picks lg(101) instead of lg(102) for the log line; a
		' plain "5" gives zone 5 with the flag False.
		If VB.Mid(CmdPara, 1, 2) = "Z-" Then
			ZZoneNr = valI(VB.Mid(CmdPara, 3))
			uhrProtTime = True
		Else
			ZZoneNr = valI(CmdPara)
		End If
		' Zone numbers outside 1 to 31 end the call silently, with no log line and no
		' failed-command record.
		If ZZoneNr < 1 Or ZZoneNr > 31 Then Exit Sub
		If Not Prepare_Zeitzone(ZZoneNr, uhrProtTime) Then Exit Sub
		Dim xA As String
		Dim SX As String
		' DeviceNr -1 programs only the devices flagged in ProgDeviceX, 0 programs every active
		' device except three DeviceTyp1 codes, and any other value is a single device number
		' resolved through Get_DeviceIndex.
		Select Case DeviceNr
			Case -1
				For ix = 1 To ActiveDevices
					If ProgDeviceX(ix) Then
						xA = LeserNameX50(xDevice(ix))
						If uhrProtTime Then
							SX = USINGX.using2S(lg(101), CStr(ZZoneNr), xA)
						Else
							SX = USINGX.using2S(lg(102), CStr(ZZoneNr), xA)
						End If
						
						onlineF.AddToText(SX, 9, False, False)
						' A True result only marks the device for the later progdev run; xOK
						' records that at least one device was marked, so progdev is called once
						' after the loop instead of once per device.
						If SetOnlineProgDev(xDevice(ix).DeviceTyp1.Value, xDevice(ix).OnlineStatus) Then
							xOK = True
						Else
							xA = LeserNameX(xDevice(ix))
							If Display_NotOnline(xDevice(ix).DeviceTyp1.Value, xA) Then
								' During local programming the failure is only flagged, and the
								' final loop turns it into a "ZE" record; otherwise the record is
								' inserted at once with the raw CmdPara so the same command can be
								' repeated later.
								If LocalProgIsActive Then
									ProgFailed(ix) = True
								Else
									Call Insert_OnlineCmdFailed(ix, "ZE", xDevice(ix).DeviceNr, 0, CmdPara)
								End If
							End If
						End If
					End If
				Next ix
			Case 0 'wenn alle programmiert werden sollen
				For ix = 1 To ActiveDevices
					Select Case xDevice(ix).DeviceTyp1.Value
						' Devices of these DeviceTyp1 codes are skipped entirely when all devices
						' are programmed: no log line, no programming and no failure record.
						Case "0A", "0B", "17"
						Case Else
							xA = LeserNameX50(xDevice(ix))
							If uhrProtTime Then
								SX = USINGX.using2S(lg(101), CStr(ZZoneNr), xA)
							Else
								SX = USINGX.using2S(lg(102), CStr(ZZoneNr), xA)
							End If
							onlineF.AddToText(SX, 9, False, False)
							If SetOnlineProgDev(xDevice(ix).DeviceTyp1.Value, xDevice(ix).OnlineStatus) Then
								xOK = True
							Else
								xA = LeserNameX(xDevice(ix))
								If Display_NotOnline(xDevice(ix).DeviceTyp1.Value, xA) Then
									Call Insert_OnlineCmdFailed(ix, "ZE", xDevice(ix).DeviceNr, 0, CmdPara)
								End If
							End If
					End Select
				Next ix
				' Only the all-devices branch calls Fill_ZZoneMinuten for the zone; the -1 and
				' single-device branches do not.
				Fill_ZZoneMinuten(ZZoneNr) ' Zeitzone puffern
			Case Else
				Dim DeviceIdx As Integer
				' A result of 0 or less means the number is not among the active devices, so the
				' name and type are looked up by device number and the failure can only be
				' recorded with index 0.
				DeviceIdx = Get_DeviceIndex(DeviceNr)
				If DeviceIdx > 0 Then
					xA = LeserNameX50(xDevice(DeviceIdx))
					If uhrProtTime Then
						SX = USINGX.using2S(lg(101), CStr(ZZoneNr), xA)
					Else
						SX = USINGX.using2S(lg(102), CStr(ZZoneNr), xA)
					End If
					onlineF.AddToText(SX, 9, False, False)
					If SetOnlineProgDev(xDevice(DeviceIdx).DeviceTyp1.Value, xDevice(DeviceIdx).OnlineStatus) Then
						xOK = True
					Else
						xA = LeserNameX(xDevice(DeviceIdx))
						If Display_NotOnline(xDevice(DeviceIdx).DeviceTyp1.Value, xA) Then
							Call Insert_OnlineCmdFailed(DeviceIdx, "ZE", xDevice(DeviceIdx).DeviceNr, 0, CmdPara)
						End If
					End If
				Else
					xA = Get_LeserName50(DeviceNr)
					If uhrProtTime Then
						SX = USINGX.using2S(lg(101), CStr(ZZoneNr), xA)
					Else
						SX = USINGX.using2S(lg(102), CStr(ZZoneNr), xA)
					End If
					onlineF.AddToText(SX, 9, False, False)
					xA = Get_LeserName(DeviceNr)
					If Display_NotOnline(Get_DeviceTyp(DeviceNr, devTypFlag), xA) Then
						Call Insert_OnlineCmdFailed(0, "ZE", DeviceNr, 0, CmdPara)
					End If
				End If
		End Select
		' ProgFailed entries set during this progdev run, or during local programming above, are
		' turned into "ZE" records; the loop stops at the first insert that returns False.
		If xOK Then
			progdev(1, "L", -1)
			For ix = 1 To ActiveDevices
				If ProgFailed(ix) Then
					If Not Insert_OnlineCmdFailed(ix, "ZE", xDevice(ix).DeviceNr, 0, CmdPara) Then Exit For
				End If
			Next ix
		End If
	End Sub
	
    ''' <summary>
    ''' Builds the header line shown before a device's configuration: lg(105) by default, lg(106)
    ''' for DeviceTyp2 "16" and lg(270) for the ACM codes, filled with the device name through
    ''' using1S.
    ''' </summary>
    Private Function Config_TTyp2Info(ByVal dIdx As Integer) As String
        Dim DT2 As String, xt As String
        '=== Standard Text ===
        DT2 = lg(105) 'Keine Konfigurationsdaten definiert für Geräte-Typ: ¦1xB
        '=====================
        Select Case xDevice(dIdx).DeviceTyp2.Value
            Case "16" ' Manipulations Datensicherung
                DT2 = lg(106) ' Auswertebaustein
            Case "32", "34", "36", "3C", "3E", "3F" 'AC-Modul
                DT2 = lg(270) ' AC-Modul 
            Case "26", "2E", "2F", "62"
                DT2 = lg(270) ' AC-Modul 
        End Select
        xt = LeserNameX50(xDevice(dIdx))
        Config_TTyp2Info = USINGX.using1S(DT2, xt) ' Gerät ¦01x wird konfiguriert.:
    End Function
    ''' <summary>
    ''' Returns True when there is nothing to configure or when configuration finished, the result
    ''' of Insert_OnlineCmdFailed when a device call failed, and the default False when the database
    ''' read reports an error.
    ''' </summary>
    Private Function Config_AcmReader(ByVal cfgmsg As String, ByVal dIdx As Integer, ByVal IsCTCmd As Boolean) As Boolean
        Dim ACMType, ACMSuffix(3), ACMSnrText(3) As String
        Dim ACMSnrOK(3) As Boolean
        Dim ACMType1 As String
        Dim dBDev, DBFldName, SQLW As String
        Dim IRes As Boolean
        Dim ACMi, ACMAnz, AcmAnz1 As Integer
        Dim s2, s3, NewEEP, OldEEP As String
        Dim UpdSnr As Boolean
        Dim devNr As Integer
        Dim CT7 As Boolean
        Dim e1 As Integer
        devNr = xDevice(dIdx).DeviceNr
        ACMType1 = xDevice(dIdx).DeviceTyp2.Value
        ' Maps the configuration type to the ACM suffix that is looked up in the database and
        ' written to the EEPROM, e.g. "32" becomes "31"; "26", "2E" and "62" also set CT7, which
        ' writes all readers as one block. Any other code, including "3F" forwarded by
        ' Config_TTyp2, returns True without action.
        Select Case ACMType1
            Case "26", "2E"  'Config-Typ ACM für ACM-Suffix 25 (Kartenleser)
                ACMType = "25"
                CT7 = True 'CT-7 protokoll is activated
            Case "32" 'Config-Typ ACM für ACM-Suffix 31 (RS-422)
                ACMType = "31"
            Case "34" 'Config-Typ ACM für ACM-Suffix 33 (Lichtschranke)
                ACMType = "33"
            Case "36" 'Config-Typ ACM für ACM-Suffix 35 (Funkrelais)
                ACMType = "35"
            Case "3C" 'Config-Typ ACM für ACM-Suffix 3B 
                ACMType = "3B"
            Case "3E" 'AC-Modul
                ACMType = "3D"
            Case "62" 'Config-Typ ACM für ACM-Suffix 61 (80-BitKartenleser)
                ACMType = "61"
                CT7 = True
            Case Else
                Config_AcmReader = True '-> Keine Konfigurationsdaten
                Exit Function
        End Select
        For ACMi = 1 To 3 'alloc ACM arrrays
            ACMSuffix(ACMi) = ""
            ACMSnrText(ACMi) = ""
        Next
        dBDev = "quadalin.Device_OtherData" 'Connectorfelder bereitstellen
        DBFldName = "DeviceSerienNr"
        SQLW = "where DeviceNr=" & CStr(devNr) & " and DeviceTyp=" & AddHk(ACMType)
        'Lesen der Display-Daten für das Gerät
        For ACMi = 1 To 3
            s2 = SQLW & " and LeserIdx=" & CStr(ACMi)
            ACMSnrText(ACMi) = Get_Field(dBDev, DBFldName, s2, IRes)
            If IRes Then
                Exit Function
            End If
            If Len(ACMSnrText(ACMi)) <> 8 Then
                Exit For
            End If
        Next ACMi
        ACMAnz = ACMi - 1
        ' With no first serial, configuration is only forced by a CT command; otherwise there is
        ' nothing to write.
        If ACMSnrText(1) = "" And Not IsCTCmd Then '---CO-CONFIGURATION-
            '-> Kein ACM Konfigurierbar
            Config_AcmReader = True
            Exit Function
        End If

        xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
        ' Parameter '3' falls keine 8Bit Koeffizienten(auch CT-7)
        ' Parameter '1' für ACM-Suffix 26(25),2E(2F),62(61)
        '        (diese Readertypen benötigen jeder 4 Bytes Konfigurations-Adresse)
        '        Die ACM-suffix 25(31), 2F(33), 61(3D, ein Leser pro EE)

        AcmAnz1 = 3
        ' AcmAnz1 is the first progdev argument for the "V8" read, 1 for CT7 types and 3
        ' otherwise; the returned OldEEP is the current content that the new data is compared
        ' against.
        If CT7 Then
            AcmAnz1 = 1
        End If
        OldEEP = progdev(AcmAnz1, "V8", -1)
        If ProgFailed(dIdx) Then
            Config_AcmReader = Insert_OnlineCmdFailed(dIdx, "CT", devNr, 0, "")
            Exit Function
        End If
        ' CT7 layout is one 32-character block: a two-character count, then 10 characters per
        ' reader (2 suffix + 8 serial), padded with zeros. For ACMAnz = 1 that is 2 + 2 + 8 + 20 =
        ' 32; it is written at &H10 only when it differs from OldEEP.
        If CT7 Then 'der lesende Leser soll 80 Bit codieren
            For ACMi = 1 To 3
                If ACMSnrText(ACMi) = "" Then Exit For
                ACMSuffix(ACMi) = ACMType
                If ACMi = 1 Then
                    onlineF.AddToText(cfgmsg, 9, False, False)
                End If
                s2 = lg(2) & " " & CStr(ACMi) & ": " & ACMSuffix(ACMi) & "." & ACMSnrText(ACMi)
                onlineF.AddToText(s2, 1, False, False)
            Next ACMi
            Select Case ACMAnz
                Case 0
                    NewEEP = StringS("0", 32)
                Case 1
                    NewEEP = hex0(1, 2) & ACMSuffix(1) & ACMSnrText(1) & StringS("0", 20)
                Case 2
                    NewEEP = hex0(2, 2) & ACMSuffix(1) & ACMSnrText(1) & ACMSuffix(2) & ACMSnrText(2) & StringS("0", 10)
                Case Else
                    NewEEP = hex0(3, 2) & ACMSuffix(1) & ACMSnrText(1) & ACMSuffix(2) & ACMSnrText(2) & ACMSuffix(3) & ACMSnrText(3)
            End Select
            If OldEEP <> NewEEP Then
                OldEEP = NewEEP
                domcom.Set_EpromAddr(&H10, -1) 'Reader-Data
                domcom.Set_EpromHexBuf(OldEEP) 'Eeprom Puffern und schreiben
                xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
                'Zielgerät mit Büro-Programmierstatus auf Zielgerät Programmieren (E)
                'Daten werden direkt auf das Zielgerät gesendet
                progdev(1, "U8", -1)
                If ProgFailed(dIdx) Then
                    Config_AcmReader = Insert_OnlineCmdFailed(dIdx, "CT", devNr, 0, "")
                    Exit Function
                End If
                UpdSnr = True
            End If
        Else
            ' Each reader is compared with its own 10-character slice of OldEEP, starting at (ACMi
            ' - 1) * 10 + 1, so reader 2 starts at character 11. Only differing readers are
            ' written at &H6, prefixed by the reader number; for a CT command empty slots are
            ' filled with "FF" and "FFFFFFFF" so all three are compared and written.
            For ACMi = 1 To 3
                If ACMSnrText(ACMi) = "" Then
                    If IsCTCmd Then
                        ACMSuffix(ACMi) = StringS(UCase("f"), 2)
                        ACMSnrText(ACMi) = StringS(UCase("f"), 8)
                    Else
                        Exit For
                    End If
                Else
                    ACMSuffix(ACMi) = ACMType
                End If
                If ACMi = 1 Then
                    onlineF.AddToText(cfgmsg, 9, False, False)
                End If
                s2 = lg(2) & " " & CStr(ACMi) & ": " & ACMSuffix(ACMi) & "." & ACMSnrText(ACMi)
                onlineF.AddToText(s2, 1, False, False)
                s3 = Mid(OldEEP, ((ACMi - 1) * 10) + 1, 10)
                NewEEP = ACMSuffix(ACMi) & ACMSnrText(ACMi)
                If s3 <> NewEEP Then
                    s2 = hex0(ACMi, 2) & NewEEP   ' Daten mit Adresse
                    domcom.Set_EpromAddr(&H6, -1) 'Reader-Data
                    domcom.Set_EpromHexBuf(s2) 'Eeprom Puffern und schreiben
                    xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
                    'Zielgerät mit Büro-Programmierstatus auf Zielgerät Programmieren (E)
                    'Daten werden direkt auf das Zielgerät gesendet
                    progdev(1, "U8", -1)
                    If ProgFailed(dIdx) Then
                        Config_AcmReader = Insert_OnlineCmdFailed(dIdx, "CT", devNr, 0, "")
                        Exit Function
                    End If
                    UpdSnr = True
                End If
            Next ACMi
        End If
        ' After any write, progdev "X" accumulates the ACM count and serial update; a failure here
        ' is cleared and OnlineStatus reset to -1 rather than queued as a CT record.
        If UpdSnr Then 'Serial-Number Acm changed
            xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
            ' Anzahl Acm-Geräte und Serien-Nr. aktualisieren am Ende Zielgerät Programmieren (ACM-Info)
            progdev(1, "X", -1) 'Befehl nur akkumulieren
            If ProgFailed(dIdx) Then
                ProgFailed(dIdx) = False
                xDevice(dIdx).OnlineStatus = -1
            End If
        End If
        ' CT7 types finish here without asking for the "S8X" acknowledgement.
        If CT7 Then
            Config_AcmReader = True
            Exit Function
        End If

        xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
        ' Acm-Daten an Puffer DomComServer senden Parameter 'S8X' an SoftProg
        ' fordert Antwort 'html2' beim Update Text : Anzahl ACM-Suffix Anzeigen
        s2 = progdev(1, "S8X", -1)
        If ProgFailed(dIdx) Then
            ProgFailed(dIdx) = False
            xDevice(dIdx).OnlineStatus = -1
            Config_AcmReader = True
            Exit Function ' CT-Befehl Beenden
        Else
            ACMAnz = valHexStrB(Mid(s2, 3, 2))
            e1 = valHexStrB(Mid(s2, 15, 2)) 'Quittung für ACM
            ACMSnrOK(1) = ((e1 And 1) = 1)
            ACMSnrOK(2) = ((e1 And 2) = 2)
            ACMSnrOK(3) = ((e1 And 4) = 4)
            s2 = lg(2) & " - " & using1I(lg(242), ACMAnz) & " - " & lg(22) & ": "
            If ACMSnrOK(1) Then s2 = s2 & lg(194) Else s2 = s2 & "XX"
            s2 = s2 & ", "
            If ACMSnrOK(2) Then s2 = s2 & lg(194) Else s2 = s2 & "XX"
            s2 = s2 & ", "
            If ACMSnrOK(3) Then s2 = s2 & lg(194) Else s2 = s2 & "XX"
            onlineF.AddToText(s2, 1, False, False)
            Config_AcmReader = True
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Dispatches on DeviceTyp2 and returns True when configuration is done or not defined; if
    ''' ReadXRowsXFields fails, DAR is cleared and the function ends with its default False.
    ''' </summary>
    Public Function Config_TTyp2(ByVal dIdx As Integer, _
                             Optional ByVal IsCTCmd As Boolean = False) As Boolean
        Dim ER As Boolean
        Dim MaxRowCount, xAnz As Integer
        Dim DAR(,) As String
        Dim DA() As String
        Dim dBDev, DBFlds, s2, txt As String
        Dim TR1 As String
        Dim TN1, TN2 As String 'Trasponder-Grenzen
        Dim TArrs1, TV2 As String
        Dim S1, s3 As String
        Dim TSp, Tssi, tC1, ssi As Integer
        Dim TSt1 As String
        Dim devNr As Integer
Dim IsLastRecord As Boolean
Dim RecordCount As Integer
Dim xXt As String
        TArrs1 = "" : TN1 = "" : TN2 = ""
Dim TT2 As Boolean
        TR1 = Config_TTyp2Info(dIdx) 'create msg text
        devNr = xDevice(dIdx).DeviceNr
        Select Case xDevice(dIdx).DeviceTyp2.Value
            ' The three types read DX_S1 and DX_C2 from the device's row into DAR(1, 1) and DAR(1,
            ' 2); DX_S1 becomes ssi.
            Case "11", "13", "16" 'Departure Office 1-3
                xAnz = 2
                MaxRowCount = 1
                DAR = New String(MaxRowCount, xAnz) {}
                dBDev = "quadalin.Devices"
                DBFlds = "DX_S1,DX_C2"
                s2 = "where DeviceNr=" & devNr
                s3 = ""
                If Not ReadXRowsXFields(dBDev, DBFlds, s2, s3, xAnz, MaxRowCount, DAR, IGNORE_ROWNOTFOUND, IsLastRecord, RecordCount, ER, 0) Then
                    DAR = Nothing
                ElseIf RecordCount = 0 Then
                    onlineF.AddToText(TR1, 9, False, False) 'Config-Type Message
                    txt = LeserNameX50(xDevice(dIdx))
                    s2 = using1S(lg(109), txt) ' Gerät ¦01x ist nicht Zeitzonen-Konfiguriert.
                    onlineF.AddToText(Chr(9) & s2, 12, False, False)
                    DAR = Nothing
                    Config_TTyp2 = True
                    Exit Function
                Else
                    onlineF.AddToText(TR1, 9, False, False) 'Config-Type Message
                    ssi = valI(DAR(1, 1))
                    ' DX_C2 must split into exactly two ";" parts; each is taken through
                    ' GetLeftNumeric, times 10 and clamped to 10..250, so "12;3" gives 120 and 30.
                    ' Otherwise the values 60 and 10 are used.
                    If xDevice(dIdx).DeviceTyp2.Value = "16" Then
                        DA = Split(DAR(1, 2), ";", -1, CompareMethod.Text)
                        If UBound(DA) = 1 Then 'Values OK
                            Tsp = GetLeftNumeric(DA(0), 6) * 10
                            If Tsp < 10 Then Tsp = 10
                            If Tsp > 250 Then Tsp = 250
                            TN1 = hex0(Tsp, 2) 'min.Transponder-No
                            Tsp = GetLeftNumeric(DA(1), 1) * 10 'Get Remote Time
                            If Tsp < 10 Then Tsp = 10
                            If Tsp > 250 Then Tsp = 250
                            TN2 = hex0(Tsp, 2) 'Remote Time
Else

                            TN1 = hex0(60, 2) 'min.Transponder-No DfltValues
                            TN2 = hex0(10, 2) ' Remote Time
End If
                        TArrs1 = hex0(1, 2) ' TProgStart String
                        tC1 = ssi
                    End If
                    DAR = Nothing
                    ' Each branch fills the shared xEpromLen/xEpromAdr/xEpromBuf that progdev "B"
                    ' writes: "11" one byte at 25 from ssi, "13" one byte at 24 ("0A" when ssi =
                    ' 1, else "5A"), "16" four bytes at 57.
                    If xDevice(dIdx).DeviceTyp2.Value = "11" Then
                        xEpromLen = 1 : xEpromAdr = 25 : xEpromBuf = hex0(ssi, 2) 'ADR 25="19h" Transponder Typ aktivieren
                    ElseIf xDevice(dIdx).DeviceTyp2.Value = "13" Then
                        xEpromLen = 1 : xEpromAdr = 24 'ADR 24="18h" Print or Print and Belegung Halbformat
                        If ssi = 1 Then xEpromBuf = "0A" Else xEpromBuf = "5A"
                    Else
                        ' For "16", ssi is a bit set: 64 selects TV2 "03", 16 gives a base of 4, 4
                        ' adds 1 and 1 adds 2. Example ssi = 85 (64+16+4+1): TV2 "03", tssi = 7,
                        ' TSt1 "07"; the buffer is TArrs1, TN1, TV2, TSt1, one two-character field
                        ' per byte.
                        TT2 = True ' Two-Transp. Typ Programming is activated
                        If (tC1 And 64) = 0 Then TT2 = False ' deactiviert , also type1 wird berechnet 
                        tssi = 4 ' is 4 is default w/o repeat
                        If (tC1 And 16) = 0 Then tssi = 0
                        If (tC1 And 4) = 4 Then tssi = tssi + 1 'erst remove, dann insert
                        If (tC1 And 1) = 1 Then tssi = tssi + 2 'print  MissDrivenn
                        TSt1 = str0(tssi, 2) '2 digits
                        If TT2 Then TV2 = "03" Else TV2 = "00" 'Two Transponder Typ programming
                        xEpromLen = 4 : xEpromAdr = 57
                        xEpromBuf = TArrs1 & TN1 & TV2 & TSt1
                    End If
                    ' Caches the DX_S1 value on the device record after the EEPROM data has been
                    ' built from it.
                    If xDevice(dIdx).TransponderCfg <> ssi Then 'changed
                        xDevice(dIdx).TransponderCfg = ssi
                    End If
                    xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
                    'Zielgerät mit Büro-Programmierstatus auf Zielgerät Programmieren (E)
                    'Daten werden direkt auf das Zielgerät gesendet
                    progdev(1, "B", -1)
                    If ProgFailed(dIdx) Then
                        Config_TTyp2 = Insert_OnlineCmdFailed(dIdx, "CT", devNr, 0, "")
                        Exit Function
                    End If

                    ' The remote time lives at address 73, separate from the four bytes at 57, so
                    ' "16" needs a second "B" write with its own failure check.
                    If xDevice(dIdx).DeviceTyp2.Value = "16" Then 'Update Two Transponder Time-Struct
                        xEpromLen = 1 : xEpromAdr = 73 : xEpromBuf = TN2 'pg_Remote_Time
                        xDevice(dIdx).OnlineStatus = -3 'Büro-Programmierstatus setzen
                        'Zielgerät mit Büro-Programmierstatus auf Zielgerät Programmieren (E)
                        'Daten werden direkt auf das Zielgerät gesendet
                        progdev(1, "B", -1) 'Update EEP
                        If ProgFailed(dIdx) Then
                            Config_TTyp2 = Insert_OnlineCmdFailed(dIdx, "CT", devNr, 0, "")
                            Exit Function
                        End If
                    End If
                    Config_TTyp2 = True 'Config_TTyp2 Updated
End If
            ' ACM types are handled by Config_AcmReader, which prints the TR1 header only when it
            ' has readers to show.
            Case "32", "34", "36", "3C", "3E", "3F", "26", "2E", "62"
                Config_TTyp2 = Config_AcmReader(TR1, dIdx, IsCTCmd)
                Exit Function
            ' "2F" succeeds silently, whereas every other unlisted type prints the header and the
            ' lg(108) notice before returning True.
            Case "2F" ' AC-Modul
                Config_TTyp2 = True
                Exit Function
            Case Else
                Config_TTyp2 = True '-> Keine Konfigurationsdaten
                onlineF.AddToText(TR1, 9, False, False) 'Config-Type Message
                xXt = LeserNameX50(xDevice(dIdx))
                S1 = using1S(lg(108), xXt) ' Konfigurationen für Gerät ¦01x nicht definiert
                onlineF.AddToText(Chr(9) & S1, 12, False, False)
                Exit Function
        End Select
    End Function
End Module
