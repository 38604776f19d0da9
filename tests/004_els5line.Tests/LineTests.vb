Imports Xunit
Imports els5line

' Runs on the MariaDB of db/setup.sh. It begins behind the line's elsline login (its password is
' hidden in the code) and the licence row: what MainInit sets, then the program's own Start_els5db
' and ConnectAsUser with the first admin of db/setup.sh; the rows it needs are its own (LfdNr 904xx).
Public Class LineTests

    Shared Sub New()
        AppDir = IO.Path.GetDirectoryName(GetType(onlineF).Assembly.Location) & "/"
        AppDir0 = AppDir
        ELS5_Inifile = AppDir & "els5.ini"
        LINE_Inifile = AppDir & "els5line.ini"
        AppTitle = "ELS5 LINE1"
        xLineNr = 1
        Assert.True(LoadTextFile(AppDir & "els5line.lg", "UK", MAX_SZ))
        TBL_KOMMANDO = lg(21)
        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"
        Assert.True(Start_els5db())
        Dim done As Boolean
        Assert.True(ConnectAsUser("admin", "els5admin", 0, done))
    End Sub

    Private Shared Function Count(ByVal where As String) As Integer
        Dim err As Boolean
        Count = Get_Count("quadalin.OnlineCmd", where, 0, err)
        Assert.False(err)
    End Function

    <Fact>
    Public Sub AnUnknownCommandIsReportedAndItsRowsDeleted()
        Dim done As Boolean
        Assert.True(SQL_ExecUpdateStatement("", "", "delete from quadalin.OnlineCmd where LfdNr between 90401 and 90499", 100, done, "", -1, True))
        Assert.True(SQL_ExecUpdateStatement("", "", "insert into quadalin.OnlineCmd (LfdNr, LineNr, Kommando, DeviceNr, StammNr, Prioritaet, Datum) values (90401, 1, 'QQ', 0, 0, 1, now())", 100, done, "", -1, True))
        Assert.Equal(1, Count("where LfdNr=90401"))
        Execute_OnlineCmd("90401", "", "QQ", 0, 0, "")
        Assert.Equal(0, Count("where LfdNr=90401"))
        Dim logged As Boolean
        Do While Global.els5line.My.MyProject.Forms.onlineF.DoTextList() : Loop
        logged = Global.els5line.My.MyProject.Forms.onlineF.txt1.Text.Contains("QQ")
        Assert.True(logged)
    End Sub

End Class
