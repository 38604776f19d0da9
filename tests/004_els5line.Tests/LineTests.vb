Imports Xunit
Imports els5line

' Runs on the MariaDB of db/setup.sh and the device stand-in (stubs/devices). It begins behind the
' licence row (Get_ELS_Config): what MainInit sets, then the program's own Start_els5db and
' ConnectAsELSline, what a plain ELS licence sets, and the rest of onlineF's start for line 9,
' whose two locks (DeviceNr 90401, 90402) are the stand-in's; the rows it needs are its own.
Public Class LineTests

    Private Shared ReadOnly Port As Integer

    Shared Sub New()
        AppDir = IO.Path.GetDirectoryName(GetType(onlineF).Assembly.Location) & "/"
        AppDir0 = AppDir
        ELS5_Inifile = AppDir & "els5.ini"
        LINE_Inifile = AppDir & "els5line.ini"
        AppTitle = "ELS5 LINE9"
        xLineNr = 9
        Assert.True(LoadTextFile(AppDir & "els5line.lg", "UK", MAX_SZ))
        xLG_PG = 2 : xLG_DB = xLG_PG
        TBL_KOMMANDO = lg(21)
        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"
        Assert.True(Start_els5db())
        Assert.True(ConnectAsELSline(DB_CONNECTION))
        ELS_VERSION = True : XXX_ELS_DEVICES = True : MAX_LESER = 50
        Port = devices.NetManager.Start({"0", "11:00904001", "11:00904002"})
        Exec("delete from quadalin.Devices where DeviceNr between 90401 and 90499")
        Exec("delete from quadalin.Ereignisse where DeviceNr between 90401 and 90499")
        Exec("delete from quadalin.Lines where LineNr=9")
        Exec("insert into quadalin.Lines (LineNr, Beschreibung) values (9, 'Line 9')")
        For i As Integer = 1 To 2
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, SP_EreigLogs, SP_Ereignis) values (" &
                 (90400 + i) & ", '11', '0090400" & i & "', 'L" & i & "', '127.0.0.1', " & Port & ", 'Lock " & i & "', 9, 1, repeat('1', 16), repeat('1', 255))")
        Next
        Dim err As Boolean
        Assert.True(Get_DB_I8_VERSION(err) AndAlso Create_DalvoBex() AndAlso Create_DomCom5e())
        Read_Lines(True, err)
        Assert.False(err)
        Assert.True(Get_ThisLineNr() AndAlso Check_PSrvPortDb() AndAlso Check_IPAddr2() AndAlso Read_Devices(0, "") AndAlso Read_EventDesc())
        Assert.Equal(2, ActiveDevices)
    End Sub

    Private Shared Sub Exec(ByVal sql As String)
        Dim done As Boolean
        Assert.True(SQL_ExecUpdateStatement("", "", sql, 100, done, "", -1, True))
    End Sub

    Private Shared Function Count(ByVal tbl As String, ByVal where As String) As Integer
        Dim err As Boolean
        Count = Get_Count(tbl, where, 0, err)
        Assert.False(err)
    End Function

    Private Shared Function Log() As String
        Do While Global.els5line.My.MyProject.Forms.onlineF.DoTextList() : Loop
        Return Global.els5line.My.MyProject.Forms.onlineF.txt1.Text
    End Function

    <Fact>
    Public Sub AnUnknownCommandIsReportedAndItsRowsDeleted()
        Exec("delete from quadalin.OnlineCmd where LfdNr between 90401 and 90499")
        Exec("insert into quadalin.OnlineCmd (LfdNr, LineNr, Kommando, DeviceNr, StammNr, Prioritaet, Datum) values (90401, 9, 'QQ', 0, 0, 1, now())")
        Assert.Equal(1, Count("quadalin.OnlineCmd", "where LfdNr=90401"))
        Execute_OnlineCmd("90401", "", "QQ", 0, 0, "")
        Assert.Equal(0, Count("quadalin.OnlineCmd", "where LfdNr=90401"))
        Assert.Contains("QQ", Log())
    End Sub

    ' One pass of DoMainLoop over the line (with the date that onlineF's timer keeps): the status
    ' poll of each device flags the events waiting, and the event read stores them.
    <Fact>
    Public Sub APollingPassStoresTheEventsOfBothDevices()
        devices.NetManager.Find(&H11, &H904001).Present(1, &H904101)
        devices.NetManager.Find(&H11, &H904002).Present(1, &H904102)
        xActualDate = CInt(Format(Now, "yyyyMMdd"))
        For i As Integer = 1 To ActiveDevices
            Send_Status_Command(xDevice(i))
        Next
        Read_Events_All()
        Assert.Equal(1, Count("quadalin.Ereignisse", "where DeviceNr=90401"))
        Assert.Equal(1, Count("quadalin.Ereignisse", "where DeviceNr=90402"))
    End Sub

    ' els5 queues a time zone (ZE) for one lock and a key whose validity begins (GU, G+) for the
    ' whole line: the lock with the right gets the zone and the key, the other lock neither, and
    ' both rows are deleted.
    <Fact>
    Public Sub ZoneAndRightsReachTheDevice()
        Exec("delete from quadalin.OnlineCmd where LfdNr between 90401 and 90499")
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=27")
        Exec("delete from quadalin.Stamms where StammNr=90401")
        Exec("delete from quadalin.Device_Rechte where StammNr=90401")
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, ZeitenString) values (27, '" & Replace(Space(7), " ", "073017450000000000000000") & "')")
        Exec("insert into quadalin.Stamms (StammNr, TransponderTyp, TransponderSNr, gesperrt, Gueltig_von, Gueltig_bis) values (90401, '01', '00904103', 0, now() - interval 1 day, now() + interval 1 day)")
        Exec("insert into quadalin.Device_Rechte (StammNr, DeviceNr, ZeitzonenNr) values (90401, 90401, 27)")
        Exec("insert into quadalin.OnlineCmd (LfdNr, LineNr, Kommando, DeviceNr, StammNr, Prioritaet, Parameter, Datum) values (90402, 9, 'ZE', 90401, 0, 1, '27', now()), (90403, 9, 'GU', 0, 90401, 1, 'G+', now())")
        For i As Integer = 1 To ActiveDevices
            Send_Status_Command(xDevice(i))
        Next
        Execute_OnlineCmd("90402", "", "ZE", 90401, 0, "27")
        Execute_OnlineCmd("90403", "", "GU", 0, 90401, "G+")
        Assert.Equal(0, Count("quadalin.OnlineCmd", "where LfdNr between 90402 and 90403"))
        ' Monday's first interval 07:30-17:45 as the lock keeps it (3 bytes packed), the others empty.
        Dim d1 As devices.Device = devices.NetManager.Find(&H11, &H904001), d2 As devices.Device = devices.NetManager.Find(&H11, &H904002)
        Assert.Equal(New Byte() {&H78, &H78, &HAD, 255, 255, 255}, d1.Zones(27).Take(6).ToArray())
        Assert.Equal(New Byte() {1, 0, &H90, &H41, 3, 27}, d1.Keys.Last())
        Assert.False(d2.Zones.ContainsKey(27) OrElse d2.Keys.Count > 0)
    End Sub

    ' els5 queues for the whole line a time zone that runs to midnight (00:00-24:00 every day):
    ' the row is deleted and the line keeps the zone up to the last minute of Sunday.
    <Fact>
    Public Sub AZoneToMidnightIsKeptForTheWholeWeek()
        Exec("delete from quadalin.OnlineCmd where LfdNr=90406")
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=28")
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, ZeitenString) values (28, '" & Replace(Space(7), " ", "000024000000000000000000") & "')")
        Exec("insert into quadalin.OnlineCmd (LfdNr, LineNr, Kommando, DeviceNr, StammNr, Prioritaet, Parameter, Datum) values (90406, 9, 'ZE', 0, 0, 1, '28', now())")
        Execute_OnlineCmd("90406", "", "ZE", 0, 0, "28")
        Assert.Equal(0, Count("quadalin.OnlineCmd", "where LfdNr=90406"))
        Assert.True(IsZZoneActive(28, 7, 1439))
    End Sub

    ' A lock of type 14 is put on the line, and els5 asks it to reread that device (RD): the line
    ' loads it with its other devices, and the row is deleted.
    <Fact>
    Public Sub ANewLockOfTheLineIsLoadedByItsReread()
        Exec("delete from quadalin.OnlineCmd where LfdNr=90407")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, SP_EreigLogs, SP_Ereignis) values (90404, '14', '00904004', 'L4', '127.0.0.1', " & Port & ", 'Lock 4', 9, 1, repeat('1', 16), repeat('1', 255))")
        Try
            Exec("insert into quadalin.OnlineCmd (LfdNr, LineNr, Kommando, DeviceNr, StammNr, Prioritaet, Datum) values (90407, 9, 'RD', 90404, 0, 1, now())")
            Execute_OnlineCmd("90407", "", "RD", 90404, 0, "")
            Assert.Equal(0, Count("quadalin.OnlineCmd", "where LfdNr=90407"))
            Assert.Equal(3, ActiveDevices)
            Assert.Equal("14", xDevice(Get_DeviceIndex(90404)).DeviceTyp1.Value)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=90404")
            Assert.True(Read_Devices(0, ""))
        End Try
        Assert.Equal(2, ActiveDevices)
    End Sub

    ' A command for a device that is not polled on this line is deleted and logged as failed: for
    ' one that stands on the line (an offline type) it is queued in OnlineCmd_Failed, for one that
    ' no line holds it is only logged.
    <Fact>
    Public Sub ACommandForAnUnpolledDeviceIsLoggedAsFailed()
        Exec("delete from quadalin.OnlineCmd_Failed where DeviceNr in (90403, 90499)")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, Beschreibung, LineNr, Status) values (90403, '21', '00904003', 'L3', 'Offline 3', 9, 1)")
        Exec("delete from quadalin.OnlineCmd where LfdNr between 90404 and 90405")
        Exec("insert into quadalin.OnlineCmd (LfdNr, LineNr, Kommando, DeviceNr, StammNr, Prioritaet, Parameter, Datum) values (90404, 9, 'ZE', 90403, 0, 1, '26', now()), (90405, 9, 'ZE', 90499, 0, 1, '26', now())")
        Execute_OnlineCmd("90404", "", "ZE", 90403, 0, "26")
        Execute_OnlineCmd("90405", "", "ZE", 90499, 0, "26")
        Assert.Equal(0, Count("quadalin.OnlineCmd", "where LfdNr between 90404 and 90405"))
        Assert.Equal(1, Count("quadalin.OnlineCmd_Failed", "where DeviceNr=90403 and Kommando='ZE' and Parameter='26'"))
        Assert.Equal(0, Count("quadalin.OnlineCmd_Failed", "where DeviceNr=90499"))
        Assert.Contains(vbTab & "90499 failed", Log())
    End Sub

End Class
