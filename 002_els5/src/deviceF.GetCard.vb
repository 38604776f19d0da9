' Handles the read-card button of deviceF. It picks the reader device, polls it for a transponder
' and decodes the raw reply into type, serial number and extra data, then finds, creates or
' updates the matching master-data record and opens it for editing. Control runs through one large
' Do loop, and each pass sends any pending device-specific start-up command and then the read
' command. The pass then either waits for the pacing timer at LINE6503 and polls again, or handles
' the card and leaves. Error and cancel paths jump to ExitDo, which switches test mode off and
' restores the cursor, buttons and cbAK; the successful path reaches ExitDo through Exit Do.
Imports System.IO.Ports
Imports System.Resources

Imports skwCOMM4.skwsock
Imports skwCOMM4.sknet
Imports System.ServiceProcess
Imports DOMHID

Partial Friend Class deviceF
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Device traffic goes through Send_DomCom, whose last argument receives the device reply and
  ''' whose Boolean result ends the read when False; the database helpers called below end it the
  ''' same way.
  ''' </summary>
  Private Sub cmdGetCard_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles cmdGetCard.Click

    Dim OK As Boolean

    Dim RdString As String = ""

    Dim TempBuf As String

    Dim xCcmdReadEPR As String = ""

    Dim lc_blnGotAvailableDcf As Boolean
    Dim OldDcfNeedUpdate As Boolean

    ' lc_tstamm supplies the address, port, type, serial and description used by every Send_DomCom
    ' call in the With block; it is replaced by the chosen device before the loop starts.
    Dim lc_tstamm As CONSTS.DeviceType = Nothing
    lc_tstamm.Initialize()
    With lc_tstamm

      Dim TrType As String
      Dim TrMode As String
      Dim TrsType_Hex, TrsSNr, TrsHSNr, TrsKNr As String
      Dim TrsSAK As String = ""
      Dim TrsMTRA_DIdx As String
      Dim TrsMTRA_CPT As Integer
      Dim TrsLeadTime As Integer
      Dim TrsHalaRead As String = ""
      Dim TmpTrsX10 As String
      Dim x_Command As String

      Dim x_nr As Integer
      Dim xStaNr, xStaTp, StaMandNr As Integer
      Dim StaTyp As String = ""
      Dim StaLonr As String = ""
      Dim StaBez, TrsBez, StaDesc As String
      Dim StaWhere As String
      Dim MandantStaOk As Boolean
      Dim txKlar As String
      Dim hi_txt As String
      Dim HiText As String
      Dim TmpStr As String

      Dim z_Ergebnis As Integer
      Dim z_Zahl As Integer
      Dim z_Found As Boolean
      Dim MT_Ergebnis As Integer
      Dim erg As Integer

      Dim TrsCutAdr As Integer
      Dim StaFind As Boolean
      Dim ScanCount As Integer
      Dim xScanCount As Integer
      Dim xMTRA_Trs As Integer
      Dim FSTP_Trs As Integer
      Dim TypVersion As Integer

      Dim TrsDesc As String = ""
      Dim NewObjektID6 As String = ""
      Dim ObjektID As String

      ' Set by Select_HandheldNr or Get_TaggedDevices; when True the read is abandoned before any
      ' device command is sent.
      Dim X_Card As Boolean
      ' Becomes True only after a new serial has been written to a 0A tag, so a later cancel in
      ' the selection dialog still stores a history entry.
      Dim ButlerTrsLogic As Boolean
      ' ButIdDone and CycleModeOn_Butler are handed to every TestModeOff call; CycleModeOn_Butler
      ' is set once the start-up command for the 0A reader family has been sent.
      Dim ButIdDone As Boolean
      Dim CycleModeOn_Butler As Boolean
      ' Set when an existing record was changed, so Write_StammHistory_X logs it once near the
      ' end.
      Dim WhatStammToDo As Boolean
      Dim IsEncrCard As Boolean
      Dim OemIdleModeRestarted As Boolean
      ' Remembers that the user already confirmed the first no-card prompt; a second empty reply
      ' then ends the read instead of asking again.
      Dim NoFreqWorks As Boolean
      Dim ChangeTrsToDEF As Boolean

      ' Counts consecutive empty page reads for types 00 and 01; reset to 0 after an accepted
      ' read.
      Dim xAttempts As Integer

      ' MousePointer doubles as a busy flag: a non-zero value means a read is already running, so
      ' a second click returns at once.
      If MousePointer <> 0 Then Exit Sub

      MousePointer = FTKL_IDX
      System.Windows.Forms.Application.DoEvents()

      ' Brings _TabX_Prop to the front before reading; DoEvents lets the switch repaint before the
      ' device traffic starts.
      If TabX.TabPages.Item(TabX.SelectedIndex).Name <> _TabX_Prop.Name Then
        TabX.SelectedTab = _TabX_Prop
        DoEvents(False)
      End If

      ' Readers flagged IsAcmMFReader or IsXxxMFDevice are handled entirely by
      ' Get_MifareOrELSCard, so only the cursor is reset here.
      If IsAcmMFReader OrElse IsXxxMFDevice Then
        Get_MifareOrELSCard()
        MousePointer = 0
        Exit Sub
      End If

      ' Default read command; the ACM family switches it to "S" in the first pass and later passes
      ' reuse it.
      x_Command = "U"

      Dim xz1, xz2 As Integer

      ' Local copies of the family flags, because a handheld chosen below may be of a different
      ' type than the current device.
      Dim lcIsTyp08Hheld As Boolean = IsTyp08Hheld
      Dim lcIsAcmReader As Boolean = IsAcmReader

      xz1 = 1
      ' With area assignment on and a plain device, the user picks a handheld, and xz2 = 0 means
      ' nothing was chosen. The type of the tagged device then sets the local flags: "08" marks a
      ' type-08 handheld, and "31", "33" or "35" an ACM reader. Otherwise the current device
      ' number is used directly.
      If ELS_5.USE_AREA_ZUO And Not (deviceX.IsZuoDevice Or IsButlerReader Or _
                                     IsOemDevice Or IsButDevice Or lcIsAcmReader Or _
                                     IsAcmDevice) Then

        xz2 = HANDHELD1.Select_HandheldNr(ELS_5.device.DeviceTyp.Value, X_Card)
        pause(100)
        If Not X_Card Then
          If xz2 = 0 Then
            MousePointer = 0
            Exit Sub
          End If
          ' xz1 comes back as the number of devices found, and DEVICE1.xdevice(1) holds the first
          ' one.
          DEVICE1.Get_TaggedDevices(CStr(xz2), xz1, lc_blnGotAvailableDcf, _
                                              OldDcfNeedUpdate, X_Card, False)

          If xz1 > 0 Then
            Select Case DEVICE1.xdevice(1).DeviceTyp.Value
              Case "08"
                'Typ 08 Device
                lcIsTyp08Hheld = True

              Case "31", "33", "35"
                'Typ 31 Device
                lcIsAcmReader = True
            End Select
          End If
        End If
      Else
        DEVICE1.Get_TaggedDevices(ELS_5.device.DeviceNr, xz1, lc_blnGotAvailableDcf, _
                                            OldDcfNeedUpdate, X_Card, False)
      End If
      ' No device or an X_Card result ends the read; nothing has been disabled yet, so only the
      ' cursor needs resetting.
      If X_Card Or xz1 = 0 Then
        MousePointer = 0
        Exit Sub
      End If

      MousePointer = DXS1_IDX

      ' Each later exit reaches ExitDo, which re-enables the buttons and restores cbAK to the
      ' state saved here.
      CancelRequest = False
      Buttons_Enable(False, True, True)

      Dim blnCbakEnabled As Boolean
      blnCbakEnabled = cbAK.Enabled
      cbAK.Enabled = False

      lc_tstamm = DEVICE1.xdevice(1)

      Dim blnIsOemDevice As Boolean
      Dim blnIsButlerReader_or_ButDevice As Boolean
      Dim blnTyp0xReader_or_AcmDevice As Boolean
      Dim blnIsTyp08Hheld As Boolean

      ' These four flags trigger one-shot start-up commands in the first pass. Each is cleared
      ' after its command succeeds, so later passes only send the read command.
      blnIsOemDevice = IsOemDevice
      blnIsButlerReader_or_ButDevice = (IsButlerReader Or IsButDevice)
      blnTyp0xReader_or_AcmDevice = (lcIsAcmReader Or IsAcmDevice)
      blnIsTyp08Hheld = lcIsTyp08Hheld

      Do

        ' CancelRequest is checked at the top of every pass and again after the read command, so a
        ' cancel noticed while events are processed stops polling.
        If CancelRequest Then Exit Do

        ' Starts the pacing timer that the wait loop at LINE6503 polls with xTimer1(0, 2) before
        ' the next pass.
        xTimer1(1000, 1)

        ' Readers of the 0A family first get command "2" and set CycleModeOn_Butler, which
        ' TestModeOff receives on every exit.
        If blnIsButlerReader_or_ButDevice Then
          OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, _
                           "2", -1, 2, lc_blnGotAvailableDcf, RdString)
          If Not OK Then Exit Do

          ' For a reader whose serial is FFFFFFFF, a fixed byte sequence is written straight to
          ' xcomm1 with errors ignored and short pauses around it; other devices only wait one
          ' second.
          If IsButlerReader And .DeviceSNr.Value = "FFFFFFFF" Then
            pause(400)
            On Error Resume Next
            xcomm1.Output = Chr(4) & Chr(18) & Chr(128) & Chr(150)
            pause(40)
            On Error GoTo 0
          Else
            pause(1000)
          End If

          blnIsButlerReader_or_ButDevice = False
          CycleModeOn_Butler = True
        End If

        ' OEM devices answer command "Q". A reply starting with "V1" sets OemIdleModeRestarted,
        ' which later limits parsing to the five-byte type and serial part and triggers a warning
        ' shown only once per OemReadTrsMsgDone in the selected language.
        If blnIsOemDevice Then
          OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, _
                                       .DeviceDesc, "Q", -1, 2, lc_blnGotAvailableDcf, RdString)
          If Not OK Then Exit Do

          OemIdleModeRestarted = Microsoft.VisualBasic.Strings.Left(RdString, 2) = "V1"

          If OemIdleModeRestarted Then
            If Not OemReadTrsMsgDone Then
              HiText = xDeviceTypen(DXD1_IDX) & " - " & LG(207) & " : " & RdString & vbNewLine & vbNewLine
              If xLG_PG = 1 Then
                HiText = HiText & "ACHTUNG: Bitte nur Hitag-Transponder ohne Sonderfunktion einlesen.!" & vbNewLine
                HiText = HiText & "Ansonsten wird ein Fehler verursacht.!" & vbNewLine & vbNewLine
                HiText = HiText & "INFO: Die HR-Nummer kann auch nicht ausgelesen werden."
              Else
                HiText = HiText & "ATTENTION: Please read in only Hitag transponder without special function!" & vbNewLine
                HiText = HiText & "Otherwise, this will cause malfunction.!" & vbNewLine & vbNewLine
                HiText = HiText & "INFO: Reading in <HR-Number>, also not possible."
              End If
              MsgBox1(HiText, MsgBoxStyle.Exclamation, "")
              OemReadTrsMsgDone = True
            End If
          End If
          blnIsOemDevice = False
        End If

        If blnTyp0xReader_or_AcmDevice Then
          x_Command = "S"
          OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, _
                           x_Command, 0, 2, lc_blnGotAvailableDcf, RdString)
          If Not OK Then Exit Do
          blnTyp0xReader_or_AcmDevice = False
        End If

        ' Type-08 handhelds report a version in reply characters 2 and 4, so a reply "V1.5" yields
        ' "15" and 15. A version below the DXD1_IDX threshold stops the read with a message.
        If blnIsTyp08Hheld Then
          OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, _
                           .DeviceDesc, "Q", -1, 2, lc_blnGotAvailableDcf, RdString)
          If Not OK Then Exit Do

          TypVersion = valB(Mid(RdString, 2, 1) & Mid(RdString, 4, 1))
          If TypVersion < DXD1_IDX Then
            TmpStr = using2S(LG(1070), "2", "1")
            TmpStr = TmpStr & vbNewLine & LG(1262)
            MsgBox1(TmpStr, MsgBoxStyle.Exclamation, "")
            Exit Do
          End If
          blnIsTyp08Hheld = False
        End If

        ' The read command itself; TrsSAK receives the raw transponder reply for this pass.
        OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, x_Command, 0, 0, lc_blnGotAvailableDcf, TrsSAK)
        If CancelRequest Or Not OK Then Exit Do

        ' An empty reply, <NODATA> or a four-character reply counts as no card. 0A-family devices
        ' just beep and keep polling. Other devices ask once whether to go on (Cancel ends the
        ' read), and after that a second miss ends it with a message.
        If TrsSAK = "" Or TrsSAK = "<NODATA>" Or _
                 Len(TrsSAK) = 4 Then

          If IsButlerReader Or IsButDevice Then
            BeepZ()
          ElseIf NoFreqWorks Then
            MsgBox1(LG(1387), MsgBoxStyle.Information, "")
            Exit Do
          Else
            Dim result1 As MsgBoxResult
            result1 = MsgBox1(LG(1386), _
                                    MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "")

            If result1 = MsgBoxResult.Cancel Then Exit Do

            NoFreqWorks = True
          End If

        Else
          ' ACM readers return hex text with a four-character prefix, which is dropped before the
          ' rest is turned back into raw characters, so the byte positions below apply to all
          ' readers.
          blnTyp0xReader_or_AcmDevice = (lcIsAcmReader Or IsAcmDevice)
          If blnTyp0xReader_or_AcmDevice Then
            '-------------------------------
            TmpStr = Mid(TrsSAK, 5)
            TrsSAK = Hex2StringToString(TmpStr)
          End If
          '------------------------------------
          TrMode = ""
          TrsMTRA_DIdx = ""

          WhatStammToDo = False

          ' TrsKNr stays the text "null" unless a card mode marks a special card; it is compared
          ' with the ST_I1 field near the end.
          TrsKNr = "null"
          TrsCutAdr = 0
          FSTP_Trs = 0
          xMTRA_Trs = Len(TrsSAK)

          ' 255 is the default; only a valid checksum block or a reader reply replaces it, and a
          ' new record keeps it only when it is 0 or 1.
          TrsMTRA_CPT = 255
          TrsLeadTime = 0

          IsEncrCard = False

          ' Fewer than five characters cannot hold a type byte plus four serial bytes, so the pass
          ' just waits and polls again.
          If xMTRA_Trs < 5 Then GoTo LINE6503

          ' After an OEM idle-mode restart only five characters count, which skips all
          ' length-dependent extra-data parsing below.
          If IsOemDevice Then
            If OemIdleModeRestarted Then xMTRA_Trs = 5
          End If

          ' Byte 1 is the type and bytes 2 to 5 the serial, each as two hex digits. A reply
          ' Chr(1), 0x12, 0x34, 0x56, 0x78 gives type "01" and serial "12345678".
          TrsType_Hex = hex0(Asc(Mid$(TrsSAK, 1, 1)), 2)
          TrType = "'" & TrsType_Hex & "'"
          TrsSNr = ""
          For x_nr = 2 To 5
            TrsSNr = TrsSNr & hex0(Asc(Mid$(TrsSAK, x_nr, 1)), 2)
          Next
          TrsHSNr = AddHk(TrsSNr)
          ' Each known type fills TrsMTRA_CPT, TrsMTRA_DIdx and TrMode from its extra bytes; an
          ' unknown type stops the read with a message.
          Select Case TrsType_Hex

            Case "00"
              '--------
              '00: Unbenutzt
              '--------'
              If blnTyp0xReader_or_AcmDevice And xMTRA_Trs = 6 Then
                ' An ACM reply of six characters gives byte 6 as TrsMTRA_CPT and needs a separate
                ' "Y" page read for the card number. An empty page read retries through LINE6503,
                ' up to four times. On the fifth miss TrsMTRA_CPT falls back to 255 and no card
                ' number is set.
                TrsMTRA_CPT = Asc(Mid$(TrsSAK, 6, 1))
                TrsLeadTime = 5
                TempBuf = ""
                OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, _
                                 "Y", TrsLeadTime, 2, lc_blnGotAvailableDcf, TempBuf)
                If Not OK Then Exit Do
                If TempBuf = "<NODATA>" Then
                  incrI(xAttempts, 1)
                  If xAttempts > 4 Then
                    If DO_DEBUGMODE Then
                      MsgBox1("Error reading Hitag-2 transponder page: 5.!", _
                             MsgBoxStyle.Exclamation, _
                             "DEBUGMODE")
                    End If
                    TrsMTRA_CPT = 255
                  Else
                    GoTo LINE6503
                  End If
                End If
                xAttempts = 0
                If Not TempBuf = "<NODATA>" Then TrsMTRA_DIdx = Build_DOM_LfdNr(TempBuf)
              End If

              ' A reply of length DXS1_IDX carries an extended block whose bytes 6 to 8 are
              ' checked against byte 9 as a one-byte sum. For 0x10, 0x20 and 0xF5 the sum 0x125
              ' And 255 gives 0x25, which must equal byte 9; only then does byte 8 become
              ' TrsMTRA_CPT.
              If xMTRA_Trs = DXS1_IDX Then
                erg = 0
                For x_nr = 6 To 8
                  erg = erg + Asc(Mid$(TrsSAK, x_nr, 1))
                Next
                erg = erg And 255
                If erg = Asc(Mid$(TrsSAK, 9, 1)) Then
                  TrsMTRA_CPT = Asc(Mid$(TrsSAK, 8, 1))
                End If

                ' Bytes from MTRA_IDX to the end form the card number unless they start with
                ' "UUUU"; they go as hex text to Build_DOM_LfdNr.
                If Mid$(TrsSAK, MTRA_IDX, 4) <> "UUUU" Then
                  TempBuf = ""
                  For x_nr = MTRA_IDX To DXS1_IDX
                    TempBuf = TempBuf & hex0(Asc(Mid$(TrsSAK, x_nr, 1)), 2)
                  Next
                  TrsMTRA_DIdx = Build_DOM_LfdNr(TempBuf)
                End If
              End If

            Case "01"
              '--------

              If blnTyp0xReader_or_AcmDevice And xMTRA_Trs = 6 Then
                ' Type 01 reads its pages with "L8", and after five empty replies a fixed fallback
                ' block is used with TrsMTRA_CPT 255. The first eight hex characters are kept in
                ' TrsHalaRead for the RF message. The first 16 hex characters (eight bytes) are
                ' decoded and appended after the five type and serial bytes, so the extended
                ' parsing below applies.
                TrsMTRA_CPT = Asc(Mid$(TrsSAK, 6, 1))
                TrsLeadTime = 8
                TempBuf = ""
                OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, _
                                 "L8", TrsLeadTime, 2, lc_blnGotAvailableDcf, TempBuf)
                If Not OK Then Exit Do
                If TempBuf = "<NODATA>" Then
                  incrI(xAttempts, 1)
                  If xAttempts > 4 Then
                    If DO_DEBUGMODE Then
                      MsgBox1("Error reading Hitag transponder pages: 32-35.!", _
                             MsgBoxStyle.Exclamation, _
                             "DEBUGMODE")
                    End If
                    TempBuf = "575F4F4B55555555"
                    TrsMTRA_CPT = 255
                  Else
                    GoTo LINE6503
                  End If
                End If
                TrsHalaRead = Mid$(TempBuf, 1, 8)
                xAttempts = 0
                TrsSAK = Mid$(TrsSAK, 1, 5) & Hex2StringToString(Mid$(TempBuf, 1, 16))
                xMTRA_Trs = Len(TrsSAK)
              End If

              If xMTRA_Trs = DXS1_IDX Then
                erg = 0
                For x_nr = 6 To 8
                  erg = erg + Asc(Mid$(TrsSAK, x_nr, 1))
                Next
                erg = erg And 255
                If erg = Asc(Mid$(TrsSAK, 9, 1)) Then
                  ' With a valid checksum, byte 6 selects the mode. "04" appends byte 7 (04 then
                  ' 01 gives "0401"), "05" becomes "RF", and "07" followed by "G" and "P" becomes
                  ' "EE". Any other byte stays as its two hex digits and is matched by the
                  ' special-card Select further down.
                  TrMode = hex0(Asc(Mid$(TrsSAK, 6, 1)), 2)
                  Select Case TrMode
                    Case "04"
                      ' halaLen
                      MT_Ergebnis = Asc(Mid$(TrsSAK, 7, 1))
                      TrMode = TrMode & hex0(MT_Ergebnis, 2)

                    Case "05"
                      ' Reserved
                      TrMode = "RF"

                    Case "07"
                      ' Reserved
                      If Mid$(TrsSAK, 7, 1) = "G" AndAlso _
                        Mid$(TrsSAK, 8, 1) = "P" Then
                        '------------------------
                        TrMode = "EE"
                      Else
                        TrMode = ""
                      End If

                  End Select

                  ' Modes 0401 and 0402 mark special card classes through TrsKNr; the value for
                  ' 0401 depends on USE_FBSQL.
                  Select Case TrMode
                    Case "0401"
                      ' Reserved
                      If USE_FBSQL Then
                        TrsKNr = valHexStrI("81000000")
                      Else
                        TrsKNr = valHexStrI("80000000")
                      End If

                    Case "0402"
                      ' Reserved
                      TrsKNr = valHexStrI("40000000")
                  End Select
                End If

                If Mid$(TrsSAK, MTRA_IDX, 4) <> "UUUU" Then
                  TempBuf = ""
                  For x_nr = MTRA_IDX To DXS1_IDX
                    TempBuf = TempBuf & hex0(Asc(Mid$(TrsSAK, x_nr, 1)), 2)
                  Next
                  TrsMTRA_DIdx = Build_DOM_LfdNr(TempBuf)
                End If
              End If

            Case "0C"
              '--------
              '0C: Ampel SK (ELS-Classic.)
              '--------
              If blnTyp0xReader_or_AcmDevice And xMTRA_Trs = 6 Then
                ' Type 0C does not retry an empty "Y" page read; TrsMTRA_CPT simply becomes 255.
                TrsMTRA_CPT = Asc(Mid$(TrsSAK, 6, 1))
                TrsLeadTime = 8
                TempBuf = ""
                OK = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, _
                                 "Y", TrsLeadTime, 2, lc_blnGotAvailableDcf, TempBuf)
                If Not OK Then Exit Do
                If TempBuf = "<NODATA>" Then
                  If TrsMTRA_CPT <> 255 Then
                    TrsMTRA_CPT = 255
                  End If
                Else
                  TrsMTRA_DIdx = Build_DOM_LfdNr(TempBuf)
                End If
              End If

              If xMTRA_Trs = DXS1_IDX Then
                erg = 0
                For x_nr = 6 To 8
                  erg = erg + Asc(Mid$(TrsSAK, x_nr, 1))
                Next
                erg = erg And 255
                If erg = Asc(Mid$(TrsSAK, 9, 1)) Then
                  TrsMTRA_CPT = Asc(Mid$(TrsSAK, 8, 1))
                End If

                ' Unlike types 00 and 01, type 0C takes the card number without the "UUUU" test.
                TempBuf = ""
                For x_nr = MTRA_IDX To DXS1_IDX
                  TempBuf = TempBuf & hex0(Asc(Mid$(TrsSAK, x_nr, 1)), 2)
                Next
                TrsMTRA_DIdx = Build_DOM_LfdNr(TempBuf)
              End If

            ' Types 02 and 03 carry the card number in the last four hex digits of the serial, so
            ' serial "12340064" gives 0x0064, stored as "100".
            Case "02", "03"
              '--------'
              '02: TrsType
              '03: TrsType + FTV
              '--------'
              TrsMTRA_DIdx = CStr(valHexStrI(Mid$(TrsSNr, 5, 4)))

              Dim is_ok As Boolean
              ' With XXX_PTG_DEVICES set, the first four hex digits must equal PTG_CUSTOM_DATA and
              ' the card number must lie in 1 to Max_Ptg_CardNr, or the card is rejected.
              If XXX_PTG_DEVICES Then
                is_ok = Mid$(TrsSNr, 1, 4) = PTG_CUSTOM_DATA
                If is_ok Then
                  Select Case valI(TrsMTRA_DIdx, False)
                    Case 1 To dalvobex.Max_Ptg_CardNr
                    Case Else
                      is_ok = False
                  End Select
                End If

                If Not is_ok Then
                  hi_txt = LG(523) & " "
                  hi_txt = hi_txt + using2S("<Deister '#.#'>", TrsType_Hex, TrsSNr)
                  MsgBox1(using1S(LG(164), hi_txt), MsgBoxStyle.Exclamation, "")
                  GoTo ExitDo
                End If
              End If

            Case "0A"
              '--------
              '0A: Butler-Tag-Nr.
              '--------
              If ((xMTRA_Trs - 2) Mod 7) <> 0 Then
                HiText = LG(751)
                If UserIsDBA Then HiText = _
                                 HiText & vbNewLine & _
                                 "(" & StringToHex2x(TrsSAK, False) & ")"
                TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                MsgBoxDbg(HiText, MsgBoxStyle.Exclamation, "")
                GoTo ExitDo
              End If

              ' The last byte is the tag mode. "01" means the type could not be read, and "03" and
              ' "04" map to the special classes 0401 and 0402 with their TrsKNr. "02" and "F2" are
              ' kept, and any other value becomes "FF".
              TrMode = hex0(Asc(Mid$(TrsSAK, xMTRA_Trs, 1)), 2)

              Select Case TrMode

                Case "01"
                  hi_txt = "Get <transponder type> information failed.!" & vbNewLine
                  hi_txt = hi_txt & "Maybe, that this transponder is " & "not correct initialized."
                  hi_txt = hi_txt & vbNewLine & vbNewLine & "(" & StringToHex2x(TrsSAK, False) & ")"

                  TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                  MsgBoxDbg(hi_txt, MsgBoxStyle.Exclamation, "")
                  GoTo ExitDo

                Case "02", "F2"

                Case "03"
                  If USE_FBSQL Then
                    TrsKNr = valHexStrI("81000000")
                  Else
                    TrsKNr = valHexStrI("80000000")
                  End If
                  TrMode = "0401"

                Case "04"
                  '04: Zutritts-Test-Karte
                  '--------
                  TrsKNr = valHexStrI("40000000")
                  TrMode = "0402"

                Case Else
                  TrMode = "FF"
              End Select

              ' A nine-character reply with serial FFFFFFFF is a blank tag with one record: it
              ' gets no serial ("null"), object ID FFFFFF and write slot 1. Modes 02 and F2 need a
              ' serial, so such a tag stops the read.
              If xMTRA_Trs = 9 And TrsSNr = "FFFFFFFF" Then
                TrsHSNr = "null"
                ScanCount = 0
                NewObjektID6 = StringS("F", 6)
                TrsCutAdr = 1
                If TrMode = "02" Or TrMode = "F2" Then
                  hi_txt = "Get <master transponder serial number> failed.!" & vbNewLine
                  hi_txt = hi_txt & "Maybe, that this transponder is " & "not correct initialized."
                  hi_txt = hi_txt & vbNewLine & vbNewLine & "(" & StringToHex2x(TrsSAK, False) & ")"

                  TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                  MsgBoxDbg(hi_txt, MsgBoxStyle.Exclamation, "")
                  GoTo ExitDo
                End If

              Else
                ' Otherwise the records are searched for one whose object ID equals OBJECT_ID6.
                ' Its serial is accepted when the first four hex digits are 0000 and the rest lies
                ' in 0 to 31999, so 00001F3F gives 7999. A matching record holding 0000FFFF counts
                ' as unused and is removed from ScanCount; any other value stops the read.
                ScanCount = (xMTRA_Trs - 2) \ 7
                StaFind = False
                xScanCount = 2
                For x_nr = 1 To ScanCount
                  NewObjektID6 = hex0(Asc(Mid$(TrsSAK, xScanCount + 4, 1)), 2) & _
                                 hex0(Asc(Mid$(TrsSAK, xScanCount + 5, 1)), 2) & _
                                 hex0(Asc(Mid$(TrsSAK, xScanCount + 6, 1)), 2)
                  If NewObjektID6 = OBJECT_ID6 Then
                    FSTP_Trs = x_nr
                    HiText = hex0(Asc(Mid$(TrsSAK, xScanCount + 0, 1)), 2) & _
                             hex0(Asc(Mid$(TrsSAK, xScanCount + 1, 1)), 2) & _
                             hex0(Asc(Mid$(TrsSAK, xScanCount + 2, 1)), 2) & _
                             hex0(Asc(Mid$(TrsSAK, xScanCount + 3, 1)), 2)
                    z_Ergebnis = 0
                    StaFind = Mid$(HiText, 1, 4) = "0000"
                    If StaFind Then
                      z_Ergebnis = valHexStrI(Mid$(HiText, 5, 4))
                      StaFind = z_Ergebnis >= 0 And z_Ergebnis <= 31999
                    End If
                    If StaFind Then
                      TrsSNr = HiText
                      TrsHSNr = AddHk(TrsSNr)
                      Exit For
                    End If
                    If HiText = "0000FFFF" Then
                      TrsHSNr = "null"
                      ScanCount = ScanCount - 1
                    Else
                      HiText = LG(751)
                      If UserIsDBA Then HiText = _
                                       HiText & vbNewLine & _
                                       "(" & StringToHex2x(TrsSAK, False) & ")"
                      TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                      MsgBoxDbg(HiText, MsgBoxStyle.Exclamation, "")
                      GoTo ExitDo
                    End If
                  End If
                  ' Records are 7 bytes apart, so xScanCount walks 2, 9, 16 and so on.
                  incrI(xScanCount, 7)
                Next

                ' Without a valid record for this object ID the tag gets no serial. For non-master
                ' modes, TrsCutAdr names the slot after the existing records, where command "4"
                ' later writes a new serial; a slot beyond MTRA_IDX stops the read.
                If ButIdProgOk And Not StaFind Then
                  If TrMode = "02" Or TrMode = "F2" Then
                    TrsHSNr = "null"
                  Else
                    TrsHSNr = "null"
                    TrsCutAdr = ScanCount + 1
                    If TrsCutAdr > MTRA_IDX Then
                      hi_txt = LG(298) & vbNewLine
                      hi_txt = hi_txt & "(Impossible to write more than 10 Object-IDs.!)"
                      If UserIsDBA Then hi_txt = _
                                       hi_txt & vbNewLine & _
                                       "(" & StringToHex2x(TrsSAK, False) & ")"
                      TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                      MsgBox1(hi_txt, MsgBoxStyle.Exclamation, "")
                      GoTo ExitDo
                    End If
                  End If
                End If
              End If

            ' Types 2A and 2B are accepted without extra parsing.
            Case "2A"
              ' Reserved for Eeprom-IDs, etc.

            Case "2B"
              ' Reserved for Eeprom-IDs, etc.

            Case Else
              '================================================
              hi_txt = LG(562) & ": " & """" & TrsType_Hex & """" & " "
              ' An unknown type ends the read with a message showing the type and serial.
              hi_txt = hi_txt & "(" & LG(290) & ": " & """" & TrsSNr & """)"
              TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
              MsgBox1(using1S(LG(164), hi_txt), MsgBoxStyle.Exclamation, "")
              GoTo ExitDo
          End Select

          '----------------------------------------
          Select Case TrMode
            ' Mode 10 only marks the card as encrypted and continues to the normal lookup. The
            ' modes listed next are service or master cards that are described in a message and
            ' never opened as a record, because that branch always ends at ExitDo.
            Case "10"
              IsEncrCard = True

            Case "02", "03", "04", "05", "06", "07", "08", "09", _
                "11", "F2", "RF", "EE"

              Select Case TrMode
                Case "02"
                  ' A master card of type 01 goes to Set_Hitag1Card_MasterData and, if that
                  ' succeeds, is stored or shown through InsertOrShowMasterCard; the read then
                  ' ends.
                  If TrsType_Hex = "01" Then
                    If Set_Hitag1Card_MasterData(IsAcmMFReader, _
                                                 _DeviceTyp, _
                                                 _DeviceSNr, _
                                                 ELS_5.device.DeviceDesc, _
                                                 TrsType_Hex, _
                                                 TrsSNr, _
                                                 TrsMTRA_DIdx) Then

                      InsertOrShowMasterCard(TrsSNr, _
                                             TrsMTRA_DIdx, _
                                             Get_MandantNr_cb(cbMandant))
                    End If
                    GoTo ExitDo
                  End If
                  TrsDesc = MASTER_CARD

                Case "F2"
                  TrsDesc = MASTER_CARD

                Case "03"
                  TrsDesc = PROG_CARD

                Case "06"
                  TrsDesc = "Test Card (ACM, Protector, Guardian)>"

                Case "08"
                  If xLG_PG = 1 Then
                    TrsDesc = "Weck-Karte (ELS-Pro)"
                  Else
                    TrsDesc = "Wake-up Card (ELS-Pro)"
                  End If

                Case "09"
                  If xLG_PG = 1 Then
                    TrsDesc = "Batterie Wechsel Service Karte (ELS-Pro)"
                  Else
                    TrsDesc = "Battery change Service Card (ELS-Pro)"
                  End If

                Case "11"
                  If xLG_PG = 1 Then
                    TrsDesc = "Firmware Update Karte (ELS-Pro)"
                  Else
                    TrsDesc = "Firware Update Card (ELS-Pro)"
                  End If

                Case "RF"
                  TrsDesc = LG(1593)

                  ' For an RF card whose bytes 7 and 8 are both 0xAA, Set_Hitag1Card_RFOnline_SNr
                  ' handles it and no description message is shown.
                  HiText = hex0(Asc(Mid$(TrsSAK, 7, 1)), 2) & hex0(Asc(Mid$(TrsSAK, 8, 1)), 2)
                  If HiText = "AAAA" Then
                    Set_Hitag1Card_RFOnline_SNr(TrsType_Hex, _
                                                         TrsSNr, _
                                                         TrsDesc, _
                                                         TrsMTRA_DIdx)
                    GoTo ExitDo
                  End If

                Case "EE"
                  TrsDesc = "<Protector EE Service Card>"

              End Select

              ' For 0A tags the object-ID check replaces the description message, and TrsDesc is
              ' cleared afterwards, so the message block below is skipped.
              If TrsType_Hex = "0A" Then
                TrsDesc = TrsDesc & vbNewLine
                '--------
                '0A: ButIdProg
                If Not ButIdProgOk Then
                  ' Before any object ID has been programmed, the tag's own object ID is adopted,
                  ' so the comparison below always succeeds for the first programming card.
                  ObjektID = NewObjektID6
                Else
                  ObjektID = OBJECT_ID6
                End If
                If NewObjektID6 = ObjektID Then
                  '-----------------------------
                  If IsButDevice Then
                    '--------
                    'new DEVICE x-time-protection
                    '--------
                    dalvobex.Set_EpromAddr(6, 136)  'EPRADR
                    ' IsButDevice units are asked with "C" after the EEPROM address is set. Reply
                    ' characters 1 to 6 hold the stored object ID with the byte order reversed
                    ' (AABBCC becomes CCBBAA). TmpTrsX10 builds a serial from "0000" plus two more
                    ' byte pairs of the reply.
                    OK = Send_DomCom(.IP_Adresse, .IP_Port, _
                                     .DeviceTyp.Value, .DeviceSNr.Value, _
                                     .DeviceDesc, "C", -1, 2, lc_blnGotAvailableDcf, xCcmdReadEPR)
                    If Not OK Then
                      GoTo ExitDo
                    End If

                    hi_txt = Mid$(xCcmdReadEPR, 5, 2) & Mid$(xCcmdReadEPR, 3, 2) & Mid$(xCcmdReadEPR, 1, 2)
                    TmpTrsX10 = StringS("0", 4) & Mid$(xCcmdReadEPR, FTKL_IDX, 2) & Mid$(xCcmdReadEPR, 9, 2)

                    ' A device whose stored ID is FFFFFF, while an object ID is already
                    ' programmed, sets ButIdDone and stops the read; TestModeOff receives the flag
                    ' at ExitDo.
                    If ButIdProgOk Then
                      If hi_txt = StringS("F", 6) Then
                        ButIdDone = True
                        GoTo ExitDo
                      End If
                    End If
                    ' A different stored object ID is reported. With the same ID, a tag serial
                    ' numerically lower than the stored one sets ButIdDone and ends the read. A
                    ' higher one is reported, and an equal one continues.
                    If hi_txt <> ObjektID Then
                      TrsDesc = TrsDesc & Format2(LG(1250), ObjektID) & vbNewLine & vbNewLine
                      TrsDesc = TrsDesc & "<" & .DeviceDesc & ">" & vbNewLine
                      TrsDesc = TrsDesc + using1S(LG(772), Format2(LG(1250), hi_txt))
                      MsgBoxDbg(TrsDesc, MsgBoxStyle.Exclamation, "")
                      GoTo ExitDo
                    Else
                      If TmpTrsX10 <> TrsSNr Then
                        '-------
                        'test mstr of TmpTrsX10
                        z_Ergebnis = valHexStrI(TrsSNr)
                        z_Zahl = valHexStrI(TmpTrsX10)
                        If z_Ergebnis < z_Zahl Then
                          ButIdDone = True
                          GoTo ExitDo
                        Else
                          TrsDesc = TrsDesc & vbNewLine & "<" & .DeviceDesc & ">" & vbNewLine
                          TrsDesc = TrsDesc + using1S(LG(772), Format2(LG(1236), TmpTrsX10))
                          MsgBox1(TrsDesc, MsgBoxStyle.Exclamation, "")
                          GoTo ExitDo
                        End If
                      End If
                    End If

                  End If

                  hi_txt = LG(1236) & ": " & AddHk(NewObjektID6)
                  ' With an object ID already programmed only a confirmation is shown. Otherwise
                  ' the new ID is first saved with Write_VarConfig("I7"), and only if that works
                  ' are OBJECT_ID6 and ButIdProgOk updated in memory.
                  If ButIdProgOk Then
                    TrsDesc = TrsDesc + using1S(LG(1255), hi_txt) & vbNewLine & vbNewLine
                    TrsDesc = TrsDesc & LG(1258)
                  Else
                    If Not Write_VarConfig("I7", ObjektID, True) Then
                      GoTo ExitDo
                    End If
                    TrsDesc = TrsDesc + using1S(LG(1251), hi_txt) & vbNewLine & vbNewLine
                    TrsDesc = TrsDesc & LG(1257)
                    OBJECT_ID6 = ObjektID
                    ButIdProgOk = True
                  End If

                  If .DeviceTyp.Value <> "0E" Then
                    MsgBox1(LG(1252), MsgBoxStyle.Information, "")
                  End If
                  TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                  MsgBox1(TrsDesc, MsgBoxStyle.Information, "")

                Else
                  ' A tag carrying a foreign object ID is reported together with the programmed
                  ' one.
                  hi_txt = LG(1236) & ": " & AddHk(NewObjektID6)

                  TrsDesc = TrsDesc + using2S(LG(1256), hi_txt, AddHk(OBJECT_ID6))
                  TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
                  MsgBoxDbg(TrsDesc, MsgBoxStyle.Critical, "")

                End If
                TrsDesc = ""
              End If

              ' The remaining special cards switch test mode off and show their description; RF
              ' cards also show characters 3 to 6 of TrsHalaRead.
              If TrsDesc <> "" Then
                TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)

                HiText = Hitag1_Description(TrsType_Hex, _
                                                    TrsSNr, _
                                                    TrsDesc, _
                                                    TrsMTRA_DIdx)
                hi_txt = using1S(LG(164), HiText)

                If TrMode = "RF" Then
                  hi_txt = hi_txt & vbNewLine & vbNewLine & LG(1360) & " :" & vbNewLine
                  hi_txt = hi_txt & LG(1826) & " "
                  hi_txt = hi_txt + using1S(LG(1832), Mid$(TrsHalaRead, 3, 4))

                End If

                MsgBox1(hi_txt, MsgBoxStyle.Exclamation, "")
              End If
              GoTo ExitDo

          End Select

          If TrsType_Hex = "0A" Then
            ' 0A tags fetch the card number with command "3". Only a five-character reply is used:
            ' it is turned into hex text and cut into the card number, and any other reply leaves
            ' no card number.
            OK = Send_DomCom(.IP_Adresse, .IP_Port, _
                             .DeviceTyp.Value, .DeviceSNr.Value, _
                             .DeviceDesc, "3", -1, 2, lc_blnGotAvailableDcf, xCcmdReadEPR)
            If Not OK Then
              GoTo ExitDo
            End If
            If Len(xCcmdReadEPR) = 5 Then
              TempBuf = StringToHex2x(xCcmdReadEPR, False)
              TrsMTRA_DIdx = Mid$(TempBuf, 1, 2) & Mid$(TempBuf, 4, 3) & Mid$(TempBuf, 7, 4)
            Else
              TrsMTRA_DIdx = ""
            End If
          End If

          ' Looks up the record by TrType and TrsHSNr; on a hit it fills xStaNr, StaTyp, StaLonr,
          ' StaBez and StaMandNr.
          If Get_StammInfo("", TrType, TrsHSNr, xStaNr, StaTyp, StaLonr, _
                           StaBez, MandantStaOk, StaMandNr) Then

            TrsBez = TrsType_Hex & "." & TrsSNr
            StaBez = Get_KartenName50(xStaNr)

            ' Known cards of types 00, 01 and 0C have their TrsMTRA_CPT checked against the record
            ' by CheckAndUpdateTrspMode; 0A tags get Write_SecretKey instead.
            If TrsType_Hex = "00" OrElse _
              TrsType_Hex = "01" OrElse _
              TrsType_Hex = "0C" Then

              If Not CheckAndUpdateTrspMode(xStaNr, TrsType_Hex, TrsMTRA_CPT) Then GoTo ExitDo

            ElseIf TrsType_Hex = "0A" Then
              Write_SecretKey(lc_tstamm, lc_blnGotAvailableDcf)
            End If

            Dim z_Ende As Boolean

            ' In the client version, a record of another client is usable only when it belongs to
            ' none (StaMandNr 0). Check_MandantenStamm decides first, and if it fails the user may
            ' confirm adding the record to the current client. A record owned by a different
            ' client stops the read.
            If MANDANTEN_VERSION Then
              If Not ShowMandant Then
                If StaMandNr <> mandant.MandantNr Then
                  If StaMandNr = 0 Then

                    OK = Check_MandantenStamm(xStaNr, _
                                              StaMandNr, _
                                              mandant.MandantNr, _
                                              z_Ende)
                    If z_Ende Then GoTo ExitDo

                    If OK Then
                      hi_txt = using2S(LG(1106), TrsBez, StaBez)
                      MsgBox1 _
                             (hi_txt, _
                              MsgBoxStyle.Information, "")
                    Else
                      hi_txt = using2S(LG(1106), TrsBez, StaBez)
                      hi_txt = hi_txt & vbNewLine & LG(885)
                      If MsgBox1(hi_txt, _
                                 MsgBoxStyle.YesNo + Microsoft.VisualBasic.MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then _
                        GoTo ExitDo
                      If Not Insert_MandantenStamm(xStaNr, _
                                                   mandant.MandantNr, _
                                                   True, _
                                                   ChangeTrsToDEF, _
                                                   True) Then _
                        GoTo ExitDo
                    End If

                  Else
                    hi_txt = using2S(LG(304), TrsBez, StaBez)
                    hi_txt = hi_txt & vbNewLine & LG(558)
                    MsgBox1(hi_txt, MsgBoxStyle.Exclamation, "")
                    GoTo ExitDo
                  End If
                End If
              End If
            End If
          Else

            ' For an unknown card, a 0A tag can only be registered after an object ID has been
            ' programmed.
            If TrsType_Hex = "0A" Then
              If ButIdProgOk = False Then
                hi_txt = LG(1254)
                MsgBox1(hi_txt, MsgBoxStyle.Information, "")
                GoTo ExitDo
              End If
            End If

            '---- TRANSPONDER nich da..... -------
            If TrsType_Hex = "0A" And _
            TrsHSNr = "null" Then
              '==================
              TrsSNr = Get_NextFreeButlerTSNr(z_Found)
              ' A True z_Found or an empty serial ends the read, as with the other helpers that
              ' take z_Found.
              If z_Found Or TrsSNr = "" Then GoTo ExitDo
              TrsHSNr = AddHk(TrsSNr)

              ' The last four serial hex digits followed by OBJECT_ID6 form the record written to
              ' slot TrsCutAdr of the tag with command "4"; ButlerTrsLogic then marks the tag as
              ' changed.
              hi_txt = Mid$(TrsSNr, 5, 4) & OBJECT_ID6
              dalvobex.Set_EpromHexBuf(hi_txt)

              dalvobex.Set_EpromAddr(5, 65535)
              OK = Send_DomCom(.IP_Adresse, .IP_Port, _
                               .DeviceTyp.Value, .DeviceSNr.Value, _
                               .DeviceDesc, "4", TrsCutAdr, 2, lc_blnGotAvailableDcf, RdString)
              If Not OK Then GoTo ExitDo

              ButlerTrsLogic = True
            End If

            If TrsType_Hex = "0A" Then
              Write_SecretKey(lc_tstamm, lc_blnGotAvailableDcf)
            End If


            ' In debug mode the tag's records are listed as object ID and last two serial bytes,
            ' with (x) marking the record that matched OBJECT_ID6.
            If TrsType_Hex = "0A" And DO_DEBUGMODE Then
              If ScanCount <> 0 Then
                xScanCount = 2
                hi_txt = "OBJECT-ID" & Space(4) & "IDG-ID" & vbNewLine
                hi_txt = hi_txt & StringS("-", DXS1_IDX) & Space(4) & StringS("-", DXS1_IDX) & _
                         Space(16)
                For x_nr = 1 To ScanCount
                  xCcmdReadEPR = _
                          StringToHex2x(Mid$(TrsSAK, xScanCount + 4, 3), False) + Space(MTRA_IDX) + StringToHex2x(Mid$(TrsSAK, xScanCount + 2, 2), False)
                  hi_txt = hi_txt & vbNewLine & xCcmdReadEPR
                  If x_nr = FSTP_Trs Then hi_txt = hi_txt & "   (x)"
                  incrI(xScanCount, 7)
                Next
                MsgBox1(hi_txt, _
                       MsgBoxStyle.Information, "")
              End If
            End If

            ' TestModeOff must report OK before the record selection runs.
            TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
            If Not OK Then GoTo ExitDo

            Get_TTyp_Undefiniert(TrsType_Hex, TrsSNr, TrsMTRA_DIdx)

            ' The outcome of Get_TTyp_Undefiniert is read from selectF. A Tag of "cancel" ends the
            ' read, and a 0A tag that was already written still gets a history entry.
            TmpStr = CStr(selectF.Tag)
            If TmpStr = "cancel" Then
              If TrsType_Hex = "0A" Then
                If ButlerTrsLogic Then
                  hi_txt = TrsType_Hex & "." & TrsSNr & " " & CheckSql(LG(719), True)
                  Write_StammHistory(TrsType_Hex & TrsSNr, _
                                               TrsMTRA_DIdx, _
                                               hi_txt, _
                                               "", _
                                               0, _
                                               "00", _
                                               0, _
                                               bediener, _
                                               mandant.MandantNr, _
                                               True)

                End If
              End If
              GoTo ExitDo
            End If

            With selectF.lvSelect
              ' The selected item's name encodes the choice: characters 3 to 5 give the type
              ' number, 7 and 8 the type code, and from MTRA_IDX on the record number, where 0
              ' means create a new record.
              xStaTp = valI(Mid$(.SelectedItem.Name, 3, 3), False)
              StaTyp = Mid$(.SelectedItem.Name, 7, 2)
              xStaNr = valI(Mid$(.SelectedItem.Name, MTRA_IDX), False)
            End With

            If xStaNr = 0 Then
              ' -- dateval eintragen - create new---
              If TrsMTRA_CPT > 1 Then TrsMTRA_CPT = 255
              Dim StaDesc1 As String = ""
              Dim StaDesc2 As String = ""
              If IsEncrCard Then
                StaDesc2 = "ELS Pro"
                If ELS_5.xLG_PG = 1 Then
                  StaDesc1 = "Batterie Wechsel Karte"
                Else
                  StaDesc1 = "Battery change card"
                End If
              End If
              If Not Insert_Stamm_Dummy(TrsMTRA_CPT, StaTyp, TrType, TrsHSNr, StaDesc1, StaDesc2, _
                                        "", "", "", TrsMTRA_DIdx, _
                                        bediener, Get_MandantNr_cb(cbMandant), xStaNr, True) Then _
                GoTo ExitDo
              TrsSNr = Mid$(TrsHSNr, 2, 8)

            Else
              ' An existing record gets this transponder assigned. For type 0C with TrsMTRA_CPT 1,
              ' field ST_S2 becomes -1 in intelligent mode or the next free index in indexed mode.
              If Not Update_FFTyp_TransponderSNr(xStaNr, TrType, TrsHSNr, xStaTp) Then _
                GoTo ExitDo

              If TrsType_Hex = "0C" Then
                If TrsMTRA_CPT = 1 Then
                  If PRO_TRSMODE_INTELLIGENT Then
                    StaDesc = Get_KartenName50(xStaNr) & " : " & LG(1376)
                    If Not Update_StammFeldX(xStaNr, "ST_S2", CStr(-1), StaDesc, bediener, True) Then _
                      GoTo ExitDo
                  ElseIf PRO_TRSMODE_INDIZIERT Then
                    Dim NewIndexNr As Integer = Get_NextFreeStammIndexNr(True, z_Found)
                    If z_Found Then GoTo ExitDo
                    ' -1 means no free index is left, and the message quotes the limit 32000. The
                    ' description shows the index plus one, so index 0 reads as 1.
                    If NewIndexNr = -1 Then
                      StaDesc = using1I(LG(1390), 32000)
                      hi_txt = Format2(LG(1262), StaDesc)
                      MsgBoxDbg(hi_txt, MsgBoxStyle.Exclamation, "")
                      GoTo ExitDo
                    End If
                    StaDesc = Get_KartenName50(xStaNr) & " : " & LG(1376)
                    StaDesc = Format2(StaDesc, using1I(LG(1374), NewIndexNr + 1))
                    If Not Update_StammFeldX(xStaNr, "ST_S2", CStr(NewIndexNr), StaDesc, bediener, True) Then
                      GoTo ExitDo
                    End If
                  End If
                End If
              End If

              If TrsType_Hex = "00" OrElse _
                TrsType_Hex = "01" OrElse _
                TrsType_Hex = "0C" Then

                If Not CheckAndUpdateTrspMode(xStaNr, TrsType_Hex, TrsMTRA_CPT) Then GoTo ExitDo

              End If

              WhatStammToDo = True
            End If

            ' The record is read again, so StaTyp, StaLonr and StaMandNr reflect the new or
            ' changed record.
            If Not Get_StammInfo("", TrType, TrsHSNr, xStaNr, _
                                 StaTyp, StaLonr, StaBez, MandantStaOk, StaMandNr) Then GoTo ExitDo

          End If 'Get_StammInfo(TrType, TrsHSNr, xStaNr, _


          TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)
          If Not OK Then
            GoTo ExitDo
          End If

          ' An open record form of a different record type is closed before Edit_Stamm runs.
          If stammF_loaded Then
            If stamm.StammTyp.Value <> StaTyp Then
              stammF.Unload()
            End If
          End If

          ' A record without a card number takes the one read from the card after
          ' CheckIfEqualCardNr. If that returns a number, 0A tags store it without asking and
          ' other types only after a Yes.
          If StaLonr = "" Then
            If TrsMTRA_DIdx <> "" Then
              StaLonr = TrsMTRA_DIdx
              TrsMTRA_DIdx = CheckIfEqualCardNr(StaLonr, z_Found)
              If z_Found Then GoTo ExitDo
              If TrsMTRA_DIdx <> "" Then
                If TrsType_Hex = "0A" Then
                  OK = True
                Else
                  OK = MsgBox1(using1S(LG(1010), TrsMTRA_DIdx), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") = MsgBoxResult.Yes
                End If
                If OK Then
                  txKlar = LG(226) & ": " & TrsMTRA_DIdx
                  If Not Update_StammFeldX(xStaNr, "KartenNr", AddHk(TrsMTRA_DIdx), txKlar, _
                                           bediener, True) Then
                    GoTo ExitDo
                  End If
                  WhatStammToDo = True
                End If
              End If
            End If
          End If

          ' Field ST_I1 must match TrsKNr: for ordinary cards ("null") it must be empty or "0",
          ' and for special cards it must hold their TrsKNr. A mismatch rewrites it, with a
          ' description chosen from the first of eight hex digits, so 40000000 gives "4" and
          ' LG(1173).
          StaWhere = STAMM1.WhereStammNr(xStaNr)

          txKlar = Get_Field("quadalin.Stamms", "ST_I1", StaWhere, _
                             z_Found, False)

          If z_Found Then
            GoTo ExitDo
          End If

          If TrsKNr = "null" Then
            OK = txKlar = "" Or txKlar = "0"
          Else
            OK = txKlar = TrsKNr
          End If

          If Not OK Then
            If TrsKNr = "null" Then
              txKlar = hex0(0, 8)
            Else
              txKlar = hex0(valI(TrsKNr, False), 8)
            End If

            Select Case Microsoft.VisualBasic.Strings.Left(txKlar, 1)
              Case "1"
                txKlar = "<Reserved-IS> " & LG(523)
              Case "2"
                txKlar = "<Reserved-4A> " & LG(523)
              Case "4"
                '------------------------
                txKlar = LG(1173) & " " & LG(523)
              Case "8"
                txKlar = LG(1174) & " " & LG(523)
              Case Else
                txKlar = LG(1175)
            End Select
            If Not Update_StammFeldX(xStaNr, "ST_I1", TrsKNr, txKlar, _
                                     bediener, True) Then
              GoTo ExitDo
            End If
          End If


          ' Changes to an existing record are logged once, here.
          If WhatStammToDo Then
            Write_StammHistory_X(xStaNr, bediener, True)

          End If

          ' The area-assignment device number is set only for the Edit_Stamm call and reset to 0
          ' right after it.
          If ELS_5.USE_AREA_ZUO And Not (deviceX.IsZuoDevice Or IsButlerReader Or _
                                         IsOemDevice Or IsButDevice Or _
                                         IsAcmReader Or IsAcmDevice) Then
            ' Zulauf
            stamm.ZuoDeviceNr = device.DeviceNr
          End If

          ' Opening the record ends the loop, and ExitDo still runs next to restore the form.
          Edit_Stamm(xStaNr, StaTyp, True)
          stamm.ZuoDeviceNr = 0
          Exit Do

        End If 'TrsSAK = "" Or TrsSAK = NODATA Or

' Reached after a no-card or incomplete reply: events are processed until the pacing timer
' expires, then the next pass polls again.
LINE6503:
        Do Until xTimer1(0, 2)
          DoEvents(True)
        Loop
      Loop

ExitDo:
      ' Common exit for every path: test mode is switched off once more, then cbAK, the buttons,
      ' the focus and the cursor are restored.
      TestModeOff(lc_tstamm, ButIdDone, CycleModeOn_Butler, OK)

      cbAK.Enabled = blnCbakEnabled

      Buttons_Enable(True, True, True)

      xSetFocus(cmdGetCard, False)

      MousePointer = 0

    End With

  End Sub


End Class
