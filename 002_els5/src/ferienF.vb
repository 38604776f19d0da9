''' <summary>
''' A dialog that adds one holiday period (from-date, to-date and a free-text field) to the holiday
''' calendar whose number the caller puts in the form's Tag. Shown reads that number and fills the
''' edit boxes with defaults. OK runs Insert_Ferien, which validates the dates, queries the table
''' for overlapping periods and inserts a row only when none is found. UnloadMode records why the
''' form is closing, so that only a user-started close goes through the unload timer, whose tick
''' calls Unload. A module-level loaded flag, set in Load and cleared in Disposed, makes the setup
''' run once.
''' </summary>
Friend Class ferienF
	Inherits System.Windows.Forms.Form
	
	' - ferienId
	' - Ferientage
	
	
	Const MAX_TABLE_FIELDS As Integer = 8
	''' <summary>
	''' Highest index of txtEdit/lblEdit: 0 is the debug-only id box, 1 and 2 are the from and to
	''' dates, and 3 is the text inserted as the row's first value.
	''' </summary>
	Const MAX_EDIT As Short = 3
	
	' unload timer
	Private WithEvents UnloadTimer As New Timer
	
	''' <summary>
	''' Default values indexed 1..MAX_TABLE_FIELDS, filled in Shown; index 0 is unused.
	''' </summary>
	Dim ar() As String
	Dim xtable As String
    ''' <summary>
    ''' ulUser marks a close started by the user; the other modes tell FormClosing not to start the
    ''' unload timer.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormMousePtr As Integer
    Private FormHelpContextID As Integer

    ''' <summary>
    ''' Calendar number taken from Tag, used both to filter the overlap query and as a column of the
    ''' inserted row.
    ''' </summary>
    Private FTagKalenderNr As Integer
	
	''' <summary>
	''' The 40 ms timer defers Unload until after FormClosing; setting ulUnload keeps the Close
	''' inside Unload from starting the timer again.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
	End Sub
	
	
	
	''' <summary>
	''' Clears boxes 0..MAX_EDIT and the labels and drops ar, then sets the mode before Close so
	''' FormClosing skips the timer.
	''' </summary>
	Public Sub Unload()
		Dim i As Short
		
		lblAction.Text = ""
		lblLastChanged.Text = ""
		For i = 0 To ferienF.MAX_EDIT
			txtEdit(i).Text = ""
		Next 
		
		ar = Nothing
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	
	Public Property HelpContextID() As Integer
		
		Get
            HelpContextID = FormHelpContextID
        End Get
		
		Set(Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property
	
	
	''' <summary>
	''' Maps pointer codes to cursors: 0 is default, 11 is wait and 13 is app-starting; any other
	''' value raises error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		
		Get
			MousePointer = FormMousePtr
        End Get

		Set(Value As Integer)
			FormMousePtr = Value
			
			Select Case FormMousePtr
				Case 0
					Me.Cursor = Cursors.Default
				Case 11
					Me.Cursor = Cursors.WaitCursor
				Case 13
					Me.Cursor = Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	
	' nachsehen,ob alle Felder ausgefuellt sind
	' und checken ob Satz schon vorhanden ist
	' wenn nicht, Satz einfügen
	' ausser Aktion und Feld 0 muss alles ausgefüllt sein!
	Private Function Insert_Ferien() As Boolean
		
		Dim msg, sql, s1 As String
		Dim xupd As String
		Dim i As Short
		Dim fields As String
        Dim context As String
        Dim FBis As String
        Dim FVon_Gr As String
        Dim FBis_Gr As String
        Dim datD, datA As Integer
        Dim nowD As Integer
        Dim fOK As Integer
		
		Dim xerror, Ok As Boolean
		Insert_Ferien = False
		
		' trim
		For i = 1 To MAX_EDIT
			msg = Trim(txtEdit(i).Text)
			txtEdit(i).Text = msg
		Next 
		
		
		' Pruefen ob alles ausgefuellt ist
		For i = 1 To MAX_EDIT
			msg = txtEdit(i).Text
			If msg = "" Then
				BeepZ()
                xSetFocus(txtEdit(i), False)
				GoTo enthinten
			End If
		Next 
		

		' Both dates must be today or later, compared as integers.
		nowD = DateToInteger()
		
		' The date text left in msg is converted to an integer and later written back into the box
		' in normalized form.
		Ok = DateCheck(txtEdit(1).Text, msg)
		If Not Ok Then
			BeepZ()
			xSetFocus(txtEdit(1), False)
			GoTo enthinten
		Else
			datD = Date10ToInteger(msg)
			If datD < nowD Then
				MsgBox1(using1S(LG(443), msg), MsgBoxStyle.Exclamation, "")
				txtEdit(1).Focus()
				GoTo enthinten
			End If
		End If
		
		
		txtEdit(1).Text = msg
		Ok = DateCheck(txtEdit(2).Text, msg)
		If Not Ok Then
			BeepZ()
			txtEdit(2).Focus()
			GoTo enthinten
		Else
			datA = Date10ToInteger(msg)
			If datA < nowD Then
				MsgBox1(using1S(LG(443), msg), MsgBoxStyle.Exclamation, "")
				txtEdit(2).Focus()
				GoTo enthinten
			End If
			' A to-date equal to the from-date is accepted; an earlier one is rejected with only a
			' beep.
			If datA < datD Then
				BeepZ()
				txtEdit(2).Focus()
				GoTo enthinten
			End If
		End If
		
		txtEdit(2).Text = msg
		fOK = 0
        FVon_Gr = DATE_CHK.Date10ToDb(txtEdit(1).Text)
        FBis_Gr = DATE_CHK.Date10ToDb(txtEdit(2).Text)

        ' Asks for DatumVon and DatumBis joined by a quoted comma, so one match comes back as
        ' "from,to".
        context = "DatumVon" & vbTab & AddHk(",") & vbTab & "DatumBis"
        s1 = "where FTagKalenderNr=" & FTagKalenderNr
        ' Looks for entries in this calendar whose start or end date falls inside the new range,
        ' or that enclose the new range.
        s1 = s1 & using2S(" and ((DatumVon between '#' and '#')", FVon_Gr, FBis_Gr)
        s1 = s1 & using2S(" or (DatumBis between '#' and '#')", FVon_Gr, FBis_Gr)
        s1 = s1 & using2S(" or (DatumVon <= '#' and DatumBis >= '#'))", FVon_Gr, FBis_Gr)


        sql = Get_Field(xtable, context, s1, xerror, False)
        If Not xerror Then
            If sql <> "" Then
                ' 21 characters means two 10-character database dates plus the comma (positions
                ' 1-10 and 12-21), shown as "from - to"; other results are shown unchanged.
                If Len(sql) = 21 Then
                    Dim v1 As String
                    v1 = DateDbToGr(Mid(sql, 1, 10))
                    FBis = DateDbToGr(Mid(sql, 12))
                    sql = v1 & " - " & FBis
                End If
                ' Any overlap cancels the insert, and the function returns False.
                MsgBox1(using1S(LG(1229), sql), MsgBoxStyle.Information, "")
                txtEdit(1).Focus()
            Else
                ' Column order is [null,] text, from, to, calendar number, now(*), user, fOK; only
                ' the non-MSSQL path supplies the leading null.
                If USE_MSSQL Then
                    sql = "'"
                Else
                    sql = "null," & "'"
                End If
                sql = sql & CheckSql(txtEdit(3).Text, True) & "',"
                sql = sql & AddHk(FVon_Gr) & ","
                sql = sql & AddHk(FBis_Gr) & ","
                sql = sql & FTagKalenderNr & ","
                sql = sql & "now(*),'" & CheckSql(bediener, True) & "',"
                sql = sql & fOK
                xupd = using2S("insert into # values(#)", xtable, sql)
                sql = txtEdit(1).Text & " - " & txtEdit(2).Text
                fields = Format2(sql, txtEdit(3).Text)

                ' On success the "FN" online command is sent and the function returns True.
                If SQL_ExecInsertStatement(TBL_FERIEN, "", fields, xupd, 0, xerror, bediener, fOK, True) Then
                    Send_OnlineCmd("FN", 0, 0, "null", True, 0, False)
                    Insert_Ferien = True
                End If
            End If
        End If

enthinten:
	End Function
	
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
	
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		Dim i As Short
		Dim ok As Boolean
		
		' MousePointer 0 works as a busy flag, so a click during a running insert is ignored.
		If MousePointer = 0 Then
			MousePointer = 11
			ok = Insert_Ferien()
			MousePointer = 0
			If ok Then
				For i = 0 To ferienF.MAX_EDIT
					' Each box's Tag receives its SQL-escaped text before DialogResult OK closes
					' the dialog.
					txtEdit(i).Tag = CheckSql(txtEdit(i).Text, True)
				Next 
				Me.Tag = "ok"
                UnloadMode = CONSTS.UnloadModeEnum.ulOk
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub
	
	
	Private Sub ferienF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		'************************************************************************************
		' ermöglicht Kontexthilfe im Programm
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Select Case eventArgs.KeyCode
				Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(Me.HelpContextID)
			End Select
		End If
	End Sub
    Private Sub ferienF_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' abfangen von Return
        Select Case Asc(e.KeyChar)
            ' Return
            Case 13
                ' Enter is turned into Tab so it moves to the next control instead of reaching it
                ' as a keypress.
                SendKeys.SendWait("{Tab}")
                e.Handled = True
        End Select
    End Sub
	
    Private Sub ferienF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
		MousePointer = 11
		Me.Refresh()
		
        ' Val turns a missing or non-numeric Tag into 0.
        FTagKalenderNr = Val(Me.Tag)
        ' ar(1) "--" fills the id box, ar(3) and ar(4) leave both dates empty, and ar(5) holds the
        ' calendar number.
        ReDim ar(MAX_TABLE_FIELDS)
        ar(1) = "--"
        ar(2) = ""
        ar(3) = ""
        ar(4) = ""
        ar(5) = FTagKalenderNr
        ar(6) = ""
        ar(7) = ""
        ar(8) = ""

		lblAction.Text = LG(1225)
		lblLastChanged.Text = StringS(".", 25) & vbNewLine & StringS(".", 25)
		txtEdit(0).Text = ar(1)
		txtEdit(1).Text = DateDbToGr(ar(3))
        txtEdit(2).Text = DateDbToGr(ar(4))
		txtEdit(3).Text = ar(2)
		
		MousePointer = 0
        ' From here on, errors while setting focus are ignored.
        On Error Resume Next
		If txtEdit(1).Enabled = True Then
            xSetFocus(txtEdit(1), False)
		Else
            xSetFocus(cmdEsc, False)
		End If
        ' Resetting to ulUser makes any later user close take the timer path.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
	
	
	Private Sub ferienF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim i As Short
		
		' The shared flag keeps Load from running its setup twice until Disposed clears it.
		If ferienF_loaded Then Exit Sub
        ferienF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		CenterToParent()
		Me.Left = Me.Left + 53
		Me.Text = ELS5_INFO & LG(1223)
		Frame1.Text = ""
		Frame2.Text = ""
		lblAction.Text = ""
		lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"
		lblLastChanged.Text = ""
		lblEdit(0).Text = LG(1226) & " :"
		lblEdit(1).Text = LG(1227) & " :"
		lblEdit(2).Text = LG(1228) & " :"
		lblEdit(3).Text = LG(120) & " :"
		For i = 0 To MAX_EDIT
			txtEdit(i).Text = ""
		Next 
		xtable = "quadalin.Ferientage"
		
		cmdOk.Text = LG(97)
		cmdEsc.Text = LG(10)
		cmdOk.Tag = "ok"
        ' The id box and its label appear only in debug mode.
        lblEdit(0).Visible = DO_DEBUGMODE
        txtEdit(0).Visible = DO_DEBUGMODE

        HelpContextID = 4420
    End Sub
	
	Private Sub ferienF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' The close itself is not cancelled; the timer just schedules Unload to clear the fields
		' afterwards.
		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			StartUnloadTimer()
		End If
		
	End Sub
	
	
	Private Sub ferienF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		' freigeben
        els5.ferienF_loaded = False
	End Sub
	
	
	Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
		' Disabling first makes the timer fire only once.
		UnloadTimer.Enabled = False
		Unload()
	End Sub
End Class
