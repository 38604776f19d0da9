Module ELS_CLI_2
    Public ELS_Bediener As String
    Private Enum FunctionResult
        app_NoError = 0             'Kein Fehler
        app_IsBusy  'Funktion belegt, z.Z. nicht ausführbar
        app_NotRunning  'ELS wird zur Zeit nicht ausgeführt
        app_NotFound    'Gerät nicht in der Datenbank gefunden
        app_NoPermission    'Kein Zugriffsrecht
        app_DatabaseError   'Datenbank ist offline
        app_IsNotMinimized  'ELS ist nicht minimiert
        app_IllegalValue    'Unerlaubter Wert
        app_NotAllowed  'Gerät gehört zur falschen Benutzer-/Kundengruppe
        app_LoginNotActive  'Loginfenster ist nicht aktiviert
        app_OtherError  'Anderer Fehler
        app_ItemAlreadyExists   'Das Element ist bereits vorhanden
        app_InitError   ' für ELS5App.MainInit
        app_InitAlreadyDone ' für ELS5App.MainInit
        app_LoginFailed ' für ELS5App.AppLogin
        app_NotLoggedIn ' für ELS5App.AppLogin
        app_TooMuchConnections  ' für ELS5App.AppLogin
        app_MoreDataAvailable   ' für ELS5App.xxxXxx  Es sind noch Daten verfügbar (More Data Available)
        app_DatabaseNotFound    ' für ELS5App.AppOpenDB Datenbank wurde nicht gefunden
    End Enum

    Private Function GetAppErrMsg(ByVal FctResult As Integer) As String
        'liefert die passende Fehlermeldung zur FunctionResult Nummer
        Dim ErrMsg As String
        Dim ErrNr As Integer

        ' The cast to FunctionResult does not change the number. The Select compares the integer
        ' value.
        ErrNr = CType(FctResult, ELS_CLI_2.FunctionResult)

        Select Case ErrNr
            Case ELS_CLI_2.FunctionResult.app_IsBusy
                ErrMsg = LOAD_LG.LanguageTexts(29)
            Case ELS_CLI_2.FunctionResult.app_NotRunning
                ErrMsg = "ELS wird zur Zeit nicht ausgeführt"
            Case ELS_CLI_2.FunctionResult.app_NotFound
                ErrMsg = LOAD_LG.LanguageTexts(30)
            Case ELS_CLI_2.FunctionResult.app_NoPermission
                ErrMsg = LOAD_LG.LanguageTexts(31)
            Case ELS_CLI_2.FunctionResult.app_DatabaseError
                ErrMsg = LOAD_LG.LanguageTexts(32)
            Case ELS_CLI_2.FunctionResult.app_IsNotMinimized
                ErrMsg = "ELS ist nicht minimiert"
            Case ELS_CLI_2.FunctionResult.app_IllegalValue
                ErrMsg = LOAD_LG.LanguageTexts(33)
            Case ELS_CLI_2.FunctionResult.app_NotAllowed
                ErrMsg = LOAD_LG.LanguageTexts(34)
            Case ELS_CLI_2.FunctionResult.app_LoginNotActive
                ErrMsg = "Loginfenster ist nicht aktiviert"
            Case ELS_CLI_2.FunctionResult.app_OtherError
                ErrMsg = LOAD_LG.LanguageTexts(35) '<Irgendwas ist schiefgelaufen>
            Case ELS_CLI_2.FunctionResult.app_ItemAlreadyExists
                ErrMsg = LOAD_LG.LanguageTexts(36) '<Das Element ist bereits vorhanden>
            Case ELS_CLI_2.FunctionResult.app_InitError
                ErrMsg = "<ELS5 - Fehler in Funktion MainInit()>"
            Case ELS_CLI_2.FunctionResult.app_InitAlreadyDone
                ErrMsg = "<ELS5 - Funktion MainInit() wurde bereits ausgeführt>"
            Case ELS_CLI_2.FunctionResult.app_LoginFailed
                ErrMsg = "<ELS5-Login - Unbekannter Name oder falsches Kennwort>"
            Case ELS_CLI_2.FunctionResult.app_NotLoggedIn
                ErrMsg = "<ELS5 - Nicht eingeloggt>"
            Case ELS_CLI_2.FunctionResult.app_TooMuchConnections
                ErrMsg = "<Zuviele Verbindung mit els5clisrv>"
            Case ELS_CLI_2.FunctionResult.app_MoreDataAvailable
                ErrMsg = "<Es sind noch mehr Daten verfügbar>"
            Case ELS_CLI_2.FunctionResult.app_DatabaseNotFound
                ErrMsg = "<Datenbank wurde nicht gefunden>"
            Case Else
                ErrMsg = LOAD_LG.LanguageTexts(37) & ": " & CStr(FctResult)
        End Select
        ' Every message ends up in angle brackets, including the fallback with the raw number.
        ' A message that already starts with one is not wrapped again.
        If Left(ErrMsg, 1) <> "<" Then ErrMsg = "<" & ErrMsg & ">"

        GetAppErrMsg = ErrMsg
    End Function

    Private Function DisplayAppError(ByVal FunctionName As String, ByVal AppError As Integer,
                    Optional ByVal IgnoreError As FunctionResult = FunctionResult.app_NoError) As Boolean
        Dim ErrMsg As String
        ' Zero always counts as success. IgnoreError lets a caller pass one more code as no error.
        ' Returns True only when a message was shown.
        If ((AppError <> 0) AndAlso (AppError <> IgnoreError)) Then
            ErrMsg = USINGX.using1S(LOAD_LG.LanguageTexts(38), FunctionName) & vbCrLf _
                    & GetAppErrMsg(AppError)
            client.xSetFocus()
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, AppTitle)
            DisplayAppError = True
        Else
            DisplayAppError = False
        End If
    End Function

    'Gibt den aktuell eingeloggten User zurück
    Public Function GetLoggedUser() As Boolean
        Dim errNo As Integer
        ' Runtime errors are shown with Err.Number in hex and decimal, then the function returns
        ' False.
        On Error GoTo errExit
        ELS_Bediener = ""

        errNo = ELS5App.LoggedUser(ELS_Bediener)
        ' Cuts the name to 14 characters before adding " <imp>", so it is at most 20 long. For
        ' example, "Administrator01X" becomes "Administrator0 <imp>". This runs before errNo is
        ' checked.
        ELS_Bediener = Mid$(ELS_Bediener, 1, 14) & " <imp>"
        If (errNo <> 0) Then
            Call DisplayAppError("LoggedUser", errNo)
            GoTo funcExit
        End If

        ' Only this path returns True. Every other exit leaves the default False.
        GetLoggedUser = True
        Exit Function

funcExit:
        Exit Function

errExit:
        Dim lError As Integer
        Dim errDesc As String
        lError = Err.Number
        errDesc = Err.Description
        MsgBox(USINGX.using2S(LOAD_LG.LanguageTexts(39), Hex$(lError), CStr(lError)) & vbCrLf & errDesc, MsgBoxStyle.Exclamation, AppTitle)
        Resume funcExit
    End Function

    Private Function DateTimeDbToGr(ByVal d As String) As String
        ' 19 is the length of "yyyy-MM-dd HH:mm:ss". Shorter strings are returned unchanged, and
        ' longer ones lose seconds and fractions. The format is not checked.
        If Len(d) < 19 Then
            DateTimeDbToGr = d
        Else
            'Umformen von "2014-01-08 15:17:45.532435" nach "08.01.2014 15:17"
            DateTimeDbToGr = Mid$(d, 9, 2) & "."     'Monatstag
            DateTimeDbToGr = DateTimeDbToGr & Mid$(d, 6, 2) & "."   'Monat
            DateTimeDbToGr = DateTimeDbToGr & Mid$(d, 1, 4) & " "   'Jahr
            DateTimeDbToGr = DateTimeDbToGr & Mid$(d, 12, 5)    'Uhrzeit
        End If
    End Function

    ''' <summary>
    ''' Adds a single quote at each end that lacks one, so "abc" and "'abc" both give "'abc'". A
    ''' lone "'" is returned unchanged.
    ''' </summary>
    Private Function AddHk(ByVal s As String) As String
        Dim t As String
        If s = "" Then
            AddHk = "''"    'Leerer String wird als String-Leer hinzugefügt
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
    ''' Returns True when the device was handled, False after a client or runtime error. UpdateCnt
    ''' is only added to, never reset, and counts only changes on devices that were already in the
    ''' database. AlreadyExists and NotAllowed are cleared on entry.
    ''' </summary>
    Public Function InsertDevice(ByVal devTyp2 As String, ByVal devSNr8 As String, ByVal devDsc As String, ByVal devAIK As String,
                           ByVal MaxTransponder As Integer,
                           ByRef AlreadyExists As Boolean, ByRef UpdateCnt As Integer,
                           ByVal UseCustomDesc As Boolean, ByRef NotAllowed As Boolean) As Boolean
        Dim devSrl As Integer
        Dim devTyp As Byte
        Dim errNo As Integer
        Dim ErrMsg As String
        Dim fnam As String
        Dim fval As String
        Dim lval As String
        Dim cmt As String
        Dim devBez As String
        Dim ifDeviceDontExist As Boolean
        Dim updateRequired As Boolean

        On Error GoTo errExit

        AlreadyExists = False
        NotAllowed = False

        devSrl = 0
        devBez = ""
        devTyp = INC_CLIENT.valHexStrB(devTyp2)
        ' All later field reads and writes use the devSrl this call hands back.
        errNo = ELS5App.DeviceInsert(False, devTyp, devSNr8, devDsc, ELS_Bediener, devSrl, True)
        If (errNo = 0) Then
            ifDeviceDontExist = True
        ElseIf (errNo = FunctionResult.app_ItemAlreadyExists) Then
            'Gerät bereits vorhanden
            AlreadyExists = True
        Else
            ' errNo 8 is app_NotAllowed in FunctionResult. Only for types 2E and 2F is it turned
            ' into its own message instead of going down the generic error path.
            If ((devTyp = &H2E) OrElse (devTyp = &H2F)) Then  'Terminal und Hygiene-Terminal
                If (errNo = 8) Then
                    'Hinzufügen von Terminals und Hygiene-Terminals nicht erlaubt
                    If (devTyp = &H2E) Then
                        ErrMsg = INC_CLIENT.Format2(devDsc, "Terminal")
                    Else
                        ErrMsg = INC_CLIENT.Format2(devDsc, "ITT")
                    End If
                    ErrMsg = ErrMsg & " " & AppContext.AddChr34(devTyp2 & "." & devSNr8) & " "
                    ErrMsg = USINGX.using1S(LOAD_LG.LanguageTexts(41), ErrMsg)
                    client.xSetFocus()
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, AppTitle)
                    ' Returns True with NotAllowed set, so a refused terminal is told apart from
                    ' the False returned after a failed call or a runtime error.
                    InsertDevice = True
                    NotAllowed = True
                    Exit Function
                End If
                ErrMsg = USINGX.using1S("DeviceInsert(#)", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc))
            Else
                ErrMsg = USINGX.using1S("DeviceInsert(#)", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc))
            End If
            GoTo AppErrExit
        End If

        'Gerätetyp 4B bei AIK in DX_C2 eintragen
        Select Case devTyp2
            ' Compares the text of devTyp2, not the parsed byte. Type "11" is in this list and in
            ' the Max_Transponder list, so it can get both updates.
            Case "11", "21", "22", "40", "41", "47", "48", "28", "49", "4B", "4D", "4F" '<<< DX_C2
                ' An empty devAIK leaves the stored code as it is.
                If (devAIK <> "") Then
                    fnam = "DX_C2"     'DX_C2 = MELTENEX-Code DualX
                    fval = ""
                    ' A new device has no stored code to compare, so the code is always written
                    ' and fval stays empty in the comment.
                    If (ifDeviceDontExist = True) Then
                        'Das Gerät war noch nicht in der Datenbank
                        updateRequired = True
                    Else
                        'Das Gerät war schon in der Datenbank, testen, ob der aktuelle Wert abweicht.
                        errNo = ELS5App.Get_DeviceFeldX(devSrl, fnam, fval)
                        If (errNo <> 0) Then
                            ErrMsg = USINGX.using2S("Get_DeviceFeldX(#) - '#'", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc), fnam)
                            GoTo AppErrExit
                        End If

                        If (fval <> devAIK) Then
                            updateRequired = True
                        End If
                    End If

                    If updateRequired Then
                        cmt = LOAD_LG.LanguageTexts(10) ' Update von AIK-Code
                        cmt = cmt & USINGX.using2S(": # -> #", fval, devAIK)
                        errNo = ELS5App.Set_DeviceFeldX(devSrl, fnam, devAIK, cmt, ELS_Bediener, True)
                        If (errNo <> 0) Then
                            ErrMsg = USINGX.using2S("Set_DeviceFeldX(#) - '#'", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc), cmt)
                            GoTo AppErrExit
                        End If
                        ' Writes to a new device are not counted as updates.
                        If Not ifDeviceDontExist Then
                            'Der Wert wurde geändert, das ist ein Update
                            UpdateCnt = UpdateCnt + 1
                        End If
                    End If
                End If
        End Select

        Select Case devTyp2
            Case "04", "11", "12", "13" 'Tür, Terminal
                fnam = "Max_Transponder"
                fval = ""
                ' Read even for a new device. The stored text is compared with
                ' CStr(MaxTransponder), so a stored "10" with MaxTransponder 12 writes "10 -> 12".
                errNo = ELS5App.Get_DeviceFeldX(devSrl, fnam, fval)
                If (errNo <> 0) Then
                    ErrMsg = USINGX.using2S("Get_DeviceFeldX(#) - '#'", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc), fnam)
                    GoTo AppErrExit
                End If
                If (fval <> CStr(MaxTransponder)) Then
                    lval = CStr(MaxTransponder)
                    cmt = LOAD_LG.LanguageTexts(19) 'Update Max Transponder
                    cmt = cmt & USINGX.using2S(": # -> #", fval, lval)
                    errNo = ELS5App.Set_DeviceFeldX(devSrl, fnam, lval, cmt, ELS_Bediener, True)
                    If (errNo <> 0) Then
                        ErrMsg = USINGX.using2S("Set_DeviceFeldX(#) - '#'", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc), cmt)
                        GoTo AppErrExit
                    End If

                    'Der Wert wurde geändert, das ist ein Update
                    If Not ifDeviceDontExist Then
                        'Der Wert wurde geändert, das ist ein Update
                        UpdateCnt = UpdateCnt + 1
                    End If
                End If
        End Select

        'Bei neuen Geräten wird die Beschreibung (Zeile 1) auch bei der Insert Funktion
        'mit eingetragen, also bei schon vorhandenen Geräten muss die Beschreibung noch überprüft werden.
        If (ifDeviceDontExist = True) Then 'Gerät war noch nicht vorhanden, Voreingabe bei Insert übernimmt die Beschreibung
            ' New devices stop here, before the description check.
            InsertDevice = True
            Exit Function
        End If

        ' An empty devDsc, or UseCustomDesc set to False, never changes the stored description.
        If (UseCustomDesc AndAlso (devDsc <> "")) Then 'Beschreibung (Zeile 1) auslesen
            fnam = "Beschreibung"
            fval = ""
            errNo = ELS5App.Get_DeviceFeldX(devSrl, fnam, fval)
            If (errNo <> 0) Then
                ErrMsg = USINGX.using2S("Get_DeviceFeldX(#) - '#'", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc), fnam)
                GoTo AppErrExit
            End If
            'Vergleichen der Beschreibung (Zeile 1) der Datenbank mit der Beschreibung aus der Exportdatei
            If (fval <> devDsc) Then
                lval = devDsc
                cmt = USINGX.using2S("# -> #", fval, lval)
                errNo = ELS5App.Set_DeviceFeldX(devSrl, fnam, lval, cmt, ELS_Bediener, True)
                If (errNo <> 0) Then
                    ErrMsg = USINGX.using2S("Set_DeviceFeldX(#) - '#'", INC_CLIENT.Format2(devTyp2 & "." & devSNr8, devDsc), cmt)
                    GoTo AppErrExit
                End If
                'Die Beschreibung wurde geändert, das ist ein Update
                UpdateCnt = UpdateCnt + 1
            End If
        End If
        InsertDevice = True
        Exit Function

AppErrExit:
        ' errNo is nonzero on every jump here, so the message is always shown. The composed
        ' context takes the place of the function name. Falls through to funcExit and returns
        ' False.
        DisplayAppError(ErrMsg, errNo)
funcExit:
        Exit Function

errExit:
        Dim lError As Integer
        Dim errDesc As String
        lError = Err.Number
        errDesc = Err.Description
        ErrMsg = USINGX.using2S(LOAD_LG.LanguageTexts(39), Hex$(lError), CStr(lError)) & vbCrLf & errDesc
        MsgBox(ErrMsg, MsgBoxStyle.Exclamation, AppTitle)
        ' Resume clears the error and leaves the function with False. AlreadyExists or NotAllowed
        ' may already be set at this point.
        Resume funcExit
    End Function
End Module
