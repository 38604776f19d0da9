' Keeps the master card of the locking system in step across the database, the card itself and
' handheld devices. The configured card lives in the variable configuration entry VC_C1 as 20
' characters: 2-character type, 8-character serial, 9-character card number, then "-". The Mifare
' variant lives in VC_C2 as 30 characters. Card records are rows of quadalin.Stamms with
' transponder type "F2", and devices point to them through Devices.DX_I5. Card and device traffic
' always sets the dalvobex EEPROM address and hex buffer first and then calls Send_DomCom. The
' globals SM_PrivateKey, ANLAGEN_NR and OBJECT_PWD are read and changed across these routines, so
' the order of calls matters.
Option Strict Off
Option Explicit On
Imports els5.AES128
Imports els5.MIFARE1
Module MASTERCARD1
    ''' <summary>
    ''' Builds a one-line display text from LG(523) and two Format2 results joined by a using2S
    ''' pattern. An empty card number is replaced by nine zeros, the same placeholder that
    ''' Set_ELSMasterCard_Database puts into VC_C1 when no number is given.
    ''' </summary>
    Function Hitag1_Description(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal CardInfo As String, ByVal KartenBez As String) As String
        If KartenBez = "" Then KartenBez = StringS("0", 9)
        Hitag1_Description = LG(523) & " " & using2S("<# '#'>", Format2("Hitag 1", CardInfo), Format2(tTyp2 & "." & tSNr8, KartenBez))
    End Function

    ''' <summary>
    ''' Finds the "F2" record for the scanned serial, or creates one, and then opens it in the stamm
    ''' editor. Returns True once Edit_Stamm has been called. It returns False when a new record has
    ''' to be created but the VC_C1 read reports busy, the insert fails or the key update fails.
    ''' </summary>
    Public Function InsertOrShowMasterCard(ByVal tSNr8 As String, _
                                           ByVal KartenNrHR As String, _
                                           ByVal MandantNr As Integer) As Boolean

        Dim stammNr As Integer
        Dim FN_ok As Boolean
        Dim tTyp2 As String
        Dim tTyp4 As String
        Dim tSNr10 As String
        Dim StammTyp As String
        Dim Name As String
        Dim Vorname As String
        Dim TypText As String
        Dim CardName As String
        Dim StammMandantNr As Integer

        ' Masterkarte = 255
        '
        InsertOrShowMasterCard = False
        '
        tTyp2 = "F2"
        ' Get_StammInfo and Insert_Stamm_Dummy receive the AddHk forms of type and serial.
        ' CardName and the descriptions are built from the raw two- and eight-character values.
        tTyp4 = AddHk(tTyp2)
        tSNr10 = AddHk(tSNr8)
        ' This value is passed to Get_StammInfo and Insert_Stamm_Dummy. It is also compared with
        ' the type of the stamm form that may already be open.
        StammTyp = "00"
        '
        TypText = ""
        Name = ""
        Vorname = ""
        '
        'umstellung auf "Hitag", weil zufällige UIDs verwendet werden.
        FN_ok = Get_StammInfo("", tTyp4, tSNr10, stammNr, StammTyp, TypText, Name, False, StammMandantNr)
        '
        If FN_ok Then
            '
            CardName = tTyp2 & "." & tSNr8
            '
            CardName = Get_KartenName50(stammNr)
            '
            If stammF_loaded Then
                ' An editor form that is already loaded for a different stamm type is unloaded, so
                ' that Edit_Stamm below opens it again with this card's type.
                If stamm.StammTyp.Value <> StammTyp Then
                    stammF.Unload()
                End If
            End If
            '
            Call DatbaseMigartionAfterFirstMasterCardIsInserted()
            ' The migration runs before the editor opens. When this is the only "F2" row, devices
            ' that hold a key but have no assignment are linked to it first. ZuoDeviceNr is then
            ' reset to 0 on the freshly loaded stamm.
            Call Edit_Stamm(stammNr, StammTyp, True)
            stamm.ZuoDeviceNr = 0
            '
            InsertOrShowMasterCard = True
            '
        Else
            '
            ' Masterkarte nicht gefunden
            ' --------------------------
            ' Konfiguration aktuell
            '
            Dim LastCardInfo As String
            Dim IsBusy As Boolean
            '
            LastCardInfo = Read_VarConfig("VC_C1", IsBusy)
            ' A busy configuration read leaves the function with False before anything is
            ' inserted.
            If IsBusy Then Exit Function
            '
            Dim CardInfo As String
            Dim DummyTyp As String

            ' Takes characters 3 to 10 of VC_C1, which is the serial of the configured card, for
            ' comparison with tSNr8 below.
            CardInfo = Mid(LastCardInfo, 3, 8)
            DummyTyp = MASTER_CARD
            CardName = ""
            'umstellung auf "Hitag", weil zufällige UIDs verwendet werden.
            If Insert_Stamm_Dummy(255, StammTyp, tTyp4, tSNr10, DummyTyp, CardName, "", "", "", KartenNrHR, bediener, MandantNr, stammNr, True) Then
                '
                ' Masterkarte wurde richtig in die Datenbank eingefügt, evtl Formulardarstellung vornehmen
                '
                els5F.CheckMasterCardMenuEntryVisible()
                '
                ' Sicherstellen, daß als Private Key der Standardkey eingetragen wird (wg. Migration)
                ' ----------------------------------------------------------------------------------
                Dim TspPrivateKey As String
                Dim QueryStr As String
                '
                If CardInfo = tSNr8 Then
                    ' Both branches derive the key as the Encrypt64 form of the current
                    ' SM_PrivateKey. It is written into ST_C3 of the new row only when the scanned
                    ' serial differs from the serial stored in VC_C1.
                    TspPrivateKey = Encrypt64(SM_PrivateKey)
                Else
                    TspPrivateKey = Encrypt64(SM_PrivateKey)
                    QueryStr = "update quadalin.Stamms set ST_C3=" & AddHk(TspPrivateKey) & " where StammNr=" & stammNr
                    ' If this update fails, the function returns False and skips the migration and
                    ' the editor.
                    If Not SQL_ExecUpdateStatement("quadalin.Stamms", "", "", QueryStr, 0, IsBusy) Then Exit Function
                End If
                '
                Call DatbaseMigartionAfterFirstMasterCardIsInserted()
                '
                Call Edit_Stamm(stammNr, StammTyp, True)
                stamm.ZuoDeviceNr = 0
                '
                InsertOrShowMasterCard = True
                '
            End If
        End If
        '
    End Function

    ''' <summary>
    ''' Called by CheckAndUpdateMastercardDevice with values read back from a handheld. It makes
    ''' sure an "F2" row exists for the serial and links the device to it. A new row gets the given
    ''' PrivateKey in ST_C3 exactly as passed, without Encrypt64. An existing row keeps its key.
    ''' Returns True only when the final DX_I5 update succeeds.
    ''' </summary>
    Public Function InsertAndAssignMasterCard(ByVal tSNr8 As String, _
                                              ByVal KartenNrHR As String, _
                                              ByVal Desc As String, _
                                              ByVal PrivateKey As String, _
                                              ByVal DeviceNr As Integer, _
                                              ByVal DevicePublicKey As String, _
                                              ByVal DeviceCpuId As String) As Boolean

        Dim stammNr As Integer
        Dim FN_ok As Boolean
        Dim tTyp2 As String
        Dim tTyp4 As String
        Dim tSNr10 As String
        Dim StammTyp As String
        Dim StammMandantNr As Integer
        '
        Dim TypText As String
        Dim Name As String
        Dim Vorname As String
        '
        Dim QueryStr As String
        Dim IsBusy As Boolean
        '
        InsertAndAssignMasterCard = False
        '
        tTyp2 = "F2"
        tTyp4 = AddHk(tTyp2)
        tSNr10 = AddHk(tSNr8)
        StammTyp = "00"
        '
        TypText = ""
        Name = ""
        Vorname = ""
        '
        'umstellung auf "Hitag", weil zufällige UIDs verwendet werden.
        FN_ok = Get_StammInfo("", tTyp4, tSNr10, stammNr, StammTyp, TypText, Name, False, StammMandantNr)
        '
        If FN_ok Then
            '
            Dim CardName As String
            CardName = tTyp2 & "." & tSNr8
            '
            CardName = Get_KartenName50(stammNr)
            '
        Else
            '
            ' Masterkarte nicht gefunden und muss angelegt werden
            ' Konfiguration aktuell
            '
            Dim mandantNumber As Integer = mandant.MandantNr
            ' An empty description falls back to MASTER_CARD. The description is then passed as
            ' the dummy type to Insert_Stamm_Dummy. The client number comes from the global
            ' mandant, not from a parameter.
            If Desc = "" Then Desc = MASTER_CARD
            Dim DummyTyp As String = Desc
            Dim CardName As String = ""

            If Not Insert_Stamm_Dummy(255, StammTyp, tTyp4, tSNr10, DummyTyp, CardName, "", "", "", KartenNrHR, bediener, mandantNumber, stammNr, True) Then
                Exit Function
            End If
            ' Sicherstellen, daß als Private Key der Standardkey eingetragen wird (wg. Migration in der ELS mobile)
            ' und damit eine Übernahme des Masterkarten Objekt am PDA zur Vereinfachung akzeptiert werden kann.
            ' ----------------------------------------------------------------------------------
            QueryStr = "update quadalin.Stamms set ST_C3=" & AddHk(PrivateKey) & " where StammNr=" & stammNr
            ' Only newly inserted rows get this update. A failure returns False before the device
            ' is touched.
            If Not SQL_ExecUpdateStatement("quadalin.Stamms", "", "", QueryStr, 0, IsBusy) Then Exit Function
        End If
        ' 
        ' Generell der Masterkarte bzw. dem Private Key immer das Gerät zuordnen.
        ' --------
        '
        If DeviceCpuId <> "ÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿÿ" Then
            '
            Dim DeviceSharedKey As String = domcom5e.Create_SharedFromPublicAndPrivateKey(DevicePublicKey, PrivateKey)
            '
            If Not UpdateX_DeviceFeldX(DeviceNr, "DX_C1", DeviceCpuId & DeviceSharedKey, False) Then Rollback() : Exit Function
        End If
        '
        QueryStr = "update quadalin.Devices set DX_I5=" & CStr(stammNr) & " where DeviceNr=" & CStr(DeviceNr)
        ' Both paths reach this point. Unless the CPU id equals the fixed 24-character sentinel
        ' string, DX_C1 first receives the CPU id followed by the shared key derived from the
        ' device public key and PrivateKey, and Rollback is called if that write fails. The device
        ' is then linked to the card through DX_I5, which Get_Device_MasterCard_Data and
        ' Get_MasterCard_DeviceCount read.
        If SQL_ExecUpdateStatement("quadalin.Devices", "", "", QueryStr, 0, IsBusy) Then
            InsertAndAssignMasterCard = True
        End If
    End Function
    ''' <summary>
    ''' Records a Hitag master card in VC_C1. An empty config gets the new record and sets
    ''' CardWritten. An equal stored record sets CardFound. A different stored card is left
    ''' unchanged and no flag is set. The flags are only ever set to True here, so callers must
    ''' clear them first.
    ''' </summary>
    Public Sub Set_ELSMasterCard_Database(ByVal tTyp2 As String, _
                                          ByVal tSNr8 As String, _
                                          ByVal KartenBez As String, _
                                          ByRef CardFound As Boolean, _
                                          ByRef CardWritten As Boolean, _
                                          ByRef CardReplaced As Boolean)

        '
        Dim KartenInfo As String
        '
        If KartenBez.Length <> 9 Then KartenBez = StringS("0", 9)
        ' Example: "F2" & "0123ABCD" & "000000000" & "-" gives 2 + 8 + 9 + 1 = 20 characters. A
        ' card number that is not 9 characters long becomes nine zeros. A serial that is not 8
        ' characters long yields some other length and makes the routine return without doing
        ' anything.
        KartenInfo = tTyp2 & tSNr8 & KartenBez & "-"
        '
        If KartenInfo.Length <> 20 Then Exit Sub ' Error 2007
        '
        ' 1 -> Daten in Database
        ' ----------------------
        ' Konfiguration aktuell
        '
        Dim LastCardInfo As String
        Dim IsBusy As Boolean
        '
        LastCardInfo = Read_VarConfig("VC_C1", IsBusy)
        If IsBusy Then Exit Sub ' Error
        ' Only an empty configuration is written. The stored value is the AddHk form of the
        ' 20-character record.
        If LastCardInfo = "" Then '
            LastCardInfo = AddHk(KartenInfo)
            If Write_VarConfig("VC_C1", LastCardInfo) Then
                CardWritten = True
            End If
            Exit Sub
        End If
        ' A record that differs from the stored one ends the routine without any change.
        If LastCardInfo = KartenInfo Then
            CardFound = True
            Exit Sub
        End If
        '
        Exit Sub
    End Sub
    ''' <summary>
    ''' The same logic for Mifare cards in VC_C2, with a 14-character serial and a 14-character card
    ''' number: 2 + 14 + 14 = 30 characters. Unlike the Hitag version, a different stored card leads
    ''' to a Yes/No question. Only Yes followed by a successful write replaces the entry and sets
    ''' CardReplaced.
    ''' </summary>
    Public Sub Set_MifareMasterCard_Database(ByVal tTyp2 As String, _
                                          ByVal tSNr14 As String, _
                                          ByVal KartenBez As String, _
                                          ByRef CardFound As Boolean, _
                                          ByRef CardWritten As Boolean, _
                                          ByRef CardReplaced As Boolean)

        '
        Dim KartenInfo As String
        Dim CardName As String
        Dim NewCardName As String
        '
        If KartenBez.Length <> 14 Then KartenBez = StringS("0", 14)
        KartenInfo = tTyp2 & tSNr14 & KartenBez
        '
        If KartenInfo.Length <> 30 Then Exit Sub ' Error 2007
        '
        ' 1 -> Daten in Database
        ' ----------------------
        ' Konfiguration aktuell
        '
        Dim LastCardInfo As String
        Dim IsBusy As Boolean
        '
        LastCardInfo = Read_VarConfig("VC_C2", IsBusy)
        If IsBusy Then Exit Sub ' Error
        If LastCardInfo = "" Then '
            LastCardInfo = AddHk(KartenInfo)
            If Write_VarConfig("VC_C2", LastCardInfo) Then
                CardWritten = True
            End If
            Exit Sub
        End If
        If LastCardInfo = KartenInfo Then
            CardFound = True
            Exit Sub
        End If
        '
        CardName = Format2(Mid(LastCardInfo, 1, 2) & "." & Mid(LastCardInfo, 3, 14), Mid(LastCardInfo, 17))
        NewCardName = Format2(tTyp2 & "." & tSNr14, KartenBez)
        '
        '   Eine neue Masterkarte %1 wurde eingelesen.%r
        '   Soll diese anstelle der alten Masterkarte %2 verwendet werden?
        '
        If MsgBox1(using2S(LG(1827), CardName, NewCardName), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            '
            LastCardInfo = AddHk(KartenInfo)
            If Write_VarConfig("VC_C2", LastCardInfo) Then
                CardReplaced = True
            End If
            '
        End If
        '
    End Sub
    ''' <summary>
    ''' Reports a master card only when the selected entry (VC_C1, or VC_C2 with CheckMifare) has
    ''' exactly the expected length of 20 or 30 and does not start with the type "FE". On a read
    ''' error it returns False, and the caller can tell the two cases apart through DbError.
    ''' </summary>
    Public Function MasterCardExists(ByRef DbError As Boolean, Optional ByVal CheckMifare As Boolean = False) As Boolean
        '
        Dim tStr As String
        '
        If CheckMifare Then
            '
            tStr = Read_VarConfig("VC_C2", DbError)
            If DbError Then
                MasterCardExists = False
            Else
                MasterCardExists = ((tStr <> "") AndAlso (tStr.Length = 30) AndAlso (Mid(tStr, 1, 2) <> "FE"))
            End If
        Else
            '
            tStr = Read_VarConfig("VC_C1", DbError)
            If DbError Then
                MasterCardExists = False
            Else
                MasterCardExists = ((tStr <> "") AndAlso (tStr.Length = 20) AndAlso (Mid(tStr, 1, 2) <> "FE"))
            End If
        End If
    End Function
    '
    Public Function Check_Default_MasterCard_Data() As Boolean
        '
        Dim tStr As String
        ' Returns True when VC_C1 holds no valid 20-character record. It also returns True when
        ' the "F2" row for the configured serial already has ST_C3, or after ST_C3 has been
        ' filled. A database error or a failed update leaves the result at False.
        Dim MC_SNr As String
        Dim MC_HRN As String
        Dim DbError As Boolean
        '
        tStr = Read_VarConfig("VC_C1", DbError)
        If DbError Then Exit Function
        '
        If (tStr = "") OrElse (tStr.Length <> 20) Then
            MC_SNr = ""
            MC_HRN = ""
            Check_Default_MasterCard_Data = True
            Exit Function
        Else
            MC_SNr = Mid(tStr, 3, 8)
            MC_HRN = Mid(tStr, 11, 9)
            ' A card number of nine zeros is replaced by "type.serial", for example "F2.0123ABCD",
            ' before the description lookup. The lookup result is not used here.
            If MC_HRN = StringS("0", 9) Then MC_HRN = Mid(tStr, 1, 2) & "." & Mid(tStr, 3, 8)
            Get_MasterCardDescription(MC_HRN)
        End If
        '
        Dim tabNam As String
        Dim whereStr As String
        Dim QueryStr As String
        Dim IsBusy As Boolean
        '
        tabNam = "quadalin.Stamms"
        whereStr = "where TransponderTyp=" & AddHk("F2") & " and TransponderSNr=" & AddHk(MC_SNr)
        tStr = Get_Field(tabNam, "ST_C3", whereStr, DbError)
        '
        If DbError Then Exit Function
        ' An empty ST_C3 is filled with the raw value of configuration entry C8, held here in the
        ' variable StammTyp. The same statement sets MandantNr to 1. The where clause matches type
        ' and serial, so every matching row is updated.
        If tStr = "" Then
            '
            Dim StammTyp As String
            '
            StammTyp = Read_VarConfig("C8", DbError)
            QueryStr = using2S("update # set ST_C3='#', MandantNr = 1 " & whereStr, tabNam, StammTyp)
            If Not SQL_ExecUpdateStatement("", "", "", QueryStr, 0, IsBusy, "") Then Exit Function
        End If
        '
        Check_Default_MasterCard_Data = True
        '
    End Function

    ''' <summary>
    ''' Looks up the card row whose ST_C3 equals the Encrypt64 form of the given key, which is the
    ''' form InsertOrShowMasterCard stores. On a database error the result is Nothing. Otherwise it
    ''' is whatever Get_Field returns, including when no row matches.
    ''' </summary>
    Public Function GetMasterCardIDForPrivateKey(ByVal mcPrivateKey As String) As String
        '
        Dim tstr As String
        Dim StammNr As String
        Dim DbError As Boolean
        '
        tstr = Encrypt64(mcPrivateKey)
        StammNr = Get_Field("quadalin.Stamms", "StammNr", "where ST_C3=" & AddHk(tstr), DbError)
        If DbError Then Exit Function
        '
        GetMasterCardIDForPrivateKey = StammNr
    End Function

    ''' <summary>
    ''' Matches on both serial and type. Set_Hitag1Card_MasterData uses a non-empty result to detect
    ''' that the scanned card already has a record.
    ''' </summary>
    Public Function GetMasterCardIDForTypAndUid(ByVal typ As String, ByVal uid As String) As String
        '
        Dim StammNr As String
        Dim DbError As Boolean
        '
        StammNr = Get_Field("quadalin.Stamms", "StammNr", "where TransponderSNr=" & AddHk(uid) & " and TransponderTyp =" & AddHk(typ), DbError)
        If DbError Then Exit Function
        '
        GetMasterCardIDForTypAndUid = StammNr
    End Function

    ''' <summary>
    ''' Matches on KartenNr, the card number. If several rows share that number, the choice of row
    ''' is left to Get_Field.
    ''' </summary>
    Public Function GetMasterCardIDForHRNumber(ByVal hrNumber As String) As String
        '
        Dim StammNr As String
        Dim DbError As Boolean
        '
        StammNr = Get_Field("quadalin.Stamms", "StammNr", "where KartenNr=" & AddHk(hrNumber), DbError)
        If DbError Then Exit Function
        '
        GetMasterCardIDForHRNumber = StammNr
    End Function

    ''' <summary>
    ''' stammNr is inserted into the SQL text without quotes, so it must be a plain number string.
    ''' </summary>
    Public Function GetMasterHRNumberForCardID(ByVal stammNr As String) As String
        '
        Dim hrNumber As String
        Dim DbError As Boolean
        '
        hrNumber = Get_Field("quadalin.Stamms", "KartenNr", "where StammNr=" & stammNr, DbError)
        If DbError Then Exit Function
        '
        GetMasterHRNumberForCardID = hrNumber
    End Function

    ''' <summary>
    ''' Returns the Name column of the row with this card number, or Nothing on a database error.
    ''' </summary>
    Public Function GetMasterCardDescriptionForHRNumber(ByVal hrNumber As String) As String
        '
        Dim Desc As String
        Dim DbError As Boolean
        '
        Desc = Get_Field("quadalin.Stamms", "Name", "where KartenNr=" & AddHk(hrNumber), DbError)
        If DbError Then Exit Function
        '
        GetMasterCardDescriptionForHRNumber = Desc
    End Function

    ''' <summary>
    ''' Fills the outputs in two steps. Defaults come from VC_C1 and the matching "F2" row. The
    ''' device's DX_I5 then decides: empty means not assigned and the defaults stay; the same stamm
    ''' number keeps the defaults; a different number loads that card's data. Returns False only on
    ''' database errors. When VC_C1 is invalid, StammNr is not written and keeps the caller's value,
    ''' such as -1.
    ''' </summary>
    Public Function Get_Device_MasterCard_Data(ByVal DeviceNr As Integer, _
                                               ByRef MID_SNr As String, _
                                               ByRef KartenBez As String, _
                                               ByRef MID_Desc As String, _
                                               ByRef StammNr As Integer, _
                                               ByRef IsAssigned As Boolean) As Boolean

        Dim tstr As String
        Dim DbError As Boolean
        Dim tabNam As String
        Dim whereStr As String
        Dim DeviceMCStammNr As String
        Dim RecsCount As Integer
        Dim hasNext As Boolean
        Dim stammAbgel As Boolean
        '
        tstr = Read_VarConfig("VC_C1", DbError)
        If DbError Then Exit Function
        '
        If (tstr = "") OrElse (tstr.Length <> 20) Then
            MID_SNr = ""
            KartenBez = ""
            MID_Desc = ""
        Else
            MID_SNr = Mid(tstr, 3, 8)
            KartenBez = Mid(tstr, 11, 9)
            If KartenBez = StringS("0", 9) Then KartenBez = Mid(tstr, 1, 2) & "." & Mid(tstr, 3, 8)
            ' For an empty card number the description is looked up with "type.serial", the same
            ' substitution Check_Default_MasterCard_Data makes.
            MID_Desc = Get_MasterCardDescription(KartenBez)
            '
            tabNam = "quadalin.Stamms"
            whereStr = "where TransponderTyp=" & AddHk("F2") & " and TransponderSNr=" & AddHk(MID_SNr)
            tstr = Get_Field(tabNam, "StammNr", whereStr, DbError)
            If DbError Then Exit Function
            ' Check_Default_MasterCard_Data then fills ST_C3 of the configured card if it is
            ' empty. Its result is ignored.
            StammNr = valI(tstr)
            '
            Check_Default_MasterCard_Data()
            '
        End If
        '
        tabNam = "quadalin.Devices"
        whereStr = "where DeviceNr=" & DeviceNr
        DeviceMCStammNr = Get_Field(tabNam, "DX_I5", whereStr, DbError)
        '
        If DbError Then Exit Function
        If DeviceMCStammNr = "" Then
            IsAssigned = False
            Get_Device_MasterCard_Data = True
            Exit Function
        End If
        '
        IsAssigned = True
        ' Compares the stamm numbers as text, for example DX_I5 "42" against CStr(42).
        If DeviceMCStammNr = CStr(StammNr) Then
            Get_Device_MasterCard_Data = True
            Exit Function
        End If
        '
        Dim DeviceMCStammNr_Int As Integer = valI(DeviceMCStammNr)
        Dim columns As String = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname"
        whereStr = "where StammNr=" & DeviceMCStammNr_Int
        ' The array is read 1-based. Row 1, columns 1 to 5 follow the order of the columns list.
        Dim rows(1, 5) As String
        If Not ReadXRowsXFields("quadalin.Stamms", columns, whereStr, "", 5, 1, rows, 100, RecsCount, hasNext) Then Exit Function
        ' DX_I5 points at a stamm number that has no row. The assignment is cleared, and the
        ' outputs keep the VC_C1 defaults. stammAbgel is passed where other calls pass the busy
        ' flag.
        If RecsCount = 0 Then
            whereStr = "where DeviceNr=" & DeviceNr
            Dim QueryStr As String = "update quadalin.Devices set DX_I5=null " & whereStr
            If Not SQL_ExecUpdateStatement("quadalin.Devices", "", "", QueryStr, 0, stammAbgel, "") Then Exit Function
            Get_Device_MasterCard_Data = True
            Exit Function
        End If
        '
        Dim typ As String = rows(1, 1)
        Dim uid As String = rows(1, 2)
        Dim hrNr As String = rows(1, 3)
        Dim surNam As String = rows(1, 4)
        Dim forNam As String = rows(1, 5)
        '
        If uid = "" OrElse uid.Length <> 8 OrElse typ <> "F2" Then
            Get_Device_MasterCard_Data = True
            Exit Function
        End If
        '
        MID_SNr = uid
        KartenBez = hrNr
        MID_Desc = NameVorname(surNam, forNam)
        StammNr = DeviceMCStammNr_Int
        '
        Get_Device_MasterCard_Data = True
    End Function

    ''' <summary>
    ''' A block read must return exactly 32 characters. "&lt;NODATA&gt;" and any other wrong answer
    ''' each produce a different exclamation message built with LG, and the result is False, which
    ''' callers treat as abort.
    ''' </summary>
    Private Function Check_Trsp_BlockData32(ByVal retinfo As String) As Boolean
        '
        If (retinfo.Length <> 32) Then
            Dim msgStr As String
            If retinfo = "<NODATA>" Then
                msgStr = LG(1387)
            Else
                msgStr = using1S(LG(1586), retinfo)
            End If
            Call MsgBox1(msgStr, MsgBoxStyle.Exclamation)
            Check_Trsp_BlockData32 = False
        Else
            Check_Trsp_BlockData32 = True
        End If
        '
    End Function

    ''' <summary>
    ''' Builds a message listing what blocks a master card replacement and returns True only when
    ''' the message stays empty. count1 counts stamm rows with ST_T1 set and is only evaluated in
    ''' intelligent mode; otherwise it stays 0. count2 counts devices of the listed types that have
    ''' a DX_C1 value.
    ''' </summary>
    Private Function Check_ReplaceMasterCardOk(ByVal ObjectIDIsDifferent As Boolean, _
                                               ByVal ObjectID As String, _
                                               ByVal ObjectPWD As String, _
                                               ByRef msg As String, _
                                               ByRef DbError As Boolean) As Boolean

        Dim count1 As Integer
        Dim count2 As Integer
        Dim whereStr As String
        '
        If PRO_TRSMODE_INTELLIGENT Then
            whereStr = "where not (ST_T1 is null)"
            count1 = Get_Count("quadalin.Stamms", whereStr, 0, DbError)
            If DbError Then Exit Function
        End If
        '
        whereStr = using1S("where DeviceTyp in (#)", "'26','2E','2F','48','28'" & "," & AddHk("2D"))
        whereStr = whereStr & " and not (DX_C1 is null)"
        '
        count2 = Get_Count("quadalin.Devices", whereStr, 0, DbError)
        If DbError Then Exit Function
        '
        msg = ""
        If count1 > 0 Then
            msg = msg & "-> "
            If count1 = 1 Then
                msg = msg & LG(1850)
            Else
                msg = msg & using1I(LG(1851), count1)
            End If
        End If
        If count2 > 0 Then
            ' Each found condition starts with "-> ". The two count parts are separated by a line
            ' break. The password checks below are appended without one.
            If msg <> "" Then msg = msg & vbCrLf
            msg = msg & "-> "
            If count2 = 1 Then
                msg = msg & LG(1852)
            Else
                msg = msg & using1I(LG(1853), count2)
            End If
        End If
        '
        If valHexStrI(ObjectPWD) = 0 Then
            ' A zero object password only matters in intelligent mode when ObjectID does not start
            ' with "009". A non-zero password only matters outside intelligent mode.
            If PRO_TRSMODE_INTELLIGENT AndAlso Mid(ObjectID, 1, 3) <> "009" Then msg = msg & "-> " & using1S(LG(1854), MASTER_CARD)
        Else
            If Not PRO_TRSMODE_INTELLIGENT Then msg = msg & "-> " & using1S(LG(1855), MASTER_CARD)
        End If
        '
        If msg = "" Then
            Check_ReplaceMasterCardOk = True
        Else
            Check_ReplaceMasterCardOk = False
        End If
        '
    End Function

    ''' <summary>
    ''' Reads block 9 of a Hitag 1 card and decides whether to accept the card as it is, rewrite it,
    ''' or adopt its values. Blank cards and mismatching content lead to the prompt at funcExit2,
    ''' which writes blocks 9 to 13. A card that matches fully only updates VC_C1. funcExit3 adopts
    ''' the key, password or plant number from the card when PWD_Diff is set. Returns True only when
    ''' the end is reached; every failure jumps to funcEnd.
    ''' </summary>
    Public Function Set_Hitag1Card_MasterData(ByVal IsAcmMFReader As Boolean, _
                                              ByVal DeviceTyp As String, _
                                              ByVal DeviceSNr As String, _
                                              ByVal DeviceDesc As String, _
                                              ByVal tTyp2 As String, _
                                              ByVal tSNr8 As String, _
                                              ByVal KartenBez As String) As Boolean

        Dim aes As AES128
        Dim ETT_Nr_Old As String
        Dim ETT_Nr_New As String
        Dim AnlagenNrOld As String
        Dim ObjectPwdOld As String
        Dim MC01_Info As String
        Dim ProKey As String
        Dim MC_PublicKey As String
        Dim dummy As String
        Dim retinfo As String = ""
        Dim answer As String
        Dim cmdStr As String

        Dim msg As String
        Dim DbError As Boolean
        Dim tstr As String
        Dim oldBadge_SNr As String
        Dim oldBadge_Pwd As String = ""
        Dim oldBadge_CM As String = ""
        Dim oldBadge_PKey As String = ""
        Dim checkBlock As Boolean = False
        Dim PWD_Diff As Boolean = False
        Dim ObjID_Diff As Boolean = False
        Dim CardFound As Boolean
        Dim CardWritten As Boolean
        Dim CardReplaced As Boolean
        Dim cnt As Integer
        '
        tstr = Read_VarConfig("VC_C1", DbError)
        If DbError Then GoTo funcEnd
        If tstr = "" Then
            oldBadge_SNr = ""
        ElseIf Mid(tstr, 1, 2) = "FE" Then
            oldBadge_SNr = ""
        Else
            ' oldBadge_SNr holds the serial of the configured card. It stays empty when VC_C1 is
            ' empty or its type is "FE".
            oldBadge_SNr = Mid(tstr, 3, 8)
        End If
        '
        Dim hasOtherMcCard As Boolean = False
        hasOtherMcCard = GetMasterCardIDForTypAndUid("F2", tSNr8) <> ""
        '
        Dim MID_Desc As String = Hitag1_Description("F2", tSNr8, MASTER_CARD, KartenBez)

        aes = New AES128

        ' ProKey encrypts and decrypts every card block in this routine, both reads and writes.
        ProKey = aes.ProKey(False)

        ' Generierung standardmäßig Private-Key aus tSNr8
        Set_SM_PrivateKey_X("F2", tSNr8)

        ' Standardschlüssel für Masterkarte aufbauen
        MC_PublicKey = domcom5e.Create_PublicFromPrivateKey(SM_PrivateKey)

        ' Klartext der Objektdaten: ObjectID & Anlagen-Nr & ObjektPWD
        ETT_Nr_New = tSNr8 & str0(ANLAGEN_NR, 8) & hex0(OBJECT_PWD, 8) & "014711FF"

        ' Masterkarten-Daten auslesen und Option zur Programmierung anbieten:
        ' --------------------------------------------------------------------
        ' Bei IsAcmMFReader bzw. bei Typ2 (ITT2/ISRV2/ACM) kann die UserId0 (Block0) nicht gelesen werden, 
        ' da sie immer von der Firmware skip-immutable gesetzt wird. D.h. sie wird auf Lesebefehl virtualisiert.
        ' Somit kann mit dem Typ und der SerialNo auf der Antenne mit dem Standardschlüssel generiert werden.
        If (IsAcmMFReader) Then
            Hitag_Typ2_SerialNo14 = tTyp2 & tSNr8 & StringS("0", 6)
        End If
        '
        cmdStr = "L8"
        '
        dalvobex.Set_EpromAddr(0)
        ' cnt is the block number handed to Send_DomCom for command "L8", after EEPROM address 0
        ' has been set.
        cnt = 9
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
        If (IsAcmMFReader) Then
            ' This reader answers with 34 characters. The first two are dropped to leave the
            ' 32-character block that Check_Trsp_BlockData32 expects.
            If retinfo.Length = 34 Then
                tstr = Mid(retinfo, 3)
                retinfo = tstr
            End If
        End If
        If Not Check_Trsp_BlockData32(retinfo) Then GoTo funcEnd

        '
        Dim checkID As String = Mid(retinfo, 1, 8)
        '
        Select Case checkID
            ' These two patterns in the first 8 characters mark a blank card. Control falls out of
            ' the Select into funcExit2, and checkBlock makes the prompt say the card is
            ' unwritten.
            Case "55555555", "AAAAAAAA"
                ' neue, noch nicht initialisierte Karte
                checkBlock = True
                ' nur wenn noch keine Karte als Masterkarte in der Stammdatenverwaltung angelegt ist
                If (Get_MasterCardCount() = 0) Then
                    ' Private-Key aus variabler Konfiguration (C8) lesen
                    Dim pKey As String = Read_VarConfig("C8", DbError)
                    ' The key stored in C8 is used only when it is the 64-character Encrypt64
                    ' form. Otherwise a random key is made, and the public key is then derived
                    ' again from whichever key was chosen.
                    If (pKey <> "" AndAlso pKey.Length = 64) Then
                        Set_SM_PrivateKey_X(Decrypt64(pKey))
                    Else
                        Set_SM_PrivateKey_X(Create_Random64())
                    End If
                Else
                    ' falls schon mindestens eine Masterkarte existiert, wird ein neuer Private-Key erzeugt
                    Set_SM_PrivateKey_X(Create_Random64())
                End If
                ' Masterkarten-PublicKey setzen
                MC_PublicKey = domcom5e.Create_PublicFromPrivateKey(SM_PrivateKey)
                '
            Case Else
                ' Daten der Masterkarte entschlüsseln und aufschlüsseln
                '
                dummy = aes.Decrypt4_32(retinfo, ProKey)

                ' The decrypted block is split into the four 8-character fields described for
                ' ETT_Nr_New.
                ETT_Nr_Old = Mid(dummy, 1, 8)
                AnlagenNrOld = Mid(dummy, 9, 8)
                ObjectPwdOld = Mid(dummy, 17, 8)
                MC01_Info = Mid(dummy, 25, 8)
                ' Comparing the first 30 characters covers serial, plant number, password and the
                ' "0147" part of the info field. Only the trailing "11FF" is not compared.
                If Not Mid(dummy, 1, 30) = Mid(ETT_Nr_New, 1, 30) Then
                    ' Masterkarte ist nicht initialisiert
                    If Not Mid(MC01_Info, 1, 6) = "014711" Then
                        ' Info not starting with "014711" means the block does not have this
                        ' layout. The card goes to the rewrite prompt, with AnlagenNrOld shown as
                        ' decrypted.
                        retinfo = dummy
                        GoTo funcExit2
                    ElseIf Not AnlagenNrOld = str0(ANLAGEN_NR, 8) Then
                        ' Masterkarte enthält ein anderes Objekt
                        '
                        msg = Translate("Masterkarte eingelesen") & " : " & KartenBez & vbCrLf & vbCrLf
                        msg = msg & Translate("Hinweis") & " :" & vbCrLf
                        '
                        RemoveLeadingNulls(AnlagenNrOld)
                        ' A different plant number with the "009" prefix may be overwritten after
                        ' a Yes. Any other plant number is refused, and the routine ends with
                        ' False.
                        If Mid(AnlagenNrOld, 1, 3) = "009" Then
                            msg = msg & String.Format(Translate("Masterkarte ist bereits beschrieben (Anlagen-Nr.: {0})."), AnlagenNrOld)
                            msg = msg & vbCrLf & vbCrLf & Translate("Soll die Masterkarte mit den Objektdaten beschrieben werden?") & vbCrLf
                            '
                            If MsgBox1(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then GoTo funcEnd
                            '
                            ETT_Nr_New = tSNr8 & str0(ANLAGEN_NR, 8) & hex0(OBJECT_PWD, 8) & "014711FF"
                            ' Only block 9 is rewritten here, through "Z8" at EEPROM address &H10.
                            ' The public and private keys are checked afterwards against blocks 10
                            ' to 13.
                            answer = aes.Encrypt4_32(ETT_Nr_New, ProKey)
                            cmdStr = "Z8"
                            dalvobex.Set_EpromAddr(&H10)
                            dalvobex.Set_EpromHexBuf(answer)
                            '
                            cnt = 9
                            If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
                            '
                            ' Alle Parameter OK, Transponder wurde mit Masterdaten beschrieben
                            '
                            msg = Translate("Hinweis") & " :" & vbCrLf
                            msg = msg & Translate("Masterkarte wurde erfolgreich beschrieben.") & vbCrLf
                            msg = msg & vbCrLf & Translate("(Sind bereits Geräte mit dieser Masterkarte authentisiert, muss diese an den jeweiligen Geräten zur Übernahme der Objektdaten erneut vorgehalten werden." & vbCrLf & "Anschließend kann die ELS Software zur Programmierung verwendet werden.)") & vbCrLf
                            MsgBox1(msg, MsgBoxStyle.Information)
                            '
                        Else
                            ' Masterkarte von einem fremden System beschrieben
                            '
                            Dim registerStammForImportByTag As String
                            registerStammForImportByTag = ETT_Nr_Old
                            If (KartenBez.Length <> 0) Then
                                registerStammForImportByTag = KartenBez
                            End If
                            '
                            msg = Translate("Masterkarte eingelesen") & " : " & registerStammForImportByTag & vbCrLf & vbCrLf
                            msg = msg & Translate("Hinweis") & " :" & vbCrLf
                            msg = msg & String.Format(Translate("Systemfremde Masterkarte (Anlagen-Nr.: {0}) kann nicht übernommen werden."), AnlagenNrOld)
                            '
                            MsgBox1(msg, MsgBoxStyle.Exclamation)
                            '
                            GoTo funcEnd
                        End If
                        ' These flags make the code after funcExit3 adopt the private key found on
                        ' the card, and the plant number when oldBadge_Pwd has 8 characters.
                        ' oldBadge_Pwd holds the current ANLAGEN_NR in its 8-character form.
                        oldBadge_Pwd = str0(ANLAGEN_NR, 8)
                        PWD_Diff = True
                        ObjID_Diff = True
                    ElseIf oldBadge_SNr = "" Then
                        ' No card is configured yet. In intelligent mode the card's object
                        ' password is kept, so that funcExit3 can store it in I4.
                        If PRO_TRSMODE_INTELLIGENT Then
                            oldBadge_CM = ObjectPwdOld
                        End If
                        PWD_Diff = True
                    Else
                        ' The configured card, or a card that already has an "F2" record, goes
                        ' straight to the rewrite prompt. An unknown card gets its block 9
                        ' rewritten after a separate question.
                        If ETT_Nr_Old = oldBadge_SNr Then
                            retinfo = dummy
                            GoTo funcExit2
                        ElseIf hasOtherMcCard Then
                            retinfo = dummy
                            GoTo funcExit2
                        Else
                            PWD_Diff = True
                            msg = Translate("Masterkarte eingelesen") & " : " & KartenBez & vbCrLf & vbCrLf
                            msg = msg & Translate("Hinweis") & " :" & vbCrLf
                            msg = msg & String.Format(Translate("Masterkarte ist bereits beschrieben (Anlagen-Nr.: {0})."), AnlagenNrOld)
                            msg = msg & vbCrLf & vbCrLf & Translate("Soll die Masterkarte mit den Objektdaten beschrieben werden?") & vbCrLf
                            '
                            If MsgBox1(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then GoTo funcEnd
                            '
                            ETT_Nr_New = tSNr8 & str0(ANLAGEN_NR, 8) & hex0(OBJECT_PWD, 8) & "014711FF"
                            answer = aes.Encrypt4_32(ETT_Nr_New, ProKey)
                            cmdStr = "Z8"
                            dalvobex.Set_EpromAddr(&H10)
                            dalvobex.Set_EpromHexBuf(answer)
                            '
                            cnt = 9
                            If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
                            '
                            ' Alle Parameter OK, Transponder wurde mit Masterdaten beschrieben
                            '
                            msg = Translate("Hinweis") & " :" & vbCrLf
                            msg = msg & Translate("Masterkarte wurde erfolgreich beschrieben.") & vbCrLf
                            msg = msg & vbCrLf & Translate("(Sind bereits Geräte mit dieser Masterkarte authentisiert, muss diese an den jeweiligen Geräten zur Übernahme der Objektdaten erneut vorgehalten werden." & vbCrLf & "Anschließend kann die ELS Software zur Programmierung verwendet werden.)") & vbCrLf
                            '
                            MsgBox1(msg, MsgBoxStyle.Information)
                            '
                        End If
                    End If
                End If

                ' Masterkarten-Komplett-Daten auslesen: PublicKey
                cmdStr = "L8"
                '
                dalvobex.Set_EpromAddr(0)
                ' Blocks 10 and 11 are decrypted and joined into the 64-character public key. A
                ' mismatch sends the card to the full rewrite unless PWD_Diff already marks it for
                ' adoption.
                answer = ""
                For cnt = 10 To 11
                    If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
                    If (IsAcmMFReader) Then
                        If retinfo.Length = 34 Then
                            tstr = Mid(retinfo, 3)
                            retinfo = tstr
                        End If
                    End If
                    If Not Check_Trsp_BlockData32(retinfo) Then GoTo funcEnd
                    dummy = aes.Decrypt4_32(retinfo, ProKey)
                    answer = answer & dummy
                Next
                '
                If answer <> MC_PublicKey AndAlso Not PWD_Diff Then
                    retinfo = dummy
                    GoTo funcExit2
                End If
                '
                ' Masterkarten-Komplett-Daten auslesen: PrivateKey
                answer = ""
                ' Blocks 12 and 13 hold the private key. With PWD_Diff set, a differing key is
                ' kept in oldBadge_PKey for adoption and is not treated as a reason to rewrite.
                For cnt = 12 To 13
                    If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
                    If (IsAcmMFReader) Then
                        If retinfo.Length = 34 Then
                            tstr = Mid(retinfo, 3)
                            retinfo = tstr
                        End If
                    End If
                    If Not Check_Trsp_BlockData32(retinfo) Then GoTo funcEnd
                    dummy = aes.Decrypt4_32(retinfo, ProKey)
                    answer = answer & dummy
                Next
                '
                If answer <> SM_PrivateKey Then
                    If (PWD_Diff) Then
                        oldBadge_PKey = answer
                    Else
                        retinfo = dummy
                        GoTo funcExit2
                    End If
                End If
                '
                msg = Translate("Masterkarte eingelesen") & " : " & KartenBez & vbCrLf & vbCrLf
                msg = msg & Translate("Hinweis") & " :" & vbCrLf
                msg = msg & Translate("Masterkarte ist mit den vollständigen Objektdaten beschrieben.") & vbCrLf
                ' The card already carries the complete data. VC_C1 is updated and the block
                ' writes at funcExit2 are skipped.
                Set_ELSMasterCard_Database(tTyp2, tSNr8, KartenBez, CardFound, CardWritten, CardReplaced)

                MsgBox1(msg, MsgBoxStyle.Information)

                GoTo funcExit3
        End Select
        '
funcExit2:
        '
        msg = Translate("Masterkarte eingelesen") & " : " & KartenBez & vbCrLf & vbCrLf
        msg = msg & Translate("Hinweis") & " :" & vbCrLf
        If checkBlock Then
            msg = msg & Translate("Masterkarte wurde noch nicht beschrieben.") & vbCrLf
        Else
            msg = msg & String.Format(Translate("Masterkarte ist bereits beschrieben (Anlagen-Nr.: {0})."), AnlagenNrOld)
        End If
        msg = msg & vbCrLf & Translate("Soll die Masterkarte mit den Objektdaten beschrieben werden?") & vbCrLf
        '
        If MsgBox1(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then GoTo funcEnd
        '
        ' Objektdaten, PublicKey und PrivateKey auf die Masterkarte schreiben
        answer = aes.Encrypt4_32(ETT_Nr_New, ProKey)
        ' EEPROM address &H10 is set once. For each block the hex buffer is replaced and "Z8" is
        ' sent with the block number: 9 object data, 10 and 11 the public key halves (characters
        ' 1–32 and 33 onward), 12 and 13 the private key halves. A failed send aborts, and blocks
        ' written before it stay written.
        cmdStr = "Z8"
        dalvobex.Set_EpromAddr(&H10)
        dalvobex.Set_EpromHexBuf(answer)
        cnt = 9
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
        answer = aes.Encrypt4_32(Mid(MC_PublicKey, 1, 32), ProKey)
        dalvobex.Set_EpromHexBuf(answer)
        cnt = 10
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
        answer = aes.Encrypt4_32(Mid(MC_PublicKey, 33), ProKey)
        dalvobex.Set_EpromHexBuf(answer)
        cnt = 11
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
        answer = aes.Encrypt4_32(Mid(SM_PrivateKey, 1, 32), ProKey)
        dalvobex.Set_EpromHexBuf(answer)
        cnt = 12
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
        answer = aes.Encrypt4_32(Mid(SM_PrivateKey, 33), ProKey)
        dalvobex.Set_EpromHexBuf(answer)
        cnt = 13
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, cmdStr, cnt, 2, True, retinfo) Then GoTo funcEnd
        '
        Set_ELSMasterCard_Database(tTyp2, tSNr8, KartenBez, CardFound, CardWritten, CardReplaced)
        '
        msg = Translate("Hinweis") & " :" & vbCrLf
        msg = msg & Translate("Masterkarte wurde erfolgreich beschrieben.") & vbCrLf
        msg = msg & vbCrLf & Translate("(Sind bereits Geräte mit dieser Masterkarte authentisiert, muss diese an den jeweiligen Geräten zur Übernahme der Objektdaten erneut vorgehalten werden." & vbCrLf & "Anschließend kann die ELS Software zur Programmierung verwendet werden.)") & vbCrLf
        '
        MsgBox1(msg, MsgBoxStyle.Information)
        '
funcExit3:
        '
        If PWD_Diff Then
            ' Private Key der Masterkarte übernehmen
            If (oldBadge_PKey.Length = 64) Then
                ' The card's 64-character private key becomes the system key. It is stored
                ' Encrypt64-encoded in C8 and also set in SM_PrivateKey.
                tstr = Encrypt64(oldBadge_PKey)
                If Not Write_VarConfig("C8", AddHk(tstr)) Then GoTo funcEnd
                SM_PrivateKey = oldBadge_PKey
            End If
            '
            ' Objektpasswort der Masterkarte übernehmen
            If (oldBadge_CM.Length = 8) Then
                ' The 8-character hex password from the card is stored as its integer value in I4
                ' and in OBJECT_PWD.
                tstr = CStr(valHexStrI(oldBadge_CM))
                If Not Write_VarConfig("I4", AddHk(tstr)) Then GoTo funcEnd
                OBJECT_PWD = valHexStrI(oldBadge_CM)
            End If
            '
            ' neue Anlagen-Nr speichern
            If ObjID_Diff AndAlso oldBadge_Pwd.Length = 8 Then
                ' The previous plant number is kept in ANLAGEN_NR_ALT. If the newly computed
                ' ANLAGEN_NR equals it, ANLAGEN_NR_ALT is reset to 0.
                tstr = CStr(valHexStrI(oldBadge_Pwd))
                If Not Write_VarConfig("I3", AddHk(tstr)) Then GoTo funcEnd
                ANLAGEN_NR_ALT = ANLAGEN_NR
                ANLAGEN_NR = valI(hex0(valI(tstr), 8))
                If ANLAGEN_NR = ANLAGEN_NR_ALT Then ANLAGEN_NR_ALT = 0
            End If
        End If
        '
        Set_Hitag1Card_MasterData = True
        '
funcEnd:
        ' Every exit, successful or not, passes through here and releases the AES128 instance.
        aes = Nothing
    End Function
    '
    Public Sub Set_SM_PrivateKey_X(ByVal tTyp2 As String, ByVal tSNr8 As String)
        ' Private Key der Masterkarte aus der Datenbank übernehmen, falls vorhanden

        Dim tstr As String
        ' This overload takes the key from the card's ST_C3 and decrypts it. A database error or a
        ' value that is not 64 characters leaves SM_PrivateKey unchanged.
        Dim DbError As Boolean
        tstr = Get_Field("quadalin.Stamms", "ST_C3", "where TransponderTyp=" & AddHk(tTyp2) & " and TransponderSNr=" & AddHk(tSNr8), DbError)
        If Not DbError Then
            If tstr <> "" AndAlso tstr.Length = 64 Then
                SM_PrivateKey = Decrypt64(tstr)
            End If
        End If
    End Sub
    '
    Public Sub Set_SM_PrivateKey_X(ByVal newPrivateKey As String)
        '
        SM_PrivateKey = newPrivateKey
        '
    End Sub
    '
    Private Function HexStringToHexAscii(ByVal s As String) As String
        ' Turns each character into its two-digit hex character code. For example "0A" becomes
        ' "3041" (48 is hex 30, 65 is hex 41), so the result is twice as long as the input.
        Dim len As Integer, cnt As Integer
        Dim tstr As String
        len = s.Length
        tstr = ""
        For cnt = 1 To len
            tstr = tstr & hex0(Asc(Mid(s, cnt, 1)), 2)
        Next
        HexStringToHexAscii = tstr
    End Function
    '
    Public Sub PDA_MasterCardProg(ByRef hdev As DeviceType, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByVal TaggedDevices As Integer, ByRef DbError As Boolean)
        '
        Dim DevTypOK As Boolean
        ' Sends master card data for the tagged devices to a handheld of type "08" or "09" whose
        ' ProgFlag is at least 55. Each distinct card is sent once with "5*" at address &HCA, and
        ' each device gets a "6*" record at address &H41 that refers to its card by index. The
        ' progress bar moves one step per programmed device, and the routine ends by waiting for
        ' the timer started at the beginning.
        Dim retinfo As String = ""
        Dim ix As Integer
        Dim j As Integer
        Dim answer As String
        Dim tstr As String
        Dim mc_sid(63) As Byte
        Dim mc_id() As String
        Dim mc_sid2 As String
        Dim mc_sn As String
        Dim mc_desc As String
        Dim mc_hrn As String
        Dim mc_ppw As String
        Dim mc_spw As String
        Dim mcpk As String
        Dim hr As String
        Dim KartenBez As String
        Dim StammNr As Integer
        Dim IsAssigned As Boolean
        Dim tabNam As String
        Dim whereStr As String
        Dim cmdStr As String
        Dim devi As DeviceType
        '
        DevTypOK = True
        '
        Select Case hdev.DeviceTyp.Value
            Case "08", "09"
                If hdev.ProgFlag < 55 Then Exit Sub
            Case Else
                Exit Sub
        End Select
        '
        tstr = "<" & hdev.DeviceDesc & ">" & vbCrLf
        answer = LG(1890) & " .........." & vbCrLf
        answer = answer & LG(611)
        lblProgdevInfo.Text = tstr & answer
        pbProgdev.Value = 0
        DoEvents(False)
        '
        ReDim mc_id(TaggedDevices - 1)
        ' All 64 bytes start at 255. Bytes 0 to 11 are overwritten for each device, and bytes 12
        ' to 63 keep 255.
        For ix = 0 To 63
            mc_sid(ix) = 255
        Next
        '
        pbProgdev.Value = 0
        pbProgdev.Maximum = MaxI(1, TaggedDevices)
        ' Started here and polled with xTimer2(0, 2) at the end until it reports True.
        xTimer2(800, 1)
        '
        Dim mc_cnt_max As Integer
        '
        mc_cnt_max = -1
        '
        For ix = 1 To TaggedDevices
            ' xdevice is read 1-based. The device index sent in "6*" is ix - 1.
            devi = xdevice(ix)
            Select Case devi.DeviceTyp2.Value
                Case "26", "48", "28", "29"
                    mc_sn = ""
                    KartenBez = ""
                    mc_desc = ""
                    StammNr = -1
                    IsAssigned = False
                    ' Any failure marks the handheld's DeviceTypDesc as "error" and stops the
                    ' whole routine.
                    If Not Get_Device_MasterCard_Data(devi.DeviceNr, mc_sn, KartenBez, mc_desc, StammNr, IsAssigned) Then
                        hdev.DeviceTypDesc = "error"
                        Exit Sub
                    End If
                    '
                    If mc_sn = "" Then
                        Dim cardinfo As String
                        cardinfo = Read_VarConfig("VC_C1", DbError)
                        ' A device without card data reads the configured card from VC_C1 and
                        ' resolves its stamm number, then leaves the routine. Devices after it are
                        ' not processed.
                        If DbError OrElse cardinfo = "" OrElse cardinfo.Length Mod 20 <> 0 Then Exit Sub
                        mc_sn = Mid(cardinfo, 3, 8)
                        KartenBez = Mid(cardinfo, 11, 9)
                        tabNam = "StammNr"
                        whereStr = "where TransponderTyp='F2' and TransponderSNr=" & AddHk(mc_sn) & " and KartenNr=" & AddHk(KartenBez)
                        StammNr = Integer.Parse(Get_Field("quadalin.Stamms", tabNam, whereStr, DbError))
                        Exit Sub
                    End If
                    '
                    Dim mcKnown As Boolean = False
                    ' j ends up as the index of a card that was already sent, or of the card added
                    ' below, and it is written into byte 0 of the device record.
                    For j = 0 To mc_cnt_max
                        If mc_id(j) = mc_sn Then
                            mcKnown = True
                            Exit For
                        End If
                    Next

                    If Not mcKnown Then
                        ' The card number is made exactly 9 characters long by cutting or padding
                        ' with "-". For example "HR12" becomes "HR12-----".
                        If (KartenBez.Length > 9) Then
                            hr = Mid(KartenBez, 1, 9)
                        ElseIf (KartenBez.Length < 9) Then
                            hr = KartenBez
                            While hr.Length < 9
                                hr = hr & "-"
                            End While
                        Else
                            hr = KartenBez
                        End If
                        '
                        mc_hrn = MIFARE1.ByteArrayToHexAscii(MIFARE1.StringToByteArray(hr), False)
                        '
                        tabNam = "ST_C3"
                        whereStr = STAMM1.WhereStammNr(StammNr)
                        mcpk = Get_Field("quadalin.Stamms", tabNam, whereStr, DbError)
                        If DbError Then
                            hdev.DeviceTypDesc = "error"
                            Exit Sub
                        End If
                        '
                        If mcpk.Length <> 64 Then Continue For
                        mcpk = Decrypt64(mcpk)
                        mc_ppw = domcom5e.Create_PublicFromPrivateKey(mcpk)

                        ' The description is cut or padded with null characters to exactly 40
                        ' characters.
                        If (mc_desc.Length > 40) Then
                            mc_desc = Mid(mc_desc, 1, 40)
                        End If
                        Do Until mc_desc.Length >= 40
                            mc_desc = mc_desc & vbNullChar
                        Loop
                        mc_spw = MIFARE1.ByteArrayToHexAscii(MIFARE1.StringToByteArray(mc_desc), False)
                        mc_cnt_max = mc_cnt_max + 1
                        mc_id(mc_cnt_max) = mc_sn
                        j = mc_cnt_max
                        '
                        mc_sid2 = hex0(mc_cnt_max, 2) & HexStringToHexAscii(mc_sn) & mc_hrn & mc_spw
                        mc_sid2 = mc_sid2 & HexStringToHexAscii(str0(ANLAGEN_NR, 8)) & HexStringToHexAscii(hex0(OBJECT_PWD, 8))
                        mc_sid2 = mc_sid2 & HexStringToHexAscii(mcpk) & HexStringToHexAscii(mc_ppw)
                        '
                        ' Send an "skc1-master-init ..."
                        '
                        cmdStr = "5*"
                        dalvobex.Set_EpromAddr(&HCA)
                        dalvobex.Set_EpromHexBuf(mc_sid2)
                        '
                        If Not Send_DomCom(hdev.IP_Adresse, CStr(hdev.IP_Port), hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, cmdStr, -1, 2, DevTypOK, retinfo) Then
                            hdev.DeviceTypDesc = "error"
                            Exit Sub
                        End If
                    End If
                    '
                    mc_sid(0) = CByte(j And 255)
                    If LINE1.Get_BuzzerActive(devi.DeviceNr, DbError) Then
                        mc_sid(1) = 1
                    Else
                        mc_sid(1) = 0
                    End If
                    mc_sid(2) = 0
                    mc_sid(3) = 0
                    mc_sid(4) = 0
                    mc_sid(5) = 0
                    mc_sid(6) = 0
                    mc_sid(7) = 0
                    mc_sid(8) = 0
                    mc_sid(9) = 0
                    mc_sid(10) = 0
                    mc_sid(11) = 0
                    mc_sid2 = hex0(ix - 1, 2) & MIFARE1.ByteArrayToHexAscii(mc_sid, False)
                    '
                    ' Send an "skc1-master-hits ..."
                    '
                    cmdStr = "6*"
                    dalvobex.Set_EpromAddr(&H41)
                    dalvobex.Set_EpromHexBuf(mc_sid2)
                    '
                    If Not Send_DomCom(hdev.IP_Adresse, CStr(hdev.IP_Port), hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, cmdStr, -1, 2, DevTypOK, retinfo) Then
                        hdev.DeviceTypDesc = "error"
                        Exit Sub
                    End If
                    '
                    pbProgdev.Value = pbProgdev.Value + 1
            End Select
        Next ix
        '
        ' Wait for time to elapse
        '
        If pbProgdev.Value = 0 Then pbProgdev.Value = 1
        ' The progress bar is set to at least 1 before the wait. DoEvents keeps the form
        ' responsive while the timer runs out.
        Do Until xTimer2(0, 2)
            DoEvents(True)
        Loop
        '
    End Sub
    '
    Public Function GetDefaultMasterCardHRNumber() As String
        '
        Dim tstr As String
        Dim DbError As Boolean
        '
        tstr = Read_VarConfig("VC_C1", DbError)
        If DbError Then Exit Function
        If tstr = "" Then Exit Function
        If tstr.Length <> 20 Then Exit Function
        ' Returns characters 11 to 19 of VC_C1, the card number. It returns Nothing when the read
        ' fails or the entry is not exactly 20 characters.
        GetDefaultMasterCardHRNumber = Mid(tstr, 11, 9)
        '
    End Function
    '
    Public Function CheckAndUpdateMastercardDevice(ByVal PDA_DeviceNr As Integer, _
                                                   ByVal DeviceNr As Integer, _
                                                   ByVal DeviceTyp As String, _
                                                   ByVal DeviceSNr As String, _
                                                   ByVal DeviceDesc As String, _
                                                   ByRef MC_ConfigChanged As Boolean, _
                                                   ByRef DbError As Boolean, _
                                                   ByRef OtherError As Boolean, _
                                                   Optional ByVal CheckOnly As Boolean = False) As Boolean
        '
        Dim DeviceCount As Integer
        ' Talks to the first tagged device of the PDA in three steps. "8*" at address 5 returns
        ' the progflag, device name and public key. "6*" at address 1 returns the buzzer setting,
        ' which is saved. "5*" returns the 404-character card record that PDA_MasterCardProg
        ' builds. The card from the device is then compared with the assignment stored in the
        ' database, and the device is linked or the user is asked.
        Dim TaggedDeviceExists As Boolean
        Dim isCpcDevice As Boolean
        Dim tskDev As New DeviceType
        tskDev.Initialize()
        Dim rst As String
        Dim dspStr As String
        Dim retinfo As String = ""
        Dim progflag As Integer
        Dim pcPubKey As String
        Dim msg As String

        MC_ConfigChanged = False
        ' 
        ' Liest Daten vom Gerät ein und überprüft diese im Master Konfiguationsbereich
        '
        Call Get_TaggedDevices(PDA_DeviceNr, DeviceCount, TaggedDeviceExists, isCpcDevice, DbError)
        If DbError Then Exit Function
        If DeviceCount = 0 Then Exit Function ' dh. Task stammt nicht von einem PDA-IP Handheld
        If Not TaggedDeviceExists Then Exit Function ' dh. Task stammt nicht von einem PDA-IP Handheld
        '
        tskDev = xdevice(1)
        '
        ' lesen Gerate web-grunddaten
        dspStr = DeviceTyp & DeviceSNr
        dalvobex.Set_EpromAddr(5)
        dalvobex.Set_EpromHexBuf(dspStr)
        rst = "8*"
        If Not Send_DomCom(tskDev.IP_Adresse, CStr(tskDev.IP_Port), tskDev.DeviceTyp.Value, tskDev.DeviceSNr.Value, tskDev.DeviceDesc, rst, -1, 2, TaggedDeviceExists, retinfo) Then
            OtherError = True
            Exit Function
        End If
        If retinfo.Length <> 178 Then
            OtherError = True
            Exit Function
        End If
        ' Daten der Rückantwort parsen
        'Pos Len Bedeutung
        '1	2	Progflag
        '3	48	Devicename
        '51	128	PublicKey
        Dim ssnrto As String = retinfo.Substring(0, 2)
        ' Expected layout: 2 + 48 + 128 = 178 characters. Each hex pair is turned back into one
        ' character, so SN_Raw gets 24 characters and pcPubKey gets 64.
        progflag = valHexStrI(ssnrto)
        Dim ssnrtc As String = retinfo.Substring(2, 48)
        Dim i As Integer
        Dim j As Integer
        Dim SN_Raw As String = ""
        For i = 1 To ssnrtc.Length Step 2
            j = Convert.ToInt32(Mid(ssnrtc, i, 2), 16)
            SN_Raw = SN_Raw & Char.ConvertFromUtf32(j)
        Next i
        '
        ' publicKey
        ssnrtc = retinfo.Substring(50, 128)
        pcPubKey = ""
        For i = 1 To ssnrtc.Length Step 2
            j = Convert.ToInt32(Mid(ssnrtc, i, 2), 16)
            pcPubKey = pcPubKey & Char.ConvertFromUtf32(j)
        Next i
        '
        ' lesen Gerate web-progflag
        dspStr = hex0(progflag, 2)
        dalvobex.Set_EpromAddr(1)
        dalvobex.Set_EpromHexBuf(dspStr)
        rst = "6*"
        If Not Send_DomCom(tskDev.IP_Adresse, CStr(tskDev.IP_Port), tskDev.DeviceTyp.Value, tskDev.DeviceSNr.Value, tskDev.DeviceDesc, rst, -1, 2, TaggedDeviceExists, retinfo) Then
            OtherError = True
            Exit Function
        End If
        If retinfo.Length <> 130 Then
            OtherError = True
            Exit Function
        End If
        Dim dspPtr As Integer
        dspPtr = 1
        ' The second answer must be 130 characters. Characters 5–6 equal to "01" turn the buzzer
        ' flag on. Characters 3–4 become the single byte sent with "5*".
        progflag = valHexStrB(Mid(retinfo, dspPtr, 2))
        dspPtr = dspPtr + 2
        Dim enableFlag As Boolean
        enableFlag = (Mid(retinfo, 5, 2) = "01")
        Call Set_BuzzerActive(DeviceNr, enableFlag, DbError)
        '
        dspStr = hex0(valHexStrI(Mid(Mid(retinfo, dspPtr, 128), 1, 2)), 2)
        dalvobex.Set_EpromAddr(1)
        dalvobex.Set_EpromHexBuf(dspStr)
        rst = "5*"
        If Not Send_DomCom(tskDev.IP_Adresse, CStr(tskDev.IP_Port), tskDev.DeviceTyp.Value, tskDev.DeviceSNr.Value, tskDev.DeviceDesc, rst, -1, 2, TaggedDeviceExists, retinfo) Then
            OtherError = True
            Exit Function
        End If
        If retinfo.Length <> 404 Then
            OtherError = True
            Exit Function
        End If
        '
        dspPtr = 1
        Dim startcnt As Integer
        startcnt = valHexStrB(Mid(retinfo, dspPtr, 2))
        dspPtr = dspPtr + 2
        '
        Dim mc_SerNo As String
        Dim mc_ApplNo As String
        Dim mc_desc As String
        Dim mc_ppw As String
        Dim mc_dbDesc As String
        '
        mc_SerNo = Hex2AsciiStr(Mid(retinfo, dspPtr, 16))
        dspPtr = dspPtr + 16
        mc_ApplNo = Hex2AsciiStr(Mid(retinfo, dspPtr, 18))
        dspPtr = dspPtr + 18
        mc_desc = Hex2AsciiStr(Mid(retinfo, dspPtr, 80))
        dspPtr = dspPtr + 80
        ' Anlagen-Nr und Objektpasswort werden nicht gebraucht
        Call Hex2AsciiStr(Mid(retinfo, dspPtr, 16))
        dspPtr = dspPtr + 16
        Call Hex2AsciiStr(Mid(retinfo, dspPtr, 16))
        dspPtr = dspPtr + 16
        mc_ppw = Hex2AsciiStr(Mid(retinfo, dspPtr, 128))
        dspPtr = dspPtr + 128
        ' PublicKey der Masterkarte wird nicht gebraucht
        Call Hex2AsciiStr(Mid(retinfo, dspPtr, 128))
        dspPtr = dspPtr + 128
        '
        mc_dbDesc = Get_MasterCardDescription(mc_ApplNo)
        '
        ' Konfigurierte Masterkarte einlesen: ------------------
        '
        Dim MID_SNr As String
        Dim MID_KartenBez As String
        Dim MID_Desc As String
        Dim StammNr As Integer
        Dim IsAssigned As Boolean

        MID_SNr = ""
        MID_KartenBez = ""
        MID_Desc = ""
        StammNr = -1
        IsAssigned = False
        '
        If Not Get_Device_MasterCard_Data(DeviceNr, MID_SNr, MID_KartenBez, MID_Desc, StammNr, IsAssigned) Then
            OtherError = True
            Exit Function
        End If
        '
        If mc_SerNo = "00000000" OrElse mc_SerNo = "FFFFFFFF" Then
            CheckAndUpdateMastercardDevice = False
            Exit Function
        End If

        If Not CheckOnly Then
            ' The same serial as the assignment: a missing or wrong shared key leads to a new
            ' assignment, and an existing one is reported as a failed initialisation. A different
            ' serial is taken over without asking when at most one "F2" row exists; otherwise only
            ' after the user answers Yes.
            If (mc_SerNo = MID_SNr) Then
                Dim SharedKey As String = domcom5e.Create_SharedFromPublicAndPrivateKey(pcPubKey, mc_ppw)
                Dim KeyExist As Boolean = CheckSharedKeyExistOrWrong(DeviceNr, SharedKey)
                If Not KeyExist Then
                    If Not InsertAndAssignMasterCard(mc_SerNo, mc_ApplNo, mc_desc, mc_ppw, DeviceNr, pcPubKey, SN_Raw) Then CheckAndUpdateMastercardDevice = False : Exit Function
                Else
                    ' Gerät wurde nicht richtig initialisiert (power-fail)
                    CheckAndUpdateMastercardDevice = False
                    Exit Function
                End If
            Else
                If (Get_MasterCardCount() <= 1) Then
                    If Not InsertAndAssignMasterCard(mc_SerNo, mc_ApplNo, mc_desc, mc_ppw, DeviceNr, pcPubKey, SN_Raw) Then CheckAndUpdateMastercardDevice = False : Exit Function
                Else
                    msg = Translate("Die Masterkartenzuordnung zum Gerät stimmt nicht überein.!") & vbCrLf & vbCrLf
                    msg += String.Format(Translate("Zugeordnete Masterkarte in der ELS Software:"), {}) & vbCrLf
                    msg += String.Format("{0} ({1})", MID_KartenBez, MID_Desc) & vbCrLf
                    msg += String.Format(Translate("Zugeordnete Masterkarte in der ELS mobile Software:"), {}) & vbCrLf
                    msg += String.Format("{0} ({1})", mc_ApplNo, mc_dbDesc) & vbCrLf
                    msg += Translate("Soll die Masterkarte aus der ELSmobile Software übernommen werden?") & vbCrLf
                    If MsgBox1(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        If Not InsertAndAssignMasterCard(mc_SerNo, mc_ApplNo, mc_desc, mc_ppw, DeviceNr, pcPubKey, SN_Raw) Then CheckAndUpdateMastercardDevice = False : Exit Function
                    End If
                End If
            End If
        End If
        ' With CheckOnly the reads and checks still run, but nothing is assigned.
        CheckAndUpdateMastercardDevice = True
    End Function
    ''' <summary>
    ''' Counts all "F2" rows. The database error flag stays local, so a failure shows only in what
    ''' Get_Count returns.
    ''' </summary>
    Public Function Get_MasterCardCount() As Integer
        '
        Dim whereStr As String
        Dim DbError As Boolean

        whereStr = "where TransponderTyp=" & AddHk("F2")
        Get_MasterCardCount = Get_Count("quadalin.Stamms", whereStr, 0, DbError)
        '
    End Function
    ''' <summary>
    ''' Counts the devices of the listed types whose DX_I5 points at this stamm number, limited to
    ''' the selected client in the dealer version. Returns -1 on a database error.
    ''' </summary>
    Public Function Get_MasterCard_DeviceCount(ByVal StammNr As Integer, ByVal MID_HRNummer As String, ByRef DbError As Boolean) As Integer
        '
        Dim DeviceCount As Integer
        Dim whereStr As String
        '
        whereStr = "where (DX_I5=" & StammNr & ")"
        whereStr = whereStr & using1S(" and (DeviceTyp in (#))", "'26','2E','2F','48','28'")

        If HAENDLER_VERSION AndAlso mandant.MandantSelected Then
            whereStr = whereStr & " and " & mandant.MandantSelect2
        End If
        DeviceCount = Get_Count("quadalin.Devices", whereStr, 0, DbError)
        If DbError Then
            Get_MasterCard_DeviceCount = -1
            Exit Function
        End If
        Get_MasterCard_DeviceCount = DeviceCount
        '
    End Function
    Public Function Get_MasterCardDescription(ByVal HRNumber As String) As String
        '
        Dim fieldName As String
        Dim whereStr As String
        Dim dbError As Boolean
        '
        fieldName = "Name"
        ' Single quotes are doubled before the value goes into the SQL literal, for example "A'B"
        ' becomes 'A''B'.
        whereStr = "where KartenNr='" & Replace(HRNumber, "'", "''") & "'"
        Get_MasterCardDescription = Get_Field("quadalin.Stamms", fieldName, whereStr, dbError)
        '
    End Function

    ''' <summary>
    ''' Runs only when exactly one "F2" row exists. Substring(2, 8) needs at least 10 characters,
    ''' which the length check greater than 9 ensures. Devices of the listed types with DX_C1 longer
    ''' than 24 characters and DX_I5 null or 0 are linked to that card. The length function is
    ''' spelled LEN for MSSQL and Length otherwise.
    ''' </summary>
    Public Sub DatbaseMigartionAfterFirstMasterCardIsInserted()
        ' Datenmigration von MK Daten von V3.8, V4.4, V5.0 zu V5.x
        ' Geräten mit gesetztem Schlüssel, aber ohne Zuordnung, wird die einzige Masterkarte zugeordnet.

        Dim tStr As String
        Dim mc_ser As String
        Dim dbError As Boolean
        Dim tabNam As String
        Dim whereStr As String
        Dim QueryStr As String
        Dim StammNr As String

        mc_ser = "00000000"

        If Get_MasterCardCount() = 1 Then
            ' der Key der MK wird in C1 abgelegt
            tStr = Read_VarConfig("VC_C1", dbError)
            If Not dbError AndAlso (tStr.Length > 9) Then
                mc_ser = tStr.Substring(2, 8)
                '
                tabNam = "StammNr"
                whereStr = "where TransponderTyp=" & AddHk("F2") & " and TransponderSNr=" & AddHk(mc_ser)
                StammNr = Get_Field("quadalin.Stamms", tabNam, whereStr, dbError)
                '
                If Not dbError AndAlso StammNr <> "" Then
                    If USE_MSSQL Then
                        QueryStr = "update quadalin.Devices set DX_I5=" & StammNr & " where LEN(DX_C1) > 24 and DeviceTyp in ('48', '26', '2D', '2E', 'EF', '28', '29') and  (DX_I5 is null or DX_I5 = 0)"
                    Else
                        QueryStr = "update quadalin.Devices set DX_I5=" & StammNr & " where Length(DX_C1) > 24 and DeviceTyp in ('48', '26', '2D', '2E', 'EF', '28', '29') and  (DX_I5 is null or DX_I5 = 0)"
                    End If
                    SQL_ExecUpdateStatement("quadalin.Devices", "", "", QueryStr, 0, True)
                End If
                '
            End If
        End If
        '
    End Sub

    ''' <summary>
    ''' Applies only when VC_C1 ends in "000000000-". A KartenNr that is not 9 characters or is all
    ''' zeros becomes "000HR4711". Otherwise characters 4–5 are forced to "HR", for example
    ''' "123456789" becomes "123HR6789". VC_C1 is rewritten with its first 10 characters, the number
    ''' and "-" only after the Stamms update succeeds.
    ''' </summary>
    Public Sub DatbaseMigartionAfterFirstMasterCardIsInsertedCorrectHrNumber()
        ' Datenmigration von MK Daten von V3.8, V4.4, V5.0 zu V5.x
        ' Ist in C1 keine HR-Nummer der Masterkarte eingetragen, wird sie aus den Stammdaten
        ' ergänzt bzw. auf das HR-Format korrigiert.

        Dim tStr As String
        Dim mc_ser As String
        Dim dbError As Boolean
        Dim tabNam As String
        Dim whereStr As String
        Dim QueryStr As String
        Dim hrNumber As String

        mc_ser = "00000000"
        tStr = Read_VarConfig("VC_C1", dbError)
        If Not dbError AndAlso (tStr.Length > 9) Then
            mc_ser = tStr.Substring(2, 8)
            If tStr.EndsWith("000000000-") Then
                tabNam = "KartenNr"
                whereStr = "where TransponderTyp=" & AddHk("F2") & " and TransponderSNr=" & AddHk(mc_ser)
                hrNumber = Get_Field("quadalin.Stamms", tabNam, whereStr, dbError)
                If Not dbError Then
                    If hrNumber.Length <> 9 Then hrNumber = "000HR4711"
                    If hrNumber = "000000000" Then hrNumber = "000HR4711"
                    If hrNumber.Substring(3, 2) <> "HR" Then hrNumber = hrNumber.Substring(0, 3) & "HR" & hrNumber.Substring(5)
                    '
                    QueryStr = "update quadalin.Stamms set KartenNr='" & hrNumber & "' " & whereStr
                    If SQL_ExecUpdateStatement("quadalin.Stamms", "", "", QueryStr, 0, True) Then
                        Call Write_VarConfig("VC_C1", "'" & tStr.Substring(0, 10) & hrNumber & "-'")
                    End If
                End If
            End If
            '
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the column already exists, otherwise the result of the ALTER. If the table
    ''' has at least one row, the column is probed on its lowest StammNr. IgnoreRetOpenCursor is set
    ''' to -143 during the probe and reset to 0 on both outcomes. An empty table goes straight to
    ''' the ALTER.
    ''' </summary>
    Public Function DatbaseMigartionInsertColumExtensionParticipationIntoTableStamms() As Boolean
        Dim dbError As Boolean
        ' Überprüfung, ob die Spalte ExtensionParticipation bereits vorhanden ist.
        ' verwendet wird hierfür folgender sql-Befehl:
        '    "ALTER TABLE {0} ADD ExtensionParticipation INT Not NULL Default 1"


        Dim rows(1, 1) As String
        Dim RecsCount As Integer = 0
        Dim hasNext As Boolean = False

        ' Überprüfung db Version 
        If Not ReadXRowsXFields("quadalin.Stamms", "Min(StammNr)", "", "", 1, 1, rows, 100, RecsCount, hasNext) Then Return False

        ' leere db
        If Not rows(1, 1) = "" Then

            ' Prüfung, ob spalte bereits existiert, dann kann sie nicht angelegt werden und es erfolgt keine sql-Befehl um sie anzulegen. 
            DATABASE.IgnoreRetOpenCursor = -143
            If Not ReadXRowsXFields("quadalin.Stamms", "ExtensionParticipation", String.Format("where Stammnr={0}", rows(1, 1)), "", 1, 1, rows, -143, RecsCount, hasNext) Then
                DATABASE.IgnoreRetOpenCursor = 0
                Return False
            End If
            DATABASE.IgnoreRetOpenCursor = 0

            If RecsCount = 1 Then Return True
        End If

        Dim Querystr As String = String.Format("ALTER TABLE {0} ADD ExtensionParticipation INT Not NULL Default 1", "quadalin.Stamms")
        Return SQL_ExecSqlStatement(Querystr, -110, dbError)

    End Function
    ''' <summary>
    ''' The same check-then-alter sequence for the BuzzerActive column in Devices, probed on the
    ''' lowest DeviceNr.
    ''' </summary>
    Public Function DatbaseMigartionInsertColumEBuzzerActiveIntoTableDevice() As Boolean
        Dim dbError As Boolean
        ' Überprüfung, ob in Tabelle Devices die Spalte BuzzerActive vorhanden ist
        ' verwendet wird hierfür folgender sql-Befehl:
        '    "ALTER TABLE {0} ADD BuzzerActive INT Not NULL Default 0" 

        Dim rows(1, 1) As String
        Dim RecsCount As Integer = 0
        Dim hasNext As Boolean = False

        ' Überprüfung db Version 
        If Not ReadXRowsXFields("quadalin.Devices", "Min(DeviceNr)", "", "", 1, 1, rows, 100, RecsCount, hasNext) Then Return False

        ' leere db
        If Not rows(1, 1) = "" Then

            ' Prüfung, ob spalte bereits existiert, dann kann sie nicht angelegt werden und es erfolgt keine sql-Befehl um sie anzulegen. 
            DATABASE.IgnoreRetOpenCursor = -143
            If Not ReadXRowsXFields("quadalin.Devices", "BuzzerActive", String.Format("where DeviceNr={0}", rows(1, 1)), "", 1, 1, rows, -143, RecsCount, hasNext) Then
                DATABASE.IgnoreRetOpenCursor = 0
                Return False
            End If
            DATABASE.IgnoreRetOpenCursor = 0

            If RecsCount = 1 Then Return True
        End If

        Dim Querystr As String = String.Format("ALTER TABLE {0} ADD BuzzerActive INT Not NULL Default 0", "quadalin.Devices")
        Return SQL_ExecSqlStatement(Querystr, -110, dbError)

    End Function


    ''' <summary>
    ''' Inserts event 298 with its six language texts only if it is missing. It returns True when
    ''' the row already exists or the insert succeeds.
    ''' </summary>
    Public Function DatbaseMigartionInsertEventCodesITTIntoTableEreignis_Nummern() As Boolean
        Dim rows(1, 1) As String
        Dim recsCount As Integer
        Dim resultmore As Boolean
        Dim Querystr As String
        Dim dbError As Boolean
        '
        If Not ReadXRowsXFields("quadalin.Ereignis_Nummern", "Beschreibung_1", "where EreignisNr=298", "", 1, 1, rows, 100, recsCount, resultmore) Then Return False
        '
        ' existiert Eintrag bereits, dann überspringen
        If recsCount = 1 Then Return True
        '
        Querystr = "insert into quadalin.Ereignis_Nummern"
        Querystr = Querystr & " values (298,'Fehler beim beschreiben des Transponders (ELS ITT/ISRV)','Error writing the transponder (ELS ITT/ISRV)','Fout bij het schrijven van de transponder (ELS ITT/ISRV)',"
        Querystr = Querystr & "'Erreur d écriture du transpondeur (ELS ITT/ISRV)','Error al escribir el transpondedor (ELS ITT/ISRV)','Errore di scrittura del transponder (ELS ITT/ISRV)',null,null,"
        Querystr = Querystr & "1,3,now(*),'quadalin')"
        If Not SQL_ExecInsertStatement("Ereignis_Nummern", "", "", Querystr, 0, dbError, "") Then Return False
        '
        Return True
        '
    End Function
    ''' <summary>
    ''' Every "F2" row except the configured card gets an HR-format KartenNr. A 9-character number
    ''' gets "HR" at characters 4–5. Any other length becomes "000HR" plus the row counter as four
    ''' hex digits, for example the third row gives "000HR0003". At most 100 rows are read, and the
    ''' first failed update stops the routine.
    ''' </summary>
    Public Sub DatbaseMigartionAfterMasterCardIsInsertedCorrectHrNumber()
        ' Datenmigration von MK Daten von V3.8, V5.0 zu V5.x
        ' Alle weiteren Masterkarten erhalten eine KartenNr im HR-Format.

        Dim tStr As String
        Dim mc_ser As String
        Dim dbError As Boolean
        Dim QueryStr As String
        Dim recsCount As Integer
        Dim hasNext As Boolean

        mc_ser = "00000000"
        tStr = Read_VarConfig("VC_C1", dbError)
        If Not dbError AndAlso (tStr.Length > 9) Then
            mc_ser = tStr.Substring(2, 8)
            Dim rows(100, 3) As String
            If (ReadXRowsXFields("quadalin.Stamms", "StammNr, TransponderSNr, KartenNr", " where TransponderTyp='F2'", "", 3, 100, rows, 100, recsCount, hasNext)) Then
                For lnr As Integer = 1 To recsCount
                    Dim hrNumber As String = rows(lnr, 3)
                    Dim sns As String = rows(lnr, 2)
                    Dim stammNr As String = rows(lnr, 1)

                    If (sns <> mc_ser) Then
                        If hrNumber.Length = 9 Then
                            If (hrNumber.Substring(3, 2) <> "HR") Then
                                hrNumber = hrNumber.Substring(0, 3) & "HR" & hrNumber.Substring(5)
                            End If
                        Else
                            hrNumber = String.Format("000HR{0}", hex0(lnr, 4))
                        End If
                        ' HR-Nummer vollständig setzen
                        QueryStr = "update quadalin.Stamms set KartenNr='" & hrNumber & "' " & String.Format(" where StammNr={0}", stammNr)
                        If Not SQL_ExecUpdateStatement("quadalin.Stamms", "", "", QueryStr, 0, True) Then Exit Sub
                    End If
                Next lnr
            End If
        End If
    End Sub

    Public Sub DatbaseMigartionACMITTMaxTransponder()
        ' ACM und ITT Geräte hatten nach Umstellung der Mifare-Implementierung fälschlicherweise den festen Wert
        ' von 300 Transpondern als Grenzwert bekommen. Max_Transponder wird daher auf 3000 gesetzt.

        Dim sqlExecString As String = "update quadalin.Devices set Max_Transponder=3000 where DeviceTyp in ('2E', '2F') and Max_Transponder=300"
        ' Commit runs only after a successful update. A failed update returns without committing.
        Try
            If Not SQL_ExecUpdateStatement("quadalin.Devices", "", "", sqlExecString, 0, True) Then Exit Sub
            Commit()
        Catch ex As Exception
            ' Auch wenn kein Kommit gemacht wird, darf in der Hauptfunktion kein Fehler gemeldet werden
        End Try
    End Sub

End Module
