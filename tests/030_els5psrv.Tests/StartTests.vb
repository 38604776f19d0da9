Imports Xunit

' els5psrv started as its own program with its window (/debugmode), ten times in a row, from a copy
' of its folder whose els5line.ini names line 2 (port 9602, no devices yet), so that it does not
' meet PsrvTests' line 1 in this process: each start listens on its port and is still running.
Public Class StartTests

    ' A copy of els5psrv's folder for line n (port 9600+n) with no devices yet.
    Friend Shared Function LineFolder(ByVal n As Integer) As String
        Dim src As String = IO.Path.GetDirectoryName(GetType(els5psrv.pservtcpF).Assembly.Location)
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "els5psrv-line" & n)
        IO.Directory.CreateDirectory(dir)
        For Each f As String In IO.Directory.GetFiles(src)
            If {".exe", ".config", ".dll", ".so", ".lg", ".ini"}.Contains(IO.Path.GetExtension(f)) Then IO.File.Copy(f, IO.Path.Combine(dir, IO.Path.GetFileName(f)), True)
        Next
        IO.File.WriteAllText(IO.Path.Combine(dir, "els5line.ini"), "[Settings]" & vbCrLf & "LineNr=" & n & vbCrLf & "PortNr=960" & n & vbCrLf & "IPAddress=127.0.0.1" & vbCrLf & "WriteLogFile=0" & vbCrLf)
        IO.File.WriteAllBytes(IO.Path.Combine(dir, "psrv-dx" & n & ".dat"), {})
        Return dir
    End Function

    <Fact>
    Public Sub Els5psrvStartsTenTimesInARow()
        Dim dir As String = LineFolder(2)
        For i As Integer = 1 To 10
            Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "els5psrv.exe") & """ /debugmode") With {.UseShellExecute = False, .RedirectStandardError = True}
            psi.EnvironmentVariables("MONO_IOMAP") = "all"
            Using p As Process = Process.Start(psi)
                Dim t As Date = Now.AddSeconds(20)
                Do Until p.HasExited OrElse IO.File.ReadAllText("/proc/net/udp").Contains(":2582 ") OrElse Now > t
                    Threading.Thread.Sleep(50)
                Loop
                p.WaitForExit(2000)
                Assert.False(p.HasExited, "start " & i & ": " & If(p.HasExited, p.StandardError.ReadToEnd(), ""))
                Assert.Contains(":2582 ", IO.File.ReadAllText("/proc/net/udp"))
                p.Kill()
                p.WaitForExit()
            End Using
        Next
    End Sub

End Class
