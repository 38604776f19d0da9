' Imports a controller configuration file that the user picks into a numbered configuration set.
' It works for one of several device type codes. The single function maps the device type code to
' a file extension, a required byte length and a binary structure, and shows the open dialog on
' deviceF. It then checks the file size, fills the matching structure from the file bytes and
' copies its fields into the module-level insSPS slots 1 to 22 before calling one of the
' Insert_SPS_Config_* functions, whose result becomes the return value. The function changes
' LastUsedDir, insSPS and the current directory as shared state. A cancel, a size mismatch or a
' failed content check ends with False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module SPS1

	''' <summary>
	''' Width of the fixed-length buffer used to pad each description part, so each part takes
	''' exactly 80 characters when parts are joined.
	''' </summary>
	Private Const DESCLEN As Integer = 80
	
    ''' <summary>
    ''' Returns False unless one of the Insert_SPS_Config_* calls is reached and returns True. On
    ''' success, filename holds the chosen path. SPS_ConfigNr is passed through to the insert call
    ''' by reference, and the function itself never reads it.
    ''' </summary>
    Function Load_SPS_Config_deviceF(ByVal DeviceTyp2 As String, ByRef SPS_ConfigNr As Integer, ByRef filename As String) As Boolean
        Dim SPS_ConfigType As SPS1.SPS_ConfigType
        ' Only one of these five structures is filled on a given call. Device "15" uses the _OEM
        ' layout, and the group "36", "3C", "3E" and "3F" uses the _ACM3 layout.
        Dim SPS_ConfigTypeX36 As SPS1.SPS_ConfigType_OEM
        Dim SPS_ConfigTypeX32 As SPS1.SPS_ConfigType_ACM1
        Dim SPS_ConfigTypeX34 As SPS1.SPS_ConfigType_ACM2
        Dim SPS_ConfigTypeX38 As SPS1.SPS_ConfigType_ACM3
        Dim tmp1 As String
        Dim dlgfilter As String
        Dim dlgoeffnen_init_dir As String
        Dim filelength As Integer
        Dim filenummer As Integer
        Dim filebuffer() As Byte
        Dim DeviceTypen As Integer
        Dim bOK As Boolean
        Dim descBuf As VB6.FixedLengthString

        ' Every structure is initialized before any branch can call FillStructure on it, so the
        ' unused ones are simply left as they are.
        SPS_ConfigType.Initialize()
        SPS_ConfigTypeX36.Initialize()
        SPS_ConfigTypeX32.Initialize()
        SPS_ConfigTypeX34.Initialize()
        SPS_ConfigTypeX38.Initialize()

        Dim bDevice12 As Boolean
        Dim bDevice15 As Boolean
        Dim bDevice32 As Boolean
        Dim bDevice34 As Boolean
        Dim bDevice36 As Boolean
        ' The comparisons are exact string matches. Any code outside the five flags below, for
        ' example "13" or a lowercase "3c", reaches the BeepX branch and returns False without
        ' opening a dialog.
        bDevice12 = DeviceTyp2 = "12" '*** OEM SPS-Module
        bDevice15 = DeviceTyp2 = "15" '*** MFS-SPS-Module
        bDevice32 = DeviceTyp2 = "32" '*** ACM-SPS-Module
        bDevice34 = DeviceTyp2 = "34" '*** SAM-Basis-Module, MFS- und ACM-SPS-Module
        ' Four different codes share one flag, so they share the .sp5 extension, the 5450-byte
        ' length, the _ACM3 layout and the "36" argument to the insert call.
        Select Case DeviceTyp2
            Case "36", "3C", "3E", "3F"
                bDevice36 = True
        End Select

        If bDevice12 = True Or bDevice15 = True Or bDevice32 = True Or bDevice34 = True Or bDevice36 = True Then
            ' Each assignment to descBuf.Value is padded with spaces or cut to DESCLEN characters.
            ' That fixes where the second half of a joined description starts.
            descBuf = New VB6.FixedLengthString(DESCLEN, " ")
            With deviceF
                .Cursor = System.Windows.Forms.Cursors.WaitCursor


                .cDlg1Open.Title = LG(343)
                ' The ACM-style types use only language index 1 or 2, while the others index
                ' xLG_xx directly with xLG_PG. With xLG_PG = 3, for example, device "32" uses
                ' xLG_xx(2) and device "12" uses xLG_xx(3).
                If bDevice32 = True Or bDevice34 = True Or bDevice36 = True Then
                    If xLG_PG = 1 Then
                        dlgoeffnen_init_dir = LCase(xLG_xx(1))
                    Else
                        dlgoeffnen_init_dir = LCase(xLG_xx(2))
                    End If
                Else
                    dlgoeffnen_init_dir = LCase(xLG_xx(xLG_PG))
                End If
                ' The lowered prefix goes in front of the wildcard, so a prefix "abc" with device
                ' "15" gives the pattern "abc*.sp2". A second filter entry "*.*" always follows
                ' it. The "#" placeholders are passed with LG(344) and LG(345) to using2S.
                If bDevice15 = True Then
                    tmp1 = "# (" & dlgoeffnen_init_dir & "*.sp2)|" & dlgoeffnen_init_dir & "*.sp2|# (*.*)|*.*"
                ElseIf bDevice32 = True Then
                    tmp1 = "# (" & dlgoeffnen_init_dir & "*.sp3)|" & dlgoeffnen_init_dir & "*.sp3|# (*.*)|*.*"
                ElseIf bDevice34 = True Then
                    tmp1 = "# (" & dlgoeffnen_init_dir & "*.sp4)|" & dlgoeffnen_init_dir & "*.sp4|# (*.*)|*.*"
                ElseIf bDevice36 = True Then
                    tmp1 = "# (" & dlgoeffnen_init_dir & "*.sp5)|" & dlgoeffnen_init_dir & "*.sp5|# (*.*)|*.*"
                Else
                    tmp1 = "# (" & dlgoeffnen_init_dir & "*.sps)|" & dlgoeffnen_init_dir & "*.sps|# (*.*)|*.*"
                End If
                dlgfilter = using2S(tmp1, LG(344), LG(345))
                .cDlg1Open.Filter = dlgfilter
                .cDlg1Open.FilterIndex = 1
                .cDlg1Open.ShowReadOnly = False
                .cDlg1Open.CheckFileExists = True
                .cDlg1Open.CheckPathExists = True
                .cDlg1Open.RestoreDirectory = False '*** bleibt sonst im anderen Ordner, andere DlgOeffen sind auch betroffen!!!
                ' An empty LastUsedDir, as on a first call, falls back to AppDir0. After that,
                ' each call starts in the folder of the previous selection.
                If LastUsedDir = "" Then
                    .cDlg1Open.InitialDirectory = AppDir0
                Else
                    .cDlg1Open.InitialDirectory = LastUsedDir
                End If
                Dim abbruch As Boolean
                Dim dlgResult As System.Windows.Forms.DialogResult
                dlgResult = .cDlg1Open.ShowDialog()
                DoEvents(False)
                ' The cancel state is captured before LastUsedDir is updated, but LastUsedDir is
                ' recomputed even on cancel from whatever FileName the dialog still holds.
                abbruch = dlgResult = System.Windows.Forms.DialogResult.Cancel
                ' Removes the first case-insensitive occurrence of the bare file name from the
                ' full path to leave the folder. For example, "C:\cfg\a.sps" with "a.sps" gives
                ' "C:\cfg\".
                LastUsedDir = Replace(.cDlg1Open.FileName, .cDlg1Open.SafeFileName, "", 1, 1, CompareMethod.Text)
                ' With RestoreDirectory False, the dialog can leave the process in the chosen
                ' folder. Resetting drive and folder to AppDir0 keeps later relative paths
                ' working.
                ChDrive(AppDir0)
                ChDir(AppDir0)
                If abbruch Then
                    .Cursor = System.Windows.Forms.Cursors.Default
                Else
                    filename = .cDlg1Open.FileName

                    ' The file is opened once only to read its length, then closed. The content is
                    ' read later in a second open that uses this length.
                    filenummer = FreeFile()
                    FileOpen(filenummer, filename, OpenMode.Binary, OpenAccess.Read, _
                     OpenShare.Shared)

                    filelength = LOF(filenummer)
                    FileClose(filenummer)
                    ' Each device group demands one exact byte length, and a file one byte longer
                    ' or shorter is rejected. DeviceTypen only selects the device name from
                    ' xDeviceTypen that the error message shows.
                    If bDevice15 = True Then
                        bOK = filelength = 4840
                        DeviceTypen = 21
                    ElseIf bDevice32 = True Then
                        bOK = filelength = 5472
                        DeviceTypen = 50
                    ElseIf bDevice34 = True Then
                        bOK = filelength = 5440
                        DeviceTypen = 52
                    ElseIf bDevice36 = True Then
                        bOK = filelength = 5450
                        DeviceTypen = 54
                    Else
                        bOK = filelength = 1374
                        DeviceTypen = 18
                    End If

                    If bOK = False Then
                        tmp1 = using1S(LG(346), filename) ' in der Datei wird kein gültiger Konfigurationssatz erkannt.
                        ' The expected device name is added on a new line after " -> ", so the
                        ' message says which device type the file was checked against.
                        tmp1 = tmp1 & vbCrLf & " -> " & xDeviceTypen(DeviceTypen)
                        MsgBox1(tmp1, MsgBoxStyle.Exclamation, "")
                        .Cursor = System.Windows.Forms.Cursors.Default
                    Else
                        ' ReDim without Preserve gives a fresh array with slots 0 to 22, so values
                        ' from an earlier call cannot carry over. Slot 0 is never filled.
                        ReDim insSPS(22)

                        filenummer = FreeFile()
                        ' Random mode with a record length equal to the whole file lets one read
                        ' take the complete content.
                        FileOpen(filenummer, filename, OpenMode.Random, OpenAccess.Read, _
                         OpenShare.Shared, filelength)
                        ' Sized to exactly filelength bytes. For a 4840-byte file, for example,
                        ' the indices run from 0 to 4839.
                        ReDim filebuffer(filelength - 1)
                        If bDevice15 = True Then
                            FileGet_bArray(filenummer, filebuffer)

                            SPS_ConfigTypeX36.FillStructure(filebuffer)


                            FileClose(filenummer)

                            insSPS(1) = CheckSql(RTrim(SPS_ConfigTypeX36.Beschreibung.Value), False)

                            ' Both halves are padded to 80 characters before they are joined, so
                            ' "In A" and "In B" become "In A", 76 spaces, then "In B". RTrim
                            ' removes only the trailing padding of the second half.
                            descBuf.Value = SPS_ConfigTypeX36.E_Beschreibung(0).Value
                            tmp1 = CStr(descBuf.Value)
                            descBuf.Value = SPS_ConfigTypeX36.E_Beschreibung(1).Value
                            tmp1 = tmp1 & CStr(descBuf.Value)
                            insSPS(2) = CheckSql(RTrim(tmp1), False)

                            descBuf.Value = SPS_ConfigTypeX36.A_Beschreibung(0).Value
                            tmp1 = CStr(descBuf.Value)
                            descBuf.Value = SPS_ConfigTypeX36.A_Beschreibung(1).Value
                            tmp1 = tmp1 & CStr(descBuf.Value)
                            insSPS(3) = CheckSql(RTrim(tmp1), False)
                            ' The content check is a chain. Each later comparison runs only while
                            ' bOK is still True, so the first mismatch decides the result. The
                            ' literals are compared against fixed 1-based character positions in
                            ' EepData.
                            bOK = "6020" = Mid(SPS_ConfigTypeX36.EepData.Value, 1, 4)
                            If bOK = True Then bOK = "341F" = Mid(SPS_ConfigTypeX36.EepData.Value, 9, 4) OrElse "3400" = Mid(SPS_ConfigTypeX36.EepData.Value, 9, 4)
                            '** Geändert 2023-11-11
                            If bOK = True Then bOK = "20" = Mid(SPS_ConfigTypeX36.EepData.Value, SPS_ZZ_OFS_MFS, 2)
                            If bOK = True Then bOK = "20" = Mid(SPS_ConfigTypeX36.EepData.Value, SPS_ZZ_OFS_MFS, 2)
                            If bOK = True Then bOK = "4200" = Mid(SPS_ConfigTypeX36.EepData.Value, 23, 4)
                            If bOK = True Then bOK = "4201" = Mid(SPS_ConfigTypeX36.EepData.Value, 31, 4)
                            If bOK = True Then bOK = "4202" = Mid(SPS_ConfigTypeX36.EepData.Value, 39, 4)
                            If bOK = True Then bOK = "4203" = Mid(SPS_ConfigTypeX36.EepData.Value, 47, 4)
                            ' On this failure, no insert is made and the return value stays False.
                            ' Control still falls through to the cleanup below, so the cursor is
                            ' reset.
                            If bOK = False Then
                                tmp1 = using1S(LG(346), filename) ' in der Datei wird kein gültiger Konfigurationssatz erkannt.
                                MsgBox1(tmp1, MsgBoxStyle.Exclamation, "")
                            Else
                                ' This two-character hex field is converted to a number, and that
                                ' number is stored as text.
                                tmp1 = Mid(SPS_ConfigTypeX36.EepData.Value, 11, 2)
                                insSPS(4) = CStr(valHexStrI(tmp1)) 'SPS-Typ

                                ' Each length is built from two separate two-character pieces,
                                ' with the piece at the fixed position leading. For example, "01"
                                ' and "2C" give the string "012C" before conversion.
                                tmp1 = Mid(SPS_ConfigTypeX36.EepData.Value, 29, 2)
                                tmp1 = tmp1 & Mid(SPS_ConfigTypeX36.EepData.Value, SPS_Z1_OFS_OEM, 2) 'Laenge Z1
                                insSPS(5) = CStr(valHexStrI(tmp1))

                                tmp1 = Mid(SPS_ConfigTypeX36.EepData.Value, 37, 2)
                                tmp1 = tmp1 & Mid(SPS_ConfigTypeX36.EepData.Value, SPS_Z2_OFS_OEM, 2) 'Laenge Z2
                                insSPS(6) = CStr(valHexStrI(tmp1))

                                tmp1 = Mid(SPS_ConfigTypeX36.EepData.Value, 45, 2)
                                tmp1 = tmp1 & Mid(SPS_ConfigTypeX36.EepData.Value, SPS_Z3_OFS_OEM, 2) 'Laenge Z3
                                insSPS(7) = CStr(valHexStrI(tmp1))

                                tmp1 = Mid(SPS_ConfigTypeX36.EepData.Value, 53, 2)
                                tmp1 = tmp1 & Mid(SPS_ConfigTypeX36.EepData.Value, SPS_Z4_OFS_OEM, 2) 'Laenge Z4
                                insSPS(8) = CStr(valHexStrI(tmp1))

                                ' The enable flags go into slots 10 to 13. Slot 9 and slot 22 are
                                ' not assigned in this branch.
                                insSPS(10) = SPS_ConfigTypeX36.Z_Edit_Ok(0)
                                insSPS(11) = SPS_ConfigTypeX36.Z_Edit_Ok(1)
                                insSPS(12) = SPS_ConfigTypeX36.Z_Edit_Ok(2)
                                insSPS(13) = SPS_ConfigTypeX36.Z_Edit_Ok(3)
                                insSPS(14) = CheckSql(RTrim(SPS_ConfigTypeX36.Z_Beschreibung(0).Value), False)
                                insSPS(15) = CheckSql(RTrim(SPS_ConfigTypeX36.Z_Beschreibung(1).Value), False)
                                insSPS(16) = CheckSql(RTrim(SPS_ConfigTypeX36.Z_Beschreibung(2).Value), False)
                                insSPS(17) = CheckSql(RTrim(SPS_ConfigTypeX36.Z_Beschreibung(3).Value), False)
                                insSPS(18) = CStr(valHexStrI(SPS_ConfigTypeX36.ZM_Eingaenge.Value))
                                insSPS(19) = CStr(valHexStrI(SPS_ConfigTypeX36.ZM_Ausgaenge.Value))
                                insSPS(20) = CStr(valHexStrI(SPS_ConfigTypeX36.SPS_I1.Value))
                                insSPS(21) = CStr(valHexStrI(SPS_ConfigTypeX36.SPS_I2.Value))
                                tmp1 = Remove0(SPS_ConfigTypeX36.EepData.Value)
                                Load_SPS_Config_deviceF = Insert_SPS_Config_OEM(SPS_ConfigNr, tmp1)
                            End If
                        ElseIf bDevice32 = True Then
                            ' The three ACM-style branches fill the slots the same way. Slot 5 is
                            ' set empty, the four Z_Edit values go to 6 to 9, the texts to 10 to
                            ' 13, and the numeric fields to 14 to 18. The remaining texts go to 19
                            ' to 22.
                            FileGet_bArray(filenummer, filebuffer)

                            SPS_ConfigTypeX32.FillStructure(filebuffer)
                            FileClose(filenummer)

                            insSPS(1) = CheckSql(RTrim(SPS_ConfigTypeX32.Beschreibung.Value), False)

                            descBuf.Value = SPS_ConfigTypeX32.E_Beschreibung(0).Value
                            tmp1 = CStr(descBuf.Value)
                            descBuf.Value = SPS_ConfigTypeX32.E_Beschreibung(1).Value
                            tmp1 = tmp1 & CStr(descBuf.Value)
                            insSPS(2) = CheckSql(RTrim(tmp1), False)

                            ' Unlike the "15" branch, this layout has a single output description,
                            ' so no second half is joined.
                            descBuf.Value = SPS_ConfigTypeX32.A_Beschreibung.Value
                            tmp1 = CStr(descBuf.Value)
                            insSPS(3) = CheckSql(RTrim(tmp1), False)

                            insSPS(4) = SPS_ConfigTypeX32.Z66.Value
                            insSPS(5) = ""
                            insSPS(6) = SPS_ConfigTypeX32.Z_Edit(0)
                            insSPS(7) = SPS_ConfigTypeX32.Z_Edit(1)
                            insSPS(8) = SPS_ConfigTypeX32.Z_Edit(2)
                            insSPS(9) = SPS_ConfigTypeX32.Z_Edit(3)
                            insSPS(10) = CheckSql(RTrim(SPS_ConfigTypeX32.Z_Beschreibung(0).Value), False)
                            insSPS(11) = CheckSql(RTrim(SPS_ConfigTypeX32.Z_Beschreibung(1).Value), False)
                            insSPS(12) = CheckSql(RTrim(SPS_ConfigTypeX32.Z_Beschreibung(2).Value), False)
                            insSPS(13) = CheckSql(RTrim(SPS_ConfigTypeX32.Z_Beschreibung(3).Value), False)
                            '*** geändert 2016-08-23
                            tmp1 = SPS_ConfigTypeX32.ExternalReaders.Value
                            ' These three numeric fields use three different converters,
                            ' valHexStrB, valHexStrI16 and valHexStrI. Swapping them changes how
                            ' the same hex text is read.
                            insSPS(14) = CStr(valHexStrB(tmp1))

                            insSPS(15) = CStr(valHexStrI16(SPS_ConfigTypeX32.SPS_S1.Value))
                            insSPS(16) = CStr(valHexStrI16(SPS_ConfigTypeX32.SPS_S2.Value))

                            insSPS(17) = CStr(valHexStrI(SPS_ConfigTypeX32.SPS_I1.Value))
                            insSPS(18) = CStr(valHexStrI(SPS_ConfigTypeX32.SPS_I2.Value))

                            insSPS(19) = CheckSql(RTrim(SPS_ConfigTypeX32.SPS_C1.Value), False)
                            insSPS(20) = CheckSql(RTrim(SPS_ConfigTypeX32.SPS_C2.Value), False)
                            insSPS(21) = CheckSql(RTrim(SPS_ConfigTypeX32.SPS_C3.Value), False)
                            insSPS(22) = CheckSql(RTrim(SPS_ConfigTypeX32.SPS_C4.Value), False)

                            tmp1 = Remove0(SPS_ConfigTypeX32.EepData.Value)
                            ' The code string passed here selects the target in the insert call,
                            ' independent of which exact code the caller gave.
                            Load_SPS_Config_deviceF = Insert_SPS_Config_ACM("32", SPS_ConfigNr, tmp1)
                        ElseIf bDevice34 = True Then
                            FileGet_bArray(filenummer, filebuffer)

                            SPS_ConfigTypeX34.FillStructure(filebuffer)
                            FileClose(filenummer)

                            insSPS(1) = CheckSql(RTrim(SPS_ConfigTypeX34.Beschreibung.Value), False)

                            descBuf.Value = SPS_ConfigTypeX34.E_Beschreibung(0).Value
                            tmp1 = CStr(descBuf.Value)
                            descBuf.Value = SPS_ConfigTypeX34.E_Beschreibung(1).Value
                            tmp1 = tmp1 & CStr(descBuf.Value)
                            insSPS(2) = CheckSql(RTrim(tmp1), False)

                            descBuf.Value = SPS_ConfigTypeX34.A_Beschreibung.Value
                            tmp1 = CStr(descBuf.Value)
                            insSPS(3) = CheckSql(RTrim(tmp1), False)

                            insSPS(4) = SPS_ConfigTypeX34.Z34.Value
                            insSPS(5) = ""
                            insSPS(6) = SPS_ConfigTypeX34.Z_Edit(0)
                            insSPS(7) = SPS_ConfigTypeX34.Z_Edit(1)
                            insSPS(8) = SPS_ConfigTypeX34.Z_Edit(2)
                            insSPS(9) = SPS_ConfigTypeX34.Z_Edit(3)
                            insSPS(10) = CheckSql(RTrim(SPS_ConfigTypeX34.Z_Beschreibung(0).Value), False)
                            insSPS(11) = CheckSql(RTrim(SPS_ConfigTypeX34.Z_Beschreibung(1).Value), False)
                            insSPS(12) = CheckSql(RTrim(SPS_ConfigTypeX34.Z_Beschreibung(2).Value), False)
                            insSPS(13) = CheckSql(RTrim(SPS_ConfigTypeX34.Z_Beschreibung(3).Value), False)
                            '*** geändert 2016-08-23
                            tmp1 = SPS_ConfigTypeX34.ExternalReaders.Value
                            insSPS(14) = CStr(valHexStrB(tmp1))

                            insSPS(15) = CStr(valHexStrI16(SPS_ConfigTypeX34.SPS_S1.Value))
                            insSPS(16) = CStr(valHexStrI16(SPS_ConfigTypeX34.SPS_S2.Value))

                            insSPS(17) = CStr(valHexStrI(SPS_ConfigTypeX34.SPS_I1.Value))
                            insSPS(18) = CStr(valHexStrI(SPS_ConfigTypeX34.SPS_I2.Value))

                            insSPS(19) = CheckSql(RTrim(SPS_ConfigTypeX34.SPS_C1.Value), False)
                            insSPS(20) = CheckSql(RTrim(SPS_ConfigTypeX34.SPS_C2.Value), False)
                            insSPS(21) = CheckSql(RTrim(SPS_ConfigTypeX34.SPS_C3.Value), False)
                            insSPS(22) = CheckSql(RTrim(SPS_ConfigTypeX34.SPS_C4.Value), False)

                            tmp1 = Remove0(SPS_ConfigTypeX34.EepData.Value)
                            ' Same layout as the "32" branch. Only the source structure field Z34
                            ' and the code "34" differ.
                            Load_SPS_Config_deviceF = Insert_SPS_Config_ACM("34", SPS_ConfigNr, tmp1)
                        ElseIf bDevice36 = True Then
                            FileGet_bArray(filenummer, filebuffer)

                            ' All four codes of this group are parsed with the _ACM3 layout and
                            ' stored under the code "36".
                            SPS_ConfigTypeX38.FillStructure(filebuffer)
                            FileClose(filenummer)

                            insSPS(1) = CheckSql(RTrim(SPS_ConfigTypeX38.Beschreibung.Value), False)

                            descBuf.Value = SPS_ConfigTypeX38.E_Beschreibung(0).Value
                            tmp1 = CStr(descBuf.Value)
                            descBuf.Value = SPS_ConfigTypeX38.E_Beschreibung(1).Value
                            tmp1 = tmp1 & CStr(descBuf.Value)
                            insSPS(2) = CheckSql(RTrim(tmp1), False)

                            descBuf.Value = SPS_ConfigTypeX38.A_Beschreibung.Value
                            tmp1 = CStr(descBuf.Value)
                            insSPS(3) = CheckSql(RTrim(tmp1), False)

                            insSPS(4) = SPS_ConfigTypeX38.Z34.Value
                            insSPS(5) = ""
                            insSPS(6) = SPS_ConfigTypeX38.Z_Edit(0)
                            insSPS(7) = SPS_ConfigTypeX38.Z_Edit(1)
                            insSPS(8) = SPS_ConfigTypeX38.Z_Edit(2)
                            insSPS(9) = SPS_ConfigTypeX38.Z_Edit(3)
                            insSPS(10) = CheckSql(RTrim(SPS_ConfigTypeX38.Z_Beschreibung(0).Value), False)
                            insSPS(11) = CheckSql(RTrim(SPS_ConfigTypeX38.Z_Beschreibung(1).Value), False)
                            insSPS(12) = CheckSql(RTrim(SPS_ConfigTypeX38.Z_Beschreibung(2).Value), False)
                            insSPS(13) = CheckSql(RTrim(SPS_ConfigTypeX38.Z_Beschreibung(3).Value), False)
                            '*** geändert 2016-08-23
                            tmp1 = SPS_ConfigTypeX38.ExternalReaders.Value
                            insSPS(14) = CStr(valHexStrB(tmp1))

                            insSPS(15) = CStr(valHexStrI16(SPS_ConfigTypeX38.SPS_S1.Value))
                            insSPS(16) = CStr(valHexStrI16(SPS_ConfigTypeX38.SPS_S2.Value))

                            insSPS(17) = CStr(valHexStrI(SPS_ConfigTypeX38.SPS_I1.Value))
                            insSPS(18) = CStr(valHexStrI(SPS_ConfigTypeX38.SPS_I2.Value))

                            insSPS(19) = CheckSql(RTrim(SPS_ConfigTypeX38.SPS_C1.Value), False)
                            insSPS(20) = CheckSql(RTrim(SPS_ConfigTypeX38.SPS_C2.Value), False)
                            insSPS(21) = CheckSql(RTrim(SPS_ConfigTypeX38.SPS_C3.Value), False)
                            insSPS(22) = CheckSql(RTrim(SPS_ConfigTypeX38.SPS_C4.Value), False)

                            ' The check compares the stored text, so it matches only when SPS_S2
                            ' converts to exactly -1. A rejection needs all three conditions to
                            ' hold: the value is -1, PRO_TRSMODE_INTELLIGENT is set, and the
                            ' current device type is not "42". If any one fails, the import
                            ' continues normally. The file is already closed at this point.
                            If insSPS(16) = "-1" Then '** technisch unzulässig -> abweisen!
                                If PRO_TRSMODE_INTELLIGENT Then
                                    '*** geändert 2016-06-13
                                    If device.DeviceTyp.Value <> "42" Then '*** 2017-06-29
                                        ' The message names the configuration by its description
                                        ' from slot 1.
                                        tmp1 = using1S(LG(1526), insSPS(1))
                                        MsgBox1(tmp1, MsgBoxStyle.Exclamation, "")
                                        ' This jump skips the clearing of insSPS and filebuffer.
                                        ' The function returns False.
                                        .Cursor = System.Windows.Forms.Cursors.Default
                                        GoTo Return1
                                    End If
                                End If
                            End If

                            tmp1 = Remove0(SPS_ConfigTypeX38.EepData.Value)
                            ' The code "36" is passed for every member of the group, so "3C", "3E"
                            ' and "3F" files are stored the same way as "36".
                            Load_SPS_Config_deviceF = Insert_SPS_Config_ACM("36", SPS_ConfigNr, tmp1)

                        Else
                            ' The fallback branch is reached only for device "12", whose .sps
                            ' files have a fixed 1374-byte layout with separate description
                            ' fields.
                            FileGet_bArray(filenummer, filebuffer)

                            SPS_ConfigType.FillStructure(filebuffer)


                            FileClose(filenummer)

                            insSPS(1) = CheckSql(RTrim(SPS_ConfigType.desc.desc.Value), False)
                            insSPS(2) = CheckSql(RTrim(SPS_ConfigType.desc.E1_desc.Value), False)
                            insSPS(3) = CheckSql(RTrim(SPS_ConfigType.desc.E2_desc.Value), False)
                            insSPS(4) = CheckSql(RTrim(SPS_ConfigType.desc.E3_desc.Value), False)
                            insSPS(5) = CheckSql(RTrim(SPS_ConfigType.desc.E4_desc.Value), False)
                            insSPS(6) = CheckSql(RTrim(SPS_ConfigType.desc.A1_desc.Value), False)
                            insSPS(7) = CheckSql(RTrim(SPS_ConfigType.desc.A2_desc.Value), False)
                            insSPS(8) = CheckSql(RTrim(SPS_ConfigType.desc.A3_desc.Value), False)
                            insSPS(9) = CheckSql(RTrim(SPS_ConfigType.desc.A4_desc.Value), False)
                            ' These five values are copied unconverted. The Z enable flags below
                            ' are converted with CStr.
                            insSPS(10) = SPS_ConfigType.Eprom.data_VZ.Value
                            insSPS(11) = SPS_ConfigType.Eprom.data_U.Value
                            insSPS(12) = SPS_ConfigType.Eprom.inv_U.Value
                            insSPS(13) = SPS_ConfigType.Eprom.data_O.Value
                            insSPS(14) = SPS_ConfigType.Eprom.inv_O.Value
                            insSPS(15) = CStr(SPS_ConfigType.desc.Z1_enabled)
                            insSPS(16) = CStr(SPS_ConfigType.desc.Z2_enabled)
                            insSPS(17) = CStr(SPS_ConfigType.desc.Z3_enabled)
                            insSPS(18) = CStr(SPS_ConfigType.desc.Z4_enabled)
                            insSPS(19) = CheckSql(RTrim(SPS_ConfigType.desc.Z1_desc.Value), False)
                            insSPS(20) = CheckSql(RTrim(SPS_ConfigType.desc.Z2_desc.Value), False)
                            insSPS(21) = CheckSql(RTrim(SPS_ConfigType.desc.Z3_desc.Value), False)
                            insSPS(22) = CheckSql(RTrim(SPS_ConfigType.desc.Z4_desc.Value), False)
                            ' This insert call takes no EepData string, unlike the other three
                            ' branches.
                            Load_SPS_Config_deviceF = Insert_SPS_Config_MFS(SPS_ConfigNr)
                        End If

                        '-- wird andauernd benötigt. da eine Schleife nicht möglich ist
                        filebuffer = Nothing

                        '-- wird andauernd benötigt. da eine Schleife nicht möglich ist
                        insSPS = Nothing

                        ' Reached after every parsing branch except the rejection jump, including
                        ' the failed content check in the "15" branch.
                        .Cursor = System.Windows.Forms.Cursors.Default
                    End If
                End If
            End With
        Else
            ' Unrecognized device codes only produce the beep. The dialog is not shown, filename
            ' is left unchanged and False is returned.
            BeepX()
        End If
' Jump target for the rejection above. It leaves filebuffer and insSPS as they are, and the return
' value stays False.
Return1:
    End Function
End Module
