' Builds the byte frames sent to PRO devices and maps their RF replies back onto the wired reply
' layout. Build_PRO_TestCmd fills the shared sendbuf from a one-character command and the
' Eprom_dLen/Eprom_dBuf data, adds a CRC-16 and a carriage return, picks a reply wait and mirrors
' the frame into sendbufX. Build_PRO_RFCommand lets Build_PRO_Command fill sendbufX, then puts its
' payload behind a 12-byte RF header carrying a rolling sequence number. Build_PRO_RFReturnData
' rebuilds recvbuf so Build_PRO_ReturnData can parse the RF reply.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

Partial Public Class domcom




    Private Sub Build_PRO_TestCmd(ByVal cmd As String, ByRef xwait As Int32)

        ' Cleared first so that bytes left over from a longer earlier frame are zero.
        System.Array.Clear(sendbuf, 0, sendbuf.Length)
        Select Case cmd
            Case "B"
                xwait = WAIT_OK
            Case "F"
                ' The wait grows with data byte 1: for "F" a value of 4 gives 4*15+600 = 660.
                xwait = (Eprom_dBuf(1) * 15) + 600
            Case "G"
                xwait = 40 * 60
            Case "K"
                ' Data bytes 1 and 2 form a 16-bit count, high byte first: 1 and 2 give 258 +
                ' WAIT_OK.
                xwait = (Eprom_dBuf(1) * 256) + Eprom_dBuf(2) + WAIT_OK
            Case "L"
                xwait = WAIT_OK
            Case "M"
                xwait = WAIT_OK
            Case "V"
                xwait = (Eprom_dBuf(1) * 10) + 600
            Case "Z"
                xwait = WAIT_OK
            Case Chr(202)   ' DALLEVEX 
                xwait = 8000
            Case Chr(203)   ' MDK 
                xwait = (Eprom_dBuf(1) * 10) + 600
            Case Chr(205)   ' KFK 
                xwait = (Eprom_dBuf(1) * 20) + 1900
            Case Else
                ' Unknown commands get 600 here but are rejected by the second Select.
                xwait = 600
        End Select

        Select Case cmd 'Xmodem Commands !
            Case "A", "B", "C", "D", "E", "G", "I", "J", "L", "M", "O", "Q", "S", "T", "U", "X", "Z"
                sendbuf(0) = 6
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = 0
            ' The frame is 6 bytes plus the data: byte 0 is the length, then group, command, data
            ' length, data from index 4, two checksum bytes, and the terminator at index
            ' sendbuf(0).
            Case "F", "H", "K", "N", "P", "R", "V", "W", "Y"
                sendbuf(0) = 6 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = Eprom_dLen
                Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case "µ"
                sendbuf(0) = 6 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                ' Sends BI_CMD_READ_STG_VERSION as the command byte instead of the character's
                ' code.
                sendbuf(2) = BI_CMD_READ_STG_VERSION
                sendbuf(3) = Eprom_dLen
                'the received buffer must be copied into this one
                Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(193), Chr(194), Chr(196), Chr(197), Chr(199), Chr(200), Chr(202), Chr(206), Chr(TYP_DALLEVEX_F), Chr(209), Chr(210), Chr(211)
                sendbuf(0) = 6
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = 0
            Case Chr(195), Chr(198), Chr(201), Chr(203), Chr(204), Chr(205), Chr(208)
                sendbuf(0) = 6 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = Eprom_dLen
                'the received buffer must be copied into this one
                Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Else
                RaiseError(100, "DOMCOM.Build_PRO_TestCmd() - Command: '" & cmd & "' not found")
        End Select

        ' calculate and insert checksum
        Dim xchk_sum As Int16
        Dim xSum As Integer
        Dim sCal As String
        Dim xcnt As Integer
        Dim bPart1 As Byte
        Dim bPart2 As Byte

        xSum = 0
        xchk_sum = 0
        ' The checksum covers only the data bytes from 4 to sendbuf(0)-3. With Eprom_dLen 0 the
        ' loop never runs and the CRC keeps its start value 0.
        For xcnt = 4 To sendbuf(0) - 3
            xchk_sum = M16C_crc16(sendbuf(xcnt), xchk_sum)
            xSum += 1
        Next
        ' The four hex digits are split so that the low byte lands at sendbuf(0)-2 and the high
        ' byte at sendbuf(0)-1.
        sCal = hex0(xchk_sum, 4)
        bPart1 = valHexStrB(Mid(sCal, 1, 2))
        bPart2 = valHexStrB(Mid(sCal, 3, 2))

        sendbuf(sendbuf(0) - 2) = bPart2
        sendbuf(sendbuf(0) - 1) = bPart1

        ' insert termination character
        sendbuf(sendbuf(0)) = 13

        System.Array.Copy(sendbuf, sendbufX, sendbuf.Length)
    End Sub
    ''' <summary>
    ''' Writes the low 16 bits high byte first: &amp;H1234 gives &amp;H12, then &amp;H34.
    ''' </summary>
    Private Sub Insert_UInt16(ByVal wValue As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Buffer(idx + 0) = CType((wValue \ 256) And 255, Byte)
        Buffer(idx + 1) = CType((wValue) And 255, Byte)
    End Sub
    Private Sub Insert_RF_SequenceNr(ByVal idx As Integer, ByRef Buffer() As Byte)
        ' Zero marks an unset counter, so it is seeded at random only then. Every call steps it by
        ' one, wrapping to 1 above 255, and writes its low byte at idx.
        If RFSequenceNr = 0 Then
            ' initialize 
            Randomize()
            RFSequenceNr = CByte(CInt(Rnd() * 255) And 255)
        End If

        If RFSequenceNr > 255 Then
            RFSequenceNr = 1
        Else
            RFSequenceNr += 1
        End If

        Buffer(idx) = CByte((RFSequenceNr) And 255)
    End Sub

    Public Sub Build_PRO_RFCommand(ByVal dTypB As Byte, _
                                    ByVal dSNrI As Integer, _
                                    ByVal bCmd As Byte, _
                                    ByVal xblock As Integer, _
                                    ByVal wSyncWord As Integer, _
                                    ByRef bSendBuf() As Byte, _
                                    ByRef RF_SequenceNr As Byte, _
                                    ByRef AES_SequenceNr As Integer, _
                                    ByRef xwait As Int32)

        Dim cmd As String
        ' Negative block numbers are treated as block 0.
        If xblock < 0 Then xblock = 0

        cmd = Chr(bCmd)

        If ProTestModeEnabled = False Then
            IsTCP = True

            Build_PRO_Command(cmd, xblock, dTypB, dSNrI)

            ' The payload is the sendbufX frame after its first 7 bytes. It is placed behind the
            ' 12-byte RF header.
            Dim dLen As Int32 = sendbufX(0) - 7

            System.Array.Copy(sendbufX, 7, bSendBuf, 12, dLen)

            Dim Bier_Girl As Byte
            ' Payload size selects the device type: dLen 66 gives (66 - 2) \ 16 = 4 and type 47,
            ' while 114 gives 7 and TYP_ACM3_PELSAZO.
            Dim Bier_Type As Int32 = (dLen - 2) \ 16

            Select Case Bier_Type
                Case 4 To 6
                    Bier_Girl = 47 ' TYP_BSL_PRO_17 (&H2F)

                Case 7 To 9
                    Bier_Girl = TYP_ACM3_PELSAZO

                ' Any dLen outside 66 to 161 is sent as TYP_ZYLINDER; for example, 50 gives 3.
                Case Else
                    Bier_Girl = TYP_ZYLINDER

            End Select

            ' The header holds the length at 0, the sequence number at 3, the payload length at 6,
            ' the size-chosen device type at 8 and the sync word at 10-11.
            bSendBuf(0) = sendbuf(0) + 4
            bSendBuf(1) = 16
            bSendBuf(2) = 0
            Insert_RF_SequenceNr(3, bSendBuf)
            bSendBuf(4) = TYP_BSL_PRO_20
            bSendBuf(5) = BI_CMD_SET_DOORSTATE
            bSendBuf(6) = CType(dLen And 255, Byte)
            bSendBuf(7) = &H1
            bSendBuf(8) = Bier_Girl
            bSendBuf(9) = 0
            Insert_UInt16(wSyncWord, 10, bSendBuf)

            ' Hands back to the caller the sequence number just written and SequenceNr.
            RF_SequenceNr = CType(RFSequenceNr And 255, Byte)
            AES_SequenceNr = SequenceNr

        Else

            ' Test mode builds no RF frame and raises error 5 instead.
            RaiseError(5, "<Testmode is not implemented.!>")
        End If
    End Sub
    Public Function Build_PRO_RFReturnData( _
                                ByVal bCmd As Byte, _
                                ByVal bRecvBuf() As Byte, ByVal dataLen As Int32) As String

        ' The reply data and the 4 bytes after it start at recvbuf(7), behind six 255 filler
        ' bytes, which gives the wired layout that Build_PRO_ReturnData reads.
        System.Array.Copy(bRecvBuf, 1, recvbuf, 7, dataLen + 4)

        Dim i As Int32
        For i = 1 To 6
            recvbuf(i) = 255
        Next

        ' The length byte equals the last filled index: a dataLen of 20 copies to 7..30 and stores
        ' 30.
        recvbuf(0) = CType((10 + dataLen) And 255, Byte)
        IsProDevice = True
        Dim cmd As String = Chr(bCmd)
        Return Build_PRO_ReturnData(cmd, dataLen)

    End Function
End Class
