' Converts IPv4 addresses between dotted text, an eight-digit hex string and an Integer, and
' resolves host names to an IPv4 address. IsIpAddr gates both IpToLong and Get_RemoteIP. In
' Get_RemoteIP, dotted text that passes is returned unchanged, and anything else is treated as a
' host name and looked up through DNS. IpToLong is built on IpToString4Hex, and LongToIP goes the
' other way by cutting the hex string back into four octets.
Option Compare Text
Option Strict Off
Option Explicit On
Friend Class IP_FCT


	''' <summary>
	''' Returns 0 when ip fails IsIpAddr, because the result is never assigned in that case.
	''' </summary>
	Public Function IpToLong(ByVal ip As String) As Integer
		If IsIpAddr(ip) Then
			IpToLong = valHexStrI(IpToString4Hex(ip))
		End If
	End Function


	Public Function LongToIP(ByVal lIP As Integer) As String
		Dim ip4Hex As String
		Dim ip As String
		Dim i As Integer
		Dim lByte As Byte

		' Walks the eight hex digits in pairs at positions 1, 3, 5 and 7, so exactly four octets
		' are produced, joined by dots.
		ip4Hex = hex0(lIP, 8)
		ip = ""
		i = 1
		While True
			lByte = valHexStrB(Mid(ip4Hex, i, 2))
			If i = 1 Then
				ip = lByte
			Else
				ip = ip & "." & lByte
			End If
			i = i + 2
			If i > 8 Then
				Exit While
			End If
		End While
		LongToIP = ip
	End Function


	Public Function IpToString4Hex(ByVal ip As String) As String
		'---- OBS! String-Format: '1.2.3.4'
		Dim startIx As Integer
		Dim endIx As Integer
		' Each of the first three octets runs up to the next dot. If a dot is missing, InStr gives
		' 0, the Mid length goes negative and raises an error, and the handler returns eight
		' zeros.
		On Error GoTo err_IpToString4Hex
		
		startIx = 1
		endIx = InStr(startIx, ip, ".")
		IpToString4Hex = hex0(Val(Mid(ip, startIx, endIx - startIx)), 2)
		startIx = endIx + 1
		endIx = InStr(startIx, ip, ".")
		IpToString4Hex = IpToString4Hex & hex0(Val(Mid(ip, startIx, endIx - startIx)), 2)
		startIx = endIx + 1
		endIx = InStr(startIx, ip, ".")
		IpToString4Hex = IpToString4Hex & hex0(Val(Mid(ip, startIx, endIx - startIx)), 2)
		startIx = endIx + 1
		IpToString4Hex = IpToString4Hex & hex0(Val(Mid(ip, startIx)), 2)

exit_IpToString4Hex: 
		Exit Function
		
err_IpToString4Hex: 
		IpToString4Hex = StrDup(8, "0")
		Resume exit_IpToString4Hex
	End Function

	
	Public Function IsIpAddr(ByVal ip As String) As Boolean
		Dim vK As String
		Dim Vk1() As String
		Dim i As Integer

		If Len(ip) > 15 Then Exit Function
		Vk1 = Split(ip, ".")
		If UBound(Vk1) <> 3 Then Exit Function
		For i = 0 To 3
			vK = Vk1(i)
			If Len(vK) = 0 Or Len(vK) > 3 Then Exit Function
			If vK Like "*[!0-9]*" Then Exit Function
			If Val(vK) > 255 Then Exit Function
		Next i
		IsIpAddr = True
	End Function

	Private Function RemoteHostIP(ByVal hostname As String, ByVal IPIndex As Integer) As String
		Dim IPHostEntry As System.Net.IPHostEntry = Nothing
		Dim ipAddr As System.Net.IPAddress = Nothing
		Dim i As Integer
		Dim cIP As Integer
		Dim cIPMax As Integer
		
		RemoteHostIP = ""
		On Error GoTo err_RemoteHostIP
		
		IPHostEntry = System.Net.Dns.GetHostEntry(hostname)
		cIP = -1
		' The range check uses the whole address list, but the index counts only IPv4 entries. An
		' index beyond the IPv4 entries therefore falls through the loop and returns an empty
		' string.
		cIPMax = UBound(IPHostEntry.AddressList)
		If IPIndex < 0 Or IPIndex > cIPMax Then Exit Function
		
		For i = 0 To cIPMax
			ipAddr = IPHostEntry.AddressList(i)
			If ipAddr.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
				cIP = cIP + 1
				If cIP = IPIndex Then
					RemoteHostIP = ipAddr.ToString
					Exit Function
				End If
			End If
		Next i

err_exit: 
		Exit Function
		
' DNS failures end here and also yield the empty string.
err_RemoteHostIP: 
		i = Err.Number
		hostname = Err.Description
		Resume err_exit
	End Function

	Public Function Get_RemoteIP(ByVal hostname As String, Optional ByVal IPIndex As Integer = 0) As String
		If IsIpAddr(hostname) Then
			Get_RemoteIP = hostname
		Else
			Get_RemoteIP = RemoteHostIP(hostname, IPIndex)
		End If
	End Function
End Class
