Imports els5alarm.ALARM1
Imports els5alarm.ALARM2
Imports els5alarm.USINGX

''' <summary>
''' Dialog that shows, for the device selected in eventzuoF.lvDevices, the events its type can
''' report, and saves the checked set as a hex string of event IDs.
''' </summary>
Friend Class eventxdevF
	Inherits System.Windows.Forms.Form

	Private DeviceTyp1 As String
	Private DeviceTyp2 As String
	Private DeviceTypDesc As String
	Private DXC4 As String
	Private DeviceNr As Integer
	Private FrmMousePtr As Integer
	''' <summary>
	''' Keeps VB6 cursor codes: 0 means idle and any non-zero value means busy, which blocks Ok and
	''' closing. Values other than 0, 11 and 13 raise error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
            MousePointer = FrmMousePtr
		End Get
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
			Select Case FrmMousePtr
				Case 0 'vbDefault
					Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'vbHourglass
					Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 'vbUpArrow
					Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property

	''' <summary>
	''' Fills lvEvents for the selected device. It returns False without filling the list when the
	''' V24 subtype cannot be read.
	''' </summary>
	Private Function Load_Device_Events() As Boolean

		Dim ix, i As Integer
		' Indexed by one byte of DXC4, so 0 to 255 covers every value a pair of hex digits can
		' give.
		Dim xC4(255) As Boolean
		Dim xb As Byte
		Dim hexB As String
		Dim logNr As Integer
		Dim lstX As System.Windows.Forms.ListViewItem
		' Set from the device type below. The event switch combines them to decide which events
		' are listed.
		Dim fz2, fd9, fe0, fe1, fe2, fe3, fe4, fe5, fe6, fe7, fe8, fe9, fea, feb, fec, fed, fee, fef, fez As Boolean
		Dim flag As Boolean

        ' The item Name holds the two-character type code at positions 4-5 and the device number
        ' from position 7 on. CInt throws if that tail is not numeric.
        DeviceTyp1 = Mid(eventzuoF.lvDevices.SelectedItem.Name, 4, 2)
		DeviceTypDesc = eventzuoF.lvDevices.SelectedItem.SubItems(1).Text
		DeviceNr = CInt(Mid(eventzuoF.lvDevices.SelectedItem.Name, 7))
		' Tag holds the saved set, two hex digits per event ID. For example, "0130FD" checks
		' events 1, 48 and 253.
		DXC4 = eventzuoF.lvDevices.SelectedItem.Tag.ToString 'Set output protocol bitmap

		' A type not listed leaves every flag False. Such a device still lists the unconditional
		' events (48, 227-231, 253, 254) and those shown on a negated flag (16, 17, 49, 64).
		Select Case DeviceTyp1 'Strings

			Case "11" '11 - BusInterface 1096/97 16/04/02
				fed = True
				fz2 = True
			Case "12" '12 - Analog/Digital Input
				fe7 = True
				fz2 = True
			Case "13" '13 - PCC-Device
				fe6 = True
				fz2 = True
			Case "14" '14 - 1092-IPS
				fef = True
			Case "15" '15 - Power Box
				fe9 = True
			Case "16" '16 - Repeater Box
				fe5 = True
			Case "18" '18 - LineInterface
				fee = True
			Case "22" 'Thermoc Nachtstrom
				fe3 = True
				fe8 = True
			Case "32" '32 - ???
				fd9 = True
				fe9 = True
			Case "34" '34 - ???
				fd9 = True
				fe2 = True
				fe9 = True
			Case "36" '36 - Auxilary Command
				fd9 = True
				fe1 = True
				fe9 = True
			Case "3C" '3C - Panic
				fd9 = True
				fe1 = True
				fe4 = True
				fe9 = True
			Case "3E" '3E - Makropuls Etagenruf
				fd9 = True
				fe1 = True
				fea = True
				fe9 = True
			Case "3F" '3F - Delay
				fd9 = True
				fe1 = True
				feb = True
				fe9 = True

			Case "42" '42 - V24Device
                ' 16/04/02
                DeviceTyp2 = ""

                ' For a V24 device, the event set comes from its configured subtype, not from type
                ' 42 itself.
                If (Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DeviceTyp2) = False) Then Exit Function
				Select Case DeviceTyp2
					Case "22" 'Thermoc Nachtstrom
						fe3 = True
						fe8 = True
					Case "36" '36 - Auxilary Command
						fd9 = True
						fe1 = True
						fe9 = True
					Case "47" '47 - Easy Input
						fe8 = True
                        fe0 = True
					Case Else
						fe8 = True
				End Select

			Case "47" '47 - Easy Input, Easy Key
				fe8 = True
                fe0 = True
            Case "4B" '4B - DMX512
                fe8 = True
            Case "4F" '4F - Circuit Relay Unit
                fe8 = True
                fec = True

            Case "50", "53", "58", "5C" '50 - Thermoc Jalousie Universal, 51 - Thermoc Lukaflex, 80 - Thermoc Lukaflex24V, 81 - Thermoc Lukaflex Tandem
                fe8 = True
				fez = True

            Case "62", "6E" '62 - OverrideAutomatic, 6E - Override
                fe8 = True
                fd9 = True
                fez = True
            Case "71" '71 - Security Relay
                fe8 = True
                fe3 = True
                fez = True

        End Select

        ' Two characters per step. An empty DXC4 leaves every event unchecked.
        For i = 1 To Len(DXC4) Step 2
            hexB = Mid(DXC4, i, 2)
            xb = valHexStrB(hexB)
            xC4(xb) = True
        Next

        lvEvents.Items.Clear()

        ' Events 256-281 never set flag, so xC4 is only indexed below 256 at the Checked
        ' assignment.
        For i = 0 To MAX_EREIGNISNR
            If (xEventDesc(i) <> "") Then
                flag = False
                Select Case i
                    Case 0 '0 device reset
                        flag = fed

                    Case 1 '1 open input change
                        flag = (fef Or fe9 Or fe5 Or fe8)

                    Case 2 '2 closed input change
                        flag = (fef Or fe9 Or fe5 Or fe8)

                    Case 3 '3 immediate input change response
                        flag = (fef Or fe9 Or fe8)
                    Case 4 '4 EIA error
                    Case 5 '5 SET
                        flag = fe5
                    Case 6 '6 RESET
                        flag = fe5
                    Case 7 '7 Buffer full
                        flag = fez
                    Case 8 '8 Cycle Error
                        flag = fez
                    Case 9 '9 Cycle Error
                    Case 10, 11, 12 '10 Power failure channel A'11 Power failure channel B, 12 power failure channel C
                        flag = (fe9 Or fe5 Or fe8)
                    Case 13 '13  Remote device reset
                        flag = fe5
                    Case 14  '14 Activate preset
                        ' Every type that sets fe9 also sets fd9, except 15. So this event is
                        ' listed only for the Power Box.
                        flag = (fe9 And Not fd9)
                    Case 15  '15 Preset activated
                        flag = (fe9 Or fez)
                    Case 16, 17 '16 Overflow channel A, 17 Overflow channel B
                        flag = Not fee
                    Case 18 '18 Timed Relay: ON
                        flag = fe8
                    Case 19 '19 Timed Relay: OFF
                        flag = fe8
                    Case 20 '20 Fb: relay ON
                        flag = (fe8 And Not fe3)
                    Case 21 '21 Fb: relay OFF
                        flag = (fe8 And Not fe3)
                    Case 22 '22 pulse finished
                        flag = fe8
                    Case 23 '23 bulb switched on
                        flag = (fe1 Or fe8)
                    Case 24 '24 Bulb swithced off
                        flag = (fe1 Or fe8)
                    Case 25 '25 Relay off input change
                        flag = fe8
                    Case 26 '26 Shading up/down
                        flag = (fe1 Or fe8)
                    Case 27 '27 roller shutter up/down
                        flag = (fea Or feb)
                    Case 28, 29 '28 shutter up, 29 shutter down
                        ' Excludes types that set fe3 or fe0 (22, 71, 47 and V24 devices with
                        ' those subtypes).
                        flag = (fe8 And Not (fe3 Or fe0))
                    Case 30 '30light or reset ON via software
                        flag = fe3
                    Case 32, 33 '32 lock closed, 33 lock open
                        flag = False
                    Case 34 '34 Control timeout
                        flag = (fz2 Or fe9 Or fe5 Or fe8)
                        ' Same as AND NOT: a panic or delay device never gets this event, even if
                        ' fe9 is set.
                        If flag Then flag = Not (fe4 Or feb)
                    Case 35 '35 Access controlled
                        flag = fed
                        ' Equivalent to fed Or fe0.
                        If Not flag Then flag = fe0
                    Case 36 '36 value lock command error
                        flag = fez
                    Case 37 '37 Dimm command error
                        flag = fez
                    Case 38 '38 Dimm invert command error
                        flag = fez
                    Case 39 '39 brightness UP command error
                        flag = fez
                    Case 40 '40 brightness DOWN command error
                        flag = fez
                    Case 41 '41 retrigger command error
                        flag = fez
                    Case 48 '48 OK
                        flag = True
                    Case 49 '49 No data for answer
                        flag = Not (fe5 Or fee)
                    Case 50 '50 Error: no Answer
                        flag = fe5
                    Case 51 '51 Error: To much Answer
                        flag = fe5
                    Case 52 '52 Error: no Acknowledge
                        flag = (fd9 Or fez)
                    Case 64 '64 Project Upload Done
                        flag = Not fee
                    Case 65 '65 Set Lock Command
                        flag = fe5
                    Case 66 '66 Reset Lock Command
                        flag = fe5
                    Case 67 '67 Set Forbidden Command
                        flag = fe5
                    Case 68 '68 Reset Forbidden Command
                        flag = (fe5 Or fe8)
                    Case 69 '69 Pause Project
                        ' Also depends on a global mode, so the same device can list different
                        ' events between runs.
                        flag = (fe5 And DO_DEBUGMODE)
                    Case 70 '70 Continue Project
                        flag = fe5
                    Case 71 '71 Reset Project
                        flag = (fe5 And DO_DEBUGMODE)
                    Case 72 '72 Reset Project and Continue
                        flag = ((fe5 And DO_DEBUGMODE) Or fe8)
                    Case 73 '73 Download rest of project
                        flag = ((fe5 And DO_DEBUGMODE) Or fe8)

                    Case 80 '80 Change / Reflect state (liftC4)
                        flag = (fed Or fe9 Or fe5 Or fee Or fe8)
                    Case 81 '81 Input flash
                        flag = (fed Or fe5)
                        If Not flag Then flag = fez
                    Case 82 '82 Manual relay off (MCA)
                        flag = (fe9 Or fee Or fe8)
                    Case 83 '83 Manual relay off (MCB)
                        flag = (fe9 Or fe5 Or fee Or fe8)
                    Case 96 '96 Relay On Bit0 = 0
                        flag = (fe6 Or fe7)
                        If Not flag Then flag = fez
                    Case 97, 98, 99 '97 Relay On Bit0 = 1, 98 Relay On Bit1 = 0, 99 Relay On Bit1 = 1
                        flag = fe7
                        If Not flag Then flag = fez
                    Case 100 '100 Relay Off Bit0 = 0
                        flag = (fe6 Or fe7)
                        If Not flag Then flag = fez
                    Case 101, 102, 103 '101 Relay Off Bit0 = 1, 102 Relay Off Bit1 = 0,103 Relay Off Bit1 = 1
                        flag = fe7
                        If Not flag Then flag = fez
                    Case 104, 105 'Button on / Button off
                        flag = fe9
                    Case 128 '128 configurationmode
                        flag = (fz2 Or fe9 Or fe5 Or fee Or fe8)
                    Case 129 '129 Entering free mode
                        flag = (fed)
                    Case 130 '130 Browsing through database
                        flag = (fed)
                    Case 131 '131 Editing project
                        flag = (fed)
                    Case 132, 133
                        flag = (fef)
                    Case 144 '144 PCC: PCC on
                        flag = fz2
                    Case 145 '145 PCC: PCC off, or Buffer lost
                        flag = (fz2 Or fe1 Or fe8)
                    Case 146, 147 '146 PCC: Pat. prev. active, 147 PCC: associated relay
                        flag = (fef Or fe9 Or fe5 Or fee Or fe8)
                    Case 148
                        flag = fe5
                    Case 149 '149 Automatic off with Toggeling Lock key
                        flag = ((fe9 Or fe8) And Not fe4)
                        If Not flag Then flag = fez
                    Case 150 '150 Panic aktiv
                        ' Depends on the global PassControlOk as well as the device type.
                        flag = (fd9 And PassControlOk)
                    Case 151 '151 Power up: PCC Status
                        flag = (PRO_TRSMODE_INTELLIGENT And (fe1 Or fe8))
                    Case 160 '160 Input off, or indep relay on
                    Case 161 '161 No independant relay, or indep Relay off
                    Case 162 '162 Dependant relay on
                        flag = (fz2 Or fe9 Or fe5 Or fe8 Or fez)
                    Case 163 '163 Dependant relay off
                        flag = (fe9 Or fee Or fe8)
                    Case 164 '164 Switch bulb while lost 1
                        flag = (fe9 Or fe8) And Not fe4
                        If Not flag Then flag = fez
                    Case 165 '165 Switch bulb while lost 2
                        flag = fe8
                    Case 166 '166 Power up: FI-Switch Status
                        flag = (PRO_TRSMODE_INTELLIGENT And (fe1 Or fe8))
                    Case 167 '167 Power up: White listing
                        flag = fec
                    Case 168 '168 Easy Input state on
                        flag = fe8
                    Case 169 '169 Easy Input state off
                        flag = fez
                    Case 170, 171, 172
                        flag = fez
                    Case 174, 175
                        flag = (fe3 Or fez)
                    Case 176, 177
                        flag = (fe6 Or fe9 Or fe5 Or fe8)
                        If flag Then flag = Not fe4
                    Case 178
                        flag = (fz2 Or fe9 Or fe5 Or fe8)
                        If flag Then flag = Not (fe4 Or feb)
                    Case 179
                        flag = (fz2 Or fe9 Or fe5 Or fe8)
                        If flag Then flag = Not (fe4 Or feb)
                    Case 180
                        flag = (fz2 Or fe9 Or fe5 Or fe8)
                        If flag Then flag = Not (fe4 Or feb)
                    Case 181, 182
                        flag = fe6
                    Case 183
                        flag = (fe6 Or fe9 Or fe5 Or fe8)
                        If flag Then flag = Not fe4
                    Case 184
                        flag = (fe6 Or fe9 Or fe5 Or fe8)
                        If flag Then flag = Not fe4
                    Case 185, 186, 187, 188, 189, 190, 191 '185 Truck count behind counted gate
                        '186 Remain free arrestment gate opens
                        '187 do we open the remain free arrestment
                        flag = fez ' arrestment gate or associated relay
                    Case 192, 193 '192 locking key on, 193 locking key off
                        flag = (fed Or fe7 Or fee)
                    Case 194, 195 '194 pulse gate on, 195 pulse gate off
                        flag = (fe7 Or fe6 Or fe9)
                    Case 196, 197 '196 Bicycle near or far away, 197 Bicycle stands
                        flag = (fe7 Or fe6)
                    Case 198 '198 counting
                        flag = fef
                    Case 199 '199 counted open gate off
                        flag = fez
                    Case 200 '200 counted open gate Out
                        flag = fez
                    Case 201, 202
                        flag = (fef Or fe9 Or fe8)
                        If flag Then flag = Not (fe4 Or feb)
                    Case 203 '203 Automatic switch-on relay for locking key
                        flag = (fe9 Or fe5 Or fe8)
                        If flag Then flag = Not (fe4 Or feb)
                    Case 204 '204 Bicycle Lighning: Triggered
                        flag = fe8
                    Case 205 '205 Bycicle Lighning: Go on
                        flag = fe8
                    Case 206 '206 Ausringen Motor Max beendet
                        flag = (fe8 And Not fe3)
                    Case 207 '207 Ausringen Motor Max beendet
                        flag = fe3
                    Case 210 '210 Wastebin left
                        flag = fe8
                    Case 211
                        flag = fe8
                    Case 218 '218 bulb lights on in skreen saver mode
                        flag = (fe2 Or fe1)
                    Case 219
                        flag = (fe2 Or fe1)
                    Case 220 '220 7seg datetime display update
                        flag = (fd9 Or fec)
                    Case 221 '221 7seg datetime display update
                        flag = (fd9 Or fez)
                    Case 227
                        flag = True
                    Case 228
                        flag = True
                    Case 229
                        flag = True
                    Case 230
                        flag = True
                    Case 231
                        flag = True
                    Case 233 '233 Monitoring
                        flag = fee
                    Case 234 '234 Transmitter key set
                        flag = (fee Or fe4)
                    Case 237 '237 Motor Std Up
                        flag = (fee)
                    Case 240  '240 Motor Min Up
                        flag = (fee)
                    Case 241 '241 Motor Max Up
                        flag = (fee)
                    Case 242
                        flag = (fee)
                    Case 243
                        flag = (fee)
                    Case 248
                        flag = (fee)
                    Case 249 '249 Input Reset
                        flag = (fee Or fe4)
                    Case 250 '250 Pass ok and clock 30min.
                        flag = ((fee Or fe4) And PassControlOk)
                    Case 253, 254 '253 timestamp
                        flag = True
                    Case 256 '256 Off input active
                    Case 257 '257 Off input inactive
                    Case 258 '258 Open input active
                    Case 259 '259 Open input inactive
                    Case 260 '260 On input active
                    Case 261 '261 On input inactive
                    Case 262 '262 Start input active
                    Case 263 '263 Start input inactive
                    Case 264 '264 Closed-loop control input active
                    Case 265 '265 Closed-loop control input inactive
                    Case 266 '266 Stop input active
                    Case 267 '267 Stop input inactive
                    Case 268 '268 Reset input active
                    Case 269 '269 Reset input inactive
                    Case 270 '270 Off sender active
                    Case 271 '271 Off sender inactive
                    Case 272 '272 Open sender active
                    Case 273 '273 Open sender inactive
                    Case 274 '274 Closed-loop control sender active
                    Case 275 '275 Closed-loop control sender inactive
                    Case 276 '276 Stop sender active
                    Case 277 '277 Stop sender inactive
                    Case 278 '278 Start sender active
                    Case 279 '279 Start sender inactive
                    Case 280 '280 On sender active
                    Case 281 '281 On sender inactive
                End Select
                If (flag) Then '- Append Event
                    ' xLogNr decides the icon and the group column. A group of 4 takes the
                    ' fallback icon 7 but still shows a group text.
                    logNr = xLogNr(i)
                    Select Case logNr
                        Case 0
                            ix = 5 'Green
                        Case 1
                            ix = 3 'Red
                        Case 2
                            ix = 4 'Yel
                        Case 3
                            ix = 2 'Blu
                        Case Else
                            ix = 7
                    End Select
                    lstX = lvEvents.Items.Add(xEventDesc(i), ix)
                    ' Stored bytes 253 and 254 are shown as IDs 257 and 258. cmdOk_Click maps them
                    ' back, so the ID column must stay SubItems(1).
                    If i = 253 Or i = 254 Then
                        lstX.SubItems.Add(CStr(i + 4)) 'ID
                    Else
                        lstX.SubItems.Add(CStr(i)) 'ID
                    End If
                    If Not (logNr < 0 Or logNr > 4) Then
                        lstX.SubItems.Add(xEventGroupDesc(logNr))
                    Else
                        lstX.SubItems.Add(StringS(".", 10))
                    End If
                    ' i is at most 254 here, because no case from 256 up sets flag.
                    lstX.Checked = xC4(i)
                End If
            End If
        Next i
        lstX = Nothing

        Load_Device_Events = True

    End Function

    ''' <summary>
    ''' Closing needs no code: cmdEsc has DialogResult Cancel and is the form's CancelButton.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
    End Sub

    ''' <summary>
    ''' Writes the checked set to the database, the ini file and the list item Tag, either for this
    ''' device only or for every device of its type.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        Dim msg As String
        Dim mandantError As Boolean
        Dim ListX As System.Windows.Forms.ListView
        Dim i As Integer
        Dim hexB As Byte
        Dim hexB2 As Short
        Dim LeserName As String
        Dim fieldnames As String
        Dim aDevNr As Integer
        Dim aMandant As Short
        Dim aFalse As Boolean

        Dim eventMsg As String
        Dim xC4 As String
        Dim xC4Logging As String

        Dim j As Integer
        Dim DevC As Integer
        Dim devpath As String
        Dim devfield As String
        Dim devDxC4 As String

        Dim PostCopy As MsgBoxResult
        Dim showXFer As Boolean
        Dim bmodified As Boolean

        ' Ignores a second click while a save is in progress.
        If Me.MousePointer <> 0 Then
            Beep()
            Exit Sub
        End If

        'get same type devices to ask if to copy to others
        With eventzuoF.lvDevices
            ' The count includes the selected device itself, so DevC > 1 means there is at least
            ' one other device of this type.
            For j = 0 To .ListItems.Count() - 1
                devpath = Mid(.ListItems.Item(j).Name, 4, 2)
                If devpath = DeviceTyp1 Then
                    DevC = DevC + 1
                End If
            Next j
        End With

        'find similar devices
        'ask if to copy text into them
        If DevC > 1 Then
            msg = USINGX.using1S(lg(28), DeviceTypDesc)
            msg = msg & vbNewLine & lg(29)
            ' Cancel aborts without saving, Yes copies to all devices of the type, No saves only
            ' this device. With no other device of the type, showXFer stays False.
            PostCopy = MsgBox3(msg, MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "")
            If PostCopy = MsgBoxResult.Cancel Then Exit Sub
            showXFer = PostCopy = MsgBoxResult.Yes
        End If

        MousePointer = 11 'vbHourglass
        pause(100)

        'find events to output
        ListX = lvEvents
        xC4 = ""
        xC4Logging = ""

        ' Builds the set in list order. For example, checked IDs 1, 48 and 257 give xC4 = "0130FD"
        ' and xC4Logging = "1,48,257".
        For i = 0 To ListX.Items.Count - 1
            With ListX.Items.Item(i)
                If (.Checked) Then
                    If (.SubItems.Item(1).Text = "257") Then 'Open Input
                        hexB = 253
                        hexB2 = 257
                    ElseIf (.SubItems.Item(1).Text = "258") Then 'Closed Input
                        hexB = 254
                        hexB2 = 258
                    Else
                        ' Listed IDs other than 257 and 258 are at most 254, so they fit in a
                        ' Byte.
                        hexB = valB(.SubItems.Item(1).Text)
                        hexB2 = hexB
                    End If
                    xC4 = xC4 + hex0(hexB, 2)
                    If (xC4Logging = "") Then
                        xC4Logging = CStr(hexB2)
                    Else
                        xC4Logging = xC4Logging & "," & CStr(hexB2)
                    End If
                End If
            End With
        Next i

        'write in some places
        If Not (showXFer) Then
            ' Compared as text: only an identical string in identical order skips the write. The
            ' dialog still closes with OK.
            If (xC4 = DXC4) Then
                GoTo ExitSub
            Else
                fieldnames = EncloseOrNull(xC4)
                ' using2S fills the # placeholders in order: the value first, then the device
                ' number.
                msg = USINGX.using2S("update quadalin.Devices set DX_C4=# where DeviceNr=#", fieldnames, CStr(DeviceNr))
                LeserName = Get_LeserName20(DeviceNr)
                eventMsg = lg(30) & " : " & LeserName & " : " & xC4Logging
                ' The database update runs first. A mandant or SQL failure jumps out before the
                ' ini file and Tag change, so all three stay consistent.
                aMandant = Get_Device_Mandant(DeviceNr, mandantError)
                If (mandantError) Then GoTo ErrorExit
                If Not (SQL_ExecUpdateStatement(lg(31), DeviceTyp1, eventMsg, msg, 0, aFalse, bediener, aMandant, True)) Then GoTo ErrorExit
                Call WriteIniString(Alarm_IniFile, CStr(DeviceNr), "DXC4", xC4)
                ' Updating Tag makes reopening the dialog, and the next comparison, use the new
                ' set.
                eventzuoF.lvDevices.SelectedItem.Tag = xC4
                bmodified = True
            End If
        Else

            'update all the devices of same type
            fieldnames = EncloseOrNull(xC4)
            ' Devices that already hold the same set are skipped. A failure stops the loop, and
            ' devices written before it stay changed.
            With eventzuoF.lvDevices
                For j = 0 To .ListItems.Count - 1
                    devpath = Mid(.ListItems.Item(j).Name, 4, 2)
                    If devpath = DeviceTyp1 Then
                        devfield = Mid(.ListItems.Item(j).Name, 7)
                        aDevNr = ValI16(devfield)
                        devDxC4 = .ListItems.Item(j).Tag.ToString
                        If (xC4 <> devDxC4) Then
                            msg = USINGX.using2S("update quadalin.Devices set DX_C4=# where DeviceNr=#", fieldnames, CStr(aDevNr))
                            LeserName = Get_LeserName20(aDevNr)
                            eventMsg = lg(30) & " : " & LeserName & " : " & xC4Logging
                            aMandant = Get_Device_Mandant(aDevNr, mandantError)
                            If (mandantError) Then GoTo ErrorExit
                            If Not (SQL_ExecUpdateStatement(lg(31), DeviceTyp1, eventMsg, msg, 0, aFalse, bediener, aMandant, True)) Then GoTo ErrorExit
                            Call WriteIniString(Alarm_IniFile, CStr(aDevNr), "DXC4", xC4)
                            .ListItems.Item(j).Tag = xC4
                            bmodified = True
                        End If
                    End If
                Next
            End With

        End If
        ' Refreshes only when at least one device was written.
        If (bmodified) Then
            If (Not Get_xDeviceEventZuo()) Then GoTo ErrorExit
        End If

ExitSub:
        MousePointer = 0
        ' Setting DialogResult closes the modal dialog; cmdOk has no DialogResult of its own.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub

' The dialog stays open here because DialogResult is not set. Resetting the cursor releases the Ok
' and closing guards.
ErrorExit:
        Me.MousePointer = 0

    End Sub

    Private Sub eventxdevF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing is refused while a save is running.
        If Me.MousePointer <> 0 Then
            Beep()
            eventArgs.Cancel = True
            Exit Sub
        End If

        Call SaveFormSettings(Me)
        Call SaveListViewSettings(Me, Me.lvEvents)

        With lvEvents
            ' Load adds the columns again on every open, so they are cleared here to avoid
            ' duplicates if the form instance is reused.
            .Items.Clear()
            .Columns.Clear()
        End With

        DeviceTyp1 = ""
        DeviceTyp2 = ""
        DeviceTypDesc = ""
        DXC4 = ""
        DeviceNr = 0

    End Sub

    Private Sub eventxdevF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Me.Text = "ELS5 " & lg(32)
        ' Offsets the dialog 600 twips right of and below eventzuoF. This takes effect because
        ' StartPosition is Manual.
        Me.Left = CPixelsX(CTwipsX(eventzuoF.Left) + 600)
        Me.Top = CPixelsY(CTwipsY(eventzuoF.Top) + 600)

        lblEvents.Text = Format2(lg(18), eventzuoF.lvDevices.SelectedItem.Text)
        With lvEvents
            .SmallImageList = imgEventIcons
            ' Column order must match the SubItems added in Load_Device_Events: name, ID, group.
            ' The columns are created before the saved list settings are loaded.
            .Columns.Add(lg(22), CPixelsX(3300)) 'Name
            .Columns.Add(lg(23), CPixelsX(900), System.Windows.Forms.HorizontalAlignment.Right) 'Channels
            .Columns.Add(lg(24), CPixelsX(1800)) 'Channels
        End With
        cmdOk.Text = lg(33)
        cmdEsc.Text = lg(15)

        Call LoadFormSettings(Me)
        Call LoadListViewSettings(Me, Me.lvEvents)

        ' Runs last, after the columns exist. Its result is not checked, so a failed subtype
        ' lookup leaves the list empty.
        Call Load_Device_Events()

    End Sub
End Class
