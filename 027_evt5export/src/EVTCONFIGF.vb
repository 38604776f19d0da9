' Configuration dialog for the event export. On load it sets the captions from EVTEXPORT1.lg texts
' and reads the oldest and newest rows of quadalin.Ereignisse to show the stored date range. It
' then fills the month and maximum-event lists, preselecting the values held in EVTEXPORT1. Each
' month choice asks the database for the matching cutoff date, using syntax for the active
' database kind. OK checks the optional auto-run time, stores it in txtAutoTime.Tag and sets
' DialogResult. The form itself writes no other setting back.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class evtconfigF
	Inherits System.Windows.Forms.Form
	'--	name:						evtconfigF
	'--	purpose:					Callcenter-Event-Export Configuration
	'--	function:					config Event-Export
	'--	date/version history:		2008.12.04/5.3.0
	'--------------------------------------------------------------
	'--	name:						evtconfigf
	'--	purpose:				Callcenter-Event-Export Configuration
	'--	function:				config Event-Export
	'--	name:					$Workfile:evtconfigf.frm$
	'--	date:					$Date:9.11.06 9:51$
	'--	version history:		$Revision:1.1$
	'--							$Log: evtconfigf.frm $
	'--- --------------------------------------------------------------------------------------------------


	'--- --------------------------------------------------------------------------------------------------
	Private Sub Fill_MonthsList()

		Dim i, ListNr As Integer

		With cbMonths
			.Items.Clear()
			' Offers 0 to 24 months, and each item's data equals its number. If MaxListMonths is
			' outside that range, no item matches and index 3 (3 months) is chosen.
			For i = 0 To 24
				ListNr = .Items.Add(New VB6.ListBoxItem(CStr(i), i))
				If i = EVTEXPORT1.MaxListMonths Then
					' Changing SelectedIndex raises cbMonths_SelectedIndexChanged, so the
					' cutoff-date label is filled as a side effect of filling the list.
					.SelectedIndex = ListNr
				End If
			Next 
			If .SelectedIndex = -1 Then
				.SelectedIndex = 3
			End If
		End With

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Sub Fill_MaxEvents()

		Dim i, ListIndex As Integer

		With cbMaxEvents
			.Items.Clear()
			' Four choices: 250000, 500000, 750000 and 1000000. The fallback index 1 therefore
			' means 500000 when MaxEvtEvents matches none of them.
			For i = 250000 To 1000000 Step 250000

				ListIndex = .Items.Add(New VB6.ListBoxItem(CStr(i), i))
				If i = EVTEXPORT1.MaxEvtEvents Then
					.SelectedIndex = ListIndex
				End If

			Next 
			If .SelectedIndex = -1 Then
				.SelectedIndex = 1
			End If
		End With

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Function ElsEventsGetMinMax() As Boolean
		Dim error_ As Boolean
		
		Dim TableName, ColumnName, DefWhere As String
		Dim LfdMin, LfdMax As String
		Dim SystemDatumMin, SystemDatumMax As String
		Dim Titile, DatumMin, DatumMax As String
		
		' Four queries run in sequence, and any failure leaves early with Frame1 and lblEventDate
		' as they were. The lowest and highest LfdNr come first, then each one is used to look up
		' its row's SystemDatum.
		TableName = "quadalin.Ereignisse"
		ColumnName = "Min(LfdNr)"
		DefWhere = ""
		LfdMin = CStr(EVTEXPORT1.Get_Result(TableName, ColumnName, DefWhere, error_))
		If error_ Then
			Exit Function
		End If

		ColumnName = "SystemDatum"
		DefWhere = "where LfdNr=" & LfdMin
		SystemDatumMin = EVTEXPORT1.Get_Field(TableName, ColumnName, DefWhere, error_)
		If error_ Then
			Exit Function
		End If

		ColumnName = "Max(LfdNr)"
		DefWhere = ""
		LfdMax = CStr(EVTEXPORT1.Get_Result(TableName, ColumnName, DefWhere, error_))
		If error_ Then
			Exit Function
		End If

		ColumnName = "SystemDatum"
		DefWhere = "where LfdNr=" & LfdMax
		SystemDatumMax = EVTEXPORT1.Get_Field(TableName, ColumnName, DefWhere, error_)
		If error_ Then
			Exit Function
		End If

		Titile = VB6.Format(Now, "dddd dd.MM.yyyy")
		' Only the first 10 characters of the database timestamp, its date part, are converted for
		' display.
		DatumMin = EVTEXPORT1.DateDbToGr(Mid(SystemDatumMin, 1, 10))
		DatumMax = EVTEXPORT1.DateDbToGr(Mid(SystemDatumMax, 1, 10))

		' The frame caption shows today's weekday and date, placed into the lg(30) text.
		Frame1.Text = " " & EVTEXPORT1.Format2(EVTEXPORT1.lg(30), Titile) & " "
		lblEventDate.Text = USINGX.using2S(EVTEXPORT1.lg(42), DatumMin, DatumMax)

	End Function


	'--- --------------------------------------------------------------------------------------------------
	Private Sub cbMonths_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbMonths.SelectedIndexChanged

		Dim SystemDatumMonth As String
		Dim DaysToSubstract As Integer
		Dim error_ As Boolean

		' A month counts as 30 days, so choosing 3 gives 90 days. The query then returns the
		' current timestamp minus 90.
		DaysToSubstract = VB6.GetItemData(cbMonths, cbMonths.SelectedIndex) * 30
		' Each database kind needs its own form of a table-less select. Firebird reads from the
		' one-row rdb$database, and the last branch uses date(now(*) - n).
		If DATABASE.USE_MSSQL Then
			SystemDatumMonth = EVTEXPORT1.Get_Field("", USINGX.using1I("current_timestamp - #", DaysToSubstract), "", error_)
		ElseIf DATABASE.USE_FBSQL Then
			SystemDatumMonth = EVTEXPORT1.Get_Field("rdb$database", USINGX.using1I("current_timestamp - #", DaysToSubstract), "", error_)
		Else
			SystemDatumMonth = EVTEXPORT1.Get_Field("", USINGX.using1I("date(now(*) - #)", DaysToSubstract), "", error_)
		End If
		If error_ Then
			Exit Sub
		End If
		lblExportDate.Text = "-> " & EVTEXPORT1.DateDbToGr(Mid(SystemDatumMonth, 1, 10))

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Sub chkAutoMode_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAutoMode.CheckStateChanged

		' The time box is shown only in auto mode, and cmdOk checks it only while it is visible.
		If chkAutoMode.CheckState = System.Windows.Forms.CheckState.Unchecked Then
			txtAutoTime.Visible = False
		Else
			txtAutoTime.Visible = True
			EVTEXPORT1.xSetFocus(txtAutoTime)
			EVTEXPORT1.SetSelText(txtAutoTime)
		End If

	End Sub
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		
		Dim error_ As Boolean
		
		Dim AutoTime As String
		Dim HM(1) As String
		
		HM(0) = ""
		HM(1) = ""
		If txtAutoTime.Visible Then
			error_ = True
			AutoTime = txtAutoTime.Text
			' Here error_ stays True while the input is still acceptable. It needs a colon,
			' exactly two parts, non-empty hours and exactly two minute digits. For example,
			' "7:05" passes, while "7:5" and "24:00" fail.
			error_ = InStr(1, AutoTime, ":", CompareMethod.Text) > 0
			If error_ Then
				HM = Split(AutoTime, ":")
				error_ = VB.UBound(HM) = 1
			End If
			If error_ Then
				' And evaluates both sides, which is harmless here because HM is known to have two
				' elements.
				error_ = VB.Len(HM(0)) > 0 And VB.Len(HM(1)) = 2
			End If
			If error_ Then
				error_ = EVTEXPORT1.valI(HM(0)) < 24 And EVTEXPORT1.valI(HM(1)) < 60
			End If
			If error_ Then
				' Removes the colon and turns the digits into a number. For example, "7:05"
				' becomes 705, which str0 then formats to width 4 for the Tag.
				txtAutoTime.Tag = EVTEXPORT1.str0(EVTEXPORT1.valI(Replace(AutoTime, ":", "", 1, 1)), 4)
			Else
				' On bad input the form stays open, with focus back on the time text selected for
				' retyping.
				Beep()
				EVTEXPORT1.xSetFocus(txtAutoTime)
				EVTEXPORT1.SetSelText(txtAutoTime)
				Exit Sub
			End If
		End If

		' Setting DialogResult ends the dialog when it is shown modally. The caller then reads the
		' controls.
		DialogResult = System.Windows.Forms.DialogResult.OK

	End Sub

	'--- --------------------------------------------------------------------------------------------------
	Private Sub evtconfigF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		Dim thisText As String

		EVTEXPORT1.CenterForm(Me)

		Text = EVTEXPORT1.lg(40) & " ..."
		' The caption is cleared first, so it stays blank if ElsEventsGetMinMax fails before
		' setting it.
		Frame1.Text = ""
		Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		ElsEventsGetMinMax()

		thisText = EVTEXPORT1.lg(43)
		lblListMonths.Text = thisText
		' The month caption is set before the list is filled, so the cutoff label is computed as
		' soon as the list selects its item.
		Fill_MonthsList()
		ToolTip1.SetToolTip(cbMonths, " " & EVTEXPORT1.lg(44) & " ")

		lblMaxEvents.Text = EVTEXPORT1.lg(45)
		Fill_MaxEvents()
		ToolTip1.SetToolTip(cbMaxEvents, " " & EVTEXPORT1.lg(46) & " ")

        ' The maximum-event choice is hidden for MSSQL, and its list is filled anyway.
        If DATABASE.USE_MSSQL Then
            lblMaxEvents.Visible = False
            cbMaxEvents.Visible = False
        End If


        chkAutoMode.Text = EVTEXPORT1.lg(47)

		ToolTip1.SetToolTip(txtAutoTime, " " & EVTEXPORT1.lg(48) & " ")


		ToolTip1.SetToolTip(chkAutoMode, " " & EVTEXPORT1.lg(48) & " ")

		Frame2.Text = " " & EVTEXPORT1.lg(49) & " "
		Frame2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		chkEventGroup(0).Text = EVTEXPORT1.lg(50)
		chkEventGroup(1).Text = EVTEXPORT1.lg(51)
		chkEventGroup(2).Text = EVTEXPORT1.lg(52)
		chkEventGroup(3).Text = EVTEXPORT1.lg(53)
		chkEventGroup(4).Text = EVTEXPORT1.lg(54)

		cmdOk.Text = EVTEXPORT1.lg(55)
		cmdEsc.Text = EVTEXPORT1.lg(15)

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Sub evtconfigF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Sub evtconfigF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

	End Sub


	'--- --------------------------------------------------------------------------------------------------
	Private Sub txtAutoTime_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoTime.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)

		' Only backspace, digits and colon are let through, and other keys beep and are discarded.
		' Pasted text is not filtered here, so cmdOk still checks the full format.
		Select Case KeyAscii
			Case Keys.Back
				'all keypressed
			Case Asc("0") To Asc("9"), Asc(":")
				'everything allowed
			Case Else
				Beep()
				'Cancel the keystroke
				eventArgs.Handled = True
		End Select

	End Sub

End Class
