' Manages database user accounts for SQL Server, Firebird and a third engine that is read through
' sys.sysuserperms. It lists accounts into list views, creates and drops logins, grants and
' revokes table rights per access area, and reads and writes per-user extras in
' quadalin.User_OtherData. The global flags USE_MSSQL, USE_FBSQL and MSSQL_2005 choose the SQL
' dialect in many methods. The ZUGRIFFSRECHT array holds one ACCESS_ bit set per area and drives
' both the UI checks and the grant statements. Firebird logins go through the service manager as
' SYSDBA, using the password in sysdbaPwd, which Get_UserX_DBAauth loads from or stores in
' User_OtherData.xx1. Grant_Tb_Access and Grant_Chk_Access keep state between calls in static
' variables, so related areas must be saved in a fixed order.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports cyvilor

Module USER1
    ''' <summary>
    ''' Passed to Display_ErrMsg as the module name by the error handlers of Insert_User and
    ''' Handle_Users.
    ''' </summary>
    Const MODULE_NAME As String = "USER1"

    ''' <summary>
    ''' Passed as the cap to Read_RowCount in Get_Journal_lv1. A reported count of 32001 makes the
    ''' status bar show "&gt;32000" instead of an exact total.
    ''' </summary>
    Public Const MAX_FETCH_ROWCOUNT As Integer = 32000 'für select-abfragen: hinter dem N-ten Satz erfolgt ein Abbruch
    ''' <summary>
    ''' Upper bound of ZUGRIFFSRECHT and the length of a stored rights string. On Firebird a DBA is
    ''' recognised by 60 'O' characters, and new users start with 60 '@' characters; both strings
    ''' are built from this constant.
    ''' </summary>
    Public Const MAX_ZUGRIFFSRECHTE As Integer = 60 'max. Länge des Zugriffsrecht-Strings
    Public Const ACCESS_OFFSET As Integer = 64
    ''' <summary>
    ''' The ACCESS_ values are single bits combined with Or and tested with And. ACCESS_ALL is 15,
    ''' and a set of 5 means select plus update. Grant_Tb_Access also uses ACCESS_ALL purely as the
    ''' array position 15.
    ''' </summary>
    Public Const ACCESS_NONE As Integer = 0
    Public Const ACCESS_SELECT As Integer = 1 'select-Zugriffsrecht
    Public Const ACCESS_INSERT As Integer = 2 'insert-Zugriffsrecht
    Public Const ACCESS_UPDATE As Integer = 4 'update-Zugriffsrecht
    Public Const ACCESS_DELETE As Integer = 8 'delete-Zugriffsrecht
    Public Const ACCESS_ALL As Integer = ACCESS_SELECT + ACCESS_INSERT + ACCESS_UPDATE + ACCESS_DELETE 'Vollzugriff
    ''' <summary>
    ''' The ZGR_ values are positions in ZUGRIFFSRECHT. They come back as the Tag of the rights
    ''' toolbars and checkboxes in Grant_Tb_Access and Grant_Chk_Access. Positions 10 to 14 form one
    ''' group there: 14 grants the rights collected for 10 to 13.
    ''' </summary>
    Public Const ZGR_ZEITZONEN As Integer = 1 'Index für ZEITZONEN
    Public Const ZGR_GERAETE As Integer = 2                 'Index für DOORS o. DEVICES
    Public Const ZGR_BEDIENER As Integer = 3                'Index für BEDIENER
    Public Const ZGR_FEIERTAGE As Integer = 4               'Index für FEIERTAGE
    Public Const ZGR_SOMMERZEIT As Integer = 5              'Index für SOMMERZEIT
    Public Const ZGR_STAMMTYP_0 As Integer = 10             'Index für ZUTRITTS-/ZEITSTAMM o. TRANSPONDER
    Public Const ZGR_STAMMTYP_1 As Integer = 11             'Index für ZUTRITTS-/ZEITSTAMM o. TRANSPONDER
    Public Const ZGR_STAMMTYP_2 As Integer = 12             'Index für ZUTRITTS-/ZEITSTAMM o. TRANSPONDER
    Public Const ZGR_STAMMTYP_3 As Integer = 13             'Index für ZUTRITTS-/ZEITSTAMM o. TRANSPONDER
    Public Const ZGR_STAMMTYP_4 As Integer = 14             'Index für ZUTRITTS-/ZEITSTAMM o. TRANSPONDER
    Public Const ZGR_PROGDEV As Integer = 20                'Index für SPS-Programmierung
    Public Const ZGR_EVENTDEV As Integer = 21               'Index für SPS-Events
    Public Const ZGR_HISTORY As Integer = 22                'Index für SPS-Historyspeicher
    Public Const ZGR_CARDDEV As Integer = 23                'Index für CARD-HANDHELD-Simulation
    Public Const ZGR_CARDSHOW As Integer = 24               'Index für CARD-HANDHELD-History
    Public Const ZGR_COMPORT As Integer = 25                'Index für Echtzeitüberwachung (COMPORT)
    Public Const ZGR_HISTORY_ZUTRITT As Integer = 26        'Index für SPS-Historyspeicher
    Public Const ZGR_JOURNAL As Integer = 30                'Index für LOGFILE
    Public Const ZGR_ZEITAUSW As Integer = 31               'Index für ZEITAUSWERTUNG

    ''' <summary>
    ''' Holds one ACCESS_ bit set per ZGR_ index. Check_Access, user_right and the list methods test
    ''' it, and the grant methods take an area's previous rights from it.
    ''' </summary>
    Public ZUGRIFFSRECHT(MAX_ZUGRIFFSRECHTE) As Integer  '0 unbenutzt
    ''' <summary>
    ''' Used as the SYSDBA password for every Firebird service call in SearchFbUser and
    ''' HandleFbUsers. It is filled by InsertUserOtherData_xx1 or SelectUserOtherData_xx1 when
    ''' Get_UserX_DBAauth checks the user's own account.
    ''' </summary>
    Public sysdbaPwd As String 'für Firebird: SYSDBA-Kennwort aus Users.OtherData
    ''' <summary>
    ''' Reset to False on each Get_UserX_DBAauth call. It is set to True only when the own Firebird
    ''' account is SYSDBA with DBA rights.
    ''' </summary>
    Public DisplayUserOnly As Boolean
    ''' <summary>
    ''' Written only by Check_User_OtherData in a Mandanten version. It is True for a DBA; otherwise
    ''' it is False when the trial read of User_OtherData reports a database error.
    ''' </summary>
    Private UserOtherDataOk As Boolean

    ''' <summary>
    ''' Action codes that HandleFbUsers hands to FbSvcMGrCls.ISC_HandleUser. The add code also
    ''' switches to the modify code when the user already exists.
    ''' </summary>
    Const iscAction_AddUser As Byte = 4          'isc_action_svc_add_user
    Const iscAction_DeleteUser As Byte = 5       'isc_action_svc_delete_user
    Const iscAction_ModifyUser As Byte = 6       'isc_action_svc_modify_user

    ''' <summary>
    ''' Tests the area's bit set against the requested bit. With ZUGRIFFSRECHT(zgr) = 5 (select plus
    ''' update), a request for ACCESS_INSERT (2) gives 5 And 2 = 0, so the user hears a beep, sees
    ''' LG(418) and gets False. Handle_Users stops its insert or delete on False.
    ''' </summary>
    Public Function Check_Access(ByVal zgr As Integer, ByVal xAccess As Integer) As Boolean
        If (ZUGRIFFSRECHT(zgr) And xAccess) = 0 Then
            BeepZ()
            MsgBox1(LG(418), MsgBoxStyle.Information, "")
        Else
            Check_Access = True
        End If
    End Function

    Public Function Check_Username(ByVal Username As String, ByVal Password As String, ByRef InSecurityFdbFound As Boolean) As Boolean
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields As String
        Dim xRows, xCols, xCount As Integer
        Dim EofFlag As Boolean

        xCols = 1
        xRows = 1
        ReDim xFields(xRows, xCols)
        ' Only one row and one column are fetched, and the name column differs by engine. On
        ' Firebird the users table is queried instead of sys.sysuserperms, while the user_name
        ' filter stays the same. Single quotes are doubled so the name can sit inside the literal.
        If USE_MSSQL Then
            From = "sysusers"
            Fields = "name"
            Where = "where name='" & Replace(Username, "'", "''") & "'"
        Else
            From = "sys.sysuserperms"
            Fields = "user_name"
            Where = "where user_name='" & Replace(Username, "'", "''") & "'"
            If USE_FBSQL Then
                From = "users"
            End If
        End If
        If Not ReadXRowsXFields(From, Fields, Where, "", xCols, xRows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Exit Function
        End If
        ' The fetched name is compared with Username as a plain binary string comparison, so an
        ' empty result or different letter case fails. Only on Firebird does a miss fall back to
        ' the service-manager lookup, and only that path writes InSecurityFdbFound; otherwise it
        ' keeps the caller's value.
        If xFields(1, 1) = Username Then
            Check_Username = True
        Else
            If USE_FBSQL Then
                InSecurityFdbFound = SearchFbUser(Username, Password)
                Check_Username = InSecurityFdbFound
            End If
        End If
        xFields = Nothing
    End Function

    ''' <summary>
    ''' Removes only the quadalin.Users row and journals it under uid and MandantNr. The database
    ''' login and its grants are not touched.
    ''' </summary>
    Public Function Delete_Username(ByVal Username As String, ByVal uid As String, ByVal MandantNr As Integer) As Boolean
        Dim Tbl, Where As String
        Dim SqlStmt As String
        Dim rc As Boolean

        Tbl = "quadalin.Users"
        Where = "where user_name=" & AddHk(Username)
        SqlStmt = using2S("DELETE FROM # #", Tbl, Where)
        ' The return value is that of SQL_ExecDeleteStatement. It receives TBL_BEDIENER and the
        ' plain user name for the journal entry, with no description added, unlike Delete_User.
        Delete_Username = SQL_ExecDeleteStatement(TBL_BEDIENER, "", Username, SqlStmt, 0, rc, uid, MandantNr, True)
    End Function

    'zur Löschung eines Users aus der Bediener-Tabelle
    Public Function Delete_User(ByVal xKey As String, ByVal abfragen As Boolean) As Boolean
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields As String
        Dim SqlCommand, username_format, Where_clause As String
        Dim xCols, xRows As Integer
        Dim UserNr, xCount As Integer
        Dim EofFlag, CloseConnection As Boolean

        ' xKey is a list-view key built as 'U-' plus the UserNr in Get_UsersX_lv2. Everything from
        ' the third character on is read as the number, so the two-character prefix must stay in
        ' place.
        UserNr = valI(Mid(xKey, 3), False)
        xRows = 1
        xCols = 4
        ReDim xFields(xRows, xCols)
        'lesen des Namens
        From = "quadalin.Users"
        Fields = "UserNr,user_name,Beschreibung,MandantNr"
        Where = using1I("where UserNr=#", UserNr)
        If Not ReadXRowsXFields(From, Fields, Where, "", xCols, xRows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Exit Function
        End If
        ' When no row has that number, MsgBoxDbg reports the where clause and nothing is deleted.
        If xCount = 0 Then
            MsgBoxDbg(using1S(LG(136), Where), MsgBoxStyle.Exclamation, "")
            xFields = Nothing
            Exit Function
        End If
        ' The logged-in operator (bediener) can never delete the own account. The check compares
        ' against the user_name column read above.
        If xFields(1, 2) = bediener Then
            MsgBox1(using1S(LG(419), bediener) & vbCrLf & LG(420), MsgBoxStyle.Information, "")
            xFields = Nothing
            Exit Function
        End If
        ' A non-DBA operator cannot delete DBA accounts. In a Mandanten version without
        ' ShowMandant, a non-DBA also cannot delete users with MandantNr 0, whose mandant set
        ' Get_User_Desc reads from User_OtherData.xx5. A DBA skips both checks.
        If Not UserIsDBA Then
            If Get_User_DBAauth(xFields(1, 2), True) Then
                MsgBox1(using1S(LG(421), xFields(1, 2)) & vbCrLf, MsgBoxStyle.Information, "")
                xFields = Nothing
                Exit Function
            End If
            If MANDANTEN_VERSION And Not ShowMandant Then
                If xFields(1, 4) = "0" Then
                    MsgBox1(using1S(LG(421), xFields(1, 2)) & vbCrLf, MsgBoxStyle.Information, "")
                    xFields = Nothing
                    Exit Function
                End If
            End If
        End If
        ' abfragen is False when Delete_Users_lv2 has already asked once for several users, so no
        ' per-user question is shown. The question defaults to No through DefaultButton2.
        If abfragen Then
            username_format = Format2(xFields(1, 2), xFields(1, 3))
            If MsgBox1(using2S(LG(422), xFields(1, 1), username_format), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                xFields = Nothing
                Exit Function
            End If
        End If
        ' The login is dropped over the Quadalin connection first, and on Firebird its
        ' rdb$user_privileges rows are deleted there too. Only after disconnecting is the
        ' quadalin.Users row deleted and journalled. If Revoke_Connect fails, nothing is deleted.
        If Not ConnectAsQuadalin() Then
            DisconnectQuadalin()
            xFields = Nothing
            Exit Function
        End If
        If Not Revoke_Connect(Nothing, xFields(1, 2)) Then
            DisconnectQuadalin()
            Exit Function
        End If
        ' The Firebird privilege delete also assigns Delete_User. That value is replaced by the
        ' result of the final quadalin.Users delete, so the last step alone decides the return
        ' value.
        If USE_FBSQL Then
            From = "rdb$user_privileges"
            Where_clause = "where rdb$user=" & AddHk(xFields(1, 2))
            SqlCommand = using2S("DELETE FROM # #", From, Where_clause)
            Delete_User = SQL_ExecDeleteStatement("", "", "", SqlCommand, 100, CloseConnection, "", -1, True)
        End If
        DisconnectQuadalin()
        From = "quadalin.Users"
        SqlCommand = using2S("DELETE FROM # #", From, Where)
        username_format = Format2(xFields(1, 2), xFields(1, 3))
        ' Where still holds the UserNr filter from the first read. The journal entry gets the
        ' formatted name and description, the logged-in operator and the deleted user's MandantNr.
        Delete_User = SQL_ExecDeleteStatement(TBL_BEDIENER, "", username_format, SqlCommand, 0, CloseConnection, bediener, valI(xFields(1, 4), False), True)
        xFields = Nothing
    End Function

    Public Function Delete_Users_lv2(ByVal lv2 As ctrl_lv) As Boolean
        Dim q, cntitems As Integer
        Dim del As Boolean
        Dim xKey, tv1key As String

        ' A first pass counts the selected rows, so that zero, one and several selections each
        ' take their own path.
        For q = 0 To lv2.ListItems.Count - 1
            If lv2.ListItems.Item(q).Selected Then
                cntitems = cntitems + 1
            End If
        Next q
        Select Case cntitems
            Case 0
                BeepZ()
                Exit Function

            ' With one selection the confirmation happens inside Delete_User. On success the
            ' matching tree node and the list row are removed; the node key comes from
            ' TVLV_FCT.tvlvUserKey.
            Case 1
                xKey = lv2.SelectedItem.Name
                tv1key = TVLV_FCT.tvlvUserKey(xKey)
                If Delete_User(xKey, True) Then
                    els5F.Remove_lv1tv1(tv1key)
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                    del = True
                End If

            ' With several selections the user confirms once, and then each account is deleted
            ' without further questions. The loop stops at the first account that Delete_User
            ' refuses or fails on; accounts deleted before it stay deleted.
            Case Else
                If MsgBox1(using1S(LG(423), els5F.lblTitle.Text), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                    Exit Function
                End If
                With lv2
                    ' Removing an item shifts later items down, so q is stepped back after each
                    ' RemoveAt. Example: items 1 and 2 are selected. Item 1 is deleted, the old
                    ' item 2 moves to position 1, q drops to 0, and the next pass checks position
                    ' 1 again.
                    q = -1
                    Do
                        q = q + 1
                        If q >= .ListItems.Count Then Exit Do
                        If .ListItems.Item(q).Selected Then
                            xKey = .ListItems.Item(q).Name
                            tv1key = TVLV_FCT.tvlvUserKey(xKey)
                            If Not Delete_User(xKey, False) Then Exit Do
                            els5F.Remove_lv1tv1(tv1key)
                            .ListItems.RemoveAt(.ListItems.Item(q).Index)
                            q = q - 1 'durch RemoveAt ändert sich die Länge
                            del = True
                        End If
                    Loop
                End With
        End Select

        ' After any deletion, the title, Last_Edit and Last_EditTitle are reset to the plain user
        ' list. SelectedKey is cleared, so no deleted key stays selected.
        If del Then
            els5F.lblTitle.Text = LG(424) 'Users ausgewählt
            Last_Edit = UCase(LG(425)) 'Users
            Last_EditTitle = els5F.lblTitle.Text
            SelectedKey = ""
        End If
    End Function

    'Bestimmung der nächsten freien User-Nummer für INSERT
    Public Function Get_FirstFree_UserNr() As String
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields, OrderBy As String
        Dim rows, cols, xCount, n As Integer
        Dim User_Nr1, User_Nr2 As Integer
        Dim EofFlag, rc2 As Boolean

        ' Returns the number as text for direct use in SQL. After a read error it returns the text
        ' 'null', which Get_User_Desc splices unquoted into its insert values.
        From = "quadalin.Users"
        Where = "where UserNr >0"
        cols = 1
        ' Get_Count gives the number of used UserNr values above 0, capped at MAX_USER, and that
        ' count sizes the read buffer.
        rows = Get_Count(From, Where, MAX_USER, rc2)
        If rc2 Then
            Get_FirstFree_UserNr = "null"
            Exit Function
        End If
        ReDim xFields(rows, cols)
        'lesen der UserNr(1..n)
        Fields = "UserNr"
        OrderBy = "order by UserNr"
        If Not ReadXRowsXFields(From, Fields, Where, OrderBy, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Get_FirstFree_UserNr = "null"
            Exit Function
        End If
        If xCount = 0 Then
            xFields = Nothing
            Get_FirstFree_UserNr = "1"
            Exit Function
        End If
        'Bestimmung der nächsten freien User-Nummer
        For n = 1 To xCount
            incrI(User_Nr2, 1)
            User_Nr1 = valI(xFields(n, 1), False)
            If User_Nr1 > User_Nr2 Then
                Get_FirstFree_UserNr = CStr(User_Nr2)
                Exit Function
            End If
        Next n
        Get_FirstFree_UserNr = CStr(Val(xFields(xCount, 1)) + 1)
        xFields = Nothing
    End Function

    ''' <summary>
    ''' Turns a hex bit string into a comma-separated list of numbers, which Get_User_Desc treats as
    ''' mandant numbers. Each character yields up to four numbers, and its highest bit stands for
    ''' the first of them. Example: a first character worth 10 (binary 1010) yields 1 and 3, and a
    ''' second character worth 1 adds 8. Empty input gives an empty list.
    ''' </summary>
    Private Function HexToSqlInSelect(ByVal xx As String) As String
        Dim Len40, i, InSelBits, WertHex As Integer
        Dim InSelect As String

        Len40 = Len(xx)
        If Len40 = 0 Then
            HexToSqlInSelect = ""
            Exit Function
        End If
        InSelect = ""
        InSelBits = 0
        For i = 1 To Len40
            WertHex = valHexStrI(Mid(xx, i, 1))
            If (WertHex And 8) = 8 Then InSelect = AddByComma1(InSelect, CStr(InSelBits + 1))
            If (WertHex And 4) = 4 Then InSelect = AddByComma1(InSelect, CStr(InSelBits + 2))
            If (WertHex And 2) = 2 Then InSelect = AddByComma1(InSelect, CStr(InSelBits + 3))
            If (WertHex And 1) = 1 Then InSelect = AddByComma1(InSelect, CStr(InSelBits + 4))
            InSelBits = InSelBits + 4
        Next i
        HexToSqlInSelect = InSelect
    End Function

    ''' <summary>
    ''' Inverse of HexToSqlInSelect. Each number n sets bit 8, 4, 2 or 1 of character (n-1)\4+1 in a
    ''' buffer of 128 '0' characters, so numbers up to 512 fit. Example: for '1,3', n = 1 sets bit 8
    ''' and n = 3 sets bit 2 of character 1, together 10, written by Hex as 'A'.
    ''' </summary>
    Public Function SqlInSelectToHex(ByVal InSelect As String) As String
        Dim InSelArr() As String
        Dim NewHex As String
        Dim bitChar, i, A1, A4, A16 As Integer

        If Len(InSelect) = 0 Then
            SqlInSelectToHex = ""
            Exit Function
        End If
        InSelArr = Split(InSelect, ",")
        If InSelArr.Length = 0 Then
            SqlInSelectToHex = ""
            Exit Function
        End If
        NewHex = StringS("0", 128) 'ein Hex-Character für 4 Bits
        For i = 0 To InSelArr.Length - 1
            A1 = valI(InSelArr(i), False) - 1
            A4 = A1 \ 4 + 1 'Index für Hex-Character
            Select Case A1 Mod 4
                Case 0 : A16 = 8
                Case 1 : A16 = 4
                Case 2 : A16 = 2
                Case Else : A16 = 1
            End Select
            bitChar = valHexStrI(Mid(NewHex, A4, 1))
            Mid(NewHex, A4, 1) = Hex(bitChar Or A16) 'das Zeichen in NewHex wird entsprechend gesetzt
        Next i
        ' The result is cut after the character that belongs to the last list entry. An ascending
        ' list, as HexToSqlInSelect produces, therefore keeps every bit.
        SqlInSelectToHex = Mid(NewHex, 1, A4)
    End Function

    Public Sub Check_User_OtherData()
        Dim str As String
        Dim DbError As Boolean

        If MANDANTEN_VERSION Then
            If UserIsDBA Then 'volle Zugriffsberechtigung
                UserOtherDataOk = True
            Else
                ' A non-DBA probe. SelectUserOtherData_xx5 is called with a fixed name while
                ' PermissionSelectCheck is True, and its list output is ignored; only DbError
                ' decides UserOtherDataOk. The flag is reset to False right after the call.
                str = ""
                UserOtherDataOk = True
                PermissionSelectCheck = True
                SelectUserOtherData_xx5("lakfhsakldfh", str, DbError) 'prüft die Select-Berechtigung auf User_OtherData
                PermissionSelectCheck = False
                If DbError Then
                    UserOtherDataOk = False
                End If
            End If
        End If
    End Sub

    Public Sub GetDefaultEnforcePwd(ByRef EnforcePwdAll As Boolean, ByRef DbError As Boolean)
        Dim str As String
        Dim bytHex, iHex As Integer
        Dim strHex4 As String

        EnforcePwdAll = False
        ' Config value S7 is read as a number, and hex0 writes it as four characters that are read
        ' as two hex bytes. Characters 1 and 2 form the flag byte, and EnforcePwdAll is its bit 8.
        ' Example: 33038 gives '810E', the flag byte is 129, and 129 And 8 = 0, so the result is
        ' False. Empty text or a database error leaves False.
        str = Read_VarConfig("S7", DbError)
        If str = "" Then
            Exit Sub
        End If
        If DbError Then
            Exit Sub
        End If
        strHex4 = hex0(valI(str, False), 4)
        bytHex = valHexStrI(Mid(strHex4, 1, 2))
        iHex = valHexStrI(Mid(strHex4, 3, 2))
        EnforcePwdAll = ((bytHex And 8) = 8)
    End Sub

    Public Sub GetDefaultEnforcePwd(ByRef EnforcePwd As Boolean, ByRef EnforcePwdExp As Boolean, ByRef PwdChangeNextLogin As Boolean, ByRef iExpireDays As Integer, ByRef iPwdLen As Integer, ByRef DbError As Boolean)
        Dim str As String
        Dim bytHex, iHex As Integer
        Dim strHex4 As String

        EnforcePwd = False 'Vorgabe
        EnforcePwdExp = False 'Vorgabe
        PwdChangeNextLogin = False 'Vorgabe
        iExpireDays = 0 'Vorgabe
        iPwdLen = 8 'Vorgabe
        ' Uses the same S7 layout as the overload above. The upper four bits of the first byte
        ' hold the password length (0 to 15). Bits 4, 2 and 1 are the enforce, expiry and
        ' change-at-next-login flags, and the second byte holds the expiry days (0 to 255). With
        ' '810E' the length is 129 >> 4 = 8, only bit 1 is set, and the days are 14.
        str = Read_VarConfig("S7", DbError)
        If str = "" Then
            Exit Sub
        End If
        If DbError Then
            Exit Sub
        End If
        strHex4 = hex0(valI(str, False), 4)
        bytHex = valHexStrI(Mid(strHex4, 1, 2))
        iHex = valHexStrI(Mid(strHex4, 3, 2))
        iPwdLen = bytHex >> 4 'oberste 4 Bit enthalten Pwd-Länge
        iExpireDays = iHex
        EnforcePwd = (bytHex And 4) = 4
        EnforcePwdExp = (bytHex And 2) = 2
        PwdChangeNextLogin = (bytHex And 1) = 1
    End Sub

    Public Function SelectOrInsertUserOtherData_xx3_xx4(ByVal uid As String, ByRef EnforcePwd As Boolean, ByRef EnforcePwdExp As Boolean, ByRef PwdChangeNextLogin As Boolean, ByRef iExpireDays As Integer, ByRef iPwdLen As Integer, ByRef DateLastPwdChanged As Date, ByRef DbError As Boolean) As Boolean
        Dim str As String
        Dim bytHex As Integer
        Dim strHex8 As String
        Dim DateIntegerDB As Integer
        Dim rc As Boolean

        ' The outputs start from fixed values and are then overwritten by the S7 defaults, and
        ' only after that by the user's own xx3. A missing user or a missing User_OtherData row
        ' returns False with the S7 values in place. A database error returns False at the step
        ' where it occurs.
        EnforcePwd = False 'als Vorgabe
        EnforcePwdExp = False 'als Vorgabe
        PwdChangeNextLogin = False 'als Vorgabe
        iExpireDays = 0 'als Vorgabe
        iPwdLen = 8 'als Vorgabe
        DateLastPwdChanged = Nothing 'als Vorgabe
        GetDefaultEnforcePwd(EnforcePwd, EnforcePwdExp, PwdChangeNextLogin, iExpireDays, iPwdLen, DbError) 'setzt falls erfolgreich die Default-Vorgaben
        If DbError Then Exit Function
        str = Get_Field("quadalin.Users", "UserNr", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then Exit Function
        If str = "" Then Exit Function 'User nicht vorhanden
        str = Get_Field("quadalin.User_OtherData", "xx3", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then Exit Function
        If str = "" Then Exit Function 'Zeile in User_OtherData nicht vorhanden
        ' xx3 follows the layout written by UpdateOrInsertUserOtherData_xx3. In its
        ' eight-character form, characters 5 and 6 are bits 8 to 15 and characters 7 and 8 are the
        ' low byte holding the days. Example: 1310 gives '0000051E'; byte 5 means EnforcePwd and
        ' PwdChangeNextLogin, and '1E' is 30 days. The password length is not stored per user and
        ' keeps the S7 value.
        strHex8 = hex0(valI(str, False), 8)
        bytHex = valHexStrB(Mid(strHex8, 5, 2))
        EnforcePwd = ((bytHex And 4) = 4)
        EnforcePwdExp = ((bytHex And 2) = 2)
        PwdChangeNextLogin = ((bytHex And 1) = 1)
        iExpireDays = valHexStrI(Mid(strHex8, 7, 2))
        rc = True
        'Bestimme Modifikations-/Insert-Datum
        str = Get_Field("quadalin.User_OtherData", "xx4", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then Exit Function
        If str = "" Then
            If UpdateOrInsertUserOtherData_xx4(uid, Now()) Then 'nicht vorhanden: wird mit dem aktuellen Datum eingefügt
                DateIntegerDB = DateTimeToInteger(Now())
                DateLastPwdChanged = IntegerToDateTime(DateIntegerDB)
                SelectOrInsertUserOtherData_xx3_xx4 = rc
            Else
                SelectOrInsertUserOtherData_xx3_xx4 = False
            End If
        Else
            DateIntegerDB = valI(str, False)
            DateLastPwdChanged = IntegerToDateTime(DateIntegerDB)
            SelectOrInsertUserOtherData_xx3_xx4 = rc
        End If
    End Function

    ''' <summary>
    ''' Update only: without a User_OtherData row for uid nothing is stored, whereas
    ''' UpdateOrInsertUserOtherData_xx4 also inserts. Non-DBA callers use the Quadalin connection,
    ''' opened and closed here.
    ''' </summary>
    Public Function Update_UserOtherData_xx4(ByVal uid As String, ByVal sDateLastPwdChanged As DateTime) As Boolean
        Dim Tbl, Set_Where, SqlCommand As String
        Dim NowIntegerDB As Integer
        Dim CloseConnection, rc As Boolean

        If Not UserIsDBA Then 'Verbindung als Quadalin öffnen, falls nicht UserIsDBA
            If Not ConnectAsQuadalin() Then
                ' Disconnect follows even a failed connect. Every ConnectAsQuadalin path in this
                ' module ends in DisconnectQuadalin.
                DisconnectQuadalin()
                Update_UserOtherData_xx4 = False
                Exit Function
            End If
        End If
        Tbl = "quadalin.User_OtherData"
        ' The date goes into xx4 in the integer form that SelectOrInsertUserOtherData_xx3_xx4
        ' reads back with IntegerToDateTime.
        NowIntegerDB = DateTimeToInteger(sDateLastPwdChanged)
        Set_Where = "xx4=" & NowIntegerDB
        SqlCommand = using2S("update # set # ", Tbl, Set_Where)
        SqlCommand = SqlCommand & "where user_name=" & AddHk(uid)
        rc = SQL_ExecUpdateStatement(Tbl, "", "", SqlCommand, 0, CloseConnection, "", -1, True)
        'Verbindung (Quadalin) wieder schließen
        If Not UserIsDBA Then DisconnectQuadalin()
        Update_UserOtherData_xx4 = rc
    End Function

    Public Function Clear_MustChangePwd_UserOtherData_xx3(ByVal uid As String) As Boolean
        Dim Tbl, Set_Where, SqlCommand As String
        Dim str As String
        Dim valField3 As Integer
        Dim CloseConnection, DbError As Boolean

        ' For a non-DBA the Quadalin connection is opened first; if that fails, control drops to
        ' out1 and False is returned. Bit 256 of xx3 is the change-at-next-login flag that
        ' UpdateOrInsertUserOtherData_xx3 writes.
        If UserIsDBA OrElse ConnectAsQuadalin() Then
            Tbl = "quadalin.User_OtherData"
            Set_Where = "where user_name=" & AddHk(uid)
            str = Get_Field(Tbl, "xx3", Set_Where, DbError, False)
            If DbError Then GoTo out1
            ' A missing row or an empty xx3 ends with False, and no row is created here. An unset
            ' flag returns True without any write.
            If str = "" Then GoTo out1
            valField3 = valI(str, False)
            If (valField3 And 256) = 0 Then Clear_MustChangePwd_UserOtherData_xx3 = True : GoTo out1 'kein Updateversuch
            ' Xor can only clear the bit here, because the line above has already confirmed it is
            ' set. Example: 1310 Xor 256 = 1054, which keeps enforce (1024) and 30 days.
            valField3 = valField3 Xor 256 'Flag löschen
            SqlCommand = using2S("update # set xx3=# " & Set_Where, Tbl, CStr(valField3))
            If SQL_ExecUpdateStatement("", "", "", SqlCommand, 0, CloseConnection, "", -1, True) Then Clear_MustChangePwd_UserOtherData_xx3 = True
        End If
out1:   'eine geöffnete Verbindung zu Quadalin wieder schließen
        If Not UserIsDBA Then DisconnectQuadalin()
    End Function

    Public Function UpdateOrInsertUserOtherData_xx3(ByVal uid As String, ByVal EnforcePwd As Boolean, ByVal EnforcePwdExp As Boolean, ByVal PwdChangeNextLogin As Boolean, ByVal iExpireDays As Integer) As Boolean
        Dim Tbl, Fields_Values, Set_Where, SqlCommand, Str1, Str3 As String
        Dim valField3 As Integer
        Dim CloseConnection, DbError, rc2 As Boolean

        UpdateOrInsertUserOtherData_xx3 = False
        If Not UserIsDBA Then 'Verbindung als Quadalin öffnen, falls nicht UserIsDBA
            If Not ConnectAsQuadalin() Then GoTo out1
        End If
        ' Builds the value that SelectOrInsertUserOtherData_xx3_xx4 reads: the days in the low
        ' byte, 256 for change at next login, 512 for expiry and 1024 for enforce. Example: 30
        ' days with enforce and next-login change gives 30 Or 256 Or 1024 = 1310. Days above 255
        ' would reach into the flag bits, so callers keep them in 0 to 255.
        valField3 = iExpireDays
        If PwdChangeNextLogin Then valField3 = valField3 Or System.Convert.ToInt32("100000000", 2)
        If EnforcePwdExp Then valField3 = valField3 Or System.Convert.ToInt32("1000000000", 2)
        If EnforcePwd Then valField3 = valField3 Or System.Convert.ToInt32("10000000000", 2)
        ' The branches are: unknown user returns False; no User_OtherData row leads to an insert;
        ' an empty xx3 leads to an update; an unchanged value returns True without writing;
        ' anything else is updated.
        Str1 = Get_Field("quadalin.Users", "UserNr", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then GoTo out1
        If Str1 = "" Then GoTo out1 'User existiert nicht
        Str1 = Get_Field("quadalin.User_OtherData", "user_name", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then GoTo out1
        If Str1 = "" Then GoTo insert_uod
        Str3 = Get_Field("quadalin.User_OtherData", "xx3", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then GoTo out1
        If Str3 = "" Then GoTo update_uod
        If valI(Str3, False) = valField3 Then rc2 = True : GoTo out1 'wenn Daten gleich bleiben
update_uod:
        Tbl = "quadalin.User_OtherData"
        Set_Where = "where user_name=" & AddHk(uid)
        SqlCommand = using2S("update # set xx3=# " & Set_Where, Tbl, CStr(valField3))
        If SQL_ExecUpdateStatement("", "", "", SqlCommand, 0, CloseConnection, "", -1, True) Then rc2 = True
        GoTo out1
insert_uod:
        ' The new row carries xx3 as its fourth value and null in the two columns after it. The
        ' insert names no columns, so the values follow the table's column order.
        Fields_Values = using2S("insert into quadalin.User_OtherData values (#, '', 0, #, null, null)", AddHk(uid), CStr(valField3))
        If SQL_ExecInsertStatement("", "", "", Fields_Values, 0, CloseConnection, "", -1, True) Then rc2 = True
out1:   'Verbindung (Quadalin) wieder schließen
        If Not UserIsDBA Then DisconnectQuadalin()
        UpdateOrInsertUserOtherData_xx3 = rc2
    End Function

    Public Function UpdateOrInsertUserOtherData_xx4(ByVal uid As String, ByVal ActualDate As DateTime) As Boolean
        Dim Tbl, Fields_Values, Set_Where, SqlCommand, Str1, Str3 As String
        Dim ActualDateInteger As Integer
        Dim CloseConnection, DbError, rc2 As Boolean

        If Not UserIsDBA Then 'Verbindung als Quadalin öffnen, falls nicht UserIsDBA
            If Not ConnectAsQuadalin() Then
                DisconnectQuadalin()
                Exit Function
            End If
        End If
        ' Uses the same branch structure as UpdateOrInsertUserOtherData_xx3, storing the integer
        ' from DateTimeToInteger in xx4. The no-change test decodes the stored value and compares
        ' it with ActualDate as passed in.
        ActualDateInteger = DateTimeToInteger(ActualDate)
        Str1 = Get_Field("quadalin.Users", "UserNr", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then GoTo out1
        If Str1 = "" Then GoTo out1 'User existiert nicht
        Str1 = Get_Field("quadalin.User_OtherData", "user_name", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then GoTo out1
        If Str1 = "" Then GoTo insert_uod
        Str3 = Get_Field("quadalin.User_OtherData", "xx4", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then GoTo out1
        If Str3 = "" Then GoTo update_uod
        If IntegerToDateTime(valI(Str3, False)) = ActualDate Then rc2 = True : GoTo out1 'wenn Daten gleich bleiben
update_uod:
        Tbl = "quadalin.User_OtherData"
        Set_Where = "where user_name=" & AddHk(uid)
        SqlCommand = using2S("update # set xx4=# " & Set_Where, Tbl, CStr(ActualDateInteger))
        If SQL_ExecUpdateStatement("", "", "", SqlCommand, 0, CloseConnection, "", -1, True) Then rc2 = True
        GoTo out1
insert_uod:
        ' In a new row xx4 is the fifth value, while xx3 stays null.
        Fields_Values = using2S("insert into quadalin.User_OtherData values (#, '', 0, null, #, null)", AddHk(uid), CStr(ActualDateInteger))
        If SQL_ExecInsertStatement("", "", "", Fields_Values, 0, CloseConnection, "", -1, True) Then rc2 = True
out1:   'Verbindung (Quadalin) wieder schließen
        If Not UserIsDBA Then DisconnectQuadalin()
        UpdateOrInsertUserOtherData_xx4 = rc2
    End Function

    Public Function SelectUserOtherData_xx5(ByVal uid As String, ByRef MndtSelect As String, ByRef DbError As Boolean) As Boolean
        Dim str As String

        MndtSelect = "" 'Ausgabeparameter immer zurücksetzen
        ' A DBA asking about the own account gets False with an empty list. Otherwise True means
        ' xx5 holds a mandant bit string, and MndtSelect receives it as a comma list through
        ' HexToSqlInSelect. A missing row or an empty xx5 gives False with DbError clear, which
        ' Get_User_Desc treats as access to all mandants.
        If UserIsDBA Then
            If StrEqual(uid, bediener) Then Exit Function 'DBA hat Vollzugriff auf sich selbst
        End If
        str = Get_Field("quadalin.User_OtherData", "xx5", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then Exit Function
        If str = "" Then Exit Function 'kein Satz: keine mandantenspezifische Berechtigung
        'Menge der Mandanten für diesen User
        MndtSelect = HexToSqlInSelect(str)
        SelectUserOtherData_xx5 = True 'mandantenspezifische Berechtigung
    End Function

    Private Function SelectUserOtherData_xx1(ByVal uid As String, ByRef pwd As String) As Boolean
        Dim myAes As AES128
        Dim Tbl, SqlCommand As String
        Dim DbError As Boolean

        If Not USE_FBSQL Then
            Exit Function
        End If
        Tbl = "User_OtherData"
        SqlCommand = Get_Field(Tbl, "xx1", "where user_name=" & AddHk(uid), DbError, False)
        If DbError Then
            Exit Function
        End If
        ' Only a 32-character xx1 is accepted. It is decrypted with AES128 and turned back into
        ' text by Hex2StringToString. RTrim then removes the space padding that
        ' InsertUserOtherData_xx1 adds to reach 16 characters. Any other length returns False and
        ' leaves pwd unchanged.
        If Len(SqlCommand) <> 32 Then
            Exit Function
        End If
        myAes = New AES128
        Dim ResultString = RTrim(Hex2StringToString(myAes.Decrypt4_32(SqlCommand, myAes.ELS2Key)))
        myAes = Nothing
        pwd = ResultString
        SelectUserOtherData_xx1 = True
    End Function

    Private Function InsertUserOtherData_xx1(ByVal uid As String, ByVal pwd As String) As Boolean
        Dim myAes As AES128
        Dim Tbl, Set_Where As String
        Dim LFS16 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(16)
        Dim LFS32 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(32)
        Dim str, SqlStmt As String
        Dim dba_uid, dba_pwd As String
        Dim DbError, rc As Boolean

        If Not USE_FBSQL Then
            Exit Function
        End If
        ' pwd is stored encrypted in xx1 only when needed. Without a row it is inserted. If xx1 is
        ' not 32 characters or decrypts to different text, it is updated together with xx2 = 1. If
        ' it is equal, nothing is written. The equal case reaches out1 by falling through.
        Tbl = "User_OtherData"
        Set_Where = "where user_name=" & AddHk(uid)
        str = Get_Field(Tbl, "user_name", Set_Where, DbError, False)
        If DbError Then Exit Function
        If str = "" Then GoTo insert_uod
        str = Get_Field(Tbl, "xx1", Set_Where, DbError, False)
        If DbError Then Exit Function
        If Len(str) <> 32 Then GoTo update_uod
        myAes = New AES128
        Dim strDecrypted = RTrim(Hex2StringToString(myAes.Decrypt4_32(str, myAes.ELS2Key)))
        myAes = Nothing
        If strDecrypted <> pwd Then GoTo update_uod
' sysdbaPwd is set before the service calls because HandleFbUsers logs in as SYSDBA with it. GDNP
' fills dba_uid and dba_pwd. That account is added when SearchFbUser does not report DOMELSDBA and
' modified otherwise. True is returned only when this service call succeeds; a failed xx1 write
' returns False before out1.
out1:   sysdbaPwd = pwd 'für weitere Funktionsaufrufe in der aktuellen Instanz (Fb-Add/Delete-User)
        dba_uid = ""
        dba_pwd = ""
        GDNP(dba_uid, dba_pwd)
        If Not SearchFbUser("DOMELSDBA", "") Then
            If HandleFbUsers(iscAction_AddUser, dba_uid, dba_pwd) Then GoTo intern_ok
        Else
            If HandleFbUsers(iscAction_ModifyUser, dba_uid, dba_pwd) Then GoTo intern_ok
        End If
        Exit Function
update_uod:
        ' FixedLengthString(16) pads a short pwd with spaces and cuts a longer one after 16
        ' characters, so only the first 16 characters are kept. StringToHex2x turns them into the
        ' 32-character form held in LFS32, which is then encrypted.
        LFS16.Value = pwd
        LFS32.Value = StringToHex2x(LFS16.Value, False)
        myAes = New AES128
        str = myAes.Encrypt4_32(LFS32.Value, myAes.ELS2Key)
        myAes = Nothing
        SqlStmt = using2S("update # set xx1='#',xx2=1 " & Set_Where, Tbl, str)
        If SQL_ExecUpdateStatement("", "", "", SqlStmt, 0, rc, "", -1, True) Then GoTo out1
        Exit Function
insert_uod:
        LFS16.Value = pwd
        LFS32.Value = StringToHex2x(LFS16.Value, False)
        myAes = New AES128
        str = myAes.Encrypt4_32(LFS32.Value, myAes.ELS2Key)
        myAes = Nothing
        SqlStmt = using2S("insert into User_OtherData (user_name,xx1,xx2) values ('#','#',1)", uid, str)
        If SQL_ExecInsertStatement("", "", "", SqlStmt, 0, rc, "", -1, True) Then GoTo out1
        Exit Function
intern_ok:
        InsertUserOtherData_xx1 = True
    End Function

    ''' <summary>
    ''' When a non-DBA checks another user on SQL Server 2005, the check runs over the Quadalin
    ''' connection opened and closed around it. A failed connect returns False.
    ''' </summary>
    Public Function Get_User_DBAauth(ByVal Username As String, ByVal CheckAnotherUser As Boolean) As Boolean
        If CheckAnotherUser And MSSQL_2005 And Not UserIsDBA Then
            If Not ConnectAsQuadalin() Then DisconnectQuadalin() : Exit Function
        End If
        ' Without CheckAnotherUser the own account is checked. On Firebird that check also loads
        ' or stores the SYSDBA password.
        Get_User_DBAauth = Get_UserX_DBAauth(Username, CheckAnotherUser)
        If CheckAnotherUser And MSSQL_2005 And Not UserIsDBA Then DisconnectQuadalin()
    End Function

    Public Function Get_UserX_DBAauth(ByVal Username As String, ByVal CheckAnotherUser As Boolean) As Boolean
        'Überprüfung, ob der User DBA ist
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields, OrderBy As String
        Dim rows, cols, xCount As Integer
        Dim EofFlag As Boolean
        Dim hexVal As Byte

        DisplayUserOnly = False
        cols = 1
        rows = 1
        ReDim xFields(rows, cols)
        ' The filter uses user_name and is replaced by a name filter for SQL Server, whose sources
        ' use that column.
        Where = "where user_name=" & AddHk(Username)

        OrderBy = ""
        If USE_MSSQL Then
            If MSSQL_2005 Then
                From = "quadalin.VBediener2"
                Fields = "groupuid"
            Else
                From = "sysusers"
                Fields = "roles"
            End If
            Where = "where name=" & AddHk(Username)
        ElseIf USE_FBSQL Then
            From = "quadalin.VUsers"
            Fields = "Zugriffsrechte"
        Else
            From = "sys.sysuserperms"
            Fields = "dbaauth"
        End If
        ' A failed read or an empty result returns False. The DBA test depends on the engine: with
        ' MSSQL_2005 groupuid must equal '16384'; on older SQL Server bit 1 of the first hex byte
        ' of roles must be set; on Firebird Zugriffsrechte must be 60 'O'; otherwise dbaauth must
        ' be 'Y'.
        If ReadXRowsXFields(From, Fields, Where, OrderBy, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) AndAlso xCount <> 0 Then
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    Get_UserX_DBAauth = xFields(1, 1) = "16384"
                Else
                    hexVal = valHexStrB(Mid(xFields(1, 1), 1, 2))
                    Get_UserX_DBAauth = ((hexVal And 1) = 1)
                End If
            ElseIf USE_FBSQL Then
                Get_UserX_DBAauth = xFields(1, 1) = StringS(UCase("o"), MAX_ZUGRIFFSRECHTE)
                ' This block applies only to the own account on Firebird. A DBA logged in as
                ' SYSDBA stores the login password (kennwort) in User_OtherData.xx1 and sets
                ' DisplayUserOnly. Any other account loads the SYSDBA password from xx1 once,
                ' while sysdbaPwd is still empty. This is how sysdbaPwd becomes available for
                ' later service calls.
                If Not CheckAnotherUser Then
                    If Get_UserX_DBAauth And Username = "SYSDBA" Then
                        InsertUserOtherData_xx1(bediener, kennwort) 'Kennwort aus der Anmeldung
                        DisplayUserOnly = True
                    ElseIf sysdbaPwd = "" Then
                        SelectUserOtherData_xx1("SYSDBA", sysdbaPwd)
                    End If
                End If
            Else
                Get_UserX_DBAauth = xFields(1, 1) = "Y"
            End If
        End If
        xFields = Nothing
    End Function

    Private Function Get_User_Desc(ByVal user_name As String, ByVal IsDBA As Boolean, ByRef info() As String) As Boolean
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields As String
        Dim SqlStmt, username_format, info_dba As String
        Dim rows, cols, xCount, i As Integer
        Dim rc, EofFlag, DbError, ShowByMandant As Boolean

        ' Fills info(1) to info(6) with UserNr, description, last change date, changed-by,
        ' MandantNr and mandant description, so the caller's array needs index 6. True with
        ' info(1) = '0' means the database user exists but is not to be listed.
        cols = 6
        rows = 1
        ReDim xFields(rows, cols)
        'lesen der User-Beschreibung
        From = "quadalin.VUsers"
        Fields = "UserNr,Beschreibung,LetzteAenderung_am,LetzteAenderung_von,MandantNr,MNDT_Beschreibung"
        Where = "where user_name='" & Replace(user_name, "'", "''") & "'"
        If Not ReadXRowsXFields(From, Fields, Where, "", cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Exit Function
        End If
        If xCount = 0 Then
            ' On SQL Anywhere, a DBA gets a quadalin.Users row created for a database user that has
            ' none; on the other engines such users are hidden. The description placeholder is ten
            ' dots. The logged-in DBA gets 60 'O' and everyone else 60 '@'.
            If UserIsDBA And Not (USE_MSSQL Or USE_FBSQL) Then
                From = "quadalin.Users"
                ' The next free number comes back as text, or as 'null' after a read error, and
                ' becomes the first value of the insert without quotes.
                info_dba = Get_FirstFree_UserNr() & ", '"
                info_dba = info_dba & Replace(user_name, "'", "''") & "', '"
                info_dba = info_dba & "..........', '"
                If user_name = bediener Then 'der angemeldete DBA erhält den Vollzugriff
                    info_dba = info_dba & New String("O"c, MAX_ZUGRIFFSRECHTE) & "', "
                Else
                    info_dba = info_dba & New String("@"c, MAX_ZUGRIFFSRECHTE) & "', "
                End If
                info_dba = info_dba & "now(*), '" & bediener & "', "
                Dim Mandant_int As Integer
                ' With mandant.MandantNr = -1 the row gets 0 when ShowMandant is set and 1
                ' otherwise. Any other current mandant number is used unchanged.
                If mandant.MandantNr = -1 Then
                    If ShowMandant Then
                        Mandant_int = 0
                    Else
                        Mandant_int = 1
                    End If
                Else
                    Mandant_int = mandant.MandantNr
                End If
                info_dba = info_dba & CStr(Mandant_int)
                SqlStmt = using2S("insert into # values(#)", From, info_dba)
                username_format = Format2(user_name, "..........")
                If Not SQL_ExecInsertStatement(TBL_BEDIENER, "", username_format, SqlStmt, 0, rc, bediener, Mandant_int, True) Then
                    xFields = Nothing
                    Exit Function
                End If
                'Auslesen der Bediener-Daten nach dem Insert
                From = "quadalin.VUsers"
                If Not ReadXRowsXFields(From, Fields, Where, "", cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
                    xFields = Nothing
                    Exit Function
                End If
                For i = 1 To 6
                    info(i) = xFields(1, i)
                Next i
            Else
                info(1) = "0"
            End If
            xFields = Nothing
            Get_User_Desc = True
            Exit Function
        End If
        For i = 1 To 6
            info(i) = xFields(1, i)
        Next i
        ' First mandant rule, for when no mandant is selected. For a non-DBA row with MandantNr 0,
        ' the mandant column shows the allowed mandants from xx5, such as '1, 3', and the
        ' description is blanked. A database error hides the user and returns False.
        If MANDANTEN_VERSION Then
            If Not mandant.MandantSelected AndAlso info(5) = "0" AndAlso Not IsDBA Then
                SqlStmt = "" 'Ausgabeparameter
                If SelectUserOtherData_xx5(user_name, SqlStmt, DbError) Then
                    info(5) = Replace(SqlStmt, ",", ", ") 'Liste der berechtigten Mandanten
                    info(6) = ""
                ElseIf DbError Then
                    Get_User_Desc = False : info(1) = "0" : Exit Function
                End If
            End If
        End If
        ' Second rule, for when a mandant is selected. A MandantNr 0 user other than the operator
        ' is shown only if the xx5 list contains the current mandant or there is no xx5 entry at
        ' all. Example: with current mandant 3, the list '1,3' shows the user and '1,2' hides it.
        ' A user bound to a different mandant number is hidden too.
        If MANDANTEN_VERSION Then
            If mandant.MandantSelected Then
                If info(5) = "0" AndAlso Not StrEqual(user_name, bediener) Then
                    SqlStmt = "" 'Ausgabeparameter
                    If SelectUserOtherData_xx5(user_name, SqlStmt, DbError) Then
                        Dim UserOtherData() As String
                        UserOtherData = Split(SqlStmt, ",")
                        If UserOtherData.Length > 0 Then
                            For i = 0 To UserOtherData.Length - 1
                                If CStr(mandant.MandantNr) = UserOtherData(i) Then
                                    ShowByMandant = True
                                    Exit For
                                End If
                            Next i
                        End If
                    ElseIf DbError Then
                        Get_User_Desc = False : info(1) = "0" : Exit Function
                    Else
                        ShowByMandant = True 'kein Satz in User_OtherData: Zugriff auf alle Mandanten
                    End If
                    If Not ShowByMandant Then info(1) = "0" : xFields = Nothing : Exit Function
                End If
                If info(5) <> "0" AndAlso CStr(mandant.MandantNr) <> info(5) Then info(1) = "0" : xFields = Nothing : Exit Function
            End If
        End If
        xFields = Nothing
        Get_User_Desc = True
    End Function

    Public Function Get_Journal_lv1(ByVal lv1 As ctrl_lv, ByVal uid As String, ByVal aktion As Integer, ByVal sb As StatusStrip) As Boolean
        'Liest die Journal-Einträge (gefiltert nach Benutzer, Zeitraum und Aktion)
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields, OrderBy As String
        Dim Key, Order As String
        Dim SqlAktion As String = ""
        Dim AktionText As String = ""
        Dim rcfill As System.Windows.Forms.ListViewItem
        Dim RowsCount, rows, cols, xCount, xLine, xTime As Integer
        Dim EofFlag As Boolean
        Dim FromDate As String = ""
        Dim UntilDate As String = ""

        With lv1
            If .ListItems.Count > 0 Then
                .Clear(False)
                lv1.Refresh()
            End If
            .SortKey = -1  'Key Sortierung aufheben
        End With
        If sb.Items.Item(0).Text <> "" Then sb.Items.Item(0).Text = ""
        ' An empty uid lists all operators; otherwise the Bediener column is matched with single
        ' quotes doubled. The title text in Order is built alongside the filter.
        Select Case uid
            Case ""
                Where = ""
                Order = LG(426) 'Alle Benutzer
            Case Else
                Where = using1S("where Bediener='#'", Replace(uid, "'", "''"))
                Order = LG(65) & " :" & uid 'Benutzer
        End Select
        ' Get_DateSelect returns a bit set in xTime. Bit 1 adds a lower bound from FromDate and
        ' bit 2 an upper bound from UntilDate. WhereOrAnd prepares Where before each added
        ' condition.
        search1F.Get_DateSelect(xTime, FromDate, UntilDate)
        If (xTime And 1) = 1 Then
            WhereOrAnd(Where)
            Where = Where & "Datum >= " & Convert_DateTime(FromDate)
        End If
        If (xTime And 2) = 2 Then
            WhereOrAnd(Where)
            Where = Where & "Datum <= " & Convert_DateTime(UntilDate)
        End If
        ' aktion 1 to 4 filters SQL_Aktion to I, U, D or O. Any other value keeps all actions and
        ' adds no suffix to the title.
        Select Case aktion
            Case 1 To 4
                Select Case aktion
                    Case 1 'Insert
                        SqlAktion = "I"
                        AktionText = LG(427)
                    Case 2 'Update
                        SqlAktion = "U"
                        AktionText = LG(428)
                    Case 3 'Delete
                        SqlAktion = "D"
                        AktionText = LG(429)
                    Case 4 'Vermischte Änderungen
                        SqlAktion = "O"
                        AktionText = LG(527)
                End Select
                WhereOrAnd(Where)
                Where = Where & "SQL_Aktion=" & AddHk(SqlAktion)
            Case Else 'Alle Aktionen
                AktionText = ""
        End Select
        If xTime <> 0 Then
            Order = Order & using2S(" (# - #)", DateTimeDbToGr(FromDate), DateTimeDbToGr(UntilDate))
        End If
        If AktionText <> "" Then Order = Order & " (" & AktionText & ")" 'Titelleiste aufbereiten
        journalF.lblTitle.Text = Order & " ..." : pause(100)
        ' The row count is capped by MAX_FETCH_ROWCOUNT and the list by MaxListEntries; rows is
        ' the smaller of the two and sizes the buffer. With no rows the status bar shows the empty
        ' text and the method still returns True. The filter message appears only when a filter
        ' exists.
        If Not Read_RowCount("quadalin.Journal", "LfdNr", Where, MAX_FETCH_ROWCOUNT, RowsCount) Then GoTo out1
        rows = MinI(RowsCount, MaxListEntries) 'maximale Anzahl der Einträge im Journal-Fenster
        If rows = 0 Then
            If Where <> "" Then
                If UserIsQuadalin Then
                    MsgBox1(using1S(LG(430), Where), MsgBoxStyle.Information, "")
                Else
                    MsgBox1(LG(431), MsgBoxStyle.Information, "")
                End If
            End If
            xFields = Nothing
            sb.Items.Item(0).Text = LG(432) '0 Datensätze
            GoTo out0
        End If
        From = "quadalin.Journal"
        Fields = "LfdNr,Datum,Vorgang,Bediener,MandantNr"
        cols = 5
        ' Rows are read newest first (LfdNr descending), and each one is inserted at position 0.
        ' The list therefore ends in ascending order with the newest entry last, which is the item
        ' focused afterwards. Example: LfdNr 9, 8, 7 read in that order give the list 7, 8, 9.
        OrderBy = "order by LfdNr desc"
        'lesen der Einträge 1..n
        ReDim xFields(rows, cols)
        CheckMandant = True
        If Not ReadXRowsXFields(From, Fields, Where, OrderBy, cols, rows, xFields, 100, xCount, EofFlag, 0, MaxListEntries) Then
            xFields = Nothing
            GoTo out1
        End If
        For xLine = 1 To xCount
            Key = "J-" & str0S(xFields(xLine, 1), ZGR_STAMMTYP_0)
            rcfill = lv1.ListItems.Insert(0, Key, DateTimeDbToGrSS(xFields(xLine, 2)), 0)
            rcfill.SubItems.Add(xFields(xLine, 3))
            rcfill.SubItems.Add(xFields(xLine, 4))
            If UserIsDBA Then rcfill.SubItems.Add(xFields(xLine, 1)) 'LfdNr anzeigen
            If ShowMandant Then rcfill.SubItems.Add(xFields(xLine, 5)) 'MandantNr anzeigen
        Next xLine
        xFields = Nothing
        If lv1.ListItems.Count > 0 Then
            xSetFocused(lv1.ListItems(lv1.ListItems.Count - 1), False)
        End If
        ' The status text tells apart a complete list, a list cut by MaxListEntries ('x of y'),
        ' and a count that hit the fetch cap.
        If lv1.ListItems.Count < RowsCount Then
            If RowsCount = 32001 Then 'Datenmenge > MAX_FETCH_ROWCOUNT
                sb.Items.Item(0).Text = using2S(LG(433), CStr(lv1.ListItems.Count), ">" & CStr(MAX_FETCH_ROWCOUNT))
            Else
                sb.Items.Item(0).Text = using2I(LG(433), lv1.ListItems.Count, RowsCount) 'x von y Datensätzen
            End If
        Else
            sb.Items.Item(0).Text = using1I(LG(76), lv1.ListItems.Count) 'x Datensätze in der Liste
        End If
out0:
        Get_Journal_lv1 = True
out1:
    End Function

    Public Function Get_UsersShort_lv1(ByVal lv1 As ctrl_lv) As Boolean
        ' With MSSQL_2005 a non-DBA reads the user view over the Quadalin connection, which is
        ' opened before the list is filled and closed afterwards. A failed connect returns False.
        If MSSQL_2005 And Not UserIsDBA Then
            If Not ConnectAsQuadalin() Then DisconnectQuadalin() : Exit Function
        End If
        Get_UsersShort_lv1 = Get_UsersShortX_lv1(lv1)
        If MSSQL_2005 And Not UserIsDBA Then
            DisconnectQuadalin()
        End If
    End Function

    Public Function Get_UsersShortX_lv1(ByVal lv1 As ctrl_lv) As Boolean
        Dim xFields(,) As String 'Feldinhalte
        Dim i, rows, cols, xCount As Integer
        Dim X1, LV2Str, Key As String
        Dim From As String
        Dim Where As String
        Dim Fields As String
        Dim bytVal As Byte
        Dim EofFlag, isDBA, ShowUserOnly As Boolean
        Dim gmsg As String
        Dim rcfill As ListViewItem

        ' A user with no right at all on ZGR_BEDIENER sees only the own account. The count query
        ' is skipped and rows is set to 1.
        ShowUserOnly = ZUGRIFFSRECHT(ZGR_BEDIENER) = 0
        With els5F.lvCol 'Spalten anpassen
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(435), CPixelsX(2000))
            .ColumnHeaders.Add(LG(409))
            If ShowMandant Then .ColumnHeaders.Add(LG(211), CPixelsX(1885))
            If UserIsDBA Then
                .ColumnHeaders.Add("DBA", CPixelsX(1000), HorizontalAlignment.Center)
            End If
            .FitColumnWidth1(2, 1500)
        End With
        CopyColumnHeaders(els5F.lvCol, lv1)
        If USE_MSSQL Then
            If MSSQL_2005 Then
                From = "quadalin.VBediener2"
            Else
                From = "sysusers"
            End If
        ElseIf USE_FBSQL Then
            From = "users"
        Else
            From = "sys.SysUserPerms"
        End If
        'Where-Clause vorbesetzen
        If ShowUserOnly Then 'User nicht berechtigt: nur sich selbst anzeigen
            If USE_MSSQL Then
                Where = "where name=" & AddHk(bediener)
            Else
                Where = "where user_name=" & AddHk(bediener)
            End If
            rows = 1
        Else
            Fields = "count(*)"
            ' LV2Str lists built-in, schema and service accounts that are never shown. The count
            ' uses the same filter as the later read, and the engine branches also drop system
            ' rows: useruid 16384 and above with MSSQL_2005, status 0 on older SQL Server, and
            ' groups other than 'N' or names like SYS_ on the remaining engine.
            LV2Str = "'sys','dba','public','dbo','quadalin','elsline','elsza','sa'"
            LV2Str = AddByComma1(LV2Str, AddHk("SYSDBA")) 'SYSDBA nicht anzeigen
            LV2Str = AddByComma1(LV2Str, AddHk("DOMELSDBA")) 'DOMELSDBA nicht anzeigen
            LV2Str = AddByComma1(LV2Str, "'EXTENV_MAIN','EXTENV_WORKER'")
            LV2Str = AddByComma1(LV2Str, "'COCKPIT_ROLE'")
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    LV2Str = AddByComma1(LV2Str, "'INFORMATION_SCHEMA'")
                    Where = "where (useruid < 16384) and not name in(" & LV2Str & ")"
                Else
                    Where = "where not (name IN (" & LV2Str & "))"
                    Where = Where & " and not (status = 0)"
                End If
            ElseIf USE_FBSQL Then
                Where = "where not (user_name IN (" & LV2Str & "))"
            Else
                Where = "where (user_group = 'N') and not (user_name IN (" & LV2Str & "))"
                Where = Where & " and not (user_name like 'SYS_%')"
            End If
            gmsg = ""
            cols = 1
            rows = 1
            ReDim xFields(rows, cols)
            If Not ReadXRowsXFields(From, Fields, Where, gmsg, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then xFields = Nothing : GoTo out0
            rows = valI(xFields(1, 1), False) 'Anzahl der User
            If rows = 0 Then xFields = Nothing : Get_UsersShortX_lv1 = True : GoTo out0 'keine User
        End If
        If USE_MSSQL Then
            If MSSQL_2005 Then
                Fields = "name,groupuid"
            Else
                Fields = "name,roles"
            End If
            gmsg = "order by name"
        ElseIf USE_FBSQL Then
            Fields = "user_name,Zugriffsrechte"
            gmsg = "order by user_name"
        Else
            Fields = "user_name,dbaauth"
            gmsg = "order by user_name"
        End If
        ' Two columns are read, the name and the engine's DBA indicator, in name order. The count
        ' from above sizes the buffer.
        cols = 2 '(Name+DBA)
        ReDim xFields(rows, cols)
        If Not ReadXRowsXFields(From, Fields, Where, gmsg, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            GoTo out0
        End If
        For i = 1 To xCount
            isDBA = False
            ' With MSSQL_2005 the groupuid check is mapped to a byte. A match is True, CInt gives
            ' -1 and Math.Abs makes it 1, so the same 'And 1' test as for the roles byte applies;
            ' a non-match gives 0.
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    bytVal = CByte(Math.Abs(CInt(xFields(i, 2) = "16384")))
                Else
                    bytVal = valHexStrB(Mid(xFields(i, 2), 1, 2))
                End If
                If (bytVal And 1) = 1 Then X1 = LG(70) : isDBA = True Else X1 = "---" 'Ja
            ElseIf USE_FBSQL Then
                If xFields(i, 2) = StringS(UCase("o"), MAX_ZUGRIFFSRECHTE) Then
                    X1 = LG(70) : isDBA = True 'Ja
                Else
                    X1 = "---"
                End If
            Else
                If xFields(i, 2) = "Y" Then X1 = LG(70) : isDBA = True Else X1 = "---" 'Ja
            End If
            ' Each user's details come from Get_User_Desc, and rows with info(1) = '0' are hidden
            ' by the mandant rules. This list's key is 'tvlv-user_' plus UserNr, unlike the 'U-'
            ' key of Get_UsersX_lv2.
            Dim info(6) As String
            If Get_User_Desc(xFields(i, 1), isDBA, info) Then
                If info(1) <> "0" Then
                    Key = "tvlv-user_" & info(1)
                    rcfill = lv1.ListItems.Add(Key, xFields(i, 1), ICON_USER)
                    rcfill.SubItems.Add(info(2)) 'Beschreibung
                    ' The sub-items follow the header order built above: description, then mandant
                    ' if ShowMandant is set, then DBA if UserIsDBA.
                    If ShowMandant Then rcfill.SubItems.Add(Format2(info(5), info(6)))
                    If UserIsDBA Then rcfill.SubItems.Add(X1)
                End If
            End If
        Next i
        xFields = Nothing
        Get_UsersShortX_lv1 = True
out0:
    End Function

    Public Function Get_Users_lv2(ByVal lv2 As ctrl_lv, ByVal IsRefresh As Boolean) As Boolean
        ' Uses the same connection wrapping as Get_UsersShort_lv1, here around the detailed list.
        If MSSQL_2005 And Not UserIsDBA Then
            If Not ConnectAsQuadalin() Then DisconnectQuadalin() : Exit Function
        End If
        Get_Users_lv2 = Get_UsersX_lv2(lv2, IsRefresh)
        If MSSQL_2005 And Not UserIsDBA Then
            DisconnectQuadalin()
        End If
    End Function

    Public Function Get_UsersX_lv2(ByVal lv2 As ctrl_lv, ByVal IsRefresh As Boolean) As Boolean
        Dim xFields(,) As String 'Feldinhalte
        Dim i, rows, cols, xCount As Integer
        Dim X1, LV2Str As String
        Dim From As String
        Dim Where As String
        Dim Fields As String
        Dim bytVal As Byte
        Dim EofFlag, isDBA, ShowUserOnly As Boolean
        Dim gmsg As String
        Dim Key As String
        Dim rcfill As ListViewItem

        ' Uses the same selection logic as Get_UsersShortX_lv1. It adds the title, status-bar and
        ' help-context setup of the user list, and a message when no users exist.
        ShowUserOnly = ZUGRIFFSRECHT(ZGR_BEDIENER) = 0
        els5F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Users"
        If ShowUserOnly Then
            els5F.lblTitle.Text = LG(434) 'Benutzer-Anzeige nicht gestattet
        Else
            els5F.lblTitle.Text = LG(424)
        End If
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = UCase(LG(425))
        els5F.sb2.Items.Item(0).Text = Last_Edit
        els5F.HelpContextID = 4310
        With els5F.lvCol 'Spalten anpassen
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(435), CPixelsX(2000))
            .ColumnHeaders.Add(LG(436), CPixelsX(685), HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(409))
            If UserIsDBA Then
                .ColumnHeaders.Add("DBA", CPixelsX(1085), HorizontalAlignment.Center)
            End If
            If ShowMandant Then .ColumnHeaders.Add(LG(211), CPixelsX(1885))
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))
            .FitColumnWidth1(3, 1500)
        End With
        CopyColumnHeaders(els5F.lvCol, lv2)
        If USE_MSSQL Then
            If MSSQL_2005 Then
                From = "quadalin.VBediener2"
            Else
                From = "sysusers"
            End If
        ElseIf USE_FBSQL Then
            From = "users"
        Else
            From = "sys.SysUserPerms"
        End If
        'Where-Clause vorbesetzen
        If ShowUserOnly Then 'User nicht berechtigt: nur sich selbst anzeigen
            If USE_MSSQL Then
                Where = "where name=" & AddHk(bediener)
            Else
                Where = "where user_name=" & AddHk(bediener)
            End If
            rows = 1
        Else
            Fields = "count(*)"
            LV2Str = "'sys','dba','public','dbo','quadalin','elsline','elsza','sa'"
            LV2Str = AddByComma1(LV2Str, AddHk("SYSDBA")) 'SYSDBA nicht anzeigen
            LV2Str = AddByComma1(LV2Str, AddHk("DOMELSDBA")) 'DOMELSDBA nicht anzeigen
            LV2Str = AddByComma1(LV2Str, "'EXTENV_MAIN','EXTENV_WORKER'")
            LV2Str = AddByComma1(LV2Str, "'COCKPIT_ROLE'")
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    LV2Str = AddByComma1(LV2Str, "'INFORMATION_SCHEMA'")
                    Where = "where (useruid < 16384) and not name in(" & LV2Str & ")"
                Else
                    Where = "where not (name IN (" & LV2Str & "))"
                    Where = Where & " and not (status = 0)"
                End If
            ElseIf USE_FBSQL Then
                Where = "where not (user_name IN (" & LV2Str & "))"
            Else
                Where = "where (user_group = 'N') and not (user_name IN (" & LV2Str & "))"
                Where = Where & " and not (user_name like 'SYS_%')"
            End If
            gmsg = ""
            cols = 1
            rows = 1
            ReDim xFields(rows, cols)
            If Not ReadXRowsXFields(From, Fields, Where, gmsg, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then xFields = Nothing : GoTo out0
            rows = valI(xFields(1, 1), False) 'Anzahl der User
            ' An empty result shows LG(437) but still counts as success.
            If rows = 0 Then
                MsgBox1(LG(437), MsgBoxStyle.Information, "") 'keine Benutzer vorhanden
                xFields = Nothing : Get_UsersX_lv2 = True : GoTo out0
            End If
        End If
        If USE_MSSQL Then
            If MSSQL_2005 Then
                Fields = "name,groupuid"
            Else
                Fields = "name,roles"
            End If
            gmsg = "order by name"
        ElseIf USE_FBSQL Then
            Fields = "user_name,Zugriffsrechte"
            gmsg = "order by user_name"
        Else
            Fields = "user_name,dbaauth"
            gmsg = "order by user_name"
        End If
        cols = 2 '(Name+DBA)
        ReDim xFields(rows, cols)
        If Not ReadXRowsXFields(From, Fields, Where, gmsg, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            GoTo out0
        End If
        For i = 1 To xCount
            isDBA = False
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    bytVal = CByte(Math.Abs(CInt(xFields(i, 2) = "16384")))
                Else
                    bytVal = valHexStrB(Mid(xFields(i, 2), 1, 2))
                End If
                If (bytVal And 1) = 1 Then X1 = LG(70) : isDBA = True Else X1 = "---" 'Ja
            ElseIf USE_FBSQL Then
                If xFields(i, 2) = StringS(UCase("o"), MAX_ZUGRIFFSRECHTE) Then
                    X1 = LG(70) : isDBA = True 'Ja
                Else
                    X1 = "---"
                End If
            Else
                If xFields(i, 2) = "Y" Then X1 = LG(70) : isDBA = True Else X1 = "---" 'Ja
            End If
            Dim info(6) As String
            If Get_User_Desc(xFields(i, 1), isDBA, info) Then
                If info(1) <> "0" Then
                    ' The key is 'U-' plus the UserNr formatted by str0S. Delete_User, Insert_User
                    ' and Handle_Users read the number back from the third character on.
                    Key = "U-" & str0S(info(1), 3) '3 Zeichen -> 999 Benutzer
                    rcfill = lv2.ListItems.Add(Key, xFields(i, 1), ICON_USER)
                    ' The sub-items follow the header order: number, description, DBA, mandant,
                    ' change date in sortable form, and changed-by.
                    rcfill.SubItems.Add(info(1))
                    rcfill.SubItems.Add(info(2)) 'Beschreibung
                    If UserIsDBA Then rcfill.SubItems.Add(X1)
                    If ShowMandant Then rcfill.SubItems.Add(Format2(info(5), info(6)))
                    rcfill.SubItems.Add(DateTimeDbToSort(info(3)))
                    rcfill.SubItems.Add(info(4))
                End If
            End If
        Next i
        xFields = Nothing
        Get_UsersX_lv2 = True
out0:
    End Function

    Private Sub Insert_User(ByVal lv2 As ctrl_lv)
        Dim xFields(,) As String
        Dim EofFlag As Boolean
        Dim LSTKey As String
        Dim Antw As System.Windows.Forms.DialogResult
        Dim j, i, rows, cols, xCount, DbErr As Integer
        Dim Found As Boolean

        els5F.lv12_Unselect(False)
        ' Reads up to MAX_USER used numbers and offers every free number from 1 to MAX_USER in
        ' selectF as a 'U-' key; only one can be picked.
        rows = MAX_USER
        cols = 1
        ReDim xFields(rows, cols)
        'lesen der vergebenen UserNr
        If Not ReadXRowsXFields("quadalin.Users", "UserNr", "where UserNr >0", "order by UserNr asc", cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Exit Sub
        End If
        With selectF
            .Text = LG(438)
            .lblSelect.Text = LG(439)
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(440), CPixelsX(CTwipsX(.lvSelect.Width) - 345), HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
        End With
        ' Example: with used numbers 1, 2, 4 and MAX_USER at 6, the numbers 3, 5 and 6 are
        ' offered. The inner loop compares text, so a stored value must equal CStr(i) exactly to
        ' count as used.
        For i = 1 To MAX_USER
            Found = False
            For j = 1 To xCount
                If xFields(j, 1) = CStr(i) Then
                    Found = True
                    Exit For
                End If
            Next j
            If Not Found Then
                LSTKey = using1S("U-#", str0(i, 4)) 'freie UserNr
                selectF.lvSelect.ListItems.Add(LSTKey, LG(65) & ":" & Str(i), ACCESS_ALL)
            End If
        Next i
        xFields = Nothing
        selectF.HelpContextID = 4310
        Antw = selectF.ShowDialog()
        DoEvents(False)
        If Antw <> DialogResult.OK Then Exit Sub
        ' The chosen number is taken from selectF.Tag after its two-character prefix. The new
        ' record starts with an empty name and description, and its rights are 60 '@' characters,
        ' the same default Get_User_Desc gives new rows of other users.
        With xxuser
            .UserNr = valI(Mid(CStr(selectF.Tag), 3), False)
            .UserDesc.Value = ""
            .Username.Value = ""
            .UserAccess.Value = StringS("@", MAX_ZUGRIFFSRECHTE)
        End With

        ' From here on, errors jump to L0, which stores the number in DbErr, shows it and resumes
        ' at the next statement. A non-zero DbErr after the dialog unloads userF and treats the
        ' result as Abort.
        On Error GoTo L0
        userF.Tag = "insert"
        Antw = userF.ShowDialog()
        DoEvents(False)
        If DbErr <> 0 Then
            userF.Unload()
            Antw = DialogResult.Abort
        End If
        ' After OK the list is reloaded. The new user, found by the number in its key, is selected
        ' and scrolled into view, and the title and tree are refreshed.
        If Antw = DialogResult.OK Then
            pause(100)
            Get_Users_lv2(lv2, False)
            With lv2
                For i = 0 To .ListItems.Count - 1
                    If valI(Mid(.ListItems.Item(i).Name, 3), False) = xxuser.UserNr Then
                        .ListItems.Item(i).EnsureVisible()
                        .ListItems.Item(i).Selected = True
                        els5F.lv2_RefreshTitle()
                        els5F.Refresh_tv1(True, False, False)
                        Exit Sub
                    End If
                Next i
            End With
        End If
        Exit Sub
L0:
        DbErr = Err.Number
        Display_ErrMsg(Err, MODULE_NAME, "Insert_Users", "", False)
        Resume Next
    End Sub

    Public Function SearchFbUser(ByVal uid As String, ByVal pwd As String) As Boolean
        Dim myFbsm As FbSvcMGrCls
        Dim CurrentInternUsers() As String
        Dim result As String = ""
        Dim err_msg As String = ""
        Dim srv_retcode, fb_retcode As Integer
        Dim index As Integer

        If Not USE_FBSQL Then
            Exit Function
        End If
        ' Without Firebird the result is False. The service manager is asked for the user list as
        ' SYSDBA with sysdbaPwd; on failure the codes are shown through MsgBoxDbg and False is
        ' returned.
        myFbsm = New FbSvcMGrCls
        myFbsm.ISC_ServerName = SelectFbServerName()
        If Not myFbsm.ISC_HandleUserInfo("SYSDBA", sysdbaPwd, result) Then
            myFbsm.ISC_ErrorMessage(srv_retcode, fb_retcode, err_msg)
            MsgBoxDbg("SQL Returncode: " & CStr(srv_retcode) & vbCrLf & "Firebird Returncode: " & CStr(fb_retcode) & vbCrLf & "Error: " & err_msg, MsgBoxStyle.Exclamation, "")
        Else
            ' The list is split at tabs. True is returned only when uid appears in it and a second
            ' ISC_HandleUserInfo call with uid and pwd fails. When that call succeeds, or uid is
            ' absent, the result is False.
            CurrentInternUsers = Split(result, vbTab, , CompareMethod.Text)
            For index = 0 To UBound(CurrentInternUsers, 1)
                If CurrentInternUsers(index) = uid Then
                    If Not myFbsm.ISC_HandleUserInfo(uid, pwd, result) Then
                        myFbsm.ISC_ErrorMessage(srv_retcode, fb_retcode, err_msg)
                        SearchFbUser = True
                    End If
                    Exit For
                End If
            Next
        End If
        If result <> "" Then
            CurrentInternUsers = Nothing
        End If
        myFbsm = Nothing
    End Function

    Private Function HandleFbUsers(ByVal iscAction As Byte, ByVal uid As String, ByVal pwd As String) As Boolean
        Dim myFbsm As FbSvcMGrCls
        Dim err_msg As String = ""
        Dim srv_retcode, fb_retcode As Integer

        If Not USE_FBSQL Then
            Exit Function
        End If
        myFbsm = New FbSvcMGrCls
        myFbsm.ISC_ServerName = SelectFbServerName()
        ' Runs one service action (add, modify or delete) as SYSDBA with sysdbaPwd. An add that
        ' fails with SQL code -803 and one of the two listed Firebird codes is repeated as a
        ' modify with the same uid and pwd; its success returns True.
        If Not myFbsm.ISC_HandleUser(iscAction, "SYSDBA", sysdbaPwd, uid, pwd) Then
            myFbsm.ISC_ErrorMessage(srv_retcode, fb_retcode, err_msg)
            If iscAction = iscAction_AddUser Then
                If srv_retcode = -803 And (fb_retcode = 335544349 Or fb_retcode = 335544665) Then 'User existiert bereits: ändern
                    If myFbsm.ISC_HandleUser(iscAction_ModifyUser, "SYSDBA", sysdbaPwd, uid, pwd) Then
                        GoTo intern_ok
                    Else
                        myFbsm.ISC_ErrorMessage(srv_retcode, fb_retcode, err_msg)
                    End If
                End If
            End If
            ' The -902 case gets a localized two-line message instead of the raw codes. Every
            ' other failure shows the codes through MsgBoxDbg. Both return False.
            If srv_retcode = -902 And fb_retcode = 335544472 Then
                MsgBoxDbg(LG(776) & vbCrLf & LG(777), MsgBoxStyle.Exclamation, "")
                GoTo out1
            End If
            MsgBoxDbg("SQL Returncode: " & CStr(srv_retcode) & vbCrLf & "Firebird Returncode: " & CStr(fb_retcode) & vbCrLf & "Error: " & err_msg, MsgBoxStyle.Exclamation, "")
            GoTo out1
        End If
intern_ok:
        HandleFbUsers = True
out1:   myFbsm = Nothing
    End Function

    Public Sub Handle_Users(ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
        Dim Antw As System.Windows.Forms.DialogResult
        Dim i, DbErr As Integer
        On Error GoTo L0
        ' IdxMode 0 inserts, 1 updates the selected user, 5 deletes the selected users and 6 does
        ' nothing. Insert and delete first check ZGR_BEDIENER rights through Check_Access.
        Select Case IdxMode
            Case 0 'Insert
                If Not Check_Access(ZGR_BEDIENER, ACCESS_INSERT) Then Exit Sub
                ' A userF that is still loaded is unloaded before Insert_User opens it in insert
                ' mode, and it is unloaded again afterwards.
                If userF_loaded Then
                    userF.Unload()
                End If
                Insert_User(lv2)
                userF.Unload()
            Case 1 'Update
                Select Case SelectedKey
                    Case ""
                        BeepZ()
                    Case "multiselect"
                        MsgBox1(LG(153), MsgBoxStyle.Information, "")
                        Exit Sub
                    Case Else 'Update Users
                        ' Update needs exactly one selected key, and 'multiselect' is refused. The
                        ' number comes from the key after its prefix, and the other fields are
                        ' preset to '?' before userF opens in update mode.
                        userF.Tag = "update"
                        xxuser.UserNr = valI(Mid(SelectedKey, 3), False)
                        xxuser.Username.Value = "?"
                        xxuser.UserDesc.Value = "?"
                        xxuser.UserAccess.Value = "?"
                        Antw = userF.ShowDialog()
                        DoEvents(False)
                        If DbErr <> 0 Then
                            userF.Unload()
                            Antw = DialogResult.Abort
                        End If
                        ' Unlike Insert_User, this loop keeps going after a match, so every list
                        ' row carrying that number gets selected.
                        If Antw = DialogResult.OK Then
                            pause(100)
                            Get_Users_lv2(lv2, False)
                            With lv2
                                For i = 0 To .ListItems.Count - 1
                                    If valI(Mid(.ListItems.Item(i).Name, 3), False) = xxuser.UserNr Then
                                        .ListItems.Item(i).EnsureVisible()
                                        .ListItems.Item(i).Selected = True
                                        els5F.lv2_RefreshTitle()
                                        els5F.Refresh_tv1(True, False, False)
                                    End If
                                Next i
                            End With
                        End If
                End Select
            Case 5 'einzelne oder mehrere Accounts löschen
                If Not Check_Access(ZGR_BEDIENER, ACCESS_DELETE) Then Exit Sub
                Delete_Users_lv2(lv2)
            Case 6
        End Select
        Exit Sub
L0:
        DbErr = Err.Number
        Display_ErrMsg(Err, MODULE_NAME, "Handle_Users", "", False)
        Resume Next
    End Sub

    Public Function Revoke_Connect(ByVal lbl As Label, ByVal Username As String) As Boolean
        Dim SqlStmt As String
        Dim oserr As Boolean

        ' SQL Server: with autocommit on, database access is revoked and then the login is
        ' dropped. The outcome of the two statements is not checked, so True follows whenever
        ' autocommit could be switched on. lbl may be Nothing, as Delete_User passes it.
        If USE_MSSQL Then
            If SwitchAutoCommit(True) Then
                SqlStmt = using1S("sp_revokedbaccess '#'", Replace(Username, "'", "''"))
                If lbl IsNot Nothing Then
                    lbl.Text = SqlStmt
                    lbl.Refresh()
                    pause(100)
                End If
                SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False)
                SqlStmt = using1S("sp_droplogin '#'", Replace(Username, "'", "''"))
                If lbl IsNot Nothing Then
                    lbl.Text = SqlStmt
                    lbl.Refresh()
                    pause(100)
                End If
                SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False)
                Revoke_Connect = True
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            ' Firebird: the label shows a pseudo statement, while the service-manager delete
            ' decides the result.
            SqlStmt = using1S("isc_action_svc_delete_user ""#""", Username)
            If lbl IsNot Nothing Then
                lbl.Text = SqlStmt
                lbl.Refresh()
            End If
            Revoke_Connect = HandleFbUsers(iscAction_DeleteUser, Username, "")
        Else
            ' Remaining engine: double quotes in the name are doubled for the quoted identifier.
            SqlStmt = using1S("revoke connect from ""#""", Replace(Username, """", """"""))
            If lbl IsNot Nothing Then
                lbl.Text = SqlStmt
                lbl.Refresh()
            End If
            Revoke_Connect = SQL_ExecSqlStatement(SqlStmt, 0, oserr, True)
        End If
    End Function

    Public Function ChangePassword(ByVal lbl As Label, ByVal Username As String, ByVal Password As String) As Boolean
        Dim SqlStmt As String
        Dim oserr As Boolean

        ' Only SQL Server is handled here; other engines return False. Pending work is committed
        ' before autocommit is switched on. lbl must be set, since it is written without a check.
        If USE_MSSQL Then
            Commit()
            If SwitchAutoCommit(True) Then
                ' The label shows a version with the password replaced by as many '*' as it has
                ' characters. The executed call passes NULL as the old password.
                SqlStmt = using2S("sp_password '#', '#'", StringS("*", Len(Password)), Replace(Username, "'", "''")) 'Anzeige mit verdecktem Kennwort
                lbl.Text = SqlStmt
                lbl.Refresh()
                SqlStmt = using2S("sp_password NULL, '#', '#'", Replace(Password, "'", "''"), Replace(Username, "'", "''")) 'altes Kennwort wird nicht benötigt
                ChangePassword = SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False)
                SwitchAutoCommit(False)
            End If
        End If
    End Function

    Public Function Grant_Connect(ByVal lbl As Label, ByVal Username As String, ByVal Password As String) As Boolean
        Dim SqlStmt As String
        Dim oserr As Boolean

        If USE_MSSQL Then
            Commit()
            If SwitchAutoCommit(True) Then
                ' The label always shows the sp_addlogin form with a masked password, even when
                ' MSSQL_2005 runs CREATE LOGIN instead.
                SqlStmt = using2S("sp_addlogin '#', '#'", Replace(Username, "'", "''"), StringS("*", Len(Password))) & ", " & AddHk(DB_NAME)
                lbl.Text = SqlStmt
                lbl.Refresh()
                pause(100)
                If MSSQL_2005 Then
                    ' In CREATE LOGIN the name goes in brackets with ']' doubled and the password
                    ' in quotes with single quotes doubled, and the password policy check is off.
                    SqlStmt = String.Format("CREATE LOGIN [{0}] with Password = '{1}', CHECK_POLICY = OFF, DEFAULT_DATABASE = {2}", Replace(Username, "]", "]]"), Replace(Password, "'", "''"), DB_NAME)
                Else
                    SqlStmt = using2S("sp_addlogin '#', '#'", Replace(Username, "'", "''"), Replace(Password, "'", "''")) & ", " & AddHk(DB_NAME) 'Benutzer mit Default-Datenbank
                End If
                Grant_Connect = SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False)
                ' An existing login (15025) or an existing database user (15023) counts as
                ' success, so a partly created account can be run through again. Database access
                ' is granted only after the login step succeeds.
                If Not Grant_Connect AndAlso LastSqlError = 15025 Then 'Login existiert bereits
                    Grant_Connect = True
                End If
                If Grant_Connect Then
                    SqlStmt = using2S("sp_grantdbaccess '#', '#'", Replace(Username, "'", "''"), Replace(Username, "'", "''"))
                    lbl.Text = SqlStmt
                    lbl.Refresh()
                    pause(100)
                    Grant_Connect = SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False)
                    If Not Grant_Connect AndAlso LastSqlError = 15023 Then 'User existiert bereits
                        Grant_Connect = True
                    End If
                End If
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            ' Firebird: HandleFbUsers adds the user and switches to a modify when the user already
            ' exists.
            SqlStmt = using1S("isc_action_svc_add_user ""#""", Username)
            lbl.Text = SqlStmt
            lbl.Refresh()
            Grant_Connect = HandleFbUsers(iscAction_AddUser, Username, Password)
        Else
            SqlStmt = using2S("grant connect to ""#"" identified by ""#""", Replace(Username, """", """"""), StringS("*", Len(Password)))
            lbl.Text = SqlStmt
            lbl.Refresh()
            SqlStmt = using2S("grant connect to ""#"" identified by ""#""", Replace(Username, """", """"""), Replace(Password, """", """"""))
            Grant_Connect = SQL_ExecSqlStatement(SqlStmt, 0, oserr, True)
        End If
    End Function

    Public Function Grant_DBA(ByVal lbl As Label, ByVal Username As String) As Boolean
        Dim SqlStmt As String
        Dim oserr As Boolean

        If USE_MSSQL Then
            If SwitchAutoCommit(True) Then
                ' SQL Server: DBA means membership in the db_owner role.
                SqlStmt = using1S("sp_addrolemember 'db_owner', '#'", Replace(Username, "'", "''"))
                lbl.Text = SqlStmt
                lbl.Refresh()
                If SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False) Then Grant_DBA = True
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            ' On Firebird nothing is executed and True is returned. There Get_UserX_DBAauth reads
            ' DBA status from a Zugriffsrechte string of 60 'O'.
            Grant_DBA = True
        Else
            SqlStmt = using1S("grant DBA to ""#""", Replace(Username, """", """"""))
            lbl.Text = SqlStmt
            lbl.Refresh()
            Grant_DBA = SQL_ExecSqlStatement(SqlStmt, 0, oserr, True)
        End If
    End Function

    Public Function Revoke_DBA(ByVal lbl As Label, ByVal Username As String) As Boolean
        Dim SqlStmt As String
        Dim oserr As Boolean

        If USE_MSSQL Then
            If SwitchAutoCommit(True) Then
                SqlStmt = using1S("sp_droprolemember 'db_owner', '#'", Replace(Username, "'", "''"))
                lbl.Text = SqlStmt
                lbl.Refresh()
                Revoke_DBA = SQL_ExecSqlStatement(SqlStmt, 100101, oserr, False)
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            ' As in Grant_DBA, Firebird runs no statement here.
            Revoke_DBA = True
        Else
            SqlStmt = using1S("revoke DBA from ""#""", Replace(Username, """", """"""))
            lbl.Text = SqlStmt
            lbl.Refresh()
            Revoke_DBA = SQL_ExecSqlStatement(SqlStmt, 0, oserr, True)
        End If
    End Function

    Public Function Grant_Tb_Access(ByVal lbl As Label, ByVal Username As String, ByVal SetGrantOption As Boolean, ByVal tbIndex As Integer, ByVal EditedUserIsDBA As Boolean) As Boolean
        Dim SqlStmt, Access_Type As String
        Dim Tables1(20) As String 'Tabellen mit den Zugriffsrechten der Schaltflächen
        Dim cnt1, i, max1 As Integer
        Static acc_new As Integer 'gesammelte Zugriffsrechte der Stamm-Typen
        Dim Tables2(20) As String 'Tabellen/Views mit Select-Zugriff
        Dim rc, xSpanned As Boolean
        Dim xGrant(20) As Boolean
        Dim xRevoke(20) As Boolean
        Dim o, jGrant, jRevoke As Integer
        Dim bt1 As System.Windows.Forms.ToolStrip

        ' Double quotes in the name are doubled once here, because every statement below puts the
        ' name in double quotes.
        Username = Replace(Username, """", """""")
        Select Case tbIndex
            Case 1
                bt1 = userF.tb1
            Case 2
                bt1 = userF.tb2
            Case 3
                bt1 = userF.tb3
            Case 4
                bt1 = userF.tb4
            Case 5
                bt1 = userF.tb5
            Case 6
                bt1 = userF.tb6
            Case 7
                bt1 = userF.tb7
            Case 8
                bt1 = userF.tb8
            Case 9
                bt1 = userF.tb9
            Case Else
                bt1 = userF.tb0
        End Select
        ' tbIndex picks one of userF's rights toolbars. Its Tag holds the ZGR_ index o, and
        ' ZUGRIFFSRECHT(o) gives jGrant, the rights that are revoked first.
        o = valI(CStr(bt1.Tag), False) 'Index des Zugriffsrechts
        jGrant = ZUGRIFFSRECHT(o) 'bisherige Zugriffsrechte
        ' Items 0, 2, 3 and 4 are tested against select, insert, update and delete. A right enters
        ' jRevoke only if its button is checked and jGrant already holds it. Despite its name,
        ' jRevoke is the set that gets granted afterwards.
        If CType(bt1.Items.Item(0), ToolStripButton).Checked AndAlso (jGrant And ACCESS_SELECT) > 0 Then jRevoke = ACCESS_SELECT
        If CType(bt1.Items.Item(2), ToolStripButton).Checked AndAlso (jGrant And ACCESS_INSERT) > 0 Then jRevoke = jRevoke Or ACCESS_INSERT
        If CType(bt1.Items.Item(3), ToolStripButton).Checked AndAlso (jGrant And ACCESS_UPDATE) > 0 Then jRevoke = jRevoke Or ACCESS_UPDATE
        If CType(bt1.Items.Item(4), ToolStripButton).Checked AndAlso (jGrant And ACCESS_DELETE) > 0 Then jRevoke = jRevoke Or ACCESS_DELETE
        ' Tables1 lists tables that receive the whole new set, and Tables2 lists views that
        ' receive only select; cnt1 and max1 are how many entries each loop walks. Constants such
        ' as ZGR_STAMMTYP_0 (10) and ACCESS_ALL (15) serve here only as array positions.
        Select Case o
            Case ZGR_ZEITZONEN
                ' Time zones always get select. Their Tables2 list holds general lookup tables and
                ' views, and Firebird and MSSQL_2005 add entries of their own.
                If ((jRevoke And ACCESS_SELECT) = 0) Then jRevoke = jRevoke Or ACCESS_SELECT
                cnt1 = 1
                Tables1(1) = "Zeitzonen"
                max1 = 8
                Tables2(1) = "VEls_Config"
                Tables2(2) = "Els_VarConfig"
                Tables2(3) = "VUsers"
                Tables2(4) = "VMandanten"
                Tables2(5) = "VDevices"
                Tables2(6) = "Stamm_Typen"
                Tables2(7) = "Ereignis_Nummern"
                Tables2(8) = "Device_Typen"

                If USE_MSSQL AndAlso MSSQL_2005 Then
                    max1 = 9
                    Tables2(9) = "VBediener2"
                End If
                If USE_FBSQL Then
                    max1 = ZGR_STAMMTYP_1
                    Tables2(9) = "User_OtherData"
                    Tables2(ZGR_STAMMTYP_0) = "Els_Config"
                    Tables2(ZGR_STAMMTYP_1) = "Mandanten"
                End If
            Case ZGR_GERAETE
                If ((jRevoke And ACCESS_SELECT) = 0) Then jRevoke = jRevoke Or ACCESS_SELECT
                ' With update on devices, the tables at positions 2, 7, 8 and 12 to 16 also get
                ' insert and delete. In the grant loop, xGrant adds insert and xRevoke adds
                ' delete.
                If (jRevoke And ACCESS_UPDATE) > 0 Then
                    xGrant(2) = True : xRevoke(2) = True
                    xGrant(7) = True : xRevoke(7) = True
                    xGrant(8) = True : xRevoke(8) = True
                    xGrant(ZGR_STAMMTYP_2) = True
                    xGrant(ZGR_STAMMTYP_3) = True
                    xGrant(ZGR_STAMMTYP_4) = True
                    xGrant(ACCESS_ALL) = True
                    xGrant(16) = True
                    xRevoke(ZGR_STAMMTYP_2) = True
                    xRevoke(ZGR_STAMMTYP_3) = True
                    xRevoke(ZGR_STAMMTYP_4) = True
                    xRevoke(ACCESS_ALL) = True
                    xRevoke(16) = True
                End If
                cnt1 = 19
                Tables1(1) = "Devices"
                Tables1(2) = "Device_Zuordnung"
                Tables1(3) = "SPS_Config"
                Tables1(4) = "MFS_SPS_Zuordnung"
                Tables1(5) = "MandantenDevice"
                Tables1(6) = "Gruppen"
                Tables1(7) = "Device_GpZuordnung"
                Tables1(8) = "Lines"
                Tables1(9) = "Ereignis_Info_Devices"
                Tables1(ZGR_STAMMTYP_0) = "SPS_Config_OEM"
                Tables1(ZGR_STAMMTYP_1) = "OEM_SPS_Zuordnung"
                Tables1(ZGR_STAMMTYP_2) = "Device_OtherData"
                Tables1(ZGR_STAMMTYP_3) = "IO_Device_Zuordnung"
                Tables1(ZGR_STAMMTYP_4) = "IO_ZE_Device_Zuordnung"
                Tables1(ACCESS_ALL) = "IO_Device_InputDesc"
                Tables1(16) = "IO_Device_OutputDesc"
                Tables1(17) = "SPS_Config_ACM"
                Tables1(18) = "ACM_SPS_Zuordnung"
                Tables1(19) = "OnlineStat"
                max1 = ZGR_STAMMTYP_2
                Tables2(1) = "VDevice_Zuordnung"
                Tables2(2) = "ZE_Buchungen"
                Tables2(3) = "VMandantenDevice"
                Tables2(4) = "VMandantenStamm"
                Tables2(5) = "VGruppen"
                Tables2(6) = "VGruppen_Zuordnung"
                Tables2(7) = "VStamms_GpZuordnung"
                Tables2(8) = "VDevice_GpZuordnung"
                Tables2(9) = "VStamms_BE_GpZuordnung"
                Tables2(ZGR_STAMMTYP_0) = "VDevice_BE_GpZuordnung"
                Tables2(ZGR_STAMMTYP_1) = "VDevice_Zuordnung2"
                Tables2(ZGR_STAMMTYP_2) = "VIO_Device_Zuordnung"
            Case ZGR_BEDIENER 'Benutzerkonten
                cnt1 = 2
                Tables1(1) = "Users"
                Tables1(2) = "User_OtherData"
            Case ZGR_FEIERTAGE 'Kalenderfunktionen
                cnt1 = 3
                Tables1(1) = "FTagKalender"
                Tables1(2) = "Feiertage"
                Tables1(3) = "Ferientage"
            Case ZGR_SOMMERZEIT
                cnt1 = 1
                Tables1(1) = "Sommerzeit"
            ' Cases 10 to 13 run no SQL; they collect their rights in the static acc_new, which
            ' case 10 resets. Case 14 merges acc_new into its own set and grants the result on the
            ' Stamm tables. Within one save, the toolbars must therefore be handled in the order
            ' 10, then 11 to 13, then 14.
            Case 10 'erster Stamm-Typ
                acc_new = jRevoke
            Case 11, 12, 13 'weitere Stamm-Typen
                acc_new = acc_new Or jRevoke
            Case 14 'Transponder
                jRevoke = jRevoke Or acc_new
                ' With update, positions 2, 3, 6, 7, 9 and 10 also get insert, and position 11 as
                ' well on SQL Server and Firebird. Delete goes to the same positions plus position
                ' 4.
                If ((jRevoke And ACCESS_UPDATE) > 0) Then
                    xGrant(2) = True : xGrant(3) = True : xRevoke(2) = True : xRevoke(3) = True : xRevoke(4) = True
                    xGrant(6) = True : xRevoke(6) = True
                    xGrant(7) = True : xRevoke(7) = True
                    xGrant(9) = True : xRevoke(9) = True
                    xGrant(ZGR_STAMMTYP_0) = True : xRevoke(ZGR_STAMMTYP_0) = True
                    If USE_MSSQL Or USE_FBSQL Then
                        xGrant(ZGR_STAMMTYP_1) = True : xRevoke(ZGR_STAMMTYP_1) = True
                    End If
                End If
                cnt1 = ZGR_STAMMTYP_0
                Tables1(1) = "Stamms"
                Tables1(2) = "Stamm_Picdata"
                Tables1(3) = "Device_Rechte"
                Tables1(4) = "Aufenthalt"
                Tables1(5) = "MandantenStamm"
                Tables1(6) = "Gruppen_Zuordnung"
                Tables1(7) = "Stamm_OtherData"
                Tables1(8) = "Device_TempRechte"
                Tables1(9) = "Stamm_GueltigX"
                Tables1(ZGR_STAMMTYP_0) = "Stamm_Blacklist"
                If USE_MSSQL Or USE_FBSQL Then
                    cnt1 = ZGR_STAMMTYP_1
                    Tables1(ZGR_STAMMTYP_1) = "Stamm_PicdataX"
                End If
                max1 = 5
                Tables2(1) = "VStamms"
                Tables2(2) = "VDevice_Rechte"
                Tables2(3) = "Transponder_Typen"
                Tables2(4) = "VDevice_TempRechte"
                Tables2(5) = "VStamms_GueltigX"
        End Select
        ' Each table has the old set revoked and then the new set granted. Example: jRevoke 5 on
        ' Device_Zuordnung (position 2, both flags set) grants 'select,insert,update,delete'. A
        ' set of exactly 15 becomes 'all', or the four names with MSSQL_2005, and any other set
        ' starts with select. A failed statement returns False at once, and statements already run
        ' are not undone here.
        If cnt1 > 0 Then
            For i = 1 To cnt1
                If Tables1(i) <> "" Then
                    If jGrant > 0 Then 'bisherige Rechte entziehen
                        If jGrant = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                Access_Type = "select,insert,update,delete"
                            Else
                                Access_Type = "all"
                            End If
                        Else
                            Access_Type = "select"
                            If (jGrant And ACCESS_INSERT) > 0 Then Access_Type = Access_Type & ",insert"
                            If (jGrant And ACCESS_UPDATE) > 0 Then Access_Type = Access_Type & ",update"
                            If (jGrant And ACCESS_DELETE) > 0 Then Access_Type = Access_Type & ",delete"
                        End If
                        SqlStmt = "revoke " & Access_Type & " on quadalin." & Tables1(i)
                        SqlStmt = SqlStmt & " from """ & Username & """"
                        ' On SQL Server, CASCADE also removes rights the user passed on through
                        ' the grant option.
                        If USE_MSSQL Then SqlStmt = SqlStmt & " CASCADE"
                        lbl.Text = Remove_QuadaLin(SqlStmt)
                        lbl.Refresh()
                        rc = SQL_ExecSqlStatement(SqlStmt, -121, xSpanned, True)
                        If Not rc Then GoTo out0
                    End If
                    If jRevoke > 0 Then 'neue Rechte vergeben
                        If jRevoke = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                Access_Type = "select,insert,update,delete"
                            Else
                                Access_Type = "all"
                            End If
                        Else
                            Access_Type = "select"
                            If (jRevoke And ACCESS_INSERT) > 0 Or xGrant(i) Then Access_Type = Access_Type & ",insert"
                            If (jRevoke And ACCESS_UPDATE) > 0 Then Access_Type = Access_Type & ",update"
                            If (jRevoke And ACCESS_DELETE) > 0 Or xRevoke(i) Then Access_Type = Access_Type & ",delete"
                        End If
                        ' On Firebird a DBA user gets "all" on the table regardless of the
                        ' buttons, and the table name is given without the quadalin. prefix.
                        If USE_FBSQL And EditedUserIsDBA Then
                            SqlStmt = "grant all on " & Tables1(i)
                        Else
                            SqlStmt = "grant " & Access_Type & " on quadalin." & Tables1(i)
                        End If
                        SqlStmt = SqlStmt & " to """ & Username & """"
                        If SetGrantOption Then SqlStmt = SqlStmt & " with grant option"
                        lbl.Text = Remove_QuadaLin(SqlStmt)
                        lbl.Refresh()
                        rc = SQL_ExecSqlStatement(SqlStmt, -120, xSpanned, True)
                        If Not rc Then GoTo out0
                    End If
                End If
            Next i
        End If
        ' Views are always revoked and then granted select again when the new set is not empty. On
        ' Firebird a previous full set is revoked with 'revoke all', without the schema prefix.
        If max1 > 0 Then
            For i = 1 To max1
                If Tables2(i) <> "" Then
                    If USE_FBSQL And jGrant = ACCESS_ALL Then
                        SqlStmt = "revoke all on " & Tables2(i)
                    Else
                        SqlStmt = "revoke select on quadalin." & Tables2(i)
                    End If
                    SqlStmt = SqlStmt & " from """ & Username & """"
                    If USE_MSSQL Then SqlStmt = SqlStmt & " CASCADE"
                    lbl.Text = Remove_QuadaLin(SqlStmt)
                    lbl.Refresh()
                    rc = SQL_ExecSqlStatement(SqlStmt, -121, xSpanned, True)
                    If Not rc Then GoTo out0
                    If o = ZGR_ZEITZONEN Then jRevoke = ACCESS_SELECT 'Select-Zugriff auf die allgemeinen Tabellen immer bestehen lassen
                    If jRevoke > 0 Then
                        If USE_FBSQL And EditedUserIsDBA Then
                            SqlStmt = "grant all on " & Tables2(i)
                        Else
                            SqlStmt = "grant select on quadalin." & Tables2(i)
                        End If
                        SqlStmt = SqlStmt & " to """ & Username & """"
                        If SetGrantOption Then SqlStmt = SqlStmt & " with grant option"
                        lbl.Text = Remove_QuadaLin(SqlStmt)
                        lbl.Refresh()
                        rc = SQL_ExecSqlStatement(SqlStmt, -120, xSpanned, True)
                        If Not rc Then GoTo out0
                    End If
                End If
            Next i
        End If
        Grant_Tb_Access = True
out0:
    End Function

    Public Function Grant_Chk_Access(ByVal lbl As Label, ByVal Username As String, ByVal SetGrantOption As Boolean, ByVal chkX As System.Windows.Forms.CheckBox, ByVal EditedUserIsDBA As Boolean) As Boolean
        Dim SqlStmt, Access_Type As String
        Dim Tables1(16) As String 'Tabellen mit den Zugriffsrechten der Checkbox
        Dim Tables2(16) As String 'Tabellen/Views mit Select-Zugriff
        Dim cnt1, i, max1, o, acc_new, fix As Integer
        Static fixEventDev As Integer 'Rechte der SPS-Events für die SPS-History
        Dim rc, xSpanned As Boolean

        Username = Replace(Username, """", """""")
        ' The checkbox Tag holds the ZGR_ index, and its previous rights acc_new are revoked from
        ' each table first. fix, the set granted afterwards, starts as select plus insert when the
        ' box is checked and the previous set has select; otherwise it starts at 0.
        o = valI(CStr(chkX.Tag), False)
        acc_new = ZUGRIFFSRECHT(o) 'bisherige Zugriffsrechte
        If chkX.CheckState = System.Windows.Forms.CheckState.Checked AndAlso (acc_new And ACCESS_SELECT) > 0 Then fix = ACCESS_SELECT + ACCESS_INSERT
        Select Case o 'Tabellenauflösung
            ' ZGR_EVENTDEV only stores fix in the static fixEventDev, and ZGR_HISTORY merges it
            ' with its own, so the event box must be handled before the history box. Card gets
            ' select plus update and the port area gets all rights, whatever the box state. The
            ' journal always adds insert, so an unchecked journal box gives fix 2 and grants only
            ' 'insert' on its four tables.
            Case ZGR_EVENTDEV
                fixEventDev = fix
            Case ZGR_HISTORY
                fix = fixEventDev Or fix
                cnt1 = 3
                Tables1(1) = "Ereignisse"
                Tables1(2) = "Ereignis_Logs"
                Tables1(3) = "Ereignis_Infos"
                max1 = 2
                Tables2(1) = "VEreignisse"
                Tables2(2) = "VEreignis_Info_Devices"
            Case ZGR_CARDDEV
                fix = ACCESS_SELECT + ACCESS_UPDATE
                cnt1 = 5
                Tables1(1) = "StammNrX"
                Tables1(2) = "DeviceNrX"
                Tables1(3) = "GruppenNrX"
                Tables1(4) = "Ereignis_LockNr"
                Tables1(5) = "StammIndexNrX"
                If USE_FBSQL Then
                    cnt1 = 6
                    Tables1(6) = "Ereignis_LfdNr"
                End If
            Case ZGR_COMPORT
                fix = ACCESS_ALL
                cnt1 = 4
                Tables1(1) = "OnlineCmd"
                Tables1(2) = "OnlineCmd_Failed"
                Tables1(3) = "HandheldCmd"
                Tables1(4) = "HandheldStamm"
                If USE_MSSQL Or USE_FBSQL Then
                    cnt1 = 7
                    Tables1(5) = "TEMP_ZE_Ereignisse"
                    Tables1(6) = "TEMP_StammNr"
                    Tables1(7) = "TEMP_Stamms"
                End If
            Case ZGR_JOURNAL
                fix = fix Or ACCESS_INSERT
                cnt1 = 4
                Tables1(1) = "Journal"
                Tables1(2) = "ZE_TransferDaten"
                Tables1(3) = "Device_History"
                Tables1(4) = "Stamm_History"
            ' These two areas list no tables, so nothing is revoked or granted for them.
            Case ZGR_PROGDEV
            Case ZGR_ZEITAUSW
        End Select
        If cnt1 > 0 Then
            For i = 1 To cnt1
                If Tables1(i) <> "" Then
                    If acc_new > 0 Then 'bisherige Rechte entziehen
                        If acc_new = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                Access_Type = "select,insert,update,delete"
                            Else
                                Access_Type = "all"
                            End If
                        Else
                            Access_Type = "select"
                            If (acc_new And ACCESS_INSERT) > 0 Then Access_Type = Access_Type & ",insert"
                            If (acc_new And ACCESS_UPDATE) > 0 Then Access_Type = Access_Type & ",update"
                            If (acc_new And ACCESS_DELETE) > 0 Then Access_Type = Access_Type & ",delete"
                        End If
                        SqlStmt = "revoke " & Access_Type & " on quadalin." & Tables1(i)
                        SqlStmt = SqlStmt & " from """ & Username & """"
                        If USE_MSSQL Then SqlStmt = SqlStmt & " CASCADE"
                        lbl.Text = Remove_QuadaLin(SqlStmt)
                        lbl.Refresh()
                        rc = SQL_ExecSqlStatement(SqlStmt, -121, xSpanned, True)
                        If Not rc Then GoTo out0
                    End If
                    If fix > 0 Then 'neue Rechte vergeben
                        If fix = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                Access_Type = "select,insert,update,delete"
                            Else
                                Access_Type = "all"
                            End If
                        Else
                            ' Unlike Grant_Tb_Access, the list is built from the bits alone and
                            ' need not start with select.
                            Access_Type = ""
                            If (fix And ACCESS_SELECT) > 0 Then Access_Type = "select"
                            If (fix And ACCESS_INSERT) > 0 Then
                                If Access_Type <> "" Then Access_Type = Access_Type & ",insert" Else Access_Type = "insert"
                            End If
                            If (fix And ACCESS_UPDATE) > 0 Then
                                If Access_Type <> "" Then Access_Type = Access_Type & ",update" Else Access_Type = "update"
                            End If
                            If (fix And ACCESS_DELETE) > 0 Then
                                If Access_Type <> "" Then Access_Type = Access_Type & ",delete" Else Access_Type = "delete"
                            End If
                        End If
                        If USE_FBSQL And EditedUserIsDBA Then
                            SqlStmt = "grant all on " & Tables1(i)
                        Else
                            SqlStmt = "grant " & Access_Type & " on quadalin." & Tables1(i)
                        End If
                        SqlStmt = SqlStmt & " to """ & Username & """"
                        If SetGrantOption Then SqlStmt = SqlStmt & " with grant option"
                        lbl.Text = Remove_QuadaLin(SqlStmt)
                        lbl.Refresh()
                        rc = SQL_ExecSqlStatement(SqlStmt, -120, xSpanned, True)
                        If Not rc Then GoTo out0
                    End If
                End If
            Next i
        End If
        If max1 > 0 Then
            For i = 1 To max1
                If Tables2(i) <> "" Then
                    ' Only the history area has views. They are revoked and then granted select
                    ' again when fix is not empty.
                    If USE_FBSQL And acc_new = ACCESS_ALL Then
                        SqlStmt = "revoke all on " & Tables2(i)
                    Else
                        SqlStmt = "revoke select on quadalin." & Tables2(i)
                    End If
                    SqlStmt = SqlStmt & " from """ & Username & """"
                    If USE_MSSQL Then SqlStmt = SqlStmt & " CASCADE"
                    lbl.Text = Remove_QuadaLin(SqlStmt)
                    lbl.Refresh()
                    rc = SQL_ExecSqlStatement(SqlStmt, -121, xSpanned, True)
                    If Not rc Then GoTo out0
                    If fix > 0 Then
                        If USE_FBSQL And EditedUserIsDBA Then
                            SqlStmt = "grant all on " & Tables2(i)
                        Else
                            SqlStmt = "grant select on quadalin." & Tables2(i)
                        End If
                        SqlStmt = SqlStmt & " to """ & Username & """"
                        If SetGrantOption Then SqlStmt = SqlStmt & " with grant option"
                        lbl.Text = Remove_QuadaLin(SqlStmt)
                        lbl.Refresh()
                        rc = SQL_ExecSqlStatement(SqlStmt, -120, xSpanned, True)
                        If Not rc Then GoTo out0
                    End If
                End If
            Next i
        End If
        Grant_Chk_Access = True
out0:
    End Function

    Public Function Get_Usergroup_cb(ByVal cb As System.Windows.Forms.ComboBox) As Boolean
        Dim xFields(,) As String 'Feldinhalte
        Dim From, Where, Fields, OrderBy As String
        Dim rows, cols, i, xCount As Integer
        Dim EofFlag As Boolean

        If cb.Items.Count > 0 Then
            cb.Items.Clear()
        End If
        'Anzahl der Bediener, die Aktionen ausgeführt haben
        cols = 1
        rows = 1
        ReDim xFields(rows, cols)
        From = "quadalin.Journal"
        Fields = "count(DISTINCT Bediener)"
        Where = ""
        OrderBy = ""
        If Not ReadXRowsXFields(From, Fields, Where, OrderBy, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Exit Function
        End If
        ' A missing or empty count returns False. A count of 0 returns True and leaves the box
        ' empty.
        If xCount = 0 Or xFields(1, 1) = "" Then
            xFields = Nothing
            Exit Function
        End If
        rows = valI(xFields(1, 1), False)
        If rows = 0 Then xFields = Nothing : Get_Usergroup_cb = True : Exit Function
        'Liste der Bediener aufbauen
        ReDim xFields(rows, cols)
        Fields = "Bediener"
        Where = ""
        ' The second read lists each operator once, in name order, and each item carries its
        ' position i as item data.
        OrderBy = "group by Bediener order by Bediener"
        CheckMandant = True
        If Not ReadXRowsXFields(From, Fields, Where, OrderBy, cols, rows, xFields, 100, xCount, EofFlag, 0, 0) Then
            xFields = Nothing
            Exit Function
        End If
        For i = 1 To xCount
            cb.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(xFields(i, 1), i))
        Next i
        xFields = Nothing
        Get_Usergroup_cb = True
    End Function

    ''' <summary>
    ''' True when the user holds every right of Rights_io for the access entry zgr.
    ''' </summary>
    Public Function user_right(ByVal zgr As Integer) As Boolean
        ' Example: ZUGRIFFSRECHT(zgr) = 5 with Rights_io = 4 gives 5 And 4 = 4, so True. With
        ' Rights_io = 6 it gives 4, not 6, so False. A Rights_io of 0 always gives True.
        user_right = (ZUGRIFFSRECHT(zgr) And Rights_io) = Rights_io
    End Function

End Module
