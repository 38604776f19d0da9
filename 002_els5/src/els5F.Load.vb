Imports cyvilor
Imports els5.CONSTS
Imports els5.ELS5_FCT
Imports els5.CONSTS_KEY
Imports els5.ELS_5
Imports els5.ELS5_LANG
Imports els5.ELS5_ODBC

Partial Friend Class els5F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reports whether lv12 holds a multi-item selection. It returns False when nothing is
    ''' selected. AllSelected is written only when two or more items are selected, so callers must
    ''' initialise it.
    ''' </summary>
    Private Function IsMultiSelect_lv12(ByVal lv12 As ctrl_lv, ByRef AllSelected As Boolean) As Boolean

        If lv12.SelectedItem Is Nothing Then Exit Function

        Dim ItemKeyOne As String
        Dim iCount As Integer
        Dim iSelect As Integer
        Dim i As Integer

        ItemKeyOne = CStr(lv12.SelectedItem.Name)
        iCount = CInt(lv12.ListItems.Count)
        iSelect = lv12.SelectCount

        ' A count of zero falls through and returns False.
        If iSelect = 0 Then
            'no selection
        ElseIf iSelect = 1 Then
            '1 selected
            For i = 0 To lv12.SelectCount - 1
                ' With one selected item, this returns True only if that item's name differs from
                ' SelectedItem's name.
                If CStr(lv12.SelectedItems(i).Name) <> ItemKeyOne Then
                    Return True
                End If
            Next i
        Else
            '2 and more
            AllSelected = (iSelect = iCount)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Builds the state key for the lv2 selection, chosen by lv2.Tag, and optionally switches the
    ''' edit mode. It returns "" for an unknown tag, for Key_nothing and on DbError. For Key_Stamms
    ''' and Key_SelStamms it also returns "" unless UBound is 2. It returns Nothing when an error is
    ''' trapped.
    ''' </summary>
    Private Function BuildLv2Key(ByVal SplitKey() As String, ByVal DoEditMode As Boolean, ByRef DbError As Boolean) As String

        Dim tmpCaller As String
        Dim StateStr As String = ""

        On Error GoTo ErrorHandler

        tmpCaller = CStr(lv2.Tag)

        Select Case tmpCaller
            Case "Key_nothing"
                If DoEditMode Then
                    'edit-mode -> none
                    DoEditModeNone()
                End If

                Return ""

            Case "Key_Zeitzonen"
                '-------- no update or DELETE key --------
                StateStr = "Z-" & str0S(SplitKey(1), 3)              'with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

            Case "Key_Lines"
                '-------- no update or DELETE key --------
                StateStr = "LINE-" & str0S(SplitKey(1), 3)           'with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Handhelds"
                '-------- only update or delete with device typ --------
                SplitKey(1) = Get_DeviceTyp(SplitKey(2), DbError)
                ' Returning here comes before any edit-mode change, so on a database error the
                ' menus keep their previous state.
                If DbError Then
                    Return ""
                End If

                StateStr = using2S("D-#-#", SplitKey(1), SplitKey(2))   'list of devices - ID
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

            Case "Key_Areas"
                '-------- only update or delete with device typ --------
                StateStr = using2S("D-#-#", "FF", SplitKey(2))
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Area_Devices"
                '-------- no update or DELETE key --------
                StateStr = using2S("D-#-#", SplitKey(3), SplitKey(4)) 'list of areas - device
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Devices"
                ' UBound picks the two elements that form the key. With 2 the type is looked up
                ' first; with 3 the key uses (2),(3); with 4 it uses (3),(4); with 5 it uses
                ' (4),(5). Any other length returns "" and leaves the edit mode unchanged.
                Select Case UBound(SplitKey)
                    Case 2
                        SplitKey(1) = Get_DeviceTyp(SplitKey(2), DbError)
                        If DbError Then
                            Return ""
                        End If

                        StateStr = using2S("D-#-#", SplitKey(1), SplitKey(2))  'list of devices - ID
                        If DoEditMode Then
                            'edit-mode -> all
                            DoEditModeAll()
                        End If
                    Case 3
                        '-------- only update or delete with device type --------
                        StateStr = using2S("D-#-#", SplitKey(2), SplitKey(3))     'list of devices - ID with spool
                        If DoEditMode Then
                            'edit-mode -> all
                            DoEditModeAll()
                        End If
                    Case 4
                        '-------- only update or delete with device type --------
                        StateStr = using2S("D-#-#", SplitKey(3), SplitKey(4))     'list of devices - ID with spool
                        If DoEditMode Then
                            'edit-mode -> all
                            DoEditModeAll()
                        End If
                    Case 5
                        '-------- only update or delete with device type --------
                        StateStr = using2S("D-#-#", SplitKey(4), SplitKey(5))     'list of devices - ID with spool and record number
                        If DoEditMode Then
                            'edit-mode -> all
                            DoEditModeAll()
                        End If
                End Select

                '------------------------------------------------------------------------
            Case "Key_RFNM"
                '-------- no update or DELETE key --------
                StateStr = "RF2D-" & SplitKey(1)                     ' with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

            Case "Key_RFNM_6D"
                '-------- no update or DELETE key --------
                StateStr = "RF6D-" & SplitKey(1)                     ' with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Gruppen"
                '-------- no update key --------
                StateStr = "G-" & SplitKey(1)                        ' with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Group_Devices"
                '-------- no update key --------
                StateStr = using2S("D-#-#", SplitKey(2), SplitKey(3))     ' with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                    ' These are set after DoEditModeAll, so they are the settings that stand.
                    ' Toolbar item 8 carries the New tooltip in Load and is kept in step with the
                    ' menu entry.
                    mEditX_Enabled(mEdit_EditMode_New) = False
                    tbToolBar.Items(8).Enabled = False
                End If

                '------------------------------------------------------------------------
            Case "Key_Users"
                '-------- no update or DELETE key --------
                StateStr = "U-" & str0S(SplitKey(1), 3)              'with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_FTagKalender"
                '-------- no update or DELETE key --------
                StateStr = "FTKL-" & str0S(SplitKey(1), 3)           'list of holidays
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Feiertage"
                '-------- no update or DELETE key --------
                StateStr = "FTAG-" & str0S(SplitKey(2), 3)           'list of memberships
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Sommerzeit"
                '-------- no update or DELETE key --------
                StateStr = "S-" & str0S(SplitKey(1), 3)              'with spool and record number
                If DoEditMode Then
                    'edit-mode -> all
                    DoEditModeAll()
                End If

                '------------------------------------------------------------------------
            Case "Key_Stamms", "Key_SelStamms"
                Select Case UBound(SplitKey)
                    Case 2
                        '-------- only update or delete with card id and typ --------
                        SplitKey(1) = Get_TransponderTyp(valI(SplitKey(2), False), DbError)
                        If DbError Then
                            Return ""
                        End If

                        StateStr = using2S("S-#-#", SplitKey(1), SplitKey(2))
                        If DoEditMode Then
                            'edit-mode -> all
                            DoEditModeAll()
                            ' The print-form entry and separator x2 are only ever made visible
                            ' here, never hidden.
                            If mEdit_PrintForm.Enabled Then
                                mEditXx_Visible(mEdit_x2) = True
                                mEditX_Visible(mEdit_PrintForm) = True
                            End If
                            If mEdit_PrintCSV.Enabled Then
                                ' The CSV entry and separator x7 show only when more than one item
                                ' is selected in lv1 or lv2.
                                Dim multi As Boolean = lv1.SelectCount > 1 OrElse lv2.SelectCount > 1
                                mEditXx_Visible(mEdit_x7) = multi
                                mEditX_Visible(mEdit_PrintCSV) = multi
                            End If
                        End If

                    Case Else
                        ' For any other key length only New is offered, and the key stays "".
                        If DoEditMode Then
                            'edit-mode -> new
                            DoEditModeNew()
                        End If
                End Select

                '------------------------------------------------------------------------
            Case "Key_StammTypen"
                ' Type keys leave the edit mode unchanged.
                StateStr = "STYP-" & SplitKey(1)                     'with spool
        End Select

        Return StateStr

ExitHere:
        Exit Function

ErrorHandler:

        ' After the message the function exits without assigning a result, so the caller receives
        ' Nothing rather than "".
        MsgBoxDbg("Error in function: BuildLv2Key()" & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")

        Resume ExitHere

    End Function

    Public Sub CheckMasterCardMenuEntryVisible()

        Dim cardCount As Integer
        Dim showEntry As Boolean

        cardCount = MASTERCARD1.Get_MasterCardCount()
        ' The entry shows only outside the demo version and with at least two master cards. For
        ' example, a count of 1 hides it and a count of 2 shows it.
        showEntry = Not DEMO_VERSION AndAlso Not (cardCount < 2)

        ' The separator is toggled together with the entry.
        mConfig_x1.Visible = showEntry
        mConfig_MasterCard.Visible = showEntry
        ' Enabled depends only on access right 24 being 15, independent of visibility.
        mConfig_MasterCard.Enabled = (USER1.ZUGRIFFSRECHT(ZGR_CARDSHOW) = ACCESS_ALL)

    End Sub

    ''' <summary>
    ''' Runs the Load handler directly. The once-only guard makes a repeated call, or a later Load
    ''' event, do nothing.
    ''' </summary>
    Public Sub LoadForm()

        els5F_Load(Me, New EventArgs())

    End Sub

    Private Sub els5F_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim iMenu As Integer
        Dim iVbMenu As Integer
        Dim tstr As String
        Dim key As String

        '-- language --
        key = LG(1856) '"Beenden"
        key = LG(1857) '"Der zuletzt mit einer Applikation synchronisierte Arbeitszeitmanager [%1] wurde entfernt. ELS 5 kann nicht beendet werden."
        key = LG(1860) '"Applikation: %1"
        key = LG(1861) '"Computer: %1"
        'programmierter text --
        key = LG(1863) '"Standardkonfiguration (gemäs Lizenzvertrag) erkannt."
        key = LG(1864) '"Die Zeitdatenerfassung wird normalerweise permanent eingeschaltet, es ist ein Client-Server-Betrieb und ein Computergerät erforderlich.%1%1Die Standardkonfiguration sieht folgendermassen aus:%1- Eine Arbeitszeiterfassungsmaschine ELS MC1 für maximal 5000 elektronische Identifikationsträger (Transponder)%1- Maximal 12 Mitarbeitergruppen%1- Maximal 16 fest definierte Kommen-/Gehen-Bewegungen%1- Maximal 16 fest definierte Aufenthaltsgründe%1- Maximal 16 fest definierte Temporaere Rechte%1- Änderung der Stammdaten direkt am Gerät%1- Weitere Einschränkungen gemäss Programm-Handbuch%1%1Wenn als Zeitdatenübertragungsart die Sammeltransponder gewählt werden, benötigen Sie für eine permanente Datenerfassung zusätzlich ein Laptop."

        '---------------------------- form is loaded only once ---------------------------
        If els5F_loaded Then
            Exit Sub
        Else
            els5F_loaded = True
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        LoadingForm = True

        '---------------------------- general properties ---------------------------
        Me.CenterToScreen()

        Me.Text = AppTitle

        '---------------------------- menu EDIT fill -----------------------------------------------
        Dim cnt As Integer

        iMenu = mEdit.DropDownItems.Count - 1

        cnt = 0
        For iVbMenu = 0 To iMenu

            If TypeOf mEdit.DropDownItems.Item(iVbMenu) Is System.Windows.Forms.ToolStripSeparator Then
                ' Inserting at the source index keeps cmEdit aligned by position with mEdit.
                ' cmEdit must start empty, or its existing items would be pushed behind the copies
                ' and break that alignment.
                cmEdit.Items.Insert(iVbMenu, New ToolStripSeparator)

            Else
                cmEdit.Items.Insert(iVbMenu, New ToolStripMenuItem)

                ' Tags count only the non-separator items and skip 6: eight items get tags 0, 1,
                ' 2, 3, 4, 5, 7, 8. Any code that maps a tag back to an item must allow for this
                ' gap.
                cmEdit.Items(iVbMenu).Tag = CStr(cnt)
                cnt = cnt + 1
                If cnt = 6 Then
                    cnt = cnt + 1
                End If

                cmEdit.Items(iVbMenu).Image = mEdit.DropDownItems.Item(iVbMenu).Image
            End If

            ' Only Name is copied for every entry, and Image only for non-separators. Captions are
            ' not copied here.
            cmEdit.Items(iVbMenu).Name = mEdit.DropDownItems.Item(iVbMenu).Name

        Next

        '---------------------------- set all controls --------------------------------
        tv1.ImageList = imgSmallIcons
        tv1.PopupMenu = cmEdit
        tv1.FullRowSelect = False

        lv1.SmallIcons = imgSmallIcons
        lv1.Icons = imgLargeIcons
        lv1.ContextMenuStrip = cmEdit
        lv1.FullRowSelect = False
        lv1.MultiSelect = True

        lv2.SmallIcons = imgSmallIcons
        lv2.Icons = imgLargeIcons
        lv2.ContextMenuStrip = cmEdit
        lv2.FullRowSelect = True
        lv2.MultiSelect = True

        '---------- Panels ----------
        sc2.Dock = DockStyle.Fill
        picELS.Dock = DockStyle.Fill
        sc2.Panel1MinSize = 100
        sc2.Panel2MinSize = 50

        '---------- Cards ----------
        lvX.SmallIcons = imgSmallIcons
        lvX.Icons = imgLargeIcons

        '---------------------------- load settings ---------------------------
        Me.Left = CPixelsX(CInt(GetSetting(AppTitle, "Settings", els5_LEFT, CStr(990))))
        Me.Top = CPixelsY(CInt(GetSetting(AppTitle, "Settings", els5_TOP, CStr(990))))
        Me.Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", els5_WIDTH, CStr(9900))))
        Me.Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", els5_HEIGHT, CStr(6300))))

        ' Upper bounds are checked first. A left or top edge beyond the screen moves to 0, and a
        ' size larger than the screen is cut to the screen size. Only the edge is compared, not
        ' Left plus Width.
        If Me.Left > ScreenWidth() Then Me.Left = 0
        If Me.Top > ScreenHeight() Then Me.Top = 0
        If Me.Width > ScreenWidth() Then Me.Width = ScreenWidth()
        If Me.Height > ScreenHeight() Then Me.Height = ScreenHeight()

        ' Negative positions move to 50.
        If Me.Left < 0 Then Me.Left = 50
        If Me.Top < 0 Then Me.Top = 50
        If Me.Width < 0 Then Me.Width = 669
        If Me.Height < 0 Then Me.Height = 502

        '- list view display settings -
        tstr = GetSetting(AppTitle, "Settings", els5_LV2_OK, "1")
        ' Any stored value other than "0", including the default "1", shows lv2.
        lv2_Ok = (tstr <> "0")
        mView_lv2Visible.Checked = lv2_Ok

        sc2.Panel2Collapsed = Not lv2_Ok
        ' The maximised state is not restored, so every start begins unmaximised.
        mView_lv2Maximized.Checked = False

        ' The stored integer, default 0, is converted by CToVb8LvView before it is applied.
        lv1.View = CToVb8LvView(CInt(GetSetting(AppTitle, "Settings", els5_LV1_LISTMODE, "0")))

        '---------------------------- labels ---------------------------
        lblTitle.Text = ""

        '---------------------------- menu ---------------------------
        mFile.Text = LG(17) '"&Datei"
        mFile_x0.Visible = False
        mFile_PrnSelect.Text = LG(19) '"Druc&kerwahl..."
        mFile_Print.Text = LG(20) '"&Drucken"
        mFile_Properties.Text = LG(18) '"Eigenschaften :x:"
        mFile_Language.Text = LG(796) '"Sprache"
        mFile_Login.Text = LG(5) '"&Anmelden..."
        mFile_SelectMandant.Text = LG(869) '"Arbeitszeitmanger wählen..."
        mFile_SelectMandant.Tag = LG(870) '"Arbeitszeitmanger wechseln"
        mFile_InsertMandant.Text = LG(871) '" Arbeitszeitmanger konfigurieren..."
        mFile_InsertMandant.Tag = mFile_InsertMandant.Text
        mFile_DbBackup.Text = LG(958) '"Datenbank sichern..."
        mFile_Exit.Text = LG(6) '"&Ende"

        mEdit.Text = LG(21) '"&Bearbeiten"
        mEdit_x0.Visible = False
        mEdit_EditMode_New.Text = LG(22) '"&Neu"
        mEdit_EditMode_Edit.Text = LG(23) '"&Bearbeiten"
        mEdit_EditMode_Cut.Text = LG(24) '"A&usschneiden"
        mEdit_EditMode_Copy.Text = LG(25) '"&Kopieren"
        mEdit_EditMode_Paste.Text = LG(26) '"&Einfügen"
        mEdit_EditMode_Delete.Text = LG(27) '"&Löschen"
        mEdit_Connect.Text = LG(1146) '"&Verbinden..."
        mEdit_PrintForm.Text = LG(1151) '"Formular &ausdrucken..."

        tstr = " (*.csv)"
        mEdit_PrintCSV.Text = LG(1508) + tstr

        mEdit_ShowCards.Text = LG(1077)
        mEdit_WriteData.Text = LG(44) '"Stammdaten in&s Gerät schreiben"
        mEdit_ReadEvents.Text = LG(46) '"Zeitdaten &lesen"

        mEdit_GroupMembers.Text = LG(64) '"Gruppen &Transfer..."

        mEdit_HheldMode.Text = LG(1281)  '"Adressiermodus ändern (&A)"

        mView.Text = LG(28) '"&Ansicht"
        mView_x0.Visible = False
        mView_ListMode(0I).Text = LG(29) '"&Grosse Symbole"
        mView_ListMode(1I).Text = LG(30) '"&Kleine Symbole"
        mView_ListMode(2I).Text = LG(31) '"&Liste"
        mView_ListMode(3I).Text = LG(32) '"&Details"
        mView_lv2Visible.Text = LG(987) '"&Detailansicht"
        mView_lv2Maximized.Text = LG(988) '"&Details vergrössern"
        mView_Refresh.Text = LG(33) '"&Erneut einlesen"

        mConfig.Text = LG(34) '"&Konfiguration"
        mConfig_x0.Visible = False
        mConfig_Timezone.Text = LG(35) '"Ze&itzonen..."
        mConfig_Line.Text = LG(1112) '"Zeite&rfassungsmaschinen..."
        mConfig_Hheld.Text = LG(1057) '"Zeiterfassungsmaschinen &granularer..."
        mConfig_Area.Text = LG(1043) + " (" + LG(67) + ")" '67="&Berechtigungen..."
        mConfig_Device.Text = LG(36) '"Zeiterfassungsmaschinen-&Zuordnungen..."
        mConfig_Device_AS.Text = LG(1073) '"Zeiterfassungsmaschinen, Ausweissensoren..."
        mConfig_Device_X1.Text = ""
        mConfig_Device_X0.Text = ""
        mConfig_RFNM.Text = "ELS ACM RF NetManager V7/V8"
        mConfig_RFNM_6D.Text = "ENiQ ACM RF NetManager"
        mConfig_Group.Text = LG(900) '"&Gruppen..."
        mConfig_User.Text = LG(37) '"Aus&weissbesitzer..."
        mConfig_Holiday.Text = LG(38) '"&Feiertage..."
        mConfig_Summertime.Text = LG(39) '"S&ommerzeit..."
        mConfig_MasterCard.Text = LG(1891) '"Master-Transponder (USB RFID Lesestift)..."
        mConfig_Upgrade.Text = LG(40) '"&Firmware heraufladen..."

        mStamm.Text = LG(41) '"S&tammdaten"
        mStamm_x0.Visible = False
        mStamm_Search.Text = LG(42) '"&Suchen..."
        mStamm_KomGeh.Text = LG(942) '"&Kommen/Gehen..."
        ' The submenus below reuse this caption, so it must be assigned before them.
        mStamm_KomGeh_Start.Text = LG(53) + " ..." '53="&Starten..."

        mStamm_Aufenthalt.Text = LG(941) '"&Aufenthalt..."
        mStamm_Aufenthalt_Start.Text = mStamm_KomGeh_Start.Text

        mStamm_TempRechte.Text = LG(1332) '"Te&mporäre Rechte..."
        mStamm_TempRechte_Start.Text = mStamm_KomGeh_Start.Text

        mStamm_TrsProgCheck.Text = "&" + LG(1531)
        mStamm_Blacklist.Text = "&" + LG(1445)
        mStamm_MastercardDelete.Text = LG(1867)

        mDomCom.Text = LG(43) '"&Abruf"
        mDomCom_x0.Visible = False
        mDomCom_WriteData.Text = LG(44) '"Stammdaten in&s Gerät schreiben"
        mDomCom_PDAGate.Text = "ELS&4PDA Gateway"
        mDomCom_PDAGate_Start.Text = mStamm_KomGeh_Start.Text

        mDomCom_Handheld.Text = LG(45) + " " + LG(11)  '"Handheld " + "Konfiguration"
        mDomCom_ReadEvents.Text = LG(46) '"Zeitdaten &lesen"

        mDomCom_History.Text = LG(47) '"Historischer Da&tenabruf..."
        mDomCom_EvtExport.Text = LG(1339) '"Daten exportieren..."
        mDomCom_EvtExport_Start.Text = mStamm_KomGeh_Start.Text
        mDomCom_ReadCards.Text = LG(1169) '"Daten hinzufügen..."
        mDomCom_ShowCards.Text = LG(1077)
        mExcCom_ShowCards.Text = LG(380) + " (Microsoft Excel - &" + LG(1091) + ")"
        mDomCom_SetPort.Tag = LG(48) '"&Portwahl..."
        mDomCom_SetPort.Text = CStr(mDomCom_SetPort.Tag)
        mDomCom_Search.Text = LG(42) '"&Suchen..."
        mDomCom_Alarm.Text = LG(1295) '"Einbruchalarm..."
        mDomCom_Alarm_Start.Text = mStamm_KomGeh_Start.Text

        mJournal.Text = LG(49) '"Jo&urnal"
        mJournal_x0.Visible = False
        mJournal_Anzeigen.Text = LG(50) '"&Anzeigen..."

        mZeitausw.Text = LG(51) '"Z&eitauswertung"
        mZeitausw_x0.Visible = False
        mZeitausw_Anzeigen.Text = LG(50) '"&Anzeigen..."
        mLine.Text = LG(52) '"&Linie"
        mLine_x0.Visible = False
        mLine_Start.Text = LG(53) + " ..." '53="&Starten..."
        mLine_Stop.Text = LG(54) + " ..." '54="S&toppen..."
        mLine_Properties.Text = LG(23)

        mHelp.Text = LG(55) '"&Hilfe"
        mHelp_x0.Visible = False
        mHelp_Contents.Text = LG(56) '"&Inhalt"
        mHelp_Info1.Text = LG(57) '"Info"
        mHelp_License.Text = "&" + LG(1878) '"Lizenz / Registrierung..."

        '- menu invisible -
        mHelp_Contents.Visible = False
        mHelp_x1.Visible = False

        '---------------------------- ToolStrip ---------------------------
        With tbToolBar
            .ImageList = imgButtonIcons

            .Items.Item(1).ToolTipText = ""
            .Items.Item(2).ToolTipText = ""

            ' Tooltips are built from the menu captions, so the menu texts above must be set
            ' first. Indices are fixed positions in tbToolBar, and BuildLv2Key relies on item 8.
            .Items.Item(4).ToolTipText = TTText(mFile_Print.Text)
            .Items.Item(4).ImageIndex = 3
            .Items.Item(5).ToolTipText = TTText(mFile_Properties.Text)
            .Items.Item(5).ImageIndex = 11
            .Items.Item(6).ToolTipText = TTText(mFile_Login.Text)
            .Items.Item(6).ImageIndex = 5

            .Items.Item(8).ToolTipText = TTText(mEdit_EditMode_New.Text)
            .Items.Item(8).ImageIndex = 6
            .Items.Item(9).ToolTipText = TTText(mEdit_EditMode_Edit.Text)
            .Items.Item(9).ImageIndex = 7
            .Items.Item(10).ToolTipText = TTText(mEdit_EditMode_Cut.Text)
            .Items.Item(10).ImageIndex = 4
            .Items.Item(11).ToolTipText = TTText(mEdit_EditMode_Copy.Text)
            .Items.Item(11).ImageIndex = 8
            .Items.Item(12).ToolTipText = TTText(mEdit_EditMode_Paste.Text)
            .Items.Item(12).ImageIndex = 9
            .Items.Item(13).ToolTipText = TTText(mEdit_EditMode_Delete.Text)
            .Items.Item(13).ImageIndex = 10

            .Items.Item(15).ToolTipText = TTText(mView_ListMode(0I).Text)
            .Items.Item(15).ImageIndex = 12
            .Items.Item(16).ToolTipText = TTText(mView_ListMode(1I).Text)
            .Items.Item(16).ImageIndex = 13
            .Items.Item(17).ToolTipText = TTText(mView_ListMode(2I).Text)
            .Items.Item(17).ImageIndex = 14
            .Items.Item(18).ToolTipText = TTText(mView_ListMode(3I).Text)
            .Items.Item(18).ImageIndex = 15

            .Items.Item(20).ToolTipText = TTText(mView_Refresh.Text)
            .Items.Item(20).ImageIndex = 16

            .Items.Item(22).ToolTipText = TTText(Format2(LG(242), LG(1549))) 'LG(1549)="&Transpondereinzug/ausgabe", LG(242)="%1 (Handheld)"
            .Items.Item(22).ImageIndex = 24
            .Items.Item(23).ToolTipText = TTText(Format2(LG(1384), LG(1549))) 'LG(1549)="&Transpondereinzug/ausgabe", LG(1384)="%1 (ELS RF CF)"
            .Items.Item(23).ImageIndex = 24
            ' Item 23 shares image 24 with item 22 and starts hidden.
            .Items.Item(23).Visible = False

            Fill_HHeld_DropDownItems()

            'run/stop line
            .Items.Item(25).ToolTipText = TTText(LG(580))
            .Items.Item(25).ImageIndex = 2
            .Items.Item(26).ToolTipText = TTText(LG(1032))

        End With

        '---------------------------- statusbar panels visibility ---------------------------
        If DO_DEBUGMODE Then
            ' Status panels 5 to 7 appear only in debug mode. Otherwise they are hidden.
            _sb2_Panel5.Spring = True
            _sb2_Panel6.Spring = True
            _sb2_Panel7.Spring = True
        Else
            _sb2_Panel5.Visible = False
            _sb2_Panel6.Visible = False
            _sb2_Panel7.Visible = False
        End If

        Load_Bitmap("els5.pic", picELS)

        tv1.ShowRootLines = False

        '-----------------------------------------------------------

        tv1.DisableNextSelectClick()

        ' treeview root node
        RootNode = tv1.Nodes.Add("tvlv-root", AppTitle, ICON_ELS5)
        RootNode.SelectedImageIndex = ICON_ELS5

        ' For a remote application the saved window state is not applied.
        If IsRemoteApplication Then
            If ELS_NoVisible Then
                ' The Shown handler is called directly here rather than waiting for the Shown
                ' event.
                els5F_Shown(Me, New EventArgs())

            Else
                Me.WindowState = FormWindowState.Minimized
            End If

        Else
            ' The saved state, default 0, is restored through CFormWindowState.
            Me.WindowState = CFormWindowState(CInt(GetSetting(AppTitle, "Settings", "els5F_WindowState", CStr(0))))

        End If

    End Sub

    Private Sub els5F_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        '--- start unload event when 'close'-button or 'alt+F4 hit
        If UnloadMode = UnloadModeEnum.ulLoading Then

            StartUnloadTimer()

            e.Cancel = True 'close not possible

        End If

    End Sub

    Private Sub els5F_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

        ' Clearing both shared flags lets a newly created form run Load and Shown again.
        els5F_ShownDone = False
        els5F_loaded = False

    End Sub

    Private Sub lblTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTitle.TextChanged
        ' switch from the picture to lv2

        If LoadingForm Then Exit Sub

        ' After the swap picELS is hidden, so the switch happens at most once until the picture is
        ' shown again.
        If (lv2_Ok Or lv2_Maximized) And picELS.Visible Then

            picELS.Visible = False
            lv2.Visible = True

        End If

    End Sub

End Class
