' Handles the group assignment, the transponder program check, the list shortcut keys and the
' final save of the person form. Group rows move between _lvGroup_0 and _lvGroup_1, and GRUPPE1
' updates the rights view on each move. Each row keeps its Tag wherever it goes, so cmdOkX_Click
' can later tell which rows need an insert or a delete. cmdOk_Click uses the shared cm flag to
' guard cmdOkX_Click. cmdOkX_Click writes all changes without committing, then commits once at the
' end or rolls back at Err_.
Imports cyvilor.ctrl_lv
Imports System.Windows.Forms.ListView
Imports System.Math

Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reentry guard for cmdOk_Click: it is True while cmdOkX_Click runs, so a second OK during the
    ''' save is ignored.
    ''' </summary>
    Dim cm As Boolean

    Private Sub cmdFkt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFkt.Click

        MousePointer = MousePointerConstants.vbHourglass
        xSetFocus(Me.cmdEsc)
        cmdFkt.Enabled = False

        ' The current text of field 4 reaches funktionF through its Tag before the dialog opens.
        funktionF.Tag = txtEdit(4).Text

        DoEvents()
        Dim res As System.Windows.Forms.DialogResult = funktionF.ShowDialog()
        DoEvents()

        If res = Windows.Forms.DialogResult.OK Then
            With funktionF
                ' On OK, the entry selected in funktionF's lstFound replaces field 4.
                txtEdit(4).Text = .lstFound.List(.lstFound.ListIndex)
            End With
        End If

        cmdFkt.Enabled = True
        xSetFocus(txtEdit(4))
        MousePointer = MousePointerConstants.vbDefault

    End Sub

    ''' <summary>
    ''' Index 0 moves the selected rows of list 0 into list 1, and Index 1 moves the selected rows
    ''' of list 1 back into list 0.
    ''' </summary>
    Private Sub cmdGrpZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGrpZuo.Click

        Dim Index As Short = Me.cmdGrpZuo.GetIndex(eventSender)
        Dim i As Integer
        Dim emptyLV As Boolean

        ' ZuoErr is True only when nothing was selected, so code calling this handler, such as a
        ' paste, can tell that it did nothing.
        ZuoErr = False
        ' While the hourglass shows, a click is refused with a beep unless a paste is running.
        If (ExecutingPaste = False) And (MousePointer <> MousePointerConstants.vbDefault) Then BeepZ() : Exit Sub

        ' With no selection, the form shows tab page 1 and a message for that list, then focuses
        ' the list.
        If CType(lvGroup(Index), cyvilor.ctrl_lv).SelectCount = 0 Then
            TabStamm.SelectedTab = _TabStamm_TabPage1
            If Index = 0 Then
                MsgBox1(LG(894), MsgBoxStyle.Information, "")
            Else
                MsgBox1(LG(895), MsgBoxStyle.Information, "")
            End If
            xSetFocus(lvGroup(Index), False)
            ZuoErr = True
            Exit Sub
        End If

        cmdCopy.Enabled = False
        cmdPaste.Enabled = False
        cmdForm01.Enabled = False
        cmdHTSPrgChk.Enabled = False

        MousePointer = MousePointerConstants.vbHourglass

        If Index = 0 Then
            Dim lviNew As ListViewItem

            ' Any sort key on the target list is cleared before rows are appended.
            If (_lvGroup_1.SortKey >= 0) Then _lvGroup_1.SortKey = -1

            With lvGroup(Index)
                i = 1
                ' i is a 1-based position that advances only past kept rows, because RemoveAt
                ' shifts the next row into the same slot. With A selected and B not: at i=1 A is
                ' removed and B moves to position 1, so i stays 1; B is kept, i becomes 2 and the
                ' loop ends with Count 1.
                While i <= .Items.Count
                    itmGr = Me.lvGroup(Index).Items(i - 1)
                    If itmGr.Selected Then

                        ' If GRUPPE1 refuses a group, the loop stops, and the rows moved before it
                        ' stay moved.
                        If GRUPPE1.Insert_Gruppen_Rechte_f(valI(itmGr.SubItems(1).Text, False)) = False Then _
                         Exit While
                        lviNew = _lvGroup_1.ListItems.Add(itmGr.Text, ICON_GRUPPE)
                        With lviNew
                            .SubItems.Add(itmGr.SubItems(1).Text)
                            .SubItems.Add(itmGr.SubItems(2).Text)
                            ' The Tag travels with the row, so the save still knows whether the
                            ' row was loaded or moved in.
                            .Tag = itmGr.Tag
                            xSetFocused(lviNew, True)
                        End With
                        .Items.RemoveAt(itmGr.Index)
                        ' emptyLV is set as soon as any row has moved.
                        emptyLV = True
                    Else : i = i + 1
                    End If

                End While

            End With

        Else
            Dim lviNew As ListViewItem

            If (_lvGroup_0.SortKey >= 0) Then _lvGroup_0.SortKey = -1

            With lvGroup(Index)
                i = 1
                While i <= .Items.Count
                    itmGr = .Items(i - 1)
                    If itmGr.Selected Then
                        ' Removal goes through Delete_Gruppen_Rechte_f for this StammNr before the
                        ' row leaves list 1.
                        If GRUPPE1.Delete_Gruppen_Rechte_f(StammNr, valI(itmGr.SubItems(1).Text, False)) = False Then _
                         Exit While
                        lviNew = _lvGroup_0.ListItems.Add(itmGr.Text, ICON_GRUPPE_NZUO)
                        With lviNew
                            .SubItems.Add(itmGr.SubItems(1).Text)
                            .SubItems.Add(itmGr.SubItems(2).Text)
                            .Tag = itmGr.Tag
                            xSetFocused(lviNew, True)
                        End With
                        .Items.RemoveAt(itmGr.Index)
                        emptyLV = True
                    Else : i = i + 1
                    End If
                End While
            End With

        End If

        ' After rows leave list 1, every remaining list 1 row with Tag "0" is passed to
        ' Insert_Gruppen_Rechte_f again; the pass stops at the first failure.
        If emptyLV Then
            If Index = 1 Then
                With lvGroup(Index)
                    For i = 0 To .Items.Count - 1
                        itmGr = .Items(i)
                        If CStr(itmGr.Tag) = "0" Then _
                         If GRUPPE1.Insert_Gruppen_Rechte_f(valI(itmGr.SubItems(1).Text, False)) = False Then _
                         Exit For
                    Next
                End With
            End If


            ' Focus goes to the opposite list, except during a paste.
            If ExecutingPaste = False Then
                If Index = 0 Then
                    xSetFocus(Me.lvGroup(1), False)
                Else
                    xSetFocus(Me.lvGroup(0), False)
                End If
            End If


            ' If the rights list is enabled, the zone and rights lists get the &HC0FFFF colour,
            ' their assign buttons are disabled and their selections are cleared.
            If CType(lvRechte, System.Windows.Forms.Control).Enabled Then
                CType(lvZzone, System.Windows.Forms.ListView).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(&HC0FFFF))
                CType(lvRechte, System.Windows.Forms.ListView).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(&HC0FFFF))

                Me.cmdZzoneZuo.Enabled = False
                Me.cmdSBitsZuo.Enabled = False
                Me.cmdABZuo.Enabled = False
                lvRechte.UnSelectAll()
                lvZzone.UnSelectAll()
            End If

        End If

        ' Each button is enabled only while its source list has rows.
        Me.cmdGrpZuo(0).Enabled = _lvGroup_0.Count > 0
        Me.cmdGrpZuo(1).Enabled = _lvGroup_1.Count > 0

        ' During a paste the hourglass is left in place.
        If ExecutingPaste = False Then
            MousePointer = MousePointerConstants.vbDefault
        End If

    End Sub

    Private Sub cmdHTSPrgChk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHTSPrgChk.Click

        Dim txt As String
        Dim r As Integer

        txt = ""
        MousePointer = MousePointerConstants.vbHourglass
        xSetFocus(cmdEsc, False)
        cmdHTSPrgChk.Enabled = False

        ' HitagSTrsProgCheck returns its text in txt and a code in r. A code of 0 shows the text
        ' as information, a negative code shows it as a warning, and a positive code writes it to
        ' a file. If the call itself returns False, nothing is shown.
        If GRUPPE1.HitagSTrsProgCheck(StammNr, True, txt, r) Then
            If r = 0 Then
                MsgBox1(txt, MsgBoxStyle.Information, "")
            ElseIf r < 0 Then
                MsgBox1(txt, MsgBoxStyle.Exclamation, "")
            Else

                Dim FileNam As String
                ' The file name starts with the session id, so each session writes its own file in
                ' the current directory.
                FileNam = TS_SESSION_ID & "HitagSTrsProgCheck.txt"

                Try
                    Dim f As Integer
                    f = FreeFile()

                    FileOpen(f, FileNam, OpenMode.Output)
                    Print(f, txt)
                    FileClose(f)

                    StartProgramm(Me, "Notepad.exe", " " & FileNam, True)

                    ' Waits 1000 ms after starting Notepad before the button is re-enabled.
                    pause(1000)

                Catch ex As System.Exception
                    ' A write or start failure shows the file name together with the exception
                    ' message.
                    MsgBox1(FileNam & vbCrLf & "(" & ex.Message & ")", MsgBoxStyle.Exclamation, "")
                End Try

            End If
        End If

        cmdHTSPrgChk.Enabled = True
        xSetFocus(Me.cmdHTSPrgChk, False)
        MousePointer = MousePointerConstants.vbDefault

    End Sub

    Private Sub cmdGrpZuo_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdGrpZuo.KeyDown

        Dim Index As Short = Me.cmdGrpZuo.GetIndex(eventSender)
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer

        ' Keys pressed with Shift, Ctrl or Alt are ignored. Other keys are forwarded to the list
        ' handlers, so Insert and Delete work on the buttons as well; Shift is forwarded as 0.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then
            Exit Sub
        ElseIf Index = 0 Then
            _lvGroup_0_KeyDownX(KeyCode, Shift)
        Else
            _lvGroup_1_KeyDownX(KeyCode, Shift)
        End If

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        If Not cm Then
            cm = True

            ' The selected tab is remembered before the save runs.
            LastTabIndex = TabStamm.SelectedIndex
            cmdOkX_Click()

            cm = False
        End If
    End Sub

    ''' <summary>VB6 "Load stammF": runs the form's Load, so the forms that read its lists find their columns.</summary>
    Public Sub LoadForm()
        ' CreateControl runs first when no handle exists, so Load runs on created controls.
        If Not IsHandleCreated Then CreateControl()
        stammF_Load(Me, EventArgs.Empty)
    End Sub

    Private Sub TabStamm_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabStamm.SelectedIndexChanged
        ' The rights page takes the focus on its list.
        If TabStamm.SelectedTab Is _TabStamm_TabPage2 AndAlso lvRechte.Enabled Then xSetFocus(lvRechte, False)
    End Sub

    Private Sub lvRechte_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lvRechte.KeyDownX
        If KeyCode = 45 AndAlso cmdZzoneZuo.Enabled Then cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs()) 'Insert
    End Sub

    ' Insert moves the selection of list 0 to list 1, Del takes it back, as in gruppeF.
    Private Sub _lvGroup_0_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGroup_0.KeyDownX
        ' Both lists share this mapping, so Delete pressed in list 0 removes list 1's selection,
        ' and Insert pressed in list 1 moves list 0's selection. Each key acts only while its
        ' button is enabled.
        Select Case KeyCode
            Case 45 : If cmdGrpZuo(0).Enabled Then cmdGrpZuo_Click(cmdGrpZuo(0), New System.EventArgs())
            Case 46 : If cmdGrpZuo(1).Enabled Then cmdGrpZuo_Click(cmdGrpZuo(1), New System.EventArgs())
        End Select
    End Sub
    Private Sub _lvGroup_1_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGroup_1.KeyDownX
        _lvGroup_0_KeyDownX(KeyCode, Shift)
    End Sub

    ''' <summary>
    ''' Saves the person: a new one through Insert_Stamm_Dummy, then every field of the form that
    ''' differs from ar (the row shown) through Update_StammFeldX, the groups, rights and picture
    ''' that the lists and picUser show; one commit at the end.
    ''' </summary>
    Private Sub cmdOkX_Click()
        Dim guVon As String = "", guBis As String = ""
        Dim kbzr, tSNr, x As String
        Dim i, nr, mndt As Integer
        Dim gu, dbErr, done As Boolean
        ' xfield names the database column and xidx gives its position in ar. For example, i=5
        ' pairs "KartenNr" with ar(7) and takes its value from txtEdit(6).
        Dim xfield() As String = {"Name", "Vorname", "Feld1", "Feld2", "Feld3", "KartenNr", "Gueltig_von", "Gueltig_bis", "gesperrt", "Bemerkung"}
        Dim xidx() As Integer = {8, 9, 10, 11, 12, 7, 22, 23, 21, 36}
        ' Fields 1 to 6 are trimmed, passed through CheckSql and written back before anything is
        ' compared.
        For i = 1 To 6
            txtEdit(i).Text = CheckSql(Trim(txtEdit(i).Text), True)
        Next i
        If txtEdit(1).Text = "" Then BeepZ() : TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(1), False) : Exit Sub
        ' GueltigCheck fills guVon and guBis; if it fails, the save stops before anything is
        ' written.
        If Not GueltigCheck(guVon, guBis, True) Then Exit Sub
        Me.MousePointer = 11
        If CStr(Me.Tag) = "insert" Then
            kbzr = txtEdit(6).Text : tSNr = AddHk(ar(5))
            If Not Insert_Stamm_Dummy(valI(ar(26), False), ar(2), AddHk(ar(4)), tSNr, txtEdit(1).Text, txtEdit(2).Text, txtEdit(3).Text, txtEdit(4).Text, txtEdit(5).Text, kbzr, bediener, StammMandant, StammNr, False) Then GoTo Err_
            stamm.StammNr = StammNr
            ' After an insert, ar is set to the values just inserted, so the loop below skips
            ' them. For example, Name from txtEdit(1) equals ar(8), so it is not written.
            For i = 8 To 12 : ar(i) = txtEdit(i - 7).Text : Next i
            ar(7) = kbzr : ar(21) = "0" : ar(36) = ""
        End If
        For i = 0 To UBound(xfield)
            Select Case i
                Case 0 To 5 : x = txtEdit(i + 1).Text
                Case 6 : x = guVon
                Case 7 : x = guBis
                ' CInt(True) is -1, so Abs turns the checkbox state into "1" or "0".
                Case 8 : x = CStr(Math.Abs(CInt(chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked)))
                Case Else : x = CheckSql(txtBemerk.Text, True)
            End Select
            ' Dates are compared as shown, so the database's own date form counts as unchanged.
            If (i = 6 Or i = 7) AndAlso DateTimeDbToGr(x) <> DateTimeDbToGr(ar(xidx(i))) OrElse Not (i = 6 Or i = 7) AndAlso x <> ar(xidx(i)) Then
                ' An empty value is written as "null". The log text takes the form old -> new.
                If Not Update_StammFeldX(StammNr, xfield(i), IIf(x = "", "null", x), using2S("# -> #", ar(xidx(i)), x), bediener, False) Then GoTo Err_
                ' ar takes the stored value, so a later pass compares against what is now in the
                ' database.
                ar(xidx(i)) = x
            End If
        Next i
        ' The Extension Participation box of a PRO key (0C) in indexed or intelligent mode, when
        ' changed: stored and told to the devices (ZU), as optionstammF does it.
        If stamm.TransponderTyp.Value = "0C" And (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) AndAlso chkExtensionParticipation.Checked <> ExtensionParticipation_OldValue Then
            x = CStr(Math.Abs(CInt(chkExtensionParticipation.Checked)))
            If Not Update_StammFeldX(StammNr, "ExtensionParticipation", x, Translate("Extension Participation") & "=" & x, bediener, False) Then GoTo Err_
            Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)
        End If
        ' The groups as the lists show them: Tag "0" moved in, "1" loaded (Get_Gruppen_Rechte_All).
        For i = 0 To _lvGroup_1.Count - 1
            itmGr = _lvGroup_1.Items(i)
            ' Only rows moved into list 1 (Tag "0") are inserted, and only loaded rows now in list
            ' 0 (Tag "1") are deleted. Rows whose Tag matches their list cause no write.
            If CStr(itmGr.Tag) = "0" AndAlso Not Insert_Gruppen_Zuordnung(StammNr, valI(itmGr.SubItems(1).Text, False), bediener, False) Then GoTo Err_
        Next i
        For i = 0 To _lvGroup_0.Count - 1
            itmGr = _lvGroup_0.Items(i)
            If CStr(itmGr.Tag) = "1" AndAlso Not Delete_Gruppen_Zuordnung(StammNr, valI(itmGr.SubItems(1).Text, False), False) Then GoTo Err_
        Next i
        ' The rights: the Tag holds the zone loaded, column 3 the zone shown ("---" none); a valid
        ' person's devices are told (ZU), as granteditF has the rights functions do it.
        gu = Check_Stamm_Gueltig(StammNr, dbErr)
        If dbErr Then GoTo Err_
        For i = 0 To lvRechte.Count - 1
            itmDx = lvRechte.Items(i)
            x = itmDx.SubItems(3).Text
            ' Rows whose shown zone still equals the loaded zone are skipped.
            If x <> CStr(itmDx.Tag) Then
                nr = valI(itmDx.SubItems(1).Text, False)
                ' The device's mandant is looked up for each changed row and passed to the rights
                ' call.
                mndt = Get_Device_Mandant(nr, dbErr)
                If dbErr Then GoTo Err_
                If x = "---" Then
                    If Not Delete_Device_Rechte(StammNr, nr, bediener, mndt, False, gu, True, False, done) Then GoTo Err_
                ElseIf Not Insert_Device_Rechte(StammNr, nr, valI(x, False), bediener, mndt, False, True, gu, False, done, done) Then
                    GoTo Err_
                End If
            End If
        Next i
        ' Records that this bediener changed the person.
        If Not Update_StammAenderung(StammNr, bediener, False) Then GoTo Err_
        ' The picture: a new one (file or "clipboard") or "-" deleted; Insert_PicUser commits.
        If CStr(picUser.Tag) <> "" AndAlso Not Insert_PicUser(StammNr, CStr(picUser.Tag), StammMandant, False) Then GoTo Err_
        ' Only this Commit makes the writes above permanent; if it fails, the code also jumps to
        ' Err_.
        If Not Commit() Then GoTo Err_
        Me.MousePointer = 0
        Me.Tag = "ok"
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        ' Setting DialogResult closes the modal form with OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
Err_:
        ' Every failed call above lands here. The writes since the last commit are rolled back,
        ' DialogResult stays unset and the form stays open.
        Rollback()
        Me.MousePointer = 0
    End Sub

End Class
