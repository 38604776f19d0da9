Imports System.Windows.Forms
Imports els5line
Imports Xunit

' lineF (Line > Properties, Handle_Lines item 1) behind the licence (Els5Start's flags, an admin
' login): line 8 of this PC with two locks of the device stand-in (devices 98001 and 98002; line 8
' and the numbers 98001-98099 are this file's own).
<Collection("els5")>
Public Class LineStartTests

    Private Shared Port As Integer

    Private Shared Sub Exec(ByVal sql As String)
        Dim done As Boolean
        Assert.True(SQL_ExecSqlStatement(sql, 100, done))
    End Sub

    Private Shared Sub Prepare()
        If Port <> 0 Then Return
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "/"
        ChDir(ELS_5.AppDir)
        UserConnName = ConnectionName() & "N"
        Dim restricted As Boolean
        Assert.True(ConnectAsUser("ADMIN", "els5admin", 0, restricted) AndAlso Check_User("ADMIN"))
        Port = devices.NetManager.Start({"0", "11:00980001", "11:00980002"})
        Exec("delete from quadalin.Devices where DeviceNr between 98001 and 98099 or LineNr=8")
        Exec("delete from quadalin.OnlineCmd where LineNr=8")
        Exec("delete from quadalin.Lines where LineNr=8")
        Exec("insert into quadalin.Lines (LineNr, Beschreibung) values (8, 'Line 8')")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, SP_EreigLogs, SP_Ereignis) values " &
             "(98001, '11', '00980001', 'L1', '127.0.0.1', " & Port & ", 'Lock 98001', 8, 1, repeat('1', 16), repeat('1', 255))," &
             "(98002, '11', '00980002', 'L2', '127.0.0.1', " & Port & ", 'Lock 98002', 8, 1, repeat('1', 16), repeat('1', 255))")
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=28")
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, ZeitenString) values (28, '" & Replace(Space(7), " ", "080016000000000000000000") & "')")
        Assert.True(LINE1.Read_Lines()) ' the end of the licence load
        SaveSetting("ELS5 LINE8", "Settings", "online5F_Running_8", "0") ' as an ended line leaves it
    End Sub

    ' Opens lineF for line nr as the line's properties do and runs act on it once; the dialog is
    ' closed after it.
    Private Shared Sub WithLineF(ByVal nr As Integer, ByVal act As Action(Of lineF))
        Dim done As Boolean
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of lineF)().FirstOrDefault()
                                   If done OrElse f Is Nothing OrElse Not f.Visible Then Return
                                   done = True
                                   act(f)
                                   f.cmdEsc.PerformClick()
                               End Sub
            t.Start()
            SelectedKey = "Line_" & nr
            Handle_Lines(Global.els5.My.MyProject.Forms.els5F.lv1, Global.els5.My.MyProject.Forms.els5F.lv2, 1)
        End Using
        Assert.True(done)
    End Sub

    Private Shared Function Until(ByVal cond As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim t As Date = Now.AddSeconds(seconds)
        Do Until cond() OrElse Now > t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return cond()
    End Function

    Private Shared Function Processes(ByVal cmd As String) As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains(cmd)) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    ' Start runs els5line.exe beside els5.exe; the line a PC runs is its els5line.ini's LineNr
    ' (the file is put back after). With no licence row that process stops at its licence check
    ' and is ended here; line 8 then runs in this process past that check. Its window logs both
    ' locks reached, a time zone that els5 queues reaches the lock, and lineF, which now shows
    ' the line running, stops it: the line's window closes and the XX row is gone.
    <Fact>
    Public Sub LineF_StartsTheLine_WhichPollsRunsEls5sCommandAndStops()
        Prepare()
        Dim ini As String = IO.File.ReadAllText(ELS_5.AppDir & "els5line.ini")
        WriteIniString(ELS_5.AppDir & "els5line.ini", "Settings", "LineNr", "8")
        Try
            WithLineF(8, Sub(f) f.cmdStartStop.PerformClick())
            Assert.NotEmpty(Processes(ELS_5.AppDir & "els5line.exe"))
        Finally
            For Each p As Integer In Processes(ELS_5.AppDir & "els5line.exe")
                Process.GetProcessById(p).Kill()
            Next
            IO.File.WriteAllText(ELS_5.AppDir & "els5line.ini", ini)
        End Try
        Dim w As els5line.onlineF = LineHost.Line.Run(8)
        Assert.True(Until(Function() w.txt1.Text.Contains("98001") AndAlso w.txt1.Text.Contains("98002"), 20), w.txt1.Text)
        Assert.True(Send_OnlineCmd("ZE", 98001, 0, "28"))
        Assert.True(Until(Function() devices.NetManager.Find(&H11, &H980001).Zones.ContainsKey(28), 20), w.txt1.Text)
        Dim shown As String = ""
        WithLineF(8, Sub(f)
                      shown = f.cmdStartStop.Text
                      f.cmdStartStop.PerformClick()
                  End Sub)
        Assert.Equal(RemoveShortCut(Global.els5.My.MyProject.Forms.els5F.mLine_Stop.Text), shown)
        Assert.True(Until(Function() w.IsDisposed, 60)) ' the line closes when its loop takes the XX
        Assert.Equal("", "" & Get_Field("quadalin.OnlineCmd", "Kommando", "where LineNr=8", False, False))
    End Sub

    ' Receive log, on a line of another PC (line 6, lock 98006 with a status row: running) when
    ' els5line.ini sets MultiLine: lineF queues SF with its address and listens on TCP 18030; the
    ' line there (its SendRtfFile, here on a thread) sends its log, which lineF writes beside
    ' els5.exe and opens in capt5psrv.exe.
    <Fact>
    Public Sub LineF_ReceivesTheLinesLogAndOpensItInCapt5psrv()
        Prepare()
        Exec("delete from quadalin.Lines where LineNr=6")
        Exec("delete from quadalin.OnlineCmd where LineNr=6")
        Exec("delete from quadalin.OnlineStat where DeviceNr=98006")
        Exec("insert into quadalin.Lines (LineNr, Beschreibung, PC_Name) values (6, 'Line 6', 'pc6')")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, Beschreibung, LineNr, Status) values (98006, '11', '00980006', 'L6', 'Lock 98006', 6, 1)")
        Exec("insert into quadalin.OnlineStat (DeviceNr, Datum, Status) values (98006, now(), '1')")
        LINE1.MultiLine = True
        Dim line As New Threading.Thread(
            Sub()
                Dim sf As String = ""
                Do While sf = ""
                    Dim q As New ProcessStartInfo("mariadb", "-N -e ""select Parameter from quadalin.OnlineCmd where LineNr=6 and Kommando='SF'""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                    Using pr = Process.Start(q)
                        sf = pr.StandardOutput.ReadToEnd().Trim()
                    End Using
                Loop
                els5line.ONLINE1.xLineNr = 6 : els5line.AppDir = IO.Path.GetTempPath()
                Global.els5line.My.MyProject.Forms.onlineF.AddToText("Line 6 log", 0, False, False)
                els5line.SOCKET1.SendRtfFile(sf)
            End Sub) With {.IsBackground = True}
        line.Start()
        Dim file As String = ELS_5.AppDir & TS_SESSION_ID & "els5line.$$$"
        Try
            WithLineF(6, Sub(f) f.cmdRecvRtf.PerformClick())
            Assert.Contains("Line 6 log", IO.File.ReadAllText(file))
            Assert.NotEmpty(Processes("capt5psrv.exe" & vbNullChar & file))
        Finally
            LINE1.MultiLine = False
            Exec("delete from quadalin.Lines where LineNr=6") ' a lower line would take over the valid check of other tests' lines
            For Each p As Integer In Processes("capt5psrv.exe")
                Process.GetProcessById(p).Kill()
            Next
        End Try
    End Sub

End Class

Namespace Global.LineHost
    ' What the line's start runs for line nr in this process, from the folder of its copy
    ' (MainInit refuses a host not named els5line.exe): MainInit's settings that the polling reads, then onlineF's Load past the
    ' licence row, whose flags are those of a plain ELS licence; its timer then runs the line.
    Friend Module Line
        Function Run(ByVal nr As Integer) As onlineF
            Dim dir As String = IO.Path.GetDirectoryName(GetType(onlineF).Assembly.Location) & "/"
            AppDir = dir : AppDir0 = dir : ELS5_Inifile = dir & "els5.ini" : LINE_Inifile = dir & "els5line.ini"
            xLineNr = nr : AppTitle = "ELS5 LINE" & nr
            Assert.True(LoadTextFile(dir & "els5line.lg", "UK", MAX_SZ))
            TBL_KOMMANDO = lg(21) : TBL_ONLINE_CMD = lg(21) : TBL_ONLINESTAT = lg(22) : TBL_EREIGNIS = lg(19)
            DB_SERV = "els5db" : DB_START = DB_SERV & ":els5" : MaxDialogRetry = 4
            InitOnlineCmdAtom() : PSRVTCP.InitTcpEventAtom()
            PSRVTCP.PServEventFile = AppDir & using1I("psrv-ev#.dat", xLineNr)
            OPTIONEN = &H2 : ELS_VERSION = True : XXX_ELS_DEVICES = True : MAX_LESER = 50
            Dim err As Boolean
            Assert.True(Start_els5db() AndAlso ConnectAsELSline(DB_CONNECTION) AndAlso Get_DB_I8_VERSION(err) AndAlso Create_DalvoBex() AndAlso Create_DomCom5e())
            Read_Lines(True, err)
            Assert.True(Not err AndAlso Get_ThisLineNr() AndAlso Check_PSrvPortDb() AndAlso Check_IPAddr2() AndAlso Read_Devices(0, ""))
            SaveSetting(AppTitle, "Settings", using1I(ONL_RUNNING, nr), "1")
            SaveSetting(AppTitle, "Settings", using1I(ONL_RUNNING_1, nr), Format(Now, "yyyy-MM-dd HH:mm:ss"))
            Dim w As onlineF = Global.els5line.My.MyProject.Forms.onlineF
            w.Handle.ToString() ' the window, not shown: showing it runs the Load with the licence row
            w.Timer1.Enabled = True
            Return w
        End Function
    End Module
End Namespace
