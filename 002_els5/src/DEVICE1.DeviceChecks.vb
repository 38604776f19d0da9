' Module helpers for devices: list, count and journal the entries of the shared 1-based xdevice
' array whose DeviceTypDesc is "ok", show a check-list dialog for choosing which hand-held data to
' delete, and look up or update rows in quadalin.Devices and quadalin.Device_OtherData. The three
' xdevice helpers all apply the same "ok" filter over slots 1 to TaggedDevices, so their counts
' and lists agree. The database functions report read failures through a ByRef DbError flag, or
' through a False result where no flag is passed, so callers must check the flag as well as the
' result.
Option Strict Off
Option Explicit On


Partial Module DEVICE1

    ''' <summary>
    ''' Joins DeviceDesc of at most three "ok" devices, then adds ", ..." at the fourth and stops;
    ''' five ok devices A to E give "&lt;A, B, C, ...&gt;" plus a newline, and none give "&lt;&gt;".
    ''' </summary>
    Public Function Build_xxDev(ByVal TaggedDevices As Integer) As String
        'baut eine Gerätebezeichnung mit allen angemeldeten Geräten (für FUNK-Gruppe)
        Dim lcDeviceDesc As String = ""
        Dim xcounter As Integer
        Dim x As Integer
        For x = 1 To TaggedDevices
            If xdevice(x).DeviceTypDesc = "ok" Then
                xcounter = xcounter + 1
                If xcounter = 4 Then
                    lcDeviceDesc = lcDeviceDesc & ", ..."
                    Exit For
                Else
                    If lcDeviceDesc <> "" Then
                        lcDeviceDesc = lcDeviceDesc & ", "
                    End If
                    lcDeviceDesc = lcDeviceDesc & xdevice(x).DeviceDesc
                End If
            End If
        Next x
        Build_xxDev = "<" & lcDeviceDesc & ">" & vbNewLine
    End Function

    ''' <summary>
    ''' Counts with the same "ok" test as Build_xxDev and Journalize_Ok_Devices.
    ''' </summary>
    Public Function Get_Ok_Devices(ByVal TaggedDevices As Integer) As Integer
        'Anzahl der im Journal zu beurkundneden Handheld/Tischleser
        Dim x As Integer
        Dim xcounter As Integer
        For x = 1 To TaggedDevices
            If xdevice(x).DeviceTypDesc = "ok" Then
                xcounter = xcounter + 1
            End If
        Next x
        Get_Ok_Devices = xcounter
    End Function

    ''' <summary>
    ''' Writes one journal line per "ok" device and clears its program flag; returns True only if at
    ''' least one device was handled, and LG(939) or LG(938) is appended depending on IsHandheld.
    ''' </summary>
    Public Function Journalize_Ok_Devices(ByVal IsHandheld As Boolean, ByVal TaggedDevices As Integer, ByVal xblock As Integer, ByRef DbError As Boolean) As Boolean
        'true aller erfolgreich erzeugten Handheld/Tischleser
        Dim x As Integer
        Dim xentry As String, xtext As String
        Dim ok As Boolean
        ' xblock = 0 returns False without touching DbError or the journal.
        If xblock = 0 Then Exit Function
        For x = 1 To TaggedDevices
            If xdevice(x).DeviceTypDesc = "ok" Then
                xentry = LeserName50(xdevice(x).DeviceNr, xdevice(x).LeserNr, xdevice(x).DeviceDesc, xdevice(x).DeviceTyp.Value)
                If IsHandheld Then
                    xtext = xentry & " : " & LG(939)
                Else
                    xtext = xentry & " : " & LG(938)
                End If
                Write_Journal("O", TBL_LESER, "", xtext, bediener, xdevice(x).DeviceMndt, False)
                ' A failed flag clear stops at once with False, while journal lines and flags of
                ' earlier devices stay written.
                If Not Clear_ProgFlag(CStr(xdevice(x).DeviceNr), False) Then
                    DbError = True
                    Exit Function
                End If
                ok = True
            End If
        Next x
        Journalize_Ok_Devices = ok
    End Function

    ''' <summary>
    ''' dx needs slots 1 to 3, which are reset first; after OK each checked item sets its slot, and
    ''' the result is True only if at least one item was checked, while Cancel returns False with
    ''' all slots False.
    ''' </summary>
    Public Function ChooseDeleteHhData(ByVal dTyp2 As String, ByRef dx() As Boolean) As Boolean
        'Auswahlfenster anzeigen:
        Dim xForm As listselF
        Dim xtext As String
        Dim x As Integer
        Dim xres As Integer
        For x = 1 To 3
            dx(x) = False
        Next x
        xForm = New listselF
        ' The frame, buttons and form shrink by 100 pixels and the list by 80, fitting the shorter
        ' list.
        xres = 100
        xtext = LG(243) + " ..."
        With xForm
            .Icon = IconOfBitmap(CType(deviceF.pic.Image, Bitmap))
            .Text = xtext
            .lblCount.Visible = False
            .frmSelect.Text = LG(530)
            .cmdUnSetAll.Visible = False
            .cmdSetAll.Visible = False
            .frmSelect.Height = .frmSelect.Height - xres
            .lstSelect.Height = .lstSelect.Height - xres + 20
            .cmdOk.Top = .cmdOk.Top - xres
            .cmdEsc.Top = .cmdEsc.Top - xres
            .Height = .Height - xres
            .BackColor = ColorTranslator.FromOle(&HC0C0FF)
        End With
        ' True when dTyp2 is neither "06" nor "07"; only then is the LG(1008) item listed, so
        ' types 06 and 07 get two items and others three.
        Dim xRes6or7 As Boolean = dTyp2 <> "06" And dTyp2 <> "07"
        ' x starts at -1 and is advanced by incrI with each Add, so it ends on the last item,
        ' which is pre-checked below.
        x = -1
        With xForm.lstSelect
            If xRes6or7 Then
                incrI(x, 1)
                .Items.Add(LG(1008))
            End If
            incrI(x, 1)
            If xRes6or7 Then
                .Items.Add(LG(67))
            Else
                .Items.Add(LG(380))
            End If
            incrI(x, 1)
            .Items.Add(LG(93))

            .SetItemChecked(x, True)

            .SelectedIndex = -1
        End With
        xForm.HelpContextID = deviceF.HelpContextID
        Dim xDlgRes As System.Windows.Forms.DialogResult = xForm.ShowDialog()
        DoEvents(False)
        If xDlgRes <> System.Windows.Forms.DialogResult.OK Then
            xForm.Unload()
            xForm = Nothing
            Exit Function
        End If

        ' The read-back repeats the fill's conditional order, so list position maps to dx slot:
        ' with three items 0, 1, 2 go to dx(1), dx(2), dx(3); with two items 0 and 1 go to dx(2)
        ' and dx(3).
        x = -1
        Dim xcnt As Integer = 0
        With xForm.lstSelect
            If xRes6or7 Then
                incrI(x, 1)
                If .GetItemChecked(x) Then
                    dx(1) = True
                    incrI(xcnt, 1)
                End If
            End If

            incrI(x, 1)
            If .GetItemChecked(x) Then
                dx(2) = True
                incrI(xcnt, 1)
            End If

            incrI(x, 1)
            If .GetItemChecked(x) Then
                dx(3) = True
                incrI(xcnt, 1)
            End If
        End With
        xForm.Unload()
        xForm = Nothing

        ChooseDeleteHhData = xcnt > 0
    End Function

    ''' <summary>
    ''' Looks for a row with LeserIdx 300 matching type and serial number; DeviceNr is reset to 0
    ''' first, so it stays 0 when nothing is found or the read fails, and the result is then False.
    ''' </summary>
    Public Function VirtualDeviceExists(ByVal DeviceTyp2 As String, ByVal DeviceSNr As String, ByRef DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        DeviceNr = 0
        Dim FeldTitel(,) As String
        Dim Selektion, SortierFelder As String
        Dim xFound As Integer
        ReDim FeldTitel(1, 1)
        Selektion = "where DeviceTyp=# and DeviceSerienNr=# and LeserIdx=300"
        Selektion = using2S(Selektion, AddHk(DeviceTyp2), AddHk(DeviceSNr))
        SortierFelder = ""
        If Not ReadXRowsXFields("quadalin.Device_OtherData", "DeviceNr", Selektion, SortierFelder, 1, 1, FeldTitel, 100, xFound, False, 0, 0) Then
            DbError = True
            Exit Function
        End If
        If xFound = 0 Then
        Else
            DeviceNr = valI(FeldTitel(1, 1), False)
            VirtualDeviceExists = True
        End If
    End Function

    ''' <summary>
    ''' On a failed count the result stays False, so callers must test DbError before trusting it.
    ''' </summary>
    Public Function DeviceTypSNrExists(ByVal DeviceTyp1 As String, ByVal DeviceSNr As String, ByRef DbError As Boolean) As Boolean
        Dim lc_snr As String = using2S("where DeviceTyp = # and DeviceSerienNr = #", AddHk(DeviceTyp1), AddHk(DeviceSNr))
        Dim xcount As Integer = Get_Count("quadalin.Devices", lc_snr, 0, DbError)
        If Not DbError Then
            DeviceTypSNrExists = xcount > 0
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' devTyp is a comma-separated list placed unquoted into "in (#)"; on no direct match and with
    ''' PRO_TRSMODE_INTELLIGENT set, the fallback runs only if a type "42" device exists.
    ''' </summary>
    Public Function DeviceTypExists(ByVal devTyp As String, ByRef DbError As Boolean) As Boolean
        Dim lc_snr As String = using1S("where DeviceTyp in (#)", devTyp)
        Dim xcount As Integer = Get_Count("quadalin.Devices", lc_snr, 0, DbError)
        If Not DbError Then
            If xcount > 0 Then
                DeviceTypExists = True
            Else
                ' The Do loop runs once and serves only as a block that Exit Do can leave.
                Do
                    If PRO_TRSMODE_INTELLIGENT = False Then Exit Do
                    lc_snr = using1S("where DeviceTyp in (#)", AddHk("42"))
                    xcount = Get_Count("quadalin.Devices", lc_snr, 0, DbError)
                    If xcount = 0 Then Exit Do
                    If DbError Then Exit Do
                    Dim lcDevices() As String = Split(devTyp, ",")
                    Dim maxx As Integer = UBound(lcDevices)
                    Dim x As Integer
                    Dim nt As String
                    For x = 0 To maxx
                        ' Characters 2 and 3 of each entry are compared, so an entry "'21'" gives
                        ' "21".
                        nt = Mid(lcDevices(x), 2, 2)
                        Select Case nt
                            Case "21", "22", "26", "36", "41", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                                ' Listed types count as present when Device_OtherData holds a
                                ' LeserIdx 300 row for them.
                                lc_snr = using1S("where DeviceTyp=# and LeserIdx=300", lcDevices(x))
                                xcount = Get_Count("quadalin.Device_OtherData", lc_snr, 0, DbError)
                                If DbError Then
                                    Exit For
                                End If
                                If xcount > 0 Then
                                    DeviceTypExists = True
                                    Exit Function
                                End If
                        End Select
                    Next x
                    Exit Do
                Loop
                DeviceTypExists = False
            End If
        End If

        Exit Function
    End Function
    ''' <summary>
    ''' The stored Max_Transponder is compared as text with MaxTransponder; stored "10" and 12 lead
    ''' to both updates and MaxTrspChanged True, which is never reset to False here.
    ''' </summary>
    Public Function CheckAndUpdateMaxTrsp(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal MaxTransponder As Integer, ByVal DoCommit As Boolean, ByRef MaxTrspChanged As Boolean) As Boolean
        Dim XtraField As String = "Max_Transponder"
        Dim WhereSQL As String = "where DeviceNr=" & DeviceNr
        Dim xOldValue As String, xNewValue As String
        Dim DbError As Boolean
        xOldValue = Get_Field("quadalin.Devices", XtraField, WhereSQL, DbError, False)
        ' A read error returns False without reporting DbError, since the flag is local.
        If DbError Then Exit Function
        Do While xOldValue <> CStr(MaxTransponder) 'Geändert
            xNewValue = using1I(LG(188), MaxTransponder)
            ' A failed field or change-record update returns False, and the field update may
            ' already be written.
            If Not Update_DeviceFeldX(DeviceTyp, DeviceNr, XtraField, CStr(MaxTransponder), xNewValue, bediener, DoCommit) Then Exit Function

            If Not Update_DeviceAenderung(DeviceTyp, CStr(DeviceNr), "", bediener, -1, DoCommit) Then
                Exit Function
            End If
            MaxTrspChanged = True
            Exit Do
        Loop
        CheckAndUpdateMaxTrsp = True
    End Function

    ''' <summary>
    ''' Returns True only when DX_C1 is longer than 24 characters and everything after the first 24
    ''' equals sharedKey; a 30-character value compares its last six characters, and a read error
    ''' gives False.
    ''' </summary>
    Public Function CheckSharedKeyExistOrWrong(ByVal DeviceNr As Integer, ByVal sharedKey As String) As Boolean
        Dim XtraField As String = "DX_C1"
        Dim WhereSQL As String = "where DeviceNr=" & DeviceNr
        Dim DbError As Boolean
        Dim xOldValue As String
        xOldValue = Get_Field("quadalin.Devices", XtraField, WhereSQL, DbError, False)
        If DbError Then Exit Function
        If xOldValue.Length <= 24 Then
            'Key not available or wrong length
            Return False
        End If
        If xOldValue.Substring(24) <> sharedKey Then
            Return False
        End If
        Return True
    End Function

End Module
