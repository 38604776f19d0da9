' Converts dotted IPv4 text to and from a 32-bit Integer, checks dotted-quad text, and resolves
' host names to IPv4 addresses. IpToLong converts only text that IsIpAddr accepts, and packs it
' through the eight-character string from IpToString4Hex. LongToIP reverses this one two-character
' pair at a time. Get_RemoteIP returns accepted text unchanged and otherwise asks DNS through
' RemoteHostIP, which returns an empty string on any failure.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Net
Imports System.Net.Sockets
Friend Class IP_FCT
	Function IpToLong(ByVal ip As String) As Integer
		Dim ipString As String
		' Text that fails validation leaves the result at its default of 0.
		If IsIpAddr(ip) Then
            ipString = IpToString4Hex(ip)
            IpToLong = valHexStrI(ipString)
        End If
	End Function
	Function LongToIP(ByVal lIP As Integer) As String
		Dim d As Byte
		Dim h As String
		Dim k As Integer
		Dim i As String

        h = hex0(lIP, 8)
        i = ""
        ' k takes the values 1, 3, 5 and 7, so four two-character pairs are read from h. Only the
        ' first octet is written without a leading dot.
        For k = 1 To 8 Step 2
            d = valHexStrB(Mid(h, k, 2))
            If k = 1 Then
                i = d
            Else
                i = i & "." & d
            End If
        Next k
        LongToIP = i

    End Function
	Function IpToString4Hex(ByVal ip As String) As String
		Dim d As Integer
		Dim s As String
		Dim c As Integer
        ' Any runtime error makes the function return eight "0" characters. For example, a missing
        ' dot makes InStr return 0, and Mid then gets a negative length.
        On Error GoTo err_IpToString4Hex
        c = 1
        d = InStr(c, ip, ".")
        s = hex0(Val(Mid(ip, c, d - c)), 2)
        c = d + 1
        d = InStr(c, ip, ".")
        s = s & hex0(Val(Mid(ip, c, d - c)), 2)
        c = d + 1
        d = InStr(c, ip, ".")
        s = s & hex0(Val(Mid(ip, c, d - c)), 2)
        c = d + 1
        s = s & hex0(Val(Mid(ip, c)), 2)
exit_IpToString4Hex:
        IpToString4Hex = s
        Exit Function
err_IpToString4Hex:
        s = StrDup(8, "0")
        Resume exit_IpToString4Hex

    End Function
	Function IsIpAddr(ByVal ip As String) As Boolean
        Dim Part As String
        Dim Parts() As String
        Dim i As Integer

        ' At most 15 characters in four dot-separated parts of 1 to 3 digits, none above 255.
        If Len(ip) > 15 Then Exit Function
        Parts = Split(ip, ".")
        If UBound(Parts) <> 3 Then Exit Function
        For i = 0 To 3
            Part = Parts(i)
            If Len(Part) = 0 Or Len(Part) > 3 Then Exit Function
            If Part Like "*[!0-9]*" OrElse Val(Part) > 255 Then Exit Function
        Next i
        IsIpAddr = True
    End Function
    Private Function RemoteHostIP(ByVal hostname As String,
                                  ByVal IPIndex As Integer) As String
        Dim Msg As String
        Dim ErrNo As Integer
        Dim HostEntry As IPHostEntry
        Dim IPAddr As IPAddress
        Dim k As Integer
        Dim ix As Integer

        Dim MyAddressFamily As AddressFamily

        On Error GoTo MyErr1
        HostEntry = Dns.GetHostEntry(hostname)
        ' ix counts only IPv4 entries, so IPIndex chooses among those. The bounds check uses the
        ' full list, so an index past the IPv4 count falls through to the empty result.
        ix = -1
        If IPIndex >= 0 And IPIndex <= UBound(HostEntry.AddressList) Then
            For k = 0 To UBound(HostEntry.AddressList)
                IPAddr = HostEntry.AddressList(k)
                MyAddressFamily = IPAddr.AddressFamily
                If MyAddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    ix += 1
                    If ix = IPIndex Then Return IPAddr.ToString
                End If
            Next k
        End If
MyExit1:
        Return ""
MyErr1:
        ErrNo = Err.Number And &HFFFF
        Msg = Err.Description
        Resume MyExit1
    End Function

    Public Function Get_RemoteIP(ByVal hostname As String,
                                 Optional ByVal IPIndex As Integer = 0) As String
        ' Dotted text is returned as given, with no DNS lookup.
        If IsIpAddr(hostname) Then
            Get_RemoteIP = hostname
        Else
            Get_RemoteIP = RemoteHostIP(hostname, IPIndex)
        End If
    End Function

End Class
