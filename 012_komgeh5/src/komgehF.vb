' Shows two list views filled from the view quadalin.VAufenthalt1, one for RaumzonenNr 1 and one
' for RaumzonenNr 2, and refreshes them on a timer. Timer1_Tick calls Refresh_List(0) and then
' Refresh_List(1), and the radio-button handlers call it directly to apply a new sort or interval.
' The flags RefreshActive, PrintActive, UnloadOk and the shared CancelRequest tie refreshing,
' printing and closing together: a close during a refresh is postponed until the refresh has
' ended. Timer2 refits column widths a short time after a resize or splitter move.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Globalization
Friend Class komgehF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Column caption read once in Load from Stamm_Typen; used as the third list column header and
	''' the third sort option text.
	''' </summary>
	Dim Feld3 As String
	''' <summary>
	''' Refresh interval in milliseconds (30000, 60000 or 90000), set by optRefresh and copied to
	''' Timer1.Interval by optSort_CheckedChanged.
	''' </summary>
	Dim RefreshTime As Integer
	
	Private FrmMousePtr As Integer 'local copy
	''' <summary>
	''' Index of the checked optSort button: 1 sorts by name, 2 by Feld3, and any other value by
	''' date descending.
	''' </summary>
	Private SortKey As Integer
	
	Dim RefreshActive As Boolean
	Dim UnloadOk As Boolean 'Abfrage wegen verhinderung von EXIT bei refreshactive=true
	Dim UnloadInProgress As Boolean
	
	Dim me_loaded As Boolean 'me.load has just finished
	
	Dim PrintActive As Boolean
	
	''' <summary>
	''' Maps the code 0, 11 or 13 to a WinForms cursor; any other value raises runtime error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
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
	
	''' <summary>
	''' Index 0 fills lst(0) with zone 1 and counts today's rows; index 1 fills lst(1) with zone 2.
	''' Timer1_Tick calls both in order, so the labels greyed at index 0 are restored from their Tag
	''' colours at index 1.
	''' </summary>
	Private Sub Refresh_List(ByVal Index As Short)
		
		Dim KeepD As String
		Dim CountD As Integer
		Dim Datum As String
		
		Dim q(,) As String
		
		Dim i, Anz, k As Integer
		Dim EOF As Boolean
		Dim RowsRead As Integer
		
		Dim Zeit As String
		Dim Tabelle As String
        Dim Feld2 As String
		Dim where As String
		Dim OrderBy As String
		
		Dim Felder As String
		
		' A pending close request skips the refresh entirely, so no query runs while the form
		' waits to close.
		If CancelRequest Then
			Exit Sub
		End If
		
		RefreshActive = True
		
		If Index = 0 Then
			' Starts the xTimer1 period that the index 1 pass later waits on.
			Call xTimer1(400, 1)
			lbl(2).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
			lbl(3).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
			lbl(4).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
			'wieso muss die liste gefärbt werden und der timer gefüllt??
			lbl(2).Refresh()
			lbl(3).Refresh()
			lbl(4).Refresh()
		End If
		
        Tabelle = "quadalin.VAufenthalt1"
        Feld2 = "Datum"
        Felder = Feld2 & ",Name_Vorname,Feld3"
		If Index = 0 Then
			where = "where RaumzonenNr=1"
		Else
			where = "where RaumzonenNr=2"
		End If
		
		
		Select Case SortKey
		    Case 1
		        OrderBy = "order by Name_Vorname,Datum"
		    Case 2
                OrderBy = "order by Feld3,Datum"
            Case Else
                OrderBy = "order by Datum desc"
		End Select
		
		' The row count sizes the array before reading; if the count query reports EOF, the list
		' keeps its old contents.
		RowsRead = Get_Count(Tabelle & " " & where, 1, EOF)
		If Not EOF Then
		
            'max Felder im select
            k = 3

            ' Rows are used from 1 upward and columns 1 to 3, matching Datum, Name_Vorname and
            ' Feld3 in Felder.
            ReDim q(RowsRead, k)

            If Not ReadXRowsXFields(Tabelle, Felder, where, OrderBy, k, RowsRead, q, IGNORE_ROWNOTFOUND, Anz, EOF) Then
                q = Nothing
            Else

                CType(lst(Index), galrarel.ctrl_lv).Clear(False)
                cmdList(0).Visible = False
                cmdList(1).Visible = False

                'anderer prozess?
                pause(100)

                ' DateString has the form MM-dd-yyyy; the Mid calls rebuild it as yyyy-MM-dd so it
                ' can be compared with the first 10 characters of the Datum column.
                Datum = DateString
                Datum = VB.Mid(Datum, 7, 4) & "-" & VB.Mid(Datum, 1, 2) & "-" & VB.Mid(Datum, 4, 2)

                lst(Index).SuspendLayout()

                For i = 1 To Anz
                    ' KeepD takes characters 1 to 10 (the date) and Zeit characters 12 to 16
                    ' (hours and minutes), so the first column shows date and time separated by
                    ' two spaces.
                    KeepD = VB.Mid(q(i, 1), 1, 10)
                    Zeit = VB.Mid(q(i, 1), 12, 5)

                    lst(Index).Items.Insert(i - 1, KeepD & "  " & Zeit)
                    lst(Index).Items(i - 1).SubItems.Add(q(i, 2))
                    lst(Index).Items(i - 1).SubItems.Add(q(i, 3))


                    ' Only zone 1 rows are checked against today: matching rows increase CountD,
                    ' other rows get the colour saved in lbl(2).Tag and blue text.
                    If Index = 0 Then
                        'besteht Komgeh am Stichtag?
                        If KeepD = Datum Then
                            CountD = CountD + 1
                        Else
                            lst(Index).Items(i - 1).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl(2).Tag))
                            lst(Index).Items(i - 1).ForeColor = System.Drawing.Color.Blue
                        End If
                    End If

                Next

                lst(Index).ResumeLayout()

                ' lbl(2) holds the zone 1 total, lbl(4) today's zone 1 count and lbl(3) the zone 2
                ' total.
                If Index = 0 Then
                    lbl(2).Text = CStr(Anz)
                    lbl(4).Text = CStr(CountD)
                Else
                    lbl(3).Text = CStr(Anz)
                End If

                If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                    ' While minimized the title shows "today (zone 1 total) - zone 2 total",
                    ' filled into the # placeholders of using2S.
                    Me.Text = using2S("# - #", using2S("# (#)", lbl(4).Text, lbl(2).Text), lbl(3).Text)
                End If

                q = Nothing

                If Index = 1 Then
                    'eigentlich ist diese warterei sinnlos, sie verschiebt jedoch
                    'prozesse welche eventuell übersprungen werden (stack)
                    '+ verhindert, das die listen inhalte als zueinander geöffnet
                    'angezeigt werden -> sieht besser aus
                    Do Until xTimer1(0, 2)
                        If CancelRequest Then
                            Exit Do
                        End If
                        Application.DoEvents()
                    Loop
                End If

            End If
		End If
		
		If Index = 1 Then
			lbl(2).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl(2).Tag))
			lbl(3).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl(3).Tag))
			lbl(4).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl(4).Tag))
			lbl(2).Refresh()
			lbl(3).Refresh()
			lbl(4).Refresh()
		End If
		
		'evaluate button anzeige
		cmdList(0).Visible = lst(0).Items.Count > 0
        cmdList(1).Visible = lst(1).Items.Count > 0
		
		RefreshActive = False
		
	End Sub
	
	'UPGRADE_WARNING: Ereignis komgehF.Activated hat eine neue Verhaltensweise. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EB39903-2440-47D0-8D0B-249B5831D648"'
	Private Sub komgehF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		
		' Static flag makes the start-up selection run only on the first Shown event.
		Static ShownDone As Boolean
		
		If ShownDone Then
			Exit Sub
		End If
		ShownDone = True
		
		
        _frame_0.Focus()
		pause(200)
		
        ' Checking option 1 sets RefreshTime to 60000; checking sort option 0 then triggers
        ' optSort_CheckedChanged, which runs the first refresh and starts Timer1.
        _optRefresh_1.Checked = True
        _optSort_0.Checked = True
		
			
	End Sub
	
	Private Sub komgehF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim EOF As Boolean
		Dim Datum As String
		Dim i As Short
		Dim test As String
        test = ""
        If USE_MSSQL Then test = " - MSSQL"

        If USE_FBSQL Then test = " - FBSQL"
		
		' The title is also stored in Tag so Resize can restore it after the minimized summary
		' title.
		Me.Text = lg(2) & test
        Me.Tag = Me.Text

		Datum = lg(5)
        lbl(0).Text = lg(3) & " - " & Datum
        lbl(1).Text = lg(4)
        lbl(2).Text = "0"
        lbl(3).Text = "0"
        lbl(4).Text = "0"

        ' Saves each count label's original colour as an OLE integer, used later to restore the
        ' labels and to colour rows in zone 1.
        For i = 2 To 4
            lbl(i).Tag = CStr(System.Drawing.ColorTranslator.ToOle(lbl(i).BackColor))
        Next

        Feld3 = Get_Field("quadalin.Stamm_Typen", "Feld3", "where StammTyp='00'", EOF)

        _lst_0.Columns.Add(lg(7), 110)
        _lst_0.Columns.Add(lg(8), 140)
        _lst_0.Columns.Add(Feld3, 60)

        _lst_1.Columns.Add(lg(7), 110)
        _lst_1.Columns.Add(lg(8), 140)
        _lst_1.Columns.Add(Feld3, 60)

        _lst_0.FitColumnWidth0(1, 140)
        _lst_1.FitColumnWidth0(1, 140)

        'translate richtung
        frame(0).Text = lg(6)
        optSort(0).Text = lg(7) '"Datum,Zeit"
        optSort(1).Text = lg(8) '"Name,Datum"
        optSort(2).Text = Feld3

        frame(1).Text = lg(9)
        optRefresh(0).Text = lg(10)
        optRefresh(1).Text = lg(11)
        optRefresh(2).Text = lg(37)

        ToolTip1.SetToolTip(_cmdList_0, " " & lg(38) & " ")
        ToolTip1.SetToolTip(_cmdList_1, " " & lg(39) & " ")


        Timer2.Interval = 100

        me_loaded = True

    End Sub
	
    Private Sub komgehF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' A close during a refresh is cancelled and CancelRequest is set; Timer1_Tick then sets
        ' UnloadOk and calls Close again once the refresh has ended.
        If UnloadOk = False Then
            If RefreshActive Then
                CancelRequest = True
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If

        UnloadInProgress = True

        Timer1.Enabled = False

        Call DisconnectQuadalin()
        Call Stop_els5db()

    End Sub

    Private Sub komgehF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize

        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            Me.Text = using2S("# - #", using2S("# (#)", lbl(4).Text, lbl(2).Text), lbl(3).Text)
        Else
            Me.Text = Me.Tag
            ' Re-arms xTimer2 and starts Timer2, which refits the columns once xTimer2 reports
            ' ready.
            Call xTimer2(600, 1)
            Timer2.Enabled = True
        End If

    End Sub

    Private Sub komgehF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    Private Sub sc0_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles sc0.SplitterMoved

        Call xTimer2(600, 1)
        Timer2.Enabled = True

    End Sub

    Private Sub _lst_0_ColumnClickX(ByRef SortOk As Boolean) Handles _lst_0.ColumnClickX

        ' Column-click sorting is refused because the row order comes from the SQL order by chosen
        ' by optSort.
        Beep()
        SortOk = False

    End Sub

    Private Sub _lst_1_ColumnClickX(ByRef SortOk As Boolean) Handles _lst_1.ColumnClickX

        Beep()
        SortOk = False

    End Sub

	Private Sub lst_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lst.SelectedIndexChanged

        Dim Index As Short = Me.lst.GetIndex(eventSender)
		
	End Sub
	
	Private Sub optRefresh_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optRefresh.CheckedChanged

        Dim Checked As Boolean
        Dim Index As Short = Me.optRefresh.GetIndex(eventSender)
        Checked = CType(eventSender, System.Windows.Forms.RadioButton).Checked
        ' CheckedChanged fires for the button being unchecked as well; only the newly checked one
        ' is handled.
        If Not Checked Then
            Exit Sub
        End If

        Select Case Index
            Case 1
                RefreshTime = 60000
            Case 2
                RefreshTime = 90000
            Case Else
                RefreshTime = 30000
        End Select

        ' Re-runs the handler of the current sort button so the new interval takes effect and the
        ' lists refresh at once.
        optSort_CheckedChanged(optSort.Item(SortKey), New System.EventArgs())

    End Sub
	
	Private Sub optSort_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSort.CheckedChanged
		
		Dim Index As Short = Me.optSort.GetIndex(eventSender)
		Dim Checked As Boolean
        Checked = CType(eventSender, System.Windows.Forms.RadioButton).Checked
        If Not Checked Then
            Exit Sub
        End If
		
		SortKey = Index
		
		' Timer1 is stopped while the refresh is run directly, then restarted with the current
		' RefreshTime.
		Timer1.Enabled = False
		System.Windows.Forms.Application.DoEvents()
		Call Timer1_Tick(Timer1, New System.EventArgs())
		System.Windows.Forms.Application.DoEvents()
		Timer1.Enabled = True
		
        Timer1.Interval = RefreshTime
		
	End Sub
	
	Private Sub cmdList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdList.Click

        Dim Index As Short = Me.cmdList.GetIndex(sender)

        Dim Caption As String
        Dim Footer As String
        Dim FNAME As String

        ' PrintActive makes Timer1_Tick skip refreshes so the list does not change while it is
        ' printed.
        PrintActive = True

        Caption = Me.Text

        If Index = 1 Then
            Footer = lbl(1).Text & ": " & lbl(3).Text
            FNAME = "komgeh_lst1.tmp"
            Call Print_ListView_lv(Me, _lst_1, Caption, Footer, FNAME, True)
        Else
            Footer = lbl(0).Text & ": " & lbl(4).Text & " | " & lbl(2).Text
            FNAME = "komgeh_lst0.tmp"
            Call Print_ListView_lv(Me, _lst_0, Caption, Footer, FNAME, True)
        End If
        ' The temporary file passed to the print routine is deleted after printing.
        KillX(FNAME)

        PrintActive = False

    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

        ' Static guard against re-entry, since DoEvents inside Refresh_List and optSort can let
        ' another tick run.
        Static wait As Boolean

        If wait Or PrintActive Then
            Exit Sub
        End If

        wait = True

        If UnloadInProgress = False Then

            Me.Enabled = False

            ' The AppStarting cursor is set only when this form is the active form; it is reset
            ' afterwards only if it is still 13.
            If Not System.Windows.Forms.Form.ActiveForm Is Nothing Then
                If System.Windows.Forms.Form.ActiveForm.Name = Me.Name Then
                    MousePointer = 13
                End If
            End If

            Refresh_List(0)
            Refresh_List(1)

            If MousePointer = 13 Then
                MousePointer = 0
            End If

            Me.Enabled = True

        End If

        If CancelRequest Then
            Timer1.Enabled = False
            UnloadOk = True
            Me.Close()
        End If

        wait = False

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' Timer2 polls every 100 ms and does nothing until xTimer2(0, 2) returns True.
        If xTimer2(0, 2) = False Then
            Exit Sub
        End If
        Timer2.Enabled = False
        _lst_0.FitColumnWidth0(1, 140)
        _lst_1.FitColumnWidth0(1, 140)

    End Sub
End Class
