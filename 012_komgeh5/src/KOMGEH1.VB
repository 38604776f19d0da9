Module KOMGEH1
	Public DB_SERV As String
	Public DB_START As String
	Public Const MAX_SZ As Integer = 51
	Public Const TIMER_START As Integer = 1
	Public Const TIMER_DONE As Integer = 2
	
	Public Const LG_GR As Integer = 1
	Public Const LG_UK As Integer = 2
	Public Const LG_NL As Integer = 3
	Public Const LG_FR As Integer = 4
	Public Const LG_SP As Integer = 5
	Public Const LG_IT As Integer = 6
	Public AppTitle As String
	Public AppDir As String
	Public SybaseWin32Dir As String
	Public ELS5_IniFile As String
	Public xLG_PG As Integer
	Public lg(MAX_SZ) As String
	Public SQLCLIENT, SQLANY1X As Boolean
	Public Do_DbStop As Boolean
	Public CancelRequest As Boolean
	Public DO_DEBUGMODE As Boolean
	
	
	Public Sub KillX(ByVal f As String)
		
		On Error GoTo err1
		Kill(f)
		Exit Sub
		
err1: 
		Dim errno As Integer = Err.Number
		If errno <> 53 Then
			Dim s As String = Err.Description
			Dim msg As String = using1I(lg(36), errno) & vbNewLine & s
			MsgBox1(msg, MsgBoxStyle.Exclamation)
		End If
		Resume Next
	End Sub
	
	Public Function MsgBox1(ByVal msg As String, ByVal mbs As MsgBoxStyle, Optional ByVal xtitle As String = "") As MsgBoxResult
		Application.DoEvents()
		If xtitle = "" Then
			MsgBox1 = MsgBox(msg, mbs, AppTitle)
		Else
			MsgBox1 = MsgBox(msg, mbs, xtitle)
		End If
	End Function
	
	Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
		StringC = New String(c, count)
	End Function
	
	Public Function StringS(ByVal c As String, ByVal count As Integer) As String
		StringS = New String(CChar(c), count)
	End Function
	
	Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
		Dim s As String
		s = StringS("0", stellen) & CStr(x)
		str0 = Right(s, stellen)
	End Function
	
	Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
		StrEqual = LCase(Trim(s1)) = LCase(Trim(s2))
	End Function
	
	Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
		hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
	End Function
	
	Public Function valHexStrB(ByVal v As String) As Byte
		On Error GoTo ErrorHandler
		valHexStrB = CByte("&H" & v)
Finish: 
		Exit Function
		
ErrorHandler: 
		If v = "" Or v = "&H" Then Resume Finish
		If DO_DEBUGMODE Then
			MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
		End If
		Resume Finish
	End Function
	
	Private WindowCaption As String
	Private WindowHWnd As Integer
	
	Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
		Dim l As Integer, lTest As Integer, ff As Boolean
		
		Dim lngResult As Integer
		
		lngResult = GetWindowTextLength(hwnd)
		If lngResult > 0 Then
			lngResult = lngResult + 1
			Dim wText As String = New String(System.Char.MinValue, lngResult)
			lngResult = GetWindowText(hwnd, wText, lngResult)
			If lngResult > 0 Then
				Dim s As String = Mid(wText, 1, lngResult), k As Integer
				l = InStr(1, s, WindowCaption, CompareMethod.Text)
				If l > 0 Then
					If ProcID = 1111 Then
						k = Len(WindowCaption)
						ff = (l = 1) And (lngResult = k)
						If Not ff Then
							ff = (Mid(s, k + 1, 27) = " - Adaptive Server Anywhere")
						End If
						If Not ff Then
							ff = (Mid(s, k + 1, 15) = " - SQL Anywhere")
						End If
						If Not ff Then
							If l = 1 Then
								lTest = InStr(k + 1, s, "SQL Anywhere", CompareMethod.Text)
								ff = (lTest > 0)
							End If
						End If
					Else
						ff = True
					End If
					If ff Then
						WindowHWnd = hwnd
						Exit Function
					End If
				End If
			End If
		End If
		
		EnumWindowsProc = 1
	End Function
	
	Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
		Dim lngResult As Integer, ProcID As Integer
		WindowCaption = wCaption
		WindowHWnd = 0
		If FindOnly Then ProcID = 1111 Else ProcID = 1234
		
		lngResult = EnumWindows(AddressOf EnumWindowsProc, ProcID)
		If lngResult = 0 Then
			If WindowHWnd <> 0 Then
				hwnd = WindowHWnd
				FindWindowByEnum = True
			End If
		End If
	End Function
	
	Public Sub SetSelText(ByVal t As System.Windows.Forms.TextBox)
		Dim l As Integer = Len(t.Text)
		If l <> t.SelectionLength Then
			t.SelectionStart = 0
			t.SelectionLength = l
		End If
	End Sub
	
	Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
		Format2 = s1 & " (" & s2 & ")"
	End Function
	
	Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean, ByRef IsLocked As Boolean) As Boolean
		Dim s As String
		IsLocked = False
		If Trim(filename) = "" Then Exit Function
		Dim fn As Integer = FreeFile
		On Error GoTo ErrorHandler
		FileOpen(fn, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
		FileClose(fn)
		FileExists = True
Finish: 
		Exit Function
		
ErrorHandler: 
		Select Case Err.Number
			Case 53
				If DisplayErrMsg Then
					Beep()
					MsgBox1(using1S(lg(12), filename), MsgBoxStyle.Exclamation)
				End If
			Case 70
				IsLocked = True
				FileExists = True
			Case Else
				If DisplayErrMsg Then
					Beep()
					s = Format2(CStr(Err.Number), Err.Description)
					MsgBox1(using2S(lg(13), s, filename), MsgBoxStyle.Exclamation)
				End If
		End Select
		Resume Finish
	End Function
	
	Public Function Extract_Pathname(ByVal f As String) As String
		Dim i As Integer
		For i = Len(f) To 1 Step -1
			If Mid(f, i, 1) = "\" Then
				If i > 1 Then
					Extract_Pathname = Mid(f, 1, i - 1)
					Exit Function
				Else
					Exit For
				End If
			End If
		Next i
		Extract_Pathname = ""
	End Function
	
	Public Sub pause(ByVal msec As Integer)
		Dim x As Integer
		x = PauseTimer(msec, TIMER_START)
		Do While Not PauseTimer(0, TIMER_DONE)
			System.Windows.Forms.Application.DoEvents()
		Loop 
	End Sub
	
	Private i As Integer
	Private j As Integer
	Private k As Integer
	Private l As Integer
	Private m As Integer
	Private n As Integer
	Private p As Boolean
	
	Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim endzeit As Integer
		Select Case mode
			'Start the Timer
			Case TIMER_START
				i = CInt(DateAndTime.Timer * 100)
				l = msec \ 10
				'Check whether Timer expired
			Case TIMER_DONE
				endzeit = CInt(DateAndTime.Timer * 100)
				If (i > endzeit) Or ((endzeit - i) > l) Then
					l = 0
					PauseTimer = True
				End If
		End Select
	End Function

	Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim endzeit As Integer
		Select Case mode
			Case TIMER_START
				j = CInt(DateAndTime.Timer * 100)
				m = msec \ 10
			Case TIMER_DONE
				endzeit = CInt(DateAndTime.Timer * 100)
				If (j > endzeit) Or ((endzeit - j) > m) Then
					m = 0
					xTimer1 = True
				End If
		End Select
	End Function

	Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim endzeit As Integer
		Select Case mode
			Case TIMER_START
				k = CInt(DateAndTime.Timer * 100)
				n = msec \ 10
			Case TIMER_DONE
				endzeit = CInt(DateAndTime.Timer * 100)
				If (k > endzeit) Or ((endzeit - k) > n) Then
					n = 0
					xTimer2 = True
				End If
		End Select
	End Function

	Private Function SelectFbServerName(ByVal FbDbName As String) As String
		SelectFbServerName = ""
		If Not USE_FBSQL Then Exit Function
		Dim i As Integer = InStr(1, FbDbName, ":", CompareMethod.Text)
		Dim j As Integer = InStr(1, FbDbName, ":\", CompareMethod.Text)
		If i >= j Then Exit Function
		If i > 1 Then
			SelectFbServerName = Mid(FbDbName, 1, i - 1)
		End If
	End Function
	
	Public Function Start_els5db() As Boolean
		Dim ctr As Integer
		Dim hwnd As Integer
		Dim msc As String
		Dim ok As Boolean, IsLocked As Boolean
		Dim rtdsk50, dbeng50, dbsrv50, dbeng_found As Boolean
		Dim i As Integer
		Dim dbeng_chk, dbsrv_chk As Boolean
		Dim dbengx, dbsrvx, cmd, msg As String, sp() As String, xcmd As String
		
		Do_DbStop = False
		SQLSERVER = False
		SQLCLIENT = False
		USE_MSSQL = False
		USE_FBSQL = False
		FB_DBNAME = ""
		SybaseWin32Dir = ""
		SQLANY1X = False
		If Not FileExists(ELS5_IniFile, True, IsLocked) Then Exit Function
		
		xcmd = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
		If xcmd <> "" Then
			DB_SERV = xcmd
			DB_START = DB_SERV & ":els5"
		End If
		cmd = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
		If cmd = "" Then
			msg = using1S(lg(31), ELS5_IniFile) & vbNewLine
			msg = msg & using2S(lg(32), "SQLstart", DB_SERV)
			MsgBox1(msg, MsgBoxStyle.Exclamation)
			Exit Function
		End If
		USE_ODBC = InStr(1, cmd, "$(ODBC)", CompareMethod.Text) > 0
		If USE_ODBC Then
			xcmd = Replace(cmd, "$(ODBC)", "", 1, 1, CompareMethod.Text)
			cmd = Trim(xcmd)
			USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
			USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
			If USE_MSSQL Or USE_FBSQL Then
				SQLSERVER = (InStr(1, cmd, "$(SERVER)", CompareMethod.Text) = 1)
				If SQLSERVER Then
					SQLSERVER = True
				Else
					SQLCLIENT = True
				End If
				If USE_FBSQL Then
					ctr = InStr(1, cmd, "$(DBNAME)", CompareMethod.Text)
					If ctr > 0 Then
						xcmd = Trim(Mid(cmd, ctr + 9))
						FB_DBNAME = xcmd
						If SQLSERVER Then
							xcmd = SelectFbServerName(FB_DBNAME)
							If xcmd <> "" Then
								If StrUnEqual(xcmd, "LocalHost") Then
									SQLSERVER = False
									SQLCLIENT = True
								End If
							End If
						End If
					End If
				End If
				Return True
			End If
			Check_SqlAny1xWin32Dir(0)
			If SybaseWin32Dir = "" Then Check_Sybase89Win32Dir(0)
			SQLCLIENT = InStr(1, cmd, "$(CLIENT)", CompareMethod.Text) > 0
			If SQLCLIENT Then Return True
		End If
		
		sp = Split(cmd, " ", -1, CompareMethod.Text)
		If UBound(sp) = -1 Then
			Return True
		End If
		
		msc = LCase(sp(0))
		xcmd = Replace(cmd, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
		If xcmd <> "" Then cmd = xcmd
		
		SQLCLIENT = InStr(1, LCase(cmd), "dbclient", CompareMethod.Text) > 0
		If Not SQLCLIENT Then
			SQLCLIENT = SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1"
			If Not SQLCLIENT Then
				dbsrv50 = InStr(1, msc, "dbsrv50", CompareMethod.Text) > 0
				dbeng50 = InStr(1, msc, "dbeng50", CompareMethod.Text) > 0
				rtdsk50 = InStr(1, msc, "rtdsk50", CompareMethod.Text) > 0
				If Not (dbsrv50 Or dbeng50 Or rtdsk50) Then
					For i = 18 To 8 Step -1
						dbengx = using1I("dbeng#", i)
						dbsrvx = using1I("dbsrv#", i)
						dbeng_chk = InStr(1, msc, dbengx, CompareMethod.Text) > 0
						dbsrv_chk = InStr(1, msc, dbsrvx, CompareMethod.Text) > 0
						If dbeng_chk Or dbsrv_chk Then
							If i < 10 Then
								Check_Sybase89Win32Dir(i)
							Else
								Check_SqlAny1xWin32Dir(i)
							End If
							Exit For
						End If
					Next i
				End If
				SQLSERVER = (dbsrv50 Or dbsrv_chk)
				If Not SQLSERVER Then
					SQLSERVER = SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1"
				End If
			End If
		End If

		ok = FindWindowByEnum(DB_SERV, hwnd, True)
		If ok Then
			If cmd <> "" Then
				Do_DbStop = SQLCLIENT
				If Not Do_DbStop Then
					Do_DbStop = InStr(1, LCase(cmd), "rtdsk50", CompareMethod.Text) > 0
				End If
			End If
			Return True
		End If
		
		'check for ASA 9 service dbsrv50 on XP
		If SQLSERVER Then
			Dim state As Integer
			DB_SERVICE.Check_ASANYservice(state)
			If DB_SERVICE.ASANYServiceFound Then
				Return True
			End If
		End If
		
		If cmd = "" Then Return True
		On Error GoTo error1
		Call Shell(cmd, AppWinStyle.MinimizedNoFocus)
		On Error GoTo 0

		xTimer1(20000, TIMER_START)
		Do 
			pause(200)
			ok = FindWindowByEnum(DB_SERV, hwnd, True)
			If ok = True Then
				pause(100)
				Exit Do
			End If
			If ctr <> 2 Then
				xcmd = ""
				If SQLCLIENT Then
					xcmd = "Client"
				ElseIf dbeng_chk Or dbsrv_chk Then
					If SQLANY1X Then
						xcmd = "SQL Anywhere"
					Else
						xcmd = "Sybase Adaptive Server Anywhere"
					End If
				ElseIf Not SQLSERVER Then
					xcmd = "Sybase SQL Anywhere"
				End If
				If xcmd <> "" Then
					ok = FindWindowByEnum(xcmd, hwnd, True)
					If ok = True Then
						ctr = 1
						If Not dbeng_found Then
							If SQLCLIENT Then
								xcmd = "Startup error"
								dbeng_found = FindWindowByEnum(xcmd, hwnd, True)
							Else
								xcmd = "Error"
								dbeng_found = FindWindowByEnum(xcmd, hwnd, True)
								If Not dbeng_found Then
									xcmd = "Fehler"
									dbeng_found = FindWindowByEnum(xcmd, hwnd, True)
								End If
							End If
						End If
					ElseIf ctr = 1 Then
						ctr = 2
						If dbeng_found Then
							xTimer1(1000, TIMER_START)
						Else
							xTimer1(5000, TIMER_START)
						End If
					End If
				End If
			End If
			If ctr <> 1 Then
				If xTimer1(0, TIMER_DONE) Then
					msg = using1S(lg(33), DB_SERV)
					MsgBox1(msg, MsgBoxStyle.Critical)
					Exit Function
				End If
			End If
		Loop 
		
		If SQLSERVER Then
			If dbsrv50 Then
				pause(10000)
			Else
				pause(5000)
			End If
		Else
			Do_DbStop = True
		End If
		Return True
		
Finish: 
		Exit Function
		
Error1: 
		Dim xcmd2 As String = cmd & vbNewLine & vbNewLine & lg(34) & ": " & Err.Number & vbNewLine & Err.Description

		MsgBox1(xcmd2, MsgBoxStyle.Exclamation)
		Resume Finish
	End Function
	
	Public Sub Stop_els5db()
		Dim cmd As String
		Dim hwnd As Integer
		
		If Not Do_DbStop Then Exit Sub
		
		On Error GoTo ErrorHandler
		pause(100)
		If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Sub
		cmd = SybaseWin32Dir & "dbstop.exe -x " & DB_SERV
		
		Call Shell(cmd, AppWinStyle.MinimizedNoFocus)
		
		xTimer1(1000, TIMER_START)
Timerloop: 
		pause(100)
		If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Sub
		If xTimer1(0, TIMER_DONE) Then Exit Sub
		GoTo Timerloop
		
Finish: 
		Exit Sub
		
ErrorHandler: 
		Resume Finish
	End Sub
	
	Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest(,) As String, ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean
		Dim t As String
		Dim recctr, i, errno As Integer
		Dim closed, success As Boolean
		
		recfound = 0
		moredata = False
		If p Then
			Beep()
			MsgBox("<Can't execute read(X)>" & vbNewLine & _
					"<last reading from database still in progress>", MsgBoxStyle.Exclamation)
			Exit Function
		End If
		p = True
		t = "prepare S1 from select " & xfield
		If xtable <> "" Then t = t & " from " & xtable
		If xwhere <> "" Then t = t & " " & xwhere
		If xorder <> "" Then t = t & " " & xorder
		
		success = SendWsqlExec(t, errno, 1, closed)
		If Not success Then GoTo Finish
		success = SendWsqlExec("DECLARE C1 CURSOR FOR S1", errno, 0, closed)
		If Not success Then GoTo Finish
		If IgnoreRet = IGNORE_TABLE_NOT_FOUND Then
			success = SendWsqlExec("OPEN C1", errno, IgnoreRet, closed)
			If Not success Then GoTo Finish
			If closed Then
				ReadXRowsXFields = True
				GoTo Finish
			End If
		Else
			success = SendWsqlExec("OPEN C1", errno, 0, closed, t)
		End If
		If Not success Then GoTo Finish
		
		Dim s(maxcol) As String
		Do 
			recctr = recctr + 1
			If recctr > maxrec Then
				recctr = recctr - 1
				Exit Do
			End If
			
			success = FetchSqlDb(256, maxcol, s, 1, IgnoreRet, closed)
			If Not success Then
				recctr = recctr - 1
				Exit Do
			End If
			If recctr > maxrec Then ' record couldn't be stored
				recctr = recctr - 1
				moredata = True
				Exit Do
			End If
			For i = 1 To maxcol
				dest(recctr, i) = s(i)
			Next 
		Loop 
		
		success = SendWsqlExec("CLOSE C1", errno, 0, closed)
		success = SendWsqlExec("DROP STATEMENT S1", errno, 0, closed)
		recfound = recctr
		ReadXRowsXFields = True
		
Finish: 
		p = False
	End Function
	
	Public Function Get_Count(ByVal xtable As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
		Dim xfield, xwhere, xorder As String
		Dim maxcol, maxrec As Integer
		Dim success As Boolean
		Dim IsEOF As Boolean, recfound As Integer
		Dim x(,) As String
		Dim r As Integer
		
		Get_CountError = False
		xfield = "count(*)"
		xwhere = ""
		xorder = ""
		maxcol = 1
		maxrec = 1
		ReDim x(maxrec, maxcol)
		success = ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, x, IGNORE_TABLE_NOT_FOUND, recfound, IsEOF)
		If Not success Then
			x = Nothing
			Get_CountError = True
			Get_Count = DefaultValue
		Else
			r = Val(x(1, 1))
			If r = 0 Then
				Get_Count = DefaultValue
			Else
				Get_Count = r
			End If
			x = Nothing
		End If
	End Function
	
	' The form with a where clause, as the linked DATABASE module calls it
	Public Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
		Get_Count = Get_Count(Trim(xtable & " " & xwhere), DefaultValue, Get_CountError)
	End Function
	
	Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
		Dim xorder As String
		Dim maxcol, maxrec As Integer
		Dim success As Boolean
		Dim IsEOF As Boolean, recfound As Integer
		Dim x(,) As String
		
		Get_ResultError = False
		xorder = ""
		maxcol = 1
		maxrec = 1
		ReDim x(maxrec, maxcol)
		success = ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, x, IGNORE_ROWNOTFOUND, recfound, IsEOF)
		If Not success Then
			x = Nothing
			Get_ResultError = True
			Exit Function
		End If
		Get_Result = Val(x(1, 1))
		x = Nothing
	End Function
	
	Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean) As String
		Dim xy As String
		Dim maxcol, maxrec As Integer
		Dim success As Boolean
		Dim IsEOF As Boolean, recfound As Integer
		Dim x(,) As String
		
		Get_FieldError = False
		maxcol = 1
		maxrec = 1
		ReDim x(maxrec, maxcol)
		success = ReadXRowsXFields(xtable, xfield, xwhere, "", maxcol, maxrec, x, IGNORE_ROWNOTFOUND, recfound, IsEOF)
		If Not success Then
			x = Nothing
			Get_FieldError = True
			Get_Field = ""
			Exit Function
		End If
		xy = x(1, 1)
		x = Nothing
		Get_Field = xy
	End Function
	
	Public Sub AddBS(ByRef f As String)
		If f = "" Then Exit Sub
		If Right(f, 1) <> "\" Then f = f & "\"
	End Sub
	
	Private Const cLPSTR_TEXTMAX As Integer = 256
	
	Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
		Dim appname As String = section & vbNullChar
		Dim keyname As String = SearchString & vbNullChar
		Dim keydflt As String = DefaultString & vbNullChar
		Dim retlen As Integer
		Dim returned As String = New String(System.Char.MinValue, cLPSTR_TEXTMAX)
		Dim filename As String = Inifile & vbNullChar

		retlen = GetPrivateProfileString(appname, keyname, keydflt, returned, cLPSTR_TEXTMAX, filename)
		SearchIniString = Mid(returned, 1, retlen)
	End Function
	
	Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)
		Dim envname As String
		Dim i, j, k As Integer
		Dim x As String
		Dim s, xy As String
		Dim b As Boolean
		
		SybaseWin32Dir = ""
		If nr = 0 Then
			j = 8
			k = 9
		Else
			j = nr : k = nr
		End If
		For i = j To k
			envname = using1I("ASANY#", i)
			x = Environ(envname)
			If x = "" Then Continue For
			s = x & "\win32\"
			xy = s & "dbbackup.exe"
			b = FileExists(xy, False, False)
			If Not b Then Continue For
			xy = s & "dbstop.exe"
			b = FileExists(xy, False, False)
			If Not b Then Continue For
			SybaseWin32Dir = s
			Exit For
		Next i
	End Sub
	
	Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
		Dim envname As String
		Dim i, j, k As Integer
		Dim x As String
		Dim s, xy As String
		Dim b As Boolean
		
		SybaseWin32Dir = ""
		If nr = 0 Then
			j = 18
			k = 10
		Else
			j = nr : k = nr
		End If
		For i = j To k Step -1
			envname = using1I("SQLANY#", i)
			x = Environ(envname)
			If x Is Nothing Then x = ""
			If x = "" Then
				If nr = 12 Then
					x = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
					If x = "" Then
						x = AppDir & "sqlany12"
					End If
				End If
			End If
			If x = "" Then GoTo NextIteration
			If i = 10 Then
				s = x & "\win32\"
			Else
				s = x & "\Bin32\"
			End If
			xy = s & "dbbackup.exe"
			b = FileExists(xy, False, False)
			If Not b Then GoTo NextIteration
			xy = s & "dbstop.exe"
			b = FileExists(xy, False, False)
			If Not b Then GoTo NextIteration
			SybaseWin32Dir = s
			SQLANY1X = True
			Exit For
NextIteration:
		Next i
	End Sub
	
	Public Function MainInit() As Boolean
		Dim i As Short
		Dim ok, IsLocked As Boolean
		Dim value As New Compatibility.VB6.FixedLengthString(2)
		Dim macroname As String
		Dim atom As Integer
		
		Dim p As String = " " & UCase(Command()) & " "
		Dim s As String
		If p = " TESTDEBUG_V5 " Then
			DO_DEBUGMODE = True
			s = "DQRXP35885" & Chr(0)
			atom = GlobalAddAtom(s)
			ChDir(My.Application.Info.DirectoryPath)
			ChDir("..\..\..")
			AppDir = CurDir()
		Else
			If p = " /DQRXP35885 " Then
				s = "DQRXP35885" & Chr(0)
				atom = GlobalAddAtom(s)
			End If
			AppDir = My.Application.Info.DirectoryPath
		End If
		AppTitle = "KOMGEH"
		If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir) ' a path with a drive letter
		ChDir(AppDir)
		AddBS(AppDir)
		If Right(p, 2) = "\ " Then
			ELS5_IniFile = Trim(p) & "els5.ini"
		Else
			ELS5_IniFile = AppDir & "els5.ini"
		End If
		value.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")
		
		Select Case value.Value
			Case "UK"
				xLG_PG = 2
			Case "NL"
				xLG_PG = 3
			Case "FR"
				xLG_PG = 4
			Case "SP"
				xLG_PG = 5
			Case "IT"
				xLG_PG = 6
			Case Else
				value.Value = "GR"
				xLG_PG = 1
		End Select
		s = AppDir & "els5-komgeh.lg"
		ok = FileExists(s, False, IsLocked)
		If Not ok Then
			Select Case value.Value
				Case "FR", "UK"
					macroname = using1S("Language file: # not found !", s)
				Case Else
					macroname = using1S("Textfile: # nicht gefunden !", s)
			End Select
			MsgBox1(macroname, MsgBoxStyle.Critical, AppTitle)
			Exit Function
		End If
		
		ok = LoadTextFile(s, value.Value, MAX_SZ)
		If Not ok Then Exit Function
		macroname = using1S(lg(14), AppTitle)
		AppTitle = lg(1)
		
		s = "DQRXP35885" & Chr(0)
		If Trim(p) & Chr(0) <> s Then
			i = GlobalFindAtom(s)
			If i = 0 Then
				s = using1S(lg(15), AppTitle)
				Beep()
				MsgBox1(s, MsgBoxStyle.Critical)
				Exit Function
			End If
			GlobalDeleteAtom(i)
		End If
		
		If FileExists(ELS5_IniFile, False, ok) Then
			s = SearchIniString(ELS5_IniFile, "Settings", "Device_KomGeh", "@")
			If s = "@" Then
				macroname = lg(16) & vbNewLine
				macroname = macroname & lg(17)
				If MsgBox1(macroname, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then
					Exit Function
				End If
				WriteIniString(ELS5_IniFile, "Settings", "Device_KomGeh", "1")
				macroname = lg(18) & vbNewLine
				macroname = macroname & StringS("_", 40) & vbNewLine & vbNewLine
				macroname = macroname & lg(19)
				MsgBox1(macroname, MsgBoxStyle.Information)
			End If
		End If
		
		DB_SERV = "els5db"
		DB_START = DB_SERV & ":els5"
		ok = Start_els5db()
		If Not ok Then
			MainInit = False
			Exit Function
		End If
		
		ok = ConnectAsQuadalin()
		If ok Then
			ok = Check_Online2()
			If ok Then
				MainInit = True
				Exit Function
			End If
			DisconnectQuadalin()
		End If
		Stop_els5db()
		
	End Function
	
	Public Sub WriteIniString(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String)
		Dim appname As String = section & vbNullChar
		Dim keyname As String = KeyString & vbNullChar
		Dim keydflt As String = WriteString & vbNullChar
		Dim filename As String = Inifile & vbNullChar

		Call WritePrivateProfileString(appname, keyname, keydflt, filename)
	End Sub
	
	Public Function Check_Online2() As Boolean
		Dim x As Integer, s1 As String, s2 As String, recfound As Integer, IsEOF As Boolean, tablename As String, xfield As String, xwhere As String, xorder As String
		Dim maxcol, maxrec As Integer
		Dim success As Boolean
		Dim optionen(,) As String

		tablename = "quadalin.VELS_Config"
		xfield = "optionen"
		xwhere = ""
		xorder = ""
		maxrec = 1
		maxcol = 1
		ReDim optionen(maxrec, maxcol)
		success = ReadXRowsXFields(tablename, xfield, xwhere, xorder, maxcol, maxrec, optionen, 0, recfound, IsEOF)
		If Not success Then
			optionen = Nothing
			Exit Function
		End If
		If recfound = 0 Then
			tablename = "ELS_Config"
			MsgBox1(using1S(lg(20), tablename), MsgBoxStyle.Critical)
			optionen = Nothing
			Exit Function
		End If
		x = Val(optionen(1, 1))
		optionen = Nothing

		If x And 2 Then
		Else
			s1 = lg(21)
			s2 = lg(22)
			MsgBox1(s1 & vbNewLine & s2, MsgBoxStyle.Exclamation)
		End If

		Check_Online2 = True
	End Function
	
	Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
		StrUnEqual = Not (LCase(Trim(s1)) = LCase(Trim(s2)))
	End Function
	
	Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
		Dim s, y, s2 As String, xlen As Integer
		
		s = Space(512)
		xlen = FormatMessage(&H1000, 0, ErrCode, 0, s, Len(s), 0)
		y = Left(s, xlen)
		If Right(y, 2) = vbNewLine Then
			s = Left(y, xlen - 2)
		Else
			s = y
		End If
		s2 = lg(34) & ": " & ErrCode
		Get_ApiErrMsg = Format2(s2, s)
	End Function
End Module
