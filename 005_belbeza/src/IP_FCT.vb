Option Compare Text

Imports System.Net
Imports System.Net.Sockets

Friend Class IP_FCT

    Public Function IpToLong(ByVal ip As String) As Integer

        ' wandelt eine Ipadresse in einen lLong-Wert (4 Bytes,32 Bit) um
        ' PC-LINT
        '-- 20.07.2010 17:57:57
        Dim ipHex As String
        ' For text that is not a dotted address the result is never set and stays 0.
        If IsIpAddr(ip) Then
            ipHex = IpToString4Hex(ip)
            IpToLong = valHexStrI(ipHex)
        End If
    End Function
    Public Function LongToIP(ByVal lIP As Integer) As String
        Dim X As Integer
        Dim Y As String
        Dim tS As String
        Dim t As Byte

        ' wandelt eine vom Typ Integer vorliegende IP Adresse in den String-Wert um
        ' die Umwandlung geschieht über die HEX-Darstellng als String der Integer-Zahl
        ' pcLint
        '21.05.2020

        tS = hex0(lIP, 8)
        Y = ""
        ' X takes 1, 3, 5, 7, so Mid reads characters 1-2, 3-4, 5-6 and 7-8 as the four parts,
        ' highest part first.
        For X = 1 To 8 Step 2
            t = valHexStrB(Mid(tS, X, 2))
            If X = 1 Then
                Y = t
            Else
                Y = Y & "." & t
            End If
        Next X
        LongToIP = Y
    End Function

	Public Function IpToString4Hex(ByVal ip As String) As String
		' FUNCTION: wandelt eine IP-Adresse (Bs xxx.xxx.xxx.xxx) in einen String Hex ersntellig
		'           ohne Trennzeichen um

		' PC-LINT
		' - 02.11.2007
		' PCLint
		'-- 20.07.2010 18:04:57

		On Error GoTo err_IpToString4Hex
		Dim h As String
		Dim x As Integer
		Dim x0 As Integer

		x0 = 1
		' Each of the first three parts needs a following dot; if one is missing, InStr returns 0,
		' the Mid length goes negative and the handler returns eight zeros.
		x = InStr(x0, ip, ".")
		h = hex0(Val(Mid(ip, x0, x - x0)), 2)
		x0 = x + 1
		x = InStr(x0, ip, ".")
		h = h & hex0(Val(Mid(ip, x0, x - x0)), 2)
		x0 = x + 1
		x = InStr(x0, ip, ".")
		h = h & hex0(Val(Mid(ip, x0, x - x0)), 2)
		x0 = x + 1
		h = h & hex0(Val(Mid(ip, x0)), 2)
		IpToString4Hex = h

exit_IpToString4Hex:
		Exit Function
err_IpToString4Hex:
		IpToString4Hex = New String("0", 8)
		Resume exit_IpToString4Hex
	End Function

	Public Function IsIpAddr(ByVal ip As String) As Boolean
		' FUNCTION: prüft, ob ein String ein IP-Adresse entsprechen könnte

		' PC-LINT
		' -- 02.11.2007( 15:30:34 )
		' 23.01.2008 15:55:50
		'-- 20.07.2010 18:08:16

		Dim a() As String
		Dim part As String
		Dim ii As Integer

		IsIpAddr = False
		If Len(ip) <= 15 Then
			a = Split(ip, ".")
			If UBound(a) = 3 Then
				For ii = 0 To 3
					part = a(ii)
					If (Len(part) = 0 Or Len(part) > 3) Then
						Exit Function
					ElseIf part Like "*[!0-9]*" OrElse Val(part) > 255 Then
						Exit Function
					End If
				Next ii
				IsIpAddr = True
			End If
		End If
	End Function

	Private Function RemoteHostIP(ByVal hostname As String, ByVal IPIndex As Integer) As String

		' DESCRIPTION:	 RMT: Ermittelt die IPv4-Adresse eines Hosts über DNS
		'   INPUT:	hostname		 : remote Hostname
		'           IPIndex          : zu verwendender Eintrag aus der Rückgabeliste von DNS
		'                              ! je 4-Byte-IP der Liste jeweils hintereinander
		'  OUTPUT:  Rückgabewert     : IP-Adresse als String (leer, wenn nicht gefunden)

		' PC-LINT
		' 02.11.2007 27.08.2007 12:20:23
		' 15.02.2019 PCLint

		Dim hostEntry As System.Net.IPHostEntry = Nothing
		Dim ipAddr As IPAddress = Nothing
		Dim index As Integer
		Dim errText As String
		Dim i As Integer
		Dim k As Integer
		Dim M As Integer

		On Error GoTo Err_RemoteHostIP
		hostEntry = Dns.GetHostEntry(hostname)

		M = -1
		k = UBound(hostEntry.AddressList)
		' The range test counts the whole list, IPv6 entries included, so an index past the IPv4
		' count falls through and returns "".
		If IPIndex >= 0 And IPIndex <= k Then
			For i = 0 To k
				ipAddr = hostEntry.AddressList(i)
				' PC-Lint
				If ipAddr.AddressFamily() = AddressFamily.InterNetwork Then
					' => IPv4
					M = M + 1
					' M counts only IPv4 entries, so IPIndex 1 picks the second IPv4 address even
					' when IPv6 entries come before it.
					If M = IPIndex Then
						RemoteHostIP = ipAddr.ToString ' Return value
						Exit Function
					End If
				End If
			Next i
		End If

exit_RemoteHostIP:
		' Reached when no entry matched and also from the error handler after a failed lookup, so
		' both cases return "".
		RemoteHostIP = ""
		Exit Function

		' PC-LINT
		' 14.09.2007 18:06:33
Err_RemoteHostIP:
		index = Err.Number
		errText = Err.Description
		Resume exit_RemoteHostIP
	End Function

	Public Function Get_RemoteIP(ByVal hostname As String, Optional ByVal IPIndex As Integer = 0) As String

		' DESCRIPTION:  Ermittelt aus Hostname oder IP-Adresse die akt. Ip
		'   INPUT:      hostname: Remote Hostname oder IP-Adresse im String-Format
		'           IPIndex                 : Listenindex (Programmstart: 0)
		'                                     Jeweils bezogen/aktualisiert auf die
		'                                     Liste der Rückgabewerte von IpName.
		'                                     Wird die Liste zwischenzeitlich verändert
		'                                     sollte der Wert auch aktualisiert werden
		'  OUSPUT:  Rückgabewert              :  IP-Adresse als String

		' PC-LINT
		' 02.11.2007 17.09.2007 16:52:27
		' 15.02.2019 PCLINT

		If IsIpAddr(hostname) Then
			' Dotted text is returned as is, with no DNS lookup.
			Get_RemoteIP = hostname
		Else
			Get_RemoteIP = RemoteHostIP(hostname, IPIndex)
		End If

	End Function

End Class
