Imports Xunit

' els5 starts its sibling programs by exe name from its own folder, where the build puts them:
' Stamm > KomGeh > Start adds komgeh's global atom and starts els5-komgeh.exe, which finds the
' atom and deletes it; without the atom it would refuse to start.
<Collection("els5")>
Public Class SiblingStartTests

    Private Shared Function RunningKomGeh() As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso _
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains("els5-komgeh.exe")) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    <Fact>
    Public Sub KomGehStart_RunsTheProgramBesideEls5WithItsAtom()
        ' The folder els5.exe is built into; the test runs behind the licence, whose online
        ' option shows this menu item (Display_LineAndAufenthalt).
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "\"
        Assert.True(IO.File.Exists(ELS_5.AppDir & ELS5_KOMGEH_EXE))
        Dim atom As String = "DQRXP35885" & vbNullChar
        Do While GlobalFindAtom(atom) <> 0 ' left by an earlier run
            GlobalDeleteAtom(GlobalFindAtom(atom))
        Loop
        Dim f As New els5F
        Try
            f.mStamm_KomGeh_Start.PerformClick()
            Assert.NotEqual(0, CInt(GlobalFindAtom(atom)))
            Dim t As Date = Now.AddSeconds(30)
            Do While GlobalFindAtom(atom) <> 0 AndAlso Now < t
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(0, CInt(GlobalFindAtom(atom)))
            Assert.NotEmpty(RunningKomGeh())
        Finally
            For Each p As Integer In RunningKomGeh()
                Process.GetProcessById(p).Kill()
            Next
            f.Dispose()
        End Try
    End Sub

End Class
