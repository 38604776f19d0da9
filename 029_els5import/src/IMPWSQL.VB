Option Explicit On
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports hli2odbc4.API_ODBC
Module IMPWSQL

#Region "SQLERRM"

    Public Const IGNORE_NOTHING As Integer = 0
    Public Const IGNORE_ROWNOTFOUND As Integer = 100
    Public Const IGNORE_NO_ACTIVE_DATABASE As Integer = -76
    Public Const IGNORE_INVALID_LOGIN As Integer = -103
    Public Const IGNORE_ITEM_EXISTS As Integer = -110
    Public Const IGNORE_HASGRANT_PERMISSION As Integer = -120
    Public Const IGNORE_NO_PERMISSION As Integer = -121
    Public Const IGNORE_TABLE_NOT_FOUND As Integer = -141
    Public Const IGNORE_COLUMN_NOT_FOUND As Integer = -143
    Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
    Public Const IGNORE_UNIQUE_ERROR As Integer = -196
    Public Const IGNORE_REFERENZ_ERROR As Integer = -198

    Public Const SQLE_COLUMN_CANNOT_BE_NULL As Integer = -195

    Public Const DBENGINE_NOT_RUNNING As Integer = -100
    Public Const INVALID_LOGIN As Integer = -103
    Public Const NO_PERMISSION As Integer = -121
    Public Const UNKNOWN_FUNCTION As Integer = -148

#End Region

    Public UserConnected(1) As Boolean
    Public IsODBCCon As Boolean

    Private LastPrepare(2) As String
    Private LastSqlError As Integer

    Private cx(2) As String

    Private RowNotFound As Boolean
    Private IsFetchCommand As Boolean
    Private IsActionCommand As Boolean
    Private NoPermission As Boolean

    Private StartDatabase As Boolean

    Public Sub InitSQL()

        Dim conix As Integer

        For conix = 1 To 2
            cx(conix) = using1I("C#", conix)
        Next

    End Sub

    Public Function Remove0(ByVal cstring As String) As String
        Dim abortText As String

        abortText = Chr(0)

        Dim k As Integer

        k = InStr(1, cstring, abortText, CompareMethod.Text)
        If k > 0 Then
            If k = 1 Then
                Remove0 = ""
            Else
                Remove0 = Mid(cstring, 1, k - 1)
            End If
        Else
            Remove0 = RTrim(cstring)
        End If

    End Function

    Public Function CheckSql(ByVal s1 As String) As String

        Dim s2 As String
        s2 = Trim(s1)

        Dim s3 As String
        Dim i As Integer
        For i = 1 To Len(s2)
            s3 = Mid(s2, i, 1)
            If s3 = "'" Then
                Mid(s2, i, 1) = "´"
            End If
        Next i

        CheckSql = s2

    End Function

    Public Function SendWsqlExec _
            (ByVal cmd As String, _
            ByRef ret As Integer, _
            ByVal IgnoreRet As Integer, _
            ByRef IgnoreRetDone As Boolean _
            ) As Boolean

        Static wsqlerr As New VB6.FixedLengthString(514)

        If IsODBCCon Then
            SendWsqlExec = SendWsqlExec2(cmd, ret, IgnoreRet, IgnoreRetDone)
            Exit Function
        End If

        Dim startDb As Boolean
        Dim em1, em2 As String
        Dim ix As Integer

        If StartDatabase Then
            startDb = True
            StartDatabase = False
        End If
        IgnoreRetDone = False
        NoPermission = False

        Select Case IgnoreRet
            Case 1 To 2
                LastPrepare(IgnoreRet) = cmd
                IgnoreRet = 0
            Case Else
        End Select

        If RunAsThread Then
            ret = wsqlexecX(cmd)
        Else
            ret = wsqlexec(cmd)
        End If
        LastSqlError = ret

        If ret = 0 Then
            SendWsqlExec = True
            Exit Function
        End If

        If ret = IgnoreRet Then
            IgnoreRetDone = True
            SendWsqlExec = True
            Exit Function
        End If

        If IgnoreRet = IGNORE_PRIMARYKEY_ERROR AndAlso _
                (ret = IGNORE_UNIQUE_ERROR OrElse _
               ret = IGNORE_FOREIGNKEY_ERROR) Then
            IgnoreRetDone = True
            SendWsqlExec = True
            Exit Function
        End If

        If ret = IGNORE_ROWNOTFOUND AndAlso _
                IsFetchCommand Then
            SendWsqlExec = True
            Exit Function
        End If

        wsqlerr.Value = " "
        ret = wsqllasterror(wsqlerr.Value, 512)
        em1 = using2S("SQL Error # : #", CStr(ret), Remove0(wsqlerr.Value))

        Select Case ret

            Case NO_PERMISSION
                If IsActionCommand Then
                    NoPermission = True
                    Exit Function
                Else
                    ix = InStr(1, em1, ("SELECT FROM"), CompareMethod.Text)
                    If ix > 0 Then
                        em2 = Mid(em1, ix + 12)
                        MsgBox(using1S(lg(19), em2), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
                    Beep()
                    MsgBox((cmd & vbCrLf & vbCrLf & em1), MsgBoxStyle.Exclamation, _
                        "ELS (SQL-EXEC)")
                    Exit Function
                End If

            Case INVALID_LOGIN

                em1 = lg(17) & vbCrLf
                em1 = em1 & lg(18)
                Beep()
                MsgBox(em1, MsgBoxStyle.Information, "ELS (SQL-EXEC)")

            Case DBENGINE_NOT_RUNNING

                If Not (UserConnected(0) Or UserConnected(1)) Then Exit Function

                UserConnected(0) = False
                UserConnected(1) = False
                em1 = lg(15) & vbCrLf
                em1 = em1 & lg(16)
                Beep()
                MsgBox(em1, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")

            Case Else
                Beep()
                If startDb Then
                    em1 = em1 & vbCrLf & lg(20)
                    MsgBox(em1, MsgBoxStyle.Exclamation)
                Else
                    MsgBox((cmd & vbCrLf & vbCrLf & em1), MsgBoxStyle.Exclamation, _
                        "ELS (SQL-EXEC)")
                End If

        End Select

    End Function

    Public Function SetConnection(ByVal ConName As String) As Boolean

        If DO_ODBC2 Then
            If DO_ODBC1 Then
                IsODBCCon = True
                SetConnection = SendWsqlExec2(("SET CONNECTION " & ConName), 0, 0, False)
            Else
                IsODBCCon = (ConName = "destCon")
                SetConnection = True
            End If
            Exit Function
        End If

        SetConnection = SendWsqlExec( _
            ("SET CONNECTION " & ConName), _
            0, IGNORE_NO_ACTIVE_DATABASE, False _
            )

    End Function

    Public Function Extract_Filename(ByVal f As String) As String

        If f = "" Then
            Extract_Filename = ""
            Exit Function
        End If

        Dim strFilename As String
        Dim i As Integer

        For i = Len(f) To 1 Step -1
            strFilename = Mid(f, i, 1)
            If strFilename = "\" Then
                Extract_Filename = Mid(f, i + 1)
                Exit Function
            End If
        Next

        Extract_Filename = f

    End Function

    Public Function Remove_Extension(ByVal f As String) As String

        Dim k As Integer

        k = InStr(1, f, ".", CompareMethod.Text)
        If k < 2 Then
            Remove_Extension = f
        Else
            Remove_Extension = Microsoft.VisualBasic.Left(f, k - 1)
        End If

    End Function

    Public Function ConnectAsUser _
            (ByVal DbServ As String, _
            ByVal DbFile As String, _
            ByVal ConName As String, _
            ByVal ConNumber As Integer, _
            ByVal pn As String, ByVal pw As String _
            ) As Boolean

        InitSQL()

        StartDatabase = True

        Dim sDb As String
        sDb = Remove_Extension(Extract_Filename(DbFile))

        If SendWsqlExec( _
                "START USING DATABASE " & DbServ & ":" & sDb & _
                " as " & ConName & _
                " user """ & Replace(pn, """", """""") & """ identified by """ & Replace(pw, """", """""") & """", _
                0, 0, False _
                ) Then
            SendWsqlExec("SET CONNECTION " & ConName, 0, 0, False)
            UserConnected(ConNumber) = True
            ConnectAsUser = True
        End If

    End Function

    Public Sub DisconnectUser(ByVal ConName As String, ByVal ConNumber As Integer)
        If UserConnected(ConNumber) Then
            SendWsqlExec( _
                "STOP USING DATABASE " & ConName, 0, 0, False)
            UserConnected(ConNumber) = False
        End If
    End Sub

    Public Function FetchSqlDb _
            (ByVal maxdatalen As Integer, ByVal anz As Integer, _
            ByRef record() As String, ByVal c As Integer, _
            ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean _
            ) As Boolean

        Dim sqlerr As New VB6.FixedLengthString(514)
        Dim cmd As String
        Dim fetched As String
        Dim ret, i As Integer
        Dim pField As Short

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
        If Not SendWsqlExec(cmd, ret, IgnoreRet, IgnoreRetDone) Then
            IsFetchCommand = False
            Exit Function
        End If
        IsFetchCommand = False

        If ret <> 0 Then

            If ret = IGNORE_ROWNOTFOUND Then

                RowNotFound = True
                If IgnoreRet <> IGNORE_ROWNOTFOUND Then
                    sqlerr.Value = " "
                    ret = wsqllasterror(sqlerr.Value, 512)
                    cmd = LastPrepare(c) & vbCrLf & (cmd & vbCrLf) & using2S("SQL Error # : #", CStr(ret), Remove0(sqlerr.Value))
                    Beep()
                    MsgBox(cmd, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                End If

            Else

                sqlerr.Value = " "
                ret = wsqllasterror(sqlerr.Value, 512)
                cmd = (cmd & vbCrLf) & using2S("SQL Error # : #", CStr(ret), Remove0(sqlerr.Value))
                Beep()
                MsgBox(cmd, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")

            End If

            Exit Function

        End If

        For i = 1 To anz
            fetched = New String(Chr(0), maxdatalen + 4)
            ret = wsqlgetfield(cx(c), i - 1, pField, fetched, maxdatalen + 2)
            If ret <> 0 Then

                sqlerr.Value = " "
                ret = wsqllasterror(sqlerr.Value, 512)
                cmd = "WSqlGetField()" & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(sqlerr.Value))
                Beep()
                MsgBox(cmd, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")

                Exit Function

            End If
            record(i) = Remove0(fetched)
        Next

        FetchSqlDb = True

    End Function

    Private Function SplitCreatorTname _
            (ByRef xtable As String, ByRef creator As String, ByRef tname As String) As Boolean

        Dim ix As Integer

        ix = InStr(1, xtable, ".", CompareMethod.Text)
        If ix < 2 Then Exit Function

        creator = Mid(xtable, 1, ix - 1)
        tname = Mid(xtable, ix + 1)
        SplitCreatorTname = True

    End Function

    Public Function Table_Columns _
        (ByVal xxTable As String, _
        ByRef recfound As Integer, _
        ByRef maxdatalen As Integer, _
        ByRef ColName() As String, _
        ByRef NullOk() As Boolean, _
        ByRef ColType() As String) As Boolean

        Dim r As Integer
        Dim rows(,) As String
        Dim xTable, wc As String
        Dim di, dt As String
        Dim maxfieldcount, maxrecords As Integer
        Dim iret As Boolean

        di = ""
        dt = ""
        recfound = 0
        maxdatalen = 256

        xTable = "SYS.SYSCOLUMNS"

        If SplitCreatorTname(xxTable, di, dt) Then
            wc = " where creator='" & Replace(di, "'", "''") & "' and tname='" & Replace(dt, "'", "''") & "'"
        Else
            wc = " where tname='" & Replace(xxTable, "'", "''") & "'"
        End If

        maxrecords = Get_Count(xTable & wc, 0, iret, "")
        If iret Then Exit Function

        If maxrecords = 0 Then
            Table_Columns = True
            Exit Function
        End If

        maxdatalen = Get_Result(xTable, "length", (wc & " order by length desc"), iret)
        If iret Then Exit Function

        maxfieldcount = 3
        ReDim rows(maxrecords, maxfieldcount)
        ReDim ColName(maxrecords)
        ReDim NullOk(maxrecords)
        ReDim ColType(maxrecords)

        If Not ReadXRowsXFields _
                (xTable, _
                "cname,nulls,coltype", _
                wc, _
                "order by colno", _
                maxfieldcount, _
                maxrecords, _
                rows, _
                IGNORE_NOTHING, _
                recfound, _
                False) Then
            ColName = Nothing
            NullOk = Nothing
            ColType = Nothing
            rows = Nothing
            Exit Function
        End If

        For r = 1 To recfound
            ColName(r) = rows(r, 1)
            NullOk(r) = (rows(r, 2) = "Y")
            ColType(r) = rows(r, 3)
        Next

        rows = Nothing
        Table_Columns = True

    End Function

    Public Function Commit() As Boolean

        Dim ret As Integer
        Dim cmd As String
        cmd = "COMMIT"

        If IsODBCCon Then
            If Not SendWsqlExec2(cmd, ret, 0, False) Then Exit Function
        Else
            If Not SendWsqlExec(cmd, ret, 0, False) Then Exit Function
        End If

        Commit = True

    End Function

    Public Function Rollback() As Boolean

        Dim ret As Integer
        Dim cmd As String

        cmd = "ROLLBACK"
        If IsODBCCon Then
            If Not SendWsqlExec2(cmd, ret, 0, False) Then Exit Function
        Else
            If Not SendWsqlExec(cmd, ret, 0, False) Then Exit Function
        End If

        Rollback = True

    End Function 'Rollback

End Module 'IMPWSQL
