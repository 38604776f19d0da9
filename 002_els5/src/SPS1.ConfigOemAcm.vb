' Builds configuration byte records for attached devices from database rows and sends them to the
' hardware through the shared xdevice list. Config_PDA_BUTData walks the tagged entries of type
' "16". For each one it builds a short parameter record from the device's DX_S1 flags and DX_C2
' tone values and sends it with one "G8" command via Send_DomCom. Config_SPS_OEM_ACM loads a
' stored hex image for one device's SPS configuration and patches in per-device assignment values.
' It uploads the image in 64-byte "F8" blocks framed by "60" and "61" markers, with extra "T8",
' "Q8" and "X" steps for the ACM types. Both report progress through the passed label and progress
' bar, set DbError when a read fails, and mark a device "error" and stop when a transfer fails.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module SPS1

    ' SPS_Terminal_Konfig PDA
    Public Sub Config_PDA_BUTData(ByRef hdev As CONSTS.DeviceType, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim hlp() As String, lData(,) As String, dlen As Integer, hlp1 As String
        Dim SQL As String, My_Fields As String, My_Where As String, Groupfields As String
        Dim ChartXt(15) As Integer, hex1 As String, CmdInfo As String, OEMName As String
        Dim hexs As String, Anz As Integer, RowNr As Integer, TZone As Integer, ToneDur As Integer
        Dim bFlag1 As Boolean, bFlag2 As Boolean, S1 As String, Points As Integer, bFlag As Integer, i As Integer
        Dim j As Integer, SPSNr As Integer, ZoneNr As Integer, OEMNr As Integer
        Dim OEMZone As String, LocDCF As String, hexs1 As String

        ' Only handlers of type "08" or "09" configure attached devices; any other type returns
        ' before the progress bar is touched.
        Select Case hdev.DeviceTyp.Value
            Case "08", "09"
            Case Else : Exit Sub
        End Select

        If TaggedDevices = 0 Then Exit Sub

        LocDCF = ""
        pbProgdev.Value = 0
        pbProgdev.Maximum = TaggedDevices

        pause(200)

        ' Entries 1..TaggedDevices of xdevice are visited, but only those of type "16" are
        ' configured, and each takes over hdev's IP address and port.
        For i = 1 To TaggedDevices
            If xdevice(i).DeviceTyp.Value <> "16" Then Continue For

            xdevice(i).IP_Adresse = hdev.IP_Adresse
            xdevice(i).IP_Port = hdev.IP_Port

            Anz = 2 : RowNr = 1
            ReDim lData(RowNr, Anz)
            SQL = "quadalin.Devices"
            My_Fields = "DX_S1,DX_C2"
            My_Where = "where DeviceNr=" & xdevice(i).DeviceNr
            Groupfields = ""
            ' A failed read aborts the whole run with DbError set, so later devices are not sent.
            If Not ReadXRowsXFields(SQL, My_Fields, My_Where, Groupfields, Anz, RowNr, lData, 100, Points, bFlag2, 0, 0) Then
                lData = Nothing
                DbError = True
                Exit Sub
            End If

            hexs = ""
            ' When no device row matches, an all-"0" record of MAX_SPS_OEM_ACM characters is sent
            ' in place of the built record.
            If Points = 0 Then

                hexs = StringS("0", MAX_SPS_OEM_ACM)

            Else

                SPSNr = valI(lData(1, 1), False)

                ' DX_C2 must hold exactly two ";"-separated values, otherwise the defaults 60 and
                ' 10 are used. Each value is multiplied by 10 and clamped to 10..250, so "12"
                ' gives 120, "30" gives 300 and then 250, and "0" gives 10.
                hlp = Split(lData(1, 2), ";", -1, CompareMethod.Text)
                If UBound(hlp) = 1 Then
                    ToneDur = GetLeftNumeric(hlp(0), 6) * 10
                    If ToneDur < 10 Then ToneDur = 10
                    If ToneDur > 250 Then ToneDur = 250
                    hex1 = hex0(ToneDur, 2)

                    ToneDur = GetLeftNumeric(hlp(1), 1) * 10
                    If ToneDur < 10 Then ToneDur = 10
                    If ToneDur > 250 Then ToneDur = 250
                    hexs1 = hex0(ToneDur, 2)
                Else
                    hex1 = hex0(60, 2)
                    hexs1 = hex0(10, 2)
                End If

                bFlag1 = True
                If (SPSNr And 64) = 0 Then bFlag1 = False

                ' The flag field starts at 4 if bit 16 of DX_S1 is set, then adds 1 for bit 4 and
                ' 2 for bit 1. For example, DX_S1 = 21 (16+4+1) gives 7 and DX_S1 = 5 gives 3.
                bFlag = 4
                If (SPSNr And 16) = 0 Then bFlag = 0
                If (SPSNr And 4) = 4 Then bFlag += 1
                If (SPSNr And 1) = 1 Then bFlag += 2
                hexs = str0(bFlag, 2)

                If bFlag1 = True Then
                    S1 = "03"
                Else
                    S1 = "00"
                End If

                ' Record layout: "01", first tone value, the bit-64 field, flag field, second tone
                ' value, "00", then five 4-character zero fields, 32 characters in total.
                hexs = hex0(1, 2) & hex1 & S1 & hexs & hexs1
                hexs &= hex0(0, 2)

                For j = 1 To 5
                    hexs &= hex0(0, 4)
                Next
            End If

            lData = Nothing

            With xdevice(i)
                CmdInfo = Format2(LG(494), LG(1237) & "/" & LG(84)) & " .........."

                OEMName = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, xdevice(i).DeviceTyp.Value) & vbCrLf
                lblProgdevInfo.Text = OEMName & CmdInfo
            End With

            pause(200)

            lData = Nothing

            ' Guard keeps the bar from exceeding its Maximum.
            If pbProgdev.Value < pbProgdev.Maximum Then pbProgdev.Value += 1

            ' The byte count is half the character length, so the 32-character record goes out as
            ' 16 bytes.
            dalvobex.Set_EpromAddr(hexs.Length \ 2, -1)
            dalvobex.Set_EpromHexBuf(hexs)
            With xdevice(i)
                ' On failure the device is marked offline with the description "error" and the
                ' loop ends, so the remaining tagged devices are skipped.
                If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "G8", -1, 2, True, LocDCF) Then
                    xdevice(i).OnlineStatus = 0 : xdevice(i).DeviceTypDesc = "error"
                    Exit Sub
                End If
            End With
        Next

        pause(200)
    End Sub

    Public Sub Config_SPS_OEM_ACM(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim hlp() As String, lData As String(,), dlen As Integer, hlp1 As String
        Dim SQL As String, My_Fields As String, My_Where As String, Groupfields As String
        Dim ln1 As Integer, ln2 As Integer, TotalBytes As String, OEMName As String, CmdInfo As String
        Dim ControlListbox As Integer, NoOfParts As Integer, RestOfParts As Integer, PN As Integer
        Dim ChartXt(15) As Integer, Ind As Integer, RowNr As Integer, Ind1 As Integer, hexx As String
        Dim ControlBox As Integer, empty1 As Boolean, Anz As Integer, L1 As String, Points As Integer
        Dim bFlag As Boolean, Z1_0 As Boolean, Z2_0 As Boolean, Z3_0 As Boolean, Z4_0 As Boolean
        Dim LocDCF As String, SPSNr As Integer, ki1 As Integer, k As String, offs As Integer
        Dim val1 As Integer, ZZ1 As FixedLengthString, ZZ2 As FixedLengthString, ZZExit As Integer
        Dim LocZ1 As Integer, LocZ2 As Integer, LocZ3 As Integer, LocZ4 As Integer, Batch As Boolean = False

        ' Only these DeviceTyp2 codes are supported and any other code beeps and returns. "15"
        ' uses the OEM tables and all other codes use the ACM tables.
        Select Case xdevice(dIdx).DeviceTyp2.Value
            Case "15", "32", "34", "36", "3C", "3E", "3F"
            Case Else : BeepX() : Exit Sub
        End Select

        SPSNr = xdevice(dIdx).SPS_ConfigNr

        ' A device without an assigned SPS configuration number is skipped silently.
        If SPSNr = 0 Then Exit Sub

        SQL = "" : My_Where = "" : My_Fields = "" : Groupfields = "" : TotalBytes = ""

        ' ZZ1 holds the 66-character Z66 value for ACM devices. ZZ2 fixes the description to
        ' MAX_SPS_OEM_ACM characters for the "Q8" transfer.
        ZZ1 = New FixedLengthString(66, " ")
        ZZ2 = New FixedLengthString(MAX_SPS_OEM_ACM, " ")
        Anz = 6 : RowNr = 1
        ReDim lData(RowNr, Anz)

        Select Case xdevice(dIdx).DeviceTyp2.Value
            ' ZZExit is the minimum image length accepted later: 60 characters for OEM and 1 for
            ' ACM.
            Case "15" : ZZExit = 60 : SQL = "quadalin.SPS_Config_OEM" : My_Fields = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung" : My_Where = "where SPS_ConfigNr_OEM=" & SPSNr
            Case "32" : ZZExit = 1 : SQL = "quadalin.SPS_Config_ACM" : My_Fields = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung" : My_Where = "where SPS_ConfigNr_ACM=" & SPSNr
            Case "34" : ZZExit = 1 : SQL = "quadalin.SPS_Config_ACM" : My_Fields = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung" : My_Where = "where SPS_ConfigNr_ACM=" & SPSNr
            Case "36", "3C", "3E", "3F" : ZZExit = 1 : SQL = "quadalin.SPS_Config_ACM" : My_Fields = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung" : My_Where = "where SPS_ConfigNr_ACM=" & SPSNr
        End Select

        If Not ReadXRowsXFields(SQL, My_Fields, My_Where, Groupfields, Anz, RowNr, lData, 100, Points, bFlag, 0, 0) Then
            lData = Nothing : DbError = True : Exit Sub
        End If

        ' No configuration row means nothing is sent and the device is left unchanged.
        If Points = 0 Then lData = Nothing : Exit Sub

        ' hlp(1..5) keeps the first five fields for the patching step, and the sixth field becomes
        ' the description.
        ReDim hlp(Anz)
        For Ind1 = 1 To Anz - 1
            hlp(Ind1) = lData(1, Ind1)
        Next

        OEMName = lData(1, Anz)

        lData = Nothing

        My_Fields = "HexData"
        If Not Read_BinData(SQL, My_Fields, My_Where, TotalBytes, 4096, 0, empty1) Then
            hlp = Nothing : DbError = True : Exit Sub
        End If

        L1 = Format2(SPSNr, OEMName)
        CmdInfo = using1S(LG(1163), L1) & " .........."

        L1 = LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbCrLf
        lblProgdevInfo.Text = L1 & CmdInfo

        pause(200)

        ' The image must have an even number of characters (whole bytes) and at least ZZExit
        ' characters; otherwise a message is shown and nothing is sent.
        L1 = Remove0(TotalBytes) : TotalBytes = L1
        If Len(TotalBytes) Mod 2 = 1 Or Len(TotalBytes) < ZZExit Then
            MsgBoxDbg(LG(162), MsgBoxStyle.Exclamation, "") : hlp = Nothing : Exit Sub
        End If

        Select Case xdevice(dIdx).DeviceTyp2.Value
            ' This second read takes the device's own assignment values, keyed by DeviceNr rather
            ' than by the configuration number.
            Case "15" : Anz = 5 : SQL = "quadalin.OEM_SPS_Zuordnung" : My_Fields = "Z1,Z2,Z3,Z4,ZeitzonenNr"
            Case "32" : Anz = 1 : SQL = "quadalin.ACM_SPS_Zuordnung" : My_Fields = "Z66"
            Case "34" : Anz = 1 : SQL = "quadalin.ACM_SPS_Zuordnung" : My_Fields = "Z66"
            Case "36", "3C", "3E", "3F" : Anz = 1 : SQL = "quadalin.ACM_SPS_Zuordnung" : My_Fields = "Z66"
        End Select

        RowNr = 1
        ReDim lData(RowNr, Anz)
        My_Where = "where DeviceNr=" & xdevice(dIdx).DeviceNr
        Groupfields = ""
        If Not ReadXRowsXFields(SQL, My_Fields, My_Where, Groupfields, Anz, RowNr, lData, 100, Points, bFlag, 0, 0) Then
            lData = Nothing : hlp = Nothing : DbError = True : Exit Sub
        End If

        Select Case xdevice(dIdx).DeviceTyp2.Value
            ' For OEM, each Z value is written as 4 characters at its fixed offset and the zone
            ' number as 2 characters at position 11. This happens only where the matching
            ' configuration field is not "0". Mid$ assignment overwrites in place, so the image
            ' length stays the same.
            Case "15"
                For Ind = 1 To 5 : If hlp(Ind) = "0" Then Continue For
                    Select Case Ind
                        Case 1 : Mid$(TotalBytes, SPS_Z1_OFS_OEM, 4) = IntStringToHexLoHi(lData(1, 1))
                        Case 2 : Mid$(TotalBytes, SPS_Z2_OFS_OEM, 4) = IntStringToHexLoHi(lData(1, 2))
                        Case 3 : Mid$(TotalBytes, SPS_Z3_OFS_OEM, 4) = IntStringToHexLoHi(lData(1, 3))
                        Case 4 : Mid$(TotalBytes, SPS_Z4_OFS_OEM, 4) = IntStringToHexLoHi(lData(1, 4))
                        Case 5 : Mid$(TotalBytes, 11, 2) = ByteStringToHex(lData(1, 5))
                    End Select
                Next
            ' ACM images are not patched; the Z66 value is kept for the separate "T8" commands.
            Case "32", "34" : ZZ1.Value = lData(1, 1)
            Case "36", "3C", "3E", "3F" : ZZ1.Value = lData(1, 1)
        End Select

        lData = Nothing : hlp = Nothing

        ' The image is cut into 128-character (64-byte) blocks with a shorter last block. For 300
        ' characters, 300 \ 128 = 2 with remainder 44, giving blocks of 128, 128 and 44. For 256
        ' characters the remainder is 0, so the last of 2 blocks is a full 128.
        ln2 = Len(TotalBytes) \ 128
        ln1 = Len(TotalBytes) Mod 128

        If ln1 = 0 Then ln1 = 128 Else ln2 += 1

        pbProgdev.Value = 0

        Select Case xdevice(dIdx).DeviceTyp2.Value
            Case "32", "34", "36", "3C", "3E", "3F" : pbProgdev.Maximum = ln2 + 8
            Case Else : pbProgdev.Maximum = ln2 + 2
        End Select

        pause(200)

        ' A one-byte "60" is sent with "F8" before the data blocks, and "61" after them.
        SPS_EpromLen(1) = 1 : SPS_EpromBuf(1) = "60"
        ' OnlineStatus is set to -3 before each progdev call, so a 0 afterwards is taken as
        ' failure.
        xdevice(dIdx).OnlineStatus = -3
        progdev(1, "F8", TaggedDevices, Batch, pbProgdev, 0)
        If xdevice(dIdx).OnlineStatus = 0 Then xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

        For Ind = 1 To ln2
            offs = (Ind - 1) * 128 + 1
            If Ind = ln2 Then
                SPS_EpromLen(1) = ln1 \ 2 : SPS_EpromBuf(1) = Mid$(TotalBytes, offs, ln1)
            Else
                SPS_EpromLen(1) = 64 : SPS_EpromBuf(1) = Mid(TotalBytes, offs, 128)
            End If

            xdevice(dIdx).OnlineStatus = -3
            ' The last argument is the byte address of the block: (offs - 1) \ 2 gives 0, 64, 128
            ' and so on.
            progdev(1, "F8", TaggedDevices, Batch, pbProgdev, (offs - 1) \ 2)
            If xdevice(dIdx).OnlineStatus = 0 Then xdevice(dIdx).DeviceTypDesc = "error"
            If xdevice(dIdx).OnlineStatus = 0 Then Exit Sub
        Next

        Select Case xdevice(dIdx).DeviceTyp2.Value
            Case "32", "34", "36", "3C", "3E", "3F"
                ' Five "T8" commands each send 3 bytes: an index 0..4 and a value taken from ZZ1.
                ' The first value comes from 2 characters at position 1, and the others from 4
                ' characters at positions 3, 7, 11 and SPS_ZZ_OFS_ACM.
                For ki1 = 0 To 4
                    Select Case ki1
                        Case 0 : val1 = valHexStrB(Mid$(ZZ1.Value, 1, 2))
                        Case 1 : val1 = valHexStrI(Mid$(ZZ1.Value, 3, 4))
                        Case 2 : val1 = valHexStrI(Mid$(ZZ1.Value, 7, 4))
                        Case 3 : val1 = valHexStrI(Mid$(ZZ1.Value, 11, 4))
                        Case 4 : val1 = valHexStrI(Mid$(ZZ1.Value, SPS_ZZ_OFS_ACM, 4))
                    End Select
                    k = hex0(ki1, 2) & hex0(val1, 4)

                    dalvobex.Set_EpromAddr(3, -1)
                    dalvobex.Set_EpromHexBuf(k)

                    xdevice(dIdx).OnlineStatus = -3
                    progdev(1, "T8", TaggedDevices, Batch, pbProgdev, -1)
                    If xdevice(dIdx).OnlineStatus = 0 Then xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub
                Next
        End Select

        SPS_EpromLen(1) = 1 : SPS_EpromBuf(1) = "61"
        xdevice(dIdx).OnlineStatus = -3
        progdev(1, "F8", TaggedDevices, Batch, pbProgdev, 0)
        If xdevice(dIdx).OnlineStatus = 0 Then xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

        Select Case xdevice(dIdx).DeviceTyp2.Value
            Case "32", "34", "36", "3C", "3E", "3F"
                ' The description, space-padded or cut to MAX_SPS_OEM_ACM characters by ZZ2, goes
                ' out with "Q8". An "X" command with address 0 and a 2-second pause follow.
                ZZ2.Value = OEMName
                hexx = StringToHex2x(ZZ2.Value, False)

                dalvobex.Set_EpromAddr(MAX_SPS_OEM_ACM, -1)
                dalvobex.Set_EpromHexBuf(hexx)

                xdevice(dIdx).OnlineStatus = -3
                progdev(1, "Q8", TaggedDevices, Batch, pbProgdev, -1)
                If xdevice(dIdx).OnlineStatus = 0 Then xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

                dalvobex.Set_EpromAddr(0, -1)

                xdevice(dIdx).OnlineStatus = -3
                progdev(1, "X", TaggedDevices, Batch, pbProgdev, -1)
                If xdevice(dIdx).OnlineStatus = 0 Then xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

                pause(2000)
        End Select

        ' OnlineStatus ends at 0 even after a successful upload.
        xdevice(dIdx).OnlineStatus = 0

        pause(200)
    End Sub


End Module
