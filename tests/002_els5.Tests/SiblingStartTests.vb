Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit

' els5 starts its sibling programs by exe name from its own folder, where the build puts them:
' a menu's Start adds the program's global atom and starts its exe, which finds the atom and
' deletes it; without the atom it would refuse to start. The programs with an atom then stop at
' their own licence check (no licence row ships): their jobs are tested in their own test projects.
' DomCom > PDAGate stays hidden (the designer hides it and no code shows it).
<Collection("els5")>
Public Class SiblingStartTests

    Friend Shared Function Running(ByVal exe As String) As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso _
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains(exe)) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    ' Clicks the Start item of the main window's menu, waits until the program has taken its atom
    ' (none: "") and runs check with its process id; then ends it. The test runs behind the licence,
    ' whose online option shows these menu items; with menu given, the menus that depend on files
    ' and rights are set as the main window's first Shown sets them and menu must show.
    Private Shared Sub StartFromMenu(ByVal start As Func(Of els5F, Windows.Forms.ToolStripMenuItem), ByVal exe As String, ByVal atomName As String, Optional ByVal menu As Func(Of els5F, Windows.Forms.ToolStripMenuItem) = Nothing, Optional ByVal check As Action(Of Integer) = Nothing)
        ' The folder els5.exe is built into
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "/"
        Assert.True(IO.File.Exists(ELS_5.AppDir & exe))
        Dim atom As String = atomName & vbNullChar
        Do While atomName <> "" AndAlso GlobalFindAtom(atom) <> 0 ' left by an earlier run
            GlobalDeleteAtom(GlobalFindAtom(atom))
        Loop
        Dim f As New els5F
        Try
            If menu IsNot Nothing Then
                f.GetType().GetMethod("Display_LineAndAufenthalt", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                Assert.True(menu(f).Available)
            End If
            start(f).PerformClick()
            If atomName <> "" Then
                Assert.NotEqual(0, CInt(GlobalFindAtom(atom)))
                Dim t As Date = Now.AddSeconds(30)
                Do While GlobalFindAtom(atom) <> 0 AndAlso Now < t
                    Threading.Thread.Sleep(200)
                Loop
                Assert.Equal(0, CInt(GlobalFindAtom(atom)))
            End If
            Dim t2 As Date = Now.AddSeconds(10) ' a started child shows its exe's name once it has exec'd
            Do While Running(exe).Length = 0 AndAlso Now < t2
                Threading.Thread.Sleep(100)
            Loop
            Assert.NotEmpty(Running(exe))
            If check IsNot Nothing Then check(Running(exe).Single())
        Finally
            For Each p As Integer In Running(exe)
                Process.GetProcessById(p).Kill()
            Next
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub KomGehStart_RunsTheProgramBesideEls5WithItsAtom()
        StartFromMenu(Function(f) f.mStamm_KomGeh_Start, ELS5_KOMGEH_EXE, "DQRXP35885", Function(f) f.mStamm_KomGeh)
    End Sub

    <Fact>
    Public Sub AlarmStart_RunsTheMonitorBesideEls5WithItsAtom()
        StartFromMenu(Function(f) f.mDomCom_Alarm_Start, ELS5_ALARM_EXE, "TZPEX74865", Function(f) f.mDomCom_Alarm)
    End Sub

    <Fact>
    Public Sub AufenthaltStart_RunsTheProgramWithItsAtom()
        StartFromMenu(Function(f) f.mStamm_Aufenthalt_Start, ELS5_AUFENTHALT_EXE, "QDPRX14875")
    End Sub

    <Fact>
    Public Sub EvtExportStart_RunsTheProgramWithItsAtom()
        StartFromMenu(Function(f) f.mDomCom_EvtExport_Start, EVT5_EXP_EXE, "SZTWV93625")
    End Sub

    ' temprechte reads els5.ini from DIR (with USER and MNDT on its command line).
    <Fact>
    Public Sub TempRechteStart_RunsTheProgramWithItsAtomAndCommandLine()
        ELS_5.bediener = "ADMIN"
        StartFromMenu(Function(f) f.mStamm_TempRechte_Start, "els5-temprechte.exe", "RPHWD59255",
            check:=Sub(p) Assert.Contains("DIR=" & ELS_5.AppDir & ";USER=ADMIN;MNDT=", IO.File.ReadAllText("/proc/" & p & "/cmdline")))
    End Sub

    ' The gateway's ports are els5.ini's [PDA_Settings] beside els5.exe.
    <Fact>
    Public Sub PdaGateStart_RelaysTwoClients()
        StartFromMenu(Function(f) f.mDomCom_PDAGate_Start, ELS5_PDAGATE_EXE, "",
            check:=Sub(p)
                       Using els As TcpClient = Connect(18018), pda As TcpClient = Connect(4297)
                           Threading.Thread.Sleep(500)
                           Dim data As Byte() = {&H2, &H41, &H80, &HFF, &H3}
                           els.GetStream().Write(data, 0, data.Length)
                           Dim buf(data.Length - 1) As Byte, got As Integer
                           Do While got < buf.Length
                               Dim n As Integer = pda.GetStream().Read(buf, got, buf.Length - got)
                               If n = 0 Then Exit Do
                               got += n
                           Loop
                           Assert.Equal(data, buf)
                       End Using
                   End Sub)
    End Sub

    Private Shared Function Connect(ByVal port As Integer) As TcpClient
        Dim until As Date = Now.AddSeconds(20)
        Do
            Try
                Return New TcpClient("127.0.0.1", port) With {.ReceiveTimeout = 5000}
            Catch ex As SocketException When Now < until
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Function

End Class
