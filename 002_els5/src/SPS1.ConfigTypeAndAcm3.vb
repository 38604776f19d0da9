' Defines fixed-width records that are filled byte by byte from one byte array, and three routines
' that send configuration parameters to a device held in xdevice. SPS_ConfigType fills its
' description record and then its EEPROM record. Both share one cursor, so the second record
' starts exactly where the first one stopped. Each Config routine follows the same order: show the
' device in the label, reset the progress bar, start xTimer2(800, 1), then stage an address and a
' hex buffer on dalvobex before each Send_DomCom call. A failed send marks the device's
' DeviceTypDesc as "error" and returns at once. After the last send, the routine pumps messages
' until xTimer2(0, 2) returns True.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module SPS1

    ''' <summary>
    ''' Record of 1024 characters: 9 fields of 60, then 4 single flags, then 8 more fields of 60
    ''' (540 + 4 + 480). FillStructure reads exactly that many bytes in declaration order.
    ''' </summary>
    Private Structure SPS_ConfigDescType
        <VBFixedString(60)> Public desc As VB6.FixedLengthString
        <VBFixedString(60)> Public E1_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public E2_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public E3_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public E4_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public A1_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public A2_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public A3_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public A4_desc As VB6.FixedLengthString
        Public Z1_enabled As Char
        Public Z2_enabled As Char
        Public Z3_enabled As Char
        Public Z4_enabled As Char
        <VBFixedString(60)> Public Z1_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public Z2_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public Z3_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public Z4_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public M1_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public M2_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public M3_desc As VB6.FixedLengthString
        <VBFixedString(60)> Public M4_desc As VB6.FixedLengthString

        ''' <summary>
        ''' Must run before FillStructure, because the Mid assignments there overwrite characters
        ''' inside these existing 60-character strings. Without it the string objects would not
        ''' exist yet.
        ''' </summary>
        Public Sub Initialize()
            desc = New VB6.FixedLengthString(60, " ")
            E1_desc = New VB6.FixedLengthString(60, " ")
            E2_desc = New VB6.FixedLengthString(60, " ")
            E3_desc = New VB6.FixedLengthString(60, " ")
            E4_desc = New VB6.FixedLengthString(60, " ")
            A1_desc = New VB6.FixedLengthString(60, " ")
            A2_desc = New VB6.FixedLengthString(60, " ")
            A3_desc = New VB6.FixedLengthString(60, " ")
            A4_desc = New VB6.FixedLengthString(60, " ")
            Z1_enabled = "0"
            Z2_enabled = "0"
            Z3_enabled = "0"
            Z4_enabled = "0"
            Z1_desc = New VB6.FixedLengthString(60, " ")
            Z2_desc = New VB6.FixedLengthString(60, " ")
            Z3_desc = New VB6.FixedLengthString(60, " ")
            Z4_desc = New VB6.FixedLengthString(60, " ")
            M1_desc = New VB6.FixedLengthString(60, " ")
            M2_desc = New VB6.FixedLengthString(60, " ")
            M3_desc = New VB6.FixedLengthString(60, " ")
            M4_desc = New VB6.FixedLengthString(60, " ")
        End Sub

        ''' <summary>
        ''' Copies one byte per character through Chr and advances the caller's cursor z by 1024.
        ''' The array must therefore hold at least z + 1024 elements, or an index past its end
        ''' throws. The field order here must match the declaration order, which is also the byte
        ''' layout.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte, ByRef z As Integer)
            Dim i As Integer

            For i = 1 To 60
                Mid(desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(E1_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(E2_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(E3_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(E4_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(A1_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(A2_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(A3_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(A4_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            ' The four flags are one byte each, and they sit between the A fields and the Z fields
            ' in the byte layout.
            Z1_enabled = Chr(bArray(z))
            z = z + 1
            Z2_enabled = Chr(bArray(z))
            z = z + 1
            Z3_enabled = Chr(bArray(z))
            z = z + 1
            Z4_enabled = Chr(bArray(z))
            z = z + 1

            For i = 1 To 60
                Mid(Z1_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(Z2_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(Z3_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(Z4_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(M1_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(M2_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(M3_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 60
                Mid(M4_desc.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i
        End Sub
    End Structure

    ''' <summary>
    ''' Record of 350 characters: 18 + 160 + 6 + 160 + 6. Initialize pads every field with "0"
    ''' rather than spaces.
    ''' </summary>
    Private Structure SPS_ConfigEpromType
        <VBFixedString(18)> Public data_VZ As VB6.FixedLengthString
        <VBFixedString(160)> Public data_U As VB6.FixedLengthString
        <VBFixedString(6)> Public inv_U As VB6.FixedLengthString
        <VBFixedString(160)> Public data_O As VB6.FixedLengthString
        <VBFixedString(6)> Public inv_O As VB6.FixedLengthString

        Public Sub Initialize()
            data_VZ = New VB6.FixedLengthString(18, "0")
            data_U = New VB6.FixedLengthString(160, "0")
            inv_U = New VB6.FixedLengthString(6, "0")
            data_O = New VB6.FixedLengthString(160, "0")
            inv_O = New VB6.FixedLengthString(6, "0")
        End Sub

        ''' <summary>
        ''' Same scheme as the description record: one byte per character, with z advanced by 350 in
        ''' total.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte, ByRef z As Integer)
            Dim i As Integer
            For i = 1 To 18
                Mid(data_VZ.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 160
                Mid(data_U.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 6
                Mid(inv_U.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 160
                Mid(data_O.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

            For i = 1 To 6
                Mid(inv_O.Value, (i), 1) = Chr(bArray(z))
                z = z + 1
            Next i

        End Sub
    End Structure

    'sps
    Private Structure SPS_ConfigType
        ''' <summary>
        ''' Combined layout is 1374 bytes: the description record at bytes 0–1023, then the EEPROM
        ''' record at bytes 1024–1373.
        ''' </summary>
        Dim desc As SPS_ConfigDescType
        Dim Eprom As SPS_ConfigEpromType
        Public Sub Initialize()
            Call desc.Initialize()
            Call Eprom.Initialize()
        End Sub
        ''' <summary>
        ''' The cursor i starts at the Integer default of 0 and is passed ByRef. After desc has read
        ''' its 1024 bytes, i is 1024, which is where Eprom begins reading.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte)
            Dim i As Integer
            Call desc.FillStructure(bArray, i)
            Call Eprom.FillStructure(bArray, i)
        End Sub
    End Structure

    'ACM type 3C
    Public Sub Config_ACM3C(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim Exceptionstr As String = ""
        Dim cmdstr As String
        Dim info1 As String
        Dim info2 As String
        Dim datastr As String
        Dim i As Integer
        Dim devtyp As String
        ' Only device type "3C" does any work; every other type leaves the routine without
        ' touching the label, the progress bar or the device.
        devtyp = xdevice(dIdx).DeviceTyp.Value
        Select Case devtyp
            Case "3C"
                i = dIdx

                info1 = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, xdevice(i).DeviceTyp.Value) & vbCrLf
                info2 = LG(494) & " .........." 'Parameterübertragung
                lblProgdevInfo.Text = info1 & info2
                pbProgdev.Value = 0
                ' Two sends follow, and each one that succeeds adds one step.
                pbProgdev.Maximum = 2

                Call pause(100)
                ' Starts the timer that the wait loop at the end of the routine polls.
                Call xTimer2(800, 1)
                cmdstr = "J8³"
                ' The address and the buffer are staged on dalvobex right before Send_DomCom, so
                ' they must be set again before each command.
                dalvobex.Set_EpromAddr(1, -1)
                dalvobex.Set_EpromHexBuf(hex0(1, 2))
                If Not Send_DomCom(xdevice(i).IP_Adresse, xdevice(i).IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, cmdstr, -1, 2, False, Exceptionstr) Then
                    xdevice(i).DeviceTypDesc = "error"
                    Exit Sub
                Else
                    pbProgdev.Value = pbProgdev.Value + 1
                End If
                ' Data block: "00", then PTG_CUSTOM_DATA, then StringS applied to "F" with a count
                ' of 18.
                datastr = "00" & PTG_CUSTOM_DATA & StringS(UCase("f"), 18)
                cmdstr = "M8³"
                dalvobex.Set_EpromAddr(12, -1)
                dalvobex.Set_EpromHexBuf(datastr)
                If Not Send_DomCom(xdevice(i).IP_Adresse, xdevice(i).IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, cmdstr, -1, 2, False, Exceptionstr) Then
                    xdevice(i).DeviceTypDesc = "error"
                    Exit Sub
                Else
                    pbProgdev.Value = pbProgdev.Value + 1
                End If
                ' DoEvents keeps the form responsive while waiting for xTimer2(0, 2) to return
                ' True.
                Do While Not xTimer2(0, 2)
                    DoEvents(True)
                Loop
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Sends parameters to an ACM-3 style device in two steps. A third step writes a stored
    ''' description, and only when the intelligent mode is set and the device is of type "3E" or
    ''' "3F".
    ''' </summary>
    Public Sub Config_ACM3(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim Exceptionstr As String = ""
        Dim cmdstr, info1, info2, datastr As String
        Dim i, GroupID As Integer
        Dim devtyp, devtyp2 As String
        Dim GroupFirstDev As Boolean
        Dim FirstDevInd As Integer
        Dim GroupFirstStr As String
        Dim WriteDevDesc, DevDesc As String
        Dim DoWriteDevDesc, SAcmFirst, SAcmInt As Boolean
        Dim SendRecord As Boolean = False
        '    ACM-3, ACM-3/I


        devtyp = xdevice(dIdx).DeviceTyp.Value
        devtyp2 = xdevice(dIdx).DeviceTyp2.Value
        Select Case devtyp
            ' These three types count as the first device of a group, which selects the
            ' group-specific data below.
            Case "36", "3E", "3F"
                GroupFirstDev = True
                FirstDevInd = dIdx
            ' Type "42" goes ahead only when its second type is "36", and then GroupFirstDev stays
            ' False. Such a device therefore always takes the final Else branch and gets the block
            ' of 24 "F" characters.
            Case "42"
                Select Case devtyp2
                    Case "36"
                        FirstDevInd = dIdx
                    Case Else
                        Exit Sub
                End Select
            Case Else
                Exit Sub
        End Select


        ' FirstDevInd is always dIdx here, so these flags describe the device that was passed in.
        SAcmFirst = (xdevice(FirstDevInd).DeviceTyp.Value = "3E")
        SAcmInt = (xdevice(FirstDevInd).DeviceTyp.Value = "3F")
        ' DoWriteDevDesc keeps its default of False unless PRO_TRSMODE_INTELLIGENT is set.
        If PRO_TRSMODE_INTELLIGENT Then DoWriteDevDesc = SAcmFirst OrElse SAcmInt
        i = FirstDevInd
        info1 = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, xdevice(i).DeviceTyp.Value) & vbCrLf
        info2 = LG(494) & " .........." 'Parameterübertragung
        lblProgdevInfo.Text = info1 & info2
        pbProgdev.Value = 0
        ' A third progress step only happens when DoWriteDevDesc is True; the added term allows
        ' for it.
        pbProgdev.Maximum = 2 + CBoolToAbsI(DoWriteDevDesc)

        Call pause(100)
        Call xTimer2(800, 1)
        cmdstr = "J8³"
        dalvobex.Set_EpromAddr(1, -1)
        ' The data block is only built here; it is sent by the second command. The first command's
        ' buffer carries the mode: hex0(1, 2) for indexed, hex0(2, 2) for an intelligent group,
        ' and hex0(0, 2) otherwise.
        If PRO_TRSMODE_INDIZIERT And GroupFirstDev Then
            datastr = str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & hex0(OBJECT_PWD, 8)
            dalvobex.Set_EpromHexBuf(hex0(1, 2))
        ElseIf PRO_TRSMODE_INTELLIGENT And GroupFirstDev Then
            ' Within this branch, "3E" and "3F" use the same block as indexed mode but with
            ' hex0(0, 2); only type "36" takes the group-ID path.
            If SAcmFirst Or SAcmInt Then
                datastr = str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & hex0(OBJECT_PWD, 8)
                dalvobex.Set_EpromHexBuf(hex0(0, 2))
            Else
                ' A database error set by the lookup ends the routine before any send, so the
                ' device is not marked "error".
                GroupID = PRO_GetGroupID(xdevice(FirstDevInd).DeviceNr, DbError)
                If DbError Then Exit Sub
                ' The group field is GroupID minus one, 4 characters wide; for example, GroupID 1
                ' gives hex0(0, 4).
                GroupFirstStr = hex0(GroupID - 1, 4)
                datastr = str0(ANLAGEN_NR, 6) & str0(xdevice(FirstDevInd).DeviceNr, 6) & GroupFirstStr & hex0(OBJECT_PWD, 8)
                dalvobex.Set_EpromHexBuf(hex0(2, 2))
            End If
        Else
            datastr = StringS(UCase("f"), 24)
            dalvobex.Set_EpromHexBuf(hex0(0, 2))
        End If
        ' devtyp is the type of the device at dIdx, which is the same entry as i.
        If Not Send_DomCom(xdevice(i).IP_Adresse, xdevice(i).IP_Port, devtyp, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, cmdstr, -1, 2, SendRecord, Exceptionstr) Then
            xdevice(i).DeviceTypDesc = "error"
            Exit Sub
        Else
            pbProgdev.Value = pbProgdev.Value + 1
        End If

        cmdstr = "M8³"
        dalvobex.Set_EpromAddr(12, -1)
        dalvobex.Set_EpromHexBuf(datastr)
        If Not Send_DomCom(xdevice(i).IP_Adresse, xdevice(i).IP_Port, devtyp, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, cmdstr, -1, 2, SendRecord, Exceptionstr) Then
            xdevice(i).DeviceTypDesc = "error"
            Exit Sub
        Else
            pbProgdev.Value = pbProgdev.Value + 1
        End If
        If DoWriteDevDesc Then
            ' The description row is found by device number together with Eingang = -123.
            WriteDevDesc = WhereDeviceNr(xdevice(FirstDevInd).DeviceNr) & " and Eingang=-123"
            DevDesc = "Beschreibung"

            If SAcmFirst Then
                DevDesc = Get_Field("domtronic.IO_Device_InputDesc", DevDesc, WriteDevDesc, DbError, False)
                If DbError Then Exit Sub
                ' "3E" expects a 6-character value written at address 3. Any other length,
                ' including an empty result, is replaced by the fixed default.
                If Len(DevDesc) <> 6 Then DevDesc = "001732"

                dalvobex.Set_EpromAddr(3, -1)
                dalvobex.Set_EpromHexBuf((DevDesc))
            Else
                DevDesc = Get_Field("domtronic.IO_Device_InputDesc", DevDesc, WriteDevDesc, DbError, False)
                If DbError Then Exit Sub
                ' "3F" expects a 40-character value written at address 20, which is five repeats
                ' of the 8-character default pattern; other lengths fall back to that default.
                If Len(DevDesc) <> 40 Then
                    DevDesc = "0017320100173201001732010017320100173201"
                End If
                dalvobex.Set_EpromAddr(20, -1)
                dalvobex.Set_EpromHexBuf((DevDesc))
            End If
            cmdstr = "3³"
            ' This third command goes to FirstDevInd, and its failure marks that entry as "error".
            If Not Send_DomCom(xdevice(FirstDevInd).IP_Adresse, xdevice(FirstDevInd).IP_Port, devtyp, xdevice(FirstDevInd).DeviceSNr.Value, xdevice(FirstDevInd).DeviceDesc, cmdstr, -1, 2, SendRecord, Exceptionstr) Then
                xdevice(FirstDevInd).DeviceTypDesc = "error"
                Exit Sub
            Else
                pbProgdev.Value = pbProgdev.Value + 1
            End If
        End If
        Do While Not xTimer2(0, 2)
            DoEvents(True)
        Loop
    End Sub
    ''' <summary>
    ''' Writes system data to the device at index 1 only, and only when that device is of type "08"
    ''' or "09" and PDAVer is at least MAX_SPS_OEM_ACM. Otherwise it returns silently.
    ''' </summary>
    Public Sub Config_SYSDATA_PDA(ByVal dIdx As Integer, ByVal PDAVer As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar)
        Dim cmdstr As String
        Dim info1 As String
        Dim info2 As String
        Dim datastr As String
        Dim Exceptionstr As String
        Dim SendRecord As Boolean

        Dim devtyp As String
        If dIdx <> 1 Then Exit Sub
        ' Unlike the ACM routines, this one passes True for SendRecord.
        SendRecord = True
        devtyp = xdevice(1).DeviceTyp.Value
        Select Case devtyp
            Case "08", "09"
            Case Else
                Exit Sub
        End Select


        If PDAVer < MAX_SPS_OEM_ACM Then
            Exit Sub
        End If
        With xdevice(dIdx)

            info1 = LeserName(.DeviceNr, .LeserNr, .DeviceDesc, .DeviceTyp.Value) & vbCrLf
            info2 = LG(494) & " .........." 'Parameterübertragung
            lblProgdevInfo.Text = info1 & info2
            pbProgdev.Value = 0
            pbProgdev.Maximum = 1
            Call pause(100)
            Call xTimer2(800, 1)
            ' Every mode builds ANLAGEN_NR (6 wide) followed by OBJECT_PWD (8 wide); the modes
            ' differ only in the 2-character suffix, which is 1 for indexed, 2 for intelligent and
            ' 0 otherwise.
            If PRO_TRSMODE_INDIZIERT Then
                datastr = str0(ANLAGEN_NR, 6) & hex0(OBJECT_PWD, 8)
                datastr = datastr & hex0(1, 2)
            ElseIf PRO_TRSMODE_INTELLIGENT Then
                datastr = str0(ANLAGEN_NR, 6) & hex0(OBJECT_PWD, 8)
                datastr = datastr & hex0(2, 2)
            Else
                datastr = str0(ANLAGEN_NR, 6) & hex0(OBJECT_PWD, 8)
                datastr = datastr & hex0(0, 2)
            End If
            cmdstr = "O³"        '! EMX PDA, EMX5 PDA
            ' From version 44 up, the block goes to address MAX_SPS_OEM_ACM with
            ' BattDepassivParams4 appended; below 44 it goes to address 8 without that suffix.
            If PDAVer >= 44 Then
                dalvobex.Set_EpromAddr(MAX_SPS_OEM_ACM, -1)
                dalvobex.Set_EpromHexBuf((datastr & BattDepassivParams4))
            Else
                dalvobex.Set_EpromAddr(8, -1)
                dalvobex.Set_EpromHexBuf((datastr))
            End If
            ' Exceptionstr has no initial value in this routine, so it is cleared here before
            ' being handed to Send_DomCom.
            Exceptionstr = ""

            If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmdstr, -1, 2, SendRecord, Exceptionstr) Then
                xdevice(dIdx).DeviceTypDesc = "error"
                Exit Sub
            Else
                pbProgdev.Value = pbProgdev.Value + 1
            End If
            Do While Not xTimer2(0, 2)
                DoEvents(True)
            Loop
        End With

    End Sub
End Module
