' Builds binary descriptor records for a set of devices and stores them in DOMCOM1.dalvobex, one
' entry per device row. The devices are either those assigned to a handheld or those in a
' comma-separated device number list. Rows from quadalin.VDevices are read into the array b. For a
' PDA destination, each row's resolved device type selects how a 20-byte Desc and a 10-byte dt are
' filled from hex columns, additional readers, transponder mode settings and device other data.
' Otherwise only the rebuilt text is stored. Each stored device number is appended to
' HANDHELD1.SelectedHhXxx, and found gets the row count only when the whole loop finishes.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module DEVICE1


    ''' <summary>
    ''' xDeviceNr is a handheld number when IsHandheld is set, otherwise a comma-separated device
    ''' number list. The result is True, with found set to the number of rows, only if every row was
    ''' stored. Every early exit leaves the result False and found 0.
    ''' </summary>
    Public Function Prepare_DeviceDesc(ByVal xDeviceNr As String, ByVal IsHandheld As Boolean, ByVal EmptyDevDscProg As Boolean, ByVal DestIsPDA As Boolean, ByRef found As Integer) As Boolean
        ' Assigning to Value pads or cuts the text to exactly 20 characters, so col_text is used
        ' to force each text field to 20 characters.
        Dim col_text As FixedLengthString = New FixedLengthString(20)
        Dim Max_Rows As Integer
        Dim Act_Rows As Integer
        Dim Max_Fields As Integer
        Dim FieldDesc As String
        Dim WhereClause As String
        Dim Xany As String
        Dim OrderByClause As String
        Dim i As Integer
        Dim j As Integer
        Dim IsFirstTime, ok, errFlag As Boolean
        Dim GroupID As Integer
        Dim HHQuery As String
        Dim b(,) As String
        Dim TrsNr As Integer
        Dim anlBuf As String
        Dim dt, trsadr As String
        Dim TrsNrIntell As Integer
        Dim Desc As String
        Dim Desc1 As String
        Dim DevTyp As String
        Dim xval As String
        Dim kanal As Boolean

        Prepare_DeviceDesc = False
        found = 0
        anlBuf = ""
        If IsHandheld Then
            ' For a handheld the total number of devices in the table is used as an upper bound
            ' for the array size, because the assigned devices are not counted first.
            Max_Rows = Get_Count("quadalin.Devices", "", 1, errFlag)
            If errFlag Then GoTo ExitNow0
        Else
            ' Each comma-separated entry is one device, so "12,15,20" gives UBound 2 and 3 rows.
            ' MaxI keeps the bound at least 1 so the array is never sized to zero rows.
            Max_Rows = MaxI(UBound(Split(xDeviceNr, ",", -1, CompareMethod.Text)) + 1, 1)
        End If

        Max_Fields = 10
        ' The array is sized 0..Max_Rows by 0..Max_Fields, but rows and columns are used from
        ' index 1.
        ReDim b(Max_Rows, Max_Fields)
        ' The column order fixes the indexes used below: b(j,1) type, 2 serial, 3 text, 5 device
        ' number, 6 transponder count, 7 DX_C1, 8 DX_S4, 9 DX_I4, 10 DX_S3.
        FieldDesc = "DeviceTyp,DeviceSerienNr,Beschreibung,DT_Beschreibung,DeviceNr,Max_Transponder,DX_C1,DX_S4,DX_I4,DX_S3"
        If IsHandheld Then
            ' The inner select is used as a subquery, so the handheld case filters on every device
            ' assigned to that handheld number.
            HHQuery = using1S("select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=#", xDeviceNr)
            WhereClause = "where DeviceNr in (" & HHQuery & ")"
        Else
            WhereClause = using1S("where DeviceNr in (#)", xDeviceNr)
        End If
        OrderByClause = "order by DeviceTyp, DeviceSerienNr"

        CheckMandant = True

        ' On success b holds Act_Rows rows starting at row 1. On failure the function leaves with
        ' the result still False.
        If Not ReadXRowsXFields("quadalin.VDevices", FieldDesc, WhereClause, OrderByClause, Max_Fields, Max_Rows, b, 100, Act_Rows, IsFirstTime, 0, 0) Then
            b = Nothing
            Exit Function
        End If
        ' The list of device numbers is rebuilt from empty on each call.
        HANDHELD1.SelectedHhXxx = ""

        If Act_Rows > 0 Then
            ' These defaults are set once before the loop. Non-PDA rows never change Desc, dt or
            ' Xany, so they are stored with all-zero Desc, all-0xFF dt and a blank Xany.
            Xany = Space(20)
            col_text.Value = StringC(Chr(0), 20) ' Besser als Space(20)
            Desc = col_text.Value
            dt = StringC(Chr(255), 10)

            ' The count is set before any entry is filled, so it equals Act_Rows even if the loop
            ' exits early.
            DOMCOM1.dalvobex.DescCount = Act_Rows
            Dim k, idx As Integer
            Dim xcall As String
            For j = 1 To Act_Rows
                TrsNr = valI(b(j, 5), False)
                DevTyp = b(j, 1)
                kanal = False
                xcall = ""

                ' Type "42" is a carrier whose real type comes from its other data. The resolved
                ' type in xcall drives the Select below and is the type stored, while kanal
                ' remembers the carrier case.
                If DevTyp = "42" Then ' get OtherData for real Device Type
                    ok = Get_DeviceOtherData(TrsNr, 300, "DeviceTyp", xcall, "")
                    ' Descriptors already stored for earlier rows stay in dalvobex when this exits.
                    If ok = False Then Exit Function
                    kanal = True
                Else
                    xcall = DevTyp
                End If

                'PDA?
                If DestIsPDA Then
                    ' The stored text is split at character 20. The first part becomes Desc1 and
                    ' the rest becomes Xany, and each is padded or cut to 20 characters by
                    ' col_text.
                    col_text.Value = Mid(b(j, 3), 1, 20)
                    Desc1 = col_text.Value
                    col_text.Value = Mid(b(j, 3), 21)
                    Xany = col_text.Value
                    ' Desc and dt are reset for each PDA row so that bytes not written for one
                    ' type do not carry over from the previous row.
                    Desc = StringC(Chr(0), 20)
                    dt = StringC(Chr(255), 10)
                    TrsNrIntell = valI(b(j, 6), False)
                    Dim u As Integer
                    Select Case xcall
                        Case "15" ' Command "15": IWS and PKC1 and ELM
                            ' A 20-character DX_C1 is taken as 10 hex pairs, written as 10 raw
                            ' bytes into Desc positions 1 to 10. Any other length falls back to
                            ' the page and key defaults.
                            If Len(b(j, 7)) = 20 Then
                                k = &H1
                                For idx = 1 To 10
                                    u = valHexStrB(Mid(b(j, 7), k, 2))
                                    Mid(Desc, idx, 1) = Chr(u)
                                    incrI(k, 2)
                                Next
                            Else
                                If TrsNrIntell > 1000 Then
                                    Mid(Desc, 1, 1) = Chr(&H3F)   'Pages B,C,D -> Next_Page
                                Else
                                    Mid(Desc, 1, 1) = Chr(&H3)       'Page A
                                End If
                                Mid(Desc, 2, 1) = Chr(&H1)           '1 key = 1 function
                            End If


                        Case "16" 'Command "16": PWS
                            Mid(Desc, 1, 1) = Chr(&H3F)   'Pages B,C,D -> Next_Page

                        Case "32", "34" 'Command "32"/"34": Vx with Pos and ALARM
                            If TrsNrIntell > 1000 Then
                                Mid(Desc, 1, 1) = Chr(&HF)   'Pages B,C,D -> Next_Page
                            Else
                                Mid(Desc, 1, 1) = Chr(&H3)       'Page A
                            End If

                            trsadr = ""
                            ' Up to three additional readers are fetched. The first one that does
                            ' not return exactly 10 hex characters ends the search, so only
                            ' readers in sequence count.
                            For i = 1 To 3
                                If Not Get_AdditionalReader(DevTyp, TrsNr, i, anlBuf) Then
                                    b = Nothing
                                    Exit Function
                                End If
                                If Len(anlBuf) <> 10 Then Exit For
                                trsadr = trsadr & anlBuf
                            Next

                            If trsadr = "" Then 'No Additional Reader
                                Mid(Desc, 2, 1) = Chr(&H0)
                            Else
                                ' Each reader contributes 10 hex characters, which is 5 bytes. Two
                                ' readers give a 20-character trsadr, so i is 2, byte 2 is 2, and
                                ' 10 bytes go to Desc positions 3 to 12.
                                i = Len(trsadr) \ 10 'Length / 10
                                Mid(Desc, 2, 1) = Chr(i)

                                k = 1 'Write Desc
                                For idx = 1 To (i * 5)
                                    u = valHexStrB(Mid(trsadr, k, 2))
                                    Mid(Desc, idx + 2, 1) = Chr(u)
                                    incrI(k, 2)
                                Next
                            End If
                        Case "26", "36" 'Command "26": RFE-Z1(imm) and RFE-Z2(intell) and RFE-30
                            Dim AnlBuf0, TrsHex As String

                            ' Thirty 'F' characters prefill three 10-character reader slots. Slots
                            ' with no reader therefore decode to 0xFF bytes.
                            AnlBuf0 = StringS(UCase("f"), 30)
                            For i = 1 To 3
                                If Not Get_AdditionalReader(xcall, TrsNr, i, anlBuf) Then
                                    b = Nothing
                                    Exit Function
                                End If
                                If Len(anlBuf) <> 10 Then Exit For
                                Mid(AnlBuf0, ((i - 1) * 10) + 1, 10) = anlBuf
                            Next

                            k = 1 'Write Desc
                            ' The 30 hex characters become 15 bytes in Desc positions 1 to 15,
                            ' five bytes per reader slot.
                            For idx = 1 To (15)
                                u = valHexStrB(Mid(AnlBuf0, k, 2))
                                Mid(Desc, idx, 1) = Chr(u)
                                incrI(k, 2)
                            Next

                            ' Only in intelligent mode, and not for a type-42 carrier, do bytes 16
                            ' to 20 carry the device number and group. Otherwise they are 0xFF.
                            If PRO_TRSMODE_INTELLIGENT And kanal = False Then
                                ' The decimal number is zero-padded to six digits and then read in
                                ' hex pairs. For example 123 becomes "000123" and gives the bytes
                                ' 00 01 23 at positions 16 to 18.
                                TrsHex = str0(TrsNr, 6) 'TrsNr
                                k = 1 'Write Desc
                                For idx = 16 To (18)
                                    u = valHexStrB(Mid(TrsHex, k, 2))
                                    Mid(Desc, idx, 1) = Chr(u)
                                    incrI(k, 2)
                                Next

                                'GroupID
                                GroupID = PRO_GetGroupID(TrsNr, errFlag)
                                If errFlag Then GoTo ExitNow0
                                ' The group byte pair is stored zero-based: GroupID 1 becomes
                                ' "0000".
                                TrsHex = hex0(GroupID - 1, 4)
                                k = 1 'Write Desc
                                For idx = 19 To (20)
                                    u = valHexStrB(Mid(TrsHex, k, 2))
                                    Mid(Desc, idx, 1) = Chr(u)
                                    incrI(k, 2)
                                Next
                            Else
                                For idx = 16 To 20
                                    Mid(Desc, idx, 1) = Chr(&HFF)
                                Next

                                If kanal = True Then
                                    ' For a carrier, byte 18 is set to the character "B" inside
                                    ' the otherwise 0xFF tail.
                                    Mid(Desc, 18, 1) = "B"
                                End If
                            End If

                        Case "2E", "2F", "3C", "3E", "3F" 'Command "2E", "2F", "3C", "3E" and "3F": Free Device
                            ' These types only produce a debug message and are still stored with
                            ' an all-zero Desc.
                            DebugInfo(using1S("Invalid device type: # in Prepare_DeviceDesc()", DevTyp))
                        Case "21", "22", "40", "41", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                            Dim ActiveMode, TempData, pa1, pa2, pa3 As String
                            Dim modeOk As Boolean

                            ' The test uses DevTyp rather than xcall, so a type-42 carrier never
                            ' gets the indexed or intelligent mode, whatever its resolved type.
                            If DevTyp = "40" OrElse DevTyp = "42" Then
                                modeOk = False
                            Else
                                modeOk = True
                            End If
                            If PRO_TRSMODE_INDIZIERT And modeOk Then
                                ActiveMode = "01" 'Indiziert
                                ' Both modes build pa1 as 16 hex characters, which is 8 bytes.
                                ' Indexed mode fills the last 10 characters with 'F'. Intelligent
                                ' mode uses the plant number, the device number and the zero-based
                                ' group.
                                pa1 = str0(ANLAGEN_NR, 6) + StringS(UCase("f"), 10)
                                pa2 = hex0(OBJECT_PWD, 8)
                            ElseIf PRO_TRSMODE_INTELLIGENT And modeOk Then
                                'GroupID
                                GroupID = PRO_GetGroupID(TrsNr, errFlag)
                                If errFlag Then GoTo ExitNow0
                                Dim trsgrp As String
                                trsgrp = hex0(GroupID - 1, 4)
                                ActiveMode = "02" 'Intelligent
                                pa1 = str0(ANLAGEN_NR, 6) + str0(TrsNr, 6) + trsgrp
                                pa2 = hex0(OBJECT_PWD, 8)
                            Else
                                ActiveMode = "00" 'Kein Modus gewählt
                                pa1 = StringS(UCase("f"), 16)
                                pa2 = hex0(-1, 8)
                                If kanal = True Then
                                    ' Characters 11 and 12 of pa1 are its sixth hex pair, so a
                                    ' carrier gets 0x42 in Desc byte 7.
                                    Mid(pa1, 11, 2) = "42"
                                End If
                            End If

                            ' An empty DX_S4 defaults to "0500". Otherwise the value becomes four
                            ' hex digits, which are two bytes.
                            If b(j, 8) = "" Then
                                TempData = "0500"
                            Else
                                TempData = hex0(valI(b(j, 8), False), 4)
                            End If

                            ' DX_I4 becomes eight hex digits. Its first pair goes to byte 12 and
                            ' its other three pairs go to bytes 17 to 19 below.
                            pa3 = hex0(valI(b(j, 9), False), 8)

                            ' For these types the first pair of pa3 is remapped before it is
                            ' written: 05 becomes 03 when the last pair is 02 and 04 otherwise, 06
                            ' becomes 05, and 07 becomes 02. Any other value is kept.
                            If xcall = "48" Or xcall = "28" Or xcall = "29" Then
                                Dim ca_src As String = Mid(pa3, 1, 2)
                                Select Case ca_src
                                    Case "05" 'Select Data
                                        If Mid(pa3, 7, 2) = "02" Then 'Alt
                                            Mid(pa3, 1, 2) = "03"
                                        Else                          'Spend
                                            Mid(pa3, 1, 2) = "04"
                                        End If
                                    Case "06" 'Select Data
                                        Mid(pa3, 1, 2) = "05"
                                    Case "07" 'Select Data
                                        Mid(pa3, 1, 2) = "02"
                                End Select
                            End If

                            ' The Desc layout for this group is byte 1 mode, bytes 2 to 9 pa1,
                            ' bytes 10 to 11 TempData, byte 12 the first pa3 byte, bytes 13 to 16
                            ' pa2, bytes 17 to 19 the rest of pa3, and byte 20 0xFF.
                            u = valHexStrB(ActiveMode) 'Activ Mode: 00/01/02
                            Mid(Desc, 1, 1) = Chr(u)


                            k = 1 'Write pa1
                            ' k steps by 2 while idx steps by 1, so character pair n of pa1 lands
                            ' in Desc byte n+1.
                            For idx = 2 To (9)
                                u = valHexStrB(Mid(pa1, k, 2))
                                Mid(Desc, idx, 1) = Chr(u)
                                incrI(k, 2)
                            Next

                            k = 1 'Set Domo-Stick
                            For idx = 10 To (11)
                                u = valHexStrB(Mid(TempData, k, 2))
                                Mid(Desc, idx, 1) = Chr(u)
                                incrI(k, 2)
                            Next

                            Mid(Desc, 12, 1) = Chr(valHexStrB(Mid(pa3, 1, 2))) 'Set IRC

                            k = 1 'Write pa2 (Object-PWD)
                            For idx = 13 To (16)
                                u = valHexStrB(Mid(pa2, k, 2))
                                Mid(Desc, idx, 1) = Chr(u)
                                incrI(k, 2)
                            Next

                            ' Starting at k = 3 skips the first pa3 pair, which was already placed
                            ' in byte 12.
                            k = 3 'Write pa3
                            For idx = 17 To (19)
                                u = valHexStrB(Mid(pa3, k, 2))
                                Mid(Desc, idx, 1) = Chr(u)
                                incrI(k, 2)
                            Next

                            idx = 20 'Set Colud
                            u = &HFF
                            Mid(Desc, idx, 1) = Chr(u)

                        Case Else 'others
                            If TrsNrIntell > 1000 Then
                                Mid(Desc, 1, 1) = Chr(&H32)   'Pages B,C,D -> Next_Page
                            Else
                                Mid(Desc, 1, 1) = Chr(&H8)       'Page A
                            End If
                    End Select

                    'RFE-Vx
                    If xcall = "26" Then
                        ' For xcall "26", dt is built from bytes 1 to 10: DX_S4, the first two
                        ' DX_I4 bytes after remapping, the DXOD_S2 value (which is written twice),
                        ' the position and speed values, and the DX_S3 count.
                        Dim temp As String
                        Dim posvxvon, posvxbis As String

                        'Speedfactor für RFE-Vx: 100%
                        posvxvon = "1414"
                        posvxbis = "0408"

                        'Anzahl Positionen pro Anlage
                        If b(j, 8) = "" Then
                            temp = "0500"
                        Else
                            temp = hex0(valI(b(j, 8), False), 4)
                        End If

                        k = 1 'Set Domo-Stick
                        ' trsadr is reused here as the eight-hex-digit form of DX_I4. Its first
                        ' pair is then remapped with the same rule as pa3 above.
                        trsadr = hex0(valI(b(j, 9), False), 8)

                        'PosVx-Von
                        xval = Get_DeviceFieldX(TrsNr, "DX_S6", errFlag)
                        If errFlag Then GoTo ExitNow0
                        If xval = "" Then
                            xval = "1414"
                        Else
                            ' The posvxvon and posvxbis defaults are set before the reads, so an
                            ' empty field keeps them. Assigning to xval on the empty branch does
                            ' not change them.
                            posvxvon = hex0(valI(xval, False), 4)
                        End If

                        'PosVx-Bis
                        xval = Get_DeviceFieldX(TrsNr, "DX_S7", errFlag)
                        If errFlag Then GoTo ExitNow0
                        If xval = "" Then
                            posvxbis = "0408"
                        Else
                            posvxbis = hex0(valI(xval, False), 4)
                        End If

                        'Change Param --> OEE -> intensity, speed
                        'TrsAdr path 05 change 02 - 03
                        '                indiv.  03 - 04
                        '      07 change 02 - 05
                        '      06 change 05 - 02

                        If Mid(trsadr, 1, 2) = "05" Then
                            If Mid(trsadr, 7, 2) = "02" Then
                                Mid(trsadr, 1, 2) = "03"
                            Else
                                Mid(trsadr, 1, 2) = "04"
                            End If

                        ElseIf Mid(trsadr, 1, 2) = "06" Then
                            Mid(trsadr, 1, 2) = "05"
                        ElseIf Mid(trsadr, 1, 2) = "07" Then
                            Mid(trsadr, 1, 2) = "02"
                        End If

                        'SelectData
                        For idx = 1 To (2)
                            ' k is still 1 from the line above, so the two bytes of temp fill dt
                            ' positions 1 and 2.
                            u = valHexStrB(Mid(temp, k, 2))
                            Mid(dt, idx, 1) = Chr(u)
                            incrI(k, 2)
                        Next

                        'SelectData 2 ..
                        k = 1 'Write pa2
                        For idx = 3 To (4)
                            u = valHexStrB(Mid(trsadr, k, 2))
                            Mid(dt, idx, 1) = Chr(u)
                            incrI(k, 2)
                        Next

                        xval = ""
                        'FatherDevCombiNr --> für IRC
                        ok = Get_DeviceOtherData(TrsNr, 200, "DXOD_S2", xval, "32")
                        If ok = False Then Exit Function
                        idx = 5
                        u = valB(xval)
                        Mid(dt, idx, 1) = Chr(u)

                        'Reset Vx to 1
                        If Mid(trsadr, 1, 2) = "01" Then
                            ' The value is compared after the remap, so an original 05, 06 or 07
                            ' never selects the first posvxvon byte. Otherwise the first pair is
                            ' used when the path byte is 01 and the second pair is used in every
                            ' other case.
                            u = valHexStrB(Mid(posvxvon, 1, 2))
                        Else
                            u = valHexStrB(Mid(posvxvon, 3, 2))
                        End If
                        idx = 6
                        Mid(dt, idx, 1) = Chr(u)
                        'SpeedVx-fact
                        u = valHexStrB(Mid(posvxbis, 1, 2))
                        idx = 7
                        Mid(dt, idx, 1) = Chr(u)
                        u = valHexStrB(Mid(posvxbis, 3, 2))
                        idx = 8
                        Mid(dt, idx, 1) = Chr(u)
                        'FatherDevCombiNr --> für IRC
                        idx = 9
                        u = valB(xval)
                        Mid(dt, idx, 1) = Chr(u)

                        Dim xtemp1 As Integer

                        'Anzahl Platze irc
                        xtemp1 = valI(b(j, 10), False)
                        idx = 10
                        ' The decimal DX_S3 value is written after "&H", so its decimal digits are
                        ' passed as a hex literal. For example 12 becomes "&H12".
                        u = valB("&H" & xtemp1)
                        Mid(dt, idx, 1) = Chr(u)

                    Else

                        Dim temp1 As String
                        Dim xtemp1 As Integer

                        'Anzahl Platze irc
                        xtemp1 = valI(b(j, 10), False)
                        ' For types other than "26", only dt bytes 1, 2, 3 and 6 are written. The
                        ' others keep the 0xFF from the per-row reset.
                        idx = 1
                        u = valB("&H" & xtemp1)
                        Mid(dt, idx, 1) = Chr(u)

                        'FatherDevCombiNr --> für IRC
                        xval = ""
                        ' The other data read passes "0" here and "32" for DXOD_S2 below,
                        ' apparently as the value to use when the field is missing.
                        ok = Get_DeviceOtherData(TrsNr, 200, "DXOD_S1", xval, "0")
                        If ok = False Then Exit Function
                        idx = 2
                        u = valB(xval)
                        Mid(dt, idx, 1) = Chr(u)

                        xval = ""
                        'FatherDevCombiNr --> für IRC
                        ok = Get_DeviceOtherData(TrsNr, 200, "DXOD_S2", xval, "32")
                        If ok = False Then Exit Function
                        idx = 3
                        u = valB(xval)
                        Mid(dt, idx, 1) = Chr(u)

                        'SpeedVx-fact
                        Dim posvxvon As String

                        'PosVx-Von
                        xval = Get_DeviceFieldX(TrsNr, "DX_S6", errFlag)
                        ' posvxvon gets its default after the read but before the error check, so
                        ' both paths leave it "1414" unless the field has a value.
                        posvxvon = "1414"
                        If errFlag Then GoTo ExitNow0
                        If xval = "" Then
                            xval = "1414"
                        Else
                            posvxvon = hex0(valI(xval, False), 4)
                        End If

                        ' PosVx-Von Speech
                        temp1 = hex0(valI(b(j, 9), False), 8)

                        ' Unlike the "26" branch, no remap is applied here, so the raw first pair
                        ' of DX_I4 selects which posvxvon byte goes into dt byte 6.
                        If Mid(temp1, 1, 2) = "01" Then
                            u = valHexStrB(Mid(posvxvon, 1, 2))
                        Else
                            u = valHexStrB(Mid(posvxvon, 3, 2))
                        End If
                        idx = 6
                        Mid(dt, idx, 1) = Chr(u)

                    End If
                Else
                    ' Outside a PDA the text is only rebuilt to 16 and then padded to 20
                    ' characters. Desc, dt and Xany keep their initial values.
                    Desc1 = Rebuild_Desc(b(j, 3), 16)
                    col_text.Value = Desc1
                    Desc1 = col_text.Value
                End If

                ' When the descriptor program is empty, the device text is replaced with text 719.
                ' For the listed types it goes through CheckSql and the second text half is
                ' blanked. Other types keep Xany and use the 16-character rebuild.
                If EmptyDevDscProg = True Then

                    Select Case xcall
                        Case "21", "22"
                            col_text.Value = DATABASE.CheckSql(LG(719), True)
                            Xany = Space(20)

                        Case "15", "16", "32", "34", "36"
                            col_text.Value = DATABASE.CheckSql(LG(719), True)
                            Xany = Space(20)

                        Case "40", "41", "42", "47", "49", _
                            "4B", "4D", "4F"
                            col_text.Value = DATABASE.CheckSql(LG(719), True)
                            Xany = Space(20)

                        Case "26", "48", "28", "29"
                            col_text.Value = DATABASE.CheckSql(LG(719), True)
                            Xany = Space(20)

                        Case Else
                            col_text.Value = Rebuild_Desc(LG(719), 16)
                    End Select
                    Desc1 = col_text.Value
                End If

                StringToHex2x(dt, False)
                ' Entry j gets the resolved type and the serial number, each read from hex text,
                ' along with both text halves and both byte buffers.
                DOMCOM1.dalvobex.Set_DescBuf(j, valHexStrB(xcall), valHexStrI(b(j, 2)), Desc1, Xany, Desc, dt)
                ' The device number, not the serial, is appended, so the list matches the DeviceNr
                ' values that were selected.
                HANDHELD1.SelectedHhXxx = AddByComma1(HANDHELD1.SelectedHhXxx, TrsNr)
            Next j
        End If
        b = Nothing
        ' found is set only after every row has been stored. The early exits above leave it 0.
        found = Act_Rows

        Prepare_DeviceDesc = True
' Errors from the count, group and field reads jump here. The result stays False, and found stays
' 0.
ExitNow0:
    End Function


End Module
