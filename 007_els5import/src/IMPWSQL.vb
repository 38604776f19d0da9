' Runs SQL through a native call interface or, when IsODBCCon is set, through the ODBC routines
' ending in 2, covering connecting, switching connections, executing, fetching fields, reading
' column metadata, commit and rollback. SetConnection decides IsODBCCon, and every other routine
' checks it before taking the native path. SendWsqlExec is the native core: the other routines
' build a statement, send it there, and get True either on success or when the caller named the
' error code to expect. Unexpected codes become message boxes. InitSQL fills the cursor names that
' FetchSqlDb needs; ConnectAsUser calls it, and also arms the one-shot StartDatabase flag read by
' the next SendWsqlExec.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Module IMPWSQL

    '-Must be the same like in create_t<vers> Script
    Public Const IGNORE_NOTHING As Integer = 0
    ''' <summary>
    ''' Return codes a caller can pass as IgnoreRet so that SendWsqlExec accepts them as success;
    ''' 100 is row-not-found.
    ''' </summary>
    Public Const IGNORE_ROWNOTFOUND As Integer = 100
    Public Const IGNORE_NO_ACTIVE_DATABASE As Integer = -76
    Public Const IGNORE_INVALID_LOGIN As Integer = -103
    Public Const IGNORE_ITEM_EXISTS As Integer = -110 'it is found on OS/2 -819
    Public Const IGNORE_HASGRANT_PERMISSION As Integer = -120
    Public Const IGNORE_NO_PERMISSION As Integer = -121
    Public Const IGNORE_TABLE_NOT_FOUND As Integer = -141
    Public Const IGNORE_COLUMN_NOT_FOUND As Integer = -143
    Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
    Public Const IGNORE_UNIQUE_ERROR As Integer = -196
    Public Const IGNORE_REFERENZ_ERROR As Integer = -198
    '-
    Public Const SQLE_COLUMN_CANNOT_BE_NULL As Integer = -195
    ''' <summary>
    ''' Codes that SendWsqlExec answers with its own specific message or flag instead of the generic
    ''' error box.
    ''' </summary>
    Public Const DBENGINE_NOT_RUNNING As Integer = -100
    Public Const INVALID_LOGIN As Integer = -103
    Public Const NO_PERMISSION As Integer = -121


    Public Const UNKNOWN_FUNCTION As Integer = -148

    Public IsODBCCon As Boolean
    ''' <summary>
    ''' Holds the raw return of every native exec.
    ''' </summary>
    Private LastSqlError As Integer
    Private RowNotFound As Boolean
    ''' <summary>
    ''' True only while FetchSqlDb's FETCH is running, so SendWsqlExec treats row-not-found as the
    ''' normal end of the cursor.
    ''' </summary>
    Private IsFetchCommand As Boolean
    Private IsActionCommand As Boolean
    Private NoPermission As Boolean
    ''' <summary>
    ''' One-shot flag: set by ConnectAsUser, then cleared by the next SendWsqlExec, which adds the
    ''' extra text lg(20) to its generic error box.
    ''' </summary>
    Private StartDatabase As Boolean
    ''' <summary>
    ''' Connection state for slots 0 and 1, indexed by ConNumber.
    ''' </summary>
    Public UserConnected(1) As Boolean
    ''' <summary>
    ''' Slots 1 and 2 keep the last command sent with IgnoreRet 1 or 2; FetchSqlDb shows the
    ''' matching slot when a fetch finds no row.
    ''' </summary>
    Private LastPrepare(2) As String
    ''' <summary>
    ''' Cursor names for slots 1 and 2; index 0 is not filled.
    ''' </summary>
    Private cx(2) As String

    Public Sub InitSQL()
        Dim i As Integer
        For i = 1 To 2
            ' Each slot's name is what FetchSqlDb sends as "FETCH " plus the name and passes to
            ' wsqlgetfield, so this must run before any native fetch.
            cx(i) = using1I("C#", i)
        Next i
    End Sub

    Public Function Remove0(ByVal cstring As String) As String
        '-Remove all from 0 position
        Dim n As Integer
        ' Cuts at the first null character: "abc" followed by nulls gives "abc", a leading null
        ' gives "", and with no null only trailing blanks are trimmed.
        n = InStr(1, cstring, vbNullChar, CompareMethod.Text)
        If n > 0 Then
            If n = 1 Then
                Remove0 = ""
            Else
                Remove0 = Mid(cstring, 1, n - 1)
            End If
        Else
            Remove0 = RTrim(cstring)
        End If
    End Function
    Function CheckSql(ByVal s1 As String) As String
        '-Quoted Strings 'abc' are not allowed in Progres
        'Replace ' by `
        Dim i As Integer, c As String
        Dim s As String

        s = Trim(s1)
        ' Trims first, then swaps each apostrophe in place for an acute accent, so "O'Neil"
        ' becomes "O´Neil" with unchanged length.
        For i = 1 To Len(s)
            c = Mid(s, i, 1)
            If c = "'" Then
                Mid(s, i, 1) = "´"
            End If
        Next i
        CheckSql = s
    End Function
    '-#########################################################################
    '-#########################################################################
    '-execute
    Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, _
                        ByRef IgnoreRetDone As Boolean) As Boolean
        'returns TRUE if the statement can be execute successfully OR
        ' the expected error occur OR a scanerror occured
        Static rmsg As New FixedLengthString(514)
        ' startdb holds the one-shot StartDatabase flag for this call only.
        Dim startdb As Boolean
        Dim at_pos As Integer, wo As String
        If IsODBCCon Then
            SendWsqlExec = SendWsqlExec2(cmd, ret, IgnoreRet, IgnoreRetDone)
            Exit Function
        End If
        If StartDatabase Then
            startdb = True
            StartDatabase = False
        End If
        IgnoreRetDone = False
        NoPermission = False
        ' IgnoreRet 1 or 2 is a slot number, not an error code: the command is stored for later
        ' fetch messages and nothing is ignored.
        Select Case IgnoreRet
            Case 1, 2
                LastPrepare(IgnoreRet) = cmd
                IgnoreRet = IGNORE_NOTHING
        End Select
        If wsqlexecThread.RunAsThread Then
            ret = wsqlexecThread.wsqlexecX(cmd)
        Else

            ret = CONSTS.wsqlexec(cmd)
        End If
        LastSqlError = ret
        ' A nonzero ret is accepted when it equals IgnoreRet, when primary-key was expected and a
        ' unique or foreign-key error came back, or when a FETCH reached the end. Any other code
        ' falls through, the result stays False, and a message is shown.
        If ret Then
            If ret = IgnoreRet Then
                IgnoreRetDone = True
                SendWsqlExec = True
            ElseIf IgnoreRet = IGNORE_PRIMARYKEY_ERROR AndAlso (ret = IGNORE_UNIQUE_ERROR OrElse ret = IGNORE_FOREIGNKEY_ERROR) Then
                IgnoreRetDone = True
                SendWsqlExec = True
            ElseIf ret = IGNORE_ROWNOTFOUND AndAlso IsFetchCommand Then
                '-is not an error, if FETCH reaches the end of the cursor
                SendWsqlExec = True
            Else
                ' The static buffer is reset before each error read. ret is then replaced by the
                ' code wsqllasterror returns, so the Case below and the caller see that code.
                rmsg.Value = " "
                ret = wsqllasterror(rmsg.Value, 512)
                wo = using2S("SQL Error # : #", CStr(ret), Remove0(rmsg.Value))
                Select Case ret
                    Case DBENGINE_NOT_RUNNING
                        ' The engine-down message appears once; clearing both slots suppresses it
                        ' until a user connects again.
                        If UserConnected(0) Or UserConnected(1) Then
                            UserConnected(0) = False
                            UserConnected(1) = False
                            wo = lg(15) & vbCrLf
                            wo = wo + lg(16)
                            Beep()
                            MsgBox(wo, MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, "ELS (SQL-EXEC)")

                        End If
                    Case INVALID_LOGIN
                        wo = lg(17) & vbCrLf
                        wo = wo + lg(18)
                        Beep()
                        MsgBox(wo, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "ELS (SQL-EXEC)")
                    Case NO_PERMISSION
                        ' When IsActionCommand is set, only the NoPermission flag is raised and no
                        ' message appears.
                        If IsActionCommand Then
                            NoPermission = True
                            '-Only 1 Tabele per Command !!!
                        Else
                            ' Offset 12 skips "SELECT FROM" and one blank: for "... SELECT FROM
                            ' orders" the box gets "orders".
                            at_pos = InStr(1, wo, "SELECT FROM", CompareMethod.Text)
                            If at_pos > 0 Then
                                Dim xto As String
                                xto = Mid(wo, at_pos + 12)
                                MsgBox(using1S(lg(19), xto), MsgBoxStyle.Exclamation, vbNullString)
                            Else
                                Beep()
                                MsgBox(cmd & vbCrLf & vbCrLf & wo, MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, "ELS (SQL-EXEC)")
                            End If
                        End If
                    Case Else
                        Beep()
                        If startdb Then
                            wo = wo & vbCrLf & lg(20)
                            MsgBox(wo, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation)
                        Else
                            MsgBox(cmd & vbCrLf & vbCrLf & wo, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                        End If

                End Select
            End If
        Else
            SendWsqlExec = True
        End If
    End Function
    '-Set Connection
    Function SetConnection(ByVal ConName As String) As Boolean
        Dim dummy1 As Integer
        Dim dummy2, ok As Boolean
        Dim wo As String
        ' With both ODBC flags, SET CONNECTION goes through the ODBC path. With DO_ODBC2 alone, no
        ' statement is sent and only the connection named "destCon" takes the ODBC path. Otherwise
        ' the native path runs with the no-active-database error accepted.
        If DO_ODBC2 Then
            If DO_ODBC1 Then
                IsODBCCon = True
                wo = "SET CONNECTION " & ConName
                ok = SendWsqlExec2(wo, dummy1, IGNORE_NOTHING, dummy2)
            Else
                IsODBCCon = (ConName = "destCon")
                ok = True
            End If
        Else
            wo = "SET CONNECTION " & ConName
            ok = SendWsqlExec(wo, dummy1, IGNORE_NO_ACTIVE_DATABASE, dummy2)
        End If
        SetConnection = ok
    End Function


    Function Extract_Filename(ByVal f As String) As String
        'return Filename only
        Dim i As Integer
        If f = "" Then
            Extract_Filename = ""
            Exit Function
        End If
        ' Scans back to the last backslash: "C:\data\shop.db" gives "shop.db", no backslash
        ' returns the input, and a trailing backslash gives "".
        For i = Len(f) To 1 Step -1
            If Mid(f, i, 1) = "\" Then
                Extract_Filename = Mid(f, i + 1)
                Exit Function
            End If
        Next i
        Extract_Filename = f
    End Function

    Function Remove_Extension(ByVal f As String) As String
        'return FileName without Extensio
        Dim ext_pos As Integer
        ' Cuts at the first dot, so "shop.db" gives "shop" and "a.b.c" gives "a"; a dot in
        ' position 1 or no dot keeps the name whole, so ".profile" stays.
        ext_pos = InStr(1, f, ".", CompareMethod.Text)
        If ext_pos < 2 Then
            Remove_Extension = f
        Else
            Remove_Extension = Left(f, ext_pos - 1)
        End If
    End Function

    'Attach Dabase as User
    Function ConnectAsUser(ByVal DbServ As String, ByVal DbFile As String, ByVal ConName As String, ByVal ConNumber As Integer, _
    ByVal pn As String, ByVal pw As String) As Boolean
        InitSQL()
        ' Arms the one-shot flag so the START USING below gets the extra start hint in an error
        ' box.
        StartDatabase = True
        Dim ok As Boolean, xf, wo As String
        xf = Remove_Extension(Extract_Filename(DbFile))
        ' The database name is the file name without folder or extension. Embedded double quotes
        ' in user and password are doubled, so ab"c is sent as "ab""c".
        wo = "START USING DATABASE " & DbServ & ":" & xf & " as " & ConName & " user """ & Replace(pn, """", """""") & """ identified by """ & Replace(pw, """", """""") & """"
        ok = SendWsqlExec(wo, 0, IGNORE_NOTHING, 0)
        If Not ok Then Exit Function
        wo = "SET CONNECTION " & ConName
        ok = SendWsqlExec(wo, 0, IGNORE_NOTHING, 0)
        UserConnected(ConNumber) = True
        ConnectAsUser = True
    End Function

    Sub DisconnectUser(ByVal ConName As String, ByVal ConNumber As Integer)
        ' Does nothing for a slot that is not marked connected.
        If Not UserConnected(ConNumber) Then Exit Sub
        Dim ok As Boolean, wo As String
        wo = "STOP USING DATABASE " & ConName
        ok = SendWsqlExec(wo, 0, 0, 0)
        UserConnected(ConNumber) = False
    End Sub
    '-#########################################################################
    '-#########################################################################

    '-#########################################################################
    '-#########################################################################
    Function FetchSqlDb(ByVal maxdatalen As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, _
                        ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean


        Dim i, st As Integer
        Dim dlen As Short
        Dim s As String
        Dim resrow As New FixedLengthString(514)
        Dim cmd As String
        Dim ok As Boolean

        ' Clamps the field buffer to 32..8192, so 10000 becomes 8192 and 10 becomes 32; the ODBC
        ' path also gets the clamped value.
        If maxdatalen > 8192 Then
            maxdatalen = 8192
        ElseIf maxdatalen < 32 Then
            maxdatalen = 32
        End If

        If IsODBCCon Then
            FetchSqlDb = FetchSqlDb2(maxdatalen, anz, record, c, IgnoreRet, IgnoreRetDone, 0)
            Exit Function
        End If

        cmd = "FETCH " & cx(c)
        IsFetchCommand = True
        ok = SendWsqlExec(cmd, st, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        If Not ok Then Exit Function
        ' A nonzero status here was accepted by SendWsqlExec, yet the function still returns
        ' False. With IgnoreRet set to row-not-found only RowNotFound is set and no message
        ' appears, so the caller tells end-of-cursor apart through IgnoreRetDone.
        If st Then
            Select Case st
                Case IGNORE_ROWNOTFOUND
                    RowNotFound = True
                    If IgnoreRet <> IGNORE_ROWNOTFOUND Then
                        resrow.Value = " "
                        st = wsqllasterror(resrow.Value, 512)
                        s = LastPrepare(c) & vbCrLf & cmd & vbCrLf
                        s = s + using2S("SQL Error # : #", CStr(st), Remove0(resrow.Value))
                        Beep()
                        MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                    End If
                Case Else
                    resrow.Value = " "
                    st = wsqllasterror(resrow.Value, 512)
                    s = cmd & vbCrLf
                    s = s + using2S("SQL Error # : #", CStr(st), Remove0(resrow.Value))
                    Beep()
                    MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
            End Select
            Exit Function
        End If
        ' Fields 1..anz map to zero-based field numbers, so record must be dimensioned to at least
        ' anz. The buffer gets two spare characters beyond the size passed, and Remove0 strips the
        ' null padding.
        For i = 1 To anz
            s = New String(vbNullChar, maxdatalen + 4)

            st = wsqlgetfield(cx(c), i - 1, dlen, s, maxdatalen + 2)

            'CreateWsqlStmt--> Field length
            If st Then
                resrow.Value = " "
                st = wsqllasterror(resrow.Value, 512)
                s = "WSqlGetField()" & vbCrLf
                s = s + using2S("SQL Error # : #", CStr(st), Remove0(resrow.Value))
                Beep()
                MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                ' A field error ends the loop with False, and fields already read stay in record.
                Exit Function
            End If
            record(i) = Remove0(s)
        Next
        FetchSqlDb = True


    End Function
    '-#########################################################################
    '-#########################################################################

    Private Function SplitCreatorTname(ByRef xtable As String, ByRef creator As String, _
                ByRef tname As String) As Boolean
        'Extract Creator and Tablename (if Present)
        Dim i As Integer
        ' Splits at the first dot: "dba.orders" gives creator "dba" and table "orders". A leading
        ' dot or no dot returns False and leaves both outputs unchanged.
        i = InStr(1, xtable, ".", CompareMethod.Text)
        If i >= 2 Then
            creator = Mid(xtable, 1, i - 1)
            tname = Mid(xtable, i + 1)
            SplitCreatorTname = True
        End If
    End Function

    Function Table_Columns(ByVal xxTable As String, ByRef recfound As Integer, _
                            ByRef maxdatalen As Integer, _
                            ByRef ColName() As String, _
                            ByRef NullOk() As Boolean, _
                            ByRef ColType() As String) As Boolean
        '-Read all Table Columns of the Table $xxTable
        Dim resul As Boolean, isempty As Boolean, creator As String = ""
        Dim i, anz As Integer, anzExp As Integer
        Dim s2d(,) As String
        Dim xsearch As String, xfrom As String, xtable As String = ""
        'SYS.SYSCOLUMNS
        recfound = 0

        maxdatalen = 256


        xfrom = "SYS.SYSCOLUMNS"
        If SplitCreatorTname(xxTable, creator, xtable) Then
            ' Single quotes in the names are doubled so they stay inside the SQL literals.
            xsearch = " where creator='" & Replace(creator, "'", "''") & "' and tname='" & Replace(xtable, "'", "''") & "'"
        Else
            xsearch = " where tname='" & Replace(xxTable, "'", "''") & "'"
        End If
        anz = Get_Count(xfrom & xsearch, 0, resul, "")
        ' A True resul from the helper ends the function with False.
        If resul Then Exit Function
        ' When the table has no columns, the result is True with recfound 0 and the arrays
        ' untouched.
        If anz = 0 Then
            'No Records Found
            Table_Columns = True
            Exit Function
        End If

        ' Ordered by length descending, so the first row gives the longest column, which replaces
        ' the default of 256.
        maxdatalen = Get_Result(xfrom, "length", xsearch & " order by length desc", resul)
        If resul Then Exit Function

        anzExp = 3
        ' Arrays are sized to anz and filled from index 1.
        ReDim s2d(anz, anzExp)

        ReDim ColName(anz)
        ReDim NullOk(anz)
        ReDim ColType(anz)
        If Not ReadXRowsXFields(xfrom, "cname,nulls,coltype", xsearch, "order by colno", anzExp, anz, s2d, 0, recfound, isempty) Then
            ' On a read failure all output arrays are released and False is returned.
            ColName = Nothing
            NullOk = Nothing
            ColType = Nothing
            s2d = Nothing
            Exit Function
        End If
        For i = 1 To recfound
            ColName(i) = s2d(i, 1)
            ' A column allows nulls only when the nulls field is exactly "Y".
            NullOk(i) = s2d(i, 2) = "Y"
            ColType(i) = s2d(i, 3)
        Next

        s2d = Nothing
        Table_Columns = True
    End Function
    Function Commit() As Boolean
        Dim ok As Boolean, dummy As Integer, cmd As String
        cmd = "COMMIT"
        If IsODBCCon Then
            ' The result is True when the send call reports success; ok only receives the ignore
            ' flag.
            If SendWsqlExec2(cmd, dummy, IGNORE_NOTHING, ok) Then Commit = True
        Else
            If SendWsqlExec(cmd, dummy, IGNORE_NOTHING, ok) Then Commit = True
        End If
    End Function
    Function Rollback() As Boolean
        Dim ok As Boolean, dummy As Integer, cmd As String
        cmd = "ROLLBACK"
        If IsODBCCon Then
            If SendWsqlExec2(cmd, dummy, IGNORE_NOTHING, ok) Then Rollback = True
        Else
            If SendWsqlExec(cmd, dummy, IGNORE_NOTHING, ok) Then Rollback = True
        End If
    End Function
End Module
