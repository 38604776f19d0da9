' Validates the I/O and SPS settings on the deviceF form, saves only the values that differ from
' the last-saved copy kept in each control's Tag, and logs each change. Each setting is read into
' V(), and its changed flag goes into Bx(). DXI4 is then built from V(0) to V(3). Separate writes
' follow for DX_I4, DX_S6 and DX_S7, and DXOD_S1 and DXOD_S2 go to the other-data store.
' IO_changed is passed in by the caller, so the general device-change entry is written at most
' once per save sequence. A validation failure or a failed write exits with False.
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module SPS1

#Region "CHECK_PRO"
    ''' <summary>
    ''' Returns True only when every check passes and every needed write succeeds. Any early exit
    ''' leaves the result False. DXI4, DXOD_S1, DXOD_S2 and IO_changed are outputs for the caller.
    ''' </summary>
    Public Function Check_PRO_IO_Config8_deviceF _
      (ByVal IsProBSDevice As Boolean, ByVal IsOfficeDevice As Boolean, ByRef DXI4 As String, ByRef DXOD_S1 As Integer, ByRef DXOD_S2 As Integer, ByRef IO_changed As Boolean) As Boolean

        ' Slots 0 to 7 of V hold SPS index, two numeric fields, option/LP mode, wait time
        ' (reader), wait time (double door), AP duration and AP reset; Bx(k) is True when slot k
        ' differs from its saved Tag.
        Dim Bx(7) As Boolean, V$(7), S1$
        Dim i As Short, j As Integer
        Dim X1X As String, IsMIFARE1 As Boolean
        Dim Ub As Integer, IsNew As Boolean
        Dim WaitTrsp_Hex$, APReset_Hex$
        Dim SPSIndex As Integer, BattIndex As Integer
        Dim Is32ZE As Integer

        ' The MIFARE decision uses the global device record, not the form, and controls how slots
        ' 3 to 7 are filled.
        IsMIFARE1 = IsMifareDevice(device.DeviceTyp2, True)
        Check_PRO_IO_Config8_deviceF = False
        DXI4 = ""
        WaitTrsp_Hex = ""
        APReset_Hex = ""

        With deviceF
            SPSIndex = .cbSPSConfig.ListIndex
            V(0) = CStr(SPSIndex)
            j = CInt(.cbSPSConfig.Tag)
            ' The comparison is done as strings because the Tag holds the last-saved value in text
            ' form.
            Bx(0) = V(0) <> CStr(j)
            If Bx(0) Then
                ' IsNew ends True only when the selection changed to an index that is nonzero and
                ' not above 1. It later forces DXOD_S2 to be rewritten.
                IsNew = (SPSIndex <> 0)
                If IsNew Then IsNew = (SPSIndex <= 1)
            End If
            ' txtEdit(9) and txtEdit(10) fill slots 1 and 2. Only changed values are
            ' range-checked, so an already-saved value above the limit is not rejected again.
            For i = 1 To 2
                V(i) = Trim$(.txtEdit(8 + i).Text)
                j = CInt(.txtEdit(8 + i).Tag)
                Bx(i) = V(i) <> CStr(j)
                If Bx(i) Then
                    Ub = valI(V(i), False)
                    ' Rejection happens before any write, so nothing is stored when either field
                    ' is too large.
                    If Ub > MAX_SPS_OEM_ACM Then
                        .TabX.SelectedTab = ._TabX_Switch
                        xSetFocus(.txtEdit(8 + i), False)
                        BeepZ()
                        Exit Function
                    End If
                End If
            Next i
            j = CInt(.chkLPMode.Tag)
            ' For MIFARE devices, slot 3 carries the option only when the SPS index is 2. Slots 4
            ' to 7 are filled only for the SPS case that uses them, so all other slots stay
            ' unchanged.
            If IsMIFARE1 Then
                'Attention:
                'Index 3 contains either ACMOptions for MIFARE or DXI4 for MDELTA
                Select Case V(0)
                    Case "2"    'SPS=EDS1 for MIFARE
                        'Index 3 => ACMOptions MIFARE
                        V(3) = CStr(CBoolToAbsI(.chkLPMode.Checked) * 2)
                        Bx(3) = V(3) <> CStr(j)
                    Case Else
                        'Index 3 => unused
                        V(3) = "0"
                        Bx(3) = False
                End Select
                ' WaitTrsp_Hex is a hex string whose characters 1 to 2 belong to the reader/writer
                ' and 3 to 4 to the double door. For example, with "0A14", case 1 compares only
                ' against "0A".
                WaitTrsp_Hex = CStr(.txtWaitTrsp2.Tag)
                ' APReset_Hex joins the two saved Tags: characters 1 to 2 hold the duration and 3
                ' to 4 the reset time.
                APReset_Hex = CStr(.txtAPDuration.Tag) & CStr(.txtAPReset.Tag)

                V(4) = "0" : Bx(4) = False  '5-8: Timeout is used only device for EDS1x
                V(5) = "0" : Bx(5) = False
                V(6) = "0" : Bx(6) = False
                V(7) = "0" : Bx(7) = False

                Select Case V(0)
                    Case "1"    'SPS=MIFARE Reader/Writer
                        V(4) = .txtWaitTrsp2.Text
                        Bx(4) = V(4) <> CStr(valHexStrI(Mid$(WaitTrsp_Hex, 1, 2)))
                        If Bx(4) Then
                            ' The Mid$ statement overwrites only its two characters, so the other
                            ' device's wait value survives in the same field.
                            Mid$(WaitTrsp_Hex, 1, 2) = hex0(valI(V(4), False), 2)
                        End If
                    Case "2"    'SPS=EDS1x Double tor
                        V(5) = .txtWaitTrsp2.Text
                        Bx(5) = V(5) <> CStr(valHexStrI(Mid$(WaitTrsp_Hex, 3, 2)))
                        If Bx(5) Then
                            Mid$(WaitTrsp_Hex, 3, 2) = hex0(valI(V(5), False), 2)
                        End If
                    Case "4"    'SPS=PGE1 TimeProfile
                        Dim X%

                        ' The time text is rounded to a valid quarter-hour value, turned into
                        ' minutes, and integer-divided by SPS_ZZ_OFS_ACM before being stored as
                        ' two hex characters.
                        X = Time5ToMinutes(TimeStrToValidMinutes15(.txtAPDuration.Text))
                        X = X \ SPS_ZZ_OFS_ACM
                        V(6) = hex0(CInt(X), 2)
                        ' This is a string comparison against the stored hex pair, so both sides
                        ' must come from the same two-character encoding.
                        Bx(6) = V(6) <> Mid$(APReset_Hex, 1, 2)
                        If Bx(6) Then
                            Mid$(APReset_Hex, 1, 2) = V(6)
                        End If
                        X = Time5ToMinutes(TimeStrToValidMinutes15(.txtAPReset.Text))
                        X = X \ SPS_ZZ_OFS_ACM
                        V(7) = hex0(CInt(X), 2)
                        Bx(7) = V(7) <> Mid$(APReset_Hex, 3, 2)
                        If Bx(7) Then
                            Mid$(APReset_Hex, 3, 2) = V(7)
                        End If
                End Select
            Else
                'Index 3: DXI4
                V(3) = CStr(CBoolToAbsI(.chkLPMode.Checked) * 2)
                Bx(3) = V(3) <> CStr(j)
            End If

            ' For office devices, V(0) is remapped to the stored code before DXI4 is built. Bx(0)
            ' was already computed from the raw index, and the form Tag keeps the raw index.
            If IsOfficeDevice Then
                Is32ZE = 0
                If IsMIFARE1 Then
                    'Attention: Never save 32 as ZE for SPS=2or3
                    Select Case V(0)
                        Case "1" '=OEMNr
                            V(0) = "1"
                        Case "2" '=OEMNrGR
                            V(0) = "5"
                        Case "3" '= OEMTimeProfile
                            V(0) = "6"
                        Case "4" '= OEMTimeProfileGR
                            V(0) = "7"
                        Case Else
                            V(0) = "0"
                            Is32ZE = -1
                    End Select
                Else
                    Select Case V(0)
                        Case "1" '=OEMNr
                            V(0) = "1"
                            Is32ZE = -1
                        Case "2" '=OEMTimeProfile
                            V(0) = "3"
                        Case "3" '= OEMTimeProfileGR
                            V(0) = "4"
                        Case Else
                            V(0) = "0"
                            Is32ZE = -1
                    End Select
                End If

                ' Selections that cannot carry a custom zone store MAX_SPS_OEM_ACM. Otherwise the
                ' zone must be entered between 1 and MAX_SPS_OEM_ACM.
                If Is32ZE = -1 Then
                    Is32ZE = MAX_SPS_OEM_ACM
                Else
                    Is32ZE = valI(.txtOfficeZE.Text, False)
                    If Is32ZE < 1 OrElse Is32ZE > MAX_SPS_OEM_ACM Then
                        .TabX.SelectedTab = ._TabX_Switch
                        xSetFocus(.txtOfficeZE, False)
                        BeepZ()
                        Exit Function
                    End If

                    If SPSIndex > 0 AndAlso .txtOfficeZE.Visible Then
                        Dim ZE1_i As Integer

                        ZE1_i = valI(._txtEdit_12.Text, False)
                        If ZE1_i > 0 Then
                            ' A zone that lies inside the zone in _txtEdit_12 is refused with a
                            ' message showing both numbers, and nothing is saved.
                            If Check_ZZoneInZZone(ZE1_i, Is32ZE) Then
                                .TabX.SelectedTab = ._TabX_Switch
                                xSetFocus(.txtOfficeZE, False)
                                MsgBox1(using2I(LG(1825), ZE1_i, Is32ZE), vbExclamation, "")
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            ' DXI4 concatenates the hex forms of slots 0, 1, 2 and 3 in that order, and Ub is that
            ' hex string read back as a number for the DX_I4 field.
            DXI4 = ByteStringToHex(V(0))
            For i = 1 To 2
                DXI4 = DXI4 & ByteStringToHex(V(i))
            Next
            DXI4 = DXI4 & ByteStringToHex(V(3))
            Ub = valHexStrI(DXI4)

            If Bx(0) Or Bx(1) Or Bx(2) Or Bx(3) Or Bx(4) Or Bx(5) Or Bx(6) Or Bx(7) Then
                X1X = ""
                ' The change log lists only the changed items, joined by commas.
                If Bx(0) Then X1X = LG(1172) & "=" & CheckSql(.cbSPSConfig.List(.cbSPSConfig.ListIndex), True)
                If Bx(1) Then X1X = AddByComma(X1X, LG(1450) & "=" & V(1)) 'ZK
                If Bx(2) Then X1X = AddByComma(X1X, LG(1451) & "=" & V(2)) 'Primlisten
                If Bx(3) Then
                    If IsMIFARE1 Then
                        ' For MIFARE, any nonzero option value is logged as 1 rather than its
                        ' stored value.
                        If V(3) <> "0" Then
                            X1X = AddByComma(X1X, LG(1595) & "=" & "1") 'ACMOptions option is ON: ARS0152)
                        Else
                            X1X = AddByComma(X1X, LG(1595) & "=" & V(3))
                        End If
                    Else
                        X1X = AddByComma(X1X, LG(1449) & "=" & V(3)) 'LP-Mode
                    End If
                End If
                ' DX_I4 is written only when one of its own four slots changed. Timeout-only
                ' changes skip this write.
                If Bx(0) Or Bx(1) Or Bx(2) Or Bx(3) Then
                    S1 = Format2(LG(494), X1X)
                    If Not Update_DeviceFeldX(device.DeviceTyp, device.DeviceNr, "DX_I4", CStr(Ub), S1, bediener, True) Then Exit Function
                    ' The general change record is written only on the first change in this save
                    ' sequence, because IO_changed is shared with the caller.
                    If Not IO_changed Then
                        If Not Update_DeviceAenderung(device.DeviceTyp, CStr(device.DeviceNr), "", bediener, -1, True) Then Exit Function
                        IO_changed = True
                    End If
                    ' After a successful write the Tags are updated, so an immediate second call
                    ' sees no change. The SPS Tag keeps the list index, not the remapped code.
                    .cbSPSConfig.Tag = CStr(.cbSPSConfig.ListIndex)
                    For i = 1 To 2
                        .txtEdit(8 + i).Tag = V(i)
                    Next
                    .chkLPMode.Tag = V(3) 'DXI4_LP_MODE
                End If
                ' Bx(4) and Bx(5) are never both True, because only one SPS case sets either of
                ' them.
                If Bx(4) Or Bx(5) Then
                    X1X = LG(1836) & "="
                    If Bx(4) Then
                        X1X = X1X & V(4)    'MIFARE-Reader/Writer
                    Else
                        X1X = X1X & V(5)    'EDS1x Double tor
                    End If
                    Ub = valHexStrI(WaitTrsp_Hex)
                    S1 = Format2(LG(494), X1X)
                    If Not Update_DeviceFeldX(device.DeviceTyp, device.DeviceNr, "DX_S6", CStr(Ub), S1, bediener, True) Then Exit Function
                End If
                If Bx(6) Or Bx(7) Then
                    X1X = ""
                    If Bx(6) Then
                        Dim X%

                        ' The stored quarter-hour units are converted back to time text only for
                        ' the log entry.
                        X = valHexStrI(Mid$(APReset_Hex, 1, 2))
                        X1X = LG(1837) & "=" & Minutes15ToTimeStr(X)
                    End If
                    If Bx(7) Then
                        Dim X%

                        X = valHexStrI(Mid$(APReset_Hex, 3, 2))
                        X1X = AddByComma(X1X, LG(1839) & "=" & Minutes15ToTimeStr(X))
                    End If
                    Ub = valHexStrI(APReset_Hex)
                    S1 = Format2(LG(494), X1X)
                    If Not Update_DeviceFeldX(device.DeviceTyp, device.DeviceNr, "DX_S7", CStr(Ub), S1, bediener, True) Then Exit Function
                End If
            End If

            'CHECK DX_OD_S1
            BattIndex = .cbBattDepassiv.ListIndex
            ' When nothing is selected (index -1), DXOD_S1 is neither set nor written.
            If BattIndex >= 0 Then
                ' Indexes 1 to 4 map to 0 to 3, for example index 2 gives 1; index 0 and anything
                ' above 4 give 255.
                If BattIndex >= 1 AndAlso BattIndex <= 4 Then
                    DXOD_S1 = BattIndex - 1 'from 0 to 3
                Else
                    DXOD_S1 = 255   'not yet available
                End If
                ' DXOD_S1 is returned to the caller even when unchanged, but it is stored and
                ' logged only when the index differs from the Tag.
                If CStr(BattIndex) <> CStr(.cbBattDepassiv.Tag) Then
                    If Not Write_DeviceOtherData(device.DeviceNr, 200, "DXOD_S1", CStr(DXOD_S1)) Then Exit Function
                    X1X = LG(1551) & "=" & CStr(BattIndex)
                    S1 = Get_LeserName50(device.DeviceNr) & " : "
                    S1 = S1 & Format2(LG(494), X1X)
                    If Not Update_DeviceAenderung _
                    (device.DeviceTyp, CStr(device.DeviceNr), S1, bediener, device.DeviceMndt, True) Then Exit Function
                    .cbBattDepassiv.Tag = CStr(BattIndex)
                    IO_changed = True
                End If
            End If

            'CHECK DX_OD_S2
            If IsOfficeDevice Then
                ' An empty zone field leaves DXOD_S2 untouched. Otherwise it receives the
                ' validated or default zone from above.
                If .txtOfficeZE.Text <> "" Then
                    DXOD_S2 = Is32ZE
                    j = CInt(.txtOfficeZE.Tag)
                    ' A new SPS selection rewrites the zone even when the number matches the saved
                    ' one.
                    If CStr(Is32ZE) <> CStr(j) OrElse IsNew Then
                        .txtOfficeZE.Tag = CStr(Is32ZE)
                        If Not Write_DeviceOtherData _
                        (device.DeviceNr, 200, "DXOD_S2", CStr(DXOD_S2)) Then Exit Function

                        ' The combination of SPS index 0 with the default zone is saved without a
                        ' log entry. Any other combination is logged under a MIFARE or non-MIFARE
                        ' label.
                        If (SPSIndex <> 0 OrElse Is32ZE <> MAX_SPS_OEM_ACM) Then
                            If IsMIFARE1 Then
                                X1X = Format2(LG(119), LG(1172)) & "=" & CStr(Is32ZE)
                            Else
                                X1X = Format2(LG(119), LG(1556)) & "=" & CStr(Is32ZE)
                            End If
                            S1 = Get_LeserName50(device.DeviceNr) & " : "
                            S1 = S1 & Format2(LG(494), X1X)
                            If Not Update_DeviceAenderung _
                            (device.DeviceTyp, CStr(device.DeviceNr), S1, bediener, device.DeviceMndt, True) Then Exit Function
                        End If
                        IO_changed = True
                    End If
                End If
            End If
        End With
        ' This is reached only after all checks and writes have succeeded.
        Check_PRO_IO_Config8_deviceF = True
    End Function
#End Region


End Module
