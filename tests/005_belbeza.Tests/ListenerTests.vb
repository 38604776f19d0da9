Imports System.Data.Odbc
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Xunit
Imports belbeza

' An intelligent reader's event, forwarded as els5psrv does (SDATA, the reader's address, the
' 87-byte dialog), goes through belbeza's own start, device list, listener and database lookup.
' The tests begin behind the licence row quadalin.ELS_Config: they set what Get_ELS_Config would
' have read from it (plant number 7, configuration 0) and the connection state it leaves.
Public Class ListenerTests

    Private Shared Form As belbezaF
    Private Shared Server As IPEndPoint
    Private Shared Failure As String

    ' psrv-dx1.dat as els5line writes it: one active MF5 reader 2F/00001234 at 127.0.0.1 with its
    ' shared key, plant number 7, then the end record; every block AES-encrypted with ELS2Key.
    Private Shared Sub WriteDeviceList(ByVal f As String)
        Dim aes As New AES128
        Dim r As New CONSTS1.PSrvFileType
        r.Initialize()
        Dim b1() As Byte = {1, &H2F, 0, 0, &H12, &H34, 1, 5, 0, 0, 0, 0, 0, 0, 0, 7}
        Array.Copy(b1, r.tf1_TypSNrAk, 16)
        r.tf2_IPAddr(0) = 2
        Text.Encoding.ASCII.GetBytes("127.0.0.1").CopyTo(r.tf2_IPAddr, 1)
        r.tf3_xdesc(0) = 3 : r.tf4_xdesc(0) = 4 : r.tf5_xdesc(0) = 5 : r.tf6_xdesc(0) = 6
        For i As Integer = 0 To 15
            r.tf7_AESKey(i) = CByte(i + 1) : r.tf8_AESKey(i) = CByte(i + 17)
        Next
        For Each blk As Byte() In {r.tf1_TypSNrAk, r.tf2_IPAddr, r.tf3_xdesc, r.tf4_xdesc, r.tf5_xdesc, r.tf6_xdesc, r.tf7_AESKey, r.tf8_AESKey, r.tf9_AESKey, r.tfA_AESKey}
            aes.Encrypt4(blk, aes.ELS2Key, 10)
        Next
        Dim e As New CONSTS1.PSrvFileType
        e.Initialize()
        aes.Encrypt4(e.tf1_TypSNrAk, aes.ELS2Key, 10)
        If IO.File.Exists(f) Then IO.File.Delete(f)
        FileOpen(1, f, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, Len(r))
        FilePut(1, r, 1)
        FilePut(1, e, 2)
        FileClose(1)
    End Sub

    ' belbeza's start as the program makes it, as the README starts it (/debugmode: the trace in its
    ' window, where each event's lines are written), once for all tests: the reader 2F/00001234 is device
    ' 12 in the database; persons 42 and 43 hold cards 0C/00000055 and 0C/00000077, each with time
    ' zone 5 on it.
    Private Shared Sub Start()
        If Failure IsNot Nothing Then Return
        Failure = ""
        Using db As New OdbcConnection("DSN=els5db-els5;UID=quadalin;PWD=")
            db.Open()
            Sql(db, "delete from quadalin.Device_Rechte where StammNr in (?,?) or DeviceNr=?", 42, 43, 12)
            Sql(db, "delete from quadalin.Devices where DeviceNr=? or DeviceSerienNr=?", 12, "00001234")
            Sql(db, "delete from quadalin.Stamms where StammNr in (?,?) or TransponderSNr in (?,?,?)", 42, 43, "00000055", "00000066", "00000077")
            Sql(db, "insert into quadalin.Devices (DeviceNr,DeviceTyp,DeviceSerienNr) values (?,?,?)", 12, "2F", "00001234")
            For Each p As Object() In {New Object() {42, "00000055", "Muster", "Eva"}, New Object() {43, "00000077", "Beispiel", "Udo"}}
                Sql(db, "insert into quadalin.Stamms (StammNr,StammTyp,TransponderTyp,TransponderSNr,Name,Vorname,gesperrt,Gueltig_von,Gueltig_bis,ExtensionParticipation) values (?,?,?,?,?,?,?,?,?,?)",
                    p(0), "0", "0C", p(1), p(2), p(3), 0, "2020-01-01 00:00:00", "2090-12-31 23:00:00", 0)
                Sql(db, "insert into quadalin.Device_Rechte (StammNr,DeviceNr,ZeitzonenNr) values (?,?,?)", p(0), 12, 5)
            Next
        End Using
        WriteDeviceList(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "psrv-dx1.dat"))
        ' the program's start on its own thread: MainInit, then the main form (its default instance)
        Dim ui As New Threading.Thread(Sub()
                                           If Not ITT_MAIN.MainInit() Then Failure = "MainInit" : Return
                                           ITT_MAIN.ANLAGEN_NR = 7
                                           ITT_MAIN.SM_ANLAGEN_NR = "0100000007"
                                           ITT_MAIN.PRO_TRSCONFIG = 0
                                           ITT_MAIN.ElsConOk = True
                                           ITT_MAIN.DO_DEBUGMODE = True ' /debugmode
                                           Form = Global.belbeza.My.MyProject.Forms.belbezaF
                                           Try
                                               Application.Run(Form)
                                           Catch ex As Exception
                                               Failure = ex.ToString()
                                           End Try
                                       End Sub)
        ui.IsBackground = True
        ui.Start()
        WaitFor(20000, Function() Failure <> "" OrElse (Form IsNot Nothing AndAlso Form.stb2.Items(0).Text.EndsWith(")")))
        Assert.Equal("", Failure)
        WaitFor(1000, Function() False)
        ' the address belbeza reports in its status line, "ELS5 ISRV1: host (address)"
        Dim s As String = Form.stb2.Items(0).Text
        Server = New IPEndPoint(IPAddress.Parse(s.Substring(s.LastIndexOf("("c) + 1).TrimEnd(")"c)), ITT_MAIN.udpConnectPort)
    End Sub

    Private Shared Sub Sql(ByVal db As OdbcConnection, ByVal q As String, ByVal ParamArray v() As Object)
        Dim c As New OdbcCommand(q, db)
        For Each x As Object In v
            c.Parameters.AddWithValue("p" & c.Parameters.Count, x)
        Next
        c.ExecuteNonQuery()
    End Sub

    Private Shared Sub WaitFor(ByVal ms As Integer, ByVal done As Func(Of Boolean))
        Dim t As Date = Now.AddMilliseconds(ms)
        While Not done() AndAlso Now < t
            Threading.Thread.Sleep(5)
        End While
    End Sub

    Private Shared ReadOnly Dst() As Byte = {1, 0, 0, 0, 7}
    Private Shared ReadOnly Self() As Byte = {&H26, 0, 0, &H12, &H34}

    ' the reader's event for card 0C/<snr>, as the PSRV forwards it from the reader's port
    Private Shared Sub SendEvent(ByVal reader As UdpClient, ByVal snr As Byte, Optional ByVal dlHigh As Byte = 0)
        Dim port As Integer = CType(reader.Client.LocalEndPoint, IPEndPoint).Port
        Dim data(33) As Byte
        data(0) = &HDF : data(1) = 32 : data(2) = &HC : data(6) = snr : data(30) = 10 : data(33) = dlHigh
        Dim pkt(255) As Byte
        Dim n As Integer = ITT_MAIN.DIALOGS_packPacket4(pkt(0), pkt.Length, Dst(0), 1000L, 3, 4, 20, 5, data(0), data.Length, Self(0))
        Dim dgram As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("SDATA"))
        dgram.AddRange({127, 0, 0, 1, CByte(port \ 256), CByte(port And 255)})
        dgram.AddRange(pkt.Take(n))
        Assert.Equal(98, dgram.Count)
        reader.Send(dgram.ToArray(), dgram.Count, Server)
    End Sub

    Private Shared Function Unpack(ByVal p() As Byte, ByVal n As Integer) As Byte()
        Dim outbuf(255) As Byte, nonce(23) As Byte, tmo As Integer
        Dim k As Integer = ITT_MAIN.DIALOGS_unpackPacket4(outbuf(0), 250, p(0), n, Dst(0), 0L, tmo, Self(0), nonce(0))
        Return outbuf.Take(k).ToArray()
    End Function

    ' belbeza's answer to the event on the reader's UDP port
    Private Shared Function Answer(ByVal reader As UdpClient) As Byte()
        WaitFor(10000, Function() reader.Available > 0)
        Assert.True(reader.Available > 0)
        Dim from As IPEndPoint = Nothing
        Dim reply() As Byte = reader.Receive(from)
        Return Unpack(reply, reply.Length)
    End Function

    ' The same reader shows first a card that no person holds, then person 42's card: both events
    ' get DF00 at once (belbeza answers before it looks the card up); only the known card's terminal
    ' is then programmed, and its right's time zone 5 goes out as access code 06; the known card
    ' shown once more is answered too.
    <Fact>
    Public Sub ReaderEventIsAnsweredAndOnlyAKnownCardIsProgrammed()
        Start()
        Using reader As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim tcp As New TcpListener(CType(reader.Client.LocalEndPoint, IPEndPoint))
            tcp.Start()
            SendEvent(reader, &H66)
            Assert.Equal(New Byte() {&HDF, 1, 0}, Answer(reader))
            WaitFor(3000, Function() tcp.Pending())
            Assert.False(tcp.Pending())
            tcp.Stop()
        End Using
        Using reader As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim tcp As New TcpListener(CType(reader.Client.LocalEndPoint, IPEndPoint))
            tcp.Start()
            SendEvent(reader, &H55)
            Assert.Equal(New Byte() {&HDF, 1, 0}, Answer(reader))
            ' the terminal is programmed command by command; it answers each with result 00
            WaitFor(10000, Function() tcp.Pending())
            Dim cmds As New List(Of String)
            Using c As TcpClient = tcp.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                Dim buf(1023) As Byte
                While True
                    WaitFor(4000, Function() s.DataAvailable)
                    If Not s.DataAvailable Then Exit While
                    Dim d() As Byte = Unpack(buf, s.Read(buf, 0, buf.Length))
                    cmds.Add(BitConverter.ToString(d).Replace("-", ""))
                    Dim ok() As Byte = {d(0), 1, 0}, pkt(255) As Byte
                    Dim n As Integer = ITT_MAIN.DIALOGS_packPacket4(pkt(0), pkt.Length, Dst(0), 1000L, 1, 0, 20, 5, ok(0), 3, Self(0))
                    s.Write(pkt, 0, n)
                End While
            End Using
            tcp.Stop()
            ' the right's time zone 5 goes out as access code 06 in the first A7 command
            Assert.Equal(New String() {"EC", "EC", "EC", "F4", "A7"}, cmds.Select(Function(x) x.Substring(0, 2)).ToArray())
            Assert.Equal("A713000C00000055000000A0010000FFFFFF061F00", cmds(4))
        End Using
        ' the programmed card is written back (ST_T1=now(*)) and the listener goes on: the card
        ' shown again is answered as well
        Using db As New OdbcConnection("DSN=els5db-els5;UID=quadalin;PWD=")
            db.Open()
            Dim t1 As New OdbcCommand("select ST_T1 from quadalin.Stamms where StammNr=42", db)
            WaitFor(5000, Function() Not IsDBNull(t1.ExecuteScalar()))
            Assert.IsType(Of Date)(t1.ExecuteScalar())
        End Using
        Using reader As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            SendEvent(reader, &H55)
            Assert.Equal(New Byte() {&HDF, 1, 0}, Answer(reader))
        End Using
    End Sub

    ' A transponder whose download counter (bytes 28-31 of the event, low byte first) has its high
    ' bit set, as an erased one reads FF, is answered like any other: the listener goes on.
    <Fact>
    Public Sub EventWithHighDownloadCounterIsAnswered()
        Start()
        Using reader As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            SendEvent(reader, &H66, &HFF)
            Assert.Equal(New Byte() {&HDF, 1, 0}, Answer(reader))
        End Using
    End Sub

    ' The device stand-in's intelligent reader 2F/00001234, pointed at belbeza's address, shows
    ' person 43's card: belbeza answers it and programs it over TCP, and writes the card back
    ' only when the reader has answered every command with 00.
    <Fact>
    Public Sub DeviceStandInReaderIsAnsweredAndProgrammed()
        Start()
        devices.NetManager.Start({"0", "ITT:2F:00001234:" & Server.Address.ToString() & ":" & Server.Port & ":00000007"})
        devices.NetManager.Find(&H2F, &H1234UI).Present(&HC, &H77UI)
        Using db As New OdbcConnection("DSN=els5db-els5;UID=quadalin;PWD=")
            db.Open()
            Dim t1 As New OdbcCommand("select ST_T1 from quadalin.Stamms where StammNr=43", db)
            WaitFor(15000, Function() Not IsDBNull(t1.ExecuteScalar()))
            Assert.IsType(Of Date)(t1.ExecuteScalar())
        End Using
    End Sub

End Class
