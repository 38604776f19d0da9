' Lets the user pick devices from a filtered device list and then either opens the card view for
' them or passes the choice to the Excel output form, and also builds reader display names and
' companion reader keys. Execute_ShowCards queries quadalin.VDevices, fills selectF.lvSelect with
' one row per recognised device type and shows it modally. After OK, Build_DeviceNrX turns the
' selection into a device string, which goes to splanF's Tag properties or to Execute_ShowCardsX.
' Execute_ShowCardsX must set Tag, UsedMandantNr and DoShowAll on cardshowF before Show is called.
' LeserName50 and Get_LeserName50 both end in LeserName, which formats the reader suffix.
Option Strict Off
Option Explicit On

Partial Module DEVICE1

    Public Sub Execute_ShowCardsX(ByVal DeviceNrX As String, ByVal MandantSelected As Boolean, ByVal MandantNr As Integer, ByVal DontShowAll As Boolean)

        ' A card window that is already loaded is unloaded and pause(100) is called before its
        ' properties are set for the new selection.
        If ELS_5.cardshowF_loaded Then
            cardshowF.Unload()
            pause(100)
        End If
        ' In the shown caller, DeviceNrX is the device string built by Build_DeviceNrX from the
        ' rows ticked in selectF.
        cardshowF.Tag = DeviceNrX
        If MandantSelected Then
            cardshowF.UsedMandantNr = CStr(MandantNr)
        Else
            cardshowF.UsedMandantNr = ""
        End If

        ' DoShowAll always receives a number as text: either the fixed 7 or the Yes/No prompt's
        ' answer. In the VB runtime 7 is the value of MsgBoxResult.No.
        If (V10_VERSION And Not XXX_TRANSPONDER) Then
            cardshowF.DoShowAll = CStr(7)
        Else
            ' With client licensing and no single client chosen, the prompt is skipped and the
            ' card view gets the same value as an explicit No.
            If DontShowAll = False AndAlso MANDANTEN_VERSION AndAlso Not (MandantSelected) Then
                DontShowAll = True
            End If
            If DontShowAll Then
                cardshowF.DoShowAll = CStr(7)
            Else
                cardshowF.DoShowAll = CStr(MsgBox1(LG(342), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ""))
            End If
        End If
        cardshowF.Show()
    End Sub

    Public Function Execute_ShowCards(ByVal IsExcelSelect As Boolean, ByVal MandantSelected As Boolean, ByVal MandantNr As Integer) As Boolean
        ' IsExcelSelect: Anzeige Ausgabe Excel -> Liste ohne direkte Anzeige
        ' MandantSelected: sofern Mandanten Lizenz aktuelle Auswahl nicht ALLE
        Dim wSelect(,) As String
        Dim SelectFilter As String
        Dim wi As System.Windows.Forms.ListViewItem
        Dim k7, k3, k28 As String
        Dim DeviceTyp As CONSTS.DeviceType

        DeviceTyp.Initialize()

        Dim wFields, wOrder, DialogStr As String
        Dim ip, IconNr As Integer
        Dim anz, xnr, ix As Integer
        Dim selectOK, ManualSelected As Boolean

        Dim HdrBezeichner As String
        Dim SelSize As Integer

        HdrBezeichner = "quadalin.Devices"
        SelectFilter = ""
        k7 = ""
        ' Only the Excel path after an OK in the dialog sets the result to True. Every other exit,
        ' including a normal card view, returns False.
        Execute_ShowCards = False


        If IsExcelSelect = False Then

            If ShowMandant Then
                wFields = "MandantNr"
                ' selectOK is treated as an error flag here: True after the distinct count leaves
                ' the function at once.
                anz = Get_CountDistinctResult(HdrBezeichner, wFields, SelectFilter, selectOK)
                If selectOK Then Exit Function
                ' The client prompt appears only when the devices belong to more than one
                ' MandantNr, and cancelling it ends the function.
                If anz > 1 Then        ' nach Mandant
                    If Select_Mandant(False, MandantNr) = False Then
                        Exit Function
                    End If
                    MandantSelected = True
                End If
            End If
            ' The flag finally passed on comes only from the client licence and a non-zero
            ' MandantNr, so 0 counts as no single client.
            MandantSelected = (MANDANTEN_VERSION And MandantNr <> 0)
        End If
        HdrBezeichner = "quadalin.Devices"
        ' The total row count of quadalin.Devices becomes the row capacity of wSelect for the
        ' later read.
        anz = Get_Count(HdrBezeichner, "", 1, selectOK)
        If selectOK = False Then
            SelSize = 6
            ' Rows are read from index 1, and columns 1 to 6 follow the order of wFields below: 1
            ' DeviceNr, 2 DeviceTyp, 3 DT_Beschreibung, 4 LeserNr, 5 Beschreibung, 6
            ' Max_Transponder.
            ReDim wSelect(anz, SelSize)
            HdrBezeichner = "quadalin.VDevices"
            wFields = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,Max_Transponder"

            ' Codes in this list that have no Case in the loop, such as '20', are still read but
            ' fall into Case Else and are not listed.
            SelectFilter = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")
            MandantSelectX1(MandantNr, HdrBezeichner, SelectFilter)

            wOrder = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"

            ' A failed read drops the buffer and ends the function with False without opening the
            ' dialog.
            If ReadXRowsXFields(HdrBezeichner, wFields, SelectFilter, wOrder, SelSize, anz, wSelect, 100, xnr, selectOK, 0, 0) = False Then
                wSelect = Nothing
            Else
                With selectF
                    If IsExcelSelect Then
                        DialogStr = RemoveShortCut(splanF.cmdShow.Text) & " (Microsoft Excel)"
                    Else
                        DialogStr = LG(338) ' Geräteliste"
                    End If
                    .Text = DialogStr
                    .lvSelect.Clear(True)
                    .lblSelect.Text = LG(339)
                    .lvSelect.ColumnHeaders.Add(LG(255))
                    .lvSelect.ColumnHeaders.Add(LG(256), 140)
                    .lvSelect.ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)
                    ' The reader column is at least 80 wide and grows by 7 per character of
                    ' LeserNrLen, so a length of 14 gives 98.
                    .lvSelect.ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
                    .lvSelect.ColumnHeaders.Add(LG(196), 160)
                    .lvSelect.MultiSelect = True

                    .lvSelect.FitColumnWidth0(0, 100)
                    ' With no matching rows the user gets an information box and the dialog is not
                    ' shown.
                    If xnr = 0 Then
                        MsgBox1(LG(340), MsgBoxStyle.Information, "") '"keine Geräte gefunden")
                        wSelect = Nothing
                    Else

                        For ix = 1 To xnr
                            ' selectOK is reused here as a per-row flag: the Select Case clears it
                            ' for unknown types so the row is skipped.
                            selectOK = True
                            k3 = wSelect(ix, 2)
                            ' The item key combines DeviceTyp and DeviceNr through the D-#-#
                            ' pattern, so rows with equal descriptions still get separate keys.
                            k28 = using2S("D-#-#", k3, wSelect(ix, 1))
                            ' ip is the numeric DeviceNr, used for the per-device lookups of type
                            ' 42 and the assignment column.
                            ip = valI(wSelect(ix, 1), False)
                            Select Case k3

                                Case "11"
                                    IconNr = SEL_ICON_KNAUFZYL
                                Case "12"
                                    IconNr = SEL_ICON_STG_MFS
                                Case "13"
                                    IconNr = SEL_ICON_LESEREINHEIT
                                Case "14"
                                    IconNr = SEL_ICON_STG_V10
                                Case "15"
                                    IconNr = SEL_ICON_STG_OEM
                                Case "16"
                                    IconNr = SEL_ICON_STG_BUT
                                Case "18"
                                    IconNr = SEL_ICON_PTG_RDR

                                Case "21", "22"
                                    IconNr = SEL_ICON_BSL_PRO

                                Case "26", "2E", "2F"
                                    IconNr = SEL_ICON_STG_ACM

                                Case "32", "34", "36", "3C", "3E"
                                    IconNr = SEL_ICON_STG_ACM

                                Case "3F"
                                    IconNr = SEL_ICON_PELSAZO
                                Case "40", "41", "49", "4B", "4D", "4F"
                                    IconNr = SEL_ICON_ZYL_PRO
                                ' For type 42 the icon depends on a second type read from the
                                ' device's other data, and k7 keeps that value for formatting
                                ' column 3 below. A failed lookup ends the whole function with
                                ' False.
                                Case "42"
                                    k7 = ""
                                    If Not Get_DeviceOtherData(ip, 300, "DeviceTyp", k7, "") Then
                                        Exit Function
                                    End If
                                    Select Case k7
                                        Case "21", "22"
                                            IconNr = SEL_ICON_BSL_PRO
                                        Case "26"
                                            IconNr = SEL_ICON_STG_ACM
                                        Case "36"
                                            IconNr = SEL_ICON_STG_ACM
                                        Case "47"
                                            IconNr = SEL_ICON_ZYL_ELS_47
                                        Case "48"
                                            IconNr = SEL_ICON_ZYL_ELS_47
                                        Case "28", "29"
                                            IconNr = SEL_ICON_GUARD_28
                                        Case Else
                                            IconNr = SEL_ICON_ZYL_PRO
                                    End Select
                                Case "47", "48"
                                    IconNr = SEL_ICON_ZYL_ELS_47
                                Case "28", "29"
                                    IconNr = SEL_ICON_GUARD_28
                                Case "50", "53", "58", "5C"
                                    IconNr = SEL_ICON_ZYL_PRO
                                Case "62"
                                    IconNr = SEL_ICON_STG_ACM
                                Case "71"
                                    IconNr = SEL_ICON_BSL_PRO

                                Case "FF"
                                    IconNr = SEL_ICON_AREA

                                Case Else
                                    selectOK = False
                            End Select

                            If selectOK Then
                                ' The visible item text is Beschreibung (column 5), and the
                                ' sub-items follow the header order added above.
                                wi = .lvSelect.ListItems.Add(k28, wSelect(ix, 5), IconNr)
                                ' Column 3 is rewritten before display. Type 42 rows are formatted
                                ' with the looked-up type k7, and all others go through Check_XL
                                ' with Max_Transponder.
                                If k3 = "42" Then
                                    wSelect(ix, 3) = Format2(wSelect(ix, 3), k7)
                                Else
                                    wSelect(ix, 3) = Check_XL(k3, wSelect(ix, 3), wSelect(ix, 6))
                                End If
                                With wi
                                    .SubItems.Add(wSelect(ix, 3)) 'Leser 
                                    .SubItems.Add(wSelect(ix, 1)) 'Device NR
                                    .SubItems.Add(wSelect(ix, 4)) ' beschreibung
                                    ' DialogStr is reused here because the form caption was
                                    ' already set. A failed lookup leaves the partly filled list
                                    ' and returns False.
                                    If Not Get_ZuoDevice_TypAndDesc(ip, k3, DialogStr) Then
                                        wSelect = Nothing : Exit Function
                                    End If
                                    ' The assignment column is added only when k3 is non-empty
                                    ' after the lookup, so rows can have one sub-item fewer.
                                    If Not (k3 = "") Then .SubItems.Add(Format2(k3, DialogStr)) ' Zuordnung
                                End With

                            End If

                        Next
                        ' The buffer is released before the modal dialog, since everything needed
                        ' is now in lvSelect.
                        wSelect = Nothing
                        ScreenMousePointer = 0
                        .Width = 640
                        CenterForm(selectF, Nothing)


                        .HelpContextID = 6510

                        Dim DlgResult As DialogResult = .ShowDialog()
                        DoEvents(False)
                        If DlgResult = Windows.Forms.DialogResult.OK Then
                            k3 = ""
                            anz = 0
                            ' Build_DeviceNrX receives ManualSelected and anz along with the list
                            ' view, and k3 now holds the selected device string rather than a type
                            ' code.
                            k3 = Build_DeviceNrX(.lvSelect, ManualSelected, anz)
                            If IsExcelSelect Then
                                ' For Excel output, the device string and its count are left in
                                ' splanF's Tag properties for that form to read.
                                splanF.Tag = k3
                                splanF.cmdShow.Tag = CStr(anz)
                                Execute_ShowCards = True
                            Else
                                ' A manual selection lets the card view ask whether to show
                                ' everything, while any other selection makes it skip the prompt.
                                Execute_ShowCardsX(k3, MandantSelected, MandantNr, Not (ManualSelected))
                            End If
                        End If

                    End If
                End With
            End If
        End If

    End Function

    ''' <summary>
    ''' Builds a display name from description plus a bracketed reader part. For example, type "04",
    ''' LeserNr "3" and description "Door" give "Door [3]".
    ''' </summary>
    Public Function LeserName(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim LNDummy As String
        Select Case DeviceTyp
            Case "04", "05", "06", "07", "08", "09"
                If LeserNr = "" Then
                    LNDummy = ""
                Else
                    LNDummy = "[" & LeserNr & "]"
                End If
            Case "0A", "0B", "0E", "31", "33", "35", "3D", "FF"
                If LeserNr = "" Then
                    LNDummy = ""
                Else
                    LNDummy = "[" & LeserNr & "]"
                End If
            Case "24", "63"
                If LeserNr = "" Then
                    LNDummy = ""
                Else
                    LNDummy = "[" & LeserNr & "]"
                End If

            ' For all other types the bracket is never empty: an empty LeserNr gives "[<LG(169)>:
            ' 12]" for DeviceNr 12, otherwise the reader label and number are shown.
            Case Else
                If LeserNr = "" Then
                    LNDummy = "[" & LG(169) & ": " & CStr(DeviceNr) & "]"
                Else
                    LNDummy = "[" & leser & ": " & LeserNr & "]"
                End If
        End Select

        ' Empty parts are left out with no stray space, so a listed type with an empty LeserNr and
        ' an empty description yields "".
        If DeviceDesc = "" Then
            LeserName = LNDummy
        ElseIf LNDummy = "" Then
            LeserName = DeviceDesc
        Else
            LeserName = DeviceDesc & " " & LNDummy
        End If
    End Function
    Public Function LeserName50(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim wDeviceDesc As String
        ' The description is cut to at most 50 characters: a 70-character text passes 50 to
        ' fmStrL, while a 20-character one passes 20.
        wDeviceDesc = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 50))
        LeserName50 = LeserName(DeviceNr, LeserNr, wDeviceDesc, DeviceTyp)
    End Function
    ''' <summary>
    ''' Reads one device row and formats its name. If the read fails or finds no row, the bare
    ''' device number is returned as text.
    ''' </summary>
    Public Function Get_LeserName50(ByVal DeviceNr As Integer) As String
        Dim k, bez As String
        Dim wSelect(,) As String
        Dim n As Integer
        Dim SelSize As Integer = 3
        Dim Maxn As Integer = 1
        ReDim wSelect(Maxn, SelSize)


        bez = "quadalin.Devices"
        k = "LeserNr,Beschreibung,DeviceTyp"
        Dim selectOK As Boolean
        ' Fields land in columns 1 to 3 as LeserNr, Beschreibung, DeviceTyp, matching the
        ' LeserName50 arguments. Because of Or, both conditions are evaluated.
        If Not ReadXRowsXFields(bez, k, "where DeviceNr=" & CStr(DeviceNr), "", SelSize, Maxn, wSelect, 100, n, selectOK, 0, 0) Or n = 0 Then
            wSelect = Nothing
            Get_LeserName50 = CStr(DeviceNr)
            Exit Function
        End If
        Get_LeserName50 = LeserName50(DeviceNr, wSelect(1, 1), wSelect(1, 2), wSelect(1, 3))
        wSelect = Nothing
    End Function
    ''' <summary>
    ''' Maps a controller type to its companion reader type and looks up that reader's serial number
    ''' for the given LeserIdx. Unmapped types return True with an empty ReaderTypSNr.
    ''' </summary>
    Private Function Get_AdditionalReader(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal ReaderIdx As Integer, ByRef ReaderTypSNr As String) As Boolean
        ReaderTypSNr = ""
        Dim DeviceSerienNr As String
        Dim ZuoDeviceTyp As String
        Dim xfield, hBez, whe As String
        ' Each mapped companion type is one less in hex: 26 to 25, 32 to 31, 34 to 33, 36 to 35,
        ' 3C to 3B and 3E to 3D.
        Select Case DeviceTyp
            Case "26"
                ZuoDeviceTyp = "25"
            Case "32"
                ZuoDeviceTyp = "31"
            Case "34"
                ZuoDeviceTyp = "33"
            Case "36"
                ZuoDeviceTyp = "35"
            Case "3C"
                ZuoDeviceTyp = "3B"
            Case "3E"
                ZuoDeviceTyp = "3D"

            Case Else
                Get_AdditionalReader = True
                Exit Function
        End Select
        Dim selectOK As Boolean
        hBez = "quadalin.Device_OtherData"
        xfield = "DeviceSerienNr"
        ' The lookup is keyed by device, companion type and reader index together, so each reader
        ' slot is fetched on its own.
        whe = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(ZuoDeviceTyp)
        whe &= " and LeserIdx=" & CStr(ReaderIdx)
        DeviceSerienNr = Get_Field(hBez, xfield, whe, selectOK, False)
        ' On a successful read, a found serial is prefixed with the companion type, so type "34"
        ' with serial "A1" gives "33A1". When selectOK is True, the function returns its default
        ' False.
        If selectOK = False Then
            If Not (DeviceSerienNr = "") Then
                ReaderTypSNr = ZuoDeviceTyp & DeviceSerienNr
            End If
            Get_AdditionalReader = True
        End If
    End Function

End Module
