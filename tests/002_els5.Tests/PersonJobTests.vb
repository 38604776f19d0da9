Imports System.Diagnostics
Imports Xunit

' The administration jobs through els5's own modules on the database, logged in as admin
' (db/setup.sh) behind the licence: the rights a licensed admin login gives are set as the load
' would set them. Numbers 955xx are this file's own.
<Collection("els5")>
Public Class PersonJobTests

    Private Shared Started As Boolean
    Private Shared Sub Login()
        ' The other test classes' settings and connections may stand: each sets its own.
        If Not Started Then
            Started = True
            els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "P"
            Dim restricted As Boolean
            Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        End If
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.ELS_VERSION = True
        els5.ELS_5.ELSLINE_ONLINE2 = True ' the licence's online line option
        els5.LINE1.LineArray = {0, 955} : els5.LINE1.xLineCount = 1 ' the lines the load reads
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
    End Sub

    ' A person with a key gets two device rights: both are stored, each queued for its device
    ' (OnlineCmd ZU) with the line's atom set, and the person reads back through VStamms as stammF reads it (select *).
    <Fact>
    Public Sub PersonWithKeyAndTwoRights_IsStoredQueuedAndReadBack()
        Login()
        Sql("delete from device_rechte where DeviceNr in (95501,95502); delete from onlinecmd where DeviceNr in (95501,95502);" &
            "delete from stamms where TransponderSNr='9550AA01'; delete from devices where DeviceNr in (95501,95502);" &
            "insert into devices (DeviceNr, DeviceTyp, LineNr, LeserNr, Beschreibung) values (95501,'11',955,'9551','Tuer 9551'),(95502,'11',955,'9552','Tuer 9552');")
        Dim atom As String = "LINE5_955_CHECKCMD" & vbNullChar
        Do While els5.DECLARES.GlobalFindAtom(atom) <> 0
            els5.DECLARES.GlobalDeleteAtom(els5.DECLARES.GlobalFindAtom(atom))
        Loop
        Dim nr As Integer, tSNr As String = "'9550AA01'", kbzr As String = "95501"
        Assert.True(els5.STAMM1.Insert_Stamm_Dummy(255, "00", "'00'", tSNr, "Brandt", "Ida", "", "", "", kbzr, "ADMIN", 0, nr, True))
        Dim ins, upd As Boolean
        Assert.True(els5.STAMM1.Insert_Device_Rechte(nr, 95501, 1, "ADMIN", 0, True, False, True, True, ins, upd))
        Assert.True(els5.STAMM1.Insert_Device_Rechte(nr, 95502, 2, "ADMIN", 0, True, False, True, True, ins, upd))
        Assert.Equal("95501 1" & vbLf & "95502 2", Sql("select DeviceNr, ZeitzonenNr from device_rechte where StammNr=" & nr & " order by 1;").Replace(vbTab, " "))
        Assert.Equal("ZU 95501" & vbLf & "ZU 95502", Sql("select Kommando, DeviceNr from onlinecmd where StammNr=" & nr & " order by DeviceNr;").Replace(vbTab, " "))
        Assert.NotEqual(0, CInt(els5.DECLARES.GlobalFindAtom(atom)))
        Dim st(1, 39) As String, n As Integer
        Assert.True(els5.ELS_5.ReadXRowsXFields("quadalin.VStamms", "*", "where StammNr=" & nr, "", 39, 1, st, 100, n))
        Assert.Equal(1, n)
        Assert.Equal({"00", "00", "9550AA01", "95501", "Brandt", "Ida", "0"}, {st(1, 2), st(1, 4), st(1, 5), st(1, 7), st(1, 8), st(1, 9), st(1, 21)})
        Assert.Equal("255", st(1, 26))
        Assert.Equal("ADMIN", st(1, 38))
    End Sub

    ' A new time zone: the dummy row that the New command inserts, with its day intervals.
    <Fact>
    Public Sub TimeZone_IsInserted()
        Login()
        Sql("delete from zeitzonen where ZeitzonenNr=955;")
        Assert.True(els5.ZEITZONE1.Insert_Zeitzone_Dummy(955, "ADMIN", True))
        Assert.Equal("955 " & String.Concat(Enumerable.Repeat("00002359" & New String("0"c, 16), 7)),
                     Sql("select ZeitzonenNr, ZeitenString from zeitzonen where ZeitzonenNr=955;").Replace(vbTab, " "))
    End Sub

End Class
