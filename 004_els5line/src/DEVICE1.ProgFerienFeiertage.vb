' Programs holiday periods (Ferien) and public holidays (Feiertage) into readers, with DeviceNr
' choosing the scope: -1 walks the active devices marked in ProgDeviceX, 0 walks every active
' device, and any other value programs one device found through Get_DeviceIndex. For each eligible
' device the name is logged to ONLINEF, and SetOnlineProgDev decides whether it can be programmed
' now; if so, the Prepare step fills the output area and progdev sends the menu command. A device
' that cannot be programmed (Display_NotOnline returns True), or whose ProgFailed entry is set
' after the send, gets a failed-command record "FN" or "FE" through Insert_OnlineCmdFailed. In
' marked mode while LocalProgIsActive, a device that cannot be programmed is only flagged in
' ProgFailed instead. Both methods share the xDevice, ProgDeviceX and ProgFailed arrays, indexed
' from 1 to ActiveDevices.
Partial Module DEVICE1

	' DEVICE, PARAMETER
	Public Sub Prog_Ferien(ByVal DeviceNr As Integer)
        Dim s As String
        Dim i As Integer
        Dim isALH As Boolean

        ' Cancellation is checked once on entry; this method does not test it again inside the
        ' loops, where only a False return from Insert_OnlineCmdFailed stops processing early.
        If ONLINE1.CancelProgram Then Exit Sub

        ' -1 means only devices marked in ProgDeviceX, 0 means all ActiveDevices, and any other
        ' number is a device number that is resolved to an array index below.
        Select Case DeviceNr
            Case -1
                ' alle programmierern markierte Leser FERIEN
                For i = 1 To ActiveDevices
                    ' ProgDeviceX and xDevice use the same 1-based index i, so the mark at
                    ' position i belongs to xDevice(i).
                    If ProgDeviceX(i) Then
                        ' Only devices whose DeviceTyp2 is in this list receive holiday periods;
                        ' any other type falls through the Select with no log line and no failure
                        ' record.
                        Select Case xDevice(i).DeviceTyp2.Value
                            Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"
                                ' Anlage/Leser - LT/... (15/...) - Ferien
                                s = LeserNameX50(xDevice(i))
                                ' The log line is written before the online check, so every
                                ' eligible device appears in the output even if it fails
                                ' afterwards.
                                ONLINEF.AddToText(using1S(ONLINE1.lg(98), s), 9, False, False)
                                If SetOnlineProgDev(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus) Then
                                    ' Ausgabebereich (Leser) loeschen und
                                    ' Namen eines aktiven Lesers vorbereiten
                                    If Prepare_Ferien(xDevice(i).FTagKalenderNr) Then
                                        ' Tastendruck ? => Ferien-Menu
                                        progdev(1, "P8", -1)
                                        ' ProgFailed(i) is read right after progdev; when it is
                                        ' set, an "FN" record is stored, and a False return from
                                        ' Insert_OnlineCmdFailed ends the whole method.
                                        If ProgFailed(i) Then
                                            If Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "") = False Then Exit Sub ' wenn ABORT
                                        End If
                                    Else
                                        ' A False from Prepare_Ferien leaves the loop through
                                        ' EndeFerien, so the remaining devices are neither
                                        ' programmed nor recorded as failed.
                                        GoTo EndeFerien
                                    End If

                                Else
                                    ' Anzeige Ausgabebereich (Leser) loeschen und
                                    ' Name eines AKTIVEN Lesers => Anzeige
                                    s = LeserNameX(xDevice(i))
                                    If Display_NotOnline(xDevice(i).DeviceTyp1.Value, s) Then
                                        ' In marked mode with local programming active, the
                                        ' failure is only flagged in ProgFailed(i); the
                                        ' all-devices mode below always writes the record instead.
                                        If LocalProgIsActive Then
                                            ProgFailed(i) = True
                                        Else
                                            ' Eintrag in DEVONL-Datei
                                            Call Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                Next i
            ' All-devices mode ignores ProgDeviceX and uses the same DeviceTyp2 list as the marked
            ' mode.
            Case 0
                For i = 1 To ActiveDevices
                    Select Case xDevice(i).DeviceTyp2.Value
                        Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"
                            ' Anlage/Leser - LT/... (15/...) - Ferien
                            s = LeserNameX50(xDevice(i))
                            ONLINEF.AddToText(using1S(ONLINE1.lg(98), s), 9, False, False)
                            If SetOnlineProgDev(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus) Then
                                ' Ausgabebereich (Leser) loeschen und
                                ' Namen eines aktiven Lesers vorbereiten
                                If Prepare_Ferien(xDevice(i).FTagKalenderNr) Then
                                    ' Tastendruck ? => Ferien-Menu
                                    progdev(1, "P8", -1)
                                    If ProgFailed(i) Then
                                        If Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "") = False Then Exit Sub ' wenn ABORT
                                    End If
                                Else
                                    GoTo EndeFerien
                                End If
                            Else
                                ' Anzeige Ausgabebereich (Leser) loeschen und
                                ' Name eines AKTIVEN Lesers => Anzeige
                                s = LeserNameX(xDevice(i))
                                If Display_NotOnline(xDevice(i).DeviceTyp1.Value, s) Then
                                    ' Eintrag in DEVONL-Datei
                                    Call Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                                End If
                            End If
                    End Select
                Next i
            Case Else
                ' A result of 0 or less means the number is not among the active devices, which
                ' sends it to the offline branch further down.
                i = Get_DeviceIndex(DeviceNr)
                If i > 0 Then
                    Select Case xDevice(i).DeviceTyp2.Value
                        Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"
                            ' Anlage/Leser - LT/... (15/...) - Ferien
                            s = LeserNameX50(xDevice(i))
                            ONLINEF.AddToText(using1S(ONLINE1.lg(98), s), 9, False, False)
                            ' In single-device mode a False from Prepare_Ferien only skips the
                            ' send, without a failure record and without a jump.
                            If SetOnlineProgDev(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus) Then
                                ' Ausgabebereich (Leser) loeschen und Namen eines aktiven Lesers vorbereiten
                                If (Prepare_Ferien(xDevice(i).FTagKalenderNr)) Then
                                    ' Tastendruck ? => Ferien-Menu
                                    progdev(1, "P8", -1)
                                    ' With one device there is nothing left to process, so the
                                    ' return value of Insert_OnlineCmdFailed is not checked and
                                    ' the sub simply exits.
                                    If ProgFailed(i) Then
                                        Call Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                                        Exit Sub
                                    End If
                                End If
                            Else
                                ' Anzeige Ausgabebereich (Leser) loeschen und
                                ' Name eines AKTIVEN Lesers => Anzeige
                                s = LeserNameX(xDevice(i))
                                If Display_NotOnline(xDevice(i).DeviceTyp1.Value, s) Then
                                    ' Eintrag in DEVONL-Datei
                                    Call Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                                    Exit Sub
                                End If
                            End If
                    End Select
                Else
                    ' With no xDevice entry, the names and the type are looked up by device
                    ' number, no DeviceTyp2 filter applies, and the failure record uses index 0.
                    ' For example, an unknown DeviceNr 7 is logged, shown, and recorded as
                    ' Insert_OnlineCmdFailed(0, "FN", 7, 0, "").
                    s = Get_LeserName50(DeviceNr)
                    ONLINEF.AddToText(using1S(ONLINE1.lg(98), s), 9, False, False)
                    s = Get_LeserName(DeviceNr)
                    ' isALH is passed here but is not read afterwards in this method.
                    If Display_NotOnline(Get_DeviceTyp(DeviceNr, isALH), s) Then
                        ' Eintrag in DEVONL-Datei
                        Call Insert_OnlineCmdFailed(0, "FN", DeviceNr, 0, "")
                    End If
                End If
        End Select
EndeFerien:

    End Sub

    ''' <summary>
    ''' Follows the same three DeviceNr modes as Prog_Ferien, but excludes devices by DeviceTyp1
    ''' instead of allowing a DeviceTyp2 list; it also logs the calendar number, sends "K" and
    ''' records failures as "FE".
    ''' </summary>
    Public Sub Prog_Feiertage(ByVal DeviceNr As Integer)
        Dim s1 As String
        Dim s2 As String
        Dim i As Integer
        Dim isALH As Boolean

        If ONLINE1.CancelProgram Then Exit Sub
        Select Case DeviceNr
            Case -1
                ' alle programmierern markierte Leser
                For i = 1 To ActiveDevices
                    ' The marked-readers mode skips only type "17" (Anzeigegeraet). Every other
                    ' marked reader gets the holiday calendar.
                    If ProgDeviceX(i) AndAlso xDevice(i).DeviceTyp1.Value <> "17" Then
                        s1 = LeserNameX50(xDevice(i))
                        ' lg(97) takes two values, the calendar number FTagKalenderNr as text and
                        ' the reader name.
                        ONLINEF.AddToText(using2S(ONLINE1.lg(97), CStr(xDevice(i).FTagKalenderNr), s1), 9, False, False)
                        If SetOnlineProgDev(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus) Then
                            ' Ausgabebereich (Leser) loeschen und Namen eines aktiven Lesers vorbereiten
                            If (Prepare_Feiertage(xDevice(i).FTagKalenderNr)) Then
                                ' Tastendruck ? => Feiertage-Menu
                                progdev(1, "K", -1)
                                ' As in Prog_Ferien, a set ProgFailed(i) after the send stores an
                                ' "FE" record, and a False return aborts the method.
                                If ProgFailed(i) Then
                                    If Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "") = False Then Exit Sub ' wenn ABORT
                                End If
                            Else : GoTo EndeFeiertage
                            End If
                        Else
                            ' Anzeige Ausgabebereich (Leser) loeschen und Name eines AKTIVEN Lesers => Anzeige
                            s1 = LeserNameX(xDevice(i))
                            If Display_NotOnline(xDevice(i).DeviceTyp1.Value, s1) Then
                                ' Same rule as in the holiday-period method: with local
                                ' programming active, only the flag is set and no record is
                                ' written.
                                If LocalProgIsActive Then
                                    ProgFailed(i) = True
                                Else
                                    Call Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "")
                                End If
                            End If
                        End If
                    End If
                Next i
            Case 0
                For i = 1 To ActiveDevices
                    ' All-devices mode skips "0A", "0B" and "17" through the empty Case arm, a
                    ' wider exclusion than marked mode, which skips only "17".
                    Select Case xDevice(i).DeviceTyp1.Value
                        Case "0A", "0B", "17"
                        Case Else
                            s1 = LeserNameX50(xDevice(i))
                            ONLINEF.AddToText(using2S(ONLINE1.lg(97), CStr(xDevice(i).FTagKalenderNr), s1), 9, False, False)
                            If SetOnlineProgDev(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus) Then
                                ' Ausgabebereich (Leser) loeschen und Namen eines aktiven Lesers vorbereiten
                                If (Prepare_Feiertage(xDevice(i).FTagKalenderNr)) Then
                                    ' Tastendruck ? => Feiertage-Menu
                                    progdev(1, "K", -1)
                                    If ProgFailed(i) Then
                                        If Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "") = False Then Exit Sub ' wenn ABORT
                                    End If
                                Else : GoTo EndeFeiertage
                                End If
                            Else
                                ' Anzeige Ausgabebereich (Leser) loeschen und Name eines AKTIVEN Lesers => Anzeige
                                s1 = LeserNameX(xDevice(i))
                                If Display_NotOnline(xDevice(i).DeviceTyp1.Value, s1) Then
                                    Call Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "")
                                End If
                            End If
                    End Select
                Next i
            Case Else ' Nr. 1...
                ' A single device excludes only "17", the same rule as marked mode.
                i = Get_DeviceIndex(DeviceNr)
                If i > 0 Then
                    Select Case xDevice(i).DeviceTyp1.Value
                        Case "17"   ' Anzeigegeraet: Feiertage nicht zu Programmieren
                        Case Else
                            s1 = LeserNameX50(xDevice(i))
                            ONLINEF.AddToText(using2S(ONLINE1.lg(97), CStr(xDevice(i).FTagKalenderNr), s1), 9, False, False)
                            ' A False from Prepare_Feiertage here just skips the send, with no
                            ' failure record and no jump to EndeFeiertage.
                            If SetOnlineProgDev(xDevice(i).DeviceTyp1.Value, xDevice(i).OnlineStatus) Then
                                ' Ausgabebereich (Leser) loeschen und Namen eines aktiven Lesers vorbereiten
                                If (Prepare_Feiertage(xDevice(i).FTagKalenderNr)) Then
                                    ' Tastendruck ? => Feiertage-Menu
                                    progdev(1, "K", -1)
                                    ' The return value is ignored because no further devices
                                    ' follow in this mode.
                                    If ProgFailed(i) Then
                                        Call Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "")
                                    End If
                                End If
                            Else
                                ' Anzeige Ausgabebereich (Leser) loeschen und Name eines AKTIVEN Lesers => Anzeige
                                s1 = LeserNameX(xDevice(i))
                                If Display_NotOnline(xDevice(i).DeviceTyp1.Value, s1) Then
                                    ' Eintrag in DEVONL-Datei
                                    Call Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "")
                                End If
                            End If
                    End Select
                Else ' Offline-Prog.
                    ' For a device that is not active, the type comes from Get_DeviceTyp; devices
                    ' with isALH set, and type "17", produce neither a log line nor a failure
                    ' record.
                    s2 = Get_DeviceTyp(DeviceNr, isALH)
                    ' ignore ALH
                    If isALH = False Then
                        If s2 <> "17" Then ' nicht wenn Leser-Typ "Anzeigegeraet"
                            s1 = Get_LeserName50(DeviceNr)
                            ' Without an xDevice record there is no calendar number, so
                            ' String.Empty fills that slot of lg(97).
                            ONLINEF.AddToText(using2S(ONLINE1.lg(97), String.Empty, s1), 9, False, False)
                            s1 = Get_LeserName(DeviceNr)
                            ' The failure record uses index 0 because the device has no position
                            ' in the xDevice array.
                            If Display_NotOnline(s2, s1) Then
                                ' Eintrag in DEVONL-Datei
                                Call Insert_OnlineCmdFailed(0, "FE", DeviceNr, 0, "")
                            End If
                        End If
                    End If
                End If
        End Select
EndeFeiertage:

    End Sub

End Module
