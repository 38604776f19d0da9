Imports Xunit

' Stamm > TempRechte > Start adds temprechte's global atom and starts els5-temprechte.exe beside
' els5.exe with DIR, USER and MNDT; temprechte reads els5.ini from DIR, finds the atom and deletes
' it (without it, it refuses to start), then stops at the licence row, which does not ship.
<Collection("els5")>
Public Class TempRechteStartTests

    Private Shared Function Running() As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso _
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains("els5-temprechte.exe")) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    <Fact>
    Public Sub TempRechteStart_RunsTheProgramWithItsAtomAndCommandLine()
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "/"
        ELS_5.bediener = "ADMIN"
        Dim atom As String = "RPHWD59255" & vbNullChar
        Do While GlobalFindAtom(atom) <> 0 ' left by an earlier run
            GlobalDeleteAtom(GlobalFindAtom(atom))
        Loop
        Dim f As New els5F
        Try
            f.mStamm_TempRechte_Start.PerformClick()
            Assert.NotEqual(0, CInt(GlobalFindAtom(atom)))
            Dim t As Date = Now.AddSeconds(30)
            Do While GlobalFindAtom(atom) <> 0 AndAlso Now < t
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(0, CInt(GlobalFindAtom(atom)))
            Dim p As Integer = Running().Single()
            Assert.Contains("DIR=" & ELS_5.AppDir & ";USER=ADMIN;MNDT=", IO.File.ReadAllText("/proc/" & p & "/cmdline"))
        Finally
            For Each p As Integer In Running()
                Process.GetProcessById(p).Kill()
            Next
            f.Dispose()
        End Try
    End Sub

End Class
