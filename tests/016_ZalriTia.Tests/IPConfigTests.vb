Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' The tool as its user runs it: the main form in LAN mode, the OK button, the device list and the
' question answered as a user does, against the NetManager stand-in on 127.0.0.1 (TCP 19000, the
' search on UDP 19001; the setting BroadcastIP points the search at this machine).
Public Class IPConfigTests

    Private Shared ReadOnly Started As Boolean = Start()

    Private Shared Function Start() As Boolean
        devices.NetManager.Start({"19000", "C0:00000001"})
        SaveSetting("SolnoRio-IPConfig", "Settings", "BroadcastIP", "127.0.0.1")
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPConfigLAN", "1")
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPConfigRF", "0")
        SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "UK")
        Return True
    End Function

    ' Enters the IP data and presses OK; picks the first device that selectF lists and answers
    ' every question with Yes. Returns the lines of the info list.
    Private Shared Function RunOk(ByVal f As ZalriTia.IPConfigF, ByVal ip As String, ByVal mask As String, ByVal gate As String) As String()
        f.txtIPAddr.Text = ip
        f.txtIPMask.Text = mask
        f.txtGateway.Text = gate
        Dim user As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler user.Tick, Sub()
                                  For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                      If TypeOf o Is ZalriTia.selectF Then
                                          CType(o, ZalriTia.selectF).cmdOK.PerformClick()
                                      ElseIf o.GetType().Name = "MessageBoxForm" Then
                                          o.AcceptButton.PerformClick()
                                      End If
                                  Next
                              End Sub
        user.Start()
        f.cmdOk.PerformClick()
        user.Stop()
        Return Enumerable.Range(0, f.lstInfo.ListCount).Select(Function(i) f.lstInfo.List(i)).ToArray()
    End Function

    <Fact>
    Public Sub Search_FindsNetManager_IpDataAreSetAndReadBack()
        Assert.True(Started)
        Using f As New ZalriTia.IPConfigF
            f.Show()
            Dim first() As String = RunOk(f, "127.000.000.001", "255.0.0.0", "127.0.0.2")
            ' The field is rewritten in the form the replies are compared with.
            Assert.Equal("127.0.0.1", f.txtIPAddr.Text)
            Assert.Contains("ELS NetManager C0.00000001 - V1.6 - IP address=127.0.0.1", first)
            Assert.Contains("IP address=127.0.0.1 / Subnet mask=255.0.0.0 / Gateway=127.0.0.2 -> OK", first)
            Assert.Contains("Logout -> OK", first)
            Assert.True(f.pbOk.Visible)
            Assert.Equal("C0|00000001|0106|NETMANAGER ", f.txtDallevexTyp.Text & "|" & f.txtDallevexSNr.Text & "|" & f.txtDallevexVxx.Text & "|" & f.txtDallevexLNo.Text)
            ' A second run reads the new data back and writes nothing.
            Dim second() As String = RunOk(f, "127.0.0.1", "255.0.0.0", "127.0.0.2")
            Assert.Contains(">>>>: 127.0.0.1, 255.0.0.0, 127.0.0.2", second)
            Assert.DoesNotContain(second, Function(l) l.Contains("Set NetManager IP data"))
            Assert.True(f.pbOk.Visible)
        End Using
    End Sub

    ' An address that the NetManager does not have yet is set by the "P" broadcast, which it
    ' confirms with the new address, mask and gateway.
    <Fact>
    Public Sub Broadcast_SetsNewAddress()
        Assert.True(Started)
        Using f As New ZalriTia.IPConfigF
            f.Show()
            Dim lines() As String = RunOk(f, "127.1.2.3", "255.255.0.0", "127.1.0.254")
            Assert.Contains("IP address 127.1.2.3 set in ELS NetManager C0.00000001.", lines)
            Assert.Contains("(Subnet mask: 255.255.0.0 - Gateway: 127.1.0.254)", lines)
        End Using
    End Sub

    ' A malformed address is refused before anything is sent.
    <Fact>
    Public Sub MalformedIpAddress_IsRefused()
        Assert.True(Started)
        Using f As New ZalriTia.IPConfigF
            f.Show()
            Dim lines() As String = RunOk(f, "192.168.1", "255.255.255.0", "0.0.0.0")
            Assert.Empty(lines)
            Assert.Equal("192.168.1", f.txtIPAddr.Text)
            Assert.False(f.pbOk.Visible)
        End Using
    End Sub

    ' Log file: the dialog offers today's log; the user picks an earlier day's instead, and Notepad
    ' (the stand-in that db/setup.sh puts on the PATH) opens the file picked.
    <Fact>
    Public Sub LogFile_OpensThePickedFileInNotepad()
        Dim picked As String = "SolnoRio-2001-01-15.txt", offered As String = ""
        Dim dir As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ZalriTia.IPConfigF).Assembly.Location), "SolnoRio-IPLogData")
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllText(IO.Path.Combine(dir, picked), "")
        Dim notepad = Function() IO.Directory.GetDirectories("/proc").Where(Function(d) IO.File.Exists(d & "/cmdline") AndAlso
                                                                                IO.File.ReadAllText(d & "/cmdline").Contains("notepad.exe" & vbNullChar)).ToArray()
        Using f As New ZalriTia.IPConfigF, user As New Windows.Forms.Timer With {.Interval = 300}
            f.Show()
            AddHandler user.Tick, Sub()
                                      For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                          Dim name As ComboBox = o.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.Text.StartsWith("SolnoRio-"))
                                          If o.Visible AndAlso name IsNot Nothing Then
                                              offered = name.Text
                                              name.Text = picked
                                              o.AcceptButton.PerformClick()
                                          End If
                                      Next
                                  End Sub
            user.Start()
            f.cmdOpenLogFile.PerformClick()
            Dim t As Date = Now.AddSeconds(10)
            While notepad().Length = 0 AndAlso Now < t
                Thread.Sleep(50)
            End While
        End Using
        Dim opened() As String = notepad().Select(Function(d) IO.File.ReadAllText(d & "/cmdline")).ToArray()
        For Each d As String In notepad()
            Process.GetProcessById(CInt(IO.Path.GetFileName(d))).Kill()
        Next
        Assert.Equal("SolnoRio-" & Format(Now, "yyyy-MM-dd") & ".txt", offered)
        Assert.Single(opened)
        Assert.EndsWith("/" & picked & vbNullChar, opened(0))
    End Sub

End Class
