Module ELS_CLI_2
	''' <summary>
	''' Values count up from 0 and are compared with the integers returned by ELS5App calls, e.g.
	''' app_NotFound = 3 and app_ItemAlreadyExists = 11. Inserting a member shifts every code after
	''' it.
	''' </summary>
	Private Enum FunctionResult
		app_NoError = 0   ' ELS_functioncode <= 127
		app_IsBusy = 1
		app_NotRunning = app_IsBusy + 1
		app_NotFound = app_NotRunning + 1
		app_NoPermission = app_NotFound + 1
		app_DatabaseError = app_NoPermission + 1
		app_IsNotMinimized = app_DatabaseError + 1
		app_IllegalValue = app_IsNotMinimized + 1
		app_NotAllowed = app_IllegalValue + 1
		app_LoginNotActive = app_NotAllowed + 1
		app_OtherError = app_LoginNotActive + 1 ' ELS_functioncode <= 127

		app_ItemAlreadyExists = app_OtherError + 1

		app_InitError = app_ItemAlreadyExists + 1
		app_InitAlreadyDone = app_InitError + 1
		app_LoginFailed = app_InitAlreadyDone + 1
		app_NotLoggedIn = app_LoginFailed + 1

		app_TooMuchConnections = app_NotLoggedIn + 1
		app_MoreDataAvailable = app_TooMuchConnections + 1
		app_DatabaseNotFound = app_MoreDataAvailable + 1
	End Enum
	''' <summary>
	''' Codes outside the enum are shown with their number. The whole text is wrapped in angle
	''' brackets.
	''' </summary>
	Private Function GetAppErrMsg(ByVal FctResult As Integer) As String
        Dim s As String

		Select Case FctResult
			Case FunctionResult.app_IsBusy
				s = LOAD_LG.lg(27)
			Case FunctionResult.app_NotRunning
				s = "ELS wird zur Zeit nicht ausgeführt"
			Case FunctionResult.app_NotFound
				s = LOAD_LG.lg(28)
            Case FunctionResult.app_NoPermission
                s = LOAD_LG.lg(29)
            Case FunctionResult.app_DatabaseError
                s = LOAD_LG.lg(30)
            Case FunctionResult.app_IsNotMinimized
                s = "ELS ist nicht minimiert"
            Case FunctionResult.app_IllegalValue
                s = LOAD_LG.lg(31)
            Case FunctionResult.app_NotAllowed
                s = LOAD_LG.lg(32)
            Case FunctionResult.app_LoginNotActive
                s = "Loginfenster ist nicht aktiviert"
			Case FunctionResult.app_OtherError
                s = LOAD_LG.lg(33)
            Case FunctionResult.app_ItemAlreadyExists
                s = LOAD_LG.lg(34)
            Case FunctionResult.app_InitError
                s = "<ELS5 - Fehler in Funktion MainInit()>"
            Case FunctionResult.app_InitAlreadyDone
                s = "<ELS5 - Funktion MainInit() wurde bereits ausgeführt>"
            Case FunctionResult.app_LoginFailed
                s = "<ELS5-Login - Unbekannter Name oder falsches Kennwort>"
            Case FunctionResult.app_NotLoggedIn
                s = "<ELS5 - Nicht eingeloggt>"
            Case FunctionResult.app_TooMuchConnections
                s = "<Zuviele Verbindung mit els5clisrv>"
            Case FunctionResult.app_MoreDataAvailable
                s = "<Es sind noch mehr Daten verfügbar>"
            Case FunctionResult.app_DatabaseNotFound
                s = "<Datenbank wurde nicht gefunden>"
            Case Else
                s = LOAD_LG.lg(35) & ": " & CStr(FctResult)
        End Select
        If Left(s, 1) <> "<" Then s = "<" & s & ">"
        Return (s)
	End Function
	Private Function DisplayAppError(ByVal FunctionName As String, ByVal AppError As Integer, Optional ByVal IgnoreError As FunctionResult = FunctionResult.app_NoError) As Boolean
		Dim s As String
		' No message when there is no error or the error is the one the caller chose to ignore;
		' True means a message was shown.
		If AppError = 0 OrElse CInt(IgnoreError) = AppError Then Return False
		s = USINGX.using1S(LOAD_LG.lg(36), FunctionName) & vbCrLf
		s &= GetAppErrMsg(AppError)
        client.xSetFocus()
		MsgBox1(s, MsgBoxStyle.Exclamation, "")
		Return True
	End Function
	Public ELS_Bediener As String
	Public Function GetLoggedUser() As Boolean
		Dim AppError As Integer
		On Error GoTo ErrCatch
		ELS_Bediener = ""
		AppError = ELS5App.LoggedUser(ELS_Bediener)
        ' The name is cut to 14 characters and tagged " <imp>", so it has at most 20 characters.
        ' This runs even when LoggedUser failed.
        ELS_Bediener = Mid(ELS_Bediener, 1, 14) & " <imp>"
		If AppError Then
			Call DisplayAppError("LoggedUser", AppError)
			Exit Function
		End If
		GetLoggedUser = True
		Exit Function
ErrExit:
		Exit Function
ErrCatch:
		Dim Snum As Integer
		Dim sdesc As String
		Dim s As String
		Snum = Err.Number
		sdesc = Err.Description
		' lg(37) holds two # fields, filled with the error number in hex and in decimal.
		s = USINGX.using2S(LOAD_LG.lg(37), Hex(Snum), Snum) & vbCrLf & sdesc
		MsgBox1(s, MsgBoxStyle.Exclamation, "")
		Resume ErrExit
    End Function
    Private Function DateTimeDbToGr(ByVal d As String) As String
        ' Expects at least 19 characters laid out as year-month-day then time; characters 9-10,
        ' 6-7 and 1-4 become day.month.year, followed by hours and minutes from 12-16. Shorter
        ' input is returned unchanged.
        Dim wd As Boolean = Len(d) >= 19
        If Not wd Then Return d
        Return (Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5))
    End Function
    Private Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        ' Pads the hex digits with zeros and keeps only the rightmost stellen, e.g. hex0(255, 4) =
        ' "00FF" and hex0(&H12345, 4) = "2345".
        Return Right(New String("0"c, stellen) & Hex(x), stellen)
    End Function
    Private Function AddHk(ByVal s As String) As String
        Dim r As String
        ' Empty input becomes "''"; otherwise a quote is added only on the side that lacks one,
        ' e.g. abc becomes 'abc'.
        If s = "" Then s = "''"
        If Left(s, 1) <> "'" Then r = "'" & s Else r = s
        If Right(s, 1) <> "'" Then r &= "'"
        Return r
    End Function
	''' <summary>
	''' Lists stammtypes 0 to 4 and lets the user pick one. Returns it when exactly one type exists
	''' and &amp;HFF when the dialog is cancelled. DbError is only ever set to True here, so the
	''' caller has to clear it.
	''' </summary>
	Public Function Select_StammTypNr( _
		ByVal xtitle As String, _
		ByRef StammtypCnt As Integer, _
		ByRef DbError As Boolean _
	) As Byte

		Dim StammTyp(4) As String
		StammtypCnt = 0
		Dim stnum As Byte
		Do
			StammTyp(stnum) = ""
			Dim AppError As Integer = ELS5App.Get_StammtypDesc(stnum, StammTyp(stnum))
			If AppError <> 0 Then
				' app_NotFound marks an unused slot; any other error stops the scan.
				If AppError <> FunctionResult.app_NotFound Then
					Dim s As String
					s = using1S("Get_NextStamm(#)", stnum)
					Call DisplayAppError(s, AppError, FunctionResult.app_NoError)
					DbError = True
					Exit Function
				End If
			End If
			If StammTyp(stnum) <> "" Then
				' Only the first & is removed from the description.
				StammTyp(stnum) = Replace(StammTyp(stnum), "&", "", 1, 1)
				StammtypCnt += 1
			End If
			stnum += 1
		Loop While stnum <= 4
		If StammtypCnt = 0 Then
			DbError = True
			Exit Function
		End If
		If StammtypCnt = 1 Then
			For i As Byte = 0 To 4
				If StammTyp(i) <> "" Then Return i
			Next
		End If
		Dim f As selectF = New selectF
		f.Text = xtitle
		f.lblSelect.Text = LOAD_LG.lg(42)
		f.lvSelect.Clear(True)
		f.lvSelect.ColumnHeaders.Add(LOAD_LG.lg(43))
		f.lvSelect.ColumnHeaders.Add(LOAD_LG.lg(44), 115)
		f.lvSelect.FullRowSelect = True
		f.lvSelect.MultiSelect = False
        f.lvSelect.FitColumnWidth0(0, 115)
		For i As Integer = 0 To 4
			If StammTyp(i) <> "" Then
				' Item keys are "styp-0" to "styp-4". The digit at position 6 is read back after
				' the dialog, which works only while the index has one digit.
				Dim s As String = using1I("styp-#", i)
				Dim li As ListViewItem = f.lvSelect.ListItems.Add(s, StammTyp(i), 5)
				li.SubItems.Add(str0(i, 2))
			End If
		Next
		Dim stResult As System.Windows.Forms.DialogResult = f.ShowDialog()
		If stResult <> DialogResult.OK Then
			f.Unload()
			Return CByte(&HFFS)
		End If
		On Error Resume Next
		stnum = CByte(Mid(CStr(f.lvSelect.SelectedItem.Name), 6, 1))
		On Error GoTo 0
		f.Unload()
		Application.DoEvents()
		f = Nothing
		Return stnum
    End Function

    ''' <summary>
    ''' Adds or updates one transponder and returns False after showing a message on any failure.
    ''' For an existing record UpdateCnt grows once per changed field, so one record can add up to
    ''' 4.
    ''' </summary>
    Public Function InsertTransponder( _
        ByVal sTypNr As Byte, _
        ByVal StammtypCnt As Integer, _
        ByVal trsTyp2 As String, _
        ByVal trsSNr8 As String, _
        ByVal trsDsc As String, _
        ByVal HRNummer As String, _
        ByVal CryptMode As String, _
        ByRef AlreadyIn As Boolean, _
        ByRef UpdateCnt As Integer _
    ) As Boolean
        AlreadyIn = False
        On Error GoTo err_catch
        'Einfügen, >0 falls schon vorhanden
        Dim JustInserted As Boolean
        Dim StammNr As Integer = 0
        ' trsTyp2 must be two hex digits; anything else raises an error that ends in err_catch.
        Dim Stammtyp As Byte = CByte("&H" & trsTyp2)
        Dim sErr As Integer = ELS5App.StammInsert(sTypNr, False, Stammtyp, trsSNr8, trsDsc, "", "", "", "", ELS_Bediener, StammNr, True, -1)
        Select Case sErr
            Case 0
                JustInserted = True
            ' 11 is app_ItemAlreadyExists: the record is kept and its fields are compared below.
            Case 11
                AlreadyIn = True
            Case Else
                'Fehler. -> Return
                Dim s As String = using2S("StammInsert(#) '#'", trsTyp2 & "." & trsSNr8, trsDsc)
                DisplayAppError(s, sErr)
                Return False
        End Select
        If HRNummer <> "" Then
            Dim PRCMNR As String = ""
            Dim wr As Boolean = True
            Dim FldName As String = "KartenNr"
            If AlreadyIn Then
                Dim s As String = ""
                sErr = ELS5App.Get_StammFeldX(StammNr, FldName, s)
                Select Case sErr
                    Case 0
                        If s = HRNummer Then wr = False Else PRCMNR = s
                    Case Else
                        Dim m As String = USINGX.using2S("Get_StammFeldX(#) '#'", FldName, trsDsc)
                        DisplayAppError(m, sErr)
                        Return False
                End Select
            End If
            If wr Then
                Dim DataFldName As String = "StammNr"
                Dim m As String
                ' A card number already held by any record is never written; only app_NotFound
                ' lets the write go ahead.
                sErr = ELS5App.Get_NextStammDataFeldX(FldName, HRNummer, 0, DataFldName, 1)
                Select Case sErr
                    Case 0
                        wr = False
                    Case ELS_CLI_2.FunctionResult.app_NotFound
                    Case Else
                        m = using2S("Get_NextStammDataFeldX(#) '#'", FldName, trsDsc)
                        DisplayAppError(m, sErr)
                        Return False
                End Select
                If wr Then
                    Dim s As String = LOAD_LG.lg(16)
                    'hier Punkt vermeiden (es wird Reset(1) !! gemacht)
                    s &= USINGX.using2S(": # -> #", PRCMNR, HRNummer)
                    sErr = ELS5App.Set_StammFeldX(StammNr, FldName, HRNummer, s, ELS_Bediener, True)
                    If sErr Then
                        m = using2S("Set_StammFeldX(#) '#'", trsTyp2 & "." & trsSNr8, trsDsc)
                        DisplayAppError(m, sErr)
                        Return False
                    End If
                    If Not JustInserted Then UpdateCnt += 1
                End If
            End If
        End If
        'Transpondertyp 0c
        Dim Is0C As Boolean = trsTyp2 = "0C"
        Dim Is01 As Boolean = trsTyp2 = "01"
        ' For type 01 the mode is stored in ST_I1: "4" as &H80000000, "5" as &H40000000, "0" as 0;
        ' other modes leave ST_I1 untouched. In every case ST_S1 then receives "0".
        If Is01 AndAlso CryptMode <> "" Then
            Select Case CryptMode
                Case "0", "4", "5"
                    ' Adaptierter Transpondertyp 1 nur Serial olne Struktur???
                    Dim s As String
                    Dim NewCrpt As Integer
                    Select Case CryptMode
                        Case "4"
                            s = LOAD_LG.lg(45) & " " & LOAD_LG.lg(46)
                            NewCrpt = &H80000000
                        Case "5"
                            s = LOAD_LG.lg(47) & " " & LOAD_LG.lg(46)
                            NewCrpt = &H40000000
                        Case Else
                            s = LOAD_LG.lg(48)
                    End Select
                    Dim wr As Boolean = True
                    Dim FldName As String = "ST_I1"
                    Dim OLDMODE As String = ""
                    If AlreadyIn Then
                        Dim s1 As String = ""
                        sErr = ELS5App.Get_StammFeldX(StammNr, FldName, s1)
                        Select Case sErr
                            Case 0
                                ' An equal value means no write and no update count.
                                If valI(s1) = NewCrpt Then wr = False Else OLDMODE = Left(hex0(valI(s1), 8), 1)
                            Case Else
                                Dim m As String = using2S("Get_StammFeldX(#) '#'", FldName, trsDsc)
                                DisplayAppError(m, sErr)
                                Return False
                        End Select
                    End If
                    If wr Then
                        sErr = ELS5App.Set_StammFeldX(StammNr, FldName, CStr(NewCrpt), s, ELS_Bediener, True)
                        If sErr <> 0 Then
                            Dim m As String = using2S("Set_StammFeldX(#) '#'", trsTyp2 & "." & trsSNr8, trsDsc)
                            DisplayAppError(m, sErr)
                            Return False
                        End If
                        If JustInserted = False Then UpdateCnt += 1
                    End If
            End Select
            CryptMode = "0"
        End If
        If CryptMode <> "" Then
            Dim OLDMODE As String = ""
            Dim wr As Boolean = True
            Dim FldName As String = "ST_S1"
            If AlreadyIn Then
                Dim s1 As String = ""
                sErr = ELS5App.Get_StammFeldX(StammNr, FldName, s1)
                Select Case sErr
                    Case 0
                        If s1 = CryptMode Then wr = False Else OLDMODE = s1
                    Case Else
                        Dim m As String = using2S("Get_StammFeldX(#) '#'", FldName, trsDsc)
                        DisplayAppError(m, sErr)
                        Return False
                End Select
            End If
            If wr Then
                Dim s As String
                If Is01 OrElse Is0C Then
                    s = "Auth.-Mode"
                Else
                    s = LOAD_LG.lg(17)
                    s = "Crypt-Mode"
                End If
                s &= using2S(": # -> #", OLDMODE, CryptMode)
                sErr = ELS5App.Set_StammFeldX(StammNr, FldName, CryptMode, s, ELS_Bediener, True)
                If sErr <> 0 Then
                    Dim m As String = using2S("Set_StammFeldX(#) '#'", trsTyp2 & "." & trsSNr8, trsDsc)
                    DisplayAppError(m, sErr)
                    Return False
                End If
                If JustInserted = False Then UpdateCnt += 1
            End If
        End If
        ' New records got sTypNr from StammInsert, so the type check is only for existing ones.
        If JustInserted Then Return True
        ' With a single stammtype the stored type is never compared.
        If StammtypCnt > 1 Then
            'Transpondertyp pruefen
            'wenn fremdes -> updaten
            Dim sT As String = str0(sTypNr, 2)
            Dim FldName As String = "StammTyp"
            Dim StammtypIn As String = ""
            sErr = ELS5App.Get_StammFeldX(StammNr, FldName, StammtypIn)
            If sErr Then
                Dim m As String = using2S("Get_StammFeldX(#) '#'", FldName, trsDsc)
                DisplayAppError(m, sErr)
                Return False
            End If
            If StammtypIn <> sT Then
                Dim s As String = LOAD_LG.lg(44) & ": "
                ' Types are shown one-based: a change from type 0 to 2 reads "1 -> 3".
                s &= using2I("# -> #", valI(StammtypIn) + 1, sTypNr + 1)
                sErr = ELS5App.Set_StammFeldX(StammNr, FldName, sT, s, ELS_Bediener, True)
                If sErr Then
                    Dim m As String = using2S("Set_StammFeldX(#) '#'", FldName & "=" & sT, trsDsc)
                    DisplayAppError(m, sErr)
                    Return False
                End If
                If JustInserted = False Then UpdateCnt += 1
            End If
        End If
        Return True
ErrExit:
        Exit Function
' Any runtime error, such as a type that is not hex, is reported with its number and the function
' returns False.
err_catch:
        Dim Snum As Integer
        Dim sdesc As String
        Dim sMsg As String
        Snum = Err.Number
        sdesc = Err.Description
        sMsg = USINGX.using2S(LOAD_LG.lg(37), Hex(Snum), Snum) & vbCrLf & sdesc
        MsgBox1(sMsg, MsgBoxStyle.Exclamation, "")
        Resume ErrExit
    End Function
End Module
