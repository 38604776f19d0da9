' Lets the user choose one or more devices for programming, or takes a single device passed in by
' number, type and description, and hands the result to Execute_ProgdevX. In interactive mode it
' reads the active devices into a two-dimensional array, fills the selectF list with one item per
' device of a known type, and shows the dialog. It then tallies the selection by device-type
' family and rejects mixes that are not allowed, returning to the dialog each time. Devices of
' types 04–09 go through a separate mode check that may open handheldF instead. Before the final
' call it configures progselF with the per-family counts.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Module DEVICE1

    ''' <summary>
    ''' Empty DeviceNrX selects the interactive path; otherwise the three parameters describe
    ''' exactly one device and no dialog is shown. Every cancel, declined question or failed lookup
    ''' jumps to ReadProgDevError1, which ends the sub without calling Execute_ProgdevX.
    ''' </summary>
    Public Sub Execute_Progdev(Optional ByVal DeviceNrX As String = "", Optional ByVal DeviceTypX As String = "", _
                               Optional ByVal DeviceDescX As String = "")

        Dim cnt1 As Integer
        Dim Fld(,) As String
        Dim FldNames As String
        Dim Where1 As String
        Dim orderBy As String
        Dim tCnt As Integer
        Dim r1 As Integer
        ' Number of selected devices of types 04–09; more than one, or any mix with other types,
        ' sends the user back to the dialog.
        Dim DevCntX As Integer
        ' Number of selected devices other than types 04–09; the family counters and ZlI are
        ' subtracted from it later.
        Dim DeviceCnt As Integer

        Dim DeviceNrS As String
        Dim DeviceDescS As String
        Dim ItemText As String
        Dim DeviceTypL As String = ""
        Dim hhTypL As String = ""
        Dim msgX As String
        Dim txt1 As String = ""

        Dim anzX As Integer
        Dim modus As Integer
        Dim iconIndex As Integer
        ' Number of selected 0A/0B devices, which are collected in selectF.lvX instead of in
        ' DeviceNrS.
        Dim ZlI As Integer
        Dim plusCnt As Integer
        Dim selCnt As Integer
        Dim xCnt As Integer
        Dim butlerCnt As Integer
        Dim eplCnt As Integer
        Dim accessCnt As Integer
        Dim cpptCnt2 As Integer
        Dim otherDevNr As Integer
        Dim deviceMandant As Integer
        Dim handheldNr As Integer
        Dim xR As Double
        Dim eR As Double
        Dim xErr As Boolean
        Dim xReload As Boolean
        Dim xferr1 As Boolean
        Dim XLSelected As Boolean
        Dim DeviceSummary As Boolean
        Dim buAllowed As Boolean
        Dim wlAllowed As Boolean
        Dim Bit1InUse As Boolean
        Dim ELSVT_Selected As Boolean
        Dim XlFlag As Boolean
        Dim hhDeleted As Boolean
        Dim ListItemX As ListViewItem
        Dim resx As DialogResult

        ' Direct path: one device is given, so the family counters are set just as the selection
        ' loop would set them for a single item. Type 12, for example, gives plusCnt=1 and
        ' DeviceCnt=1, which becomes 0 after the subtraction before SelectProgOptions.
        If DeviceNrX <> "" Then
            DeviceNrS = DeviceNrX
            DeviceTypL = DeviceTypX
            DeviceDescS = DeviceDescX
            Select Case DeviceTypL

                Case "04", "05", "06", "07", "08", "09"
                    XLSelected = (DeviceTypL = "08" Or DeviceTypL = "09")
                    DevCntX = 1
                Case "12"
                    plusCnt = 1
                Case "15", "32", "34", "36", "3C", "3E", "3F"
                    XLSelected = True
                    xCnt = 1
                Case "16"
                    XLSelected = True
                    butlerCnt = 1
                Case "21", "22"
                    XLSelected = True
                    cpptCnt2 = 1
                Case "40", "41", "42", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                    XLSelected = True
                    cpptCnt2 = 1
                Case "26", "2E", "2F"
                    XLSelected = True
                    accessCnt = 1
                Case Else
                    DeviceCnt = 1
            End Select
            ' Types 04–09 leave DeviceCnt at 0, so the single-device checks further down treat the
            ' device as a DevCntX device. Every other type counts as one device.
            If DevCntX = 0 Then DeviceCnt = 1

        Else

            ' The device count only sizes the array; the number of rows actually read comes back
            ' in anzX. A failed count exits before anything is shown.
            tCnt = ELS_5.Get_Count("quadalin.Devices", "", 1, xErr)
            If xErr Then Exit Sub
            r1 = 7
            ' The array is indexed from 1 in both dimensions: rows 1..anzX and fields 1..7, in the
            ' order of FldNames.
            ReDim Fld(tCnt, r1)

            ' Field positions used below are 1 DeviceNr, 2 DeviceTyp, 3 DT_Beschreibung, 4
            ' LeserNr, 5 Beschreibung and 7 Max_Transponder.
            FldNames = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,MandantNr,Max_Transponder"
            ' Only rows with status 1 are read, and the listed device types are excluded. using1S
            ' puts the quoted type list in place of the #.
            Where1 = using1S("where status=1 and not (DeviceTyp in (#))", "'0E','25','31','33','35','3B','3D','63'")
            orderBy = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
            ELS_5.CheckMandant = True
            xferr1 = ELS_5.ReadXRowsXFields("quadalin.VDevices", FldNames, Where1, orderBy, r1, tCnt, Fld, 100, _
                                            anzX, xReload, 0, 0)
            ' A False result from the read ends the sub before the dialog is touched.
            If Not xferr1 Then
                Fld = Nothing
                Return
            End If

            With selectF
                .Text = LG(322)
                .lblSelect.Text = LG(323)
                .lvSelect.Clear(True)
                .lvSelect.ColumnHeaders.Add(LG(255), 125)                 'device typ
                .lvSelect.ColumnHeaders.Add(LG(256), 140)                 'device descriptor
                .lvSelect.ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)   'device nr.
                ' The reader-number column is at least 80 wide and grows by 7 per character of
                ' LeserNrLen.
                .lvSelect.ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
                .lvSelect.MultiSelect = True
                .lvSelect.FitColumnWidth0(0, 125)
            End With

            ' With no rows read, an information message is shown and the sub returns without
            ' opening the dialog.
            If anzX = 0 Then
                msgX = LG(312)
                MsgBox1(msgX, MsgBoxStyle.Information, "")
                Fld = Nothing
                Return                                                  'no device
            End If

            tCnt = anzX
            For cnt1 = 1 To tCnt
                DeviceTypL = Fld(cnt1, 2)                               'device type
                DeviceNrS = Fld(cnt1, 1)                                'device number
                DeviceDescS = Fld(cnt1, 5)
                ' The item name has the form D-type-number, for example "D-12-305". The selection
                ' loops rely on this when they read the type with Mid(name, 3, 2), giving "12",
                ' and the number with Mid(name, 6), giving "305". This only works if the type code
                ' is exactly two characters.
                ItemText = using2S("D-#-#", DeviceTypL, DeviceNrS)
                ' xferr1 is reused here as a per-row flag; the Case Else below clears it so that
                ' rows of unlisted types get no list item.
                xferr1 = True

                Select Case DeviceTypL
                    Case "04", "05", "06", "07"
                        iconIndex = 4
                    Case "08", "09"
                        iconIndex = 18
                    Case "0A", "0B"
                        iconIndex = 7
                    Case "11"
                        iconIndex = 3
                    Case "12"
                        iconIndex = 6
                    Case "13"
                        iconIndex = 10
                    Case "14"
                        iconIndex = 11
                    Case "15"
                        iconIndex = 17
                    Case "16"
                        iconIndex = 19
                    Case "18"
                        iconIndex = 24
                    Case "21", "22"
                        iconIndex = 35
                    Case "32", "34", "36", "3C", "3E"
                        iconIndex = 30
                    Case "3F"
                        iconIndex = 34
                    Case "40", "41", "49", "4B", "4D", "4F"
                        iconIndex = 33
                    Case "42"
                        ' For type 42 the icon depends on the DeviceTyp of the linked device,
                        ' fetched into txt1. If that lookup fails, the whole sub ends.
                        otherDevNr = ValI(Fld(cnt1, 1), False)
                        txt1 = ""

                        If Not Get_DeviceOtherData(otherDevNr, 300, "DeviceTyp", txt1, "") Then
                            GoTo ReadProgDevError1
                        End If
                        Select Case txt1
                            Case "21", "22"
                                iconIndex = 35
                            Case "26"
                                iconIndex = 30
                            Case "36"
                                iconIndex = 30
                            Case "47"
                                iconIndex = 37
                            Case "48"
                                iconIndex = 37
                            Case "28", "29"
                                iconIndex = 39
                            Case Else
                                iconIndex = 33
                        End Select
                    Case "47", "48"
                        iconIndex = 37
                    Case "28", "29"
                        iconIndex = 39
                    Case "50", "53", "58", "5C"
                        iconIndex = 33
                    Case "26", "2E", "2F", "62"
                        iconIndex = 30
                    Case "71"
                        iconIndex = 35
                    Case Else
                        xferr1 = False
                End Select
                If xferr1 Then

                    ' The name argument is read back later through .Name for the type and number.
                    ' The description becomes the item text, which the selection loops show as
                    ' <text>.
                    ListItemX = selectF.lvSelect.ListItems.Add(ItemText, DeviceDescS, iconIndex)

                    If DeviceTypL = "42" Then
                        ' txt1 still holds the linked device type from the lookup above, because
                        ' this branch runs only for type 42 rows.
                        Fld(cnt1, 3) = Format2(Fld(cnt1, 3), txt1)
                    Else
                        ' The shown type description is passed through Check_XL together with the
                        ' row's type and Max_Transponder value.
                        Fld(cnt1, 3) = Check_XL(DeviceTypL, Fld(cnt1, 3), Fld(cnt1, 7))
                    End If
                    ListItemX.SubItems.Add(Fld(cnt1, 3))

                    ListItemX.SubItems.Add(DeviceNrS)
                    ListItemX.SubItems.Add(Fld(cnt1, 4))
                End If
            Next cnt1
            ' The array is released once the list is filled; from here on, everything is read back
            ' from the list items.
            Fld = Nothing

            ' A single row with icon 4 (types 04–07) is preselected and the dialog is skipped,
            ' unless ShowMandant is set. iconIndex still holds the value from the only loop pass.
            If anzX = 1 Then
                If iconIndex = 4 Then
                    If Not ShowMandant Then
                        selectF.lvSelect.ListItems(0).Selected = True
                        GoTo showORedit
                    End If
                End If
            End If

' Every failed combination check jumps back here, so the dialog is shown again with the user's
' previous choice.
TryAgain:
            ' lvX is filled again on each pass with the 0A/0B numbers, so leftovers from an
            ' earlier pass are cleared first.
            If selectF.lvX.ListItems.Count > 0 Then selectF.lvX.Clear(False)
            selectF.Width = CPixelsX(8400)
            CenterForm(selectF, Nothing)
            selectF.HelpContextID = 6110

            resx = selectF.ShowDialog()
            DoEvents(False)
            ' Any result other than OK, such as closing or cancelling the dialog, ends the sub.
            If resx <> DialogResult.OK Then
                GoTo ReadProgDevError1
            End If
showORedit:

            ' All counters are reset because this block runs again after each return to TryAgain.
            DevCntX = 0
            ZlI = 0
            DeviceCnt = 0
            XLSelected = False
            DeviceSummary = False
            DeviceNrS = ""
            DeviceDescS = ""
            plusCnt = 0
            selCnt = 0
            xCnt = 0
            butlerCnt = 0
            eplCnt = 0
            accessCnt = 0
            cpptCnt2 = 0
            With selectF.lvSelect
                ' In online mode, the selected devices other than types 04–09 are first listed for
                ' a yes/no confirmation. The first three texts are joined with ", " and a fourth
                ' adds ", ....."; further ones add nothing. With five selected, the list is "A, B,
                ' C, .....".
                If ELSLINE_ONLINE2 Then
                    For cnt1 = 0 To .ListItems.Count - 1
                        If .ListItems(cnt1).Selected = True Then
                            DeviceTypL = Mid(.ListItems(cnt1).Name, 3, 2)

                            Select Case DeviceTypL

                                Case "04", "05", "06", "07", "08", "09"

                                Case Else
                                    incrI(DeviceCnt, 1)
                                    Select Case DeviceCnt
                                        Case 1
                                            DeviceNrS = .ListItems(cnt1).Text()

                                        Case 2, 3
                                            DeviceNrS = DeviceNrS & ", " & .ListItems(cnt1).Text()
                                        Case 4
                                            DeviceNrS = DeviceNrS & ", ....."

                                    End Select

                            End Select

                        End If
                    Next cnt1

                    If DeviceCnt > 0 Then
                        msgX = using1S(LG(1294), DeviceNrS)
                        If MsgBox1(msgX, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") _
                        <> MsgBoxResult.Yes Then
                            GoTo ReadProgDevError1
                        End If
                        ' The confirmation text and count are cleared so that the second loop
                        ' starts from empty values.
                        DeviceNrS = ""
                        DeviceCnt = 0

                    End If
                End If

                ' Second pass: builds DeviceNrS and DeviceDescS and counts each selected item by
                ' type family.
                For cnt1 = 0 To .ListItems.Count - 1
                    If .ListItems(cnt1).Selected = True Then
                        DeviceTypL = Mid(.ListItems(cnt1).Name, 3, 2)

                        Select Case DeviceTypL

                            Case "04", "05", "06", "07", "08", "09"
                                ' Each 04–09 item overwrites DeviceNrS with its own number. hhTypL
                                ' keeps its type, because DeviceTypL is changed again by later
                                ' items.
                                DeviceNrS = Mid(.ListItems(cnt1).Name, 6)
                                DeviceDescS = "<" & .ListItems(cnt1).Text() & ">"
                                DevCntX += 1
                                hhTypL = DeviceTypL

                            Case Else
                                If ELSLINE_ONLINE2 Then
                                    ' In online mode, each device that is not of types 04–09 gets
                                    ' a PR command at once and is not counted. The transaction is
                                    ' settled after the loop.
                                    ONLINE.Send_OnlineCmd("PR", ValI(Mid(.ListItems(cnt1).Name, 6), False), 0, "null", False, 0, False)
                                    DeviceSummary = True
                                Else
                                    Select Case DeviceTypL

                                        Case "0A", "0B"
                                            ' 0A/0B numbers are zero-padded to eight digits, for
                                            ' example 42 becomes 00000042, and go into lvX instead
                                            ' of DeviceNrS.
                                            ItemText = str0(ValI(Mid(.ListItems(cnt1).Name, 6), False), 8)
                                            selectF.lvX.ListItems.Add(ItemText)
                                            incrI(ZlI, 1)

                                        Case Else
                                            ' All other device numbers are collected as a
                                            ' comma-separated list without spaces, for example
                                            ' "305,306".
                                            If DeviceNrS <> "" Then DeviceNrS = DeviceNrS & ","
                                            DeviceNrS = DeviceNrS & Mid(.ListItems(cnt1).Name, 6)

                                    End Select
                                    incrI(DeviceCnt, 1)

                                    Select Case DeviceTypL
                                        Case "12"
                                            incrI(plusCnt, 1)
                                        Case "14"
                                            incrI(selCnt, 1)
                                        Case "15"
                                            XLSelected = True
                                            incrI(xCnt, 1)
                                        Case "16"
                                            XLSelected = True
                                            incrI(butlerCnt, 1)
                                        Case "18"
                                            incrI(eplCnt, 1)
                                        Case "21", "22"
                                            XLSelected = True
                                            incrI(cpptCnt2, 1)
                                        Case "26", "2E", "2F"
                                            XLSelected = True
                                            incrI(accessCnt, 1)
                                        Case "32", "34", "36", "3C", "3E", "3F"
                                            XLSelected = True
                                            incrI(accessCnt, 1)
                                        Case "40", "41", "42", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                                            XLSelected = True
                                            incrI(cpptCnt2, 1)
                                        Case Else

                                    End Select

                                    msgX = .ListItems(cnt1).Text()
                                    ' The description is kept short. A new <text> is added only
                                    ' while the combined length stays under 48. After that, ",
                                    ' <...>" is added for each further item as long as the string
                                    ' is still shorter than 44.
                                    If DeviceDescS = "" Then
                                        DeviceDescS = "<" & msgX & ">"
                                    Else
                                        If Len(DeviceDescS & msgX) < 48 Then
                                            DeviceDescS = DeviceDescS & ", <" & msgX & ">"
                                        Else
                                            If Len(DeviceDescS) < 44 Then
                                                DeviceDescS = DeviceDescS & ", <...>"
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                Next cnt1
            End With

            ' If online commands were sent, they are committed. When no 04–09 device was selected,
            ' the sub waits one second and ends. A failed commit is rolled back and also ends the
            ' sub.
            If DeviceSummary Then
                If Commit() Then
                    If DevCntX = 0 Then
                        pause(1000)
                        Return
                    End If
                Else
                    Rollback()
                    Return
                End If
            End If

            ' A 04–09 device must be selected alone. If other devices are selected too, or two
            ' 04–09 devices, a warning is shown and the dialog opens again.
            If DevCntX > 0 Then
                msgX = ""
                If DeviceCnt > 0 Then
                    msgX = LG(324)
                Else
                    If DevCntX > 1 Then msgX = LG(314)
                End If

                If msgX <> "" Then
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain

                End If
                ' DeviceTypL holds the type of the last selected item, so it is set back to the
                ' remembered 04–09 type.
                DeviceTypL = hhTypL
                XLSelected = (DeviceTypL = "08" Or DeviceTypL = "09")
            End If
            ' 0A/0B devices are left out of the mix checks below. Two 0A items plus one 14 item
            ' give DeviceCnt 3 − 2 = 1, which equals selCnt, so that selection passes.
            decrI(DeviceCnt, ZlI)

            ' Each family check rejects a selection that contains other devices as well: a count
            ' above the family's own count means other types are present.
            If selCnt > 0 Then
                If DeviceCnt > selCnt Then
                    DeviceTypL = "ELS-V"
                    msgX = using1S(LG(1064), DeviceTypL)
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain
                End If
            End If
            If xCnt > 0 Then
                If DeviceCnt > xCnt Then
                    DeviceTypL = "ELS-P"
                    msgX = using1S(LG(1064), DeviceTypL)
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain
                End If
            End If
            If butlerCnt > 0 Then
                If DeviceCnt > butlerCnt Then
                    DeviceTypL = "DOM butler"
                    msgX = using1S(LG(1064), DeviceTypL)
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain
                Else
                    ' Two butler devices fail even when nothing else is selected, so only a single
                    ' butler device gets past this block.
                    If butlerCnt > 1 Then
                        DeviceTypL = "DOM butler"
                        msgX = using1S(LG(1063), DeviceTypL)
                        msgX = msgX & vbNewLine & LG(315)
                        MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                        GoTo TryAgain
                    End If
                End If
            End If
            If eplCnt > 0 Then
                If DeviceCnt > eplCnt Then
                    DeviceTypL = "Pentagon"
                    msgX = using1S(LG(1064), DeviceTypL)
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain
                End If
            End If
            If accessCnt > 0 Then
                If DeviceCnt > accessCnt Then
                    DeviceTypL = "DOM AccessManager"
                    msgX = using1S(LG(1064), DeviceTypL)
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain
                End If
            End If
            ' A device of the cpptCnt2 family must be the only selected device. The warning lists
            ' column 3 of the selected items.
            If cpptCnt2 > 0 Then
                If DeviceCnt > 1 Then
                    DeviceDescS = selectF.lvSelect.SelectedItemsString(3, ",")
                    msgX = Format2(LG(322), DeviceDescS)
                    msgX = msgX & vbNewLine & LG(315)
                    MsgBox1(msgX, MsgBoxStyle.Exclamation, "")
                    GoTo TryAgain
                End If
            End If
        End If

        ' These defaults apply to every path; only the single 04–09 branch below changes them.
        buAllowed = True
        wlAllowed = False
        With progselF
            .frmSelect.Text = LG(325) & " " & DeviceDescS

            If DevCntX > 0 Then
                .Text = LG(326)
                ' Here DeviceNrS holds the one 04–09 device number, set either from the parameter
                ' or by the selection loop.
                handheldNr = ValI(DeviceNrS, False)

                If MANDANTEN_VERSION Then
                    deviceMandant = Get_Device_Mandant(handheldNr, xErr)
                    If xErr Then GoTo ReadProgDevError1
                End If
                Bit1InUse = (DeviceTypL = "04" Or DeviceTypL = "05")
                ELSVT_Selected = (DeviceTypL = "06" Or DeviceTypL = "07")
                XlFlag = (DeviceTypL = "08" Or DeviceTypL = "09")
                ' With area assignment, types 06–09, or a selected mandant while the device has
                ' none, a new program is always created (modus 0). In that case buAllowed is off,
                ' and wlAllowed depends on whether the type is 04/05 or 08/09.
                If USE_AREA_ZUO Or ELSVT_Selected Or XlFlag Or (MANDANTEN_VERSION And mandant.MandantSelected And deviceMandant = 0) Then
                    buAllowed = False
                    wlAllowed = Bit1InUse Or XlFlag
                    modus = 0          'create Progdev
                Else
                    hhDeleted = GetHhDeletedFlag(handheldNr, xErr)
                    If xErr Then GoTo ReadProgDevError1
                    ' A device with the deleted flag also gets modus 0. Otherwise modus is the
                    ' device's HandheldCmd count, taken after the three Check_Stamm calls.
                    If hhDeleted Then
                        wlAllowed = True
                        modus = 0          'create Progdev
                    Else
                        Check_StammGueltigVon()
                        Check_StammGueltigBis()
                        Check_StammGueltigX()
                        wlAllowed = True
                        modus = Get_HandheldCmdCount(handheldNr, xErr)
                        If xErr Then GoTo ReadProgDevError1
                    End If
                End If

                ' With more than one queued command, the user is asked how to go on. Extra text is
                ' added when the latest Device_Zuordnung change is newer than the oldest queued
                ' command date.
                If modus > 1 Then
                    msgX = using2S(LG(327), DeviceDescS, CStr(modus)) & vbNewLine
                    msgX = msgX & LG(328)
                    FldNames = "max(LetzteAenderung_am)"
                    Where1 = "where HandheldNr=" & CStr(handheldNr)
                    xR = DateTimeDbToDouble(ELS_5.Get_Field("quadalin.Device_Zuordnung", FldNames, Where1, xErr, False))
                    If xErr Then GoTo ReadProgDevError1
                    FldNames = "min(Datum)"
                    eR = DateTimeDbToDouble(ELS_5.Get_Field("quadalin.HandheldCmd", FldNames, Where1, xErr, False))
                    If xErr Then GoTo ReadProgDevError1

                    If xR > eR Then
                        msgX = msgX & vbNewLine & vbNewLine
                        msgX = msgX & LG(329) & " "
                        msgX = msgX & LG(330) & " "
                        msgX = msgX & LG(331)
                    End If
                    Select Case MsgBox1(msgX, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "")
                        Case MsgBoxResult.Yes
                            Check_StammGueltigVon()
                            Check_StammGueltigBis()
                            Check_StammGueltigX()
                            ' An already loaded handheldF is unloaded first, so the new Tag and
                            ' caption take effect on a fresh form. This branch returns without
                            ' calling Execute_ProgdevX.
                            If handheldF_loaded Then handheldF.Unload()
                            handheldF.Tag = DeviceNrS
                            handheldF.Text = LG(332) & " " & DeviceDescS
                            handheldF.ShowDialog()
                            DoEvents(False)
                            Return
                        Case MsgBoxResult.No
                            ' No continues with programming and turns wlAllowed on; Cancel ends
                            ' the sub.
                            wlAllowed = True
                        Case Else
                            GoTo ReadProgDevError1
                    End Select
                End If
            Else
                .Text = LG(322)

            End If


            ' Check boxes 3 and 4 appear only for a single 04–09 device outside the V10 version,
            ' and both start checked exactly when wlAllowed is set.
            If Not V10_VERSION And DevCntX > 0 Then
                If buAllowed Or wlAllowed Then
                    .chkSelect(3).Visible = True
                    .chkSelect(3).CheckState = CCheckBoxState(CBoolToAbsI(wlAllowed))
                    .chkSelect(3).Enabled = True
                    .chkSelect(4).Visible = True
                    .chkSelect(4).CheckState = CCheckBoxState(CBoolToAbsI(wlAllowed))
                    .chkSelect(4).Enabled = True
                End If
            End If

            ' After this, DeviceCnt counts only devices outside the named families. For a single
            ' type 15 device it is 1 − 1 = 0, and SelectProgOptions gets 0, 0, 1, 0, 0 and True.
            decrI(DeviceCnt, plusCnt + xCnt + butlerCnt + accessCnt + cpptCnt2)
            .SelectProgOptions(DeviceCnt, plusCnt, xCnt + accessCnt, butlerCnt, cpptCnt2, XLSelected)
        End With
        ' DeviceNrS holds either the single device number or the comma list built in the selection
        ' loop.
        Execute_ProgdevX(DeviceNrS)
        Return

' Shared exit for cancel and lookup failures; nothing is undone here.
ReadProgDevError1:
    End Sub

End Module
