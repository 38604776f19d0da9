Imports System.Diagnostics
Imports System.IO
Imports Xunit

''' <summary>
''' Declares as the parts write them (004_els5line DECLARES, 002_els5 DECLARES, 033_UDPListener
''' DECLARES); pack/unpack 4 as 005_belbeza and 030_els5psrv call them.
''' </summary>
Public Module Api
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Declare Function DeletePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpNull As Integer, ByVal lpFileName As String) As Integer
    Declare Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpNull As Integer, ByVal p2 As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
    Public Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal lpString As String) As Short
    Public Declare Function GlobalDeleteAtom Lib "kernel32" Alias "GlobalDeleteAtom" (ByVal nAtom As Short) As Short
    Public Declare Function M16C_crc16 Lib "vbntsvc.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    Declare Function CRC16_DataOnTransponder Lib "vbntsvc5.dll" (ByRef data_0 As Byte, ByVal len As Integer) As Short
    Public Declare Function DIALOGS_packPacket4 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal subcnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data_0 As Byte, ByVal packet_data_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Public Declare Function DIALOGS_unpackPacket4 Lib "vbntsvc5.dll" (ByRef pDataBuf_0 As Byte, ByVal iDataBufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByRef packet_timeout As Integer, ByRef pTypSnr_0 As Byte, ByRef pNonce_0 As Byte) As Integer
    Public Declare Function DIALOGS_packPacket3 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data7_0 As Byte, ByVal packet_data7_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Public Declare Function DIALOGS_unpackPacket3 Lib "vbntsvc5.dll" (ByRef pData7Buf_0 As Byte, ByVal iData7BufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByRef pTypSnr_0 As Byte) As Integer

    ''' <summary>Reads a value the way 004_els5line SearchIniString does.</summary>
    Public Function ReadIni(ByVal Inifile As String, ByVal Section As String, ByVal Key As String, ByVal DefaultString As String) As String
        Dim s As String = New String(vbNullChar, 512)
        Dim retsize As Integer = GetPrivateProfileString(Section & vbNullChar, Key & vbNullChar, DefaultString & vbNullChar, s, 512, Inifile & vbNullChar)
        Return Mid$(s, 1, retsize)
    End Function
End Module

''' <summary>The second process: "ini file section key" prints the value, "atom name" the atom.</summary>
Public Module SecondProcess
    Public Sub Main(ByVal args() As String)
        If args(0) = "ini" Then Console.Write(ReadIni(args(1), args(2), args(3), "-"))
        If args(0) = "atom" Then Console.Write(GlobalFindAtom(args(1)))
    End Sub

    Public Function Run(ByVal ParamArray args() As String) As String
        Dim exe As String = GetType(SecondProcess).Assembly.Location
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", Array.ConvertAll(args, Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            Dim o As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o
        End Using
    End Function
End Module

Public Class IniTests
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "els5ini" & Guid.NewGuid().ToString("N"))

    Private Function WinPath(ByVal name As String) As String
        Return "C:" & dir.Replace("/", "\") & "\" & name
    End Function

    <Fact>
    Public Sub ValueWrittenIsReadBackBySecondProcess()
        Directory.CreateDirectory(dir)
        Assert.NotEqual(0, WritePrivateProfileString("Line", "IPAddress", "127.0.0.1", Path.Combine(dir, "els5line.ini")))
        Assert.NotEqual(0, WritePrivateProfileString("Line", "Port", "9601", Path.Combine(dir, "els5line.ini")))
        ' another case of file, section and key, a Windows path
        Assert.Equal("127.0.0.1", Run("ini", WinPath("ELS5LINE.INI"), "LINE", "ipaddress"))
        Assert.Equal("127.0.0.1", ReadIni(WinPath("Els5Line.ini"), "line", "IPADDRESS", ""))
        Assert.Equal("[Line]" & vbCrLf & "IPAddress=127.0.0.1" & vbCrLf & "Port=9601" & vbCrLf, File.ReadAllText(Path.Combine(dir, "els5line.ini")))
    End Sub

    <Fact>
    Public Sub UpdateAndDeleteKeepTheOtherEntries()
        Directory.CreateDirectory(dir)
        Dim f As String = Path.Combine(dir, "els5.ini")
        File.WriteAllText(f, "; comment" & vbLf & "[DB]" & vbLf & "User = admin" & vbLf & "SQLstart=$(ODBC)" & vbLf & vbLf & "[Lang]" & vbLf & "lg=de" & vbLf)
        WritePrivateProfileString("db", "user", "quadalin", f)
        WritePrivateProfileString("db", "DSN", "els5", f)
        WritePrivateProfileString("New", "k", "v", f)
        Assert.Equal("; comment" & vbLf & "[DB]" & vbLf & "User=quadalin" & vbLf & "SQLstart=$(ODBC)" & vbLf & "DSN=els5" & vbLf & vbLf & "[Lang]" & vbLf & "lg=de" & vbLf & "[New]" & vbLf & "k=v" & vbLf, File.ReadAllText(f))
        DeletePrivateProfileString("DB", "SQLstart", 0, f)
        DeletePrivateProfileSection("lang", 0, 0, f)
        Assert.Equal("; comment" & vbLf & "[DB]" & vbLf & "User=quadalin" & vbLf & "DSN=els5" & vbLf & vbLf & "[New]" & vbLf & "k=v" & vbLf, File.ReadAllText(f))
        Assert.Equal("none", ReadIni(f, "DB", "SQLstart", "none"))
        Assert.Equal("none", ReadIni(f, "Lang", "lg", "none"))
        Assert.Equal("none", ReadIni(Path.Combine(dir, "missing.ini"), "DB", "User", "none"))
    End Sub
End Class

Public Class AtomTests
    <Fact>
    Public Sub AtomAddedHereIsFoundInSecondProcess()
        Dim name As String = "LINE5_" & Guid.NewGuid().ToString("N").Substring(0, 8) & "_CHECKCMD"
        Dim a As Short = GlobalAddAtom(name)
        Assert.True(a <> 0)
        Assert.Equal(CStr(a), Run("atom", name.ToLower()))
        Assert.Equal(0S, GlobalDeleteAtom(a))
        Assert.Equal("0", Run("atom", name))
    End Sub

    <Fact>
    Public Sub AtomIsReferenceCounted()
        Dim name As String = "CHECK_ALARM5_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim a As Short = GlobalAddAtom(name)
        Assert.Equal(a, GlobalAddAtom(name))
        Assert.Equal(0S, GlobalDeleteAtom(a))
        Assert.Equal(a, GlobalFindAtom(name))
        Assert.Equal(0S, GlobalDeleteAtom(a))
        Assert.Equal(0S, GlobalFindAtom(name))
        Assert.Equal(a, GlobalDeleteAtom(a))
    End Sub
End Class

Public Class CrcAndPacketTests
    ''' <summary>038_DalraDex DOMCom2.M16C_crc16, as written there.</summary>
    Private Shared Function ManagedCrc(ByVal input As Byte, ByVal crc As UShort) As UShort
        For i As Integer = 0 To 7
            Dim flip As UShort = If(((crc And 1US) Xor (input And 1)) = 1, &H8408US, 0US)
            crc = crc >> 1
            crc = crc Xor flip
            input = input >> 1
        Next
        Return crc
    End Function

    <Fact>
    Public Sub CrcOfKnownBytes()
        Dim data As Byte() = System.Text.Encoding.ASCII.GetBytes("123456789")
        Dim cks As Short = 0
        Dim managed As UShort = 0
        For Each b As Byte In data
            cks = M16C_crc16(b, cks)
            managed = ManagedCrc(b, managed)
        Next
        Assert.Equal(&H2189S, cks)
        Assert.Equal(CUShort(&H2189), managed)
        Assert.Equal(cks, CRC16_DataOnTransponder(data(0), data.Length))
        ' a frame checked with its own CRC appended (low byte first) gives 0, as 016 relies on
        cks = M16C_crc16(&H89, cks)
        Assert.Equal(0S, M16C_crc16(&H21, cks))
        ' results of &H8000 and more come back negative
        Assert.Equal(&H8408S, M16C_crc16(&H80, 0))
    End Sub

    <Fact>
    Public Sub PacketIsUnpackedAsPacked()
        Dim buf(255) As Byte
        Dim routing(83) As Byte
        routing(0) = &H26 : routing(4) = 7
        Dim self() As Byte = {1, 0, 0, 0, 5}
        Dim data() As Byte = {&HDF, 2, &HAB, &HCD}
        Dim n As Integer = DIALOGS_packPacket4(buf(0), buf.Length, routing(0), &H5F5E1234L, 5, 2, 20, 69, data(0), data.Length, self(0))
        Assert.True(n > data.Length)
        Dim outbuf(255) As Byte
        Dim nonce(23) As Byte
        Dim timeout As Integer
        Dim k As Integer = DIALOGS_unpackPacket4(outbuf(0), outbuf.Length - 6, buf(0), n, routing(0), 0L, timeout, self(0), nonce(0))
        Assert.Equal(data.Length, k)
        Assert.Equal(data, outbuf.Take(k).ToArray())
        Assert.Equal(20, timeout)
        ' time, counter and subcounter low byte first, as 005 and 030 read the nonce
        Assert.Equal(New Byte() {&H34, &H12, &H5E, &H5F, 0, 0, 0, 0, 5, 0, 0, 0, 2, 0, 0, 0}, nonce.Take(16).ToArray())
        buf(14) = buf(14) Xor 1
        Assert.True(DIALOGS_unpackPacket4(outbuf(0), 250, buf(0), n, routing(0), 0L, timeout, self(0), nonce(0)) < 0)
        buf(14) = buf(14) Xor 1
        Assert.True(DIALOGS_unpackPacket4(outbuf(0), 2, buf(0), n, routing(0), 0L, timeout, self(0), nonce(0)) < 0)

        ' packet 3 as 002 dalvobexe unpacks it: output from index 1, the result is the last filled index
        Dim seq(4) As Byte
        data = New Byte() {&H41, 1, 9}
        n = DIALOGS_packPacket3(buf(0), buf.Length, routing(0), 1L, 3, 0, 0, data(0), data.Length, seq(0))
        Dim recvbuf(255) As Byte
        Dim res As Integer = DIALOGS_unpackPacket3(recvbuf(1), 250, buf(0), n, routing(0), 1L, 0, seq(0))
        Assert.Equal(3, res)
        Assert.Equal(9, recvbuf(res))
    End Sub
End Class
