''' <summary>
''' Imports master records (Stamm) into ELS through the ELS5App interface and turns its numeric
''' result codes into messages. GetLoggedUser fills ELS_Bediener, the operator name that InsertStamm
''' passes with every insert and field change. GetPersonalNrAll fills a list with the Feld1 values
''' of all records, keyed by StammNr. Select_StammTypNr picks the master type. InsertStamm then
''' inserts or updates one record and adds new entries to that same list. Nonzero results go through
''' DisplayAppError, which shows a box built by GetAppErrMsg, and runtime errors are caught in each
''' public function and shown with their error number.
''' </summary>
Module ELS_CLI_2

    ''' <summary>
    ''' Operator name sent as the author of every insert and field change; GetLoggedUser sets it to
    ''' at most 14 characters of the logged-in name followed by " &lt;imp&gt;".
    ''' </summary>
    Public ELS_Bediener As String

    ''' <summary>
    ''' Turns an ELS5App result code into display text: codes from FunctionResult map to a fixed
    ''' text or a numbered LOAD_LG.lg entry, and any other value gets LOAD_LG.lg(42), then ": " and
    ''' the number, so code 25 yields that text plus ": 25".
    ''' </summary>
    Private Function GetAppErrMsg(ByVal FctResult As Integer) As String
Dim s As String

        If FctResult = ELS_CLI_2.FunctionResult.app_IsBusy Then
            s = LOAD_LG.lg(34)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_NotRunning Then
            s = "ELS wird zur Zeit nicht ausgeführt"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_NotFound Then
            s = LOAD_LG.lg(35)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_NoPermission Then
            s = LOAD_LG.lg(36)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_DatabaseError Then
            s = LOAD_LG.lg(37)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_IsNotMinimized Then
            s = "ELS ist nicht minimiert"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_IllegalValue Then
            s = LOAD_LG.lg(38)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_NotAllowed Then
            s = LOAD_LG.lg(39)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_LoginNotActive Then
            s = "Loginfenster ist nicht aktiviert"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_OtherError Then
            s = LOAD_LG.lg(40)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_ItemAlreadyExists Then
            s = LOAD_LG.lg(41)
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_InitError Then
            s = "<ELS5 - Fehler in Funktion MainInit()>"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_InitAlreadyDone Then
            s = "<ELS5 - Funktion MainInit() wurde bereits ausgeführt>"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_LoginFailed Then
            s = "<ELS5-Login - Unbekannter Name oder falsches Kennwort>"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_NotLoggedIn Then
            s = "<ELS5 - Nicht eingeloggt>"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_TooMuchConnections Then
            s = "<Zuviele Verbindung mit els5clisrv>"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_MoreDataAvailable Then
            s = "<Es sind noch mehr Daten verfügbar>"
        ElseIf FctResult = ELS_CLI_2.FunctionResult.app_DatabaseNotFound Then
            s = "<Datenbank wurde nicht gefunden>"
        Else
            s = LOAD_LG.lg(42) & ": " & FctResult
        End If

        ' Every message ends up in angle brackets; those that already carry their own are not
        ' wrapped again.
        If Left(s, 1) <> "<" Then s = "<" & s & ">"
        GetAppErrMsg = s
    End Function

    ''' <summary>
    ''' Shows a warning box for a failed ELS5App call and returns True, or returns False without
    ''' showing anything when the code is 0 or equals IgnoreError. The default IgnoreError is
    ''' app_NoError, which is 0, so by default only success stays silent. None of the callers here
    ''' use the return value.
    ''' </summary>
    Private Function DisplayAppError(ByVal FunctionName As String, ByVal AppError As Integer, _
               Optional ByVal IgnoreError As FunctionResult = FunctionResult.app_NoError) As Boolean
Dim msg As String

        DisplayAppError = False

        If AppError = 0 Then Exit Function
        If AppError = IgnoreError Then Exit Function
        ' The first line names the failing call, filled into LOAD_LG.lg(43) by using1S; the second
        ' line holds the bracketed error text.
        msg = using1S(LOAD_LG.lg(43), FunctionName) & vbCrLf
        msg = msg & GetAppErrMsg(AppError)

        client.xSetFocus()
        MsgBox1(msg, MsgBoxStyle.Exclamation, "")

        DisplayAppError = True

    End Function

    ''' <summary>
    ''' Reads the logged-in user from ELS5App into ELS_Bediener and returns True on success. A
    ''' nonzero result is shown through DisplayAppError. A runtime error is shown with its hex and
    ''' decimal number. Both leave the result False.
    ''' </summary>
    Public Function GetLoggedUser() As Boolean
Dim errNr As Integer
Dim errDesc As String
Dim msg As String
Dim Fres As Integer

        On Error GoTo errHandler

        GetLoggedUser = False
        ELS_Bediener = ""

        Fres = ELS5App.LoggedUser(ELS_Bediener)
        ' The truncation runs before the result is checked, so ELS_Bediener gets the suffix even
        ' when the call fails. Example: a 16-character name ABCDEFGHIJKLMNOP becomes
        ' "ABCDEFGHIJKLMN <imp>", 20 characters in all.
        ELS_Bediener = Mid(ELS_Bediener, 1, 14) & " <imp>"
        If Fres <> 0 Then
            DisplayAppError("LoggedUser", Fres)
            Exit Function
        End If

        GetLoggedUser = True

exitHandler:
        Exit Function
errHandler:
        errNr = Err().Number
        errDesc = Err().Description
        msg = using2S(LOAD_LG.lg(44), Hex(errNr), errNr) & vbCrLf & errDesc
        MsgBox1(msg, MsgBoxStyle.Exclamation, "")
        Resume exitHandler

    End Function

    ''' <summary>
    ''' Reorders a database timestamp for display: characters 9–10, 6–7 and 1–4 are joined by dots,
    ''' then characters 12–16 follow. Input laid out as YYYY-MM-DD hh:mm:ss gives DD.MM.YYYY hh:mm,
    ''' dropping the seconds. Anything shorter than 19 characters comes back unchanged.
    ''' </summary>
    Private Function DateTimeDbToGr(ByVal d As String) As String

        If Len(d) < 19 Then
            DateTimeDbToGr = d
        Else
            DateTimeDbToGr = Mid(d, 9, 2) & "." & _
                         Mid(d, 6, 2) & "." & _
                         Mid(d, 1, 4) & " " & _
                         Mid(d, 12, 5)
        End If

    End Function

    ''' <summary>
    ''' Wraps a value in single quotes, adding only the quote that is missing at each end: abc
    ''' becomes 'abc', 'abc becomes 'abc', and an empty string becomes ''.
    ''' </summary>
    Private Function AddHk(ByVal s As String) As String
Dim t As String

        If s = "" Then
            AddHk = "''"
        Else
            If Left(s, 1) <> "'" Then
                t = "'" & s
            Else
                t = s
            End If
            If Right(s, 1) <> "'" Then
                t = t & "'"
            End If
            AddHk = t
        End If

    End Function

    ''' <summary>
    ''' Fills lst with the Feld1 value of every master record of types 0 to 4, each item carrying
    ''' its StammNr in ItemData. Returns True only if every page of every type was read; on any
    ''' error the list is left partly filled and unsorted.
    ''' </summary>
    Public Function GetPersonalNrAll(ByVal lst As galrarel.ctrl_lst) As Boolean
Dim errNr As Integer
Dim errDesc As String
Dim j As Integer
Dim k As Integer
Dim Fres As Integer
Dim WantMore As Boolean
Dim x() As String
Dim FieldValue As String
Dim FieldName As String
Dim FieldLength As Integer
Dim StammNr As Integer
Dim StammTyp As Byte

        Dim MData As String = ""

        On Error GoTo errHandler

        GetPersonalNrAll = False

        lst.Clear()
        ' Sorting stays off while loading and is switched on again only after all five types have
        ' been read.
        lst.Sorted = False
        FieldLength = 100

        For StammTyp = 0 To 4S
            ' StammNr is the paging cursor: each type starts at 0, and after every page it holds
            ' the last StammNr read, from which the next call continues.
            StammNr = 0
            WantMore = True

            While WantMore
                ' MData carries the tab-separated requested field names into the call and the data
                ' back out, so it has to be reset before every call.
                MData = "StammNr" & vbTab & "Feld1"
                Fres = ELS5App.Get_NextStammData(StammTyp, StammNr, MData, FieldLength)
                ' 17 is app_MoreDataAvailable: the page is valid and another one follows. 3 is
                ' app_NotFound and ends this type without reading MData. A plain 0 processes the
                ' page and then ends the loop, since WantMore is False.
                WantMore = Fres = 17
                If WantMore Then
                    Fres = 0
                ElseIf Fres = 3 Then
                    'nichts mehr da
                    Exit While
                End If
                If Fres <> 0 Then
                    FieldName = using1I("Get_NextStammNr(#)", StammNr)
                    DisplayAppError(FieldName, Fres)
                    Exit Function
                End If

                ' The reply holds one record per Chr(16)-separated piece, each as StammNr, tab,
                ' Feld1; any piece without exactly these two parts aborts the whole load.
                x = Split(MData, Chr(16))
                For k = 0 To x.Length - 1
                    Dim q() As String
                    q = Split(x(k), vbTab)
                    If q.Length <> 2 Then
                        FieldName = using1I("Get_NextStammNr(#) - Error in FieldLength.!", StammNr)
                        MsgBox1(FieldName, MsgBoxStyle.Exclamation, AppTitle)
                        Exit Function
                    End If

                    StammNr = valI(q(0S))
                    FieldValue = q(1S)

                    ' Records with an empty Feld1 still advance the cursor but are not listed.
                    If FieldValue <> "" Then
                        j = lst.AddItem(FieldValue)
                        lst.ItemData(j) = StammNr
                    End If
                Next k

                ' Lets the UI process pending events between pages.
                Application.DoEvents()

            End While
        Next StammTyp

        lst.Sorted = True
        GetPersonalNrAll = True

exitHandler:
        Exit Function
errHandler:
        errNr = Err().Number
        errDesc = Err().Description
        FieldName = using2S(LOAD_LG.lg(44), Hex(errNr), errNr) & vbCrLf & errDesc
        MsgBox1(FieldName, MsgBoxStyle.Exclamation, "")
        Resume exitHandler

    End Function

    ''' <summary>
    ''' Returns the master type (0 to 4) to use for an import, treating types with an empty
    ''' description as missing. With two or more types a selectF dialog lets the user choose, and
    ''' cancelling returns 255. StammtypCnt receives the number of defined types. DbError is only
    ''' ever set to True here, so the caller must start it as False and check it, since failures
    ''' return 0, which is also a valid type.
    ''' </summary>
    Public Function Select_StammTypNr(ByVal xtitle As String, ByRef StammtypCnt As Integer, ByRef DbError As Boolean) As Byte
Dim intResult As DialogResult
Dim Item As ListViewItem
Dim f As selectF
Dim sBez(4s) As String  'array of stammtype-description
Dim i As Byte
Dim k As Integer
Dim Fres As Integer
Dim s As String

        StammtypCnt = 0
        For i = 0S To 4S
            sBez(i) = ""

            Fres = ELS5App.Get_StammtypDesc(i, sBez(i))
            If Fres <> 0 Then
                ' 3 is app_NotFound: an undefined type is skipped rather than treated as an error.
                If Fres <> 3 Then
                    s = using1S("Get_NextStamm(#)", i)
                    DisplayAppError(s, Fres)
                    DbError = True
                    Exit Function
                End If
            End If

            If sBez(i) <> "" Then
                sBez(i) = Replace(sBez(i), "&", "", 1, 1) 'Access-Zeichen entfernen
                StammtypCnt = StammtypCnt + 1
            End If
        Next i

        ' DbError is the only failure signal here, because the result is still 0. With exactly one
        ' type, that type is returned without showing the dialog.
        If StammtypCnt = 0 Then
            DbError = True
            Exit Function
        ElseIf StammtypCnt = 1 Then
            For i = 0S To 4S
                If sBez(i) <> "" Then Select_StammTypNr = i
            Next i
            Exit Function
        End If

        f = New selectF()

        f.Text = xtitle
        f.lblSelect.Text = LOAD_LG.lg(61)
        f.lvSelect.Clear(True)

        f.lvSelect.ColumnHeaders.Add(LOAD_LG.lg(62))
        f.lvSelect.ColumnHeaders.Add(LOAD_LG.lg(63), 115)
        f.lvSelect.FullRowSelect = True
        f.lvSelect.MultiSelect = False

        Call f.lvSelect.FitColumnWidth0(0, 115)

        For k = 0 To 4
            If sBez(k) <> "" Then
                ' The key holds the type number at position 6, as in "styp-3", which is read back
                ' after the dialog closes; the second column shows the number through str0.
                s = using1I("styp-#", k)
                Item = f.lvSelect.ListItems.Add(s, sBez(k), 5)
                Item.SubItems.Add(str0(k, 2))
            End If
        Next k

        intResult = f.ShowDialog()

        If intResult <> DialogResult.OK Then
            Select_StammTypNr = 255
            f.Unload()
            f = Nothing
            Exit Function
        End If

        ' If reading the selection raises an error, the assignment is skipped and the result stays
        ' 0.
        On Error Resume Next
        Select_StammTypNr = CByte(Mid(f.lvSelect.SelectedItem.Name, 6S, 1S))  'z.B. "styp-2"
        On Error GoTo 0

        f.Unload()
        Application.DoEvents()
        f = Nothing

    End Function

    ''' <summary>
    ''' Inserts one master record or, when the insert reports app_ItemAlreadyExists for a record
    ''' with a transponder serial, updates the stored one. Name, Vorname, Feld1 (persnum), Feld2
    ''' (funktion) and Feld3 (abteilung) are compared and rewritten only where they differ, each
    ''' change logged as "old -&gt; new" under ELS_Bediener; ST_S1, KartenNr and StammTyp follow.
    ''' UpdateCnt grows per changed field of an existing record and is never reset here.
    ''' </summary>
    Public Function InsertStamm(ByVal sTypNr As Byte, ByVal StammtypCnt As Integer, _
                                ByVal xname As String, ByVal vorname As String, _
                                ByVal kartennr As String, ByVal persnum As String, _
                                ByVal funktion As String, ByVal abteilung As String, _
                                ByVal trsTyp2 As String, ByVal trsSNr8 As String, _
                                ByRef AlreadyIn As Boolean, _
                                ByRef UpdateCnt As Integer, ByVal lst As galrarel.ctrl_lst, _
                                ByVal DoTrsCryptMode As Boolean) As Boolean
Dim errNr As Integer
Dim errDesc As String
Dim msg As String
Dim j As Integer
Dim Fres As Integer
Dim three As Integer
Dim FieldName As String
Dim FieldValue As String
Dim updVal As String
Dim updMsg As String
Dim Was_updated As Boolean
Dim Was_inserted As Boolean
Dim StammNr As Integer
Dim s As String
Dim t As String
Dim trsSType As String
Dim trsSNr As String
Dim trsCrypt As Integer
Dim trsTypNr As Byte

        On Error GoTo errHandler

        InsertStamm = False
        AlreadyIn = False

        ' 255 in trsCrypt and trsTypNr marks "none": without a serial the type is "FF" and the
        ' serial eight zeros; with a serial, trsCrypt becomes 1 only when DoTrsCryptMode is set.
        trsCrypt = 255

        If trsSNr8 = "" Then
            trsSType = "FF"
            trsTypNr = 255
            trsSNr = StringS("0", 8)
        Else
            trsSType = trsTyp2
            trsTypNr = valHexStrB(trsSType)
            trsSNr = trsSNr8
            If DoTrsCryptMode Then
                trsCrypt = 1
            End If
        End If

        StammNr = 0

        Fres = ELS5App.StammInsert(sTypNr, False, _
                                   trsTypNr, trsSNr, xname, vorname, persnum, _
                                   funktion, abteilung, _
                                   ELS_Bediener, StammNr, True, trsCrypt)

        ' Only records inserted without a transponder serial are added to lst, keyed by persnum
        ' with StammNr in ItemData, like the entries GetPersonalNrAll loads.
        If Fres = 0 Then
            Was_inserted = True

            If trsSNr8 = "" Then
                If persnum <> "" Then
                    j = lst.AddItem(persnum)
                    lst.ItemData(j) = StammNr
                End If
            End If
        Else
            If trsSNr8 <> "" Then
                ' 11 is app_ItemAlreadyExists; only a record with a transponder serial may
                ' continue as an update, every other failure is shown and returns False.
                If Fres = 11 Then
                    AlreadyIn = True
                End If
            End If

            If Not AlreadyIn Then
                msg = using2S("StammInsert(#) '#'", _
                        trsSType & "." & trsSNr, _
                        xname)

                DisplayAppError(msg, Fres)
                Exit Function
            End If
        End If

        'now if record already exists - do the update
        If Was_inserted Then
        Else
            ' The field reads below use StammNr as StammInsert left it.
            For j = 1S To 5S
                FieldName = ""
                Select Case j
                    Case 1S : FieldName = "Name"
                    Case 2S : FieldName = "Vorname"
                    Case 3S : FieldName = "Feld1"
                    Case 4S : FieldName = "Feld2"
                    Case 5S : FieldName = "Feld3"
                End Select
                FieldValue = ""
                Fres = ELS5App.Get_StammFeldX(StammNr, _
                                              FieldName, FieldValue)
                If Fres <> 0 Then
                    msg = using2S("Get_StammFeldX(#) '#'", FieldName, xname)
                    DisplayAppError(msg, Fres)
                    msg = LOAD_LG.lg(54) & Space(10S)
                    ' Any answer to LOAD_LG.lg(54) other than No exits with False; No jumps to
                    ' nextFelder, which skips every remaining field of this record but still
                    ' returns True.
                    If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                    GoTo nextFelder
                End If

                updVal = ""
                Select Case j
                    ' Was_updated is True when the stored value already equals the new one, so
                    ' only a differing field is written.
                    Case 1S : Was_updated = FieldValue = xname : updVal = xname
                    Case 2S : Was_updated = FieldValue = vorname : updVal = vorname
                    Case 3S : Was_updated = FieldValue = persnum : updVal = persnum
                    Case 4S : Was_updated = FieldValue = funktion : updVal = funktion
                    Case 5S : Was_updated = FieldValue = abteilung : updVal = abteilung
                End Select
                If Not Was_updated Then
                    updMsg = using2S("# -> #", FieldValue, updVal)
                    Fres = ELS5App.Set_StammFeldX(StammNr, _
                                                  FieldName, _
                                                  updVal, _
                                                  updMsg, ELS_Bediener, True)
                    If Fres <> 0 Then
                        msg = using2S("Set_StammFeldX(#) '#'", FieldName & "=" & updVal, xname)
                        DisplayAppError(msg, Fres)
                        msg = LOAD_LG.lg(54) & Space(10S)
                        If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                        GoTo nextFelder
                    Else
                        UpdateCnt = UpdateCnt + 1
                    End If
                End If
            Next j
            ' ST_S1 is compared as text with trsCrypt, "1" or "255", and only when a transponder
            ' type was given.
            If trsTypNr <> 255 Then
                FieldName = "ST_S1"
                FieldValue = ""
                Fres = ELS5App.Get_StammFeldX(StammNr, _
                                              FieldName, FieldValue)
                If Fres <> 0 Then
                    msg = using2S("Get_StammFeldX(#) '#'", FieldName, xname)
                    DisplayAppError(msg, Fres)
                    msg = LOAD_LG.lg(54) & Space(10S)
                    If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                    GoTo nextFelder
                Else
                    If FieldValue <> CStr(trsCrypt) Then
                        updMsg = LOAD_LG.lg(58) & ": "
                        updMsg = updMsg & using2S("# -> #", FieldValue, trsCrypt)
                        Fres = ELS5App.Set_StammFeldX(StammNr, _
                                                      FieldName, _
                                                      trsCrypt, _
                                                      updMsg, ELS_Bediener, True)
                        If Fres <> 0 Then
                            msg = using2S("Set_StammFeldX(#) '#'", FieldName & "=" & trsCrypt, xname)
                            DisplayAppError(msg, Fres)
                            msg = LOAD_LG.lg(54) & Space(10S)
                            If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                            GoTo nextFelder
                        Else
                            If Was_inserted = False Then
                                UpdateCnt = UpdateCnt + 1
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The card number is handled for new and existing records alike, but only when one is
        ' given and it differs from the stored KartenNr.
        If kartennr = "" Then
        Else
            FieldName = "KartenNr"
            FieldValue = ""
            Fres = ELS5App.Get_StammFeldX(StammNr, _
                                          FieldName, FieldValue)
            If Fres <> 0 Then
                msg = using2S("Get_StammFeldX(#) '#'", FieldName, xname)
                DisplayAppError(msg, Fres)
                msg = LOAD_LG.lg(54) & Space(10S)
                If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                GoTo nextFelder
            Else
                If FieldValue <> kartennr Then
                    t = "StammNr"
                    ' Looks up a record already holding this card number, returning its StammNr in
                    ' t; 17 (more data) counts as success and 3 (app_NotFound) means no holder.
                    Fres = ELS5App.Get_NextStammDataFeldX(FieldName, kartennr, 0S, t, 1S)
                    If Fres = 17 Then
                        Fres = 0
                    End If
                    If Fres = 3 Then
                        'falls Fehlerrückgabe - StammNr = 0 setzen
                        three = 0
                    ElseIf Fres <> 0 Then
                        msg = using2S("Get_StammNrFeldX(#) '#'", FieldName & "=" & kartennr, xname)
                        DisplayAppError(msg, Fres)
                        msg = LOAD_LG.lg(54) & Space(10S)
                        If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                        GoTo nextFelder
                    Else
                        three = valI(t)
                    End If
                    'Prüfung - ob diese Kartennummer sich nicht
                    'bei einem anderen Bediener befindet!
                    If three = 0 Then
                        updMsg = using2S("# -> #", FieldValue, kartennr)
                        Fres = ELS5App.Set_StammFeldX(StammNr, _
                                                      FieldName, _
                                                      kartennr, _
                                                      updMsg, ELS_Bediener, True)
                        If Fres <> 0 Then
                            msg = using2S("Set_StammFeldX(#) '#'", FieldName & "=" & kartennr, xname)
                            DisplayAppError(msg, Fres)
                            msg = LOAD_LG.lg(54) & Space(10S)
                            If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                            GoTo nextFelder
                        Else
                            If Was_inserted = False Then
                                UpdateCnt = UpdateCnt + 1
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' StammTyp is kept only when more than one type exists. The log note counts both types
        ' from 1, so a stored "00" moved to type 2 is logged as "1 -> 3".
        If StammtypCnt > 1 Then
            s = str0(sTypNr, 2)
            FieldName = "StammTyp"
            FieldValue = ""
            Fres = ELS5App.Get_StammFeldX(StammNr, _
                                          FieldName, FieldValue)
            If Fres <> 0 Then
                msg = using2S("Get_StammFeldX(#) '#'", FieldName, xname)
                DisplayAppError(msg, Fres)
                msg = LOAD_LG.lg(54) & Space(10S)
                ' Unlike the checks above there is no jump here: No falls through to nextFelder
                ' and returns True, any other answer returns False.
                If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
            Else
                If FieldValue <> s Then
                    updMsg = LOAD_LG.lg(63) & ": "
                    updMsg = updMsg & using2I("# -> #", valI(FieldValue) + 1, sTypNr + 1)
                    Fres = ELS5App.Set_StammFeldX(StammNr, _
                                                  FieldName, _
                                                  s, _
                                                  updMsg, ELS_Bediener, True)
                    If Fres <> 0 Then
                        msg = using2S("Set_StammFeldX(#) '#'", FieldName & "=" & s, xname)
                        DisplayAppError(msg, Fres)
                        msg = LOAD_LG.lg(54) & Space(10S)
                        If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then Exit Function
                    Else
                        If Was_inserted = False Then
                            UpdateCnt = UpdateCnt + 1
                        End If
                    End If
                End If
            End If
        End If

nextFelder:
        InsertStamm = True

exitHandler:
        Exit Function
' Runtime errors arrive here before nextFelder sets the result, so the function returns False.
errHandler:
        errNr = Err().Number
        errDesc = Err().Description
        msg = using2S(LOAD_LG.lg(44), Hex(errNr), errNr) & vbCrLf & errDesc
        MsgBox1(msg, MsgBoxStyle.Exclamation, "")
        Resume exitHandler
    End Function

    ''' <summary>
    ''' Result codes of ELS5App calls, numbered implicitly from 0, so app_NotFound is 3,
    ''' app_ItemAlreadyExists 11 and app_MoreDataAvailable 17, the literals tested in the functions
    ''' above.
    ''' </summary>
    Private Enum FunctionResult
        app_NoError
        app_IsBusy
        app_NotRunning
        app_NotFound
        app_NoPermission
        app_DatabaseError
        app_IsNotMinimized
        app_IllegalValue
        app_NotAllowed
        app_LoginNotActive
        app_OtherError
        app_ItemAlreadyExists
        app_InitError
        app_InitAlreadyDone
        app_LoginFailed
        app_NotLoggedIn
        app_TooMuchConnections
        app_MoreDataAvailable
        app_DatabaseNotFound
    End Enum

End Module
