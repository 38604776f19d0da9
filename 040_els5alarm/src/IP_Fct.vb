Option Compare Text
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Class IP_FCT

    ''' <summary>
    ''' An invalid address returns Nothing, which for Integer is 0, so 0 also stands for "not an
    ''' address".
    ''' </summary>
    Public Function IpToLong(ip As String) As Integer
        ' IP-Adresse als String, uebergeben gemaess  xxx.xxx.xxx.xxx
        ' IP-Adresse als vorzeichenlosen long-wert in Intel-Byte-Reihenfolge zurückliefern
        Dim sIP As String
        If (Not IsIpAddr(ip)) Then Return Nothing
        ' ---
        sIP = IpToString4Hex(ip) ' String aus acht Hex-stellen in Intel-Byte-Reihenfolge
        Return valHexStrI(sIP)
    End Function

    Public Function LongToIP(lIP As Integer) As String
        ' IP-Adresse Lonwert (Long-Signed oder Unsigned) als Xxx.xxx.xxx.xxx zurueckliefern
        Dim sIP As String
        Dim iStart As Integer
        Dim bTeil As Byte
        ' The loop below reads exactly four two-character pieces at positions 1, 3, 5 and 7, so
        ' this string must be eight characters.
        sIP = hex0(lIP, 8)
        LongToIP = ""
        iStart = 1
        Do
            bTeil = valHexStrB(Mid(sIP, iStart, 2))
            If (iStart = 1) Then LongToIP = bTeil Else LongToIP = LongToIP & "." & bTeil
            iStart = iStart + 2
        Loop While (iStart <= 8)
    End Function

    Public Function IpToString4Hex(ip As String) As String
        ' 4er Adress-String xxx.xxx.xxx.xxx umwandeln in 8er Hex-String in Intel-Byte-Reihenfolge
        Dim lPos As Integer
        Dim iPos As Integer
        Dim Offset As Integer
        Dim sIP As String
        sIP = ""
        Offset = 1

        ' If a dot is missing, InStr gives 0 and the length becomes negative. Mid then raises and
        ' the handler returns eight zeros.
        On Error GoTo PunktNotFound
        iPos = InStr(Offset, ip, ".") '"." finden:
        'iPos liefert Position des Punktes
        'lPos liefert die Stelle des Zeichens, dass ausgelesen werden soll
        lPos = iPos - Offset
        sIP = hex0(CLng(Val(Mid(ip, Offset, lPos))), 2)
        Offset = iPos + 1

        iPos = InStr(Offset, ip, ".") 'nächsten Punkt finden......
        lPos = iPos - Offset
        sIP = sIP & hex0(CLng(Val(Mid(ip, Offset, lPos))), 2)
        Offset = iPos + 1 'Offset für Startposition erhöhen

        iPos = InStr(Offset, ip, ".") 'nächsten Punkt finden......
        lPos = iPos - Offset
        sIP = sIP & hex0(CLng(Val(Mid(ip, Offset, lPos))), 2)
        Offset = iPos + 1 'Offset für Startposition erhöhen

        sIP = sIP & hex0(CLng(Val(Mid(ip, Offset))), 2)

EXIT_IplotS:
        IpToString4Hex = sIP
        Exit Function

PunktNotFound:
        sIP = New String("0", 8)
        Resume EXIT_IplotS
    End Function

    Public Function IsIpAddr(ip As String) As Boolean
        ' Rueckgabe TRUE wenn vierer IP-String verwendbar
        Dim sElem As String
        Dim astrIP() As String

        ' Four parts of one to three digits each, none above 255, at most 15 characters in all.
        If (Len(ip) > 15) Then Exit Function              ' zu lang fuer xxx.xxx.xxx.xxx
        astrIP = Split(ip, ".")
        If (UBound(astrIP) <> 3) Then Exit Function   ' wenn nicht genau 3 Punkte

        For Each sElem In astrIP
            If (Len(sElem) = 0 Or Len(sElem) > 3) Then Exit Function
            If (sElem Like "*[!0-9]*" OrElse Val(sElem) > 255) Then Exit Function
        Next
        IsIpAddr = True  ' Wenn es keine Fehler gab
    End Function

    'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/script56/html/vbwlkgetremotehostipbyhostname.asp
    Private Function RemoteHostIP(hostname As String, IPIndex As Integer) As String
        Dim lErrNumber As Integer
        Dim sErrMessage As String
        Dim iIP As Integer
        Dim hostInfo As IPHostEntry = Nothing
        Dim IP As IPAddress = Nothing
        Dim iIPCount As Integer

        On Error GoTo ERR_GetRemoteHostIP

        hostInfo = Dns.GetHostEntry(hostname)
        iIPCount = -1
        ' The bound is checked against the whole list, IPv6 entries included. An index past the
        ' last IPv4 entry therefore falls through to "".
        If (IPIndex < 0 Or IPIndex > UBound(hostInfo.AddressList)) Then Return ""

        For iIP = 0 To UBound(hostInfo.AddressList)
            IP = hostInfo.AddressList(iIP)

            ' IPIndex counts only IPv4 entries, so index 0 is the first IPv4 address, not the
            ' first entry.
            If (IP.AddressFamily = AddressFamily.InterNetwork) Then
                iIPCount = iIPCount + 1
                If (iIPCount = IPIndex) Then Return IP.ToString()
            End If
        Next

EXIT_GetRemoteHostIP:
        RemoteHostIP = ""

        Exit Function
' Any lookup error, such as an unknown host, ends in an empty string instead of an exception.
ERR_GetRemoteHostIP:
        lErrNumber = Err.Number
        sErrMessage = Err.Description
        Resume EXIT_GetRemoteHostIP
    End Function

    Public Function IsInvalidHostname(hostname As String) As Boolean
        Dim StrASCII As String
        Dim lPos As Integer
        Dim sChar As String
        'see https://www.ietf.org/rfc/rfc1034.txt, RFC 1034 - DOMAIN NAMES - CONCEPTS AND FACILITIES, section 3.1 NAME SPACE SPECIFICATIONS AND TERMINOLOGY
        If (Trim(hostname) = "") Then Return True
        StrASCII = UCase(hostname)
        For lPos = 1 To Len(StrASCII)
            sChar = Mid(StrASCII, lPos, 1)
            Select Case AscW(sChar)
                Case AscW("-")
                Case AscW(".")
                Case AscW("0") To AscW("9")
                Case AscW("A") To AscW("Z")
                Case Else
                    Return True 'Invalid Hostname Character Enaoutered
            End Select
        Next
        IsInvalidHostname = False 'Hostname contains only valid characters.
    End Function

    Public Function IsIncompleteIpAddr(ip As String) As Boolean
        ' Rueckgabe TRUE wenn es wie ein unvollstaendiger IP-Adressstring aussieht
        ' unvollstandige Adressstrings, also zwischen 3 und 15 Stellen koennen vom Netz-Treiber
        ' komplettiert werden:  192.1.2  oder 192.2 werden zu
        '                     192.1.0.2 bzw. 192.0.0.2
        Dim iPos As Integer
        Dim sSign As String
        If (Trim(ip) = "") Then Return False ' NICHT unvollstandig
        iPos = InStr(1, ip, ".")
        If (iPos = 0) Then Return False ' Also kein Punkt
        If (UBound(Split(ip, ".")) > 2) Then Return False ' vier oder mehr Teile, nicht unvollstaendig
        sSign = Replace(ip, ".", "")
        If (Not IsNumeric(sSign)) Then Return False

        Return True ' Wenn es keine Fehler gab
    End Function

    Public Function Get_RemoteIP(hostname As String, Optional IPIndex As Integer = 0) As String
        ' A dotted address is returned unchanged without any DNS lookup, and IPIndex is then
        ' ignored.
        If (IsIpAddr(hostname)) Then Return hostname
        Return RemoteHostIP(hostname, IPIndex)
    End Function

End Class
