' Handles the TCP socket events, decodes event records from the transponder device, and programs
' the device's initial EEPROM pages. Incoming socket data is logged and passed to HandleTcpData,
' with HandleTcpDataActive held True only while that call runs; socket errors and closes reset the
' flag. HandleEventData splits a string into 10-byte records, decodes each record's event code,
' packed timestamp and transponder id, and looks up the holder in the ITT table. If that fails, it
' falls back to the ELS database and shows the outcome in the middle label. WriteTrsInitData
' writes pages 9 and 10 (optionally) and then page 11 with the object password, retrying each
' write up to four times.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO.Ports
Imports System.Timers
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System.Management
Imports Microsoft.Win32
Imports sylevio
Imports dalvobex
Imports System.ComponentModel
Imports System.Threading
Imports System.Net.Mail
Imports GenTrsData
Imports galrarel

Partial Public Class pelsazoF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Logs the socket error and clears HandleTcpDataActive so that no data handling is reported as
    ''' in progress after a failed connection.
    ''' </summary>
    Private Sub tcpSocket_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles tcpSocket.xError
        AddToRtb3(using2S("tcpSocket_Error - Number: # - Description: #", Number, Description) & " - Source: " & Source, Color.DarkRed, True)
        HandleTcpDataActive = False
    End Sub
    ''' <summary>
    ''' Releases the socket reference after logging, so code that checks tcpSocket sees Nothing
    ''' until a new socket is assigned; the dashed line marks the end of this connection in the log.
    ''' </summary>
    Private Sub tcpSocket_Close() Handles tcpSocket.Close
        AddToRtb3("tcpSocket_Close", Color.Blue, False)
        tcpSocket = Nothing
        AddToRtb3("------------------------------------------------------------------------------------", Color.Black, False)
        HandleTcpDataActive = False
    End Sub

    ''' <summary>
    ''' Pulls the received bytes into a string, logs the count and the remote endpoint, then runs
    ''' HandleTcpData with HandleTcpDataActive set to True for exactly the length of that call.
    ''' </summary>
    Private Sub tcpSocket_DataArrival(ByVal bytesTotal As Integer) Handles tcpSocket.DataArrival
        Dim xdata As String = ""

        tcpSocket.GetData(xdata)
        AddToRtb3(using1I("DataArrival - Bytes: #", bytesTotal), Color.Black, False)
        AddToRtb3("RemoteHostIP: " & tcpSocket.RemoteHostIP, Color.Black, False)
        AddToRtb3("RemotePort: " & tcpSocket.RemotePort, Color.Black, False)

        HandleTcpDataActive = True
        HandleTcpData(xdata)
        HandleTcpDataActive = False


    End Sub

    ''' <summary>
    ''' Acts as a one-shot timer: it disables itself first so the close runs only once, and closes
    ''' the listener only if it is not already closed. It then clears CloseTcpListenerRequired to
    ''' mark the request as done.
    ''' </summary>
    Private Sub tcpListenerCloseTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tcpListenerCloseTimer.Tick
        tcpListenerCloseTimer.Enabled = False
        If tcpListenerSocket.SocketState <> winsock.SocketStateEnum.sckClosed Then
            tcpListenerSocket.xClose()
        End If
        CloseTcpListenerRequired = False

    End Sub

    ''' <summary>
    ''' Each 10-character record is read as bytes 1 to 10 of ByteArray, and index 0 is unused. Byte
    ''' 1 is the event code, bytes 2 to 5 hold the packed timestamp, byte 6 holds the transponder
    ''' type in its low six bits, and bytes 7 to 10 hold the serial number. A database error ends
    ''' the whole sub and skips the remaining records, while the other failures jump to NextRecord
    ''' and continue.
    ''' </summary>
    Private Sub HandleEventData(ByVal EventData As String)
        Dim ByteArray(10) As Byte
        Dim [Event] As Int32
        Dim Minute As Int32
        Dim Year As Int32
        Dim Stunde As Int32
        Dim Tag As Int32
        Dim Monat As Int32
        Dim Sekunde As Int32
        Dim i As Int32
        Dim Record As String
        Dim sEvent As String
        Dim sMinute As String
        Dim sYear As String
        Dim sStunde As String
        Dim sTag As String
        Dim sMonat As String
        Dim sSekunde As String
        Dim TransponderTypeHex As String
        Dim TransponderSNrHex As String
        Dim StammNr As Int32
        Dim rc As Boolean
        Dim ElsRc As Boolean
        Dim ReadFlag As Boolean
        Dim wTable As String
        Dim sWhere As String
        Dim wFields As String
        Dim LineOut As String
        Dim Name As String
        Dim Vorname As String
        Dim Kartennr As String
        Dim replaceName As String
        Dim LblTxt As String
        Dim rows As Int32
        Dim cols As Int32
        Dim rxdata(,) As String
        Dim rxrows As Int32
        Dim MsgText As String
        Dim x As Int32
        Dim EventBlock As String
        Dim EventDateTime As String
        Dim TotalLength As Int32


        ' Input whose length is not a multiple of 10 is dropped whole, because records are read at
        ' fixed 10-character offsets.
        TotalLength = Len(EventData)
        If (TotalLength Mod 10) <> 0 Then
            Exit Sub
        End If

        ' An 80-character input (eight records) is not processed. Instead the "come back later"
        ' text is shown and the time is stored, so a follow-up input is rejected if it arrives
        ' within two seconds.
        If TotalLength = 80 Then
            LblTxt = lg(96) 'Comeback later!
            AddToMiddleLabel(LblTxt, 1000, False, Color.DarkViolet)
            FullEventBlockReceivedTick = Get_TickCount()
            Exit Sub
        End If

        ' The stored tick is reset before the comparison, so only the single next input after a
        ' full block can be rejected. Inputs after that one are processed again regardless of
        ' timing.
        If FullEventBlockReceivedTick <> 0 Then
            Dim EvtBlkTick As Int32 = FullEventBlockReceivedTick
            Dim ActTick As Int32
            FullEventBlockReceivedTick = 0
            ActTick = Get_TickCount()
            If (ActTick - EvtBlkTick) < 2000 Then
                LblTxt = lg(96) 'Comeback later!
                AddToMiddleLabel(LblTxt, 1600, False, Color.DarkViolet)
                Exit Sub
            End If

        End If

        ' All the .ODBC_ calls below go through the ITT ODBC connection object.
        With itt4db1.OdbcConITT
            x = 1
            Do While x <= TotalLength
                EventBlock = Mid(EventData, x, 10)

                For i = 1 To 10
                    ByteArray(i) = Asc(Mid(EventBlock, i, 1))
                Next i

                ' Codes not listed in the Select below are skipped silently, and the loop moves on
                ' to the next record.
                [Event] = ByteArray(1) '0 - 255
                '
                Select Case [Event]
                    Case 116, 117, 118, 119, 120, 121, 122, 123, 124, 125, 126, 127, 128, 129, 130, 131, 206
                        DisableScreenSaver()
                        ' Event ist gültig
                        '
                        Tag = (ByteArray(2) And Byte11111000) \ 8
                        ' Worked example: bytes 123, 48, 215 and 173 give Tag = 120\8 = 15 and
                        ' Monat = 3*2 + 0 = 6. Stunde = 0*16 + 208\16 = 13, Minute = 7*4 + 128\64
                        ' = 30, and Sekunde = 173 And 63 = 45. Year adds 2000 to the six bits 1 to
                        ' 6 of byte 3.
                        Monat = (ByteArray(2) And Byte00000111) * 2 + (ByteArray(3) And Byte10000000) \ 128
                        Year = (ByteArray(3) And Byte01111110) \ 2 + 2000 'Year 2000 start (+ 2000)
                        Stunde = (ByteArray(3) And Byte00000001) * 16 + (ByteArray(4) And Byte11110000) \ 16
                        Minute = (ByteArray(4) And Byte00001111) * 4 + (ByteArray(5) And Byte11000000) \ 64
                        Sekunde = ByteArray(5) And Byte00111111

                        sEvent = str0([Event], 3)
                        sTag = str0(Tag, 2)
                        sMonat = str0(Monat, 2)
                        sYear = CStr(Year)
                        sStunde = str0(Stunde, 2)
                        sMinute = str0(Minute, 2)
                        sSekunde = str0(Sekunde, 2)

                        EventDateTime = sYear & "-" & sMonat & "-" & sTag & " " & sStunde & ":" & sMinute & ":" & sSekunde

                        ' Only the low six bits of byte 6 form the type, so the two-digit hex
                        ' value ranges from 00 to 3F, and 3F is handled below as an unknown
                        ' transponder.
                        TransponderTypeHex = hex0(ByteArray(6) And &H3F, 2)

                        ' The serial number is the four bytes 7 to 10 written as eight hex digits,
                        ' most significant byte first, and it is matched as text against
                        ' TransponderSNr.
                        TransponderSNrHex = hex0(ByteArray(7), 2)
                        For i = 8 To 10
                            TransponderSNrHex = TransponderSNrHex & hex0(ByteArray(i), 2)
                        Next i

                        LineOut = sEvent & " - " & EventDateTime & " - " & TransponderTypeHex & "." & TransponderSNrHex
                        AddToRtb2(LineOut, Color.Blue, False)

                        If TransponderTypeHex = "3F" Then
                            'Transponder is unknown!
                            '

                            Name = ""
                            Vorname = ""
                            Kartennr = ""
                            replaceName = ""
                        Else
                            wTable = "quadalin.ITT_Stamms"
                            wFields = "StammNr"
                            ' The type and serial are inserted into the WHERE clause as quoted
                            ' text, so they must match the stored hex strings exactly, including
                            ' case and leading zeros.
                            sWhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", TransponderTypeHex, TransponderSNrHex)

                            Record = ""
                            StammNr = valI(.ODBC_Get_Field(wTable, wFields, sWhere, rc, Record, False))
                            ' Here rc = True signals a failed query, not success. The error is
                            ' shown and RestartErrorMsg is set.
                            If rc = True Then
                                AddToInfoLabel(Record, -1, 8)
                                DisplayDebugMsg(Record, True)
                                RestartErrorMsg = lg(28)
                                Exit Sub
                            Else
                                DisplayDebugMsg(Record, False)
                                ' A StammNr of 0 means no ITT row matched. In that case the ELS
                                ' database is consulted only when ElsConOk is True; otherwise the
                                ' not-found message is shown and the record is skipped.
                                If StammNr = 0 Then
                                    StammNr = 1

                                    Record = ""
                                    MsgText = using2S(lg(30), TransponderTypeHex, TransponderSNrHex)
                                    If ElsConOk = True Then
                                        MsgText = MsgText & vbCrLf & vbCrLf & lg(41) & "..."
                                        AddToMiddleLabel(MsgText, 4000, False, Color.DarkViolet)
                                    Else
                                        AddToMiddleLabel(MsgText, 4000, False, Color.DarkViolet)
                                        xWait1 = 1000
                                        GoTo NextRecord
                                    End If


                                    Dim xdb As New clsEls4DB
                                    ' Set_PicDbSrv_Visible is 1 only while the ELS query runs,
                                    ' presumably to show a database-server indicator during the
                                    ' wait.
                                    Set_PicDbSrv_Visible = 1
                                    ElsRc = xdb.Check_NextStammNr(StammNr, Record, TransponderTypeHex, TransponderSNrHex)
                                    Set_PicDbSrv_Visible = 0
                                    xdb = Nothing

                                    If ElsRc = False Then
                                        DisplayDebugMsg(Record, True)

                                        MsgText = "Error: Query transponder in ELS database.!"
                                        AddToRtb2(MsgText, Color.Red, False)

                                        MsgText = using2S(lg(30), TransponderTypeHex, TransponderSNrHex)
                                        MsgText = MsgText & vbCrLf & vbCrLf
                                        MsgText = MsgText & lg(29)
                                        AddToMiddleLabel(MsgText, 4000, False, Color.DarkViolet)
                                        xWait1 = 1000
                                        GoTo NextRecord
                                    End If

                                    DisplayDebugMsg(Record, False)

                                    ' StammNr is set to 1 before the ELS lookup. A value of -1
                                    ' after the lookup is treated as the transponder being in
                                    ' neither database.
                                    If StammNr = -1 Then
                                        MsgText = "Transponder not found in ITT or in ELS database.!"
                                        AddToRtb2(MsgText, Color.Red, False)

                                        MsgText = using2S(lg(30), TransponderTypeHex, TransponderSNrHex)
                                        AddToMiddleLabel(MsgText, 4000, False, Color.DarkViolet)
                                        xWait1 = 1000
                                        GoTo NextRecord
                                    End If
                                End If

                                wFields = "Name,Vorname,KartenNr"
                                sWhere = WhereStammNr(StammNr)

                                ' rxdata is sized (cols, rows) and read as rxdata(1, n), so each
                                ' requested field sits in row n of column 1. For example, with
                                ' ReplaceNameInfoOnAccess = 2 the request is
                                ' "Name,Vorname,KartenNr,Feld2" with rows = 4.
                                cols = 1
                                rows = 3
                                If ReplaceNameInfoOnAccess > 0 Then
                                    wFields = wFields & ",Feld" & ReplaceNameInfoOnAccess
                                    rows = rows + 1
                                End If
                                ReDim rxdata(cols, rows)
                                If .ODBC_ReadXRowsXFields(wTable, wFields, sWhere, "", rows, cols, rxdata, 0, rxrows, ReadFlag, Record, 0, 0) = False Then
                                    AddToInfoLabel(Record, -1, 8)
                                    DisplayDebugMsg(Record, True)
                                    RestartErrorMsg = lg(28)
                                    Exit Sub
                                End If

                                DisplayDebugMsg(Record, False)

                                ' No row for a StammNr that was just found, or just returned by
                                ' ELS, is reported as no longer present and skipped.
                                If rxrows = 0 Then
                                    MsgText = using2I("COM# - StammNr: # no more found in ITT database.!", DEVICE_COM_B, StammNr)
                                    AddToRtb2(MsgText, Color.Red, False)
                                    MsgText = lg(31)
                                    AddToMiddleLabel(MsgText, 4000, False, Color.DarkViolet)
                                    xWait1 = 1000
                                    GoTo NextRecord
                                End If

                                '22.09.2017: New modification in the name:
                                Name = rxdata(1, 1)
                                Vorname = rxdata(1, 2)
                                Kartennr = rxdata(1, 3)
                                replaceName = ""
                                If ReplaceNameInfoOnAccess > 0 Then
                                    replaceName = rxdata(1, 4)
                                    If replaceName = "" Then replaceName = "--------"
                                End If

                                ' A setting of 0 shows "Vorname Name", and 1 to 3 show the extra
                                ' Feld value instead. Any other positive value still reads Feld<n>
                                ' above but displays dashes.
                                Select Case ReplaceNameInfoOnAccess
                                    Case 0
                                        If Vorname <> "" Then Name = Vorname & " " & Name
                                    Case 1, 2, 3
                                        '22.09.2017 Mit der job Nr oder info Nr ersetzen.
                                        Name = replaceName
                                    Case Else
                                        Name = "--------"
                                End Select
                                ' The card number, when present, is appended to the display name
                                ' on its own line.
                                If Kartennr <> "" Then Name = AddByCrLf(Name, karte & ": " & Kartennr)

                            End If

                        End If

                        ' Codes 116 to 127 replace the display text entirely with the device
                        ' description and an error text, and only 116 to 120 also set the 1000
                        ' wait. Codes 128 to 131 and 206 append the status text to the holder's
                        ' name, which is empty for an unknown transponder.
                        Select Case [Event]
                            Case 116
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(85) '* Contact with transmitter failed!")
                                xWait1 = 1000
                            Case 117
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(86) '* Serial number has changed!")
                                xWait1 = 1000
                            Case 118
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(87) '* Login code rejected due to regulation!")
                                xWait1 = 1000
                            Case 119
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(88) '* Device access time limit exceeded!")
                                xWait1 = 1000
                            Case 120
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(89) '* Error during logging!")
                                xWait1 = 1000
                            Case 121 '* Invalid Transponder no. received!")
                                ' Codes 121 and 122 build their text with format2 from lg(86) or
                                ' lg(87) together with lg(84), reusing entries that events 117 and
                                ' 118 use directly.
                                Name = ITT_DEVICE_DESC & vbCrLf & format2(lg(86), lg(84))
                            Case 122
                                Name = ITT_DEVICE_DESC & vbCrLf & format2(lg(87), lg(84))
                                '* Invalid Transponder type received!")
                            Case 123 '* Transponder in inhibit list!")
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(90)
                            Case 124 '* Transponder times exceeded!")
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(91)
                            Case 125 '"* Transponder not valid!")
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(92)
                            Case 126
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(93)
                                '* Code rejected due to regulation!")
                            Case 127 ': sEvent = "* System is not ready!")
                                Name = ITT_DEVICE_DESC & vbCrLf & lg(94)
                            Case 128 '* Transponder accepted!")
                                Name = Name & vbCrLf & vbCrLf & ITT_DEVICE_DESC & vbCrLf & lg(32)
                            Case 129 '* Transponder accepted plus already logged in!")
                                Name = Name & vbCrLf & vbCrLf & ITT_DEVICE_DESC & vbCrLf & lg(33)
                            Case 130 '* Transponder not accepted!")
                                Name = Name & vbCrLf & vbCrLf & ITT_DEVICE_DESC & vbCrLf & lg(34)
                            Case 131 '* Transponder accepted plus already logged out!")
                                Name = Name & vbCrLf & vbCrLf & ITT_DEVICE_DESC & vbCrLf & lg(35)
                            Case 206 '* Use your own transponder!")
                                Name = Name & vbCrLf & vbCrLf & ITT_DEVICE_DESC & vbCrLf & lg(95)
                        End Select

                        ' Only event 128 is shown in blue; every other listed event, including 129
                        ' and 131, is shown in red.
                        If [Event] = 128 Then 'transponder accepted
                            AddToMiddleLabel(Name, 2500, False, Color.Blue)
                        Else
                            AddToMiddleLabel(Name, 2500, False, Color.Red)
                        End If

                End Select

' Jump target for records that are skipped after a message; control continues with the next
' 10-character record.
NextRecord:

                x = x + 10
            Loop
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the page 11 write ends with rc = -4. Every other path leaves the
    ''' function through Exit Function without setting a value, so it returns False after showing
    ''' the error text for xname.
    ''' </summary>
    Private Function WriteTrsInitData(ByVal xname As String, ByVal TrsProgLeserDone As Boolean) As Boolean

        Dim rc As Integer
        Dim x As Integer
        Dim w_page As Integer
        Dim rxdata As String
        Dim ResultMsg As String
        Dim hexPwd As String

        ' Pages 9 and 10 are written only when TrsProgLeserDone is False. Page 9 is filled with
        ' all FF bytes and page 10 with all 00 bytes, each as a 4-byte buffer at EEPROM address 4.
        If TrsProgLeserDone = False Then

            domcom.Set_EpromAddr(4, -1)
            domcom.Set_EpromHexBuf("FFFFFFFF")
            w_page = 9
            ' Up to four attempts are made, and -4 is the code the loop stops on. When all four
            ' attempts fail, rc keeps the last attempt's code, which the message below reports.
            For x = 1 To 4
                xWait2 = 50
                rxdata = ""
                rc = domcom.Send_Command(DeviceTyp, DeviceSNr, "Z", w_page, 0, 3000, 0, False, False, False, False, False, rxdata)
                AddToRtb2("Programming page: 9 / rc=" & rc, Color.DarkViolet, False)
                If rc = -4 Then Exit For
            Next x
            If rc <> -4 Then
                ' rc = 2 gets its own two-part message, lg(36) and lg(37). Any other non-success
                ' code is shown through lg(38) with the numeric rc filled in.
                If rc = 2 Then
                    ResultMsg = xname & vbCrLf & vbCrLf & lg(36) & vbCrLf & lg(37)
                    AddToMiddleLabel(ResultMsg, 4000, False, Color.DarkRed)
                    Exit Function
                Else
                    ResultMsg = xname & vbCrLf & vbCrLf & using1I(lg(38), rc)
                    AddToMiddleLabel(ResultMsg, 4000, False, Color.DarkRed)
                    Exit Function
                End If
            End If

            ' Page 10 follows the same write, retry and error pattern as page 9, and it is reached
            ' only if page 9 ended with -4.
            domcom.Set_EpromAddr(4, -1)
            domcom.Set_EpromHexBuf("00000000")
            w_page = 10
            For x = 1 To 4
                xWait2 = 50
                rxdata = ""
                rc = domcom.Send_Command(DeviceTyp, DeviceSNr, "Z", w_page, 0, 3000, 0, False, False, False, False, False, rxdata)
                AddToRtb2("Programming page: 10 / rc=" & rc, Color.DarkViolet, False)
                If rc = -4 Then Exit For
            Next x
            If rc <> -4 Then
                If rc = 2 Then
                    ResultMsg = xname & vbCrLf & vbCrLf & lg(36) & vbCrLf & lg(37)
                    AddToMiddleLabel(ResultMsg, 4000, False, Color.DarkRed)
                    Exit Function
                Else
                    ResultMsg = xname & vbCrLf & vbCrLf & using1I(lg(38), rc)
                    AddToMiddleLabel(ResultMsg, 4000, False, Color.DarkRed)
                    Exit Function
                End If
            End If

        End If

        ' OBJECT_PWD is written as an 8-digit hex string, matching the 4-byte buffer size used for
        ' pages 9 and 10.
        hexPwd = Hex0(OBJECT_PWD, 8)
        domcom.Set_EpromAddr(4, -1)
        domcom.Set_EpromHexBuf(hexPwd)
        w_page = 11
        ' xWait2 is reset to 50 before every attempt, and rxdata is cleared so a failed attempt
        ' does not leave an earlier reply behind.
        For x = 1 To 4
            xWait2 = 50
            rxdata = ""
            rc = domcom.Send_Command(DeviceTyp, DeviceSNr, "Z", w_page, 0, 3000, 0, False, False, False, False, False, rxdata)
            AddToRtb2("Programming page: 11 / rc=" & rc, Color.DarkViolet, False)
            If rc = -4 Then Exit For
        Next x
        ' The page 11 result decides the return value, so this write runs even when pages 9 and 10
        ' were skipped.
        If rc = -4 Then
            Return True
        Else
            If rc = 2 Then
                ResultMsg = xname & vbCrLf & vbCrLf & lg(36) & vbCrLf & lg(37)
                AddToMiddleLabel(ResultMsg, 4000, False, Color.DarkRed)
                Exit Function
            Else
                ResultMsg = xname & vbCrLf & vbCrLf & using1I(lg(38), rc)
                AddToMiddleLabel(ResultMsg, 4000, False, Color.DarkRed)
                Exit Function
            End If
        End If

    End Function

End Class
