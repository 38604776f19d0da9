Imports Xunit
Imports els5line

Partial Public Class LineTests

    ' The /proc ids of the programs whose command line holds cmd.
    Private Shared Function Processes(ByVal cmd As String) As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains(cmd)) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    ' A UDP Mifare reader of line 9 (DX_S0 7, 90410) at the device stand-in: the line's timer
    ' starts els5psrv beside it (with MainInit's folder, which ends in AddBS's backslash, port
    ' 9609, atoms and week day names and the address that Check_IPAddr2 gives; the folder's files
    ' are found as the programs run, under MONO_IOMAP=all), the reader reports a key to it, and
    ' the event reaches quadalin.Ereignisse through the ring file psrv-ev9.dat and the atom
    ' CHECK_TCP_EVENT5_9 that the line reads.
    <Fact>
    Public Sub AUdpDevicesEventReachesTheDatabaseThroughEls5psrv()
        Dim dir As String = AppDir
        AppDir0 = Global.els5line.My.MyProject.Application.Info.DirectoryPath
        AppDir = AppDir0
        AddBS(AppDir)
        PSrvPort = 9600 + xLineNr
        For i As Integer = 0 To 6
            wtag(i) = lg(28 + i) & "."
        Next
        WriteIniString(LINE_Inifile, "Settings", "LineNr", CStr(xLineNr))
        WriteIniString(LINE_Inifile, "Settings", "PortNr", CStr(PSrvPort))
        InitOnlineCmdAtom() : PSRVTCP.InitTcpEventAtom()
        PSRVTCP.PServEventFile = AppDir & "psrv-ev9.dat"
        IO.File.Delete(PSRVTCP.PServEventFile)
        Dim ip As String = Net.Dns.GetHostAddresses(Net.Dns.GetHostName()).First(Function(a) a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso a.ToString().StartsWith(PServIP)).ToString()
        Dim p As Integer = devices.NetManager.Start({"0", "PSRV:48:00904010:" & ip & ":" & PSrvPort & ":00000000"})
        Exec("delete from quadalin.Ereignisse where DeviceNr=90410")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, SP_EreigLogs, SP_Ereignis, DX_S0, DX_C3) values " &
             "(90410, '48', '00904010', 'L10', '127.0.0.1', " & p & ", 'Reader 10', 9, 1, repeat('1', 16), repeat('1', 255), '7', '4800904010')")
        Dim w As onlineF = Global.els5line.My.MyProject.Forms.onlineF
        Try
            Assert.True(Read_Devices(0, ""))
            ' As at the line's start: an earlier test's polling pass without UDP devices has
            ' taken the one start of els5psrv (FirstPSrvStartDone) in this process.
            FirstPSrvStartDone = False
            w.Timer1.Enabled = True
            ' els5psrv runs and listens on the line's port
            Assert.True(Until(Function() Processes(AppDir0 & "/els5psrv.exe").Length > 0 AndAlso IO.File.ReadAllText("/proc/net/udp").Contains(":" & PSrvPort.ToString("X4") & " "), 30), Log())
            devices.NetManager.Find(&H48, &H904010).Present(1, &H904110)
            Assert.True(Until(Function() Count("quadalin.Ereignisse", "where DeviceNr=90410 and EreignisNr=147 and TransponderSNr like '00904110%' and date(EreignisDatum)=curdate()") = 1, 30), Log())
        Finally
            w.Timer1.Enabled = False
            For Each id As Integer In Processes(AppDir0 & "/els5psrv.exe")
                Process.GetProcessById(id).Kill()
            Next
            Exec("delete from quadalin.Devices where DeviceNr=90410")
            Read_Devices(0, "")
            AppDir = dir : AppDir0 = dir
        End Try
    End Sub

    Private Shared Function Until(ByVal cond As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim t As Date = Now.AddSeconds(seconds)
        Do Until cond() OrElse Now > t
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return cond()
    End Function

End Class
