Imports System.Reflection
Imports Xunit

' DomCom > Alarm shows when els5-alarm.exe stands beside els5.exe (the build copies it there);
' Start adds the alarm monitor's global atom and starts it, and the monitor deletes the atom as
' it starts (without the atom it refuses). It then stops at its own licence check.
<Collection("els5")>
Public Class AlarmStartTests

    Private Shared Function RunningAlarm() As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso _
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains("els5-alarm.exe")) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    <Fact>
    Public Sub AlarmStart_ShowsBesideEls5AndRunsTheMonitorWithItsAtom()
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "\"
        Dim atom As String = "TZPEX74865" & vbNullChar
        Do While GlobalFindAtom(atom) <> 0 ' left by an earlier run
            GlobalDeleteAtom(GlobalFindAtom(atom))
        Loop
        Dim f As New els5F
        Try
            ' the menus that depend on files and rights, as the main window's first Shown sets them
            f.GetType().GetMethod("Display_LineAndAufenthalt", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
            Assert.True(f.mDomCom_Alarm.Available)
            f.mDomCom_Alarm_Start.PerformClick()
            Assert.NotEqual(0, CInt(GlobalFindAtom(atom)))
            Dim t As Date = Now.AddSeconds(30)
            Do While GlobalFindAtom(atom) <> 0 AndAlso Now < t
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(0, CInt(GlobalFindAtom(atom)))
            Assert.NotEmpty(RunningAlarm())
        Finally
            For Each p As Integer In RunningAlarm()
                Process.GetProcessById(p).Kill()
            Next
            f.Dispose()
        End Try
    End Sub

End Class
