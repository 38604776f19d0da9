' Runs a modal transfer of transponder (card) data from tagged reader devices into the database,
' with a progress bar, a cancel button and optional modem dial-up. When the form is shown,
' carddevF_Shown may first dial out through Card_ModemDevices and DialAndCard, then calls
' Card_TaggedDevices with the device list held in Tag. Card_TaggedDevices either hands off to
' Get_Handheld_Cards, which for handheld types "08" and "09" first runs Get_PDA_Transponders, or
' polls each network device itself. It then stores the collected buffers through Insert_CardBlock
' calls bracketed by a start call and an end call. The shared CancelRequest flag, set by the
' cancel button or by a blocked close, is checked between device exchanges so each loop can stop
' early, and UnloadMode keeps the form open until the Shown handler has finished.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Friend Partial Class carddevF
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Controls whether FormClosing lets the form close: it is ulLoading from Load until the end of
    ''' Shown (closing blocked), ulOk after the transfer, and ulUnload when Unload is called.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	''' <summary>
	''' Number of devices returned by Get_TaggedDevices or chosen in the device list; it is the
	''' upper bound for every loop over xdevice.
	''' </summary>
	Private TaggedDevices As Integer
	''' <summary>
	''' Backing value of the MousePointer property; FormClosing reads it through the property, and
	''' the value 13 there means a transfer is running.
	''' </summary>
	Private FormMousePtr As Integer
	''' <summary>
	''' Set by Get_TaggedDevices; when True, Card_TaggedDevices hands the whole transfer to
	''' Get_Handheld_Cards.
	''' </summary>
	Private IsHandheld As Boolean
	Private IsModem As Boolean
	''' <summary>
	''' Raised by InitCancel and reset at the start of Shown, Card_TaggedDevices and DialAndCard;
	''' every polling loop checks it after each device exchange.
	''' </summary>
	Private CancelRequest As Boolean
	''' <summary>
	''' Set when DialAndCard reports failure for the selected modem.
	''' </summary>
	Private ModemError As Boolean
	''' <summary>
	''' Guards the Load handler so the form setup runs only once per instance; Disposed clears it
	''' again.
	''' </summary>
	Private FormLoaded As Boolean
	
	''' <summary>
	''' Marks the close as deliberate before closing, so FormClosing no longer matches the ulLoading
	''' case and does not cancel the close.
	''' </summary>
	Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Maps the numeric pointer codes to WinForms cursors: 0 gives the default cursor, 11 the wait
	''' cursor and 13 the app-starting cursor. Any other value raises run-time error 5 and leaves
	''' the cursor unchanged, although the stored value has already been replaced.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
                Case 0 'default
				Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'hourglass
				Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'arrow and hourglass
				Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
                    Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Reads the transponder list of a PDA handheld block by block and merges each record into the
	''' master (Stamm) table, inserting a placeholder entry when a card is unknown. All updates are
	''' committed together at the end, or rolled back on any failure. Returns True only if the
	''' device exchange did not fail, no database error occurred and the user did not cancel. An
	''' empty block ends the read normally, so a device with no cards yields True with nothing
	''' committed.
	''' </summary>
	Private Function Get_PDA_Transponders(ByRef hdev As CONSTS.DeviceType) As Boolean
        Dim Droped, Changed As Boolean
        Dim leser As String
        Dim StammNr, StammFlag As Integer
        Dim StammTxt1 As String = ""
        Dim StammTxt2 As String = ""
        Dim StammTxt3 As String = ""
        Dim Found As Boolean
        Dim hknr, sernr, dln As String
        Dim unr, k1, name1, vorname1 As String
        Dim stxt, sql, msg As String
        Dim Gueltig_von_dbl, Gueltig_bis_dbl As Double
        Dim i, KeyPos, cnt, Oldz, z, loops, pLen, st_n1 As Integer
        Dim Max_Loops, Max_Items, RecCount As Integer
        Dim st_s1 As Byte
        Dim go_on, b1 As Boolean
        Dim SN_UID_Len As Integer = 3
        Dim Error1 As Boolean
        Dim NewBuffer As String = ""
        Dim InsCount, UpdCount As Integer
        Dim BlckLen As String

        ' Ceiling division of Max_Transponder by SN_UID_Len: CBool of a nonzero remainder is True,
        ' CInt(True) is -1, and Abs turns it into 1. For example, 10 transponders give 10 \ 3 = 3,
        ' plus 1 for the remainder, which is 4. The result is the expected number of blocks and
        ' the denominator of the progress calculation.
        Max_Loops = MaxI(hdev.Max_Transponder \ SN_UID_Len + System.Math.Abs(CInt(CBool(hdev.Max_Transponder Mod SN_UID_Len))), 1)
        Max_Items = 1000
        pbCards.Value = 0
        pbCards.Maximum = valI(Max_Items, False)
        BlckLen = "E8" '232 Bytes
        MousePointer = 13
        pause(100)

        ' Operator name cut to 9 characters plus the READ_CARD text, the whole cut to 20
        ' characters; it is passed to Insert_Stamm_Dummy.
        sql = StringMaxChars(StringMaxChars(bediener, 9) & " " & READ_CARD, 20)
        leser = LeserName(hdev.DeviceNr, hdev.LeserNr, hdev.DeviceDesc, hdev.DeviceTyp.Value)


        SetLabelCaption(lblCardsInfo, leser & vbCrLf & LG(1292) & " ..........")
        pause(100)

        Dim RecLen As Integer = 65
        BlckLen = "E8"
        ' loops starts at -1 so that the first request sends block index 0; cnt counts requests
        ' for the progress bar.
        loops = -1
        While True
            If CancelRequest Then
                Exit While
            End If
            loops = loops + 1
            cnt = cnt + 1
            ' Scales the request count onto the 0 to 1000 range of pbCards; with Max_Loops = 4,
            ' the first request gives 1 * 1000 \ 4 = 250. The bar is only written when the value
            ' changes and stays below Maximum, so extra blocks beyond the estimate cannot overflow
            ' it.
            z = cnt * Max_Items \ Max_Loops
            If z <> Oldz Then
                Oldz = z
                If Oldz < pbCards.Maximum Then
                    pbCards.Value = valI(Oldz, False)
                End If
            End If

            ' Requests block number loops with block length "E8" in mode 2; the reply lands in
            ' NewBuffer.
            go_on = Send_DomCom(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, BlckLen, loops, 2, True, NewBuffer)

            If CancelRequest Or Not go_on Then
                Exit While
            End If

            ' Each record is exactly 65 characters long. An empty reply marks the end of the list,
            ' and any length that is not a multiple of 65 aborts the read with go_on False, so
            ' nothing is committed unless earlier records already were counted.
            pLen = Len(NewBuffer)
            If pLen = 0 Then
                Exit While
            ElseIf pLen Mod RecLen <> 0 Then
                MsgBoxDbg("GET_TRANSPONDER: MOD65-ERROR", MsgBoxStyle.Exclamation, "")
                go_on = False
                Exit While
            End If

            ' Record layout relative to i: byte 0 user code, bytes 1 to 4 card key, 5 to 24
            ' surname, 25 to 44 first name, 45 to 49 valid-from, 50 to 54 valid-until, 55 the byte
            ' for ST_I1 and 56 the byte for ST_S1; the remaining bytes of the 65 are not read
            ' here.
            For i = 1 To pLen Step RecLen
                RecCount = RecCount + 1
                unr = hex0(Asc(Mid(NewBuffer, i, 1)), 2) 'Userkennzeichen
                hknr = AddHk(unr)
                k1 = ""
                For KeyPos = 1 To 4
                    k1 = k1 & hex0(Asc(Mid(NewBuffer, i + KeyPos, 1)), 2) 'Kartenschlüssel
                Next
                sernr = AddHk(k1)
                ' Display form "unr.key", used only in the error message when the freshly inserted
                ' entry cannot be read back.
                dln = unr & "." & k1

                name1 = CheckSql(Mid(NewBuffer, i + 5, 20), True)
                vorname1 = CheckSql(Mid(NewBuffer, i + 25, 20), True)

                Gueltig_von_dbl = valD(StringToDez2x(Mid(NewBuffer, i + 45, 5)))
                Gueltig_bis_dbl = valD(StringToDez2x(Mid(NewBuffer, i + 50, 5)))

                ' The byte is rendered as two hex digits and followed by six zeros, so it lands in
                ' the top 8 bits of a 32-bit value. For example, byte &H12 becomes "12000000".
                st_n1 = valHexStrI(hex0(Asc(Mid(NewBuffer, i + 55, 1)), 2) & StringS("0", 6))

                st_s1 = Asc(Mid(NewBuffer, i + 56, 1))

                If DATABASE.USE_FBSQL Then
                    ' For Firebird, a top byte of &H80, which gives Integer.MinValue, is stored
                    ' instead as -2130706432, the value for a top byte of &H81 (Integer.MinValue
                    ' plus 2^24).
                    If st_n1 = Integer.MinValue Then
                        st_n1 = -2130706432
                    End If
                End If

                Droped = False
                Changed = False
                ' Only the listed user codes are written to the database; any other code shows a
                ' message and the record is skipped, but the loop carries on.
                Select Case unr
                    Case "00", "01", "02", "03", "0A", "0C", "2A", "2B" 'meta-, fest-, zeitbuch.-, zeitkarte, pos-off, kont-off, pos-card, kont.-card
                        ' The lookup is by key number (sernr) and hknr. When no entry exists, a
                        ' placeholder is inserted and then looked up again to obtain its StammNr.
                        ' Either failure sets Error1 and leaves the outer While, which leads to
                        ' the Rollback below.
                        If Not Get_StammInfo("", hknr, sernr, StammNr, StammTxt1, StammTxt2, StammTxt3, Found, StammFlag) Then 'datei aktualisieren ?  '(sn-uid-basis)
                            If Not Insert_Stamm_Dummy(st_s1, "00", hknr, sernr, name1, vorname1, "", "", "", "", sql, hdev.DeviceMndt, StammNr, False) Then
                                Error1 = True
                                Exit While
                            End If
                            If Not Get_StammInfo("", hknr, sernr, StammNr, StammTxt1, StammTxt2, StammTxt3, Found, StammFlag) Then
                                MsgBoxDbg(using1S(LG(1293), dln), MsgBoxStyle.Exclamation, "")
                                Error1 = True
                                Exit While
                            End If
                            Droped = True
                        End If

                        stxt = ShortDateTimeDblToDb(Gueltig_von_dbl)
                        ' Each UpdateX_StammFeldX call receives the same Changed flag, so Changed
                        ' ends up True if any of the four fields differed; the first failing
                        ' update aborts the whole read.
                        If Not UpdateX_StammFeldX(StammNr, "Gueltig_von", stxt, Changed, False) Then
                            Error1 = True
                            Exit While
                        End If

                        stxt = ShortDateTimeDblToDb(Gueltig_bis_dbl)
                        If Not UpdateX_StammFeldX(StammNr, "Gueltig_bis", stxt, Changed, False) Then
                            Error1 = True
                            Exit While
                        End If

                        If Not UpdateX_StammFeldX(StammNr, "ST_I1", st_n1, Changed, False) Then
                            Error1 = True
                            Exit While
                        End If

                        If Not UpdateX_StammFeldX(StammNr, "ST_S1", st_s1, Changed, False) Then
                            Error1 = True
                            Exit While
                        End If

                    Case Else
                        MsgBoxDbg(using1S(LG(667), Format2(hknr, sernr)), MsgBoxStyle.Exclamation, "")
                End Select

                ' A record whose entry had to be created counts toward UpdCount; an existing entry
                ' with at least one changed field counts toward InsCount; unchanged entries are
                ' not counted.
                If Droped Then
                    UpdCount = UpdCount + 1
                ElseIf Changed Then
                    InsCount = InsCount + 1
                End If
            Next
        End While

        ' The transaction is only committed when at least one record was counted, and a failed
        ' Commit is turned into an error with a rollback.
        If Error1 Then
            Rollback()
        ElseIf ((UpdCount > 0) Or (InsCount > 0)) Then

            If Commit() Then
                msg = using1I(LG(570), UpdCount)
                ' In debug mode the summary is always shown, including the second count; otherwise
                ' it appears only when UpdCount is nonzero.
                If DO_DEBUGMODE Then
                    msg = msg & vbCrLf & using1I(LG(1168), InsCount)
                    b1 = True
                Else
                    b1 = (UpdCount > 0)
                End If
                If b1 Then
                    MsgBox1(msg, MsgBoxStyle.Information, "")
                End If

            Else
                Error1 = True
                Rollback()
            End If
        End If
        MousePointer = 0

        Get_PDA_Transponders = go_on And Not (Error1 Or CancelRequest)
    End Function

	''' <summary>
	''' Transfers cards from the devices in DeviceList. It resolves the device list, asks for
	''' confirmation, optionally lets the user pick modem-reachable devices, polls every device
	''' until no more data arrives, and then stores each device's buffer. Handheld lists are passed
	''' entirely to Get_Handheld_Cards. The result is True only when no cancel, send error or lookup
	''' error occurred.
	''' </summary>
	Private Function Card_TaggedDevices(ByVal DeviceList As String) As Boolean
        Dim cnt As Integer
        Dim go_on As Boolean
        Dim i, xR, Oldp, p As Integer
        Dim Max_Data, DevData, Max_Devs, loops As Integer
        Dim hdev As CONSTS.DeviceType
        Dim tmpDev As CONSTS.DeviceType
        Dim TmpBuf() As String
        Dim CardOper As String
        Dim NewBuffer As String = ""
        Dim Error1, SendError As Boolean
        Dim LoadMsg As String
        Dim Mifare, CheckNr, Taste_10 As Boolean
        Dim IPAdr, IPPort, DevTyp, DevTyp2, DevSNr, DevDesc As String

        hdev.Initialize()
        tmpDev.Initialize()

        CancelRequest = False
        TaggedDevices = 0

        SetLabelCaption(lblCardsInfo, vbCrLf & LG(1032) & " ..........")
        pause(200)

        ' Fills xdevice, TaggedDevices, IsHandheld and IsModem from the list; Error1 stops the
        ' routine with the default False result.
        Get_TaggedDevices(DeviceList, TaggedDevices, IsHandheld, IsModem, Error1, False)

        If Not Error1 Then

            If TaggedDevices = 0 Then
                MsgBox1(LG(312), MsgBoxStyle.Information, "")

            Else

                If IsHandheld Then

                    Get_Handheld_Cards()

                Else

                    SetLabelCaption(lblCardsInfo, vbCrLf & "..........")

                    If PRO_TRSMODE_INDIZIERT Then
                        LoadMsg = LG(1424) & vbCrLf & vbCrLf
                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                        LoadMsg = LG(1423) & vbCrLf & vbCrLf
                    Else
                        LoadMsg = ""
                    End If

                    LoadMsg = LoadMsg & LG(1067) & vbCrLf '1067=if there are transponder inside the reader field, they will be read now
                    LoadMsg = LoadMsg & LG(1068)

                    ' The dialog defaults to No, so the transfer only starts on an explicit Yes.
                    If MsgBox1(LoadMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                        Exit Function
                    ElseIf IsModem Then
                        ' In modem mode the devices behind the modem are listed again and the user
                        ' picks from them; choosing none counts as a cancel.
                        tmpDev = xdevice(1)
                        Get_ZuodevDevicesOrAreas(False, tmpDev, 0, TaggedDevices, Error1)
                        If Error1 Or (TaggedDevices = 0) Then
                            Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                            Exit Function
                        End If
                        Dim msg As String = LG(317)
                        Dim header As String = using1S(LG(612), tmpDev.DeviceDesc)
                        If ChooseDevices_lv(TaggedDevices, 6110, msg, header, 0, 0, False) = 0 Then
                            CancelRequest = True
                            Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                            Exit Function
                        End If
                    End If

                    ' A single device of type "16" first gets a logout. Send_Logout reports its
                    ' outcome in DeviceTypDesc, and anything other than "ok" ends the routine as a
                    ' send error.
                    If (TaggedDevices = 1) And (xdevice(1).DeviceTyp.Value = "16") Then
                        'ist-sps
                        Send_Logout(1, TaggedDevices, lblCardsInfo, pbCards)
                        If xdevice(1).DeviceTypDesc <> "ok" Then
                            SendError = True
                            Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                            Exit Function
                        End If
                    End If

                    Build_xxDev(TaggedDevices)
                    SetLabelCaption(lblCardsInfo, LG(669) & " .........." & vbCrLf & LG(611))

                    ' An open card-reader form is closed first, followed by a short pause.
                    If cardreadF_loaded Then
                        cardreadF.Unload()
                        pause(100)
                    End If

                    'now does searching for tag on all devices
                    'if the device has found a tag the serialnumber will be transferret back to the pc
                    'in CD-WORKING we save the transpondernumbers
                    'in the TAG-Array each line will be compared with each device

                    Max_Data = 0
                    ' Estimates the number of polling rounds per device from its transponder
                    ' capacity, dividing by a type-dependent record count: 5 for the listed types,
                    ' 80 for "16", 10 for Mifare readers and 12 otherwise. For example, 500
                    ' transponders give 100 rounds for type "15" and 41 for an unlisted non-Mifare
                    ' type. The largest estimate, at least 1, is used for all devices.
                    For xR = 1 To TaggedDevices 'search max.data
                        Select Case xdevice(xR).DeviceTyp2.Value
                            Case "15" : DevData = xdevice(xR).Max_Transponder \ 5
                            Case "16" : DevData = xdevice(xR).Max_Transponder \ 80
                            Case "21", "22" : DevData = xdevice(xR).Max_Transponder \ 5
                            Case "32", "34", "36", "3E", "3F" : DevData = xdevice(xR).Max_Transponder \ 5
                            Case "40", "41", "47", "49", "4B", "4D", "4F" : DevData = xdevice(xR).Max_Transponder \ 5
                            Case Else
                                If IsMifareDevice(xdevice(xR).DeviceTyp2.Value, True) Then
                                    DevData = xdevice(xR).Max_Transponder \ 10
                                Else
                                    DevData = xdevice(xR).Max_Transponder \ 12
                                End If
                        End Select
                        Max_Data = MaxI(Max_Data, DevData)
                    Next
                    Max_Data = MaxI(1, Max_Data)

                    pbCards.Value = 0
                    pbCards.Maximum = 100
                    Oldp = 0
                    cnt = 0
                    ' The progress denominator is the count of ok devices times the rounds per
                    ' device, so each device request advances the bar by one share.
                    Max_Devs = Get_Ok_Devices(TaggedDevices) * Max_Data
                    MousePointer = 13
                    pause(100)
                    CardOper = "T"

                    ' One text buffer per device, indexed from 1 like xdevice, that collects all
                    ' data read from that device across rounds.
                    ReDim TmpBuf(TaggedDevices)

                    loops = -1
                    ' Each round has two passes. First every ok device receives the "T" command in
                    ' mode 1 and then Do_WaitData waits; then every ok device is asked for its
                    ' data in mode 2. The loop repeats until no device signals that more data
                    ' follows.
                    Do 'L10
                        loops = loops + 1

                        xR = 0
                        For i = 1 To TaggedDevices
                            If xdevice(i).DeviceTypDesc = "ok" Then
                                cnt = cnt + 1
                                p = cnt * 100 \ Max_Devs
                                If p <> Oldp Then
                                    Oldp = p
                                    If Oldp <= pbCards.Maximum Then
                                        pbCards.Value = Oldp
                                    End If
                                End If

                                go_on = Send_DomCom(xdevice(i).IP_Adresse, xdevice(i).IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, CardOper, loops, 1, False, NewBuffer)

                                If go_on Then
                                    ' xR remembers the last device that accepted the command, and
                                    ' it is passed to Do_WaitData. Step1Done marks the device as
                                    ' reached, and IPDeviceIncluded becomes True once any reached
                                    ' device has an IP address.
                                    xR = i
                                    xdevice(i).Step1Done = True
                                    If Not IPDeviceIncluded Then IPDeviceIncluded = Not (xdevice(i).IP_Adresse = "")
                                End If

                                If CancelRequest Then
                                    Erase TmpBuf
                                    Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                                    Exit Function
                                ElseIf Not go_on Then
                                    SendError = True
                                    xdevice(i).DeviceTypDesc = "error"
                                End If
                            End If
                        Next

                        Do_WaitData(CardOper, xR)

                        Taste_10 = False
                        For i = 1 To TaggedDevices
                            If xdevice(i).DeviceTypDesc = "ok" Then

                                IPAdr = xdevice(i).IP_Adresse
                                IPPort = xdevice(i).IP_Port
                                DevTyp = xdevice(i).DeviceTyp.Value
                                DevTyp2 = xdevice(i).DeviceTyp2.Value
                                Mifare = IsMifareDevice(DevTyp2, True)
                                CheckNr = (DevTyp2 = "47")
                                DevSNr = xdevice(i).DeviceSNr.Value
                                DevDesc = xdevice(i).DeviceDesc

                                go_on = Send_DomCom(IPAdr, IPPort, DevTyp, DevSNr, DevDesc, CardOper, loops, 2, False, NewBuffer)
                                If CancelRequest Then
                                    Erase TmpBuf
                                    Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                                    Exit Function
                                ElseIf go_on Then
                                    ' An empty reply means the device has nothing more. The
                                    ' progress bar skips the rounds it will no longer use (for
                                    ' example, at round 3 of 10 the count grows by 7), and the
                                    ' device is marked "cancel" so later rounds leave it out.
                                    If (NewBuffer = "") Then
                                        If (loops < Max_Data) Then
                                            'akt.Number
                                            cnt = cnt + (Max_Data - loops)
                                            p = cnt * 100 \ Max_Devs
                                            If p <> Oldp Then
                                                Oldp = p
                                                If Oldp <= pbCards.Maximum Then
                                                    pbCards.Value = Oldp
                                                End If
                                            End If
                                        End If

                                        xdevice(i).DeviceTypDesc = "cancel"
                                    Else
                                        ' Mifare replies are hex text: the first two digits are a
                                        ' status, where 10 means more data follows, and the rest
                                        ' is decoded to characters before it is appended. For
                                        ' other readers any non-empty reply counts as "more data",
                                        ' so they are polled until they return an empty buffer.
                                        If Mifare Then
                                            If valHexStrI(Mid(NewBuffer, 1, 2)) = 10 Then Taste_10 = True
                                            TmpBuf(i) = TmpBuf(i) & Hex2StringToString(Mid(NewBuffer, 3))
                                        Else
                                            TmpBuf(i) = TmpBuf(i) & NewBuffer '18.08.09
                                            Taste_10 = True
                                            If CheckNr Then pause(20)
                                        End If
                                    End If
                                Else
                                    SendError = True
                                    xdevice(i).DeviceTypDesc = "error"
                                End If
                            End If

                            pause(20)
                        Next
                        If Not Taste_10 Then Exit Do
                    Loop

                    ' Devices that simply ran out of data are restored to "ok" so their buffers
                    ' are stored; only "error" devices stay excluded.
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "cancel" Then
                            xdevice(i).DeviceTypDesc = "ok"
                        End If
                    Next

                    xR = Get_Ok_Devices(TaggedDevices)
                    If xR = 0 Then
                        'kein device nimmt die Daten an
                        Erase TmpBuf
                        Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                        Exit Function
                    End If

                    SetLabelCaption(lblCardsInfo, LG(672) & " .........." & vbCrLf & LG(611))

                    ' From here CardOper carries the operator label instead of the "T" command; it
                    ' is passed to every Insert_CardBlock call.
                    CardOper = StringMaxChars(StringMaxChars(bediener, 9) & " " & READ_CARD, 20)

                    MousePointer = 11
                    ' The cancel button is disabled while the buffers are written to the database.
                    cmdEsc.Enabled = False
                    pause(200)

                    pbCards.Value = 0
                    pbCards.Maximum = 100
                    Oldp = 0
                    cnt = 0
                    Max_Devs = MaxI(Get_Ok_Devices(TaggedDevices), 1)
                    pause(200)

                    ' The call with hdev and the fifth argument True opens the storage run, and
                    ' the matching call after the loop, with the sixth argument True, closes it. A
                    ' device insert that fails returns before the closing call.
                    Insert_CardBlock(hdev, False, "", CardOper, True, False, Nothing)

                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            go_on = Insert_CardBlock(xdevice(i), False, TmpBuf(i), CardOper, False, False, lblPercent)
                            lblPercent.Visible = False
                            If Not go_on Then
                                '0 devices get data
                                Erase TmpBuf
                                Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                                Exit Function
                            End If
                            cnt = cnt + 1
                            ' Progress here is per stored device, for example the second of four
                            ' devices gives 50.
                            Oldp = cnt * 100 \ Max_Devs
                            If Oldp <= pbCards.Maximum Then
                                pbCards.Value = Oldp
                                Application.DoEvents()
                            End If
                        End If
                    Next

                    Insert_CardBlock(hdev, False, "", CardOper, False, True, Nothing)

                    MousePointer = 13
                    cmdEsc.Enabled = True
                    xSetFocus(cmdEsc, False)
                    Application.DoEvents()
                    Erase TmpBuf
                    Card_TaggedDevices = Not (CancelRequest Or SendError Or Error1)
                End If
            End If
        End If
    End Function
	
	''' <summary>
	''' Dials the modem with the given number, runs Card_TaggedDevices over it, and then hangs up.
	''' The "&amp;" command dials and "%" disconnects; Timer1 animates pbCards over 60 one-second
	''' ticks while each command is pending. The result is the outcome of Card_TaggedDevices, and it
	''' stays False when dialling fails, when a cancel comes before the transfer, or when
	''' Prepare_Modem fails.
	''' </summary>
	Private Function DialAndCard(ByVal ModemNr As Integer) As Boolean

        Dim devmodem As CONSTS.ModemType
        Dim wflg As String
        devmodem.Initialize()

        wflg = ""
        CancelRequest = False


        If Prepare_Modem(devmodem, ModemNr, True) Then 'sets Modem to ON
            With devmodem
                SetLabelCaption(lblCardsInfo, vbCrLf & using1S(LG(832), .DeviceDesc) & "..." & vbCrLf & .DialNumber)

                pbCards.Value = 0
                pbCards.Maximum = 60
                Timer1.Interval = 1000
                Timer1.Enabled = True
                Application.DoEvents()
                If Not Send_DomCom(.xIP, .xPort, .DeviceTyp, .DeviceSNumber, .DeviceDesc, "&", 0, 0, False, wflg) Then
                    Timer1.Enabled = False
                Else
                    If CancelRequest Then
                        Timer1.Enabled = False
                    Else
                        SetLabelCaption(lblCardsInfo, wflg)
                        ' Settling wait after the connection: 2 seconds for device type "0B" and 4
                        ' seconds for the others; WaitCancel can end it early on a cancel.
                        If .DeviceTyp = "0B" Then
                            DOMCOM1.dalvobex.WaitCancel(2000)
                        Else
                            DOMCOM1.dalvobex.WaitCancel(4000)
                        End If
                        Timer1.Enabled = False
                        If Not CancelRequest Then
                            ' ModemProgIsActive is True only for the duration of the card transfer
                            ' over the modem line. The modem number is passed where
                            ' Card_TaggedDevices expects a device list string, which Option Strict
                            ' Off converts.
                            ModemProgIsActive = True
                            Dim tmpMdError As Boolean = Card_TaggedDevices(ModemNr)
                            ModemProgIsActive = False
                            DialAndCard = tmpMdError
                        End If
                    End If

                    ' The hang-up runs whenever dialling succeeded, even after a cancel. The
                    ' cancel flag of dalvobex is reset before the final wait so that the earlier
                    ' cancel does not cut it short.
                    SetLabelCaption(lblCardsInfo, vbCrLf & using1S(LG(834), .DeviceDesc) & "...")
                    pbCards.Value = 0
                    pbCards.Maximum = 60
                    Timer1.Interval = 1000
                    Timer1.Enabled = True
                    Application.DoEvents()

                    ' The form is disabled and the cancel button hidden during the hang-up, so it
                    ' cannot be interrupted.
                    Me.Enabled = False
                    cmdEsc.Visible = False
                    Application.DoEvents()
                    If Send_DomCom(.xIP, .xPort, .DeviceTyp, .DeviceSNumber, .DeviceDesc, "%", 0, 0, False, wflg) Then
                        SetLabelCaption(lblCardsInfo, vbCrLf & RemoveDblCrLf(wflg))
                        DOMCOM1.dalvobex.Cancel_Request = False
                        DOMCOM1.dalvobex.WaitCancel(1000)
                    End If

                    Timer1.Enabled = False
                    cmdEsc.Visible = True
                    Me.Enabled = True
                End If
            End With
        End If
        SetLabelCaption(lblCardsInfo, vbCrLf & "..........")
        ' If Prepare_Modem marked the communication for redoing, Redo_Comm restores it after the
        ' call.
        If devmodem.RedoComm Then Redo_Comm(devmodem)
        pbCards.Value = 0
    End Function

	''' <summary>
	''' Processes the modem chosen in selectF's list view: only its first entry is dialled. An empty
	''' list counts as success, so the tagged devices are still processed; the list is cleared
	''' afterwards.
	''' </summary>
	Private Function Card_ModemDevices() As Boolean
		Dim i, ModemNr As Integer
		Dim go_on As Boolean = True

        If selectF.lvX.ListItems.Count = 0 Then
            Card_ModemDevices = True
        Else

            With selectF.lvX
                For i = 1 To 1 ' vorerst nur ein modem
                    ModemNr = valI(.ListItems.Item(i - 1).Text, False)
                    If Not DialAndCard(ModemNr) Then
                        ModemError = True
                        go_on = False
                    End If
                Next
                .Clear(False)
            End With
            Card_ModemDevices = go_on
        End If
    End Function

    ''' <summary>
    ''' Transfers cards through a handheld device, which must be xdevice(1). It reads the device
    ''' list held by the handheld, lets the user pick devices, reads each chosen device's card data
    ''' block by block and stores it through Insert_CardBlock between an opening call and a closing
    ''' call. Each early exit before any data is read sets HISTORY1.xLfdNr to -1.
    ''' </summary>
    Private Sub Get_Handheld_Cards()
        Dim leser As String
        Dim sql As String
        Dim i, xR, ListCount, cnt, DevCount, BufLen, RecLen As Integer
        Dim loadmessage As String
        Dim RunningOk, CardsSaved As Boolean
        Dim HandheldFlag, ModemFlag, Error1 As Boolean
        Dim NewBuffer As String = ""
        Dim CardData As String
        Dim tmp_handhdev As CONSTS.DeviceType
        Dim head1, header, msgtext As String
        Dim Max_Data, Max_Devs, Max_Items, p, Oldp As Integer
        Dim Lines As Boolean
        Dim hdev As CONSTS.DeviceType
        Dim CardOper As String

        hdev.Initialize()
        tmp_handhdev.Initialize()

        tmp_handhdev = xdevice(1) 'first device is a handhelddevice
        ' Registers the handheld's type and serial number with dalvobex, converted from their hex
        ' text, before any command is sent.
        DOMCOM1.dalvobex.Set_HandheldDevice(valHexStrB(tmp_handhdev.DeviceTyp.Value), valHexStrI(tmp_handhdev.DeviceSNr.Value))

        leser = using1S("<#>", tmp_handhdev.DeviceDesc) & vbCrLf

        SetLabelCaption(lblCardsInfo, leser & LG(1066) & "..........")

        ' The handheld returns its own device list as text, which is then resolved by
        ' Get_TaggedDevices like a normal device list. CheckMandant is set to True before that
        ' call.
        loadmessage = Read_HandheldDevices(tmp_handhdev, Error1)

        If Error1 Then
            HISTORY1.xLfdNr = -1
            Exit Sub
        Else
            TaggedDevices = 0
            CheckMandant = True
            Get_TaggedDevices(loadmessage, TaggedDevices, HandheldFlag, ModemFlag, Error1, False)

            SetLabelCaption(lblCardsInfo, vbCrLf & "..........")
            If Error1 Then
                HISTORY1.xLfdNr = -1
                Exit Sub
            End If
        End If

        head1 = LG(317)
        header = Format2(LG(67), tmp_handhdev.DeviceDesc)
        ' The user picks the devices to read, and the returned count is used below for the
        ' progress estimate.
        ListCount = ChooseDevices_lv(TaggedDevices, 6410, head1, header, 0, 0, False)

        If ListCount = 0 Then
            HISTORY1.xLfdNr = -1
            Exit Sub
        End If

        If PRO_TRSMODE_INDIZIERT Then
            msgtext = LG(1424) & vbCrLf & vbCrLf
        ElseIf PRO_TRSMODE_INTELLIGENT Then
            msgtext = LG(1423) & vbCrLf & vbCrLf
        Else
            msgtext = ""
        End If

        msgtext = msgtext & LG(1067) & vbCrLf '1067=if there are transponder inside the reader field, they will be read now
        msgtext = msgtext & LG(1068)

        If MsgBox1(msgtext, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
            'write cancel into history
            HISTORY1.xLfdNr = -1
            Exit Sub
        End If

        If cardreadF_loaded Then
            cardreadF.Unload()
            pause(100)
        End If

        ' Handheld types "08" and "09" first have their transponder list merged by
        ' Get_PDA_Transponders. Their card data then uses line records (Lines) with 5 records per
        ' round; all other handhelds use 12.
        If (tmp_handhdev.DeviceTyp.Value = "08") Or (tmp_handhdev.DeviceTyp.Value = "09") Then
            If Not Get_PDA_Transponders(tmp_handhdev) Then
                Exit Sub
            End If
            Lines = True
            i = 5
        Else
            i = 12
        End If

        ' Ceiling division, as in Get_PDA_Transponders: 100 transponders with 12 per round give 8
        ' + 1 = 9 rounds. When the capacity is 0, MAX_PERSON divided by the same count is used
        ' instead.
        Max_Data = tmp_handhdev.Max_Transponder \ i + System.Math.Abs(CInt(CBool(tmp_handhdev.Max_Transponder Mod i)))

        If Max_Data = 0 Then
            Max_Data = MAX_PERSON \ i
        End If
        'wievielmal max daten
        Max_Devs = ListCount * MaxI(Max_Data, 1)
        Max_Items = 1000

        pbCards.Value = 0
        pbCards.Maximum = valI(Max_Items, False)

        CardOper = "T"
        MousePointer = 13
        pause(100)

        sql = StringMaxChars(StringMaxChars(bediener, 9) & " " & READ_CARD, 20)

        ' Storage is only attempted if the opening Insert_CardBlock call succeeds; the closing
        ' call is made after the device loop.
        If Insert_CardBlock(hdev, Lines, "", sql, True, False, Nothing) Then

            For xR = 1 To TaggedDevices
                'if the device has sucessfuly readed the tags
                'in CD-WORKING was saved the transpondernumbers
                'now reading and reading back until alls serialnumbers are read
                'but only for devices which has readed a tag before
                If xdevice(xR).DeviceTypDesc = "ok" Then
                    leser = LeserName(xdevice(xR).DeviceNr, xdevice(xR).LeserNr, xdevice(xR).DeviceDesc, xdevice(xR).DeviceTyp.Value) & vbCrLf
                    SetLabelCaption(lblCardsInfo, leser & LG(669) & " ..........")
                    pause(100)

                    CardData = ""
                    Dim MdR As Integer = -1
                    ' MdR is the block index sent to the device; it restarts at 0 for each device.
                    ' All commands travel through the handheld's IP address and port, but carry
                    ' the target device's type and serial number.
                    Do 'L10

                        MdR = MdR + 1
                        cnt = cnt + 1
                        p = cnt * Max_Items \ Max_Devs
                        If p <> Oldp Then
                            Oldp = p
                            If Oldp < pbCards.Maximum Then
                                pbCards.Value = valI(Oldp, False)
                            End If
                        End If

                        RunningOk = Send_DomCom(tmp_handhdev.IP_Adresse, tmp_handhdev.IP_Port, xdevice(xR).DeviceTyp.Value, xdevice(xR).DeviceSNr.Value, xdevice(xR).DeviceDesc, CardOper, MdR, 0, True, NewBuffer)

                        ' On a cancel, if some device's cards were already stored, the For loop is
                        ' left so that the closing Insert_CardBlock call still runs; otherwise the
                        ' routine returns at once.
                        If CancelRequest Then
                            If CardsSaved Then
                                Exit For
                            End If
                            Exit Sub
                        ElseIf Not RunningOk Then
                            Exit Sub
                        ElseIf (MdR = 0) AndAlso ((NewBuffer = "<NODATA>") Or (NewBuffer = "")) Then
                            'AUF CardReader warten
                            loadmessage = leser & LG(670)
                            lblCardsInfo.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC0)
                            SetLabelCaption(lblCardsInfo, loadmessage)
                            pause(2000)
                            lblCardsInfo.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
                            SetLabelCaption(lblCardsInfo, "..........")

                            If CancelRequest Then Exit Sub

                            DevCount = DevCount + 1
                            cnt = DevCount * Max_Data
                            pause(100)
                            Exit Do
                        End If

                        BufLen = Len(NewBuffer)
                        ' Record length depends on the format: 21 characters for line records and
                        ' the listed device types, 6 for all others. A reply that is not a whole
                        ' number of records aborts the transfer without the closing call.
                        If Lines Then
                            RecLen = 21
                        Else
                            Select Case xdevice(xR).DeviceTyp2.Value
                                Case "15", "16" : RecLen = 21
                                Case "21", "22" : RecLen = 21
                                Case "32", "34", "36", "3E", "3F" : RecLen = 21
                                Case "40", "41", "47", "49", "4B", "4D", "4F" : RecLen = 21
                                Case Else
                                    RecLen = 6
                            End Select
                        End If

                        If BufLen Mod RecLen <> 0 Then
                            MsgBoxDbg(using1I("GET_CARDS: MOD#-ERROR", RecLen), MsgBoxStyle.Critical, "")
                            Exit Sub
                        ElseIf NewBuffer = "" Then
                            DevCount = DevCount + 1
                            cnt = DevCount * Max_Data
                            Exit Do
                        Else
                            CardData = CardData & NewBuffer

                        End If
                    Loop

                    ' Each device's data is stored as one block, with the cancel button disabled
                    ' meanwhile; CardsSaved records that at least one device was stored.
                    If CardData <> "" Then
                        MousePointer = 11
                        cmdEsc.Enabled = False

                        SetLabelCaption(lblCardsInfo, leser & LG(671) & " ..........")
                        pause(200)

                        RunningOk = Insert_CardBlock(xdevice(xR), Lines, CardData, sql, False, False, lblPercent)
                        lblPercent.Visible = False
                        If Not RunningOk Then
                            Exit Sub
                        End If

                        CardsSaved = True
                        MousePointer = 13
                        cmdEsc.Enabled = True
                        xSetFocus(cmdEsc, False)
                        DoEvents(False)
                    End If 'len(CardData)
                End If 'devicetypdesc="ok"
            Next

            Insert_CardBlock(hdev, Lines, "", sql, False, True, Nothing)
        End If
    End Sub
	
	''' <summary>
	''' Sets both the form's flag and the communication layer's cancel flags, so that running
	''' Send_DomCom calls and WaitCancel waits can stop, and shows the wait cursor until the loops
	''' notice the flag.
	''' </summary>
	Private Sub InitCancel()
		DOMCOM1.DC_CancelRequest = True
		CancelRequest = True
        MousePointer = 11
		
		If Not DOMCOM1.dalvobex.Cancel_Request Then
			DOMCOM1.dalvobex.Cancel_Request = True
		End If
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        InitCancel()
        Application.DoEvents()
        ' DialogResult None keeps the modal form open; it closes when the Shown handler finishes
        ' and sets OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.None
    End Sub

    Private Sub carddevF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help topic 6410 only when no modifier key is held.
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case Keys.F1 : els5F.ShowHelpContextID(6410)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs the whole transfer synchronously while the form is displayed. When AUSSENSTELLEN is
    ''' set, the modem devices are processed first, and the tagged devices are skipped if that
    ''' fails. Tag holds the device list; when it is empty, only the modem step runs. Setting
    ''' UnloadMode to ulOk before DialogResult allows the close that follows.
    ''' </summary>
    Private Sub carddevF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ModemError = False
        CancelRequest = False
        SetLabelCaption(lblCardsInfo, vbCrLf & "..........")

        ' Paints the form before the long, blocking transfer starts.
        Refresh()

        MousePointer = 11
        If (Not AUSSENSTELLEN) OrElse Card_ModemDevices() Then
            If CStr(Me.Tag) <> "" Then
                Card_TaggedDevices(CStr(Me.Tag))
            End If
        End If
        MousePointer = 0
        pause(200)

        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

	Private Sub carddevF_Load(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		If Not FormLoaded Then
			FormLoaded = True
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            CenterToParent()
            Me.Text = ELS5_INFO & LG(1075)
            ' The form is moved 40 pixels up after centring, and lblPercent is placed over the
            ' cancel button, hidden until Insert_CardBlock uses it.
            Me.Top = Me.Top - 40
            lblCardsInfo.Text = ""
            cmdEsc.Text = LG(10) 'abbruch
            lblPercent.Left = cmdEsc.Left + 2
            lblPercent.Top = cmdEsc.Top + 2
            lblPercent.Text = ""
            lblPercent.Visible = False

		End If
	End Sub
	
    ''' <summary>
    ''' Any close attempt while UnloadMode is still ulLoading is refused. If a transfer is running
    ''' (cursor code 13), the attempt is turned into a cancel request instead.
    ''' </summary>
    Private Sub carddevF_FormClosing(ByVal sender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Select Case UnloadMode
            Case CONSTS.UnloadModeEnum.ulLoading
                If MousePointer = 13 Then
                    InitCancel()
                End If
                eventArgs.Cancel = True
        End Select
    End Sub

    Private Sub carddevF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

	''' <summary>
	''' Advances the dial and hang-up progress by one step per tick and stops the timer once pbCards
	''' reaches its maximum of 60.
	''' </summary>
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        If Timer1.Enabled Then
            If pbCards.Value < pbCards.Maximum Then
                pbCards.Value = pbCards.Value + 1
            Else
                Timer1.Enabled = False
            End If
        End If
    End Sub

End Class
