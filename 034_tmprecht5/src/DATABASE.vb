' Runs SQL for the rest of the program through the HLI command object and adapts each statement to
' one of three back ends: MS SQL when USE_MSSQL is set, Firebird when USE_FBSQL is set, and
' otherwise the dialect that uses now(*). InitSQL must run before any statement is sent, because
' it creates HLI and names the cursors C1–C3 that FetchSqlDb uses; the connect routines call it
' when HLI is Nothing. In this module only SendWsqlExec calls HLI.wsqlexec, and it turns each
' return code into success, a tolerated code or a message box. Callers set the shared flags
' IsFetchCommand, IsActionCommand and StartDatabase just before calling it and read NoPermission
' and LastSqlError afterwards. The insert, update and delete wrappers run EXECUTE IMMEDIATE, add a
' Journal row, and then commit, or roll back on failure. Two named connections, TempRechtCon and
' the one named by UserConnName, can be open together; disconnecting one switches back to the
' other, or releases HLI when neither is left.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Module DATABASE
    '
    ' - Datenbank-Routinen
    '
    Public Const DB_NULL As String = "null"
    ''' <summary>
    ''' Written in the default dialect; Check_SQLSyntax rewrites these tokens for MS SQL and
    ''' Firebird, and Convert_DateTime returns the now(*) text unchanged.
    ''' </summary>
    Public Const DB_NOW As String = "now(*)" ' Systemzeit
    Public Const DB_DATENOW As String = "date(now(*))"

    ''' <summary>
    ''' Created by Create_HLI2ODBC and set to Nothing by a disconnect routine when no other
    ''' connection stays open; the connect routines test it for Nothing to decide whether InitSQL
    ''' must run first.
    ''' </summary>
    Public HLI As hli2odbc4.HLIFCT4 ' HLI2ODBC[4.dll]
    ''' <summary>
    ''' Passed as IgnoreRet to SendWsqlExec. It never matches, because a return code of 0 takes the
    ''' success branch before any IgnoreRet comparison.
    ''' </summary>
    Public Const IGNORE_NOTHING As Integer = 0
    ''' <summary>
    ''' Not a server code. When passed as IgnoreRet, the update and delete wrappers first count the
    ''' rows the statement would touch and skip the statement when there are none.
    ''' </summary>
    Public Const CHECK_ROWNOTFOUND As Integer = 100100
    ''' <summary>
    ''' Only MS SQL uses this value: a raw return code of 1 counts as success when the caller passed
    ''' it as IgnoreRet.
    ''' </summary>
    Public Const CHECK_INFOSUCCESS As Integer = 100101 ' MS-Sql erzeugt nach einer Delete-Methode ein info "(x Zeile(n) betroffen"
    ''' <summary>
    ''' Also the code FetchSqlDb treats as end of data; SendWsqlExec lets it pass during FETCH even
    ''' when the caller does not ignore it.
    ''' </summary>
    Public Const IGNORE_ROWNOTFOUND As Integer = 100
    Public Const IGNORE_NO_ACTIVE_DATABASE As Integer = -76
    Public Const IGNORE_INVALID_LOGIN As Integer = -103
    Public Const IGNORE_ITEM_EXISTS As Integer = -110
    '                              an index with this name already exists (key und column wird durch name ergänzt!)
    Public Const IGNORE_HASGRANT_PERMISSION As Integer = -120
    Public Const IGNORE_NO_PERMISSION As Integer = -121
    Public Const IGNORE_TABLE_NOT_FOUND As Integer = -141
    Public Const IGNORE_COLUMN_NOT_FOUND As Integer = -143
    ''' <summary>
    ''' When passed as IgnoreRet, SendWsqlExec also tolerates the referenz, unique and foreign-key
    ''' codes below.
    ''' </summary>
    Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
    Public Const IGNORE_UNIQUE_ERROR As Integer = -196
    Public Const IGNORE_REFERENZ_ERROR As Integer = -198

    '               SQL-Code :            '
    Public Const DBENGINE_NOT_RUNNING As Integer = -100 ' lt. haendler via room anzeigen bei connect
    Public Const INVALID_LOGIN As Integer = -103
    Public Const NO_PERMISSION As Integer = -121
    Public Const UNKNOWN_FUNCTION As Integer = -148 ' in v 2006 wenn via fetch von sql-db got-NULL = true.
    ''                                                  aber auch wenn spaltenwert null dann kommt dieser wert
    '               MS SQL/FB SQL Code :            '
    Public Const SQL_SUCCESS_WITH_INFO As Integer = 1
    ''''''''''''''''''''''''''''''''''''''''
    Public LastPrepare(3) As String '
    ''' <summary>
    ''' Cursor names C1..C3, filled by InitSQL; index 0 stays unused, so FetchSqlDb needs a cursor
    ''' number from 1 to 3, which also indexes LastPrepare.
    ''' </summary>
    Private cx(3) As String
    ''' <summary>
    ''' Keeps the raw wsqlexec code, because SendWsqlExec later overwrites ret with the code
    ''' returned by wsqllasterror.
    ''' </summary>
    Public LastSqlError As Integer  ' zur auswertung in folgenden funktionen falls der returncode nur 1 ist
    ''' <summary>
    ''' Set only when SendWsqlExec succeeded for the FETCH, so after a failed FETCH it still holds
    ''' the previous value.
    ''' </summary>
    Public LastFetchError As Integer ' return code of the last FETCH
    ''' <summary>
    ''' Set only by ConnectAsQuadalin after SET CONNECTION succeeds; cleared by DisconnectQuadalin
    ''' and when SendWsqlExec sees the engine-not-running code.
    ''' </summary>
    Public QuadalinConnected As Boolean '                      !!! initV2.ConnectAsQuadalin !!!
    ''' <summary>
    ''' Set by ConnectAsUser; DisconnectQuadalin reads it to choose between switching back to
    ''' UserConnName and releasing HLI.
    ''' </summary>
    Public UserConnected As Boolean '      bei USE_MSSQL = true muss zuerst changeDomToUser im initV2 durchgeführt werden
    Public SQLSERVER As Boolean
    Public USE_ODBC As Boolean
    Public USE_MSSQL As Boolean  ' MS Sql Server (tmprecht.dll > hli2odbc4.dll > hlidb4 > Sql_Server)
    Public MSSQL_2005 As Boolean
    Public USE_FBSQL As Boolean ' Firebird Sql  (tmprecht.dll > hli2FireBird.dll > ? > FB_Server)
    ''' <summary>
    ''' Name given to the user connection in START USING, SET CONNECTION and STOP USING.
    ''' </summary>
    Public UserConnName As String
    ''' <summary>
    ''' When not empty, appended to DB_START as ";DBNAME=" for Firebird connections only.
    ''' </summary>
    Public FB_DBNAME As String
    ''' <summary>
    ''' Set by FetchSqlDb when a FETCH reports no row.
    ''' </summary>
    Private RowNotFound As Boolean
    ''' <summary>
    ''' True only while FetchSqlDb's FETCH is in SendWsqlExec, so that a row-not-found code there is
    ''' not reported as an error.
    ''' </summary>
    Private IsFetchCommand As Boolean
    ''' <summary>
    ''' True only while a statement wrapper runs EXECUTE IMMEDIATE; a permission error then sets
    ''' NoPermission without a message, and the wrapper shows its own message with the table name.
    ''' </summary>
    Private IsActionCommand As Boolean
    ''' <summary>
    ''' Reset at the start of every SendWsqlExec call, so it only describes the most recent command.
    ''' </summary>
    Private NoPermission As Boolean
    ''' <summary>
    ''' One-shot flag set by the connect routines; the next SendWsqlExec call copies it and clears
    ''' it, so only the first command after a connect gets the start handling.
    ''' </summary>
    Public StartDatabase As Boolean
    ''' <summary>
    ''' Returns the values of one column from the matching rows, joined with commas. For rows "A",
    ''' "B" and "C" the result is "A,B,C". DbError reports a failed count or read; an empty result
    ''' can also mean that no rows matched.
    ''' </summary>
    Public Function Get_FieldList(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
    ByRef DbError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String

        Dim MaxE, MaxF, E, Anz As Integer, B(,) As String
        Dim Da As Boolean
        Dim ORDERBY As String = ""
        Dim FieldList As String

        ' The count sizes the result array; on a count error, or when the count is zero, the
        ' function returns "" without reading any rows.
        MaxE = Get_Result(xtable, USINGX.using1S("count(#)", xfield), xwhere, DbError)
        If DbError Then
            Get_FieldList = "" : Exit Function
        End If
        If MaxE = 0 Then
            Get_FieldList = "" : Exit Function
        End If
        Dim LaenKennung As Integer
        ' A field that starts with distinct, ignoring leading spaces and case, gets no ORDER BY,
        ' since ordering by the field text would put the distinct keyword into the ORDER BY
        ' clause.
        LaenKennung = InStr(1, LTrim(xfield), "distinct", CompareMethod.Text)
        If LaenKennung <> 1 Then
            ORDERBY = "order by " & xfield
        End If
        MaxF = 1
        ' One-based array with MaxE rows and one field; ReadXRowsXFields fills it and returns in
        ' Anz the number of rows it actually read.
        ReDim B(MaxE, MaxF)
        If ReadXRowsXFields(xtable, xfield, xwhere, ORDERBY, MaxF, MaxE, B, 0, Anz, Da) = False Then
            DbError = True
            Get_FieldList = ""
            Exit Function
        End If
        FieldList = ""
        For E = 1 To Anz
            If E = 1 Then
                FieldList = B(E, 1)
            Else
                FieldList = FieldList & "," & B(E, 1)
                ' Past 500 characters the loop stops only when IgnoreValueTruncated is set;
                ' otherwise every row is still appended, so the result can be longer than 500.
                If Len(FieldList) > 500 Then
                    If IgnoreValueTruncated Then Exit For
                End If
            End If
        Next E
        Erase B
        Get_FieldList = FieldList
    End Function
    ''' <summary>
    ''' Returns the whole minutes from the timestamp d up to the server's current time, positive
    ''' when d is in the past. For d one hour ago the result is 60.
    ''' </summary>
    Public Function SelectMinutesToNow(ByVal d As String, ByRef DbError As Boolean) As Integer
        Dim xtable As String = ""
        Dim s As String
        If USE_MSSQL = True Then
            ' Style 120 reads d as yyyy-mm-dd hh:mi:ss, and datediff counts the minute boundaries
            ' from d to current_timestamp.
            s = USINGX.using1S("datediff(minute, convert(datetime,'#',120), current_timestamp)", d)
        ElseIf USE_FBSQL Then
            ' Firebird needs a FROM clause even for a plain expression; rdb$database is its
            ' single-row system table. The other engines pass an empty table.
            xtable = "rdb$database"
            ' Subtracting Firebird timestamps gives days, and 1440 turns days into minutes. The
            ' sign flips because the expression computes d minus now: one hour ago gives -1/24 ×
            ' 1440 = -60, which becomes 60.
            s = USINGX.using1S("-cast(((cast('#' as timestamp) - current_timestamp) * 1440) as integer)", d)
        Else
            s = USINGX.using1S("minutes('#',now(*))", d)
        End If
        SelectMinutesToNow = Get_Result(xtable, s, "", DbError)
    End Function
    ''' <summary>
    ''' Returns the whole minutes from d1 to d2, so d1 at 10:00 and d2 at 10:30 gives 30; a d2
    ''' earlier than d1 gives a negative result.
    ''' </summary>
    Public Function SelectMinutesToMinutes(ByVal d1 As String, ByVal d2 As String, ByRef DbError As Boolean) As Integer
        Dim xtable As String = ""
        Dim s As String
        If USE_MSSQL = True Then
            s = USINGX.using2S("datediff(minute, convert(datetime,'#',120), convert(datetime,'#',120))", d1, d2)
        ElseIf USE_FBSQL Then
            xtable = "rdb$database"
            ' (d1 - d2) × 1440, negated, equals (d2 - d1) in minutes, which matches the sign of
            ' the MS SQL datediff.
            s = USINGX.using2S("-cast(((cast('#' as timestamp) - cast('#' as timestamp)) * 1440) as integer)", d1, d2)
        Else
            s = USINGX.using2S("minutes('#','#')", d1, d2)
        End If
        SelectMinutesToMinutes = Get_Result(xtable, s, "", DbError)
    End Function
    ''' <summary>
    ''' Turns a date-time string into a literal for the active engine. The text now(*) comes back
    ''' unchanged, but only when it matches exactly, because the plain = comparison is
    ''' case-sensitive.
    ''' </summary>
    Public Function Convert_DateTime(ByVal xdt As String) As String
        Dim s As String
        If xdt = "now(*)" Then Return xdt
        If USE_MSSQL Then
            ' Only the first 23 characters are kept, which is the length of yyyy-mm-dd
            ' hh:mi:ss.mmm, the longest form style 120 accepts.
            s = USINGX.using1S("convert(datetime,'#',120)", Mid(xdt, 1, 23))
        ElseIf USE_FBSQL Then
            s = USINGX.using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            s = AddHk(xdt)
        End If
        Convert_DateTime = s
    End Function
    ''' <summary>
    ''' Translates default-dialect tokens for MS SQL or Firebird and returns the text unchanged for
    ''' the default dialect. For example, "where d &gt;= date(now(*))" becomes "where d &gt;=
    ''' current_date" on Firebird.
    ''' </summary>
    Public Function Check_SQLSyntax(ByVal xsql As String) As String
        If USE_MSSQL = False And USE_FBSQL = False Then
            Check_SQLSyntax = xsql : Exit Function
        End If
        Dim s As String = xsql, S2 As String
        Dim p As Integer
        ' date(now(*)) must be replaced before now(*); otherwise the inner now(*) would be
        ' replaced first and leave date(current_timestamp).
        p = InStr(1, s, DB_DATENOW, CompareMethod.Text) ' date(now(*))
        If p > 0 Then
            If USE_FBSQL Then
                s = Replace(s, DB_DATENOW, "current_date", , , CompareMethod.Text)
            Else
                ' On MS SQL the date becomes the yyyy-mm-dd string taken from the first 10
                ' characters of style 120.
                s = Replace(s, DB_DATENOW, "convert(varchar(10),current_timestamp,120)", , , CompareMethod.Text)
            End If
        End If
        p = InStr(1, s, DB_NOW, CompareMethod.Text)
        If p > 0 Then
            s = Replace(s, DB_NOW, "current_timestamp", , , CompareMethod.Text)
        End If
        ' Firebird statements carry no owner prefix, so every occurrence of the prefix in S2 is
        ' removed, ignoring case.
        If USE_FBSQL Then
            S2 = "quadalin."
            p = InStr(1, s, S2, CompareMethod.Text)
            If p > 0 Then
                s = Replace(s, S2, "", , , CompareMethod.Text)
            End If
        End If
        Check_SQLSyntax = s
    End Function
    ''' <summary>
    ''' Returns True when the HLI object was created. On failure it shows message lg(92), filled
    ''' with the class name, the library name and the error text, and returns False; Resume ex_Exit
    ''' clears the error before leaving.
    ''' </summary>
    Private Function Create_HLI2ODBC() As Boolean
        On Error GoTo ex_HLI2ODBC
        HLI = New hli2odbc4.HLIFCT4
        Create_HLI2ODBC = True
        Exit Function
ex_Exit:
        Exit Function
ex_HLI2ODBC:
        If USE_FBSQL Then
            MsgBox1(USINGX.using2S(lg(92), "HLIFCT4", "HLI2FireBird[4]" & ".dll") & vbCrLf & "(" & Err.Description & ")", 48, "") ' Exclamation
        Else
            MsgBox1(USINGX.using2S(lg(92), "HLIFCT4", "hli2odbc4.dll") & vbCrLf & "(" & Err.Description & ")", 48, "") ' Exclamation
        End If
        Resume ex_Exit
    End Function
    ''' <summary>
    ''' USE_ODBC, USE_MSSQL and USE_FBSQL must be set before this call, because Set_ODBC_Mode
    ''' receives them only here. Returns False when the HLI object could not be created.
    ''' </summary>
    Public Function InitSQL() As Boolean
        Dim i As Integer
        For i = 1 To 3 ' cursors C1 to C3
            cx(i) = USINGX.using1I("C#", i)
        Next
        If Create_HLI2ODBC() Then
            HLI.Set_ODBC_Mode(USE_ODBC, USE_MSSQL, USE_FBSQL)
            InitSQL = True
        End If
    End Function
    ''' <summary>
    ''' Prepares a parameter for a single-quoted SQL literal by turning each apostrophe into an
    ''' acute accent, so it cannot end the literal: "O'Neil" becomes "O´Neil". The text is trimmed
    ''' unless DoTrim is False.
    ''' </summary>
    Public Function CheckSql(ByVal s1 As String, Optional ByVal DoTrim As Boolean = True) As String
        ' kontrolliert auf sql-übergabeparameter
        Dim c As String
        Dim s As String, i As Integer
        If DoTrim Then s = Trim(s1) Else s = s1
        For i = 1 To Len(s) ' Paramerter-Text auswerten
            c = Mid(s, i, 1)
            If c = "'" Then
                Mid(s, i, 1) = "´"
            End If
        Next
        CheckSql = s
    End Function
    ''' <summary>
    ''' Sends one command and returns True on success, when IgnoreRet matched, or when the result
    ''' counts as harmless. IgnoreRetDone tells the caller whether a tolerated code occurred, and
    ''' ret holds the final code. Every other error shows a message and returns False.
    ''' </summary>
    Public Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal xsql As String = "") As Boolean
        Dim SqlErrMsg As New VB6.FixedLengthString(1026)
        Dim p As Integer, s As String
        Dim StartDb As Boolean
        ' StartDb marks the first command after a connect, so MS SQL's informational start code
        ' can be accepted below.
        If StartDatabase Then
            StartDb = True
            StartDatabase = False
        End If
        IgnoreRetDone = False ' ergebnis false
        NoPermission = False ' allgemein ergebnis false
        ' An IgnoreRet of 1 only records the command in LastPrepare(1) and then ignores nothing.
        Select Case IgnoreRet ' <= 1
            Case 1 ' IGNORE_PREPARE_ERROR
                LastPrepare(IgnoreRet) = cmd
                IgnoreRet = IGNORE_NOTHING
        End Select
        ret = HLI.wsqlexec(cmd)
        LastSqlError = ret
        If ret <> 0 Then
            ''         (((((((((((((((( ignore-return-code abarbeiten ))))))))))))))))))))
            If ret = IgnoreRet Then
                SqlErrMsg.Value = " "
                HLI.wsqllasterror(SqlErrMsg.Value, Len(SqlErrMsg.Value) - 2, 0)
                IgnoreRetDone = True   ' ignoreret bekommen, bestenfalls erfüllen der bedingung
                SendWsqlExec = True : Exit Function
            Else ' zusätzliche einstellung für primary-key und unique fehler
                If IgnoreRet = IGNORE_PRIMARYKEY_ERROR Then
                    Select Case ret
                        Case IGNORE_REFERENZ_ERROR, IGNORE_UNIQUE_ERROR, IGNORE_FOREIGNKEY_ERROR
                            SqlErrMsg.Value = " "
                            HLI.wsqllasterror(SqlErrMsg.Value, Len(SqlErrMsg.Value) - 2, 0)
                            IgnoreRetDone = True   ' ignoreret bekommen, bestenfalls erfüllen der bedingung
                            SendWsqlExec = True : Exit Function
                    End Select
                End If

                ''         (((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((()))))))))))))))))))))
                ''         eindeutige UND kritische auswertung aller auftretender errors aus dem hli-aufruf
                If ret = IGNORE_ROWNOTFOUND AndAlso IsFetchCommand Then
                    SendWsqlExec = True '-> 90% solution IGNORE_ROWNOTFOUND ist als kein error zu sehen
                Else ''   ((((((((((((((((((((((((((((((((((((()))))))))))))))))))))))))))))))))
                    SqlErrMsg.Value = " "
                    ' From here on ret is the code returned by wsqllasterror, and this is the
                    ' value the Select below and the caller see.
                    ret = HLI.wsqllasterror(SqlErrMsg.Value, Len(SqlErrMsg.Value) - 2, 0)
                    ' Code : Info : (gibt es daten in der clipboard.dll?)
                    s = USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(SqlErrMsg.Value))
                    Select Case ret
                        Case NO_PERMISSION
                            If IsActionCommand = True Then
                                NoPermission = True
                            Else
                                ' Adding 12 skips "SELECT FROM " and its following space, so only
                                ' the text that follows, which names the object, goes into message
                                ' lg(97).
                                p = InStr(1, s, "SELECT FROM", CompareMethod.Text)
                                If p > 0 Then
                                    Dim rechte_l As String
                                    rechte_l = Mid(s, p + 12)
                                    MsgBox1(USINGX.using1S(lg(97), rechte_l), 48, "") ' Exclamation
                                Else
                                    MsgBox1(cmd & vbCrLf & vbCrLf & s, 48, AppTitle & " (SQL-EXEC)") ' Exclamation
                                End If
                            End If
                        Case INVALID_LOGIN
                            s = lg(95) & vbCrLf
                            s = s & lg(96) ' bitte wenden sie sich an quadalin
                            MsgBox1(s, 64, AppTitle & " (SQL-EXEC)") ' Information
                        ' This is handled only while the administrative connection is open: the
                        ' flag is cleared and CancelRequest is raised. Either way the function
                        ' returns False.
                        Case DBENGINE_NOT_RUNNING
                            If QuadalinConnected Then
                                ' disconnet dom
                                QuadalinConnected = False
                                s = lg(93) & vbCrLf
                                s = s & lg(94)
                                CancelRequest = True
                                MsgBoxDbg(s, 48, AppTitle & " (SQL-EXEC)") ' Exclamation
                            End If
                        Case Else
                            ' On the first command after a connect, MS SQL's raw code 1 is
                            ' informational and counts as success; every other code gets the
                            ' lg(98) hint.
                            If StartDb Then
                                If USE_MSSQL And LastSqlError = 1 Then
                                    ' wird database gestartet, d.h. nur switchz zum hauptdatenbestand erfolgt, gibt ms-sql
                                    ' code 0 susscess
                                    ' code 1 info !!! dabei ist aber kein fehler aufgetreten sondern gibt information zum start (DB_NAME...)
                                    SendWsqlExec = True : Exit Function
                                End If
                                s = s & vbCrLf & lg(98) ' bitte wenden sie sich an quadalin
                                MsgBox1(s, 48, "") ' Exclamation
                            Else
                                ' Outside a connect, MS SQL's code 1 counts as success only when
                                ' the caller passed CHECK_INFOSUCCESS.
                                If USE_MSSQL AndAlso LastSqlError = 1 Then
                                    If IgnoreRet = CHECK_INFOSUCCESS Then
                                        SendWsqlExec = True : Exit Function
                                    End If
                                End If
                                MsgBox1(Format2(cmd, xsql) & vbCrLf & vbCrLf & s, 48, AppTitle & " (SQL-EXEC)") ' Exclamation
                            End If
                    End Select
                End If
            End If ' ##################################################################################################
        Else
            SendWsqlExec = True
        End If
    End Function
    ''' <summary>
    ''' Builds a string from a byte array of at least 25 entries. Bytes 17–24 are each split into a
    ''' high and a low nibble, giving 16 indices from 0 to 15 into the same array. The bytes at
    ''' those indices are joined as two-digit hex, and b(16) minus 100 gives the number of
    ''' characters. Each hex pair is turned back into a number, reduced by an amount chosen by its
    ''' position i Mod 8, and converted with Chr. For example, the third character has i = 5, so 17
    ''' is subtracted.
    ''' </summary>
    Private Function BA2S(ByVal b() As Byte) As String
        Dim by(15) As Byte
        On Error Resume Next ' ##### max key-len UND eingabe überprüfen (255 MAX),neu 15 (pwlen)
        Dim i, keylen, p As Integer
        Dim bs As String, s As String, vb As Integer
        p = -1
        For i = 17 To 24
            p = p + 1 ' ##### max key-len pr überprüfen (15)
            by(p) = b(i) \ 16
            p = p + 1 ' ##### max key-len pr überprüfen (15)
            by(p) = b(i) Mod 16
        Next i
        keylen = b(16) - &H64 ' 100
        '###################################
        ' schlüsselverlegung
        bs = ""
        For i = 0 To 15
            vb = b(by(i))
            bs = bs & hex0(vb, 2)
        Next i
        s = ""
        For i = 1 To keylen * 2 Step 2
            vb = valHexStrB(Mid$(bs, i, 2))
            p = i Mod 8
            Select Case p
                Case 0 : vb = vb - 21
                Case 1 : vb = vb - 32
                Case 2 : vb = vb - 16
                Case 3 : vb = vb - 43
                Case 4 : vb = vb - 27
                Case 5 : vb = vb - 17
                Case 6 : vb = vb - 33
                Case 7 : vb = vb - 23
            End Select
            s = s & Chr(vb)
        Next i
        BA2S = s
    End Function
    ' DB-Zugangsdaten für TempRechte holen
    Private Sub Get_QuadalinLogin(ByRef pn As String, ByRef pw As String)
        Dim b() As Byte
        ' The login name depends only on the engine; the password comes from BA2S, and the 25-byte
        ' arrays match the indices up to 24 that BA2S reads.
        If USE_FBSQL Then
            pn = "APPDBA"
            b = New Byte(24) {} ' Zugangsdaten eintragen
            pw = BA2S(b)
            Exit Sub
        End If
        pn = "appadmin"
        b = New Byte(24) {} ' Zugangsdaten eintragen
        pw = BA2S(b)
    End Sub
    ''' <summary>
    ''' Opens the TempRechtCon connection with the credentials from Get_QuadalinLogin and then makes
    ''' it current. Returns True only when both commands succeed, and only then sets
    ''' QuadalinConnected.
    ''' </summary>
    Public Function ConnectAsQuadalin() As Boolean
        ' quadalin-login (als system-administrator)
        Dim pn As String, pw As String
        Dim cmd As String, f As Boolean
        Dim ret As Integer, xDbStart As String
        pn = "" : pw = ""
        Get_QuadalinLogin(pn, pw)
        If Not HLI Is Nothing OrElse InitSQL() Then
            ' Set just before the START command, so that SendWsqlExec applies its start handling
            ' to that command.
            StartDatabase = True
            xDbStart = DB_START
            If USE_FBSQL Then
                If FB_DBNAME <> "" Then
                    xDbStart = DB_START & ";DBNAME=" & FB_DBNAME
                End If
            End If
            If USE_MSSQL Or USE_FBSQL Then
                cmd = "START USING DATABASE " & xDbStart & " as TempRechtCon user " & pn & " identified by " & pw
            Else
                ' The default dialect puts the name and password in double quotes; MS SQL and
                ' Firebird take them unquoted here.
                cmd = "START USING DATABASE " & xDbStart & " as TempRechtCon user " & Chr(34) & pn & Chr(34) & " identified by " & Chr(34) & pw & Chr(34)
            End If
            If SendWsqlExec(cmd, ret, IGNORE_INVALID_LOGIN, f) Then
                ' A rejected login is tolerated inside SendWsqlExec, so only the specific message
                ' lg(99)/lg(100) appears here, and the function returns False.
                If f Then
                    cmd = lg(99) & vbCrLf
                    cmd = cmd & lg(100)
                    MsgBox1(cmd, 48, "") ' Exclamation

                Else
                    cmd = "SET CONNECTION TempRechtCon"
                    If SendWsqlExec(cmd, ret, IGNORE_NOTHING, f) Then
                        QuadalinConnected = True
                        ConnectAsQuadalin = True
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Stops the administrative connection, then makes the user connection current again if there
    ''' is one; otherwise it releases HLI, so the next connect runs InitSQL again. The flag is
    ''' cleared even if STOP fails.
    ''' </summary>
    Public Sub DisconnectQuadalin()
        Dim Code As Integer
        Dim Ignore As Boolean
        If QuadalinConnected Then
            SendWsqlExec("STOP USING DATABASE TempRechtCon", Code, IGNORE_NOTHING, Ignore)
        End If
        If UserConnected Then
            SendWsqlExec("SET CONNECTION " & UserConnName, Code, IGNORE_NOTHING, Ignore)
        Else
            HLI = Nothing 'destroy
        End If
        QuadalinConnected = False
    End Sub
    ''' <summary>
    ''' Opens the user connection named by UserConnName and makes it current. The caller's IgnoreRet
    ''' applies to the START command only; when that code occurs, IgnoreRetDone is True, no SET
    ''' CONNECTION is sent, and the function returns False.
    ''' </summary>
    Public Function ConnectAsUser(ByVal pn As String, ByVal pw As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim cmd As String, f As Boolean
        Dim ret As Integer, xDbStart As String
        '# wurde UserConnected als true codiert, dann eine neue verbindung erstellen,
        '#   in TempRecht wurden nur umstellungen der connection durchgeführt
        If Not HLI Is Nothing OrElse InitSQL() Then
            StartDatabase = True
            xDbStart = DB_START
            If USE_FBSQL Then
                If FB_DBNAME <> "" Then
                    xDbStart = DB_START & ";DBNAME=" & FB_DBNAME
                End If
            End If
            If USE_MSSQL Or USE_FBSQL Then
                ' For MS SQL and Firebird the name and password are wrapped in braces, with any
                ' closing brace doubled: the password a}b is sent as {a}}b}.
                cmd = "START USING DATABASE " & xDbStart & " as " & UserConnName & " user {" & Replace(pn, "}", "}}") & "} identified by {" & Replace(pw, "}", "}}") & "}"
            Else
                ' For the default dialect, double quotes are used instead, with any double quote
                ' inside doubled.
                cmd = "START USING DATABASE " & xDbStart & " as " & UserConnName & " user " & Chr(34) & Replace(pn, Chr(34), Chr(34) & Chr(34)) & Chr(34) & " identified by " & Chr(34) & Replace(pw, Chr(34), Chr(34) & Chr(34)) & Chr(34)
            End If
            If SendWsqlExec(cmd, ret, IgnoreRet, IgnoreRetDone) Then
                If IgnoreRetDone = False Then
                    cmd = "SET CONNECTION " & UserConnName
                    If SendWsqlExec(cmd, ret, IGNORE_NOTHING, f) Then
                        UserConnected = True
                        ConnectAsUser = True
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors DisconnectQuadalin: it stops the user connection, switches back to TempRechtCon if
    ''' that is open, and otherwise releases HLI.
    ''' </summary>
    Public Sub DisconnectUser()
        Dim Code As Integer
        Dim Ignore As Boolean
        If UserConnected Then
            SendWsqlExec("STOP USING DATABASE " & UserConnName, Code, IGNORE_NOTHING, Ignore)
        End If
        If QuadalinConnected Then
            SendWsqlExec("SET CONNECTION TempRechtCon", Code, IGNORE_NOTHING, Ignore)
        Else
            HLI = Nothing 'destroy
        End If
        UserConnected = False
    End Sub
    Public Function Get_DatabaseName(ByRef DbError As Boolean) As String
        Dim Result As String
        MSSQL_2005 = True
        If USE_MSSQL Then
            Dim xResult As String
            xResult = Get_Field("", "@@VERSION", "", DbError)
            If DbError = True Then
                Get_DatabaseName = "" : Exit Function
            End If
            Dim p As Integer
            p = InStr(1, xResult, " 2000 ", CompareMethod.Text)
            If p > 0 AndAlso p < 30 Then
                MSSQL_2005 = False
            End If
        End If
        Result = Get_Field("", "DB_NAME()", "", DbError)
        Get_DatabaseName = Result
    End Function
    ''' <summary>
    ''' Reports whether Username has owner or administrator rights in the current database; no
    ''' matching row gives False with DbError still False. Get_DatabaseName runs first only to set
    ''' MSSQL_2005, and its result is not used.
    ''' </summary>
    Public Function Get_User_DBAauth(ByVal Username As String, ByRef DbError As Boolean) As Boolean
        Dim xtable As String, xfield As String, xVerzeichnis As String
        Dim MaxE As Integer, MaxF As Integer, E As Integer, B(,) As String
        Dim ORDERBY As String
        Dim Da As Boolean
        Dim xUser As String
        Get_DatabaseName(DbError)
        If DbError Then Exit Function
        ' Apostrophes are doubled, because the name is placed inside single-quoted literals below.
        xUser = Replace(Username, "'", "''")
        MaxF = 1
        MaxE = 1
        ReDim B(MaxE, MaxF)
        xVerzeichnis = "where user_name='" & xUser & "'"
        ORDERBY = ""
        If USE_MSSQL Then
            If MSSQL_2005 Then
                ' With the role-membership function there is no table and no where clause, so a
                ' single value of 1 or 0 comes back.
                xtable = "" : xfield = USINGX.using1S("IS_ROLEMEMBER('db_owner', '#')", xUser) : xVerzeichnis = ""
            Else
                xtable = "sysusers" : xfield = "roles" : xVerzeichnis = "where name='" & xUser & "'"
            End If
        ElseIf USE_FBSQL Then
            xtable = "Users" : xfield = "Zugriffsrechte"
        Else
            xtable = "sys.sysuserperms" : xfield = "dbaauth"
        End If
        ' IGNORE_ROWNOTFOUND makes an unknown user a normal case; E then receives 0 rows read, and
        ' the result stays False.
        If ReadXRowsXFields(xtable, xfield, xVerzeichnis, ORDERBY, MaxF, MaxE, B, IGNORE_ROWNOTFOUND, E, Da) = False Then
            Erase B
            DbError = True
            Exit Function
        End If
        If E <> 0 Then
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    Get_User_DBAauth = (B(1, 1) = "1") ' 1=DBOauth 0=false
                Else
                    ' Bit 0 of the number valHexStrB gives for the first two characters of roles
                    ' decides the result; for example, roles beginning "01" gives 1 And 1 = 1,
                    ' which is True.
                    Get_User_DBAauth = (valHexStrB(Mid$(B(1, 1), 1, 2)) And 1) = 1 ' 1=DBOauth 0=false
                End If
            ElseIf USE_FBSQL Then
                Get_User_DBAauth = (B(1, 1) = StringS(UCase("o"), 60))
            Else
                Get_User_DBAauth = (B(1, 1) = "Y")
            End If
        End If
        Erase B
    End Function
    ''' <summary>
    ''' Fetches one row from cursor c (1 to 3) into record(1..anz); record must have at least anz +
    ''' 1 elements. Returns True only when a row was read. At the end of the data it returns False,
    ''' with no message when IgnoreRet is IGNORE_ROWNOTFOUND, so the caller uses IgnoreRetDone or
    ''' LastFetchError to tell end of data from failure.
    ''' </summary>
    Public Function FetchSqlDb(ByVal maxdatalen As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim j As Integer, dType As Short, cmd As String, ret As Integer
        ' Static, so the 1026-character error buffer is allocated once and shared by all calls.
        Static sqlmsg As New VB6.FixedLengthString(1026)
        Dim s As String
        Dim Ok As Boolean
        ' The buffer size per field is clamped to between 32 and 8192 characters before it is used
        ' below.
        If maxdatalen > &H2000 Then maxdatalen = &H2000 ' max. 8Kbyte
        If maxdatalen < &H20 Then maxdatalen = &H20 ' min. 32byte
        cmd = "FETCH " & cx(c)
        IsFetchCommand = True
        Ok = SendWsqlExec(cmd, ret, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        If Ok Then
            LastFetchError = ret
            If ret <> 0 Then
                If ret = IGNORE_ROWNOTFOUND Then
                    RowNotFound = True
                    sqlmsg.Value = " "
                    ret = HLI.wsqllasterror(sqlmsg.Value, Len(sqlmsg.Value) - 2, 0)
                    ' A row-not-found that the caller did not ask to ignore is shown together with
                    ' LastPrepare(c), and the function still returns False.
                    If IgnoreRet <> IGNORE_ROWNOTFOUND Then
                        s = LastPrepare(c) & vbCrLf & cmd & vbCrLf & USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(sqlmsg.Value))
                        MsgBox1(s, 48, AppTitle & " (SQL-FETCH)") ' Exclamation
                    End If
                Else
                    sqlmsg.Value = " "
                    ret = HLI.wsqllasterror(sqlmsg.Value, Len(sqlmsg.Value) - 2, 0)
                    s = cmd & vbCrLf & USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(sqlmsg.Value))
                    MsgBox1(s, 48, AppTitle & " (SQL-FETCH)") ' Exclamation
                End If
            Else
                Dim B As String
                For j = 1 To anz
                    ' The buffer is filled with NULs and made 2 characters larger than the length
                    ' given to wsqlgetfield; Remove0 then cuts the value at the first NUL.
                    B = StringC(Chr(0), maxdatalen + 4)
                    ' Columns are zero-based in the call but stored one-based in record. A failure
                    ' stops the loop, keeps the fields already copied, and returns False.
                    ret = HLI.wsqlgetfield(cx(c), j - 1, dType, B, maxdatalen + 2)
                    If ret <> 0 Then
                        sqlmsg.Value = " "
                        ret = HLI.wsqllasterror(sqlmsg.Value, Len(sqlmsg.Value) - 2, 0)
                        s = "WSqlGetField()" & vbCrLf & USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(sqlmsg.Value))
                        MsgBox1(s, 48, AppTitle & " (SQL-FETCH)") ' Exclamation
                        Exit Function
                    End If
                    record(j) = Remove0(B)
                Next
                FetchSqlDb = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Removes the first occurrence of the nine-character prefix, ignoring case, wherever it
    ''' appears. "x PREFIX.T" with that prefix becomes "x T", and text without it comes back
    ''' unchanged.
    ''' </summary>
    Public Function Remove_QuadaLin(ByVal s As String) As String
        Dim p As Integer
        p = InStr(1, UCase(s), "QUADALIN.", CompareMethod.Text)
        If p = 0 Then
            Remove_QuadaLin = s
        ElseIf p = 1 Then
            Remove_QuadaLin = Mid(s, 10)
        Else
            Remove_QuadaLin = Mid(s, 1, p - 1) & Mid(s, p + 9)
        End If
    End Function
    Public Function Commit() As Boolean
        Dim Code As Integer
        Dim Ignore As Boolean
        If SendWsqlExec("COMMIT", Code, IGNORE_NOTHING, Ignore) Then
            Commit = True
        End If
    End Function
    Public Function Rollback() As Boolean
        Dim Code As Integer
        Dim Ignore As Boolean
        If SendWsqlExec("ROLLBACK", Code, IGNORE_NOTHING, Ignore) Then
            Rollback = True
        End If
    End Function
    ''' <summary>
    ''' Returns the text before the first NUL, or "" when the text starts with a NUL. Without any
    ''' NUL, trailing spaces are trimmed instead: "abc" followed by NULs gives "abc", and "abc  "
    ''' also gives "abc".
    ''' </summary>
    Public Function Remove0(ByVal cstring As String) As String
        Dim p As Integer
        p = InStr(1, cstring, Chr(0), CompareMethod.Text)
        If p > 0 Then
            If p > 1 Then
                Remove0 = Mid(cstring, 1, p - 1)
            Else
                Remove0 = ""
            End If
        Else
            Remove0 = RTrim(cstring)
        End If
    End Function
    ''' <summary>
    ''' Inserts one row into Journal describing a change of kind D, I, O or U, and returns whether
    ''' the insert, and the commit when DoCommit is set, succeeded. A MandantNr below 0, which is
    ''' the default, writes nothing and returns True; any other kind returns False.
    ''' </summary>
    Public Function Write_Journal(ByVal SqlWhat1 As String, ByVal jTable As String, ByVal jTypeCheck As String, ByVal journal As String, Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim s As String, t As String
        Dim xtable As String
        Dim cmd As String
        Dim jTablestr As String
        Dim Ignore As Boolean
        If MandantNr < 0 Then
            ' library-import alle adressen
            Write_Journal = True : Exit Function
        End If
        Select Case SqlWhat1
            Case "D" : s = CheckSql(lg(101))
            Case "I" : s = CheckSql(lg(102))
            Case "O" : s = CheckSql(lg(103))
            Case "U" : s = CheckSql(lg(104))
            Case Else : Exit Function
        End Select
        If jTable = TBL_LESER Then
            Select Case jTypeCheck
                ' For the reader table, these hexadecimal type codes take their label from
                ' xDeviceTypen at the code's numeric value; an empty entry falls back to the table
                ' name.
                Case "11", "12", "13", "15", "16", "18", "22", "26", "2E", "2F", _
                    "32", "34", "36", "3C", "3E", "3F", "42", "47", "48", "28", _
                    "4B", "4F", "50", "53", "58", "5C", "62", "71"
                    '
                    t = xDeviceTypen(valHexStrB(jTypeCheck))
                    If t = "" Then t = jTable
                Case Else : t = jTable
            End Select
        ElseIf jTable = TBL_ZUTRITTSRECHT Then
            t = lg(85) ' zutrittsrecht_virtual
        Else
            t = jTable
        End If
        ' The label, the table name and the journal text are cleaned by CheckSql and cut to at
        ' most 256 characters by StringMaxChars.
        jTablestr = StringMaxChars(s & " (" & CheckSql(t) & ") : " & CheckSql(journal), 256)
        If USE_MSSQL Then
            s = "current_timestamp,'"
        Else
            ' Outside MS SQL the values begin with an extra null, before the time, for the first
            ' column.
            s = "null, now(*),'"
        End If
        s = s & SqlWhat1 & "','" & jTablestr & "','" & Replace(uid, "'", "''") & "'," & MandantNr
        xtable = "quadalin.Journal"
        cmd = USINGX.using2S("insert into # values(#)", xtable, s)
        ' On Firebird, now(*) becomes current_timestamp and the owner prefix on the journal table
        ' is dropped.
        If USE_FBSQL Then cmd = Check_SQLSyntax(cmd)
        Write_Journal = SQL_ExecSqlStatement(cmd, IGNORE_NOTHING, Ignore, DoCommit)
    End Function
    Public Function SQL_ExecInsertStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim jTable As String
        Dim ret As Integer
        Dim Ok As Boolean
        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)
        jTable = Remove_QuadaLin(jTableX)
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            ' NoPermission is set only during this call because IsActionCommand was True, so this
            ' message replaces the generic one from SendWsqlExec.
            If NoPermission Then ' kein zugriffsrecht
                MsgBoxDbg(USINGX.using1S(lg(105), jTable), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                '26.01.07
                SQL_ExecInsertStatement = Write_Journal("I", jTable, jTypeCheck, _
                    journal, uid, MandantNr, DoCommit)
                If DoCommit = True Then
                    If SQL_ExecInsertStatement = False Then
                        Rollback() : Exit Function
                    End If
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
                If SQL_ExecInsertStatement = False Then Exit Function
            End If
            SQL_ExecInsertStatement = True
        End If
    End Function
    ''' <summary>
    ''' Runs an update the same way the insert wrapper runs an insert, using a U journal row.
    ''' CHECK_ROWNOTFOUND adds a count of the matching rows first, and when that count is 0 the
    ''' update is skipped and reported as tolerated.
    ''' </summary>
    Public Function SQL_ExecUpdateStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim jTable As String, E As Integer, C As Integer, p As Integer
        Dim s1 As String, s2 As String, s3 As String
        Dim ret As Integer, er As Boolean
        Dim Ok As Boolean
        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            s1 = ""
            s3 = ""
            ' Position 8 follows "update " (7 characters), so s1 collects the table name up to the
            ' next space. For "update T set a=1 where id=5", s1 is "T" and s3 is "where id=5".
            For C = 8 To Len(xsql)
                s2 = Mid$(xsql, C, 1)
                If s2 = " " Then
                    s2 = LCase(xsql)
                    p = InStr(C, s2, " where ", CompareMethod.Text)
                    ' Without " where ", s3 stays empty, so the count covers the whole table.
                    If p <= C Then Exit For
                    s3 = Mid$(xsql, p + 1)
                    Exit For
                Else
                    s1 = s1 & s2
                End If
            Next
            E = Get_Count(s1, s3, 0, er) ' -> auch auf geloeschte pr gehen ... unterschiede suchen
            If er = True Then
                SQL_ExecUpdateStatement = False : Exit Function
            End If
            If E = 0 Then
                IgnoreRetDone = True : SQL_ExecUpdateStatement = True
                Exit Function
            Else
                ' Rows exist, so a row-not-found reply from the update is tolerated and reported
                ' through IgnoreRetDone instead of appearing as an error.
                IgnoreRet = IGNORE_ROWNOTFOUND
            End If
        End If
        jTable = Remove_QuadaLin(jTableX)
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then
                MsgBox1(USINGX.using1S(lg(106), jTable), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                SQL_ExecUpdateStatement = Write_Journal("U", jTable, jTypeCheck, journal, uid, MandantNr, DoCommit)
                If DoCommit = True Then
                    If SQL_ExecUpdateStatement = False Then
                        Rollback() : Exit Function
                    End If
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
                If SQL_ExecUpdateStatement = False Then Exit Function
            End If
            SQL_ExecUpdateStatement = True
        End If
    End Function
    ''' <summary>
    ''' Runs a delete with a D journal row, with the same count check and commit rules as the update
    ''' wrapper. Unlike the other wrappers, it keeps the table name with its prefix in the message
    ''' and in the journal.
    ''' </summary>
    Public Function SQL_ExecDeleteStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim ret As Integer, er As Boolean
        Dim Ok As Boolean
        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            Dim s1 As String, s2 As String, s3 As String
            Dim C, H As Integer
            s1 = ""
            s3 = ""
            ' Position 13 follows "delete from " (12 characters). For "delete from T where id=5",
            ' s1 is "T" and s3 is "where id=5", which is everything after the name.
            For C = 13 To Len(xsql)
                s2 = Mid$(xsql, C, 1)
                If s2 = " " Then
                    s3 = Mid$(xsql, C + 1)
                    Exit For
                Else
                    s1 = s1 & s2
                End If
            Next
            H = Get_Count(s1, s3, 0, er) ' -> auch auf geloeschte pr gehen ... unterschiede suchen
            If er = True Then
                SQL_ExecDeleteStatement = False : Exit Function
            End If
            If H = 0 Then
                IgnoreRetDone = True : SQL_ExecDeleteStatement = True
                Exit Function
            Else
                IgnoreRet = IGNORE_ROWNOTFOUND
            End If
        End If
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then
                MsgBox1(USINGX.using1S(lg(107), jTableX), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                SQL_ExecDeleteStatement = Write_Journal("D", jTableX, jTypeCheck, journal, uid, MandantNr, DoCommit)
                If DoCommit = True Then
                    If SQL_ExecDeleteStatement = False Then
                        Rollback() : Exit Function
                    End If
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
                If SQL_ExecDeleteStatement = False Then Exit Function
            End If
            SQL_ExecDeleteStatement = True
        End If
    End Function
    ''' <summary>
    ''' Runs a statement as it is given, with no dialect rewrite and no journal row. It commits when
    ''' DoCommit is set and no tolerated code occurred, and a failed commit sends Rollback and
    ''' returns False.
    ''' </summary>
    Public Function SQL_ExecSqlStatement(ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim ret As Integer
        Dim Ok As Boolean
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then
                MsgBox1(USINGX.using1S(lg(108), xsql), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                If DoCommit = True Then
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
            End If
            SQL_ExecSqlStatement = True
        End If
    End Function
    ''' <summary>
    ''' Builds the filter for one device: 5 gives "where DeviceNr=5".
    ''' </summary>
    Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        WhereDeviceNr = "where DeviceNr=" & DeviceNr
    End Function
    ''' <summary>
    ''' Reads one field of the extra data for a device and reader index into xdata and returns True
    ''' when no database error occurred. An empty value on success becomes DefaultValue.
    ''' </summary>
    Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, _
    ByVal LeserIdx As Integer, ByVal xfield As String, ByRef xdata As String, Optional ByVal DefaultValue As String = "") As Boolean
        ' für SQL-Db nötig für dom-server
        ' sqlstart.vb
        Dim xtable As String, xVerzeichnis As String, dbErr As Boolean
        xtable = "quadalin.Device_OtherData"
        xVerzeichnis = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & LeserIdx
        xdata = Get_Field(xtable, xfield, xVerzeichnis, dbErr)
        If dbErr = False And xdata = "" Then xdata = DefaultValue
        If dbErr = False Then Get_DeviceOtherData = True
    End Function

End Module
