' Builds command records for the terminal in the shared sendbuf and sends them either through a
' two-step low-level exchange or through a high-level path. Build_PTG_Command puts the device
' number in sendbuf(0), then a chain of records from index 1. Each record is a length byte
' (counting the command byte) followed by that many bytes, and the first zero length ends the
' chain. SendToPTG checks the command letter, calls the builder, and routes R and V to
' Send_PTG_HighCmd and the other accepted letters to Send_PTG_LowCmd. Send_PTG_LowCmd walks the
' chain and waits for an acknowledgement at each step. Option Compare Text makes the letter
' comparisons ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class domcom

#Region "Btr_ceGlobals"

#Region "Private-Declarations"



#End Region

#End Region

#Region "filelocal"
    '----------------- dataArrays -------------------------
#End Region

#Region "Comm_data_Build"
    ''' <summary>
    ''' Fills sendbuf for one command. For F and G, block selects a ten-key slice (block 1 = keys
    ''' 1..10, block 2 = keys 11..20). For L it selects the entry xZzoneBuf(block - 1), and for 9
    ''' its low byte is sent as the command byte.
    ''' </summary>
    Private Sub Build_PTG_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer)

        Dim aStr As String
        Dim tStr As String
        Dim dStr As String
        Dim hStr As String
        Dim hhStr As String
        Dim mmStr As String
        Dim s1 As Integer
        Dim s2 As Integer
        Dim p As Integer
        Dim p1 As Integer
        Dim k As Integer
        Dim s As Integer
        Dim l As Integer
        Dim v1 As Integer
        Dim v2 As Integer
        Dim delmin As Integer
        Dim delmax As Integer
        Dim maxKeySnr As Integer
        Dim abk As Integer
        Dim oldzzone As Integer
        Dim delm As Integer
        Dim overl As Integer
        Dim xOfs As Integer
        Dim xAnz As Integer
        Dim chk1 As Integer
        Dim chk2 As Integer

        ' Clearing first leaves every unwritten byte zero, so the byte after the last record acts
        ' as the zero length that ends the record walk in Send_PTG_LowCmd; for R and V it leaves
        ' the chain empty.
        System.Array.Clear(sendbuf, 0, sendbuf.Length)
        ' Index 0 holds the device number; the sender turns it into address letters and SendToPTG
        ' uses it to index pstatbuf and eventbuf.
        Insert_PTG_LesNr(DeviceSNr, 0, sendbuf)

        Select Case cmd

            Case "9" '--- EPROM Write ---------
                ' The length counts the block byte as command byte plus the Eprom_dLen data bytes
                ' copied from index 3, so it must stay under 256 for CByte.
                sendbuf(1) = CByte(1 + Eprom_dLen)
                sendbuf(2) = CByte(block Mod 256)
                Insert_BufArray(3, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "D" '--- Set Time and calender for TA105 Master ----
                ' First record: 13 = command &H61 plus twelve ASCII digits. They are hour and
                ' minute from TimeString (skipping the colon), then the weekday as two hex digits
                ' with Monday = 1, then day, month and the last two year digits from the
                ' MM-dd-yyyy DateString.
                sendbuf(1) = &HD
                sendbuf(2) = &H61
                tStr = DateString
                aStr = TimeString
                hStr = hex0(Weekday(Now, FirstDayOfWeek.Monday), 2)
                sendbuf(3) = Asc(Mid(aStr, 1, 1))
                sendbuf(4) = Asc(Mid(aStr, 2, 1))
                sendbuf(5) = Asc(Mid(aStr, 4, 1))
                sendbuf(6) = Asc(Mid(aStr, 5, 1))
                sendbuf(7) = Asc(Mid(hStr, 1, 1))
                sendbuf(8) = Asc(Mid(hStr, 2, 1))
                sendbuf(9) = Asc(Mid(tStr, 4, 1))
                sendbuf(10) = Asc(Mid(tStr, 5, 1))
                sendbuf(11) = Asc(Mid(tStr, 1, 1))
                sendbuf(12) = Asc(Mid(tStr, 2, 1))
                sendbuf(13) = Asc(Mid(tStr, 9, 1))
                sendbuf(14) = Asc(Mid(tStr, 10, 1))
                ' Second record: 17 = command &H4C plus two 8-digit entries from xFTagBuf(1) and
                ' xFTagBuf(2), filling indexes 17 to 32; index 33 stays zero and ends the chain.
                sendbuf(15) = &H11  '=17
                sendbuf(16) = &H4C
                p = 17
                For l = 1 To 2
					If xFTagCnt <> 2 Then FTagCount = 2
					' Each entry is the four two-digit fields jhdrt, jahr, monat and xtag in that
					' order, sent as characters.
					tStr = str0(xFTagBuf(l).jhdrt, 2) & str0(xFTagBuf(l).jahr, 2)
					aStr = tStr & str0(xFTagBuf(l).monat, 2)
					hStr = aStr + str0(xFTagBuf(l).xtag, 2)
					For s = 1 To Len(hStr)
						sendbuf(p) = Asc(Mid(hStr, s, 1))
						p = p + 1
					Next s
				Next l

            Case "F" '--- Delete Key within TA105 ----------  = expert Mode only!!!
                ' Delete uses ten keys per block and opens one &H71 record per run of equal zzone.
                ' A record starts at length 9 (command, two zone hex digits, one 6-character key)
                ' and grows by 6 for each further key in the same zone, e.g. three keys in one
                ' zone give length 21.
                s = 10
                p = 1
                ' Starting at -1 makes the first key open a record unless its own zone is -1.
                oldzzone = -1
                For k = (block - 1) * s + 1 To (block - 1) * s + s
                    ' Stops at the device's key count; a block wholly past the end writes no &H71
                    ' record.
                    If k > xDevKeyCntBuf(xdev) Then Exit For
                    If xKeyBuf(xdev, k).zzone <> oldzzone Then
                        oldzzone = xKeyBuf(xdev, k).zzone
                        delm = p
                        sendbuf(p) = 9
                        p = p + 1
                        sendbuf(p) = &H71
                        p = p + 1
                        tStr = hex0(oldzzone, 2)
                        sendbuf(p) = Asc(Mid(tStr, 1, 1))
                        p = p + 1
                        sendbuf(p) = Asc(Mid(tStr, 2, 1))
                        p = p + 1
                    Else
                        sendbuf(delm) = sendbuf(delm) + 6
                    End If
                    aStr = Card4ToHex(xKeyBuf(xdev, k).tNum)
                    For l = 1 To 6
                        sendbuf(p) = Asc(Mid(aStr, l, 1))
                        p = p + 1
                    Next l
                Next k

                ' After the zone records, one &H6E record lists the same keys again without zones,
                ' and its length is patched at the end. With 3 keys p ends at delm + 20, so the
                ' length is 19 (command plus 18 characters); an empty block gives length 1.
                delm = p
                sendbuf(p) = 0
                p = p + 1
                sendbuf(p) = &H6E
                p = p + 1
                For k = (block - 1) * s + 1 To (block - 1) * s + s
                    If k > xDevKeyCntBuf(xdev) Then Exit For
                    aStr = Card4ToHex(xKeyBuf(xdev, k).tNum)
                    For l = 1 To 6
                        sendbuf(p) = Asc(Mid(aStr, l, 1))
                        p = p + 1
                    Next l
                Next k

                sendbuf(delm) = p - delm - 1

            Case "G" '--- Insert Key within TA105 ----------
                ' Insert writes one &H71 record with zone "00" and up to ten keys; the length is
                ' patched once the key count is known.
                s = 10
                sendbuf(1) = 0
                sendbuf(2) = &H71
                sendbuf(3) = &H30
                sendbuf(4) = &H30
                p = 5
                For k = (block - 1) * s + 1 To (block - 1) * s + s
                    If k > xDevKeyCntBuf(xdev) Then Exit For
                    aStr = Card4ToHex(xKeyBuf(xdev, k).tNum)
                    For l = 1 To 6
                        sendbuf(p) = Asc(Mid(aStr, l, 1))
                        p = p + 1
                    Next l
                Next k
                ' p - 2 counts the command, the two zone digits and the key characters: ten keys
                ' leave p at 65, giving 63.
                sendbuf(1) = p - 2

            Case "H" '--- Delete all Keys within TA105 ----------
                ' Delete-all writes one 15-byte &H71 record per range of 2048 card numbers: zone
                ' "00", the range start from Card6ToHex, then the range end from Card4ToHex.
                ' Example: Max_Ptg_CardNr = 5000 gives ranges 1–2047, 2048–4095 and 4096–5000.
                p = 1
                maxKeySnr = Max_Ptg_CardNr
				For k = 0 To maxKeySnr Step 2048
					sendbuf(p) = &HF  '15 Bytes
					p = p + 1
					sendbuf(p) = &H71
					p = p + 1
					sendbuf(p) = &H30
					p = p + 1
					sendbuf(p) = &H30
					p = p + 1
					' The first range starts at 1, so card number 0 is not included.
					If k = 0 Then
						s1 = 1
					Else
						s1 = k
					End If

					tStr = Card6ToHex(s1, True)

					For l = 1 To 6
						sendbuf(p) = Asc(Mid(tStr, l, 1))
						p = p + 1
					Next l

					' The last range is clipped to maxKeySnr.
					If k + 2047 > maxKeySnr Then
						s1 = maxKeySnr
					Else
						s1 = k + 2047
					End If

					tStr = Card4ToHex(s1)
					For l = 1 To 6
						sendbuf(p) = Asc(Mid(tStr, l, 1))
						p = p + 1
					Next l
				Next k

			Case "K"      '--- Download new Ftaglist into TA105
                ' At most 24 entries are sent; 24 * 8 + 1 = 193 still fits one length byte.
                maxKeySnr = 24
				If xFTagCnt > maxKeySnr Then
					xFTagCnt = maxKeySnr
				ElseIf xFTagCnt = 0 Then
					FTagCount = 1
				End If
				p = 1
				' Length = 8 characters per entry plus the &H7C command byte, e.g. 5 entries give
				' 41.
				sendbuf(p) = CByte(xFTagCnt * 8 + 1)
				p = p + 1
				sendbuf(p) = &H7C
				p = p + 1
				For l = 1 To xFTagCnt
                    tStr = str0(xFTagBuf(l).jhdrt, 2) & str0(xFTagBuf(l).jahr, 2)
                    aStr = tStr & str0(xFTagBuf(l).monat, 2)
                    hStr = aStr + str0(xFTagBuf(l).xtag, 2)
                    For s = 1 To Len(hStr)
                        sendbuf(p) = Asc(Mid(hStr, s, 1))
                        p = p + 1
                    Next s
				Next l

            Case "L" '--- Put Zzone into TA105  ( cmd for EXPERT only!!!)----------
                ' Time-zone record: &HAB = 171 = command &H63, two hex digits of zznr, then 7 days
                ' × 3 intervals × 8 characters.
                p = 1
                sendbuf(p) = &HAB
                p = p + 1
                sendbuf(p) = &H63
                p = p + 1

                tStr = hex0(xZzoneBuf(block - 1).zznr, 2)
                sendbuf(p) = Asc(Mid(tStr, 1, 1))
                p = p + 1
                sendbuf(p) = Asc(Mid(tStr, 2, 1))
                p = p + 1

                For s1 = 1 To 7
                    For s2 = 1 To 3
                        v1 = xZzoneBuf(block - 1).xtag(s1).intv(s2).vonZeitHH
                        v2 = xZzoneBuf(block - 1).xtag(s1).intv(s2).vonZeitMM
                        delmin = xZzoneBuf(block - 1).xtag(s1).intv(s2).bisZeitHH
                        delmax = xZzoneBuf(block - 1).xtag(s1).intv(s2).bisZeitMM

                        ' If any hour of an interval is above 23 or any minute above 59, the whole
                        ' interval is sent as 00:00–00:00.
                        If v1 > 23 Or v2 > 59 Or delmin > 23 Or delmax > 59 Then
                            v1 = 0 : v2 = 0
                            delmin = 0 : delmax = 0
                        End If

                        ' Each time is packed as the decimal number HHMM and split into bytes, low
                        ' byte before high, start time before end time. Example: 08:00 → 800 →
                        ' high 3, low 32 → "2003"; 16:00 → 1600 → high 6, low 64 → "4006".
                        p1 = v1 * 100 + v2
                        overl = p1 \ 256 : abk = p1 Mod 256
                        aStr = hex0(overl, 2) : hStr = hex0(abk, 2)
                        p1 = delmin * 100 + delmax
                        overl = p1 \ 256 : abk = p1 Mod 256
                        hhStr = hex0(overl, 2) : mmStr = hex0(abk, 2)

                        tStr = hStr + aStr + mmStr + hhStr
                        For s = 1 To Len(tStr)
                            sendbuf(p) = Asc(Mid(tStr, s, 1))
                            p = p + 1
                        Next s
                    Next s2
                Next s1

			Case "M" '--- Sends Reset to TA 105 ----------
                ' Reset is a single record holding only the command byte &H6B.
                sendbuf(1) = 1
                sendbuf(2) = &H6B

			Case "Q" '--- request PtgStatus TA105 ----------
                ' Status request: command &H38 followed by the bytes &H30 and &H66.
                sendbuf(1) = 3
                sendbuf(2) = &H38
                sendbuf(3) = &H30
                sendbuf(4) = &H66

			' No record is written here; SendToPTG still reads the device number from index 0.
			Case "R", "V" '--- Send LowPower Command ----------

			' Programming sequence of several records: (123, 48, 48), the single-byte commands 72,
			' 82 and 106, then an 11-byte record. That record holds command 73, the custom number
			' at indexes 13 to 16 and six bytes of 70.
			Case Chr(198) '--- Send BlSI Programming Command PRO 2000----------
                sendbuf(1) = 3
                sendbuf(2) = 123
                sendbuf(3) = 48
                sendbuf(4) = 48
                sendbuf(5) = 1
                sendbuf(6) = 72
                sendbuf(7) = 1
                sendbuf(8) = 82
                sendbuf(9) = 1
                sendbuf(10) = 106
                sendbuf(11) = 11
                sendbuf(12) = 73
                Insert_PTG_CustomNr(DeviceSNr, 13, sendbuf)
                sendbuf(17) = 70
                sendbuf(18) = 70
                sendbuf(19) = 70
                sendbuf(20) = 70
                sendbuf(21) = 70
                sendbuf(22) = 70
                ' The first six bytes of Eprom_dBuf are copied through the cleared sendbufX, and
                ' each becomes two hex digits.
                System.Array.Clear(sendbufX, 0, sendbufX.Length)
                Insert_BufArray(0, Eprom_dLen, Eprom_dBuf, sendbufX)

                aStr = hex0(sendbufX(0), 2)
                tStr = hex0(sendbufX(1), 2)
                hStr = hex0(sendbufX(2), 2)
                dStr = hex0(sendbufX(3), 2)
                hhStr = hex0(sendbufX(4), 2)
                mmStr = hex0(sendbufX(5), 2)

                ' Six 4-byte records follow, each with command 90, a register code (97, 98, 99,
                ' 100, 101, 103) and one data byte as two hex characters; index 53 stays zero and
                ' ends the chain.
                sendbuf(23) = 4
                sendbuf(24) = 90
                sendbuf(25) = 97
                sendbuf(26) = Asc(Mid(aStr, 1, 1))
                sendbuf(27) = Asc(Mid(aStr, 2, 1))
                sendbuf(28) = 4
                sendbuf(29) = 90
                sendbuf(30) = 98
                sendbuf(31) = Asc(Mid(tStr, 1, 1))
                sendbuf(32) = Asc(Mid(tStr, 2, 1))
                sendbuf(33) = 4
                sendbuf(34) = 90
                sendbuf(35) = 99
                sendbuf(36) = Asc(Mid(hStr, 1, 1))
                sendbuf(37) = Asc(Mid(hStr, 2, 1))
                sendbuf(38) = 4
                sendbuf(39) = 90
                sendbuf(40) = 100
                sendbuf(41) = Asc(Mid(dStr, 1, 1))
                sendbuf(42) = Asc(Mid(dStr, 2, 1))
                sendbuf(43) = 4
                sendbuf(44) = 90
                sendbuf(45) = 101
                sendbuf(46) = Asc(Mid(hhStr, 1, 1))
                sendbuf(47) = Asc(Mid(hhStr, 2, 1))
                sendbuf(48) = 4
                sendbuf(49) = 90
                sendbuf(50) = 103
                sendbuf(51) = Asc(Mid(mmStr, 1, 1))
                sendbuf(52) = Asc(Mid(mmStr, 2, 1))

            Case Else
                RaiseError(100, "DALBEVIO.Build_PTG_Command() - Command: '" & cmd & "' not found")
        End Select

    End Sub

    ''' <summary>
    ''' Returns True on success, with retcode 0 for commands that return no reply text, and retinfo
    ''' carries any reply. retcode is -1 for an unlisted letter and -4 for W; otherwise it is the
    ''' value the sender reported.
    ''' </summary>
    Private Function SendToPTG(ByVal cmd1 As String, _
                            ByVal xwait As Integer, _
                            ByVal block As Integer, _
                            ByVal DeviceSNr As Integer, _
                            ByRef retcode As Integer, _
                            ByRef retinfo As String) As Boolean

        Dim tmpStr As String
        Dim x As Boolean
        Dim isHighCmd As Boolean
        Dim iTmp As Byte
        Dim blistenevent As Boolean

        x = False
        isHighCmd = False

        ' Letters with empty branches are accepted and sent by the low-level sender; only R and V
        ' set isHighCmd.
        Select Case cmd1
            Case "9" '--- EPROM Write ---------
            Case "D" '--- Set Time and calender for TA105 Master ----
            Case "F" '--- Delete Key within TA105 ----------   = expert mode only!!
            Case "G" '--- Insert Key within TA105 ----------
            Case "H" '--- Delete all Keys within TA105 ----------
            Case "K" '--- Download new Ftaglist into TA 105 ----------
            Case "L" '--- Download new ZZone into TA 105 ----------
            Case "M" '--- Sends Reset to TA 105 ----------
            Case "Q" '--- request PtgStatus TA105 ----------
            Case "R" '--- Send LowPower Command ----------
                isHighCmd = True
            Case "V" '--- get Events from TA105 ----------
                isHighCmd = True
            Case "W" '--- NOT USED ANY LONGER ----------
                retcode = -4
                GoTo Fehler
            Case Chr(198) '--- Send Programming Command PRO 2000----
            Case Else
                retcode = -1 'Unknown Command
                GoTo Fehler
        End Select

        Build_PTG_Command(cmd1, DeviceSNr, block)
        ' iTmp is the device number from index 0 and indexes pstatbuf and eventbuf below.
        iTmp = sendbuf(0)
        blistenevent = isHighCmd

        If blistenevent Then
            ' Success jumps to Okay; failure codes are sorted out below.
            If Send_PTG_HighCmd(xwait, retcode, retinfo) Then GoTo Okay
            ' Code 255 still counts as success: R returns the stored status with "80" appended,
            ' and V clears the device's event text.
            If retcode = 255 Then
                If cmd1 = "R" Then
                    retinfo = hex0(pstatbuf(CInt(iTmp)), 2) & "80"
                Else
                    eventbuf(CInt(iTmp)) = ""
                End If
                retcode = 0
                x = True
                GoTo Fehler
            ElseIf (retcode = -4) And (cmd1 = "R") Then
                retinfo = hex0(pstatbuf(CInt(iTmp)), 2) & "00"
                retcode = 0
                x = True
                GoTo Fehler
            End If
            ' Any other high-level failure returns False with the sender's retcode.
            GoTo Fehler
        Else
            If Send_PTG_LowCmd(xwait, retcode, retinfo) Then GoTo Okay
        End If

        GoTo Fehler

' Post-processes a successful reply: Q turns it into ten dots; R translates it, stores the text in
' eventbuf and returns the status plus "80"; V returns the translated text; others return retcode
' 0.
Okay:
        Select Case cmd1
            Case "Q"
                retinfo = ".........."
            Case "R"
                tmpStr = retinfo
                retinfo = TranslatePtgEvent(iTmp, tmpStr)
                eventbuf(CInt(iTmp)) = retinfo
                retinfo = hex0(pstatbuf(CInt(iTmp)), 2) & "80"
            Case "V"
                tmpStr = retinfo
                retinfo = TranslatePtgEvent(iTmp, tmpStr)
            Case Else
                retcode = 0
                x = True
                GoTo Fehler
        End Select
        x = True
' Fehler is also the normal exit; x alone decides the result.
Fehler:
        SendToPTG = x
    End Function

    ''' <summary>
    ''' Sends each record of the sendbuf chain in two steps. The addressing sequence must be
    ''' answered by DLE '0', then the framed record by DLE '1'. Returns True on reaching a zero
    ''' length byte; failures give a negative Get_CommData code, -5 for timeout or refused reply, or
    ''' -8 for a wrong acknowledgement.
    ''' </summary>
    Private Function Send_PTG_LowCmd(ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        '*****************************************************************
        'Returnwert      = False, Error (Fehler)
        'retcode         = Returncode für Errorcodes
        'retinfo         = ResultInfo (Payload)
        'xwait           = ZeitVariable in ms für Timeout(1sec = 1000ms)
        'Sendbufferfeld  = Kommandosendestring in sendbuf durch global def....
        'sendbuf[1..?] = BTR-Message
        '                 Byte1 = Anzahl aller Data-Bytes inkl.cmd-Byte
        '                 Byte2 = cmd-Byte
        '                 Byte3..21 = Payload (force to 0 if not used!!)
        '*****************************************************************
        Dim c As Byte
        Dim s1 As String
        Dim s2 As String
        Dim chksum As Integer
        Dim dakt As String
        Dim daktCmd As String
        Dim ende As String
        Dim x As String = ""
        Dim y As String = ""
        Dim ss As String
        Dim q As Integer
        Dim l As Integer
        Dim u As Integer
        Dim v As Integer
        Dim retwert As Boolean
        Dim puf As Integer
        Dim trycnt As Integer
        Dim ok As Boolean
        Dim xk As Boolean

        retcode = 0
        Clear_Comm()

        c = sendbuf(0)
        ' The device number c becomes two letters counted from 'a', (c - 1) \ 16 and (c - 1) Mod
        ' 16, each doubled between EOT and ENQ; e.g. c = 20 gives EOT "bbdd" ENQ.
        s1 = Chr(((c - 1) \ 16) + &H61)
        s2 = Chr(((c - 1) Mod 16) + &H61)
        ende = Chr(4) & s1 & s1 & s2 & s2 & Chr(5)

        ' q walks the record chain from index 1.
        q = 1
Priont:
        l = sendbuf(q)
        ' Reaching the zero length after all records are acknowledged is the only path to success.
        If l = 0 Then
            GoTo Okay
        End If
        ' Frame text is the length as two hex digits followed by the record bytes as characters;
        ' afterwards v = q + l + 1, the next record's length index.
        s1 = hex0(l, 2)
        For v = q + 1 To q + l
            s1 = s1 & Chr(sendbuf(v))
        Next v
        q = v
        chksum = 0
        For v = 1 To Len(s1)
            chksum = chksum + Asc(Mid(s1, v, 1))
        Next v
        ' Checksum: the sum of the character codes, reduced Mod 256, keeping its low 6 bits, plus
        ' &H20, so it lies in &H20..&H5F. Example: reset text "01" & Chr(&H6B) sums to 204, and
        ' 204 And 63 = 12 gives Chr(44).
        chksum = ((chksum Mod 256) And &H3F) + &H20
        ' Frame layout: SOH, text, checksum, ETX.
        dakt = Chr(1) & s1 & Chr(chksum) & Chr(3)

        ' The retry count restarts for each record.
        trycnt = 0

RepeatLow2:
        ' With DallevexAESIndex above 0, outgoing text goes through THK_Encode_1_15, and replies
        ' read into y are decoded into x by DecodeAES. If DecodeAES returns False, the function
        ' returns False at once.
        If DallevexAESIndex > 0 Then s1 = THK_Encode_1_15(ende) Else s1 = ende
        Comm_Output = s1 ' this is the actual send
        Application.DoEvents()

        ' xTimer(xwait, 1) arms the timeout and xTimer(0, 2) ends the wait loop; each DLE rearms
        ' it, extending the wait.
        xTimer(xwait, 1)
        ok = False
        x = ""
        y = ""
        Do
            If DallevexAESIndex > 0 Then
                puf = Get_CommData(y)
            Else
                puf = Get_CommData(x)
            End If

            ' A negative result aborts with that code and the raw text in retinfo; zero keeps
            ' polling with DoEvents; positive means data arrived.
            Select Case puf
                Case Is < 0
                    retinfo = x
                    retcode = puf
                    GoTo Ende

                Case Is > 0
                    xk = True
                    If DallevexAESIndex > 0 Then
                        If Not DecodeAES(y, xk, retcode, x, retinfo) Then Exit Function
                    End If

                    ' When DecodeAES clears xk, the reply is ignored and the timeout rearmed, as
                    ' for a DLE.
                    If Not xk Then GoTo L1
                    u = Len(x)
                    ' DLE keeps waiting, and NAK waits xwait then gives up. SYN waits, clears the
                    ' port and resends the addressing sequence, up to 10 times. Any other single
                    ' byte gives up; a two-character reply ends the wait as a candidate
                    ' acknowledgement, and longer replies fail.
                    If u = 1 Then
                        Select Case x
                            Case Chr(&H10)
L1:                             xTimer(xwait, 1)
                            Case Chr(&H15)
                                DoWait(xwait)
                                Application.DoEvents()
                                Exit Do
                            Case Chr(&H16)
                                If trycnt < 10 Then
                                    trycnt = trycnt + 1
                                    DoWait(xwait)
                                    Application.DoEvents()
                                    Clear_Comm()
                                    GoTo RepeatLow2
                                Else
                                    Exit Do
                                End If
                            Case Else
                                Exit Do
                        End Select
                    ElseIf u = 2 Then
                        ok = True
                        Exit Do
                    Else
                        Exit Do
                    End If

                Case Else
                    Application.DoEvents()
            End Select

        Loop Until xTimer(0, 2)

        ' -5 covers timeout, NAK, exhausted SYN retries and any reply that is not two characters.
        If (ok = False) Then
            retinfo = HexAsciiStr(x)
            retcode = -5 ' Receive Error or no incoming data at all (timeout)
            GoTo Fehler
        End If

        ' recvbuf(0) holds the reply length and 1..u its bytes.
        recvbuf(0) = CByte(u)

        For v = 1 To u
            recvbuf(v) = CByte(Asc(Mid(x, v, 1)))
        Next v

        ' The addressing step must be answered by DLE '0' (&H10 &H30); any other pair gives -8.
        ok = (recvbuf(1) = &H10)
        If ok Then
            ok = (recvbuf(2) = &H30)
        End If

        If (Not ok) Then
            retinfo = HexAsciiStr(x)
            retcode = -8
            GoTo Fehler
        End If

        ' The framed record is encoded by the same rule as the addressing sequence.
        If DallevexAESIndex > 0 Then
            dakt = THK_Encode_1_15(dakt)
        End If

        Comm_Output = dakt ' this is the actual send
        Application.DoEvents()
        xTimer(xwait, 1)
        ok = False
        x = ""
        y = ""
        ' Same wait as above but without SYN retries: any single byte other than DLE fails.
        Do
            If DallevexAESIndex > 0 Then puf = Get_CommData(y) Else puf = Get_CommData(x)
            Select Case puf
                Case Is < 0
                    retinfo = x
                    retcode = puf
                    GoTo Ende

                Case Is > 0
                    xk = True
                    If DallevexAESIndex > 0 Then
                        If Not DecodeAES(y, xk, retcode, x, retinfo) Then Exit Function
                    End If

                    If Not xk Then GoTo L3
                    u = Len(x)
                    If u = 1 Then
                        If x = Chr(&H10) Then
L3:                         xTimer(xwait, 1)
                        Else
                            Exit Do
                        End If
                    ElseIf u = 2 Then
                        ok = True
                        Exit Do
                    Else
                        Exit Do
                    End If

                Case Else
                    Application.DoEvents()
            End Select
        Loop Until xTimer(0, 2)

        If (ok = False) Then
            retinfo = HexAsciiStr(x)
            retcode = -5
            GoTo Fehler
        End If

        recvbuf(0) = CByte(u)

        For v = 1 To u
            recvbuf(v) = CByte(Asc(Mid(x, v, 1)))
        Next v

        ' The record must be answered by DLE '1' (&H10 &H31); then the next record is sent after a
        ' fresh addressing sequence.
        ok = (recvbuf(1) = &H10)
        If ok Then
            ok = (recvbuf(2) = &H31)
        End If
        If Not ok Then
            retinfo = HexAsciiStr(x)
            retcode = -8
            GoTo Fehler
        End If
        GoTo Priont

Okay:
        retwert = True
        GoTo Ende

' Failures reaching here store the reply as hex text; the negative Get_CommData path skips this
' and keeps the raw text.
Fehler:
        retinfo = HexAsciiStr(x)
Ende:
        Send_PTG_LowCmd = retwert
    End Function

#End Region

End Class
