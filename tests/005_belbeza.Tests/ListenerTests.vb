Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Xunit
Imports belbeza

' An intelligent reader's event, forwarded as the PSRV does (SDATA, the reader's address, the
' 87-byte dialog), goes through belbeza's own start, device list and listener. The tests begin
' behind the licence row (SM_ANLAGEN_NR, set from quadalin.ELS_Config) and the database login.
Public Class ListenerTests

    Public Declare Function DIALOGS_packPacket4 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal subcnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data_0 As Byte, ByVal packet_data_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Public Declare Function DIALOGS_unpackPacket4 Lib "vbntsvc5.dll" (ByRef pDataBuf_0 As Byte, ByVal iDataBufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByRef packet_timeout As Integer, ByRef pTypSnr_0 As Byte, ByRef pNonce_0 As Byte) As Integer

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

    <Fact>
    Public Sub ReaderEventIsAnsweredDbDownWhileTheDatabaseIsNotReached()
        WriteDeviceList(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "psrv-dx1.dat"))
        Assert.True(ITT_MAIN.MainInit())
        ITT_MAIN.SM_ANLAGEN_NR = "0100000007"
        Dim f As New belbezaF
        f.Show()
        Using reader As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim port As Integer = CType(reader.Client.LocalEndPoint, IPEndPoint).Port
            Dim dst() As Byte = {1, 0, 0, 0, 7}
            Dim self() As Byte = {&H26, 0, 0, &H12, &H34}
            Dim data(33) As Byte
            data(0) = &HDF : data(1) = 32 : data(2) = &H11 : data(6) = &H55
            Dim pkt(255) As Byte
            Dim n As Integer = DIALOGS_packPacket4(pkt(0), pkt.Length, dst(0), 1000L, 3, 4, 20, 5, data(0), data.Length, self(0))
            Dim dgram As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("SDATA"))
            dgram.AddRange({127, 0, 0, 1, CByte(port \ 256), CByte(port And 255)})
            dgram.AddRange(pkt.Take(n))
            Assert.Equal(98, dgram.Count)
            Dim t As Date = Now.AddSeconds(1)
            While Now < t
                Application.DoEvents()
            End While
            Dim srv As IPEndPoint = Nothing
            For Each a As IPAddress In Dns.GetHostEntry("").AddressList
                If a.AddressFamily = AddressFamily.InterNetwork AndAlso srv Is Nothing Then srv = New IPEndPoint(a, ITT_MAIN.udpConnectPort)
            Next
            reader.Send(dgram.ToArray(), dgram.Count, srv)
            t = Now.AddSeconds(10)
            While reader.Available = 0 AndAlso Now < t
                Application.DoEvents()
            End While
            Assert.True(reader.Available > 0)
            Dim from As IPEndPoint = Nothing
            Dim reply() As Byte = reader.Receive(from)
            Dim outbuf(255) As Byte, nonce(23) As Byte, tmo As Integer
            Dim k As Integer = DIALOGS_unpackPacket4(outbuf(0), 250, reply(0), reply.Length, dst(0), 0L, tmo, self(0), nonce(0))
            ' DF02: the reader is told that the database is down; the nonce is the request's own
            Assert.Equal(New Byte() {&HDF, 1, 2}, outbuf.Take(k).ToArray())
            Assert.Equal(New Byte() {&HE8, 3, 0, 0, 0, 0, 0, 0, 3, 0, 0, 0, 4, 0, 0, 0}, nonce.Take(16).ToArray())
            ' the listener thread ends at its next datagram
            DATABASE1.CancelProgram = True
            reader.Send(New Byte() {0}, 1, srv)
        End Using
    End Sub

End Class
