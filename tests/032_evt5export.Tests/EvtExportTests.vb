Imports System.Data.Odbc
Imports System.Windows.Forms
Imports Xunit
Imports evt5export

' Runs on the MariaDB of db/setup.sh (ELS database and archive evt5). It begins behind MainInit's
' atom and licence checks: what MainInit sets, then the program's own Start_els5db and
' ConnectAsQuadalin; its events are its own (LfdNr 9700001-9700099).
Public Class EvtExportTests

    Private Shared Function Sql(ByVal dsn As String, ByVal cmd As String) As Object
        Using c As New OdbcConnection("DSN=" & dsn & ";UID=appadmin;PWD=")
            c.Open()
            Return New OdbcCommand(cmd, c).ExecuteScalar()
        End Using
    End Function

    Private Shared Sub AddEvent(ByVal nr As Integer, ByVal daysAgo As Integer, Optional ByVal logNr As Integer = 0)
        Sql("ELSSRV-els5", "insert into quadalin.Ereignisse (LfdNr, SystemDatum, EreignisDatum, EreignisNr, EreignisLogNr, DeviceNr, DeviceTyp, " &
            "DeviceSerienNr, LeserNr, DeviceDesc, StammNr, TransponderTyp, TransponderSNr, KartenNr, EreignisInfoNr, ZE_Buchung, MandantNr) values (" &
            nr & ", now() - interval " & daysAgo & " day, now() - interval " & daysAgo & " day, 297, " & logNr & ", 0, '', '', '', 'Tuer', 0, '', '', '1234', 0, 0, 0)")
    End Sub

    ' 10 events 100 days old, one of a group that is off, two newer ones; the archive limit 5.
    ' At the limit the export ends with the day it is in, the full archive file is renamed after its
    ' first day and a copy of the template takes its place; the next start's connect finds a new,
    ' empty archive, and the full one keeps its events with its file (on MariaDB in the database
    ' evt5_<file name>). The program runs once a process, as it is started.
    <Fact>
    Public Sub AutoModeMovesTheOldEventsIntoTheArchiveWhichRollsOverAtItsLimit()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "evt5test") & "/"
        Dim full As String = Format(Now.AddDays(-100), "yyyyMMdd") & "-evt5"
        If IO.Directory.Exists(dir) Then IO.Directory.Delete(dir, True)
        IO.Directory.CreateDirectory(dir)
        AppDir = IO.Path.GetDirectoryName(GetType(evtexportF).Assembly.Location) & "/"
        IO.File.Copy(AppDir & "evt5.db0", dir & "evt5.db", True)
        ELS5_IniFile = AppDir & "els5.ini"
        AppTitle = "EVTEXPORT"
        Assert.True(LoadTextFile(AppDir & "evt5-export.lg", "UK", MAX_SZ))
        xLG_PG = 2
        AppTitle = "ELS5 " & lg(1)
        bediener = "ADMIN"
        DO_AUTOMODE = True
        Assert.True(Start_els5db())
        Assert.True(ConnectAsQuadalin())

        Sql("ELSSRV-els5", "delete from quadalin.Ereignisse where LfdNr between 9700001 and 9700099")
        Sql("ELSSRV-els5", "replace into quadalin.Ereignis_Nummern (EreignisNr, Beschreibung_1, Beschreibung_2, EreignisLogNr, LetzteAenderung_am) values (297, 'Tuer offen', 'Door open', 0, now())")
        Sql("ELSSRV-els5", "update quadalin.ELS_VarConfig set C5 = '" & dir & "', S2 = 1, I5 = 5, C4 = null")
        Sql("ELSSRV-evt5", "drop database if exists `evt5_" & full & "`")
        For Each t In {"ereignisse", "ereignis_info_devices", "ereignis_infos", "devices", "mandanten", "evt_config"}
            Sql("ELSSRV-evt5", "delete from " & t)
        Next
        For i = 1 To 10
            AddEvent(9700000 + i, 100)
        Next
        AddEvent(9700011, 100, 3)   ' event group 4, off by default: leaves the source, not archived
        AddEvent(9700012, 10)
        AddEvent(9700013, 0)

        Dim f As New evtexportF
        f.Show()
        Dim t0 = Now
        Do While Not f.IsDisposed AndAlso Now < t0.AddSeconds(60)
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(f.IsDisposed)
        Assert.Equal(0, CInt(Sql("ELSSRV-els5", "select count(*) from quadalin.Ereignisse where LfdNr between 9700001 and 9700011")))
        Assert.Equal(2, CInt(Sql("ELSSRV-els5", "select count(*) from quadalin.Ereignisse where LfdNr in (9700012, 9700013)")))
        Assert.True(IO.File.Exists(dir & full & ".db"))
        Assert.Equal(IO.File.ReadAllBytes(AppDir & "evt5.db0"), IO.File.ReadAllBytes(dir & "evt5.db"))

        ' the next start's connect to the archive, as cmdOk_Click makes it
        Dim archive As New sqlany4
        archive.Connect("""evt5db:" & dir & "evt5.db""", "evt5Next", "appadmin", "")
        archive.Disconnect("evt5Next")
        Assert.Equal(0, CInt(Sql("ELSSRV-evt5", "select count(*) from ereignisse")))
        Dim old As String = "`evt5_" & full & "`."
        Assert.Equal(10, CInt(Sql("ELSSRV-evt5", "select count(*) from " & old & "ereignisse where LfdNr between 9700001 and 9700010 and KartenNr = '1234'")))
        Assert.Equal(0, CInt(Sql("ELSSRV-evt5", "select count(*) from " & old & "ereignisse where LfdNr > 9700010")))
        Assert.Equal(10, CInt(Sql("ELSSRV-evt5", "select EreigCnt from " & old & "evt_config")))
    End Sub

    ' sqlany4 counts a table's columns from its first row; an empty table has none to read them from.
    <Fact>
    Public Sub ColumnCountCountsTheColumnsOfAnEmptyTableAndOfAFilledOne()
        AppDir = IO.Path.GetDirectoryName(GetType(evtexportF).Assembly.Location) & "/"
        ELS5_IniFile = AppDir & "els5.ini"
        DO_AUTOMODE = True
        Assert.True(Start_els5db())
        Assert.True(ConnectAsQuadalin())
        Try
            Sql("ELSSRV-els5", "create table if not exists quadalin.ColCountTest (Nr int primary key, Name varchar(40), Stamp datetime)")
            Sql("ELSSRV-els5", "delete from quadalin.ColCountTest")
            Dim db As New sqlany4
            Assert.Equal(3, db.ColumnCount("quadalin.ColCountTest"))
            Sql("ELSSRV-els5", "insert into quadalin.ColCountTest (Nr, Name) values (1, 'eins')")
            Assert.Equal(3, db.ColumnCount("quadalin.ColCountTest"))
        Finally
            DisconnectQuadalin()
        End Try
    End Sub

End Class
