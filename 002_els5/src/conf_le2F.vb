Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class conf_le2F
    Inherits System.Windows.Forms.Form

    '=========================================================
    '=  Projekt: ELS                                         =
    '=  Modul  : Konfiguration/Leser                         =
    '=========================================================

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer

    Private DeviceNr As Integer
    Private DeviceKomGeh As Boolean
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Acts only once the form is loaded. It sets UnloadMode to ulUnload before closing, so
    ''' FormClosing sees a programmatic close.
    ''' </summary>
    Public Sub Unload()
        If FormLoaded Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
    End Sub

    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' Only 0, 11 and 13 are accepted; any other value raises error 5.
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Loads the description, label and booking mode of reader index 1 into the fields. Each
    ''' control's Tag keeps the loaded value as the baseline for change detection. Fields are reset
    ''' first, so a missing row shows empty values.
    ''' </summary>
    Private Function Get_AdditionalReader() As Boolean

        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtDesc.Tag = ""
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtKBez.Tag = ""
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtDesc.Text = txtDesc.Tag
        ' Type and serial are for display only; both boxes are disabled in Load.
        txtTyp.Text = "43"
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtSNr.Text = ELS_5.device.DeviceSNr.Value
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtKBez.Text = txtKBez.Tag
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        cbKomGeh.SelectedIndex = -1
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        cbKomGeh.Tag = CStr(cbKomGeh.SelectedIndex)

        Dim tbl As String
        Dim Data As Boolean
        Dim SqlT As String
        Dim SqlS As String
        'UPGRADE_WARNING: Lower-Grenze des Arrays Values wurde von 1 Zu 0 geändert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AD9D-476D-80D0-716D642E3CFB"'
        Dim Values(,) As String
        Dim Anz As Integer
        Dim AnzFelder As Integer
        Dim MaxFelder As Integer

        Get_AdditionalReader = False

        '-----------------
        'UPGRADE_WARNING: Lower-Grenze des Arrays Values wurde von 1 Zu 0 geändert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AD9D-476D-80D0-716D642E3CFB"'
        ReDim Values(1, 3)

        tbl = "quadalin.Device_OtherData"

        SqlT = "Beschreibung,KBez20,ZE_Buchung"
        SqlS = DATABASE.WhereDeviceNr(DeviceNr)
        SqlS = SqlS & " and DeviceTyp=" & AddHk("43")
        ' Type 43 and LeserIdx=1 must match the WHERE clause of the update and the values written
        ' by the insert, or a saved row is not found again.
        SqlS = SqlS & " and LeserIdx=1"

        ' AnzFelder must equal the three columns in SqlT. MaxFelder limits the read to one row.
        AnzFelder = 3
        MaxFelder = 1

        Data = ReadXRowsXFields(tbl, SqlT, SqlS, "", AnzFelder, MaxFelder, Values, 100, Anz, False, 0, 0)
        If Not Data Then
            'UPGRADE_WARNING: Array Values kann keine leeren Dimensionen haben. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="7E9773D7-9239-44D1-8C37-1E5F8DBE8F94"'
            Values = Nothing
        Else
            ' Only exactly one row fills the fields. With no row, the blank defaults set above
            ' stay and the combo stays unselected.
            If Anz = 1 Then
                'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                txtDesc.Tag = Values(1, 1)
                'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                txtDesc.Text = txtDesc.Tag

                'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                txtKBez.Tag = Values(1, 2)
                'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                txtKBez.Text = txtKBez.Tag

                With cbKomGeh
                    ' Anz is reused as the loop counter, since the row count is not needed after
                    ' this point.
                    For Anz = 0 To .Items.Count - 1
                        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                        If CStr(VB6.GetItemData(cbKomGeh, Anz)) = Values(1, 3) Then
                            ' If no entry's item data equals Values(1, 3), SelectedIndex stays -1.
                            .SelectedIndex = Anz
                            Exit For
                        End If
                    Next Anz
                End With
                'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                cbKomGeh.Tag = CStr(cbKomGeh.SelectedIndex)
            End If
            'UPGRADE_WARNING: Array Values kann keine leeren Dimensionen haben. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="7E9773D7-9239-44D1-8C37-1E5F8DBE8F94"'
            Values = Nothing
            ' True means the read itself succeeded, whether or not a row was found. False is
            ' returned only when ReadXRowsXFields fails.
            Get_AdditionalReader = True
        End If
    End Function

    ''' <summary>
    ''' Returns False when the description is empty or a statement fails, and True otherwise.
    ''' UpdInsDone becomes True only after data was written and history recorded.
    ''' </summary>
    Private Function UpdateOrInsertReader(ByRef UpdInsDone As Boolean) As Boolean

        Dim NewDocu As Boolean

        Dim Modified As Boolean
        Dim Modified1 As Boolean
        Dim Modified2 As Boolean
        Dim Modified3 As Boolean
        Dim tbl As String
        Dim Data As String
        Dim SqlT As String
        Dim SqlS As String
        Dim Err_Txt As String
        Dim CreatedBy As String
        Dim Tg1 As String
        Dim ZE_Buchung As Integer

        UpdateOrInsertReader = False

        '-----------------
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtDesc.Text = CheckSql(txtDesc.Text, True)
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtKBez.Text = CheckSql(txtKBez.Text, True)

        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        If txtDesc.Text = "" Then
            ' The description is empty after CheckSql. Controls are re-enabled, focus goes back to
            ' the field, and False keeps the dialog open.
            CtrlsEnabled = True
            BeepZ()
            xSetFocus(txtDesc, False)
            Exit Function
        End If

        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        Modified1 = (txtDesc.Text <> CStr(txtDesc.Tag))
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        Modified2 = (txtKBez.Text <> CStr(txtKBez.Tag))
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        Modified3 = (CStr(cbKomGeh.SelectedIndex) <> CStr(cbKomGeh.Tag))
        ' Modified is a fresh local and still False here, so this is just the OR of the three
        ' field flags.
        If Not Modified Then Modified = (Modified1 Or Modified2 Or Modified3)
        ' Nothing changed, so success is reported without writing. UpdInsDone stays False, which
        ' makes cmdOk_Click close the dialog.
        If Not Modified Then
            UpdateOrInsertReader = True
            Exit Function
        End If
        '-----------------
        tbl = "quadalin.Device_OtherData"
        Data = ""

        If Modified1 Then
            SqlT = "Beschreibung=" & EncloseOrNull(txtDesc.Text)
            Data = AddByComma1(Data, SqlT)
        End If
        If Modified2 Then
            SqlT = "KBez20=" & EncloseOrNull(txtKBez.Text)
            Data = AddByComma1(Data, SqlT)
        End If
        If Modified3 Then
            With cbKomGeh
                ' With no entry selected, nothing is added for the booking mode. If that was the
                ' only change, Data stays empty, no statement runs, and the method returns True
                ' with UpdInsDone False, so the dialog closes.
                If .SelectedIndex >= 0 Then
                    'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                    SqlT = "ZE_Buchung=" & VB6.GetItemData(cbKomGeh, .SelectedIndex)
                    Data = AddByComma1(Data, SqlT)
                End If
            End With
        End If

        If Data <> "" Then
            ' Only the first 20 characters of the operator name are kept; for example, a
            ' 25-character name loses its last 5. CreatedBy is reused by the insert below.
            CreatedBy = AddHk(Mid(bediener, 1, 20))
            SqlT = "LetzteAenderung_am=now(*),LetzteAenderung_von=" & CreatedBy
            Data = AddByComma1(Data, SqlT)
            '------------------
            SqlT = using2S("update # set # ", tbl, Data)
            SqlT = SqlT & WhereDeviceNr(DeviceNr)
            SqlT = SqlT & " and DeviceTyp=" & AddHk("43")
            SqlT = SqlT & " and LeserIdx=1"
            ' Err_Txt is built once here and passed to both the update and the insert.
            Err_Txt = LeserName50(DeviceNr, device.LeserNr, device.DeviceDesc, device.DeviceTyp.Value) & " : "
            'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
            Err_Txt = AddByComma(Err_Txt, Trim(frm1.Text))

            ' The insert below runs only when this call hands back NewDocu as True, so the update
            ' is always tried first.
            If Not SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, Err_Txt, SqlT, 100100, NewDocu, bediener, device.DeviceMndt, True) Then
                Exit Function
            End If

            If NewDocu Then
                ' The insert writes every field, not only the changed ones.
                SqlS = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,ZE_Buchung,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
                With cbKomGeh
                    If .SelectedIndex >= 0 Then
                        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
                        SqlT = VB6.GetItemData(cbKomGeh, .SelectedIndex)
                    Else
                        ' A new row without a selected booking mode stores 0.
                        SqlT = "0"
                    End If
                End With
                ' Values must follow the column order of SqlS above: number, type, serial, reader
                ' index, description, label, booking mode, timestamp, editor, Mandant. A new
                ' column has to be added in both lists at the same position.
                Data = DeviceNr & ","
                Data = Data & AddHk("43") & ","
                Data = Data & AddHk(str0(1, 8)) & ","
                Data = Data & "1" & ","
                Data = Data & EncloseOrNull(txtDesc.Text) & ","
                Data = Data & EncloseOrNull(txtKBez.Text) & ","
                Data = Data & SqlT & ","
                Data = Data & "now(*)," & CreatedBy & ","
                Data = Data & device.DeviceMndt
                '------------------
                SqlT = Format2(tbl, SqlS)
                SqlS = using2S("insert into # values (#)", SqlT, Data)

                If Not SQL_ExecInsertStatement(TBL_LESER, device.DeviceTyp.Value, Err_Txt, SqlS, 0, NewDocu, bediener, device.DeviceMndt, True) Then
                    Exit Function
                End If
            End If

            'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
            txtDesc.Tag = txtDesc.Text
            'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
            txtKBez.Tag = txtKBez.Text
            'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
            cbKomGeh.Tag = CStr(cbKomGeh.SelectedIndex)
            ' The Tags above now hold the saved values, so the next save compares against what was
            ' written. Tg1 joins type 43 with the same str0(1, 8) value that the insert stores as
            ' DeviceSerienNr.
            Tg1 = "43" & str0(1, 8)
            ' History is given a value built from the combo's list index, whereas ZE_Buchung in
            ' the row holds the entry's item data.
            ZE_Buchung = MaxI(cbKomGeh.SelectedIndex, 0)
            ' If history or change marking fails, False is returned even though the row and the
            ' Tags already hold the new values.
            If Not Write_DeviceHistory(Tg1, txtKBez.Text, txtDesc.Text, DeviceNr, ZE_Buchung, bediener, device.DeviceMndt, True) Then Exit Function
            If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(DeviceNr), "", bediener, -1, True) Then Exit Function
            '------------------
            UpdInsDone = True
        End If

        UpdateOrInsertReader = True
    End Function

    ''' <summary>
    ''' Disables the group box and both buttons while a save runs.
    ''' </summary>
    Private WriteOnly Property CtrlsEnabled() As Boolean
        Set(ByVal Value As Boolean)
            frm1.Enabled = Value
            cmdOk.Enabled = Value
            cmdEsc.Enabled = Value
        End Set
    End Property

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If MousePointer = 0 Then
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            ' cmdEsc carries DialogResult Cancel, which WinForms applies to the form before this
            ' handler runs; resetting it to None keeps the dialog open while a save is in
            ' progress.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        Dim Data As Boolean
        Dim UpdInsDone As Boolean

        ' MousePointer doubles as a busy flag, so a second click during a save is ignored.
        If MousePointer <> 0 Then
            Exit Sub
        End If
        MousePointer = 11

        CtrlsEnabled = False

        Data = UpdateOrInsertReader(UpdInsDone)
        ' After a real write, the dialog stays open and reloads the fields from the database,
        ' which also resets the Tags.
        If Data And UpdInsDone Then
            ' Pauses before re-reading the stored row.
            pause(1000)
            Get_AdditionalReader()
        End If

        CtrlsEnabled = True
        ' MousePointer must be back to 0 before the call below, otherwise cmdEsc_Click treats the
        ' form as busy and leaves the dialog open.
        MousePointer = 0

        If Data And Not UpdInsDone Then
            cmdEsc_Click(cmdEsc, New System.EventArgs())
        End If

    End Sub

    Private Sub conf_le2F_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' F1 opens help only without Shift, Ctrl or Alt. KeyPreview is on, so the form sees the
        ' key before the focused control does.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then

            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(Me.HelpContextID)
            End Select

        End If

    End Sub
    ''' <summary>
    ''' UnloadMode switches to ulUser only once the form is shown; during Load it is ulLoading.
    ''' </summary>
    Private Sub conf_le2F_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        '------------------------
        xSetFocus(txtDesc, False)
        '------------------------
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub conf_le2F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim xKomGeh As Boolean

        '--------------------------------------
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        '--------------------------------------
        Me.CenterToParent()
        '-------------------
        Me.Text = Format2(LG(1368), xDeviceTypen(valHexStrI(device.DeviceTyp2.Value)))
        Me.Icon = deviceF.Icon
        '--------------------------------------
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        DeviceKomGeh = (SearchIniString(ELS5_Inifile, "Settings", "Device_KomGeh", "@") = "1")
        ' DeviceNr is captured once here, and every read and write in this dialog uses this value.
        DeviceNr = device.DeviceNr
        '-------------------
        frm1.Text = " " + Format2(LG(494), LG(1368)) + " "
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        frm1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lblInfo.Text = ".........."
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        pic1.Image = els5F.imgLargeIcons.Images.Item(63)
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        lblDesc.Text = LG(120) & " :"
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        lblSNr.Text = LG(205) & " :"
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        lblKBez.Text = LG(226) & " :"
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        lblKomGeh.Text = LG(227) & " :"

        ' With EXTERN_KOMGEH set, the short label takes at most three digits. Otherwise it takes
        ' up to 20 characters of any kind, the same limit as the designer default.
        If EXTERN_KOMGEH Then
            'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
            txtKBez.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
            txtKBez.MaxLength = 3
        Else
            'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
            txtKBez.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
            txtKBez.MaxLength = 20
        End If

        lblSNr.Enabled = False
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtTyp.Enabled = False
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        txtSNr.Enabled = False

        ' When neither flag is on, the combo is hidden and empty. Its index then stays -1,
        ' Modified3 is always False, and an insert stores 0.
        xKomGeh = KOMGEH Or DeviceKomGeh
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        lblKomGeh.Visible = xKomGeh
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        cbKomGeh.Visible = xKomGeh

        ' The combo must be filled before Get_AdditionalReader runs, because the stored booking
        ' mode is matched against the item data of its entries.
        If xKomGeh Then Call Get_KomGeh_cb(cbKomGeh, DeviceKomGeh)

        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        cmdOk.Text = LG(97)
        'UPGRADE_WARNING: Untergeordneten Typ von hwnd berücksichtigen, um ein Standardmember auflösen zu können. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C1BBD98D-99C3-47CE-9303-A2ABF3BB6ADB"'
        cmdEsc.Text = LG(10)

        Get_AdditionalReader()

        ' F1 then requests help for context 0 unless a caller sets another value.
        HelpContextID = 0

    End Sub

    Private Sub conf_le2F_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '-------------------------------------
        If UnloadMode = 0 Then
            ' While busy, closing is refused in this mode.
            If MousePointer <> 0 Then
                eventArgs.Cancel = True
            Else
                'Code in "cmdEsc_Click"
            End If
        End If
        '-------------------------------------
    End Sub

    Private Sub conf_le2F_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
