' Shows the alarm row selected in alarmviewF.lvEvents and lets the user edit a note stored for it.
' Load captions the labels from the list's column headers. Shown copies the row, then reads the
' saved timestamp and text from the alarm file using the number in the sixth column. OK writes the
' text back only when it has changed. MousePointer doubles as a busy flag that blocks a second OK
' and blocks closing while a save runs.
Option Strict Off
Option Explicit On

Partial Friend Class alarmtextF
    Inherits System.Windows.Forms.Form


	'|=======================================================================
	'| Objekt-globale Variablen
	'| Dim - Wert hat nur in der aktuellen Prozedur Gueltigkeit
	'| Static  - Wert ist waehrend der gesamten Programmdauer gueltig
	'|=======================================================================
	Private FrmMousePtr As Integer
	'-----------------------------------------------------------------------
	'| Eigenschaft: MousePointer
	'| Liest:      -
	'| Schreibt:   FrmMousePtr
	'| Zeigt:      -
	'| Verzweigt:  -

	'| Zweck:      Schreibt Cursorform value
	'| Eingabe:    -
	'| Ausgabe:    err : MessageDialog
	'| Lokale Var:
	'| Global Var.: -
	'| Datum/Version: 27.07.99
	'| Änderungen: -
	'-----------------------------------------------------------------------
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
			' Only 0, 11 and 13 are accepted; any other value raises error 5 after FrmMousePtr is
			' already stored.
			Select Case FrmMousePtr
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

	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        For Var As Short = 0 To 5
            lblAlarm(Var).Text = ""
        Next
        txtText.Text = ""
        txtText.Tag = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub

	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' A non-zero pointer means a save is still running, so repeated clicks are ignored.
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11

        Dim OK As Boolean = cmdOk_Action()

        MousePointer = 0
        If OK = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' None keeps the dialog open after a failed save, so the user can correct the input.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Function cmdOk_Action() As Boolean
        ' The alarm number is read from the sixth column label, and a non-numeric value beeps and
        ' returns the default False.
        Dim Y As Integer = valI(lblAlarm(5).Text)
        If IsNumeric(lblAlarm(5).Text) = False Then
            Beep()
            Exit Function
        End If
        Dim T As String = Trim(txtText.Text)
        If T = "" Then
            Beep()
            txtText.Focus()
            Exit Function
        End If

        ' The Tag holds the text loaded in Shown, so an unchanged note writes nothing.
        If T <> txtText.Tag.ToString Then
            ' Line breaks are stored as a {CrLf} token, so "a" & vbCrLf & "b" becomes "a{CrLf}b";
            ' Shown reverses this.
            Dim TxtDb As String = Replace(T, vbCrLf, "{CrLf}", , , CompareMethod.Text)
            Dim Now As String = SelectNow(False)
            ' The timestamp is written before the text, and a failure at either step returns
            ' False.
            If Not alarmviewF.WriteAlarmFile(Y, "XxxDateTime", Now) Then Exit Function
            If Not alarmviewF.WriteAlarmFile(Y, "XxxText", TxtDb) Then Exit Function
        End If

        cmdOk_Action = True
    End Function

    Private Sub alarmtextF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Dim Masken As String = ""
        ' With no selection, the labels and text stay empty as Load left them.
        If alarmviewF.lvEvents.SelectedItem Is Nothing Then Exit Sub
        With alarmviewF.lvEvents
            lblAlarm(0).Text = .SelectedItem.Text
            For J As Short = 1 To 5
                ' Sub-items 1 to 5 fill the remaining labels; the fifth is the alarm number used
                ' as the file key.
                lblAlarm(J).Text = .SelectedItem.SubItems(J).Text
            Next
        End With

        Dim Y As Integer = valI(lblAlarm(5).Text)
        Dim DateTime As String = alarmviewF.ReadAlarmFile(Y, "XxxDateTime")
        Dim GrDateTime As String = DateTimeDbToGr(DateTime)
        ' lblText.Tag holds the caption template set in Load, into which the stored date is
        ' formatted.
        lblText.Text = Format2(lblText.Tag.ToString, GrDateTime) & " :"
        Dim Buff As String = alarmviewF.ReadAlarmFile(Y, "XxxText")
        If Buff <> "" Then
            Masken = Replace(Buff, "{CrLf}", vbCrLf, , , CompareMethod.Text)
        End If
        ' This keeps the original text as the baseline for the change check in cmdOk_Action.
        txtText.Tag = Masken
        txtText.Text = txtText.Tag.ToString
        ' An empty note puts the cursor in the text box; an existing one focuses Cancel instead.
        If Masken = "" Then
            txtText.Focus()
        Else
            cmdEsc.Focus()
        End If
    End Sub

    Private Sub alarmtextF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = "ELS5 " & ALARM1.lg(12)
        With alarmviewF.lvEvents
            For J As Short = 0 To 5
                lblCol(J).Text = .ColumnHeaders(J).Text & " :"
            Next
        End With
        For J As Short = 0 To 5
            lblAlarm(J).Text = ""
        Next
        lblText.Tag = ALARM1.lg(13)
        lblText.Text = ""
        txtText.Text = ""
        txtText.Height = CPixelsY(1695)
        cmdOk.Text = ALARM1.lg(14)
        cmdEsc.Text = ALARM1.lg(15)
    End Sub

	Private Sub alarmtextF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Closing is refused while MousePointer shows an OK action in progress.
		If MousePointer <> 0 Then
			Beep()
			e.Cancel = True
			Exit Sub
		End If
	End Sub

	Private Sub alarmtextF_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed

	End Sub
End Class
