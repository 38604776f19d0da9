''' <summary>
''' Turns a four-character hexadecimal device status into display text in two neighbouring subitem
''' columns of a ListView row, decoding it differently for each device type. Set_DevStat first
''' requires that the device is online and that the status has exactly four hex characters. Only
''' then does it split the status into two byte values, inf1 and inf2, and read their bits. For type
''' "42" the type used for decoding is first read from stored device data. Type "16" also reads a
''' field from the quadalin.Devices table. The shared DoorContactMFS value changes how type "12"
''' reports its contacts.
''' </summary>
Module DEVICE1
    ''' <summary>
    ''' Zero makes the type "12" branch show the whole contact bit string; any nonzero value is used
    ''' as a character position in that string, and only that one contact is reported.
    ''' </summary>
    Public DoorContactMFS As Integer
    ''' <summary>
    ''' Writes to itmX.SubItems(StatusIdx), and for most decoded types also to StatusIdx + 1, so the
    ''' row needs subitems at both indexes. If the type "42" or type "16" lookup fails, it returns
    ''' without changing the row.
    ''' </summary>
    Public Sub Set_DevStat(ByVal DeviceTyp As String, _
                           ByVal DeviceNr As Integer, _
                           ByVal stat As String, _
                           ByVal itmX As ListViewItem, _
                           ByVal StatusIdx As Integer)

        'muss DeviceTyp als paramerter mitgegben werden,
        'da dieser sich ändern kann (Unterscheidung Dostore: Spitzen e500)
        Dim FLAG1 As Boolean
        If ONLINE.Device_IsOnline2Device(DeviceTyp, DeviceNr, False) Then
            Const status_len As Integer = 4
            ' Any other length, including an empty string, sends the status to the fallback branch
            ' at the end.
            If Len(stat) = status_len Then
                'Wenn nur hexadezimal Zeichen, dann ist Result OK:
                Dim FX As Integer
                For FX = 1 To status_len
                    Dim kkzs As String = Mid$(stat, FX, 1)
                    ' Each character must fall in the range 0 to 9 or A to F. The first character
                    ' outside both ranges ends the scan with FLAG1 False.
                    If kkzs < "0" OrElse kkzs > "9" Then
                        If kkzs < "A" OrElse kkzs > "F" Then
                            'definitiv fehler
                            FLAG1 = False : GoTo L_FLAG1OK
                        End If
                    End If
                Next
                ' Reached only after all four characters have passed the check.
                FLAG1 = True
L_FLAG1OK:
            Else
                FLAG1 = False
            End If
        Else
            FLAG1 = False
        End If
        If FLAG1 Then
            Dim kommSt As String
            ' For type "42" the decoding type is read from stored device data under "DeviceTyp".
            ' If that read fails, the row is left as it was.
            If DeviceTyp = "42" Then 'Mech3 kann auf drei verwendet werden
                kommSt = ""
                'seit Version 5.6 // assure download succesfully complete
                If Not Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", kommSt, "") Then Exit Sub
            Else
                kommSt = DeviceTyp
            End If
            ' The first two status characters become inf1 and the last two become inf2.
            Dim inf1 As Integer = valHexStrI(Mid$(stat, 1, 2))
            Dim inf2 As Integer = valHexStrI(Mid$(stat, 3, 2))
            Select Case kommSt
                Case "11" 'ELS-Impulsloop
                    ' Bit 0 of inf1 picks the first column text, and bit 0 of inf2 picks the
                    ' second.
                    If (inf1 And 1) = 0 Then
                        itmX.SubItems(StatusIdx).Text = LG(283) 'Ladelemente
                    Else
                        itmX.SubItems(StatusIdx).Text = LG(282) 'Ladeabbruch
                    End If
                    If (inf2 And 1) = 0 Then
                        itmX.SubItems(StatusIdx + 1).Text = LG(279) ' ok
                    Else
                        itmX.SubItems(StatusIdx + 1).Text = LG(280) ' Fehler
                    End If
                Case "12" 'ELS-Öffner:
                    ' Only the upper four bits of inf1 are used. For example, inf1 = &HA0 passes
                    ' inf1 \ 16 = 10 to bin4.
                    Dim s1 As String = bin4(inf1 \ 16)
                    If DoorContactMFS Then
                        If Mid(s1, DoorContactMFS, 1) = "0" Then
                            itmX.SubItems(StatusIdx).Text = LG(282) 'Ladeabbruch
                        Else
                            itmX.SubItems(StatusIdx).Text = LG(283) 'Ladelements
                        End If
                    Else
                        itmX.SubItems(StatusIdx).Text = using1S(LG(278), s1) '%s : kontakte
                    End If
                    ' Only the low three bits of inf2 matter. Values 0 and 1 map to fixed texts,
                    ' and values 2 to 7 are shown through LG(281) with their bit pattern.
                    Select Case inf2 And 7
                        Case 0 : itmX.SubItems(StatusIdx + 1).Text = LG(279)
                        Case 1 : itmX.SubItems(StatusIdx + 1).Text = LG(280)
                        Case Else : itmX.SubItems(StatusIdx + 1).Text = using1S(LG(281), bin4(inf2 And 7))
                    End Select
                ' Only the first column is written; the second keeps whatever it held before.
                Case "13" 'ELS-Impulsloop-Wiegand 
                    If (inf1 And 1) = 0 Then
                        itmX.SubItems(StatusIdx).Text = LG(283) 'Ladelemente
                    Else
                        itmX.SubItems(StatusIdx).Text = LG(282) 'Ladeabbruch
                    End If
                Case "15", "32", "34", "36", "3C", "3E", "3F" 'ELS-HEOS A-STL => ELS-STL
                    Dim s1 As String = bin4revers(inf1)
                    itmX.SubItems(StatusIdx).Text = using1S(LG(278), s1) '%s : kontakte
                Case "16" 'ELS-Schranke (TOR, HOF):
                    Dim str As String = "DX_S1"
                    Dim idx As Integer = 6
                    ' The device number is taken from itmX.Name starting at the sixth character,
                    ' or at the third when the name is shorter than ten characters. It is then
                    ' placed into the where clause.
                    If Len(itmX.Name) < 10 Then
                        idx = 3
                    End If
                    Dim findWhat As String = "where DeviceNr=" & Mid(itmX.Name, idx)
                    Dim dvErrorCode As Boolean
                    Dim cond As String
                    cond = Get_Field("quadalin.Devices", str, findWhat, dvErrorCode, False)
                    ' A failed lookup leaves the row unchanged.
                    If dvErrorCode Then Exit Sub ' UMSTELLUNG auf ODBC
                    Dim TorArtElinet As Integer = ELS5_FCT.valI(cond, False)
                    ' An even DX_S1 value sets YPhase, which reverses the meaning of inf1 bit 0.
                    ' For example, with bit 0 set, a value of 2 shows LG(282) and a value of 3
                    ' shows LG(283).
                    Dim YPhase As Boolean = IIf((TorArtElinet And 1), False, True)
                    If (inf1 And 1) = 1 Then
                        If YPhase Then
                            itmX.SubItems(StatusIdx).Text = LG(282) 'Ladeabbruch
                        Else
                            itmX.SubItems(StatusIdx).Text = LG(283) 'Ladelemente
                        End If
                    Else
                        If YPhase Then
                            itmX.SubItems(StatusIdx).Text = LG(283) 'Ladelemente
                        Else
                            itmX.SubItems(StatusIdx).Text = LG(282) 'Ladeabbruch
                        End If
                    End If
                Case "18" 'ELS-FCB
                    ' Bits 0 and 1 of inf1 drive the first column, and bits 2 and 3 drive the
                    ' second. When both bits of a pair are clear, dots are shown. For example,
                    ' inf1 = 6 gives LG(283) in the first column and LG(280) in the second.
                    If (inf1 And 3) Then
                        If (inf1 And 1) = 0 Then
                            itmX.SubItems(StatusIdx).Text = LG(283) 'Ladelemente
                        Else
                            itmX.SubItems(StatusIdx).Text = LG(282) 'Ladeabbruch
                        End If
                    Else
                        itmX.SubItems(StatusIdx).Text = ".........."
                    End If
                    If inf1 And &HC Then
                        If (inf1 And &H4) = &H4 Then
                            itmX.SubItems(StatusIdx + 1).Text = LG(280) ' Fehler
                        Else
                            itmX.SubItems(StatusIdx + 1).Text = LG(279) ' ok
                        End If
                    Else
                        itmX.SubItems(StatusIdx + 1).Text = ".........."
                    End If
                Case "22", "26", "2D", "2E", "2F", "47", "48", "4B", "4F", "50", "53", "58", "5C", "62", "6D", "71", "28", "29"
                    Dim devX As String
                    Dim devY As String
                    ' &HFF in either byte is shown as LG(351) rather than decoded.
                    If inf2 = &HFF Then
                        devX = LG(351)
                    Else
                        Dim s1, s2, s3 As String
                        If (inf2 And &H10) = 0 Then s1 = "0" Else s1 = "1"
                        If (inf2 And &H20) = 0 Then s2 = "0" Else s2 = "1"
                        If (inf2 And &H1) = 0 Then s3 = "0" Else s3 = "1"
                        ' Builds an eight-character pattern with bits 4, 5 and 0 of inf2 at
                        ' positions 1, 2 and 5. For example, inf2 = &H11 gives "10--1---".
                        devX = s1 & s2 & "--" & s3 & "---"
                    End If

                    ' These types always show dots in the second column, whatever inf1 holds.
                    If kommSt = "26" OrElse kommSt = "2D" OrElse kommSt = "2E" OrElse kommSt = "2F" OrElse kommSt = "62" OrElse kommSt = "6D" Then
                        devY = ".........."
                    ElseIf inf1 = &HFF Then
                        devY = LG(351)
                    Else
                        'inf1 auswerten
                        Dim s As Integer = (inf1 And 192) \ 64
                        ' The top two bits of inf1 give s (0 to 3), and the low six bits are
                        ' scaled to p (0 to 100). For example, inf1 = &H9F gives s = 2 and p =
                        ' 3100 \ 63 = 49.
                        Dim p As Integer = ((inf1 And 63) * 100) \ 63
                        ' When s is 0, p only chooses between two ways of formatting the same
                        ' texts, with the cut at 50. When s is nonzero, the text is built from "!"
                        ' and s.
                        If s = 0 AndAlso p >= 50 Then
                            devY = LG(1468) & ": " & LG(9) 'Poti: OK
                        ElseIf s = 0 Then
                            devY = Format2(LG(1468), LG(9)) 'Poti: OK
                        Else
                            devY = LG(1468) & ": " & AddHdLR(StringS("!", s)) 'Poti: !!
                        End If
                    End If
                    itmX.SubItems(StatusIdx).Text = devX
                    itmX.SubItems(StatusIdx + 1).Text = devY
                ' Unknown types show the raw status and "????".
                Case Else
                    itmX.SubItems(StatusIdx).Text = stat
                    itmX.SubItems(StatusIdx + 1).Text = "????" 'DoNotKnow
            End Select
        Else 'if not flag1, because not online etc:
            ' Reached when the device is offline or the status is invalid. The second column is
            ' never touched here.
            If DeviceTyp = "14" Then
                itmX.SubItems(StatusIdx).Text = LG(351) 'unknow
            Else
                itmX.SubItems(StatusIdx).Text = stat
            End If
        End If


    End Sub

End Module
