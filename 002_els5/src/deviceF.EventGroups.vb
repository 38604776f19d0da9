' Event handlers for two checkbox control arrays on deviceF. Checking an event-group box scans all
' 256 event numbers and adds to the checked list lstSpEreig each event that xLogNr assigns to that
' group and that the current device flags allow. Each list item takes its tick from the per-event
' character string ar(SP_E_IDX), and its item data packs the group and event number. Unchecking
' the group box removes exactly those items again by decoding that item data. The second handler
' keeps the four online card-read boxes in allowed combinations. Both handlers read the Activating
' flag and the device flags and do not write them.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "[deviceF] Constant declarations"
#End Region

#Region "[deviceF] Variable declarations"
    '   Wenn der Wert größer als null ist, muss bei den Events nach SPS-Nummern
    '   unterschieden werden.
    '
    ' mc_OEMDEVICE_ACM has to be evaluated before options MehrereFahrzeugBesatzung
#End Region

    'The same Event for all device control in ctlArray
    Private Sub chkEventGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEventGroup.CheckStateChanged
        ' Index is the position of the changed box in the chkEventGroup control array; it also
        ' serves as the group number compared with xLogNr and stored in the high part of each list
        ' item's data.
        Dim Index As Short = chkEventGroup.GetIndex(eventSender)
        '- Entsprechend wird der Eintrag in der Liste lstSpEreig gelöscht oder
        '   gesetzt.
        Dim str1 As String 'temporary string used for numerical comparisions
        Dim cnt1% 'temporary use
        Dim i As Integer 'temporary use
        Dim SP As Integer 'Variable to store the control number of a SPS
        '               The control numbers are  96 to 105
        '               In the device.ini file, the numbers are 0 to 9
        Dim EventOk As Boolean 'temporary use
        '
        str1 = ar(DXS3_IDX)
        ' SP is used only by events 174 and 175; it stays 0 when ar(DXS3_IDX) is empty, "null" or
        ' not numeric, so their SP >= 33 test then fails.
        If Not (str1 = "null" OrElse str1 = "") Then
            If IsNumeric(str1) Then
                SP = valI(str1, False)
            End If
        End If
        '
        With lstSpEreig
            ' A checked box adds the permitted members of its group; an unchecked box takes that
            ' group's entries out of the list again.
            If chkEventGroup(Index).CheckState = System.Windows.Forms.CheckState.Checked Then
                i = 0
                '
                Do
                    ' Only events whose xLogNr entry equals this group are judged; every other
                    ' event number is skipped without touching the list.
                    If xLogNr(i) = Index Then
                        ' EventOk is reset for each event so the previous decision cannot carry
                        ' over; a number not named in the Select reaches Case Else and is always
                        ' shown, while 4 and 9 stay hidden.
                        EventOk = False
                        Select Case i
                            '--- Nur die folgenden Events können nicht angehakt werden ---
                            Case 0
                                ' Device-type tests throughout compare device.DeviceTyp.Value as a
                                ' string, so "11" matches only that exact text.
                                EventOk = (device.DeviceTyp.Value = "11")
                            Case 1
                                EventOk = (IsV10Device Or IsOemDevice Or _
                                            IsButDevice Or IsAcmDevice Or IsProDevice _
                                            )
                            Case 2
                                EventOk = (IsV10Device Or IsOemDevice Or _
                                            IsButDevice Or IsAcmDevice Or IsProDevice _
                                            )
                            Case 3
                                EventOk = (IsV10Device Or IsOemDevice Or _
                                           IsAcmDevice Or IsProDevice)
                            Case 5
                                EventOk = (IsButDevice)
                            Case 6
                                EventOk = (IsButDevice)
                            Case 7
                                EventOk = (IsXxxMFDevice)
                            Case 8
                                EventOk = (IsXxxMFDevice)
                            Case 10, 11, 12
                                EventOk = (IsOemDevice Or _
                                            IsButDevice Or IsAcmDevice Or IsProDevice)
                            Case 13
                                EventOk = (IsButDevice)
                            Case 14
                                EventOk = (IsOemDevice)
                            Case 15
                                EventOk = (IsOemDevice Or IsAcmDevice Or IsXxxMFDevice)
                            Case 16
                                EventOk = (Not IsPtgDevice)
                            Case 17
                                EventOk = (Not IsPtgDevice)
                            Case 18
                                EventOk = (IsProDevice)
                            Case 19
                                EventOk = (IsProDevice)
                            Case 20
                                EventOk = (IsProDevice And (Not IsBslDevice))
                            Case 21
                                EventOk = (IsProDevice)
                            Case 22
                                EventOk = (IsProDevice)
                            Case 23
                                EventOk = (IsAcm3Device Or IsProDevice)
                            Case 24
                                EventOk = (IsAcm3Device Or IsProDevice)
                            Case 25
                                EventOk = (IsProOnline)
                            Case 26
                                EventOk = (IsAcm3Device Or IsProDevice)
                            Case 27
                                ' Event 27 needs IsAcm3EDevice or IsAcm3FDevice and, in addition,
                                ' PRO_TRSMODE_INTELLIGENT; either one alone is not enough.
                                EventOk = (IsAcm3EDevice OrElse IsAcm3FDevice)
                                If EventOk Then
                                    EventOk = PRO_TRSMODE_INTELLIGENT
                                End If
                            Case 28
                                ' Event 28 is always hidden, as are 32, 33, 160 and 161 further
                                ' down.
                                EventOk = (False)
                            Case 29
                                EventOk = (IsProDevice)
                            Case 30
                                EventOk = (IsBslDevice OrElse IsProDevice)
                            Case 31
                                EventOk = (IsXxxMFDevice)
                            Case 32, 33
                                EventOk = (False)
                            Case 34
                                EventOk = (Not (IsV10Device Or IsPtgDevice Or IsAcm3CDevice))
                            Case 35
                                ' Event 35 is shown for device type "11" and otherwise falls back
                                ' to IsELSPro47.
                                EventOk = (device.DeviceTyp.Value = "11")
                                If Not EventOk Then
                                    'only a temporary solution
                                    EventOk = IsELSPro47
                                End If
                            Case 36
                                EventOk = (IsXxxMFDevice)
                            Case 37
                                EventOk = (IsXxxMFDevice)
                            Case 38
                                EventOk = (IsXxxMFDevice)
                            Case 39
                                EventOk = (IsXxxMFDevice)
                            Case 40
                                EventOk = (IsXxxMFDevice)
                            Case 41
                                EventOk = (IsXxxMFDevice)
                            Case 49
                                EventOk = (Not (IsButDevice Or IsPtgDevice))
                            Case 50
                                EventOk = (IsButDevice)
                            Case 51
                                EventOk = (IsButDevice)
                            Case 52
                                EventOk = (IsAcmDevice Or IsProDevice)
                            Case 64
                                EventOk = (Not IsPtgDevice)
                            Case 65
                                EventOk = (IsButDevice)
                            Case 66
                                EventOk = (IsButDevice)
                            Case 67
                                EventOk = (IsButDevice)
                            Case 68
                                EventOk = (IsButDevice Or IsProDevice)
                            Case 69
                                EventOk = (IsButDevice And DO_DEBUGMODE)
                            Case 70
                                EventOk = (IsButDevice Or IsXxxMFDevice)
                            Case 71
                                EventOk = (IsButDevice And DO_DEBUGMODE)
                            Case 72
                                ' And binds tighter than Or, so this reads (IsButDevice And
                                ' DO_DEBUGMODE) Or IsProDevice; a Pro device shows events 72 and
                                ' 73 even without debug mode.
                                EventOk = (IsButDevice And DO_DEBUGMODE Or IsProDevice)
                            Case 73
                                EventOk = (IsButDevice And DO_DEBUGMODE Or IsProDevice)
                            Case 80
                                EventOk = (device.DeviceTyp.Value = "11" Or IsOemDevice Or _
                                            IsButDevice Or IsPtgDevice Or _
                                            IsAcmDevice Or IsProOnline)
                            Case 81
                                EventOk = (device.DeviceTyp.Value = "11" Or IsButDevice)
                                If Not EventOk Then
                                    EventOk = IsXxxMFDevice
                                End If
                            Case 82
                                EventOk = (IsOemDevice Or IsPtgDevice Or _
                                            IsAcmDevice Or IsProOnline)
                            Case 83
                                EventOk = (IsButDevice Or IsOemDevice Or IsPtgDevice Or _
                                            IsAcmDevice Or IsProOnline)
                                '
                            Case 96, 97, 98, 99, 100, 101, 102, 103
                                ' Event 96 on device type "13" is added plainly below. For events
                                ' 97 to 103, and for 96 on other types, an MFS device with
                                ' SPS_ConfigNr above 0 gets its entry added right here with the
                                ' SPS label appended. A non-MFS device falls back to
                                ' IsXxxMFDevice. An MFS device with SPS_ConfigNr of 0 or less
                                ' keeps EventOk True and gets the plain description below.
                                If i = 96 And device.DeviceTyp.Value = "13" Then
                                    EventOk = True
                                    '
                                    '        die eigentümliche Fallunterscheidung ist einzuziehen,
                                    '        wenn - wie z.B. im NFI3-Auswertungsprogrammn -
                                    '        gefordert, bei Diagnosedialogen unabhängig vom Gerätetyp
                                    '        die Ereignisse abzufragen
                                Else
                                    EventOk = IsMfsDevice
                                    '
                                    If EventOk Then
                                        If SPS_ConfigNr > 0 Then
                                            ' lblSPS(i - 96) maps events 96 to 103 onto labels 0
                                            ' to 7, so event 98 gets the text of lblSPS(2).
                                            cnt1 = .Items.Add(xEventDesc(i) & " - " & lblSPS(i - 96).Text)
                                            ' Same tick and item-data encoding as the general path
                                            ' below, so removal on uncheck treats both kinds of
                                            ' entry alike.
                                            .SetItemChecked(cnt1, Mid(ar(SP_E_IDX), i + 1, 1) = "1")
                                            VB6.SetItemData(lstSpEreig, CType(cnt1, Integer), CType(Index * 256 + i, Integer))
                                            ' Cleared so the general add after the Select does not
                                            ' insert this event a second time.
                                            EventOk = False
                                        End If
                                    Else
                                        EventOk = IsXxxMFDevice
                                    End If
                                End If
                            Case 104, 105
                                EventOk = (IsOemDevice Or IsAcmDevice)
                            Case 128, 129, 130, 131
                                EventOk = (Not IsV10Device)
                                ' Event 128 needs only a non-V10 device; 129 to 131 additionally
                                ' require device type "11".
                                If EventOk AndAlso i > 128 Then
                                    EventOk = (device.DeviceTyp.Value = "11")
                                End If
                            Case 132, 133
                                EventOk = (IsV10Device)
                            Case 144
                                EventOk = (device.DeviceTyp.Value = "11" Or IsMfsDevice Or _
                                           device.DeviceTyp.Value = "13")
                            Case 145
                                EventOk = (Not (IsOemDevice Or IsButDevice Or IsPtgDevice Or IsAcmDevice))
                            Case 146, 147
                                EventOk = (IsV10Device Or IsOemDevice Or _
                                            IsButDevice Or IsPtgDevice Or IsAcmDevice)
                            Case 148
                                EventOk = (IsButDevice)
                            Case 149
                                EventOk = ((IsOemDevice Or IsAcmDevice Or IsProDevice) And Not IsAcm3CDevice)
                            Case 150
                                ' Event 150 requires PassControlOk first and only then
                                ' IsAcmDevice.
                                EventOk = PassControlOk
                                If EventOk Then
                                    EventOk = IsAcmDevice
                                End If
                            Case 151
                                EventOk = (PRO_TRSMODE_INTELLIGENT AndAlso (IsAcm3Device Or IsProDevice))
                            Case 160
                                EventOk = (False)
                            Case 161
                                EventOk = (False)
                            Case 162
                                EventOk = (Not (IsV10Device Or IsPtgDevice))
                            Case 163
                                EventOk = (IsOemDevice Or IsPtgDevice Or _
                                            IsAcmDevice Or IsProOnline)
                            Case 164
                                EventOk = ((IsOemDevice Or IsAcmDevice) And Not IsAcm3CDevice)
                                If Not EventOk Then
                                    EventOk = IsXxxMFDevice
                                End If
                            Case 165
                                EventOk = (IsProDevice)
                            Case 166
                                EventOk = (PRO_TRSMODE_INTELLIGENT AndAlso (IsAcm3Device Or IsProDevice))
                            Case 167
                                EventOk = (IsProBSDevice)
                            Case 168
                                EventOk = (IsProDevice)
                            Case 169
                                EventOk = (IsXxxMFDevice)
                            Case 170
                                EventOk = (IsXxxMFDevice)
                            Case 171
                                EventOk = (IsXxxMFDevice)
                            Case 172
                                EventOk = (IsXxxMFDevice)
                            Case 174, 175
                                ' Events 174 and 175 qualify on BSL devices only when SP is 33 or
                                ' more, e.g. ar(DXS3_IDX) of "40" gives SP 40 and passes while
                                ' "12" fails; otherwise _DeviceTyp2 of "47" admits them.
                                EventOk = (IsBslDevice And SP >= 33)
                                If Not EventOk Then
                                    EventOk = (_DeviceTyp2 = "47")
                                End If
                                '       Es ist zu beachten, dass auch die ersten acht Ereignis
                                '       des Pro - sofern Umschaltmodul vorhanden - in den vier
                                '       Specher geschrieben und somit auch  hier zur
                                '       Verfügung stehen (beim "alten" Pro waren es die ersten vier).
                            Case 176, 177
                                EventOk = (device.DeviceTyp.Value = "13" Or IsOemDevice Or _
                                IsButDevice Or IsAcmDevice Or IsProDevice)
                                ' Even when the first test passes, ACM3C devices are excluded from
                                ' 176 and 177; 183, 184 and 201 to 203 use the same second step.
                                If EventOk Then
                                    EventOk = (Not IsAcm3CDevice)
                                End If
                            Case 178
                                EventOk = (Not (IsV10Device Or IsPtgDevice Or IsAcm3CDevice))
                            Case 179, 180
                                EventOk = (Not (IsV10Device Or IsPtgDevice Or IsAcm3CDevice))
                            Case 181, 182
                                EventOk = (device.DeviceTyp.Value = "13")
                            Case 183, 184
                                EventOk = (device.DeviceTyp.Value = "13" Or IsOemDevice Or _
                                IsButDevice Or IsAcmDevice Or IsProDevice)
                                If EventOk Then
                                    EventOk = (Not IsAcm3CDevice)
                                End If
                            Case 185
                                EventOk = IsXxxMFDevice
                            Case 186
                                EventOk = IsXxxMFDevice
                            Case 187
                                EventOk = IsXxxMFDevice
                            Case 188
                                EventOk = IsXxxMFDevice
                            Case 189
                                EventOk = IsXxxMFDevice
                            Case 190
                                EventOk = IsXxxMFDevice
                            Case 191
                                EventOk = IsXxxMFDevice
                            Case 192, 193
                                EventOk = (device.DeviceTyp.Value = "11" Or IsMfsDevice Or IsPtgDevice)
                            Case 194, 195
                                EventOk = (IsMfsDevice Or device.DeviceTyp.Value = "13" Or IsOemDevice Or IsAcmDevice)
                            Case 196, 197
                                EventOk = (IsMfsDevice)
                            Case 198
                                EventOk = (IsV10Device)
                            Case 199
                                EventOk = (IsXxxMFDevice)
                            Case 200
                                EventOk = (IsXxxMFDevice)
                            Case 201, 202
                                EventOk = (IsV10Device Or IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                                If EventOk Then
                                    EventOk = (Not IsAcm3CDevice)
                                End If
                            Case 203
                                EventOk = (IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                                If EventOk Then
                                    EventOk = (Not IsAcm3CDevice)
                                End If
                            Case 204
                                EventOk = (IsProOnline)
                            Case 205
                                EventOk = (IsProOnline)
                            Case 206
                                EventOk = (IsProOnline And (Not IsBslDevice AndAlso Not IsELSPro47))
                            Case 207
                                EventOk = (IsBslOnline)
                            Case 208
                                EventOk = (IsAcmDevice)
                            Case 209
                                EventOk = (IsProOnline AndAlso IsELSPro47)
                            Case 210
                                EventOk = (IsProOnline)
                            Case 211
                                EventOk = (IsProOnline)
                            Case 218
                                EventOk = (IsAcm2Device Or IsAcm3Device)
                            Case 219
                                EventOk = (IsAcm2Device Or IsAcm3Device)
                            Case 220
                                EventOk = (IsAcmDevice Or IsProBSDevice)
                                If Not EventOk Then
                                    EventOk = IsProDevice
                                End If
                            Case 221
                                EventOk = (IsAcmDevice OrElse IsAcmMFDevice)
                            Case 233
                                EventOk = (IsPtgDevice)
                            Case 234
                                EventOk = (IsPtgDevice Or IsAcm3CDevice)
                            Case 237
                                EventOk = (IsPtgDevice)
                            Case 240
                                EventOk = (IsPtgDevice)
                            Case 241
                                EventOk = (IsPtgDevice)
                            Case 242
                                EventOk = (IsPtgDevice)
                            Case 243
                                EventOk = (IsPtgDevice)
                            Case 248
                                EventOk = (IsPtgDevice)
                            Case 249
                                EventOk = (IsPtgDevice Or IsAcm3CDevice)
                            Case 250
                                ' Event 250 needs the Ptg or ACM3C flag and PassControlOk
                                ' together.
                                EventOk = (IsPtgDevice Or IsAcm3CDevice) And PassControlOk
                            Case 4, 9
                                'EventOk bleibt False
                                'Ab hier können die Ereignisse immer angehakt werden
                            Case Else
                                ' Every event number not listed above, for example 42 or 53, is
                                ' shown for all device types.
                                EventOk = (True)
                        End Select
                        If EventOk Then
                            '
                            cnt1 = .Items.Add(xEventDesc(i))
                            ' Mid is 1-based, so event i reads character i+1 of ar(SP_E_IDX);
                            ' event 0 reads the first character. A string shorter than i+1 yields
                            ' "" and the entry starts unticked.
                            .SetItemChecked(cnt1, Mid(ar(SP_E_IDX), i + 1, 1) = "1")
                            ' Item data is Index * 256 + i; since i never exceeds 255, \ 256 gives
                            ' back the group and Mod 256 the event. Example: group 3, event 97
                            ' gives 865, and 865 \ 256 = 3.
                            VB6.SetItemData(lstSpEreig, CType(cnt1, Integer), CType(Index * 256 + i, Integer))
                        End If
                    End If
                    ' The loop runs until i passes 255, so every event number from 0 to 255 is
                    ' visited once per check.
                    i = i + 1
                Loop Until i > 255
            Else
                ' While Activating is set, unchecking a group leaves the list as it is.
                If Not Activating Then
                    i = 0
                    '
                    Do While (.Items.Count > 0) And (.Items.Count > i)
                        ' i advances only when the item at i is kept; after RemoveAt the following
                        ' item moves into slot i and must be tested without incrementing. Example:
                        ' data 770, 5, 771 with Index 3 removes 770, keeps 5 at i = 0 then moves
                        ' to i = 1, removes 771, and leaves only 5.
                        If (VB6.GetItemData(lstSpEreig, i) \ 256) = Index Then
                            .Items.RemoveAt(i)
                        Else
                            i = i + 1
                        End If
                    Loop
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps the four card-read boxes in allowed combinations; it runs on both checking and
    ''' unchecking, and Index is the box that just changed.
    ''' </summary>
    Private Sub chkOnlineCardread_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkOnlineCardread.CheckStateChanged
        ' Static so the value survives between calls; setting CheckState on another box raises
        ' this handler again, and the flag makes those nested calls return at once while the loop
        ' below clears boxes.
        Static InProgress As Boolean 'set while other boxes are being reset
        Dim Index As Integer = chkOnlineCardread.GetIndex(eventSender)
        Dim AnzahlGesetzt% 'Anzahl der gesetzen Checkboxen
        Dim testIdx% 'temporary use
        If Activating Or InProgress Then
            Exit Sub
        End If
        ' The count includes the box that just changed, so a value above 1 means at least two
        ' boxes are now checked.
        AnzahlGesetzt% = 0
        Dim i As Integer 'Laufvariable
        For i% = 1 To 4
            If chkOnlineCardread(i% - 1).CheckState = System.Windows.Forms.CheckState.Checked Then
                AnzahlGesetzt% = AnzahlGesetzt% + 1
            End If
        Next
        ' On But devices boxes 0 and 1 act as a pair of option buttons: changing one sets the
        ' other to the opposite state, and boxes 2 and 3 are left alone. InProgress is not set
        ' here, so the partner's handler also runs. It only requests the state the first box
        ' already has, e.g. checking box 0 unchecks box 1, whose call asks for box 0 checked. That
        ' raises no further change.
        If IsButDevice Then
            If Index = 0 Then
                If chkOnlineCardread(0).CheckState = System.Windows.Forms.CheckState.Checked Then
                    chkOnlineCardread(1).CheckState = System.Windows.Forms.CheckState.Unchecked
                Else 'chkOnlineCardread(0).CheckState = vbUnchecked
                    chkOnlineCardread(1).CheckState = System.Windows.Forms.CheckState.Checked
                End If
                Exit Sub
            ElseIf Index = 1 Then
                If chkOnlineCardread(1).CheckState = System.Windows.Forms.CheckState.Checked Then
                    chkOnlineCardread(0).CheckState = System.Windows.Forms.CheckState.Unchecked
                Else 'chkOnlineCardread(1).CheckState = vbUnchecked
                    chkOnlineCardread(0).CheckState = System.Windows.Forms.CheckState.Checked
                End If
                Exit Sub
            Else
                Exit Sub
            End If
            Exit Sub
        End If
        ' Clearing happens only when more than one box is checked; a single checked box or none
        ' needs no action.
        If AnzahlGesetzt% > 1 Then
            Dim NochKleiner As Boolean
            Dim NochGroesser As Boolean
            '    Load AB kleiner / größer
            NochKleiner = (Index < 2)
            NochGroesser = (Index > 1)
            ' Set before touching other boxes so the CheckStateChanged events this loop triggers
            ' return at once.
            InProgress = True
            For i% = 1 To 4
                testIdx% = i% - 1
                ' The box that just changed is never cleared, whatever its group.
                If testIdx% <> Index Then 'Nur diese soll gesetzt bleiben.
                    If chkOnlineCardread(testIdx%).CheckState = System.Windows.Forms.CheckState.Checked Then
                        Select Case testIdx%
                            ' Boxes 0 and 1 are cleared only when the changed box is 2 or 3, so 0
                            ' and 1 may stay checked together.
                            Case 0, 1
                                If NochGroesser Then
                                    chkOnlineCardread(testIdx%).CheckState = System.Windows.Forms.CheckState.Unchecked
                                End If
                            ' Boxes 2 and 3 are cleared in every conflict because one of the two
                            ' flags always holds. Example: with 0 and 2 checked, checking 1 clears
                            ' 2 and leaves 0 and 1.
                            Case 2, 3
                                If NochKleiner Or NochGroesser Then
                                    chkOnlineCardread(testIdx%).CheckState = System.Windows.Forms.CheckState.Unchecked
                                End If
                        End Select
                    End If
                End If
            Next
            ' Reset after the loop so later user clicks are processed again.
            InProgress = False
        End If
    End Sub
End Class
