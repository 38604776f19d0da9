Imports System.Reflection
Imports Xunit

' els5 starts its sibling programs by exe name from its own folder, where the build puts them:
' a menu's Start adds the program's global atom and starts its exe, which finds the atom and
' deletes it; without the atom it would refuse to start.
<Collection("els5")>
Public Class SiblingStartTests

    Private Shared Function Running(ByVal exe As String) As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso _
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains(exe)) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    ' Clicks the Start item of the main window's menu and waits until the program has taken its atom.
    ' The test runs behind the licence, whose online option shows these menu items; the menus
    ' that depend on files and rights are set as the main window's first Shown sets them.
    Private Shared Sub StartsWithItsAtom(ByVal menu As Func(Of els5F, Windows.Forms.ToolStripMenuItem), ByVal start As Func(Of els5F, Windows.Forms.ToolStripMenuItem), ByVal exe As String, ByVal atomName As String)
        ' The folder els5.exe is built into
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "\"
        Assert.True(IO.File.Exists(ELS_5.AppDir & exe))
        Dim atom As String = atomName & vbNullChar
        Do While GlobalFindAtom(atom) <> 0 ' left by an earlier run
            GlobalDeleteAtom(GlobalFindAtom(atom))
        Loop
        Dim f As New els5F
        Try
            f.GetType().GetMethod("Display_LineAndAufenthalt", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
            Assert.True(menu(f).Available)
            start(f).PerformClick()
            Assert.NotEqual(0, CInt(GlobalFindAtom(atom)))
            Dim t As Date = Now.AddSeconds(30)
            Do While GlobalFindAtom(atom) <> 0 AndAlso Now < t
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(0, CInt(GlobalFindAtom(atom)))
            Assert.NotEmpty(Running(exe))
        Finally
            For Each p As Integer In Running(exe)
                Process.GetProcessById(p).Kill()
            Next
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub KomGehStart_RunsTheProgramBesideEls5WithItsAtom()
        StartsWithItsAtom(Function(f) f.mStamm_KomGeh, Function(f) f.mStamm_KomGeh_Start, ELS5_KOMGEH_EXE, "DQRXP35885")
    End Sub

    ' DomCom > Alarm: the alarm monitor stops after the atom at its own licence check.
    <Fact>
    Public Sub AlarmStart_RunsTheMonitorBesideEls5WithItsAtom()
        StartsWithItsAtom(Function(f) f.mDomCom_Alarm, Function(f) f.mDomCom_Alarm_Start, ELS5_ALARM_EXE, "TZPEX74865")
    End Sub

End Class
