' Lets the operator choose which events are enabled for the device selected in eventzuoF's device
' list, and stores that choice. On load, Load_Device_Events reads the device's type code, number
' and stored event set (a hex string kept in the list item's Tag) from that list. It derives
' capability flags from the type code, fills lvEvents with only the events that type supports, and
' pre-checks those in the stored set. cmdOk_Click turns the checked rows back into a hex string
' and writes it to the database, the alarm INI file and the Tag, for this device alone or for
' every listed device of the same type. The MousePointer property doubles as a busy flag: while it
' is non-zero, OK and closing are refused.
Option Strict Off
Option Explicit On

Friend Class eventxdevF
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Two-character type code taken from characters 4–5 of the selected item's Name; cmdOk_Click
	''' compares it with the other items' names to find devices of the same type.
	''' </summary>
	Private DeviceTyp1 As String
	''' <summary>
	''' Read only when DeviceTyp1 is "42"; its value then chooses the flags instead of the primary
	''' code.
	''' </summary>
	Private DeviceTyp2 As String
	Private DeviceTypDesc As String
	''' <summary>
	''' Event set as read from the item's Tag, made of consecutive two-digit hex numbers, one per
	''' enabled event; cmdOk_Click skips writing when the rebuilt string equals it.
	''' </summary>
	Private DXC4 As String
	''' <summary>
	''' Parsed from the Name from character 7 on; used as the key of the SQL update and as the INI
	''' section.
	''' </summary>
	Private DeviceNr As Integer


    ''' <summary>
    ''' Backing value for MousePointer; any non-zero value marks the form busy.
    ''' </summary>
    Private FrmMousePtr As Integer
	''' <summary>
	''' Maps the VB6-style pointer codes 0 (default), 11 (wait) and 13 (app starting) to WinForms
	''' cursors; any other value raises runtime error 5 after FrmMousePtr has already been stored.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
		End Set
	End Property

    ''' <summary>
    ''' Fills lvEvents for the selected device and returns True; returns False, with the list left
    ''' unfilled, when a type "42" device's secondary type can't be read. Load ignores the result.
    ''' </summary>
    Private Function Load_Device_Events() As Boolean


        Dim OK As Boolean
        Dim i, j, k As Integer
        ' Indexed by event number, one flag per value a Byte can hold, so every decoded hex pair
        ' has a slot.
        Dim SelectedEvent(255) As Boolean
        Dim Event1 As Byte
        Dim LogNr As Integer
        Dim lvItm As System.Windows.Forms.ListViewItem

        Dim kt1, kt2, kt3 As Boolean
        Dim zC, zP, zT, zU, zZ As Boolean
        Dim Alarm_K, No_Alarm_K As Boolean
        Dim Scharfschalter, Unscharfschalter As Boolean
        Dim Alarmbericht As Boolean
        Dim Unscharf_M, Sabotage_M, Objektueberw_M As Boolean
        Dim Sat, SatBasis As Boolean
        Dim sC As Boolean
        Dim qzTasterSR As Boolean
        Dim qzTasterMG As Boolean
        Dim Melder As Boolean
        Dim Verriegelung_schalten As Boolean
        Dim Einsatz As Boolean
        Dim Bewegung, Bewegung_Standard, Bewegung_Zone As Boolean


        DeviceTyp1 = Mid(My.Forms.eventzuoF.lvDevices.SelectedItem.Name, 4, 2)
        DeviceTypDesc = My.Forms.eventzuoF.lvDevices.SelectedItem.SubItems(1).Text
        DeviceNr = CInt(Mid(My.Forms.eventzuoF.lvDevices.SelectedItem.Name, 7))
        ' The stored event set, in the same hex format cmdOk_Click writes back into Tag.
        DXC4 = My.Forms.eventzuoF.lvDevices.SelectedItem.Tag.ToString()

        ' Each type code switches on one or more capability flags. A code with no Case leaves
        ' every flag False, so such a device sees only events whose rule is True or a negation:
        ' 16, 17, 23, 48, 49, 52, 64, 80, 83, 128, 145–147, 227–231, 253 and 254.
        Select Case DeviceTyp1
            ' All three kt codes also set zC, so events 34, 144, 162 and 178–180 apply to each of
            ' them.
            Case "11"
                kt1 = True
                zC = True
            Case "12"
                kt2 = True
                zC = True
            Case "13"
                kt3 = True
                zC = True
            Case "14"
                zP = True
            Case "15"
                zT = True
            Case "16"
                zU = True
            Case "18"
                zZ = True
            Case "22"
                Scharfschalter = True
                Unscharfschalter = True
            Case "26"
                Alarm_K = True
                Alarmbericht = True
            Case "2E"
                No_Alarm_K = True
                Alarm_K = True
                Alarmbericht = True
            Case "2D"
                SatBasis = True
            Case "2F"
                Bewegung_Standard = True
                Alarm_K = True
                Alarmbericht = True
            ' Codes 32 to 3F all set zT and differ by an extra flag; for example, 3C adds Sat,
            ' which later hides events 34, 149, 164, 176–180, 183, 184 and 201–203.
            Case "32"
                zT = True
                Unscharf_M = True
            Case "34"
                zT = True
                Sabotage_M = True
            Case "36"
                zT = True
                Objektueberw_M = True
            Case "3C"
                zT = True
                Objektueberw_M = True
                Sat = True
            Case "3E"
                zT = True
                Objektueberw_M = True
                qzTasterSR = True
            Case "3F"
                zT = True
                Objektueberw_M = True
                qzTasterMG = True
            ' Type "42" defers to a second type read with ALARM1.Get_DeviceOtherData. Its known
            ' values reuse the flag sets of the matching primary codes, and any other value falls
            ' back to Scharfschalter alone, like "4B". If the lookup fails, the jump to InitEnd
            ' skips the list fill and the function returns False.
            Case "42"
                DeviceTyp2 = ""
                OK = ALARM1.Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DeviceTyp2)
                If OK = True Then
                    Select Case DeviceTyp2
                        Case "22"
                            Scharfschalter = True
                            Unscharfschalter = True
                        Case "26"
                            Alarm_K = True
                            Alarmbericht = True
                        Case "36"
                            zT = True
                            Objektueberw_M = True
                        Case "47"
                            Scharfschalter = True
                            Verriegelung_schalten = True
                        Case "48", "28"
                            Scharfschalter = True
                            Alarmbericht = True
                        Case Else
                            Scharfschalter = True
                    End Select
                Else : GoTo InitEnd
                End If
            Case "47"
                Scharfschalter = True
                Verriegelung_schalten = True
            Case "48", "28"
                Scharfschalter = True
                Alarmbericht = True
            Case "4B"
                Scharfschalter = True
            Case "4F"
                Scharfschalter = True
                Einsatz = True
            Case "50", "53", "58", "5C"
                Bewegung = True
            Case "62"
                Melder = True
            Case "6D"
                SatBasis = True
            Case "71"
                Bewegung = True
                Bewegung_Zone = True
        End Select

        ' Groups every type that sets Alarmbericht, Melder or Bewegung: codes 26, 2E, 2F, 28, 48,
        ' 62, 50, 53, 58, 5C and 71, plus "42" resolving to 26, 28 or 48.
        sC = (Alarmbericht Or Melder Or Bewegung)

        ' Decodes the stored set two characters at a time; for example "0117FD" marks events 1, 23
        ' and 253. k is reused below as the icon index once this loop is done.
        k = Len(DXC4)
        i = 1
        Do Until i > k
            Event1 = valHexStrB(Mid(DXC4, i, 2))
            SelectedEvent(Event1) = True
            i = i + 2
        Loop

        With lvEvents

            .Items.Clear()

            ' Only events with a non-empty description are candidates; the Select then decides per
            ' event number whether this device type supports it, and a number without a Case
            ' leaves OK False and is not listed.
            For j = 0 To MAX_EREIGNISNR
                If xEventDesc(j) <> "" Then

                    OK = False

                    Select Case j

                        Case 0 : OK = kt1        'Tastversperrung

                        Case 1 : OK = zP Or zT Or zU Or Scharfschalter Or sC                       'Alarm
                        Case 2 : OK = zP Or zT Or zU Or Scharfschalter                               'Sabotage
                        Case 3 : OK = zP Or zT Or Scharfschalter Or sC                               'Objektueberwachung
                        Case 4 : OK = sC
                        Case 5 : OK = zU                                           'Alarm Anfang
                        Case 6 : OK = zU                                           'Alarm Ende
                        Case 8 : OK = sC
                        Case 10, 11, 12 : OK = zT Or zU Or Scharfschalter
                        Case 13 : OK = zU                                                'min. Sabotage Ende
                        ' True only for type "15", since every other code that sets zT also sets
                        ' one of the three M flags.
                        Case 14 : OK = zT And (Not (Unscharf_M Or Sabotage_M Or Objektueberw_M))              'Unscharfschalten Objektueberwachung nach Alarm
                        Case 15 : OK = zT Or Scharfschalter Or sC
                        Case 16, 17 : OK = (Not zZ)                ' Befehl alle, Befehl bereichsweise
                        Case 18 : OK = (Scharfschalter Or Bewegung)                        'Zonen Scharfschalten
                        Case 19 : OK = (Scharfschalter Or Bewegung)                        'Zonen Unscharfschalten
                        ' Type "22" sets both Scharfschalter and Unscharfschalter, so it is
                        ' excluded here and in 21, while "4B" or "4F" pass.
                        Case 20 : OK = (Scharfschalter And (Not Unscharfschalter))                 'Zonen Löschen
                        Case 21 : OK = ((Scharfschalter Or Bewegung) And (Not Unscharfschalter))                 'Zonen  nach Alarm Unscharfgeschaltet
                        Case 23 : OK = True                          'Firmware update
                        Case 24 : OK = (Objektueberw_M Or Scharfschalter)                                                        'Scharfschalten
                        Case 25 : OK = (Scharfschalter And (Not Alarmbericht)) Or sC                                                 'Voralarm
                        Case 26 : OK = (Objektueberw_M Or Scharfschalter Or sC)                         'Einsatz   (Sirenen-Alarm)
                        Case 27 : OK = (qzTasterSR Or qzTasterMG Or No_Alarm_K Or Bewegung_Standard)                              'Sabotageanzeige Detektor Masking Or Tamper
                        ' Type "22" fails this through Unscharfschalter and "47" through
                        ' Verriegelung_schalten; Bewegung types still get both events through the
                        ' fallback below.
                        Case 28, 29 : OK = (Scharfschalter And (Not (Unscharfschalter Or Verriegelung_schalten)))            'Unscharfschalten fehlerhaft
                            If Not OK Then OK = Bewegung
                        Case 30 : OK = (Unscharfschalter Or Scharfschalter Or sC)                   'Löschen
                        Case 34 : OK = (zC Or zT Or zU Or Scharfschalter Or sC)                                       'Ausschalten Seriensirene
                            If OK Then OK = (Not (Sat Or qzTasterMG))
                        Case 35 : OK = (kt1 Or Unscharf_M Or Sabotage_M Or Objektueberw_M Or Verriegelung_schalten Or Alarm_K Or Melder)                                              'Ausloesung Quellzone
                        Case 36 : OK = (Unscharf_M Or Sabotage_M Or Objektueberw_M Or Alarm_K Or Melder)                   'Fehler Quellzone
                        Case 37 : OK = sC                        'Meldung verzögert
                        Case 38 : OK = sC                        'Meldung verschoben
                        Case 39 : OK = sC
                        Case 40 : OK = sC                        'Reaktionsruhesperre
                        Case 41 : OK = sC                        'Meldungsruhesperre
                        Case 48 : OK = True            'Eingang_Alarm
                        Case 49 : OK = (Not (zU Or zZ))
                        Case 50 : OK = zU         'Alarm_Eingang
                        Case 51 : OK = zU         'OEK_Eingang
                        Case 52 : OK = True            'Waehler beginn
                        Case 64 : OK = (Not zZ)              'Waehler Eingangssignal
                        Case 65 : OK = zU   'Waehler blockieren laut
                        Case 66 : OK = zU   'Waehler blockieren laut mit Seriensirene
                        Case 67 : OK = zU   'Waehler blockieren leise
                        Case 68 : OK = zU Or Scharfschalter            'Waehler Alarm
                        ' For zU devices, events 69 and 71–73 depend on the global DO_DEBUGMODE;
                        ' 72 and 73 still show for Scharfschalter types without it.
                        Case 69 : OK = (zU And DO_DEBUGMODE)
                        Case 70 : OK = zU                              'Waehler entsperren IP Verbindung zum Modem
                        Case 71 : OK = (zU And DO_DEBUGMODE)                       'Waehler entsperren Übertragung normal
                        Case 72 : OK = (zU And DO_DEBUGMODE) Or Scharfschalter           'Waehler Verzögerung ende
                        Case 73 : OK = (zU And DO_DEBUGMODE) Or Scharfschalter           'Waehler Verz ende mit seriensirene
                        Case 80 : OK = True     'Türlautsprecher
                        Case 81 : OK = (kt1 Or zU Or sC)                   'Tuerlautsprecher Open Door Tasten
                        Case 82 : OK = (zT Or zZ Or Scharfschalter Or sC)                    'Eingang Türlautsprecher
                        Case 83 : OK = True    'Prioritäten Ende
                        Case 96 : OK = (kt2 Or kt3 Or sC Or SatBasis)              'Ausnahmezonen Aktivieren
                        Case 97 : OK = (kt2 Or sC Or SatBasis)                  'Ausnahmezonen Deaktivieren
                        Case 98, 99 : OK = kt2        'Ausnahmezonen scharfschalten, unscharfschalten
                        Case 100 : OK = (kt2 Or kt3 Or Alarm_K Or Melder Or SatBasis)     'Ausnahmezonen Auto
                        Case 101 : OK = kt2                      'Ausnahmezonen Auto Ende
                        Case 102, 103 : OK = kt2          'Ausnahmezone ausschalten, Ausnahmezonen einschalten
                        Case 104, 105 : OK = zT           'Makro
                        Case 128 : OK = (Not SatBasis)             'Alle Einschalten
                        Case 129, 130, 131 : OK = kt1
                        ' A type "14" device (zP only) gets these, plus events 1–3, 198, 201, 202
                        ' and the unconditional ones.
                        Case 132, 133 : OK = zP
                        Case 144 : OK = zC       'Türöffnung kurzzeitig
                        Case 145 : OK = (Not SatBasis)            'Alle Tür öffnen
                        Case 146, 147 : OK = (Not SatBasis)             'Türen Öffnen bereichsweise
                        Case 148 : OK = zU
                        Case 149 : OK = ((zT Or Scharfschalter) And (Not Sat))                      'Eröffnungverzögerung abgebrochen
                            If Not OK Then OK = sC
                        ' Also gated by the global PassControlOk, as event 250 is.
                        Case 150 : OK = (PassControlOk And (Sabotage_M Or Objektueberw_M)) 'Eröffnung durchgeführt
                        ' AndAlso skips the device flags when PRO_TRSMODE_INTELLIGENT is False;
                        ' event 166 works the same way.
                        Case 151 : OK = (PRO_TRSMODE_INTELLIGENT AndAlso (Objektueberw_M Or Scharfschalter))
                        Case 162 : OK = (zC Or zT Or zU Or Scharfschalter Or sC)
                        Case 163 : OK = (zT Or zZ Or Scharfschalter Or sC)
                        Case 164 : OK = ((zT Or Scharfschalter) And (Not Sat))
                            If Not OK Then OK = sC
                        Case 165 : OK = (Scharfschalter Or sC)
                        Case 166 : OK = (PRO_TRSMODE_INTELLIGENT AndAlso (Objektueberw_M Or Scharfschalter Or sC))
                        Case 167 : OK = Einsatz
                        Case 168 : OK = (Scharfschalter Or sC)
                        Case 169 : OK = sC
                        Case 170 : OK = (sC Or SatBasis)
                        Case 171 : OK = sC
                        Case 172 : OK = sC
                        Case 174, 175 : OK = (Unscharfschalter Or sC)
                        Case 176, 177 : OK = (kt3 Or zT Or zU Or Scharfschalter Or sC)
                            If OK Then OK = (Not Sat)
                        Case 178 : OK = (zC Or zT Or zU Or Scharfschalter Or sC)
                            If OK Then OK = (Not (Sat Or qzTasterMG))
                        Case 179 : OK = (zC Or zT Or zU Or Scharfschalter Or sC)
                            If OK Then OK = (Not (Sat Or qzTasterMG))
                        Case 180 : OK = (zC Or zT Or zU Or Scharfschalter Or sC)
                            If OK Then OK = (Not (Sat Or qzTasterMG))
                        Case 181 : OK = kt3
                        Case 182 : OK = kt3
                        Case 183 : OK = (kt3 Or zT Or zU Or Scharfschalter Or sC)
                            If OK Then OK = (Not Sat)
                        Case 184 : OK = (kt3 Or zT Or zU Or Scharfschalter Or sC)
                            If OK Then OK = (Not Sat)
                        Case 185 : OK = sC                      'Fotoalarm
                        Case 186 : OK = sC                      'Fotoende
                        Case 187 : OK = sC                      'Fotoausloesung
                        Case 188 : OK = sC                      'Bildablage Standard
                        Case 189 : OK = sC                      'ManuellerFotoalarm
                        Case 190 : OK = sC                      'verbotenerTasteraufschaltversuch
                        Case 191 : OK = (Scharfschalter Or Bewegung Or SatBasis)
                        Case 192, 193 : OK = (kt1 Or kt2 Or zZ)         'Wechsel Alarm Or Sabotage
                        Case 194, 195 : OK = (kt2 Or kt3 Or zT)          'Zonen normal
                        Case 196, 197 : OK = (kt2 Or kt3)                'Zone AUTO/SEMI-AUTO (Bewegung erfasst)
                        Case 198 : OK = zP                  'Bereiche  keine Tastversperrung
                        Case 199 : OK = (Scharfschalter Or sC)                    'Notaus jetzt
                        Case 200 : OK = (Scharfschalter Or sC Or SatBasis)       'Quittieren
                        Case 201, 202 : OK = (zP Or zT Or Scharfschalter Or sC)        'Gemeinschaftzone nicht unscharfgeschaltet
                            If OK Then OK = (Not (Sat Or qzTasterMG))
                        Case 203 : OK = (zT Or zU Or Scharfschalter Or sC Or SatBasis)          'Gemeinschaftzone unscharfgeschaltet
                            If OK Then OK = (Not (Sat Or qzTasterMG))
                        Case 204 : OK = (Scharfschalter Or Bewegung Or SatBasis)   'bereichsweise Bewegungssensoren
                        Case 205 : OK = (Scharfschalter Or Bewegung Or SatBasis)
                        Case 206 : OK = (Scharfschalter Or Bewegung)
                        Case 207 : OK = (Unscharfschalter Or Bewegung_Zone)
                        Case 208 : OK = (Alarm_K Or Melder)             'Bewegungssens. Sabotage und Batterie
                        Case 210 : OK = (Scharfschalter Or SatBasis)
                        Case 211 : OK = (Scharfschalter Or SatBasis)
                        Case 218 : OK = (Sabotage_M Or Objektueberw_M Or Alarm_K Or Melder Or SatBasis)
                        Case 219 : OK = (Sabotage_M Or Objektueberw_M Or Alarm_K Or Melder Or SatBasis)
                        Case 220 : OK = (Unscharf_M Or Sabotage_M Or Objektueberw_M Or Einsatz)
                            If Not OK Then OK = Alarm_K
                        Case 221 : OK = (Unscharf_M Or Sabotage_M Or Objektueberw_M Or sC)
                        Case 227 : OK = (Not SatBasis)
                        Case 228 : OK = (Not SatBasis)    'Erhoehter Alarmstrom
                        Case 229 : OK = (Not SatBasis)   'Fehlerhaftes Bedienteil Q29
                        Case 230 : OK = (Not SatBasis)   'FI-Zonen ruecksetzen
                        Case 231 : OK = (Not SatBasis)   'Alarm FI-Zone
                        Case 233 : OK = zZ   'Eingang unvollstandig
                        Case 234 : OK = (zZ Or Sat)   'Taster Steuereing. nach Scharfschalten
                        Case 237 : OK = zZ   'Ausloesung Quellzone
                        Case 240 : OK = zZ   'OR Q35
                        Case 241 : OK = zZ   'Kuchengerät aus
                        Case 242 : OK = zZ   'Tuerschloss ein
                        Case 243 : OK = zZ   'Tuerschloss aus
                        Case 248 : OK = zZ   'Ausloesung-OR Q35
                        Case 249 : OK = (zZ Or Sat)   'Taster Steuereing. nach Scharfschalten
                        Case 250 : OK = (zZ Or Sat) And PassControlOk    'Taster Steuereing. nach Scharfschalten
                        ' Above 250, only 253 and 254 can be listed; cases 255–281 assign nothing
                        ' and stay hidden. These two are shown as 257 and 258 below.
                        Case 253, 254 : OK = (Not SatBasis)
                        Case 255 : 'keine Meldung
                        Case 256 : 'Normal
                        Case 257 : 'Sternstoerung 257
                        Case 258 : 'Ringstoerung 258
                        Case 259 : 'Wackelkontakt 259
                        Case 260 : 'Durchbruch 260
                        Case 261 : 'Bildverlaufsanfang  261
                        Case 262 : 'Bildverlaufsende 262
                        Case 263 : 'Alarmuebertragung 263
                        Case 264 : 'Uebertragungsquittung 264
                        Case 265 : 'frReserve  265
                        Case 266 : 'Normal 266
                        Case 267 : 'Sabotage 267
                        Case 268 : 'Batterie 268
                        Case 269 : 'Stromausfall 269
                        Case 270 : 'Netzbetrieb 270
                        Case 271 : 'Verbot 271
                        Case 272 : 'scharf 272
                        Case 273 : 'frScharfschalten  273
                        Case 274 : 'unscharfschalten (M.) 274
                        Case 275 : 'frAlarmLs  275
                        Case 276 : 'frAlarmTs  276
                        Case 277 : 'frReserve  277
                        Case 278 : 'Infos  278
                        Case 279 : 'Tageswechsel 279
                        Case 280 : 'Testaufschaltung 280
                        Case 281 : 'frReserve  281
                    End Select

                    If OK Then

                        ' LogNr picks the row's icon in the image list and its group text; for
                        ' example, LogNr 2 gives image 4 and xEventGroupDesc(2).
                        LogNr = xLogNr(j)

                        Select Case LogNr
                            Case 0 : k = 5
                            Case 1 : k = 3
                            Case 2 : k = 4
                            Case 3 : k = 2
                            Case Else : k = 7
                        End Select

                        lvItm = .Items.Add(xEventDesc(j), k)
                        ' Events 253 and 254 are displayed as 257 and 258; cmdOk_Click maps those
                        ' two texts back before encoding, so the stored hex keeps 253 and 254.
                        If j = 253 Or j = 254 Then
                            Call lvItm.SubItems.Add(CType(j + 4, String))
                        Else
                            Call lvItm.SubItems.Add(CType(j, String))
                        End If

                        ' LogNr 4 gets a group text but the fallback icon 7; values outside 0–4
                        ' get ten dots instead.
                        If LogNr >= 0 And LogNr <= 4 Then
                            Call lvItm.SubItems.Add(xEventGroupDesc(LogNr))
                        Else
                            Call lvItm.SubItems.Add(StringS(".", 10))
                        End If

                        ' Read only for listed events, and all of those are below 255, within the
                        ' array's bounds.
                        lvItm.Checked = CBool(SelectedEvent(j))

                    End If

                End If
            Next j

        End With


        lvItm = Nothing

        Load_Device_Events = True

InitEnd:

    End Function

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
    End Sub

    ''' <summary>
    ''' Saves the checked events; a second click while the wait cursor is up just beeps.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click


        Dim OK As Boolean
        Dim i As Integer
        Dim NrOf_Devices As Integer
        Dim Devicepartition_Changed, myError As Boolean
        Dim DeviceEvents_Changed As Boolean
        Dim DeviceNr2 As Integer
        Dim DeviceName As String
        Dim DeviceDXC4 As String
        Dim Event1 As Byte
        Dim Event1_Comma, Empty As String
        Dim Event2 As Short
        Dim EnclosedEvents As String
        Dim Description As String
        Dim mandant As Short
        Dim SQL As String
        Dim intAnswer As Integer


        If MousePointer <> 0 Then
            Call Beep()
            Exit Sub
        End If

        ' Counts every device in the parent list with the same type code, the selected one
        ' included, so a count above one means other devices share the type.
        With My.Forms.eventzuoF.lvDevices
            For i = 0 To .ListItems.Count - 1
                If Mid(.ListItems(i).Name, 4, 2) = DeviceTyp1 Then
                    NrOf_Devices = NrOf_Devices + 1
                End If
            Next i
        End With

        If NrOf_Devices > 1 Then
            ' The answer sets the scope: Cancel aborts with nothing written, Yes applies the set
            ' to every device of this type, and any other answer to the selected device only.
            intAnswer = MsgBox3(USINGX.using1S(lg(28), DeviceTypDesc) & vbCrLf & lg(29), MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "")
            If intAnswer = vbCancel Then GoTo InitEnd
            Devicepartition_Changed = (intAnswer = vbYes)
        End If

        ' From here on the form is busy; InitEnd is only reached before this point, and every
        ' later exit resets the cursor.
        MousePointer = 11
        pause(100)

        With lvEvents

            Empty = ""

            Event1_Comma = ""

            ' Rebuilds the event set in list order, as hex (Empty) and as a decimal list for the
            ' log text (Event1_Comma); for example, checked rows 1, 23 and 257 give "0117FD" and
            ' "1,23,257".
            For i = 0 To .Items.Count - 1
                If .Items.Item(i).Checked Then

                    If .Items.Item(i).SubItems(1).Text = "257" Then
                        Event1 = 253
                        Event2 = 257
                    ElseIf .Items.Item(i).SubItems(1).Text = "258" Then
                        Event1 = 254
                        Event2 = 258
                    Else
                        Event1 = valB(.Items.Item(i).SubItems(1).Text)
                        Event2 = Event1
                    End If

                    ' Two hex digits per event, the format Load_Device_Events decodes.
                    Empty = Empty & hex0(Event1, 2)

                    If Event1_Comma = "" Then
                        Event1_Comma = CStr(Event2)
                    Else
                        Event1_Comma = Event1_Comma & "," & CStr(Event2)
                    End If

                End If
            Next i

        End With


        If Not Devicepartition_Changed Then

            ' An unchanged set skips every write but still closes the dialog with OK.
            If Empty = DXC4 Then GoTo WriteIniEnd

            ' The whole hex string, possibly empty when nothing is checked, goes through
            ' EncloseOrNull before filling the # placeholder.
            EnclosedEvents = EncloseOrNull(Empty)
            SQL = USINGX.using2S("update quadalin.Devices set DX_C4=# where DeviceNr=#", EnclosedEvents, CStr(DeviceNr))

            DeviceName = Get_LeserName20(DeviceNr)

            Description = lg(30) & " : " & DeviceName & " : " & Event1_Comma

            mandant = Get_Device_Mandant(DeviceNr, myError)
            If myError Then
                GoTo WriteError
            End If
            ' Runs the update together with a log entry built from lg(31), the type code and the
            ' description, for the device's mandant. A mandant lookup error or a False result
            ' jumps to WriteError before the INI and Tag are touched.
            If Not ALARM2.SQL_ExecUpdateStatement(lg(31), DeviceTyp1, Description, SQL, 0, OK, bediener, mandant, True) Then GoTo WriteError

            ' The INI file and the Tag are updated only after the database write succeeded; the
            ' new Tag is what Load_Device_Events reads when the dialog opens again.
            Call WriteIniString(Alarm_IniFile, CStr(DeviceNr), "DXC4", Empty)
            My.Forms.eventzuoF.lvDevices.SelectedItem.Tag = Empty

            DeviceEvents_Changed = True

        Else

            ' Encoded once, since every device of the type gets the same value.
            EnclosedEvents = EncloseOrNull(Empty)

            With My.Forms.eventzuoF.lvDevices

                For i = 0 To .ListItems.Count - 1

                    If Mid(.ListItems(i).Name, 4, 2) = DeviceTyp1 Then

                        DeviceNr2 = ValI16(Mid(.ListItems(i).Name, 7))
                        DeviceDXC4 = .ListItems(i).Tag.ToString()

                        ' Devices whose Tag already matches are skipped. A failure stops the loop
                        ' at WriteError, and devices handled before it keep their new set.
                        If Empty <> DeviceDXC4 Then

                            SQL = USINGX.using2S("update quadalin.Devices set DX_C4=# where DeviceNr=#", EnclosedEvents, CStr(DeviceNr2))

                            DeviceName = Get_LeserName20(DeviceNr2)

                            Description = lg(30) & " : " & DeviceName & " : " & Event1_Comma

                            mandant = Get_Device_Mandant(DeviceNr2, myError)
                            If myError Then
                                GoTo WriteError
                            End If
                            If Not ALARM2.SQL_ExecUpdateStatement(lg(31), DeviceTyp1, Description, SQL, 0, OK, bediener, mandant, True) Then GoTo WriteError

                            Call WriteIniString(Alarm_IniFile, CStr(DeviceNr2), "DXC4", Empty)
                            .ListItems(i).Tag = Empty

                            DeviceEvents_Changed = True

                        End If

                    End If

                Next i

            End With

        End If

        ' Event assignments are reloaded with Get_xDeviceEventZuo only when something was written;
        ' a False result is handled like a write error.
        If DeviceEvents_Changed Then

            If Not Get_xDeviceEventZuo() Then GoTo WriteError

        End If


' Success path: setting DialogResult to OK closes the dialog.
WriteIniEnd:

        MousePointer = 0
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Exit Sub

' Error path: the cursor is reset but no DialogResult is set, so the form stays open.
WriteError:

        MousePointer = 0


' Reached only from the Cancel answer, before the cursor was changed.
InitEnd:

        Exit Sub

    End Sub

    ''' <summary>
    ''' Sets title, position and columns, applies saved settings, then fills the event list.
    ''' </summary>
    Private Sub eventxdevF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        Text = "ELS5 " & lg(32)

        ' Places the form 600 twips to the right of and below eventzuoF, converting the parent's
        ' pixel position to twips and back.
        Left = CPixelsX((CTwipsX(My.Forms.eventzuoF.Left) + 600))
        Top = CPixelsY((CTwipsY(My.Forms.eventzuoF.Top) + 600))

        lblEvents.Text = Format2(lg(18), My.Forms.eventzuoF.lvDevices.SelectedItem.Text)

        With lvEvents

            .SmallImageList = imgEventIcons

            ' Columns for description, event number (right-aligned) and group, with widths given
            ' in twips.
            Call .Columns.Add(lg(22), CPixelsX(3300))
            Call .Columns.Add(lg(23), CPixelsX(900), System.Windows.Forms.HorizontalAlignment.Right)
            Call .Columns.Add(lg(24), CPixelsX(1800))

        End With

        cmdOk.Text = lg(33)
        cmdEsc.Text = lg(15)


        ' Saved form and list settings are applied after the columns exist and before the rows are
        ' filled.
        Call LoadFormSettings(Me)
        Call LoadListViewSettings(Me, lvEvents)

        Call Load_Device_Events()

    End Sub

    ''' <summary>
    ''' Closing is refused while busy, so a running save can't be cut short by closing the form.
    ''' </summary>
    Private Sub eventxdevF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing


        If MousePointer <> 0 Then

            Call Beep()
            eventArgs.Cancel = True
        Else

            Call SaveFormSettings(Me)
            Call SaveListViewSettings(Me, lvEvents)

            ' Clears rows, columns and device fields, so a later Load, which adds the three
            ' columns again, starts from an empty list.
            lvEvents.Items.Clear()
            lvEvents.Columns.Clear()

            DeviceTyp1 = ""
            DeviceTyp2 = ""
            DeviceTypDesc = ""
            DXC4 = ""
            DeviceNr = 0

        End If

    End Sub

End Class
