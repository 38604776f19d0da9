Imports System.Net.Sockets
Imports Xunit

' els5's menus start the tools beside els5.exe: Stamm > Aufenthalt and DomCom > EvtExport add the
' tool's global atom, which the started program finds and deletes (it refuses to start without);
' DomCom > PDAGate starts the gateway, which relays between its ELS and PDA ports of els5.ini.
' The Stamm menu and DomCom > PDAGate stay hidden (the designer hides them and no code shows
' them); the test runs behind the licence, whose online option shows the other items.
<Collection("els5")>
Public Class ToolStartTests

    Private Shared Function Running(ByVal exe As String) As Integer()
        Return IO.Directory.GetDirectories("/proc").Select(Function(d) IO.Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso IO.File.Exists("/proc/" & p & "/cmdline") AndAlso _
                   IO.File.ReadAllText("/proc/" & p & "/cmdline").Contains(exe)) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    ' Clicks the menu item and runs check while the program it started runs; then ends it. The
    ' programs with an atom stop at the licence check behind it (no licence row ships): their jobs
    ' are tested in their own test projects.
    Private Shared Sub StartFromMenu(ByVal item As Func(Of els5F, Windows.Forms.ToolStripMenuItem), ByVal exe As String, ByVal atomName As String, Optional ByVal check As Action = Nothing)
        ELS_5.AppDir = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../002_els5/src/bin/Debug/net48")) & "\"
        Assert.True(IO.File.Exists(ELS_5.AppDir & exe))
        Dim atom As String = atomName & vbNullChar
        Do While atomName <> "" AndAlso GlobalFindAtom(atom) <> 0 ' left by an earlier run
            GlobalDeleteAtom(GlobalFindAtom(atom))
        Loop
        Dim f As New els5F
        Try
            item(f).PerformClick()
            If atomName <> "" Then
                Assert.NotEqual(0, CInt(GlobalFindAtom(atom)))
                Dim t As Date = Now.AddSeconds(30)
                Do While GlobalFindAtom(atom) <> 0 AndAlso Now < t
                    Threading.Thread.Sleep(200)
                Loop
                Assert.Equal(0, CInt(GlobalFindAtom(atom)))
            End If
            Assert.NotEmpty(Running(exe))
            If check IsNot Nothing Then check()
        Finally
            For Each p As Integer In Running(exe)
                Process.GetProcessById(p).Kill()
            Next
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AufenthaltStart_RunsTheProgramWithItsAtom()
        StartFromMenu(Function(f) f.mStamm_Aufenthalt_Start, ELS5_AUFENTHALT_EXE, "QDPRX14875")
    End Sub

    <Fact>
    Public Sub EvtExportStart_RunsTheProgramWithItsAtom()
        StartFromMenu(Function(f) f.mDomCom_EvtExport_Start, EVT5_EXP_EXE, "SZTWV93625")
    End Sub

    ' The gateway's ports are els5.ini's [PDA_Settings] beside els5.exe.
    <Fact>
    Public Sub PdaGateStart_RelaysTwoClients()
        StartFromMenu(Function(f) f.mDomCom_PDAGate_Start, ELS5_PDAGATE_EXE, "",
            Sub()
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
