' Holds the helper layer for talking to devices over a serial link: it builds outgoing command
' frames, encodes numbers into byte buffers, scrambles frames, decodes received record buffers
' into display strings and waits on the port. A command starts in Build_KDS_Command, which fills
' the shared sendbuf with a length byte at index 0, a serial number, command bytes and a trailing
' checksum and &HD; Crypto then copies such a frame into a second buffer and XORs its body with a
' per-device key stream. The Build_* decoders all read a received buffer whose byte 0 is its
' length, and start reading at index TYP_ISDN_TA. Shared state includes sendbuf, the Eprom_dLen,
' Eprom_dBuf and Eprom_dAdr values, SequenceNr and the device-type flags that choose between
' output layouts.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Public Class domcom





    ''' <summary>
    ''' Builds one frame in sendbuf for cmd "M" or "R"; any other command raises error 100. Both
    ''' frames use length 11, so a checksum is added over indexes 2 to 9 and stored at 10, and
    ''' &amp;HD ends the frame at 11.
    ''' </summary>
    Private Sub Build_KDS_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer)
        Dim i As Integer
        Dim ii As Integer
        ii = 0

        'KDS_Data_Kopf
        Select Case cmd
            Case "M"
                sendbuf(0) = &HB% 'len
                sendbuf(1) = &H70
                Call Insert_KDS_SNr(DeviceSNr, 2, sendbuf)
                sendbuf(6) = TYP_PRO_F
                sendbuf(7) = CByte(block)
                sendbuf(8) = &H0 'Service Request
                sendbuf(9) = &H0

                ' Copies Eprom_dBuf(1..Eprom_dLen) into sendbuf from index 7 onward, so a long
                ' Eprom_dLen reaches into the checksum and terminator slots, which are then
                ' written afterwards.
                Call Insert_BufArray(7, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "R" 'Read Eprom Arry
                sendbuf(0) = &HB% 'len
                sendbuf(1) = &H70
                Call Insert_KDS_SNr(DeviceSNr, 2, sendbuf)
                sendbuf(6) = &H49
                sendbuf(7) = &H0
                sendbuf(8) = &H0
                sendbuf(9) = &H0

            Case Else
                Call RaiseError(100, "DALBEVIO.Build_KDS_Command() - Command: '" & cmd & "' not found")
        End Select

        'calculate CRC
        ii = 0
        ' The checksum is the plain byte sum of indexes 2 through length-2, masked to its low
        ' byte; for example bytes summing to &H1F3 give a checksum of &HF3.
        For i = 2 To sendbuf(0) - 2
            ii = ii + sendbuf(i)
        Next
        sendbuf(sendbuf(0) - 1) = CByte(ii And &HFF)
        ' sendbuf(0) works both as the length and as the index of the last byte, so a frame
        ' occupies indexes 0 to sendbuf(0).
        sendbuf(sendbuf(0)) = &HD

    End Sub

    Private Function Build_DeviceInfo65(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Systemdaten aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        ' Counts whole records of BI_CMD_TESTMODE_STG_OFF characters in the part of the buffer
        ' after the 12 bytes of frame overhead; any leftover partial record is dropped by the
        ' integer division.
        iTest = (Buffer(0) - 12) \ BI_CMD_TESTMODE_STG_OFF
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To BI_CMD_TESTMODE_STG_OFF
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_DeviceInfo65 = Result
    End Function
    ''' <summary>
    ''' Same as Build_DeviceInfo65, but with a fixed record size of 75 characters: Buffer(0) = 162
    ''' gives (162-12)\75 = 2 records and 150 characters.
    ''' </summary>
    Private Function Build_DeviceInfo75(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Systemdaten aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        iTest = (Buffer(0) - 12) \ 75
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To 75
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_DeviceInfo75 = Result
    End Function

    ''' <summary>
    ''' Returns the record characters concatenated with no separator, so the caller must cut the
    ''' result at the same record size.
    ''' </summary>
    Private Function Build_TransponderInfo(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Systemdaten aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        iTest = (Buffer(0) - 12) \ BI_CMD_TESTMODE_STG_OFF
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To BI_CMD_TESTMODE_STG_OFF
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_TransponderInfo = Result
    End Function

    ''' <summary>
    ''' Reads 5-character records; for Buffer(0) = 37 this gives (37-12)\5 = 5 records and 25
    ''' characters starting at TYP_ISDN_TA.
    ''' </summary>
    Private Function Build_Devices_5X(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Seriennr. der Geräte aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        'Buffer(0)-> len inkl Typbyte und Dest-Nr usw.
        iTest = (Buffer(0) - 12) \ 5
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To 5
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_Devices_5X = Result
    End Function

    ' Buffer(11) --> Service Nr (21=Setting1, 22=Setting2)
    Private Function Build_Devices_6X(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Seriennr. der Geräte aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        ' Reads 6-character records; Buffer(0) = 42 gives (42-12)\6 = 5 records, 30 characters.
        iTest = (Buffer(0) - 12) \ 6
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To 6
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_Devices_6X = Result
    End Function

    ' Buffer(11) --> Service Nr (22=Teilnehmer Setting)
    Private Function Build_Keys(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Seriennr. der Geräte aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        ' Same 6-character record split as Build_Devices_6X; Buffer(0) below 18 yields an empty
        ' string.
        iTest = (Buffer(0) - 12) \ 6
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To 6
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_Keys = Result
    End Function

    ' Buffer(11) --> Service Nr (22=Teilnehmer Setting)
    Private Function Build_Keys_OEM(ByRef Buffer() As Byte) As String
        ' FUNCTION: Gibt die Seriennr. der Geräte aus dem gelesenen Device-Record zurück
        Dim Result As String = ""
        Dim iTest As Integer
        Dim ii As Integer
        Dim idx As Integer
        Dim i As Integer
        ' Uses 21-character records, so Buffer(0) = 75 gives (75-12)\21 = 3 records and 63
        ' characters.
        iTest = (Buffer(0) - 12) \ 21
        idx = TYP_ISDN_TA
        For i = 1 To iTest
            For ii = 1 To 21
                Result = Result & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Build_Keys_OEM = Result
    End Function

    ''' <summary>
    ''' Input length must be 5n+1; the first character is moved to the end and each following group
    ''' of five becomes two NUL characters plus those five characters in reverse order, behind a
    ''' leading line feed.
    ''' </summary>
    Private Function Build_Key_BUT(ByVal xxData As String) As String
        ' Wandelt ca. alle 5 Hex-chars in Nibble swapped Dec um und bildet 6er Byte-Sequenz aus 5 Hexzeichen

        If xxData = "" Then Build_Key_BUT = "" : Exit Function
        Dim ss As String
        Dim nn As Integer
        Dim ii As Integer
        ' Rejects any length that is not 5n+1 by returning an empty string, so "ABCDEF" (n = 1) is
        ' accepted but "ABCDE" is not.
        If (Len(xxData) - 1) Mod 5 <> 0 Then Build_Key_BUT = "" : Exit Function
        nn = (Len(xxData) - 1) \ 5
        ' A single character (n = 0) yields a line feed, seven &HFF characters and then that
        ' character.
        If nn = 0 Then
            ss = vbLf & Chr(&HFF) & Chr(&HFF) & Chr(&HFF) & Chr(&HFF)
            ss = ss & Chr(&HFF) & Chr(&HFF) & Chr(&HFF)
        Else
            ss = vbLf
            For ii = 0 To nn - 1
                ' For "X12345" the group loop emits NUL, NUL, "5", "4", "3", "2", "1", and the
                ' final step appends "X".
                ss = ss & vbNullChar & vbNullChar & Mid(xxData, ii * 5 + 6, 1) & Mid(xxData, ii * 5 + 5, 1)
                ss = ss & Mid(xxData, ii * 5 + 4, 1) & Mid(xxData, ii * 5 + 3, 1) & Mid(xxData, ii * 5 + 2, 1)
            Next
        End If
        'ggf. addiere fehlende nibbles mit FFh auf
        ss = ss & Mid(xxData, 1, 1)
        Build_Key_BUT = ss

    End Function
    ''' <summary>
    ''' Takes exactly 13 characters from TYP_ISDN_TA, regardless of Buffer(0).
    ''' </summary>
    Private Function Build_Key(ByRef Buffer() As Byte) As String
        Dim Result As String = ""
        Dim i As Integer
        Dim idx As Integer
        idx = TYP_ISDN_TA
        For i = 1 To 13
            Result = Result & Chr(Buffer(idx))
            idx = idx + 1
        Next
        Build_Key = Result
    End Function

    ''' <summary>
    ''' Turns each character into two uppercase hex digits, so a 3-character string gives 6 digits;
    ''' this is the string-side counterpart of Build_EpromData.
    ''' </summary>
    Private Function Build_EpromData_BUT(ByVal xxData As String) As String
        Dim Result As String = ""
        Dim i As Integer
        For i = 1 To Len(xxData)
            Result = Result & hex0(Asc(Mid(xxData, i, 1)), 2)
        Next
        Build_EpromData_BUT = Result
    End Function

    Private Function Build_EpromData(ByRef Buffer() As Byte) As String
        'Z.B. Seriennummer oder Teile-Nr gelesen vom EPROM
        Dim Result As String = ""
        Dim i As Integer
        ' The end index depends on Eprom_dLen as set for the request, not on Buffer(0), so the
        ' same Eprom_dLen must be kept between sending and decoding.
        For i = TYP_ISDN_TA To 10 + Eprom_dLen
            Result = Result & hex0(Buffer(i), 2)
        Next
        Build_EpromData = Result
    End Function

    Private Function Build_ServiceData(ByRef Buffer() As Byte) As String
        Dim Result As String = ""
        Dim i As Integer
        ' Stops at Buffer(0)-2, the same position where Build_KDS_Command ends its checksum sum,
        ' so the last two bytes of the frame are left out.
        For i = TYP_ISDN_TA To Buffer(0) - 2
            Result = Result & Chr(Buffer(i))
        Next
        Build_ServiceData = Result
    End Function

    ''' <summary>
    ''' Expects 7 characters: seconds-like field, minutes, hours, a weekday byte with two flag bits,
    ''' then day, month and two-digit year; other lengths give an empty string.
    ''' </summary>
    Private Function Build_DateTime_BUT(ByVal xxData As String) As String
        Dim Result As String
        Dim xx As String
        Dim mm As String
        Dim tt As String
        Dim yy As String
        Dim hh As Integer
        Dim min As String
        Dim s As String
        Dim Doors As Integer
        Dim IsDatumGueltig As Boolean
        Dim IsDatumblock As Boolean
        Dim z As String

        If Len(xxData) <> 7 Then
            Result = ""
            GoTo bye
        End If

        ' Fields are printed as hex digits, so a byte &H24 is shown as "24"; the day uses space
        ' padding, so &H05 becomes " 5".
        tt = hexS(Asc(Mid(xxData, 5, 1)), 2) 'Tag
        mm = hex0(Asc(Mid(xxData, 6, 1)), 2) 'Monat
        yy = "20" & hex0(Asc(Mid(xxData, 7, 1)), 2)  'Jahr

        ' -- Bitfeld DoorStates --------------------------------------
        Doors = Asc(Mid(xxData, 4, 1))
        ' Bit &H80 marks the first trailing date as filled and bit &H40 the second; both are
        ' cleared so that only the weekday number remains in Doors.
        If (Doors And &H80) = &H80 Then IsDatumGueltig = True : Doors = Doors Xor &H80
        If (Doors And &H40) = &H40 Then IsDatumblock = True : Doors = Doors Xor &H40
        ' ----------------------------------------------------------------

        Select Case Doors
            ' The raw weekday 0 maps to "6" and 1 to 6 map to "0" to "5"; values above 6 print
            ' "-".
            Case 0 : xx = "6"   'Reihenfolge bei BUTE
            Case 1 : xx = "0"  'montags ist AGL gemäss KDS
            Case 2 : xx = "1"  'dienstags
            Case 3 : xx = "2"  'mitwochs
            Case 4 : xx = "3"  'donnerstags
            Case 5 : xx = "4"  'freitags
            Case 6 : xx = "5"  'samstags
            Case Else : xx = "-" 'unbekannt
        End Select

        ' The hour byte goes into s and is placed first in the time, while z from the first
        ' character is placed last.
        hh = Asc(Mid(xxData, 3, 1))
        s = hexS(hh, 2)
        min = hex0(Asc(Mid(xxData, 2, 1)), 2)
        z = hex0(Asc(Mid(xxData, 1, 1)), 2)

        ' Bytes &H30,&H45,&H12,&H83,&H05,&H06,&H24 give "2  5.06.2024 12:45:30  5.06.2024
        ' 00.00.0000".
        Result = xx & " " & tt & "." & mm & "." & yy & " " & s & ":" & min & ":" & z

        ' Both trailing dates repeat the same day, month and year; the flags only choose between
        ' that date and "00.00.0000".
        If IsDatumGueltig Then
            Result = Result & " " & tt & "." & mm & "." & yy
        Else
            Result = Result & " 00.00.0000"
        End If
        If IsDatumblock Then
            Result = Result & " " & tt & "." & mm & "." & yy
        Else
            Result = Result & " 00.00.0000"
        End If
bye:
        Build_DateTime_BUT = Result
    End Function
    Private Function Build_DateTime(ByRef Buffer() As Byte) As String
        Dim Result As String
        Dim xx As String
        Dim mm As String
        Dim tt As String
        Dim yy As String
        Dim hh As String
        Dim min As String
        Dim s As String

        ' Fields go through str0 and strS instead of hex0, and the year is joined from two bytes,
        ' Buffer(13) and Buffer(TYP_BUTLER_READER).
        tt = str0(Buffer(TYP_ISDN_TA), 2) 'Tag
        mm = str0(Buffer(12), 2) 'Monat
        yy = str0(Buffer(13), 2) & str0(Buffer(TYP_BUTLER_READER), 2)  'Jahr
        ' Weekday values 0 to 6 are printed unchanged here, unlike the remapping in
        ' Build_DateTime_BUT.
        Select Case Buffer(15)
            Case 0 To 6 : xx = Buffer(15)
            Case Else : xx = "-" 'unbekannt
        End Select
        s = str0(Buffer(16), 2)
        min = str0(Buffer(TYP_ZYLINDER), 2)
        hh = str0(Buffer(TYP_SWITCHBOX), 2)

        ' The time is printed as Buffer(16), Buffer(TYP_ZYLINDER), Buffer(TYP_SWITCHBOX), in that
        ' order.
        Result = xx & " " & tt & "." & mm & "." & yy & " " & s & ":" & min & ":" & hh

        ' OEM, ACM and Pro devices get two placeholder dates, so the result always has the same
        ' number of fields; other devices read the two extra dates from the buffer, starting at
        ' TYP_READER_UNIT and at 23.
        If IsOemDevice OrElse IsAcmDevice OrElse IsProDevice Then
            Result = Result & " 00.00.0000 00.00.0000"
        Else
            tt = strS(Buffer(TYP_READER_UNIT), 2) 'Tag
            mm = str0(Buffer(20), 2) 'Monat
            yy = str0(Buffer(21), 2) & str0(Buffer(22), 2)  'Jahr
            Result = Result & " " & tt & "." & mm & "." & yy

            tt = strS(Buffer(23), 2) 'Tag
            mm = str0(Buffer(24), 2) 'Monat
            yy = str0(Buffer(BI_CMD_SET_DOORSTATE), 2) & str0(Buffer(BI_CMD_SET_DOORSTATE_AC), 2)  'Jahr
            Result = Result & " " & tt & "." & mm & "." & yy
        End If
        Build_DateTime = Result
    End Function

    Private Function Build_X_Level(ByRef Buffer() As Byte) As String
        Dim Result As String = ""
        Dim idx As Integer
        ' Same range as Build_ServiceData, returned as raw characters.
        For idx = TYP_ISDN_TA To Buffer(0) - 2
            Result = Result & Chr(Buffer(idx))
        Next
        Build_X_Level = Result
    End Function

    Private Function Build_HexBufData(ByRef Buffer() As Byte) As String
        Dim Result As String = ""
        Dim xx As String
        Dim idx As Integer
        ' Same range as Build_ServiceData, but each byte becomes two hex digits, so the output is
        ' twice as long.
        For idx = TYP_ISDN_TA To Buffer(0) - 2
            xx = hex0(Buffer(idx), 2)
            Result = Result & xx
        Next
        Build_HexBufData = Result
    End Function

    ''' <summary>
    ''' Needs exactly 4 characters; they are emitted in reverse order as hex, behind "16", so bytes
    ''' 01 02 03 04 give "1604030201".
    ''' </summary>
    Private Function Build_SerialNo_BUT(ByVal p As String) As String
        Dim xx As String
        Dim Result As String = ""
        Dim idx As Integer

        If Len(p) <> 4 Then
            Build_SerialNo_BUT = ""
            Exit Function
        End If

        For idx = 4 To 1 Step -1
            xx = hex0(Asc(Mid(p, idx, 1)), 2)
            Result = Result & xx
        Next
        Build_SerialNo_BUT = "16" & Result
    End Function


    ''' <summary>
    ''' Needs 8 characters and returns 10 hex digits: characters 1 and 2, one selected byte,
    ''' character 8 and a fixed "00".
    ''' </summary>
    Private Function Build_Pointer_BUT(ByVal p As String) As String
        Dim xx As String
        Dim yy As String
        Dim Result As String
        Dim b1 As Integer
        Dim b3 As Integer

        If Len(p) <> 8 Then
            Build_Pointer_BUT = ""
            Exit Function
        End If
        Result = hex0(Asc(Mid(p, 1, 1)), 2)
        xx = hex0(Asc(Mid(p, 2, 1)), 2)
        Result = Result & xx

        ' When character 3 is 1, 2 or 3, the selected byte comes from position 4 plus that value
        ' (5, 6 or 7); otherwise position 4 is used.
        b3 = Asc(Mid(p, 3, 1))
        Select Case b3
            Case &H1, &H2, &H3
                b1 = Asc(Mid(p, 4 + b3, 1))
            Case Else
                b1 = Asc(Mid(p, 4, 1))
        End Select

        xx = hex0(b1, 2)
        Result = Result & xx

        xx = hex0(Asc(Mid(p, 8, 1)), 2)
        Result = Result & xx

        Build_Pointer_BUT = Result & "00"
    End Function


    ''' <summary>
    ''' Needs 6 characters; characters 1 and 2 form the major and minor parts in unpadded hex, and
    ''' character 3 is split into nibbles.
    ''' </summary>
    Private Function Build_Version_BUT(ByVal v As String) As String
        Dim xx As String
        Dim yy As String
        Dim Result As String
        Dim z As Integer
        Dim x As Integer
        Dim y As String
        Dim mh As String
        Dim ml As String
        Dim jj As String
        Dim bt As Integer

        If Len(v) <> 6 Then
            Build_Version_BUT = ""
            Exit Function
        End If
        Result = ""

        xx = Hex(Asc(Mid(v, 1, 1)))
        yy = Hex(Asc(Mid(v, 2, 1)))
        z = Asc(Mid(v, 3, 1))
        ' The high nibble goes to mh and the low nibble to ml, and the output shows ml before mh;
        ' &H93 gives bt = 9 and x = 3.
        bt = (z And &HF0) \ 16
        x = z And &HF
        mh = str0(bt, 2)
        ml = str0(x, 2)

        Result = hexS(Asc(Mid(v, 4, 1)), 2)
        y = hexS(Asc(Mid(v, 5, 1)), 2)
        jj = hex0(Asc(Mid(v, 6, 1)), 2)

        ' Only characters 1 to 4 appear in the result, as "V" & xx & "." & yy & " - " &
        ' fourth-byte & "." & ml & "." & mh.
        Build_Version_BUT = "V" & xx & "." & yy & " - " & Result & "." & ml & "." & mh
    End Function

    ''' <summary>
    ''' Decodes a version from a received buffer: the nibbles of Buffer(TYP_BUTLER_READER) give the
    ''' major and minor numbers, and three hex bytes follow.
    ''' </summary>
    Private Function Build_Version(ByRef Buffer() As Byte) As String
        Dim xx As String
        Dim yy As String
        Dim Result As String
        Dim tt As String
        Dim mm As String
        Dim jj As String
        Dim mhx As String
        Dim mlx As String

        tt = hexS(Buffer(TYP_ISDN_TA), 2)
        mm = hex0(Buffer(12), 2)
        jj = hex0(Buffer(13), 2)
        ' A byte &H21 gives "V2.1"; each nibble becomes one unpadded hex digit.
        mhx = Hex(Buffer(TYP_BUTLER_READER) \ 16)
        mlx = Hex(Buffer(TYP_BUTLER_READER) And &HF)

        Build_Version = "V" & mhx & "." & mlx & " - " & tt & "." & mm & "." & jj

    End Function

    Private Function Build_AddOnConfigData(ByRef Buffer() As Byte) As String
        Dim Result As String = ""
        Dim i As Integer
        For i = TYP_ISDN_TA To Buffer(0) - 2
            Result = Result & hex0(Buffer(i), 2)
        Next
        Build_AddOnConfigData = Result
    End Function

    ''' <summary>
    ''' Appends whatever the port holds to xdata and returns how many characters were added; 0 means
    ''' nothing arrived after a 1 ms sleep, so callers can poll in a loop.
    ''' </summary>
    Private Function Get_CommData(ByRef xdata As String) As Integer
        ' FUNCTION: set pointer to incomming data

        On Error GoTo p_err
        If Comm_InBufferCount() = 0 Then
            System.Threading.Thread.Sleep(1)
            Get_CommData = 0
            Exit Function
        End If
        Dim h As String
        h = Comm_Input()
        xdata = xdata & h
        Get_CommData = Len(h)
p_exit:
        Exit Function
p_err:
        ' On error xdata is replaced, not appended to, by the error text in parentheses, and -6 is
        ' returned.
        xdata = "(" & Err.Description & ")"
        Get_CommData = -6
        Resume p_exit
    End Function

    ''' <summary>
    ''' Reads and discards input until the port reports an empty buffer, waiting after each read so
    ''' that bytes still arriving are caught; returns True, or False if an error occurs.
    ''' </summary>
    Private Function Clear_Comm() As Boolean
        ' FUNCTION: Clears the incoming Data
        On Error GoTo bye
        Dim s As String
        Do While Comm_InBufferCount() > 0
            s = Comm_Input()
            ' The BUT reader gets a 40 ms gap and other devices 100 ms.
            If IsButReader Then
                pause(40)
            Else
                pause(100)
            End If
        Loop
        Clear_Comm = True
p_exit:
        Exit Function
bye:
        s = "(" & Err.Description & ")"
        Resume p_exit
    End Function

    ''' <summary>
    ''' Tries to open the port; any exception is captured instead of raised.
    ''' </summary>
    Private Function Open_Comm(ByRef retinfo As String) As Boolean
        Dim busy As Boolean
        Dim Number As Integer
        Dim Description As String

        On Error Resume Next
        Comm_PortOpen() = True

        Number = Err.Number
        Description = "(" & Err.Description & ")"
        On Error GoTo 0

        ' On failure retinfo gets the error text in parentheses and the function falls through to
        ' its default False.
        If (Number <> 0) Then
            retinfo = Description
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Writes a copy of buf, bytes 0 to buf(0), into bufX and XORs bufX(0)-3 body bytes from index
    ''' 2 onward with a key stream derived from the device type and serial number; bufX must be at
    ''' least buf(0)+1 long.
    ''' </summary>
    Private Sub Crypto(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByRef buf() As Byte, ByRef bufX() As Byte, ByVal dLenOfs As Integer)
        'in: buf()
        'out: bufX()
        Dim DeviceByte(5) As Byte
        Dim idx As Integer
        Dim Start As Integer
        Dim i As Integer
        Dim iBuffer As Integer

        'erase bufX
        iBuffer = bufX.Length
        ' Clears all of bufX so that bytes past the copied frame are zero.
        Array.Clear(bufX, 0, iBuffer)

        'write unencrypted buf to bufX
        For i = 0 To buf(0)
            bufX(i) = buf(i)
        Next

        DeviceByte(0) = DeviceTyp

        ' The 5-byte key seed is the type byte plus the serial number in big-endian order at
        ' indexes 1 to 4, then XORed with fixed constants.
        Call Insert_DeviceSNr(DeviceSNr, 1, DeviceByte)
        DeviceByte(0) = DeviceByte(0) Xor &H48
        DeviceByte(1) = DeviceByte(1) Xor &H61
        DeviceByte(2) = DeviceByte(2) Xor &H72
        DeviceByte(3) = DeviceByte(3) Xor &H72
        DeviceByte(4) = DeviceByte(4) Xor &H79

        idx = 2
        Start = 4
        ' Key bytes are used from index 4 down to 0; after index 0 is used, the five bytes are
        ' regenerated and the countdown starts again at 4.
        For i = 1 To bufX(0) - 3
            bufX(idx) = bufX(idx) Xor DeviceByte(Start)

            ' After the byte at dLenOfs, two bytes are skipped, so they stay unencrypted while the
            ' byte count still advances.
            If idx = dLenOfs Then
                idx = idx + 3
            Else
                idx = idx + 1
            End If

            If Start = 0 Then
                ' DeviceByte(5) keeps the old first byte so the last new byte can draw its top
                ' bits from it; each new byte combines the low five bits of one byte times 8 with
                ' the top three bits of the next divided by TYP_BSL_PRO_20.
                DeviceByte(5) = DeviceByte(0)
                DeviceByte(0) = (DeviceByte(0) And &H1F) * 8 + (DeviceByte(1) And &HE0) \ TYP_BSL_PRO_20
                DeviceByte(1) = (DeviceByte(1) And &H1F) * 8 + (DeviceByte(2) And &HE0) \ TYP_BSL_PRO_20
                DeviceByte(2) = (DeviceByte(2) And &H1F) * 8 + (DeviceByte(3) And &HE0) \ TYP_BSL_PRO_20
                DeviceByte(3) = (DeviceByte(3) And &H1F) * 8 + (DeviceByte(4) And &HE0) \ TYP_BSL_PRO_20
                DeviceByte(4) = (DeviceByte(4) And &H1F) * 8 + (DeviceByte(5) And &HE0) \ TYP_BSL_PRO_20
                Start = 4
            Else
                Start = Start - 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads four bytes from idx as one big-endian number; bytes 12 34 56 78 give &amp;H12345678.
    ''' </summary>
    Private Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
        Dim Result As String
        Dim i As Integer
        Dim xx As String
        Result = ""
        For i = idx To idx + 3
            xx = hex0(Buffer(i), 2)
            Result = Result & xx
        Next
        Extract_DeviceSNr = valHexStrI(Result)
    End Function

    ''' <summary>
    ''' Converts a hex string to Integer through an implicit conversion of "&amp;H" plus the text;
    ''' if the conversion fails the result stays 0.
    ''' </summary>
    Private Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo err_
        Dim hs As String
        Dim lResult As Long
        hs = "&H" & v
        lResult = hs
        ' Results above Integer's maximum are converted again through Val.
        If lResult > 2147483647 Then lResult = Val(hs)
bye:
        On Error Resume Next
        valHexStrI = lResult
        Exit Function
err_:
        Resume bye
    End Function

    Private Function strSpace(ByVal s As String, ByVal stellen As Integer) As String
        strSpace = Left$(s & StringS(" ", stellen), stellen)
    End Function
    ''' <summary>
    ''' Pads with zeros and keeps only the last stellen digits, so hex0(255, 2) is "FF" and
    ''' hex0(&amp;H1A3, 2) is "A3".
    ''' </summary>
    Private Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right$(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' Pads with spaces instead of zeros: hexS(5, 2) is " 5".
    ''' </summary>
    Private Function hexS(ByVal x As Integer, ByVal stellen As Integer) As String
        hexS = Right$(StringS(" ", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' Writes the next sequence number, high byte first; the first call seeds the shared SequenceNr
    ''' randomly in 0..32000.
    ''' </summary>
    Private Sub Insert_SequenceNr2(ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim ss As String
        Dim xx As String

        If SequenceNr = 0 Then
            Randomize()
            SequenceNr = Rnd(0) * 32000
        End If

        ' After 32000 the counter wraps to 1, so the written value is never 0; 4660 is written as
        ' &H12, &H34.
        SequenceNr += 1
        If SequenceNr > 32000 Then SequenceNr = 1
        xx = hex0(SequenceNr, 4)

        ss = Mid(xx, 1, 2)
        Buffer(idx) = Val("&H" & ss)

        ss = Mid(xx, 3, 2)
        Buffer(idx + 1) = Val("&H" & ss)

    End Sub

    ''' <summary>
    ''' Writes the low 16 bits of Eprom_dAdr low byte first: &amp;H1234 becomes &amp;H34, &amp;H12.
    ''' </summary>
    Private Sub Insert_EpromAdr2(ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim xx As String
        Dim ss As String
        Dim err_handler As Short

        xx = hex0(Eprom_dAdr, 2 + 2)

        ss = Mid(xx, 3, 2)
        Buffer(idx) = Val("&H" & ss)

        ss = Mid(xx, 1, 2)
        Buffer(idx + 1) = Val("&H" & ss)

    End Sub
    ''' <summary>
    ''' Writes three bytes of Eprom_dAdr low byte first: &amp;H012345 becomes &amp;H45, &amp;H23,
    ''' &amp;H01.
    ''' </summary>
    Private Sub Insert_EpromAdr3(ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim xx As String
        Dim ss As String
        Dim err_handler As Short

        xx = hex0(Eprom_dAdr, 3 + 3)

        ss = Mid(xx, 5, 2)
        Buffer(idx) = Val("&H" & ss)

        ss = Mid(xx, 3, 2)
        Buffer(idx + 1) = Val("&H" & ss)

        ss = Mid(xx, 1, 2)
        Buffer(idx + 2) = Val("&H" & ss)

    End Sub

    ' DecrIndexNr == true Bei der Anzeige im Dialog Programmdaten 1-Basis
    ' DecrIndexNr == false Return-Value aus UploadBlock() 0-Basis
    Private Sub Insert_IndexNr2(ByVal IndexNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte, ByVal DecrIndexNr As Boolean)
        Dim ss As String
        Dim xx As String

        ' orig. Get_Setting_Descriptors() muss von 1 anfangen, alle anderen von 0
        ' Beim Programm Setting oder Taster-Setting muss z.B. von Index-Nr 1 start, wenn man Programm-Daten von 1 ... XX schreiben will

        If DecrIndexNr Then
            ' Masks to 16 bits and subtracts 1 to turn a 1-based index into 0-based; index 0
            ' becomes -1, whose last four hex digits "FFFF" are written as &HFF, &HFF.
            IndexNr = IndexNr And &HFFFF
            IndexNr -= 1
        End If

        ' The index is written low byte first: 258 becomes &H02, &H01.
        xx = hex0(IndexNr, 4)
        ss = Mid(xx, 3, 2)
        Buffer(idx) = Val("&H" & ss)
        ss = Mid(xx, 1, 2)
        Buffer(idx + 1) = Val("&H" & ss)

    End Sub

    ''' <summary>
    ''' Writes four bytes big-endian at idx, so &amp;H12345678 is written as 12 34 56 78.
    ''' </summary>
    Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim xx As String
        Dim ss As String
        Dim i As Integer
        xx = hex0(DeviceSNr, 8)     'i.e. 'AA00FF BBCCDD
        For i = 1 To 8 Step 2
            ss = Mid(xx, i, 2)
            Buffer(idx) = Val("&H" & ss)
            idx = idx + 1
        Next i
    End Sub

    ''' <summary>
    ''' Writes the low four hex digits as ASCII characters: &amp;H1A2B is written as "1", "A", "2",
    ''' "B", that is &amp;H31, &amp;H41, &amp;H32, &amp;H42.
    ''' </summary>
    Private Sub Insert_KDS_SNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim xx As String
        Dim ss As String

        xx = hex0(DeviceSNr, 8)
        ss = Mid(xx, 5, 1)
        Buffer(idx) = Asc(ss)
        idx = idx + 1
        ss = Mid(xx, 6, 1)
        Buffer(idx) = Asc(ss)
        idx = idx + 1
        ss = Mid(xx, 7, 1)
        Buffer(idx) = Asc(ss)
        idx = idx + 1
        ss = Mid(xx, 8, 1)
        Buffer(idx) = Asc(ss)

    End Sub

    Private Sub Insert_PTG_LesNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim lesNr As Integer

        ' DeviceSNr must not be negative, because Mod keeps the sign and CByte rejects negative
        ' values.
        lesNr = DeviceSNr Mod 256
        Buffer(idx) = CByte(lesNr)

    End Sub

    ''' <summary>
    ''' Writes the high four hex digits as ASCII characters: &amp;H1A2B3C4D is written as "1A2B".
    ''' </summary>
    Private Sub Insert_PTG_CustomNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim xx As String
        Dim ss As String
        Dim i As Integer

        xx = hex0(DeviceSNr, 8)     'i.e. 'AA00FF BBCCDD
        For i = 1 To 4
            ss = Mid(xx, i, 1)
            Buffer(idx) = Asc(ss)
            idx = idx + 1
        Next

    End Sub

    Private Sub Insert_Gueltig(ByVal gu As Double, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim xx As String
        Dim ss As String
        Dim i As Integer
        ' gu must be a whole number of at most ten digits; 21203 becomes "0000021203" and then the
        ' decimal bytes 0, 0, 2, 12, 3.
        xx = Right(StringS("0", 9) & gu, 10)                                 ' "0000021203"
        For i = 1 To 10 Step 2 '(len+1)/2
            ss = Mid$(xx, i, 2)                                                     ' 1. Runde: "00"
            Buffer(idx) = CByte(ss)
            idx = idx + 1
        Next i
    End Sub

    ''' <summary>
    ''' Writes each character's code as one byte from idx onward; the caller must ensure the buffer
    ''' has room for Len(xxx) bytes.
    ''' </summary>
    Private Sub Insert_DeviceString(ByVal xxx As String, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim i As Integer
        For i = 1 To Len(xxx)
            Buffer(idx) = CByte(Asc(Mid(xxx, i, 1)))
            idx = idx + 1
        Next i
    End Sub

    ''' <summary>
    ''' Source indexes start at 1 while target indexes start at idx, so sBuf(0) is never copied.
    ''' </summary>
    Private Sub Insert_BufArray(ByVal idx As Integer, ByVal dLen As Integer, ByRef sBuf() As Byte, ByRef tBuf() As Byte)
        Dim i As Integer
        For i = 1 To dLen
            tBuf(idx) = sBuf(i)
            idx = idx + 1
        Next
    End Sub

    Private Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            MinI = a
        Else
            MinI = b
        End If
    End Function

    Private Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    ''' <summary>
    ''' Starts pTimer with mode 1 and polls it with mode 2 until it reports that the time is over,
    ''' pumping Windows messages so the UI stays responsive while waiting.
    ''' </summary>
    Private Sub pause(ByVal msec As Integer)
        pTimer(msec, 1)
        Do Until pTimer(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    Public Sub WaitCancel(ByVal msec As Integer)
        wTimer(msec, 1)
        Do Until wTimer(0, 2)
            ' Returns early as soon as CancelRequest is set, so a long wait can be aborted from
            ' the UI.
            If CancelRequest Then Exit Do
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Collapses every run of CR characters to a single CR by removing one CR per pass: "a" &amp;
    ''' CR &amp; CR &amp; CR &amp; "b" becomes "a" &amp; CR &amp; "b".
    ''' </summary>
    Private Function RemoveDblCr(ByVal s As String) As String
        Dim ss As String = ""
        Dim sNew As String = ""
        Dim i As Integer
        Dim ip As Integer

        If s = "" Then RemoveDblCr = "" : Exit Function
        ss = s
        Do
            ip = InStr(1, ss, vbCr & vbCr, CompareMethod.Text)
            If ip = 0 Then Exit Do
            ' A pair at the very start is removed completely, so text that begins with two CRs
            ' loses both.
            If ip = 1 Then
                sNew = Mid$(ss, 3)
            Else
                sNew = Mid$(ss, 1, ip - 1) + Mid$(ss, ip + 1)
            End If
            ss = sNew
        Loop
        RemoveDblCr = ss
    End Function

    Private Function RemoveDblCrLf(ByVal s As String) As String
        Dim ss As String = ""
        Dim sNew As String = ""
        Dim i As Integer
        Dim ip As Integer

        If s = "" Then RemoveDblCrLf = "" : Exit Function
        ss = s
        Do
            ip = InStr(1, ss, vbCr & vbLf & vbCr & vbLf, CompareMethod.Text)
            If ip = 0 Then Exit Do
            ' CR LF CR LF becomes one CR LF, except at the start, where all four characters are
            ' removed.
            If ip = 1 Then
                sNew = Mid$(ss, 5)
            Else
                sNew = Mid$(ss, 1, ip - 1) + Mid$(ss, ip + 2)
            End If
            ss = sNew
        Loop
        ' The remaining double CRs are collapsed afterwards.
        RemoveDblCrLf = RemoveDblCr(ss)
    End Function


End Class
