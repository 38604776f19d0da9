' Sends SPS configuration data from the database to devices through dalvobex and Send_DomCom.
' progdev is the shared send loop: for each block it loads an EEPROM address and hex buffer into
' dalvobex, makes a first Send_DomCom pass over every tagged device whose OnlineStatus is
' ONLINE_PROGDEV, waits with Do_WaitData, then makes a second pass. Config_SPS_PDA reads every SPS
' set for one device type, may prefix a header, cuts the hex data into blocks and hands each block
' to progdev through SPS_EpromBuf(1) and SPS_EpromLen(1). Config_PDA_SPSData builds one fixed
' 16-byte record per tagged SPS device and sends it directly with "G8". Callers must set
' OnlineStatus to ONLINE_PROGDEV before progdev and afterwards read a status of 0 as failure.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module SPS1

    ''' <summary>
    ''' Used three ways: as the most rows read in Config_SPS_PDA, as the width of the title field in
    ''' the header, and as the lowest PDAVer accepted for type "36".
    ''' </summary>
    Public Const MAX_SPS_OEM_ACM As Integer = 32

    Public Const SPS_ZZ_OFS_OEM As Integer = 11
    Public Const SPS_Z1_OFS_OEM As Integer = 27
    Public Const SPS_Z2_OFS_OEM As Integer = 35
    Public Const SPS_Z3_OFS_OEM As Integer = 43
    Public Const SPS_Z4_OFS_OEM As Integer = 51

    ''' <summary>
    ''' Character positions inside the ACM zone string (Z66). Config_PDA_SPSData reads Z1 as 2
    ''' characters at 1 and Z2, Z3, Z4 and ZZ as 4 characters at 3, 7, 11 and 15, so each field ends
    ''' where the next begins. Only SPS_ZZ_OFS_ACM is referenced by name; the others appear as
    ''' literals.
    ''' </summary>
    Public Const SPS_Z1_OFS_ACM As Integer = 1
    Public Const SPS_Z2_OFS_ACM As Integer = 3
    Public Const SPS_Z3_OFS_ACM As Integer = 7
    Public Const SPS_Z4_OFS_ACM As Integer = 11
    Public Const SPS_ZZ_OFS_ACM As Integer = 15

    ''' <summary>
    ''' Start of the two-character zone number in the MFS zone string, read with Mid(...,
    ''' SPS_ZZ_OFS_MFS, 2).
    ''' </summary>
    Public Const SPS_ZZ_OFS_MFS As Integer = 17

    ''' <summary>
    ''' OnlineStatus values: progdev only talks to devices in ONLINE_PROGDEV and sets
    ''' ONLINE_DISABLED (0) on any failed send; both callers test the status against 0.
    ''' </summary>
    Public Const ONLINE_PROGDEV As Integer = -3

    Const ONLINE_WAITING As Integer = -2
    Public Const ONLINE_DISABLED As Integer = 0


    Const Z1XX_TXT As Short = 8
    Const Z1XX_LBL As Short = 20

    Private insSPS As String()
    ''' <summary>
    ''' Source of the address, length and hex data for commands "B" and "C" in progdev; with "C" the
    ''' second-pass replies are appended to xEpromBuf.
    ''' </summary>
    Private xEpromBuf As String
    Private xEpromAdr As Integer
    Private xEpromLen As Byte
    ''' <summary>
    ''' Indexed by block number (1 to 3) for commands "F8" and "G8" in progdev; each length is a
    ''' byte count, half the hex characters in the matching buffer. Config_SPS_PDA fills only index
    ''' 1 and calls progdev with xblock = 1.
    ''' </summary>
    Private SPS_EpromBuf(3) As String
    Private SPS_EpromLen(3) As Byte
    Private LastUsedDir As String = ""

    ''' <summary>
    ''' Runs xblock rounds over devices 1..TaggedDevices; in each round it sends cmd with the round
    ''' number as block, first with phase 1 to all ready devices, then with phase 2 to those up to
    ''' the last one that passed phase 1.
    ''' </summary>
    Public Sub progdev(ByVal xblock As Integer, ByVal cmd As String, ByVal TaggedDevices As Integer, _
                        ByVal IsHandheld As Boolean, ByVal pbProgdev As System.Windows.Forms.ProgressBar, _
                        Optional ByVal OptEepAdr As Integer = -1)

        Dim Buffer As String = ""
        Dim j As Integer
        Dim lastOkDevice As Integer
        Dim blocks As Integer

        ' A block count of 0 sends nothing and leaves every status unchanged.
        If xblock = 0 Then Exit Sub

        blocks = 0

nextBlock:

        ' blocks is the 1-based round number; the GoTo at the end repeats the whole
        ' send-wait-confirm sequence until it reaches xblock.
        blocks = blocks + 1

        ' Reset per round so that phase 2 only covers devices that passed phase 1 in this round.
        lastOkDevice = 0
        For j = 1 To TaggedDevices
            With xdevice(j)
                If .OnlineStatus = ONLINE_PROGDEV Then
                    Select Case cmd
                        ' "B" and "C" always load the module-level xEprom values, while "F8" and
                        ' "G8" load the entry for the current round plus OptEepAdr, which is the
                        ' same address in every round.
                        Case "B", "C"
                            'pass on a buffered block address 0 .. xblock
                            'enter here after last  block is send to EEprom
                            'to re-check the data by reading
                            dalvobex.Set_EpromAddr(xEpromLen, xEpromAdr)
                            dalvobex.Set_EpromHexBuf(xEpromBuf)
                        Case "F8", "G8"
                            dalvobex.Set_EpromAddr(SPS_EpromLen(blocks), OptEepAdr)
                            dalvobex.Set_EpromHexBuf(SPS_EpromBuf(blocks))
                    End Select
                    If .OnlineStatus <> ONLINE_WAITING Then
                        If pbProgdev IsNot Nothing Then
                            ' The progress bar moves one step per device per round; the cap keeps
                            ' Value from passing Maximum, which ProgressBar rejects with an
                            ' exception.
                            If pbProgdev.Value < pbProgdev.Maximum Then pbProgdev.Value = pbProgdev.Value + 1
                        End If
                        ' Phase 1 send. On success the device index is remembered as lastOkDevice
                        ' and Step1Done is set.
                        If Send_DomCom((.IP_Adresse), (.IP_Port), (.DeviceTyp.Value), (.DeviceSNr.Value), (.DeviceDesc), cmd, blocks, 1, IsHandheld, Buffer) Then
                            lastOkDevice = j
                            .Step1Done = True
                            ' Latches to True once any successful device has a non-empty IP
                            ' address; it is never cleared here.
                            If IPDeviceIncluded = False Then IPDeviceIncluded = .IP_Adresse <> ""
                        Else
                            ' A disabled device is skipped in phase 2 and in later rounds, and
                            ' callers see the failure as status 0.
                            .OnlineStatus = ONLINE_DISABLED
                        End If
                    End If
                End If
            End With
        Next j

        'Pruefen
        Do_WaitData(cmd, lastOkDevice)

        ' Phase 2 runs after Do_WaitData and stops at lastOkDevice; if no device passed phase 1 it
        ' is 0 and this loop does nothing. Devices that fail here are disabled as well.
        For j = 1 To lastOkDevice
            If xdevice(j).OnlineStatus = ONLINE_PROGDEV Then
                If Send_DomCom(xdevice(j).IP_Adresse, (xdevice(j).IP_Port), xdevice(j).DeviceTyp.Value, (xdevice(j).DeviceSNr.Value), (xdevice(j).DeviceDesc), _
                                            cmd, blocks, 2, IsHandheld, Buffer) Then
                    ' For "C" each confirmed reply is appended in device order, so xEpromBuf grows
                    ' across devices and rounds.
                    If cmd = "C" Then xEpromBuf = xEpromBuf & Buffer
                Else
                    xdevice(j).OnlineStatus = ONLINE_DISABLED
                End If
            End If
        Next j
        ' Example: xblock = 2 sends SPS_EpromBuf(1) in round 1 and SPS_EpromBuf(2) in round 2; the
        ' arrays have slots 0 to 3, so at most 3 rounds can use them.
        If blocks < xblock Then GoTo nextBlock

    End Sub

    ''' <summary>
    ''' Works only on xdevice(1). For each SPS set in the database it reads the hex data, checks its
    ''' length, may prefix a header, then sends the data block by block through progdev with "F8".
    ''' DbError is set only when a database read fails.
    ''' </summary>
    Public Sub Config_SPS_PDA(ByVal dIdx As Integer, ByVal DeviceTyp As String, ByVal PDAVer As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, _
                                ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)

        Const zwBad As Byte = 1
        Const zwOk As Byte = 0

        Const TEST_BUFLEN As Integer = 4095

        Dim tbl As String

        Dim blocks, restBytes, Blocklen As Integer
        Dim blockstart As Integer

        Dim vals As String
        Dim SPSDataBuf As String = ""

        Dim x As Integer
        Dim y As Integer
        Dim Result As Boolean

        ' Any device index other than 1 returns at once.
        If dIdx <> 1 Then Exit Sub
        Dim v1(,) As String
        Dim r1 As Integer
        Dim search As String
        Dim c1, c2, c3, c5 As String
        Dim Key_Clause As String
        Dim fld As String = ""

        Dim SPSDesc As String
        Dim SPS_Titel As New VB6.FixedLengthString(MAX_SPS_OEM_ACM, " ")
        Dim SPS_Zone As New VB6.FixedLengthString(20, " ")
        Dim z1z4 As Integer
        Dim z1z2z3z4 As Integer
        Dim z1zz As Integer
        Dim bvals As Byte
        Dim L1, L2, j As Integer
        Dim vc1 As String
        Const MIN_FOR_PDAVER_GT_20 As Integer = 60
        Const MIN_FOR_PDAVER_LE_20 As Integer = 1
        Dim min As Integer
        Dim SPS_Typ As Integer
        Dim HasZeitzone As Boolean = True

        ' Only device types "08" and "09" do anything; for every other type the method returns
        ' without change.
        Select Case xdevice(1).DeviceTyp.Value

            Case "08", "09"

                If DeviceTyp = "36" AndAlso PDAVer < MAX_SPS_OEM_ACM Then
                    'PDA_OEM hat hoechstens 32 Daten
                    Exit Sub
                End If
                Dim zstr As String
                Dim order_by As String
                'firstField is Count
                Key_Clause = "," & "Beschreibung" & ",Z1_Beschreibung,Z2_Beschreibung,Z3_Beschreibung,Z4_Beschreibung"

                ' Each type picks a table, a filter and a minimum data length. Example: "34" reads
                ' quadalin.SPS_Config_ACM rows with SPS_S1=2, sets SPS_Typ 3 and min 1, while "15"
                ' reads the OEM table unfiltered with min 60. An unknown type beeps and stops.
                Select Case DeviceTyp
                    Case "15"
                        min = MIN_FOR_PDAVER_GT_20
                        SPS_Typ = 1
                        Key_Clause = Key_Clause & ",Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr"
                        tbl = "quadalin.SPS_Config_OEM"

                        zstr = "SPS_ConfigNr_OEM" & Key_Clause
                        search = ""
                        order_by = "order by SPS_ConfigNr_OEM"
                    Case "32"
                        min = MIN_FOR_PDAVER_LE_20
                        SPS_Typ = 2
                        Key_Clause = Key_Clause & ",Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66"
                        tbl = "quadalin.SPS_Config_ACM"

                        zstr = "SPS_ConfigNr_ACM" & Key_Clause
                        search = "where SPS_S1=0"
                        order_by = "order by SPS_ConfigNr_ACM"
                    Case "34"
                        min = MIN_FOR_PDAVER_LE_20
                        SPS_Typ = 3
                        Key_Clause = Key_Clause & ",Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66"
                        tbl = "quadalin.SPS_Config_ACM"

                        zstr = "SPS_ConfigNr_ACM" & Key_Clause
                        search = "where SPS_S1=2"
                        order_by = "order by SPS_ConfigNr_ACM"
                    Case "36"
                        min = MIN_FOR_PDAVER_LE_20
                        SPS_Typ = 4
                        Key_Clause = Key_Clause & ",Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66"
                        tbl = "quadalin.SPS_Config_ACM"

                        zstr = "SPS_ConfigNr_ACM" & Key_Clause
                        search = "where SPS_S1=3"
                        order_by = "order by SPS_ConfigNr_ACM"
                    Case Else
                        BeepX()
                        Exit Sub
                End Select

                '*------------------------
                '* read all SPS-sets
                '*-----------------------

                c1 = tbl    'SPS_Config_OEM: OEM Tabelle ACM: ACM Tabelle
                'firstField is Count
                fld = zstr
                c2 = search
                ' Columns in v1: 1 is the config number, 2 the description, 3 to 6 the zone
                ' descriptions, 7 to 10 the four edit values and 11 the zone number or Z66 string;
                ' up to 32 rows come back, and x holds the count.
                r1 = 11
                j = MAX_SPS_OEM_ACM
                ReDim v1(j, r1)

                ' A failed read sets DbError, while zero rows is a normal exit with DbError
                ' untouched.
                If ReadXRowsXFields(c1, fld, c2, order_by, r1, j, v1, 100, x, Result, 0, 0) = False Then
                    v1 = Nothing
                    DbError = True
                    Exit Sub
                End If

                If x = 0 Then
                    v1 = Nothing
                    Exit Sub
                End If

                With xdevice(1)
                    zstr = LeserName(.DeviceNr, (.LeserNr), (.DeviceDesc), (.DeviceTyp.Value)) & vbCrLf
                End With
                ' Each row is sent separately; a row that fails the length check is skipped
                ' without stopping the loop.
                For L1 = 1 To x

                    Key_Clause = "HexData"
                    Select Case DeviceTyp
                        Case "15"
                            search = "where SPS_ConfigNr_OEM=" & v1(L1, 1)
                        Case "32"
                            search = "where SPS_ConfigNr_ACM=" & v1(L1, 1)
                        Case "34"
                            search = "where SPS_ConfigNr_ACM=" & v1(L1, 1)
                        Case "36"
                            search = "where SPS_ConfigNr_ACM=" & v1(L1, 1)
                        Case Else
                            BeepX()
                            Exit Sub
                    End Select
                    ' Fetches the HexData column (up to 4096 characters) for this row's config
                    ' number; a failed read ends the whole method with DbError set.
                    If Read_BinData(c1, Key_Clause, search, SPSDataBuf, 4096, 0, Result) = False Then
                        v1 = Nothing
                        DbError = True
                        Exit Sub
                    End If

                    Key_Clause = Format2(v1(L1, 1), v1(L1, 2))
                    vals = using1S(LG(1163), Key_Clause) & " .........."

                    ' Shows the device name on the first line and the current config set on the
                    ' second.
                    lblProgdevInfo.Text = zstr & vals
                    pause(200)

                    ' The length checks below apply to the Remove0 result, not to the raw column.
                    Key_Clause = Remove0(SPSDataBuf)
                    SPSDataBuf = Key_Clause

                    ' Hex needs two characters per byte, so an odd length, or fewer than min
                    ' characters (60 for "15"), shows a message and moves to the next row.
                    ' Example: 59 characters fails both tests, 58 fails only the minimum.
                    If Len(SPSDataBuf) Mod 2 = 1 Or Len(SPSDataBuf) < min Then
                        MsgBoxDbg(LG(162), MsgBoxStyle.Exclamation, "")
                        'zu kurz oder ungerade Anzahl
                        GoTo skip2

                    End If
                    'If this is an handheld -> prefix SPS TYP and SPS_Titel
                    If PDAVer > 20 Then
                        ' Header, built only when PDAVer > 20: one character SPS_Typ, 32-character
                        ' title, four 20-character zone names, four edit bytes and one zone flag,
                        ' 118 characters in all before hex conversion.
                        Key_Clause = Chr(SPS_Typ)
                        ' FixedLengthString pads the value with spaces or cuts it, so every field
                        ' keeps its width whatever the description length.
                        SPS_Titel.Value = StringMaxChars(v1(L1, 2), 32)
                        Key_Clause = Key_Clause & SPS_Titel.Value
                        For L2 = 3 To 6
                            SPS_Zone.Value = StringMaxChars(v1(L1, L2), 20)
                            Key_Clause = Key_Clause & SPS_Zone.Value
                        Next L2

                        For L2 = 7 To 10
                            bvals = CByte(valB(v1(L1, L2)))
                            Key_Clause = Key_Clause & Chr(bvals)
                        Next L2

                        Select Case DeviceTyp
                            Case "32", "34", "36"
                                ' After the For loop above, L2 is 11, so v1(L1, L2) is the zone
                                ' column. For ACM types the 4 characters at position 15 decide the
                                ' flag: 32768 or any positive value gives 1, anything else gives
                                ' 0.
                                z1zz = valHexStrI(Mid(v1(L1, L2), SPS_ZZ_OFS_ACM, 4))

                                If z1zz = 32768 Then
                                    'modus 5
                                    bvals = 1
                                ElseIf z1zz > 0 Then
                                    bvals = 1
                                Else
                                    bvals = 0

                                End If

                            Case Else
                                ' For "15" the zone number itself is used, capped at zwBad: 5
                                ' becomes 1 and 0 stays 0.
                                bvals = CByte(valB(v1(L1, L2)))
                                If bvals > zwBad Then bvals = zwBad


                        End Select
                        Key_Clause = Key_Clause & Chr(bvals)

                        ' The header is converted to hex and placed in front of the data, so the
                        ' block addresses below count the header too.
                        Key_Clause = StringToHex2x(Key_Clause, False) & SPSDataBuf
                        SPSDataBuf = Key_Clause
                    End If

                    ' TEST_BUFLEN / 16 is 255.9375 and rounds to 256 when stored in an Integer,
                    ' giving 256 hex characters (128 bytes) per block over the IR dongle or IP;
                    ' otherwise 4095 / 32 rounds to 128 characters (64 bytes).
                    If (DOMCOM1.IRDongle1 > 0) Or (xdevice(1).IP_Adresse <> "") Then
                        Blocklen = TEST_BUFLEN / 16
                    Else
                        Blocklen = TEST_BUFLEN / 32
                    End If
                    ' Example with Blocklen 256: 600 characters give 2 full blocks and 88 left
                    ' over, so 3 blocks with a last block of 88 characters (44 bytes); 512
                    ' characters give exactly 2 blocks with restBytes set to 256.
                    blocks = SPSDataBuf.Length \ Blocklen
                    restBytes = SPSDataBuf.Length Mod Blocklen
                    If restBytes = 0 Then restBytes = Blocklen Else blocks = blocks + 1

                    pbProgdev.Value = 0
                    pbProgdev.Maximum = blocks

                    pause(200)
                    ' The config number goes to dalvobex as one byte, so it must be 0 to 255 or
                    ' CByte throws.
                    dalvobex.Set_SPS_ConfigNr(CByte(valB(v1(L1, 1))))
                    For y = 1 To blocks
                        ' blockstart is a 1-based character position; the EEPROM byte address
                        ' passed to progdev is (blockstart - 1) \ 2. Example: block 2 with
                        ' Blocklen 256 starts at character 257 and address 128.
                        blockstart = (y - 1) * Blocklen + 1
                        If y = blocks Then
                            SPS_EpromLen(1) = CByte(restBytes \ 2)
                            SPS_EpromBuf(1) = Mid(SPSDataBuf, blockstart, restBytes)
                        Else
                            SPS_EpromLen(1) = CByte(Blocklen \ 2)
                            SPS_EpromBuf(1) = Mid(SPSDataBuf, blockstart, Blocklen)
                        End If

                        ' Set before every block because progdev only sends to devices in
                        ' ONLINE_PROGDEV and sets a failed device to 0.
                        xdevice(1).OnlineStatus = ONLINE_PROGDEV
                        progdev(1, "F8", 1, HasZeitzone, pbProgdev, (blockstart - 1) \ 2)
                        ' After a failed block the remaining blocks and rows are not sent, and the
                        ' device is marked with the description "error".
                        If (xdevice(1).OnlineStatus = 0) Then
                            xdevice(1).DeviceTypDesc = "error"
                            Exit Sub
                        End If
                    Next y
' Target for rows rejected by the length check.
skip2:
                Next L1
                ' Reached after every row has been handled; leaves xdevice(1) at status 0.
                xdevice(1).OnlineStatus = 0
        End Select

    End Sub

    ''' <summary>
    ''' For each tagged device whose DeviceTyp2 is an SPS type, builds a 32-character hex record of
    ''' config number, zone flags and zone assignments, then sends it through the address and port
    ''' of hdev with "G8". It stops at the first database or send failure.
    ''' </summary>
    Public Sub Config_PDA_SPSData(ByRef hdev As CONSTS.DeviceType, ByVal TaggedDevices As Integer, _
                                  ByVal lblProgdevInfo As System.Windows.Forms.Label, _
                                  ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)


        Const zwBad As Byte = 1
        Const zwOk As Byte = 0

        Dim vals As String
        Dim fld As String
        Dim key_clause As String
        Dim v1(,) As String
        Dim r1 As Integer
        Dim c1, c2, c3 As String
        Dim x As Integer
        Dim result As Boolean
        Dim j As Integer
        Dim n As Integer
        Dim Zw As String = ""
        Dim hexZw As String
        Dim z1z4 As Integer
        Dim z1z2z3z4 As Integer
        Dim bReplace As Boolean
        Dim strAddr1, strAddr1Osts1 As String

        Dim loops As Integer

        Dim v2 As String
        Dim Z(5) As String
        Dim deviceTyp2 As String

        'hdev hat nicht DeviceTyp(1), DeviceSNr(1) und DeviceID, aber DeviceNr
        Select Case hdev.DeviceTyp.Value
            ' Runs only when hdev is type "08" or "09".
            Case "08", "09"

                v1 = Nothing
                c1 = ""
                key_clause = ""
                c2 = ""
                c3 = ""

                If TaggedDevices <> 0 Then

                    loops = 0
                    ' First pass only counts SPS devices so the progress bar maximum equals the
                    ' number of records that will be sent.
                    For j = 1 To TaggedDevices 'count SPS
                        v2 = xdevice(j).DeviceTyp2.Value
                        Select Case v2
                            Case "15", "32", "34", "36"
                                incrI(loops, 1)
                        End Select
                    Next j

                    If loops <> 0 Then
                        'test values are in xdev() too
                        pbProgdev.Value = 0
                        pbProgdev.Maximum = loops
                        pause(200)

                        For j = 1 To TaggedDevices 'handle SPS
                            deviceTyp2 = xdevice(j).DeviceTyp2.Value
                            Select Case deviceTyp2
                                Case "15", "32", "34", "36"

                                    ' Each SPS device gets the address and port of hdev, so
                                    ' Send_DomCom below reaches it through hdev.
                                    xdevice(j).IP_Adresse = hdev.IP_Adresse
                                    xdevice(j).IP_Port = hdev.IP_Port
                                    'xdevice()'s SPS-Konfiguration Nr
                                    z1z4 = xdevice(j).SPS_ConfigNr

                                    ' One row with 6 fields: four zone edit values, the zone
                                    ' number or Z66 string, and the description.
                                    r1 = 1
                                    x = 6
                                    Select Case deviceTyp2
                                        Case "12"
                                            key_clause = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,TAB_VZ,Beschreibung"
                                            ReDim v1(r1, x)
                                            c1 = "quadalin.SPS_Config"
                                            'hole Z1...Z4 sowie timezone
                                            c2 = "where SPS_ConfigNr=" & z1z4
                                        Case "15"
                                            'hole Z1...Z4 sowie timezone
                                            key_clause = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung"
                                            ReDim v1(r1, x)
                                            c1 = "quadalin.SPS_Config_OEM"
                                            c2 = "where SPS_ConfigNr_OEM=" & z1z4
                                        Case "32"
                                            key_clause = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                                            ReDim v1(r1, x)
                                            c1 = "quadalin.SPS_Config_ACM"
                                            'hole Z1...Z4 sowie timezone
                                            c2 = "where SPS_ConfigNr_ACM=" & z1z4
                                        Case "34"
                                            'hole Z1...Z4
                                            key_clause = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                                            ReDim v1(r1, x)
                                            c1 = "quadalin.SPS_Config_ACM"
                                            'hole Z1...Z4 sowie timezone
                                            c2 = "where SPS_ConfigNr_ACM=" & z1z4
                                        Case "36"
                                            'hole Z1...Z4
                                            key_clause = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                                            ReDim v1(r1, x)
                                            c1 = "quadalin.SPS_Config_ACM"
                                            'hole Z1...Z4 sowie timezone
                                            c2 = "where SPS_ConfigNr_ACM=" & z1z4
                                        Case Else
                                            BeepX()
                                    End Select

                                    c3 = ""
                                    ' loops is passed where Config_SPS_PDA receives its row count,
                                    ' and the test further down treats it as that count; the
                                    ' device count from above is no longer needed after the
                                    ' progress bar was set.
                                    result = ReadXRowsXFields(c1, key_clause, c2, c3, x, r1, v1, 100, loops, bReplace, 0, 0) 'DB_GET_SPS_ZONEN

                                    If result = False Then
                                        v1 = Nothing
                                        DbError = True
                                        Exit Sub
                                    End If

                                    ' Z(1) to Z(4) take the zone edit values as read; Z(5) is
                                    ' derived below.
                                    For n = 1 To 4
                                        Z(n) = v1(1, n)
                                    Next n
                                    Select Case deviceTyp2
                                        'calculate Z5
                                        Case "12"
                                            z1z2z3z4 = valHexStrB(Mid(v1(1, 5), SPS_ZZ_OFS_MFS, 2))       'Zeitzonen-Nr.

                                            If z1z2z3z4 > 0 Then
                                                Z(5) = "1"
                                            Else
                                                Z(5) = "0"
                                            End If

                                        ' For "15" any zone number above 0 gives a flag of 1.
                                        Case "15"
                                            z1z2z3z4 = valB(v1(1, 5))       'Zeitzonen-Nr.

                                            If z1z2z3z4 > 0 Then
                                                Z(5) = "1"
                                            Else
                                                Z(5) = "0"
                                            End If

                                        ' Same rule as in Config_SPS_PDA: the 4 characters at
                                        ' position 15 give 1 for 32768 or any positive value,
                                        ' otherwise 0.
                                        Case "32", "34", "36"
                                            z1z2z3z4 = valHexStrI(Mid(v1(1, 5), SPS_ZZ_OFS_ACM, 4))       'Hold Open Time ein|aus

                                            If z1z2z3z4 = 32768 Then
                                                'modus 5
                                                Z(5) = "1"
                                            ElseIf z1z2z3z4 > 0 Then
                                                Z(5) = "1"
                                            Else
                                                Z(5) = "0"
                                            End If

                                        Case Else
                                            BeepX()
                                    End Select

                                    'handelt sich um einen   SPS Datensatz,
                                    'muss nun in ELS_data ubertragen werden
                                    strAddr1 = ""
                                    ' No configuration row found: the first part becomes twelve
                                    ' "0" characters, which the check further down uses to skip
                                    ' the zone lookup.
                                    If loops = 0 Then
                                        'new SPS_Config_Nr because SPS was not in
                                        strAddr1 = StringS("0", 2 * 6)
                                    Else
                                        'loops <> 0
                                        strAddr1 = hex0(z1z4, 2)
                                        ' Appends Z(1) to Z(5) after the config number, each
                                        ' through hex0 with width 2, so the first part is 12
                                        ' characters.
                                        r1 = 1
                                        Do
                                            z1z2z3z4 = valB(Z(r1))
                                            strAddr1 = strAddr1 & hex0(z1z2z3z4, 2)
                                            r1 = r1 + 1
                                        Loop While r1 <= 5

                                    End If
                                    strAddr1Osts1 = v1(1, 6)
                                    v1 = Nothing

                                    ' Shows the device name and the config number of the record
                                    ' being sent.
                                    vals = using1I(LG(1163), z1z4) & " .........."

                                    'show progress in lable with name and sps config Nr.
                                    lblProgdevInfo.Text = LeserName(xdevice(j).DeviceNr, xdevice(j).LeserNr, xdevice(j).DeviceDesc, xdevice(j).DeviceTyp.Value) & vbCrLf & vals
                                    pause(200)


                                    ' Twelve zeros plus twenty zeros keep the record at 32
                                    ' characters even without data.
                                    If strAddr1 = StringS("0", 2 * 6) Then
                                        strAddr1 = strAddr1 & StringS("0", 2 * 10)   'no zone data
                                    Else
                                        r1 = 1
                                        Select Case deviceTyp2
                                            Case "12"
                                                x = 5
                                                ReDim v1(r1, x)
                                                'hole den SPS-Datensatz
                                                'hole Z1...Z4 sowie timezone
                                                c1 = "quadalin.MFS_SPS_Zuordnung"
                                                'hole Z1...Z4 sowie timezone
                                                c2 = "Z1,Z2,Z3,Z4,ZeitzonenNr"
                                            Case "15"
                                                x = 5
                                                ReDim v1(r1, x)
                                                'hole den SPS-Datensatz
                                                'hole Z1...Z4 sowie timezone
                                                c1 = "quadalin.OEM_SPS_Zuordnung"
                                                'hole Z1...Z4 sowie timezone
                                                c2 = "Z1,Z2,Z3,Z4,ZeitzonenNr"
                                            Case "32"
                                                x = 1
                                                ReDim v1(r1, x)
                                                'hole den SPS-Datensatz
                                                'hole Z1...Z4 sowie timezone
                                                c1 = "quadalin.ACM_SPS_Zuordnung"
                                                'hole Z1...Z4 sowie timezone
                                                c2 = "Z66"
                                            Case "34"
                                                x = 1
                                                ReDim v1(r1, x)
                                                'hole den SPS-Datensatz
                                                'hole Z1...Z4 sowie timezone
                                                c1 = "quadalin.ACM_SPS_Zuordnung"
                                                'hole Z1...Z4 sowie timezone
                                                c2 = "Z66"
                                            Case "36"
                                                x = 1
                                                ReDim v1(r1, x)
                                                'hole den SPS-Datensatz
                                                'hole Z1...Z4 sowie timezone
                                                c1 = "quadalin.ACM_SPS_Zuordnung"
                                                'hole Z1...Z4 sowie timezone
                                                c2 = "Z66"
                                        End Select
                                        ' In this query c2 carries the field list and fld the
                                        ' where clause, selecting the zone assignment row of this
                                        ' device by DeviceNr.
                                        fld = "where DeviceNr=" & xdevice(j).DeviceNr
                                        c3 = ""

                                        ' loops again receives the row count; a failed read ends
                                        ' the method with DbError set.
                                        result = ReadXRowsXFields(c1, c2, fld, c3, x, r1, v1, 100, loops, bReplace, 0, 0) 'DB_GET_SPS_ZONEN

                                        If result = False Then
                                            v1 = Nothing
                                            DbError = True
                                            Exit Sub
                                        End If

                                        Select Case deviceTyp2
                                            ' OEM layout: Z1 to Z4 and the zone number, each
                                            ' widened by hex0 to 4 characters, adding 20
                                            ' characters.
                                            Case "12", "15"
                                                For n = 1 To 5
                                                    vals = (valI(v1(1, n), False))
                                                    hexZw = hex0(CInt(vals), 4)
                                                    strAddr1 = strAddr1 & hexZw
                                                Next n
                                            Case "32", "34", "36"
                                                ' ACM layout: Z66 is split at positions 1 (2
                                                ' characters) and 3, 7, 11, 15 (4 characters each),
                                                ' and every part is widened to 4 characters, again
                                                ' adding 20.
                                                z1z2z3z4 = valHexStrB(Mid(v1(1, 1), 1, 2))
                                                hexZw = hex0(z1z2z3z4, 4)
                                                strAddr1 = strAddr1 & hexZw

                                                z1z2z3z4 = valHexStrI(Mid(v1(1, 1), 3, 4))
                                                hexZw = hex0(z1z2z3z4, 4)
                                                strAddr1 = strAddr1 & hexZw

                                                z1z2z3z4 = valHexStrI(Mid(v1(1, 1), 7, 4))
                                                hexZw = hex0(z1z2z3z4, 4)
                                                strAddr1 = strAddr1 & hexZw

                                                z1z2z3z4 = valHexStrI(Mid(v1(1, 1), 11, 4))
                                                hexZw = hex0(z1z2z3z4, 4)
                                                strAddr1 = strAddr1 & hexZw
                                                'Hold Open Time ein|aus
                                                z1z2z3z4 = valHexStrI(Mid(v1(1, 1), SPS_ZZ_OFS_ACM, 4))
                                                hexZw = hex0(z1z2z3z4, 4)
                                                strAddr1 = strAddr1 & hexZw

                                        End Select

                                    End If
                                    v1 = Nothing
                                    If pbProgdev.Value < pbProgdev.Maximum Then pbProgdev.Value = pbProgdev.Value + 1
                                    ' Either path gives 12 + 20 = 32 hex characters, so the length
                                    ' passed is 16 bytes, with address -1 in place of an EEPROM
                                    ' offset.
                                    dalvobex.Set_EpromAddr(CByte(Len(strAddr1) \ 2), -1)
                                    dalvobex.Set_EpromHexBuf(strAddr1)
                                    With xdevice(j)
                                        ' Sent in phase 2 only, without the phase 1 pass and
                                        ' Do_WaitData used by progdev. A failure disables the
                                        ' device, marks it "error" and skips all remaining
                                        ' devices.
                                        If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "G8", -1, 2, True, Zw) = False Then
                                            xdevice(j).OnlineStatus = ONLINE_DISABLED
                                            xdevice(j).DeviceTypDesc = "error"
                                            Exit Sub
                                        End If
                                    End With
                            End Select
                        Next j

                        ' Short pause after the last record before returning.
                        pause(200)
                    End If
                End If
        End Select

    End Sub

End Module
