' Limits data to one tenant (Mandant). The module fills tenant combo boxes and the tenant
' selection dialog, looks up which tenant owns a device or Stamm record, writes and deletes the
' tenant link rows in MandantenStamm and MandantenDevice, and builds SQL WHERE fragments that
' restrict queries to one tenant. Most tenant behaviour depends on the HAENDLER_VERSION and
' ShowMandant flags: when HAENDLER_VERSION is False, the insert functions succeed without writing
' and MandantSelectX returns mandant.MandantSelect2. Reads go through ReadXRowsXFields into
' 1-based DataA rows, and writes go through SQL_ExecInsertStatement or SQL_ExecDeleteStatement
' with the caller's DoCommit flag passed on. MandantSelectX1 appends the fragment built by
' MandantSelectX to a caller's WHERE clause, and Insert_MandantenHandheld0 reuses
' Insert_MandantenDevice.
Option Strict Off 
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Module MANDANT1
Public Mandant0_AllOk As Boolean

''' <summary>
''' Shows an information box naming the device type and the device. If either description lookup
''' sets DbError, the sub returns before any message, and DbError stays set for the caller to see.
''' </summary>
Public Sub MandantDeviceErrInfo(ByVal DeviceTyp As String, ByVal xDeviceNr As String, _
                            ByVal info1 As String, ByRef DbError As Boolean)
    Dim xDeviceTypDesc, xDeviceDesc, msg As String
    ' Muss Sicherstellen, dass keine unerlaubte Device verwendet wird:

    xDeviceTypDesc = DEVICE1.Get_DeviceTypDesc(DeviceTyp, DbError)
    If DbError Then Exit Sub
    xDeviceDesc = Get_DeviceDesc(xDeviceNr, DbError)
    If DbError Then Exit Sub
    msg = info1 & vbNewLine
    msg = msg & using2S(LG(1106), xDeviceTypDesc, xDeviceDesc)
    ' The hint about logging on with another tenant is added only for a DBA who currently has a
    ' tenant selected.
    If UserIsDBA And mandant.MandantSelected Then
        msg = msg & vbNewLine & vbNewLine & LG(1104) ' Hinweis: Abmelden, und mit alternativem Mandanten anmelden!
    End If
    MsgBox1(msg, MsgBoxStyle.Information)
    Exit Sub
End Sub

''' <summary>
''' Same flow as MandantDeviceErrInfo, but for a Stamm record. xStammNr is converted with valI
''' before the description lookup.
''' </summary>
Public Sub MandantStammErrInfo(ByVal StammTyp As String, ByVal xStammNr As String, _
                    ByVal info1 As String, ByRef DbError As Boolean)
    Dim xStammTypDesc, xStammDesc, msg As String
    ' Muss Sicherstellen, dass keine unerlaubte Stamm verwendet wird:

    xStammTypDesc = STAMM1.Get_StammTypDesc(StammTyp, DbError)
    If DbError Then Exit Sub
    xStammDesc = Get_StammDesc(valI(xStammNr, False), DbError)
    If DbError Then Exit Sub
    msg = info1 & vbNewLine
    msg = msg & using2S(LG(1106), xStammTypDesc, xStammDesc)
    If UserIsDBA And mandant.MandantSelected Then
        msg = msg & vbNewLine & vbNewLine & LG(1104) ' Hinweis: Abmelden, und mit alternativem Mandanten anmelden!
    End If
    MsgBox1(msg, MsgBoxStyle.Information)
    Exit Sub

End Sub

''' <summary>
''' When tenants are shown, returns the item data of the selected combo entry, which is the tenant
''' number, or 0 if nothing is selected. When tenants are hidden, it ignores the combo and returns
''' the session's mandant.MandantNr.
''' </summary>
Public Function Get_MandantNr_cb(ByVal cbMandant As ctrl_cb) As Integer
    With cbMandant
        If ShowMandant Then
            If .SelectedIndex = -1 Then
                Get_MandantNr_cb = 0
            Else
                Get_MandantNr_cb = VB6.GetItemData(cbMandant, .SelectedIndex)
            End If
        Else
            Get_MandantNr_cb = mandant.MandantNr
        End If
    End With
End Function

''' <summary>
''' Fills the combo with every tenant whose number is at least MinMandant. Each entry reads "number
''' (description)", with the number padded by strSpaceS, and the tenant number is stored as item
''' data. The entry equal to xMandantNr is preselected. If the read fails, the function returns
''' False and leaves the combo empty, because it was already cleared.
''' </summary>
Public Function Get_Mandanten_cb(ByVal xMandantNr As Integer, ByVal MinMandant As Integer, _
                                 ByVal cb As ctrl_cb) As Boolean
    Dim i, xMandant, idx, xfields As Integer
    Dim xtable, xcolumns, xwhere, xsort As String
    Dim DataA(,) As String
    Dim count As Integer

    If cb.Items.Count > 0 Then cb.Items.Clear()
    xfields = 2
    ' In VB, CInt(True) is -1, so Math.Abs adds one row only when MinMandant is 0. For example,
    ' with MAX_MANDANT=10 the array gets 11 rows for MinMandant=0 and 10 rows for MinMandant=1.
    ' The same limit is passed to the read below.
    ReDim DataA(MAX_MANDANT + Math.Abs(CInt(MinMandant = 0)), xfields)

    xtable = "quadalin.VMandanten"
    xcolumns = "MandantNr,Beschreibung"
    xwhere = "where MandantNr >=" & MinMandant
    xsort = ""
    If Not ReadXRowsXFields(xtable, xcolumns, xwhere, xsort, xfields, MAX_MANDANT + Math.Abs(CInt(MinMandant = 0)), DataA, 100, count) Then
        DataA = Nothing : Exit Function
    End If
    ' count is the number of rows actually read, and DataA is used from row 1.
    For i = 1 To count
        xMandant = valI(DataA(i, 1), False)
        idx = cb.Items.Add(using2S("# (#)", strSpaceS(DataA(i, 1), 4), DataA(i, 2)))
        VB6.SetItemData(cb, idx, xMandant)
        If xMandant = xMandantNr Then
            cb.SelectedIndex = idx
        End If
    Next
    DataA = Nothing : Get_Mandanten_cb = True
End Function

''' <summary>
''' Counts the VDevice_Rechte rows whose DeviceNr is in xDevices and whose StammMandantNr equals
''' MandantNr, and returns that count in found. xDevices goes into the IN list exactly as given. On
''' a failed read or no row, the function returns False with found still 0.
''' </summary>
Public Function Get_Mandant_DeviceRechte(ByVal xDevices As String, ByVal MandantNr As Integer, ByRef found As Integer) As Boolean
    Dim xfields As Integer
    Dim xtable, xcolumns, xwhere, xsort As String
    Dim DataA(,) As String
    Dim count As Integer

    found = 0 ' nichts gefunden, oder Error

    xfields = 1 : ReDim DataA(1, xfields)

    xtable = "quadalin.VDevice_Rechte"
    xcolumns = "count(StammMandantNr)"
    xwhere = using2S("where DeviceNr in (#) and StammMandantNr=#", xDevices, MandantNr)
    xsort = ""
    If Not ReadXRowsXFields(xtable, xcolumns, xwhere, xsort, xfields, 1, DataA, 100, count) Then
        DataA = Nothing : Exit Function
    End If
    If count = 0 Then
        DataA = Nothing : Exit Function
    End If
    found = valI(DataA(1, 1), False)
    DataA = Nothing : Get_Mandant_DeviceRechte = True
End Function

''' <summary>
''' Opens the selection dialog with the current tenant preselected and returns the chosen number in
''' MandantNr. If SelectUserOtherData_xx5 returns a comma list of allowed tenants, only those are
''' offered. If that call fails with isel True, the function returns False without showing a dialog.
''' </summary>
Public Function Select_Mandant(ByVal ShowMandant0 As Boolean, ByRef MandantNr As Integer) As Boolean
    Dim ix, i, MAX_DATA, xfields As Integer
    Dim s, s1, xtable, xcolumns, xwhere, xsort, wh As String
    Dim DataA(,) As String
    Dim count As Integer
    Dim isel, done As Boolean

    MandantNr = mandant.MandantNr
    wh = ""
    s1 = "" ' z.B. 1,2,5, wenn isel=TRUE: die UserNr1,UserNr2,UserRr5 wurden selektiert
    If USER1.SelectUserOtherData_xx5(bediener, s1, isel) Then
        ' UserNr1,UserNr2,UserRr5: Es wurden so viele Records selektiert, wie Text in s1, Komma-getrennte Liste. (Liste von nicht-YES Werten)
        wh = using1S(" and MandantNr in (#)", s1)   ' UserNr1,UserNr2,UserRr5
        Dim to_tokens() As String = Microsoft.VisualBasic.Strings.Split(s1, ",")
        If to_tokens.Length > 0 Then
            For i = 0 To to_tokens.Length - 1
                ' The comparison is done on strings, so a token such as " 2" with a space does not
                ' match tenant 2.
                If CStr(MandantNr) = to_tokens(i) Then done = True : Exit For
            Next
            ' When the current tenant is not in the allowed list, the first listed tenant becomes
            ' the preselection.
            If Not done Then MandantNr = valI(to_tokens(0), False)
        End If
    Else
        If isel Then Exit Function
    End If

    xfields = 2
    ' One extra row leaves room for tenant 0, which is read when ShowMandant0 is True.
    MAX_DATA = MAX_MANDANT + 1
    ReDim DataA(MAX_DATA, xfields)

    xtable = "quadalin.VMandanten"
    xcolumns = "MandantNr,Beschreibung"
    If ShowMandant0 Then
        xwhere = "where MandantNr >=0"
    Else
        xwhere = "where MandantNr >0"
    End If
    If wh <> "" Then xwhere = xwhere & wh ' UserNr1,UserNr2,UserRr5
    xsort = ""
    If Not ReadXRowsXFields(xtable, xcolumns, xwhere, xsort, xfields, MAX_DATA, DataA, 100, count) Then
        DataA = Nothing : Exit Function
    End If
    With selectF
        .Text = LG(441)   ' Mandant selektieren:
        .lblSelect.Text = LG(442)   ' Mandant aus der Liste selektieren:

        ' Entries pass through lstSort first, then are copied into lvSelect, and lstSort is
        ' cleared afterwards.
        With .lstSort
            .Items.Clear()
            For i = 1 To count
                ix = valI(DataA(i, 1), False)
                ' The later Mid calls expect a six-character prefix: "M-" followed by the four
                ' characters from str0. For a key of "M-0005", Mid(…,3,4) gives "0005", which
                ' converts to tenant 5.
                s = "M-" & str0(ix, 4)
                s1 = Format2$(DataA(i, 1), DataA(i, 2))
                .Items.Add(s & s1)
            Next i
        End With
        With .lvSelect
            .Clear(True) : .ColumnHeaders.Add(LG(211), CPixelsX(CTwipsX(.Width) - 345), HorizontalAlignment.Left) ' Mandant
            .MultiSelect = False
            For i = 1 To selectF.lstSort.Items.Count
                ix = valI(Mid(VB6.GetItemString(selectF.lstSort, i - 1), 3, 4), False)
                s = Mid(VB6.GetItemString(selectF.lstSort, i - 1), 1, 6)
                s1 = Mid(VB6.GetItemString(selectF.lstSort, i - 1), 7)
                ' The six-character prefix becomes the item key and the rest becomes the display
                ' text. Only the entry whose number equals MandantNr starts selected.
                .ListItems.Add(s, s1, SEL_ICON_MANDANT).Selected = (ix = MandantNr)
            Next i
        End With
        .lstSort.Items.Clear()
    End With

    DataA = Nothing : ScreenMousePointer = 0 : selectF.HelpContextID = 0

    Dim dlgResult As DialogResult = selectF.ShowDialog
    DoEvents()
    ' On cancel, the function returns True only when an allowed-tenant list was applied. In that
    ' case MandantNr keeps the current or first allowed tenant; otherwise the function returns
    ' False.
    If dlgResult <> Windows.Forms.DialogResult.OK Then
        If wh <> "" Then Select_Mandant = True
        Exit Function
    End If
    ' selectF.Tag is read as a key in the "M-nnnn" form, so the text from position 3 onward is the
    ' tenant number.
    s1 = CStr(selectF.Tag)
    MandantNr = valI(Mid(s1, 3), False)
    Select_Mandant = True
    Exit Function
End Function

''' <summary>
''' Returns the tenant's Beschreibung through Get_Field. DbError reports a failed lookup.
''' </summary>
Public Function Get_Mandant_Desc(ByVal MandantNr As Integer, ByRef DbError As Boolean) As String
    Dim result As String

    result = Get_Field("quadalin.VMandanten", "Beschreibung", _
    "where MandantNr=" & MandantNr, DbError)
    Get_Mandant_Desc = result
    Exit Function
End Function

''' <summary>
''' Returns the owning tenant stored in Devices.MandantNr, converted by valI.
''' </summary>
Public Function Get_Device_Mandant(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
    Dim result As String

    result = Get_Field("quadalin.Devices", "MandantNr", _
    "where DeviceNr=" & DeviceNr, DbError)
    Get_Device_Mandant = valI(result, False)
    Exit Function
End Function

''' <summary>
''' Returns the owning tenant stored in Stamms.MandantNr, converted by valI.
''' </summary>
Public Function Get_Stamm_Mandant(ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
    Dim result As String

    result = Get_Field("quadalin.Stamms", "MandantNr", _
    "where StammNr=" & StammNr, DbError)
    Get_Stamm_Mandant = valI(result, False)

    Exit Function
End Function

Public Function Check_MandantenStamm(ByVal StammNr As Integer, ByVal StammMndt As Integer, ByVal MandantNr As Integer, ByRef DbError As Boolean) As Boolean
'Return value True if Stamm is part of Mandant selected and has the
'same StammMandantNr as selected Mandant
'ErrorFlag DBError is TRUE if there is a DB Access Error.
'DbError = FALSE in error condition wenann answer ist correct:
' (1) Stamm is part of selected Mandant
' (2) Stamm is a base-stamm not assigned to Mandant
    Dim result As String

    DbError = False : Check_MandantenStamm = False
    'If Stamm is not member of any Mandant, then return TRUE
    If HAENDLER_VERSION = False Then
        ' Without HAENDLER_VERSION, only a Stamm with no tenant passes. Any nonzero StammMndt
        ' returns False.
        If StammMndt = 0 Then Return True
        Exit Function
    End If
    'Have to test if STAMM is MemberOf Mandant
    If StammMndt <> 0 Then
        ' A Stamm owned directly by a tenant is checked without a query. For example, StammMndt=3
        ' with MandantNr=3 gives True, and with MandantNr=4 gives False.
        Return StammMndt = MandantNr
    End If

    ' A Stamm with StammMndt 0 passes only if VMandantenStamm has a link row for this tenant, that
    ' is, if the returned text equals the tenant number.
    result = Get_Field("quadalin.VMandantenStamm", "MandantNr", _
    "where StammNr=" & StammNr & " and MandantNr=" & MandantNr, DbError)

    If Not DbError Then ' Wenn aktuellen mandat zugeordnet, dann OK

        Check_MandantenStamm = (result = CStr(MandantNr))
    End If

    Exit Function
End Function

''' <summary>
''' Inserts one (EreignisInfoNr, DeviceNr) pair. The return value is whether SQL_ExecInsertStatement
''' succeeded.
''' </summary>
Public Function Insert_EreignisInfoDevice(ByVal EreignisInfoNr As Integer, ByVal DeviceNr As Integer, _
                                    ByVal DoCommit As Boolean) As Boolean
    Dim xtable, xwerte, xinsert As String
    Dim EserProcErr As Boolean

    xtable = "quadalin.Ereignis_Info_Devices"
    xwerte = EreignisInfoNr & ", " & DeviceNr
    xinsert = using2S("insert into # values(#)", xtable, xwerte)
    If Not SQL_ExecInsertStatement(xtable, "", "", xinsert, -193, _
                       EserProcErr, "", -1, DoCommit) Then
        Exit Function
    End If
    Insert_EreignisInfoDevice = True
End Function

''' <summary>
''' Links a Stamm to a tenant. It succeeds without writing when tenants are unsupported or MandantNr
''' is 0. MndtStammInsertDone becomes True only when the insert succeeds and EserProcErr stays
''' False.
''' </summary>
Public Function Insert_MandantenStamm(ByVal StammNr As Integer, ByVal MandantNr As Integer, ByVal DoCommit As Boolean, ByRef MndtStammInsertDone As Boolean, Optional ByVal DoJournal As Boolean = True) As Boolean
    Dim xtable, xwerte, xinsert, StammDesc As String
    Dim EserProcErr As Boolean

    MndtStammInsertDone = False
    'If Mandanten is not supoorted, then we are done here
    If HAENDLER_VERSION = False Or MandantNr = 0 Then
        Insert_MandantenStamm = True
        Exit Function
    End If

    xtable = "quadalin.MandantenStamm"
    xwerte = StammNr & ", " & MandantNr
    xinsert = using2S("insert into # values(#)", xtable, xwerte)
    StammDesc = Get_KartenName50(StammNr)
    ' xinsert was already built with the real tenant number, so setting -1 here changes only the
    ' value passed to SQL_ExecInsertStatement, not the row inserted.
    If Not DoJournal Then MandantNr = -1
    If Not SQL_ExecInsertStatement(TBL_STAMMSATZ, "", StammDesc, xinsert, -193, _
                            EserProcErr, bediener, MandantNr, DoCommit) Then
        Exit Function
    End If
    If Not EserProcErr Then MndtStammInsertDone = True
    Insert_MandantenStamm = True
End Function

''' <summary>
''' With MandantNr 0, every tenant link of the Stamm is deleted. Otherwise only the link to that one
''' tenant is deleted.
''' </summary>
Public Function Delete_MandantenStamm(ByVal StammNr As Integer, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
    Dim xtable, xwhere, xdelete As String
    Dim EserProcErr As Boolean

    xtable = "quadalin.MandantenStamm"
    xwhere = "where StammNr=" & StammNr
    If MandantNr <> 0 Then _
    xwhere = xwhere & " and MandantNr=" & MandantNr

    xdelete = using2S("delete from # #", xtable, xwhere)
    If Not SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", "", xdelete, 100, _
                       EserProcErr, "", -1, DoCommit) Then
        Exit Function
    End If
    Delete_MandantenStamm = True
End Function


''' <summary>
''' Links a device to a tenant, with the same early-success rule as Insert_MandantenStamm. It first
''' looks up the device name and type for SQL_ExecInsertStatement, and it returns False before
''' inserting if the type lookup fails.
''' </summary>
Public Function Insert_MandantenDevice(ByVal DeviceNr As Integer, ByVal MandantNr As Integer, ByVal DoCommit As Boolean, ByRef MndtDevInsertDone As Boolean) As Boolean
    Dim xtable, xwerte, xinsert, DeviceDesc, xdevTyp As String
    Dim DevTypErr, EserProcErr As Boolean

    MndtDevInsertDone = False
    'If Mandanten is not supoorted, then we are done here
    If HAENDLER_VERSION = False Or MandantNr = 0 Then
        Insert_MandantenDevice = True
        Exit Function
    End If

    xtable = "quadalin.MandantenDevice"
    xwerte = DeviceNr & ", " & MandantNr
    xinsert = using2S("insert into # values(#)", xtable, xwerte)
    DeviceDesc = DEVICE1.Get_LeserName50(DeviceNr)
    xdevTyp = DEVICE1.Get_DeviceTyp(DeviceNr, DevTypErr)
    If DevTypErr Then Exit Function

    If Not SQL_ExecInsertStatement(TBL_LESER, xdevTyp, DeviceDesc, xinsert, -193, _
                            EserProcErr, bediener, MandantNr, DoCommit) Then
        Exit Function
    End If
    If Not EserProcErr Then MndtDevInsertDone = True
    Insert_MandantenDevice = True
End Function

''' <summary>
''' Copies every positive tenant link of DeviceNr onto HandheldNr by calling Insert_MandantenDevice
''' for each one. It stops at the first failed insert, and links already written are not removed
''' here.
''' </summary>
Public Function Insert_MandantenHandheld0(ByVal HandheldNr As Integer, ByVal DeviceNr As Integer, _
                        ByVal DoCommit As Boolean) As Boolean
    Dim xtable, xwhere, xfrom As String
    Dim i, max, count, MndtNr As Integer
    Dim MndtInsertDone, DbError As Boolean
    Dim DataA(,) As String
    'If Mandanten is not supoorted, then we are done here
    If HAENDLER_VERSION = False Then
        Insert_MandantenHandheld0 = True
        Exit Function
    End If
    ' Fall Vorhandensein eines Detenbestands:
    ' Mandanten aufgrund der Devices ins Geteratelager übertragen:
    max = MAX_MANDANT + 1
    xtable = "quadalin.VMandantenDevice" : xfrom = "MandantNr" : xwhere = "where DeviceNr=" & DeviceNr

    ReDim DataA(max, 1)
    If Not ReadXRowsXFields(xtable, xfrom, xwhere, "", 1, max, DataA, 100, count) Then
        DataA = Nothing : Exit Function
    End If
    For i = 1 To count
        MndtNr = StringToInt(DataA(i, 1), 0, 0, 0)
        If MndtNr > 0 Then
            If Not Insert_MandantenDevice(HandheldNr, MndtNr, DoCommit, MndtInsertDone) Then
                DataA = Nothing : Exit Function
            End If
        End If
    Next
    DataA = Nothing : Insert_MandantenHandheld0 = True
End Function

''' <summary>
''' With MandantNr 0, every tenant link of the device is deleted. Otherwise only the link to that
''' one tenant is deleted.
''' </summary>
Public Function Delete_MandantenDevice(ByVal DeviceNr As Integer, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
    Dim xtable, xwhere, xdelete As String
    Dim EserProcErr As Boolean

    xtable = "quadalin.MandantenDevice"
    xwhere = "where DeviceNr=" & DeviceNr
    If MandantNr <> 0 Then _
    xwhere = xwhere & " and MandantNr=" & MandantNr

    xdelete = using2S("delete from # #", xtable, xwhere)
    If Not SQL_ExecDeleteStatement(TBL_LESER, "", "", xdelete, 100, _
                       EserProcErr, "", -1, DoCommit) Then
        Exit Function
    End If
    Delete_MandantenDevice = True
End Function

''' <summary>
''' Appends a tenant filter to xwhere, which must already hold a WHERE clause because " and " is
''' prepended. This happens only when ShowMandant is set and MandantNr is above 0. When ShowMandant
''' is off, it sets CheckMandant instead and leaves xwhere unchanged.
''' </summary>
Public Sub MandantSelectX1(ByVal MandantNr As Integer, ByVal xtable As String, ByRef xwhere As String)
    If ShowMandant Then
        If MandantNr > 0 Then
            If HAENDLER_VERSION Then
                ' With USE_FBSQL the table name goes in without the quadalin prefix, as
                ' MandantSelectX expects.
                If USE_FBSQL Then xtable = Remove_QuadaLin(xtable)
                xwhere = xwhere & " and " & MandantSelectX(MandantNr, xtable)
            Else
                ' Without HAENDLER_VERSION, rows of tenant 0 are also accepted next to the given
                ' tenant.
                xwhere = xwhere & using1I(" and MandantNr in (0,#)", MandantNr)
            End If
            Exit Sub
        End If
    Else
        CheckMandant = True
    End If
End Sub


' Get Where-Klausel für die Tabelle #:
Public Function MandantSelectX(ByVal MandantNr As Integer, ByVal xtable As String) As String
    Dim MndtWhere, where, s As String

    If EvtConnected Or HAENDLER_VERSION = False Then
        ' Eser Enterprise keine Mandantfähig, also immer die CheckMandant-Condition des Users
        MandantSelectX = mandant.MandantSelect2 : Exit Function
    End If
    ' Here: Mandantfähig, EvtConnected=False
    MndtWhere = "MandantNr=" & MandantNr
    Dim Remove As String = ""
    ' With USE_FBSQL, the table name is given the quadalin prefix so it can match the Case labels
    ' below. The prefix is removed again from the finished fragment.
    If USE_FBSQL Then
        Remove = "quadalin."
        If InStr(1, xtable, Remove, vbTextCompare) = 1 Then
            If DO_DEBUGMODE Then MsgBox1("MandantSelectX: " & xtable & " ('quadalin.table' not expected.!)", MsgBoxStyle.Exclamation, "DEBUGMODE")
        Else
            xtable = Remove & xtable
        End If
    End If
    ' The match is exact text, so a different spelling or alias goes to Case Else.
    Select Case xtable
        Case "quadalin.Stamms", "quadalin.VStamms"
            where = "StammNr in (select StammNr from quadalin.VMandantenStamm where " & MndtWhere & ")"
        ' The aliased form "quadalin.Devices dx" must match literally; any other alias falls to
        ' Case Else.
        Case "quadalin.Devices", "quadalin.Devices dx", "quadalin.VDevices", "quadalin.VDevice_Zuordnung", "quadalin.VDevice_Rechte"
            where = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & MndtWhere & ")"
        Case "quadalin.VEreignisse", "quadalin.VEreignis_Info_Devices"
            where = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & MndtWhere & ")"
        ' Event infos are filtered in two steps: through the devices attached to each event info,
        ' then through the tenant's devices.
        Case "quadalin.Ereignis_Infos"     ' EreignisInfos: Join to DeviceNr
            s = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & MndtWhere & ")"
            where = "EreignisInfoNr in (select EreignisInfoNr from quadalin.VEreignis_Info_Devices where " & s & ")"
        ' Tables not listed here get mandant.MandantSelect2 instead, without the MandantNr test.
        Case Else
            MandantSelectX = mandant.MandantSelect2 : Exit Function
    End Select
    ' Example for tenant 3 on quadalin.Stamms: "(MandantNr=3 or StammNr in (select StammNr from
    ' quadalin.VMandantenStamm where MandantNr=3))", so a row passes if owned directly or linked.
    s = "(" & MndtWhere & " or " & where & ")"
    ' Every occurrence of the prefix is removed, including inside the subselects. For example,
    ' "quadalin.VMandantenDevice" becomes "VMandantenDevice".
    If USE_FBSQL Then
        If InStr(1, s, Remove, vbTextCompare) > 0 Then
            s = Replace(s, Remove, "", 1, -1, vbTextCompare)
        End If
    End If
    MandantSelectX = s : Exit Function
End Function

End Module
