' Adds a device through a chain of dialogs and database reads. It first enforces a limit on how
' many devices of a group of types may exist. It then has the user pick a type from a list built
' from feature flags, gets or generates a serial number, and looks in VDevices for an entry with
' the same type and serial. An existing entry leads to mandant assignment, a search for a free
' position in a multi-line type "18" serial, or an offer to edit that entry. A new entry either
' goes into deviceF in insert mode or, when a parent number or the "X0"/"X1" markers are given, is
' written at once, linked, committed and opened in update mode. The steps pass state through the
' shared device record, the selectF, geraetenrF and deviceF forms and the reused DataArray buffer.
Partial Module DEVICE1

   '************************************************************************************
   '* Insert_Device
   '*
   '* INPUT:  
   '*         xHandheldNr     
   '*         xDeviceTyp
   '* OUTPUT: (function)
   Public Function Insert_Device(ByVal xHandheldNr As String, ByVal xDeviceTyp As String) As Boolean
      ' DummyDeviceData first takes the parent device's number and type flags, then is reused for
      ' the assignment partner read by Get_Device_Zuordnung.
      Dim DummyDeviceData As CONSTS.ZuoDeviceType
      Dim SerialNr As String, DeviceTypDesc As String, sModemDT As String
      Dim Msg As String, DT As String, dTyp As String, BB As String, D2 As String, dtw As String
      Dim DTAV() As String
      Dim TextM As String, LeserBez As String, LeserSNr As String, dlg As String
      Dim DeviceSerienNrFeste As String
      Dim TableName As String, Columns As String, Where As String, Order As String
      Dim Anzahl As Integer, Spalten As Integer, Anzahl2 As Integer, TotalCount As Integer
      Dim NichtGefunden As Boolean
      Dim DataArray(,) As String
      Dim ImportedData As Boolean, ImportedData2 As Boolean
      Dim Cancel1 As Boolean, NoDevices As Boolean
      Dim MandantNr As Integer, DevMandantNr As Integer
      Dim Found As Boolean, Forbidden As Boolean, SelectTyp As Boolean
      Dim Index As Integer, Index_CB As Integer, Icon_Index As Integer
      Dim li As ListViewItem
      Dim CenterTo As Integer
      Dim CB As Integer
      Dim ISA_DES As Boolean, Marked As Boolean, DoAskSave As Boolean
      Dim ExtReaderModem As String, ExtReader As String
      Dim xLeser As Byte
      Dim Master As String, SharedCPUKey As String
      Dim Zuord As Boolean, MarkZuord As Boolean, MarkSnr As Boolean
      Dim LeserNr As Integer, DummyDeviceNr As Integer, LastDevNr As Integer, AlreadyAssigned As Integer
      Dim imax As Integer, NrIndex As Integer, FreeIndex As Integer, NrSlot As Integer

      DummyDeviceData = New CONSTS.ZuoDeviceType
      DummyDeviceData.Initialize()
      ' An empty SerialNr later means no serial has been fixed, which routes the flow through the
      ' serial number dialog, so these start empty.
      SerialNr = "" : DeviceTypDesc = "" : sModemDT = ""

      els5F.lv12_Unselect(False)

      ' xDeviceTyp may be one two-character code or a quoted comma list such as "'11','12'";
      ' removing the quotes and splitting gives bare codes, here "11" and "12", for the limit
      ' check below.
      D2 = Replace(xDeviceTyp, "'", "", 1, -1, CompareMethod.Text)
      DTAV = Split(D2, ",", -1, CompareMethod.Text)

      ' Only the first code that falls in the counted group is checked, because every path in that
      ' Case leaves either the loop or the function. The count covers all counted types together,
      ' not just the requested one. Below MAX_LESER the insert goes on; at or above it the dealer
      ' version only sets DoAskSave, while other versions show the limit message and return False.
      For Index = 0 To UBound(DTAV)
         Select Case DTAV(Index)
            Case "11", "12", "13", "14", "15", "16", "18", "21", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "47", "48", "28", "49", "4B", "4D", "4F", "28", "29", "50", "53", "58", "5C", "62", "71"
               TableName = "quadalin.Devices"
               Where = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")
               TotalCount = Get_Count(TableName, Where, 0, Cancel1)
               If Cancel1 Then Exit Function
               If TotalCount < MAX_LESER Then Exit For
               If HAENDLER_VERSION Then
                  DoAskSave = True
                  Exit For
               End If
               Msg = LG(298) & vbNewLine & using1I(LG(299), MAX_LESER)
               MsgBox1(Msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "")
               Exit Function
         End Select
      Next Index

      ' With a mandant selected and a numeric parent number, a parent with mandant 0 of type "0A",
      ' "0B" or "FF" stops the insert after MandantDeviceErrInfo reports it.
      If mandant.MandantSelected AndAlso IsNumeric(xHandheldNr) Then
         DevMandantNr = Get_Device_Mandant(valI(xHandheldNr, False), Cancel1) : If Cancel1 Then Exit Function
         If DevMandantNr = 0 Then
            dtw = Get_DeviceTyp(xHandheldNr, Cancel1) : If Cancel1 Then Exit Function
            If dtw = "0A" OrElse dtw = "0B" OrElse dtw = "FF" Then
               Call MANDANT1.MandantDeviceErrInfo(dtw, xHandheldNr, LG(1101), Cancel1)
               Exit Function
            End If
         End If
      End If

      ' The length picks the mode: empty builds the choice list from feature flags, exactly two
      ' characters is taken as one type with no dialog, and any other length is used as the list
      ' itself, e.g. "'04','05'" (9 characters) becomes BB.
      Select Case Len(xDeviceTyp)
         Case 0
            SelectTyp = True

         Case 2
            SelectTyp = False

         Case Else
            SelectTyp = True
            DeviceTypDesc = xDeviceTyp

      End Select

      If SelectTyp Then
         If DeviceTypDesc <> "" Then

            BB = DeviceTypDesc

         Else

            ' Modem types are read only when AUSSENSTELLEN is set, and they are appended near the
            ' end of BB.
            If AUSSENSTELLEN Then
               sModemDT = Get_ModemTypes(Cancel1) : If Cancel1 Then Exit Function
            End If
            '
            BB = ""

            ' BB grows into a comma list of quoted codes for the "in (#)" clause below; each
            ' feature flag adds its codes, and a few codes need the additional user check as well.
            If XXX_PG1_DEVICES Then
               BB = AddByComma(BB, AddHk("04"))
               If UserIsQuadalin Then
                  BB = AddByComma(BB, AddHk("05"))
               End If
            End If

            If XXX_V10_DEVICES Then
               BB = AddByComma(BB, AddHk("06"))
               If UserIsQuadalin Then
                  BB = AddByComma(BB, AddHk("07"))
               End If
            End If

            If XXX_PDA_DEVICES Then
               BB = AddByComma(BB, AddHk("08"))
               If UserIsQuadalin Then
                  BB = AddByComma(BB, AddHk("09"))
               End If
            End If

            If XXX_BUT_LESER Then
               BB = AddByComma(BB, AddHk("0E"))
            End If

            If XXX_ACM_LESER Then
               BB = AddByComma(BB, AddHk("31"))
            End If

            If AUSSENSTELLEN Then
               BB = AddByComma(BB, sModemDT)
            End If

            ' The counted group's codes are offered only while DoAskSave is clear; "11", "12" and
            ' "13" need no feature flag.
            If Not DoAskSave Then
               BB = AddByComma(BB, "'11','12','13'")
               If XXX_V10_DEVICES Then
                  BB = AddByComma(BB, "'14'")
               End If
               If XXX_OEM_DEVICES Then
                  BB = AddByComma(BB, "'15'")
               End If
               If XXX_BUT_DEVICES Then
                  BB = AddByComma(BB, "'16'")
               End If
               If XXX_PTG_DEVICES Then
                  BB = AddByComma(BB, "'18'")
               End If
               If XXX_ACM_DEVICES Then
                  BB = AddByComma(BB, "'32'")
               End If
               If XXX_PRO_DEVICES Then
                  BB = AddByComma(BB, "'49'")
                  BB = AddByComma(BB, "'21'")
                  BB = AddByComma(BB, "'47'")
                  BB = AddByComma(BB, "'42'")
                  BB = AddByComma(BB, "'53'")
                  BB = AddByComma(BB, "'58'")
                  BB = AddByComma(BB, "'28'")
                  BB = AddByComma(BB, "'29'")
               End If
            End If
         End If

         ' Liste auf DataArray laden
         '
         TableName = "quadalin.Device_Typen" : Columns = "DeviceTyp,Beschreibung" : Where = using1S("where DeviceTyp in (#)", BB) : Order = "order by DeviceTyp" : Spalten = 2 : Anzahl = UBound(Split(BB, ",")) + 1 : ReDim DataArray(Anzahl, Spalten)
         ' Anzahl is the number of types that BB names. Anzahl2 holds the number of rows actually
         ' read, and rows and columns start at 1.
         ImportedData = ReadXRowsXFields(TableName, Columns, Where, Order, Spalten, Anzahl, DataArray, 100, Anzahl2, NichtGefunden, 0, 0)
         ' A failed read drops the buffer and returns False; a read that finds fewer rows than
         ' Anzahl still goes on, as the loop below runs only to Anzahl2.
         If Not ImportedData Then DataArray = Nothing : Exit Function
         ' The markers "", "X0" and "X1" have no device row, so the caption only gets " ...". A
         ' real device number adds its description in angle brackets and sets ISA_DES when that
         ' device is of type "0A" or "0B".
         Select Case xHandheldNr
            Case "", "X0", "X1"
               Msg = " ..."

            Case Else
               LeserBez = Get_DeviceDesc(xHandheldNr, Cancel1) : If Cancel1 Then DataArray = Nothing : Exit Function
               Msg = using1S(" <#>", LeserBez)
               dtw = Get_DeviceTyp(xHandheldNr, Cancel1) : If Cancel1 Then DataArray = Nothing : Exit Function
               If dtw = "0A" OrElse dtw = "0B" Then
                  ISA_DES = True
               End If
         End Select

         With selectF
            ' The caption comes from the first of these codes found in the requested list, each
            ' searched in the form AddHk gives it. Any other request, including an empty one, gets
            ' the general caption LG(300).
            If InStr(1, xDeviceTyp, AddHk("04"), CompareMethod.Text) > 0 Then
               .Text = LG(1059) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("05"), CompareMethod.Text) > 0 Then
               .Text = LG(1059) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("06"), CompareMethod.Text) > 0 Then
               .Text = LG(1059) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("07"), CompareMethod.Text) > 0 Then
               .Text = LG(1059) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("08"), CompareMethod.Text) > 0 Then
               .Text = LG(1059) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("09"), CompareMethod.Text) > 0 Then
               .Text = LG(1059) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("0A"), CompareMethod.Text) > 0 Then
               .Text = LG(1074) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("0B"), CompareMethod.Text) > 0 Then
               .Text = LG(1074) & Msg
            ElseIf InStr(1, xDeviceTyp, AddHk("FF"), CompareMethod.Text) > 0 Then
               .Text = LG(1045) & Msg
            Else
               .Text = LG(300) & Msg
            End If

            .lblSelect.Text = LG(301)

            ' The list is rebuilt each time: the first column holds the description, the second
            ' the type code or "...".
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(302), CPixelsX(3085), HorizontalAlignment.Left)
            .lvSelect.ColumnHeaders.Add(LG(303), CPixelsX(1725), HorizontalAlignment.Left)
            CType(.lvSelect, ListView).MultiSelect = False
         End With

         ' Rows run from 1 to Anzahl2 because ReadXRowsXFields fills from index 1. The icon picked
         ' here also decides visibility: a row is listed only for type "26" or when Icon_Index is
         ' at least 2.
         For Index = 1 To Anzahl2
            Select Case DataArray(Index, 1)
               Case "04", "05", "06", "07"
                  Icon_Index = SEL_ICON_HANDHELD
               Case "08", "09"
                  Icon_Index = SEL_ICON_PDA_OEM
               Case "0A", "0B"
                  Icon_Index = SEL_ICON_MODEM
               Case "0E"
                  Icon_Index = SEL_ICON_STG_BUT
               Case "11"
                  Icon_Index = SEL_ICON_KNAUFZYL
               Case "12"
                  Icon_Index = SEL_ICON_STG_MFS
               Case "13"
                  Icon_Index = SEL_ICON_LESEREINHEIT
               Case "14"
                  Icon_Index = SEL_ICON_STG_V10
               Case "15"
                  Icon_Index = SEL_ICON_STG_OEM
               Case "16"
                  Icon_Index = SEL_ICON_STG_BUT
               Case "18"
                  Icon_Index = SEL_ICON_PTG_RDR
               Case "21"
                  ' An icon index of 0 keeps type "21" out of the list when the parent device is
                  ' of type "0A" or "0B".
                  If ISA_DES Then
                     Icon_Index = 0
                  Else
                     Icon_Index = SEL_ICON_BSL_PRO
                  End If
               Case "31", "32", "3C", "3E"
                  Icon_Index = SEL_ICON_STG_ACM
               Case "3F"
                  Icon_Index = SEL_ICON_PELSAZO
               Case "42"
                  Icon_Index = SEL_ICON_CHAMELION_DEV
               Case "47", "48"
                  Icon_Index = SEL_ICON_ZYL_ELS_47
                  ' Index_CB is the list position the list scrolls to, plus one. Types "47", "48",
                  ' "28" and "29" overwrite it, while "53" only sets it when nothing was set before.
                  Index_CB = selectF.lvSelect.ListItems.Count + 1
               Case "28", "29"
                  Icon_Index = SEL_ICON_GUARD_28
                  Index_CB = selectF.lvSelect.ListItems.Count + 1
               Case "49"
                  Icon_Index = SEL_ICON_ZYL_PRO
               Case "53"
                  Icon_Index = SEL_ICON_ZYL_PRO
                  If Index_CB = 0 Then Index_CB = selectF.lvSelect.ListItems.Count + 1
               Case "58"
                  Icon_Index = SEL_ICON_ZYL_PRO
               Case "24", "26", "2E", "2F", "62", "63"
                  Icon_Index = SEL_ICON_STG_ACM
               Case "2D", "6D"
                  Icon_Index = SEL_ICON_ACM_RFNM
               Case "71"
                  Icon_Index = SEL_ICON_BSL_PRO
               Case Else
                  Icon_Index = SEL_ICON_NEW
            End Select

            ' Type "26" is listed whatever its icon, with a fixed translated description in place
            ' of the stored one.
            If DataArray(Index, 1) = "26" Then
               DataArray(Index, 2) = Translation.Translate("ELS ACM / -Terminal / -ITT (V7/V8)")
               TextM = using1S("gtyp-#", DataArray(Index, 1))
               li = selectF.lvSelect.ListItems.Add(TextM, DataArray(Index, 2), Icon_Index)
               li.SubItems.Add(DataArray(Index, 1))

            ElseIf Icon_Index >= 2 Then
               ' The item key is "gtyp-" plus the code, e.g. "gtyp-49"; the selection step cuts
               ' the code back out of characters 6 and 7 when the code cell reads "...".
               TextM = using1S("gtyp-#", DataArray(Index, 1))

               li = selectF.lvSelect.ListItems.Add(TextM, DataArray(Index, 2), Icon_Index)
               li.SubItems.Add(DataArray(Index, 1))
               '
               If DataArray(Index, 1) = "0E" Then
                  TextM = using1S("gtyp-#", "0E16")
                  li = selectF.lvSelect.ListItems.Add(TextM, DataArray(Index, 2) & " -> " & xDeviceTypen(22), Icon_Index)
                  li.SubItems.Add(ELS5_FCT.Format2("0E", "16"))
               End If

               ' These types show "..." in place of their code, so only the item key still names
               ' the type.
               Select Case DataArray(Index, 1)
                  Case "31", "32", "21", "49", "58"
                     li.SubItems(1).Text = "..."
               End Select

               ' Types "31" and "24" get a replaced display text; their code cell stays as set
               ' above.
               If DataArray(Index, 1) = "31" Then
                  li.Text = Format2(LG(1549), xDeviceTypen(49))
               End If
               If DataArray(Index, 1) = "24" Then
                  li.Text = Translation.Translate("ELS USB Tischleser V7")
               End If
            End If
         Next Index

         DataArray = Nothing

         If Index_CB > 0 Then
            ' Index_CB holds the list position plus one, hence the minus one.
            CenterListItemIndex(selectF.lvSelect, Index_CB - 1, True)
         End If

         selectF.HelpContextID = 4210

         ' Any result other than OK returns False with nothing written.
         Dim Ergebnis0 As DialogResult = selectF.ShowDialog()
         DoEvents(False)
         If Ergebnis0 <> DialogResult.OK Then
            Exit Function
         End If

         dTyp = ""

         With selectF.lvSelect
            ' The list is single-select, so the first selected item is the choice. Example: a row
            ' keyed "gtyp-58" shows "...", and Mid(key, 6, 2) gives "58". A plain "0E" row fixes
            ' the serial to "FFFFFFFF", which skips the serial number dialog.
            For Index = 0 To .ListItems.Count - 1
               If .ListItems(Index).Selected Then
                  dTyp = selectF.lvSelect.ListItems(Index).SubItems(1).Text
                  DeviceTypDesc = selectF.lvSelect.ListItems(Index).Text
                  If dTyp = "0E (16)" Then
                     dTyp = "0E"
                     DeviceTypDesc = xDeviceTypen(14)
                  ElseIf dTyp = "0E" Then
                     SerialNr = "FFFFFFFF"
                  ElseIf dTyp = "..." Then
                     dTyp = Mid(selectF.lvSelect.ListItems(Index).Name, 6, 2)
                  End If
                  Exit For
               End If
            Next Index
         End With

         ' An OK result with no selected item leaves dTyp empty; this is reported as an internal
         ' error and returns False.
         If dTyp = "" Then
            MsgBoxDbg("Internal error (DeviceTyp) in 'Insert_Device()'", MsgBoxStyle.Exclamation, "")
            Exit Function
         End If

         ' For types "48", "26" and "28" with no master card on record, frm_NoMasterCard is only
         ' shown as a notice; the insert goes on afterwards.
         If (dTyp = "48" OrElse dTyp = "26" OrElse dTyp = "28") AndAlso Get_MasterCardCount() = 0 Then
            Dim aa As New frm_NoMasterCard
            aa.ShowDialog()
            aa.Close()
         End If

      Else
         ' A two-character request skips the choice dialog; only its description is read, and a
         ' cancel there returns False.
         dTyp = xDeviceTyp
         DeviceTypDesc = Get_DeviceTypDesc(xDeviceTyp, Cancel1) : If Cancel1 Then Exit Function
      End If

      ' Types "0A", "0B" and "FF" get the serial after the highest one stored for their type: a
      ' highest value of 41 gives 42, formatted by str0(42, 8). Types "05", "07" and "09" get
      ' fixed serials. Other types keep SerialNr as it is, which is empty unless the plain "0E"
      ' row was chosen.
      Select Case dTyp
         Case "0A", "0B", "FF"

            imax = Get_Result("quadalin.Devices", "max(DeviceSerienNr)", using1S("where DeviceTyp='#'", dTyp), Cancel1) : If Cancel1 Then Exit Function

            imax = imax + 1

            SerialNr = str0(imax, 8)
         Case "05"

            SerialNr = "FFFFFFFF"

         Case "07"

            SerialNr = "FFFFFFFF"

         Case "09"

            SerialNr = "04072322"
      End Select

      ' With no serial yet, geraetenrF works on the shared device record and gives back both type
      ' and serial, so it can change dTyp. OnlineStatus is 1 only for "X1" with ELSLINE_ONLINE2
      ' set: CInt(True) is -1 and Math.Abs turns it into 1.
      If SerialNr = "" Then

         device.DeviceTyp.Value = dTyp : device.DeviceTypDesc = DeviceTypDesc : device.DeviceSNr.Value = ""
         If ELSLINE_ONLINE2 Then
            device.OnlineStatus = Math.Abs(CInt(xHandheldNr = "X1"))
         Else
            device.OnlineStatus = 0
         End If

         Dim DlgResult As DialogResult = geraetenrF.ShowDialog()
         DoEvents(False)
         geraetenrF.Unload()
         If DlgResult <> DialogResult.OK Then
            Exit Function
         End If

         dTyp = device.DeviceTyp.Value : SerialNr = device.DeviceSNr.Value
         ' ACM_ITT / ACM_Terminal
         If dTyp = "26" Then
            Select Case Mid(SerialNr, 2, 1)
               Case "E"
                  dlg = DATABASE.AddChr34("ELS ACM Terminal V7 (2E)")
                  dlg = using1S(LG(1748), dlg) & " " & LG(1750) & vbNewLine & vbNewLine & LG(1751)
                  Dim _yWaht As MsgBoxResult = MsgBox1(dlg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation, "")
                  If _yWaht = MsgBoxResult.No Then Exit Function
                  device.DeviceTyp.Value = "2E" : dTyp = "2E"
               Case "F"
                  dlg = DATABASE.AddChr34("ELS ACM ITT V7 (2F)")
                  dlg = using1S(LG(1748), dlg) & " " & LG(1750) & vbNewLine & vbNewLine & LG(1751)
                  Dim _yWaht As MsgBoxResult = MsgBox1(dlg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation, "")
                  If _yWaht = MsgBoxResult.No Then Exit Function
                  device.DeviceTyp.Value = "2F" : dTyp = "2F"
            End Select
         End If
      End If

      ' Leser/Mehrdeutig
      TableName = "quadalin.VDevices"
      ' The duplicate check reads at most one row with these columns: 1 type description, 2
      ' description, 3 device number, 4 type, 5 mandant number, 6 LeserNr.
      Columns = "DT_Beschreibung,Beschreibung,DeviceNr,DeviceTyp,MandantNr,LeserNr"

      ' Found marks a type "18" device when MultiLine is set and there is more than one line. Its
      ' serial is matched with the fifth character as the SQL LIKE single-character wildcard, e.g.
      ' "1234X678" becomes "1234_678", so a row that differs only there counts as a match.
      Found = dTyp = "18" And (MultiLine And xLineCount > 1)

      If Found Then
         DeviceSerienNrFeste = Mid(SerialNr, 1, 4) & "_" & Mid(SerialNr, 6)

         Where = using2S("where DeviceTyp='#' and DeviceSerienNr like '#'", dTyp, Replace(DeviceSerienNrFeste, "'", "''")) : Order = "order by DeviceSerienNr"
      Else
         ' Single quotes in the serial are doubled so the value stays inside the SQL string
         ' literal.
         Where = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", dTyp, Replace(SerialNr, "'", "''")) : Order = ""
      End If

      ' Anzahl = 1 caps the read at one row. Anzahl2 comes back 0 when no row has this type and
      ' serial, and any value above 0 leads into the duplicate handling further down.
      Spalten = 6 : Anzahl = 1 : ReDim DataArray(Anzahl, Spalten)
      ImportedData = ReadXRowsXFields(TableName, Columns, Where, Order, Spalten, Anzahl, DataArray, 100, Anzahl2, NichtGefunden, 0, 0)

      If Not ImportedData Then
         DataArray = Nothing
         Exit Function

      Else
         ' Forbidden is set when the new type is "42" or any device of type "42" exists. Only
         ' then, and only without a direct match, are other tables searched.
         If dTyp = "42" Then
            Forbidden = True
         Else
            Forbidden = DeviceTypExists("'42'", Cancel1) : If Cancel1 Then Exit Function
         End If

         ' Prüfen ob Zuordnung des Devices möglich ist.
         If Forbidden AndAlso Anzahl2 = 0 Then

            Select Case dTyp
               ' For these types a match may sit in Device_OtherData with LeserIdx 300. Its
               ' DeviceNr is then read from VDevices, so DataArray has the same six columns as a
               ' direct match.
               Case "21", "22", "26", "36", "41", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                  ' Leser ohne Zuordnung aussuchen
                  Anzahl = 1 : Spalten = 1 : ReDim DataArray(Anzahl, Spalten)
                  Columns = "DeviceNr"
                  Where = using2S("where DeviceTyp='#' and DeviceSerienNr='#' and LeserIdx=300", dTyp, Replace(SerialNr, "'", "''")) : Order = ""
                  ImportedData = ReadXRowsXFields("quadalin.Device_OtherData", Columns, Where, Order, Spalten, Anzahl, DataArray, 100, Anzahl2, NichtGefunden, 0, 0)
                  If Not ImportedData Then
                     DataArray = Nothing
                     Exit Function
                  End If
                  '
                  If Anzahl2 > 0 Then
                     Dim OtherDeviceNr As Integer = valI(DataArray(1, 1), False)
                     Anzahl = 1 : Spalten = 6 : ReDim DataArray(Anzahl, Spalten)
                     Columns = "DT_Beschreibung,Beschreibung,DeviceNr,DeviceTyp,MandantNr,LeserNr" : Where = WhereDeviceNr(OtherDeviceNr)
                     '
                     ImportedData2 = ReadXRowsXFields("quadalin.VDevices", Columns, Where, Order, Spalten, Anzahl, DataArray, 100, Anzahl2, NichtGefunden, 0, 0)
                     If Not ImportedData2 Then
                        DataArray = Nothing
                        Exit Function
                     End If
                  End If

               ' For type "42" the lookup uses the record's DeviceTyp2 instead; a hit switches
               ' dTyp to that type, so the messages below show it.
               Case "42"
                  ' Wenn es sich um einen solchen Leser handelt, 
                  ' der noch nicht zugeordnet ist, findet man ihn ...
                  Anzahl = 1 : Spalten = 6 : ReDim DataArray(Anzahl, Spalten)
                  Where = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", device.DeviceTyp2.Value, Replace(SerialNr, "'", "''"))
                  Order = ""
                  ImportedData = ReadXRowsXFields("quadalin.VDevices", Columns, Where, Order, Spalten, Anzahl, DataArray, 100, Anzahl2, NichtGefunden, 0, 0)
                  If Not ImportedData Then
                     DataArray = Nothing
                     Exit Function
                  End If
                  '
                  If Anzahl2 > 0 Then dTyp = device.DeviceTyp2.Value

            End Select

         End If
      End If

      ' A match exists, and DT reads "type description: type.serial". A device of another mandant
      ' is handled first, when mandants are in use and ShowMandant is off.
      If Anzahl2 > 0 Then
         ' Fehlermeldung »Gerät bereits definiert« etc.
         DT = DataArray(1, 1) & ": " & using2S("#.#", DataArray(1, 4), SerialNr)
         If MANDANTEN_VERSION AndAlso Not ShowMandant AndAlso DataArray(1, 5) <> CStr(mandant.MandantNr) Then
            ' In the dealer version, a device with mandant 0 that already has exactly one
            ' VMandantenDevice row for the current mandant jumps to ERR_DD_400 and is treated like
            ' a same-mandant duplicate. Otherwise the user may assign it, plus its assignment
            ' partner if that has mandant 0, to the current mandant. Either answer ends the
            ' function with False.
            If HAENDLER_VERSION And DataArray(1, 5) = "0" Then
               LeserNr = valI(DataArray(1, 3), False)
               ImportedData = Get_Count("quadalin.VMandantenDevice", "where DeviceNr=" & LeserNr & " and MandantNr=" & mandant.MandantNr, 0, Cancel1) = 1 : If Cancel1 Then DataArray = Nothing : Exit Function
               If ImportedData Then GoTo ERR_DD_400
               '
               Msg = using2S(LG(883), DT, DataArray(1, 2)) & vbNewLine & LG(884)
               If MsgBox1(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then

                  If DEFAULT_ELS_VERSION Then
                     els5F.Select_tv1("tvlv-geraet", True, False)
                  Else
                     els5F.Select_tv1("tvlv-area", True, False)
                  End If
                  ' MarkSnr is set when Insert_MandantenDevice reports Zuord in the default
                  ' version; the device is then added to the list and clicked, otherwise it is
                  ' only searched for.
                  If Insert_MandantenDevice(LeserNr, mandant.MandantNr, True, Zuord) Then
                     MarkZuord = True
                     If Zuord AndAlso DEFAULT_ELS_VERSION Then
                        MarkSnr = True
                     End If
                     Call Get_Device_Zuordnung(LeserNr, DummyDeviceData, Cancel1) : If Cancel1 Then DataArray = Nothing : Exit Function
                     If DummyDeviceData.DeviceNr > 0 AndAlso DummyDeviceData.MandantNr = 0 Then
                        If Insert_MandantenDevice(DummyDeviceData.DeviceNr, mandant.MandantNr, True, Zuord) Then
                           If Zuord AndAlso DEFAULT_ELS_VERSION Then
                              Call Insert_Device_lv12(els5F.lv1, els5F.lv2, DummyDeviceData.DeviceNr, False)
                           End If
                        End If
                     End If

                     If MarkSnr Then
                        Call Insert_Device_lv12(els5F.lv1, els5F.lv2, LeserNr, True)
                        els5F.lv2.DoClick(True)

                     ElseIf MarkZuord Then
                        Call Search_Device(LeserNr, True)

                     End If
                  End If
               End If
               DataArray = Nothing
               Exit Function
            End If
            ' Any other mandant mismatch only reports that the device already exists, and returns
            ' False.
            Msg = using2S(LG(304), DT, DataArray(1, 2))
            Msg = Msg & vbNewLine & LG(305)
            MsgBox1(Msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
            DataArray = Nothing
            Exit Function
         End If
ERR_DD_400:
         ' For a multi-line type "18", positions 1 to 8 are tried in the fifth serial character:
         ' NrIndex counts the taken ones and FreeIndex keeps the first free one. Example: with
         ' "12341678" and "12342678" stored, NrIndex is 2 and FreeIndex is 3; a Yes writes "3"
         ' into the serial, and the normal insert goes on. NrSlot is read from characters 7 and 8
         ' through valHexStrB.
         If Found Then
            FreeIndex = 0
            NrIndex = 0
            Columns = "DeviceSerienNr"
            For Index = 1 To 8
               Msg = Mid(SerialNr, 1, 4) & CStr(Index) & Mid(SerialNr, 6)
               Where = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", dTyp, Replace(Msg, "'", "''"))
               Msg = Get_Field(TableName, Columns, Where, Cancel1, False) : If Cancel1 Then DataArray = Nothing : Exit Function
               If Msg = "" Then
                  If FreeIndex = 0 Then FreeIndex = Index
               Else
                  NrIndex = NrIndex + 1
               End If
            Next Index
            NrSlot = valHexStrB(Mid(SerialNr, 7, 2))
            Msg = using2I(LG(1290), NrSlot, NrIndex)
            ' With all eight positions taken, only the message is shown and the function returns
            ' False.
            If FreeIndex > 0 Then
               Msg = Msg & vbNewLine & LG(1291)
               If MsgBox1(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "") <> MsgBoxResult.Yes Then
                  DataArray = Nothing
                  Exit Function
               End If
               ' The Mid statement overwrites character 5 in place; FreeIndex is between 1 and 8,
               ' so it is one character.
               Mid(SerialNr, 5, 1) = CStr(FreeIndex)
            Else
               MsgBox1(Msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
               DataArray = Nothing
               Exit Function
            End If
            '
         Else
            ' A same-mandant duplicate is not inserted again. After a Yes, the existing device is
            ' loaded into the shared record in update mode, located in the tree and opened in
            ' deviceF. The function returns False whatever that dialog returns.
            Msg = using2S(LG(306), DT, Format2(DataArray(1, 2), DataArray(1, 6)))
            Msg = Msg & vbNewLine & LG(307)
            If MsgBox1(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "") <> MsgBoxResult.Yes Then
               DataArray = Nothing
               Exit Function
            End If
            deviceF.Tag = "update"
            device.DeviceNr = valI(DataArray(1, 3), False)
            device.DeviceTyp.Value = DataArray(1, 4)
            DataArray = Nothing
            device.DeviceTyp2.Value = Get_DeviceTyp2(device.DeviceNr, device.DeviceTyp.Value, Cancel1) : If Cancel1 Then Exit Function
            device.LineNr = Get_LineNr(device.DeviceNr, Cancel1) : If Cancel1 Then Exit Function
            device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, Cancel1) : If Cancel1 Then Exit Function
            ' A failure while locating the device only shows the exception text; the edit dialog
            ' still opens.
            Try
               xSetFocus(els5F.tv1, False)
               DoEvents(False)
               Call Search_Device(device.DeviceNr, False)
            Catch ex As Exception
               MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
            End Try
            deviceF.ShowDialog()
            pause(100)
            Exit Function
         End If
      End If

      DataArray = Nothing

      ' With a parent number or the "X0"/"X1" markers, types outside the groups handled first
      ' below are written here, and the form then opens on the stored row in update mode. An empty
      ' xHandheldNr leaves the writing to deviceF in insert mode further down.
      If xHandheldNr <> "" Then

         ' Types "04" to "09", "0A", "0B" and "FF" are not written here. They only get a line
         ' number, chosen by the user for "0A"/"0B" and 0 otherwise, before the form opens with
         ' DummyDeviceNr still 0.
         Select Case dTyp
            Case "04", "05", "06", "07", "08", "09"
               CB = 0
            Case "0A", "0B"
               CB = Select_LineNr(0, dTyp, SerialNr, Cancel1, NoDevices) : If Cancel1 Or NoDevices Then Exit Function
            Case "FF"
               CB = 0
            Case Else
               Marked = False

               ' "X0" and "X1" use the current mandant; they differ in CenterTo (0 or 1) and in
               ' "X1" asking for a line. A parent number takes the parent's mandant when
               ' ShowMandant is set. Every parent type sets CB to 0, and Marked makes the new
               ' device be linked to that parent.
               Select Case xHandheldNr
                  Case "X0"
                     MandantNr = mandant.MandantNr

                     CenterTo = 0
                     CB = 0

                  Case "X1"
                     MandantNr = mandant.MandantNr

                     CenterTo = 1
                     CB = Select_LineNr(0, dTyp, SerialNr, Cancel1, NoDevices) : If Cancel1 Or NoDevices Then Exit Function

                  Case Else
                     If ShowMandant Then
                        MandantNr = Get_Device_Mandant(valI(xHandheldNr, False), Cancel1) : If Cancel1 Then Exit Function
                     Else
                        MandantNr = mandant.MandantNr
                     End If
                     '
                     DummyDeviceData.DeviceNr = valI(xHandheldNr, False)
                     DummyDeviceData.DeviceTyp.Value = Get_DeviceTyp(xHandheldNr, Cancel1) : If Cancel1 Then Exit Function

                     Select Case DummyDeviceData.DeviceTyp.Value
                        Case "04", "05", "06", "07"
                           DummyDeviceData.IsProgramer = True
                           CB = 0

                        Case "08", "09"
                           DummyDeviceData.IsProgramer = True
                           CB = 0

                        Case "0A", "0B"
                           DummyDeviceData.IsModem = True
                           CB = 0

                        Case "0E", "31", "33", "35", "3D"
                           CB = 0

                        Case "24", "63"
                           CB = 0

                        Case "FF"
                           DummyDeviceData.IsArea = True
                           CB = 0

                        Case Else
                           CB = 0

                     End Select

                     Marked = True

               End Select

               ' Insert_Device_Dummy returns the new number in DummyDeviceNr. Up to the Commit,
               ' each failed step calls Rollback and returns False.
               If Not Insert_Device_Dummy(dTyp, SerialNr, LG(201), CenterTo, bediener, MandantNr, CB, DummyDeviceNr, False) Then
                  Rollback()
                  Exit Function
               End If

               ' When a device public key is present, DX_C1 gets the device CPU ID followed by the
               ' shared key built from it and the private key. DX_I5 gets the master card ID found
               ' for that private key.
               If MIFARE1.DEVICE_PublicKey <> "" Then

                  SharedCPUKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(MIFARE1.DEVICE_PublicKey, MIFARE1.SM_PrivateKey)
                  If Not UpdateX_DeviceFeldX(DummyDeviceNr, "DX_C1", MIFARE1.DEVICE_CPU_ID & SharedCPUKey, False) Then
                     Rollback()
                     Exit Function
                  End If

                  Master = MASTERCARD1.GetMasterCardIDForPrivateKey(MIFARE1.SM_PrivateKey)
                  If Not UpdateX_DeviceFeldX(DummyDeviceNr, "DX_I5", Master, False) Then
                     Rollback()
                     Exit Function
                  End If
               End If

               ONLINE.Send_OnlineCmd("RD", DummyDeviceNr, 0, "null", False, 0, False)
               ' Leser-Leser-Zuordnung
               If Marked Then
                  If Not Insert_Device_Zuordnung(valI(xHandheldNr, False), DummyDeviceNr, bediener, MandantNr, False, LastDevNr, AlreadyAssigned) Then
                     Rollback()
                     Exit Function
                  End If
               End If

               Insert_Device_lv12(els5F.lv1, els5F.lv2, DummyDeviceNr, True)

               ' The new device is added to the lists before the Commit; a failed Commit calls
               ' Rollback and returns False.
               If Not DATABASE.Commit() Then
                  Rollback()
                  Exit Function
               End If

               ' LastDevNr and AlreadyAssigned come from Insert_Device_Zuordnung; when Marked is
               ' False they stay 0.
               RechteAenderungenAnzeigen(LastDevNr, 0, AlreadyAssigned)

               ' EXT-READERS
               If device.ExtReadersReadFromDevice.Length > 0 Then
                  ' ExtReadersReadFromDevice has a fixed layout: two characters hold the reader
                  ' count, read through valB, followed by one 10-character record per reader, 2
                  ' characters of type and 8 of serial, at zero-based offsets 2, 12 and 22. A
                  ' count of "02" thus reads characters 2 to 11 and 12 to 21. Readers past the
                  ' third get an empty type and serial.
                  xLeser = valB(device.ExtReadersReadFromDevice.Substring(0, 2))
                  '
                  For bPoti As Byte = 1 To xLeser
                     ExtReader = String.Format("{0} {1}", Translation.Translate("Reader"), bPoti)

                     Select Case bPoti
                        Case 1
                           ExtReaderModem = device.ExtReadersReadFromDevice.Substring(2, 2)
                           LeserSNr = device.ExtReadersReadFromDevice.Substring(4, 8)
                        Case 2
                           ExtReaderModem = device.ExtReadersReadFromDevice.Substring(12, 2)
                           LeserSNr = device.ExtReadersReadFromDevice.Substring(14, 8)
                        Case 3
                           ExtReaderModem = device.ExtReadersReadFromDevice.Substring(22, 2)
                           LeserSNr = device.ExtReadersReadFromDevice.Substring(24, 8)
                        Case Else
                           ExtReaderModem = ""
                           LeserSNr = ""
                     End Select

                     ' Each reader becomes one Device_OtherData row for the new device, with
                     ' LeserIdx equal to the reader number, "Reader n" as description, KBez20
                     ' null, and the operator name cut to 20 characters.
                     Columns = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,LetzteAenderung_am,LetzteAenderung_von,MandantNr"

                     TextM = CStr(DummyDeviceNr) & "," & AddHk(ExtReaderModem) & "," & AddHk(LeserSNr) & "," & CStr(bPoti) & "," & AddHk(ExtReader) & "," & "null" & ","
                     TextM = TextM & "now(*)," & AddHk(Mid(bediener, 1, 20)) & ","
                     TextM = TextM & CStr(device.DeviceMndt)

                     ' LeserSNr and LeserBez are reused: first for the table and column part of
                     ' the insert, then for the log text passed to SQL_ExecInsertStatement. A
                     ' failed insert returns False and skips the form.
                     LeserSNr = ELS5_FCT.Format2("quadalin.Device_OtherData", Columns) : TextM = using2S("insert into # values (#)", LeserSNr, TextM)
                     LeserBez = LeserName50(DummyDeviceNr, device.LeserNr, device.DeviceDesc, device.DeviceTyp.Value) & " : "
                     LeserSNr = ELS5_FCT.Format2("Konfiguration", "Gerät") & ": " & CStr(bPoti)
                     LeserBez = AddByComma(LeserBez, LeserSNr)
                     If Not DATABASE.SQL_ExecInsertStatement("quadalin.Device_OtherData", ExtReaderModem, LeserBez, TextM, 0, False, bediener, device.DeviceMndt, True) Then Exit Function
                  Next bPoti
               End If

         End Select

         ' The form opens on the row just written, in update mode; the function returns True only
         ' when the form closes with OK.
         deviceF.Tag = "update"
         device.DeviceNr = DummyDeviceNr : device.DeviceTyp.Value = dTyp : device.LineNr = CB
         device.DeviceTyp2.Value = Get_DeviceTyp2(device.DeviceNr, dTyp, Cancel1) : If Cancel1 Then Exit Function
         device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, Cancel1) : If Cancel1 Then Exit Function
         Dim Ergebnis As DialogResult = deviceF.ShowDialog()
         pause(100)
         Insert_Device = Ergebnis = DialogResult.OK
         Exit Function

      End If

      ' With no parent or marker, nothing is written here: the shared record gets DeviceNr 0 plus
      ' type defaults, and deviceF in insert mode writes the device. The function then returns
      ' True whatever the form returns.
      Select Case dTyp
         Case "0A", "0B"

            CB = Select_LineNr(0, dTyp, SerialNr, Cancel1, NoDevices) : If Cancel1 Or NoDevices Then Exit Function

         Case Else
            CB = 0
      End Select

      With device
         If dTyp = "18" Then
            ' Only type "18" gets a LeserNr, built from its serial.
            .LeserNr = Build_PtgLeserNr(SerialNr)
         Else
            .LeserNr = ""
         End If
         .DeviceNr = 0
         .DeviceTyp.Value = dTyp : .DeviceSNr.Value = SerialNr : .DeviceTypDesc = DeviceTypDesc
         .Max_Transponder = Get_MaxTransponder_Typ(dTyp)
         .FTagKalenderNr = Get_Default_FTagKalenderNr(dTyp)
         .LineNr = CB
         .DeviceTyp2.Value = Get_DeviceTyp2(.DeviceNr, dTyp, Cancel1) : If Cancel1 Then Exit Function
         device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, Cancel1) : If Cancel1 Then Exit Function
      End With

      deviceF.Tag = "insert"
      deviceF.ShowDialog()
      pause(100)
      Insert_Device = True

   End Function


End Module
