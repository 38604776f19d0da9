Imports System.Diagnostics
Imports System.IO
Imports Xunit

Public Class ClisrvTests

    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "clisrv-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' The program as the README starts it, from a folder of its own: it writes its start and the
    ' encoded challenge into <AppDir>Els-CliSrv-Log-YYYY\MM\DD.TXT.
    <Fact>
    Public Sub Program_Start_WritesDatedLogFile()
        Dim bin = Path.GetDirectoryName(GetType(els5clisrv.clisrvtcpF).Assembly.Location)
        Dim folder = NewFolder()
        For Each f In {"els5clisrv.exe", "els5clisrv.exe.config", "els5clisrv.ini", "els5clisrv.lg", "libels5win32.so", "Microsoft.VisualBasic.Compatibility.dll"}
            File.Copy(Path.Combine(bin, f), Path.Combine(folder, f))
        Next
        Dim log = Path.Combine(folder, "Els-CliSrv-Log-" & Now.ToString("yyyy"), Now.ToString("MM"), Now.ToString("dd") & ".TXT")
        Dim psi As New ProcessStartInfo("mono", "els5clisrv.exe") With {.WorkingDirectory = folder, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p = Process.Start(psi)
        Try
            Dim lines() As String = {}
            For i = 1 To 300
                If File.Exists(log) Then lines = File.ReadAllLines(log)
                If lines.Length >= 2 OrElse p.HasExited Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(2, lines.Length)
            Assert.EndsWith("ELS5 CLISRV gestartet", lines(0))
            Assert.Matches("^Zufallszahl \(verschlüsselt\): [0-9A-F]{64}$", lines(1))
        Finally
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' The day's log folder removed while the server runs (the path is built again only on the next
    ' day): the next entry makes the folders again and is written, instead of the open being
    ' retried for ever.
    <Fact>
    Public Sub WriteLogFile_MakesTheFoldersAgain_WhenTheLogFolderWasRemoved()
        Dim folder = NewFolder()
        els5clisrv.CLISRVTCP1.AppDir = folder & Path.DirectorySeparatorChar
        els5clisrv.CLISRVTCP1.CliSrvLogFile = ""
        Dim errDesc As String = "", ok As Boolean
        Try
            Assert.True(els5clisrv.CLISRV_FCT.WriteLogFile("eins" & vbCrLf, errDesc))
            Directory.Delete(Path.Combine(folder, "Els-CliSrv-Log-" & Now.ToString("yyyy")), True)
            Dim t As New Threading.Thread(Sub() ok = els5clisrv.CLISRV_FCT.WriteLogFile("zwei" & vbCrLf, errDesc))
            t.IsBackground = True
            t.Start()
            Assert.True(t.Join(10000), "WriteLogFile did not return")
            Assert.True(ok)
            Assert.Equal({"zwei"}, File.ReadAllLines(els5clisrv.CLISRVTCP1.CliSrvLogFile))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' The challenge that the helpers build (32 hex digits) and text that must be padded to a block
    ' come back from Decode32; a wrong key does not give them back.
    <Fact>
    Public Sub Encode32_Decode32_RoundTrip()
        Dim key As String = New AES128().Key(True)
        Dim challenge = els5clisrv.CLISRV_FCT.RandomNumberMix(els5clisrv.CLISRV_FCT.CreateRandomNumber(16))
        Dim coded = els5clisrv.CLISRV_FCT.Encode32(challenge, key)

        Assert.Matches("^[0-9A-F]{64}$", coded)
        Assert.Equal(challenge, els5clisrv.CLISRV_FCT.Decode32(coded, key))
        Assert.NotEqual(challenge, els5clisrv.CLISRV_FCT.Decode32(coded, New AES128().CmdKey(True)))
        Assert.Equal("login", els5clisrv.CLISRV_FCT.Decode32(els5clisrv.CLISRV_FCT.Encode32("login", key), key))
        Assert.Equal(32, els5clisrv.CLISRV_FCT.Encode32("", key).Length)
    End Sub

    ' The language file must hold every number 1..anz once in the chosen section; a gap or a
    ' number above anz fails the load (the message is logged, not shown: no desktop).
    <Fact>
    Public Sub LoadTextFile_ChecksSection()
        Dim folder = NewFolder()
        Dim lg = Path.Combine(folder, "t.lg")
        els5clisrv.CLISRVTCP1.AppDir = folder & Path.DirectorySeparatorChar
        els5clisrv.CLISRVTCP1.RUN_SERVICE = True
        els5clisrv.CLISRVTCP1.DesktopOk = False
        Try
            Dim load = Function(text As String) As Boolean
                           Array.Clear(els5clisrv.CLISRVTCP1.lg, 0, els5clisrv.CLISRVTCP1.lg.Length)
                           File.WriteAllText(lg, text)
                           Return els5clisrv.LOAD_LG.LoadTextFile(lg, "uk", 2)
                       End Function
            Assert.True(load("[GR]" & vbCrLf & "0001=eins" & vbCrLf & "0002=zwei" & vbCrLf & "[UK]" & vbCrLf & "0001=""one""" & vbCrLf & "0002=two" & vbCrLf))
            Assert.Equal({"one", "two"}, {els5clisrv.CLISRVTCP1.lg(1), els5clisrv.CLISRVTCP1.lg(2)})
            Assert.False(load("[UK]" & vbCrLf & "0002=two" & vbCrLf & "0003=three" & vbCrLf))
            Assert.False(load("[UK]" & vbCrLf & "0001=one" & vbCrLf & "0002=" & vbCrLf))
            Assert.False(load("[UK]" & vbCrLf & "0001=one" & vbCrLf & "0001=one" & vbCrLf & "0002=two" & vbCrLf))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
