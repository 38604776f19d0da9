Imports Xunit

' Runs on the MariaDB that db/setup.sh starts, through the DSN ELSSRV-els5 and its first user.
Public Class DatabaseTests

    Private Const StartDb As String = "START USING DATABASE ELSSRV:els5 AS TestCon USER ""ADMIN"" IDENTIFIED BY ""els5admin"""

    Private Function Connect() As hli2odbc4.HLIFCT4
        Dim hli As New hli2odbc4.HLIFCT4
        hli.Set_ODBC_Mode(True, False, False)
        Assert.Equal(0, hli.wsqlexec(StartDb))
        Assert.Equal(0, hli.wsqlexec("EXECUTE IMMEDIATE create table if not exists quadalin.HliTest (Nr int primary key, Name varchar(40), Stamp datetime)"))
        Return hli
    End Function

    Private Function Field(hli As hli2odbc4.HLIFCT4, cursor As String, index As Integer) As String
        Dim ind As Short
        Dim buf As String = Space(64)
        Assert.Equal(0, hli.wsqlgetfield(cursor, index, ind, buf, 64))
        Return Left(buf, InStr(buf, Chr(0)) - 1)
    End Function

    <Fact>
    Public Sub InsertedRowIsFetchedThroughCursor()
        Dim hli = Connect()
        Assert.Equal(0, hli.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.HliTest (Nr, Name) values (101, 'Müller')"))
        Assert.Equal(0, hli.wsqlexec("PREPARE S1 FROM SELECT Nr, Name FROM quadalin.HliTest where Nr = 101"))
        Assert.Equal(0, hli.wsqlexec("DECLARE C1 CURSOR FOR S1"))
        Assert.Equal(0, hli.wsqlexec("OPEN C1"))
        Assert.Equal(0, hli.wsqlexec("FETCH C1"))
        Assert.Equal("101", Field(hli, "C1", 0))
        Assert.Equal("Müller", Field(hli, "C1", 1))
        Assert.Equal(100, hli.wsqlexec("FETCH C1"))
        Assert.Equal(0, hli.wsqlexec("CLOSE C1"))
        Assert.Equal(0, hli.wsqlexec("DROP STATEMENT S1"))
        Assert.Equal(0, hli.wsqlexec("ROLLBACK"))
        Assert.Equal(0, hli.wsqlexec("STOP USING DATABASE TestCon"))
    End Sub

    <Fact>
    Public Sub OneColumnC3CursorFetchesOnAfterAnotherStatementIsDropped()
        Dim hli = Connect()
        Assert.Equal(0, hli.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.HliTest (Nr, Name) values (105, 'e'), (106, 'f')"))
        Assert.Equal(0, hli.wsqlexec("PREPARE S3 FROM SELECT Name FROM quadalin.HliTest where Nr in (105, 106) order by Nr"))
        Assert.Equal(0, hli.wsqlexec("DECLARE C3 CURSOR FOR S3"))
        Assert.Equal(0, hli.wsqlexec("OPEN C3"))
        Assert.Equal(0, hli.wsqlexec("FETCH C3"))
        Assert.Equal("e", Field(hli, "C3", 0))
        Assert.Equal(0, hli.wsqlexec("PREPARE S1 FROM SELECT Nr, Name FROM quadalin.HliTest where Nr = 105"))
        Assert.Equal(0, hli.wsqlexec("DECLARE C1 CURSOR FOR S1"))
        Assert.Equal(0, hli.wsqlexec("OPEN C1"))
        Assert.Equal(0, hli.wsqlexec("FETCH C1"))
        Assert.Equal(0, hli.wsqlexec("CLOSE C1"))
        Assert.Equal(0, hli.wsqlexec("DROP STATEMENT S1"))
        Assert.Equal(0, hli.wsqlexec("FETCH C3"))
        Assert.Equal("f", Field(hli, "C3", 0))
        hli.wsqlexec("ROLLBACK")
        hli.QueryUnload()
    End Sub

    <Fact>
    Public Sub DuplicateKeyGivesMinus193()
        Dim hli = Connect()
        Assert.Equal(0, hli.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.HliTest (Nr, Name) values (102, 'a')"))
        Assert.Equal(-193, hli.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.HliTest (Nr, Name) values (102, 'b')"))
        Dim msg As String = ""
        Assert.Equal(-193, hli.wsqllasterror(msg, 1024))
        Assert.Contains("23000", msg)
        hli.wsqlexec("ROLLBACK")
        hli.QueryUnload()
    End Sub

    <Fact>
    Public Sub NowAndSelectFirstRun()
        Dim hli = Connect()
        Assert.Equal(0, hli.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.HliTest (Nr, Name, Stamp) values (104, 'd', now(*))"))
        Assert.Equal(0, hli.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.HliTest (Nr, Name, Stamp) values (103, 'c', now(*))"))
        Assert.Equal(0, hli.wsqlexec("PREPARE S2 FROM SELECT FIRST 1 Name, date(Stamp) FROM quadalin.HliTest where Nr > 102 and Stamp <= now(*) order by Nr"))
        Assert.Equal(0, hli.wsqlexec("DECLARE C2 CURSOR FOR S2"))
        Assert.Equal(0, hli.wsqlexec("OPEN C2"))
        Assert.Equal(0, hli.wsqlexec("FETCH C2"))
        Assert.Equal("c", Field(hli, "C2", 0))
        Assert.Equal(Today.ToString("yyyy-MM-dd"), Field(hli, "C2", 1))
        Assert.Equal(100, hli.wsqlexec("FETCH C2"))
        hli.wsqlexec("ROLLBACK")
        hli.QueryUnload()
    End Sub

    <Fact>
    Public Sub WrongPasswordGivesMinus103()
        Dim hli As New hli2odbc4.HLIFCT4
        hli.Set_ODBC_Mode(True, False, False)
        Assert.Equal(-103, hli.wsqlexec(Replace(StartDb, "els5admin", "wrong")))
    End Sub

    <Fact>
    Public Sub OdbcfctReadsRowsOfASelect()
        Dim db As New torrarix.odbcfct
        Assert.True(db.ODBC_Connect("ELSSRV-els5", "ADMIN", "els5admin"))
        Assert.True(db.ODBC_ExecXStmt("create", "create table if not exists quadalin.OdbcTest (Nr int primary key, Name varchar(40))"))
        Assert.True(db.ODBC_ExecXStmt("delete", "delete from quadalin.OdbcTest"))
        Assert.True(db.ODBC_ExecXStmt("insert", "insert into quadalin.OdbcTest values (1, 'eins'), (2, 'zwei')"))
        Dim rows(10, 2) As String
        Dim cols As Short
        Dim truncated As Boolean
        Assert.Equal(2, db.HandleSQLExec(0, "select Nr, Name from quadalin.OdbcTest order by Nr", 10, 2, rows, cols, truncated))
        Assert.Equal(2, cols)
        Assert.EndsWith("Name", rows(0, 2))
        Assert.Equal("2", rows(2, 1))
        Assert.Equal("zwei", rows(2, 2))
        db.ODBC_Rollback("test")
        db.ODBC_Disconnect()
    End Sub
End Class
