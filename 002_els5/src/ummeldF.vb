' Dialog for one line, identified by LineNr, that lists the line's devices of the types in
' TYP_UM_RDR and edits two things: their assignments in quadalin.IO_Device_Zuordnung and two
' status bits of the line's LX_I1 field. The caller sets the line and the device filter through
' SetAcmLine before the form is shown. Load then builds captions and columns, and Shown fills
' lvLeser from quadalin.Devices and reads the status bits into chkUM. Clicking a device lists its
' assigned devices in lvLeserZuo, and the context menu inserts or deletes assignments through a
' short Timer1 delay, writing to the database at once. OK writes the bits and sends an online
' command, and Unload journals any change.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Friend Class ummeldF
    Inherits System.Windows.Forms.Form
	'merk: UPDATE bzw. InputMask für Line-Laenge in ELS_5.frm
	'----------------------------------------
	' UM - Line-Editor
	'----------------------------------------
    Private f1 As findlvF
    ''' <summary>
    ''' f1 (above) and f2 are handed to Find_lv by the xStartFind handlers of lvLeser and
    ''' lvLeserZuo, and both are released through UnloadNewFindLvF in Unload.
    ''' </summary>
    Private f2 As findlvF
    ''' <summary>
    ''' Quoted, comma-separated list of device type codes set by SetAcmLine, e.g. "'32','34'". It is
    ''' substituted unchanged into every "DeviceTyp in (#)" clause, so it must keep its quotes and
    ''' commas.
    ''' </summary>
    Private TYP_UM_RDR As String
    ''' <summary>
    ''' ORDER BY clause for all device reads, also chosen by SetAcmLine.
    ''' </summary>
    Private SortOrder As String
    ''' <summary>
    ''' Records how the form is closing: ulLoading during Load, ulUser once Shown has finished,
    ''' ulCancel from Esc and ulUnload from Unload.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	'
    Private umStat As Integer, LineNr As Integer
    ''' <summary>
    ''' TimerAction tells Timer1_Tick which deferred menu action to run: 1 insert, 2 delete, 0 none.
    ''' ICON_UM_RDR marks devices that have at least one assignment row as input.
    ''' </summary>
    Private TimerAction As Integer, ICON_UM_RDR As Integer
    ''' <summary>
    ''' Icon for filtered devices that have no assignment row as input; mZuo_DeleteX switches back
    ''' to it when a device's last assignment is removed.
    ''' </summary>
    Private ICON_UM_RDR_ZE0 As Integer
    ''' <summary>
    ''' Icon for the candidate devices listed in selectF by Get_UmFreeFoLeser.
    ''' </summary>
    Private SEL_ICON_UM_RDR As Integer
    '
    Private FormMousePtr As Integer
    '
    Private LineRunning As Boolean, PassControlActive As Boolean, ConfigChanged As Boolean, IsAcmLine As Boolean
    ''' <summary>
    ''' Guards the one-time setup in Load and the cleanup in Unload; the Disposed handler clears it.
    ''' </summary>
    Private FormLoaded As Boolean


    ''' <summary>
    ''' Public close path. When the form was loaded, it writes one journal entry if ConfigChanged is
    ''' set. ConfigChanged is reset first, so a repeated call writes no second entry. It then clears
    ''' both lists, releases both find dialogs, and sets UnloadMode to ulUnload before Close.
    ''' </summary>
    Public Sub Unload()
        If FormLoaded Then
            'Journal:
            If ConfigChanged Then
                ConfigChanged = False
                DATABASE.Write_Journal("U", USINGX.using1I(ELS_5.LG(1116), LineNr), "", ELS5_FCT.Format2(ELS_5.LG(494), ELS_5.LG(1285)), ELS_5.bediener, ELS_5.mandant.MandantNr, True)
            End If
            Me.lvLeserZuo.Clear(True)
            Me.lvLeser.Clear(True)
            ELS5_FCT.UnloadNewFindLvF(f1)
            ELS5_FCT.UnloadNewFindLvF(f2)
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
	''' <summary>
	''' Maps numeric cursor codes to WinForms cursors: 0 gives default, 11 gives wait and 13 gives
	''' app-starting, and any other value raises error 5. The stored value also serves as a busy
	''' flag, because mZuo_InsertX and mZuo_DeleteX return at once unless it is 0.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
        Set(ByVal value As Integer)
            FormMousePtr = value

            Select Case FormMousePtr
                Case 0 'VB6.MousepointerConstants.vbDefault
                    Me.Cursor = Cursors.Default
                Case 11 'VB6.MousepointerConstants.vbHourglass
                    Me.Cursor = Cursors.WaitCursor
                Case 13 'VB6.MousepointerConstants.vbAppStarting
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
	End Property

    ''' <summary>
    ''' Returns True when at least one device of the given types on LineNr appears in
    ''' quadalin.IO_Device_Zuordnung. It checks the I_DeviceNr column first and the O_DeviceNr
    ''' column only if that count is zero. TypUmRdr must be a quoted list such as "'32','34'". A
    ''' database error leaves the result False with DbError True.
    ''' </summary>
    Private Function IO_DeviceExists(ByVal TypUmRdr As String, ByRef DbError As Boolean) As Boolean
		'Parameter: TypUmRdr = " alle onlinefähigen
        Dim xIODev As String
        ' The subquery is kept as text and embedded inside the IN clause, so each Get_Count runs a
        ' single statement with a nested select.
        xIODev = USINGX.using1S("select distinct I_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
        Dim xSQL As String, xTabelle As String = "quadalin.Devices"
        xSQL = USINGX.using2S("where DeviceTyp in (#) and LineNr=#", TypUmRdr, CStr(LineNr))
        xSQL = xSQL & USINGX.using1S(" and DeviceNr in (#)", xIODev)
        Dim RecCount As Integer = ELS_5.Get_Count(xTabelle, xSQL, 0, DbError)
        If Not DbError Then
            If RecCount > 0 Then
                IO_DeviceExists = True
                Exit Function
            End If
            xIODev = USINGX.using1S("select distinct O_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
            xSQL = USINGX.using2S("where DeviceTyp in (#) and LineNr=#", TypUmRdr, CStr(LineNr))
            xSQL = xSQL & USINGX.using1S(" and DeviceNr in (#)", xIODev)
            RecCount = ELS_5.Get_Count(xTabelle, xSQL, 0, DbError)
            If Not DbError AndAlso RecCount > 0 Then IO_DeviceExists = True
        End If
    End Function

    ''' <summary>
    ''' Must run before the form is shown, because Load reads IsAcmLine and TYP_UM_RDR for the label
    ''' and every query filters on LineNr and TYP_UM_RDR. For an Acm line the type list depends on
    ''' the transfer mode flags. In indexed mode '32','34' is replaced by '36' when none of those
    ''' devices is mapped. With XXX_PTG_DEVICES, whichever list was chosen is replaced by '3C' when
    ''' it has no mapped device. Other lines use '18' and sort by LeserNr only.
    ''' </summary>
    Public Sub SetAcmLine(ByVal xbool As Boolean, ByVal xLine As Integer)
        IsAcmLine = xbool
        LineNr = xLine
        Dim dbError As Boolean
        If IsAcmLine Then
            'def hier die Filter
            If ELS_5.PRO_TRSMODE_INDIZIERT Then
                TYP_UM_RDR = "'32','34'"
                If Not IO_DeviceExists(TYP_UM_RDR, dbError) Then TYP_UM_RDR = "'36'"
            Else
                If ELS_5.PRO_TRSMODE_INTELLIGENT Then
                    TYP_UM_RDR = "'32','34','42'"
                Else
                    TYP_UM_RDR = "'32','34','36','26'"
                End If
            End If
            If ELS_5.XXX_PTG_DEVICES Then
                If Not IO_DeviceExists(TYP_UM_RDR, dbError) Then TYP_UM_RDR = "'3C'"
            End If
            ICON_UM_RDR = ICON_STG_ACM
            ICON_UM_RDR_ZE0 = ICON_STG_ACM_ZE0
            SEL_ICON_UM_RDR = SEL_ICON_STG_ACM
            SortOrder = "order by Beschreibung,LeserNr,DeviceNr"
        Else
            TYP_UM_RDR = "'18'"
            ICON_UM_RDR = ICON_PTG_RDR
            ICON_UM_RDR_ZE0 = ICON_PTG_RDR_ZE0
            SEL_ICON_UM_RDR = SEL_ICON_PTG_RDR
            SortOrder = "order by LeserNr"
        End If
    End Sub
    ''' <summary>
    ''' Reads LX_I1 for LineNr into umStat and mirrors bit 1 into chkUM(1) and bit 2 into chkUM(0).
    ''' A database error returns before the boxes are touched. umStat is assigned before the boxes
    ''' change, so the CheckStateChanged handler they trigger compares against the new value and
    ''' leaves OK disabled. Example: LX_I1 = 3 checks both, and 2 checks only chkUM(0).
    ''' </summary>
    Private Sub Get_UmStatus()
        Dim xTabelle As String, xFeld As String, xSQL As String
        Dim dbError As Boolean
        xTabelle = "quadalin.Lines"
        xFeld = "LX_I1"
        xSQL = "where LineNr=" & LineNr
        umStat = ELS_5.Get_Result(xTabelle, xFeld, xSQL, dbError)
        If dbError Then Exit Sub

        If (umStat And 1) = 1 Then
            chkUM(1).CheckState = CheckState.Checked
        Else
            chkUM(1).CheckState = CheckState.Unchecked
        End If
        If (umStat And 2) = 2 Then
            chkUM(0).CheckState = CheckState.Checked
        Else
            chkUM(0).CheckState = CheckState.Unchecked
        End If
    End Sub
    Private Sub Set_UmStatus()
        'setzt LX_I1, macht kein Journal-Eintrag
        'wird bei cmdOK_click automatisch ausgeführt
        Dim NeuUmStat As Integer
        ' Each bit is forced on with Or and then cleared with Xor when its box is unchecked,
        ' leaving every other bit of umStat intact. Example: umStat = 6, chkUM(1) checked,
        ' chkUM(0) unchecked: 6 Or 1 = 7, 7 Or 2 = 7, 7 Xor 2 = 5.
        NeuUmStat = umStat
        NeuUmStat = NeuUmStat Or 1
        If chkUM(1).CheckState = CheckState.Unchecked Then NeuUmStat = NeuUmStat Xor 1
        NeuUmStat = NeuUmStat Or 2
        If chkUM(0).CheckState = CheckState.Unchecked Then NeuUmStat = NeuUmStat Xor 2
        '
        Dim xtabel As String, xfelder As String, xsql, xstr As String
        Dim dbError As Boolean
        xtabel = "quadalin.Lines"
        xfelder = " set LX_I1=" & NeuUmStat
        xsql = " where LineNr=" & LineNr
        xstr = "update " & xtabel & xfelder & xsql
        '
        If SQL_ExecUpdateStatement(xtabel, "", "", xstr, 0, dbError, "", -1, True) Then
            umStat = NeuUmStat
        End If
    End Sub
    ''' <summary>
    ''' Fills lvLeser with the line's devices of the filter types. Devices that appear as I_DeviceNr
    ''' in the mapping come first with ICON_UM_RDR, then the rest with ICON_UM_RDR_ZE0, each group
    ''' in SortOrder. Columns follow the field list Beschreibung, DeviceNr, LeserNr (padded to
    ''' LeserNrLen), so other methods read the device number from SubItems(1). Finally the first
    ''' item is selected and DoClick is called.
    ''' </summary>
    Private Sub Get_UmLeser()
        On Error GoTo L2
        Dim strFeldListe As String, xSQL As String, xSortOrder As String
        Dim xAnz As Integer, ElmtAnz As Integer, ResultCount As Integer
        Dim dbError As Boolean, IsResidual As Boolean, delError As Boolean
        Dim Inhalt(,) As String, xSB As String
        Dim xLV As ListViewItem
        Dim i As Integer
        '
        If IsAcmLine AndAlso (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
            'delete betr. devices, welche am Pro ev. als UM hängen, obwohl sie am Clt Indizierer sind
            strFeldListe = "DeviceNr"
            xSB = USINGX.using1S("select distinct I_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
            xSQL = USINGX.using2S("where not DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
            xSQL = xSQL & USINGX.using1S(" and DeviceNr in (#)", xSB)
            xAnz = ELS_5.Get_Count("quadalin.Devices", xSQL, 0, dbError)
            If dbError Then Exit Sub
            If xAnz > 0 Then
                xSortOrder = "order by DeviceNr"
                ElmtAnz = 1
                ReDim Inhalt(xAnz, ElmtAnz)
                If Not ELS_5.ReadXRowsXFields("quadalin.Devices", strFeldListe, xSQL, xSortOrder, ElmtAnz, xAnz, Inhalt, 100, ResultCount, IsResidual, 0, 0) Then Exit Sub
                If ResultCount > 0 Then
                    ' The found device numbers are joined into one comma list, reading rows from
                    ' index 1. Example: devices 5 and 9 give "where I_DeviceNr in (5,9)".
                    xSB = Inhalt(1, 1)
                    For i = 2 To ResultCount
                        xSB = xSB & "," & Inhalt(i, 1)
                    Next i
                    xSQL = USINGX.using1S("where I_DeviceNr in (#)", xSB)
                    Dim cmdStr As String
                    cmdStr = "delete from quadalin.IO_Device_Zuordnung " & xSQL
                    If Not SQL_ExecDeleteStatement("quadalin.IO_Device_Zuordnung", "", "", cmdStr, 0, delError, "", -1, True) Then Exit Sub
                End If
            End If
            ' Same cleanup for the output side, reusing the single-field list set above.
            xSB = USINGX.using1S("select distinct O_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
            xSQL = USINGX.using2S("where not DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
            xSQL = xSQL & USINGX.using1S(" and DeviceNr in (#)", xSB)
            xAnz = ELS_5.Get_Count("quadalin.Devices", xSQL, 0, dbError)
            If dbError Then Exit Sub
            If xAnz > 0 Then
                xSortOrder = "order by DeviceNr"
                ElmtAnz = 1
                ReDim Inhalt(xAnz, ElmtAnz)
                If Not ELS_5.ReadXRowsXFields("quadalin.Devices", strFeldListe, xSQL, xSortOrder, ElmtAnz, xAnz, Inhalt, 100, ResultCount, IsResidual, 0, 0) Then Exit Sub
                If ResultCount > 0 Then
                    xSB = Inhalt(1, 1)
                    For i = 2 To ResultCount
                        xSB = xSB & "," & Inhalt(i, 1)
                    Next i
                    xSQL = USINGX.using1S("where O_DeviceNr in (#)", xSB)
                    Dim cmdStr As String
                    cmdStr = "delete from quadalin.IO_Device_Zuordnung " & xSQL
                    If Not SQL_ExecDeleteStatement("quadalin.IO_Device_Zuordnung", "", "", cmdStr, 0, delError, "", -1, True) Then Exit Sub
                End If
            End If
        End If
        strFeldListe = "Beschreibung,DeviceNr,LeserNr"
        ' xSB keeps this subquery text, so the second read below can select the complement with
        ' "Not DeviceNr in".
        xSB = USINGX.using1S("select distinct I_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
        xSQL = USINGX.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        xSQL = xSQL & USINGX.using1S(" and DeviceNr in (#)", xSB)
        xSortOrder = SortOrder
        xAnz = ELS_5.Get_Count("quadalin.Devices", xSQL, 1, dbError)
        ElmtAnz = 3
        ReDim Inhalt(xAnz, ElmtAnz)
        ' lvLeser is cleared only when the first read succeeds; if it fails, the second read is
        ' skipped as well.
        If ELS_5.ReadXRowsXFields("quadalin.Devices", strFeldListe, xSQL, xSortOrder, ElmtAnz, xAnz, Inhalt, 100, ResultCount, IsResidual, 0, 0) Then
            lvLeser.Clear(False)
            For i = 1 To ResultCount
                xLV = lvLeser.ListItems.Add(Inhalt(i, 1), ICON_UM_RDR)
                If i = 1 Then xLV.Selected = False
                xLV.SubItems.Add(Inhalt(i, 2))
                xLV.SubItems.Add(ELS_5.strSpaceS(Inhalt(i, 3), LeserNrLen))
            Next i
            '2. Substitutes
            xSQL = USINGX.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
            xSQL = xSQL & USINGX.using1S(" and Not DeviceNr in (#)", xSB)
            xAnz = ELS_5.Get_Count("quadalin.Devices", xSQL, 1, dbError)
            ElmtAnz = 3
            ReDim Inhalt(xAnz, ElmtAnz)
            If ELS_5.ReadXRowsXFields("quadalin.Devices", strFeldListe, xSQL, xSortOrder, ElmtAnz, xAnz, Inhalt, 100, ResultCount, IsResidual, 0, 0) Then
                For i = 1 To ResultCount
                    xLV = lvLeser.ListItems.Add(Inhalt(i, 1), ICON_UM_RDR_ZE0)
                    If i = 1 Then xLV.Selected = False
                    xLV.SubItems.Add(Inhalt(i, 2))
                    xLV.SubItems.Add(ELS_5.strSpaceS(Inhalt(i, 3), LeserNrLen))
                Next i
                ' first on list is selected
                If lvLeser.ListItems.Count > 0 Then
                    lvLeser.ListItems(0).Selected = True
                    lvLeser.DoClick(True)
                End If
            End If
        End If
' Common exit for both normal completion and errors. L2 shows the error and resumes here, so the
' array is released on every path.
L1:
        xLV = Nothing
        Erase Inhalt
        Exit Sub
L2:
        ELS5_FCT.Display_ErrMsg(VB.Err, Me.Name, "Get_UmLeser", "", False)
        Resume L1
    End Sub
    ''' <summary>
    ''' Lists in lvLeserZuo the devices of the filter types on this line that DeviceNr maps to as
    ''' O_DeviceNr in quadalin.IO_Device_Zuordnung. The subquery is only embedded in the IN clause,
    ''' never run on its own.
    ''' </summary>
    Private Sub Get_UmFoLeser(ByVal DeviceNr As Integer)
        On Error GoTo L1
        Dim strFeldListe As String, xSQL As String, xSortOrder As String
        Dim xAnz As Integer, ElmtAnz As Integer, ResultCount As Integer
        Dim dbError As Boolean, IsResidual As Boolean
        Dim Inhalt(,) As String
        Dim xLV As ListViewItem
        Dim i As Integer
        '
        strFeldListe = "Beschreibung,DeviceNr,LeserNr"
        Dim xSB As String
        xSB = USINGX.using2S("select O_DeviceNr as DeviceNr from # where I_DeviceNr=#", "quadalin.IO_Device_Zuordnung", CStr(DeviceNr))
        ' With USE_FBSQL, the first " as DeviceNr" alias (compared case-insensitively) is removed
        ' from the subquery text before it is embedded.
        If USE_FBSQL Then xSB = Replace(xSB, " as DeviceNr", "", 1, 1, CompareMethod.Text)
        xSQL = USINGX.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        xSQL = xSQL & USINGX.using1S(" and DeviceNr in (#)", xSB)
        xSortOrder = SortOrder
        xAnz = ELS_5.Get_Count("quadalin.Devices", xSQL, 1, dbError)
        ElmtAnz = 3
        ReDim Inhalt(xAnz, ElmtAnz)

        If ELS_5.ReadXRowsXFields("quadalin.Devices", strFeldListe, xSQL, xSortOrder, ElmtAnz, xAnz, Inhalt, 100, ResultCount, IsResidual, 0, 0) Then
            ' The previous device's assignments are cleared only after a successful read and only
            ' when the list is not empty, followed by a 100 ms pause.
            If lvLeserZuo.ListItems.Count > 0 Then
                'blanker Item "         1"
                lvLeserZuo.Clear(False)
                ELS5_FCT.pause(100)
            End If
            For i = 1 To ResultCount
                xLV = lvLeserZuo.ListItems.Add(Inhalt(i, 1), ICON_UM_RDR)
                If i = 1 Then xLV.Selected = False
                xLV.SubItems.Add(Inhalt(i, 2))
                xLV.SubItems.Add(ELS_5.strSpaceS(Inhalt(i, 3), LeserNrLen))
            Next i
        End If
L0:
        xLV = Nothing
        Erase Inhalt
        Exit Sub
L1:
        ELS5_FCT.Display_ErrMsg(VB.Err, Me.Name, "Get_UmFoLeser", "", False)
        Resume L0
    End Sub
    ''' <summary>
    ''' Fills selectF.lvSelect with candidates for new assignments: devices of the filter types on
    ''' this line that DeviceNr does not yet map to. Returns True when the read succeeds, even with
    ''' no candidates. A failed read or a runtime error returns False, and mZuo_InsertX then stops
    ''' without showing selectF.
    ''' </summary>
    Private Function Get_UmFreeFoLeser(ByVal DeviceNr As Integer) As Boolean
        On Error GoTo L1
        Dim strFeldListe As String, xSQL As String, xSortOrder As String
        Dim xAnz As Integer, ElmtAnz As Integer, ResultCount As Integer
        Dim dbError As Boolean, IsResidual As Boolean
        Dim Inhalt(,) As String
        Dim xLV As ListViewItem
        Dim i As Integer
        '
        strFeldListe = "Beschreibung,DeviceNr,LeserNr"
        Dim xSB As String
        xSB = using2S("select O_DeviceNr as DeviceNr from # where I_DeviceNr=#", "quadalin.IO_Device_Zuordnung", CStr(DeviceNr))
        If USE_FBSQL Then xSB = Replace(xSB, " as DeviceNr", "", 1, 1, CompareMethod.Text)
        xSQL = using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        xSQL = xSQL & USINGX.using1S(" and not DeviceNr in (#)", xSB)
        xSortOrder = SortOrder
        xAnz = ELS_5.Get_Count("quadalin.Devices", xSQL, 1, dbError)
        ElmtAnz = 3
        ReDim Inhalt(xAnz, ElmtAnz)

        If Not ELS_5.ReadXRowsXFields("quadalin.Devices", strFeldListe, xSQL, xSortOrder, ElmtAnz, xAnz, Inhalt, 100, ResultCount, IsResidual, 0, 0) Then Exit Function
        For i = 1 To ResultCount
            ' DeviceNr itself is skipped by comparing the DeviceNr column as text. Example: for
            ' DeviceNr 12 a row whose column reads "12" is left out, so a device is never offered
            ' as its own target.
            If Not Inhalt(i, 2) = CStr(DeviceNr) Then
                xLV = selectF.lvSelect.ListItems.Add(Inhalt(i, 1), SEL_ICON_UM_RDR)
                If i = 1 Then xLV.Selected = False
                xLV.SubItems.Add(Inhalt(i, 2))
                xLV.SubItems.Add(ELS_5.strSpaceS(Inhalt(i, 3), LeserNrLen))
            End If
        Next i

        Get_UmFreeFoLeser = True
L0:
        xLV = Nothing
        Erase Inhalt
        Exit Function
L1:
        ELS5_FCT.Display_ErrMsg(VB.Err, Me.Name, "Get_UmFreeFoLeser", "", False)
        Resume L0
        Resume Next
    End Function
    ''' <summary>
    ''' Enables OK only when at least one box differs from its bit in umStat: chkUM(1) from bit 1,
    ''' chkUM(0) from bit 2. Example: umStat = 1 with both boxes checked: bit 1 matches, but bit 2
    ''' is 0 while chkUM(0) is checked, so OK is enabled.
    ''' </summary>
    Private Sub chkUM_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUM.CheckStateChanged
        Dim Dirty As Boolean
        cmdOk.Enabled = False
        If chkUM(1).CheckState = CheckState.Checked Then
            Dirty = ((umStat And 1) = 0)
        Else
            Dirty = ((umStat And 1) = 1)
        End If
        ' One difference is enough, so the second box is not compared.
        If Dirty Then cmdOk.Enabled = True : Exit Sub
        If chkUM(0).CheckState = CheckState.Checked Then
            Dirty = ((umStat And 2) = 0)
        Else
            Dirty = ((umStat And 2) = 2)
        End If
        If Dirty Then cmdOk.Enabled = True
    End Sub
    ''' <summary>
    ''' Only marks the close as cancelled and sets DialogResult. Assignment edits made through the
    ''' menu are already in the database and stay there.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Writes the status bits, then reruns the change handler, so OK is disabled again when the
    ''' write succeeded. lvLeserZuo is disabled while the line runs with chkUM(1) checked; otherwise
    ''' it is re-enabled with the tooltip kept in its Tag. The online command "UM" is sent with the
    ''' negated line number, and ConfigChanged makes Unload write a journal entry.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Set_UmStatus()
        chkUM_CheckStateChanged(chkUM(0), New System.EventArgs())
        PassControlActive = LineRunning And chkUM(1).CheckState = CheckState.Checked
        lvLeserZuo.Enabled = Not PassControlActive
        If lvLeserZuo.Enabled Then
            lvLeserZuo.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            Me.ToolTip1.SetToolTip(lvLeserZuo, CStr(lvLeserZuo.Tag))
        Else
            lvLeserZuo.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            Me.ToolTip1.SetToolTip(lvLeserZuo, "")
        End If
        Send_OnlineCmd("UM", -LineNr, 0, "", True, 0, False)
        ConfigChanged = True
    End Sub
    Private Sub ummeldF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 without Shift, Ctrl or Alt opens help context 0; every other key is ignored here.
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
            Select Case KeyCode
                Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(0)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Loads data only after the form is visible. The wait cursor and status text come first, and
    ''' DoEvents lets them paint before the device list and then the status bits are read.
    ''' LineRunning comes from chkUM(1).Tag being "1". lvLeserZuo stays usable only when pass
    ''' control is off and lvLeser holds at least one device. Otherwise it is greyed out and loses
    ''' its tooltip.
    ''' </summary>
    Private Sub ummeldF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        MousePointer = 11
        lblAction.Text = USINGX.using1I(ELS_5.LG(1286), LineNr) & "..."
        Application.DoEvents()
        Get_UmLeser()
        Get_UmStatus()
        LineRunning = CStr(chkUM(1).Tag) = "1"
        PassControlActive = LineRunning And chkUM(1).CheckState = CheckState.Checked
        If PassControlActive Or lvLeser.ListItems.Count = 0 Then
            lvLeserZuo.Enabled = False
            lvLeserZuo.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            Me.ToolTip1.SetToolTip(lvLeserZuo, "")
        End If
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
    Private Sub ummeldF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            CenterToParent()
            Me.Text = ELS_5.ELS5_INFO & ELS_5.LG(1285)
            lblAction.Text = "" 'wird dynamisch gesetzt!
            If IsAcmLine Then
                If TYP_UM_RDR = "'3C'" Then
                    lblLeser.Text = DEVICE1.xDeviceTypen(60)
                Else
                    lblLeser.Text = DEVICE1.xDeviceTypen(50)
                End If
            Else
                lblLeser.Text = DEVICE1.xDeviceTypen(24)
            End If
            lblLeserZuo.Text = ELS_5.LG(1287)
            frm1.Text = ""
            frm2.Text = ""
            frm3.Text = ""
            lvLeser.SmallIcons = els5F.imgSmallIcons
            With lvLeser.ColumnHeaders
                .Add(ELS_5.LG(255), CPixelsX(1885))
                .Add(ELS_5.LG(169), CPixelsX(765), HorizontalAlignment.Center)
                .Add(ELS_5.leser, CPixelsX(810), HorizontalAlignment.Center)
            End With
            lvLeser.FitColumnWidth1(1, 1885)
            ' lvLeser allows a single selection because lvLeserZuo always shows one device's
            ' assignments; lvLeserZuo allows several for multi-delete.
            lvLeser.MultiSelect = False
            lvLeserZuo.SmallIcons = els5F.imgSmallIcons
            With lvLeserZuo.ColumnHeaders
                .Add(ELS_5.LG(255), CPixelsX(1885))
                .Add(ELS_5.LG(169), CPixelsX(765), HorizontalAlignment.Center)
                .Add(ELS_5.leser, CPixelsX(810), HorizontalAlignment.Center)
            End With
            lvLeserZuo.FitColumnWidth1(1, 1885)
            lvLeserZuo.MultiSelect = True
            ToolTip1.SetToolTip(lvLeserZuo, ELS_5.LG(250))
            ' The tooltip text is kept in Tag, so cmdOk_Click can restore it after the list was
            ' disabled and its tooltip emptied.
            lvLeserZuo.Tag = ToolTip1.GetToolTip(lvLeserZuo)
            tsmZuo_Insert.Text = ELS_5.LG(22)
            tsmZuo_Delete.Text = "&" & ELS_5.LG(1273)
            lvLeserZuo.ContextMenuStrip = cmsZuo
            chkUM(0).Text = ELS_5.LG(1288)
            chkUM(1).Text = ELS_5.LG(1289)
            cmdOk.Text = ELS_5.LG(92)
            cmdEsc.Text = ELS_5.LG(379)
        End If
    End Sub
    Private Sub ummeldF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Clearing the flag lets a later load repeat the setup and makes Unload skip list cleanup
        ' and find-dialog release.
        FormLoaded = False
    End Sub
    ''' <summary>
    ''' Loads the assignments of the selected device, whose number is read from SubItems(1). It runs
    ''' under a wait cursor and then restores the pointer value that was active before, rather than
    ''' forcing the default.
    ''' </summary>
    Private Sub lvLeser_ClickX() Handles lvLeser.ClickX
        Dim xLV As ListViewItem
        xLV = lvLeser.SelectedItem

        If xLV Is Nothing Then Exit Sub
        Dim xMousePointer As Integer
        xMousePointer = MousePointer
        MousePointer = 11
        Application.DoEvents()
        Get_UmFoLeser(ELS5_FCT.valI(xLV.SubItems(1).Text, False))
        MousePointer = xMousePointer
        xLV = Nothing
    End Sub
    Private Sub lvLeser_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvLeser.xStartFind
        ' Each list has its own find dialog field, and the handler reports findlvF_loaded = True
        ' after Find_lv.
        Find_lv(Me, f1, lvLeser, FindNext) : findlvF_loaded = True
    End Sub
    Private Sub lvLeserZuo_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvLeserZuo.xStartFind
        Find_lv(Me, f2, lvLeserZuo, FindNext) : findlvF_loaded = True
    End Sub
    ''' <summary>
    ''' Menu actions are not run in the click handler. They are queued through TimerAction and a 10
    ''' ms Timer1 interval and dispatched from Timer1_Tick.
    ''' </summary>
    Private Sub tsmZuo_Insert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmZuo_Insert.Click
        TimerAction = 1
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub
    Private Sub tsmZuo_Delete_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tsmZuo_Delete.Paint
        ' Delete is re-enabled on each repaint only while lvLeserZuo has a selection.
        tsmZuo_Delete.Enabled = lvLeserZuo.SelectCount > 0
    End Sub
    Private Sub tsmZuo_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmZuo_Delete.Click
        TimerAction = 2
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Returns at once while busy (MousePointer not 0) or when nothing is selected in lvLeser.
    ''' Otherwise it fills selectF with candidates from Get_UmFreeFoLeser and shows it modally. For
    ''' each chosen device it inserts one mapping row with the selected lvLeser device as input,
    ''' then adds that device, selected, to lvLeserZuo. Every exit passes L3, which resets the
    ''' cursor.
    ''' </summary>
    Private Sub mZuo_InsertX()
        Dim lvItemZuo As ListViewItem = Nothing
        Dim dbError As Boolean
        If MousePointer <> 0 Then Exit Sub
        If lvLeser.SelectedItem Is Nothing Then Exit Sub
        MousePointer = 11
        On Error GoTo L4
        selectF.Text = ELS_5.LG(253) 'Leser einfügen
        selectF.lblSelect.Text = ELS_5.LG(254) 'Bitte den Leser markieren
        With selectF.lvSelect
            .Clear(True)
            .ColumnHeaders.Add(ELS_5.LG(255), CPixelsX(1885))
            .ColumnHeaders.Add(ELS_5.LG(169), CPixelsX(765), HorizontalAlignment.Center)
            .ColumnHeaders.Add(ELS_5.leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            .MultiSelect = True
        End With
        Dim DeviceNr As Integer, ZuoDeviceNr As String, IOTabelle As String, xSQL As String
        DeviceNr = valI(lvLeser.SelectedItem.SubItems(1).Text, False)
        If Not Get_UmFreeFoLeser(DeviceNr) Then GoTo L3
        With selectF
            .HelpContextID = 4210
            Dim dlgResult As System.Windows.Forms.DialogResult = .ShowDialog()
            ELS5_FCT.DoEvents(False)
            If dlgResult = System.Windows.Forms.DialogResult.OK Then
                With selectF.lvSelect
                    Dim i As Integer, bool As Boolean, bool1 As Boolean
                    bool = True
                    ' With several devices chosen, the user is asked once. Yes inserts all of them
                    ' without further prompts, No asks for each device, and any other answer
                    ' leaves without inserting.
                    If .SelectCount > 1 Then
                        Select Case MsgBox1(ELS_5.LG(257), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "")
                            Case MsgBoxResult.Yes
                                bool = False 'nicht mehr fragen
                            Case MsgBoxResult.No
                            Case Else
                                GoTo L3
                        End Select
                    End If
                    lvLeserZuo.UnSelectAll()
                    For i = 0 To .ListItems.Count - 1
                        If .ListItems(i).Selected Then
                            If bool Then
                                bool1 = MsgBox1(using1S(ELS_5.LG(258), Trim(.ListItems(i).Text)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes
                            Else
                                bool1 = True
                            End If
                            If bool1 Then
                                IOTabelle = "quadalin.IO_Device_Zuordnung"
                                ZuoDeviceNr = .ListItems(i).SubItems(1).Text
                                ' Positional insert: the lvLeser device is the first value and the
                                ' chosen device the third, with the remaining columns 0 or null,
                                ' so it relies on the table's column order. Example: device 12
                                ' mapped to 15 gives values(12,0,15,0,0,0,null,null).
                                xSQL = "insert into " & IOTabelle & " values(" & DeviceNr & ",0,"
                                xSQL = xSQL & ZuoDeviceNr & ",0,0,"
                                xSQL = xSQL & "0,null,null)"
                                ' The first failed insert ends the loop. Rows inserted before it
                                ' stay in the database and in lvLeserZuo.
                                If Not SQL_ExecInsertStatement(IOTabelle, "", "", xSQL, 0, dbError, "", -1, True) Then
                                    GoTo L3
                                Else
                                    lvItemZuo = lvLeserZuo.ListItems.Add(.ListItems(i).Text, ICON_UM_RDR)
                                    lvItemZuo.SubItems.Add(.ListItems(i).SubItems(1).Text)
                                    lvItemZuo.SubItems.Add(.ListItems(i).SubItems(2).Text)
                                    lvItemZuo.Selected = True
                                    ConfigChanged = True
                                End If
                            End If
                        End If
                    Next
                    If lvItemZuo IsNot Nothing Then lvItemZuo.EnsureVisible()
                    If .ListItems.Count > 0 Then lvLeser.SelectedItem.ImageIndex = ICON_UM_RDR
                End With
            End If
        End With
L3:
        lvItemZuo = Nothing
        MousePointer = 0
        Exit Sub
L4:
        ELS5_FCT.Display_ErrMsg(VB.Err, Me.Name, "mZuo_InsertX", "", False)
        Resume L3
    End Sub
    ''' <summary>
    ''' Deletes the mapping rows between the selected lvLeser device and each selected lvLeserZuo
    ''' device after confirmation. One selection is named in the prompt, several get a generic
    ''' prompt, and none just beeps. It uses the same busy guard as mZuo_InsertX, and every exit
    ''' passes L1, which resets the cursor.
    ''' </summary>
    Private Sub mZuo_DeleteX()
        Dim dbError As Boolean
        If MousePointer <> 0 Then Exit Sub
        If lvLeser.SelectedItem Is Nothing Then Exit Sub
        MousePointer = 11
        On Error GoTo L2
        With lvLeserZuo
            Select Case .SelectCount
                Case 0
                    ELS5_FCT.BeepZ()
                    GoTo L1
                Case 1
                    If ELS5_FCT.MsgBox1(using1S(ELS_5.LG(251), .SelectedItem.Text), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then GoTo L1
                Case Else
                    If MsgBox1(ELS_5.LG(252), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then GoTo L1
            End Select
            Dim DeviceNr As Integer, ZuoDeviceNr As String, IOTabelle As String, xSQL As String, xLVItem As ListViewItem
            DeviceNr = valI(lvLeser.SelectedItem.SubItems(1).Text, False)
            Dim xIndex As Integer
            ' The search restarts at index 0 on every pass because the item just found is removed,
            ' shifting the later indexes. The loop ends when no selected item remains, or at the
            ' first failed delete.
            Do
                xIndex = 0
                xLVItem = .Get_NextSelected(xIndex)
                If xLVItem Is Nothing Then Exit Do
                IOTabelle = "quadalin.IO_Device_Zuordnung"
                ZuoDeviceNr = xLVItem.SubItems(1).Text
                xSQL = "delete from " & IOTabelle & " where I_DeviceNr=" & DeviceNr
                xSQL = xSQL & " and O_DeviceNr=" & ZuoDeviceNr
                If Not SQL_ExecDeleteStatement(IOTabelle, "", "", xSQL, 0, dbError, "", -1, True) Then GoTo L1
                .ListItems.RemoveAt(xLVItem.Index)
                ConfigChanged = True
            Loop
            ' When no assignment remains, the device gets the ICON_UM_RDR_ZE0 icon that
            ' Get_UmLeser uses for devices without mapping rows; otherwise it gets ICON_UM_RDR.
            If .ListItems.Count = 0 Then
                lvLeser.SelectedItem.ImageIndex = ICON_UM_RDR_ZE0
            Else
                lvLeser.SelectedItem.ImageIndex = ICON_UM_RDR
            End If
        End With
L1:
        MousePointer = 0
        Exit Sub
L2:
        ELS5_FCT.Display_ErrMsg(VB.Err, Me.Name, "mZuo_DeleteX", "", False)
        Resume L1
        Resume Next
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped first so each menu click runs its action only once, and TimerAction
        ' is reset to 0 afterwards.
        Timer1.Enabled = False
        Select Case TimerAction
            Case 1
                mZuo_InsertX()
            Case 2
                mZuo_DeleteX()
        End Select
        TimerAction = 0
    End Sub
End Class
