Friend Class IP_FCT

#Region "Public-Functions"

    Public Function IpToLong(ByVal ip As String) As Integer
        Dim r As Integer
        If IsIpAddr(ip) Then
            r = valHexStrI(IpToString4Hex(ip))
        End If
        Return r
    End Function

    Public Function LongToIP(ByVal lIP As Integer) As String
        Dim i As Integer
        Dim x As String
        Dim h2 As String

        x = hex0(lIP, 8)
        ' 000A0B0C
        For i = 1 To 8 Step 2
            h2 = valHexStrB(Mid(x, i, 2))
            If i = 1 Then
                LongToIP = h2
            Else
                LongToIP = LongToIP & "." & h2
            End If
        Next i
    End Function

    Public Function IpToString4Hex(ByVal ip As String) As String
        ' returns: 032D7BDE , if ip = 3.45.123.222
        ' returns: 00000000 , if ip is wrong formated

        Dim xPoint1 As Integer
        Dim xPoint2 As Integer

        On Error GoTo Error1
        xPoint1 = 1
        xPoint2 = InStr(xPoint1, ip, ".", CompareMethod.Text)
        IpToString4Hex = hex0(Val(Mid(ip, xPoint1, xPoint2 - xPoint1)), 2)

        xPoint1 = xPoint2 + 1
        xPoint2 = InStr(xPoint1, ip, ".", CompareMethod.Text)
        IpToString4Hex = IpToString4Hex & hex0(Val(Mid(ip, xPoint1, xPoint2 - xPoint1)), 2)

        xPoint1 = xPoint2 + 1
        xPoint2 = InStr(xPoint1, ip, ".", CompareMethod.Text)
        IpToString4Hex = IpToString4Hex & hex0(Val(Mid(ip, xPoint1, xPoint2 - xPoint1)), 2)

        xPoint1 = xPoint2 + 1
        IpToString4Hex = IpToString4Hex & hex0(Val(Mid(ip, xPoint1)), 2)

ExitFct:
        Exit Function
Error1:
        IpToString4Hex = New String("0", 8)
        Resume ExitFct
    End Function

    Public Function IsIpAddr(ByVal ip As String) As Boolean
        ' the form of ip MUST BE: 0.0.0.0
        '         happens to be:  33.66.55.22 - 123.122.555.245
        Dim ipX() As String
        Dim ipP As String
        Dim i As Integer

        If Len(ip) > 15 Then GoTo err2

        ipX = Split(ip, ".", -1, CompareMethod.Text)
        If UBound(ipX) <> 3 Then GoTo err2

        For i = 0 To 3
            ipP = ipX(i)
            If Len(ipP) = 0 Or Len(ipP) > 3 Then GoTo err2
            If ipP Like "*[!0-9]*" OrElse Val(ipP) > 255 Then GoTo err2
        Next i

        IsIpAddr = True
        Exit Function
err2:
        IsIpAddr = False
    End Function

    Private Function RemoteHostIP(ByVal hostname As String, ByVal IPIndex As Integer) As String
        Dim r As Integer
        Dim iphe As System.Net.IPHostEntry
        Dim ipad As System.Net.IPAddress
        Dim n As Integer
        Dim m As Integer

        iphe = Nothing
        ipad = Nothing

        On Error GoTo ErrRhip
        iphe = System.Net.Dns.GetHostEntry(hostname)

        ' How many IP-Adresses?
        n = -1
        m = UBound(iphe.AddressList, 1)
        If IPIndex >= 0 And IPIndex <= m Then
            For r = 0 To m
                ipad = iphe.AddressList(r)
                If ipad.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    n = n + 1
                    If n = IPIndex Then
                        Return ipad.ToString
                    End If
                End If
            Next
        End If

ExitFct:
        Return ""

ErrRhip:
        Dim errn As Integer
        Dim errt As String

        errn = Err.Number
        errt = Err.Description

        Resume ExitFct
    End Function

    Public Function IsInvalidHostname(ByVal hostname As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim c As String

        If Trim(hostname) = "" Then
            IsInvalidHostname = True
            Exit Function
        End If

        hostname = UCase(hostname)

        j = Len(hostname)
        For i = 1 To j
            c = Mid(hostname, i, 1)
            If c = "-" OrElse c = "." Then
                ' erlaubt
            Else
                If c < "0" OrElse c > "9" Then
                    If c < "A" OrElse c > "Z" Then
                        IsInvalidHostname = True
                        Exit Function
                    End If
                End If
            End If
        Next i
        IsInvalidHostname = False
    End Function

    Public Function IsIncompleteIpAddr(ByVal ip As String) As Boolean
        If Trim(ip) = "" Then
            IsIncompleteIpAddr = False
            Exit Function
        End If

        If InStr(1, ip, ".", CompareMethod.Text) = 0 Then
            IsIncompleteIpAddr = False
            Exit Function
        End If

        If IsNumeric(Replace(ip, ".", "", 1, -1, CompareMethod.Text)) = False Then
            IsIncompleteIpAddr = False
            Exit Function
        End If

        IsIncompleteIpAddr = True
    End Function

    Public Function Get_RemoteIP(ByVal hostname As String, Optional ByVal IPIndex As Integer = 0) As String
        If IsIpAddr(hostname) Then
            Get_RemoteIP = hostname
        Else
            Get_RemoteIP = RemoteHostIP(hostname, IPIndex)
        End If
    End Function
#End Region

End Class
