Imports System.Data.Odbc
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Text
Imports Xunit

' Starts the gateway as its users do (PELSAZO.exe beside its pelsazo.ini, with a key, the device
' ports on a pty pair and the databases of db/setup.sh) and talks to it on 127.0.0.1.
Public Class GatewayTests
    Implements IDisposable

    Private Const KeyHex As String = "00112233445566778899AABBCCDDEEFF"
    Private ReadOnly Ports As New List(Of Process)
    Private Gateway As Process
    Private ReadOnly Dir As String = Path.GetDirectoryName(GetType(PELSAZO.pelsazoF).Assembly.Location)

    Public Sub New()
        PELSAZO1.AES = New AES128
        ' IP_Address: the address that the gateway finds, so that its start sees no change (WMI, which
        ' Mono lacks, would report its error in a message box)
        File.WriteAllText(Path.Combine(Dir, "pelsazo.ini"),
            "[Settings]" & vbLf & "Language=GR" & vbLf & "IP_Address=" & New PELSAZO.IP_FCT().Get_RemoteIP("", 0) & vbLf & "ELS_SQLservername=srv" & vbLf & "DeviceComA=7" & vbLf & "DeviceComB=8" & vbLf &
            "PELSAZO_Key=" & PELSAZO1.AES.Encrypt4_32(KeyHex, PELSAZO1.AES.ELS2Key) & vbLf &
            "[srv]" & vbLf & "SQLstart=$(ODBC)$(CLIENT)" & vbLf & "[itt4db]" & vbLf & "SQLstart=$(ODBC)$(CLIENT)" & vbLf)
        For Each n As Integer In {6, 7}
            Ports.Add(Process.Start("socat", "pty,link=/dev/ttyS" & n & ",raw,echo=0 pty,link=/tmp/pelsazo-ttyS" & n & ",raw,echo=0"))
        Next
        For i As Integer = 1 To 100
            If {"/dev/ttyS6", "/dev/ttyS7", "/tmp/pelsazo-ttyS6", "/tmp/pelsazo-ttyS7"}.All(AddressOf File.Exists) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Xvfb resets when its last client goes, and a gateway that starts meanwhile finds no display:
        ' this process opens the display once and stays its client.
        Windows.Forms.Application.DoEvents()
        Gateway = Start("")
        ' the key as MainInit makes it, for this process's Encode_1_15
        PELSAZO1.AESKey32 = KeyHex
        PELSAZO1.AESKey16 = ""
        For i As Integer = 1 To 31 Step 2
            PELSAZO1.AESKey16 &= Chr(CInt("&H" & Mid(KeyHex, i, 2)))
        Next
    End Sub

    Private Function Start(ByVal args As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Dir, "PELSAZO.exe") & """ " & args) With {.UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Gateway.HasExited Then Gateway.Kill() : Gateway.WaitForExit()
        For Each p As Process In Ports
            If Not p.HasExited Then p.Kill()
        Next
    End Sub

    ' One byte a character in the ANSI code page, as Chr makes them and the gateway's winsock reads them.
    Private Shared Function Bytes(ByVal s As String) As Byte()
        Return s.Select(Function(c) CByte(Asc(c) And 255)).ToArray()
    End Function

    ' UDP 19021 frame: STX, length, one AES block (AES(False)) of header &H10+n and n bytes, CRC16, ETX.
    Private Shared Function Udp1Frame(ByVal data As String) As Byte()
        Dim b(15) As Byte
        b(0) = CByte(&H10 + Len(data))
        Bytes(data).CopyTo(b, 1)
        PELSAZO1.AES.Encrypt4(b, PELSAZO1.AES(False), 10)
        Dim crc As Short = 0
        For Each x As Byte In b
            crc = CONSTS1.M16C_crc16(x, crc)
        Next
        Dim f As New List(Of Byte) From {2, 18}
        f.AddRange(b)
        f.Add(CByte(crc And 255)) : f.Add(CByte((crc >> 8) And 255)) : f.Add(3)
        Return f.ToArray()
    End Function

    Private Shared Function Ask(ByVal udp As UdpClient, ByVal port As Integer, ByVal frame() As Byte, ByVal ms As Integer) As Byte()
        udp.Client.ReceiveTimeout = ms
        udp.Send(frame, frame.Length, "127.0.0.1", port)
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        Try
            Return udp.Receive(from)
        Catch ex As SocketException
            Return Nothing
        End Try
    End Function

    <Fact>
    Public Sub Udp19021_VersionFrameIsAnsweredAndOneWithAWrongCrcDropped()
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim good() As Byte = Udp1Frame("V")
            Dim answer() As Byte = Nothing
            For i As Integer = 1 To 60
                answer = Ask(udp, 19021, good, 500)
                If answer IsNot Nothing Then Exit For
            Next
            Assert.NotNull(answer)
            Assert.Equal(2, answer(0))
            Assert.Equal(3, answer(answer.Length - 1))
            Dim bad() As Byte = CType(good.Clone(), Byte())
            bad(bad.Length - 2) = CByte(bad(bad.Length - 2) Xor 1)
            Assert.Null(Ask(udp, 19021, bad, 1500))
        End Using
    End Sub

    ' Device frame (1-based as the gateway builds them, b(0) = length) scrambled by the gateway's Crypto.
    Private Shared Function Scrambled(ByVal plain() As Byte, ByVal snr As Integer) As Byte()
        Dim wire(plain.Length - 1) As Byte
        Dim f As Object = FormatterServices.GetUninitializedObject(GetType(PELSAZO.pelsazoF))
        GetType(PELSAZO.pelsazoF).GetMethod("Crypto", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {CByte(&H3F), snr, plain, wire})
        Return wire
    End Function

    ' UDP 10002, a device command ("R", status): the gateway passes it on over COM A to the device
    ' stand-in on the pty's other end and sends the device's answer back.
    <Fact>
    Public Sub Udp10002_DeviceCommandIsAnsweredByTheDeviceOnComA()
        devices.NetManager.Start({"0", "3F:00000042", "/tmp/pelsazo-ttyS6"})
        Dim plain() As Byte = {10, &H41, &H3F, 0, 0, 0, &H42, CByte(Asc("R")), 0, 0, 13}
        plain(9) = CByte((&H3F + &H42 + Asc("R")) And 255)
        Dim wire() As Byte = Scrambled(plain, &H42)
        Dim frame() As Byte = Bytes(PELSAZO1.Encode_1_15(String.Concat(wire.Skip(1).Select(Function(x) Chr(x)))))
        Dim answer() As Byte = Nothing
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            For i As Integer = 1 To 30
                answer = Ask(udp, 10002, frame, 1000)
                If answer IsNot Nothing Then Exit For
            Next
        End Using
        Assert.NotNull(answer)
        Dim done As Boolean
        Dim a As String = PELSAZO1.Decode_1_15(String.Concat(answer.Select(Function(x) Chr(x))), done)
        Dim r() As Byte = Scrambled(New Byte() {CByte(Len(a))}.Concat(Bytes(a)).ToArray(), &H42)
        ' 61 | 3F | 00000042 | "r" | LEN | the request's checksum | status | data | sum | 0D
        Assert.Equal(New Byte() {&H61, &H3F, 0, 0, 0, &H42, CByte(Asc("r"))}, r.Skip(1).Take(7).ToArray())
        Assert.Equal(plain(9), r(9))
        Assert.Equal(13, r(r.Length - 1))
    End Sub

    ' UDP 10002, ITT command "K": the holidays are stored in the ITT database. InitProgram opens
    ' UDP 10002 only after COM A and B, which are the pty pairs here.
    ' Sends the holiday frame of 12/<day>/2030 in calendar <calendar>, after the frame <before>
    ' where one is given, until the ITT database holds the holiday; gives its calendar then.
    Private Function StoredHoliday(ByVal day As Byte, ByVal calendar As Byte, ByVal before() As Byte) As Object
        Dim plain(14) As Byte
        plain(0) = 14 : plain(1) = 1 : plain(2) = &H3F
        For i As Integer = 3 To 6 : plain(i) = &HFF : Next
        plain(7) = Asc("K") : plain(8) = 4
        plain(9) = day : plain(10) = 12 : plain(11) = 30 : plain(12) = calendar
        Dim wire() As Byte = Scrambled(plain, -1)
        Dim frame() As Byte = Bytes(PELSAZO1.Encode_1_15(String.Concat(wire.Skip(1).Select(Function(x) Chr(x)))))
        Dim found As Object = Nothing
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0)), db As New OdbcConnection("UID=DOMITTDBA;PWD=;DSN=itt4db-itt4")
            db.Open()
            Call New OdbcCommand("delete from domtronic.Feiertage", db).ExecuteNonQuery()
            For i As Integer = 1 To 60
                If before IsNot Nothing Then Ask(udp, 10002, before, 500)
                Ask(udp, 10002, frame, 500)
                found = New OdbcCommand("select FTagKalenderNr from domtronic.Feiertage where FeiertagsNr=1 and Datum='2030-12-" & day & "'", db).ExecuteScalar()
                If found IsNot Nothing OrElse Gateway.HasExited Then Exit For
            Next
        End Using
        Return found
    End Function

    <Fact>
    Public Sub Udp10002_HolidayFrameIsStoredInTheIttDatabase()
        Assert.Equal(5, CInt(StoredHoliday(24, 5, Nothing)))
    End Sub

    ' UDP 10002, a holiday frame of 256 bytes whose length byte (246) plus 10 is past a byte: the
    ' gateway drops it and stays up, so the holiday frame after it is stored.
    <Fact>
    Public Sub Udp10002_HolidayFrameTooLongForItsLengthByteIsDropped()
        Dim big() As Byte = Bytes(PELSAZO1.Encode_1_15(StrDup(6, Chr(0)) & "K" & Chr(246) & StrDup(248, Chr(0))))
        Dim found As Object = StoredHoliday(25, 6, big)
        Assert.False(Gateway.HasExited)
        Assert.Equal(6, CInt(found))
    End Sub

    ' xdotool: a user's mouse and keys on this display
    Private Shared Function XDo(ByVal args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim s As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function

    ' The Notepad stand-ins (stubs/notepad, on the PATH by db/setup.sh) started from this folder
    Private Function Notepads() As Integer()
        Return Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)) _
            .Where(Function(p) IsNumeric(p) AndAlso File.Exists("/proc/" & p & "/cmdline") AndAlso
                   File.ReadAllText("/proc/" & p & "/cmdline").Contains("Notepad.exe" & vbNullChar & Dir)) _
            .Select(Function(p) CInt(p)).ToArray()
    End Function

    ' The main window shows in debug mode. With Scroll Lock pressed on it once, a double click on
    ' its status bar's first panel opens pelsazo.ini in Notepad; pressed again, it opens nothing.
    <Fact>
    Public Sub ScrollLock_LetsTheStatusBarOpenPelsazoIniInNotepad()
        Gateway.Kill() : Gateway.WaitForExit()
        Gateway = Start("/DEBUGMODE")
        ' the main window, titled in the ini's language (GR)
        Dim w As String = ""
        For i As Integer = 1 To 120
            w = XDo("search --onlyvisible --name Hauptfenster").Trim()
            If w <> "" Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Dim height As Integer = CInt(XDo("getwindowgeometry --shell " & w).Split({vbLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("HEIGHT=")).Substring(7))
        Dim pressAndDoubleClick = Sub() XDo("mousemove --window " & w & " 40 " & (height - 8) & " windowfocus " & w & " key Scroll_Lock click --repeat 2 --delay 80 1")
        Try
            pressAndDoubleClick()
            For i As Integer = 1 To 40
                If Notepads().Length > 0 Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Assert.Single(Notepads())
            Process.GetProcessById(Notepads()(0)).Kill()
            pressAndDoubleClick()
            Threading.Thread.Sleep(5000)
            Assert.Empty(Notepads())
        Finally
            For Each p As Integer In Notepads()
                Process.GetProcessById(p).Kill()
            Next
        End Try
    End Sub

End Class
