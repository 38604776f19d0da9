Module ELS_CLI_2

    Public ELS_Bediener As String   ' Benutzername nach Login

    ''' <summary>
    ''' Maps a client library result code to display text. Codes without an lg entry use fixed
    ''' German text, and unknown codes show lg(35) with the number. The result is wrapped in angle
    ''' brackets.
    ''' </summary>
    Private Function GetAppErrMsg(FctResult As Integer) As String
        Select Case FctResult
            ' Client side error code
            Case FunctionResult.app_IsBusy
                GetAppErrMsg = lg(27) ' "ELS ist gerade beschäftigt (Senden einer Meldung). Nach kurzer Wartezeit wiederholen."
            Case FunctionResult.app_NotRunning
                GetAppErrMsg = "ELS wird zur Zeit nicht ausgeführt"
            Case FunctionResult.app_NotFound
                GetAppErrMsg = lg(28) ' "Es wurden keine Daten gefunden"
            Case FunctionResult.app_NoPermission
                GetAppErrMsg = lg(29) ' "Zugriff verweigert, unzureichende Sicherheitsrechte"
            Case FunctionResult.app_DatabaseError
                GetAppErrMsg = lg(30) ' "Datenbank Fehler (Deadlock)"
            Case FunctionResult.app_IsNotMinimized
                GetAppErrMsg = "ELS ist nicht minimiert"
            Case FunctionResult.app_IllegalValue
                GetAppErrMsg = lg(31) ' "Unerlaubter Wert in der Meldung übergeben"
            Case FunctionResult.app_NotAllowed
                GetAppErrMsg = lg(32) ' "Meldung ist durch Sicherheitsrechte nicht erlaubt"
            Case FunctionResult.app_LoginNotActive
                GetAppErrMsg = "Loginfenster ist nicht aktiviert"
            Case FunctionResult.app_OtherError
                GetAppErrMsg = lg(33) ' "Sonstiger Fehler (Zu viele Verbindungen?)"
            Case FunctionResult.app_ItemAlreadyExists
                GetAppErrMsg = lg(34) ' "Der gewünschte Datensatz ist bereits vorhanden"
            Case FunctionResult.app_InitError
                GetAppErrMsg = "<ELS5 - Fehler in Funktion MainInit()>"
            Case FunctionResult.app_InitAlreadyDone
                GetAppErrMsg = "<ELS5 - Funktion MainInit() wurde bereits ausgeführt>"
            Case FunctionResult.app_LoginFailed
                GetAppErrMsg = "<ELS5-Login - Unbekannter Name oder falsches Kennwort>"
            Case FunctionResult.app_NotLoggedIn
                GetAppErrMsg = "<ELS5 - Nicht eingeloggt>"
            Case FunctionResult.app_TooMuchConnections
                GetAppErrMsg = "<Zuviele Verbindung mit els5clisrv>"
            Case FunctionResult.app_MoreDataAvailable
                GetAppErrMsg = "<Es sind noch mehr Daten verfügbar>"
            Case FunctionResult.app_DatabaseNotFound
                GetAppErrMsg = "<Datenbank wurde nicht gefunden>"
            Case Else
                GetAppErrMsg = lg(35) & ": " & FctResult
        End Select
        If Left(GetAppErrMsg, 1) <> "<" Then GetAppErrMsg = "<" & GetAppErrMsg & ">"
        Return (GetAppErrMsg)

    End Function
    ''' <summary>
    ''' Shows lg(36), with FunctionName in its '#', plus the error text, and returns True. For 0 or
    ''' IgnoreError it returns False without a message. client must be assigned, because it is
    ''' focused before the box is shown.
    ''' </summary>
    Private Function DisplayAppError(FunctionName As String, AppError As Integer, Optional IgnoreError As FunctionResult = FunctionResult.app_NoError) As Boolean
        Dim MsgStr As String
        If AppError = 0 OrElse AppError = IgnoreError Then Return False ' no error occured, or error should be ignored
        MsgStr = using1S(lg(36), FunctionName) & vbCrLf &
                    GetAppErrMsg(AppError)
        client.xSetFocus()
        MsgBox1(MsgStr, MsgBoxStyle.Exclamation, "")
        Return True
    End Function

    ''' <summary>
    ''' Reads the logged-in user into ELS_Bediener, which is passed as the operator name to every
    ''' write below. Returns False after a message on any error.
    ''' </summary>
    Public Function GetLoggedUser() As Boolean
        Dim err1 As Integer

        On Error GoTo Problem
        ELS_Bediener = ""
        err1 = ELS5App.LoggedUser(ELS_Bediener)
        ' Keeps at most 14 characters of the name plus " <imp>", so at most 20 characters. The
        ' suffix is added even when the call failed.
        ELS_Bediener = Mid(ELS_Bediener, 1, 14) & " <imp>"
        If err1 <> 0 Then
            DisplayAppError("LoggedUser", err1)
            Exit Function
        End If
        Return True
Ende:
        Exit Function

Problem:
        Dim enr As Integer, msg1 As String
        enr = Err.Number
        msg1 = Err.Description
        MsgBox1(using2S(lg(37), Hex(enr), enr) & vbCrLf & msg1, MsgBoxStyle.Exclamation, "")
        Resume Ende
    End Function

    ''' <summary>
    ''' Expects at least 19 characters laid out as yyyy-mm-dd hh:mm:ss. Only character positions are
    ''' used and separators are not checked. Shorter input is returned unchanged.
    ''' </summary>
    Private Function DateTimeDbToGr(d As String) As String
        'returns dd.mm.yyyy hh:mm
        If Len(d) < 19 Then Return (d)
        Return (Mid(d, 9, 2) & "." &
                    Mid(d, 6, 2) & "." &
                    Mid(d, 1, 4) & " " &
                    Mid(d, 12, 5)
                )
    End Function
    ''' <summary>
    ''' Zero-pads Hex(x) on the left to stellen digits; longer values keep only the lowest digits.
    ''' Example: hex0(255, 4) gives "00FF", hex0(&amp;H12345, 4) gives "2345".
    ''' </summary>
    Private Function hex0(x As Integer, stellen As Integer) As String
        hex0 = Right(New String("0"c, stellen) & Hex(x), stellen)
    End Function
    ''' <summary>
    ''' A single "'" already starts and ends with a quote and is returned as it is.
    ''' </summary>
    Private Function AddHk(s As String) As String
        'haengt ' an, wenn noetig
        If s = "" Then Return ("''")
        Dim s0b_Old As String
        If Left(s, 1) <> "'" Then
            s0b_Old = "'" & s
        Else
            s0b_Old = s
        End If
        If Right(s, 1) <> "'" Then s0b_Old = s0b_Old & "'"
        Return (s0b_Old)
    End Function

    ''' <summary>
    ''' Returns the chosen master type number 0..4, or &amp;HFF if the dialog is cancelled. DbError
    ''' is only ever set to True, so the caller must clear it beforehand. When DbError is set, the
    ''' returned 0 is not a choice and must be ignored.
    ''' </summary>
    Public Function Select_StammTypNr(xtitle As String,
                                      ByRef StammtypCnt As Integer,
                                      ByRef DbError As Boolean) As Byte
        Dim FctResStr As String, FctResInt As Integer
        Dim StammTypDesc() As String, i As Byte

        ReDim StammTypDesc(4) : StammtypCnt = 0
        For i = 0 To 4
            StammTypDesc(i) = "" : FctResInt = ELS5App.Get_StammtypDesc(i, StammTypDesc(i))
            ' app_NotFound means this type number is not used; any other error aborts the
            ' selection.
            If FctResInt = 0 OrElse FctResInt = FunctionResult.app_NotFound Then
            Else
                FctResStr = using1S("Get_NextStamm(#)", CStr(i))
                DisplayAppError(FctResStr, FctResInt)
                DbError = True : Exit Function
            End If
            If StammTypDesc(i) <> "" Then
                ' Only the first '&' in the description is removed.
                StammTypDesc(i) = Replace(StammTypDesc(i), "&", "", 1, 1)
                StammtypCnt = StammtypCnt + 1 ' fuer jede Stammdatei in der els5-Datei StammtypCnt incrementieren
            End If
        Next i
        If StammtypCnt = 0 Then
            DbError = True : Exit Function
        End If
        ' With a single master type no dialog is shown and that type is returned.
        If StammtypCnt = 1 Then
            For i = 0 To 4
                If StammTypDesc(i) <> "" Then Return (i)
            Next i
        End If
        'select aus dem Menu

        Dim frmSelect As New selectF

        With frmSelect
            .Text = xtitle
            .lblSelect.Text = lg(42)
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(lg(43))
            .lvSelect.ColumnHeaders.Add(lg(44), 115)
            .lvSelect.FullRowSelect = True
            .lvSelect.MultiSelect = False
            .lvSelect.FitColumnWidth0(0, 115)

            Dim fn As String, itmx As System.Windows.Forms.ListViewItem, j As Integer
            For j = 0 To 4
                If StammTypDesc(j) <> "" Then
                    ' Item keys are "styp-0" to "styp-4". The digit at position 6 is read back
                    ' below, which works only because j is a single digit.
                    fn = using1I("styp-#", j)
                    itmx = .lvSelect.ListItems.Add(fn, StammTypDesc(j), 5)
                    itmx.SubItems.Add(str0(j, 2))
                End If
            Next

            If .ShowDialog() <> Windows.Forms.DialogResult.OK Then
                .Unload() : Application.DoEvents()
                Return &HFF
            End If
            ' Without a selected item the error is skipped and i keeps &HFF, the cancel code.
            i = &HFF
            On Error Resume Next
            i = CByte(Mid(.lvSelect.SelectedItem.Name, 6, 1))
            On Error GoTo 0
            .Unload() : Application.DoEvents()
            frmSelect = Nothing
            Return i
        End With


    End Function


    ''' <summary>
    ''' Creates the transponder or, if it already exists, updates it. Fields are handled in this
    ''' order: card number; system or special tag mode for type "01"; crypt or authentication mode;
    ''' then master type, for existing records only. Returns False after a message at the first
    ''' failing call. UpdateCnt grows by one for each changed field of an existing record, so one
    ''' record can count more than once.
    ''' </summary>
    Public Function InsertTransponder(sTypNr As Byte,
                                  StammtypCnt As Integer,
                                  trsTyp2 As String,
                                  trsSNr8 As String,
                                  trsDsc As String,
                                  HRNummer As String,
                                  CryptMode As String,
                                  ByRef AlreadyIn As Boolean,
                                  ByRef UpdateCnt As Integer
                                 ) As Boolean

        Dim MsgStr As String, FctResInt As Integer, NewRec As Boolean
        Dim FldName1 As String, v1 As String
        Dim FldName2 As String
        Dim Feedback0 As Integer
        Dim DoUpd As Boolean
        Dim ParaInt As Integer
        Dim FmtStrI As Byte
        Dim TagStr As String
        Dim v As String, v0 As String
        Dim HR_Neu As Boolean
        Dim isSp As Boolean

        On Error GoTo Problem
        AlreadyIn = False : Feedback0 = 0
        ' trsTyp2 is read as two hex digits, e.g. "0C" gives 12. Text that is not hex raises an
        ' error handled under Problem.
        FmtStrI = CByte("&H" & trsTyp2)
        FctResInt = ELS5App.StammInsert(sTypNr, False, FmtStrI, trsSNr8,
                                        trsDsc, "", "", "", "",
                                        ELS_Bediener, Feedback0, True, -1)
        Select Case FctResInt
            Case 0 'ok, created

                NewRec = True
            ' An existing record is not an error; it makes the steps below compare stored values
            ' before writing.
            Case FunctionResult.app_ItemAlreadyExists ' already there
                AlreadyIn = True
            Case Else
                MsgStr = using2S("StammInsert(#) '#'",
                                 trsTyp2 & "." & trsSNr8, trsDsc)
                DisplayAppError(MsgStr, FctResInt)
                Exit Function
        End Select

        ' An empty HRNummer leaves the card number untouched.
        If HRNummer <> "" Then
            v0 = "" ' "new Card"
            HR_Neu = True

            FldName1 = "KartenNr"
            If AlreadyIn = True Then
                v1 = ""
                FctResInt = ELS5App.Get_StammFeldX(Feedback0, FldName1, v1)
                If FctResInt = 0 Then
                    If v1 = HRNummer Then
                        HR_Neu = False
                    Else
                        v0 = v1
                    End If
                Else
                    MsgStr = using2S("Get_StammFeldX(#) '#'",
                                           FldName1, trsDsc)
                    DisplayAppError(MsgStr, FctResInt)
                    Exit Function
                End If
            End If
            If HR_Neu = True Then
                FldName2 = "StammNr"
                ' A card number already held by any record is not written, and no message is
                ' shown.
                FctResInt = ELS5App.Get_NextStammDataFeldX(FldName1, HRNummer,
                                        0, FldName2, 1)
                Select Case FctResInt
                    Case 0 ' Found
                        HR_Neu = False
                    Case FunctionResult.app_NotFound ' Not Found

                    Case Else
                        MsgStr = using2S("Get_NextStammDataFeldX(#) '#'",
                                        FldName1, trsDsc)
                        DisplayAppError(MsgStr, FctResInt)
                        Exit Function
                End Select
                If HR_Neu = True Then
                    TagStr = lg(16) ' "Carte"
                    ' The tag text records the old and new card number; v0 stays empty for a
                    ' record that had none read.
                    TagStr = TagStr & using2S(": # -> #", v0, HRNummer)
                    FctResInt = ELS5App.Set_StammFeldX(Feedback0,
                                       FldName1, HRNummer, TagStr, ELS_Bediener, True)
                    If FctResInt <> 0 Then
                        MsgStr = using2S("Set_StammFeldX(#) '#'",
                                           trsTyp2 & "." & trsSNr8, trsDsc)
                        DisplayAppError(MsgStr, FctResInt)
                        Exit Function
                    End If
                    If NewRec = False Then UpdateCnt = UpdateCnt + 1
                End If
            End If
        End If

        isSp = (trsTyp2 = "0C")
        ' For system tags ("01"), only CryptMode 0, 4 and 5 set ST_I1. Afterwards the crypt mode
        ' is always written as "0".
        If trsTyp2 = "01" AndAlso CryptMode <> "" Then
            'bei Systemtag: auch Sp-Tag-Mode setzen
            Select Case CryptMode
                Case "0", "4", "5"
                    Select Case CryptMode
                        Case "4"
                            TagStr = lg(45) & " " & lg(46) ' Spezial-Tag Zwang
                            ' &H80000000 is the Integer with only the top bit set, a negative
                            ' value. It is compared against valI of the stored field.
                            ParaInt = &H80000000
                        Case "5"
                            TagStr = lg(47) & " " & lg(46) ' Spezial-Tag Mitfahrer
                            ParaInt = &H40000000
                        ' Mode "0" leaves ParaInt at 0 from its declaration, so 0 is written to
                        ' ST_I1.
                        Case Else
                            TagStr = lg(48) ' Systemtag Zwang
                    End Select
                    DoUpd = True
                    FldName1 = "ST_I1"
                    If AlreadyIn = True Then
                        v1 = ""
                        FctResInt = ELS5App.Get_StammFeldX(Feedback0, FldName1, v1)
                        If FctResInt = 0 Then
                            ' Unchanged values are not written again, so UpdateCnt counts only
                            ' real changes.
                            If valI(v1) = ParaInt Then
                                DoUpd = False
                            End If
                        Else
                            MsgStr = using2S("Get_StammFeldX(#) '#'",
                                               FldName1, trsDsc)
                            DisplayAppError(MsgStr, FctResInt)
                            Exit Function
                        End If
                    End If

                    If DoUpd = True Then
                        FctResInt = ELS5App.Set_StammFeldX(Feedback0,
                                           FldName1, ParaInt, TagStr,
                                            ELS_Bediener, True)
                        If FctResInt <> 0 Then
                            MsgStr = using2S("Set_StammFeldX(#) '#'",
                                               trsTyp2 & "." & trsSNr8, trsDsc)
                            DisplayAppError(MsgStr, FctResInt)
                            Exit Function
                        End If
                        If NewRec = False Then UpdateCnt = UpdateCnt + 1
                    End If
            End Select
            CryptMode = "0" 'SystemTag - Mode 0
        End If

        'Block fuer saemtliche Transponder
        If CryptMode <> "" Then
            v0 = "" ' "new "
            DoUpd = True
            FldName1 = "ST_S1"
            If AlreadyIn = True Then
                v1 = ""
                FctResInt = ELS5App.Get_StammFeldX(Feedback0, FldName1, v1)
                If FctResInt = 0 Then
                    If v1 = CryptMode Then
                        DoUpd = False
                    Else
                        v0 = v1
                    End If
                Else
                    MsgStr = using2S("Get_StammFeldX(#) '#'",
                                           FldName1, trsDsc)
                    DisplayAppError(MsgStr, FctResInt)
                    Exit Function
                End If
            End If
            If DoUpd = True Then
                ' System tags and "0C" tags are logged as authentication mode, all others as crypt
                ' mode.
                If trsTyp2 = "01" OrElse isSp = True Then
                    TagStr = "Auth.-Mode"
                Else
                    TagStr = lg(17) ' "Crypt-Mode<0,1,2>="
                    TagStr = "Crypt-Mode"
                End If
                TagStr = TagStr & using2S(": # -> #",
                                v0, CryptMode)
                FctResInt = ELS5App.Set_StammFeldX(Feedback0,
                                   FldName1, CryptMode, TagStr,
                                    ELS_Bediener, True)
                If FctResInt <> 0 Then
                    MsgStr = using2S("Set_StammFeldX(#) '#'",
                                       trsTyp2 & "." & trsSNr8, trsDsc)
                    DisplayAppError(MsgStr, FctResInt)
                    Exit Function
                End If
                If NewRec = False Then UpdateCnt = UpdateCnt + 1
            End If
        End If
        ' A new record was created with sTypNr, so the master type check is needed only for
        ' existing records.
        If NewRec = True Then
            Return (True)
        End If
        ' With a single master type there is nothing to switch between.
        If StammtypCnt > 1 Then
            v = str0(sTypNr, 2) ' z.B. "00" bzw "01"
            FldName1 = "StammTyp"
            v1 = ""
            FctResInt = ELS5App.Get_StammFeldX(Feedback0, FldName1, v1)
            If FctResInt <> 0 Then
                MsgStr = using2S("Get_StammFeldX(#) '#'",
                           FldName1, trsDsc)
                DisplayAppError(MsgStr, FctResInt)
                Exit Function
            End If
            If v1 <> v Then
                TagStr = lg(44) ' "Stammtyp"
                TagStr = TagStr & ": "
                ' The history text shows 1-based type numbers: stored "00" moving to sTypNr 1
                ' reads "1 -> 2".
                TagStr = TagStr & using2I("# -> #", valI(v1) + 1, sTypNr + 1)
                FctResInt = ELS5App.Set_StammFeldX(Feedback0,
                                    FldName1, v, TagStr,
                                    ELS_Bediener, True)
                If FctResInt <> 0 Then
                    MsgStr = using2S("Set_StammFeldX(#) '#'",
                              FldName1 & "=" & v, trsDsc)
                    DisplayAppError(MsgStr, FctResInt)
                    Exit Function
                End If
                If NewRec = False Then UpdateCnt = UpdateCnt + 1
            End If
        End If

        Return (True)
Ende:
        Exit Function

' Runtime errors show lg(37) with the error number in hex and decimal, and the function then
' returns False.
Problem:
        Dim enr As Integer, msg1 As String
        enr = Err.Number
        msg1 = Err.Description
        MsgBox1(using2S(lg(37), Hex(enr), enr) & vbCrLf &
                        msg1, MsgBoxStyle.Exclamation, "")
        Resume Ende
    End Function

    ''' <summary>
    ''' Result codes of the client library calls. 0 means success and is the default IgnoreError of
    ''' DisplayAppError.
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

End Module
