' Fills the person-record ("Stamm") dialog each time it is shown, for either an existing record
' (Tag "update") or a new one (Tag "insert"). In update mode it loads the record's 39 fields from
' the database into the shared array ar; in insert mode it builds ar from the current stamm
' selection and defaults. ar then drives every text box, checkbox, tab and button state. Access
' rights, the transponder type and global mode flags decide what is editable and which tabs stay.
' The Shown handler ends by starting Timer1 for follow-up work.
Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs while Activating is True. Every exit path resets Activating, the cursor and UnloadMode,
    ''' and the three failure exits also set DialogResult to Abort so the caller can tell that
    ''' loading failed.
    ''' </summary>
    Private Sub stammF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim SELprofil, SELlvUser, FieldFlag As Boolean
        Dim x As String
        Dim Tbez As String
        Dim SortList As String
        Dim lFields As Integer
        Dim MaxRows As Integer
        Dim i As Integer
        Dim idx As Integer
        Dim txtIdx As Short
        Dim IsSameNr As Boolean
        Dim WSchnittst As String
        Dim ST(,) As String

        ' Clears the wait cursor on the main form, because this form shows its own wait cursor
        ' while it loads.
        els5F.MousePointer = 0

        Activating = True
        Me.MousePointer = 11 'System.Windows.Forms.Cursors.WaitCursor

        ' If page 2 is already the selected tab, selecting it fires no change event, so the
        ' handler is called directly and DoEvents lets it finish before loading goes on.
        If TabStamm.SelectedTab.Equals(_TabStamm_TabPage2) Then
            TabStamm_SelectedIndexChanged(Me, New System.EventArgs())
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Captions and labels depend only on the stamm type. LastStammTyp caches the type from the
        ' last showing, so they are rebuilt only when it changes.
        If stamm.StammTyp.Value <> LastStammTyp Then
            SelStammTypNr = valI(stamm.StammTyp.Value, False)
            x = "<<< " & xFeld(SelStammTypNr, 4) & " >>>"
            Me.Text = ELS5_INFO & LG(517) & " - " & x
            lblEdit(2).Text = xFeld(SelStammTypNr, 1) & " :"
            lblEdit(3).Text = xFeld(SelStammTypNr, 2) & " :"
            lblEdit(4).Text = xFeld(SelStammTypNr, 3) & " :"
            LastStammTyp = stamm.StammTyp.Value
        End If

        StammHistoryOk = UserIsDBA

        ' Update branch: reads the existing record and derives the edit right from the
        ' ACCESS_UPDATE bit of this stamm type's access entry.
        If CStr(Me.Tag) = "update" Then
            StammNr = stamm.StammNr
            txtEdit(0).Text = CStr(StammNr)
            SelectRightOk = (ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + SelStammTypNr) And ACCESS_UPDATE) > 0
            If V10_VERSION Then
                If TabStammTabVisible(3) Then
                    TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                    TabStammTabVisible(3) = False
                End If
            End If

            ' Sizes ST for one row of 39 fields and selects all columns ("*"). Row and field
            ' indexes start at 1, so index 0 stays unused.
            MaxRows = 1
            lFields = 39
            ReDim ST(MaxRows, lFields)
            Tbez = "*"
            WSchnittst = STAMM1.WhereStammNr(StammNr)
            SortList = ""

            ' A failed read cancels the dialog without a message. Afterwards i is checked as the
            ' number of rows found.
            If ReadXRowsXFields(xview, Tbez, WSchnittst, SortList, lFields, MaxRows, ST, 100, i, SELlvUser, 0, 0) = False Then
                ST = Nothing
                Me.MousePointer = 0
                Me.UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Activating = False
                Exit Sub
            End If
            ' No matching row: warns with the view name and number, then aborts the dialog the
            ' same way as a read failure.
            If i = 0 Then
                MsgBoxDbg(xview & "." & using1I(LG(518), StammNr), MsgBoxStyle.Exclamation, "")
                ST = Nothing
                Me.MousePointer = 0
                Me.UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Activating = False
                Exit Sub
            End If


            ' Copies row 1 into ar(1..39). Later code relies on these positions: 4 transponder
            ' type, 5 serial, 6 type text, 7 card number, 8/9 names, 21 locked flag, 25
            ' time-booking flag, 26 mode, 27 index, 28 profile, 32/33 programming dates, 36
            ' remark, 37/38 last change, 39 mandant.
            ReDim ar(39)
            For idx = 1 To 39
                ar(idx) = ST(1, idx)
            Next

            ST = Nothing

            x = NameVorname(ar(8), ar(9))
            ' An access value of 1 or less picks text 519 for the action label, and any higher
            ' value picks text 520.
            If ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + SelStammTypNr) <= 1 Then
                lblAction.Text = using1S(LG(519), x)
            Else
                lblAction.Text = using1S(LG(520), x)
            End If
            lblLastChanged.Text = DateTimeDbToGr(ar(37)) & vbCrLf & ar(38)
            StammMandant = valI(ar(39), False)
            stamm.TransponderTyp.Value = ar(4)
        Else
            ' Insert branch: a new record always starts editable, on the first tab, with the
            ' current mandant, and without tab 3.
            StammNr = stamm.StammNr
            StammMandant = mandant.MandantNr
            SelectRightOk = True
            TabStamm.SelectedTab = _TabStamm_TabPage0
            If TabStammTabVisible(3) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                TabStammTabVisible(3) = False
            End If
            ReDim ar(39)
            With stamm
                ar(1) = ""
                ar(2) = .StammTyp.Value
                ar(3) = .StammTypDesc
                ar(4) = .TransponderTyp.Value
                ar(5) = .TransponderSNrX
                ar(6) = .TransponderTypDesc
                ar(7) = .KartenNr
                ar(8) = ""
                ar(9) = ""
                ar(10) = ""
                ar(11) = ""
                ar(12) = ""
                ar(13) = ""
                ar(14) = ""
                ar(15) = ""
                ar(16) = ""
                ar(17) = ""
                ar(18) = ""
                ar(19) = ""
                ar(20) = ""
                ar(21) = ""
                ' Validity start and end defaults come from GU_VON and GU_BIS, and every other
                ' personal field starts empty.
                ar(22) = GU_VON()
                ar(23) = GU_BIS()
                ar(24) = ""
                ar(25) = ""
                ' Default mode value for a new record: types "09" and "47" get "128" and all other
                ' types get "255". For "09"/"47", the administrator display below then reads
                ' "Mode: 80".
                Select Case stamm.TransponderTyp.Value
                    Case "09", "47"
                        ar(26) = "128"
                    Case Else
                        ar(26) = "255"
                End Select
                ar(27) = ""
                ar(28) = "0"
                ar(29) = ""
                ar(30) = ""
                ar(31) = ""
                ar(32) = ""
                ar(33) = ""
                ar(34) = ""
                ar(35) = ""
                ar(36) = ""
                ar(37) = ""
                ar(38) = ""
                ar(39) = CStr(StammMandant)
            End With
            lblAction.Text = LG(521)
            ' Shows 25 dots on each of the two lines, because a new record has no change history.
            lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
            txtEdit(0).Text = ar(1)
        End If
        ' cmdGUX needs the ACCESS_ALL bits, update mode and a transponder type other than "FF".
        ' Each later line can only turn it off. Its Tag records the result as "1" or "0".
        cmdGUX.Enabled = (ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + SelStammTypNr) And ACCESS_ALL) > 0
        If cmdGUX.Enabled = True Then cmdGUX.Enabled = (CStr(Me.Tag) = "update")
        If cmdGUX.Enabled = True Then cmdGUX.Enabled = Not ar(4) = "FF"
        If cmdGUX.Enabled = True Then cmdGUX.Tag = "1" Else cmdGUX.Tag = "0"
        ' Selects the mandant entry whose ItemData equals StammMandant. If none matches, ListIndex
        ' is left as it was.
        If ShowMandant Then
            With cbMandant
                For idx = 0 To .ListCount - 1
                    If .ItemData(idx) = StammMandant Then
                        .ListIndex = idx
                        Exit For
                    End If
                Next
            End With
            If CStr(Me.Tag) = "insert" Then
                TabStamm.SelectedTab = _TabStamm_TabPage4
            End If
        End If
        txtEdit(1).Text = ar(8)
        txtEdit(2).Text = ar(9)
        txtEdit(3).Text = ar(10)
        txtEdit(4).Text = ar(11)
        txtEdit(5).Text = ar(12)
        ' When EXTERN_KOMGEH is set, the card number is limited to six digits with integer-only
        ' input, so a stored non-numeric value is shown blank instead of being kept.
        If EXTERN_KOMGEH Then
            txtEdit(6).MaxLength = 6
            CType(txtEdit(6), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
            If IsNumeric(ar(7)) Then
                txtEdit(6).Text = ar(7)
            Else
                txtEdit(6).Text = ""
            End If
        Else
            txtEdit(6).MaxLength = 20
            CType(txtEdit(6), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
            txtEdit(6).Text = ar(7)
        End If

        ' For type "F2", a card number that already exists is locked so it cannot be changed.
        If stamm.TransponderTyp.Value = "F2" Then
            If txtEdit(6).TextLength > 0 Then
                txtEdit(6).Enabled = False
            End If
        End If

        ' IsSameNr compares the card number with the serial ar(5), skipping its first four
        ' characters and converting the rest through valHexStrI. The field becomes read-only only
        ' when a card number exists, the transponder is a PTG type "02"/"03", and both numbers
        ' match.
        IsPtgTrsp = XXX_PTG_DEVICES And (stamm.TransponderTyp.Value = "02" Or stamm.TransponderTyp.Value = "03")
        IsSameNr = txtEdit(6).Text = CStr(valHexStrI(Mid(ar(5), 5)))
        If ar(7) = "" OrElse Not (IsPtgTrsp And IsSameNr) Then
            txtEdit(6).ReadOnly = False
            txtEdit(6).BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
        Else
            txtEdit(6).ReadOnly = True
            txtEdit(6).BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
        End If

        lblEdit(18).Visible = False
        lblEdit(18).Text = ""
        lblTrsProgGU.Visible = False
        picBlacklist0.Visible = False
        picBlacklist1.Visible = False
        lblBLDatum.Visible = False
        ' Programming details are shown only when editing a type "0C" transponder in indexed or
        ' intelligent transponder mode. All related labels and icons were hidden just before this,
        ' so other cases leave them hidden.
        If CStr(Me.Tag) = "update" AndAlso (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
            If stamm.TransponderTyp.Value = "0C" Then
                lblEdit(18).Visible = True
                If ar(27) = "" Then
                    lblEdit(18).Text = ".........."
                Else
                    If PRO_TRSMODE_INDIZIERT Then
                        'Indizierung
                        If ar(27) = CStr(-2) Then
                            lblEdit(18).Text = "(Index-Nr.: )"
                            lblTrsProgGU.Visible = True
                            lblTrsProgGU.Text = Format2("Gültig bis", "Indiziert") & " : __.__.____ __:__"
                        Else
                            lblEdit(18).Text = "(" & using1I("Index-Nr.: #", valI(ar(27), False) + 1) & ")"
                            lblTrsProgGU.Visible = True
                            lblTrsProgGU.Text = Format2("Gültig bis", "Indiziert") & " :   " & DateTimeDbToGr(ar(33))
                        End If
                    Else
                        'Intelligent
                        Dim deInit As String
                        ' Reads two tab-separated columns for this transponder (type followed by
                        ' serial). The code treats the first character of the result as the
                        ' de-initialised flag and the rest as its date.
                        Tbez = "DeInitialisiert" & vbTab & "LetzteAenderung_am"
                        WSchnittst = "where TransponderTypSNr=" & AddHk(ar(4) & ar(5))
                        x = Get_Field("quadalin.Stamm_Blacklist", Tbez, WSchnittst, FieldFlag, False)

                        If x <> "" Then
                            deInit = Mid(x, 1, 1)
                            ' Only flag values "0" and "1" show the date and an icon. Picture 0
                            ' stands for "0" and picture 1 for "1"; picture 1 is moved to picture
                            ' 0's position so both appear in the same place.
                            If deInit = "0" Or deInit = "1" Then
                                lblBLDatum.Visible = True
                                lblBLDatum.Text = DateTimeDbToGr(Mid(x, 2))
                                If Mid(x, 1, 1) = "0" Then 'DeInit auf NotBlacklist, sonst lassen
                                    picBlacklist0.Visible = True
                                    ToolTip1.SetToolTip(picBlacklist0, TTText(LG(1418) & ": " & lblBLDatum.Text))
                                ElseIf Mid(x, 1, 1) = "1" Then 'DeInit auf Blacklist, sonst lassen
                                    picBlacklist1.Top = picBlacklist0.Top
                                    picBlacklist1.Visible = True
                                    ToolTip1.SetToolTip(picBlacklist1, TTText(Format2(LG(1418), LG(1377)) & ": " & lblBLDatum.Text))
                                End If
                                ' If the record has no programming date yet, both dates are taken
                                ' from the blacklist table and written back to the record through
                                ' Update_Stamm_T1T2 when a date was found. This happens only when
                                ' the flag is "0" or "1".
                                If ar(32) = "" Then
                                    Tbez = "Programmiert_am"
                                    ar(32) = Get_Field("quadalin.Stamm_Blacklist", Tbez, WSchnittst, FieldFlag, False)
                                    Tbez = "Prog_Gueltig_bis"
                                    ar(33) = Get_Field("quadalin.Stamm_Blacklist", Tbez, WSchnittst, FieldFlag, False)
                                    If ar(32) <> "" Then Update_Stamm_T1T2(StammNr, ar(32), ar(33), True)
                                End If
                            End If
                        End If
                        ' An empty programming date shows placeholder masks; otherwise both dates
                        ' are converted for display.
                        If ar(32) = "" Then
                            lblEdit(18).Text = Translation.Translate("Programmiert am") & " :   __.__.____ __:__"
                            lblTrsProgGU.Visible = True
                            lblTrsProgGU.Text = Format2(Translation.Translate("Gültig bis"), Translation.Translate("Intelligent")) & " : __.__.____ __:__"
                        Else
                            lblEdit(18).Text = Translation.Translate("Programmiert am") & " :   " & DateTimeDbToGr(ar(32))
                            lblTrsProgGU.Visible = True
                            lblTrsProgGU.Text = Format2(Translation.Translate("Gültig bis"), Translation.Translate("Intelligent")) & " : " & DateTimeDbToGr(ar(33))
                        End If
                    End If
                End If
            End If
        End If
        ' The profile list is shown only for the listed device families, and it is always
        ' read-only here. SELprofil is reused further down for the update right.
        SELprofil = XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES
        lblEdit(17).Visible = SELprofil
        cbDADZ.Visible = SELprofil
        cbDADZ.Enabled = False
        cbDADZ.TabStop = False
        ' The first character of IntStringToHex8(ar(28)) picks the entry: "8"→1, "4"→2, "2"→3,
        ' "1"→4, and anything else→0.
        x = Mid(IntStringToHex8(ar(28)), 1, 1)
        Select Case x
            Case "8"
                cbDADZ.ListIndex = 1
            Case "4"
                cbDADZ.ListIndex = 2
            Case "2"
                cbDADZ.ListIndex = 3
            Case "1"
                cbDADZ.ListIndex = 4
            Case Else
                cbDADZ.ListIndex = 0
        End Select

        ' The time-booking box is checked only when KOMGEH is on and field 25 is "1".
        If KOMGEH And ar(25) = "1" Then
            chkZEBuc.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkZEBuc.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        ' Type "FF" removes tabs 3, 2 and 1, turns off history, and forces the locked box on and
        ' disabled. TabStammTabVisible keeps each tab from being removed twice.
        If ar(4) = "FF" Then
            txtEdit(7).Text = ar(6)
            If TabStammTabVisible(3) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                TabStammTabVisible(3) = False
            End If
            If TabStammTabVisible(2) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage2)
                TabStammTabVisible(2) = False
            End If
            If TabStammTabVisible(1) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage1)
                TabStammTabVisible(1) = False
            End If
            StammHistoryOk = False
            chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked
            chkGesperrt.Enabled = False
        Else
            ' Administrators see the type text plus type and serial, and for some types also a
            ' mode suffix worked out from field 26.
            If UserIsDBA Then
                txtEdit(7).Text = ar(6) & using2S(" (#.#)", ar(4), ar(5))
                Select Case ar(4)
                    Case "00"
                        Dim submode As String
                        Select Case ar(26)
                            Case "0" : submode = "Passw.-Mode"
                            Case "1" : submode = "Crypt.-Mode"
                            Case Else : submode = ""
                        End Select
                        txtEdit(7).Text = Format2(txtEdit(7).Text, submode)
                    Case "01"
                        Dim submode As String
                        Select Case ar(26)
                            Case "0" : submode = "Auth.-Mode"
                            Case Else : submode = ""
                        End Select
                        txtEdit(7).Text = Format2(txtEdit(7).Text, submode)

                    Case "0C"
                        Dim submode As String
                        Select Case ar(26)
                            Case "0" : submode = "Public-Mode"
                            Case "1" : submode = "Auth.-Mode"
                            Case Else : submode = ""
                        End Select
                        txtEdit(7).Text = Format2(txtEdit(7).Text, submode)

                    Case "09", "47"
                        Dim submode As String
                        Select Case ar(26)
                            Case "128" : submode = "Mode: 80"
                            Case "160" : submode = "Mode: A0"
                            Case "192" : submode = "Mode: C0"
                            ' For "09"/"47", any value other than 128, 160 or 192 is shown through
                            ' hex0 and marked with a question mark.
                            Case Else : submode = "Mode: " & hex0(valI(ar(26), False), 2) & "?"
                        End Select
                        txtEdit(7).Text = Format2(txtEdit(7).Text, submode)
                End Select
            Else
                txtEdit(7).Text = ar(6)
            End If
            If ar(21) = "1" Then
                chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkGesperrt.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
            ' With a direct device connection active, tabs 3, 2 and 1 are removed, including the
            ' group-rights page.
            If directconnectF_active Then
                If TabStammTabVisible(3) Then
                    TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                    TabStammTabVisible(3) = False
                End If
                If TabStammTabVisible(2) Then
                    TabStamm.TabPages.Remove(_TabStamm_TabPage2)
                    TabStammTabVisible(2) = False
                End If
                If TabStammTabVisible(1) Then  'Direkt verbunden kein TabPage1 (GruppenRechte)
                    TabStamm.TabPages.Remove(_TabStamm_TabPage1)
                    TabStammTabVisible(1) = False
                End If
            End If
        End If
        ' Called once ar holds the record or the defaults.
        SetGueltigFields()

        txtBemerk.Text = ar(36)

        'Color for read only fields
        If SelectRightOk = False Then
            lvGroup(0).BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            lvGroup(1).BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            lvRechte.BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            lvZzone.BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            _lvGroup_0.EditBackColor = _lvGroup_0.BackColor
            _lvGroup_1.EditBackColor = _lvGroup_1.BackColor
            lvRechte.EditBackColor = lvRechte.BackColor
            lvZzone.EditBackColor = lvZzone.BackColor
            cbMandant.BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            cbMandant.Enabled = False
        Else
            lvGroup(0).BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
            lvGroup(1).BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
            lvRechte.BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
            lvZzone.BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
            _lvGroup_0.EditBackColor = System.Drawing.SystemColors.Window
            _lvGroup_1.EditBackColor = System.Drawing.SystemColors.Window
            lvRechte.EditBackColor = System.Drawing.SystemColors.Window
            lvZzone.EditBackColor = System.Drawing.SystemColors.Window
            cbMandant.BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
            cbMandant.Enabled = True
        End If
        ' The colour just chosen is stored as each list's default colour.
        _lvGroup_0.BackColorDefault = _lvGroup_0.BackColor
        _lvGroup_1.BackColorDefault = _lvGroup_1.BackColor
        lvZzone.BackColorDefault = lvZzone.BackColor
        lvRechte.BackColorDefault = lvRechte.BackColor
        cmdGrpZuo(0).Enabled = SelectRightOk
        cmdGrpZuo(1).Enabled = SelectRightOk
        cmdZzoneZuo.Enabled = SelectRightOk
        cmdSBitsZuo.Enabled = SelectRightOk
        cmdABZuo.Enabled = SelectRightOk
        'muss bei Gruppen wieder sichtbar geschaltet werden
        If TabStammTabVisible(1) Then
            If XXX_GRUPPEN = False Then
                'Gruppen sind aus
                TabStamm.TabPages.Remove(_TabStamm_TabPage1)
                TabStammTabVisible(1) = False
            End If
        End If

        ' Opening from a device assignment goes straight to the rights tab if it is visible.
        ' Otherwise an update returns to the tab used last time, but only if that tab still
        ' exists.
        If stamm.ZuoDeviceNr > 0 Then
            If TabStammTabVisible(2) Then TabStamm.SelectedTab = _TabStamm_TabPage2

        ElseIf CStr(Me.Tag) = "update" Then
            If TabStamm.SelectedIndex <> LastTabIndex Then
                If TabStammTabVisible(LastTabIndex) Then
                    TabStamm.SelectedIndex = LastTabIndex
                End If
            End If
        End If
        ' Repaints the form before the slower loads of groups, device rights and presence list.
        Me.Refresh()
        Get_Gruppen_Rechte_All(StammNr)
        Get_Device_Rechte_All(StammNr)

        STAMM1.Get_Aufenthalt_lv1(StammNr, lvAufenthalt)

        ' The mandant can only change while the record has no group entries and no access rights.
        ' For type "F2", the master-card device count replaces that result, and any device blocks
        ' the change.
        If MANDANTEN_VERSION AndAlso cbMandant.Enabled Then
            cbMandant.Enabled = _lvGroup_1.Count = 0 And ZutrittsRechteCount = 0
            If stamm.TransponderTyp.Value = "F2" Then
                Dim DeviceCount As Integer = MASTERCARD1.Get_MasterCard_DeviceCount(stamm.StammNr, stamm.KartenNr, FieldFlag)
                cbMandant.Enabled = DeviceCount = 0
            End If
        End If


        ' In update mode SELprofil becomes the ACCESS_UPDATE right; an insert always counts as
        ' allowed.
        If CStr(Me.Tag) = "update" Then
            SELprofil = (ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + SelStammTypNr) And ACCESS_UPDATE) > 0
        Else
            SELprofil = True
        End If
        If SELprofil Then
            cmdCopy.Enabled = CStr(Me.Tag) = "update"
            ' Paste is possible only when ELS_5.UBoundS reports 17 for STAMM1.arX.
            cmdPaste.Enabled = (ELS_5.UBoundS(STAMM1.arX) = 17)
        Else
            ' Without update rights, text boxes 1 to 11 get the read-only colour and every editing
            ' control is disabled.
            For txtIdx = 1 To 11
                txtEdit(txtIdx).Enabled = False
                txtEdit(txtIdx).BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            Next
            txtBemerk.Enabled = False
            cmdOk.Enabled = False
            cmdCopy.Enabled = False
            cmdPaste.Enabled = False
            cmdFkt.Enabled = False
            cmdAbt.Enabled = False
            chkZEBuc.Enabled = False
            chkExtensionParticipation.Enabled = False
            chkGesperrt.Enabled = False
            llMaxGU.Enabled = False
        End If
        ' Setting the record to "FF" needs all of these: the type is not already "FF", there are
        ' no groups or rights, the user is an administrator, and the program is in neither demo
        ' nor insert mode. chkSetToFF visibility is changed only when all of these hold, and it is
        ' then hidden in either transponder mode.
        If ar(4) = "FF" Then
            SetToFFEnabled = False
        Else
            SetToFFEnabled = True
            If SetToFFEnabled Then SetToFFEnabled = (_lvGroup_1.Count = 0 And ZutrittsRechteCount = 0)
            If SetToFFEnabled Then
                SetToFFEnabled = UserIsDBA And Not (DEMO_VERSION Or CStr(Me.Tag) = "insert")
                If SetToFFEnabled Then
                    chkSetToFF.Visible = Not (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT)
                End If
            End If
        End If
        ' The field-5 label colour shows whether change history is available.
        If StammHistoryOk Then
            lblEdit(5).ForeColor = System.Drawing.ColorTranslator.FromOle(8388608)
        Else
            lblEdit(5).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
        End If
        ' Focus goes to the rights list only when it came from a device assignment and that tab is
        ' usable; otherwise it goes to the first name field.
        If stamm.ZuoDeviceNr > 0 Then
            If TabStammTabVisible(2) And lvRechte.Enabled Then
                xSetFocus(lvRechte, False)
            Else
                xSetFocus(txtEdit(1), False)
            End If
        Else
            xSetFocus(txtEdit(1), False)
        End If

        cmdBadge.Visible = stamm.CallerIsProgDevice AndAlso CStr(Me.Tag) = "update"
        cmdBadge.Enabled = SelectRightOk

        cmdForm01.Enabled = CStr(Me.Tag) = "update" AndAlso SelectRightOk

        ' The HTS check button needs intelligent mode, type "0C" and mode value "1", and it
        ' follows the enabled state of cmdForm01.
        cmdHTSPrgChk.Visible = PRO_TRSMODE_INTELLIGENT AndAlso stamm.TransponderTyp.Value = "0C" AndAlso ar(26) = "1"
        cmdHTSPrgChk.Enabled = cmdForm01.Enabled

        ' Tooltips use the stamm-type texts 2 and 3 inside text 585.
        x = TTText(using1S(LG(585), xFeld(SelStammTypNr, 2))) 'Funktionen
        ToolTip1.SetToolTip(cmdFkt, x)
        x = TTText(using1S(LG(585), xFeld(SelStammTypNr, 3))) 'Abtrittsrechte
        ToolTip1.SetToolTip(cmdAbt, x)

        Call DisableNotMasterCardItems()

        HelpContextID = 5110

        ' Loading is finished, so closing from here counts as a user close rather than a cancel.
        Me.MousePointer = 0
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser
        ' For "0C" in either transponder mode, the extension flag is read from the table. A read
        ' failure aborts the dialog the same way as the first read.
        If stamm.TransponderTyp.Value = "0C" And (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
            chkExtensionParticipation.Visible = True
            MaxRows = 1
            lFields = 1
            ReDim ST(MaxRows, lFields)
            Tbez = "ExtensionParticipation"
            WSchnittst = STAMM1.WhereStammNr(StammNr)
            SortList = ""
            If ReadXRowsXFields("quadalin.Stamms", Tbez, WSchnittst, SortList, lFields, MaxRows, ST, 100, i, SELlvUser, 0, 0) = False Then
                ST = Nothing
                Me.MousePointer = 0
                Me.UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Activating = False
                Exit Sub
            End If
            ' Comparing a String with Nothing in VB is also true for an empty string, so a missing
            ' or empty value, like "1", counts as taking part.
            If ST(1, 1) = Nothing OrElse ST(1, 1) = "1" Then
                chkExtensionParticipation.Checked = True
            Else
                chkExtensionParticipation.Checked = False
            End If
            ' Keeps the loaded state so it can be compared with the checkbox later.
            ExtensionParticipation_OldValue = chkExtensionParticipation.Checked

            lblEdit(19).Visible = True
        Else
            chkExtensionParticipation.Visible = False
            lblEdit(19).Visible = False
        End If
        picUser.Tag = ""
        Activating = False
        ' Clears the loading flag and starts Timer1 at 1 ms, so its work runs after Shown has
        ' returned and the form is on screen.
        Timer1.Interval = 1
        Timer1.Enabled = True
    End Sub

End Class
