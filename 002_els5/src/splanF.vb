' Builds a plan in the exccom4.splan object from the database and reads an edited plan back into
' card blocks for devices. Showing runs excZeitzonen, excDevices, excStamm and excRechte in that
' order; each stage must succeed before the next, and each fills exccom1 with Zeitzonen rows,
' devices, Stamms records and per-record device rights before SchliessPlanAnzeigen is called.
' Updating reloads the Zeitzonen, registers a Clbk object, calls SchliessPlanHolen, and
' CheckSPlanForChanges turns the Clbk data into one card block per device. DeviceList, set in
' excDevices, narrows the later queries of the same run. While Frame1 is disabled, the form
' refuses to close.
Option Explicit On


Partial Friend Class splanF

	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in splanF_Shown by Create_ExcCom and used by every export and update stage; Unload
    ''' drops the reference.
    ''' </summary>
    Private exccom1 As exccom4.splan
    ''' <summary>
    ''' Holds a Clbk only while cmdUpdate_Click runs; it is registered with exccom1 and read by
    ''' CheckSPlanForChanges, and on exit its counts are reset and the reference is unregistered.
    ''' </summary>
    Private elsClbk As Object
    ''' <summary>
    ''' Timestamp returned by the last successful SchliessPlanAnzeigen, kept in the EXCCOM/Settings
    ''' store across sessions; an empty value keeps cmdUpdate disabled at startup.
    ''' </summary>
    Private SPlanDatumZeit As String
    ''' <summary>
    ''' Comma list of chosen DeviceNr values, or empty when all devices matching the type filter are
    ''' used; excStamm and excRechte append it to their WHERE clauses.
    ''' </summary>
    Private DeviceList As String
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser ' means unloading by user

    ''' <summary>
    ''' Per-record buffer for CheckSPlanForChanges: tTypSNr holds five card bytes and zeNr one
    ''' rights byte for the device being built. A StammNr left at 0 marks a record that is left out
    ''' of every device block.
    ''' </summary>
    Private Structure ttDatenType
        Dim StammNr As Integer

        Dim tTypSNr As String
        Dim zeNr As String
    End Structure

    ''' <summary>
    ''' Sets UnloadMode to ulUnload before closing; FormClosing still cancels the close if a run has
    ''' Frame1 disabled.
    ''' </summary>
    Public Overloads Sub Unload()

        If FormLoaded Then
            If exccom1 IsNot Nothing Then exccom1 = Nothing
            If elsClbk IsNot Nothing Then elsClbk = Nothing

        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()

    End Sub
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Only 0, 11 and 13 map to a cursor; any other value raises error 5 after the backing field
    ''' has already been stored.
    ''' </summary>
    Private Property MousePointer() As Integer

        Get
            MousePointer = FormMousePtr
        End Get

        Set(ByVal value As Integer)

            FormMousePtr = value

            Select Case FormMousePtr
                Case 0 'vbDefault
                    Me.Cursor = Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = Cursors.WaitCursor
                Case 13 'vbArrowHourglass
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select

        End Set
    End Property
    ''' <summary>
    ''' An empty message is skipped when the status bar text is already empty; a non-empty one gets
    ''' trailing dots and a 200 ms pause, while clearing pauses 100 ms.
    ''' </summary>
    Private Sub Sb1Text(ByVal s As String)

        If s = "" Then
            If sb1.Text = "" Then Exit Sub
            sb1.Items(0).Text = ""
            Pause(100)

        Else
            sb1.Items(0).Text = s & " " & ("..........") 'Points nicht configurierbar
            Pause(200)
        End If

    End Sub
    ''' <summary>
    ''' Returns True only if the splan object could be created; on failure the error handler shows
    ''' the library name and error text, and the result stays False, so splanF_Shown closes the
    ''' form.
    ''' </summary>
    Private Function Create_ExcCom() As Boolean

        Const ProcName As String = "Create_ExcCom"
        On Error GoTo ErrorHandler

        exccom1 = New exccom4.splan

        Create_ExcCom = True

ErrorExit:

        Exit Function

ErrorHandler:
        Dim Tstr, fname, ErrDescription As String

        ErrDescription = Err.Description
        fname = "splan"
        Tstr = "exccom4.dll"
        MsgBoxDbg(using2S(LG(851), fname, Tstr) & vbCrLf & "(" & ErrDescription & ")", MsgBoxStyle.Exclamation, "")

        Resume ErrorExit

    End Function
    ''' <summary>
    ''' Reads at most m = 32 rows of three fields and passes each as a Zeitzone to exccom1, with the
    ''' number converted to Byte. Returns False if the read fails, which stops both the show and the
    ''' update paths.
    ''' </summary>
    Private Function excZeitzonen() As Boolean

        Dim n, i As Integer

        Const m As Integer = 32
        Const t As Integer = 3

        Dim tabval(m, t) As String

        Dim tabnam, fields, where, order As String
        Dim errfield As Boolean

        tabnam = "quadalin.Zeitzonen"
        fields = "ZeitzonenNr,Beschreibung,ZeitenString"
        where = ZEITZONE1.ZE32_xwhere
        order = "order by ZeitzonenNr asc"

        ' n receives the number of rows actually read; tabval is 1-based, so rows run from 1 to n.
        If Not ReadXRowsXFields(tabnam, fields, where, order, t, m, tabval, 100, n, errfield, 0, 0) Then Exit Function

        With exccom1
            For i = 1 To n
                .SetZeitzone(CType(valB(tabval(i, 1)), Byte), tabval(i, 2), tabval(i, 3))
            Next i
        End With

        excZeitzonen = True

    End Function
    ''' <summary>
    ''' MandantNr is an output: it starts as the current mandant and may be replaced by the user's
    ''' choice, and cmdShow_Click then passes it to Get_Mandant_Desc and excStamm.
    ''' </summary>
    Private Function excDevices(ByRef MandantNr As Integer) As Boolean

        Dim i, n As Integer

        MandantNr = mandant.MandantNr

        Dim tabnam, fields, where, order As String

        Dim my_cursor As Integer
        Dim errfield, AskChecked As Boolean

        tabnam = "quadalin.Devices"
        where = ""

        ' The selection prompt appears only when more than one distinct MandantNr exists in
        ' Devices; AskChecked remembers that it was shown.
        If ShowMandant Then
            fields = "MandantNr"
            n = Get_CountDistinctResult(tabnam, fields, where, errfield)
            If errfield Then Exit Function

            If n > 1 Then
                my_cursor = ScreenMousePointer
                If Not Select_Mandant(False, MandantNr) Then Exit Function
                ScreenMousePointer = my_cursor
                AskChecked = True
            End If
        End If

        tabnam = "quadalin.Devices"
        where = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")
        MandantSelectX1(MandantNr, tabnam, where)

        Dim anz_Devices As Integer
        anz_Devices = Get_Count(tabnam, where, 1, errfield)
        If errfield Then Exit Function

        DeviceList = ""

        ' With more than 25 devices, or in any of the listed versions, the user picks devices
        ' through Execute_ShowCards, which leaves the count in cmdShow.Tag and the DeviceNr list
        ' in Me.Tag.
        If anz_Devices > 25 Or V10_VERSION Or OEM_VERSION Or BUT_VERSION Or ACM_VERSION Then
            my_cursor = ScreenMousePointer
            If Not Execute_ShowCards(True, AskChecked, MandantNr) Then Exit Function
            ScreenMousePointer = my_cursor


            Dim anz As Integer

            anz = valI(cmdShow.Tag, False)
            ' Only when the chosen count differs from the full count is the query narrowed to the
            ' chosen list; choosing every device leaves DeviceList empty, which later stages treat
            ' as no filter.
            If anz <> anz_Devices Then
                anz_Devices = anz
                DeviceList = CStr(Me.Tag)
                where = "where DeviceNr in (" & DeviceList & ")"
            End If
        End If

        Dim tabval(anz_Devices, 3) As String

        tabnam = "quadalin.Devices"
        fields = "DeviceNr,LeserNr,Beschreibung"

        Dim ordernummer As String

        order = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        If Not AskChecked Then CheckMandant = True
        ' On a failed read the function returns False and exccom1 keeps its earlier device count;
        ' on success DeviceNrAnz is set to n before SetDevice fills slots 1 to n.
        If Not ReadXRowsXFields(tabnam, fields, where, order, 3, anz_Devices, tabval, 100, n, errfield, 0, 0) Then
            Erase tabval
        Else
            With exccom1
                .DeviceNrAnz = n

                For i = 1 To n
                    ordernummer = "'" & tabval(i, 3)
                    .SetDevice(i, valI(tabval(i, 1), False), tabval(i, 2), ordernummer)
                Next i

            End With

            Erase tabval
            excDevices = True
        End If

    End Function
    ''' <summary>
    ''' The tabval size comes from an unfiltered count of all Stamms, so the filtered read always
    ''' fits. Each record is sent to exccom1 with a flag that is set when it is blocked or outside
    ''' its validity range.
    ''' </summary>
    Private Function excStamm(ByVal MandantNr As Integer) As Boolean

        Dim TabNam, Fields, Where, order As String

        TabNam = "quadalin.Stamms"

        Dim anz_stamm, i, n As Integer

        Dim errfield, excFlag As Boolean
        Dim x As Double
        Dim y As Double

        anz_stamm = Get_Count(TabNam, "", 1, errfield)
        If errfield Then Exit Function
        Dim nn As String

        Const nvs As Integer = 7

        Dim tabval(anz_stamm, nvs) As String

        Fields = "StammNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis"
        Where = STAMM1.Get_STyp_Select
        WhereOrAnd(Where)
        Where = Where & using1S("not (TransponderTyp='#')", "FF")

        ' Outside MANDANTEN_VERSION, declining the question limits the export to records that have
        ' at least one entry in Device_Rechte, further limited to DeviceList when one was chosen.
        If Not MANDANTEN_VERSION Then
            If MsgBox1(LG(342), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then
                Where = Where & using1S(" and StammNr in (select distinct StammNr from #", "quadalin.Device_Rechte")

                If DeviceList = "" Then
                    Where = Where & ")"
                Else
                    Where = Where & using1S(" where DeviceNr in (#))", DeviceList)
                End If
            End If
        End If

        MandantSelectX1(MandantNr, TabNam, Where)

        order = "order by Name,Vorname"

        If Not ReadXRowsXFields(TabNam, Fields, Where, order, nvs, anz_stamm, tabval, 100, n, errfield, 0, 0) Then
            Erase tabval
        Else
            Dim g As Double

            ' x is the current date number with the time (as formatted by str0 to width 4)
            ' appended and read back as a number; the validity check assumes DateTimeDbToDouble
            ' yields values on the same scale.
            x = Val(CStr(DateToInteger()) & str0(TimeToInteger, 4))
            ' Above 250 records, an unchecked chkStammInRows becomes Indeterminate, which
            ' cmdShow_Click and SchliessPlanAnzeigen treat as set because they test for a nonzero
            ' state.
            If n > 250 Then
                If chkStammInRows.CheckState = 0 Then chkStammInRows.CheckState = System.Windows.Forms.CheckState.Indeterminate
            End If
            With exccom1
                .StammNrAnz = n
                For i = 1 To n
                    ' Gesperrt other than "0" sets the flag at once; otherwise the flag is set
                    ' when now is before Gueltig_von or after Gueltig_bis, both bounds inclusive.
                    excFlag = (tabval(i, 5) <> "0")
                    If Not excFlag Then
                        y = DateTimeDbToDouble(tabval(i, 6))
                        g = DateTimeDbToDouble(tabval(i, 7))
                        excFlag = Not (y <= x And g >= x)
                    End If
                    nn = "'" & NameVorname(tabval(i, 3), tabval(i, 4))
                    .SetStamm(i, excFlag, valI(tabval(i, 1), False), tabval(i, 2), nn)
                Next i

            End With

            Erase tabval
            excStamm = True
        End If

    End Function
    ''' <summary>
    ''' Maps each Device_Rechte row of every exported record onto the device slot index that exccom1
    ''' already holds, storing the ZeitzonenNr as that cell's value. Rows for devices that are not
    ''' exported find no slot and are dropped.
    ''' </summary>
    Private Function excRechte() As Boolean

        ' das muss so bleiben
        Dim DeviceFilter As String = ""

        Dim TabNam, Fields, Where, order As String

        TabNam = "quadalin.Devices"
        Where = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")

        Dim errfield As Boolean
        Dim anz_Devices As Integer
        anz_Devices = Get_Count(TabNam, Where, 1, errfield)
        If errfield Then Exit Function
        ' dies muss so bleiben


        Dim anz_stamm As Integer
        Dim anz_LES_TAB As Integer
        Dim i, ii As Integer
        Dim j, jj As Integer
        Dim n As Integer
        Dim DeviceNr As Integer
        Dim LeserNr As Byte

        Dim tabval(,) As String
        Dim tabdev() As Integer

        With exccom1
            ' With no devices there is nothing to map, so the stage reports success without
            ' querying.
            anz_LES_TAB = .DeviceNrAnz
            If anz_LES_TAB = 0 Then
                excRechte = True
                Exit Function
            End If

            ' tabdev(i) holds the DeviceNr of exccom1 device slot i, so the inner loop can turn a
            ' DeviceNr into its slot index by linear search.
            ReDim tabdev(anz_LES_TAB)
            For i = 1 To anz_LES_TAB
                tabdev(i) = CType(.GetDeviceNr(i), Integer)
            Next i

            jj = 2
            ReDim tabval(anz_Devices, jj)

            TabNam = "quadalin.Device_Rechte"
            Fields = "DeviceNr,ZeitzonenNr"

            order = ""
            If DeviceList <> "" Then
                DeviceFilter = " and DeviceNr in (" & DeviceList & ")"
            End If

            Dim n2 As String
            Dim n1 As Integer
            ' n2 is built from the current status text and then filled with the percentage n1 by
            ' using1I each time it is shown.
            n2 = using1S("# ( # % )", sb1.Text)

            sb1.Text = using1I(n2, n1)

            anz_stamm = .StammNrAnz

            ' One query per record; a failed read aborts the whole stage with False after
            ' releasing both arrays.
            For i = 1 To anz_stamm
                Where = "where StammNr=" & .GetStammNr(i) & DeviceFilter
                If Not ReadXRowsXFields(TabNam, Fields, Where, order, jj, anz_Devices, tabval, 100, n, errfield, 0, 0) Then
                    Erase tabdev
                    Erase tabval

                    Exit Function
                End If

                For j = 1 To n
                    DeviceNr = valI(tabval(j, 1), False)
                    LeserNr = valB(tabval(j, 2))
                    For ii = 1 To anz_LES_TAB
                        If tabdev(ii) = DeviceNr Then
                            .SetDeviceRechte(i, ii, LeserNr)
                            Exit For
                        End If
                    Next ii
                Next j

                ' Integer percentage of records done; the status bar is rewritten only when it
                ' changes, e.g. with 3 records the values are 33, 66 and 100.
                Dim ProgressPercent As Integer = i * 100 \ anz_stamm
                If ProgressPercent <> n1 Then
                    n1 = ProgressPercent
                    sb1.Text = using1I(n2, n1)
                End If

            Next i
        End With


        Erase tabdev
        Erase tabval

        excRechte = True

    End Function
    ''' <summary>
    ''' Builds one block string per device from the plan that SchliessPlanHolen fetched into Clbk.
    ''' Each included record contributes five card bytes followed by one rights byte for that
    ''' device, always in the same record order. One Insert_CardBlock call with the empty cardblock
    ''' comes before the device loop and another after it, framing the per-device calls.
    ''' </summary>
    Private Function CheckSPlanForChanges() As Boolean

        Dim TabNam, Fields, where, sngstr As String

        Dim cardblock As CONSTS.DeviceType = Nothing
        cardblock.Initialize()

        Dim stammdaten1() As ttDatenType
        Dim karte, fehler, comst, errstr, bdnr As String
        Dim z1, z2, anz_stamm, anz_LES_TAB, StammNr As Integer
        Dim DeviceNr, pos, card_len, z, g As Integer
        Dim errfield, tagFlag1, tagFlag2 As Boolean
        Dim sp As Clbk
        sp = CType(elsClbk, Clbk)

        With sp
            ' An empty plan in either dimension counts as success with nothing written.
            If (.DeviceNrAnz = 0 Or .StammNrAnz = 0) Then
                CheckSPlanForChanges = True

            Else
                'Cancel if more than 10000 checks
                Dim nrCheck As Integer = .DeviceNrAnz * .StammNrAnz
                ' The product counts the device-record pairs; e.g. 200 devices times 60 records
                ' gives 12000, and the user may then cancel, which leaves the result False.
                If nrCheck > 10000 AndAlso MsgBox1(using1I(LG(956), nrCheck), MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel Then

                Else

                    Sb1Text(using1S(LG(861), LG(1091)))

                    TabNam = "quadalin.Stamms"
                    Fields = "TransponderTyp" & vbTab & "TransponderSNr"

                    ReDim stammdaten1(.StammNrAnz)
                    For z1 = 1 To .StammNrAnz

                        ' Defaults are NUL characters, so a skipped record still holds strings of
                        ' fixed length.
                        stammdaten1(z1).tTypSNr = StringC(CChar(vbNullChar), 5)
                        stammdaten1(z1).zeNr = StringC(CChar(vbNullChar), 1)

                        StammNr = .GetStamm(z1)
                        where = "where StammNr=" & StammNr

                        ' A failed lookup leaves with False; an empty result asks the user, where
                        ' Cancel aborts and OK skips the record with StammNr still 0.
                        karte = Get_Field(TabNam, Fields, where, errfield, False)
                        If errfield Then GoTo ErrorExit

                        If karte = "" Then

                            errstr = LG(522) & ": " & StammNr
                            If MsgBox1(using1S(LG(357), errstr), MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "") = MsgBoxResult.Cancel Then
                                GoTo ErrorExit

                            Else
                                GoTo Weiter
                            End If
                        End If
                        stammdaten1(z1).StammNr = StammNr

                        pos = 1
                        ' Reads ten hex digits as five bytes: positions 1-2 give byte 1, 3-4 byte
                        ' 2, and so on up to 9-10 for byte 5.
                        For card_len = 1 To 5

                            Mid$(stammdaten1(z1).tTypSNr, card_len, 1) = Chr(CType("&H" + Mid$(karte, pos, 2), Byte))

                            pos = pos + 2
                        Next card_len
Weiter:
                    Next z1

                    ' Any open cardreadF is unloaded before the card blocks are written.
                    If cardreadF_loaded Then
                        cardreadF.Unload()
                        Pause(100)
                    End If

                    fehler = StringMaxChars(bediener, 12) & " <Excel>"

                    If Not STAMM1.Insert_CardBlock(cardblock, False, "", fehler, True, False, Nothing) Then GoTo ErrorExit

                    anz_stamm = .StammNrAnz
                    anz_LES_TAB = .DeviceNrAnz

                    For z = 1 To anz_LES_TAB
                        DeviceNr = .GetDevice(z)
                        comst = LG(204) & ": " & DeviceNr
                        Sb1Text(comst)
                        ' g goes in as 1 and comes back 0 when no tagged device was found for this
                        ' number; the user may skip that device or cancel the whole import.
                        g = 1

                        If Not DEVICE1.Get_TaggedDevices(CStr(DeviceNr), g, tagFlag1, tagFlag2, errfield, False) Then GoTo ErrorExit

                        If g = 0 Then
                            errstr = using1S(LG(357), comst)
                            If MsgBox1(errstr, MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "") = MsgBoxResult.Cancel Then
                                GoTo ErrorExit

                            Else
                                GoTo Weiterz
                            End If
                        End If
                        sngstr = ""

                        ' Rights are read per record for device z and converted to a single
                        ' character; records with StammNr 0 are skipped here and in the following
                        ' join, so every block lists the same records in the same order.
                        For z2 = 1 To anz_stamm
                            If stammdaten1(z2).StammNr > 0 Then
                                stammdaten1(z2).zeNr = Chr(CByte(.GetDeviceRechte(z2, z)))
                            End If
                        Next z2
                        For z2 = 1 To anz_stamm
                            If stammdaten1(z2).StammNr > 0 Then
                                sngstr = sngstr & stammdaten1(z2).tTypSNr & stammdaten1(z2).zeNr
                            End If
                        Next z2
                        ' The block is written for xdevice(1), the entry that Get_TaggedDevices
                        ' filled for the current DeviceNr.
                        bdnr = DEVICE1.LeserName50(xdevice(1).DeviceNr, xdevice(1).LeserNr, xdevice(1).DeviceDesc, xdevice(1).DeviceTyp.Value) & " : "
                        Sb1Text(bdnr & LG(671))

                        If Not STAMM1.Insert_CardBlock(xdevice(1), False, sngstr, fehler, False, False, Nothing) Then
                            GoTo ErrorExit
                        End If
Weiterz:
                    Next z

                    Sb1Text("")
                    ' The closing call runs even though its result is ignored, and the function
                    ' then reports success.
                    Call STAMM1.Insert_CardBlock(cardblock, False, "", fehler, False, True, Nothing)

                    CheckSPlanForChanges = True

                End If
            End If

        End With

ErrorExit:

        Exit Function

    End Function

    Private Sub chkProtect_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkProtect.CheckStateChanged

        ' Password entry is enabled only while the box is fully checked; the label follows it.
        txtPassword.Enabled = (chkProtect.CheckState = 1)
        lblPassword.Enabled = txtPassword.Enabled

    End Sub

    ''' <summary>
    ''' Only sets the dialog result; FormClosing still refuses while a run is active.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' Runs the export stages in order and calls SchliessPlanAnzeigen only if all succeed. Every
    ''' path, including early aborts, ends at ErrorExit, which zeroes the exccom1 counts and
    ''' restores the status bar, Frame1 and cursors.
    ''' </summary>
    Private Sub cmdShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShow.Click

        With exccom1

            Me.MousePointer = 11
            ScreenMousePointer = 11
            Frame1.Enabled = False

            ' A busy spreadsheet stops the export before anything is sent.
            If ExcelBusyCheck() Then

                MsgBox1(LG(269), MsgBoxStyle.Information, "")

            Else
                Dim n As Integer
                Dim ExcelAktiv As Boolean

                ' Counts are cleared first so that no data from an earlier run is shown if a stage
                ' fails.
                .StammNrAnz = 0
                .DeviceNrAnz = 0

                .Titel = els5F.Text
                .SchliessPlanName = LG(380)
                .ZeitzonenPlanName = LG(334)

                .StammsatzID = LG(522)
                .KartenNr = karte
                .Gesperrt = LG(858)
                .GeraeteID = LG(204)
                .LeserNr = leser

                .Protect = Trim(Me.txtPassword.Text)

                .SetTage(LG(126), LG(127), LG(128), LG(129), LG(130), LG(131), LG(133) & ", " & LG(1224) & ", " & LG(132))

                .ZeitzonenNr = LG(119)

                Sb1Text(LG(334))

                If excZeitzonen() Then
                    Sb1Text(LG(67))
                    If excDevices(n) Then

                        If MANDANTEN_VERSION Then .Titel = Get_Mandant_Desc(n, ExcelAktiv) & " - " & KUNDEN_NAME
                        ' ExcelAktiv is set by Get_Mandant_Desc; when it is set the run is
                        ' aborted.
                        If ExcelAktiv Then GoTo ErrorExit

                        Sb1Text(LG(1008))

                        If excStamm(n) Then

                            ' Records in rows are refused when more than 250 devices are exported.
                            If chkStammInRows.CheckState <> 0 Then
                                If exccom1.DeviceNrAnz > 250 Then
                                    MsgBox1(LG(1093) & vbCrLf & LG(315), MsgBoxStyle.Exclamation, "")
                                    GoTo ErrorExit
                                End If
                            End If

                            Sb1Text(LG(380))

                            If excRechte() Then

                                Sb1Text(RemoveShortCut(cmdShow.Text) & " [Microsoft Excel]")

                                ' Protection uses the password only when chkProtect is fully
                                ' checked; editing is allowed only while chkEnableEdit is
                                ' unchecked.
                                If .SchliessPlanAnzeigen(chkProtect.CheckState = 1, chkEnableEdit.CheckState = 0, chkStammInRows.CheckState <> 0) Then

                                    SPlanDatumZeit = .SPlanDatumZeit
                                    ' The stored timestamp lets a later update match the edited
                                    ' plan to this export; on failure it is cleared, so cmdUpdate
                                    ' stays disabled until the next successful show.
                                    SaveSetting("EXCCOM", "Settings", "SPlanDatumZeit", SPlanDatumZeit)

                                    ' cmdUpdate.Tag holds the rights check from splanF_Load, so a
                                    ' successful show never enables it for users without full
                                    ' access.
                                    cmdUpdate.Enabled = (CStr(cmdUpdate.Tag) = "1")

                                Else
                                    SPlanDatumZeit = ""
                                    SaveSetting("EXCCOM", "Settings", "SPlanDatumZeit", "")

                                    cmdUpdate.Enabled = False

                                    Dim ErrNumber As Integer
                                    ErrNumber = .ErrNumber
                                    ' 10001 gets its own message; every other code is shown with
                                    ' its number and description.
                                    If ErrNumber = 10001 Then
                                        MsgBox1(LG(1098), MsgBoxStyle.Information, "")
                                    Else
                                        MsgBoxDbg(using1I(LG(772), ErrNumber) & vbCrLf & .ErrDescription, MsgBoxStyle.Exclamation, "")
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If

            End If

        End With

ErrorExit:
        With exccom1
            .DeviceNrAnz = 0
            .StammNrAnz = 0
        End With

        Sb1Text("")
        Me.Frame1.Enabled = True
        ScreenMousePointer = 0
        Me.MousePointer = 0

    End Sub

    ''' <summary>
    ''' Fetches the edited plan into a new Clbk and applies it through CheckSPlanForChanges. The
    ''' busy check and excZeitzonen run before the Clbk exists, so their failures jump past
    ''' ErrorExit straight to ExitUpdate.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdate.Click

        Dim UpdateRunning As Boolean

        Me.MousePointer = 11
        ScreenMousePointer = 11

        Me.Frame1.Enabled = False

        If ExcelBusyCheck() Then

            BeepZ()
            MsgBox1(LG(269), MsgBoxStyle.Information, "")
            GoTo ExitUpdate
        End If

        If Not excZeitzonen() Then GoTo ExitUpdate

        With exccom1

            elsClbk = New Clbk
            .SetCallBackObject(elsClbk)

            .SchliessPlanName = LG(380)

            Dim s As String

            s = LG(862)
            Dim c As String
            c = "DOM ELS5"

            Dim ret As Boolean
            Dim news As String

Update:

            Sb1Text(LG(1078))

            ' The stored SPlanDatumZeit from the last show is sent so that exccom1 can compare the
            ' fetched plan with it.
            ret = .SchliessPlanHolen(SPlanDatumZeit, s, c, MAX_LESER, MAX_PERSON)
            Sb1Text("")

            If ret Then
                ' IsInsertFromExcel stays True only while the card blocks are written.
                IsInsertFromExcel = True

                UpdateRunning = CheckSPlanForChanges()
                Sb1Text("")

                IsInsertFromExcel = False

                GoTo ErrorExit

            Else
                Dim ErrNumber As Integer
                ErrNumber = .ErrNumber
                Select Case ErrNumber
                    Case 10011 'Keine Änderung
                        MsgBox1(LG(857), MsgBoxStyle.Information, "")

                    Case 10012 ' SchliessPlan noch nicht freigegeben
                        MsgBox1(LG(1095), MsgBoxStyle.Information, "")

                    Case 10013 'OpenAdminFile in ExcelAddin fehlgeschlagen"
                        MsgBox1(LG(1096), MsgBoxStyle.Information, "")

                    Case 10014 'Callback exists not
                        MsgBoxDbg("<Callback-Object not found in EXCCOM>", MsgBoxStyle.Critical, "")

                    Case 10015 'Excel aktiv
                        GoTo ErrorExit

                    Case 10020 'szwnvefeld numer sperren->stammnr->gesperrt darf nur 0 oder 1 sein!
                        MsgBox1(LG(1094), MsgBoxStyle.Information, "")

                    Case 10009 'SchliessplanDatumZeit besonders
                        MsgBox1(LG(1097) & vbCrLf & LG(859), MsgBoxStyle.Information, "")
                        GoTo ErrorExit

                    ' The description carries a different timestamp; if the user accepts it, it is
                    ' stored and the fetch is repeated with it.
                    Case 10010
                        news = .ErrDescription
                        If MsgBox1(using1S(LG(1099), news) & vbCrLf & LG(860) & vbCrLf & vbCrLf & LG(1100), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then GoTo ErrorExit

                        SPlanDatumZeit = news
                        SaveSetting("EXCCOM", "Settings", "SPlanDatumZeit", SPlanDatumZeit)

                        GoTo Update

                    Case Else
                        MsgBoxDbg(using1I(LG(772), ErrNumber) & vbCrLf & .ErrDescription, MsgBoxStyle.Exclamation, "")

                End Select

            End If

        End With

' Reached only after the Clbk was created; its counts are zeroed and an empty reference is
' registered with exccom1 before elsClbk is released.
ErrorExit:

        With exccom1
            With CType(elsClbk, Clbk) ' as Clbk
                .DeviceNrAnz = 0
                .StammNrAnz = 0
            End With

            elsClbk = Nothing
            .SetCallBackObject(elsClbk)
        End With

ExitUpdate:

        Me.Frame1.Enabled = True
        ScreenMousePointer = 0
        Me.MousePointer = 0

        ' After a successful import, a cardreadF marked "ok" is shown and this dialog closes with
        ' Cancel.
        If UpdateRunning Then ' need for Exit and showing CardReadF
            If cardreadF_loaded AndAlso CStr(cardreadF.Tag) = "ok" Then
                cardreadF.Show()
                UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End If

    End Sub

    Private Sub splanF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        ' F1 opens help only when no modifier key is held.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub ' Shift, Ctrl or Alt pressed. Do nothing.

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(6560)

                Exit Sub
            Case Else
                ' Do nothing

        End Select

    End Sub

    ''' <summary>
    ''' Creates the splan object; if that fails the form closes at once. cmdUpdate needs both full
    ''' access, as recorded in its Tag, and a timestamp saved by an earlier show.
    ''' </summary>
    Private Sub splanF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

        Me.MousePointer = 11

        Me.Refresh()

        If Not Create_ExcCom() Then
            Me.Close()
            Exit Sub
        End If

        SPlanDatumZeit = GetSetting("EXCCOM", "Settings", "SPlanDatumZeit", "")

        Me.cmdShow.Enabled = True
        Me.cmdUpdate.Enabled = (CStr(cmdUpdate.Tag) = "1") And (SPlanDatumZeit <> "")

        Me.MousePointer = 0
        els5F.MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub
    Private FormLoaded As Boolean

    ''' <summary>
    ''' FormLoaded guards against running setup twice and is cleared in splanF_Disposed; Unload also
    ''' checks it before dropping its references.
    ''' </summary>
    Private Sub splanF_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If FormLoaded Then Exit Sub

        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.CenterToParent()

        Me.Text = RemoveShortCut(els5F.mExcCom_ShowCards.Text)

        chkStammInRows.Text = LG(853)
        chkEnableEdit.Text = LG(854)

        ' The Tag keeps this rights result, so later code can re-enable cmdUpdate without checking
        ' the rights again.
        Me.cmdUpdate.Enabled = (ZUGRIFFSRECHT(ZGR_CARDDEV) = ACCESS_ALL)
        Me.cmdUpdate.Tag = CBoolToAbsS(Me.cmdUpdate.Enabled)

        chkEnableEdit.Enabled = Me.cmdUpdate.Enabled
        If Not chkEnableEdit.Enabled Then chkEnableEdit.CheckState = 0

        chkProtect.Text = LG(855)
        ' Password protection is offered only to a DBA who may also edit; otherwise a fixed
        ' password is used and its controls stay disabled.
        chkProtect.Enabled = UserIsDBA And chkEnableEdit.Enabled
        If chkProtect.Enabled Then

            Me.txtPassword.Text = kennwort
        Else
            Me.txtPassword.Text = "2197"
            Me.txtPassword.Enabled = False
            Me.lblPassword.Enabled = False

        End If
        Me.lblPassword.Text = LG(4)

        cmdShow.Text = LG(1092)
        cmdUpdate.Text = LG(856)
        cmdEsc.Text = LG(6)

    End Sub

    Private Sub splanF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Frame1 is disabled for the whole of a show or update run, so closing is refused with a
        ' beep until the run has finished.
        If Me.Frame1.Enabled = False Then
            BeepZ()
            eventArgs.Cancel = True
            Exit Sub
        End If

    End Sub

    Private Sub splanF_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

End Class
