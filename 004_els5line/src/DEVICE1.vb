' Holds module-wide device state and helpers for online-status bookkeeping, for setting up an
' outbound TCP/IP send target from the line INI file, and for database lookups that resolve device
' numbers, reader names and time-zone flags. The SetOnline* helpers change a status code the
' caller holds, and may bump a counter, depending on the device type. Build_SendDevice fills the
' shared SendDevice structure and the 1-based sDevice list, while xCheckForMsg scans xDevice from
' 1 to ActiveDevices and moves flag bits. Each database lookup follows the same steps: size DataX
' to (rows, fields), call ReadXRowsXFields, read row 1 by 1-based column, then set DataX to
' Nothing. The LeserName functions turn device number, reader number and description into one
' bracketed label.
Partial Module DEVICE1
    Public Const ONLINE_PROGDEV As Integer = -3
    Public Const ONLINE_WAITING As Integer = -2
    Public Const ONLINE_OK As Integer = -1
    Public Const ONLINE_DISABLED As Integer = 0
    Public Const ONLINE_TRY_AGAIN As Integer = 1
    Public Const MAX_ONLINE_CHECK As Integer = 4
    ''' <summary>
    ''' These aliases reuse -1, -2 and -3, so a test against either name of a pair matches the same
    ''' status.
    ''' </summary>
    Public Const ONLINE_STAT As Integer = ONLINE_OK
    Public Const ONLINE_BUSY As Integer = ONLINE_WAITING
    Public Const ONLINE_XOR As Integer = ONLINE_PROGDEV
    ''' <summary>
    ''' OFFLINE_ERROR has the same value as ONLINE_WAITING, so a status of -2 cannot tell the two
    ''' apart.
    ''' </summary>
    Public Const OFFLINE_ERROR As Integer = -2
    Public Const NOBUS As Integer = 0
    Public Const EPROM_HEX_OFFSET_0 As Byte = 0
    Public Const EPROM_HEX_OFFSET_6 As Byte = 6
    Public Const EPROM_HEX_OFFSET_16 As Byte = 16

    ''' <summary>
    ''' Build_SendDevice fills this from index 1, and index 0 is left unused.
    ''' </summary>
    Public sDevice() As String
    ''' <summary>
    ''' Read from index 1 through ActiveDevices by xCheckForMsg and Get_DeviceIndex.
    ''' </summary>
    Public xDevice() As DeviceType
    Public hDevice() As Integer
    ''' <summary>
    ''' Indices 0..32 exist, but Get_Zeitzonen_XX only ever sets 1..32, so index 0 stays False.
    ''' </summary>
    Public ZzoneDa(32) As Boolean
    Public SendDevice As SendDeviceType
    Public ProgDeviceX() As Boolean
    Public ProgGeraetDX() As Boolean
    Public ProgModemDX() As Boolean
    Public ProgFailed() As Boolean
    Public xEpromBuf As String
    Public xEpromAdr As Integer
    Public xEpromLen As Integer
    Public ActiveDevices As Integer
    Public ProgDeviceWaiting As Integer
    Public HandheldCount As Integer
    Public SendDeviceAnz As Integer
    Public ReadVersionRequired As Boolean
    Public SendDeviceAll As Boolean
    Public R1_CmdDone As Boolean
    Public Enable_MF_DateTime As Boolean
    Public ACM_2F_Exists As Boolean

    ''' <summary>
    ''' Type "17" is only counted when already ONLINE_OK, and the function then returns False. For
    ''' other types, ONLINE_OK is counted and returns True. ONLINE_TRY_AGAIN on type "11" is
    ''' promoted to ONLINE_OK, counted, and returns True. Every other case returns False and changes
    ''' nothing.
    ''' </summary>
    Public Function SetOnlineOnlineOk(ByVal DeviceTyp1 As String, _
                                      ByRef OnlineStatus As Integer, _
                                      ByRef OnlineOkCnt As Integer) As Boolean
        If DeviceTyp1 = "17" Then
            If OnlineStatus = ONLINE_OK Then incrI(OnlineOkCnt, 1)
            Exit Function
        End If
        If OnlineStatus = ONLINE_OK Then
            incrI(OnlineOkCnt, 1)
        Else
            If OnlineStatus <> ONLINE_TRY_AGAIN OrElse DeviceTyp1 <> "11" Then Exit Function
            OnlineStatus = ONLINE_OK
            incrI(OnlineOkCnt, 1)
        End If
        SetOnlineOnlineOk = True
    End Function

    ''' <summary>
    ''' Switches a device in state ONLINE_OK or ONLINE_TRY_AGAIN to ONLINE_PROGDEV (-3) and returns
    ''' True. Type "17" and all other states are left unchanged and return False.
    ''' </summary>
    Public Function SetOnlineProgDev(ByVal DeviceTyp1 As String, _
                                     ByRef OnlineStatus As Integer) As Boolean
        If DeviceTyp1 = "17" Then Exit Function
        If OnlineStatus <> ONLINE_OK Then
            If OnlineStatus <> ONLINE_TRY_AGAIN Then Exit Function
        End If
        OnlineStatus = ONLINE_PROGDEV
        SetOnlineProgDev = True
    End Function

    ''' <summary>
    ''' Moves the first character to the end cnt times, so "ABCD" rotated by 2 becomes "CDAB". A
    ''' count larger than the length wraps around (5 on four characters acts like 1). A negative
    ''' count skips the loop and returns s unchanged.
    ''' </summary>
    Public Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
        Dim cntx As Integer
        Dim s1, s2 As String
        cntx = Len(s)
        If cntx = 0 Then RotateStringLeft = "" : Exit Function
        If cnt = 0 Or cntx = 1 Then RotateStringLeft = s : Exit Function
        s2 = s
        For cnt2 As Integer = 1 To cnt
            s1 = Mid(s2, 1, 1)
            s2 = Mid(s2, 2) & s1
        Next
        RotateStringLeft = s2
    End Function

    Public Function Check_TcpIpOnAccess_IniFile() As Boolean
        Dim IniString As String
        Dim key1 As String

        ' The INI key is built from ANLAGEN_NR, and the value is looked up in the TCP_IP_ON_ACCESS
        ' section with "@" as the missing-key default.
        key1 = using1I("License_#", ANLAGEN_NR)
        IniString = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", key1, "@")
        ' Only an 8-character value is checked. Any other length, including a missing key, leaves
        ' the default result of False.
        If Len(IniString) = 8 Then
            Dim a1 As Integer
            a1 = valHexStrI(IniString)
            Dim a2 As Integer
            Dim a3 As String
            key1 = Hex(&H54)
            a3 = Hex(&H58)
            ' a2 is made from the two hex texts followed by four zero digits and parsed as one hex
            ' number, and the installation number is added to it on the next line.
            a2 = valHexStrI(key1 & a3 & "0000")
            a2 = a2 + ANLAGEN_NR
            Dim c2 As Integer
            ' The fixed digit string is rotated left by ANLAGEN_NR Mod 8 places (0–7 for
            ' non-negative numbers) before it is parsed as hex.
            c2 = valHexStrI(RotateStringLeft("21972302", ANLAGEN_NR Mod 8))
            ' Succeeds only when the XOR of the stored value and the two derived values equals
            ' exactly 1.
            Check_TcpIpOnAccess_IniFile = Hex(a1 Xor a2 Xor c2) = "1"
        End If
    End Function

    'SendDevice={SendWhat=NA or PN or KA}
    '          {RemoteHost}
    '          {RemotePort}
    '          {SendLength}
    '           {FormatLeft=1}
    '           {FormatZero=1}
    '          {IncludeDateTime=1}
    '          {IncludeDeviceID=1}
    '          {IncludeDeviceTyp=1}
    '          {IncludeDeviceRdr=1}
    '          {EndMessageWith=13,10}
    Public Sub Build_SendDevice(ByVal SendDev As String)
        ' Each failure path beeps and returns early. A bad SendWhat returns before any field is
        ' written, and a missing host or port clears SendWhat (and the host too, once the host was
        ' stored). Fields that are only read inside conditions keep their earlier values when
        ' those conditions are not met.
        Dim SendDevX() As String
        Dim SendDeviceIX As String
        Dim z1, z2, z3 As Integer

        ' "@" is the sentinel for an absent key throughout this method.
        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendWhat", "@")

        Select Case UCase(SendDeviceIX)
            Case "NA", "PN", "KA"
                SendDevice.SendWhat = UCase(SendDeviceIX)
            Case Else
                Beep()
                Exit Sub
        End Select

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "RemoteHost", "@")
        If SendDeviceIX = "@" Then
            SendDevice.SendWhat = ""
            Beep()
            Exit Sub
        End If
        SendDevice.xdev.IP_Adresse = LCase(SendDeviceIX)

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "RemotePort", "@")
        If SendDeviceIX = "@" Then
            SendDevice.SendWhat = ""
            SendDevice.xdev.IP_Adresse = ""
            Beep()
            Exit Sub
        End If
        SendDevice.xdev.Port = SendDeviceIX

        ' A RemotePort key that is present but empty is rejected the same way as a missing one.
        If SendDevice.xdev.Port = "" Then
            SendDevice.SendWhat = ""
            SendDevice.xdev.IP_Adresse = ""
            Beep()
            Exit Sub
        End If

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendLength", "@")
        If SendDeviceIX <> "@" Then
            SendDevice.SendLength = StringToInt(SendDeviceIX, 0, 0, 80)
        End If

        ' FormatLeft and FormatZero are only read when a positive SendLength is set; otherwise
        ' they keep whatever they held before.
        If SendDevice.SendLength > 0 Then
            SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatLeft", "@")
            ' Parsed as FormatLeft = (SendDeviceIX = "1"), a Boolean comparison, so only the exact
            ' text "1" turns the option on.
            SendDevice.FormatLeft = SendDeviceIX = "1"
            SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatZero", "@")
            SendDevice.FormatZero = SendDeviceIX = "1"
        End If

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDateTime", "@")
        SendDevice.IncludeDateTime = SendDeviceIX = "1"

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDeviceID", "@")
        SendDevice.IncludeDeviceID = SendDeviceIX = "1"

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDeviceTyp", "@")
        ' Note the key-to-field mapping: IncludeDeviceTyp fills IncludeDeviceTyp2, and
        ' IncludeDeviceRdr fills IncludeDeviceRdr1.
        SendDevice.IncludeDeviceTyp2 = SendDeviceIX = "1"

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDeviceRdr", "@")
        SendDevice.IncludeDeviceRdr1 = SendDeviceIX = "1"

        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeReaderNr", "@")
        SendDevice.IncludeReaderNr = SendDeviceIX = "1"

        ' Reader-number length and padding options are only read when IncludeReaderNr is on.
        If SendDevice.IncludeReaderNr Then
            SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendReaderLength", "@")
            If SendDeviceIX <> "@" Then
                SendDevice.SendReaderLength = StringToInt(SendDeviceIX, 0, 0, 20)
            End If
            If SendDevice.SendReaderLength > 0 Then
                SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatReaderLeft", "@")
                SendDevice.FormatReaderLeft = SendDeviceIX = "1"
                SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatReaderZero", "@")
                SendDevice.FormatReaderZero = SendDeviceIX = "1"
            End If
        End If

        ' FieldSeparator keeps its earlier value when the key is absent.
        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FieldSeparator", "@")
        If SendDeviceIX <> "@" Then
            SendDevice.FieldSeparator = SendDeviceIX
        End If

        ' A comma list of character codes: "13,10" becomes Chr(13) & Chr(10), a CR LF terminator.
        ' Entries that convert to 256 are skipped, so only codes 0–255 reach Chr.
        SendDeviceIX = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "EndMessageWith", "@")
        If SendDeviceIX <> "@" Then
            SendDevX = Split(SendDeviceIX, ",", , CompareMethod.Text)
            SendDeviceIX = ""
            z3 = UBound(SendDevX) + 1
            For z1 = 1 To z3
                ' The first entry starts the string afresh. If that entry is skipped, the string
                ' stays "" from the reset above and later entries append to it.
                If z1 = 1 Then
                    z2 = StringToInt(SendDevX(0), 256, 0, 256)
                    If z2 <> 256 Then SendDeviceIX = Chr(z2)
                Else
                    z2 = StringToInt(SendDevX(z1 - 1), 256, 0, 256)
                    If z2 <> 256 Then SendDeviceIX &= Chr(z2)
                End If
                ' Assigned on every pass, so after the loop EndMessageWith holds the whole
                ' sequence.
                SendDevice.EndMessageWith = SendDeviceIX
            Next
        End If
        ' The send target is described as a pseudo-device with type "FF" and an all-zero serial.
        ' Host and port go into DeviceDesc and LeserNr, so LeserName shows them as "<host> [..:
        ' port]".
        With SendDevice.xdev
            .DeviceTyp1.Value = "FF"
            .DeviceTyp2.Value = "FF"
            .DeviceSNr.Value = StringS("0", 8)
            .DeviceDesc = SendDevice.xdev.IP_Adresse
            .LeserNr = SendDevice.xdev.Port
        End With

        ' SendDev is a comma list of device entries. A single "*" sets SendDeviceAll and returns,
        ' leaving sDevice as it was.
        SendDevX = Split(SendDev, ",", , CompareMethod.Text)
        SendDeviceAnz = UBound(SendDevX) + 1
        If SendDeviceAnz = 1 And _
           Trim(SendDevX(0)) = "*" Then
            SendDeviceAll = True
            Exit Sub
        End If

        ' sDevice is 1-based and trimmed, so "A, B" gives sDevice(1)="A" and sDevice(2)="B".
        ' SendDeviceAll is not reset to False on this path.
        ReDim sDevice(SendDeviceAnz)
        For z1 = 1 To SendDeviceAnz
            sDevice(z1) = Trim(SendDevX(z1 - 1))
        Next
    End Sub

    Public Function Get_DeviceReaderInfo(ByVal DeviceTyp2 As String, _
                                         ByVal erDatum As String, _
                                         ByVal DeviceNr As Integer, _
                                         ByVal LeserIdx As Integer, _
                                         ByRef KBez20 As String, _
                                         ByRef xName As String, _
                                         ByRef ZEBuc As Integer) As Boolean
        Dim TableName, a, b As String
        Dim d, i, Dtyp As String
        Dim DataX(,) As String
        Dim MaxF1, AnzR, AnzRows As Integer
        Dim DbError, EndOfFile As Boolean

        ' Maps a secondary device type to the base type stored in the tables. Any other type
        ' returns True at once without touching the ByRef outputs.
        Select Case DeviceTyp2
            Case "26", "2E"
                Dtyp = "25"
            Case "32"
                Dtyp = "31"
            Case "34"
                Dtyp = "33"
            Case "36"
                Dtyp = "35"
            Case "3C"
                Dtyp = "3B"
            Case "3E"
                Dtyp = "3D"
            Case "4F"
                Dtyp = "43"
            Case "62"
                Dtyp = "61"
            Case Else
                Get_DeviceReaderInfo = True
                Exit Function
        End Select

        TableName = "quadalin.Device_History"

        d = "Beschreibung," & _
            "LeserNr," & _
            "ZE_Buchung"

        ' The history key is Dtyp followed by str0(LeserIdx, 8). This key is matched against
        ' DeviceTypSNr.
        i = Dtyp & str0(LeserIdx, 8)
        ' Keeps the first 16 characters of erDatum and appends ":59". When erDatum begins with a
        ' date and time to the minute, the bound therefore includes the whole of that minute.
        a = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", _
                     i, _
                     Convert_DateTime(Mid(erDatum, 1, 16) & ":59"))
        a &= " and DeviceNr=" & DeviceNr

        ' Newest first with AnzR = 1, so only the latest change at or before erDatum is read.
        b = "order by LetzteAenderung_am desc"

        MaxF1 = 3
        AnzR = 1
        ReDim DataX(AnzR, MaxF1)

        ' A read failure returns False. A missing row does not, because IGNORE_ROWNOTFOUND is
        ' passed and the code checks AnzRows instead.
        If ReadXRowsXFields(TableName, d, a, b, MaxF1, AnzR, DataX, IGNORE_ROWNOTFOUND, _
                            DbError, AnzRows, EndOfFile, 1) = False Then
            DataX = Nothing
            Exit Function
        End If

        If AnzRows > 0 Then
            xName = DataX(1, 1)
            ' On this history path, KBez20 receives the LeserNr column. The Device_OtherData path
            ' below reads the KBez20 column itself.
            KBez20 = DataX(1, 2)
            ZEBuc = valI(DataX(1, 3))
            DataX = Nothing
            Get_DeviceReaderInfo = True
            Exit Function
        End If
        TableName = "quadalin.Device_OtherData"

        d = "Beschreibung," & _
            "KBez20," & _
            "ZE_Buchung"

        a = "where DeviceNr=" & DeviceNr & _
            " and DeviceTyp=" & AddHk(Dtyp)
        a &= " and LeserIdx=" & LeserIdx

        b = ""
        MaxF1 = 3
        AnzR = 1
        ReDim DataX(AnzR, MaxF1)
        If ReadXRowsXFields(TableName, d, a, b, MaxF1, AnzR, DataX, IGNORE_ROWNOTFOUND, _
                            DbError, AnzRows, EndOfFile, 0) = False Then
            DataX = Nothing
            Exit Function
        End If

        If AnzRows = 0 Then
            ' Fallback when neither table has a row: the incoming xName, cut to 20 characters,
            ' followed by " - ", lg(2) and the reader index. For example, index 2 ends in "2".
            ' Type "43" with index 1 ends in "B" instead.
            xName = StringMaxChars(xName, 20) & " - " & lg(2) & " "
            If LeserIdx = 1 And _
               Dtyp = "43" Then
                xName &= "B"
            Else
                xName &= LeserIdx
            End If
            KBez20 = ""
            ZEBuc = 0
        Else
            xName = DataX(1, 1)
            KBez20 = DataX(1, 2)
            ZEBuc = valI(DataX(1, 3))
        End If
        DataX = Nothing
        Get_DeviceReaderInfo = True
    End Function

    Public Function Get_DeviceInfo(ByVal erDatum As String, _
                                   ByVal dTyp2Hk As String, _
                                   ByVal dSNr8Hk As String, _
                                   ByRef DeviceNr As Integer, _
                                   ByRef LeserNr As String, _
                                   ByRef xName As String, _
                                   ByRef ZEBuc As Integer, _
                                   ByRef DeviceMndt As Integer) As Boolean
        Dim a, b, c, d, i As String
        Dim OrderBy As String
        Dim MaxF1, AnzR, AnzRows As Integer
        Dim DNr As String
        Dim ReadLeserNr, ReadCheckDup, EndOfFile, DbError, DevNotFound As Boolean
        Dim DataX(,) As String

        ' All outputs except xName are cleared first, so every False return leaves zeros and an
        ' empty LeserNr.
        DeviceNr = 0
        LeserNr = ""
        ZEBuc = 0
        DeviceMndt = 0

        If dTyp2Hk = "null" Then
            xName = lg(85)
            Exit Function
        End If

        ' Sets a placeholder name "TT.SSSSSSSS " plus lg(86), skipping the first character of each
        ' argument. These arguments carry their own delimiters, since they are placed unquoted
        ' into the Devices WHERE clause below.
        xName = Mid(dTyp2Hk, 2, 2) & "." & _
                Mid(dSNr8Hk, 2, 8) & " "
        xName &= lg(86)

        ' A non-empty erDatum starts with the history table. Otherwise only the current Devices
        ' table is read.
        If erDatum <> "" Then ReadCheckDup = True

        MaxF1 = 5
        AnzR = 1
        ReDim DataX(AnzR, MaxF1)

        a = "DeviceNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"

        ' Runs at most twice: a history pass and then a Devices pass, or a single Devices pass
        ' when erDatum is empty.
        Do
            If ReadCheckDup Then
                b = "quadalin.Device_History"
                DNr = Mid(dTyp2Hk, 2, 2) & Mid(dSNr8Hk, 2, 8)
                d = Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
                c = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", _
                             DNr, _
                             d)
                OrderBy = "order by LetzteAenderung_am desc"
            Else
                b = "quadalin.Devices"
                c = using2S("where DeviceTyp=# and DeviceSerienNr=#", _
                             dTyp2Hk, _
                             dSNr8Hk)
                OrderBy = ""
            End If
            If ReadXRowsXFields(b, a, c, OrderBy, _
                                MaxF1, AnzR, DataX, IGNORE_ROWNOTFOUND, DbError, _
                                AnzRows, EndOfFile, 1) = False Then
                DataX = Nothing
                Exit Function
            End If

            If AnzRows > 0 Then
                DeviceNr = valI(DataX(1, 1))
                If ReadCheckDup Then
                    ' A history hit is checked against the current Devices table. If the flag set
                    ' by Get_Field is raised, or the field comes back empty, DeviceNr is reset to
                    ' 0 and the result is False. The empty case still returns the historic LeserNr
                    ' and name.
                    i = Get_Field("quadalin.Devices", "DeviceNr", _
                                  "where DeviceNr=" & DeviceNr, _
                                  DevNotFound)
                    If DevNotFound Then
                        DeviceNr = 0
                        DataX = Nothing
                        Exit Function
                    End If

                    If i = "" Then
                        DeviceNr = 0
                        LeserNr = DataX(1, 2)
                        xName = DataX(1, 3)
                        DataX = Nothing
                        Exit Function
                    End If
                End If

                ' ReadLeserNr is only True on a Devices pass that follows a missed history lookup.
                ' There, LeserNr and ZEBuc stay blank and xName keeps the placeholder, while
                ' DeviceNr and DeviceMndt are still filled.
                If ReadLeserNr Then
                    LeserNr = ""
                    ZEBuc = 0
                Else
                    xName = DataX(1, 3)
                    LeserNr = DataX(1, 2)
                    ZEBuc = StringToInt(DataX(1, 4), 0, 0, 0)
                End If
                DeviceMndt = StringToInt(DataX(1, 5), 0, 0, 0)
                Get_DeviceInfo = True
                Exit Do
            End If
            If ReadCheckDup = False Then Exit Do
            ReadLeserNr = True
            ReadCheckDup = False
        Loop
        DataX = Nothing
    End Function

    Public Function Get_DeviceLineNr(ByVal DeviceTyp1 As String, _
                                     ByVal dSNr8 As String, _
                                     ByRef DeviceNr As Integer, _
                                     ByRef LineNr As Integer) As Boolean
        Dim DataX(,) As String
        Dim MaxF1, AnzR, AnzRows As Integer
        Dim EndOfFile, DbError As Boolean
        DeviceNr = 0
        LineNr = 0

        MaxF1 = 2
        AnzR = 1
        ReDim DataX(AnzR, MaxF1)

        ' Unlike Get_DeviceInfo, the type and serial are quoted here, so plain unquoted values are
        ' expected. The result is True only when a row was found.
        If ReadXRowsXFields("quadalin.Devices", _
                            "DeviceNr,LineNr", _
                            using2S("where DeviceTyp='#' and DeviceSerienNr='#'", _
                                    DeviceTyp1, _
                                    dSNr8), _
                            "", _
                            MaxF1, AnzR, _
                            DataX, 100, DbError, _
                            AnzRows, EndOfFile, 0 _
                           ) = False Then
            DataX = Nothing
            Exit Function
        End If

        If AnzRows > 0 Then
            DeviceNr = valI(DataX(1, 1))
            LineNr = valI(DataX(1, 2))
            Get_DeviceLineNr = True
        End If
        DataX = Nothing
    End Function

    Public Function xCheckForMsg(ByVal TcpEventsAvailable As Boolean) As Boolean
        ' Each device with pending flags has bit 4 moved to bit 1 and bit 8 moved to bit 2; Or
        ' then Xor clears the bit already known to be set. A value of 12 becomes 3. The scan stops
        ' at the first such device that is ONLINE_OK and returns True, so devices after it are not
        ' converted in this call.
        CheckMsgDone = True
        Dim z2 As Integer
        For z2 = 1 To ActiveDevices
            With xDevice(z2)
                If .CheckForMsg = 0 Then Continue For
                If (.CheckForMsg And 4) > 0 Then
                    .CheckForMsg = .CheckForMsg Or 1
                    .CheckForMsg = .CheckForMsg Xor 4
                End If
                If (.CheckForMsg And 8) > 0 Then
                    .CheckForMsg = .CheckForMsg Or 2
                    .CheckForMsg = .CheckForMsg Xor 8
                End If
                If .OnlineStatus = ONLINE_OK Then
                    xCheckForMsg = True
                    Exit For
                End If
            End With
        Next
        ' With no TCP events, every UDP-type device gets LowHighLevelDone bits 1, 2, 4 and 8 set,
        ' whatever the first loop found.
        If TcpEventsAvailable = False Then
            For z2 = 1 To ActiveDevices
                With xDevice(z2)
                    If .IsUdp2Device OrElse _
                       .IsUdp56Device OrElse _
                       .IsUdp78Device Then
                        .LowHighLevelDone = .LowHighLevelDone Or 1
                        .LowHighLevelDone = .LowHighLevelDone Or 4
                        .LowHighLevelDone = .LowHighLevelDone Or 2
                        .LowHighLevelDone = .LowHighLevelDone Or 8
                    End If
                End With
            Next
            ' When no online device had pending flags, further events are marked as exhausted. For
            ' PTG or ACM setups with no programming device waiting, Check_PassControl is then
            ' called.
            If xCheckForMsg = False Then
                NoMoreEventsAvailable = True
                If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                    If ProgDeviceWaiting = ONLINE_DISABLED Then Check_PassControl()
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes 1 for each "1" character and 0 otherwise into a(0..x): CInt(True) is -1, and Abs
    ''' turns it into 1. For example, "101" with x = 2 gives 1,0,1, and positions past the end of s
    ''' give 0. a must have at least x + 1 elements.
    ''' </summary>
    Public Sub String1ToArray(ByVal s As String, ByRef a() As Byte, ByVal x As Integer)
        For i As Integer = 0 To x
            a(i) = CByte(Math.Abs(CInt(Mid(s, i + 1, 1) = "1")))
        Next
    End Sub

    ''' <summary>
    ''' Returns the first 1-based slot in xDevice whose DeviceNr matches, or 0 when none does.
    ''' </summary>
    Public Function Get_DeviceIndex(ByVal DeviceNr As Integer) As Integer
        For z1 As Integer = 1 To ActiveDevices
            If xDevice(z1).DeviceNr = DeviceNr Then
                Get_DeviceIndex = z1
                Exit For
            End If
        Next
    End Function

    Public Function Get_DeviceFieldX(ByVal DeviceNr As Integer, ByVal xfield As String, ByRef DbError As Boolean) As String
        Dim WhereClause As String
        WhereClause = WhereDeviceNr(DeviceNr)
        Get_DeviceFieldX = Get_Field("quadalin.Devices", xfield, WhereClause, DbError)
    End Function

    Public Function Get_DeviceTyp(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        Dim DFields As String
        Dim WhereClause As String
        DFields = "DeviceTyp"
        WhereClause = WhereDeviceNr(DeviceNr)
        Get_DeviceTyp = Get_Field("quadalin.Devices", DFields, WhereClause, DbError)
    End Function

    ''' <summary>
    ''' A device counts as online when Status is "1". If DX_S0 is "2", DX_C3 must also be exactly 46
    ''' characters long. A read failure and a missing row both return False, but only a missing row
    ''' sets DeviceNotFound, and LineNr is set only when a row was read.
    ''' </summary>
    Public Function Get_DeviceStatusOnline(ByVal DeviceNr As Integer, _
                                           ByRef LineNr As Integer, _
                                           ByRef DeviceNotFound As Boolean) As Boolean
        Dim AnzRows As Integer
        Dim EndOfFile, DbError As Boolean
        Dim DataX(,) As String
        Dim MaxF1, MaxR As Integer
        LineNr = 0
        DeviceNotFound = False

        MaxF1 = 4
        MaxR = 1
        ReDim DataX(MaxR, MaxF1)

        If ReadXRowsXFields("quadalin.Devices", _
                            "Status,LineNr,DX_S0,DX_C3", _
                             using1I("where DeviceNr=#", DeviceNr), _
                            "", _
                            MaxF1, MaxR, DataX, 100, _
                            DbError, AnzRows, EndOfFile, 0) = False Then
            DataX = Nothing
            Exit Function
        End If
        If AnzRows = 0 Then
            DataX = Nothing
            DeviceNotFound = True
            Exit Function
        End If

        If DataX(1, 1) = "1" Then
            If DataX(1, 3) = "2" Then
                Get_DeviceStatusOnline = Len(DataX(1, 4)) = 46
            Else
                Get_DeviceStatusOnline = True
            End If
        End If
        LineNr = StringToInt(DataX(1, 2), 0, 0, 0)
        DataX = Nothing
    End Function

    Public Function Display_NotOnline(ByVal DeviceTyp1 As String, _
                                      ByVal xxdev As String) As Boolean
        ' Type "17" is never reported and returns False. Any other type appends a tab-indented
        ' line to onlineF and returns True.
        If DeviceTyp1 = "17" Then Exit Function
        onlineF.AddToText(vbTab & using1S(lg(89), xxdev), 12, False, False)
        Display_NotOnline = True
    End Function

    Public Function Get_Zeitzonen_XX() As Boolean
        Dim AnzRows As Integer
        Dim DataX(,) As String 'Zeitzonen
        Dim MaxF1, MaxR, Zone As Integer
        Dim z3 As Integer
        Dim EndOfFile, DbError As Boolean

        ' When cancelling, the method returns before the flags are cleared, so the old ZzoneDa
        ' values stay in place.
        If CancelProgram Then Exit Function
        ' Clearing first means zones removed from the table stop being flagged. A failed read
        ' therefore leaves every flag False.
        Array.Clear(ZzoneDa, 0, ZzoneDa.Length)

        MaxF1 = 1
        ' At most 32 rows are read, matching the valid zone range 1..32.
        MaxR = 32
        ReDim DataX(MaxR, MaxF1)

        If ReadXRowsXFields("quadalin.Zeitzonen", _
                            "ZeitzonenNr", _
                            "", _
                            "order by ZeitzonenNr asc", _
                            MaxF1, MaxR, DataX, IGNORE_ROWNOTFOUND, _
                            DbError, AnzRows, EndOfFile, 0) = False Then
            DataX = Nothing
            Exit Function
        End If

        For z3 = 1 To AnzRows
            Zone = valI(DataX(z3, 1))
            Select Case Zone
                Case 1 To 32
                    ZzoneDa(Zone) = True
                ' Zone numbers outside 1..32 are shown in a message box and skipped, and the loop
                ' carries on.
                Case Else
                    MsgBox1(using1I(lg(90), Zone), _
                            MsgBoxStyle.Exclamation Or _
                            MsgBoxStyle.OkOnly, "")
            End Select
        Next
        DataX = Nothing
        Get_Zeitzonen_XX = True
    End Function

    Public Function LeserNameX(ByRef xdev As DeviceType) As String
        LeserNameX = LeserName(xdev.DeviceNr, xdev.DeviceTyp1.Value, xdev.LeserNr, xdev.DeviceDesc)
    End Function

    Public Function LeserNameX50(ByRef xdev As DeviceType) As String
        Dim DeviceDescX As String
        ' Passes the shorter of the description length and 50 to fmStrL, so short descriptions are
        ' never asked for more characters than they have.
        DeviceDescX = fmStrL(xdev.DeviceDesc, MinI(Len(xdev.DeviceDesc), 50))
        LeserNameX50 = LeserName(xdev.DeviceNr, xdev.DeviceTyp1.Value, xdev.LeserNr, DeviceDescX)
    End Function

    Public Function Get_LeserName(ByVal DeviceNr As Integer) As String
        Dim DataX(,) As String
        Dim DFields As String
        Dim WhereClause As String
        Dim MaxF1, MaxR, AnzRows As Integer
        Dim DbError, EndOfFile As Boolean

        MaxF1 = 3
        MaxR = 1
        ReDim DataX(MaxR, MaxF1)

        DFields = "DeviceTyp,LeserNr,Beschreibung"
        WhereClause = "where DeviceNr=" & DeviceNr
        ' Uses Or rather than OrElse, so AnzRows is still evaluated after a failed read. Either
        ' case falls back to the plain device number as text.
        If ReadXRowsXFields("quadalin.Devices", DFields, WhereClause, "", MaxF1, MaxR, DataX, IGNORE_ROWNOTFOUND, DbError, AnzRows, EndOfFile, 0) = False Or _
           AnzRows = 0 Then
            DataX = Nothing
            Get_LeserName = CStr(DeviceNr)
            Exit Function
        End If
        Get_LeserName = LeserName(DeviceNr, DataX(1, 1), DataX(1, 2), DataX(1, 3))
        DataX = Nothing
    End Function

    Public Function LeserName(ByVal DeviceNr As Integer, _
                              ByVal DeviceTyp1 As String, _
                              ByVal LeserNr As String, _
                              ByVal DeviceDesc As String) As String
        Dim xs2 As String
        Dim IsDeviceTyp As Boolean
        ' With an empty LeserNr the label is "[lg(91): DeviceNr]". With a reader number, type
        ' 0A/0B or DeviceNr 0 give "[LeserNr]", and all others give "[leser: LeserNr]". A
        ' non-empty description is prefixed as "<desc> ". For example, DeviceNr 5, LeserNr "3" and
        ' desc "Door" give "<Door> [leser: 3]".
        IsDeviceTyp = DeviceTyp1 = "0A" Or _
                      DeviceTyp1 = "0B"
        If LeserNr = "" Then
            xs2 = "[" & lg(91) & ": " & DeviceNr & "]"
        Else
            If DeviceNr = 0 Or IsDeviceTyp Then
                xs2 = "[" & LeserNr & "]"
            Else
                xs2 = "[" & leser & ": " & LeserNr & "]"
            End If
        End If

        If DeviceDesc = "" Then
            LeserName = xs2
        Else
            LeserName = "<" & DeviceDesc & "> " & xs2
        End If
    End Function

    Public Function LeserName50(ByVal DeviceNr As Integer, _
                                ByVal DeviceTyp1 As String, _
                                ByVal LeserNr As String, _
                                ByVal DeviceDesc As String) As String
        Dim DeviceDescX As String

        ' Applies the same 50-character limit as LeserNameX50, but to loose arguments instead of a
        ' DeviceType.
        DeviceDescX = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 50))
        LeserName50 = LeserName(DeviceNr, _
                                DeviceTyp1, _
                                LeserNr, _
                                DeviceDescX)
    End Function

End Module
