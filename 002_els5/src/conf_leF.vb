' Lets the user configure up to three additional readers attached to the current device, storing
' them in the Device_OtherData table and programming them into the device over a network link. On
' load the form maps the device's secondary type to a reader type code and builds the rows.
' Get_AdditionalReaders then fills each row from the database and saves the loaded values in the
' controls' Tag properties. UpdateOrInsertReaders compares Text against Tag to find edits, checks
' them, and writes only the changed columns. Prog_AdditionalReaders and cmdLE_Click talk to the
' device through Send_DomCom. MousePointer doubles as a busy flag: handlers refuse to act or close
' while it is not 0.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports cyvilor
Friend Class conf_leF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Two-character reader type code set in Load from the device's secondary type, for example
	''' "31" for "32". It is used in every query filter and as the prefix of the history key.
	''' </summary>
	Private AcmLeserTyp As String

    ''' <summary>
    ''' Read by FormClosing, where a value of 0 together with a busy cursor cancels the close. Load,
    ''' Shown, Unload and cmdEsc_Click switch it so that only user-initiated closes can be blocked.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Closes the form only if Load has run, and sets the unload mode first so FormClosing does not
    ''' veto a close started from code.
    ''' </summary>
    Public Overloads Sub Unload()
        If FormLoaded Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Backing value for HelpContextID, set to 4221 at the end of Load and passed to the help
    ''' viewer when F1 is pressed.
    ''' </summary>
    Private FormHelpContextID As Integer
	Private Property HelpContextID() As Integer
		Get
			' UPGRADE_NOTE: Get-Eigenschaft HelpContextID wurde hochgestuft auf FormHelpContextID. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A3478152-2F88-479B-B0DF-6C411700BF32"'
			HelpContextID = FormHelpContextID
		End Get
		Set (ByVal Value As Integer)
			' UPGRADE_NOTE: Set-Eigenschaft HelpContextID wurde hochgestuft auf FormHelpContextID. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A3478152-2F88-479B-B0DF-6C411700BF32"'
			FormHelpContextID = Value
		End Set
	End Property
	
	Private FormMousePtr As Integer
    ''' <summary>
    ''' Works as a cursor setter and as the form's busy flag. 0 means idle and 11 means busy, and
    ''' the click handlers and FormClosing check it. Any value other than 0, 11 or 13 raises error
    ''' 5, so callers must stick to these three.
    ''' </summary>
    Private Overloads Property MousePointer() As Integer
        Get
            ' UPGRADE_NOTE: Get-Eigenschaft MousePointer wurde hochgestuft auf FormMousePtr. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A3478152-2F88-479B-B0DF-6C411700BF32"'
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            ' UPGRADE_NOTE: Set-Eigenschaft MousePointer wurde hochgestuft auf FormMousePtr. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A3478152-2F88-479B-B0DF-6C411700BF32"'
            FormMousePtr = Value

            Select Case FormMousePtr
                Case 0 ' vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default '  Standardzeiger
                Case 11 ' vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor '  Sanduhr
                Case 13 ' vbNoDrop
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting '  Sanduhr mit Pfeil
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
	''' <summary>
	''' Number of the device being configured, copied from device.DeviceNr in Load. It scopes every
	''' select, update, insert and delete to this device.
	''' </summary>
	Private DeviceNr As Integer
	
	''' <summary>
	''' Number of reader slots the device allows: 3 normally, and 1 for the "3E" type. It sizes the
	''' read buffer and caps the reader count reported by the device.
	''' </summary>
	Private MaxExtReader As Integer
	''' <summary>
	''' True when the INI setting Device_KomGeh is "1". It makes the combo boxes visible and is
	''' passed on to Get_KomGeh_cb.
	''' </summary>
	Private DeviceKomGeh As Boolean
	
	
	''' <summary>
	''' Guards Load against running twice. Disposed resets it, and Unload only acts while it is
	''' True.
	''' </summary>
	Private FormLoaded As Boolean ' = False


    ''' <summary>
    ''' Looks for the serial number among readers of this reader type, in slots 1 to 3, across all
    ''' devices, because the filter leaves out DeviceNr. DeviceDesc receives the stored description.
    ''' The function returns True only when the lookup succeeded and the description is non-empty.
    ''' On a database error it stays False and the caller must check DbError.
    ''' </summary>
    Private Function CheckIfReaderExists(ByVal DeviceSNr As String, ByRef DeviceDesc As String, ByRef DbError As Boolean) As Boolean

        Dim WHERE2 As String
        Dim WClaus As String

        WHERE2 = "where DeviceTyp='#' and DeviceSerienNr='#'"
        ' using2S fills the two # placeholders in order, first with the reader type and then with
        ' the serial.
        WClaus = using2S(WHERE2, AcmLeserTyp, DeviceSNr)

        WClaus = WClaus & " and LeserIdx in (1,2,3)"

        DeviceDesc = Get_Field("quadalin.Device_OtherData", "Beschreibung", WClaus, DbError, False)

        If Not DbError Then
            CheckIfReaderExists = DeviceDesc <> ""
        End If
    End Function

    ''' <summary>
    ''' Refreshes all three rows from the database. Each row is cleared first, so a slot with no
    ''' stored record shows empty. Each loaded value goes into both Text and Tag, and Tag is the
    ''' baseline that UpdateOrInsertReaders and cmdLE_Click compare against. It returns False and
    ''' leaves the rows cleared if the read fails.
    ''' </summary>
    Private Function Get_AdditionalReaders() As Boolean
        Dim FLD As String
        Dim Tabelle As String
        Dim Where As String
        Dim Orderby As String

        Dim Fields As Integer
        Dim MaxRecords As Integer
        Dim Records As Integer

        Dim MyDB(,) As String
        Dim Idx As Integer
        Dim IdxCB As Integer
        Dim I As Short
        Dim DelEnabled As Boolean


        ' Resetting Tag as well as Text makes a slot absent from the database count as "never
        ' saved". This allows a new entry there and marks it as changed.
        For I = 0 To 2

            txtDesc(I).Tag = ""
            txtTyp(I).Tag = AcmLeserTyp
            txtSNr(I).Tag = ""
            txtKBez(I).Tag = ""

            txtDesc(I).Text = CStr(txtDesc(I).Tag)
            txtTyp(I).Text = CStr(txtTyp(I).Tag)
            txtSNr(I).Text = CStr(txtSNr(I).Tag)
            txtKBez(I).Text = CStr(txtKBez(I).Tag)

            txtSNr(I).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
            cbKomGeh(I).SelectedIndex = -1
            ' The combo's Tag stores the selected index as a string, -1 for no selection, so that
            ' a later change check can compare it as text.
            cbKomGeh(I).Tag = CStr(cbKomGeh(I).SelectedIndex)

        Next I

        Tabelle = "quadalin.Device_OtherData"
        FLD = "LeserIdx,Beschreibung,DeviceSerienNr,KBez20,ZE_Buchung"

        Where = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp)
        Where = Where & " and LeserIdx in (1,2,3)"

        Orderby = "order by LeserIdx"

        MaxRecords = MaxExtReader
        Fields = 5
        ' Rows are filled from index 1 up to Records and fields from 1 to 5 in FLD order, so row 0
        ' and column 0 stay unused.
        ReDim MyDB(MaxRecords, Fields) 'MaxRecords: von 1 bis MaxRecords
        If Not ReadXRowsXFields(Tabelle, FLD, Where, Orderby, Fields, MaxRecords, MyDB, 100, Records, False, 0, 0) Then
            MyDB = Nothing
            Exit Function
        End If
        For Idx = 1 To Records
            ' LeserIdx 1 to 3 becomes control index 0 to 2. The where clause limits LeserIdx to
            ' that range, so the index stays within the control arrays.
            I = valB(MyDB(Idx, 1)) - 1
            txtDesc(I).Tag = (MyDB(Idx, 2))
            txtDesc(I).Text = CStr(txtDesc(I).Tag)
            txtSNr(I).Tag = (MyDB(Idx, 3))
            txtSNr(I).Text = CStr(txtSNr(I).Tag)
            txtKBez(I).Tag = MyDB(Idx, 4)
            txtKBez(I).Text = CStr(txtKBez(I).Tag)
            With cbKomGeh(I)
                For IdxCB = 0 To .Items.Count - 1
                    ' The stored ZE_Buchung value is matched against each combo item's ItemData.
                    ' If nothing matches, the selection stays at -1.
                    If CStr(VB6.GetItemData(cbKomGeh(I), IdxCB)) = MyDB(Idx, 5) Then
                        .SelectedIndex = IdxCB
                        Exit For
                    End If
                Next IdxCB
            End With
            cbKomGeh(I).Tag = CStr(cbKomGeh(I).SelectedIndex)
            DelEnabled = (txtSNr(I).Text <> "")
            cmdDel(I).Enabled = DelEnabled
            If I > 0 And DelEnabled Then
                cmdDel(I - 1).Enabled = False
            End If
        Next Idx
        MyDB = Nothing
        Get_AdditionalReaders = True
    End Function
	
	
	
    ''' <summary>
    ''' Writes all three slots to the device, one telegram per slot sent with command "U8", then
    ''' sends "X". It stops at the first failed send and returns False. It returns True and shows
    ''' message LG(790) only when the final "X" succeeds.
    ''' </summary>
    Private Function Prog_AdditionalReaders() As Boolean
        Dim Reader_tel As String
        Dim RC As String
        Dim I As Short

        RC = ""
        With device
            For I = 0 To 2
                ' An empty slot is sent as its index followed by ten "F" characters. A filled slot
                ' is sent as its index, the two-character type and the eight-digit serial. Both
                ' forms therefore have the same length after the index.
                If txtSNr(I).Text = "" Then
                    Reader_tel = hex0(I + 1, 2) & StringS(UCase("f"), 10)
                Else
                    Reader_tel = hex0(I + 1, 2) & txtTyp(I).Text & txtSNr(I).Text
                End If

                ' The EPROM address and buffer are set on dalvobex before each send, so every slot
                ' telegram is staged just before its own "U8" command.
                dalvobex.Set_EpromAddr(6, -1)
                dalvobex.Set_EpromHexBuf(Reader_tel)
                If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "U8", -1, 2, False, RC) Then
                    Exit Function
                End If
            Next I

            ' zustzliche Kommunikationsger replarameter neu einlesen:
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "X", -1, 2, False, RC) Then
                MsgBox1(LG(790), MsgBoxStyle.Information, "")
                Prog_AdditionalReaders = True
            End If
        End With
    End Function
	
	
	''' <summary>
	''' Checks all three rows, then saves the changed ones. The first problem found puts focus on
	''' the offending field, re-enables the controls and returns False with nothing written. It
	''' returns True when all rows pass, including when nothing changed. UpdInsDone is set only if
	''' at least one row was updated or inserted, and callers use it to decide whether to reload.
	''' </summary>
	Private Function UpdateOrInsertReaders(ByRef UpdInsDone As Boolean) As Boolean
		Dim UpdateInserting As Boolean
		Dim IdxD As Integer
		Dim ANZ As Integer
        Dim STMT As String
        Dim I As Short

        Dim chngDesc(2) As Boolean
        Dim chngSNr(2) As Boolean
        Dim chngKBez(2) As Boolean
        Dim chngKomGeh(2) As Boolean

        Dim NewDevice(2) As Boolean
		
		Dim WClause As String
		Dim Werte As String
		Dim Msg As String
		Dim LesenDate As String
		Dim ErrNr As Boolean
		Dim Fld As String
		Dim FldNames As String
        Dim ArgKey As String
        Dim DeviceDesc As String = ""
		Dim AcmReaderIdx As Integer
		Dim DeviceExists As Boolean
		Dim C_Idx1 As Boolean
        Dim DbError As Boolean
        Dim LeserName As String

        For I = 0 To 2
            ANZ = I + 1

            ' CheckSql rewrites the free-text fields before any comparison with Tag, so text
            ' altered by CheckSql also counts as changed.
            txtDesc(I).Text = CheckSql(txtDesc(I).Text, True)
            txtKBez(I).Text = CheckSql(txtKBez(I).Text, True)

            'sind dern Leser_Daten nicht vollstdig, so Aufforderung
            If txtDesc(I).Text <> "" Or txtSNr(I).Text <> "" Or txtKBez(I).Text <> "" Then

                'wenn beschreibung nicht eintragen
                If txtDesc(I).Text = "" Then
                    ' A slot that is partly filled needs both a description and a serial. The
                    ' short name is optional.
                    CtrlsEnabled = True
                    BeepZ()
                    xSetFocus(CType(txtDesc(I), System.Windows.Forms.Control), False)
                    Exit Function
                End If

                If txtSNr(I).Text = "" Then
                    CtrlsEnabled = True
                    BeepZ()
                    xSetFocus(CType(txtSNr(I), System.Windows.Forms.Control), False)
                    Exit Function
                End If

                'UPD-NEW_ALL-LeserDaten
            ElseIf Not CStr(txtSNr(I).Tag) = "" Then
                CtrlsEnabled = True
                Application.DoEvents()
                txtDesc(I).Text = CStr(txtDesc(I).Tag)
                txtSNr(I).Text = CStr(txtSNr(I).Tag)
                txtKBez(I).Text = CStr(txtKBez(I).Tag)
                BeepZ()
                xSetFocus(CType(txtDesc(I), System.Windows.Forms.Control), False)
                Exit Function
            Else

                ' Abfrage (bei leerer Seriennr) aus Vollstandigkeit zwischen 1 bis 3 Leser
                Select Case I

                    Case 0
                        If txtSNr(1).Text <> "" Or txtSNr(2).Text <> "" Then
                            CtrlsEnabled = True
                            BeepZ()
                            xSetFocus(CType(txtDesc(I), System.Windows.Forms.Control), False)
                            Exit Function
                        End If

                    Case 1
                        If txtSNr(2).Text <> "" Then
                            CtrlsEnabled = True
                            BeepZ()
                            xSetFocus(CType(txtDesc(I), System.Windows.Forms.Control), False)
                            Exit Function
                        End If

                End Select
            End If


            ' Each flag compares the current entry with the value last loaded or saved, which is
            ' kept in Tag. Only flagged columns are written in the second pass.
            chngDesc(I) = (txtDesc(I).Text <> CStr(txtDesc(I).Tag))
            chngSNr(I) = (txtSNr(I).Text <> CStr(txtSNr(I).Tag))
            chngKBez(I) = (txtKBez(I).Text <> CStr(txtKBez(I).Tag))
            chngKomGeh(I) = (CStr(cbKomGeh(I).SelectedIndex) <> CStr(cbKomGeh(I).Tag))

            If (UpdateInserting = False) Then UpdateInserting = (chngDesc(I) Or chngSNr(I) Or chngKBez(I) Or chngKomGeh(I))

            ' Duplicate checks run only for a newly entered or altered serial, so an unchanged
            ' stored serial is not checked against the database again.
            If chngSNr(I) And txtSNr(I).Text <> "" Then

                ' Doppelt-Eingabe-Abfrage
                Select Case I

                    Case 0
                        NewDevice(1) = (txtSNr(0).Text = txtSNr(1).Text)
                        NewDevice(2) = (txtSNr(0).Text = txtSNr(2).Text)

                    Case 1
                        NewDevice(0) = (txtSNr(1).Text = txtSNr(0).Text)
                        NewDevice(2) = (txtSNr(1).Text = txtSNr(2).Text)

                    Case 2
                        NewDevice(0) = (txtSNr(2).Text = txtSNr(0).Text)
                        NewDevice(1) = (txtSNr(2).Text = txtSNr(1).Text)

                End Select

                For IdxD = 2 To 0 Step -1

                    If NewDevice(IdxD) Then
                        CtrlsEnabled = True
                        BeepZ()
                        xSetFocus(CType(txtSNr(I), System.Windows.Forms.Control), False)
                        Exit Function
                    End If

                Next IdxD
                ' The serial must also not already be stored for this reader type anywhere in the
                ' table. If it is, message LG(306) names the serial and the owning reader's
                ' description.
                DeviceExists = CheckIfReaderExists(txtSNr(I).Text, DeviceDesc, DbError)
                If DbError Then
                    Exit Function
                End If
                If DeviceExists Then
                    Msg = using2S(LG(306), txtSNr(I).Text, DeviceDesc)
                    MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
                    CtrlsEnabled = True
                    xSetFocus(CType(txtSNr(I), System.Windows.Forms.Control), False)
                    Exit Function
                End If
            End If
        Next I

        ' When no row changed, the function succeeds without touching the database or the device.
        If Not UpdateInserting Then
            UpdateOrInsertReaders = True
            Exit Function
        End If

        ' zusammengefute WClause-Rufstring definieren
        WClause = "quadalin.Device_OtherData"

        For I = 0 To 2

            ANZ = I + 1

            Fld = ""

            ' Builds a comma-separated SET list from the changed columns only, so unchanged
            ' columns keep their stored values.
            If (chngDesc(I)) Then
                Werte = "Beschreibung" & "=" & EncloseOrNull(txtDesc(I).Text)
                Fld = AddByComma1(Fld, Werte)
            End If

            If chngSNr(I) Then
                Werte = "DeviceSerienNr" & "=" & EncloseOrNull(txtSNr(I).Text)
                Fld = AddByComma1(Fld, Werte)
                'Xgeberdaten_Senden

                C_Idx1 = True
            End If

            If (chngKBez(I)) Then
                Werte = "KBez20" & "=" & EncloseOrNull(txtKBez(I).Text)
                Fld = AddByComma1(Fld, Werte)
            End If

            If (chngKomGeh(I)) Then

                With cbKomGeh(I)
                    ' A combo with no selection adds nothing to the update, so the stored
                    ' ZE_Buchung value stays as it is.
                    If .SelectedIndex >= 0 Then
                        Werte = "ZE_Buchung" & "=" & CStr(VB6.GetItemData(cbKomGeh(I), .SelectedIndex))
                        Fld = AddByComma1(Fld, Werte)
                    End If

                End With
            End If

            If (Fld <> "") Then

                'Fuege zusatzlich das Aenderungsdatum(hh:nn:ss dd.mm.yyyy) und den Bediener selbst hinzu
                LesenDate = AddHk(Mid(bediener, 1, 20))
                Werte = "LetzteAenderung_am=now(*)," & "LetzteAenderung_von=" & LesenDate
                Fld = AddByComma1(Fld, Werte)

                ' Update e xisting Reader
                STMT = using2S("update # set # ", WClause, Fld)
                ' The update targets exactly one row, identified by device number, reader type and
                ' 1-based LeserIdx.
                STMT = STMT & WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp) & " and LeserIdx=" & CStr(ANZ)

                ' Label used when the change is logged: the device's reader name followed by the
                ' slot's frame caption.
                LeserName = DEVICE1.LeserName50(DeviceNr, device.LeserNr, device.DeviceDesc, device.DeviceTyp.Value) & " : "
                LeserName = AddByComma(LeserName, Trim(frmx(I).Text))

                If Not SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, LeserName, STMT, 100100, ErrNr, bediener, device.DeviceMndt) Then
                    Exit Function
                End If

                ' When the update reports ErrNr, the slot is written as a new row instead. The
                ' insert carries all columns, a ZE_Buchung of 0 when no combo item is selected,
                ' and the device's MandantNr.
                If ErrNr Then
                    'Fuege zusatzlich das Aenderungsdatum(hh:nn:ss dd.mm.yyyy) und den Bediener selbst hinzu
                    FldNames = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,ZE_Buchung," & "LetzteAenderung_am,LetzteAenderung_von,MandantNr"
                    If cbKomGeh(I).SelectedIndex >= 0 Then
                        Werte = CStr(VB6.GetItemData(cbKomGeh(I), cbKomGeh(I).SelectedIndex))
                    Else
                        Werte = "0"
                    End If

                    Fld = CStr(DeviceNr) & ","
                    Fld = Fld & AddHk(AcmLeserTyp) & ","
                    Fld = Fld & EncloseOrNull(txtSNr(I).Text) & ","
                    Fld = Fld & CStr(ANZ) & ","
                    Fld = Fld & EncloseOrNull(txtDesc(I).Text) & ","
                    Fld = Fld & EncloseOrNull(txtKBez(I).Text) & ","
                    Fld = Fld & Werte & ","
                    Fld = Fld & "now(*)" & "," & LesenDate & ","
                    Fld = Fld & CStr(device.DeviceMndt)
                    ' Format2 combines the table name and the column list into the insert target,
                    ' which using2S places before the values list.
                    Werte = Format2(WClause, FldNames)
                    ' insert new Reader
                    STMT = using2S("insert into # values (#)", Werte, Fld)

                    If Not SQL_ExecInsertStatement(TBL_LESER, device.DeviceTyp.Value, LeserName, STMT, 0, ErrNr, bediener, device.DeviceMndt) Then
                        Exit Function
                    End If
                End If

                ' Updated Felder den Anwendungfeldern zuweisen
                txtDesc(I).Tag = (txtDesc(I).Text)
                txtSNr(I).Tag = (txtSNr(I).Text)
                txtKBez(I).Tag = (txtKBez(I).Text)
                cbKomGeh(I).Tag = CStr(cbKomGeh(I).SelectedIndex)

                'Checkwert vom Hardwarereader wieder zuweisen
                txtSNr(I).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)

                ' A history entry is written only for a complete eight-digit serial. Its key is
                ' the reader type followed by str0 of the slot number, and its index is the combo
                ' selection, with -1 raised to 0.
                If Len(txtSNr(I).Text) = 8 Then

                    ArgKey = AcmLeserTyp & str0(ANZ, 8)
                    ' Tatsachliche LeserIdx fuer Eintrag in die History_tabelle
                    AcmReaderIdx = MaxI(cbKomGeh(I).SelectedIndex, 0)
                    If Not Write_DeviceHistory(ArgKey, txtKBez(I).Text, txtDesc(I).Text, DeviceNr, AcmReaderIdx, bediener, device.DeviceMndt) Then
                        Exit Function
                    End If
                End If
                'Update Device_Table:
                If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(DeviceNr), "", bediener) Then
                    Exit Function
                End If
                UpdInsDone = True
            End If
        Next I
        'XGeberdaten senden
        If C_Idx1 Then
            ' Sent once after the loop rather than once per slot, and only if at least one serial
            ' changed.
            Send_OnlineCmd("CT", DeviceNr, 0)
        End If
        UpdateOrInsertReaders = True
    End Function
	
	
    ''' <summary>
    ''' Deletes the stored reader in slot LeserIdx (1 to 3) and clears the row on screen. It returns
    ''' True once the delete statement runs, even if ErrNr is set. In that case the history entry,
    ''' the device change record and the "CT" command are all skipped.
    ''' </summary>
    Private Function DeleteAdditionalReader(ByVal LeserIdx As Integer) As Boolean
        Dim Tabelle As String
        Dim Where As String
        Dim STMT As String
        Dim LeserName As String
        Dim ErrNr As Boolean
        Dim ArgKey As String
        Dim MeldText As String
        Dim I As Short

        I = LeserIdx - 1

        ArgKey = ""
        MeldText = ""

        ' The history key and text are prepared before the row is cleared, because the serial
        ' shown in the row is needed for both.
        If Len(txtSNr(I).Text) = 8 Then
            ArgKey = AcmLeserTyp & str0(LeserIdx, 8)
            MeldText = AcmLeserTyp & "." & txtSNr(I).Text & " " & CheckSql(LG(719), True)
        End If

        Tabelle = "quadalin.Device_OtherData"
        Where = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp)
        Where = Where & " and LeserIdx=" & CStr(LeserIdx)
        STMT = using2S("delete from # #", Tabelle, Where)

        LeserName = DEVICE1.LeserName50(DeviceNr, device.LeserNr, device.DeviceDesc, device.DeviceTyp.Value) & " : "
        LeserName = AddByComma(LeserName, Trim(frmx(I).Text))

        If SQL_ExecDeleteStatement(TBL_LESER, device.DeviceTyp.Value, LeserName, STMT, 100100, ErrNr, bediener, device.DeviceMndt) Then

            lblInfo(I).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
            lblInfo(I).Text = ".........."
            txtDesc(I).Tag = ""
            txtDesc(I).Text = CStr(txtDesc(I).Tag)
            txtSNr(I).Tag = ""
            txtSNr(I).Text = CStr(txtSNr(I).Tag)
            txtKBez(I).Tag = ""
            txtKBez(I).Text = CStr(txtKBez(I).Tag)
            cbKomGeh(I).SelectedIndex = -1
            cbKomGeh(I).Tag = CStr(cbKomGeh(I).SelectedIndex)

            cmdDel(I).Enabled = False
            If Not ErrNr Then
                ' Type code (two characters) plus the eight-character part gives 10 characters.
                ' The key stays empty unless the serial had eight characters, so that case writes
                ' no history.
                If Len(ArgKey) = 10 Then
                    If Not Write_DeviceHistory(ArgKey,
                     "", MeldText, DeviceNr, 0, bediener, device.DeviceMndt) Then
                        Exit Function
                    End If
                    If Not Update_DeviceAenderung(
                     device.DeviceTyp.Value, CStr(DeviceNr), "", bediener) Then
                        Exit Function
                    End If
                End If
                'XGeberdaten senden
                Send_OnlineCmd("CT", DeviceNr, 0)
            End If
            DeleteAdditionalReader = True
        End If
    End Function

    ''' <summary>
    ''' Enables or disables every input and button together while a long operation runs. The read
    ''' and program buttons stay off in the demo version no matter what Value is.
    ''' </summary>
    Private WriteOnly Property CtrlsEnabled() As Boolean
        Set(ByVal Value As Boolean)
            cmdLE.Enabled = Value And Not DEMO_VERSION
            cmdProg.Enabled = Value And Not DEMO_VERSION

            cmdOk.Enabled = Value
            cmdEsc.Enabled = Value
            Dim ctrlIdx As Short
            For ctrlIdx = 0 To 2
                ' Disabling the frames also disables every field and delete button inside them.
                frmx(ctrlIdx).Enabled = Value
            Next ctrlIdx
        End Set
    End Property

    ''' <summary>
    ''' Asks for confirmation, then deletes the clicked slot and reloads all rows. The reload also
    ''' passes the delete button on to the new last filled slot. Clicks are ignored while another
    ''' operation is running.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDel.Click
        Dim Index As Short = cmdDel.GetIndex(eventSender)
        Dim vDeviceAdddress As Integer
        Dim vDeviceLongDesc As String

        If MousePointer = 0 Then

            ' Control index 0 to 2 becomes the 1-based slot number that DeleteAdditionalReader and
            ' the stored LeserIdx expect.
            vDeviceAdddress = Index + 1
            vDeviceLongDesc = LG(13) & ": " & CStr(vDeviceAdddress)

            If MsgBox1(using2S(LG(999), vDeviceLongDesc, CStr(txtDesc(Index).Tag)) + Space(10), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                MousePointer = 11
                CtrlsEnabled = False

                If DeleteAdditionalReader(vDeviceAdddress) Then
                    Call Get_AdditionalReaders()
                End If

                CtrlsEnabled = True
                MousePointer = 0

            End If
        End If
    End Sub

    ''' <summary>
    ''' While an operation is running, DialogResult is set to None so the form stays open.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If MousePointer <> 0 Then
            DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Saves the rows. If anything was written, it waits one second, reloads from the database and
    ''' keeps the form open. If validation passed and nothing was written, it closes the form
    ''' through the cancel path. After a failed validation the form stays open with focus on the
    ''' problem field.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim RC As Boolean
        Dim C_Idx2 As Boolean
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11
        CtrlsEnabled = False

        RC = UpdateOrInsertReaders(C_Idx2)
        If RC And C_Idx2 Then
            pause(1000) ' update zusdtzlicher Ger time
            Get_AdditionalReaders()
        End If

        CtrlsEnabled = True
        MousePointer = 0

        If RC AndAlso Not C_Idx2 Then
            cmdEsc_Click(cmdEsc, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Reads the readers the device actually reports and shows them without saving anything. A
    ''' reported serial lands in the Text of its slot, so a later Ok or Program stores it if it
    ''' differs from the saved value.
    ''' </summary>
    Private Sub cmdLE_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLE.Click
        Dim Reader_vorhanden(3) As Boolean
        Dim Reader_txt1 As String
        Dim Reader_tel As String
        Dim Reader_rc As String = ""
        Dim AnzReader As Byte
        Dim SendOk As Boolean

        Reader_txt1 = ""
        Reader_tel = ""
        Dim ReaderInfo As Integer
        Dim ANZ As Integer


        Dim I As Short
        MousePointer = 11
        CtrlsEnabled = False

        'InfoFelder zurcksetzen
        For I = 0 To 2
            lblInfo(I).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
            lblInfo(I).Text = ".........."
        Next I

        With device
            ' The commands run in sequence: "Q", then "X", then a two-second pause, then "S8X".
            ' Each step runs only if the previous send succeeded, and any failure skips to
            ' re-enabling the controls.
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "Q", -1, 2, False, Reader_rc) Then
                If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "X", -1, 2, False, Reader_rc) Then
                    'X:Zustzliche Kommunikationsger replarameter neu einlesen

                    ' Delay time(ms) setzen fr updating zustzlicher Leser
                    pause(2000)


                    'Anzahl und Vorhandensein der Reader einlesen (SollReader)
                    If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "S8X", -1, 2, False, Reader_txt1) Then


                        'Anzahl vorhandener Reader feststellen und plausibilisieren
                        AnzReader = valHexStrB(Mid(Reader_txt1, 3, 2))
                        If AnzReader > MaxExtReader Then
                            DebugInfo(using1I("Falsche LeserAnz=# in cmdLE_Click", AnzReader))
                            AnzReader = MaxExtReader
                        End If
                        ' Characters 15 and 16 hold a hex bitmask with bit 0 for reader 1, bit 1
                        ' for reader 2 and bit 2 for reader 3. For example, a value of 5 marks
                        ' readers 1 and 3 as present and reader 2 as missing.
                        ReaderInfo = valHexStrB(Mid(Reader_txt1, 15, 2))
                        Reader_vorhanden(1) = (ReaderInfo And 1) = 1
                        Reader_vorhanden(2) = (ReaderInfo And 2) = 2
                        Reader_vorhanden(3) = (ReaderInfo And 4) = 4

                        SendOk = True
                        'Fr soviele Leser die Info abholen
                        For I = 1 To AnzReader

                            ''Texte der Leser abholen
                            If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "V8", I, 2, False, Reader_tel) Then
                                SendOk = False
                                Exit For
                            End If


                            ANZ = I - 1

                            '' Reader_idx wenden
                            txtSNr(ANZ).Text = Mid(Reader_tel, 3, 8)
                            ' Blue shows that the serial read from the device differs from the
                            ' saved one.
                            If txtSNr(ANZ).Text <> CStr(txtSNr(ANZ).Tag) Then
                                txtSNr(ANZ).ForeColor = System.Drawing.Color.Blue
                            Else
                                ' Default_Farbe fr Seriennr benutzen
                                txtSNr(ANZ).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
                            End If
                            If Reader_vorhanden(I) Then
                                lblInfo(ANZ).ForeColor = System.Drawing.Color.Blue
                                lblInfo(ANZ).Text = LG(13) & " -> " & LG(9)
                            Else
                                lblInfo(ANZ).ForeColor = System.Drawing.Color.Red
                                lblInfo(ANZ).Text = "<!> " & LG(13) & " <!>"
                            End If

                        Next I

                        If SendOk Then
                            ' Abfrage zusdtzlicher Leser fertig

                            'nicht bentigte InfoFelder leeren
                            For ANZ = I To 3
                                lblInfo(ANZ - 1).Text = StringS("-", 32)
                            Next ANZ
                            If AnzReader = 0 Then
                                MsgBox1(LG(1335) & Space(10), MsgBoxStyle.Information, "")

                            End If
                        End If
                    End If
                End If
            End If
        End With
        CtrlsEnabled = True
        MousePointer = 0

        Call xSetFocus(CType(cmdLE, System.Windows.Forms.Control), False)
    End Sub

    ''' <summary>
    ''' Saves the rows, reloads them after a short pause if anything was written, and then programs
    ''' all three slots into the device. Programming also runs when there was nothing to save. It is
    ''' skipped when validation or the reload fails.
    ''' </summary>
    Private Sub cmdProg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProg.Click
        Dim RC As Boolean
        Dim C_Idx2 As Boolean

        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11
        CtrlsEnabled = False

        'Update Reader_daten und anzeigen
        RC = UpdateOrInsertReaders(C_Idx2)
        If RC And C_Idx2 Then
            pause(400)
            RC = Get_AdditionalReaders()
        End If

        ' Reader in Gerat programmieren
        If RC Then
            RC = Prog_AdditionalReaders()
        End If

        CtrlsEnabled = True
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' F1 without modifier keys opens help for HelpContextID.
    ''' </summary>
    Private Sub conf_leF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim keyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case keyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(HelpContextID)
        End Select
    End Sub

    ''' <summary>
    ''' Puts focus on the first slot with an empty description, so a new entry starts at the next
    ''' free slot. Then it switches the unload mode to user-driven closing.
    ''' </summary>
    Private Sub conf_leF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        If txtDesc(0).Text = "" Then
            xSetFocus(CType(txtDesc(0), System.Windows.Forms.Control), False)
        ElseIf txtDesc(1).Text = "" Then
            xSetFocus(CType(txtDesc(1), System.Windows.Forms.Control), False)
        ElseIf txtDesc(2).Text = "" Then
            xSetFocus(CType(txtDesc(2), System.Windows.Forms.Control), False)
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' Runs once per instance. Each supported secondary device type is paired with a reader type
    ''' whose code is one lower, for example "34" with "33". The "3E" type allows only one reader
    ''' and hides the other two frames. Any other type beeps and ends the dialog with Abort before
    ''' any rows are set up.
    ''' </summary>
    Private Sub conf_leF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ANZ As Integer

        If FormLoaded Then Exit Sub

        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        MaxExtReader = 3
        Dim DeviceTyp2 As Integer

        Select Case device.DeviceTyp2.Value
            Case "32"
                AcmLeserTyp = "31"
                DeviceTyp2 = valHexStrB("32")

            Case "34"
                AcmLeserTyp = "33"
                DeviceTyp2 = valHexStrB("34")

            Case "36"
                AcmLeserTyp = "35"
                DeviceTyp2 = valHexStrB("36")

            Case "3C"
                AcmLeserTyp = "3B"
                DeviceTyp2 = valHexStrB("3C")

            Case "3E"
                AcmLeserTyp = "3D"
                DeviceTyp2 = valHexStrB("3E")

                MaxExtReader = 1
                Me._frmx_1.Visible = False
                Me._frmx_2.Visible = False
                Me.Height = 204

            Case Else

                BeepX()
                UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
        End Select

        ' The caption names the device type, found by converting the hex code to a number and
        ' looking it up in xDeviceTypen.
        Me.Text = Format2(LG(1334), xDeviceTypen(DeviceTyp2))
        Me.Icon = deviceF.Icon
        CenterToParent()

        DeviceKomGeh = (SearchIniString(ELS5_Inifile, "Settings", "Device_KomGeh", "@") = "1")

        ' Leserflds abholen
        'Zusatzfld: externes Komgehuerkreuz und oder Komgeh-Typ anzeigen

        DeviceNr = device.DeviceNr

        For I As Short = 0 To 2

            ANZ = I + 1

            frmx(I).Text = " " & Format2(LG(494), LG(13) & ": " & CStr(ANZ)) & " "
            frmx(I).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            lblInfo(I).Text = ".........."

            pic(I).Image = els5F.imgLargeIcons.Images.Item(57)

            lblDesc(I).Text = LG(120) & " :"
            lblSNr(I).Text = LG(205) & " :"
            lblKBez(I).Text = LG(226) & " :"
            lblKomGeh(I).Text = LG(227) & " :"

            ' The short name field accepts 3 letters with an external EXTERN_KOMGEH, and up to 20
            ' characters of any kind otherwise.
            If EXTERN_KOMGEH Then
                CType(txtKBez(I), cyvilor.ctrl_txt).KeyCheck = ctrl_txt.KeyCheckEnum.kcAlpha
                txtKBez(I).MaxLength = 3
            Else
                CType(txtKBez(I), cyvilor.ctrl_txt).KeyCheck = ctrl_txt.KeyCheckEnum.kcNone
                txtKBez(I).MaxLength = 20
            End If

            ' Serials are limited to eight hex digits, which matches the eight-character slice
            ' that cmdLE_Click reads and the length checks used for history entries.
            txtSNr(I).MaxLength = 8
            CType(txtSNr(I), cyvilor.ctrl_txt).HexLength = 8
            CType(txtSNr(I), cyvilor.ctrl_txt).KeyCheck = ctrl_txt.KeyCheckEnum.kcHex
            Dim KomGeh_Vis As Boolean = (KOMGEH Or DeviceKomGeh)

            lblKomGeh(I).Visible = KomGeh_Vis
            cbKomGeh(I).Visible = KomGeh_Vis
            If KomGeh_Vis Then Get_KomGeh_cb(cbKomGeh(I), DeviceKomGeh)

            cmdDel(I).Text = LG(27) '"e&ntfernen"
            ' Delete buttons start disabled. Get_AdditionalReaders, called below, enables only the
            ' one for the last filled slot.
            cmdDel(I).Enabled = False
        Next I
        cmdLE.Text = "&" & LG(13) & " ?"
        ' Device read-back and programming are hidden when ELSLINE_ONLINE2 is set, which leaves
        ' only the database save.
        cmdLE.Visible = Not ELSLINE_ONLINE2
        cmdProg.Text = LG(44)
        cmdProg.Visible = Not ELSLINE_ONLINE2
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
        Get_AdditionalReaders()

        HelpContextID = 4221

    End Sub

    ''' <summary>
    ''' Cancels the close while UnloadMode is 0 and an operation is still running, judged by
    ''' MousePointer. The value passed in for Cancel is kept otherwise.
    ''' </summary>
    Private Sub conf_leF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        If UnloadMode = 0 Then
            If Me.MousePointer <> 0 Then
                Cancel = True
            End If
        End If
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Clearing the flag stops Unload from acting on a disposed instance.
    ''' </summary>
    Private Sub conf_leF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
End Class
