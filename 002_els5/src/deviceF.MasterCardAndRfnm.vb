' Event handlers on the device form that open modal configuration, master card and RF NetManager
' dialogs, store the chosen master card on the device record, and read or initialise a Mifare
' master card through the DOMCOM reader. The form's MousePointer acts as a busy flag shared by
' every handler: a non-zero value makes a new click beep or return, FTKL_IDX marks the form busy
' while a dialog runs, and 0 frees it again. Each dialog gets its input through Tag, is shown
' modally, and is unloaded on every exit path. Master card changes are written to the device field
' DX_I5, and a failed write is rolled back.
#Region "Imports"
Imports cyvilor.SK_CTRL
#End Region

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "Variablen"
    ''' <summary>
    ''' Shows the master card number (the second tab-separated part of a selection); the handlers
    ''' below compare new selections against this text to decide whether anything changed.
    ''' </summary>
    Public WithEvents txtMasterCard As cyvilor.ctrl_txt

#End Region

#Region "cmd..._Click"
    Private Sub cmdConfZMLE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfZMLE.Click
        ' Rejects the click when the form is already busy or when the device is none of the four
        ' supported kinds.
        If (MousePointer > 0) Or (Not (IsOemDevice Or IsAcmDevice Or IsProBSDevice Or IsAcmMFDevice)) Then
            BeepZ()
            Exit Sub
        End If

        MousePointer = FTKL_IDX

        ' The ElseIf order decides which dialog opens when several device flags are set: the first
        ' match wins, so an RFNM device never reaches the MF, OEM or plain ACM branches.
        If (IsXxxMFDevice) AndAlso (IsProBSDevice) Then
            MsgBox1("<Under construction>", MsgBoxStyle.Information, "")
        ElseIf IsAcmRFNM Then
            conf_rfnmF.Tag = ar(6)
            conf_rfnmF.ShowDialog()
            ' Messages are pumped after the modal dialog closes and before it is unloaded,
            ' matching the pattern used after every dialog in this form.
            DoEvents(False)
            conf_rfnmF.Unload()
        ElseIf IsAcmMFDevice Then
            conf_lemfF.Tag = ""
            ' The LE and programming buttons are enabled only when cbAK has index 1 selected and
            ' the build is not a demo version.
            conf_lemfF.cmdLE.Enabled = (cbAK.SelectedIndex = 1) And (Not DEMO_VERSION)
            conf_lemfF.cmdProg.Enabled = (cbAK.SelectedIndex = 1) And (Not DEMO_VERSION)
            conf_lemfF.ShowDialog()
            DoEvents(False)
            conf_lemfF.Unload()
        ElseIf IsOemDevice Then
            conf_zmF.Tag = ""
            ' The OEM dialog is placed relative to this form and given a fixed height before it is
            ' shown; the other dialogs keep their own placement.
            conf_zmF.Left = Me.Left + DXI4_IDX
            conf_zmF.Top = Me.Top + 36
            conf_zmF.Height = 395 '!GLOB1!
            conf_zmF.cmdZM.Enabled = (cbAK.ListIndex = 1) And (Not DEMO_VERSION)
            conf_zmF.ShowDialog()
            DoEvents(False)
            conf_zmF.Unload()
        ElseIf IsAcmDevice Then
            conf_leF.Tag = ""
            conf_leF.cmdLE.Enabled = (cbAK.SelectedIndex = 1) And (Not DEMO_VERSION)
            conf_leF.cmdProg.Enabled = (cbAK.SelectedIndex = 1) And (Not DEMO_VERSION)
            conf_leF.ShowDialog()
            DoEvents(False)
            conf_leF.Unload()
        ElseIf IsProBSDevice Then
            conf_le2F.Tag = ""
            conf_le2F.ShowDialog()
            DoEvents(False)
            conf_le2F.Unload()
        End If
        MousePointer = 0
    End Sub

    Private Sub cmdMasterCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMasterCard.Click
        Dim ar() As String
        Dim ok As Boolean
        Dim s As String
        Dim s1 As String
        Dim r As DialogResult

        If (MousePointer > 0) Then
            BeepZ()
            Exit Sub
        End If

        MousePointer = FTKL_IDX

        ' The dialog receives the current master card number through Tag.
        mastercardF.Tag = txtMasterCard.Text
        r = mastercardF.ShowDialog
        DoEvents(False)

        If r = DialogResult.OK Then
            ' The selected item's Tag holds "ID<Tab>number"; for example "17<Tab>4711" gives
            ' ar(0)="17" and ar(1)="4711".
            ar = Split(CStr(mastercardF.lvMasterCards.SelectedItem.Tag), vbTab)
            ' Changes happen only for a well-formed two-part tag whose number differs from the one
            ' shown, so choosing the same card writes nothing.
            If (ar.Length = 2) AndAlso (ar(1) <> txtMasterCard.Text) Then
                s = ""
                s = GetMasterCardDescriptionForHRNumber(ar(1))
                lblMasterCard.Tag = ar(0)
                txtMasterCard.Text = ar(1)
                ToolTip1.SetToolTip(txtMasterCard, TTText(s))
                lblMasterCard.Text = Translation.Translate("Masterkarte:") & s

                ' ar(0) is the ID stored in DX_I5, while ar(1) is only displayed.
                ok = UpdateX_DeviceFeldX(device.DeviceNr, "DX_I5", ar(0), True)
                If Not ok Then
                    ' This early exit has to unload the dialog and clear the busy pointer itself,
                    ' because it skips the common cleanup at the end.
                    Rollback()
                    mastercardF.Unload()
                    MousePointer = 0
                    Exit Sub
                End If
            End If
        End If
        mastercardF.Unload()
        MousePointer = 0
    End Sub

    Private Sub cmdRFNM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRFNM.Click
        Dim ok As Boolean
        Dim CardID0, MasterCardID0 As String
        Dim Tabelle, Feldgruppen, V_Feld As String
        Dim ar() As String
        Dim s As String
        Dim s1 As String
        Dim _tag As String
        Dim r As DialogResult

        If (MousePointer > 0) Then
            BeepZ()
            Exit Sub
        End If

        MousePointer = FTKL_IDX

        With acm_rfnmF
            ' The dialog receives the current value of txtEdit(5), which is later overwritten with
            ' the chosen device's first tag part.
            .Tag = txtEdit(5).Text
            ' The dialog gets RFNM type "2D" for ElsTW device types and "6D" for all others.
            If IsElsTWDevice(_DeviceTyp2, True) Then
                .RFNM_Typ = "2D"
            Else
                .RFNM_Typ = "6D"
            End If
            r = .ShowDialog()
        End With
        DoEvents(False)

        If r = DialogResult.OK Then
            With acm_rfnmF
                ' The selected device's Tag must split into exactly three tab-separated parts;
                ' ar(0) is used as the TCP host address to look up the NetManager record.
                ar = Split(CStr(.lvDevices.SelectedItem.Tag), vbTab)
                If ar.Length = 3 Then
                    Tabelle = "quadalin.Devices"
                    Feldgruppen = using1I("where DeviceNr=#", device.DeviceNr)
                    V_Feld = "DX_C1"
                    ' CardID0 is this device's own DX_C1 value; its length decides further down
                    ' whether a master card mismatch blocks the assignment.
                    CardID0 = Get_Field(Tabelle, V_Feld, Feldgruppen, ok, False)
                    If ok Then Err().Raise(10000, , "Database error")

                    Tabelle = "quadalin.Devices"
                    Feldgruppen = using2S("where DeviceTyp='#' and TCP_HostAdresse='#'", "2D", ar(0))
                    V_Feld = "DX_I5" 'DX_I5:4 bytes -> "masterCardID"
                    ' The master card ID is read from the "2D" device whose host address is ar(0),
                    ' then mapped to its displayed number; an empty ID leaves s empty.
                    MasterCardID0 = Get_Field(Tabelle, V_Feld, Feldgruppen, ok, False)
                    If ok Then Err().Raise(10000, , "Database error")
                    s = ""
                    If MasterCardID0 <> "" Then
                        s = GetMasterHRNumberForCardID(MasterCardID0)
                    End If

                    ' A differing master card blocks the assignment only when CardID0 is exactly
                    ' 88 characters long; otherwise this device takes over the NetManager's master
                    ' card.
                    If (txtMasterCard.Text <> s) AndAlso (CardID0.Length = 88) Then
                        MsgBox1(Translation.Translate("Das Gerät kann nicht zugeordnet werden. Die Masterkarten der Geräte müssen übereinstimmen."), MsgBoxStyle.Critical, "")
                    Else
                        If txtMasterCard.Text <> s Then
                            s1 = ""
                            s1 = GetMasterCardDescriptionForHRNumber(s)
                            lblMasterCard.Tag = MasterCardID0
                            txtMasterCard.Text = s
                            ToolTip1.SetToolTip(txtMasterCard, TTText(s1))
                            lblMasterCard.Text = Translation.Translate("Masterkarte:") & s1

                            ' The NetManager's card ID is persisted to DX_I5 before the user is
                            ' told about the switch; a failed write rolls back and exits early
                            ' with its own cleanup.
                            ok = UpdateX_DeviceFeldX(device.DeviceNr, "DX_I5", MasterCardID0, True)
                            If Not ok Then
                                Rollback()
                                acm_rfnmF.Unload()
                                MousePointer = 0
                                Exit Sub
                            End If

                            MsgBox1(Translation.Translate("Die Masterkarte dieses Gerätes wurde auf die Masterkarte vom zugeordneten ACM RF NetManager V7 umgestellt."), MsgBoxStyle.Information, "")
                        End If

                        ' The three tag parts are copied into the edit fields only when the
                        ' assignment is accepted, including when the master card already matched.
                        txtEdit(5).Text = ar(0)
                        txtEdit(DXS3_IDX).Text = ar(1)
                        txtEdit(16).Text = ar(2)
                    End If
                End If
            End With
        End If
        acm_rfnmF.Unload()
        MousePointer = 0
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' A DXS1_IDX pointer means device data is still loading. Cancel then only flags the
        ' request on DOMCOM1 and the form, switches to the busy pointer, and keeps the form open.
        If MousePointer = DXS1_IDX Then '"Abbruch" wurde gedrüickt während das Gerät mit Daten geladen wird...
            MousePointer = FTKL_IDX
            DOMCOM1.DC_CancelRequest = True
            Me.CancelRequest = True
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        ' While any other busy action runs, the click beeps and DialogResult.None keeps the modal
        ' form open.
        If MousePointer = FTKL_IDX Then
            BeepZ()
            Me.DialogResult = DialogResult.None
        Else
            ' A normal cancel records the active tab, marks Tag and UnloadMode as a cancel, and
            ' closes the modal form by setting DialogResult.Cancel.
            LastTabIndex = TabX.SelectedIndex
            Me.Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    '21.09.01 vom Ablageordner verschoben...
    Private Sub TestModeOff(ByVal xdev As CONSTS.DeviceType, ByVal BUT_NotInitialized As Boolean, ByRef BUT_LastDialog As Boolean, ByRef ok As Boolean)
        ' ok starts as True, so it reports success when no command is sent.
        Dim ok2 As Boolean, Reply As String
        Dim d_mode As Boolean

        Reply = ""
        d_mode = False
        ok = True
        With xdev
            ' The "1" command is sent only if BUT_LastDialog is set and the device is either not
            ' initialized or not of type "0E". After a successful send BUT_LastDialog is cleared;
            ' after a failure it stays set for the caller.
            If BUT_LastDialog AndAlso (BUT_NotInitialized Or (.DeviceTyp.Value <> "0E")) Then
                ok = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "1", -1, 2, d_mode, Reply)
                BUT_LastDialog = Not ok
            End If
        End With
    End Sub

    Private Sub cmdTrsProg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTrsProg.Click
        Dim SaveEnabled As Boolean
        ' Unlike the other handlers, a busy form makes this click return silently, without a beep.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = FTKL_IDX
        System.Windows.Forms.Application.DoEvents()

        ' Buttons are disabled and cbAK is locked for the duration; cbAK's previous enabled state
        ' is saved so it can be restored afterwards instead of being forced on.
        Buttons_Enable(0, 1, 1)
        SaveEnabled = cbAK.Enabled
        cbAK.Enabled = False

        ' The three validity checks run before the transfer, so the transfer sees their results.
        Check_StammGueltigVon()
        Check_StammGueltigBis()
        Check_StammGueltigX()
        HitagSTrsProg(device.DeviceNr)

        cbAK.Enabled = SaveEnabled
        Buttons_Enable(1, 1, 1)
        xSetFocus(cmdTrsProg, False)

        MousePointer = 0
    End Sub
#End Region

#Region "Set_MifareCard_MasterData"
    '******************************************************************************
    'Function  : Set_MifareCard_MasterData
    '******************************************************************************
    'Beschreibung: Neue Masterkarte einlesen.
    '******************************************************************************
    Private Sub Set_MifareCard_MasterData(ByVal AID As String, ByVal tTyp2 As String, ByVal tSNr14 As String, ByVal tTypDesc As String, ByVal tSCardName As String, ByVal KartenBez As String)
        ' Reads the master card through the reader. If the installation number, CRC and keys
        ' match, the card is registered in the database; otherwise, after confirmation, the card
        ' is rewritten with default installation data and keys.
        Dim s As String
        Dim s1 As String
        Dim s_msg As String
        Dim s_msg2 As String
        Dim datei_nr As String, rec_nr As String
        Dim InAnzR As Short
        Dim io_mode As String, res As CONSTS.OutputEnableEnum, Codekey As String
        Dim ok As Boolean, CodeBuf() As Byte
        Dim BlankBuf() As Byte

        s1 = ""

        'MasterKarte lesen
        If KartenBez = "" Then KartenBez = tTyp2 & "." & tSNr14

        s_msg = ELS_5.LG(523) & " " '"Masterkarte " 
        s_msg = s_msg & using2S("<# '#'>", Format2(tTypDesc, tSCardName), KartenBez)

        'Neue Masterkarte lesen.
        s = AID
        ' The request is built from AID, the fixed "010000", the hex of &H90 padded to 2, the card
        ' type and serial, "0000", and two reserve zero blocks of SP_L_IDX each; the total must be
        ' exactly 98 characters, or the method beeps and stops.
        s = s & "010000" & hex0(&H90S, 2)
        s = s & tTyp2 & tSNr14 'ID-Nummer
        s = s & "0000" 'Kartentyp - 1Byte, Firmenkennung 1Byte
        s = s & StringS("0", SP_L_IDX) & StringS("0", SP_L_IDX) 'Reserve (für Mifare Kartenauthentifizierung).

        If s.Length <> 98 Then
            Beep()
            Exit Sub
        End If

        DOMCOM1.domcom5e.Set_DataAddr(&H31S, -1) '10000001521 'IO-Bereich(&H30S) & Datei 1Byte & rec_nr_align(&HX1S)
        DOMCOM1.domcom5e.Set_DataHexBuf(s)
        ok = Send_DomCom("", "", _DeviceTyp, _DeviceSNr, device.DeviceDesc, "JA*", -2, 2, False, s1)
        If ok = False Then : DisplayDebug("Command: JA (GetMifareFileData) failed.!", True) : Exit Sub : End If

        ' A valid reply is exactly 294 characters and must start with "90900045" followed by the
        ' card serial, so a reply for a different card is rejected.
        If s1.Length <> 294 Then 'Antwort: L ?ID....Key
            s_msg = s_msg & vbCrLf & using1S(ELS_5.LG(1586), s1) '"Ungültiger Kartentyp: '#'."
            MsgBox1(s_msg, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        If Mid(s1, 1, DXD2_IDX) <> "90900045" & tSNr14 Then '"90900045" + 12345678901234
            s_msg = s_msg & vbCrLf & using1S(ELS_5.LG(1586), s1) '"Ungültiger Kartentyp: '#'.
            MsgBox1(s_msg, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        ' Characters 7 to 290 form the 284-character Codekey, and the last 4 characters hold the
        ' stored CRC: 6 + 284 + 4 = 294.
        Codekey = Mid(s1, 7, 284)

        '*********************************
        'CRC testen
        '*********************************
        Dim ident As String, crc As String
        Dim f_crc As Boolean, lCardAnlage As String, PublicKey, PrivateKey As String
        Dim _ByteArray() As Byte
        _ByteArray = HexAsciiToByteArray(Codekey)

        ' The CRC is computed over the Codekey bytes and formatted to width 4 so that it can be
        ' compared with the 4-character ident.
        crc = hex0LoHi(CRC16_DataOnTransponder(_ByteArray(0), _ByteArray.Length), 4)
        ident = Microsoft.VisualBasic.Strings.Right(s1, 4)
        lCardAnlage = Mid(Codekey, DXI1_IDX, 8)
        PublicKey = Mid(Codekey, DXC1_IDX, 64)
        PrivateKey = Mid(Codekey, 89, 64)

        ' PRÜFUNG

        If (ident = crc) AndAlso (lCardAnlage = str0(ANLAGEN_NR, 8)) Then
            'CRC stimmt, Daten lesen / einschreiben
            'RSA-Keys testen
            Dim PublicKey1 As String
            Dim MasterDaten_OK As Boolean
            'Bei Masterkarte wird ICAO ausgewertet, da bei allen Masterkarten immer Benennung: DOM-11111111 (=cDefault_ICAO)! 
            'Bei Anwenderkarten wird ICAO parametriert und codiert! Deshalb kann ICAO beim Prüfen nicht berücksichtigt werden!
            PublicKey1 = DOMCOM1.domcom5e.Create_PublicFromPrivateKey(SM_PrivateKey)
            ' The card passes only when its private key equals SM_PrivateKey and its public key
            ' equals the one derived from that private key.
            MasterDaten_OK = (PublicKey = PublicKey1) AndAlso (PrivateKey = SM_PrivateKey)
            If MasterDaten_OK Then
                s_msg = Translation.Translate("Masterkarte eingelesen") & " : " & KartenBez & vbCrLf & vbCrLf
                s_msg = s_msg & Translation.Translate("Hinweis") & " :" & vbCrLf
                s_msg = s_msg & Translation.Translate("Masterkarte ist mit den vollständigen Objektdaten beschrieben.") & vbCrLf
                Dim IsOldMasterCard_MessageShown, IsNewMasterCardForDatenbank, IsMasterCardInDatenbankAvailable As Boolean
                ' The database flags only choose the closing message: an old-card notice takes
                ' precedence, then an existing record, then a new record, then the fallback text.
                Set_MifareMasterCard_Database(tTyp2, tSNr14, KartenBez, IsOldMasterCard_MessageShown, IsNewMasterCardForDatenbank, IsMasterCardInDatenbankAvailable)
                If IsOldMasterCard_MessageShown Then
                    s_msg = s_msg & ELS_5.LG(1767)
                ElseIf IsMasterCardInDatenbankAvailable Then
                    s_msg = s_msg & ELS_5.LG(1769)
                ElseIf IsNewMasterCardForDatenbank Then
                    s_msg = s_msg & ELS_5.LG(1768)
                Else
                    s_msg = s_msg & ELS_5.LG(1826)
                End If
                MsgBox1(s_msg, MsgBoxStyle.Information, "")
                Exit Sub
            End If
        End If
        s_msg2 = ""
        ' The installation number is added to the error text only when it differs; if only the CRC
        ' or the keys failed, the inserted reason is empty.
        If lCardAnlage <> str0(ANLAGEN_NR, 8) Then s_msg2 = ELS_5.LG(1250) & " = " & lCardAnlage
        s_msg2 = s_msg & vbCrLf & using1S(ELS_5.LG(1586), s_msg2) & vbCrLf & vbCrLf '"Ungültiger Kartentyp: '#'."
        s_msg2 = s_msg2 & using1S(ELS_5.LG(1765), ELS_5.MASTER_CARD) '"Soll die QUADALIN-Standard Masterkarte '#' initialisiert werden?"
        ' DefaultButton2 makes No the default. Answering No ends the method without writing to the
        ' card.
        If MsgBox1(s_msg2, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
            'Defaultwerte einsetzen
            lCardAnlage = str0(ANLAGEN_NR, 8)
            PublicKey = DOMCOM1.domcom5e.Create_PublicFromPrivateKey(SM_PrivateKey)
            PrivateKey = SM_PrivateKey
            ' The Mid statement overwrites the fields in place, so Codekey stays 284 characters
            ' long and the CRC and length check remain consistent.
            Mid(Codekey, DXI1_IDX, 8) = lCardAnlage
            Mid(Codekey, DXC1_IDX, 64) = PublicKey
            Mid(Codekey, 89, 64) = PrivateKey
            _ByteArray = HexAsciiToByteArray(Codekey)

            crc = hex0LoHi(CRC16_DataOnTransponder(_ByteArray(0), _ByteArray.Length), 4)
            ' The write buffer is the 98-character request, the 284-character Codekey and the new
            ' 4-character CRC: 98 + 284 + 4 = 386.
            Codekey = Codekey & crc
            s = s & Codekey
            If s.Length <> 386 Then Beep() : Exit Sub
            ' The write uses data address &HC1S, whereas the read above used &H31S.
            DOMCOM1.domcom5e.Set_DataAddr(&HC1S, -1) 'IO-Bereich(&H30S) & Datei 1Byte & rec_nr_align(&HX1S)
            DOMCOM1.domcom5e.Set_DataHexBuf(s)
            ok = Send_DomCom("", "", _DeviceTyp, _DeviceSNr, device.DeviceDesc, "KA*", -2, 2, False, s1)
            If ok = False Then : DisplayDebug("Command: KA (SetMifareFileData) failed.!", True) : Exit Sub : End If
            Dim IsOldMasterCard_MessageShown, IsNewMasterCardForDatenbank, IsMasterCardInDatenbankAvailable As Boolean
            Set_MifareMasterCard_Database(tTyp2, tSNr14, KartenBez, IsOldMasterCard_MessageShown, IsNewMasterCardForDatenbank, IsMasterCardInDatenbankAvailable)
            s_msg = s_msg & vbCrLf & vbCrLf
            s_msg = s_msg & ELS_5.LG(1766) & vbCrLf & "-> "
            ' After the rewrite, a database change (old-card notice or new record) selects text
            ' 1886; any other outcome selects 1887.
            If IsOldMasterCard_MessageShown OrElse IsNewMasterCardForDatenbank Then
                s_msg = s_msg & ELS_5.LG(1886)
            Else
                s_msg = s_msg & ELS_5.LG(1887)
            End If
            MsgBox1(s_msg, MsgBoxStyle.Information, "")
            Exit Sub
        End If
    End Sub
#End Region
End Class
