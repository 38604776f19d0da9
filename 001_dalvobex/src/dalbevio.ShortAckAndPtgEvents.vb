' Sends a short command telegram to a device and checks its 12-byte acknowledgement. Around that
' exchange it provides three independent one-shot millisecond timers, a reversible serial-number
' scrambler, hex formatting of card numbers, and translation of textual PTG event records into
' fixed 10-character records. Send_ShortAck_Request takes the frame that Build_Command leaves in
' sendbufX and sends it over the active link. It collects the reply under xTimer and copies it
' into recvbuf and recvbufX for checking. TranslatePtgEvent dispatches on an event's first
' character, fills the record through GetTslDate, GetTslTime and GetTslCard, and updates the
' per-reader status bits in pstatbuf; malformed input falls back to CreateUndefEvent. Option
' Compare Text makes the = comparisons and Select Case labels here case-insensitive, which
' String.Equals is not.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class domcom

    '-------------------------------------------------------------------------------
    'Konstanten und Initialisierungen
    '-------------------------------------------------------------------------------
    'Konstanten: Intern verwendete Kommandos
    'Weitere Variablen und Objekte die zum Device gehören


    '---------------------------------------------------------------------
    'Lokale Hilfs-Prozeduren und Funktionen -
    'sind als "Private" deklariert und daher nicht exportiert
    '---------------------------------------------------------------------

    Private Function Send_ShortAck_Request(ByVal cmd1 As String, ByVal block As Integer, ByVal xwait As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean, ByRef retcode As Integer, ByRef WaitNextAck As Integer, ByRef retinfo As String) As Boolean

        ' Returns True only when the command was sent and, for commands that expect a reply, a
        ' well-formed 12-byte acknowledgement came back. Otherwise the result stays False and the
        ' outcome is reported through retcode and retinfo: the negative Get_CommData value on a
        ' link error, 5 or -5 on timeout, and 8 or -8 on a bad acknowledgement. WaitNextAck is
        ' written only when a long serial telegram is sent in pieces.
        Dim isCrypto As Boolean
        Dim CmdVerified As Boolean
        Dim indata As String = ""
        Dim outstr As String
        Dim i As Integer
        Dim cnt1 As Integer
        Dim expectedLen As Integer
        Dim inAndExpectedLengthCheck As Boolean
        Dim recvLen As Integer
        Dim sendDelay As Integer

        ' On a handheld only the '>' command is actually sent; any other command is reported as
        ' successful without touching the link.
        If IsHandheld And cmd1 <> ">" Then
            Send_ShortAck_Request = True
            Exit Function
        End If

        ' Build_Command leaves the frame in sendbufX with its byte count at index 0; the loop
        ' below turns those bytes into one string for output.
        Call Build_Command(cmd1, block, DeviceTyp, DeviceSNr, False, UseIRDongle)
        'Sendedaten bereitstellen
        If cmd1 = ">" Then
            ' '>' expects no answer, so each send path returns True right after output; every
            ' other command waits for a 12-byte acknowledgement.
            expectedLen = 0
        Else
            expectedLen = 12
        End If

        i = sendbufX(0)
        For cnt1 = 1 To i
            indata = indata & Chr(sendbufX(cnt1))
        Next
        Call Clear_Comm() 'falls noch Daten im Buffer oder in der Eingangswarteschlange

        ' Handheld, modem and TCP links are block-encoded when DallevexAESIndex is above zero.
        ' Serial links are sent as they stand.
        If IsHandheld Or IsModem Or IsTCP Then
            If DallevexAESIndex > 0 Then
                ' The whole frame is encoded by THK_Encode_1_15 before sending, and the reply is
                ' decoded piece by piece below.
                indata = THK_Encode_1_15(indata)
                Comm_Output = indata
                Application.DoEvents()
                If expectedLen = 0 Then
                    Send_ShortAck_Request = True
                    Exit Function
                End If
                ' xTimer is armed with xwait here and re-armed after every received piece at the
                ' end of the loop body, so xwait limits the silence between pieces rather than the
                ' whole reply.
                Call xTimer(xwait, 1)
                ' inAndExpectedLengthCheck stays True only if the timer runs out; every early exit
                ' from a receive loop sets it False, which selects the verification branch further
                ' down.
                inAndExpectedLengthCheck = True
                outstr = "" '<-- muss hier sein, da Get_CommData() outstr wieder mit "" füllt
                indata = ""
                Do
                    recvLen = Get_CommData(outstr)
                    If recvLen < 0 Then
                        retinfo = outstr
                        retcode = recvLen
                        Exit Function
                    End If
                    If recvLen > 0 Then
                        Dim Number_of_Str As Integer
                        Number_of_Str = Len(outstr)
                        ' A piece longer than 240 characters aborts reception, and the marker text
                        ' "LEN" replaces the data passed on to verification.
                        If Number_of_Str > 240 Then
                            indata = "LEN"
                            recvLen = Len(indata)
                            inAndExpectedLengthCheck = False
                            Exit Do
                        End If
                        ' Only pieces whose length is a multiple of 16 are decoded and appended;
                        ' other pieces are dropped, though the timer is still re-armed.
                        If Number_of_Str Mod 16 = 0 Then
                            outstr = THK_Decode_1_15(outstr, isCrypto)
                            ' An empty decode result aborts reception, with the marker "AES" in
                            ' place of the data.
                            If outstr = "" Then
                                indata = "AES"
                                recvLen = Len(indata)
                                inAndExpectedLengthCheck = False
                                Exit Do
                            End If
                            indata = indata & outstr
                            recvLen = Len(indata)
                            outstr = "" '<-- muss hier sein, da Get_CommData() outstr wieder mit "" füllt
                            ' Reception ends early only when the decoder reports an encrypted
                            ' block through isCrypto and the decoded total is exactly 12
                            ' characters; any other total keeps waiting until timeout.
                            If isCrypto = True Then
                                If recvLen = expectedLen Then
                                    inAndExpectedLengthCheck = False
                                    Exit Do
                                End If
                            End If
                        End If
                        Call xTimer(xwait, 1)
                    Else
                        Application.DoEvents()
                    End If
                Loop Until xTimer(0, 2) = True
            Else
                ' Without an AES index the same links are written and read as plain text. The loop
                ' ends at exactly expectedLen characters or when the single xwait window runs out,
                ' with no re-arming.
                Comm_Output = indata
                Application.DoEvents()
                If expectedLen = 0 Then
                    Send_ShortAck_Request = True
                    Exit Function
                End If
                Call xTimer(xwait, 1)
                inAndExpectedLengthCheck = True
                indata = ""
                Do Until xTimer(0, 2) = True
                    recvLen = Get_CommData(indata)
                    If recvLen < 0 Then
                        retinfo = indata
                        retcode = recvLen
                        Exit Function
                    End If
                    If recvLen > 0 Then
                        If Len(indata) = expectedLen Then
                            inAndExpectedLengthCheck = False
                            Exit Do
                        End If
                    Else
                        Application.DoEvents()
                    End If
                Loop
            End If
        Else
            'Lange Telegramme in Blöcken zu 10 Zeichen senden
            If i > 60 Then
                ' Telegrams over 60 bytes go out as six 10-character pieces with a DoWait pause
                ' after each, then the remainder from character 61 on (cnt1 is 6 after the loop).
                ' Device type 17 gets the shorter pause and the longer WaitNextAck.
                If DeviceTyp = 17 Then
                    sendDelay = 10
                    WaitNextAck = 440
                Else
                    sendDelay = 30
                    WaitNextAck = 320
                End If
                For cnt1 = 0 To 5
                    Comm_Output = Mid(indata, cnt1 * 10 + 1, 10)
                    Call DoWait(sendDelay)
                Next
                Comm_Output = Mid(indata, cnt1 * 10 + 1)
            Else
                Comm_Output = indata
            End If
            If expectedLen = 0 Then
                Send_ShortAck_Request = True
                Exit Function
            End If
            Call xTimer(xwait, 1)
            inAndExpectedLengthCheck = True
            indata = ""
            ' Serial replies use one xwait window, as on the plain link path above.
            Do Until xTimer(0, 2) = True
                recvLen = Get_CommData(indata)
                If recvLen < 0 Then
                    retinfo = indata
                    retcode = recvLen
                    Exit Function
                End If
                If recvLen > 0 Then
                    If Len(indata) = expectedLen Then
                        inAndExpectedLengthCheck = False
                        Exit Do
                    End If
                Else
                    Application.DoEvents()
                End If
            Loop
        End If

        'Empfangene Daten verifizieren
        If inAndExpectedLengthCheck = True Then
            ' On timeout with more than 8 characters already received, commands F, G, V and W
            ' report the positive code 5; every other case reports -5. The result stays False in
            ' both, and the partial data goes to retinfo as hex text.
            If expectedLen = 12 Then
                recvLen = Len(indata)
                If recvLen > 8 Then
                    Select Case cmd1
                        Case "F", "G", "V", "W"
                            retinfo = HexAsciiStr(indata)
                            retcode = 5
                            Exit Function
                    End Select
                End If
            End If
            retinfo = HexAsciiStr(indata)
            retcode = -5
        Else
            recvLen = Len(indata)
            ' The reply is copied into both buffers as 1-based byte arrays, with recvbufX(0)
            ' holding its length. Crypto receives recvbufX, recvbuf and the count 6, and the
            ' checks below read only recvbuf.
            recvbufX(0) = recvLen
            For i = 1 To recvLen
                recvbuf(i) = Asc(Mid(indata, i, 1))
                recvbufX(i) = recvbuf(i)
            Next i
            'Entschlüsseln
            If (expectedLen = 12) Then
                cnt1 = 6
                Call Crypto(DeviceTyp, DeviceSNr, recvbufX, recvbuf, cnt1)
            End If
            'Gerätetyp #5 (Zylinder) antwortet auf 'F' hier mit ACK
            If expectedLen = 1 Then
                ' A one-byte reply passes only if it is 97; a mismatch jumps to the shared error
                ' reporting at ReplyError.
                CmdVerified = (recvbufX(1) = 97)
                If CmdVerified = False Then GoTo ReplyError
                Send_ShortAck_Request = CmdVerified
                Exit Function
            End If
            'Ist das Acknowlede in Ordnung?
            CmdVerified = True
            ' The checked acknowledgement layout: byte 2 is the device type, bytes from 3 hold the
            ' serial number read by Extract_DeviceSNr, byte 7 is 'z', byte 8 is the value 2, and
            ' byte 9 is the second-to-last byte of the sent frame in sendbuf. Byte 10 is zero,
            ' byte 11 a checksum and byte 12 a carriage return (13). Each check runs only while
            ' all earlier ones passed.
            If CmdVerified = True Then CmdVerified = (recvbuf(2) = DeviceTyp)
            If CmdVerified = True Then CmdVerified = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
            If CmdVerified = True Then CmdVerified = (recvbuf(7) = Asc("z"))
            If CmdVerified = True Then CmdVerified = (recvbuf(8) = 2)
            If CmdVerified = True Then CmdVerified = (recvbuf(9) = sendbuf(sendbuf(0) - 1))
            If CmdVerified = True Then CmdVerified = (recvbuf(10) = 0)
            If CmdVerified = True Then
                ' The checksum is the low byte of the sum of bytes 2 to 10; for example, bytes
                ' summing to 300 need byte 11 to be 44 (300 And 255).
                cnt1 = 0
                For i = 2 To 10
                    cnt1 = cnt1 + recvbuf(i)
                Next i
                cnt1 = cnt1 And 255
                CmdVerified = (recvbuf(11) = cnt1)
            End If
            If CmdVerified = True Then CmdVerified = (recvbuf(12) = 13)
ReplyError:
            ' A bad acknowledgement returns the bytes held in recvbuf as hex text with code -8, or
            ' 8 for F, G, V and W on non-handheld links; the function result stays False.
            If CmdVerified = False Then
                'Fehler beim Lesen/Schreiben (Paritätsfehler)
                indata = "" 'Rückgabekanal löschen
                For i = 1 To recvLen
                    indata = indata & Chr(recvbuf(i))
                Next i
                'Im Dialog wird als Returncode "d" zurückgegeben
                'und im Klartext werden die empfangenen Quittungsdaten angezeigt.
                retinfo = HexAsciiStr(indata)
                retcode = -8
                If Not IsHandheld Then
                    Select Case cmd1 'Aber Vorsicht beim Terminal !
                        Case "F", "G", "V", "W"
                            retcode = 8
                    End Select
                End If
            Else
                Send_ShortAck_Request = True
            End If
        End If
    End Function

    ''' <summary>
    ''' The rightmost stellen characters are kept, so a number with more digits than stellen loses
    ''' its leading digits: with stellen 3, 12345 yields "345".
    ''' </summary>
    Private Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
        'Zahl mit Vorlaufnullen auf Stringlänge bringen
        str0 = VB.Right(StringS("0", stellen) & x, stellen)
    End Function
    ''' <summary>
    ''' Works like str0 with spaces as the padding; longer numbers are cut the same way.
    ''' </summary>
    Private Function strS(ByVal x As Integer, ByVal stellen As Integer) As String
        'Zahl mit Vorlaufspaces auf Stringlänge bringen
        strS = VB.Right(StringS(" ", stellen) & x, stellen)
    End Function

    ''' <summary>
    ''' One-shot timeout. Mode 1 records the current tick and the duration; mode 2 returns True once
    ''' that many ticks have passed or the tick count is below the recorded one. Only modes 1 and 2
    ''' act; any other mode returns False and leaves the state alone. The Static locals hold a
    ''' single deadline per instance, so arming it again replaces the running one.
    ''' </summary>
    Private Function xTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        'mode = 1: msec Millisekunden ab jetzt
        'mode > 1: überprüfe Timeout
        Static lasttick As Integer
        Static duration As Integer
        Dim tick As Integer

        Select Case mode
            Case 1
                lasttick = Get_TickCount
                duration = msec
            Case 2
                tick = Get_TickCount
                ' After expiry duration is set to 0, so later mode-2 calls keep returning True
                ' until the timer is armed again.
                If lasttick > tick OrElse tick - lasttick >= duration Then
                    duration = 0
                    xTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Same logic as xTimer with its own Static state, so a deadline armed here runs independently
    ''' of those in xTimer and wTimer.
    ''' </summary>
    Private Function pTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        'mode = 1: msec Millisekunden ab jetzt
        'mode > 1: überprüfe Timeout
        Static lasttick As Integer
        Static duration As Integer
        Dim tick As Integer

        Select Case mode
            Case 1
                lasttick = Get_TickCount
                duration = msec
            Case 2
                tick = Get_TickCount
                If lasttick > tick OrElse tick - lasttick >= duration Then
                    duration = 0
                    pTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Third copy of the same timer logic with separate Static state, independent of xTimer and
    ''' pTimer.
    ''' </summary>
    Private Function wTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        'mode = 1: msec Millisekunden ab jetzt
        'mode > 1: überprüfe Timeout
        Static lasttick As Integer
        Static duration As Integer
        Dim tick As Integer

        Select Case mode
            Case 1
                lasttick = Get_TickCount
                duration = msec
            Case 2
                tick = Get_TickCount
                If lasttick > tick OrElse tick - lasttick >= duration Then
                    duration = 0
                    wTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Scrambles the serial number as 8 hex digits. The first seven digits are XORed with the fixed
    ''' hex key in h2 and rotated left by the last digit Mod 7; then the unchanged last digit is
    ''' appended and the four byte pairs are reversed. Keeping the last digit out of the XOR and
    ''' rotation lets BI_DecodeSerialNr recover the rotation count.
    ''' </summary>
    Private Function BI_EncodeSerialNr(ByVal DeviceSNr As Integer) As Integer
        '(Zu dieser Prozedur S. auch BOALIB in FGX32V34.DLL)
        Dim h1, h2, xSnr As String
        Dim r As Integer
        Dim x As Integer
        h1 = Hex0(DeviceSNr, 8)
        h2 = Mid(h1, 1, 7)
        x = valHexStrI(h2)
        h2 = "1891967"
        r = valHexStrI(h2)
        x = x Xor r
        xSnr = Hex0(x, 7)
        h2 = Mid(h1, 8, 1)
        ' Example: a last digit "A" gives 10 Mod 7 = 3 left rotations.
        x = (valHexStrI(h2)) Mod 7
        h2 = RotateStringLeft(xSnr, x)
        xSnr = h2 & Mid(h1, 8, 1)
        ' Byte-pair reversal: digits "ABCDEFGH" become "GHEFCDAB".
        h2 = Mid(xSnr, 7, 2) & Mid(xSnr, 5, 2) & Mid(xSnr, 3, 2) & Mid(xSnr, 1, 2)
        xSnr = h2
        BI_EncodeSerialNr = valHexStrI(xSnr)
    End Function
    ''' <summary>
    ''' Moves the first character to the end cnt times, so "ABCDEFG" rotated by 3 gives "DEFGABC".
    ''' An empty string gives "", while a count of zero or less, or a one-character string, returns
    ''' s unchanged.
    ''' </summary>
    Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
        Dim dummy1 As String
        Dim dummy0 As String
        Dim x As Integer
        Dim L As Integer

        L = Len(s)
        If L = 0 Then
            RotateStringLeft = ""
        Else
            If (cnt = 0 Or L = 1) Then
                RotateStringLeft = s
            Else
                dummy1 = s
                For x = 1 To cnt
                    dummy0 = Mid(dummy1, 1, 1)
                    dummy1 = Mid(dummy1, 2) & dummy0
                Next
                RotateStringLeft = dummy1
            End If
        End If
    End Function
    ''' <summary>
    ''' Undoes BI_EncodeSerialNr in reverse order. Reversing the byte pairs back puts the untouched
    ''' digit last again, its value Mod 7 gives the right-rotation count, and the XOR with the same
    ''' key restores the first seven digits.
    ''' </summary>
    Private Function BI_DecodeSerialNr(ByVal DeviceSNr As Integer) As Integer
        '(Zu dieser Prozedur S. auch BOALIB in FGX32V34.DLL)
        Dim h1, h2, h3, xSnr As String
        Dim r As Integer
        Dim x As Integer
        h1 = Hex0(DeviceSNr, 8)
        h3 = Mid(h1, 7, 2) & Mid(h1, 5, 2) & Mid(h1, 3, 2) & Mid(h1, 1, 2)
        xSnr = Mid(h3, 1, 7)
        h2 = Mid(h3, 8, 1)
        x = (valHexStrI(h2)) Mod 7
        h2 = RotateStringRight(xSnr, x)
        r = valHexStrI(h2)
        h2 = "1891967"
        x = valHexStrI(h2)
        r = r Xor x
        xSnr = Hex0(r, 7)
        h2 = Mid(h3, 8, 1)
        xSnr = xSnr & h2
        BI_DecodeSerialNr = valHexStrI(xSnr)
    End Function
    ''' <summary>
    ''' Mirror of RotateStringLeft: moves the last character to the front cnt times, so "ABCDEFG" by
    ''' 3 gives "EFGABCD". The same empty, zero and one-character cases apply.
    ''' </summary>
    Private Function RotateStringRight(ByVal s As String, ByVal cnt As Integer) As String
        Dim dummy1 As String
        Dim dummy0 As String
        Dim dummy2 As String
        Dim x As Integer
        Dim L As Integer

        L = Len(s)
        If L = 0 Then
            RotateStringRight = ""
        Else
            If (cnt = 0 Or L = 1) Then
                RotateStringRight = s
            Else
                dummy1 = s
                For x = 1 To cnt
                    dummy0 = Mid(dummy1, L, 1)
                    dummy2 = Mid(dummy1, 1, L - 1)
                    dummy1 = dummy0 & dummy2
                Next
                RotateStringRight = dummy1
            End If
        End If
    End Function
    ''' <summary>
    ''' Formats the card number as 6 hex digits with the last two bytes swapped, so 0x123456 becomes
    ''' "125634"; with range set, the first digit is overwritten by "8", giving "825634". When
    ''' GetTslCard reads this text, TranslatePtgEvent stores the bytes in evbuf(8), evbuf(10) and
    ''' evbuf(9), which puts them back in the order 12 34 56.
    ''' </summary>
    Private Function Card6ToHex(ByVal cardL As Integer, ByVal range As Boolean) As String
        Dim dummy1 As String
        Dim dummy0 As String

        dummy1 = hex0(cardL, 6)
        dummy0 = Mid(dummy1, 1, 2) & Mid(dummy1, 5, 2) & Mid(dummy1, 3, 2)
        If (range) Then
            Mid(dummy0, 1, 1) = "8"
        End If
        Card6ToHex = dummy0
    End Function
    ''' <summary>
    ''' Swaps the two bytes of a 4-digit hex number and prefixes "00", so 0x1234 becomes "003412".
    ''' </summary>
    Private Function Card4ToHex(ByVal cardL As Integer) As String
        Dim dummy1 As String
        Dim dummy0 As String

        dummy1 = hex0(cardL, 4)
        dummy0 = "00" & Mid(dummy1, 3, 2) & Mid(dummy1, 1, 2)
        Card4ToHex = dummy0
    End Function
    ''' <summary>
    ''' Decodes a 4-hex-digit date. The first byte holds the low 8 bits of the day of year; the
    ''' second byte's lowest bit supplies its 9th bit (adding 256), and the rest, halved, is the
    ''' two-digit year. Years divisible by 4 count as leap years and shift every month from March on
    ''' by one day. Example "2C03": day 0x2C = 44, and year byte 3 gives the extra bit and year 1.
    ''' That makes 44 + 256 = 300, which is over 273 but not over 304, giving day 27 of month 10,
    ''' year 01, century 20.
    ''' </summary>
    Private Sub GetTslDate(ByVal TslHex4 As String, ByRef xtag As Byte, ByRef monat As Byte, ByRef jh As Byte, ByRef jahr As Byte)
        Dim d As Integer
        Dim tag As Integer
        Dim schaltjahr As Integer
        Dim p As Integer
        Dim tt As Integer
        Dim xjahr As Integer

        d = Val("&H" & Mid(TslHex4, 1, 2)) 'Datum ist in Tagen 1.Tag ist >0
        tag = Val("&H" & Mid(TslHex4, 3, 2)) 'Byte mit Jahr und Integer/Halb
        'auswertung jahr/Hh
        p = tag Mod 2
        If p > 0 Then tag = tag - 1
        xjahr = tag \ 2
        If (xjahr Mod 4) = 0 Then schaltjahr = 1 Else schaltjahr = 0
        If (p = 1) Then d = d + 256

        'Monat und Tag berechnen
        Select Case d

            ' The thresholds are cumulative day counts at each month's end; the first label that
            ' matches from the top picks the month, and the remainder is the day.
            Case Is > 334 + schaltjahr
                tt = d - 334 - schaltjahr
                monat = 12

            Case Is > 304 + schaltjahr
                tt = d - 304 - schaltjahr
                monat = 11

            Case Is > 273 + schaltjahr
                tt = d - 273 - schaltjahr
                monat = 10

            Case Is > 243 + schaltjahr
                tt = d - 243 - schaltjahr
                monat = 9

            Case Is > 212 + schaltjahr
                tt = d - 212 - schaltjahr
                monat = 8

            Case Is > 181 + schaltjahr
                tt = d - 181 - schaltjahr
                monat = 7

            Case Is > 151 + schaltjahr
                tt = d - 151 - schaltjahr
                monat = 6

            Case Is > 120 + schaltjahr
                tt = d - 120 - schaltjahr
                monat = 5

            Case Is > 90 + schaltjahr
                tt = d - 90 - schaltjahr
                monat = 4

            Case Is > 59 + schaltjahr
                tt = d - 59 - schaltjahr
                monat = 3

            Case Is > 31
                tt = d - 31
                monat = 2

            Case Is > 0
                tt = d
                monat = 1

            ' A day count of 0 yields the fixed fallback of day 1, month 1, century 20, year 0.
            Case Else
                'Kein Tag kann <1 sein
                xtag = 1
                monat = 1
                jh = 20
                jahr = 0
                Exit Sub
        End Select

        ' Two-digit years from 80 on are placed in century 19, lower ones in century 20.
        If xjahr >= 80 Then jh = 19 Else jh = 20
        xtag = tt
        jahr = xjahr
    End Sub
    ''' <summary>
    ''' Unlike the date and card fields, hours and minutes are read as decimal digits, so "1430"
    ''' gives 14 and 30.
    ''' </summary>
    Private Sub GetTslTime(ByVal TslHex4 As String, ByRef hh As Byte, ByRef mm As Byte)
        hh = Val(Mid(TslHex4, 1, 2))
        mm = Val(Mid(TslHex4, 3, 2))
    End Sub
    ''' <summary>
    ''' Splits six hex digits into three bytes in text order. Callers store them as evbuf(8),
    ''' evbuf(10), evbuf(9), so the second pair becomes the last card byte of the record.
    ''' </summary>
    Private Sub GetTslCard(ByVal TslHex6 As String, ByRef xhigh1 As Byte, ByRef xlow As Byte, ByRef xhigh As Byte)
        xhigh1 = Val("&H" & Mid(TslHex6, 1, 2))
        xlow = Val("&H" & Mid(TslHex6, 3, 2))
        xhigh = Val("&H" & Mid(TslHex6, 5, 2))
    End Sub
    ''' <summary>
    ''' Builds the fallback record: event code 254, the current date and time, and card bytes of
    ''' 255. VB.DateString has the form MM-dd-yyyy, so the day comes from characters 4-5, the month
    ''' from 1-2, and the year as two two-digit halves. Hours and minutes come from TimeString;
    ''' index 0 of evbuf is never emitted.
    ''' </summary>
    Private Function CreateUndefEvent() As String
        Dim evbuf(10) As Byte
        Dim xdate As String
        Dim xtime As String
        Dim cnt1 As Integer
        Dim outstr As String

        xdate = VB.DateString
        xtime = VB.TimeString
        evbuf(1) = 254
        evbuf(2) = Val(Mid(xdate, 4, 2)) 'Day
        evbuf(3) = Val(Mid(xdate, 1, 2)) 'Month
        evbuf(4) = Val(Mid(xdate, 7, 2)) 'Year
        evbuf(5) = Val(Mid(xdate, 9, 2)) 'Year
        evbuf(6) = Val(Mid(xtime, 1, 2)) 'hh
        evbuf(7) = Val(Mid(xtime, 4, 2)) 'mm
        evbuf(8) = 255
        evbuf(9) = 255
        evbuf(10) = 255
        outstr = ""
        For cnt1 = 1 To 10
            outstr = outstr & Chr(evbuf(cnt1))
        Next cnt1
        CreateUndefEvent = outstr
    End Function
    ''' <summary>
    ''' Converts one PTG event text into a 10-character record. Byte 1 is the event code; bytes 2-5
    ''' hold day, month, century and year; bytes 6-7 hold hour and minute; bytes 8-10 hold the card
    ''' number, or 255 each when there is none. Every event type requires an exact length, and a
    ''' wrong length or unknown first character yields CreateUndefEvent instead.
    ''' </summary>
    Private Function TranslatePtgEvent(ByVal LesNr As Byte, ByVal PtgEvent As String) As String
        Dim ptgTime As String
        Dim cnt As Integer
        Dim PtgLen As Integer
        Dim evbuf(10) As Byte
        Dim outstr As String

        'Unbekannten MotorEvent im Terminal anzeigen
        PTGUnknownData = PtgEvent

        ' PTGUnknownData receives the raw text on every call, before the event type is known.
        evbuf(8) = 255
        evbuf(9) = 255
        evbuf(10) = 255
        PtgLen = Len(PtgEvent)
        ' Under Option Compare Text these labels also match lowercase letters, so "a" to "f" fall
        ' into the first case and "i", "n", "q" into theirs.
        Select Case Mid(PtgEvent, 1, 1)
            Case "8", "9", "A", "B", "C", "D", "E", "F" 'Prüfen, ob Byte-String oder 4-Bit-String
                ptgTime = Mid(PtgEvent, 1, 2)
                ' Byte-string records have "f" (or "F", by the text comparison) as their third
                ' character and skip date decoding. Bytes 2-4 and 6-7 are taken directly from hex
                ' pairs, and byte 5 is set to 0xFF.
                If Mid(PtgEvent, 3, 1) = "f" Then ' Byte-String erkannt (ohne Tag)
                    If PtgLen <> 13 Then
                        TranslatePtgEvent = CreateUndefEvent()
                        Exit Function
                    End If
                    'Zeit segmentieren
                    evbuf(1) = 232
                    evbuf(2) = Val("&H" & Mid(PtgEvent, 4, 2))
                    evbuf(3) = Val("&H" & Mid(PtgEvent, 6, 2))
                    evbuf(4) = Val("&H" & Mid(PtgEvent, 8, 2))
                    evbuf(5) = &HFF
                    evbuf(6) = (Val("&H" & Mid(PtgEvent, 10, 2)))
                    evbuf(7) = (Val("&H" & Mid(PtgEvent, 12, 2)))
                Else
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                'Konversion durchgeführt
            Case "I"
                'Umrechnung: PtgTSL = (1*CumulateTage)+H+T+H+Mon+J+J, Spalte 1-4
                'Ereignis auswerten
                If PtgLen <> 11 Then
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), evbuf(2), evbuf(3), evbuf(4), evbuf(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), evbuf(6), evbuf(7))
                ' The two hex digits after the time select the event code; unlisted values map to
                ' 236.
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0 'GBE General Event
                        evbuf(1) = 233
                    Case 1 'GBE Holiday
                        evbuf(1) = 48
                    Case 4 'GBE Sensor Open Event
                        evbuf(1) = 234
                    Case Else
                        evbuf(1) = 236 'Unknown GBE Event
                End Select
            Case "N"
                ' Konversion zehnbasig auf hexbare Card 3Byte L|H|HH,
                ' Konversion: PtgTSL = (1*CumulateTage)+H+T+H+Mon+J+J; Spalte 1-4, High 1-4
                'CardNr, 8Byte-String, Serverkarte auf FF ändern
                'weitere Ereignissen des PTG nach SW-Re-upgrade
                If PtgLen <> 17 Then
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), evbuf(2), evbuf(3), evbuf(4), evbuf(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), evbuf(6), evbuf(7))
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0 'Card without service right
                        evbuf(1) = 128
                    Case 2 'General event open with telegram
                        evbuf(1) = 237
                    Case Else
                        evbuf(1) = 239 'Unknown card event
                End Select
                ' The card field follows the event type. An all-zero card on a code-128 event is
                ' turned into code 163 with no card (three 255 bytes).
                Call GetTslCard(Mid(PtgEvent, 12, 6), evbuf(8), evbuf(10), evbuf(9))
                'PTG- SW ver 1001 macht keine Datumsmeldung
                If evbuf(10) = 0 And evbuf(9) = 0 And evbuf(8) = 0 Then
                    If evbuf(1) = 128 Then
                        evbuf(1) = 163
                        evbuf(8) = 255
                        evbuf(9) = 255
                        evbuf(10) = 255
                    End If
                End If
            Case "Q" 'Ack mit Bestätigung eines Zentralen-Befehls
                'Konversion: PtgTSL = (1*CumulateTage)+H+T+H+Mon+J+J; Spalte 1-4
                If PtgLen <> 15 Then
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), evbuf(2), evbuf(3), evbuf(4), evbuf(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), evbuf(6), evbuf(7))
                evbuf(1) = 82
                ' pstatbuf(LesNr) keeps paired status bits: Or &H3 then Xor &H2 sets bit 0 and
                ' clears bit 1, whatever their previous values. Front control on does the opposite
                ' with Xor &H1, and the alarm events do the same with bits 2 and 3 through &HC.
                pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3 'Bit 0 und 1
                pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H2
                Call GetTslCard(Mid(PtgEvent, 10, 6), evbuf(8), evbuf(10), evbuf(9))
                ' A zero card on a Q event means no card and is written as 255 in all three bytes.
                If evbuf(10) = 0 And evbuf(9) = 0 And evbuf(8) = 0 Then
                    evbuf(8) = 255
                    evbuf(9) = 255
                    evbuf(10) = 255
                End If
            ' Only an uppercase "T" matches this label. String.Equals compares case-sensitively,
            ' so for "t" the label becomes a null character, and the lowercase record reaches Case
            ' "t" below instead of being caught here by the text comparison.
            Case If(String.Equals(Mid(PtgEvent, 1, 1), "T"), "T", vbNullChar)
                'FrontpanelEvents
                'Konversion: PtgTSL = (1*CumulateTage)+H+T+H+Mon+J+J; Spalte 1-4, High 1-4
                'PTGMoteur bis June 2003 - Firmware 1002
                If PtgLen <> 13 Then
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), evbuf(2), evbuf(3), evbuf(4), evbuf(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), evbuf(6), evbuf(7))
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0 'system off/on
                        ' Only the value "00" means off; any other value means on.
                        If Mid(PtgEvent, 12, 2) = "00" Then
                            evbuf(1) = 83 'front control off
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H2
                        Else
                            evbuf(1) = 80 'front control on
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H1
                        End If
                    Case 1 '' arming status_____ 0:armed, 1:disarmed
                        If Mid(PtgEvent, 12, 2) = "00" Then
                            evbuf(1) = 240 'System armed
                        Else
                            evbuf(1) = 241 'Syatem disarmed'
                        End If
                    Case 2 '' Overall alarm________0: overall alarm == No alarm,
                        '1: overall alarm <> No alarm
                        If Mid(PtgEvent, 12, 2) = "01" Then
                            ' Overall alarm: "01" sets bit 2 and clears bit 3, while any other
                            ' value does the reverse.
                            evbuf(1) = 192
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &HC
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H8
                        Else
                            evbuf(1) = 193
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &HC
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H4
                        End If
                    Case 3 ' lock status________ 0 : gardien code entered, 1 : lock locked
                        If Mid(PtgEvent, 12, 2) = "01" Then
                            evbuf(1) = 242
                        Else
                            evbuf(1) = 243
                        End If
                    Case Else
                        evbuf(1) = 246 'Unknown fp event
                End Select
            Case "t"
                'FrontpanelEvents
                'Konversion: PtgTSL = (1*CumulateTage)+H+T+H+Mon+J+J; Spalte 1-4, High 1-4
                'PTG-MTRM1001 implementation used t after june 2003
                ' System ON/OFF
                ' Arming Status
                ' Lock Status
                ' Central Alarm Status
                ' Equipment Alarm Status
                If PtgLen <> 13 Then
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), evbuf(2), evbuf(3), evbuf(4), evbuf(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), evbuf(6), evbuf(7))
                ' Lowercase t records map only type 0, front control off or on, with the same
                ' pstatbuf update as "T"; every other type becomes 247.
                cnt = Val("&H" & Mid(PtgEvent, 10, 2))
                If cnt = 0 Then
                    If Mid(PtgEvent, 12, 2) = "00" Then
                        evbuf(1) = 83 'front control off
                        pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                        pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H2
                    Else
                        evbuf(1) = 80 'front control on
                        pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                        pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H1
                    End If
                Else
                    evbuf(1) = 247 'Unknown fp event'
                End If
            Case "|"
                'Konversion: PtgTSL = (1*CumulateTage)+H+T+H+Mon+J+J; Spalte 1-4, High 1-4
                'CardNr, 8Byte-String
                If PtgLen <> 17 Then
                    TranslatePtgEvent = CreateUndefEvent()
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), evbuf(2), evbuf(3), evbuf(4), evbuf(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), evbuf(6), evbuf(7))
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0 'loop 123 conflict
                        evbuf(1) = 248
                    Case 2 'to many extensions
                        evbuf(1) = 249
                    Case 3 'key forcing warning
                        evbuf(1) = 147
                    Case 4 'key forcing warning 2
                        evbuf(1) = 147
                    Case 5 'key forcing warning 3
                        evbuf(1) = 147
                    Case 6 'Key forcing problem
                        evbuf(1) = 146
                    Case 7 'Key door locked
                        evbuf(1) = 250
                    Case Else
                        evbuf(1) = 253 'unknown system error
                End Select
                ' The card is stored as read, zero or not, unlike in the N and Q cases.
                Call GetTslCard(Mid(PtgEvent, 12, 6), evbuf(8), evbuf(10), evbuf(9))
            Case Else
                TranslatePtgEvent = CreateUndefEvent()
                Exit Function
        End Select
        ' The record is built from evbuf(1) through evbuf(10), one character per byte.
        outstr = ""
        For cnt = 1 To 10
            outstr = outstr & Chr(evbuf(cnt))
        Next cnt
        TranslatePtgEvent = outstr
    End Function
    '-------------------------------------------------------------------------------
    Public Property Max_Ptg_CardNr() As Integer
        Get
            ' An unset value of 0 is replaced by 20000 on first read and kept.
            If MaxPtgCardNr = 0 Then MaxPtgCardNr = 20000
            Return MaxPtgCardNr
        End Get
        Set(ByVal value As Integer)
            ' Accepted values run from 16383 to 65000 inclusive; anything else goes to RaiseError
            ' with code 100 and is not stored.
            If value < 16383L Or value > 65000 Then
                RaiseError(100, "DALBEVIO.Max_Ptg_CardNr() - NewMaxPtgCardNr: " & value & " is not valid.!")
            Else : MaxPtgCardNr = value
            End If
        End Set
    End Property

End Class
