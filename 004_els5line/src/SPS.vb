' Builds input/output descriptions for SPS configurations from database tables, and downloads
' stored SPS configurations to online devices. Prog_SPS_Config is the entry point: it picks
' devices (all flagged, all active, or one by number) and sends each online device, by its type
' code, to Config_SPS_MFS, Config_SPS_OEM_ACM (followed by Config_ACM3 or Config_ACM3C for some
' ACM types), Config_PTG_IO or Config_PRO_IO. The configuration routines get the device's config
' number from Get_SPS_ConfigNr, read hex pattern data, patch in per-device values, fill the shared
' SPS_EpromLen/SPS_EpromBuf slots and call progdev. After each send they check the device's
' OnlineStatus and ProgFailed. Progress and problems go to the onlineF text window, and successful
' downloads can also be written to the journal.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module SPS
    ''' <summary>
    ''' Each send step sets a device's OnlineStatus to onlSTAT_SENDING before calling progdev. The
    ''' next step runs only when the status reads onlSTAT_GETDATA again, so one unfinished send
    ''' skips every later step for that device.
    ''' </summary>
    Public Const onlSTAT_SENDING As Integer = ONLINE_PROGDEV
    Public Const onlSTAT_GETDATA As Integer = ONLINE_OK
    ''' <summary>
    ''' Width of one description slice in the packed OEM/ACM description field. Slice n covers
    ''' characters (n-1)*80+1 through n*80.
    ''' </summary>
    Const DESCLEN As Integer = 80

    ''' <summary>
    ''' Shared transfer slots, used at indices 1 to 3. The routines here fill a length (in bytes)
    ''' and a hex string (two characters per byte) right before each progdev call, and never pass a
    ''' buffer to progdev itself.
    ''' </summary>
    Public SPS_EpromLen(3) As Integer
    Public SPS_EpromBuf(3) As String

    ''' <summary>
    ''' 1-based character positions inside the hex Body string of an OEM configuration. A
    ''' 4-character field holds one 16-bit value, written low byte first. For example, position 27
    ''' is byte offset 13.
    ''' </summary>
    Public Const SPS_ZZ_OFS As Integer = 11 '3 bytes
    Public Const SPS_Z1_OFS As Integer = 27 '4 bytes
    Public Const SPS_Z2_OFS As Integer = 35 '4 bytes
    Public Const SPS_Z3_OFS As Integer = 43 '4 bytes
    Public Const SPS_Z4_OFS As Integer = 51 '4 bytes
    '-----------------------------------------------------
    Public Const SPS_Z1_OFS_ACM As Integer = 1 'z1 das Bit "Der Tastereingang liegt invertiert auf Ein"
    Public Const SPS_Z2_OFS_ACM As Integer = 3 'z2 das Bit "Der Tastereingang liegt invertiert auf Ein"
    Public Const SPS_Z3_OFS_ACM As Integer = 7 'z3 das Bit "Der Tastereingang liegt invertiert auf Ein"
    Public Const SPS_Z4_OFS_ACM As Integer = 11 'z4 das Bit "Der Tastereingang liegt invertiert auf Ein"
    ''' <summary>
    ''' Start of the 4-character value read for the fifth record (L = 4) from the Z66 string when
    ''' ACM time-zone records are sent.
    ''' </summary>
    Public Const SPS_ZZ_OFS_ACM As Integer = 15 'Zeitzonen 
    '-----------------------------------------------------

    Public Function Get_AddInputDesc(ByVal DeviceNr As Integer, ByVal AddOnInput As Integer, ByRef DbError As Boolean) As String
        Dim fName As String
        Dim sFields As String
        Dim sWhere As String
        Dim Ret As String

        fName = "Beschreibung"
        sFields = "where DeviceNr=" & DeviceNr & " and Eingang=" & AddOnInput

        ' The where clause is built straight from the two integers. An empty result, meaning no
        ' stored text, falls through to the generated default.
        Ret = Get_Field("quadalin.IO_Device_InputDesc", fName, sFields, DbError)
        If DbError Then Return ""

        If Ret = "" Then
            ' Default label: for input 3 the result is the lg(178) text followed by " X3".
            Ret = lg(178) & " X" & AddOnInput
        End If

        Return Ret
    End Function

    Public Function Get_AddOutputDesc(ByVal DeviceNr As Integer, ByVal AddOnOutput As Integer, ByVal status As Integer, ByRef DbError As Boolean) As String
        Dim fName As String
        Dim sFields As String
        Dim sWhere As String
        Dim Ret As String

        fName = "Beschreibung"
        sFields = "where DeviceNr=" & DeviceNr & " and Ausgang=" & AddOnOutput

        Ret = Get_Field("quadalin.IO_Device_OutputDesc", fName, sFields, DbError)
        ' A database error returns an empty string and leaves DbError set for the caller.
        If DbError Then Return ""

        If Ret = "" Then
            Ret = lg(179) & " X" & AddOnOutput
        End If
        ' Only status 0 is marked. For output 2 with no stored text and status 0 the result is the
        ' lg(179) text, then " X2 -> 0". Any other status returns the label unchanged.
        If status = 0 Then
            Ret = Ret & " -> 0"
        End If

        Return Ret
    End Function

    '   Responses:
    '	SPS_ConfigNr zum Device oder 0, falls kein Eintrag in SPS_Zuordnung vorhanden

    Public Function Get_SPS_ConfigNr(ByVal DeviceTyp2 As String, ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim fName As String
        Dim Table As String
        Dim sFields As String
        Dim sWhere As String

        ' The table and column depend on the device type code. Types outside these cases leave the
        ' function at once, so it returns 0 and DbError is left as the caller passed it.
        Select Case DeviceTyp2
            Case "12"
                Table = "quadalin.MFS_SPS_Zuordnung"
                fName = "SPS_ConfigNr"
            Case "15"
                Table = "quadalin.OEM_SPS_Zuordnung"
                fName = "SPS_ConfigNr_OEM"
            Case "32", "34", "36", "3C", "3E", "3F"
                Table = "quadalin.ACM_SPS_Zuordnung"
                fName = "SPS_ConfigNr_ACM"
            Case Else
                Exit Function
        End Select

        sWhere = "where DeviceNr=" & DeviceNr

        Return Get_Result(Table, fName, sWhere, DbError)
    End Function

    'Parameter:
    '   IsOemDevice =True: Bei OEMZuweisung (Z1..Z4, Text<idx>_Edit_Ok ist Integer>0)="Anzahl der aktiven Eingänge"

    Public Function Get_SPS_IO_Desc(ByVal IsOemDevice As Boolean, ByVal SPS_ConfigNr As Integer, ByVal idx As Integer, ByVal status As Integer, Optional ByVal IsAcmDevice As Boolean = False) As String
        Dim s As String
        Dim s1 As String
        Dim fName As String
        Dim Table As String
        Dim sFields As String
        Dim sWhere As String
        Dim Pos As Integer
        Dim DbError As Boolean

        ' OEM and ACM configs keep both inputs in one E_Beschreibung field and both outputs in one
        ' A_Beschreibung field, one 80-character slice each. So idx 1 and 2 are inputs, and idx 3
        ' and 4 become outputs 1 and 2.
        If IsOemDevice Then
            Select Case idx
                Case 1, 2
                    s = "E" & idx
                    fName = "E_Beschreibung"
                    If xLG_DB = 1 Then  'E1..EE oder I1..IE
                        s1 = s
                    Else
                        s1 = "I" & idx
                    End If
                Case 3, 4
                    ' idx is rebased here so it selects the right slice later: idx 4 becomes
                    ' output 2, which is slice 2.
                    idx = idx - 2
                    s = "A" & idx
                    fName = "A_Beschreibung"
                    If xLG_DB = 1 Then  'A1..A2 oder O1..O2
                        s1 = s
                    Else
                        s1 = "O" & idx
                    End If
                Case Else
                    Return ""
            End Select

            If IsAcmDevice Then
                Table = "quadalin.SPS_Config_ACM"
                sFields = "where SPS_ConfigNr_ACM=" & SPS_ConfigNr
            Else
                Table = "quadalin.SPS_Config_OEM"
                sFields = "where SPS_ConfigNr_OEM=" & SPS_ConfigNr
            End If


        Else
            ' Plain MFS configs have a separate column per channel: idx 1 to 4 read
            ' E1_Beschreibung to E4_Beschreibung, and idx 5 to 8 read A1_Beschreibung to
            ' A4_Beschreibung.
            Select Case idx
                Case 1 To 4
                    s = "E" & idx
                    fName = s & "_Beschreibung"
                    If xLG_DB = 1 Then  'E1..EE
                        s1 = s
                    Else
                        s1 = "I" & idx
                    End If
                Case 5 To 8
                    idx = idx - 4
                    s = "A" & idx
                    fName = s & "_Beschreibung"
                    If xLG_DB = 1 Then  'A1..A4
                        s1 = s
                    Else
                        s1 = "O" & idx
                    End If
                Case Else
                    Return ""
            End Select

            Table = "quadalin.SPS_Config"
            sFields = "where SPS_ConfigNr=" & SPS_ConfigNr
        End If

        ' Config number 0 means no assignment, so the database is skipped and the fallback label
        ' is used.
        If SPS_ConfigNr = 0 Then
            s = ""
        Else
            s = Get_Field(Table, fName, sFields, DbError)
            If DbError Then Return ""
        End If

        If s = "" Then
            s = s1
        Else
            If IsOemDevice Then
                Dim sx As String

                ' Cuts out this channel's slice. For idx 2 that is characters 81 to 160, with
                ' trailing blanks removed. A blank slice falls back to the generic label.
                sx = RTrim(Mid(s, ((idx - 1) * DESCLEN) + 1, DESCLEN))

                If sx = "" Then
                    s = s1
                Else
                    s = sx
                End If
            End If
            Pos = 0
            ' A "/" splits the text into the status-nonzero part before it and the status-0 part
            ' after it. With "open/closed", status 0 gives "closed" and status 1 gives "open".
            ' Neither form gets the " -> status" suffix.
            Pos = InStr(s, "/")
            If Pos > 0 Then
                If status = 0 Then
                    ' When the slash is the last character ("open/") and status is 0, there is no
                    ' status-0 text. The part before the slash is kept, and the result is "open ->
                    ' 0".
                    If Pos < Len(s) Then
                        Return Mid(s, Pos + 1)
                    Else
                        s = Mid(s, 1, Pos - 1)
                    End If
                Else
                    ' A leading slash ("/closed") has no text for nonzero status, so the whole
                    ' text is returned with the suffix, for example "/closed -> 1".
                    If Pos = 1 Then
                        Return s & " -> " & status
                    Else
                        Return Mid(s, 1, Pos - 1)
                    End If
                End If
            End If
        End If

        Return s & " -> " & status
    End Function

    ''' <summary>
    ''' Downloads an OEM (type 15) or ACM configuration. It returns True when the device type does
    ''' not apply, no config is assigned, the record is absent or the data has a bad length; nothing
    ''' is sent in those cases. A failed database read returns Nothing, which is False for a
    ''' Boolean. A failed send returns Insert_OnlineCmdFailed's result.
    ''' </summary>
    Public Function Config_SPS_OEM_ACM(ByVal DeviceNr As Integer, ByVal dIdx As Integer, ByVal DoJournal As Boolean) As Boolean
        Dim s As String
        Dim s1 As String
        Dim s2 As String
        Dim Pattern As String
        Dim NewPattern As String
        Dim Body As String

        Dim name As String
        Dim SPS_Picture As String


        Dim ZzNr_Edit_Ok As FixedLengthString = New FixedLengthString(66)
        ' Fixed-length strings from the VB6 compatibility library pad shorter values with spaces
        ' and cut longer ones, so the name sent later is always 32 characters.
        Dim ZzName_Edit_Ok As FixedLengthString = New FixedLengthString(16 * 2) '10*2 is enought

        Dim Fields As String
        Dim Table As String
        Dim nActive As Integer
        Dim eckigZu As String
        Dim zklammerauf As String
        Dim Daten() As String
        Dim ReadBuf(,) As String
        Dim where As String
        Dim DbError As Boolean

        Dim SPS_ConfigNr As Integer
        Dim MemberValue As Integer
        Dim zkl As String

        Dim L As Integer
        Dim i As Integer
        Dim j As Integer
        Dim idx As Integer
        Dim Rows As Integer
        Dim Fields_xList As Boolean
        Dim Done As Boolean
        Dim Reset As Boolean
        Dim KeyZClosed As Boolean
        Dim ParentForm As Boolean

        Dim SegLen As Integer
        Dim EPromBytes As Integer

        Dim lastSeg As Integer
        Dim SegStart As Integer


        name = LeserNameX50(xDevice(dIdx))
        ' Only these type codes are handled here. Other devices count as successfully done.
        Select Case xDevice(dIdx).DeviceTyp2.Value
            Case "15", "32", "34", "36", "3C", "3E", "3F"
            Case Else
                Return True
        End Select

        SPS_ConfigNr = Get_SPS_ConfigNr(xDevice(dIdx).DeviceTyp2.Value, DeviceNr, DbError)
        ' A database error leaves by Exit Function, which returns False and so stops a
        ' multi-device run in Prog_SPS_Config.
        If DbError Then Exit Function

        If SPS_ConfigNr = 0 Then
            Return True
        End If

        Rows = 1

        s = ""

        ' ACM configs read only Beschreibung (nActive 1). OEM configs read the four Z*_Edit_Ok
        ' flags, ZeitzonenNr and Beschreibung (nActive 6). In both cases the last column read is
        ' the description.
        Select Case xDevice(dIdx).DeviceTyp2.Value
            Case "32", "34", "36", "3C", "3E", "3F"
                EPromBytes = 1
                nActive = 1 '' Anzahl der Eingaenge
                Table = "quadalin.SPS_Config_ACM"
                Fields = "Beschreibung"
                where = "where SPS_ConfigNr_ACM=" & SPS_ConfigNr
            Case Else
                EPromBytes = 60
                nActive = 6 '' Anzahl der Eingaenge
                Table = "quadalin.SPS_Config_OEM"
                Fields = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung"
                where = "where SPS_ConfigNr_OEM=" & SPS_ConfigNr
        End Select

        ReDim ReadBuf(Rows, nActive)
        If Not ReadXRowsXFields(Table, Fields, where, s, nActive, Rows, ReadBuf, IGNORE_ROWNOTFOUND, Reset, MemberValue, DbError, 0) Then
            ReadBuf = Nothing
            Return Nothing
        End If

        ' MemberValue 0 from ReadXRowsXFields means no config record was found. That is reported
        ' as a warning and not treated as a failure.
        If MemberValue = 0 Then
            '! --> Datensatz <SPS_ConfigNr> (<LeserName>) noch nicht vorhanden
            s1 = USINGX.using2S(lg(117), SPS_ConfigNr, name)
            My.Forms.onlineF.AddToText(s1, 9, False, False)
            s1 = USINGX.using1I(lg(118), SPS_ConfigNr)
            My.Forms.onlineF.AddToText(vbTab & s1, 12, False, False)
            ReadBuf = Nothing
            Return True
        End If

        ReDim Daten(nActive)

        ' For OEM, Daten(1..5) receives the four Z*_Edit_Ok flags and ZeitzonenNr, which decide
        ' which fields get patched later. For ACM, nActive - 1 is 0, so nothing is copied.
        For j = 1 To nActive - 1
            Daten(j) = ReadBuf(1, j)
        Next
        SPS_Picture = ReadBuf(1, nActive)
        ReadBuf = Nothing

        '--------------------------Daten aus SPS_Config_OEM nur 1-mal vorhanden---------------------------------------
        ' Holen der binaeren Daten aus der DB
        Fields = "HexData"
        Body = ""
        ' HexData holds the raw configuration image as a hex string. It is read from the same
        ' table and row as the description above.
        If Not Read_BinData(Table, Fields, where, Body, 4096, 0, Reset) Then
            Daten = Nothing
            Return Nothing
        End If

        s2 = Format2(SPS_ConfigNr, SPS_Picture)

        'SPS_Config_OEM {0} (Modell {1}) noch nicht enthalten
        s1 = USINGX.using2S(lg(117), s2, name)
        My.Forms.onlineF.AddToText(s1, 9, False, False)

        Body = Remove0(Body) 'remove 0 bytes from locations, which are not in use

        ' Each byte takes two hex characters, so an odd length cannot be sent. The length must
        ' also reach the minimum: 60 characters for OEM, 1 for ACM. A bad image is reported and
        ' skipped with True.
        If (Len(Body) Mod 2 = 1) Or (Len(Body) < EPromBytes) Then
            '!Datei roh: Byte-Laenge ungerade oder kleiner als es seien muesste
            s1 = lg(119)
            My.Forms.onlineF.AddToText(vbTab & s1, 12, False, False)
            Return True
        End If

        ' The second read takes the per-device values: Z66 for ACM (the time-zone string used
        ' later), or Z1 to Z4 plus ZeitzonenNr for OEM. Reading them by DeviceNr lets one shared
        ' config image be adapted to each device.
        If xDevice(dIdx).DeviceTyp2.Value = "32" OrElse xDevice(dIdx).DeviceTyp2.Value = "34" OrElse xDevice(dIdx).DeviceTyp2.Value = "36" OrElse xDevice(dIdx).DeviceTyp2.Value = "3C" OrElse xDevice(dIdx).DeviceTyp2.Value = "3E" OrElse xDevice(dIdx).DeviceTyp2.Value = "3F" Then
            nActive = 1 '' Anzahl der Eingaenge
            Table = "quadalin.ACM_SPS_Zuordnung"
            Fields = "Z66"
        Else
            nActive = 5 '' Anzahl der Eingaenge
            Table = "quadalin.OEM_SPS_Zuordnung"
            Fields = "Z1,Z2,Z3,Z4,ZeitzonenNr"
        End If
        where = "where DeviceNr=" & xDevice(dIdx).DeviceNr
        s = ""

        ReDim ReadBuf(Rows, nActive)
        ' A row that is not found is ignored (IGNORE_ROWNOTFOUND), so ReadBuf may keep its empty
        ' entries.
        If Not ReadXRowsXFields(Table, Fields, where, s, nActive, Rows, ReadBuf, IGNORE_ROWNOTFOUND, Reset, MemberValue, DbError, 0) Then
            ReadBuf = Nothing
            Daten = Nothing
            Return Nothing
        End If

        '-----------i=ZZ-----------


        If xDevice(dIdx).DeviceTyp2.Value = "32" OrElse xDevice(dIdx).DeviceTyp2.Value = "34" OrElse xDevice(dIdx).DeviceTyp2.Value = "36" OrElse xDevice(dIdx).DeviceTyp2.Value = "3C" OrElse xDevice(dIdx).DeviceTyp2.Value = "3E" OrElse xDevice(dIdx).DeviceTyp2.Value = "3F" Then
            '------------------ACM-------------------------------
            ZzNr_Edit_Ok.Value = ReadBuf(1, 1)
        Else
            '------------------OEM------------------------------

            For i = 1 To 5


                ' A device value overwrites the image only where the config's matching Edit_Ok
                ' flag is not "0"; otherwise the stored image value stays. Z1 to Z4 are written as
                ' 4 hex characters low byte first, and ZeitzonenNr as 2 characters at SPS_ZZ_OFS.
                If Daten(i) <> "0" Then
                    Select Case i
                        Case 1
                            Mid(Body, SPS_Z1_OFS, 4) = IntStringToHexLoHi(ReadBuf(1, 1))
                        Case 2
                            Mid(Body, SPS_Z2_OFS, 4) = IntStringToHexLoHi(ReadBuf(1, 2))
                        Case 3
                            Mid(Body, SPS_Z3_OFS, 4) = IntStringToHexLoHi(ReadBuf(1, 3))
                        Case 4
                            Mid(Body, SPS_Z4_OFS, 4) = IntStringToHexLoHi(ReadBuf(1, 4))
                        Case 5
                            Mid(Body, SPS_ZZ_OFS, 2) = ByteStringToHex(ReadBuf(1, 5))
                    End Select

                End If
            Next
        End If
        'i=ZZ
        ReadBuf = Nothing
        Daten = Nothing
        '-------------------------------Schreiben des Config_MFS-------------------------------

        If Not xDevice(dIdx).SPS_ConfigNr = SPS_ConfigNr Then
            ' Records on the device entry which config number is being downloaded.
            xDevice(dIdx).SPS_ConfigNr = SPS_ConfigNr
        End If

        'L=letzte anzahl der 128er Bloecke =seglen

        SegLen = (Len(Body) \ 128)

        ' Splits Body into 128-character segments of 64 bytes each. With 300 characters, SegLen
        ' becomes 3 and the last segment holds 44 characters (22 bytes). With 256 characters,
        ' SegLen is 2 and the last segment is a full 128.
        EPromBytes = Len(Body) Mod 128

        If EPromBytes = 0 Then
            EPromBytes = 128
        Else
            SegLen = SegLen + 1
        End If

        ' Before any segment, a single byte "60" is sent to address 0 with command F8. After all
        ' segments, the same is done with "61".
        SPS_EpromLen(1) = 1
        SPS_EpromBuf(1) = "60"

        '- ruecksetzen des DS

        xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

        ' If this first send fails, nothing else is sent and the failure is stored through
        ' Insert_OnlineCmdFailed.
        progdev(1, "F8", 0)

        If ProgFailed(dIdx) Then
            ' Status eintragen
            Config_SPS_OEM_ACM = Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
            Exit Function
        Else
            For L = 1 To SegLen '             segmente uebertragen
                ' A segment is sent only while the device is back in onlSTAT_GETDATA. Once a send
                ' leaves it otherwise, the remaining loop passes do nothing.
                If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then

                    ' SegStart is the 1-based character position. (SegStart - 1) \ 2 converts it
                    ' to the byte address, so segment 2 starts at character 129 and is written to
                    ' address 64.
                    SegStart = ((L - 1) * 128) + 1

                    If L = SegLen Then
                        SPS_EpromLen(1) = (EPromBytes \ 2)
                        SPS_EpromBuf(1) = Mid(Body, SegStart, EPromBytes)
                    Else
                        SPS_EpromLen(1) = 64
                        SPS_EpromBuf(1) = Mid(Body, SegStart, 128)
                    End If

                    xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

                    progdev(1, "F8", (SegStart - 1) \ 2)


                    If ProgFailed(dIdx) Then
                        ' Status eintragen
                        Config_SPS_OEM_ACM = Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                        Exit Function
                    End If
                End If

            Next

            '!!!Hier beginnt das gruosse Spiel mit der Zeitzone!!!!!!!

            '---------ZzNr_Edit_Ok schreiben
            If xDevice(dIdx).DeviceTyp2.Value = "32" OrElse xDevice(dIdx).DeviceTyp2.Value = "34" OrElse xDevice(dIdx).DeviceTyp2.Value = "36" OrElse xDevice(dIdx).DeviceTyp2.Value = "3C" OrElse xDevice(dIdx).DeviceTyp2.Value = "3E" OrElse xDevice(dIdx).DeviceTyp2.Value = "3F" Then
                'Acm Geraet

                If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then
                    ' ACM only: five time-zone records are sent one by one with command T8. Each
                    ' record's value is taken from Z66: a 2-character byte at position 1, then
                    ' 4-character values at 3, 7, 11 and SPS_ZZ_OFS_ACM.
                    For L = 0 To 4
                        Select Case L
                            Case 0
                                idx = valHexStrB(Mid(ZzNr_Edit_Ok.Value, 1, 2))
                            Case 1
                                idx = valHexStrI(Mid(ZzNr_Edit_Ok.Value, 3, 4))
                            Case 2
                                idx = valHexStrI(Mid(ZzNr_Edit_Ok.Value, 7, 4))
                            Case 3
                                idx = valHexStrI(Mid(ZzNr_Edit_Ok.Value, 11, 4))
                            Case 4
                                idx = valHexStrI(Mid(ZzNr_Edit_Ok.Value, SPS_ZZ_OFS_ACM, 4))
                        End Select
                        ' Record format: L with width 2, followed by the value with width 4.
                        s = hex0(L, 2) & hex0(idx, 4)
                        ' The record goes through domcom's EPROM buffer instead of the SPS slots,
                        ' and progdev gets -1 as its address.
                        domcom.Set_EpromAddr(3, -1)
                        domcom.Set_EpromHexBuf(s)

                        xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

                        progdev(1, "T8", -1)


                        If ProgFailed(dIdx) Then
                            ' Status eintragen
                            Config_SPS_OEM_ACM = Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")

                            ' Any failed record ends the function with Insert_OnlineCmdFailed's
                            ' result.
                            Exit Function  ' Abbruch mit false kann nicht sein, da sonst bei erneutem Download und In_Betrieb-Status des MFS der Downl. abgebrochen wuerde
                        End If

                    Next
                End If
            End If

            ' The closing "61" byte is sent only if every earlier step left the device in
            ' onlSTAT_GETDATA.
            If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then
                SPS_EpromLen(1) = 1
                SPS_EpromBuf(1) = "61"

                xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

                progdev(1, "F8", 0)


                If ProgFailed(dIdx) Then
                    ' Status eintragen
                    Config_SPS_OEM_ACM = Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")

                    Exit Function  ' Abbruch mit false kann nicht sein, da sonst bei erneutem Download und In_Betrieb-Status des MFS der Downl. abgebrochen wuerde
                End If
            End If
            'zs
            If xDevice(dIdx).DeviceTyp2.Value = "32" OrElse xDevice(dIdx).DeviceTyp2.Value = "34" OrElse xDevice(dIdx).DeviceTyp2.Value = "36" OrElse xDevice(dIdx).DeviceTyp2.Value = "3C" OrElse xDevice(dIdx).DeviceTyp2.Value = "3E" OrElse xDevice(dIdx).DeviceTyp2.Value = "3F" Then
                If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then
                    ' The description (SPS_Picture) is padded or cut to 32 characters and sent in
                    ' hex through domcom with command Q8.
                    ZzName_Edit_Ok.Value = SPS_Picture
                    s = StringToHex2x(ZzName_Edit_Ok.Value)
                    domcom.Set_EpromAddr(32, -1)
                    domcom.Set_EpromHexBuf(s)
                    xDevice(dIdx).OnlineStatus = onlSTAT_SENDING
                    progdev(1, "Q8", -1)


                    If ProgFailed(dIdx) Then
                        ' Status eintragen
                        Config_SPS_OEM_ACM = Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")

                        Exit Function  ' Abbruch mit false kann nicht sein, da sonst bei erneutem Download und In_Betrieb-Status des MFS der Downl. abgebrochen wuerde
                    End If
                    xDevice(dIdx).OnlineStatus = onlSTAT_SENDING
                    ' The final X command is allowed to fail: its failure is cleared and the
                    ' status is set back to onlSTAT_GETDATA, so the download still counts as
                    ' successful and can be journaled.
                    progdev(1, "X", -1)
                    If ProgFailed(dIdx) Then
                        ProgFailed(dIdx) = False
                        xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA
                    End If
                End If
            End If

            '--------------------------Hinweis, dass Download erfolgreich ----------------------------------
            If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then

                ' The journal entry uses s2, the text from Format2 of config number and
                ' description, limited to at most 30 characters. The operator name is written in
                ' lower case in angle brackets.
                If DoJournal Then
                    Dim Ptg As String

                    Ptg = fmStrL(s2, MinI(Len(s2), 30))
                    s = USINGX.using1S(lg(114), Ptg)

                    zklammerauf = name & " : " & s

                    eckigZu = "<" & LCase(bediener) & ">"

                    Write_Journal("U", TBL_LESER, zklammerauf, eckigZu, xDevice(dIdx).DeviceMndt, False)

                End If
            End If
        End If
        ' True is returned even when a send step was skipped because the status was not
        ' onlSTAT_GETDATA. Only failed reads and recorded send failures produce another result.
        Return True

    End Function

    ''' <summary>
    ''' Downloads an MFS SPS configuration as three hex blocks: TAB_VZ (9 bytes), then "00" plus
    ''' TAB_UND and TAB_UNDINV (84 bytes), then "01" plus TAB_ODER and TAB_ODERINV (84 bytes). Z1 to
    ''' Z4 and ZeitzonenNr from MFS_SPS_Zuordnung are patched into the first block. Return values
    ''' follow Config_SPS_OEM_ACM: skips return True, failed reads return False.
    ''' </summary>
    Public Function Config_SPS_MFS(ByVal DeviceNr As Integer, ByVal dIdx As Integer, ByVal DoJournal As Boolean) As Boolean
        Dim Idx As Integer
        Dim name As String   'sPS_s
        Dim s As String
        Dim s1 As String
        Dim s2 As String
        Dim s3 As String
        Dim Table As String
        Dim Fields As String
        Dim Where As String
        Dim Pattern As String
        Dim Newpattern As String
        Dim Body As String
        Dim Daten() As String
        Dim ReadBuf(,) As String
        Dim SPS_ConfigNr As Integer
        Dim RepName As Integer    'spsP_n
        Dim SPS_Picture As String   'sPs_n
        Dim gefunden As Boolean
        Dim unbekannt As Boolean
        Dim leer As Boolean

        Dim Rows As Integer
        Dim Fields_xList As Boolean
        Dim Done As Boolean
        Dim Reset As Boolean
        Dim nActive As Integer
        Dim DbError As Boolean
        Dim MemberValue As Integer
        Dim dName As String

        dName = LeserNameX50(xDevice(dIdx))

        ' This routine tests DeviceTyp1, while the callers dispatch on DeviceTyp2. A device whose
        ' DeviceTyp1 is not "12" gets the lg(115)/lg(116) messages and is skipped with True.
        Select Case xDevice(dIdx).DeviceTyp1.Value
            Case "12"
                'ok
            Case Else
                'nicht eingebauter MFS-Typ 
                s = USINGX.using1S(lg(115), dName)
                My.Forms.onlineF.AddToText(s, 9, False, False)

                s = USINGX.using1S(lg(116), dName)
                My.Forms.onlineF.AddToText(vbTab & s, 12, False, False)

                Return True
        End Select

        ' Expected byte lengths of the three blocks. They are compared below with the hex strings,
        ' which must hold twice as many characters.
        SPS_EpromLen(1) = 9
        SPS_EpromLen(2) = 84
        SPS_EpromLen(3) = 84

        SPS_ConfigNr = Get_SPS_ConfigNr("12", DeviceNr, DbError)

        If DbError Then Exit Function
        If SPS_ConfigNr = 0 Then
            Return True
        End If

        'Lesen des MFS-Abzugsmusters aus den SPS_Config Zuordnungen
        Rows = 1

        nActive = 6 '' Anzahl der Eingaenge

        ReDim ReadBuf(Rows, nActive)

        Table = "quadalin.SPS_Config"
        Fields = "Beschreibung,TAB_VZ,TAB_UND,TAB_UNDINV,TAB_ODER,TAB_ODERINV"
        Where = "where SPS_ConfigNr=" & SPS_ConfigNr
        s = ""

        If Not ReadXRowsXFields(Table, Fields, Where, s, nActive, Rows, ReadBuf, IGNORE_ROWNOTFOUND, Reset, MemberValue, DbError, 0) Then
            ReadBuf = Nothing
            Return Nothing
        End If

        ' No config record: warn and skip with True.
        If MemberValue = 0 Then
            '! --> Datensatz <SPS_ConfigNr> (<LeserName>) noch nicht vorhanden
            s1 = USINGX.using2S(lg(117), SPS_ConfigNr, dName)
            My.Forms.onlineF.AddToText(s1, 9, False, False)
            s1 = USINGX.using1I(lg(118), SPS_ConfigNr)
            My.Forms.onlineF.AddToText(vbTab & s1, 12, False, False)
            ReadBuf = Nothing
            Return True
        End If

        ' SPS_Picture is the text from Format2 of config number and description. It is used for
        ' the header message and the journal.
        SPS_Picture = FUNCTIONS.Format2(SPS_ConfigNr, ReadBuf(1, 1))

        s1 = USINGX.using2S(lg(117), SPS_Picture, dName)
        My.Forms.onlineF.AddToText(s1, 9, False, False)


        SPS_EpromBuf(1) = ReadBuf(1, 2)
        ' The leading "00" and "01" bytes make up part of the 84 bytes: 1 + 83 from the two
        ' tables.
        SPS_EpromBuf(2) = "00" & ReadBuf(1, 3) & ReadBuf(1, 4)
        SPS_EpromBuf(3) = "01" & ReadBuf(1, 5) & ReadBuf(1, 6)

        ReadBuf = Nothing

        For Idx = 1 To 3
            ' Any block of the wrong size stops the download before anything is sent. For example,
            ' a TAB_VZ of 16 characters does not match 9 * 2 = 18.
            If SPS_EpromLen(Idx) * 2 <> Len(SPS_EpromBuf(Idx)) Then
                '!Aufbereitung des roh-dm2 nicht korrekt
                s1 = lg(119)
                'Ausgabe ohne Fehlerfeld in das Schriftfeld
                My.Forms.onlineF.AddToText(vbTab & s1, 12, False, False)

                Return True
            End If
        Next

        '**********************Holen des HexByte-Abzugsmusters aus der tabelle MFS_SPS_Zuordnung

        nActive = 5 '' Anzahl der Eingaenge
        ReDim ReadBuf(Rows, nActive)

        Table = "quadalin.MFS_SPS_Zuordnung"
        Fields = "Z1,Z2,Z3,Z4,ZeitzonenNr"
        Where = "where DeviceNr=" & DeviceNr
        s = ""

        If Not ReadXRowsXFields(Table, Fields, Where, s, nActive, Rows, ReadBuf, IGNORE_ROWNOTFOUND, Reset, MemberValue, DbError, 0) Then
            ReadBuf = Nothing
            Return Nothing
        End If

        ' Zn is converted to 4 hex characters and written low byte first at character (n*4)-3. For
        ' example, Z1 = 300 gives "012C", which is stored as "2C01" in characters 1 to 4. A value
        ' of 0 leaves the block's own bytes.
        For Idx = 1 To 4
            'Z1..Z4 Konvertiere in Integerformat
            s = hex0(valI(ReadBuf(1, Idx)), 4)
            s3 = Right(s, 2)
            s2 = Left(s, 2)
            If (s3 & s2 <> "0000") Then
                'Damit die Aenderung nicht zu einem schreiben der geaenderten Zeitzone fuehrt
                Mid(SPS_EpromBuf(1), (Idx * 4) - 3, 2) = s3
                Mid(SPS_EpromBuf(1), (Idx * 4) - 1, 2) = s2
            End If
        Next
        Idx = 5
        ' ZeitzonenNr is always written, even when 0, as 2 characters at position 17, which is the
        ' ninth and last byte of block 1.
        s = hex0(valI(ReadBuf(1, Idx)), 2)

        'z5 DS_ZeitzonenNr
        'Z6 entfaellt, weil es unbenutzt ist (kein EPROM-Speicherplatz reserviert)
        Mid(SPS_EpromBuf(1), (Idx * 4) - 3, 2) = s

        If xDevice(dIdx).SPS_ConfigNr <> SPS_ConfigNr Then
            xDevice(dIdx).SPS_ConfigNr = SPS_ConfigNr
        End If

        xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

        ' Block 1 is sent first with F8. A failure only ends the function if recording it with
        ' Insert_OnlineCmdFailed itself fails.
        progdev(1, "F8", -1)

        If ProgFailed(dIdx) Then
            ' Status eintragen
            If Not Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "") Then Exit Function
        End If

        If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then
            ' Blocks 2 and 3 are moved into slots 1 and 2 so that the two-block send G8 (first
            ' argument 2) finds them.
            SPS_EpromLen(1) = SPS_EpromLen(2)
            SPS_EpromLen(2) = SPS_EpromLen(3)
            SPS_EpromBuf(1) = SPS_EpromBuf(2)
            SPS_EpromBuf(2) = SPS_EpromBuf(3)

            xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

            progdev(2, "G8", -1)

            If ProgFailed(dIdx) Then
                ' Status eintragen
                If Not Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "") Then Exit Function
            End If

            If xDevice(dIdx).OnlineStatus = onlSTAT_GETDATA Then

                ' Journal text as in Config_SPS_OEM_ACM: the device name, the lg(114) text with
                ' the description cut to at most 30 characters, and the operator name.
                If DoJournal Then

                    Dim Ptg As String

                    Ptg = fmStrL(SPS_Picture, MinI(Len(SPS_Picture), 30))
                    s = USINGX.using1S(lg(114), Ptg)
                    s = dName & " : " & s

                    s1 = "<" & LCase(bediener) & ">"

                    Write_Journal("U", TBL_LESER, s, s1, xDevice(dIdx).DeviceMndt, False)
                End If

            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Sends the DX_C1 value of a PTG device (DeviceTyp1 "18"), exactly 6 bytes as 12 hex
    ''' characters, with F8. An empty value sends nothing and returns True; a value of the wrong
    ''' length is reported and also returns True.
    ''' </summary>
    Public Function Config_PTG_IO(ByVal dIdx As Integer) As Boolean
        Dim name As String
        Dim s As String
        Dim s1 As String
        Dim Table As String
        Dim fName As String
        Dim Where As String
        Dim DbError As Boolean
        Dim eCnt As Byte

        name = LeserNameX50(xDevice(dIdx))

        If xDevice(dIdx).DeviceTyp1.Value <> "18" Then Return True 'nur f. PTG

        SPS_EpromLen(1) = 6

        Table = "quadalin.Devices"
        fName = "DX_C1"
        Where = "where DeviceNr=" & xDevice(dIdx).DeviceNr
        ' A database error leaves by Exit Function and returns False.
        s = Get_Field(Table, fName, Where, DbError)
        If DbError Then Exit Function

        If s = "" Then Return True

        s1 = USINGX.using1S(lg(181), name)
        My.Forms.onlineF.AddToText(s1, 9, False, False)

        SPS_EpromBuf(1) = s '' Zum Schreiben in die Eprom-Adressen 0xE5 bis 0xEA

        ' Example: "0102030405" has 10 characters instead of 12, so the lg(145)/lg(180) message is
        ' shown together with the value and nothing is sent.
        If SPS_EpromLen(1) * 2 <> Len(SPS_EpromBuf(1)) Then
            s1 = lg(145) & ": " & lg(180)
            s1 = FUNCTIONS.Format2(s1, s)
            'Ausgabe ohne Fehlerfeld in das Schriftfeld
            My.Forms.onlineF.AddToText(vbTab & s1, 12, False, False)

            Return True
        End If

        ' The sent value is also stored on the device entry as EpromType.
        If xDevice(dIdx).EpromType <> s Then xDevice(dIdx).EpromType = s

        xDevice(dIdx).OnlineStatus = onlSTAT_SENDING

        progdev(1, "F8", -1)

        If ProgFailed(dIdx) Then
            ' Status eintragen
            If Not Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "") Then Exit Function
        End If

        ' Only when PassControlActive is set and the device's UmStatus is above 0 are two PTG
        ' commands sent: 127 first, then 74, and the second only if Send_PtgCmd reports success
        ' for the first.
        If PassControlActive Then
            If xDevice(dIdx).UmStatus > 0 Then
                eCnt = 127

                If Send_PtgCmd(dIdx, eCnt) Then
                    eCnt = 74

                    Send_PtgCmd(dIdx, eCnt)

                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' DeviceNr -1 handles every active device flagged by ProgDeviceX, 0 handles every active
    ''' device, and any other value handles that single device. In the two loops a False result from
    ''' a configuration routine ends the whole run; in the single-device case results are ignored.
    ''' </summary>
    Public Sub Prog_SPS_Config(ByVal DeviceNr As Integer, ByVal DoJournal As Boolean)
        Dim s As String = lg(115) 'write in text, that failed
        Dim s1 As String = lg(181) 'write in text, that failed
        Dim Table As String
        Dim DbError As Boolean
        Dim PhoneN As String
        Dim sDevice As String
        Dim sMsg As String

        ' A run that has been cancelled does nothing.
        If CancelProgram Then Exit Sub

        Select Case DeviceNr
            Case -1
                For i As Integer = 1 To ActiveDevices
                    If ProgDeviceX(i) Then
                        Select Case xDevice(i).DeviceTyp2.Value
                            ' Only these type codes take part. For each one either the matching
                            ' configuration routine runs, or, if the device is offline, a
                            ' not-online message is shown.
                            Case "12", "15", "18", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"
                                If xDevice(i).OnlineStatus = onlSTAT_GETDATA Then
                                    Select Case xDevice(i).DeviceTyp2.Value
                                        Case "18" '' PTG
                                            If Not Config_PTG_IO(i) Then Exit Sub
                                        Case "12" '' MFS
                                            If Not Config_SPS_MFS(xDevice(i).DeviceNr, i, DoJournal) Then Exit Sub
                                        Case "15", "32", "34", "36", "3C", "3E", "3F" '' OEM oder ACM
                                            ' ACM types 36, 3E and 3F get Config_ACM3, and 3C gets
                                            ' Config_ACM3C, only after the OEM/ACM download
                                            ' returned True.
                                            If Not Config_SPS_OEM_ACM(xDevice(i).DeviceNr, i, DoJournal) Then Exit Sub
                                            Select Case xDevice(i).DeviceTyp2.Value
                                                Case "36", "3E", "3F"
                                                    If Not Config_ACM3(i) Then Exit Sub
                                                Case "3C"
                                                    If Not Config_ACM3C(i) Then Exit Sub
                                            End Select
                                        Case "22", "47", "4B", "4F" '' Bridge mit und ohne Serial, Bestelliste
                                            If Not Config_PRO_IO(i) Then Exit Sub
                                        Case "26", "2E", "2F", "48", "28"
                                            If Not Config_PRO_IO(i) Then Exit Sub
                                        Case "50", "53", "58", "5C", "62", "71"
                                            If Not Config_PRO_IO(i) Then Exit Sub
                                    End Select
                                Else
                                    ' Offline device: PTG, bridge and the other Config_PRO_IO
                                    ' types use the lg(181) text, while MFS, OEM and ACM use
                                    ' lg(115).
                                    PhoneN = LeserNameX50(xDevice(i))
                                    Select Case xDevice(i).DeviceTyp2.Value
                                        Case "18", "22", "47", "4B", "4F"
                                            sMsg = USINGX.using1S(s1, PhoneN)
                                        Case "26", "2E", "2F", "48", "28"
                                            sMsg = USINGX.using1S(s1, PhoneN)
                                        Case "50", "53", "58", "5C", "62", "71"
                                            sMsg = USINGX.using1S(s1, PhoneN)
                                        Case Else
                                            sMsg = USINGX.using1S(s, PhoneN)
                                    End Select
                                    My.Forms.onlineF.AddToText(sMsg, 9, False, False)
                                    sDevice = LeserNameX(xDevice(i))
                                    Display_NotOnline(xDevice(i).DeviceTyp1.Value, sDevice)
                                    ' With local programming active the failure is only flagged in
                                    ' ProgFailed; otherwise it is stored as a failed CS command.
                                    If LocalProgIsActive Then
                                        ProgFailed(i) = True
                                    Else
                                        Insert_OnlineCmdFailed(i, "CS", xDevice(i).DeviceNr, 0, "")
                                    End If
                                End If
                        End Select
                    End If
                Next

            ' Same as -1 but without the ProgDeviceX filter and without the local-programming
            ' branch: an offline device always gets a failed CS command stored.
            Case 0
                For i As Integer = 1 To ActiveDevices
                    Select Case xDevice(i).DeviceTyp2.Value
                        Case "12", "15", "18", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"
                            If xDevice(i).OnlineStatus = onlSTAT_GETDATA Then
                                Select Case xDevice(i).DeviceTyp2.Value
                                    Case "18" '' PTG
                                        If Not Config_PTG_IO(i) Then Exit Sub
                                    Case "12" '' MFS
                                        If Not Config_SPS_MFS(xDevice(i).DeviceNr, i, DoJournal) Then Exit Sub
                                    Case "15", "32", "34", "36", "3C", "3E", "3F" '' OEM oder ACM
                                        If Not Config_SPS_OEM_ACM(xDevice(i).DeviceNr, i, DoJournal) Then Exit Sub
                                        Select Case xDevice(i).DeviceTyp2.Value
                                            Case "36", "3E", "3F"
                                                If Not Config_ACM3(i) Then Exit Sub
                                            Case "3C"
                                                If Not Config_ACM3C(i) Then Exit Sub
                                        End Select
                                    Case "22", "47", "4B", "4F" '' Bridge mit und ohne Serial, Bestelliste
                                        If Not Config_PRO_IO(i) Then Exit Sub
                                    Case "26", "2E", "2F", "48", "28"
                                        If Not Config_PRO_IO(i) Then Exit Sub
                                    Case "50", "53", "58", "5C", "62", "71"
                                        If Not Config_PRO_IO(i) Then Exit Sub
                                End Select
                            Else
                                PhoneN = LeserNameX50(xDevice(i))
                                Select Case xDevice(i).DeviceTyp2.Value
                                    Case "18", "22", "47", "4B", "4F"
                                        sMsg = USINGX.using1S(s1, PhoneN)
                                    Case "26", "2E", "2F", "48", "28"
                                        sMsg = USINGX.using1S(s1, PhoneN)
                                    Case "50", "53", "58", "5C", "62", "71"
                                        sMsg = USINGX.using1S(s1, PhoneN)
                                    Case Else
                                        sMsg = USINGX.using1S(s, PhoneN)
                                End Select
                                My.Forms.onlineF.AddToText(sMsg, 9, False, False)
                                sDevice = LeserNameX(xDevice(i))
                                Display_NotOnline(xDevice(i).DeviceTyp1.Value, sDevice)
                                Insert_OnlineCmdFailed(i, "CS", xDevice(i).DeviceNr, 0, "")
                            End If
                    End Select
                Next

            Case Else
                Dim i As Integer
                ' Single device: an index above 0 means the number is among the active devices;
                ' otherwise the type and name come from the database.
                i = Get_DeviceIndex(DeviceNr)

                If i > 0 Then
                    If xDevice(i).OnlineStatus = onlSTAT_GETDATA Then
                        Select Case xDevice(i).DeviceTyp2.Value
                            Case "12"
                                Call Config_SPS_MFS(DeviceNr, i, DoJournal)
                            Case "18"
                                Call Config_PTG_IO(i)
                            Case "15", "32", "34", "36", "3C", "3E", "3F"
                                If Config_SPS_OEM_ACM(DeviceNr, i, DoJournal) Then
                                    Select Case xDevice(i).DeviceTyp2.Value
                                        Case "36", "3E", "3F"
                                            Call Config_ACM3(i)
                                        Case "3C"
                                            Call Config_ACM3C(i)
                                    End Select
                                End If
                            Case "22", "47", "4B", "4F"  '' Bridge mit und ohne Serial, Bestelliste
                                Call Config_PRO_IO(i)
                            Case "26", "2E", "2F", "48", "28"
                                Call Config_PRO_IO(i)
                            Case "50", "53", "58", "5C", "62", "71"
                                Call Config_PRO_IO(i)
                            ' Types outside the listed cases fall to Config_SPS_MFS, which itself
                            ' skips any device whose DeviceTyp1 is not "12".
                            Case Else
                                Call Config_SPS_MFS(DeviceNr, i, DoJournal)
                        End Select
                        ' Once the online device has been handled, the offline reporting below is
                        ' skipped.
                        Exit Sub
                    End If
                    PhoneN = LeserNameX50(xDevice(i))
                    Select Case xDevice(i).DeviceTyp2.Value
                        Case "18", "22", "47", "4B", "4F"
                            sMsg = USINGX.using1S(s1, PhoneN)
                        Case "26", "2E", "2F", "48", "28"
                            sMsg = USINGX.using1S(s1, PhoneN)
                        Case "50", "53", "58", "5C", "62", "71"
                            sMsg = USINGX.using1S(s1, PhoneN)
                        Case Else
                            sMsg = USINGX.using1S(s, PhoneN)
                    End Select
                    My.Forms.onlineF.AddToText(sMsg, 9, False, False)
                    sDevice = LeserNameX(xDevice(i))
                    ' In the single-device case a failed command is recorded only when
                    ' Display_NotOnline returns True.
                    If Display_NotOnline(xDevice(i).DeviceTyp1.Value, sDevice) Then
                        Insert_OnlineCmdFailed(i, "CS", xDevice(i).DeviceNr, 0, "")
                    End If
                    Exit Sub
                End If

                'DeviceNr ist in QuadaLin nicht eingetragen
                Dim Typ As String
                Dim lName As String

                ' Device not among the active devices: Insert_OnlineCmdFailed is called with index
                ' 0 and the raw DeviceNr, and again only when Display_NotOnline returns True.
                Typ = Get_DeviceTyp(DeviceNr, DbError)
                lName = Get_LeserName50(DeviceNr)

                Select Case Typ
                    Case "18", "22", "47", "4B", "4F"
                        sMsg = USINGX.using1S(s1, lName)
                    Case "26", "2E", "2F", "48", "28"
                        sMsg = USINGX.using1S(s1, lName)
                    Case "50", "53", "58", "5C", "62", "71"
                        sMsg = USINGX.using1S(s1, lName)
                    Case Else
                        sMsg = USINGX.using1S(s, lName)
                End Select

                My.Forms.onlineF.AddToText(sMsg, 9, False, False)
                lName = Get_LeserName(DeviceNr)
                If Display_NotOnline(Typ, lName) Then
                    Insert_OnlineCmdFailed(0, "CS", DeviceNr, 0, "")
                End If
        End Select
    End Sub
End Module
