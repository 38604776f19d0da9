''' <summary>
''' A dialog that shows the alarm selected in alarmviewF.lvEvents and lets the user edit and save
''' that alarm's text. Load sets the captions and clears the fields. Shown copies the selected row
''' into six labels and reads the stored date/time and text through alarmviewF.ReadAlarmFile. OK
''' writes the date/time and then the text back through alarmviewF.WriteAlarmFile, but only when the
''' text has changed. The MousePointer value doubles as a busy flag, so clicks and closing are
''' blocked while a save runs.
''' </summary>
Friend Class alarmtextF
    Inherits System.Windows.Forms.Form

    ' 5.6.2.0   14.11.14
    ' 5.6.2.3   In Funktion "cmdOk_Action": Aufruf von "alarmviewF.WriteAlarmFile" jetzt mit Argument "iAlarm"
    '                                         statt "Format(iAlarm, "00000")"


    Dim FrmMousePtr As Integer

    ''' <summary>
    ''' Keeps the code in FrmMousePtr and sets the matching cursor for 0, 11 or 13; any other value
    ''' raises error 5. A nonzero value means busy to cmdOk_Click and FormClosing.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0     '&H0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11     '&HB
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13     '&HD
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Clears the six labels, the text and its Tag, then closes the dialog with Cancel.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        'UPGRADE_WARNING: Die Untergrenze von Array lblAlarm hat sich von 1 auf 0 geändert. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AA9C-402C-AACD-CCE953EC5E8E"'
        Dim i As Short
        For i = 0 To 5
            lblAlarm(i).Text = ""
        Next i
        txtText.Text = ""
        txtText.Tag = ""
        ' 5.6.2.0
        DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' A click that arrives while a save is running is ignored.
        If MousePointer <> 0 Then Exit Sub   '4.06.32 busy
        MousePointer = 11
        Dim OK As Boolean
        OK = cmdOk_Action()
        MousePointer = 0
        If OK Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            ' 5.6.2.0
        Else
            ' A failed or rejected save keeps the dialog open so the user can correct the input.
            DialogResult = System.Windows.Forms.DialogResult.None
        End If

    End Sub
    ''' <summary>
    ''' Returns False on every early exit, because the return value is never set until the final
    ''' line.
    ''' </summary>
    Private Function cmdOk_Action() As Boolean

        'Zielvariable (iAlarm)
        Dim iAlarm As Integer

        Dim ALARMtext, ALARMdc As String
        Dim OK As Boolean
        iAlarm = valI(lblAlarm(5).Text)
        ' The alarm number is read from the sixth label, which Shown fills from subitem 5 of the
        ' selected row.
        If Not IsNumeric(lblAlarm(5).Text) Then Beep() : Exit Function

        ' Feststellen, ob Text evtl verändert wurde. Wenn verändert => speichern
        ALARMtext = Trim(txtText.Text)
        ' Blank or whitespace-only text is rejected with a beep and returns focus to the text box.
        If ALARMtext = "" Then
            Beep()
            txtText.Focus()
            Exit Function
        End If
        ' The Tag holds the text as loaded in Shown, so unchanged text skips both writes and still
        ' counts as success.
        If ALARMtext <> txtText.Tag.ToString Then  ' verändert
            ' For example, "A", CrLf, "B" (4 characters) becomes "A{CrLf}B" (8 characters); Shown
            ' reverses this on load.
            ALARMtext = Replace(ALARMtext, vbCrLf, "{CrLf}", 1, -1, CompareMethod.Text)  'Umwandeln "Enter" (1 Zeichen) in "{CrLf}" (6 Zeichen)
            ALARMdc = SelectNow(False)
            ' (1) Datum/Zeit schreiben
            OK = alarmviewF.WriteAlarmFile(iAlarm, "XxxDateTime", ALARMdc)  ' "XxxDateTime" & nachher "XxxText" => nur in Warteschleife-extern möglich
            ' If writing the date/time fails, the text is not written.
            If OK = False Then Exit Function
            ' (2) Text
            OK = alarmviewF.WriteAlarmFile(iAlarm, "XxxText", ALARMtext)  ' "XxxDateTime" & nachher "XxxText" => nur in Warteschleife-extern möglich
            If OK = False Then Exit Function

        End If

        ' Reached only when the text is unchanged or when both writes succeeded.
        cmdOk_Action = True

    End Function
    Private Sub alarmtextF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

        Dim index As Short
        Dim iAlarm As Integer
        Dim ALARMdt, XxxString As String
        Dim XxxText As String = ""

        ' With no selection, the labels and text stay as Load left them.
        If alarmviewF.lvEvents.SelectedItem Is Nothing Then Exit Sub
        With alarmviewF.lvEvents
            lblAlarm(0).Text = .SelectedItem.Text
            For index = 1 To 5
                lblAlarm(index).Text = .SelectedItem.SubItems(index).Text
            Next index
        End With

        iAlarm = valI(lblAlarm(5).Text)

        ' Gr-Format Datum/Zeit
        ALARMdt = alarmviewF.ReadAlarmFile(iAlarm, "XxxDateTime")  ' "XxxDateTime" & nachher "XxxText" => nur in Warteschleife-extern möglich
        ALARMdt = DateTimeDbToGr(ALARMdt)
        ' The template stored in lblText.Tag during Load is passed to Format2 together with the
        ' converted date.
        lblText.Text = Format2(lblText.Tag.ToString, ALARMdt) & " :"

        ' Alarmtext
        XxxString = alarmviewF.ReadAlarmFile(iAlarm, "XxxText")  ' "XxxDateTime" & nachher "XxxText" => nur in Warteschleife-extern möglich
        If XxxString <> "" Then XxxText = Replace(XxxString, "{CrLf}", vbCrLf, 1, -1, CompareMethod.Text)  'Umwandeln "{CrLf}" in "Enter"
        ' The original text is kept in Tag so cmdOk_Action can detect edits.
        txtText.Tag = XxxText
        txtText.Text = txtText.Tag.ToString  ' SoftKey "cmdEdit" simulieren

        ' fokus
        If XxxText = "" Then
            ' An empty text puts focus in the editor; otherwise focus goes to the cancel button.
            txtText.Focus()
        Else
            cmdEsc.Focus()
        End If
    End Sub


    Private Sub alarmtextF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim text1 As String
        Dim i As Short

        ' Windows-Default-Eigenschaften

        ' 5.6.2.0
        text1 = "ELS5 "
        text1 = text1 & lg(12)
        Text = text1

        With alarmviewF.lvEvents
            For i = 0 To 5
                ' Column captions come from the first six column headers of the list view, so it
                ' must have at least six columns.
                lblCol(i).Text = .ColumnHeaders(i).Text & " :"
            Next i
        End With
        For i = 0 To 5
            lblAlarm(i).Text = ""
        Next i
        ' Stores the template in Tag; Shown builds the visible label from it.
        lblText.Tag = lg(13)
        lblText.Text = ""
        txtText.Text = ""
        txtText.Height = CPixelsY(1695)
        ' 5.6.2.0
        cmdOk.Text = lg(14)
        ' 5.6.2.0
        cmdEsc.Text = lg(15)
    End Sub
    Private Sub alarmtextF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Closing is refused while the busy flag is set.
        If MousePointer <> 0 Then Beep() : e.Cancel = True : Exit Sub


    End Sub
    Private Sub alarmtextF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub
End Class
