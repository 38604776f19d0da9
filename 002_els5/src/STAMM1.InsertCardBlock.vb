' Insert_CardBlock takes the raw string read from one device and splits it into fixed-size
' records, whose size depends on the device type. For each record it reconciles the matching Stamm
' entry and its device rights in the database, then adds a row to cardreadF.lvCardread. Callers
' pass IsFirstBlock on the first call of a reading, which resets the module-level counters and
' prepares cardreadF, and IsLastBlock on the final call, which shows the summary dialogs. The
' counters stamm_index_max, stamm_index_max_delta, rechte_index_max_delta and stamm_index_count
' are module state that accumulates across calls. A call commits when it counted an insert or
' update or when stamm_da_index_max is set. A jump to L_exit leaves the result False, and
' cardreadF.Tag turns from "cancel" to "ok" only when the user answers Yes in a final dialog.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports E5CTRLLib
Imports Microsoft.Win32

Partial Module STAMM1

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '++++                             INS.-GET_TRANSPONDER_Data                +
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Function Insert_CardBlock( _
                        ByRef xdev As CONSTS.DeviceType, _
                        ByVal IsPdaHheld As Boolean, _
                        ByVal card As String, _
                        ByVal uid As String, _
                        ByVal IsFirstBlock As Boolean, _
                        ByVal IsLastBlock As Boolean, _
                        Optional ByVal lblPercent As System.Windows.Forms.Label = Nothing _
                      ) As Boolean

        Dim warte_ As Boolean
        Dim db_gu_von As Double
        Dim gu_von As Double
        Dim db_gu_bis As Double
        Dim gu_bis As Double
        Dim row_stamm As Integer
        Dim row_device As Integer
        Dim db_secs As Integer
        Dim trsp_secs As Integer
        Dim db_flags As Integer
        Dim trsp_flags As Integer
        Dim idx_max As Integer
        Dim trsp_of As Integer
        Dim old_x_percent As Integer
        Dim nzz As Integer
        Dim stamm_mndt As Integer
        Dim img_idx As Integer
        Dim dev_val1 As Integer
        Dim dev_val2 As Integer
        Dim ndbmod As Integer
        Dim trsp_mode As Integer
        Dim hstm_dbinst As Integer
        Dim hstm_dbupd As Integer
        Dim hrcp_dbupd As Integer
        Dim stamm_flag As Boolean
        Dim rc1 As Boolean
        Dim empty_rechte As Boolean
        Dim rc2 As Boolean
        Dim IsPikto As Boolean
        Dim IsBtlrMP As Boolean
        Dim IsEm As Boolean
        Dim IsHitagS As Boolean
        Dim w_dtatrmud As Boolean
        Dim fb_percentstatus As Boolean
        Dim IsMifare As Boolean
        Dim IsMifareMode As Boolean
        ' Redimensioned once the record count is known and indexed as (record 1..trsp_of, byte
        ' 1..blk_len), so row 0 and column 0 are never filled.
        Dim trsp_wert(1, 1) As Byte
        Dim plz As String
        Dim msg As String
        Dim gs1 As String
        Dim stNZWend As String
        Dim rechte_zz As String
        Dim st2 As String
        Dim var2 As String
        Dim var3 As String
        Dim dev_typ As String
        Dim where_str As String
        Dim err_txt As String
        Dim xy1 As String = ""
        Dim xy2 As String = ""
        Dim xy3 As String = ""
        Dim xy4 As String = ""
        Dim ninfo As String = ""
        Dim trsp_typ_hk As String = ""
        Dim trsp_nr_hk As String = ""
        Dim trsp_typ As String = ""
        Dim trsp_nr As String = ""
        Dim lisinx As Integer
        Dim ndbmdt As Integer
        Dim trsp_wend As Integer
        Dim pos As Integer
        Dim sec_block As Integer
        Dim idx3 As Integer
        Dim prc As Integer
        Dim i As Integer
        Dim sec_slot As Integer
        Dim idx2 As Integer
        Dim idx As Integer
        Dim col_idx As Integer
        Dim blk_len As Integer
        Dim zz_pos As Integer
        Dim j As Integer
        Dim list_count As Integer
        Dim q_lbl As Boolean
        Dim old_fabel As Boolean
        Dim rch As Boolean
        Dim stamm_gueltig As Boolean
        Dim derselbe As Boolean
        Dim chg_data As Boolean
        Dim chg_secs As Boolean
        Dim no_footer As Boolean = True
        Dim itm As System.Windows.Forms.ListViewItem

        ' Only the first block of a reading resets the module-level counters, so the later blocks
        ' keep adding to the totals that the final summary reports.
        If IsFirstBlock Then
            stamm_index_max = 0
            stamm_index_max_delta = 0
            rechte_index_max_delta = 0
            stamm_index_count = 0
            stamm_da_index_max = False

            ' If Get_Zeitzonen_XX fails, the whole reading stops before any record is decoded and
            ' the function returns False.
            If ZEITZONE1.Get_Zeitzonen_XX() = False Then
                DATABASE.Rollback()
                GoTo L_exit
            End If

            ' The form is loaded once; on later readings its list and status text are cleared
            ' instead, so rows from an earlier reading are not mixed into this one.
            If Not ELS_5.cardreadF_loaded Then
                cardreadF.LoadForm()
            Else
                With cardreadF
                    .Visible = False
                    .lvCardread.Clear(False)
                    .sb2.Items(0).Text = ""
                End With
            End If
            ' Tag stays "cancel" unless the user answers Yes in one of the dialogs shown after the
            ' last block.
            cardreadF.Tag = "cancel"
        End If

        ' On the Excel path no type flag except the IsPdaHheld parameter is set, so records use
        ' the 21-byte layout when IsPdaHheld is True and the 6-byte layout otherwise.
        If IsInsertFromExcel = False Then

            dev_typ = xdev.DeviceTyp2.Value
            ' The device type code picks the record layout; for example, "26" means EM when
            ' IsPdaHheld is set and Mifare in mode form otherwise. Codes not listed fall through
            ' to MIFARE1.IsMifareDevice, which can set IsMifare without IsMifareMode; only that
            ' form reads a seven-byte card number.
            Select Case dev_typ
                Case "15"
                    IsPikto = True

                Case "16"
                    IsBtlrMP = True

                Case "21", "22"
                    IsHitagS = True

                Case "26"
                    If IsPdaHheld Then
                        IsEm = True
                    Else
                        IsMifare = True
                        IsMifareMode = True
                    End If

                Case "2E", "2F"
                    IsMifare = True
                    IsMifareMode = True

                Case "32", "34", "36", "3C", "3E", "3F"
                    IsEm = True

                Case "40", "41", TTYP_MIFARE_D, "49", "4B", "4D", "4F"
                    IsHitagS = True

                Case "48", "28", "29"
                    If IsPdaHheld Then
                        IsHitagS = True
                    Else
                        IsMifare = True
                        IsMifareMode = True
                    End If

                Case Else
                    If MIFARE1.IsMifareDevice(dev_typ, True) Then
                        IsMifare = True
                    End If

            End Select
        End If

        '++++++++++++++++ INS.-Stammdaten  +++++++++++++++++++++++++++++++++++
        trsp_wend = Len(card)
        ' A Butler device sending exactly 32000 bytes is handled as a table with one byte per
        ' index (w_dtatrmud) rather than as card records. IsBtlrMP is cleared so the per-record
        ' layout branches below do not apply to it.
        If IsBtlrMP And trsp_wend = 32000 Then

            IsBtlrMP = False
            w_dtatrmud = True
            ' idx_max comes from the last four hex digits of what Get_NextOrEqualTrspSNr returns
            ' for start 0. An empty result sets it to 32001, which is above every index of the
            ' table.
            plz = Get_NextOrEqualTrspSNr(TTYP_BUTLER, hex0(0, 8), warte_)
            If warte_ = True Then GoTo L_exit

            If plz = "" Then
                idx_max = 32001
            Else
                idx_max = valHexStrI(Right(plz, 4))
                ' A value of 32000 or more lies beyond the last index of a 32000-byte table, so
                ' the reading stops here with False.
                If idx_max >= 32000 Then
                    MsgBoxDbg("INDEX-OVERFLOW.!" & vbCrLf & _
                                ninfo & ": 0A." & hex0(idx_max, 8), MsgBoxStyle.Exclamation, "")
                    GoTo L_exit
                End If
            End If

            trsp_typ = TTYP_BUTLER
            trsp_typ_hk = ELS5_FCT.AddHk(trsp_typ)
            ninfo = xTransponderDesc(5)
            img_idx = 11
            ' With one byte per record, byte 1 is decoded below into nzz and trsp_flags instead of
            ' being read through zz_pos.
            blk_len = 1
            zz_pos = 1

        ElseIf IsPdaHheld Or IsPikto Or IsBtlrMP Or IsEm Then
            ' blk_len is the record size in bytes and zz_pos is the 1-based byte that holds nzz.
            ' Mifare uses zz_pos 0 because its nzz is derived from byte 16 in its own branch.
            blk_len = 21
            zz_pos = 17

        ElseIf IsHitagS Then
            blk_len = 19
            zz_pos = 19

        ElseIf IsMifare Then
            blk_len = 18
            zz_pos = 0

        Else
            blk_len = 6
            zz_pos = 6
        End If

        If trsp_wend > 0 Then

            ' The string length must be an exact multiple of the record size; for example, 42
            ' characters with blk_len 21 give two records, while 43 characters stop the reading.
            If trsp_wend Mod blk_len <> 0 Then
                MsgBoxDbg("GET_TRANSPONDER: MOD-ERROR", MsgBoxStyle.Critical, "")
                GoTo L_exit
            End If

            ' trsp_of is the record count. For an empty card string it stays 0, so the loop is
            ' skipped and only the commit and last-block steps run.
            trsp_of = trsp_wend \ blk_len
            ReDim trsp_wert(trsp_of, blk_len)

            i = 0
            For pos = 1 To trsp_wend Step blk_len
                i = i + 1
                For sec_slot = 0 To blk_len - 1
                    ' Each character of card is taken as one byte through Asc: record i, byte
                    ' sec_slot+1 is character pos+sec_slot of the string.
                    trsp_wert(i, sec_slot + 1) = CByte(Asc(Mid(card, pos + sec_slot, 1)))
                Next
            Next
        End If

        ' The progress label is used only when a label was passed and there is at least one
        ' record.
        If trsp_of > 0 AndAlso lblPercent IsNot Nothing Then
            fb_percentstatus = True
            lblPercent.Text = using1I("( # % )", 0)
            lblPercent.Visible = True
            lblPercent.Refresh()
            DoEvents(False)
        End If

        For sec_block = 1 To trsp_of
            DoEvents(False)
            q_lbl = True
            If fb_percentstatus Then
                ' The integer percentage of records done: record 3 of 8 gives 300 \ 8 = 37. The
                ' label is repainted only when the value changes, and at 100 a short pause keeps
                ' it visible.
                prc = (sec_block * 100) \ trsp_of
                If prc <> old_x_percent Then
                    old_x_percent = prc
                    lblPercent.Text = using1I("( # % )", prc)
                    lblPercent.Refresh()
                    If prc = 100 Then
                        pause(200)
                    Else
                        DoEvents(False)
                    End If
                End If
            End If

            If w_dtatrmud Then
                ' lisinx is the 0-based table index, and it also serves as the card number:
                ' trsp_nr is its eight-digit hex0 form.
                lisinx = sec_block - 1
                trsp_nr = hex0(lisinx, 8)
                trsp_nr_hk = ELS5_FCT.AddHk(trsp_nr)
                ' Entries equal to N_TTYP_UNDEFINIERT are skipped entirely and get no list row.
                If trsp_wert(sec_block, 1) = N_TTYP_UNDEFINIERT Then
                    Continue For
                End If
                ' The byte holds a count in its upper five bits and a kind in its lower three. For
                ' example, 42 gives nzz = 42 \ 8 = 5 and kind 42 And 7 = 2, so trsp_flags becomes
                ' &H80000000. For kinds 1 to 4, a count of 0 means 32.
                nzz = trsp_wert(sec_block, 1) \ 8
                trsp_flags = 0
                Select Case trsp_wert(sec_block, 1) And 7
                    Case 1
                        If nzz = 0 Then nzz = 32
                    Case 2
                        If nzz = 0 Then nzz = 32
                        trsp_flags = &H80000000
                    Case 3
                        If nzz = 0 Then nzz = 32
                        trsp_flags = &H40000000
                    Case 4
                        If nzz = 0 Then nzz = 32
                        trsp_flags = &H20000000
                    ' For kind 0 or 5 to 7, any non-zero count is reset to 0 and processed. A zero
                    ' count is processed only when lisinx is not below idx_max; all others are
                    ' skipped.
                    Case Else
                        If nzz = 0 Then
                            ' Once lisinx passes idx_max, a new lookup starting at lisinx moves
                            ' idx_max forward. This keeps the skip test aligned with the next
                            ' stored index.
                            If lisinx > idx_max Then
                                plz = Get_NextOrEqualTrspSNr(TTYP_BUTLER, hex0(lisinx, 8), warte_)
                                If warte_ = True Then GoTo L_exit
                                If plz = "" Then
                                    idx_max = 32001
                                Else
                                    idx_max = valHexStrI(Right(plz, 4))
                                    If idx_max >= 32000 Then
                                        MsgBoxDbg("INDEX-OVERFLOW.!" & vbCrLf & ninfo & ": 0A." _
                                                        & hex0(idx_max, 8), MsgBoxStyle.Exclamation, "")
                                    End If
                                End If
                            End If
                            If lisinx < idx_max Then Continue For
                        Else
                            nzz = 0
                        End If
                End Select

            Else

                ' The first record byte is the transponder type, which selects the description and
                ' the list image. STAMMTYP_04, "05" and unknown types set q_lbl False, so the
                ' record skips the database branch and only gets a plain list row.
                trsp_typ = hex0(trsp_wert(sec_block, 1), 2)
                trsp_typ_hk = ELS5_FCT.AddHk(trsp_typ)

                Select Case trsp_typ
                    Case "00" : ninfo = xTransponderDesc(1) : img_idx = 7
                    Case "01" : ninfo = xTransponderDesc(2) : img_idx = 8
                    Case "02" : ninfo = xTransponderDesc(3) : img_idx = 9
                    Case "03" : ninfo = xTransponderDesc(4) : img_idx = 10
                    Case STAMMTYP_04, "05"
                        ninfo = LG(561)
                        img_idx = 6
                        q_lbl = False
                    Case TTYP_BUTLER : ninfo = xTransponderDesc(5) : img_idx = 11
                    Case TTYP_HITAG_S : ninfo = xTransponderDesc(6) : img_idx = 12
                    Case TTYP_EM_1 : ninfo = xTransponderDesc(7) : img_idx = 13
                    Case TTYP_EM_2 : ninfo = xTransponderDesc(8) : img_idx = 14
                    Case TTYP_MIFARE_C : ninfo = xTransponderDesc(10) : img_idx = 9
                    Case TTYP_MIFARE_D : ninfo = xTransponderDesc(11) : img_idx = 10
                    Case Else
                        ninfo = LG(562)
                        img_idx = 4
                        q_lbl = False
                End Select

                '++++++++++++++ CHK.-TrspWert  +++++++++++++++++++++++++++++++
                trsp_nr = ""
                ' The card number is bytes 2 to 8 (14 hex digits) only for Mifare devices found
                ' through IsMifareDevice; every other layout uses bytes 2 to 5.
                If IsMifare AndAlso Not IsMifareMode Then
                    For i = 2 To 8
                        trsp_nr = trsp_nr & hex0(trsp_wert(sec_block, i), 2)
                    Next
                Else
                    For i = 2 To 5
                        trsp_nr = trsp_nr & hex0(trsp_wert(sec_block, i), 2)
                    Next
                End If

                trsp_nr_hk = ELS5_FCT.AddHk(trsp_nr)

                If IsMifare Then
                    '++++++++++++++ CHK.-Mode_state ++++++++++++++++++++
                    trsp_mode = trsp_wert(sec_block, 9)

                    ' Byte 9 holds the mode. In mode form, 128, 132, 160 and 161 are translated.
                    ' Any other value with bit 1 set, while PRO_TRSMODE_INTELLIGENT is on, drops
                    ' the record and lowers stamm_index_count to offset the later addition of
                    ' trsp_of.
                    If IsMifareMode Then
                        Select Case trsp_mode
                            Case 128
                                trsp_mode = N_TTYP_UNDEFINIERT
                            Case 132
                                trsp_mode = 0
                            Case 160
                                trsp_mode = 1
                            Case 161
                                trsp_mode = 1
                            Case Else
                                If (trsp_mode And 2) = 2 AndAlso PRO_TRSMODE_INTELLIGENT Then
                                    stamm_index_count = stamm_index_count - 1
                                    Continue For
                                End If
                                trsp_mode = N_TTYP_UNDEFINIERT
                        End Select
                    End If

                    ' The validity start is built from bytes 12, 11, 10 in that reversed order as
                    ' six hex digits, and the end from bytes 15, 14, 13. MIFARE1.Build_GUxx_NOW
                    ' turns each into the Double later compared with the stored values.
                    plz = ""
                    For i = 12 To 10 Step -1
                        plz = plz & hex0(trsp_wert(sec_block, i), 2)
                    Next
                    gu_von = MIFARE1.Build_GUxx_NOW(plz)
                    plz = ""
                    For i = 15 To 13 Step -1
                        plz = plz & hex0(trsp_wert(sec_block, i), 2)
                    Next
                    gu_bis = MIFARE1.Build_GUxx_NOW(plz)

                    ' Byte 16 is stored one higher than nzz: 2 gives 1 and 33 gives 32. The values
                    ' 1 and N_TTYP_UNDEFINIERT mean 32, anything above 32 means 0, and 0 stays 0.
                    nzz = trsp_wert(sec_block, 16)
                    If nzz = 1 OrElse nzz = N_TTYP_UNDEFINIERT Then
                        nzz = 32
                    ElseIf nzz > 32 Then
                        nzz = 0
                    ElseIf nzz > 0 Then
                        nzz -= 1
                    End If

                    ' Byte 17 selects the flags. A value other than the four listed leaves
                    ' trsp_flags unchanged from the previous record.
                    var2 = hex0(trsp_wert(sec_block, 17), 2)
                    var3 = hex0(trsp_wert(sec_block, 18), 2)
                    Select Case var2
                        Case "8F"
                            trsp_flags = &H80000000
                        Case "CF"
                            trsp_flags = &H40000000
                        Case "5F", "1F"
                            trsp_flags = 0
                    End Select
                End If

                ' Byte 6 is the mode. Bytes 7 to 11 and 12 to 16 each form one number from five
                ' bytes rendered by str0 with width 2. A concatenation reading "255255255255255"
                ' counts as zero, and zero is replaced by the fixed default below.
                If IsPdaHheld Or IsPikto Or IsBtlrMP Or IsEm Or IsHitagS Then
                    '++++++++++++++ CHK.-PSC und Mode_states einlesen ++++++++++++++++++++
                    trsp_mode = trsp_wert(sec_block, 6)
                    plz = ""
                    For i = 7 To 11
                        If trsp_wert(sec_block, i) = N_TTYP_UNDEFINIERT Then
                            plz = plz & CStr(N_TTYP_UNDEFINIERT)
                        Else
                            plz = plz & str0(trsp_wert(sec_block, i), 2)
                        End If
                    Next
                    If plz = "255255255255255" Then
                        plz = "0"
                    End If
                    gu_von = CDbl(plz)
                    If gu_von = 0 Then
                        gu_von = CDbl("0101030000")
                    End If
                    plz = ""
                    For i = 12 To 16
                        If trsp_wert(sec_block, i) = N_TTYP_UNDEFINIERT Then
                            plz = plz & CStr(N_TTYP_UNDEFINIERT)
                        Else
                            plz = plz & str0(trsp_wert(sec_block, i), 2)
                        End If
                    Next
                    If plz = "255255255255255" Then
                        plz = "0"
                    End If
                    gu_bis = CDbl(plz)
                    If gu_bis = 0 Then
                        gu_bis = CDbl("3112992350")
                    End If

                    ' Eight hex digits are built either from byte 17, a StringS filler and byte
                    ' 18, or from bytes 18 to 21. Zeroing the first two digits leaves trsp_secs;
                    ' zeroing digits 3 to 8 leaves trsp_flags. For example, "80000005" gives secs
                    ' 5 and flags &H80000000.
                    If IsHitagS And Not IsPdaHheld Then
                        plz = hex0(trsp_wert(sec_block, 17), 2) & StringS("0", 4) & hex0(trsp_wert(sec_block, 18), 2)
                    Else
                        plz = ""
                        For i = 18 To 21
                            plz = plz & hex0(trsp_wert(sec_block, i), 2)
                        Next
                    End If

                    var2 = plz
                    var3 = plz
                    For j = 1 To 2
                        Mid(var2, j, 1) = "0"
                    Next
                    trsp_secs = valHexStrI(var2)
                    For j = 3 To 8
                        Mid(var3, j, 1) = "0"
                    Next
                    trsp_flags = valHexStrI(var3)

                    ' With DATABASE.USE_FBSQL, the flags value &H80000000 becomes &H81000000
                    ' before it is compared with db_flags.
                    If DATABASE.USE_FBSQL AndAlso trsp_flags = &H80000000 Then
                        trsp_flags = &H81000000
                    End If
                End If

                If Not IsMifare Then
                    ' Every non-Mifare layout reads nzz directly from byte zz_pos.
                    nzz = trsp_wert(sec_block, zz_pos)
                End If

            End If

            ' From here on, nzz is 0 or in the range 1 to 32 used to index ZEITZONE1.ZzoneDa.
            If nzz > 32 Then nzz = 0

            Select Case nzz
                Case 0

                Case 1 To 32
                    ' A value whose ZzoneDa entry is False first gets an entry from
                    ' Insert_Zeitzone_Dummy. The flag is then set so later records skip this step,
                    ' and stamm_da_index_max forces a commit at the end. If the insert fails, the
                    ' reading is rolled back and stops.
                    If ZEITZONE1.ZzoneDa(nzz) = False Then
                        If ZEITZONE1.Insert_Zeitzone_Dummy(nzz, uid, False) Then
                            ZEITZONE1.ZzoneDa(nzz) = True
                            stamm_da_index_max = True
                        Else
                            DATABASE.Rollback()
                            GoTo L_exit
                        End If
                    End If

                Case Else
                    q_lbl = False
            End Select

            ' idx records what happened to this record: 1 for nothing changed, 2 for rights
            ' updated on an existing Stamm, 3 for a new Stamm, and 4 for an update of only the
            ' extended data. idx2 stays -1 unless Get_Device_Rechte sets it.
            old_fabel = False
            idx = 1
            idx2 = -1

            If q_lbl Then

                If Get_StammInfo("", trsp_typ_hk, trsp_nr_hk, _
                                    row_stamm, xy2, xy3, _
                                    xy1, _
                                    stamm_flag, stamm_mndt) Then

                    ' When Check_Stamm_Gueltig reports warte_, the record is marked old_fabel, and
                    ' the user is asked below whether to continue.
                    stamm_gueltig = Check_Stamm_Gueltig(row_stamm, warte_)
                    If warte_ = True Then old_fabel = True

                    If Get_Device_Rechte(row_stamm, xdev.DeviceNr, idx2) Then
                        ' Rights are changed only when the stored value idx2 differs from the
                        ' value read, nzz.
                        If idx2 <> nzz Then
                            empty_rechte = False
                            rc1 = False
                            rc2 = False
                            ' An nzz of 0 removes the device rights, but only for Excel input or a
                            ' Stamm reported valid. Otherwise rch stays False and nothing is
                            ' touched or counted.
                            If nzz = 0 Then
                                rch = IsInsertFromExcel Or stamm_gueltig
                                If rch Then
                                    rch = Delete_Device_Rechte(row_stamm, xdev.DeviceNr, uid, xdev.DeviceMndt, False, stamm_gueltig, True, False, empty_rechte)
                                    If rch = False Then old_fabel = True
                                End If
                            Else
                                rch = Insert_Device_Rechte(row_stamm, xdev.DeviceNr, _
                                                                nzz, uid, xdev.DeviceMndt, _
                                                                False, True, stamm_gueltig, _
                                                                False, rc1, rc2)
                                If rch = False Then old_fabel = True
                            End If

                            ' The Stamm change mark and the counter advance only when the call
                            ' succeeded and reported a real change through empty_rechte, rc1 or
                            ' rc2.
                            If rch And (empty_rechte Or rc1 Or rc2) Then
                                Update_StammAenderung(row_stamm, uid, False)
                                hstm_dbupd += 1
                                idx = 2
                            End If

                        End If

                    ElseIf nzz > 0 Then
                        ' When the device has no stored rights yet, they are inserted only for a
                        ' non-zero nzz; an nzz of 0 leaves the Stamm untouched.
                        rch = Insert_Device_Rechte(row_stamm, xdev.DeviceNr, _
                                                        nzz, uid, xdev.DeviceMndt, _
                                                        False, True, stamm_gueltig, _
                                                        False, rc1, rc2)

                        If rch = False Then old_fabel = True
                        If rch And (rc1 Or rc2) Then
                            Update_StammAenderung(row_stamm, uid, False)
                            hstm_dbupd += 1
                            idx = 2
                        End If

                    End If

                Else

                    ' For an unknown transponder, the Stamm count excluding TTYP_MASTERCARD_X is
                    ' checked against MAX_PERSON. The test is strictly greater, so insertion still
                    ' runs when the count equals the limit.
                    where_str = using1S("where not (TransponderTyp='#')", TTYP_MASTERCARD_X)
                    ndbmdt = Get_Count("quadalin.Stamms", where_str, 0, warte_)

                    If warte_ Then
                        old_fabel = True
                    ElseIf ndbmdt > MAX_PERSON Then

                        plz = LG(14) & vbCrLf
                        plz = plz & using1I(LG(15), ndbmdt) & vbCrLf
                        plz = plz & using1I(LG(16), MAX_PERSON)

                        MsgBoxDbg(plz, MsgBoxStyle.Exclamation, "")

                        old_fabel = True
                    End If

                    If old_fabel = False Then

                        ' A dummy Stamm is inserted with the decoded mode and then read back
                        ' through Get_StammInfo, so that row_stamm and stamm_mndt describe the new
                        ' row.
                        If Insert_Stamm_Dummy(trsp_mode, _
                                            "00", trsp_typ_hk, trsp_nr_hk, "", "", "", "", "", "", _
                                            uid, xdev.DeviceMndt, row_stamm, False) Then

                            If Get_StammInfo("", trsp_typ_hk, trsp_nr_hk, row_stamm, xy2, xy3, _
                                                xy1, stamm_flag, stamm_mndt) Then
                                If nzz > 0 Then
                                    stamm_gueltig = True
                                    rch = Insert_Device_Rechte(row_stamm, xdev.DeviceNr, _
                                            nzz, uid, xdev.DeviceMndt, _
                                            True, True, stamm_gueltig, _
                                            False, rc1, rc2)

                                    If rch = False Then old_fabel = True

                                    ' For a new Stamm with a non-zero nzz, the insert is counted
                                    ' only if Insert_Device_Rechte reports a change; with nzz 0
                                    ' the insert counts by itself.
                                    rch = rc1 Or rc2

                                Else
                                    rch = True
                                End If

                                If rch Then
                                    hstm_dbinst += 1
                                    idx = 3
                                End If

                            End If

                        Else
                            old_fabel = True
                        End If

                    End If

                End If

                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '++++                             UPD.-GU/CX & Co.-Delta                   +
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                If Not old_fabel AndAlso (IsPdaHheld Or IsPikto Or IsBtlrMP Or IsEm Or IsHitagS _
                                  Or w_dtatrmud Or IsMifare) Then

                    ' For the extended layouts, mode, validity, secs and flags are compared with
                    ' the values from Get_Device_Rechte_OEM and written only when they differ.
                    ' chg_data and chg_secs start True for the case where no stored data is found.
                    derselbe = False
                    chg_data = True
                    chg_secs = True

                    If Get_Device_Rechte_OEM(row_stamm, xdev.DeviceNr, _
                                    ndbmod, db_gu_von, db_gu_bis, db_secs, db_flags) Then

                        ' The index table carries no mode, validity or secs, so the stored values
                        ' are copied in and only trsp_flags can differ.
                        If w_dtatrmud Then
                            trsp_mode = ndbmod
                            gu_von = db_gu_von
                            gu_bis = db_gu_bis
                            trsp_secs = db_secs
                        End If

                        ' An undefined mode read from the card is taken to match the stored mode:
                        ' types "00" and TTYP_HITAG_S match a stored 1, and type "01" matches a
                        ' stored 0. Such cards are therefore not marked as changed.
                        If ndbmod = 1 And trsp_mode = N_TTYP_UNDEFINIERT Then
                            If trsp_typ = "00" OrElse trsp_typ = TTYP_HITAG_S Then
                                trsp_mode = 1
                            End If
                        End If

                        If (ndbmod = 0 And trsp_mode = N_TTYP_UNDEFINIERT) AndAlso trsp_typ = "01" Then
                            trsp_mode = 0
                        End If

                        If IsEm Then
                            ' For EM, secs are never compared; the stored value is kept.
                            trsp_secs = db_secs
                        End If

                        ' Example: if mode, dates and flags match but secs differ, then chg_data
                        ' is False and chg_secs is True. derselbe is then False, and
                        ' Update_Device_Rechte_OEM runs with those two switches.
                        chg_data = Not (ndbmod = trsp_mode And db_gu_von = gu_von And db_gu_bis = gu_bis And db_flags = trsp_flags)
                        chg_secs = Not (db_secs = trsp_secs)
                        derselbe = Not (chg_data Or chg_secs)
                    Else
                        ' When no stored data is found, secs are not flagged. The index table then
                        ' counts as unchanged, while other layouts are written with chg_data True.
                        chg_secs = False
                        If w_dtatrmud Then
                            derselbe = True
                        End If
                    End If

                    If derselbe = False Then

                        rch = Update_Device_Rechte_OEM(row_stamm, xdev.DeviceNr, _
                                                         ndbmod, db_gu_von, db_gu_bis, db_flags, _
                                                         trsp_mode, gu_von, gu_bis, trsp_secs, trsp_flags, _
                                                         uid, xdev.DeviceMndt, chg_data, chg_secs, False)
                        If rch = False Then old_fabel = True
                        ' The Stamm is counted here only when no earlier step counted it (idx 1),
                        ' so each record adds to at most one of the three counters.
                        If rch AndAlso idx = 1 Then
                            Update_StammAenderung(row_stamm, uid, False)
                            hrcp_dbupd += 1
                            idx = 4
                        End If
                    End If
                End If

                ' Any failed step sets old_fabel. Answering Yes continues with the next record;
                ' the default No rolls back and stops the reading.
                If old_fabel Then
                    'invalid devicerights for this transponder
                    msg = LG(563) & vbCrLf
                    msg = msg & LG(564)
                    If MsgBoxDbg(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                        DATABASE.Rollback()
                        GoTo L_exit
                    End If
                End If

                ' Excel input lists only changed records. Otherwise the device and the Stamm must
                ' match the selected mandant, or Check_MandantenStamm must accept the Stamm. The
                ' record is then listed when nzz is non-zero or something changed.
                If IsInsertFromExcel Then
                    rch = Not (idx = 1)
                Else
                    If mandant.MandantSelected Then
                        rch = (xdev.DeviceMndt = mandant.MandantNr) And (stamm_mndt = mandant.MandantNr)
                        If Not rch AndAlso MANDANT1.Check_MandantenStamm(row_stamm, stamm_mndt, mandant.MandantNr, warte_) Then
                            rch = Not warte_
                        End If
                    Else
                        rch = True
                    End If

                    If rch Then rch = no_footer Or Not (idx = 1)
                    If rch Then
                        rch = nzz > 0
                        If Not rch Then rch = Not (idx = 1)
                    End If
                End If

                ' The list is capped at MAX_CARDREAD_ITEMS. Records beyond the cap still go
                ' through the database steps above but get no row.
                If rch Then rch = cardreadF.lvCardread.ListItems.Count < MAX_CARDREAD_ITEMS

                If rch Then
                    ' The key combines type, number and device number, so the same card read twice
                    ' from one device collides. The user can continue (Yes), or stop, which
                    ' returns False before the commit step.
                    gs1 = using2S("T-#.#", trsp_typ, trsp_nr) & "." & CStr(xdev.DeviceNr)
                    If cardreadF.lvCardread.ItemExists(gs1) Then
                        msg = using2S(LG(573), trsp_typ, trsp_nr) & vbCrLf
                        If xLG_PG = 1 Then
                            ' An xLG_PG of 1 selects the German text; any other value selects the
                            ' English one.
                            err_txt = "Schlüssel ist in Auflistung nicht eindeutig"
                        Else
                            err_txt = "Key is not unique in collection"
                        End If
                        msg = msg & using2S(LG(574), CStr(35602), err_txt) & vbCrLf & vbCrLf
                        msg = msg & LG(575)
                        If MsgBoxDbg(msg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") _
                               <> MsgBoxResult.Yes Then
                            GoTo L_exit
                        End If
                    Else

                        itm = cardreadF.lvCardread.ListItems.Add(gs1, xy1, img_idx)
                        idx3 = itm.Index
                        cardreadF.lvCardread.xSubItems(idx3, 1) = xdev.DeviceDesc
                        cardreadF.lvCardread.xSubItems(idx3, 2) = CStr(xdev.DeviceNr)
                        cardreadF.lvCardread.xSubItems(idx3, 3) = xdev.LeserNr

                        ' Column 4 shows the stored rights and the value read, as "rechte / nzz";
                        ' each side shows "--" when idx2 is -1 or nzz is 0.
                        If nzz = 0 Then
                            stNZWend = "--"
                        Else
                            stNZWend = strSpace(nzz, 2)
                        End If

                        If idx2 = -1 Then
                            rechte_zz = "--"
                        Else
                            rechte_zz = strSpace(idx2, 2)
                        End If
                        cardreadF.lvCardread.xSubItems(idx3, 4) = using2S("# / #", rechte_zz, stNZWend)
                        itm.Tag = CStr(nzz)

                        ' Extra columns appear only for DBA users. col_idx starts after the
                        ' optional mandant column, and the four detail columns are filled only
                        ' when the list has exactly col_idx + 4 headers.
                        If UserIsDBA Then
                            cardreadF.lvCardread.xSubItems(idx3, 5) = trsp_typ & "." & trsp_nr & " (" & ninfo & ")"

                            If MANDANTEN_VERSION Then
                                cardreadF.lvCardread.xSubItems(idx3, 6) = CStr(stamm_mndt)
                                col_idx = 7
                            Else
                                col_idx = 6
                            End If

                            If cardreadF.lvCardread.ColumnHeaders.Count = col_idx + 4 Then
                                If Not (IsPdaHheld Or IsPikto Or IsBtlrMP Or IsEm Or IsHitagS Or w_dtatrmud Or IsMifare) Then
                                    For i = 1 To 4
                                        cardreadF.lvCardread.xSubItems(idx3, col_idx) = ".........."
                                        col_idx += 1
                                    Next
                                Else
                                    ' The mode text depends on the type. Wrapping it in "!" marks
                                    ' a decoded mode that differs from the stored ndbmod.
                                    Select Case trsp_typ
                                        Case "00"
                                            If trsp_mode = 0 Then
                                                st2 = LG(1165)
                                                st2 = "Passw.-Mode"
                                            ElseIf trsp_mode = 1 Then
                                                st2 = LG(1166)
                                                st2 = "Crypt.-Mode"
                                            Else
                                                st2 = ".........."
                                            End If
                                            If ndbmod <> trsp_mode Then
                                                plz = "!" & st2 & "!"
                                            Else
                                                plz = st2
                                            End If

                                        Case "01"
                                            If trsp_mode = 0 Then
                                                st2 = "Auth.-Mode"
                                            Else
                                                st2 = ".........."
                                            End If
                                            If ndbmod <> trsp_mode Then
                                                plz = "!" & st2 & "!"
                                            Else
                                                plz = st2
                                            End If

                                        Case TTYP_HITAG_S
                                            If trsp_mode = 0 Then
                                                st2 = "Public-Mode"
                                            ElseIf trsp_mode = 1 Then
                                                st2 = "Auth.-Mode"
                                            Else
                                                st2 = ".........."
                                            End If
                                            If ndbmod <> trsp_mode Then
                                                plz = "!" & st2 & "!"
                                            Else
                                                plz = st2
                                            End If

                                        Case TTYP_MIFARE_C, TTYP_MIFARE_D
                                            st2 = using1S("0x#-Mode", hex0(trsp_mode, 2))
                                            If ndbmod <> trsp_mode Then
                                                plz = "!" & st2 & "!"
                                            Else
                                                plz = st2
                                            End If

                                        Case Else
                                            plz = ".........."
                                    End Select

                                    cardreadF.lvCardread.xSubItems(idx3, col_idx) = plz
                                    col_idx += 1

                                    ' The index table has no validity dates, so those two columns
                                    ' get dots and only the flags/secs column is compared with the
                                    ' stored values.
                                    If w_dtatrmud Then
                                        For i = 1 To 2
                                            cardreadF.lvCardread.xSubItems(idx3, col_idx) = ".........."
                                            col_idx += 1
                                        Next
                                        st2 = SB_ZM_RD.Build_SBytes(trsp_flags, trsp_secs, "..........", False)
                                        If Not (db_secs = trsp_secs) Or Not (db_flags = trsp_flags) Then
                                            plz = "!" & st2 & "!"
                                        Else
                                            plz = st2
                                        End If
                                        cardreadF.lvCardread.xSubItems(idx3, col_idx) = plz
                                    Else
                                        'gu
                                        plz = DATE_CHK.ShortDateTimeDblToDb(gu_von)
                                        st2 = DATABASE.DateTimeDbToGr(plz)
                                        ' The dates are converted from their Double form through
                                        ' DATE_CHK and DATABASE for display. The "!" marking
                                        ' compares the Doubles themselves with the stored ones.
                                        If db_gu_von <> gu_von Then
                                            plz = "!" & st2 & "!"
                                        Else
                                            plz = st2
                                        End If
                                        cardreadF.lvCardread.xSubItems(idx3, col_idx) = plz
                                        col_idx += 1
                                        plz = DATE_CHK.ShortDateTimeDblToDb(gu_bis)
                                        st2 = DATABASE.DateTimeDbToGr(plz)
                                        If db_gu_bis <> gu_bis Then
                                            plz = "!" & st2 & "!"
                                        Else
                                            plz = st2
                                        End If
                                        cardreadF.lvCardread.xSubItems(idx3, col_idx) = plz
                                        col_idx += 1
                                        'cx
                                        st2 = SB_ZM_RD.Build_SBytes(trsp_flags, trsp_secs, "..........", False)
                                        ' Build_SBytes combines flags and secs into one text,
                                        ' which is marked when either value differs from the
                                        ' stored one.
                                        If Not (db_secs = trsp_secs) Or Not (db_flags = trsp_flags) Then
                                            plz = "!" & st2 & "!"
                                        Else
                                            plz = st2
                                        End If
                                        cardreadF.lvCardread.xSubItems(idx3, col_idx) = plz
                                    End If
                                End If
                            End If
                        End If

                    End If

                End If

            Else
                ' Records with q_lbl False skip all database work and only get a list row, under
                ' the same MAX_CARDREAD_ITEMS cap and the same duplicate-key check.
                rch = cardreadF.lvCardread.ListItems.Count < MAX_CARDREAD_ITEMS
                If rch Then

                    ' For STAMMTYP_04 and "05", the row text comes from DEVICE1.Get_DeviceInfo; if
                    ' that lookup fails, LG(565) with the type and number is shown instead.
                    If trsp_typ = STAMMTYP_04 Or trsp_typ = "05" Then
                        If DEVICE1.Get_DeviceInfo("", trsp_typ_hk, trsp_nr_hk, row_device, xy4, _
                                                    xy1, dev_val1, dev_val2) = False Then
                            xy1 = using2S(LG(565), trsp_typ, trsp_nr)
                        End If
                    Else
                        xy1 = ninfo
                    End If

                    gs1 = using2S("T-#.#", trsp_typ, trsp_nr) & "." & CStr(xdev.DeviceNr)
                    If cardreadF.lvCardread.ItemExists(gs1) Then
                        msg = using2S(LG(573), trsp_typ, trsp_nr) & vbCrLf
                        If xLG_PG = 1 Then
                            err_txt = "Schlüssel ist in Auflistung nicht eindeutig"
                        Else
                            err_txt = "Key is not unique in collection"
                        End If
                        msg = msg & using2S(LG(574), CStr(35602), err_txt) & vbCrLf & vbCrLf
                        msg = msg & LG(575)
                        If MsgBoxDbg(msg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") _
                              <> MsgBoxResult.Yes Then
                            GoTo L_exit
                        End If

                    Else
                        idx3 = cardreadF.lvCardread.ListItems.Add(gs1, xy1, 1).Index
                        If trsp_typ = STAMMTYP_04 Or trsp_typ = "05" Then
                            ' If row_device is non-zero, it is shown next to LG(169); otherwise
                            ' the column shows the reading device's description followed by " ( ?
                            ' )".
                            If row_device <> 0 Then
                                cardreadF.lvCardread.xSubItems(idx3, 1) = LG(169) & ": " & CStr(row_device)
                            Else
                                cardreadF.lvCardread.xSubItems(idx3, 1) = xdev.DeviceDesc & " ( ? )"
                            End If
                            cardreadF.lvCardread.xSubItems(idx3, 2) = CStr(xdev.DeviceNr)
                            cardreadF.lvCardread.xSubItems(idx3, 3) = xdev.LeserNr
                            cardreadF.lvCardread.xSubItems(idx3, 4) = using1I("-- / --", nzz)
                        Else
                            cardreadF.lvCardread.xSubItems(idx3, 1) = xdev.DeviceDesc
                            cardreadF.lvCardread.xSubItems(idx3, 2) = CStr(xdev.DeviceNr)
                            cardreadF.lvCardread.xSubItems(idx3, 3) = xdev.LeserNr
                            cardreadF.lvCardread.xSubItems(idx3, 4) = using1I("?? / ##", nzz)
                        End If

                        If UserIsDBA Then
                            cardreadF.lvCardread.xSubItems(idx3, 5) = trsp_typ & "." & trsp_nr & " (" & ninfo & ")"
                        End If

                    End If
                End If
            End If

        Next

        ' When nothing was counted, Commit is not called and the Else branch runs directly. A
        ' failed commit rolls back and skips the totals, so the result stays False.
        If (hstm_dbupd > 0 Or hstm_dbinst > 0 Or hrcp_dbupd > 0 Or stamm_da_index_max) AndAlso Not DATABASE.Commit() Then
            DATABASE.Rollback()
        Else
            stamm_index_max_delta = stamm_index_max_delta + hstm_dbupd
            stamm_index_max = stamm_index_max + hstm_dbinst
            rechte_index_max_delta = rechte_index_max_delta + hrcp_dbupd
            ' stamm_index_count adds every record of the block, including skipped or unlisted
            ' ones, less the Mifare records dropped above.
            stamm_index_count = stamm_index_count + trsp_of
            ' Intermediate blocks return True here; only the last block sets the status text and
            ' shows a dialog.
            If IsLastBlock = False Then
                Insert_CardBlock = True
            Else
                list_count = cardreadF.lvCardread.ListItems.Count
                ' At the cap, the status text is skipped and list_count becomes -1, which selects
                ' the information-only summary at L_summary.
                rch = list_count < MAX_CARDREAD_ITEMS
                If rch Then
                    cardreadF.sb2.Items(0).Text = using1I(LG(76), list_count)
                Else
                    list_count = -1
                    GoTo L_summary
                End If

                ' An empty list only informs the user, with LG(863) for Excel input and LG(566)
                ' otherwise; Tag stays "cancel".
                If list_count = 0 Then
                    If IsInsertFromExcel Or Not no_footer Then
                        msg = LG(863)
                        MsgBox1(msg, MsgBoxStyle.Information, "")
                        GoTo L_done
                    End If

                    msg = LG(566)
                    MsgBox1(msg, MsgBoxStyle.Information, "")
                    GoTo L_done
                End If

                ' For Excel input, Yes sets Tag to "ok". The counts shown are the module totals
                ' collected over all blocks of this reading.
                If IsInsertFromExcel Or Not no_footer Then
                    If list_count = 1 Then
                        msg = LG(864) & vbCrLf
                    Else
                        msg = using1I(LG(865), list_count) & vbCrLf
                    End If
                    msg = msg & using1I(LG(569), stamm_index_max_delta) & vbCrLf
                    If stamm_index_max > 0 Then msg = msg & using1I(LG(570), stamm_index_max) & vbCrLf
                    msg = msg & vbCrLf
                    If list_count = 1 Then
                        msg = msg & LG(866)
                    Else
                        msg = msg & LG(867)
                    End If

                    If MsgBox1(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then
                        GoTo L_done
                    End If
                    cardreadF.Tag = "ok"
                    GoTo L_done
                End If

L_summary:
                ' stamm_index_count is the total number of records read, not the number of list
                ' rows. With list_count -1 the message only informs; otherwise Yes sets Tag to
                ' "ok".
                If stamm_index_count = 1 Then
                    msg = LG(567) & vbCrLf
                Else
                    msg = using1I(LG(568), stamm_index_count) & vbCrLf
                End If
                msg = msg & using1I(LG(569), stamm_index_max_delta)
                If rechte_index_max_delta > 0 Then msg = msg & vbCrLf & using1I(LG(1168), rechte_index_max_delta)
                If stamm_index_max > 0 Then msg = msg & vbCrLf & using1I(LG(570), stamm_index_max)
                If list_count = -1 Then
                    MsgBox1(msg, MsgBoxStyle.Information, "")
                Else
                    msg = msg & vbCrLf & vbCrLf
                    If list_count = 1 Then
                        msg = msg & LG(571)
                    Else
                        msg = msg & LG(572)
                    End If
                    If MsgBox1(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                        cardreadF.Tag = "ok"
                    End If
                End If

L_done:
                ' Every path through L_done returns True. L_exit is reached only by explicit jumps
                ' and leaves the result False.
                Insert_CardBlock = True
            End If
        End If

L_exit:

    End Function

End Module
