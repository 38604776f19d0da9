' Wraps the ELS5App interface for an import client: it turns numeric result codes into bracketed
' messages, reads the logged-in operator, loads personnel numbers into a list control, lets the
' user pick a master-data type and inserts or updates one master record. GetLoggedUser has to run
' before InsertStamm, because it fills ELS_Bediener, which is passed as the operator to every
' insert and field change. GetPersonalNrAll fills the list with Feld1 values keyed by record
' number, and InsertStamm adds newly created records to that same list in the same form. Result
' codes from the interface are shown through DisplayAppError in a message box. Runtime errors go
' to each public function's Err_ handler, which reports the error number and leaves the function
' returning False.
Imports els5
Imports galrarel
Imports importCli553.INC_CLIENT
Imports importCli553.LOAD_LG
Imports importCli553.ELS_CLI_1
Imports importCli553.USINGX

Module ELS_CLI_2

    ''' <summary>
    ''' Operator name that GetLoggedUser sets and StammInsert and Set_StammFeldX receive as the
    ''' operator. It stays empty until GetLoggedUser runs.
    ''' </summary>
    Public ELS_Bediener As String

    ''' <summary>
    ''' Result codes returned by the ELS5App calls, which are compared as Integers. Zero means
    ''' success, and app_MoreDataAvailable (17) means another batch follows rather than an error.
    ''' </summary>
    Private Enum FunctionResult As Integer
        app_NoError = 0
        app_IsBusy = 1
        app_NotRunning = 2
        app_NotFound = 3
        app_NoPermission = 4
        app_DatabaseError = 5
        app_IsNotMinimized = 6
        app_IllegalValue = 7
        app_NotAllowed = 8
        app_LoginNotActive = 9
        app_OtherError = 10
        app_ItemAlreadyExists = 11
        app_InitError = 12
        app_InitAlreadyDone = 13
        app_LoginFailed = 14
        app_NotLoggedIn = 15
        app_TooMuchConnections = 16
        app_MoreDataAvailable = 17
        app_DatabaseNotFound = 18
    End Enum


    ''' <summary>
    ''' Maps a result code to text, partly from the lg table and partly from fixed strings. Any code
    ''' not listed, including 0 and anything above 18, falls through to the generic lg(42) text.
    ''' </summary>
    Private Function GetAppErrMsg(ByVal FctResult As Integer) As String
        Dim errmsg As String

        If FctResult = FunctionResult.app_IsBusy Then
            errmsg = lg(34)
        ElseIf FctResult = FunctionResult.app_NotRunning Then
            errmsg = "ELS wird zur Zeit nicht ausgeführt"
        ElseIf FctResult = FunctionResult.app_NotFound Then
            errmsg = lg(35)
        ElseIf FctResult = FunctionResult.app_NoPermission Then
            errmsg = lg(36)
        ElseIf FctResult = FunctionResult.app_DatabaseError Then
            errmsg = lg(37)
        ElseIf FctResult = FunctionResult.app_IsNotMinimized Then
            errmsg = "ELS ist nicht minimiert"
        ElseIf FctResult = FunctionResult.app_IllegalValue Then
            errmsg = lg(38)
        ElseIf FctResult = FunctionResult.app_NotAllowed Then
            errmsg = lg(39)
        ElseIf FctResult = FunctionResult.app_LoginNotActive Then
            errmsg = "Loginfenster ist nicht aktiviert"
        ElseIf FctResult = FunctionResult.app_OtherError Then
            errmsg = lg(40)
        ElseIf FctResult = FunctionResult.app_ItemAlreadyExists Then
            errmsg = lg(41)
        ElseIf FctResult = FunctionResult.app_InitError Then
            errmsg = "<ELS5 - Fehler in Funktion MainInit()>"
        ElseIf FctResult = FunctionResult.app_InitAlreadyDone Then
            errmsg = "<ELS5 - Funktion MainInit() wurde bereits ausgeführt>"
        ElseIf FctResult = FunctionResult.app_LoginFailed Then
            errmsg = "<ELS5-Login - Unbekannter Name oder falsches Kennwort>"
        ElseIf FctResult = FunctionResult.app_NotLoggedIn Then
            errmsg = "<ELS5 - Nicht eingeloggt>"
        ElseIf FctResult = FunctionResult.app_TooMuchConnections Then
            errmsg = "<Zuviele Verbindung mit els5clisrv>"
        ElseIf FctResult = FunctionResult.app_MoreDataAvailable Then
            errmsg = "<Es sind noch mehr Daten verfügbar>"
        ElseIf FctResult = FunctionResult.app_DatabaseNotFound Then
            errmsg = "<Datenbank wurde nicht gefunden>"

        Else
            ' Example: an unknown code 25 gives lg(42) followed by ": 25", which is then wrapped
            ' as "<...: 25>".
            errmsg = lg(42) & ": " & CStr(FctResult)
        End If
        ' Every message ends up in angle brackets; texts that already carry them are not wrapped
        ' again.
        If Left(errmsg, 1) <> "<" Then errmsg = "<" & errmsg & ">"
        GetAppErrMsg = errmsg
    End Function

    ''' <summary>
    ''' Shows a message only when AppError is nonzero and differs from IgnoreError. IgnoreError
    ''' defaults to 0, so every failure is shown. It returns True when a box was shown, though the
    ''' callers here do not use that value.
    ''' </summary>
    Private Function DisplayAppError(ByVal FunctionName As String, ByVal AppError As Integer, Optional ByVal IgnoreError As FunctionResult = FunctionResult.app_NoError) As Boolean
        ' Displays error message in MsgBox from ELS fctresult (AppError)

        Dim errmsg As String
        If (AppError <> 0) AndAlso (AppError <> IgnoreError) Then
            ' The first line is lg(43) with the function name substituted in. The second line is
            ' the bracketed text from GetAppErrMsg. Focus moves to the client before the box
            ' opens.
            errmsg = using1S(lg(43), FunctionName) & ControlChars.CrLf & GetAppErrMsg(AppError)
            client.xSetFocus()
            MsgBox1(errmsg, 48, "")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when LoggedUser reports 0. On failure it shows the error and returns
    ''' False, but ELS_Bediener has already been rewritten with the suffix by then.
    ''' </summary>
    Public Function GetLoggedUser() As Boolean
        On Error GoTo Err_

        ELS_Bediener = ""
        Dim res As Integer = ELS5App.LoggedUser(ELS_Bediener)
        ' Keeps at most the first 14 characters and then marks the name as coming from the import.
        ' For example, "ABCDEFGHIJKLMNOPQR" becomes "ABCDEFGHIJKLMN <imp>".
        ELS_Bediener = Mid(ELS_Bediener, 1, 14) & " <imp>"
        If res <> 0 Then
            DisplayAppError("LoggedUser", res)
            Exit Function
        End If
        Return True

Exit_:
        Exit Function
' Shows the error number in hex and decimal through lg(44), then Resume Exit_ clears the error and
' leaves the function with its default False.
Err_:
        Dim ErrNumber As Integer = Err.Number
        Dim ErrDescr As String = Err.Description
        MsgBox1(using2S(lg(44), Hex(ErrNumber), CStr(ErrNumber)) & ControlChars.CrLf & ErrDescr, 48, "")
        Resume Exit_
    End Function

    ''' <summary>
    ''' Input shorter than 19 characters comes back unchanged. Otherwise characters 9–10 (day), 6–7
    ''' (month), 1–4 (year) and 12–16 (hour and minute) are rearranged, so anything from character
    ''' 17 on, such as seconds, is dropped.
    ''' </summary>
    Private Function DateTimeDbToGr(ByVal d As String) As String
        ' Convert Db-Date (yyyy.mm.dd hh:nn) to UI date (dd.mm.yyyy hh:nn)

        If Len(d) < 19 Then
            Return d
        End If

        Return Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)

    End Function


    ''' <summary>
    ''' Makes sure the text starts and ends with a single quote: abc and 'abc both become 'abc', and
    ''' an empty string becomes ''. A lone quote is left as it is, because it counts as both the
    ''' first and the last character.
    ''' </summary>
    Private Function AddHk(ByVal s As String) As String

        If s = "" Then Return "''"
        Dim x As String
        If Not Left(s, 1) = "'" Then
            x = "'" & s
        Else
            x = s
        End If
        If Not Right(s, 1) = "'" Then
            x &= "'"
        End If
        Return x
    End Function

    ''' <summary>
    ''' Refills the list with the Feld1 value of every record of types 0 to 4, storing each record
    ''' number as ItemData. Sorting is off while items are added and is turned back on at the end.
    ''' It returns False after any reported error.
    ''' </summary>
    Public Function GetPersonalNrAll(ByVal lst As ctrl_lst) As Boolean
        Dim PersNr As String
        Dim fldValue As String = ""
        Dim i As Integer
        Dim Idx As Integer
        Dim FctResult As FunctionResult
        Dim moreData As Boolean
        On Error GoTo Err_

        lst.Clear()
        lst.Sorted = False
        Const maxFldBuffer = 100

        For stTyp As Byte = 0 To 4
            ' i is the position passed to Get_NextStammData. It restarts at 0 for each type and
            ' afterwards holds the last record number parsed, which is the value sent with the
            ' next batch request.
            i = 0
            moreData = True
            Do While moreData
                ' The field names to return, separated by a tab, are set again before every call,
                ' because the reply comes back in the same variable.
                fldValue = "StammNr" & vbTab & "Feld1"
                FctResult = ELS5App.Get_NextStammData(stTyp, i, fldValue, maxFldBuffer)
                ' MoreDataAvailable keeps the loop running. NoError processes this batch and then
                ' ends the type, NotFound ends the type without parsing anything, and any other
                ' code shows the error and returns False.
                moreData = FctResult = FunctionResult.app_MoreDataAvailable
                If moreData Then
                    FctResult = FunctionResult.app_NoError
                Else
                    If FctResult = FunctionResult.app_NotFound Then Exit Do
                    If FctResult <> FunctionResult.app_NoError Then
                        DisplayAppError(using1I("Get_NextStammNr(#)", i), FctResult) : Exit Function
                    End If
                End If
                ' Records are separated by ChrW(16) and the fields within a record by a tab. For
                ' example, "12" & vbTab & "A100" & ChrW(16) & "13" & vbTab & "A101" adds A100 with
                ' data 12 and A101 with data 13, and leaves i at 13.
                Dim totNr As String() = Split(fldValue, ChrW(16))

                For itemIdx As Integer = 0 To totNr.Length - 1
                    Dim ekNr As String() = Split(totNr(itemIdx), vbTab)
                    ' Each record must have exactly two fields; otherwise the whole load stops
                    ' with a message and returns False.
                    If ekNr.Length <> 2 Then
                        MsgBox1(using1I("Get_NextStammNr(#) - Error in FieldLength.!", i), MsgBoxStyle.Exclamation, AppTitle) : Exit Function
                    End If
                    i = valI(ekNr(0))
                    PersNr = ekNr(1)
                    ' A record with an empty Feld1 is left out of the list, but i has already
                    ' moved past it.
                    If PersNr = "" Then Continue For
                    Idx = lst.AddItem(PersNr)
                    lst.ItemData(Idx) = i
                Next
                ' Lets the UI process pending messages between batches, since a large table needs
                ' many calls.
                Application.DoEvents()
            Loop

        Next
        lst.Sorted = True

        Return True
Exit_:
        Exit Function
Err_:
        Dim ErrNumber As Integer = Err.Number
        Dim ErrDescr As String = Err.Description
        MsgBox1(using2S(lg(44), Hex(ErrNumber), CStr(ErrNumber)) & ControlChars.CrLf & ErrDescr, 48, "")
        Resume Exit_

    End Function

    ''' <summary>
    ''' Reads the descriptions of types 0 to 4 and counts the ones that are not empty. DbError is
    ''' only ever set to True here, so the caller has to clear it beforehand.
    ''' </summary>
    Public Function Select_StammTypNr(ByVal xtitle As String, ByRef StammtypCnt As Integer, ByRef DbError As Boolean) As Byte

        Dim StammTypDesc(4) As String
        Dim StammTypStr As String
        Dim FctResult As FunctionResult

        StammtypCnt = 0
        Dim i As Byte = 0
        Do
            StammTypDesc(i) = ""
            ' NotFound just leaves that description empty. Any other failure is shown, DbError is
            ' set and the function returns 0.
            FctResult = ELS5App.Get_StammtypDesc(i, StammTypDesc(i))
            If FctResult <> FunctionResult.app_NoError Then
                If FctResult <> FunctionResult.app_NotFound Then
                    StammTypStr = using1S("Get_NextStamm(#)", CStr(i))
                    DisplayAppError(StammTypStr, FctResult)
                    DbError = True : Exit Function
                End If
            End If

            If StammTypDesc(i) <> "" Then

                ' Removes only the first "&" in the description, so "&Ab&c" becomes "Ab&c".
                StammTypDesc(i) = Replace(StammTypDesc(i), "&", "", 1, 1)

                StammtypCnt = StammtypCnt + 1
            End If
            i += CByte(1)
        Loop While i <= 4
        If StammtypCnt = 0 Then DbError = True : Exit Function
        ' With one defined type, its index is returned. With none, DbError is set and 0
        ' is returned, so callers must check DbError. Cancel returns 255.
        If StammtypCnt = 1 Then
            For tIdx As Byte = 0 To 4
                If StammTypDesc(tIdx) <> "" Then Return tIdx
            Next
        End If

        Dim sf As New selectF
        sf.Text = xtitle
        sf.lblSelect.Text = lg(61)
        sf.lvSelect.Clear(True)
        sf.lvSelect.ColumnHeaders.Add(lg(62))
        sf.lvSelect.ColumnHeaders.Add(lg(63), 115)
        sf.lvSelect.FullRowSelect = True
        sf.lvSelect.MultiSelect = False
        sf.lvSelect.FitColumnWidth0(0, 115)

        Dim lvKey As String
        Dim lIt As ListViewItem

        ' Only types with a description get a row. The key carries the index, for example
        ' "styp-3", and the second column holds str0 of that index.
        For stIdx As Integer = 0 To 4
            If StammTypDesc(stIdx) = "" Then Continue For
            lvKey = using1I("styp-#", stIdx)
            lIt = sf.lvSelect.ListItems.Add(lvKey, StammTypDesc(stIdx), 5)
            lIt.SubItems.Add(str0(stIdx, 2))
        Next
        ' The dialog is unloaded on both the cancel path and the OK path.
        Dim Result As DialogResult = sf.ShowDialog()
        If Result <> DialogResult.OK Then
            sf.Unload()
            Return 255
        End If

        On Error Resume Next
        ' Character 6 of the key is the digit after "styp-", which works because the indices only
        ' run from 0 to 4.
        i = CByte(Mid(sf.lvSelect.SelectedItem.Name, 6, 1))
        On Error GoTo 0

        sf.Unload()
        Application.DoEvents()
        sf = Nothing

        Return i
    End Function

    ''' <summary>
    ''' Inserts one master record, or updates it when its card serial is already known. On success
    ''' the new record is added to lst. For an existing record, each of the five fields that differs
    ''' is rewritten, then ST_S1, KartenNr and StammTyp are checked. Updates to an existing record
    ''' are added to UpdateCnt.
    ''' </summary>
    Public Function InsertStamm(ByVal sTypNr As Byte, ByVal StammtypCnt As Integer, ByVal xname As String, ByVal vorname As String, ByVal kartennr As String, ByVal persnum As String, ByVal funktion As String, ByVal abteilung As String, ByVal trsTyp2 As String, ByVal trsSNr8 As String, ByRef AlreadyIn As Boolean, ByRef UpdateCnt As Integer, ByVal lst As ctrl_lst, ByVal DoTrsCryptMode As Boolean) As Boolean
        Dim newTrsArt2 As String
        Dim newTrsNr8 As String
        Dim newType As Byte
        Dim existingFieldX As String        ' Existing field in database
        Dim newFieldX As String             ' New field in database
        Dim fldNamex As String
        Dim value As String
        Dim Idx As Integer
        Dim CryptMode As Integer = 255
        Dim adStNr As Integer
        Dim FctResult As FunctionResult
        Dim ErrTitle As String
        Dim res As Integer
        Dim StammInsert As Boolean
        Dim isOk As Boolean

        On Error GoTo Err_
        AlreadyIn = False

        ' Without a card serial, the record gets type 255, "FF", eight zeros and CryptMode 255.
        ' With a serial, the given type text is converted by valHexStrB, and CryptMode becomes 1
        ' only when DoTrsCryptMode is set.
        If trsSNr8 = "" Then
            newTrsArt2 = "FF"
            newType = 255
            newTrsNr8 = StringS("0", 8)
        Else
            newTrsArt2 = trsTyp2
            newType = valHexStrB(newTrsArt2)
            newTrsNr8 = trsSNr8
            If DoTrsCryptMode Then CryptMode = 1
        End If
        adStNr = 0

        ' adStNr, passed in as 0, is the record number that all later field reads and writes use.
        FctResult = ELS5App.StammInsert(sTypNr, False, newType, newTrsNr8, xname, vorname, persnum, funktion, abteilung, ELS_Bediener, adStNr, True, CryptMode)
        If FctResult = FunctionResult.app_NoError Then
            StammInsert = True
            ' Only records without a serial but with a personnel number go into the list, in the
            ' same number and ItemData form that GetPersonalNrAll uses.
            If trsSNr8 = "" AndAlso Not persnum = "" Then
                Idx = lst.AddItem(persnum)
                lst.ItemData(Idx) = adStNr
            End If
        ElseIf (trsSNr8 <> "") AndAlso (FctResult = FunctionResult.app_ItemAlreadyExists) Then
            ' An existing entry is accepted only when a serial was given. Without a serial,
            ' ItemAlreadyExists is reported as an error.
            AlreadyIn = True
        Else
            ErrTitle = using2S("StammInsert(#) '#'", newTrsArt2 & "." & newTrsNr8, xname)
            DisplayAppError(ErrTitle, FctResult)
            Exit Function
        End If

        If Not StammInsert Then

            ' Compares Name, Vorname, Feld1, Feld2 and Feld3 with the import values and writes
            ' only those that differ, with a log text such as "A -> B".
            For fldIdx As Integer = 1 To 5
                fldNamex = ""
                Select Case fldIdx
                    Case 1
                        fldNamex = "Name"
                    Case 2
                        fldNamex = "Vorname"
                    Case 3
                        fldNamex = "Feld1"
                    Case 4
                        fldNamex = "Feld2"
                    Case 5
                        fldNamex = "Feld3"

                End Select
                existingFieldX = ""
                FctResult = ELS5App.Get_StammFeldX(adStNr, fldNamex, existingFieldX)
                If FctResult <> FunctionResult.app_NoError Then
                    DisplayAppError(using2S("Get_StammFeldX(#) '#'", fldNamex, xname), FctResult)
                    ' On any field failure the user is asked whether to go on. Answer 7 (No) jumps
                    ' to AfterImport, which skips the remaining checks and returns True. Yes
                    ' returns False.
                    If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                    Exit Function
                End If
                newFieldX = ""
                Select Case fldIdx
                    Case 1
                        isOk = existingFieldX = xname
                        newFieldX = xname
                    Case 2
                        isOk = existingFieldX = vorname
                        newFieldX = vorname
                    Case 3
                        isOk = existingFieldX = persnum
                        newFieldX = persnum
                    Case 4
                        isOk = existingFieldX = funktion
                        newFieldX = funktion
                    Case 5
                        isOk = existingFieldX = abteilung
                        newFieldX = abteilung
                End Select

                If isOk Then Continue For

                value = using2S("# -> #", existingFieldX, newFieldX)
                FctResult = ELS5App.Set_StammFeldX(adStNr, fldNamex, newFieldX, value, ELS_Bediener, True) ' Allow modification
                If FctResult <> FunctionResult.app_NoError Then
                    DisplayAppError(using2S("Set_StammFeldX(#) '#'", fldNamex & "=" & newFieldX, xname), FctResult)
                    If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                    Exit Function
                End If
                UpdateCnt += 1
            Next

            '   UPDATE CRYPTMODE
            If Not newType = 255 Then

                fldNamex = "ST_S1"
                existingFieldX = ""
                FctResult = ELS5App.Get_StammFeldX(adStNr, fldNamex, existingFieldX)
                If FctResult <> FunctionResult.app_NoError Then
                    DisplayAppError(using2S("Get_StammFeldX(#) '#'", fldNamex, xname), FctResult)
                    If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                    Exit Function
                End If

                If Not existingFieldX = CStr(CryptMode) Then

                    value = lg(58) & ": "
                    value &= using2S("# -> #", existingFieldX, CStr(CryptMode))

                    FctResult = ELS5App.Set_StammFeldX(adStNr, fldNamex, CStr(CryptMode), value, ELS_Bediener, True)
                    If FctResult <> FunctionResult.app_NoError Then
                        DisplayAppError(using2S("Set_StammFeldX(#) '#'", fldNamex & "=" & CStr(CryptMode), xname), FctResult)

                        If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!

                        Exit Function
                    End If

                    If Not StammInsert Then UpdateCnt += 1
                End If
            End If
        End If      ' Stamm Inserted

        ' COMPARE KartenNr
        If Not kartennr = "" Then

            fldNamex = "KartenNr"
            existingFieldX = ""
            FctResult = ELS5App.Get_StammFeldX(adStNr, fldNamex, existingFieldX)
            If FctResult <> FunctionResult.app_NoError Then
                DisplayAppError(using2S("Get_StammFeldX(#) '#'", fldNamex, xname), FctResult)
                If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                Exit Function
            End If


            ' Before a new card number is written, the code looks for another record that already
            ' holds it. The field is changed only if none is found (kNr 0); otherwise it is left
            ' as it is without a message.
            If Not existingFieldX = kartennr Then

                Dim KartenNrExist As String = "StammNr"
                res = ELS5App.Get_NextStammDataFeldX(fldNamex, kartennr, 0, KartenNrExist, 1)
                Dim kNr As Integer
                ' A reply that more matches exist still counts as a hit, and its record number is
                ' read from KartenNrExist.
                If res = FunctionResult.app_MoreDataAvailable Then res = 0
                If res = FunctionResult.app_NotFound Then
                    kNr = 0
                ElseIf res <> 0 Then
                    DisplayAppError(using2S("Get_StammNrFeldX(#) '#'", fldNamex & "=" & kartennr, xname), res)
                    If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                    Exit Function
                Else
                    kNr = valI(KartenNrExist)
                End If

                If kNr = 0 Then
                    value = using2S("# -> #", existingFieldX, kartennr)
                    FctResult = ELS5App.Set_StammFeldX(adStNr, fldNamex, kartennr, value, ELS_Bediener, True) ' allow modification
                    If FctResult <> FunctionResult.app_NoError Then
                        DisplayAppError(using2S("Set_StammFeldX(#) '#'", fldNamex & "=" & kartennr, xname), FctResult)
                        If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                        Exit Function
                    End If
                    If Not StammInsert Then UpdateCnt += 1
                End If
            End If
        End If

        ' COMPARE StammTypNr
        If StammtypCnt > 1 Then

            Dim tSTypNr As String = str0(sTypNr, 2)
            fldNamex = "StammTyp"
            existingFieldX = ""
            FctResult = ELS5App.Get_StammFeldX(adStNr, fldNamex, existingFieldX)
            If FctResult <> FunctionResult.app_NoError Then
                DisplayAppError(using2S("Get_StammFeldX(#) '#'", fldNamex, xname), FctResult)
                If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                Exit Function
            End If

            If Not existingFieldX = tSTypNr Then
                value = lg(63) & ": "
                value &= using2I("# -> #", valI(existingFieldX) + 1, CInt(sTypNr) + 1)
                FctResult = ELS5App.Set_StammFeldX(adStNr, fldNamex, tSTypNr, value, ELS_Bediener, True)
                If FctResult <> FunctionResult.app_NoError Then
                    DisplayAppError(using2S("Set_StammFeldX(#) '#'", fldNamex & "=" & tSTypNr, xname), FctResult)
                    If MsgBox1(lg(54) & Space(10), 32 + 4, "") = 7 Then GoTo AfterImport ' Dont remind!
                    Exit Function
                End If
                If Not StammInsert Then UpdateCnt += 1
            End If
        End If

' Reached after the normal steps or when the user declines to continue after a field error; either
' way the function returns True.
AfterImport:

        Return True
Exit_:
        Exit Function
Err_:
        Dim ErrNumber As Integer = Err.Number
        Dim ErrDescr As String = Err.Description
        MsgBox1(using2S(lg(44), Hex(ErrNumber), CStr(ErrNumber)) & ControlChars.CrLf & ErrDescr, 48, "")
        Resume Exit_


    End Function

End Module
