' Imports one client's (Mandant) records into the quadalin tables, renumbering devices, groups,
' Stamms and time zones so they do not collide with rows already there. The per-column callbacks
' Check_DeviceField, Check_GruppeField, Check_StammField and Check_ZeitzoneField expect three
' kinds of call. ColNo 1 resets the static per-row state, and RowNo 1 also sizes a module-level
' map array. Ordinary columns are captured and replaced by placeholders such as $(DEVICENR). ColNo
' -1 finishes the row by choosing the destination number, recording it in the map and filling the
' placeholders. The Zuordnung, Rechte and PicData rewriters read those maps, so they only yield
' mapped numbers after the matching main table has passed through. Split_Optionen sets the OPT_
' flags that steer some branches, and Check_Table chooses the tables to import depending on
' whether the client number is 0.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module IMPMNDT
	''' <summary>
	''' Set by Select_Mandant to the text of the list item the user picked.
	''' </summary>
	Public MandantDesc As String

	''' <summary>
	''' These flags are written only by Split_Optionen. OPT_ONLINE2 decides whether device types 10
	''' to 13 keep their imported Status.
	''' </summary>
	Public OPT_ONLINE2 As Boolean
	Public OPT_MODEM As Boolean
	Public USE_AREA_ZUO As Boolean
	Public OPT_AUTOMATEN As Boolean
	Public OPT_PRO_TRSMODE As Boolean
	''' <summary>
	''' Indexed by source DeviceNr, holding the DeviceNr given in the destination. Check_DeviceField
	''' re-dimensions it on row 1, so any DeviceNr beyond that bound cannot be looked up, and
	''' unmapped entries read as 0.
	''' </summary>
	Private dSourceToDest() As Integer
	''' <summary>
	''' Group map indexed by source GruppenNr. It is filled by Check_GruppeField and read by the
	''' group assignment rewriters.
	''' </summary>
	Private gSourceToDest() As Integer
	''' <summary>
	''' Stamm map indexed by source StammNr. It is filled by Check_StammField and read by the
	''' Rechte, PicData and Gruppen_Zuordnung rewriters.
	''' </summary>
	Private sSourceToDest() As Integer
	''' <summary>
	''' Time-zone map, sized to indices 0 to 32 by Check_ZeitzoneField on row 1.
	''' </summary>
	Private zSourceToDest() As Integer
	''' <summary>
	''' When set, the duplicate-merge branches of Check_DeviceField and Check_StammField also write
	''' MandantenDevice and MandantenStamm rows.
	''' </summary>
	Public OPT_HAENDLER As Boolean

    ''' <summary>
    ''' Links every device in quadalin.Devices to client 1 in MandantenDevice and shows progress.
    ''' Returns True when there are no devices or after a successful commit.
    ''' </summary>
    Public Function Insert_MandantenDevice() As Boolean
        Dim NextMndt As String
        Dim i As Integer
        Dim dev_cnt, fCount As Integer
        Dim fNo As Short
        Dim xrecord As String
        Dim xErr, xDone As Boolean
        Dim wErr, Done As Boolean
        Dim wsql, wsqlc As String
        Dim ergC, anzDone As Integer
        Dim iStep, iMax, iVal As Single
        Dim insertOk As Boolean
        Dim xtable, xfields, xwhere, xorder As String
        Dim xarr(,) As String
        Dim done1, xerr1 As Boolean

        xtable = "quadalin.Devices"
        xfields = "DeviceNr"
        xwhere = ""
        xorder = "order by DeviceNr asc"
        ' An error from the count leaves through Exit Function, so the function returns its
        ' default False.
        dev_cnt = Get_Count(xtable, 0, xerr1, "")
        If xerr1 Then Exit Function
        If dev_cnt = 0 Then
            Insert_MandantenDevice = True
            Exit Function
        End If
        fCount = 1
        ' xarr is used 1-based: row 0 and column 0 stay unused, and rows 1 to anzDone hold
        ' DeviceNr values.
        ReDim xarr(dev_cnt, fCount)
        ' anzDone receives the number of rows actually read, and it, not dev_cnt, bounds the
        ' insert loop below.
        insertOk = ReadXRowsXFields(xtable, xfields, xwhere, xorder, fCount, dev_cnt, xarr, 100, anzDone, done1)
        If Not insertOk Then
            xarr = Nothing
            Exit Function
        End If

        With importF
            .lblElsDb(4).Text = "MandantenDevice :"
            .lblElsDb(4).Refresh()
            .lblElsDb(7).Text = "0"
            .lblElsDb(7).Refresh()
            ' iStep is the number of rows per progress unit. For example, 250 devices give an
            ' iStep of 2.5, so row 5 yields iVal 2 and row 250 yields 100.
            iStep = dev_cnt / 100.0F
            .lblElsDb(5).Text = CStr(dev_cnt)
            .lblElsDb(5).Refresh()
        End With

        ' Every statement inserts the pair (DeviceNr, 1). Only the DeviceNr text is spliced in, so
        ' the values read must already be numeric text.
        wsqlc = "EXECUTE IMMEDIATE insert into quadalin.MandantenDevice values ("
        For i = 1 To anzDone
            NextMndt = xarr(i, 1)
            wsql = wsqlc & NextMndt & ", 1)"
            ' A failed insert jumps to exitX, which skips both Commit and Rollback and returns
            ' False.
            If SendWsqlExec(wsql, ergC, IGNORE_PRIMARYKEY_ERROR, xErr) Then
                iVal = i / iStep
                With importF
                    ' The bar is only touched when the rounded value changes. Values at or above
                    ' Maximum are clamped, and DoEvents runs only on ordinary steps.
                    If .pb1.Value = CInt(iVal) Then
                    Else
                        If CInt(iVal) < .pb1.Maximum Then
                            .pb1.Value = CInt(iVal)
                            System.Windows.Forms.Application.DoEvents()
                        Else
                            .pb1.Value = .pb1.Maximum
                        End If
                    End If

                End With
                ' This runs only when the last row is reached. If fewer rows were read than
                ' counted, the final count label is never written.
                If i = dev_cnt Then
                    importF.lblElsDb(7).Text = CStr(i)
                    pause(200)
                End If
            Else
                GoTo exitX
            End If
        Next
        ' A failed commit rolls back and leaves the result False. Only a successful commit returns
        ' True.
        If Not Commit() Then
            Rollback()
        Else
            Insert_MandantenDevice = True
        End If
exitX:
    End Function

    ''' <summary>
    ''' Does the same as Insert_MandantenDevice for quadalin.Stamms into MandantenStamm with client
    ''' 1, without progress display. It returns True for an empty table or after a successful
    ''' commit, and False when reading, any insert or the commit fails.
    ''' </summary>
    Public Function Insert_MandantenStamm() As Boolean
        Dim NextMndt As String
        Dim i As Integer
        Dim stamm_cnt, fCount As Integer
        Dim fNo As Short
        Dim xrecord As String
        Dim xErr, xDone As Boolean
        Dim wErr, Done As Boolean
        Dim wsql, wsqlc As String
        Dim ergC, anzDone As Integer
        Dim iStep, iMax, iVal As Double
        Dim insertOk As Boolean
        Dim xtable, xfields, xwhere, xorder As String
        Dim xarr(,) As String
        Dim done1, xerr1 As Boolean

        xtable = "quadalin.Stamms"
        xfields = "StammNr"
        xwhere = ""
        xorder = "order by StammNr asc"
        stamm_cnt = Get_Count(xtable, 0, xerr1, "")
        If xerr1 Then Exit Function
        If stamm_cnt = 0 Then
            Insert_MandantenStamm = True
            Exit Function
        End If
        fCount = 1
        ReDim xarr(stamm_cnt, fCount)
        insertOk = ReadXRowsXFields(xtable, xfields, xwhere, xorder, fCount, stamm_cnt, xarr, 100, anzDone, done1)
        If Not insertOk Then
            xarr = Nothing
            Exit Function
        End If

        wsqlc = "EXECUTE IMMEDIATE insert into quadalin.MandantenStamm values ("
        For i = 1 To anzDone
            NextMndt = xarr(i, 1)
            wsql = wsqlc & NextMndt & ", 1)"
            ' The first failing insert jumps past Commit and Rollback, so the function returns
            ' False with the transaction left as it is.
            If Not SendWsqlExec(wsql, ergC, IGNORE_PRIMARYKEY_ERROR, xErr) Then GoTo exitX
        Next
        If Not Commit() Then
            Rollback()
        Else
            Insert_MandantenStamm = True
        End If
exitX:
    End Function

    ''' <summary>
    ''' Decodes a bitmask into the module flags. For example, 4114 (4096+16+2) sets OPT_ONLINE2,
    ''' OPT_MODEM and OPT_PRO_TRSMODE and clears the others. Bits 1, 4 and 8 are ignored.
    ''' </summary>
    Public Sub Split_Optionen(ByVal Optionen As Integer)
        OPT_ONLINE2 = ((Optionen And 2) = 2)
        OPT_MODEM = ((Optionen And 16) = 16)
        USE_AREA_ZUO = ((Optionen And 32) = 32)
        OPT_AUTOMATEN = ((Optionen And 64) = 64)
        OPT_HAENDLER = ((Optionen And 128) = 128)
        ' OPT_PRO_TRSMODE is true when either bit 4096 or bit 8192 is present.
        OPT_PRO_TRSMODE = ((Optionen And 4096) = 4096) Or ((Optionen And 8192) = 8192)
    End Sub

    ''' <summary>
    ''' MandantNr is both the row capacity and the preselected entry, and on OK it is overwritten
    ''' with the chosen number. It returns False on a read failure or when the dialog is not
    ''' confirmed with OK.
    ''' </summary>
    Public Function Select_Mandant(ByVal MaxUsedMndtDestDb As Integer, ByRef MandantNr As Integer) As Boolean
        Dim xOK As System.Windows.Forms.DialogResult
        Dim aok As Boolean
        Dim start As Integer
        Dim NewItem As ListViewItem
        Dim anz As Integer
        Dim anzDone As Integer
        Dim arr(,) As String
        Dim ok As Boolean
        Dim Done As Boolean
        Dim unique(,) As String
        Dim anzUnique, filter As Integer

        Dim xfields, xorder, xtable, xwhere As String
        Dim fcnt As Integer

        ' With MaxUsedMndtDestDb equal to 1, client 0 is listed too, so one more row is reserved.
        ' For example, MandantNr 3 reads up to 4 rows with MandantNr >= 0, and otherwise up to 3
        ' rows with MandantNr > 0.
        If MaxUsedMndtDestDb = 1 Then
            anz = MandantNr + 1
            xwhere = "where MandantNr >= 0"
        Else
            anz = MandantNr
            xwhere = "where MandantNr > 0"
        End If
        fcnt = 2
        ReDim arr(anz, fcnt)
        xtable = "quadalin.VMandanten"
        xfields = "MandantNr,Beschreibung"
        xorder = "order by MandantNr asc"
        ok = ReadXRowsXFields(xtable, xfields, xwhere, xorder, fcnt, anz, arr, 100, anzDone, Done)
        If Not ok Then
            arr = Nothing
            Exit Function
        End If

        With selectF
            .Text = lg(69)
            .lblSelect.Text = lg(70)
        End With
        With selectF.lvSelect
            .Columns.Clear()
            .Items.Clear()
            ' The column width is the list width converted to twips, minus 345 twips (285 - 630),
            ' converted back to pixels.
            .Columns.Add(lg(71), CInt(VB6.TwipsToPixelsX(285 + (VB6.PixelsToTwipsX(.Width) - 630))), System.Windows.Forms.HorizontalAlignment.Left)
            .MultiSelect = False
            For i As Integer = 1 To anzDone
                Dim Mandant As Integer = valI(arr(i, 1))
                Dim MndtNr As String = using1S("M-#", str0(Mandant, 4))
                Dim MndtDesc As String = Format2(arr(i, 1), arr(i, 2))
                NewItem = .Items.Add(MndtNr, MndtDesc, 2)
                ' The list has MultiSelect off, so only the row whose number equals the incoming
                ' MandantNr is preselected.
                If Mandant = MandantNr Then NewItem.Selected = True
            Next
        End With
        arr = Nothing
        ScreenMousePointer = 0
        ' ScreenMousePointer is reset before the modal dialog, so the cursor is normal while the
        ' user chooses.
        xOK = selectF.ShowDialog
        ' On cancel, MandantNr and MandantDesc keep their previous values.
        If xOK <> System.Windows.Forms.DialogResult.OK Then
            selectF.Unload()
            Exit Function
        End If
        Dim xval As String
        xval = CStr(selectF.Tag)
        ' The first two characters of the tag are dropped before the rest is parsed as the client
        ' number.
        MandantNr = valI(Mid(xval, 3))
        MandantDesc = selectF.lvSelect.SelectedItem.Text
        selectF.Unload()
        Select_Mandant = True
    End Function

    ''' <summary>
    ''' Statics carry the current row's DeviceNr, type, serial number and description between column
    ''' calls. NewDeviceNr is only filled on the ColNo -1 call, and a return of False there means
    ''' the row should not be taken.
    ''' </summary>
    Public Function Check_DeviceField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal MandantNr As Integer, ByVal ColName As String, ByRef NullOk As Boolean, ByRef xrecord As String, ByRef NewDeviceNr As String) As Boolean
        Dim DoInsert As Boolean
        Dim Text As String
        Dim Message As String
        Static DeviceNr As Integer
        Dim LVDeviceNr As Integer
        Static DeviceTyp As String
        Dim LVDeviceTyp As String
        Static DeviceSerienNr, DeviceDesc As String
        Dim LVDeviceSerienNr, NewMandantNr As String
        Dim Status As String
        Dim cnt As Integer
        Dim SingleItem As Boolean
        Dim SingleItemOK As Boolean
        Dim wsql, DeviceRecord, wsqlc As String
        Dim ergC, xrecordC As Integer
        Dim CopyOk, xerr1, wErr As Boolean

        NewDeviceNr = ""
        ' For client 0 nothing is renumbered: columns pass through unchanged, except MandantNr,
        ' which is forced to "0", and the finishing call just returns True.
        If MandantNr = 0 Then
            If ColNo = -1 Then
                Check_DeviceField = True
                Exit Function
            End If
            Select Case ColName
                Case "MandantNr"
                    xrecord = "0"
            End Select
            Check_DeviceField = True
            Exit Function
        End If
        If ColNo = -1 Then
            Dim xtable, xfields, xwherex, xorderx, xresult As String
            Dim result, result1 As Integer

            xtable = "quadalin.Devices"
            xfields = "max(DeviceNr)"
            xwherex = ""
            result = Get_Result(xtable, xfields, xwherex, xerr1)
            If xerr1 Then GoTo exitX
            ' The new number is at least 10001. For example, a max of 9500 gives 10001 and a max
            ' of 12000 gives 12001. Because it is max+1 at finish time, each row must already be
            ' in quadalin.Devices before the next row finishes.
            If result < 10000 Then
                result1 = 10001
            Else
                result1 = result + 1
            End If

            xfields = "DeviceNr"
            ' Looks for an existing device with the same type and serial number, with single
            ' quotes doubled for the SQL literal.
            xwherex = "where DeviceTyp='" & Replace(DeviceTyp, "'", "''") & "' and " &
                "DeviceSerienNr='" & Replace(DeviceSerienNr, "'", "''") & "'"

            result = Get_Result(xtable, xfields, xwherex, xerr1)
            If xerr1 Then GoTo exitX
            ' Type FF devices are never treated as duplicates. They always get a new number and a
            ' new serial.
            If result > 0 And DeviceTyp <> "FF" Then
                Text = DeviceTyp & "." & DeviceSerienNr & " - "
                Text = Text & lg(72) & ": " & CStr(DeviceNr)
                Text = Text & " (" & DeviceDesc & ")"
                Message = using1S(lg(73), Text)
                WriteLogfile(Message, True)
                Message = Message & vbCrLf & lg(38)
                ' DefaultButton2 makes No the default. Yes abandons the row and returns False,
                ' while No merges the source device into the existing DeviceNr.
                If MsgBox(Message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                    GoTo exitX
                Else
                    NewDeviceNr = CStr(result)
                    dSourceToDest(DeviceNr) = result
                    xfields = "MandantNr"
                    xwherex = "where DeviceNr=" & NewDeviceNr
                    xresult = Get_Field(xtable, xfields, xwherex, xerr1)
                    If xerr1 Then GoTo exitX
                    ' An existing device already at MandantNr 0 needs no change. Otherwise it is
                    ' moved to 0, and with OPT_HAENDLER its former client is kept as a
                    ' MandantenDevice row.
                    If xresult = "0" Then
                        CopyOk = True
                    Else
                        Message = "MandantNr=0"
                        wsql = "EXECUTE IMMEDIATE update quadalin.Devices set " & Message
                        xwherex = "where DeviceNr=" & NewDeviceNr
                        wsql = wsql & " " & xwherex
                        CopyOk = SendWsqlExec(wsql, ergC, 0, wErr)
                        If CopyOk AndAlso OPT_HAENDLER Then
                            'copy MandantenDevice
                            Message = NewDeviceNr & "," & xresult
                            wsql = "EXECUTE IMMEDIATE insert into quadalin.MandantenDevice"
                            wsql = wsql & " values (" & Message & ")"
                            CopyOk = SendWsqlExec(wsql, ergC, IGNORE_PRIMARYKEY_ERROR, wErr)
                        End If
                    End If
                    ' With OPT_HAENDLER the merged device is also linked to the importing client.
                    ' A failure here turns the result False.
                    If CopyOk AndAlso OPT_HAENDLER Then
                        'insert MandantenDevice
                        Message = NewDeviceNr & "," & CStr(MandantNr)
                        wsql = "EXECUTE IMMEDIATE insert into quadalin.MandantenDevice"
                        wsql = wsql & " values (" & Message & ")"
                        CopyOk = SendWsqlExec(wsql, ergC, IGNORE_PRIMARYKEY_ERROR, wErr)
                    End If
                    ' MandantNr is set to 0 locally, so $(MANDANTNR) below is filled with "0" for
                    ' the merged device.
                    NullOk = True
                    MandantNr = 0

                End If
            Else
                NewDeviceNr = CStr(result1)
                dSourceToDest(DeviceNr) = result1
                ' A type FF device gets the next serial after the highest existing FF serial. That
                ' number is passed to str0 with 8 and then substituted for $(SERIALNR).
                If DeviceTyp = "FF" Then
                    xtable = "quadalin.Devices"
                    xfields = "max(DeviceSerienNr)"
                    xwherex = "where DeviceTyp = 'FF'"
                    xrecordC = Get_Result(xtable, xfields, xwherex, xerr1)
                    If xerr1 Then GoTo exitX
                    xrecordC = xrecordC + 1
                End If
                CopyOk = True
            End If
            Message = xrecord
            ' Each placeholder is replaced once, case-insensitively. The record is expected to
            ' contain them because the column calls below inserted them.
            xrecord = Replace(Message, "$(DEVICENR)", NewDeviceNr, 1, 1, CompareMethod.Text)
            If DeviceTyp = "FF" Then
                Message = xrecord
                xrecord = Replace(Message, "$(SERIALNR)", str0(xrecordC, 8), 1, 1, CompareMethod.Text)
            End If
            Message = xrecord
            xrecord = Replace(Message, "$(MANDANTNR)", CStr(MandantNr), 1, 1, CompareMethod.Text)
            Check_DeviceField = CopyOk
            Exit Function
        End If
        ' ColNo 1 marks the start of a row. Only the first row re-sizes the device map, which
        ' discards any earlier mappings.
        If ColNo = 1 Then
            If RowNo = 1 Then
                Dim xtable, xfields, xwherex As String
                Dim result, result1 As Integer


                xtable = "quadalin.Devices"
                xfields = "min(DeviceNr)"
                xwherex = ""
                result1 = Get_Result(xtable, xfields, xwherex, xerr1)
                If xerr1 Then GoTo exitX

                xfields = "max(DeviceNr)"
                result = Get_Result(xtable, xfields, xwherex, xerr1)
                If xerr1 Then GoTo exitX
                ReDim dSourceToDest(result)
            End If
            DeviceNr = 0
            DeviceTyp = ""
            DeviceSerienNr = ""
            DeviceDesc = ""
        End If
        Select Case ColName
            Case "DeviceNr"
                ' The source DeviceNr is remembered for the map, and the column is written as a
                ' placeholder to be filled at finish time.
                DeviceNr = valI(xrecord)
                xrecord = "$(DEVICENR)"
            ' DeviceTyp must arrive before DeviceSerienNr and Status, since both of those branches
            ' test it.
            Case "DeviceTyp"
                DeviceTyp = xrecord
            Case "DeviceSerienNr"
                DeviceSerienNr = xrecord
                If DeviceTyp = "FF" Then xrecord = "$(SERIALNR)"
            Case "LeserNr"
                NullOk = (xrecord = "")
            Case "TCP_HostAdresse"
                NullOk = (xrecord = "")
            Case "TCP_HostPort"
            Case "Beschreibung"
                DeviceDesc = xrecord
            ' For LeserNr, TCP_HostAdresse and DX_S1, NullOk reports whether the incoming value
            ' was empty. DX_S2 and DX_T2 are always blanked.
            Case "DX_S1"
                NullOk = (xrecord = "")
            Case "DX_S2"
                xrecord = ""
                NullOk = True
            Case "DX_T2"
                xrecord = ""
                NullOk = True
            Case "Status"
                ' Without OPT_ONLINE2, the status of device types 10 to 13 is forced to 0.
                Select Case DeviceTyp
                    Case "10", "11", "12", "13"
                        If Not OPT_ONLINE2 Then xrecord = "0"
                End Select
            Case "MandantNr"
                xrecord = "$(MANDANTNR)"
        End Select
exitX:
    End Function

    ''' <summary>
    ''' Translates device numbers in Device_Zuordnung rows through the device map. A HandheldNr of 0
    ''' or less is left as is, while DeviceNr is always mapped. A number outside the map's bounds
    ''' raises an error.
    ''' </summary>
    Public Sub Check_DeviceZuordnungField(ByVal ColName As String, ByRef xrecord As String)
        Dim xxDevNr As Integer
        Select Case ColName
            Case "HandheldNr"
                xxDevNr = valI(xrecord)
                If xxDevNr > 0 Then xrecord = CStr(dSourceToDest(xxDevNr))
            Case "DeviceNr"
                xxDevNr = valI(xrecord)
                xrecord = CStr(dSourceToDest(xxDevNr))
        End Select
    End Sub

    ''' <summary>
    ''' Maps DeviceNr and ZeitzonenNr through the device and time-zone maps, so both main tables
    ''' must have been imported first.
    ''' </summary>
    Public Sub Check_MfsSpsZuordnungField(ByVal ColName As String, ByRef xrecord As String)
        Dim xxDevNr As Integer
        Dim xxZE_Nr As Integer
        Select Case ColName
            Case "DeviceNr"
                xxDevNr = valI(xrecord)
                xrecord = CStr(dSourceToDest(xxDevNr))
            Case "ZeitzonenNr"
                xxZE_Nr = valI(xrecord)
                xrecord = CStr(zSourceToDest(xxZE_Nr))
        End Select
    End Sub

    ''' <summary>
    ''' Works the same way for groups, but with no duplicate check: every group gets a new number of
    ''' at least 1001, for example max 1200 gives 1201. With client 0, MandantNr is written as "1"
    ''' here, whereas devices get "0".
    ''' </summary>
    Public Function Check_GruppeField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal MandantNr As Integer, ByVal ColName As String, ByRef NullOk As Boolean, ByRef xrecord As String) As Boolean
        Dim DoInsert As Boolean
        Static GruppenNr As Integer
        Dim LVGruppenNr As Integer
        Dim GruppenBeschreibung, LVGruppenBeschreibung As String
        Dim GruppenBesch, NewMandantNr As String
        Dim Status As String
        Dim Message As String
        Dim cnt As Integer
        Dim GruppenSNr As Integer
        Dim SingleItem As Boolean
        Dim SingleItemOK As Boolean
        Dim xerr1 As Boolean

        If MandantNr = 0 Then
            If ColNo = -1 Then
                Check_GruppeField = True
                Exit Function
            End If
            Select Case ColName
                Case "MandantNr"
                    xrecord = "1"
            End Select
            Check_GruppeField = True
            Exit Function
        End If
        If ColNo = -1 Then
            Dim xtable, xfields, xwherex, xorderx, xresult As String
            Dim result, result1 As Integer

            xtable = "quadalin.Gruppen"
            xfields = "max(GruppenNr)"
            xwherex = ""
            result = Get_Result(xtable, xfields, xwherex, xerr1)
            If xerr1 Then GoTo exitX
            If result < 1000 Then
                result1 = 1001
            Else
                result1 = result + 1
            End If

            Message = CStr(result1)
            ' The source GruppenNr captured from its column indexes the map, so the GruppenNr
            ' column must come before the finishing call.
            gSourceToDest(GruppenNr) = result1
            Status = xrecord
            xrecord = Replace(Status, "$(GRUPPENNR)", Message, 1, 1, CompareMethod.Text)
            Check_GruppeField = True
            Exit Function
        End If
        If ColNo = 1 Then
            If RowNo = 1 Then
                Dim xtable, xfields, xwherex As String
                Dim result, result1 As Integer

                xtable = "quadalin.Gruppen"
                xfields = "min(GruppenNr)"
                xwherex = ""
                result1 = Get_Result(xtable, xfields, xwherex, xerr1)
                If xerr1 Then GoTo exitX

                xfields = "max(GruppenNr)"
                result = Get_Result(xtable, xfields, xwherex, xerr1)
                If xerr1 Then GoTo exitX
                ' Sized on the first row to the current max GruppenNr, so source group numbers
                ' above it cannot be mapped.
                ReDim gSourceToDest(result)
            End If
            GruppenNr = 0
        End If
        Select Case ColName
            Case "GruppenNr"
                GruppenNr = valI(xrecord)
                xrecord = "$(GRUPPENNR)"
            Case "GP_S4"
                xrecord = ""
                NullOk = True
            Case "GP_I4"
                xrecord = ""
                NullOk = True
            Case "GP_C4"
                NullOk = (xrecord = "")
            Case "MandantNr"
                ' Unlike devices and Stamms, MandantNr is written directly rather than through a
                ' placeholder.
                xrecord = CStr(MandantNr)
        End Select
exitX:
    End Function

    ''' <summary>
    ''' With client 0 only MandantNr is rewritten, to "1", and group, device and zone numbers pass
    ''' through unmapped. Otherwise all three are translated and MandantNr is set to the importing
    ''' client.
    ''' </summary>
    Public Sub Check_DeviceGpZuordnungField(ByVal MandantNr As Integer, ByVal ColName As String, ByRef xrecord As String)
        Dim xxDevNr As Integer
        Dim xxGp_Nr As Integer
        Dim xxZE_Nr As Integer
        If MandantNr = 0 Then
            Select Case ColName
                Case "MandantNr"
                    xrecord = "1"
            End Select
            Exit Sub
        Else
            Select Case ColName
                Case "GruppenNr"
                    xxGp_Nr = valI(xrecord)
                    xrecord = CStr(gSourceToDest(xxGp_Nr))
                Case "DeviceNr"
                    xxDevNr = valI(xrecord)
                    xrecord = CStr(dSourceToDest(xxDevNr))
                Case "ZeitzonenNr"
                    xxZE_Nr = valI(xrecord)
                    xrecord = CStr(zSourceToDest(xxZE_Nr))
                Case "MandantNr"
                    xrecord = CStr(MandantNr)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Finds or creates a type FF device whose serial number is the last eight characters of
    ''' StringS("0", 8) followed by xDeviceNr. On success xDeviceNr is replaced with that FF
    ''' device's number. No commit happens here, so the caller's transaction covers these inserts.
    ''' </summary>
    Public Function Build_AreaDeviceGpZuordnung(ByRef xDeviceNr As String, ByVal xMandantNr As String) As Boolean
        Dim wsql, DeviceSN, vr As String
        Dim Dev_Nr, DeviceNr, cnt, ergC As Integer
        Dim err1, err2 As Boolean

        DeviceSN = Right(StringS("0", 8) & xDeviceNr, 8)
        Dim xtable, xfields, xwherex, xorderx, xresult As String
        Dim result, result1 As Integer

        xtable = "quadalin.Devices"
        xfields = "DeviceNr"
        xwherex = "where DeviceTyp='FF' and " &
        "DeviceSerienNr='" & DeviceSN & "'"

        ' A result of 0 or less means there is no matching FF device yet.
        result = Get_Result(xtable, xfields, xwherex, err1)
        If err1 Then
            Exit Function
        End If
        If result <= 0 Then
            'insert Device
            xfields = "max(DeviceNr)"
            xwherex = ""
            ' The new number follows the same rule as Check_DeviceField: at least 10001, otherwise
            ' max+1.
            result1 = Get_Result(xtable, xfields, xwherex, err1)
            If err1 Then
                GoTo exitX
            End If
            If result1 < 10000 Then
                result = 10001
            Else
                result = result1 + 1
            End If

            xfields = "Beschreibung"
            xwherex = "where DeviceNr=" & xDeviceNr
            ' The description is copied from the device that xDeviceNr names, with quotes doubled
            ' in the insert below.
            xresult = Get_Field(xtable, xfields, xwherex, err1)
            If err1 Then
                GoTo exitX
            End If
            wsql = "DeviceNr,DeviceTyp,DeviceSerienNr,TCP_HostPort,Beschreibung,LineNr,Max_Transponder,FTagKalenderNr,DX_S1,DX_S2,Status,ZE_Buchung,SP_EreigLogs,SP_Ereignis,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
            ' Fixed defaults fill the remaining columns. The two zero strings come from StringS
            ' with lengths 16 and 256, and the row is stamped with now(*) and 'IMP'.
            vr = CStr(result) & ",'FF','" & DeviceSN & "',0,'" & Replace(xresult, "'", "''") &
            "',0,0,0,0,0,0,0,'" & StringS("0", 16) & "','" & StringS("0", 256) &
            "',now(*),'IMP'," & xMandantNr
            xtable = "EXECUTE IMMEDIATE insert into quadalin.Devices"
            wsql = xtable & " (" & wsql & ") values (" & vr & ")"
            If Not SendWsqlExec(wsql, ergC, 0, err2) Then
                GoTo exitX
            End If

            'insert Device_Zuordnung

            wsql = "HandheldNr,DeviceNr,LetzteAenderung_am,LetzteAenderung_von"
            ' Links the new FF handheld to the original device in Device_Zuordnung.
            vr = CStr(result) & "," & xDeviceNr & ",now(*),'IMP'"

            xtable = "EXECUTE IMMEDIATE insert into quadalin.Device_Zuordnung"

            wsql = xtable & " (" & wsql & ") values (" & vr & ")"
            If Not SendWsqlExec(wsql, ergC, 0, err2) Then
                GoTo exitX
            End If
        End If
        xDeviceNr = CStr(result)
        Build_AreaDeviceGpZuordnung = True
exitX:
    End Function

    ''' <summary>
    ''' Works the same way for Stamms: new numbers are at least 100001, and duplicates are matched
    ''' on TransponderTyp plus TransponderSNr with no type exempted. On No the row is merged, on Yes
    ''' it is skipped with a False result.
    ''' </summary>
    Public Function Check_StammField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal MandantNr As Integer, ByVal ColName As String, ByRef NullOk As Boolean, ByRef xrecord As String, ByRef NewStammNr As String) As Boolean
        Dim DoInsert As Boolean
        Dim Text As String
        Dim Message As String
        Static StammNr As Integer
        Dim LVStammNr As Integer
        Static StammTyp As String
        Dim LVStammTyp As String
        Static StammSerienNr, StammDesc As String
        Dim LVStammSerienNr, NewMandantNr As String
        Dim Status As String
        Dim cnt As Integer
        Dim SingleItem As Boolean
        Dim SingleItemOK As Boolean
        Dim wsql, StammRecord, wsqlc As String
        Dim ergC, xrecordC As Integer
        Dim CopyOk, xerr1, wErr As Boolean

        NewStammNr = ""
        If MandantNr = 0 Then
            If ColNo = -1 Then
                Check_StammField = True
                Exit Function
            End If
            Select Case ColName
                Case "MandantNr"
                    xrecord = "0"
            End Select
            Check_StammField = True
            Exit Function
        End If
        If ColNo = -1 Then
            Dim xtable, xfields, xwherex, xorderx, xresult As String
            Dim result, result1 As Integer

            xtable = "quadalin.Stamms"
            xfields = "max(StammNr)"
            xwherex = ""
            result = Get_Result(xtable, xfields, xwherex, xerr1)
            If xerr1 Then GoTo exitX
            ' For example, a max of 99000 gives 100001 and a max of 150000 gives 150001, which
            ' again assumes each row is inserted before the next row finishes.
            If result < 100000 Then
                result1 = 100001
            Else
                result1 = result + 1
            End If

            xfields = "StammNr"
            xwherex = "where TransponderTyp='" & Replace(StammTyp, "'", "''") & "' and " &
                "TransponderSNr='" & Replace(StammSerienNr, "'", "''") & "'"

            result = Get_Result(xtable, xfields, xwherex, xerr1)
            If xerr1 Then GoTo exitX
            If result > 0 Then
                Text = StammTyp & "." & StammSerienNr & " - "
                Text = Text & lg(74) & ": " & CStr(StammNr)
                Text = Text & " (" & StammDesc & ")"
                Message = using1S(lg(75), Text)
                WriteLogfile(Message, True)
                Message = Message & vbCrLf & lg(38)
                If MsgBox(Message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                    GoTo exitX
                Else
                    NewStammNr = CStr(result)
                    sSourceToDest(StammNr) = result
                    xfields = "MandantNr"
                    xwherex = "where StammNr=" & NewStammNr
                    xresult = Get_Field(xtable, xfields, xwherex, xerr1)
                    If xerr1 Then GoTo exitX
                    ' An existing Stamm outside client 0 is moved to client 0. With OPT_HAENDLER
                    ' its old client is kept in MandantenStamm, and a link to the importing client
                    ' is added.
                    If xresult = "0" Then
                        CopyOk = True
                    Else
                        Message = "MandantNr=0"
                        wsql = "EXECUTE IMMEDIATE update quadalin.Stamms set " & Message
                        xwherex = "where StammNr=" & NewStammNr
                        wsql = wsql & " " & xwherex
                        CopyOk = SendWsqlExec(wsql, ergC, 0, wErr)
                        If CopyOk AndAlso OPT_HAENDLER Then
                            'copy MandantenStamm
                            Message = NewStammNr & "," & xresult
                            wsql = "EXECUTE IMMEDIATE insert into quadalin.MandantenStamm"
                            wsql = wsql & " values (" & Message & ")"
                            CopyOk = SendWsqlExec(wsql, ergC, IGNORE_PRIMARYKEY_ERROR, wErr)
                        End If
                    End If
                    If CopyOk AndAlso OPT_HAENDLER Then
                        'insert MandantenStamm
                        Message = NewStammNr & "," & CStr(MandantNr)
                        wsql = "EXECUTE IMMEDIATE insert into quadalin.MandantenStamm"
                        wsql = wsql & " values (" & Message & ")"
                        CopyOk = SendWsqlExec(wsql, ergC, IGNORE_PRIMARYKEY_ERROR, wErr)
                    End If
                    NullOk = True
                    ' MandantNr 0 makes the merged Stamm's $(MANDANTNR) resolve to "0".
                    MandantNr = 0

                End If
            Else
                NewStammNr = CStr(result1)
                sSourceToDest(StammNr) = result1
                CopyOk = True
            End If
            Message = xrecord
            xrecord = Replace(Message, "$(STAMMNR)", NewStammNr, 1, 1, CompareMethod.Text)
            Message = xrecord
            xrecord = Replace(Message, "$(MANDANTNR)", CStr(MandantNr), 1, 1, CompareMethod.Text)
            Check_StammField = CopyOk
            Exit Function
        End If
        If ColNo = 1 Then
            If RowNo = 1 Then
                Dim xtable, xfields, xwherex As String
                Dim result, result1 As Integer


                xtable = "quadalin.Stamms"
                xfields = "min(StammNr)"
                xwherex = ""
                result1 = Get_Result(xtable, xfields, xwherex, xerr1)
                If xerr1 Then GoTo exitX

                xfields = "max(StammNr)"
                result = Get_Result(xtable, xfields, xwherex, xerr1)
                If xerr1 Then GoTo exitX
                ' Sized on row 1 to the max StammNr returned, so larger source StammNr values
                ' cannot be mapped.
                ReDim sSourceToDest(result)
            End If
            StammNr = 0
            StammTyp = ""
            StammSerienNr = ""
            StammDesc = ""
        End If
        Select Case ColName
            Case "StammNr"
                StammNr = valI(xrecord)
                xrecord = "$(STAMMNR)"
            Case "TransponderTyp"
                StammTyp = xrecord
            Case "TransponderSNr"
                StammSerienNr = xrecord
            Case "KartenNr"
                NullOk = (xrecord = "")
            Case "Name"
                ' The description used in the duplicate message is "Name, Vorname" when Vorname is
                ' not empty, which needs Name to come before Vorname.
                StammDesc = xrecord
            Case "Vorname"
                If xrecord <> "" Then StammDesc = StammDesc & ", " & xrecord
            Case "MandantNr"
                xrecord = "$(MANDANTNR)"
        End Select
exitX:
    End Function

    ''' <summary>
    ''' Rewrites Device_Rechte rows through the Stamm, device and time-zone maps. All three main
    ''' tables must already be imported, or the unmapped numbers become 0.
    ''' </summary>
    Public Sub Check_DeviceRechteField(ByVal ColName As String, ByRef xrecord As String)
        Dim xxStammNr, xxDevNr As Integer
        Dim xxZeitzoneNr As Integer
        Select Case ColName
            Case "StammNr"
                xxStammNr = valI(xrecord)
                xrecord = CStr(sSourceToDest(xxStammNr))
            Case "DeviceNr"
                xxDevNr = valI(xrecord)
                xrecord = CStr(dSourceToDest(xxDevNr))
            Case "ZeitzonenNr"
                xxZeitzoneNr = valI(xrecord)
                xrecord = CStr(zSourceToDest(xxZeitzoneNr))
        End Select
    End Sub

	''' <summary>
	''' Only StammNr is translated, so picture rows follow their Stamm to its new number.
	''' </summary>
	Public Sub Check_StammPicDataField(ByVal ColName As String, ByRef xrecord As String)
		Dim xxStammNr As Integer
		Select Case ColName
			Case "StammNr"
				xxStammNr = valI(xrecord)
				xrecord = CStr(sSourceToDest(xxStammNr))
		End Select
	End Sub

	''' <summary>
	''' With client 0 only the MandantNr column changes, to "1". Otherwise StammNr and GruppenNr are
	''' mapped and MandantNr is set to the importing client.
	''' </summary>
	Public Sub Check_GruppenZuordnungField(ByVal MandantNr As Integer, ByVal ColName As String, ByRef xrecord As String)
		Dim xxStammNr As Integer
		Dim xxGpNr As Integer
		If MandantNr = 0 Then
			Select Case ColName
				Case "MandantNr"
					xrecord = "1"
					Exit Sub
			End Select
		Else
			Select Case ColName
				Case "StammNr"
					xxStammNr = valI(xrecord)
					xrecord = CStr(sSourceToDest(xxStammNr))
				Case "GruppenNr"
					xxGpNr = valI(xrecord)
					xrecord = CStr(gSourceToDest(xxGpNr))
				Case "MandantNr"
					xrecord = CStr(MandantNr)
			End Select
		End If
	End Sub

    ''' <summary>
    ''' Keeps a source time-zone number when it is free in quadalin.Zeitzonen. Otherwise it moves
    ''' the zone to the lowest free number from 1 to 31. DoInsert is cleared for zone 32 and when no
    ''' number is free. MandantNr is always written as "0", whatever the client.
    ''' </summary>
    Public Function Check_ZeitzoneField(ByVal ColNo As Integer, ByVal RowNo As Integer, ByVal ColName As String, ByRef DoInsert As Boolean, ByRef xrecord As String) As Boolean
        Static xZeNrX As Integer
        Static xText As String
        Dim found As Boolean
        Dim xorg As Integer
        Dim i As Integer
        Dim txt, xtxt As String
        Dim txtAdd As String = ""
        Dim Message As String
        Dim xerr1 As Boolean
        If ColNo = -1 Then
            Dim xtable, xfields, xwherex, xorderx, xreadx As String
            Dim result As Integer


            xtable = "quadalin.Zeitzonen"
            xfields = "ZeitzonenNr"
            xwherex = "where ZeitzonenNr=" & CStr(xZeNrX)
            result = Get_Result(xtable, xfields, xwherex, xerr1)
            If xerr1 Then GoTo exitX
            ' Source zone 0 looks up ZeitzonenNr=0, and any result of 0 or less counts as free.
            found = result > 0
            If Not found Then
                xorg = xZeNrX
                txtAdd = CStr(xorg)
                zSourceToDest(xZeNrX) = xorg
            Else
                ' A taken zone 32 is mapped onto itself and not inserted.
                If xZeNrX = 32 Then
                    xorg = xZeNrX
                    txtAdd = CStr(xorg)
                    zSourceToDest(xZeNrX) = xorg
                    DoInsert = False
                Else
                    ' The first free number wins. For example, with zones 1 to 3 and 5 taken,
                    ' source zone 5 is mapped to 4, and a message reports the move.
                    For i = 1 To 31
                        xwherex = "where ZeitzonenNr=" & CStr(i)
                        result = Get_Result(xtable, xfields, xwherex, xerr1)
                        If xerr1 Then GoTo exitX
                        found = result > 0
                        If Not found Then
                            xorg = i
                            txt = using2I(lg(76), xZeNrX, xorg)
                            WriteLogfile(txt, True)
                            MsgBox(txt, MsgBoxStyle.Information)
                            txtAdd = CStr(xorg)
                            zSourceToDest(xZeNrX) = xorg
                            Exit For
                        End If
                    Next
                    ' When the loop finishes without Exit For, i is 32: the zone is mapped to 32
                    ' and the row is skipped with a warning.
                    If i = 32 Then
                        xorg = i
                        txt = using2I(lg(76), xZeNrX, xorg) & vbCrLf
                        txt = txt & lg(77)
                        WriteLogfile(txt, True)
                        MsgBox(txt, MsgBoxStyle.Exclamation)
                        txtAdd = CStr(xorg)
                        zSourceToDest(xZeNrX) = xorg
                        DoInsert = False
                    End If
                End If
            End If
            Message = xrecord
            xrecord = Replace(Message, "$(ZEITZONENNR)", txtAdd, 1, 1, CompareMethod.Text)
            Check_ZeitzoneField = True
            Exit Function
        End If
        If ColNo = 1 Then
            If RowNo = 1 Then
                ' Indices 0 to 32 only, so a source zone above 32 cannot be mapped.
                ReDim zSourceToDest(32)
            End If
            xText = ""
            xZeNrX = 0
        End If
        Select Case ColName
            Case "ZeitzonenNr"
                xZeNrX = valI(xrecord)
                xrecord = "$(ZEITZONENNR)"
            Case "Beschreibung"
                xText = xrecord
            Case "MandantNr"
                xrecord = "0"
        End Select
exitX:
    End Function

    ''' <summary>
    ''' Returns True for the tables to be imported. OnlyOne is 1 only when MandantNrX is 0, so
    ''' tables returning OnlyOne = 1 are imported only for client 0. Listed cases with no
    ''' assignment, and any unlisted name, return False.
    ''' </summary>
    Public Function Check_Table(ByVal xtable As String, ByVal MandantNrX As Integer) As Boolean
        Dim OnlyOne As Integer
        If MandantNrX = 0 Then OnlyOne = 1

        Select Case xtable
            Case "Aufenthalt"
            Case "DeviceNrX"
                Check_Table = (OnlyOne = 1)
            Case "Devices"
                Check_Table = True
            Case "Device_GpZuordnung"
                Check_Table = True
            Case "Device_History"
                Check_Table = (OnlyOne = 1)
            Case "Device_OtherData"
            Case "Device_Rechte"
                Check_Table = True
            Case "Device_Typen"
            Case "Device_Zuordnung"
                Check_Table = True
            Case "ELS_Config"
            Case "ELS_VarConfig"
            Case "Ereignisse"
            Case "Ereignis_Infos"
            Case "Ereignis_Info_Devices"
            Case "Ereignis_LockNr"
            Case "Ereignis_Logs"
            Case "Ereignis_Nummern"
            Case "Feiertage"
            Case "Ferientage"
            Case "FTagKalender"
            Case "Gruppen"
                Check_Table = True
            Case "GruppenNrX"
                Check_Table = (OnlyOne = 1)
            Case "Gruppen_Zuordnung"
                Check_Table = True
            Case "HandheldCmd"
            Case "HandheldStamm"
            Case "IO_Device_InputDesc"
            Case "IO_Device_OutputDesc"
            Case "IO_Device_Zuordnung"
            Case "IO_ZE_Device_Zuordnung"
            Case "Journal"
            Case "Lines"
            Case "Mandanten"
            Case "MandantenDevice"
            Case "MandantenStamm"
            Case "MFS_SPS_Zuordnung"
                Check_Table = (OnlyOne = 1)
            Case "OEM_SPS_Zuordnung"
                Check_Table = (OnlyOne = 1)
            Case "ACM_SPS_Zuordnung"
                Check_Table = (OnlyOne = 1)
            Case "OnlineCmd"
            Case "OnlineCmd_Failed"
            Case "OnlineStat"
            Case "Raumzonen"
            Case "Sommerzeit"
            Case "SPS_Config"
                Check_Table = (OnlyOne = 1)
            Case "SPS_Config_OEM"
                Check_Table = (OnlyOne = 1)
            Case "SPS_Config_ACM"
                Check_Table = (OnlyOne = 1)
            Case "StammNrX"
                Check_Table = (OnlyOne = 1)
            Case "Stamms"
                Check_Table = True
            Case "Stamm_History"
                Check_Table = (OnlyOne = 1)
            Case "Stamm_OtherData"
            Case "Stamm_PicData"
                Check_Table = True
            Case "Stamm_Typen"
                Check_Table = True
            Case "Transponder_Typen"
            Case "Users"
            Case "Zeitzonen"
                Check_Table = True
            Case "ZE_Buchungen"
            Case "ZE_TransferDaten"
			Case "Stamm_GueltigX"
				Check_Table = (OnlyOne = 1)
			Case "StammIndexNrX"
				Check_Table = (OnlyOne = 1)
			Case "Stamm_Blacklist"
				Check_Table = (OnlyOne = 1)
		End Select
    End Function
End Module
