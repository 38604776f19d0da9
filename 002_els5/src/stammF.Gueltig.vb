' Manages the lock flag and the validity period of a master record shown in this form, along with
' unloading and two form-level properties. SetGueltigFields splits the stored from and until
' values in ar(22) and ar(23) into date and time boxes and copies each shown text into its Tag.
' CheckGesperrtAndGueltig compares those Tags with the boxes so that cmdGUX is enabled only while
' nothing is edited. ActualizeGueltig rereads the lock flag and the period from the database and,
' on any difference, updates ar, the checkbox and the boxes, refreshes the lists of els5F and
' shows a message.
Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

#Region "klassenweite definitionen"

#End Region

    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub

    Public Sub Unload()

        ' Outside debug mode, an error in any cleanup step is skipped so the form still reaches
        ' Close.
        If DO_DEBUGMODE = False Then On Error Resume Next

        cbMandant.Items.Clear()

        lvZzone.Clear(False)

        LastStammTyp = ""

        LastTabIndex = TabStamm.SelectedIndex

        Valid_Picture = False

        UnloadNewFindLvF(f1(0))
        UnloadNewFindLvF(f1(1))
        UnloadNewFindLvF(f2)
        UnloadNewFindLvF(f3)

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload

        Me.Close()

    End Sub

#Region "zusatzeigenschaften"
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' Only codes 0, 11 and 13 map to a cursor; any other code raises error 5 after
            ' FormMousePtr has already been stored.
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
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property
#End Region

    Private Sub CheckGesperrtAndGueltig()

        Dim ch(4) As Boolean

        ' Nothing changes while Activating or Deactivating is set, or while cmdGUX.Tag is "0".
        If Not (Activating Or Deactivating) Then
            If CStr(cmdGUX.Tag) <> "0" Then
                ch(0) = (CStr(txtEdit(8).Tag) = txtEdit(8).Text)
                ch(1) = (CStr(txtEdit(9).Tag) = txtEdit(9).Text)
                ch(2) = (CStr(txtEdit(10).Tag) = txtEdit(10).Text)
                ch(3) = (CStr(txtEdit(11).Tag) = txtEdit(11).Text)
                ' The Tag holds the check state as numeric text, so "1" matches Checked.
                ch(4) = (CStr(chkGesperrt.Tag) = CStr(CInt(chkGesperrt.CheckState)))
                If ch(0) And ch(1) And ch(2) And ch(3) And ch(4) Then
                    cmdGUX.Enabled = True
                Else
                    cmdGUX.Enabled = False
                End If
            End If
        End If

    End Sub
    Private Sub SetGueltigFields()

        Dim d8 As String
        Dim e8 As Double
        Dim b8 As Double

        ' The converted text is split by position: its first 10 characters go to the date box and
        ' everything from character 12 goes to the time box.
        d8 = DateTimeDbToGr(ar(22))
        b8 = Date16ToDouble(d8)
        txtEdit(8).Text = Mid(d8, 1, 10)
        txtEdit(8).Tag = txtEdit(8).Text
        txtEdit(9).Text = Mid(d8, 12)
        txtEdit(9).Tag = txtEdit(9).Text

        d8 = DateTimeDbToGr(ar(23))
        e8 = Date16ToDouble(d8)
        txtEdit(10).Text = Mid(d8, 1, 10)
        txtEdit(10).Tag = txtEdit(10).Text
        txtEdit(11).Text = Mid(d8, 12)
        txtEdit(11).Tag = txtEdit(11).Text

        ' The current time is zero-padded to four digits, so 930 is appended as "0930" after the
        ' date number.
        Dim heute As Double = valD(CStr(DateToInteger()) & str0(TimeToInteger(), 4))

        ' The bounds are inclusive, so a record is still valid at exactly its from or until value.
        gueltig = (b8 <= heute) And (e8 >= heute)

        ' The picture follows the current validity, so it is hidden again once validity
        ' returns.
        picNichtGueltig.Visible = Not gueltig

        ' A checked box always locks the record and shows picGesperrt, and nothing here hides
        ' picGesperrt again.
        If chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked Then
            picGesperrt.Visible = True
            SperrStatus0 = True
        Else
            SperrStatus0 = Not gueltig
            If SperrStatus0 Then SperrStatus0 = Not (ELSLINE_ONLINE2) 'nur bei ELS-line offline sperren
        End If

    End Sub
    Private Sub ActualizeGueltig()

        Dim tabelle As String = "quadalin.Stamms"
        Dim feld As String
        Dim where As String = WhereStammNr(StammNr)
        feld = "gesperrt"
        Dim cgesperrt As String
        Dim gueltigvon As String
        Dim gueltigbis As String
        Dim fehler As Boolean

        ' Each field is read only if the previous read succeeded, so any read error leaves ar and
        ' the form unchanged.
        cgesperrt = Get_Field(tabelle, feld, where, fehler, False)
        If Not fehler Then
            feld = "Gueltig_von"
            gueltigvon = Get_Field(tabelle, feld, where, fehler, False)
            If Not fehler Then
                feld = "Gueltig_bis"
                gueltigbis = Get_Field(tabelle, feld, where, fehler, False)
                If Not fehler Then
                    ' Only the first 16 characters of each date are compared, so differences after
                    ' them do not count as a change.
                    Dim gefunden As Boolean = (cgesperrt = ar(21))
                    If gefunden Then gefunden = (Microsoft.VisualBasic.Left(gueltigvon, 16) = Microsoft.VisualBasic.Left(ar(22), 16))
                    If gefunden Then gefunden = (Microsoft.VisualBasic.Left(gueltigbis, 16) = Microsoft.VisualBasic.Left(ar(23), 16))
                    If Not gefunden Then
                        ar(21) = cgesperrt
                        ar(22) = gueltigvon
                        ar(23) = gueltigbis
                        ' CheckGesperrtAndGueltig returns without effect while Activating is true.
                        Activating = True
                        If ar(21) = "1" Then
                            chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked
                        Else
                            chkGesperrt.CheckState = System.Windows.Forms.CheckState.Unchecked
                        End If
                        Activating = False
                        ' The fields are set first so that their Tags match the new values, and
                        ' the button check that follows then finds nothing edited.
                        SetGueltigFields()
                        CheckGesperrtAndGueltig()
                        Refresh_Stamm_lv12(My.Forms.els5F.lv1.SelectedItem, My.Forms.els5F.lv2.SelectedItem, StammNr, False)
                        MsgBox1(LG(1359) & Space(10), MsgBoxStyle.Information, "")
                    End If
                End If
            End If
        End If

    End Sub

End Class
