Module ELS_CLI_2
   ''' <summary>
   ''' Filled by GetLoggedUser and passed as the operator to every insert and field write in
   ''' InsertDevice, so GetLoggedUser should run first.
   ''' </summary>
   Public ELS_Bediener As String

   ''' <summary>
   ''' The numeric values are matched as literals in GetAppErrMsg and InsertDevice, so the order
   ''' must not change.
   ''' </summary>
   Private Enum FunctionResult As Integer
      app_NoError = 0
      app_IsBusy                        ' 1
      app_NotRunning                    ' 2
      app_NotFound                      ' 3
      app_NoPermission                  ' 4
      app_DatabaseError                 ' 5
      app_IsNotMinimized                ' 6
      app_IllegalValue                  ' 7
      app_NotAllowed                    ' 8
      app_LoginNotActive                ' 9
      app_OtherError                    '10
      app_ItemAlreadyExists             '11
      app_InitError                     '12
      app_InitAlreadyDone               '13
      app_LoginFailed                   '14
      app_NotLoggedIn                   '15
      app_TooMuchConnections            '16
      app_MoreDataAvailable             '17
      app_DatabaseNotFound              '18
   End Enum

   ' Return readable Error Message
   '
   Private Function GetAppErrMsg(ByVal FctResult As Integer) As String
      Dim retVal As String

      If FctResult = 1 Then
         retVal = lg(29)
      ElseIf FctResult = 2 Then
         retVal = "ELS wird zur Zeit nicht ausgeführt"
      ElseIf FctResult = 3 Then
         retVal = lg(30)
      ElseIf FctResult = 4 Then
         retVal = lg(31)
      ElseIf FctResult = 5 Then
         retVal = lg(32)
      ElseIf FctResult = 6 Then
         retVal = "ELS ist nicht minimiert"
      ElseIf FctResult = 7 Then
         retVal = lg(33)
      ElseIf FctResult = 8 Then
         retVal = lg(34)
      ElseIf FctResult = 9 Then
         retVal = "Loginfenster ist nicht aktiviert"
      ElseIf FctResult = 10 Then
         retVal = lg(35)
      ElseIf FctResult = 11 Then
         retVal = lg(36)
      ElseIf FctResult = 12 Then
         retVal = "<ELS5 - Fehler in Funktion MainInit()>"
      ElseIf FctResult = 13 Then
         retVal = "<ELS5 - Funktion MainInit() wurde bereits ausgeführt>"
      ElseIf FctResult = 14 Then
         retVal = "<ELS5-Login - Unbekannter Name oder falsches Kennwort>"
      ElseIf FctResult = 15 Then
         retVal = "<ELS5 - Nicht eingeloggt>"
      ElseIf FctResult = 16 Then
         retVal = "<Zuviele Verbindung mit els5clisrv>"
      ElseIf FctResult = 17 Then
         retVal = "<Es sind noch mehr Daten verfügbar>"
      ElseIf FctResult = 18 Then
         retVal = "<Datenbank wurde nicht gefunden>"
      Else
         retVal = lg(37) & ": " & (FctResult)
      End If

      If Left(retVal, 1) <> "<" Then retVal = "<" & retVal & ">"
      Return retVal
   End Function

   ' Zeigt Fehlermeldung von ELS5App - Function an
   '
   Private Function DisplayAppError(ByVal FunctionName As String, ByVal AppError As Integer, Optional ByVal IgnoreError As FunctionResult = FunctionResult.app_NoError) As Boolean
      Dim s As String

      ' Zero means success. The default IgnoreError is also zero, so by default every nonzero code
      ' is reported. Returns True only when a message was shown.
      If AppError <> 0 AndAlso AppError <> CInt(IgnoreError) Then
         s = using1S(lg(38), FunctionName) & vbCrLf & _
               GetAppErrMsg(AppError)
         client.xSetFocus()
         MsgBox(s, vbExclamation, AppTitle)
         Return True
      End If
      Return False
   End Function


   ' -------------------------------------------------------------------
   Public Function GetLoggedUser() As Boolean
      On Error GoTo ErrorHandler

      Dim ErrMsg As String
      Dim ErrNo As Integer

      ELS_Bediener = ""
      Dim ret As Integer = ELS5App.LoggedUser(ELS_Bediener)
      ' Keeps at most 14 characters of the login name, then appends " <imp>", so the result is at
      ' most 20 characters. This runs even when LoggedUser fails, which leaves just " <imp>".
      ELS_Bediener = Mid(ELS_Bediener, 1, 14) & " <imp>"

      If ret <> 0 Then
         Call DisplayAppError("LoggedUser", ret)
         Exit Function
      End If

      GetLoggedUser = True
      Exit Function

ExitFctHandler:
      Exit Function

ErrorHandler:
      ErrNo = Err.Number
      ErrMsg = Err.Description
      ' Shows the runtime error number in hex and decimal, for example "D" and "13".
      ErrMsg = using2S(lg(39), Hex(ErrNo), CStr(ErrNo)) & vbCrLf & ErrMsg
      MsgBox(ErrMsg, vbExclamation, AppTitle)
      ' Leaves through ExitFctHandler without setting the result, so the function returns False.
      Resume ExitFctHandler
   End Function

   ' -------------------------------------------------------------------
   Private Function DateTimeDbToGr(ByVal d As String) As String
      Dim s As String

      If Len(d) < 19 Then
         DateTimeDbToGr = d
         Exit Function
      End If

      ' Converts "YYYY-MM-DD hh:mm:ss" to "DD.MM.YYYY hh:mm" and drops the seconds. Inputs shorter
      ' than 19 characters are returned unchanged.
      s = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)

      Return s
   End Function

   ' -------------------------------------------------------------------
   Private Function AddHk(ByVal s As String) As String
      Dim r As String

      ' An empty input becomes two quotes. Quotes already at either end are not doubled, so "abc"
      ' and "'abc" both give "'abc'".
      If s = "" Then
         r = "''"
         Return r
      End If

      If Left(s, 1) <> "'" Then
         r = "'" & s
      Else
         r = s
      End If

      If Right(s, 1) <> "'" Then   ' Set a single-quote on the end of this literal string
         r = r & "'"
      End If

      Return r
   End Function

   ' -------------------------------------------------------------------
   Public Function InsertDevice(ByVal devTyp2 As String, ByVal devSNr8 As String, ByVal devDsc As String, ByVal devAIK As String, ByVal MaxTransponder As Integer, ByRef AlreadyExists As Boolean, ByRef UpdateCnt As Integer, ByVal UseCustomDesc As Boolean) As Boolean
      On Error GoTo ErrorHandler

      Dim s As String
      Dim ErrMsg As String
      Dim ErrNo As Integer

      ' Add New Device (with NO Props, NO Users)
      AlreadyExists = False

      Dim DevId As Integer = 0
      Dim val As Byte = valHexStrB(devTyp2)
      Dim ret As Integer = ELS5App.DeviceInsert(False, val, devSNr8, devDsc, ELS_Bediener, DevId, True)
      Dim DevIsNew As Boolean
      Dim plzText As String

      If ret = 0 Then
         DevIsNew = True
      ElseIf ret = 11 Then
         AlreadyExists = True
      Else
         ErrMsg = using1S("DeviceInsert(#)", Format2(devTyp2 & "." & devSNr8, devDsc))
         Call DisplayAppError(ErrMsg, ret)
         Exit Function
      End If

      ' The comment code is only written for these type codes and only when devAIK is not empty. A
      ' new device always gets it, and the log text then reads ": " followed by " -> value",
      ' because wert stays empty.
      Select Case devTyp2 ' Geräteart-Code
         Case "11", "21", "22", "40", "41", "47", "49", "4B", "4D", "4F" ' SE-4, SE-3, LA-1, SKO3C8, SKO3C8S, SKO3C8ST, SPM38[s1/sw],
            ' MGMasterM, MGReader12, MGReader6, MGReader13, MGReader18, MGReader23, WGReader13, WGReader18, WGReader23
            If devAIK <> "" Then
               Dim fldx As String = "DX_C2"
               Dim wert As String = ""
               Dim setValue As Boolean

               If DevIsNew Then
                  setValue = True
               Else
                  ret = ELS5App.Get_DeviceFeldX(DevId, fldx, wert)
                  If ret <> 0 Then
                     ErrMsg = using2S("Get_DeviceFeldX(#) - '#'", Format2(devTyp2 & "." & devSNr8, devDsc), fldx)
                     Call DisplayAppError(ErrMsg, ret)
                     Exit Function
                  End If
                  setValue = (wert <> devAIK)
               End If

               If setValue Then
                  plzText = lg(10) ' "Kommentar"
                  plzText = plzText & using2S(": # -> #", wert, devAIK)
                  ret = ELS5App.Set_DeviceFeldX(DevId, fldx, devAIK, plzText, ELS_Bediener, True)
                  If ret <> 0 Then
                     ErrMsg = using2S("Set_DeviceFeldX(#) - '#'", Format2(devTyp2 & "." & devSNr8, devDsc), plzText)
                     Call DisplayAppError(ErrMsg, ret)
                     Exit Function
                  End If
                  ' UpdateCnt counts changes to existing devices only.
                  If Not DevIsNew Then UpdateCnt += 1
               End If
            End If
      End Select ' devTyp2

      ' Type "11" appears in both lists, so it gets both the comment code and the transponder
      ' limit. This field is read even for new devices.
      Select Case devTyp2
         Case "04", "11", "12", "13" ' ZE-LA, SE-4, PCR-3, SPM38
            ' Max_Transponder
            Dim fldx As String = "Max_Transponder"
            Dim wert As String = ""
            ret = ELS5App.Get_DeviceFeldX(DevId, fldx, wert)
            If ret <> 0 Then
               ErrMsg = using2S("Get_DeviceFeldX(#) - '#'", Format2(devTyp2 & "." & devSNr8, devDsc), fldx)
               Call DisplayAppError(ErrMsg, ret)
               Exit Function
            End If

            ' The comparison is textual, so any stored formatting that differs from
            ' CStr(MaxTransponder) causes a write.
            If wert <> CStr(MaxTransponder) Then
               Dim neuWert As String = CStr(MaxTransponder)
               plzText = lg(19) ' "Max. Anzahl Transponder (< 255)"
               plzText = plzText & using2S(": # -> #", wert, neuWert)
               ret = ELS5App.Set_DeviceFeldX(DevId, fldx, neuWert, plzText, ELS_Bediener, True)
               If ret <> 0 Then
                  ErrMsg = using2S("Set_DeviceFeldX(#) - '#'", Format2(devTyp2 & "." & devSNr8, devDsc), plzText)
                  Call DisplayAppError(ErrMsg, ret)
                  Exit Function
               End If
               If Not DevIsNew Then UpdateCnt += 1
            End If

      End Select ' devTyp2

      ' A new device already received devDsc from DeviceInsert, so the description check is
      ' skipped.
      If DevIsNew Then
         InsertDevice = True
         Exit Function
      End If

      ' An empty devDsc never clears an existing description.
      If UseCustomDesc AndAlso devDsc <> "" Then
         Dim fldx As String = "Beschreibung"
         Dim wert As String = ""
         ret = ELS5App.Get_DeviceFeldX(DevId, fldx, wert)
         If ret <> 0 Then
            ErrMsg = using2S("Get_DeviceFeldX(#) - '#'", Format2(devTyp2 & "." & devSNr8, devDsc), fldx)
            Call DisplayAppError(ErrMsg, ret)
            Exit Function
         End If
         If wert <> devDsc Then
            Dim neuWert As String = devDsc
            plzText = using2S("# -> #", wert, neuWert)
            ret = ELS5App.Set_DeviceFeldX(DevId, fldx, neuWert, plzText, ELS_Bediener, True)
            If ret <> 0 Then
               ErrMsg = using2S("Set_DeviceFeldX(#) - '#'", Format2(devTyp2 & "." & devSNr8, devDsc), plzText)
               Call DisplayAppError(ErrMsg, ret)
               Exit Function
            End If
            ' DevIsNew is always False here, so no check is needed.
            UpdateCnt += 1
         End If
      End If

      InsertDevice = True
      Exit Function

ExitFctHandler:
      Exit Function

ErrorHandler:
      ErrNo = Err.Number
      ErrMsg = Err.Description
      ErrMsg = using2S(lg(39), Hex(ErrNo), CStr(ErrNo)) & vbCrLf & ErrMsg
      MsgBox(ErrMsg, vbExclamation, AppTitle)
      Resume ExitFctHandler
   End Function

End Module
