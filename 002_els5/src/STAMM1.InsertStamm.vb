' Maintains a person's master record and its per-device access rights in the quadalin database,
' and runs the dialog sequence that creates a new master record. Update_Device_Rechte_OEM writes
' only the master-record columns whose old and new values differ, then the device rights. If the
' record is still valid, it resends the time zone to the device, and it commits or rolls back the
' whole batch when DoCommit is set. Insert_Stamm chains three forms: transponder type in selectF,
' serial in transpondernrF, then stammF. These forms pass values through the shared stamm object,
' and a serial that is already in use diverts to editing or mandant assignment instead.
Imports els5.ELS_5
Imports els5.ELS5_FCT
Partial Module STAMM1

  ''' <summary>
  ''' Parameters ending in 0 hold the stored values and those ending in 1 hold the new ones. The
  ''' result is True only when the function reaches its end without dbError and any requested commit
  ''' succeeds.
  ''' </summary>
  Public Function Update_Device_Rechte_OEM(ByVal StammNr As Integer _
                                        , ByVal DeviceNr As Integer _
                                        , ByVal tMode0 As Integer _
                                        , ByVal guVon0 As Double _
                                        , ByVal guBis0 As Double _
                                        , ByVal sBytesStamm0 As Integer _
                                        , ByVal tMode1 As Integer _
                                        , ByVal guVon1 As Double _
                                        , ByVal guBis1 As Double _
                                        , ByVal sBytesDevice As Integer _
                                        , ByVal sBytesStamm1 As Integer _
                                        , ByVal uid As String _
                                        , ByVal DeviceMndt As Integer _
                                        , ByVal UpdateStamm As Boolean _
                                        , ByVal UpdateRechte As Boolean _
                                        , ByVal DoCommit As Boolean _
                                        ) As Boolean
    Dim tname As String, sql As String
    Dim Sgn As Boolean, where As String, rechteWhere As String, logtxt As String
    Dim guVon_skdbml As String = "", guBis_skdbml As String = ""
    Dim guVonSkdb As String = "", guBisSkdb As String = ""
    Dim restoredStamm As Boolean
    Dim xmg As String, sBytes As String, dbError As Boolean = False
    Dim StammMndt As Integer

    Dim y As Integer, x As Boolean
    ' In the mandant version, a mandant of 0 on either side matches anything; otherwise both
    ' mandants must be equal. A mismatch jumps to the exit without setting dbError, so the
    ' function skips both updates and still returns True.
    If MANDANTEN_VERSION Then
      StammMndt = Get_Stamm_Mandant(StammNr, dbError)
      If dbError Then GoTo Exit_Function
      x = StammMndt = 0 Or DeviceMndt = 0
      If Not x Then x = StammMndt = DeviceMndt
      If Not x Then GoTo Exit_Function
    End If
    If DATABASE.USE_FBSQL Then
      ' Under FBSQL, the sentinel Integer.MinValue for the new Stamm bytes is replaced with a
      ' fixed value before it is compared with sBytesStamm0.
      If sBytesStamm1 = Integer.MinValue Then
        sBytesStamm1 = &H81000000
      End If
    End If
    ' Each changed field adds its own SET term and log entry, so unchanged columns stay out of
    ' both the statement and the log text.
    If UpdateStamm Then
      Dim tModeX = tMode0 <> tMode1
      Dim guVonX = guVon0 <> guVon1
      Dim guBisX = guBis0 <> guBis1
      Dim sBytesX = sBytesStamm0 <> sBytesStamm1

      ' The new dates are converted twice: once into a database form for the SQL and once into a
      ' display form for the log message.
      If guVonX Then
        guVonSkdb = ShortDateTimeDblToDb(guVon1)
        guVon_skdbml = DateTimeDbToGr(guVonSkdb)
      End If
      If guBisX Then
        guBisSkdb = ShortDateTimeDblToDb(guBis1)
        guBis_skdbml = DateTimeDbToGr(guBisSkdb)
      End If
      xmg = Get_KartenName50(StammNr) & " : "
      If tModeX Then
        sql = "ST_S1=" & tMode1
        logtxt = using2I("tAuthMode: #->#", tMode0, tMode1)
        xmg = AddByComma(xmg, logtxt)
      Else
        sql = ""
      End If
      If guVonX Then
        sql = AddByComma(sql, "Gueltig_von=" & Convert_DateTime(guVonSkdb))
        xmg = AddByComma(xmg, using1S(LG(511), guVon_skdbml))
      End If
      If guBisX Then
        sql = AddByComma(sql, "Gueltig_bis=" & Convert_DateTime(guBisSkdb))
        xmg = AddByComma(xmg, using1S(LG(512), guBis_skdbml))
      End If
      ' The log entry is chosen by the first hex digit of the new Stamm bytes; for example,
      ' &H41000000 gives "41000000", and its leading "4" selects text 1173.
      If sBytesX Then
        sql = AddByComma(sql, using1I("ST_I1=#", sBytesStamm1))
        sBytes = hex0(sBytesStamm1, 8)
        Select Case Left(sBytes, 1)
          Case "1" 'Stamm ist gesperrt
            xmg = AddByComma(xmg, "<Reserved-IS> " & LG(523))
          Case "2"
            xmg = AddByComma(xmg, "<Reserved-4A> " & LG(523))
          Case "4"
            xmg = AddByComma(xmg, LG(1173) & " " & LG(523)) '"Terminal-Zuordnung entfernen"
          Case "8"
            xmg = AddByComma(xmg, LG(1174) & " " & LG(523)) '"Intern stempeln entfernen"
          Case Else
            xmg = AddByComma(xmg, LG(1175))
        End Select
      End If
      ' The trailing comma inside this literal separates this term from the LetzteAenderung_von
      ' term appended next. Doubling single quotes in uid keeps the SQL string literal intact.
      sql = AddByComma(sql, "LetzteAenderung_am=now(*),")
      sql = sql & "LetzteAenderung_von='" & Replace(uid, "'", "''") & "'"

      where = using2S("update # set # ", "quadalin.Stamms", sql) & "where StammNr=" & StammNr
      ' xmg is passed as the log text for the update; any failure sets dbError so that the exit
      ' block rolls back.
      If Not DATABASE.SQL_ExecUpdateStatement(ELS_5.TBL_STAMMSATZ, "", xmg, where, 0, restoredStamm _
          , uid, DeviceMndt, False) Then
        'restoredStamm =>  Insert Stamm ok, aber insert VStamm failed due to duplicate Key
        dbError = True
        GoTo Exit_Function
      End If
    End If

    If UpdateRechte Then
      ' The rights are stored as an 8-digit hex string. The Mid statements replace only as many
      ' characters as the replacement has, so both lines just force the first digit to "0": for
      ' example, "8100000F" becomes "0100000F".
      sBytes = hex0(sBytesDevice, 8)
      Mid(sBytes, 1, 1) = "0"
      Mid(sBytes, 1, 2) = "0"
      sql = "sBytes=" & AddHk(sBytes) & ","
      sql &= "LetzteAenderung_am=now(*),"
      sql = sql & "LetzteAenderung_von='" & Replace(uid, "'", "''") & "'"

      ' The same StammNr/DeviceNr filter is reused below to read the time zone of this rights row.
      rechteWhere = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
      where = using2S("update # set # ", "quadalin.Device_Rechte", sql) & rechteWhere
      xmg = Get_KartenName50(StammNr) & " - " & Get_LeserName50(DeviceNr) & " : "
      xmg = xmg & LG(1171) & "=" & sBytes
      If Not DATABASE.SQL_ExecUpdateStatement(ELS_5.TBL_ZUTRITTSRECHT, "", xmg, where, 0, restoredStamm _
          , uid, DeviceMndt, False) Then
        dbError = True
        GoTo Exit_Function
      End If

      'nur, wenn kein DBError, neu berechnen
      Sgn = Check_Stamm_Gueltig(StammNr, dbError)
      ' The check runs only after a successful rights update, and a read error aborts before
      ' anything is sent to the device.
      If dbError Then GoTo Exit_Function
      If Sgn Then
        's. Wipo::DisplayB
        tname = "ZeitzonenNr" 'TBL_ZUTRITTSRECHT.FLD_ZZNR
        ' The ZeitzonenNr of the updated rights row is sent as text with the "ZU" online command
        ' to the device.
        y = Get_Result("quadalin.Device_Rechte", tname, rechteWhere, dbError)
        If dbError Then GoTo Exit_Function

        Send_OnlineCmd("ZU", DeviceNr, StammNr, CStr(y), False, 0, False)
        ' A failing Write_ProgFlag marks the whole call as failed, so the exit block rolls back
        ' the updates above when DoCommit is set.
        If Not Write_ProgFlag(StammNr, DeviceNr, False) Then
          dbError = True
        End If
      End If
    End If

Exit_Function:
    ' Every path converges here. With DoCommit False, the caller owns the transaction and only the
    ' return value reports success.
    If dbError Then
      If DoCommit Then Rollback()
    Else
      If DoCommit Then
        ' A failed commit is rolled back and leaves the result False.
        If Not Commit() Then
          Rollback()
          Exit Function
        End If
      End If
      Update_Device_Rechte_OEM = True
    End If
  End Function

  ''' <summary>
  ''' Returns True only when a new record is confirmed in stammF, or when an inactive record is
  ''' assigned to the current mandant. Diverting to Edit_Stamm or any cancel returns False.
  ''' </summary>
  Public Function Insert_Stamm(ByVal StammTypNrX As Integer) As Boolean
    Dim strStammTypNr As String
    Dim xvec(,) As String
    Dim logtxt As String
    Dim xmg As String, Msg As String
    Dim StammTypDesc As String
    Dim tname As String, values As String, where As String, orderby As String
    Dim found As Boolean, dbError As Boolean
    Dim y As Integer, x As Integer, i As Integer
    Dim StammNr As Integer
    Dim NumE As Integer, NumF As Integer

    Dim TrsptID As String = ""
    Dim TrsptDesc As String = ""
    els5F.lv12_Unselect(False)
    ' Column 4 of the Stamm type row supplies the type's description for the dialog caption and
    ' the new record.
    StammTypDesc = xFeld(StammTypNrX, 4)

    'OVERFLOW CHK
    tname = "quadalin.Stamms"
    ' Master cards are not counted against MAX_PERSON; at or above the limit, nothing is inserted.
    where = using1S("where not (TransponderTyp='#')", TTYP_MASTERCARD_X)
    NumE = Get_Count(tname, where, 0, dbError)
    If dbError Then Exit Function
    If NumE >= MAX_PERSON Then
      Msg = LG(298) & vbCrLf
      Msg = Msg & using1I(LG(16), MAX_PERSON)
      MsgBoxDbg(Msg, MsgBoxStyle.Information, "")
      Exit Function
    End If
    StammNr = 0

    ' xvec is sized for up to 11 transponder types with two fields each (code and description).
    NumE = 11
    NumF = 2
    ReDim xvec(NumE, NumF)
    tname = "quadalin.Transponder_Typen"
    values = "TransponderTyp,Beschreibung"
    orderby = "order by TransponderTyp"
    Dim pars As String = ""

    ' pars accumulates a quoted, comma-separated list of allowed transponder type codes, built
    ' from the configured device families and the device types found in the database.
    If XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES _
      Or (XXX_PRO_DEVICES And Not XXX_PRO_DEISTER) Then
      pars = AddHk("00") & "," & AddHk("01")
    End If

    ' The two probes check whether devices of type '34', or of type '36', '3E' or '3F', are
    ' present; a database error aborts.
    Dim BY34 As Boolean = DeviceTypExists("'34'", dbError)
    If dbError Then Exit Function
    Dim BY3X As Boolean = DeviceTypExists("'36','3E','3F'", dbError)
    If dbError Then Exit Function

    If XXX_ELS_DEVICES Or XXX_PTG_DEVICES Or BY34 Then
      TrsptID = AddHk("02") & "," & AddHk("03")
      pars = AddByComma1(pars, TrsptID)
    End If
    If XXX_BUT_DEVICES Then '8.10.10
      logtxt = AddHk(TTYP_BUTLER)
      pars = AddByComma1(pars, logtxt)
    End If
    If XXX_ACM_DEVICES Or (XXX_PRO_DEVICES And Not XXX_PRO_DEISTER) Then '8.10.10
      logtxt = AddHk(TTYP_HITAG_S)
      pars = AddByComma1(pars, logtxt)
    End If
    If BY34 Or BY3X Or (XXX_PRO_DEVICES And Not XXX_PRO_DEISTER) Then
      logtxt = AddHk(TTYP_EM_1) & "," & AddHk(TTYP_EM_2)
      pars = AddByComma1(pars, logtxt)
      logtxt = AddHk(TTYP_MIFARE_C) & "," & AddHk(TTYP_MIFARE_D)
      pars = AddByComma1(pars, logtxt)
    End If
    logtxt = AddHk(TTYP_UNDEFINIERT)
    ' With PTG devices, the undefined type is left out when '02' and '03' are the only entries:
    ' pars then equals TrsptID exactly ("'02','03'").
    If XXX_PTG_DEVICES Then
      If pars <> TrsptID Then pars = AddByComma1(pars, logtxt)
    Else
      pars = AddByComma1(pars, logtxt)
    End If
    where = using1S("where TransponderTyp in (#)", pars)
    ' The code treats found=False as a stop and uses i as the number of rows read.
    found = ReadXRowsXFields(tname, values, where, orderby, NumF, NumE _
              , xvec, 100, i, dbError, 0, 0)
    If Not found Then
      xvec = Nothing
      Exit Function
    End If
    With selectF
      .Text = using1S(LG(554), StammTypDesc) '"Aufnahme eines #"  neu: Neuaufnahme eines
      .lblSelect.Text = LG(555) '"Transponderart wählen"
      .lvSelect.Clear(True)
      .lvSelect.ColumnHeaders.Add(LG(556)) '"Transponder-Nr"
      .lvSelect.ColumnHeaders.Add(LG(557), CPixelsX(1725)) '"Bedeutung"
      .lvSelect.MultiSelect = False
      .lvSelect.FitColumnWidth1(1, 1200)

      For y = 1 To i
        Dim ImageName As String = using1S("ttyp-#", xvec(y, 1))
        ' x is the image index shown for each type; unknown codes fall back to 2. The code is
        ' stored in the sub-item so that it can be read back after selection.
        Select Case xvec(y, 1)
          Case TTYP_BUTLER
            x = 20 '10 12 13 bis inst=1 addr=3 ; normal vollstufig
          Case TTYP_HITAG_S
            x = 27 '10 12 13 bis inst=1 addr=1 Hitag S
          Case "00"
            x = 25 '10 12 13 bis inst=1 addr=3 ; normal vollstufig
          Case "01"
            x = 26 '10 12 13 bis inst=1 addr=2 ; normal minimum user 7 bytes
          Case "02"
            x = 22 '10 12 13 bis inst=1 addr=3 ; jetzt nur noch reduzierte Version
          Case "03"
            x = 23 '10 12 13  "inst=1 addr=2 "verkürzte Version
          Case TTYP_EM_1
            x = 31
          Case TTYP_EM_2
            x = 32
          Case TTYP_MIFARE_C
            x = 22 '10 12 13  "inst=1 addr=2
          Case TTYP_MIFARE_D
            x = 23 '10 12 13  "inst=1 addr=2
          Case Else
            x = 2 '10 12 13 unbekannte Transponder-Typen; e.g. Fremdtranspond
        End Select
        .lvSelect.ListItems.Add(ImageName, xvec(y, 2), x).SubItems.Add(xvec(y, 1))
      Next y
      xvec = Nothing

      .HelpContextID = 10009
      ' The list is single-select, so the first selected item found is the chosen type.
      Dim selectResult As DialogResult = .ShowDialog()
      DoEvents(False)
      If selectResult = DialogResult.OK Then
        TrsptID = ""
        'determine which type to insert
        With .lvSelect
          For i = 0 To .ListItems.Count - 1
            If .ListItems(i).Selected Then
              TrsptID = selectF.lvSelect.ListItems(i).SubItems(1).Text
              TrsptDesc = selectF.lvSelect.ListItems(i).Text
              Exit For
            End If
          Next i
        End With
        Select Case TrsptID
          Case ""
            MsgBoxDbg("Internal error in 'Insert_Stamm()'", MsgBoxStyle.Exclamation, "")
            Exit Function
          Case TTYP_BUTLER
            ' The Butler type can only be chosen in debug mode; otherwise an information box ends
            ' the insert.
            If Not DO_DEBUGMODE Then
              MsgBox1(LG(1259), MsgBoxStyle.Information, "")
              Exit Function
            End If
        End Select
        Dim CurrentTrsptSNr As String
        Select Case TrsptID
          Case TTYP_UNDEFINIERT
            ' An undefined transponder gets no serial prompt; its serial is formatted from
            ' StammNr, which is still 0 here.
            CurrentTrsptSNr = str0(StammNr, 8)
          Case Else

            stamm.TransponderTyp.Value = TrsptID
            stamm.TransponderTypDesc = TrsptDesc
            stamm.TransponderSNrX = ""
            Dim transponderResult As DialogResult = transpondernrF.ShowDialog()
            DoEvents(False)
            ' transpondernrF writes the entered serial back into stamm.TransponderSNrX; cancelling
            ' ends the insert.
            If transponderResult <> DialogResult.OK Then Exit Function
            'set the actual:
            CurrentTrsptSNr = stamm.TransponderSNrX

            'suchen, ob transponder bereits belegt
            NumE = 1
            NumF = 5
            ReDim xvec(NumE, NumF)
            tname = "quadalin.VStamms"
            values = "Name,Vorname,StammNr,MandantNr,KartenNr"
            orderby = ""
            Dim FindMsg As String
            Dim dualCode As Boolean
            ' Types 02 and 03 share one serial space, so a serial is a duplicate if it matches
            ' either type.
            If TrsptID = "02" Or TrsptID = "03" Then
              where = using1S("where TransponderSNr='#' and TransponderTyp like '0[2,3]'" _
                 , Replace(CurrentTrsptSNr, "'", "''"))
              dualCode = True
            Else
              where = using2S("where TransponderTyp='#' and TransponderSNr='#'" _
                 , TrsptID, Replace(CurrentTrsptSNr, "'", "''"))
            End If
            found = ReadXRowsXFields(tname, values, where, orderby, NumF, NumE _
                      , xvec, 100, i, dbError, 0, 0)
            If Not found Then
              xvec = Nothing
              Exit Function
            End If
            ' A hit means the serial already belongs to a record; only the first row is examined.
            If i > 0 Then
              xmg = NameVorname(xvec(1, 1), xvec(1, 2))
              If dualCode Then
                FindMsg = CurrentTrsptSNr
              Else
                FindMsg = using2S("#.#", TrsptID, CurrentTrsptSNr)
              End If
              ' A hit under another mandant that is hidden from this user is handled separately
              ' from a visible one.
              If MANDANTEN_VERSION AndAlso Not ShowMandant AndAlso xvec(1, 4) <> CStr(mandant.MandantNr) Then
                ' In the dealer version, mandant "0" marks an inactive record. If no
                ' VMandantenStamm row links it to the current mandant, the user is offered that
                ' link instead of a new record.
                If HAENDLER_VERSION And xvec(1, 4) = "0" Then
                  'mögliche Caller
                  '- Insert_Stamm aus Transponderliste
                  '-    StammNr unbekannt
                  ' Gelöschte Stämme komplett neu aufnehmen
                  ' Hier liegt ein inaktiver Stamm vor,
                  ' also
                  '        - Rückfrage: Wollen Sie den eigenen Mandanten zuordnen?
                  '        - Insert in VMandantenstamm nach Insert MandantStamm
                  StammNr = valI(xvec(1, 3), False)
                  found = Get_Count("quadalin.VMandantenStamm" _
                     , "where StammNr=" & StammNr & " and MandantNr=" & mandant.MandantNr, 0, dbError) = 1
                  If dbError Then
                    xvec = Nothing
                    Exit Function
                  End If
                  If Not found Then
                    xmg = using2S(LG(883), FindMsg, xmg)
                    xmg = xmg & vbCrLf & LG(885)
                    If MsgBox1(xmg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                      ' Only a successful, confirmed assignment adds the existing record to the
                      ' lists and makes the result True.
                      If Insert_MandantenStamm(StammNr, mandant.MandantNr, True, found, True) Then
                        If found Then
                          Insert_Stamm = Insert_Stamm_lv12(els5F.lv1, els5F.lv2, StammNr)
                        End If
                      End If
                    End If
                    xvec = Nothing
                    Exit Function
                  End If
                  'bereits zugeordnet: weiter wie bei aktivem Stamm
                Else
                  ' A serial owned by another mandant cannot be reused; the user is told and the
                  ' insert ends.
                  xmg = using2S(LG(304), FindMsg, xmg)
                  xmg = xmg & vbCrLf & LG(558)
                  MsgBox1(xmg, MsgBoxStyle.Exclamation, "")
                  xvec = Nothing
                  Exit Function
                End If
              End If
              'StammNr bekannt, Stamm active
              xmg = using2S(LG(306), FindMsg, Format2(xmg, xvec(1, 5)))
              ' For a visible active record, the only alternative offered is to edit it; declining
              ' ends the insert.
              xmg = xmg & vbCrLf & LG(559)
              'Keine Neuaufnahme, sondern Edit Stamm
              If MsgBox1(xmg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "") <> MsgBoxResult.Yes Then
                xvec = Nothing
                Exit Function
              End If
              strStammTypNr = str0(StammTypNrX, 2)
              ' stammF is unloaded when it holds a different Stamm type, so that it is rebuilt for
              ' this type.
              If stammF_loaded Then
                If stamm.StammTyp.Value <> strStammTypNr Then stammF.Unload()
              End If
              Edit_Stamm(valI(xvec(1, 3), False), strStammTypNr, False)
              Exit Function
            End If
        End Select

        strStammTypNr = str0(StammTypNrX, 2)
        If stammF_loaded Then
          If stamm.StammTyp.Value <> strStammTypNr Then stammF.Unload()
        End If

        'init Stammdaten
        With stamm
          .KartenNr = ""
          ' For PTG devices with type 02/03, KartenNr is taken from the serial's hex digits
          ' starting at the fifth character.
          If XXX_PTG_DEVICES AndAlso (TrsptID = "02" Or TrsptID = "03") Then
            .KartenNr = valHexStrI(Mid(CurrentTrsptSNr, 5))
          End If
          ' StammNr is still 0 here. The code reads stamm.StammNr after the dialog to add the new
          ' record to the lists.
          .StammNr = StammNr
          .StammTyp.Value = strStammTypNr
          .StammTypDesc = StammTypDesc
          .TransponderTyp.Value = TrsptID
          .TransponderSNrX = CurrentTrsptSNr
          .TransponderTypDesc = TrsptDesc
          .CallerIsProgDevice = False
        End With

        ' The "insert" tag tells stammF that it is creating a record rather than editing one.
        stammF.Tag = "insert"
        Dim stammResult As DialogResult = stammF.ShowDialog()
        DoEvents(False)
        xvec = Nothing
        ' Only a confirmed form counts as a successful insert; the new person goes into the lists.
        Insert_Stamm = stammResult = DialogResult.OK
        If Insert_Stamm Then Insert_Stamm_lv12(els5F.lv1, els5F.lv2, stamm.StammNr)
      End If
    End With

  End Function

  ''' <summary>
  ''' Returns the smallest stored Butler serial that is equal to or greater than TrspSNr, or
  ''' whatever Get_FieldWithOrder returns when there is none.
  ''' </summary>
  Private Function Get_NextOrEqualTrspSNr(ByVal TrspTyp As String _
                                        , ByVal TrspSNr As String _
                                        , ByRef DbError As Boolean) As String
    Dim tname As String, values As String, where As String
    Dim orderby As String

    tname = "quadalin.Stamms"
    values = "TransponderSNr"
    ' The filter always uses TTYP_BUTLER; the string comparison plus ascending order makes the
    ' first row the next serial in text order.
    where = using2S("where TransponderTyp='#' and TransponderSNr >='#'" _
               , TTYP_BUTLER, Replace(TrspSNr, "'", "''"))
    orderby = "order by TransponderSNr"
    Get_NextOrEqualTrspSNr = Get_FieldWithOrder(tname, values, where, orderby, False, DbError)
  End Function

End Module
