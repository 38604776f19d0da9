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
        Assert.True(Get_ThisLineNr() AndAlso Check_PSrvPortDb() AndAlso Check_IPAddr2() AndAlso Read_Devices(0, ""))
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

End Class
