''' <summary>
''' A dialog that edits one modem device's dial prefix, dial number, dialing weekdays and dialing
''' hours, and writes only the changed values back to the database. Load fills the captions once.
''' Shown reads the modem number from Tag, loads the record through Prepare_Modem and sets the boxes
''' from the stored flag strings. OK compares the edited values with the loaded ones, runs one
''' logged update for the changed columns plus the change stamp, and closes with OK. UnloadMode
''' records how the form was closed, and FormLoaded keeps the setup to a single run.
''' </summary>
Friend Class modemparaF
    Inherits System.Windows.Forms.Form
    Private xModem As CONSTS.ModemType
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private ModemNr As Integer
    Private FormMousePtr As Integer
    Private FormLoaded As Boolean
    '
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Nr As Integer)
            FormMousePtr = Nr
            ' Only cursor codes 0, 11 and 13 are accepted; any other value raises runtime error 5.
            Select Case FormMousePtr
                Case 0  ' Standard Mauszeiger
                    Me.Cursor = Cursors.Default

                Case 11  ' Programmfreigabe
                    Me.Cursor = Cursors.WaitCursor

                Case 13  ' Hintergrundberechnung
                    Me.Cursor = Cursors.AppStarting

                Case Else
                    Err.Raise(5)

            End Select
        End Set
    End Property

    Public Sub Unload()
        ' Closing is skipped when the form was never loaded, so calling this on an unshown form
        ' does nothing.
        If FormLoaded Then
            UnloadMode = UnloadModeEnum.ulUnload
            Me.Close()
        End If
    End Sub
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' Note: Edits have already been checked by focus
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim SQLschema, SQLstm, SQLset, SQLwhere, LogText, HelpS, ChApH, ChApT, UpdatedS As String
        Dim SQLstmU01, SQLstmU02, SQLstmU03, SQLstmU04 As Boolean
        Dim i As Short
        Dim erg As Boolean
        '
        ' Note: Edits have already been checked by focus
        For i = 0 To 1
            ' The trimmed text is written back, so both the change test and the stored value use
            ' it; an empty field beeps, takes focus and keeps the dialog open.
            HelpS = Trim(txtPara(i).Text)
            txtPara(i).Text = HelpS
            If HelpS = "" Then
                BeepZ()
                xSetFocus(txtPara(i), False)
                Exit Sub
            End If
        Next
        ' Update modem
        SQLstmU01 = (txtPara(0).Text <> xModem.DialPrefix)
        SQLstmU02 = (txtPara(1).Text <> xModem.DialNumber)
        ' Dial Days
        ChApH = StringS("0", 16)
        For i = 1 To 7
            If chkDay(i - 1).CheckState = System.Windows.Forms.CheckState.Checked Then Mid(ChApH, i, 1) = "1"
        Next
        SQLstmU03 = (ChApH <> xModem.DialDays.Value)
        ' Dial Times
        ChApT = StringS("0", 256)
        For i = 1 To 24
            If chkTime(i - 1).CheckState = System.Windows.Forms.CheckState.Checked Then Mid(ChApT, i, 1) = "1"
        Next
        SQLstmU04 = (ChApT <> xModem.DialTimes.Value)

        ' Update modem
        If Not (SQLstmU01 Or SQLstmU02 Or SQLstmU03 Or SQLstmU04) Then
            ' Nothing changed, so the dialog closes as Cancel and nothing is written to the
            ' database.
            UnloadMode = UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        ' SQLupdate
        MousePointer = 11
        SQLschema = "quadalin.Devices"
        SQLstm = using1S("update # ", SQLschema)
        ' Each changed column adds "column=value,"; the change stamp is always appended last
        ' without a comma, so the set list never ends in a stray comma.
        SQLset = ""
        ' The log starts with the device description; prefix and number changes log old and new
        ' values, while day and time changes log only a fixed text.
        LogText = LeserName50(ModemNr, "", xModem.DeviceDesc, xModem.DeviceTyp) & " : "

        ' Dial Prefix
        If SQLstmU01 Then
            UpdatedS = StringToDbHex(txtPara(0).Text)
            SQLset = SQLset & "DX_C1=" & UpdatedS & ","
            LogText = AddByComma(LogText, using2S("# -> #", xModem.DialPrefix, UpdatedS))
        End If

        ' Dial Number
        If SQLstmU02 Then
            UpdatedS = StringToDbHex(txtPara(1).Text)
            SQLset = SQLset & "DX_C2=" & UpdatedS & ","
            LogText = AddByComma(LogText, using2S("# -> #", xModem.DialNumber, UpdatedS))
        End If

        ' Dial Days
        If SQLstmU03 Then
            SQLset = SQLset & "SP_EreigLogs=" & AddHk(ChApH) & ","
            LogText = AddByComma(LogText, LG(820))
        End If

        ' Dial Times
        If SQLstmU04 Then
            SQLset = SQLset & "SP_Ereignis=" & AddHk(ChApT) & ","
            LogText = AddByComma(LogText, LG(821))
        End If

        ' Update Tabelle
        SQLset = SQLset & "letzteaenderung_am=now(*),"
        SQLset = SQLset & using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))
        ' For modem 7 this yields "update quadalin.Devices set ...,letzteaenderung_von='name'
        ' where devicenr=7".
        SQLwhere = using2S("set # where devicenr=#", SQLset, CStr(ModemNr))
        SQLstm = SQLstm & SQLwhere

        ' Update device (wo aktiv)
        erg = SQL_ExecUpdateStatement(TBL_LESER, "", LogText, SQLstm, 0, Nothing, bediener, xModem.MandantNr, True)
        ' If the update fails, the dialog stays open with the normal cursor so the user can retry
        ' or cancel.
        If Not erg Then
            MousePointer = 0
            Exit Sub
        End If
        ' A new dial number is also copied into the open device form's edit field 3.
        If SQLstmU02 Then deviceF.txtEdit(3).Text = txtPara(1).Text
        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
    End Sub

    Private Sub modemparaF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                ' F1 opens help context 4220, but only when Shift, Ctrl and Alt are all up.
                Case Keys.F1 : Call els5F.ShowHelpContextID(4220)
            End Select
        End If
    End Sub

    Private Sub modemparaF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim i As Short
        '
        MousePointer = 11
        ' The caller passes the modem number in Tag; if the record cannot be loaded, the dialog
        ' closes with Abort.
        ModemNr = valI(CStr(Me.Tag), False)
        xModem = New CONSTS.ModemType
        xModem.Initialize() ' Preseed structure
        If Not Prepare_Modem(xModem, ModemNr, False) Then
            UnloadMode = UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        ' Pre-paint Contents
        txtPara(0).Text = xModem.DialPrefix
        txtPara(1).Text = xModem.DialNumber
        ' Dial Days
        For i = 1 To 7
            ' Character i of the stored day string sets chkDay(i - 1); the same mapping, with 24
            ' positions, is used for the hours below.
            chkDay(i - 1).CheckState = CCheckBoxState(CBoolToAbsI(Mid(xModem.DialDays.Value, i, 1) = "1"))
        Next
        ' Dial Times
        For i = 1 To 24
            chkTime(i - 1).CheckState = CCheckBoxState(CBoolToAbsI(Mid(xModem.DialTimes.Value, i, 1) = "1"))
        Next
        ' An empty prefix is shown as a default command. Because that now differs from the stored
        ' empty value, pressing OK saves it.
        If xModem.DialPrefix = "" Then
            txtPara(0).Text = "at x3 dt 0,,,"
            txtPara(1).Focus()
        Else
            txtPara(0).Focus()
        End If
        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub modemparaF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' FormLoaded stops a repeated Load from redoing the captions. Disposed clears the flag.
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = UnloadModeEnum.ulLoading
            Me.CenterToParent()
            Me.Text = LG(822) & " ..."
            Frame1.Text = LG(823) & " ..."
            lblPara(0).Text = LG(824) & " :"
            lblPara(1).Text = LG(825) & " :"
            ' Frame prüfen....
            Frame2.Text = LG(826) & " ..."
            ' The second frame is enabled only when bit value 2 is set in OPTIONEN.
            Frame2.Enabled = (OPTIONEN And 2) = 2
            For i As Short = 0 To 23
                ' Each hour box gets the caption LG(827) with the hour i, formatted by strSpace,
                ' followed by ":00".
                chkTime(i).Text = using1S(LG(827), strSpace(i, 2) & ":00")
            Next
            chkDay(0).Text = LG(126) ' So
            chkDay(1).Text = LG(127) ' Mo
            chkDay(2).Text = LG(128) ' Di
            chkDay(3).Text = LG(129) ' Mi
            chkDay(4).Text = LG(130) ' Do
            chkDay(5).Text = LG(131) ' Fr
            chkDay(6).Text = LG(132) ' Sa
            ' Clear contents
            txtPara(0).Text = ""
            txtPara(1).Text = ""
            cmdOK.Text = LG(97)
            cmdEsc.Text = LG(10)
        End If
    End Sub

    Private Sub modemparaF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
End Class
