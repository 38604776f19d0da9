''' <summary>
''' Configures a family of access readers over the DOMCOM link and keeps the quadalin database in
''' step with them. Config_PRO_IO, Config_ACM3 and Config_ACM3C each pick a mode from the device
''' type and the PRO_TRSMODE flags and read stored parameters from quadalin.Devices. They then write
''' EPROM blocks through progdev, check ProgFailed after each write and hand failures to
''' Insert_OnlineCmdFailed. Group IDs for intelligent mode are found through the device assignment
''' table and allocated on demand. Key and blacklist loaders read rows into 1-based string arrays,
''' sort them and fill the DOMCOM or MIFARE1 key buffers for block transfer. Status readers poll
''' battery, event-log and door state, write each change to the database and commit or roll back
''' once per sweep.
''' </summary>
Module PROTECTOR

    ''' <summary>
    ''' Daily battery-check time as HH:mm. Only SetProBatteryCheckTime fills it, so it stays empty
    ''' until that runs.
    ''' </summary>
    Public ProBatteryCheckTime As String = ""

    ''' <summary>
    ''' Maps quality codes 0 to 3 to symbols from &lt;++&gt; down to &lt;--&gt;, and any other value
    ''' to &lt;?&gt;.
    ''' </summary>
    Public Function RFQualityString(ByVal q As Byte) As String
        Dim qstr As String

        Select Case q
            Case 0
                qstr = "<++>"
            Case 1
                qstr = "<+>"
            Case 2
                qstr = "<->"
            Case 3
                qstr = "<-->"
            Case Else
                qstr = "<?>"
        End Select
        ' The code itself is shown as two hex digits between the label and the symbol, so q=2
        ' yields a text ending in "02 <->".
        Return lg(307) & ": " & hex0(q, 2) & " " & qstr
    End Function


    ''' <summary>
    ''' Builds the where clause used by the per-device queries in this module. The Integer is
    ''' concatenated without quotes, and callers append further " and ..." terms to the result.
    ''' </summary>
    Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        Dim retval As String

        retval = "where DeviceNr=" & DeviceNr


        Return retval
    End Function

    ''' <summary>
    ''' Type codes 0A/0B and FF are answered from lg without a database query, and in those branches
    ''' DbError keeps the value the caller passed in.
    ''' </summary>
    Public Function Get_DeviceTypDesc(ByVal DeviceTyp1 As String, ByRef DbError As Boolean) As String

        Select Case DeviceTyp1
            Case "0A", "0B"
                Return lg(279)
            Case "FF"
                Return lg(280)
            Case Else
                Dim ResultField As String
                Dim Condition As String

                ResultField = "Beschreibung"
                Condition = "where DeviceTyp=" & AddHk(DeviceTyp1)

                ' Any other type code is quoted with AddHk and its Beschreibung is read from
                ' quadalin.Device_Typen.
                Return Get_Field("quadalin.Device_Typen", ResultField, Condition, DbError)
        End Select


    End Function

    ''' <summary>
    ''' Reads the Beschreibung column of the device row. DbError reports a failed query.
    ''' </summary>
    Public Function Get_DeviceDesc(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        Dim ResultField As String
        ResultField = "Beschreibung"
        Dim Condition As String

        Condition = WhereDeviceNr(DeviceNr)

        Return Get_Field("quadalin.Devices", ResultField, Condition, DbError)
    End Function

    ''' <summary>
    ''' Sorts the rows of a 1-based result array by one column without moving the rows themselves.
    ''' Column xcol is copied into a key array and IndexArray starts as the identity. Array.Sort
    ''' then reorders both arrays in parallel, so afterwards IndexArray(k) holds the original row of
    ''' the k-th smallest key. Example: keys B, A, C in rows 1 to 3 give IndexArray 2, 1, 3.
    ''' IndexArray must have at least xrows+1 elements, and row 0 is skipped unless IncludeIndex0 is
    ''' set.
    ''' </summary>
    Public Sub SortStringArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As String, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)

        Dim SortArray(xrows) As String

        Dim startrow As Integer
        Dim i As Integer

        If IncludeIndex0 = False Then startrow = 1 Else startrow = 0
        For i = startrow To xrows
            SortArray(i) = xarray(i, xcol)
            IndexArray(i) = i
        Next
        ' The length xrows+1-startrow covers exactly rows startrow..xrows. For xrows=3 and
        ' startrow=1 that is 3 elements starting at index 1.
        Array.Sort(SortArray, IndexArray, startrow, xrows + 1 - startrow)

        Erase SortArray

    End Sub

    ''' <summary>
    ''' Turns a database timestamp into a 12-digit yyyyMMddHHmm number. It takes characters 1-4,
    ''' 6-7, 9-10, 12-13 and 15-16 and skips the separator positions 5, 8, 11 and 14 between them.
    ''' Numeric comparison of two results therefore follows time order.
    ''' </summary>
    Public Function DateTimeDbToDouble(ByVal d16 As String) As Double

        Dim sd8 As String
        Dim ss8 As String

        If Len(d16) >= 16 Then
            sd8 = Mid(d16, 1, 4)
            sd8 = sd8 & Mid(d16, 6, 2)
            sd8 = sd8 & Mid(d16, 9, 2)
            ss8 = Mid(d16, 12, 2) & Mid(d16, 15, 2)
            ' Seconds are ignored, so two times in the same minute compare equal. Input shorter
            ' than 16 characters leaves the function at its default of 0.
            DateTimeDbToDouble = valD(sd8 & ss8)
        End If

    End Function

    ''' <summary>
    ''' Updates one column of the device row, and DoCommit is passed on to the statement executor.
    ''' Returns True only when the statement succeeds; otherwise the default False is returned.
    ''' </summary>
    Public Function UpdateX_DeviceFeldX(ByVal DeviceNr As Integer, ByVal xfield As String, ByVal xset As String, ByVal DoCommit As Boolean) As Boolean

        Dim cmdstr As String
        Dim SetStr As String
        Dim tbl As String
        Dim condstr As String
        Dim initiated As Boolean

        tbl = "quadalin.Devices"
        condstr = WhereDeviceNr(DeviceNr)
        ' The literal text "null" is written as SQL NULL rather than as a quoted string. Every
        ' other value is quoted with AddHk.
        If xset = "null" Then
            SetStr = using1S("#=null", xfield)
        Else
            SetStr = using2S("#=#", xfield, AddHk(xset))
        End If
        cmdstr = using2S("update # set # ", tbl, SetStr)
        cmdstr = cmdstr & condstr
        If SQL_ExecUpdateStatement(TBL_LESER, "", cmdstr, 0, initiated, "", -1, DoCommit) = True Then

            UpdateX_DeviceFeldX = True
        End If

    End Function

    ''' <summary>
    ''' Group capacity for each PRO_TRSCONFIG setting: 0 allows 260 groups, 1 allows 160 and 2
    ''' allows 80. Any other setting gives 0, which PRO_AssignGroupID treats as no group support.
    ''' </summary>
    Private Function Get_MaxGroupIDs() As Integer
        Dim retval As Integer

        Select Case PRO_TRSCONFIG
            Case 0
                retval = 260
            Case 1
                retval = 160
            Case 2
                retval = 80
            Case Else
                retval = 0
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Resolves a reader's group in two hops. The assignment table gives the handheld device the
    ''' reader belongs to, and that device's DX_S4 holds the group. A handheld with no group (DX_S4
    ''' below 1) gets one from PRO_AssignGroupID. On a database error the function leaves early,
    ''' returning 0 with DbError set.
    ''' </summary>
    Private Function PRO_GetGroupID(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim tbl As String
        Dim ResultField As String
        Dim Condition As String
        Dim HandheldNr As Integer
        Dim GroupID As Integer

        tbl = "quadalin.Device_Zuordnung"
        ResultField = "HandheldNr"
        Condition = WhereDeviceNr(DeviceNr)
        HandheldNr = Get_Result(tbl, ResultField, Condition, DbError)
        If DbError = True Then Exit Function
        ' A reader without an assigned handheld has no group, and 0 is returned.
        If HandheldNr = 0 Then Return 0

        tbl = "quadalin.Devices"
        ResultField = "DX_S4"
        Condition = WhereDeviceNr(HandheldNr)
        GroupID = Get_Result(tbl, ResultField, Condition, DbError)
        If DbError = True Then Exit Function
        If GroupID < 1 Then
            GroupID = PRO_AssignGroupID(HandheldNr, DbError)
            If DbError = True Then Exit Function
        End If
        Return GroupID
    End Function

    ''' <summary>
    ''' Allocates a group for a handheld device. It first tries one past the highest group stored on
    ''' any FF device. Only when that exceeds the capacity does it rebuild a usage map and take the
    ''' lowest free number. Returns 0 when intelligent mode or the configuration rules out groups,
    ''' on database errors, and when every group is taken.
    ''' </summary>
    Private Function PRO_AssignGroupID(ByVal ZuoDeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xarray(,) As String
        Dim GroupUsed() As Boolean
        Dim tbl As String
        Dim ResultField As String
        Dim Condition As String
        Dim OrderBy As String
        Dim TypList As String
        Dim DeviceTyp As String
        Dim TypDesc As String
        Dim DevDesc As String
        Dim xrows As Integer
        Dim xcols As Integer
        Dim RowsRead As Integer
        Dim GroupID As Integer
        Dim MaxGroupIDs As Integer
        Dim MinID As Integer
        Dim i As Integer
        Dim ZuoNr As Integer
        Dim MoreRows As Boolean
        Dim ReadAborted As Boolean

        ' Groups exist only in intelligent mode with PRO_TRSCONFIG 0 to 2.
        If Not PRO_TRSMODE_INTELLIGENT Then Return 0
        If PRO_TRSCONFIG > 2 Then Return 0

        tbl = "quadalin.Devices"
        ' The highest DX_S4 among FF devices that have a group; the next candidate is this value
        ' plus one, so 57 gives 58.
        ResultField = "max(DX_S4)"
        TypList = AddHk("FF")
        Condition = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", TypList)
        GroupID = Get_Result(tbl, ResultField, Condition, DbError)
        If DbError = True Then Exit Function

        MaxGroupIDs = Get_MaxGroupIDs()
        If MaxGroupIDs = 0 Then Return 0

        GroupID = GroupID + 1
        ' Past capacity, for example a max of 80 with PRO_TRSCONFIG 2, so numbers left behind by
        ' unused handhelds are reclaimed by scanning every group in use.
        If GroupID > MaxGroupIDs Then
            ' GroupUsed is indexed 0..MaxGroupIDs, and the free-number search below starts at 1,
            ' so index 0 is never chosen.
            ReDim GroupUsed(MaxGroupIDs)
            tbl = "quadalin.Devices"
            TypList = AddHk("FF")
            Condition = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", TypList)
            xrows = Get_Count(tbl, Condition, 0, DbError)
            If DbError = True Then Exit Function

            If xrows > 0 Then
                ResultField = "DeviceNr,DX_S4"
                OrderBy = ""
                xcols = 2
                ReDim xarray(xrows, xcols)
                ' The count taken just before sizes the array; RowsRead gives the number of rows
                ' actually filled.
                If ReadXRowsXFields(tbl, ResultField, Condition, OrderBy, xcols, xrows, xarray, 0, MoreRows, RowsRead, ReadAborted, 0) = False Then
                    DbError = True
                    Exit Function
                End If
                ' For each FF device that holds a group, checks whether a reader of one of the
                ' listed types is still assigned to it in VDevice_Zuordnung.
                For i = 1 To RowsRead
                    ZuoNr = valI(xarray(i, 1))
                    GroupID = valI(xarray(i, 2))
                    Condition = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(ZuoNr), "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E', '2F'")
                    ' No assigned reader: the device's group is set to NULL and committed at once.
                    ' GroupID 0 with MinID 0 then marks only slot 0, so the old number counts as
                    ' free.
                    If Get_Count("quadalin.VDevice_Zuordnung", Condition, 0, DbError) = 0 Then
                        If UpdateX_DeviceFeldX(ZuoNr, "DX_S4", "null", True) = False Then
                            DbError = True
                            Exit Function
                        End If
                        GroupID = 0
                        MinID = 0
                    Else
                        ' Still in use: a number in 1..MaxGroupIDs is marked as taken, and
                        ' out-of-range values are ignored.
                        MinID = 1
                    End If
                    If Not (GroupID < MinID Or GroupID > MaxGroupIDs) Then
                        GroupUsed(GroupID) = True
                    End If
                Next
            End If

            ' The lowest unmarked group wins. When none is free the loop runs to the end and
            ' leaves i at MaxGroupIDs+1, which the next test detects.
            For i = 1 To MaxGroupIDs
                If GroupUsed(i) = False Then
                    GroupID = i
                    Exit For
                End If
            Next
            If i > MaxGroupIDs Then
                ' All groups are taken. The type and description of the device are fetched only
                ' for the debug log entry, and 0 is returned without any database change.
                DeviceTyp = Get_DeviceTyp(ZuoDeviceNr, DbError)
                If DbError = True Then Exit Function
                TypDesc = Get_DeviceTypDesc(DeviceTyp, DbError)
                If DbError = True Then Exit Function
                DevDesc = Get_DeviceDesc(ZuoDeviceNr, DbError)
                If DbError = True Then Exit Function
                WriteDebugFile(using1I(lg(281), MaxGroupIDs) & vbCrLf & using2S(lg(282), TypDesc, DevDesc))
                Return 0
            End If
        End If

        ' Stores the chosen group on the handheld and commits it, so the next PRO_GetGroupID call
        ' reads it directly.
        If UpdateX_DeviceFeldX(ZuoDeviceNr, "DX_S4", CStr(GroupID), True) = False Then
            DbError = True
            Return 0
        End If
        Return GroupID
    End Function

    ''' <summary>
    ''' Configures a PRO reader in a fixed order. It writes the mode byte, then the identification
    ''' block and the optional variable configuration. Next comes the main parameter block with slot
    ''' flags, then for MIFARE types the extra, timing and special-card data. Timezone, input
    ''' description and a reset follow when needed. A failed step returns the result of
    ''' Insert_OnlineCmdFailed, database errors return False, and unsupported types return True
    ''' untouched.
    ''' </summary>
    Public Function Config_PRO_IO(ByVal dIdx As Integer) As Boolean
        Dim ResultField As String
        Dim Condition As String
        Dim S4Hex As String
        Dim I4Hex As String
        Dim msg As String
        Dim LeserName As String
        Dim EpromData As String
        Dim DeviceTyp1 As String
        Dim DeviceTyp2 As String
        Dim ResultValue As Integer
        Dim DeviceNr As Integer
        Dim DbError As Boolean
        Dim UseTrsMode As Boolean = True
        Dim IsTyp22 As Boolean
        Dim OldShutDownRF As Boolean
        Dim ResetRequired As Boolean
        Dim IsMifare As Boolean
        Dim IsTyp47 As Boolean
        Dim HasInputDesc As Boolean
        Dim TzError As Boolean
        Dim FwVersion As Integer
        Dim xdata As String
        Dim FlagsHex As String
        Dim RecvData As String
        Dim ByteVal As Byte
        Dim OldData As String
        Dim dev As CONFIG.DeviceType = xDevice(dIdx)

        LeserName = LeserNameX50(dev)
        DeviceTyp1 = dev.DeviceTyp1.Value
        DeviceTyp2 = dev.DeviceTyp2.Value

        ' Type classification. For DeviceTyp1 42 the subtype in DeviceTyp2 decides, and every
        ' accepted subtype there switches transponder mode off. IsMifare, IsTyp22, IsTyp47 and
        ' HasInputDesc steer the later steps, and unlisted types return True.
        Select Case DeviceTyp1
            Case "22"
                IsTyp22 = True
            Case "42"
                Select Case DeviceTyp2
                    Case "22"
                        IsTyp22 = True
                        UseTrsMode = False
                    Case "26"
                        IsMifare = True
                        UseTrsMode = False
                    Case "47"
                        IsTyp47 = True
                        UseTrsMode = False
                    Case "48", "28"
                        IsMifare = True
                        UseTrsMode = False
                    Case "4B", "4F"
                        UseTrsMode = False
                    Case Else
                        Return True
                End Select
            Case "47"
                IsTyp47 = True
            ' 4B and 4F keep the defaults: transponder mode on and no type flags.
            Case "4B", "4F"
            Case "26", "48", "28"
                IsMifare = True
                UseTrsMode = True
            Case "2E"
                IsMifare = True
                HasInputDesc = True
                UseTrsMode = True
            Case "2F"
                IsMifare = True
                UseTrsMode = True
            Case "50", "53", "58", "5C", "62", "71"
                IsMifare = True
                UseTrsMode = False
            Case Else
                Return True
        End Select

        ' RF shutdown is suspended while programming. It is restored before the main block write
        ' only when no reset is pending.
        OldShutDownRF = DOMCOM1.ShutDownRF
        DOMCOM1.ShutDownRF = False
        DeviceNr = dev.DeviceNr

        ResultField = "DX_S4"
        Condition = WhereDeviceNr(DeviceNr)
        ResultValue = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
        If DbError = True Then Return False
        ' A DX_S4 of 0 falls back to 1280 before being formatted to four characters with hex0.
        If ResultValue = 0 Then ResultValue = 1280
        S4Hex = hex0(ResultValue, 4)

        ResultField = "DX_I4"
        ResultValue = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
        If DbError = True Then Return False
        ' I4Hex is DX_I4 as eight hex characters. Its first byte (characters 1-2) and last byte
        ' (characters 7-8) are used below as IoMode and IoSubMode.
        I4Hex = hex0(ResultValue, 8)

        ResultField = "DX_S3"
        ' DX_S3 sets thresholds: 25 or more enables the variable configuration step, and 33 or
        ' more enables slot flags for type 22.
        FwVersion = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
        If DbError = True Then Return False

        msg = using1S(lg(181), LeserName)
        My.Forms.onlineF.AddToText(msg, 9, False, False)

        ' Mode byte at EPROM address 1: 01 for indexed transponder mode, 02 for intelligent mode
        ' and 00 otherwise. EpromData for address 12 is built alongside it.
        DOMCOM1.domcom.Set_EpromAddr(1, -1)
        If PRO_TRSMODE_INDIZIERT And UseTrsMode Then
            ' Indexed: installation number in six digits, ten F, then the object password in eight
            ' hex digits.
            EpromData = str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10) & hex0(OBJECT_PWD, 8)
            DOMCOM1.domcom.Set_EpromHexBuf(hex0(1, 2))
        ElseIf PRO_TRSMODE_INTELLIGENT And UseTrsMode Then
            Dim GroupID As Integer = PRO_GetGroupID(DeviceNr, DbError)
            If DbError = True Then Return False
            ' Groups are stored 1-based but written 0-based, so group 5 is written as hex0(4, 4).
            Dim GroupHex As String = hex0(GroupID - 1, 4)
            EpromData = str0(ANLAGEN_NR, 6) & str0(DeviceNr, 6) & GroupHex & hex0(OBJECT_PWD, 8)
            DOMCOM1.domcom.Set_EpromHexBuf(hex0(2, 2))
        Else
            ' Without transponder mode, MIFARE readers get six F, ten zeros and eight F. Type 47
            ' keeps the installation number followed by F, and the rest get 24 F.
            If IsMifare Then
                EpromData = StringS(UCase("f"), 6) & StringS("0", 6) & StringS("0", 4) & StringS(UCase("f"), 8)
            ElseIf IsTyp47 Then
                EpromData = str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 18)
            Else
                EpromData = StringS(UCase("f"), 24)
            End If
            DOMCOM1.domcom.Set_EpromHexBuf(hex0(0, 2))
        End If
        ' OnlineStatus is set to -3 before each progdev call in this module, and ProgFailed(dIdx)
        ' then tells whether the command went through.
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "H8°", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
        End If

        DOMCOM1.domcom.Set_EpromAddr(12, -1)
        DOMCOM1.domcom.Set_EpromHexBuf(EpromData)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "U8°", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
        End If

        ' Variable configuration applies only to types other than 22, MIFARE and 47, with firmware
        ' 25 or later. It also needs an index stored in Device_OtherData field DXOD_S1.
        If Not IsTyp22 AndAlso Not IsMifare AndAlso Not IsTyp47 AndAlso FwVersion >= 25 Then
            xdata = ""
            If Get_DeviceOtherData(DeviceNr, 200, "DXOD_S1", xdata) = False Then Return False
            If xdata <> "" Then
                ' A VarConfig of any length other than 48 skips the step silently.
                Dim VarConfig As String = Read_VarConfig("C6", DbError)
                If DbError = True Then Return False
                If VarConfig.Length = 48 Then
                    Dim CfgData As String
                    Dim CfgIdx As Integer = valI(xdata)
                    Select Case CfgIdx
                        Case 0 To 3
                            ' The 48 characters hold four 12-character entries, so index 2 takes
                            ' characters 25-36. Other indexes use the built-in default.
                            CfgData = Mid(VarConfig, 1 + CfgIdx * 12, 12)
                        Case Else
                            CfgData = "001000000000"
                    End Select
                    Dim BlockNr As Integer = 129
                    DOMCOM1.domcom.Set_EpromAddr(6, -1)
                    xdata = ""
                    ' Block 129 is read first and rewritten only when it differs. Unchanged
                    ' devices are therefore neither reprogrammed nor reset.
                    If progdev1(dIdx, "D8°", BlockNr, xdata, False) = False Then
                        ProgFailed(dIdx) = True
                        Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                    End If
                    If xdata <> CfgData Then
                        DOMCOM1.domcom.Set_EpromAddr(6, -1)
                        DOMCOM1.domcom.Set_EpromHexBuf(CfgData)
                        xdata = ""
                        If progdev1(dIdx, "C8°", BlockNr, xdata, False) = False Then
                            ProgFailed(dIdx) = True
                            Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                        End If
                        ResetRequired = True
                    End If
                End If
            End If
        End If

        FlagsHex = "FF"
        ' AndAlso binds tighter than OrElse, so this reads IsMifare, or type 22 with firmware 33+,
        ' or type 47. Only these types get a slot flag; all others keep FF.
        If IsMifare OrElse (IsTyp22 AndAlso FwVersion >= 33 OrElse IsTyp47) Then
            Dim UseSlot As Boolean = False
            ' The first I4Hex byte decides: 03 and 04 use a slot on every type, while 01, 02, 05
            ' and 06 use one only on MIFARE readers. Every other value writes 00.
            Select Case Mid(I4Hex, 1, 2)
                Case "03", "04"
                    UseSlot = True
                Case "01", "02", "05", "06"
                    UseSlot = IsMifare
            End Select
            If UseSlot Then
                Dim SlotData As String = ""
                If Get_DeviceOtherData(DeviceNr, 200, "DXOD_S2", SlotData) = False Then Return False
                Dim SlotNr As Integer = valI(SlotData)
                ' Slot numbers 1-31 are written as they are. Missing or out-of-range values give
                ' 32.
                Select Case SlotNr
                    Case 1 To 31
                        FlagsHex = hex0(SlotNr, 2)
                    Case Else
                        FlagsHex = hex0(32, 2)
                End Select
            Else
                FlagsHex = hex0(0, 2)
            End If
        End If

        DOMCOM1.domcom.Set_EpromAddr(0, -1)
        xDevice(dIdx).OnlineStatus = -3
        ' The current parameter block, also kept in OldData as the base for the MIFARE extra
        ' block.
        RecvData = progdev(1, "R8°", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
        End If

        ' The last I4Hex byte is parsed and re-emitted with hex0, so it reaches the block as two
        ' hex digits.
        ByteVal = CByte("&H" & Mid(I4Hex, 7, 2))
        ' The new block is S4Hex (4), then the first six I4Hex characters, that byte, FlagsHex and
        ' ten F. This puts FlagsHex at characters 11-12.
        xdata = S4Hex & I4Hex.Substring(0, 6) & hex0(ByteVal, 2) & FlagsHex & StringS(UCase("f"), 10)
        OldData = RecvData
        ' On non-MIFARE readers, a flag byte that differs from the stored one sets ResetRequired.
        ' Only without a pending reset is RF shutdown restored here.
        If Not IsMifare AndAlso Mid(RecvData, 11, 2) <> Mid(xdata, 11, 2) Then
            ResetRequired = True
        End If
        If Not ResetRequired Then
            DOMCOM1.ShutDownRF = OldShutDownRF
        End If
        DOMCOM1.domcom.Set_EpromAddr(12, -1)
        DOMCOM1.domcom.Set_EpromHexBuf(xdata)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "Q8°", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
        End If

        ' MIFARE extra block. It takes the first byte of S4Hex and characters 3-16 of the old
        ' block. The rest is the object password, zeros or the old tail, depending on the type.
        If IsMifare Then
            Dim cmd As String
            ResultField = "BuzzerActive"
            Condition = WhereDeviceNr(dev.DeviceNr)
            Dim BuzzerActive As Integer = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
            If DbError = True Then Return False

            Select Case DeviceTyp1
                Case "26", "2E", "2F", "48", "29"
                    ' BuzzerActive is read above for every MIFARE type but used only for 28 and
                    ' 42/28.
                    xdata = Mid(S4Hex, 1, 2) & Mid(OldData, 3, 14) & hex0(OBJECT_PWD, 8)
                Case "2D", "6D"
                    xdata = Mid(S4Hex, 1, 2) & Mid(OldData, 3, 14) & StringS("0", 8)
                Case "28"
                    ' Bit 0 of the byte at characters 11-12 is cleared when BuzzerActive is 1 and
                    ' set otherwise, so 05 becomes 04 or stays 05.
                    Dim BuzzerByte As Byte = CByte("&H" & OldData.Substring(10, 2))
                    Dim BuzzerMask As Integer = 1
                    If BuzzerActive = 1 Then
                        BuzzerByte = CByte(BuzzerByte And Not BuzzerMask)
                    Else
                        BuzzerByte = CByte(BuzzerByte Or BuzzerMask)
                    End If
                    Dim NewData As String = OldData.Substring(0, 10) & hex0(BuzzerByte, 2) & OldData.Substring(12, 4)
                    xdata = Mid(S4Hex, 1, 2) & Mid(NewData, 3, 14) & hex0(OBJECT_PWD, 8)
                Case "42"
                    If DeviceTyp2 = "28" Then
                        Dim BuzzerByte As Byte = CByte("&H" & OldData.Substring(10, 2))
                        Dim BuzzerMask As Integer = 1
                        If BuzzerActive = 1 Then
                            BuzzerByte = CByte(BuzzerByte And Not BuzzerMask)
                        Else
                            BuzzerByte = CByte(BuzzerByte Or BuzzerMask)
                        End If
                        Dim NewData As String = OldData.Substring(0, 10) & hex0(BuzzerByte, 2) & OldData.Substring(12, 4)
                        xdata = Mid(S4Hex, 1, 2) & Mid(NewData, 3, 14) & hex0(OBJECT_PWD, 8)
                    Else
                        xdata = Mid(S4Hex, 1, 2) & Mid(OldData, 3, 22)
                    End If
                Case Else
                    xdata = Mid(S4Hex, 1, 2) & Mid(OldData, 3, 22)
            End Select

            ' Sent with O6* only when the block changed. The buffer replaces characters 3-4 of
            ' xdata with 4A.
            If OldData <> xdata Then
                cmd = "O6*"
                DOMCOM1.domcom5e.Set_DataAddr(12, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(xdata.Substring(0, 2) & "4A" & xdata.Substring(4, 20))
                If Send_DomCom(xDevice(dIdx), cmd, -2, 2, RecvData, False) = False Then
                    xDevice(dIdx).OnlineStatus = 1
                    ProgFailed(dIdx) = True
                End If
                If ProgFailed(dIdx) Then
                    Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                End If
            End If

            ' For IoMode 03 the E6* block is read. If the reply has 50 characters and its last
            ' byte is not 01, it is written back via D6* with that byte set to 01.
            If Mid(I4Hex, 1, 2) = "03" Then
                cmd = "E6*"
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
                If Send_DomCom(xDevice(dIdx), cmd, -2, 2, RecvData, False) = False Then
                    xDevice(dIdx).OnlineStatus = 1
                    ProgFailed(dIdx) = True
                End If
                If ProgFailed(dIdx) Then
                    Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                End If
                If RecvData.Length = 50 AndAlso Mid(RecvData, 49, 2) <> "01" Then
                    cmd = "D6*"
                    xdata = Mid(RecvData, 1, 48) & "01"
                    DOMCOM1.domcom5e.Set_DataAddr(25, -1)
                    DOMCOM1.domcom5e.Set_DataHexBuf(xdata)
                    If Send_DomCom(xDevice(dIdx), cmd, -2, 2, RecvData, False) = False Then
                        xDevice(dIdx).OnlineStatus = 1
                        ProgFailed(dIdx) = True
                    End If
                    If ProgFailed(dIdx) Then
                        Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                    End If
                End If
            End If

            DOMCOM1.domcom5e.Set_DataAddr(0, -1)
            cmd = "N6*"
            If Send_DomCom(xDevice(dIdx), cmd, -2, 2, RecvData, False) = False Then
                xDevice(dIdx).OnlineStatus = 1
                ProgFailed(dIdx) = True
            End If
            If ProgFailed(dIdx) Then
                Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            End If

            ' The timing block has 24 characters: five 4-character times and two bytes. The values
            ' split from the reply are overwritten with defaults, so only IoMode and the database
            ' decide the content. The block is sent with M6* only when it differs from the reply.
            If RecvData.Length = 24 Then
                Dim Time1 As String = Mid(RecvData, 1, 4)
                Dim Time2 As String = Mid(RecvData, 5, 4)
                Dim Time3 As String = Mid(RecvData, 9, 4)
                Dim Time4 As String = Mid(RecvData, 13, 4)
                Dim Time5 As String = Mid(RecvData, 17, 4)
                Dim Val6 As String = Mid(RecvData, 21, 2)
                Dim Val7 As String = Mid(RecvData, 23, 2)
                Time1 = "0A00"
                Time2 = "0A00"
                Time3 = "1400"
                Time4 = "1400"
                Time5 = "1400"
                Val6 = "04"
                Val7 = "08"
                Dim IoMode As Integer = valHexStrI(Mid(I4Hex, 1, 2))
                Dim IoSubMode As Integer = valHexStrI(Mid(I4Hex, 7, 2))
                ' Mode 1 puts the high byte of DX_S6 into Time5, and mode 5 with submode 0 puts
                ' its low byte into Time3. Mode 5 with another submode zeroes Time3. Mode 7 splits
                ' DX_S7 into Val6 and Val7 and maps 00 to FF. Zero database values fall back to
                ' 5140 or 1032.
                Select Case IoMode
                    Case 1
                        ResultField = "DX_S6"
                        Condition = WhereDeviceNr(DeviceNr)
                        ResultValue = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
                        If DbError = True Then Return False
                        If ResultValue = 0 Then ResultValue = 5140
                        Time5 = Mid(hex0(ResultValue, 4), 1, 2) & "00"
                    Case 5
                        If IoSubMode <> 0 Then
                            Time3 = "0000"
                        Else
                            ResultField = "DX_S6"
                            Condition = WhereDeviceNr(DeviceNr)
                            ResultValue = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
                            If DbError = True Then Return False
                            If ResultValue = 0 Then ResultValue = 5140
                            Time3 = Mid(hex0(ResultValue, 4), 3, 2) & "00"
                        End If
                    Case 7
                        ResultField = "DX_S7"
                        Condition = WhereDeviceNr(dev.DeviceNr)
                        ResultValue = Get_Result("quadalin.Devices", ResultField, Condition, DbError)
                        If DbError = True Then Return False
                        If ResultValue = 0 Then ResultValue = 1032
                        Dim S7Hex As String = hex0(ResultValue, 4)
                        Val6 = Mid(S7Hex, 1, 2)
                        Val7 = Mid(S7Hex, 3, 2)
                        If Val6 = "00" Then Val6 = "FF"
                        If Val7 = "00" Then Val7 = "FF"
                End Select
                xdata = Time1 & Time2 & Time3 & Time4 & Time5 & Val6 & Val7
                If xdata <> RecvData Then
                    cmd = "M6*"
                    DOMCOM1.domcom5e.Set_DataAddr(12, -1)
                    DOMCOM1.domcom5e.Set_DataHexBuf(xdata)
                    If Send_DomCom(xDevice(dIdx), cmd, -2, 2, RecvData, False) = False Then
                        xDevice(dIdx).OnlineStatus = 1
                        ProgFailed(dIdx) = True
                    End If
                    If ProgFailed(dIdx) Then
                        Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                    End If
                End If
            End If

            ' Special card 01 is set on each MIFARE reader, and card 08 only for subtypes 48, 28
            ' and 53.
            If MIFARE1.SetDevice_SpecialCard_01(dIdx) = False Then
                xDevice(dIdx).OnlineStatus = 1
                ProgFailed(dIdx) = True
                Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            End If
            If DeviceTyp2 = "48" OrElse DeviceTyp2 = "28" OrElse DeviceTyp2 = "53" Then
                If MIFARE1.SetDevice_SpecialCard_08(dIdx) = False Then
                    xDevice(dIdx).OnlineStatus = 1
                    ProgFailed(dIdx) = True
                    Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                End If
            End If
        End If

        ' Type 47 gets the UTC timezone block at address 32. If the timezone info cannot be built,
        ' the step is skipped without an error.
        If IsTyp47 Then
            Dim TzData As String = MIFARE1.Get_UTC_TimezoneInfo(TzError)
            If Not TzError Then
                DOMCOM1.domcom.Set_EpromAddr(32, -1)
                DOMCOM1.domcom.Set_EpromHexBuf(TzData)
                xDevice(dIdx).OnlineStatus = -3
                progdev(1, "68°", -1)
                If ProgFailed(dIdx) Then
                    Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                End If
                Dim TzSetDate As String = Get_DeviceFieldX(DeviceNr, "DX_T2", DbError)
                If DbError = True Then Return False
                If TzSetDate = "" Then
                    Dim NowStr As String = DateToDateTimeDB(Now)
                    ' DX_T2 records only the first successful timezone write; later writes keep
                    ' the stored value.
                    If UpdateX_DeviceFeldX(DeviceNr, "DX_T2", NowStr, True) = False Then
                        DbError = True
                        Return False
                    End If
                End If
            End If
        End If

        ' Only type 2E takes this step, using the description row with Eingang -123.
        If HasInputDesc Then
            Condition = WhereDeviceNr(DeviceNr) & " and Eingang=-123"
            ResultField = "Beschreibung"
            Dim InputDesc As String = Get_Field("quadalin.IO_Device_InputDesc", ResultField, Condition, DbError)
            If DbError = True Then Return False
            ' A missing or wrongly sized description is replaced by the 6-character default before
            ' being written to address 3.
            If Len(InputDesc) <> 6 Then InputDesc = "001732"
            DOMCOM1.domcom.Set_EpromAddr(3, -1)
            DOMCOM1.domcom.Set_EpromHexBuf(InputDesc)
            xDevice(dIdx).OnlineStatus = -3
            progdev(1, "3³", -1)
            If ProgFailed(dIdx) Then
                Return Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            End If
        End If

        ' Reset command X. A failure here is not reported: ProgFailed is cleared, OnlineStatus is
        ' set to -1 and the function still returns True.
        If ResetRequired Then
            DOMCOM1.domcom.Set_EpromAddr(0, -1)
            xDevice(dIdx).OnlineStatus = -3
            progdev(1, "X", -1)
            If ProgFailed(dIdx) Then
                ProgFailed(dIdx) = False
                xDevice(dIdx).OnlineStatus = -1
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Marks a blacklist entry as deinitialised, but only in intelligent mode and only when erDatum
    ''' is not older than the entry's last change. A stale event therefore cannot overwrite newer
    ''' blacklist state. Outside intelligent mode, a missing entry and a skipped update all return
    ''' True. False means a database or update failure.
    ''' </summary>
    Public Function DeInit_StammBlacklisted(ByVal tTypSNr10 As String, ByVal DeInitFlag As Integer, ByVal erDatum As String, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim tbl As String
        Dim ResultField As String
        Dim Condition As String
        Dim LastChange As String
        Dim cmdstr As String
        Dim dLastChange As Double
        Dim DbError As Boolean
        Dim initiated As Boolean

        If Not PRO_TRSMODE_INTELLIGENT Then Return True

        tbl = "quadalin.Stamm_Blacklist"
        ResultField = "LetzteAenderung_am"
        Condition = "where TransponderTypSNr=" & AddHk(tTypSNr10)
        LastChange = Get_Field(tbl, ResultField, Condition, DbError)
        If DbError = True Then Return False
        ' No row or no change time means there is nothing to update.
        If LastChange = "" Then Return True

        Dim dErDatum As Double = DateTimeDbToDouble(erDatum)
        dLastChange = DateTimeDbToDouble(LastChange)
        ' The comparison uses yyyyMMddHHmm numbers, so an event in the same minute as the last
        ' change still updates.
        If dErDatum < dLastChange Then Return True

        ' BL_TS takes the event time converted by Convert_DateTime, and DeInitialisiert takes the
        ' flag as given.
        Dim SetStr As String = "DeInitialisiert=" & DeInitFlag
        SetStr = SetStr & ",BL_TS=" & Convert_DateTime(erDatum)
        cmdstr = using2S("update # set # ", tbl, SetStr) & Condition
        If SQL_ExecUpdateStatement(tbl, "", cmdstr, 0, initiated, "", -1, DoCommit) = True Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends G8° to subtypes 22, 47, 4B and 4F when ShutDownRF_Ok is set, clearing the ShutDownRF
    ''' request first. All other subtypes are left alone.
    ''' </summary>
    Public Sub PRO_ShutDownRF(ByVal dIdx As Integer)
        Dim i As Integer

        If DOMCOM1.ShutDownRF_Ok Then
            Select Case xDevice(dIdx).DeviceTyp2.Value
                Case "22", "47", "4B", "4F"
                    i = dIdx
                Case Else
                    Exit Sub
            End Select
            DOMCOM1.ShutDownRF = False
            xDevice(i).OnlineStatus = -3
            progdev(1, "G8°", -1)
        End If
    End Sub

    ''' <summary>
    ''' Loads index keys into readers of types 22, 36, 47, 4B and 4F. It sends F8°, then reads the
    ''' device's unlocked rights of transponder type 0C with ST_S2 &gt;= 0, ordered by ST_S2. These
    ''' are loaded as keys for key-buffer device 1 and sent in blocks of 20 with M°.
    ''' </summary>
    Public Sub PRO_IndexProg(ByVal dIdx As Integer)
        Dim xarray(,) As String
        Dim ResultFields As String
        Dim Condition As String
        Dim OrderBy As String
        Dim LeserName As String
        Dim TypList As String
        Dim i As Integer
        Dim k As Integer
        Dim xrows As Integer
        Dim xcols As Integer
        Dim RowsRead As Integer
        Dim BlockSize As Integer
        Dim KeyNr As Integer
        Dim sBytes As Integer
        Dim STI1 As Integer
        Dim ZeitzonenNr As Byte
        Dim DbError As Boolean
        Dim MoreRows As Boolean
        Dim ReadAborted As Boolean

        Select Case xDevice(dIdx).DeviceTyp1.Value
            Case "22", "36", "47", "4B", "4F"
                i = dIdx
            Case Else
                Exit Sub
        End Select

        LeserName = LeserNameX50(xDevice(i))
        My.Forms.onlineF.AddToText(using1S(lg(283), LeserName), 9, False, False)
        xDevice(i).OnlineStatus = -3
        progdev(1, "F8°", -1)
        If ProgFailed(i) Then Exit Sub

        My.Forms.onlineF.AddToText(using1S(lg(284), LeserName), 9, False, False)
        Condition = WhereDeviceNr(xDevice(i).DeviceNr)
        ' The count covers all of the device's rights without the filters below, so it is at least
        ' the number of rows the filtered read returns.
        xrows = Get_Count("quadalin.Device_Rechte", Condition, 1, DbError)
        If DbError = True Then Exit Sub

        ResultFields = "Transpondertyp,ST_S2,ZeitzonenNr,ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
        Condition = Condition & " and (ST_S2 >= 0)"
        Condition = Condition & " and gesperrt=0"
        TypList = AddHk("0C")
        Condition = Condition & using1S(" and TransponderTyp in (#)", TypList)
        xcols = 8
        OrderBy = "order by ST_S2"
        ' Rows and columns are 1-based. Column 2 is ST_S2, used as key number, column 3 the time
        ' zone, column 7 sBytes as hex and column 8 ST_I1.
        ReDim xarray(xrows, xcols)
        If ReadXRowsXFields("quadalin.VDevice_Rechte", ResultFields, Condition, OrderBy, xcols, xrows, xarray, IGNORE_ROWNOTFOUND, MoreRows, RowsRead, ReadAborted, 0) = False Then
            Erase xarray
            Exit Sub
        End If
        If RowsRead < 1 Then
            Erase xarray
            Exit Sub
        End If

        DOMCOM1.domcom.DeviceCount = 1
        DOMCOM1.domcom.KeyCount = RowsRead
        DOMCOM1.domcom.Set_DevKeyCntBuf(1, RowsRead)
        ' Each key is stored with 255 in the third argument of Set_KeyBuf and Set_KeyBuf_OEM, and
        ' in ST_S2 order.
        For k = 1 To RowsRead
            KeyNr = valI(xarray(k, 2))
            ZeitzonenNr = valB(xarray(k, 3))
            sBytes = valHexStrI(xarray(k, 7))
            STI1 = valI(xarray(k, 8))
            DOMCOM1.domcom.Set_KeyBuf(1, k, 255, KeyNr, ZeitzonenNr)
            DOMCOM1.domcom.Set_KeyBuf_OEM(1, k, 255, 0, 0, sBytes, STI1)
        Next
        Erase xarray

        BlockSize = 20
        ' Ceiling division: CInt(True) is -1, so Math.Abs adds 1 for a partial block. 45 rows give
        ' 2 + 1 = 3 blocks, and 40 rows give 2.
        Dim Blocks As Integer = RowsRead \ BlockSize + Math.Abs(CInt(RowsRead Mod BlockSize <> 0))
        DOMCOM1.domcom.KeyDevice = 1
        xDevice(i).OnlineStatus = -3
        progdev(Blocks, "M°", -1)
    End Sub

    ''' <summary>
    ''' Loads the active blacklist (not deinitialised, Prog_Gueltig_bis still in the future) into
    ''' readers of types 22, 36, 47, 4B and 4F. It sends W° first, caps the list at the reader's
    ''' free capacity, sorts the entries and sends them in blocks of 20 with V°.
    ''' </summary>
    Public Sub PRO_BlacklistProg(ByVal dIdx As Integer)
        Dim xarray(,) As String
        Dim IndexArray() As Integer
        Dim ResultField As String
        Dim tbl As String
        Dim Condition As String
        Dim OrderBy As String
        Dim TypHex As String
        Dim LeserName As String
        Dim Reserved As String
        Dim i As Integer
        Dim k As Integer
        Dim s As Integer
        Dim xrows As Integer
        Dim xcols As Integer
        Dim RowsRead As Integer
        Dim BlockSize As Integer
        Dim ReservedCnt As Integer
        Dim Overflow As Integer
        Dim MaxKeys As Integer
        Dim SNr As Integer
        Dim TrsTyp As Byte
        Dim ZZ As Byte
        Dim DbError As Boolean
        Dim MoreRows As Boolean
        Dim ReadAborted As Boolean

        ' MIFARE types go to PRO_ELS_TW_BlacklistProg instead. Only the first list is handled
        ' here.
        Select Case xDevice(dIdx).DeviceTyp1.Value
            Case "22", "36", "47", "4B", "4F"
                i = dIdx
            Case "26", "48", "28", "2E", "2F"
                PRO_ELS_TW_BlacklistProg(dIdx)
                Exit Sub
            Case Else
                Exit Sub
        End Select

        LeserName = LeserNameX50(xDevice(i))
        My.Forms.onlineF.AddToText(using1S(lg(285), LeserName), 9, False, False)
        xDevice(i).OnlineStatus = -3
        progdev(1, "W°", -1)
        If ProgFailed(i) Then Exit Sub

        ' The reserve comes from the ini file and is clamped to 30..600, with 200 when unset. The
        ' key capacity is 2600 minus the reserve, so a reserve of 200 leaves 2400.
        Reserved = SearchIniString(ELS5_Inifile, "Settings", "Blacklist_Reserved", "")
        If Reserved = "" Then
            ReservedCnt = 200
        Else
            ReservedCnt = valI(Reserved)
            ReservedCnt = MaxI(30, ReservedCnt)
            ReservedCnt = MinI(600, ReservedCnt)
        End If
        MaxKeys = 2600 - ReservedCnt

        My.Forms.onlineF.AddToText(using1S(lg(286), LeserName), 9, False, False)
        tbl = "quadalin.Stamm_Blacklist"
        Condition = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
        xrows = Get_Count(tbl, Condition, 1, DbError)
        If DbError = True Then Exit Sub

        ' Excess entries are dropped by reading only MaxKeys rows with the newest change first, so
        ' the oldest entries fall off.
        If xrows > MaxKeys Then
            Overflow = xrows - MaxKeys
            xrows = MaxKeys
        End If
        ResultField = "TransponderTypSNr"
        OrderBy = "order by LetzteAenderung_am DESC"
        xcols = 1
        ReDim xarray(xrows, xcols)
        If ReadXRowsXFields(tbl, ResultField, Condition, OrderBy, xcols, xrows, xarray, IGNORE_ROWNOTFOUND, MoreRows, RowsRead, ReadAborted, 0) = False Then
            Erase xarray
            Exit Sub
        End If
        If RowsRead < 1 Then
            Erase xarray
            Exit Sub
        End If

        ' On overflow the change time of the oldest kept entry, the last row read, is logged. When
        ' the ini had no reserve, 200 is written back to it.
        If Overflow > 0 Then
            ResultField = "LetzteAenderung_am"
            Condition = "where TransponderTypSNr=" & AddHk(xarray(RowsRead, 1))
            Dim LastChange As String = Get_Field(tbl, ResultField, Condition, DbError)
            If DbError = True Then
                Erase xarray
                Exit Sub
            End If
            WriteDebugFile(using1I(lg(287), MaxKeys + Overflow) & vbCrLf & using2I(lg(288), ReservedCnt, MaxKeys) & vbCrLf & using1S(lg(289), DateTimeDbToGr(LastChange, False)))
            If Reserved = "" Then
                WriteIniString(ELS5_Inifile, "Settings", "Blacklist_Reserved", CStr(ReservedCnt))
            End If
        End If

        ' Entries go out in ascending TransponderTypSNr order through IndexArray, not in read
        ' order.
        ReDim IndexArray(RowsRead)
        SortStringArray(1, RowsRead, xarray, IndexArray, False)
        ' The device index i serves as key-buffer device here, while PRO_IndexProg uses 1.
        DOMCOM1.domcom.DeviceCount = i
        DOMCOM1.domcom.KeyCount = RowsRead
        ZZ = 0
        DOMCOM1.domcom.Set_DevKeyCntBuf(i, RowsRead)
        For k = 1 To RowsRead
            s = IndexArray(k)
            ' Each value has two hex characters of transponder type followed by eight hex
            ' characters of serial number. Every key gets time zone 0.
            TypHex = Mid(xarray(s, 1), 1, 2)
            Dim SNrHex As String = Mid(xarray(s, 1), 3, 8)
            TrsTyp = valHexStrB(TypHex)
            SNr = valHexStrI(SNrHex)
            DOMCOM1.domcom.Set_KeyBuf(i, k, TrsTyp, SNr, ZZ)
        Next
        Erase xarray

        BlockSize = 20
        Dim Blocks As Integer = RowsRead \ BlockSize + Math.Abs(CInt(RowsRead Mod BlockSize <> 0))
        xDevice(i).OnlineStatus = -3
        progdev(Blocks, "V°", -1)
    End Sub

    ''' <summary>
    ''' MIFARE variant of the blacklist load, chosen by DeviceTyp2. It sends no W° and reserves no
    ''' capacity. It sends at most 2700 entries sorted by TransponderTypSNr, in blocks of 10 with
    ''' V°. Subtypes outside the list are ignored.
    ''' </summary>
    Private Sub PRO_ELS_TW_BlacklistProg(ByVal dIdx As Integer)
        Dim dev As CONFIG.DeviceType
        Dim xarray(,) As String
        Dim IndexArray() As Integer
        Dim ResultField As String
        Dim tbl As String
        Dim Condition As String
        Dim OrderBy As String
        Dim TypHex As String
        Dim LeserName As String
        Dim SNr As Long
        Dim i As Integer
        Dim k As Integer
        Dim s As Integer
        Dim xrows As Integer
        Dim xcols As Integer
        Dim RowsRead As Integer
        Dim BlockSize As Integer
        Dim DbError As Boolean
        Dim MoreRows As Boolean
        Dim ReadAborted As Boolean
        Dim TrsTyp As Byte
        Dim ZZ As Byte

        Select Case xDevice(dIdx).DeviceTyp2.Value
            Case "26", "2E", "2F", "48", "28"
                i = dIdx
                dev = xDevice(i)
                LeserName = LeserNameX50(dev)
                My.Forms.onlineF.AddToText(using1S(lg(286), LeserName), 9, False, False)

                tbl = "quadalin.Stamm_Blacklist"
                Condition = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
                xrows = Get_Count(tbl, Condition, 1, DbError)
                If DbError = True Then Exit Sub

                ResultField = "TransponderTypSNr"
                OrderBy = "order by LetzteAenderung_am DESC"
                xcols = 1
                ReDim xarray(xrows, xcols)
                If ReadXRowsXFields(tbl, ResultField, Condition, OrderBy, xcols, xrows, xarray, IGNORE_ROWNOTFOUND, MoreRows, RowsRead, ReadAborted, 0) = False Then
                    Erase xarray
                    Exit Sub
                End If
                If RowsRead < 1 Then
                    Erase xarray
                    Exit Sub
                End If
                ' The cut happens before sorting, so only the 2700 newest entries are kept and
                ' sorted.
                If RowsRead > 2700 Then RowsRead = 2700

                MIFARE1.DeviceCount = i
                MIFARE1.KeyCount = RowsRead
                ReDim IndexArray(RowsRead)
                SortStringArray(1, RowsRead, xarray, IndexArray, False)
                ZZ = 0
                MIFARE1.Set_DevKeyCntBuf(i, RowsRead)
                For k = 1 To RowsRead
                    s = IndexArray(k)
                    TypHex = Mid(xarray(s, 1), 1, 2)
                    ' The 8-character serial is padded with six zeros to 14 hex characters and
                    ' parsed as a Long for the MIFARE key buffer.
                    Dim SNrHex As String = Mid(xarray(s, 1), 3, 8) & StringS("0", 6)
                    TrsTyp = valHexStrB(TypHex)
                    SNr = MIFARE1.valHexStrL(SNrHex)
                    MIFARE1.Set_KeyBuf(i, k, TrsTyp, SNr, ZZ)
                    ' Every entry gets the same fixed extension values through Set_KeyBuf_EXT.
                    MIFARE1.Set_KeyBuf_EXT(i, k, 0, 101002345, 101002350, 0, 0, True)
                Next
                Erase xarray

                BlockSize = 10
                Dim Blocks As Integer = RowsRead \ BlockSize + Math.Abs(CInt(RowsRead Mod BlockSize <> 0))
                xDevice(i).OnlineStatus = -3
                progdev(Blocks, "V°", -1)
        End Select
    End Sub

    ''' <summary>
    ''' Writes mode byte 01 to address 1 with J8³. It then writes 00, PTG_CUSTOM_DATA and eighteen F
    ''' to address 12 with M8³.
    ''' </summary>
    Public Function Config_ACM3C(ByVal dIdx As Integer) As Boolean
        Dim msg As String
        Dim LeserName As String = LeserNameX50(xDevice(dIdx))
        Dim EpromData As String

        ' Types other than 3C count as done without being programmed.
        If xDevice(dIdx).DeviceTyp1.Value <> "3C" Then Return True

        msg = using1S(lg(181), LeserName)
        My.Forms.onlineF.AddToText(msg, 9, False, False)
        DOMCOM1.domcom.Set_EpromAddr(1, -1)
        DOMCOM1.domcom.Set_EpromHexBuf(hex0(1, 2))
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "J8³", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
        End If

        EpromData = "00" & PTG_ACM_RDR.PTG_CUSTOM_DATA & StringS(UCase("f"), 18)
        DOMCOM1.domcom.Set_EpromAddr(12, -1)
        DOMCOM1.domcom.Set_EpromHexBuf(EpromData)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "M8³", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Configures types 36, 3E, 3F and 42 with subtype 36, using the same mode-byte and address-12
    ''' pair as Config_PRO_IO with J8³ and M8³. Intelligent 3E and 3F also get an input description.
    ''' All other types return True untouched.
    ''' </summary>
    Public Function Config_ACM3(ByVal dIdx As Integer) As Boolean
        Dim msg As String
        Dim LeserName As String
        Dim EpromData As String
        Dim ResultField As String
        Dim Condition As String
        Dim IsTyp3E As Boolean
        Dim IsTyp3F As Boolean
        Dim DbError As Boolean
        Dim UseTrsMode As Boolean = True

        LeserName = LeserNameX50(xDevice(dIdx))
        Select Case xDevice(dIdx).DeviceTyp1.Value
            Case "36"
            Case "3E"
                IsTyp3E = True
            Case "3F"
                IsTyp3F = True
            Case "42"
                If xDevice(dIdx).DeviceTyp2.Value = "36" Then
                    UseTrsMode = False
                Else
                    Return True
                End If
            Case Else
                Return True
        End Select

        msg = using1S(lg(181), LeserName)
        My.Forms.onlineF.AddToText(msg, 9, False, False)
        DOMCOM1.domcom.Set_EpromAddr(1, -1)
        If PRO_TRSMODE_INDIZIERT And UseTrsMode Then
            EpromData = str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10) & hex0(OBJECT_PWD, 8)
            DOMCOM1.domcom.Set_EpromHexBuf(hex0(1, 2))
        ElseIf PRO_TRSMODE_INTELLIGENT And UseTrsMode Then
            ' In intelligent mode, 3E and 3F use mode 00 with F in place of device and group. Only
            ' the other types are given a group.
            If IsTyp3E Or IsTyp3F Then
                EpromData = str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & hex0(OBJECT_PWD, 8)
                DOMCOM1.domcom.Set_EpromHexBuf(hex0(0, 2))
            Else
                Dim GroupID As Integer = PRO_GetGroupID(xDevice(dIdx).DeviceNr, DbError)
                If DbError = True Then Return False
                Dim GroupHex As String = hex0(GroupID - 1, 4)
                EpromData = str0(ANLAGEN_NR, 6) & str0(xDevice(dIdx).DeviceNr, 6) & GroupHex & hex0(OBJECT_PWD, 8)
                DOMCOM1.domcom.Set_EpromHexBuf(hex0(2, 2))
            End If
        Else
            EpromData = StringS(UCase("f"), 24)
            DOMCOM1.domcom.Set_EpromHexBuf(hex0(0, 2))
        End If
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "J8³", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
        End If

        DOMCOM1.domcom.Set_EpromAddr(12, -1)
        DOMCOM1.domcom.Set_EpromHexBuf(EpromData)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "M8³", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
        End If

        ' The test reads Not intelligent OrElse (neither 3E nor 3F). Only intelligent 3E/3F go on
        ' to the input description.
        If Not PRO_TRSMODE_INTELLIGENT OrElse Not IsTyp3E AndAlso Not IsTyp3F Then Return True

        Condition = WhereDeviceNr(xDevice(dIdx).DeviceNr) & " and Eingang=-123"
        ResultField = "Beschreibung"
        ' 3E takes 6 characters at address 3, and 3F takes 40 characters at address 20. A stored
        ' value of the wrong length is replaced by the default.
        If IsTyp3E Then
            Dim InputDesc As String = Get_Field("quadalin.IO_Device_InputDesc", ResultField, Condition, DbError)
            If DbError = True Then Return False
            If Len(InputDesc) <> 6 Then InputDesc = "001732"
            DOMCOM1.domcom.Set_EpromAddr(3, -1)
            DOMCOM1.domcom.Set_EpromHexBuf(InputDesc)
        Else
            Dim InputDesc As String = Get_Field("quadalin.IO_Device_InputDesc", ResultField, Condition, DbError)
            If DbError = True Then Return False
            If Len(InputDesc) <> 40 Then InputDesc = "0017320100173201001732010017320100173201"
            DOMCOM1.domcom.Set_EpromAddr(20, -1)
            DOMCOM1.domcom.Set_EpromHexBuf(InputDesc)
        End If
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "3³", -1)
        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the event-log flag of an online reader with 4³. It mirrors the flag into character 16
    ''' of SP_EreigLogs in the database and element 15 of the in-memory array. Reply 01 stores F and
    ''' 02 stores 0. Any other reply stores 1, but only when the in-memory value was not already 1.
    ''' done tells the caller that a row was written; a failed send sets OnlineStatus to 1.
    ''' </summary>
    Public Sub Read_EventStat_Idx(ByVal dIdx As Integer, ByRef done As Boolean, ByRef DbError As Boolean)
        Dim initiated As Boolean
        Dim DevVersion As String
        Dim RecvData As String = ""
        Dim i As Integer = dIdx

        If xDevice(i).OnlineStatus <> -1 Then Exit Sub

        DevVersion = xDevice(i).DeviceVersion
        ' The version number comes from characters 2 and 4 of DeviceVersion, so "V3.4" gives 34.
        ' The first subtype list needs no minimum, 36/3C/3E/3F need 34 and the rest need 21.
        Dim VersionNr As Integer = valI(Mid(DevVersion, 2, 1) & Mid(DevVersion, 4, 1))
        Select Case xDevice(i).DeviceTyp2.Value
            Case "22", "26", "2E", "2F", "48", "28", "50", "53", "58", "5C", "62", "71"
            Case "36", "3C", "3E", "3F"
                If VersionNr < 34 Then Exit Sub
            Case Else
                If VersionNr < 21 Then Exit Sub
        End Select

        DOMCOM1.domcom.Set_EpromAddr(0, -1)
        If Send_DomCom(xDevice(i), "4³", -1, 2, RecvData, False) Then
            Dim Flag As String
            Dim Changed As Boolean
            Dim DoUpdate As Boolean
            Select Case RecvData
                Case "01"
                    Changed = (xDevice(i).SP_EreigLogs(15) = 1)
                    DoUpdate = True
                    Flag = UCase("f")
                Case "02"
                    Changed = (xDevice(i).SP_EreigLogs(15) <> 0)
                    DoUpdate = True
                    Flag = "0"
                Case Else
                    Changed = Not (xDevice(i).SP_EreigLogs(15) = 1)
                    DoUpdate = False
                    Flag = "1"
            End Select
            If DoUpdate OrElse Changed Then
                Dim ResultField As String = "SP_EreigLogs"
                Dim Condition As String = WhereDeviceNr(xDevice(i).DeviceNr)
                Dim EreigLogs As String = Get_Field("quadalin.Devices", ResultField, Condition, DbError)
                ' The row is written only when the database value has the expected 16 characters
                ' and either the state changed or the stored character differs.
                If Not DbError AndAlso Len(EreigLogs) = 16 AndAlso (Changed OrElse Mid(EreigLogs, 16, 1) <> Flag) Then
                    Mid(EreigLogs, 16, 1) = Flag
                    Dim cmdstr As String = using2S("update # set SP_EreigLogs='#' ", "quadalin.Devices", EreigLogs) & Condition
                    If SQL_ExecUpdateStatement(TBL_LESER, "", cmdstr, 0, initiated, "", -1, False) = False Then
                        DbError = True
                        Exit Sub
                    End If
                    ' The in-memory element becomes 1 only for flag "1"; flags F and 0 both leave
                    ' it at 0.
                    If Flag = "1" Then
                        xDevice(i).SP_EreigLogs(15) = 1
                    Else
                        xDevice(i).SP_EreigLogs(15) = 0
                    End If
                    done = True
                    Exit Sub
                End If
            End If
        Else
            xDevice(i).OnlineStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Reads battery warn stage and capacity from an online reader whose first status byte is FF,
    ''' meaning not yet read since ClearProBatteryStatusFlag reset it. The result is packed into
    ''' that byte and saved with Set_TuerStat. done is set on success, and a failed send sets
    ''' OnlineStatus to 1.
    ''' </summary>
    Public Sub Read_BatteryStat_Idx(ByVal dIdx As Integer, ByRef done As Boolean, ByRef DbError As Boolean)
        Dim TuerStat As String
        Dim RecvData As String = ""
        Dim i As Integer = dIdx
        Dim ok As Boolean
        Dim IsMifare As Boolean
        Dim StatHi As String
        Dim HexData As String
        Dim WarnStage As Integer
        Dim Capacity As Integer

        If xDevice(i).OnlineStatus <> -1 Then Exit Sub

        IsMifare = MIFARE1.IsMifareDevice(xDevice(i).DeviceTyp2.Value)
        TuerStat = xDevice(i).TuerStatus
        ' An empty or ---- status counts as FFFF, so such readers are read as well.
        If TuerStat = "" OrElse TuerStat = "----" Then TuerStat = "FFFF"
        StatHi = Left(TuerStat, 2)
        If StatHi <> "FF" Then Exit Sub

        ' MIFARE readers are asked with Q6* and a one-byte data buffer and decoded by
        ' GetBatterieMFData. The others use S8°, with warn stage and capacity in the first two
        ' reply bytes.
        If IsMifare Then
            HexData = hex0(1, 2)
            DOMCOM1.domcom5e.Set_DataAddr(1, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(HexData)
            ok = Send_DomCom(xDevice(i), "Q6*", -2, 2, RecvData, False)
        Else
            ok = Send_DomCom(xDevice(i), "S8°", 1, 2, RecvData, False)
        End If

        If ok Then
            If IsMifare Then
                MIFARE1.GetBatterieMFData(xDevice(i), RecvData, WarnStage, Capacity)
            Else
                WarnStage = valHexStrI(Mid(RecvData, 1, 2))
                Capacity = valHexStrI(Mid(RecvData, 3, 2))
            End If
            ' Packs the warn stage into the top two bits and the capacity, scaled from 0-100 to
            ' 0-63, into the low six. Stage 1 with 80 % gives 64 Or 50 = 114, written as the first
            ' status byte.
            Dim WsBits As Integer = WarnStage * 64
            Dim CapBits As Integer = Capacity * 63 \ 100
            Dim StatByte As Integer = (WsBits And 192) Or (CapBits And 63)
            Mid(TuerStat, 1, 2) = hex0(StatByte, 2)
            If Set_TuerStat(xDevice(i).DeviceNr, AddHk(TuerStat), False) Then
                done = True
            Else
                DbError = True
                Exit Sub
            End If
            xDevice(i).TuerStatus = TuerStat

            ' Non-MIFARE readers also log the result. Debug mode logs the raw values; otherwise
            ' stage 0 gets an OK line and any other stage a warning line.
            If Not IsMifare Then
                Dim msg As String = LeserNameX(xDevice(i)) & " - "
                If DebugOn Then
                    msg = msg & "WS=" & WarnStage & " | Cap.=" & Capacity & "%"
                    My.Forms.onlineF.AddToText(msg, 9, False, False)
                    Exit Sub
                End If
                If WarnStage = 0 Then
                    msg = msg & lg(431) & ": " & lg(194)
                    My.Forms.onlineF.AddToText(msg, 9, False, False)
                    Exit Sub
                End If
                msg = msg & using1I(lg(486), WarnStage)
                My.Forms.onlineF.AddToText(msg, 4, False, False)
            End If
        Else
            xDevice(i).OnlineStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Sweeps all active devices. Subtypes 48 and 28 are read only in debug mode, the other listed
    ''' subtypes always. The first database error stops the sweep and rolls back. Otherwise the
    ''' status updates are committed together when any was made, and a failed commit also rolls back
    ''' and returns False.
    ''' </summary>
    Public Function Read_BatteryStat_All() As Boolean
        Dim done As Boolean
        Dim DbError As Boolean
        Dim i As Integer

        ' Nothing is read while no devices are active or modem programming runs.
        If ActiveDevices = 0 OrElse ModemProgIsActive Then Return True

        For i = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp2.Value
                Case "48", "28"
                    If DebugOn Then
                        Read_BatteryStat_Idx(i, done, DbError)
                        If DbError Then Exit For
                    End If
                Case "22", "47", "4B", "4F", "50", "53", "58", "5C", "71"
                    Read_BatteryStat_Idx(i, done, DbError)
                    If DbError Then Exit For
            End Select
            If CancelProgram Then Exit For
        Next

        If DbError Then
            Rollback()
            Return False
        ElseIf done AndAlso Not Commit() Then
            Rollback()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks an HH:mm string with hours 0-23 and minutes 0-59 and rewrites t5 in place with
    ''' two-digit fields. A wrong length or a missing colon fails.
    ''' </summary>
    Private Function TimeCheck5(ByRef t5 As String) As Boolean
        Dim hh As Integer
        Dim mm As Integer

        If Len(t5) <> 5 OrElse Mid(t5, 3, 1) <> ":" Then Return False
        hh = valI(Mid(t5, 1, 2))
        If hh < 0 OrElse hh > 23 Then Return False
        mm = valI(Mid(t5, 4, 2))
        If mm < 0 OrElse mm > 59 Then Return False
        t5 = str0(hh, 2) & ":" & str0(mm, 2)
        Return True
    End Function

    ''' <summary>
    ''' Sets ProBatteryCheckTime from the ini file, replacing a missing or invalid value with a
    ''' line-specific default that is written back.
    ''' </summary>
    Public Sub SetProBatteryCheckTime()
        Dim t5 As String = SearchIniString(LINE_Inifile, "Settings", "ProBatteryCheckTime", "")

        If Not TimeCheck5(t5) Then
            ' Lines get times between 04:20 and 05:50 by line number: xLineNr 3 gives (3-1) Mod 16
            ' = 2 and 04:30, and xLineNr 17 wraps to 0 and 04:20.
            Select Case (xLineNr - 1) Mod 16
                Case 1
                    t5 = "04:25"
                Case 2
                    t5 = "04:30"
                Case 3
                    t5 = "04:35"
                Case 4
                    t5 = "04:40"
                Case 5
                    t5 = "04:50"
                Case 6
                    t5 = "04:55"
                Case 7
                    t5 = "05:00"
                Case 8
                    t5 = "05:05"
                Case 9
                    t5 = "05:10"
                Case 10
                    t5 = "05:20"
                Case 11
                    t5 = "05:25"
                Case 12
                    t5 = "05:30"
                Case 13
                    t5 = "05:35"
                Case 14
                    t5 = "05:40"
                Case 15
                    t5 = "05:50"
                Case Else
                    t5 = "04:20"
            End Select
            WriteIniString(LINE_Inifile, "Settings", "ProBatteryCheckTime", AddChr34(t5))
        End If
        ProBatteryCheckTime = t5
    End Sub

    ''' <summary>
    ''' Marks the battery status as due by setting the first status byte to FF for the listed
    ''' subtypes, which makes Read_BatteryStat_Idx read them again. Empty or ---- statuses are left
    ''' as they are.
    ''' </summary>
    Public Sub ClearProBatteryStatusFlag()
        Dim i As Integer

        For i = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp2.Value
                Case "22", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "71"
                    If xDevice(i).TuerStatus <> "" AndAlso xDevice(i).TuerStatus <> "----" Then
                        Mid(xDevice(i).TuerStatus, 1, 2) = "FF"
                    End If
                    ' Online devices also request a version read. When month and day are both 1,
                    ' the stored version of some subtypes is cleared first.
                    If xDevice(i).OnlineStatus = -1 Then
                        If Now.Month = 1 Then
                            If Now.Day = 1 Then
                                Select Case xDevice(i).DeviceTyp2.Value
                                    Case "47", "48", "28", "50", "53", "58", "5C", "71"
                                        xDevice(i).DeviceVersion = ""
                                End Select
                            End If
                        End If
                        ReadVersionRequired = True
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Fills the door status of online UDP2 devices that are not UDP4 and whose status is empty or
    ''' ----. Updates are committed once at the end, or rolled back on the first database error or
    ''' failed commit.
    ''' </summary>
    Public Function Read_TuerStatus_Udp2() As Boolean
        Dim DbError As Boolean
        Dim done As Boolean
        Dim TuerStat As String
        Dim RecvData As String
        Dim i As Integer

        If ActiveDevices = 0 OrElse ModemProgIsActive Then Return True

        ' Parallel pass over DC threads when available. Devices answered here get a status and are
        ' skipped by the serial pass below.
        If DCThreadsAvailable(False) Then
            DOMCOM1.domcom.Set_EpromAddr(0, -1)
            SetDCThreadsSendDataAll()
            For i = 1 To ActiveDevices
                If (xDevice(i).IsUdp2Device And Not xDevice(i).IsUdp4Device) AndAlso xDevice(i).OnlineStatus = -1 Then
                    If xDevice(i).TuerStatus = "" OrElse xDevice(i).TuerStatus = "----" Then
                        SetDCThreadSendStruc(i, "R²", -1, False)
                    End If
                End If
            Next
            RunDCThreads(False, 1, False)
            For i = 1 To ActiveDevices
                If GetDCThreadResult(i) = 0 Then
                    ' Only the first reply byte is kept, and the second status byte is set to 00.
                    TuerStat = Mid(GetDCThreadRecvData(i), 1, 2) & "00"
                    If Set_TuerStat(xDevice(i).DeviceNr, AddHk(TuerStat), False) Then
                        done = True
                    Else
                        DbError = True
                        Exit For
                    End If
                    xDevice(i).TuerStatus = TuerStat
                End If
            Next
        End If

        ' Serial pass with Send_DomCom for devices still without a status. A device that does not
        ' answer gets OnlineStatus 1.
        If Not DbError Then
            TuerStat = ""
            For i = 1 To ActiveDevices
                If (xDevice(i).IsUdp2Device And Not xDevice(i).IsUdp4Device) AndAlso xDevice(i).OnlineStatus = -1 Then
                    If xDevice(i).TuerStatus = "" OrElse xDevice(i).TuerStatus = "----" Then
                        RecvData = ""
                        If Send_DomCom(xDevice(i), "R²", -1, 0, RecvData, False) Then
                            TuerStat = Mid(RecvData, 1, 2) & "00"
                            If Set_TuerStat(xDevice(i).DeviceNr, AddHk(TuerStat), False) Then
                                done = True
                            Else
                                DbError = True
                                Exit For
                            End If
                            xDevice(i).TuerStatus = TuerStat
                        Else
                            xDevice(i).OnlineStatus = 1
                        End If
                    End If
                End If
                If CancelProgram Then Exit For
            Next
        End If

        If DbError Then
            Rollback()
            Return False
        ElseIf done AndAlso Not Commit() Then
            Rollback()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends one command and returns the reply in retinfo. On failure it sets OnlineStatus to 0
    ''' during modem programming or 1 otherwise and returns False, leaving ProgFailed to the caller.
    ''' </summary>
    Public Function progdev1(ByVal dIdx As Integer, ByVal cmd As String, ByVal block As Integer, ByRef retinfo As String, Optional ByVal DisableTcpEvents As Boolean = False) As Boolean
        If Send_DomCom(xDevice(dIdx), cmd, block, 2, retinfo, DisableTcpEvents) Then
            Return True
        End If
        If ModemProgIsActive Then
            xDevice(dIdx).OnlineStatus = 0
        Else
            xDevice(dIdx).OnlineStatus = 1
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads one field of the Device_OtherData row for DeviceNr and LeserIdx, where callers here
    ''' pass 200. Returns False only on a database error, so True with an empty xdata means no value
    ''' is stored.
    ''' </summary>
    Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, ByRef xdata As String) As Boolean
        Dim tbl As String = "quadalin.Device_OtherData"
        Dim Condition As String = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & LeserIdx
        Dim DbError As Boolean

        xdata = Get_Field(tbl, xfield, Condition, DbError)
        If Not DbError Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the timezone block at address 32 to an online reader, via GA* on MIFARE readers and
    ''' 68° otherwise. Success stamps DX_T2 when it is still empty, and a failed send sets
    ''' OnlineStatus to 1.
    ''' </summary>
    Public Sub Write_UTC_Timezone_Idx(ByVal dIdx As Integer, ByVal tzCfgData As String, ByRef DbError As Boolean)
        Dim dev As CONFIG.DeviceType = xDevice(dIdx)
        Dim RecvData As String = ""

        If dev.OnlineStatus <> -1 Then Exit Sub

        Dim ok As Boolean
        If MIFARE1.IsMifareDevice(dev.DeviceTyp2.Value) Then
            DOMCOM1.domcom5e.Set_DataAddr(32, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(tzCfgData)
            ok = Send_DomCom(dev, "GA*", -2, 2, RecvData, False)
        Else
            DOMCOM1.domcom.Set_EpromAddr(32, -1)
            DOMCOM1.domcom.Set_EpromHexBuf(tzCfgData)
            ok = Send_DomCom(dev, "68°", 1, 2, RecvData, False)
        End If

        If ok Then
            Dim TzSetDate As String = Get_DeviceFieldX(dev.DeviceNr, "DX_T2", DbError)
            If Not DbError AndAlso TzSetDate = "" Then
                Dim NowStr As String = DateToDateTimeDB(Now)
                If UpdateX_DeviceFeldX(dev.DeviceNr, "DX_T2", NowStr, True) = False Then
                    DbError = True
                    Exit Sub
                End If
            End If
        Else
            xDevice(dIdx).OnlineStatus = 1
        End If
    End Sub

End Module
