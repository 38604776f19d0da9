' Reads and writes the quadalin tables of an ELS database over one ODBC connection (OdbcConELS)
' and turns each person record (Stamm) into encrypted programming data for an intelligent
' transponder. Check_NextStammNr drives the work in steps chosen by the StammNr it is given and
' hands back. It connects, loads licence and configuration through Get_ELS_Config, pages through
' quadalin.Stamms four rows at a time, calls Build_TrsProgData for each transponder that needs it
' and writes changed results back to ST_C7/ST_C8. Build_TrsProgData relies on PRO_TRSCONFIG and
' ANLAGEN_NR from Get_ELS_Config. It assigns handheld group IDs through PRO_CheckGroupIDs and
' PRO_AssignGroupID and splits a person's device rights into group and single slots with
' PRO_GetDeviceRechte. The els5Connected flag, changed only by the connect and disconnect methods,
' decides whether a method opens the connection first and whether it closes it afterwards.
Option Strict Off
Option Explicit On

Imports GenTrsData

Friend Class clsEls5DB

    ''' <summary>
    ''' Set only by els5_ConnectAsQuadalin and els5_DisconnectQuadalin.
    ''' </summary>
    Dim els5Connected As Boolean

    ''' <summary>
    ''' Every query and update in this class goes through this one connection object;
    ''' els5_ConnectAsQuadalin initialises and opens it, and els5_DisconnectQuadalin closes it.
    ''' </summary>
    Friend OdbcConELS As New clsOdbc

    ''' <summary>
    ''' Encrypts each 16-byte header or data block produced by DOMTransponder in Build_TrsProgData
    ''' before the block is written out as 32 hex characters.
    ''' </summary>
    Dim AES As New AES128

    ReadOnly Property ELS5_Connected() As Boolean
        Get
            Return els5Connected
        End Get
    End Property

    ''' <summary>
    ''' Looks up a device number by type and serial number; single quotes in both inputs are doubled
    ''' before they are placed in the SQL text. True only means the query raised no database error,
    ''' so the caller must still judge the value ODBC_Get_Result placed in DeviceNr.
    ''' </summary>
    Public Function Get_ELS_DeviceNr(ByVal DeviceTyp As String, ByVal DeviceSNr As String, _
                                    ByRef DeviceNr As Integer, ByRef DebugMsg As String) As Boolean
        Dim xfield As String = "DeviceNr"
        Dim xwhere As String = using2S("where (DeviceTyp='#') and (DeviceSerienNr='#')", Replace(DeviceTyp, "'", "''"), Replace(DeviceSNr, "'", "''"))

        Dim DbError As Boolean
        DeviceNr = OdbcConELS.ODBC_Get_Result("quadalin.Devices", xfield, xwhere, DbError, DebugMsg)
        If (DbError = False) Then
            Get_ELS_DeviceNr = True
        End If
    End Function

    ''' <summary>
    ''' Stores the device's FTagKalenderNr column in the FTagKalenderNr variable of the enclosing
    ''' scope rather than in a parameter; the Boolean result only reports that the query raised no
    ''' database error.
    ''' </summary>
    Public Function Get_ELS_Device_FTagKalenderNr(ByVal DeviceNr As Integer, ByRef DebugMsg As String) As Boolean
        Dim xfield As String = "FTagKalenderNr"
        Dim xwhere As String = WhereDeviceNr(DeviceNr)

        Dim DbError As Boolean
        FTagKalenderNr = OdbcConELS.ODBC_Get_Result("quadalin.Devices", xfield, xwhere, DbError, DebugMsg)
        If (DbError = False) Then
            Get_ELS_Device_FTagKalenderNr = True
        End If
    End Function

    ''' <summary>
    ''' Fills five 8-character SetValidTo entries for a device from the Beschreibung of its
    ''' input-description row with Eingang=-124. The caller's array needs at least indexes 0 to 4,
    ''' because both branches write all five.
    ''' </summary>
    Public Function Get_ELS_SetValidTo(ByVal DeviceNr As Integer, ByRef SetValidTo() As String, ByRef DebugMsg As String) As Boolean
        ' Used for all five entries whenever the stored description is not exactly 40 characters
        ' long.
        Dim Gueltige_bis As String = "00173201"

        Dim xfield As String = "Beschreibung"
        Dim xwhere As String = WhereDeviceNr(DeviceNr) & " and (Eingang=-124)"
        Dim DbError As Boolean
        Dim Records As Integer
        Dim sValue As String = OdbcConELS.ODBC_Get_Field("quadalin.IO_Device_InputDesc", xfield, xwhere, DbError, DebugMsg, False)
        If (DbError = False) Then
            If (sValue.Length <> 40) Then
                For i As Integer = 0 To 4
                    SetValidTo(i) = Gueltige_bis
                Next
            Else
                ' Records is reused here as the 1-based Mid start position: the pieces start at 1,
                ' 9, 17, 25 and 33, so a 40-character value splits into exactly five 8-character
                ' entries.
                Records = 1
                For i As Integer = 0 To 4
                    SetValidTo(i) = Mid(sValue, Records, 8)
                    Records = Records + 8
                Next
            End If
            ' True is set in both branches, so a description of the wrong length still counts as
            ' success as long as the query itself did not fail.
            Get_ELS_SetValidTo = True
        End If
    End Function

    ''' <summary>
    ''' Reads the time zone a person (StammNr) has on one device from quadalin.Device_Rechte.
    ''' ZeitzonenNr is only written when the query succeeds; on a database error it keeps the
    ''' caller's value and the function returns False.
    ''' </summary>
    Public Function Get_ELS_DeviceRechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                                        ByRef ZeitzonenNr As Integer, ByRef DebugMsg As String) As Boolean
        Dim xfield As String = "ZeitzonenNr"
        Dim xwhere As String = using2I("where (StammNr=#) and (DeviceNr=#)", StammNr, DeviceNr)

        Dim DbError As Boolean
        Dim sValue As String = OdbcConELS.ODBC_Get_Field("quadalin.Device_Rechte", xfield, xwhere, DbError, DebugMsg, False)
        If (DbError = False) Then
            ZeitzonenNr = valI(sValue)
            Get_ELS_DeviceRechte = True
        End If
    End Function

    ''' <summary>
    ''' The where clause compares TransponderTypSNr with type and serial joined without separator,
    ''' e.g. type '0C' and serial '1234ABCD' match '0C1234ABCD'. Any non-empty DeInitialisiert value
    ''' counts as blacklisted; a database error returns False and the message collected in debugMsg
    ''' is dropped.
    ''' </summary>
    Public Function Get_ELS_DeviceIsOnBlacklist(ByVal transponderTyp As String, ByVal TransponderSerialNumber As String) As Boolean
        Dim xField As String
        Dim xWhere As String
        Dim sValue As String
        Dim DbError As Boolean
        Dim debugMsg As String = ""
        xField = "DeInitialisiert"
        xWhere = String.Format("where TransponderTypSNr='{0}{1}'", Replace(transponderTyp, "'", "''"), Replace(TransponderSerialNumber, "'", "''"))
        sValue = OdbcConELS.ODBC_Get_Field("quadalin.stamm_blacklist", xField, xWhere, DbError, debugMsg, False)
        If DbError = False Then
            Get_ELS_DeviceIsOnBlacklist = (sValue <> "")
        End If
    End Function

    ''' <summary>
    ''' Copies the first data row of a Check_NextStammNr result into the shared StammData structure,
    ''' column by column in the order of the header comment below; only row 1 is ever read, whatever
    ''' the array size.
    ''' </summary>
    Private Sub Build_StammData(ByVal record(,) As String)
        ' ========================================================
        ' StammNr,StammTyp,TransponderSNr,KartenNr,
        '   Name,Vorname,Feld1,Feld2,Feld3,gesperrt,
        '   Gueltig_von,Gueltig_bis,LetzteAenderung_am,TransponderTyp,
        '   ST_S1,ST_S2,ST_T1,ST_T2,ST_S3,ST_C7,ST_C8,
        '   ExtensionParticipation
        ' KartenNr8: aus der KartenNr abgeleitet
        ' ========================================================

        Try
            ' A Nothing first cell means no row was read. The Try also turns an out-of-range index
            ' on a smaller array into a silent return, and in every early return StammData is left
            ' untouched.
            If (record(1, 1) Is Nothing) Then
                Return
            End If
            ' Length counts every element of the 2-D array; Check_NextStammNr passes a (4, 22)
            ' array, i.e. 5 x 23 = 115 elements, so this test only rejects much smaller arrays.
            If (record.Length < 44) Then
                Return
            End If
        Catch ex As Exception
            Return
        End Try

        With StammData
            ._01_StammNr = valI(record(1, 1))
            ._02_StammTyp = valI(record(1, 2))
            ._03_TransponderSNr = record(1, 3)
            ._04_KartenNr = record(1, 4)
            ._05_Name = record(1, 5)
            ._06_Vorname = record(1, 6)
            ._07_Feld1 = record(1, 7)
            ._08_Feld2 = record(1, 8)
            ._09_Feld3 = record(1, 9)
            ' Only the text '1' counts as locked; any other value, including an empty one, leaves
            ' the flag False.
            ._10_gesperrt = (record(1, 10) = "1")
            ._11_Gueltig_von = record(1, 11)
            ._12_Gueltig_bis = record(1, 12)
            ._13_LetzteAenderung_am = record(1, 13)
            ._14_TransponderTyp = record(1, 14)
            ._15_ST_S1 = record(1, 15)
            ._16_ST_S2 = record(1, 16)
            ._17_ST_T1 = record(1, 17)
            ._18_ST_T2 = record(1, 18)
            ._19_ST_S3 = record(1, 19)
            ._20_ST_C7 = record(1, 20)
            ._21_ST_C8 = record(1, 21)
            ._22_ST_ExtensionParticipation = record(1, 22)

            ' A 9-character card number becomes its 8-character form by replacing 'HR' with 'B',
            ' e.g. 'HR1234567' gives 'B1234567'; a card number of any other length yields eight
            ' zeros.
            If (._04_KartenNr.Length <> 9) Then
                ._04_KartenNr8 = StringS("0", 8)
            Else
                ._04_KartenNr8 = Replace(._04_KartenNr, "HR", "B")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the Beschreibung of a group. xGruppenNr is appended to the where clause as it
    ''' stands, and the callers in this class pass the CStr of an integer.
    ''' </summary>
    Private Function Get_ELS_GruppenDesc(ByVal xGruppenNr As String, ByRef DbError As Boolean, ByRef DebugMsg As String) As String
        Dim xfield As String = "Beschreibung"
        Dim xwhere As String = "where GruppenNr=" & xGruppenNr
        Get_ELS_GruppenDesc = OdbcConELS.ODBC_Get_Field("quadalin.Gruppen", xfield, xwhere, DbError, DebugMsg, False)
    End Function

    ''' <summary>
    ''' Same lookup for a device's Beschreibung in quadalin.Devices; used only for debug and failure
    ''' texts, yet a lookup error still aborts the caller.
    ''' </summary>
    Private Function Get_ELS_DeviceDesc(ByVal xDeviceNr As String, ByRef DbError As Boolean, ByRef DebugMsg As String) As String
        Dim xfield As String = "Beschreibung"
        Dim xwhere As String = "where DeviceNr=" & xDeviceNr
        Get_ELS_DeviceDesc = OdbcConELS.ODBC_Get_Field("quadalin.Devices", xfield, xwhere, DbError, DebugMsg, False)
    End Function

    ''' <summary>
    ''' Reads one column of quadalin.ELS_VarConfig without any where clause; Get_ELS_Config uses it
    ''' to fetch column I3.
    ''' </summary>
    Private Function Read_ELS_VarConfig(ByVal xfield As String, ByRef DbError As Boolean, ByRef DebugMsg As String) As String
        Dim xwhere As String = ""
        Read_ELS_VarConfig = OdbcConELS.ODBC_Get_Field("quadalin.ELS_VarConfig", xfield, xwhere, DbError, DebugMsg, False)
    End Function

    ''' <summary>
    ''' Loads licence and configuration into shared variables and must have succeeded before
    ''' Build_TrsProgData can work. It reads quadalin.VELS_Config first and quadalin.ELS_VarConfig
    ''' second. It returns False, with the reason added to DebugMsg or shown in a message box, on a
    ''' read error, a missing row, an unlicensed or malformed serial number, or a missing
    ''' intelligent-mode option bit.
    ''' </summary>
    Private Function Get_ELS_Config(ByRef DebugMsg As String) As Boolean
        ' The result starts as True, so reaching the end after the second read reports success;
        ' every failure path returns False explicitly.
        Get_ELS_Config = True

        Dim record(,) As String
        Dim XMsg As String

        Dim xtable As String = "quadalin.VELS_Config"
        Dim xfields As String = "kunden_seriennr,kunden_name,max_personen,max_user,max_mandanten,max_geraete,optionen"
        Dim xwhere As String = ""
        Dim xorderby As String = ""
        Dim MaxField As Integer
        Dim MaxRecord As Integer
        MaxField = 7
        MaxRecord = 1
        ' The buffer is sized (MaxRecord, MaxField) and read 1-based: row 1 holds the record and
        ' columns 1 to 7 hold the fields in xfields order.
        ReDim record(MaxRecord, MaxField)
        Dim ActRecord As Integer
        Dim EndOfTable, xError As Boolean
        If OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfields, xwhere, xorderby, MaxField, MaxRecord, record, 0, _
                            ActRecord, EndOfTable, DebugMsg, 0, 0) = False Then
            record = Nothing
            Return False
        End If
        ' ActRecord is the number of rows actually read; zero means the configuration row is
        ' absent, which is shown in a critical message box.
        If (ActRecord = 0) Then
            xtable = "quadalin.ELS_Config"
            MsgBox1(using1S("Konfigurations-Eintrag in Tabelle: # wurde nicht gefunden.!", xtable), MsgBoxStyle.Critical, "")
            record = Nothing
            Return False
        End If
        ' Numeric columns go through valI; MAX_LESER takes the max_geraete column.
        KUNDEN_SERIENNR = record(1, 1)
        KUNDEN_NAME = record(1, 2)
        MAX_PERSON = valI(record(1, 3))
        MAX_USER = valI(record(1, 4))
        MAX_MANDANT = valI(record(1, 5))
        MAX_LESER = valI(record(1, 6))
        OPTIONEN = valI(record(1, 7))
        record = Nothing

        ' The serial '0-0-0' marks a customer without the intelligent version; the demo-version
        ' note goes only into DebugMsg.
        If (KUNDEN_SERIENNR = "0-0-0") Then
            '' Kunde besitzt keine ELS-ITT-Version
            XMsg = Format2("Die ELS-Software wurde nicht für den intelligenten Modus lizensiert.!", "DEMO-VERSION")
            DebugMsg = AddByCrLf(DebugMsg, XMsg)
            Return False
        End If
        ' A serial number without a dash cannot yield a plant number and is rejected.
        Dim xPos As Integer = InStr(1, KUNDEN_SERIENNR, "-", CompareMethod.Text)
        If xPos = 0 Then
            XMsg = using1S("Error in customer serial number.! (#)", KUNDEN_SERIENNR)
            DebugMsg = AddByCrLf(DebugMsg, XMsg)
            Return False
        End If
        ' ANLAGEN_NR is the text before the first dash minus its last four characters, read as
        ' hex. For 'ABCD1234-X', xPos is 9, Left takes 4 characters, 'ABCD', which gives 43981.
        ' SM_ANLAGEN_NR puts '01' in front of the 8-character str0 form.
        ANLAGEN_NR = valHexStrI(Left(KUNDEN_SERIENNR, xPos - 5))
        SM_ANLAGEN_NR = "01" & str0(ANLAGEN_NR, 8)
        '' Jetzt Check, ob evtl. eine neue ANLAGEN_NR in VarConfig (I3) eingetragen ist
        Dim xNewAnlagenNr As String = Read_ELS_VarConfig("I3", xError, DebugMsg)
        ' A failed VarConfig read is reported with the same serial-number message as a malformed
        ' serial.
        If (xError) Then
            XMsg = using1S("Error in customer serial number.! (#)", KUNDEN_SERIENNR)
            DebugMsg = AddByCrLf(DebugMsg, XMsg)
            Return False
        End If
        ' A non-empty I3 replaces ANLAGEN_NR and keeps the previous value in ANLAGEN_NR_ALT. When
        ' both are equal, ANLAGEN_NR_ALT is reset to 0, so a non-zero ANLAGEN_NR_ALT means the
        ' number really changed.
        If (xNewAnlagenNr <> "") Then
            '' neue ANLAGEN_NR vorhanden, diese jetzt gültig machen
            ANLAGEN_NR_ALT = ANLAGEN_NR
            ANLAGEN_NR = valI(hex0(valI(xNewAnlagenNr), 8))
            SM_ANLAGEN_NR = "01" & str0(ANLAGEN_NR, 8)
            If (ANLAGEN_NR = ANLAGEN_NR_ALT) Then
                ANLAGEN_NR_ALT = 0
            End If
        End If

        '' ITT?
        PRO_TRSCONFIG = 0
        ' Bit 8192 is required, and bits 2048 and 4096 add 1 and 2, so PRO_TRSCONFIG ends between
        ' 0 and 3. For example, OPTIONEN = 8192 + 4096 = 12288 gives PRO_TRSCONFIG 2, i.e. 80
        ' group and 45 single slots in Get_MaxGroupIDs and Get_MaxSingleIDs.
        If ((OPTIONEN And 8192) = 8192) Then
            If ((OPTIONEN And 2048) = 2048) Then
                PRO_TRSCONFIG = 1
            End If
            If ((OPTIONEN And 4096) = 4096) Then
                PRO_TRSCONFIG = PRO_TRSCONFIG Or 2
            End If
        Else
            XMsg = "Die ELS-Software wurde nicht für den intelligenten Modus lizensiert.!"
            DebugMsg = AddByCrLf(DebugMsg, XMsg)
            Return False
        End If

        xtable = "quadalin.ELS_VarConfig"
        xfields = "S4,I4,C1,C2,C3,C8"
        xwhere = ""
        xorderby = ""
        MaxField = 6
        MaxRecord = 1
        ReDim record(MaxRecord, MaxField)
        If OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfields, xwhere, xorderby, MaxField, MaxRecord, record, 0, _
                            ActRecord, EndOfTable, DebugMsg, 0, 0) = False Then
            record = Nothing
            Return False
        End If
        If (ActRecord = 0) Then
            MsgBox1(using1S("Konfigurations-Eintrag in Tabelle: # wurde nicht gefunden.!", xtable), MsgBoxStyle.Critical, "")
            record = Nothing
            Return False
        End If
        ' Columns follow xfields 'S4,I4,C1,C2,C3,C8': record(1,2) is I4, 3 and 4 are C1 and C2,
        ' and 6 is C8. karte and leser keep their previous values when their column is empty.
        OBJECT_PWD = valI(record(1, 2))
        If (record(1, 3) <> "") Then
            karte = record(1, 3)
        End If
        If (record(1, 4) <> "") Then
            leser = record(1, 4)
        End If
        KUNDE_BEZ = record(1, 6)
        record = Nothing
    End Function

    ''' <summary>
    ''' Sets one column of a device row in quadalin.Devices. The literal text 'null' writes SQL
    ''' NULL; any other value is wrapped by AddHk before it goes into the update text. DoCommit is
    ''' passed through to ODBC_ExecUpdateStatement, and PRO_AssignGroupID always passes True.
    ''' </summary>
    Private Function ELS_UpdateX_DeviceFeldX(ByVal DeviceNr As Integer, _
                    ByVal xfield As String, ByVal xset As String, _
                    ByVal DoCommit As Boolean, ByRef DebugMsg As String) As Boolean

        Dim xTable As String = "quadalin.Devices"
        Dim xWhere As String = WhereDeviceNr(DeviceNr)
        Dim xFieldSet As String
        If (xset = "null") Then
            xFieldSet = using1S("#=null", xfield)
        Else
            xFieldSet = using2S("#=#", xfield, AddHk(xset))
        End If
        Dim stmt As String = using2S("update # set # ", xTable, xFieldSet)
        stmt = stmt & xWhere
        Dim DbError As Boolean
        If (OdbcConELS.ODBC_ExecUpdateStatement(xTable, stmt, 0, DbError, DoCommit, DebugMsg) = True) Then
            ELS_UpdateX_DeviceFeldX = True
        End If
    End Function

    ''' <summary>
    ''' Maps PRO_TRSCONFIG to the number of group (area) slots; 3, like any value outside 0 to 2,
    ''' gives 0. With Get_MaxSingleIDs every configuration fills 13 data blocks in
    ''' Build_TrsProgData: 260/20 = 13 group blocks, 160/20 + 25/5 = 8 + 5, 80/20 + 45/5 = 4 + 9,
    ''' and 65/5 = 13 single blocks.
    ''' </summary>
    Private Function Get_MaxGroupIDs() As Integer
        ' --------------------------------------------
        ' 0 ----- 260 Group (Bereich)
        ' 1 ----- 160 Group (Bereich)
        ' 2 ----- 080 Group (Bereich)
        ' 1 -- 25 Single (Device)
        ' 2 -- 45 Single (Device)
        ' 3 -- 65 Single (Device)
        ' --------------------------------------------
        Select Case PRO_TRSCONFIG
            Case 0
                Get_MaxGroupIDs = 260
            Case 1
                Get_MaxGroupIDs = 160
            Case 2
                Get_MaxGroupIDs = 80
        End Select
    End Function

    ''' <summary>
    ''' Configuration 0 has no single slots, so any value outside 1 to 3 returns 0.
    ''' </summary>
    Private Function Get_MaxSingleIDs() As Integer
        Select Case PRO_TRSCONFIG
            Case 1
                Get_MaxSingleIDs = 25
            Case 2
                Get_MaxSingleIDs = 45
            Case 3
                Get_MaxSingleIDs = 65
        End Select
    End Function

    ''' <summary>
    ''' Splits a person's rights on intelligent devices into group entries and single entries within
    ''' GroupIDMax and SingleIDMax. Group entries are a handheld with its group ID and time zone;
    ''' single entries are a device with its time zone. Arrays are filled 1-based: GroupIDArray(x,
    ''' 0..2) holds group ID, handheld DeviceNr and time zone, while SingleIDArray and the failed
    ''' array hold DeviceNr and time zone. gIDs and sIDs receive the counts. The result is the
    ''' number of rights that found no slot, or 0 with DbError set after a database error.
    ''' </summary>
    Private Function PRO_GetDeviceRechte(ByVal StammNr As Integer, _
                                ByVal GroupIDMax As Integer, _
                                ByVal SingleIDMax As Integer, _
                                ByRef GroupIDArray(,) As Integer, _
                                ByRef SingleIDArray(,) As Integer, _
                                ByRef SingleIDFailedArray(,) As Integer, _
                                ByRef gIDs As Integer, ByRef sIDs As Integer, _
                                ByRef DbError As Boolean, ByRef DebugMsg As String) As Integer
        ' -------------------------------------------------
        ' INFO:
        ' Return 0    = G & S in Ordnung
        ' Return > 0  = Anzahl der Singles, die nicht zugeordnet werden konnten
        '               gemäß Array: SingleIDFailedArray
        ' -------------------------------------------------
        Dim ADOrecords(,) As String
        Dim GroupDevs(,) As String
        Dim GrpDevs(,) As Integer
        Dim xfield As String
        Dim xtable As String
        Dim xorderby As String
        Dim xwhere As String
        Dim xfields As Integer
        Dim Records As Integer
        Dim MaxRecords As Integer
        Dim DeviceNr As Integer
        Dim SingleDeviceNr As Integer
        Dim GroupID As Integer
        Dim DefaultGroupID As Integer
        Dim HandheldNr As Integer
        Dim TimezoneNr As Integer
        Dim n As Integer
        Dim nGroupIDs As Integer
        Dim EndOfTable As Boolean
        Dim cTimezone As Integer
        Dim GroupDevCount As Integer
        Dim ActNr As Integer
        Dim RecNr As Integer
        Dim xRec As Integer
        Dim GrpDeviceNr As String
        Dim SameTimeZone As Boolean
        Dim SameTimeZoneCount As Integer
        Dim nSingleIDs As Integer
        Dim nFailed As Integer
        ' The device types treated as intelligent devices; the same list is repeated in
        ' PRO_AssignGroupID and PRO_CheckGroupIDs, so the three must be changed together.
        Dim DeviceTyp0 As String = "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E', '2F'"
        xwhere = using2S("where StammNr=# and DeviceTyp in (#)", CStr(StammNr), DeviceTyp0)
        xtable = "quadalin.VDevice_Rechte"
        ' No rights, or a failed count, returns 0 with nothing filled; Build_TrsProgData then sees
        ' gIDs = sIDs = 0, and its failed array keeps its initial (0, 0) size.
        Records = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
        If (DbError = True) Or (Records = 0) Then
            Return 0
        End If
        '' Alle Devices des Stammes mit Rechten auf einer ITT finden
        ' --------------------------------------------------------------------------------
        xfield = "DeviceNr,ZeitzonenNr"
        xorderby = ""
        xfields = 2
        ' The count read above sizes the buffer; MaxRecords receives how many rows were really
        ' read.
        ReDim ADOrecords(Records, xfields)
        If (OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfield, xwhere, xorderby, xfields, Records, ADOrecords, 0, _
                                  MaxRecords, EndOfTable, DebugMsg, 0, 0) = False) Then
            DbError = True
            Return 0
        End If
        '' ADOrecords = Rechte: DeviceNr / ZeitzonenNr
        ReDim SingleIDFailedArray(MaxRecords, 1)
        nGroupIDs = 0
        nSingleIDs = 0
        nFailed = 0
        For RecNr = 1 To MaxRecords
            DeviceNr = valI(ADOrecords(RecNr, 1))
            ' Rights whose DeviceNr was overwritten with '0' further down, after being placed
            ' together with their handheld, are skipped here.
            If (DeviceNr = 0) Then
                Continue For
            End If
            TimezoneNr = valI(ADOrecords(RecNr, 2))
            ' Once all group slots are used, nothing more can become a group, so the right goes
            ' straight to a single slot or, if those are full too, to the failed list. The same
            ' single-or-failed step repeats in each fallback below.
            If (nGroupIDs >= GroupIDMax) Then
                If (nSingleIDs >= SingleIDMax) Then
                    nFailed = nFailed + 1
                    SingleIDFailedArray(nFailed, 0) = DeviceNr
                    SingleIDFailedArray(nFailed, 1) = TimezoneNr
                    Continue For
                End If
                nSingleIDs = nSingleIDs + 1
                SingleIDArray(nSingleIDs, 0) = DeviceNr
                SingleIDArray(nSingleIDs, 1) = TimezoneNr
                Continue For
            End If

            '' noch Groups frei
            xtable = "quadalin.Device_Zuordnung"
            xwhere = WhereDeviceNr(DeviceNr)
            ' A device can only join a group through a handheld; HandheldNr 0 means it has no
            ' assignment in quadalin.Device_Zuordnung.
            HandheldNr = OdbcConELS.ODBC_Get_Result(xtable, "HandheldNr", xwhere, DbError, DebugMsg)
            If (DbError = True) Then Return 0
            If (HandheldNr = 0) Then
                '' Ist kein Handheld als Group, also als Single behandeln
                If (nSingleIDs >= SingleIDMax) Then
                    nFailed = nFailed + 1
                    SingleIDFailedArray(nFailed, 0) = DeviceNr
                    SingleIDFailedArray(nFailed, 1) = TimezoneNr
                    Continue For
                End If
                nSingleIDs = nSingleIDs + 1
                SingleIDArray(nSingleIDs, 0) = DeviceNr
                SingleIDArray(nSingleIDs, 1) = TimezoneNr
                Continue For
            End If

            '' Device ist einem Handheld zugeordnet
            xtable = "quadalin.Devices"
            xfield = "DX_S4"
            xwhere = WhereDeviceNr(HandheldNr)
            ' The group ID is the handheld's DX_S4 column as set by PRO_AssignGroupID; values
            ' outside 1..GroupIDMax cannot address a group slot.
            GroupID = OdbcConELS.ODBC_Get_Result(xtable, xfield, xwhere, DbError, DebugMsg)
            If (DbError = True) Then Return 0
            If (GroupID < 1 Or GroupID > GroupIDMax) Then
                '' Die für den Handheld festgelegte Group-ID ist ungültig
                If (nSingleIDs >= SingleIDMax) Then
                    nFailed = nFailed + 1
                    SingleIDFailedArray(nFailed, 0) = DeviceNr
                    SingleIDFailedArray(nFailed, 1) = TimezoneNr
                    Continue For
                End If
                nSingleIDs = nSingleIDs + 1
                SingleIDArray(nSingleIDs, 0) = DeviceNr
                SingleIDArray(nSingleIDs, 1) = TimezoneNr
                Continue For
            End If

            '' GroupID im Bereich von 01 - GroupIDMax
            '' Prüfen, ist die GroupID mit Bereichszone für diesen Stamm festgelegt?
            '' =============================
            xtable = "quadalin.VStamms_GpZuordnung"
            xwhere = using2I("where StammNr=# and DeviceNr=#", StammNr, HandheldNr)
            ' Looks up the person's time zone entries for this handheld in
            ' quadalin.VStamms_GpZuordnung; no entry means the person has no group right there.
            Records = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
            If (DbError = True) Then Return 0

            If (Records = 0) Then
                DefaultGroupID = 0
                GoTo CheckSingleDevice
            End If
            '' mind. 1 GroupZuweisung auf diesen Stamm
            xfield = "GruppenNr,ZeitzonenNr"
            xorderby = "order by GruppenNr"
            xfields = 2
            ReDim GroupDevs(Records, xfields)
            If (OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfield, xwhere, xorderby, xfields, Records, GroupDevs, 0, _
                                      GroupDevCount, EndOfTable, DebugMsg, 0, 0) = False) Then
                DbError = True
                Return 0
            End If
            ' With several entries, DefaultGroupID takes the device's own time zone only when
            ' every entry's ZeitzonenNr equals it, otherwise 0. For example, TimezoneNr 5 with
            ' entries 5 and 5 gives 5, while entries 5 and 7 give 0 and the device is handled as a
            ' single.
            If (GroupDevCount > 1) Then
                '' GroupZuweisung auf diesen Stamm auf mehr als 1 GroupID
                DefaultGroupID = TimezoneNr
                For ActNr = 1 To GroupDevCount
                    If (GroupDevs(ActNr, 2) <> CStr(TimezoneNr)) Then
                        DefaultGroupID = 0
                        Exit For
                    End If
                Next
                ' Debug output only lists each group entry with its description, yet a lookup
                ' error here still aborts the whole function with 0.
                If (DO_DEBUGMODE) Then
                    '' DeviceNr-Handheld Stamm-Gruppe für Debugging ausgeben
                    Dim xDebug2 As String = ""
                    For ActNr = 1 To GroupDevCount
                        Dim cGroupID As Integer = valI(GroupDevs(ActNr, 1))
                        Dim cDesc As String = Get_ELS_GruppenDesc(CStr(cGroupID), DbError, DebugMsg)
                        If (DbError = True) Then Return 0
                        Dim xDebug1 As String = Format2("Group-ID: " & CStr(cGroupID), cDesc)
                        xDebug2 = AddByCrLf(xDebug2, xDebug1)
                    Next
                    Dim sd1 As String = Get_ELS_DeviceDesc(CStr(DeviceNr), DbError, DebugMsg)
                    If (DbError = True) Then Return 0
                    Dim xDebug3 As String = Format2("Device-ID: " & CStr(DeviceNr), sd1)
                    Dim ha1 As String = Get_ELS_DeviceDesc(CStr(HandheldNr), DbError, DebugMsg)
                    If (DbError = True) Then Return 0
                    xDebug3 = AddByCrLf(xDebug3, using1S("More than 1 group assignment to area: # found.!", AddHk(ha1)))
                    xDebug3 = AddByCrLf(xDebug3, xDebug2)
                    DebugMsg = AddByCrLf(DebugMsg, xDebug3)
                End If
            Else
                ' A single entry supplies the group's time zone directly; it may differ from
                ' TimezoneNr and is compared again below.
                DefaultGroupID = valI(GroupDevs(1, 2))
            End If

CheckSingleDevice:
            ' A zero time zone (no entry, conflicting entries or a stored 0) cannot be used for a
            ' group, so the device becomes a single.
            If (DefaultGroupID = 0) Then
                '' Handheld ist grundsätzlich kein Group, als Single behandeln
                If (nSingleIDs >= SingleIDMax) Then
                    nFailed = nFailed + 1
                    SingleIDFailedArray(nFailed, 0) = DeviceNr
                    SingleIDFailedArray(nFailed, 1) = TimezoneNr
                    Continue For
                End If
                nSingleIDs = nSingleIDs + 1
                SingleIDArray(nSingleIDs, 0) = DeviceNr
                SingleIDArray(nSingleIDs, 1) = TimezoneNr
                Continue For
            End If

            '' DefaultZeitzone besitzt eine Group-ID (GID)
            '' Prüfen, welche weiteren Devices diesem Handheld zugeordnet sind
            xtable = "quadalin.VDevice_Zuordnung"
            xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(HandheldNr), DeviceTyp0)
            xwhere = xwhere & using1I(" and not (DeviceNr=#)", DeviceNr)
            ' Counts the other intelligent devices on the same handheld, excluding the current
            ' one.
            Records = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
            If (DbError = True) Then Return 0

            ' The handheld carries only this device. If the right's time zone differs from the
            ' group's, the device takes a single slot and the handheld is still added as a group.
            ' When no single slot is free, the device fails and no group is added.
            If (Records = 0) Then
                '' es sind keine weiteren Devices am Handheld angemeldet
                If (nGroupIDs >= GroupIDMax) Then
                    '' mit Singles versuchen
                    If (nSingleIDs >= SingleIDMax) Then
                        nFailed = nFailed + 1
                        SingleIDFailedArray(nFailed, 0) = DeviceNr
                        SingleIDFailedArray(nFailed, 1) = TimezoneNr
                        Continue For
                    End If
                    nSingleIDs = nSingleIDs + 1
                    SingleIDArray(nSingleIDs, 0) = DeviceNr
                    SingleIDArray(nSingleIDs, 1) = TimezoneNr
                    Continue For
                End If
                '' freie Groups sind auch noch vorhanden
                If (TimezoneNr <> DefaultGroupID) Then
                    '' Device als Single, nur wenn freie Single-IDs vorhanden sind
                    If (nSingleIDs >= SingleIDMax) Then
                        '' keine freien Single_ID vorhanden, als FAILED vormerken
                        nFailed = nFailed + 1
                        SingleIDFailedArray(nFailed, 0) = DeviceNr
                        SingleIDFailedArray(nFailed, 1) = TimezoneNr
                        Continue For
                    End If
                    '' freie Single-ID vorhanden, also als Single auf die ITT
                    nSingleIDs = nSingleIDs + 1
                    SingleIDArray(nSingleIDs, 0) = DeviceNr
                    SingleIDArray(nSingleIDs, 1) = TimezoneNr
                    '' jetzt Handheld zusätzlich als Group
                    nGroupIDs = nGroupIDs + 1
                    GroupIDArray(nGroupIDs, 0) = GroupID
                    GroupIDArray(nGroupIDs, 1) = HandheldNr
                    GroupIDArray(nGroupIDs, 2) = DefaultGroupID
                    Continue For
                End If
                ' Handheld als Group auf diesem Trs eintragen
                nGroupIDs = nGroupIDs + 1
                GroupIDArray(nGroupIDs, 0) = GroupID
                GroupIDArray(nGroupIDs, 1) = HandheldNr
                GroupIDArray(nGroupIDs, 2) = DefaultGroupID
                Continue For
            End If

            '' es ist min. 1 weiteres Device am Handheld zugeordnet (Grp-Devices)
            xtable = "quadalin.VDevice_Zuordnung"
            xfield = "DeviceNr"
            xorderby = ""
            xfields = 1
            ReDim GroupDevs(Records, xfields)
            If (OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfield, xwhere, xorderby, xfields, Records, GroupDevs, 0, _
                                      GroupDevCount, EndOfTable, DebugMsg, 0, 0) = False) Then
                DbError = True
                Return 0
            End If
            '' GrpDevs(x, 0) = DeviceNr, 1 = TimezoneNr, 2 = Position in ADOrecords
            ReDim GrpDevs(GroupDevCount, 2)
            GrpDevs(0, 0) = DeviceNr
            GrpDevs(0, 1) = TimezoneNr
            GrpDevs(0, 2) = RecNr
            SameTimeZoneCount = 0
            SameTimeZone = True '' es wird angenommen, alle Timezonen sind am Handheld gleich
            ' Each handheld device is matched by comparing its DeviceNr text with the rights rows.
            ' SameTimeZoneCount counts the matches, and SameTimeZone turns False as soon as one
            ' time zone differs from TimezoneNr.
            For ActNr = 1 To GroupDevCount
                GrpDeviceNr = GroupDevs(ActNr, 1)
                For n = 1 To MaxRecords
                    '' SingleDeviceNr und die Zeitzone vom ADOrecords ermitteln
                    If (ADOrecords(n, 1) = GrpDeviceNr) Then
                        GrpDevs(ActNr, 0) = valI(GrpDeviceNr)
                        GrpDevs(ActNr, 2) = n
                        cTimezone = valI(ADOrecords(n, 2))
                        GrpDevs(ActNr, 1) = cTimezone
                        If (cTimezone <> TimezoneNr) Then
                            SameTimeZone = False
                        End If
                        SameTimeZoneCount = SameTimeZoneCount + 1
                        Exit For
                    End If
                Next
            Next
            ' The group path is taken only when the person has a right on every device at the
            ' handheld and a group slot is free; otherwise all these devices fall through to the
            ' single loop below.
            If (SameTimeZoneCount = GroupDevCount) Then
                If (nGroupIDs < GroupIDMax) Then
                    If (SameTimeZone) Then
                        ' All devices share the group's time zone, so one group entry covers them,
                        ' and their rows are set to '0' so later iterations skip them.
                        If (TimezoneNr = DefaultGroupID) Then
                            '' Handheld als Group auf die ITT
                            '' und alle Devices am Handheld als Singles aus der Liste löschen
                            nGroupIDs = nGroupIDs + 1
                            GroupIDArray(nGroupIDs, 0) = GroupID
                            GroupIDArray(nGroupIDs, 1) = HandheldNr
                            GroupIDArray(nGroupIDs, 2) = TimezoneNr
                            For ActNr = 1 To GroupDevCount
                                ADOrecords(GrpDevs(ActNr, 2), 1) = "0"
                            Next
                            Continue For
                        End If
                    End If
                    '' Zeitzonen weichen von der DefaultGroupID ab
                    SameTimeZoneCount = 0
                    For ActNr = 0 To GroupDevCount
                        cTimezone = GrpDevs(ActNr, 1)
                        If (cTimezone <> DefaultGroupID) Then
                            SameTimeZoneCount = SameTimeZoneCount + 1
                        End If
                    Next
                    ' With enough free singles the handheld becomes a group and each deviating
                    ' device a single; because the free count was checked first, every deviating
                    ' device gets a slot.
                    If ((SingleIDMax - nSingleIDs) >= SameTimeZoneCount) Then
                        '' genug freie Singles vorhanden, also auch Handheld als Group vorsehen
                        nGroupIDs = nGroupIDs + 1
                        GroupIDArray(nGroupIDs, 0) = GroupID
                        GroupIDArray(nGroupIDs, 1) = HandheldNr
                        GroupIDArray(nGroupIDs, 2) = DefaultGroupID
                        For ActNr = 0 To GroupDevCount
                            cTimezone = GrpDevs(ActNr, 1)
                            If (cTimezone <> DefaultGroupID) Then
                                SingleDeviceNr = GrpDevs(ActNr, 0)
                                TimezoneNr = GrpDevs(ActNr, 1)
                                If (nSingleIDs >= SingleIDMax) Then
                                    '' SingleID Failed
                                    nFailed = nFailed + 1
                                    SingleIDFailedArray(nFailed, 0) = SingleDeviceNr
                                    SingleIDFailedArray(nFailed, 1) = TimezoneNr
                                Else
                                    nSingleIDs = nSingleIDs + 1
                                    SingleIDArray(nSingleIDs, 0) = SingleDeviceNr
                                    SingleIDArray(nSingleIDs, 1) = TimezoneNr
                                End If
                            End If
                            ' Row 0 is the row being processed now, so only the other rows are
                            ' zeroed.
                            If (ActNr > 0) Then
                                xRec = GrpDevs(ActNr, 2)
                                ADOrecords(xRec, 1) = "0"
                            End If
                        Next
                        Continue For
                    End If
                End If
            End If
            '' mindestens 2 Timezonen sind verschieden
            '' versuchen am Trs als Single zu bringen
            For ActNr = 0 To GroupDevCount
                SingleDeviceNr = GrpDevs(ActNr, 0)
                If (SingleDeviceNr <= 0) Then
                    Continue For
                End If
                TimezoneNr = GrpDevs(ActNr, 1)
                If (nSingleIDs >= SingleIDMax) Then
                    '' SingleID Failed
                    nFailed = nFailed + 1
                    SingleIDFailedArray(nFailed, 0) = SingleDeviceNr
                    SingleIDFailedArray(nFailed, 1) = TimezoneNr
                Else
                    nSingleIDs = nSingleIDs + 1
                    SingleIDArray(nSingleIDs, 0) = SingleDeviceNr
                    SingleIDArray(nSingleIDs, 1) = TimezoneNr
                End If
                If (ActNr > 0) Then
                    xRec = GrpDevs(ActNr, 2)
                    ADOrecords(xRec, 1) = "0"
                End If
            Next

        Next

        ' The counts are written only at this normal end; every early return leaves gIDs and sIDs
        ' as the caller passed them.
        gIDs = nGroupIDs
        sIDs = nSingleIDs
        Return nFailed
    End Function

    ''' <summary>
    ''' Returns the assigned group ID, or 0 when none could be given, when no group slots exist or
    ''' when a database error occurred; DbError tells the error case apart.
    ''' </summary>
    Private Function PRO_AssignGroupID(ByVal ZuoDeviceNr As Integer, ByRef DbError As Boolean, ByRef DebugMsg As String) As Integer
        ' =======================================================================================================================
        ' TRS-Produktion
        ' Es wird für Handheld ZuoDeviceNr eine freie GroupID gesucht (DX_S4=1,2,..n) und am Handheld eingetragen.
        ' GroupIDs an Handhelds ohne zugeordnete Devices werden dabei freigegeben.
        ' Anhand dieser Gruppennr. werden die Transponder als Gruppe programmiert.
        ' =======================================================================================================================
        If (PRO_TRSCONFIG > 2) Then
            ' Configuration 3 has no group slots, so no ID is assigned.
            Return 0
        End If
        Dim MaxValue As Integer
        Dim MaxDeviceNr As Integer
        Dim ADOrecords(,) As String
        Dim xfield As String
        Dim xtable As String
        Dim xorderby As String
        Dim xwhere As String
        Dim Records As Integer
        Dim RecNr As Integer
        Dim EndOfTable As Boolean
        Dim aFree() As Boolean
        Dim GroupID As Integer
        Dim DeviceNr As Integer
        Dim DeviceTyp As String
        Dim xfields As Integer
        Dim xRec As Integer
        Dim xValue As Integer
        Dim xMsg As String
        Dim devdesc As String
        '' max. vorhandene GroupID finden
        xtable = "quadalin.Devices"
        xfield = "max(DX_S4)"
        DeviceTyp = AddHk("FF")
        xwhere = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", DeviceTyp)
        ' Highest DX_S4 among handhelds (DeviceTyp 'FF') that have one.
        MaxDeviceNr = OdbcConELS.ODBC_Get_Result(xtable, xfield, xwhere, DbError, DebugMsg)
        If (DbError) Then Return 0

        '' max. Anzahl Groups in Abhängigkeit ITT-Config
        MaxValue = Get_MaxGroupIDs()
        If (MaxValue = 0) Then
            Return 0
        End If
        '' Prüfen, ob freie Group-ID vorhanden ist?
        MaxDeviceNr = MaxDeviceNr + 1
        ' Fast path: the number above the current maximum is still inside the range, e.g. a
        ' maximum of 41 with 80 slots gives 42, with no table scan and no freeing.
        If (MaxDeviceNr <= MaxValue) Then
            '' noch GroupIDs > bisheriges Maximum frei
            GroupID = MaxDeviceNr
            GoTo L_nextGroupID
        End If

        ' Slow path once the maximum has reached MaxValue. Here aFree(i) = True means ID i is in
        ' use, and index 0 is never searched.
        ReDim aFree(MaxValue)

        '' Suchen, ob eine GroupID (DX_S4=1...MaxValue) frei ist (nicht vorhanden)
        xtable = "quadalin.Devices"
        DeviceTyp = AddHk("FF")
        xwhere = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", DeviceTyp)
        Records = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
        If (DbError) Then Return 0
        If (Records > 0) Then
            xfield = "DeviceNr,DX_S4"
            xorderby = ""
            xfields = 2
            ReDim ADOrecords(Records, xfields)
            If (OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfield, xwhere, xorderby, xfields, Records, ADOrecords, 0, _
                                      xRec, EndOfTable, DebugMsg, 0, 0) = False) Then
                DbError = True
                Return 0
            End If
            For RecNr = 1 To xRec
                DeviceNr = valI(ADOrecords(RecNr, 1))
                xValue = valI(ADOrecords(RecNr, 2))

                DeviceTyp = "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E', '2F'"
                xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(DeviceNr), DeviceTyp)
                Records = OdbcConELS.ODBC_Get_Count("quadalin.VDevice_Zuordnung", xwhere, 0, DbError, DebugMsg)
                If (DbError) Then Return 0
                ' A handheld with no intelligent devices releases its group ID: DX_S4 is set to
                ' NULL and committed at once, and xValue 0 keeps its old ID from being marked as
                ' used.
                If (Records = 0) Then
                    '' Device_X_Feld = DX_S4 am Handheld freigeben
                    If (ELS_UpdateX_DeviceFeldX(DeviceNr, "DX_S4", "null", True, DebugMsg) = False) Then
                        DbError = True
                        Return 0
                    End If
                    xValue = 0
                    GroupID = 0
                Else
                    GroupID = 1
                End If
                ''  DX_S4 Group-IDs nur >= 1 and <= MaxValue
                If (xValue >= GroupID) And (xValue <= MaxValue) Then
                    '' vorhandene Group-ID als belegt markieren
                    aFree(xValue) = True
                End If
            Next
        End If

        '' freie Group-ID innerhalb der zulässigen Range suchen
        For GroupID = 1 To MaxValue
            '' aFree(GroupID) = False: die GroupID ist an keinem Handheld vergeben
            If (aFree(GroupID) = False) Then
                '' gefunden! GroupID wird jetzt dem Handheld ZuoDeviceNr zugewiesen
                Exit For
            End If
        Next

' After the search loop GroupID is the first unused ID, or MaxValue + 1 when every ID is taken,
' e.g. all 80 in use gives 81 and the error below.
L_nextGroupID:
        '' Handheld darf die GroupID nur zugewiesen werden, wenn GroupID <= MaxValue
        If (GroupID > MaxValue) Then
            devdesc = Get_ELS_DeviceDesc(CStr(ZuoDeviceNr), DbError, DebugMsg)
            If (DbError) Then Return 0
            xMsg = using1I("The maximum number (#) of available AREA-IDs has been reached.", MaxValue) & vbCrLf
            xMsg = xMsg & using1S("Unable to assign an AREA-ID to area: '#'", devdesc)
            DebugMsg = AddByCrLf(DebugMsg, xMsg)
            Return 0
        End If
        '' Handheld ZuoDeviceNr: DX_S4 = GroupID zuweisen und zurückgeben
        If (ELS_UpdateX_DeviceFeldX(ZuoDeviceNr, "DX_S4", CStr(GroupID), True, DebugMsg) = False) Then
            DbError = True
            Return 0
        End If
        Return GroupID
    End Function

    Private Sub PRO_CheckGroupIDs(ByRef DbError As Boolean, ByRef DebugMsg As String)
        ' =======================================================================================================================
        ' TRS-Produktion
        ' Es wird geprüft, ob allen Handhelds mit angemeldeten Devices
        ' eine Group-ID (AREA-ID) zugewiesen ist; fehlende werden vergeben.
        ' ======================================================================================================================
        If (PRO_TRSCONFIG > 2) Then Return
        Static zzLoc As Date
        Static Init As Boolean
        Dim xfield As String
        Dim xtable As String
        Dim xorderby As String
        Dim xwhere As String
        Dim Records As Integer
        Dim ADOrecords(,) As String
        Dim RecNr As Integer
        Dim MaxRecords As Integer
        Dim EndOfTable As Boolean
        Dim HandheldNr As Integer
        Dim DeviceTyp As String
        Dim xfields As Integer
        Dim xValue As Integer
        Dim zNow As Date
        zNow = Now
        ' Static state throttles the check: the first call runs, and later calls return early when
        ' less than 3 minutes have passed since the previous call. Each early return also moves
        ' zzLoc forward, so calls arriving less than 3 minutes apart keep skipping the check.
        If (Init = True) Then
            If (DateDiff(DateInterval.Minute, zzLoc, zNow) < 3) Then
                zzLoc = zNow
                Return
            End If
        Else
            Init = True
        End If
        zzLoc = zNow
        '' alle Handhelds ohne GroupID
        ' ---------------------------------------------------------
        xtable = "quadalin.Devices"
        DeviceTyp = AddHk("FF")
        xwhere = using1S("where DeviceTyp in (#) and (DX_S4 is null)", DeviceTyp)
        ' Finds handhelds without a group ID; none, or a failed count, ends the check.
        Records = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
        If (DbError = True) Or (Records = 0) Then
            Return ' kein Handheld gefunden
        End If
        xfield = "DeviceNr"
        xorderby = ""
        xfields = 1
        ReDim ADOrecords(Records, xfields)
        If (OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfield, xwhere, xorderby, xfields, Records, ADOrecords, 0, _
                                  MaxRecords, EndOfTable, DebugMsg, 0, 0) = False) Then
            DbError = True
            Return
        End If
        For RecNr = 1 To MaxRecords
            HandheldNr = valI(ADOrecords(RecNr, 1))

            DeviceTyp = "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E', '2F'"
            xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(HandheldNr), DeviceTyp)
            ' Only handhelds with at least one intelligent device get an ID; a database error in
            ' PRO_AssignGroupID ends the loop.
            Records = OdbcConELS.ODBC_Get_Count("quadalin.VDevice_Zuordnung", xwhere, 0, DbError, DebugMsg)
            If (Records > 0) Then
                ' Handheld hat mind. 1 Device zugewiesen
                xValue = PRO_AssignGroupID(HandheldNr, DbError, DebugMsg)
                If (DbError) Then Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the programming data of one transponder as hex text: 32 characters of encrypted
    ''' header when BuildFullDataString is False, otherwise 416 characters from 13 encrypted 16-byte
    ''' data blocks. Locked or expired transponders yield the same lengths filled with '0', and any
    ''' failure yields an empty string. xrecord(1..12) follow the Stamms columns
    ''' StammNr..Gueltig_bis, xrecord(13) is ExtensionParticipation, and xrecord(0) is read as a
    ''' date when it has 19 or more characters.
    ''' </summary>
    Public Function Build_TrsProgData(ByVal xrecord() As String, ByVal BuildFullDataString As Boolean, _
        ByRef DebugMsg As String, ByRef DbError As Boolean, ByRef NichtGueltig As Boolean, _
        ByRef GueltigBisDB As String, ByRef ProgIncomplete As Integer, _
        ByVal SetValidTo As String) As String
        '' ***************************************************
        '' Erstelle die Prog-Strings für einen Transponder
        '' ***************************************************
        If (PRO_TRSCONFIG = 255) Then
            '' Get_ELS_Config() not done.!
            Dim xMsg As String = "Get_ELS_Config() not done.!"
            DebugMsg = AddByCrLf(DebugMsg, xMsg)
            Return ""
        End If
        ' TrMsg(3..15) receive the 13 data blocks; TrMsg(1) holds the header, which is not part of
        ' the full result.
        Dim TrMsg(15) As String
        Dim Data(19) As Byte
        Dim s16(15) As Byte
        Dim TrsNr(3) As Byte
        Dim Mask(3) As Byte
        Dim SN As String = xrecord(0)
        Dim xStammNr As Integer = valI(xrecord(1))
        Dim xstPin As Byte = valHexStrB(xrecord(2))
        Dim xTrsNr As String = xrecord(3)
        Dim xKartenNr As String = xrecord(4)
        Dim xName As String = xrecord(5)
        Dim xVorname As String = xrecord(6)
        ' Any gesperrt text other than '0' means locked.
        Dim gesp As Boolean = (xrecord(10) <> "0")
        NichtGueltig = False
        ' Only the first 19 characters, 'yyyy-mm-dd hh:mm:ss', of each date are used.
        Dim xGueltigVon As String = Left(xrecord(11), 19)
        Dim xGueltigBis As String = Left(xrecord(12), 19)
        ProgIncomplete = 0
        ' A locked transponder gets all-zero data of the requested length, with ProgIncomplete 0
        ' and NichtGueltig False.
        If (gesp = True) Then
            If (BuildFullDataString = False) Then
                Build_TrsProgData = StringS("0", 32)
                Return Build_TrsProgData
            End If
            If (DO_DEBUGMODE = True) Then
                Dim xNameVorname As String = NameVorname(xName, xVorname)
                Dim trsName As String = KartenName(xStammNr, xKartenNr, xNameVorname)
                Dim sMsg As String = using1S("Transponder: '#' successfully verified.", trsName)
                sMsg = Format2(sMsg, "Transponder is locked at time.!")
                sMsg = sMsg & vbCrLf & vbCrLf
                sMsg = sMsg & using1S("Programming is valid until #", DateTimeDbToGr(xGueltigBis, False))
                sMsg = sMsg & vbCrLf & StringS("-", 80)
                DebugMsg = AddByCrLf(DebugMsg, sMsg)
            End If
            Build_TrsProgData = StringS("0", 416)
            Return Build_TrsProgData
        End If
        Dim Gueltig_von As Date
        Dim gueltig_bis As Date
        Gueltig_von = Now
        ' A start date in the future only sets NichtGueltig; the data is still built.
        If (CDate(xGueltigVon) > Gueltig_von) Then
            NichtGueltig = True
        End If
        gueltig_bis = CDate(xGueltigBis)
        ' An end date already past gives all-zero data, as for a locked transponder, and
        ' GueltigBisDB is not set.
        If (gueltig_bis < Gueltig_von) Then
            NichtGueltig = True
            If (BuildFullDataString = False) Then
                Build_TrsProgData = StringS("0", 32)
                Return Build_TrsProgData
            End If
            Build_TrsProgData = StringS("0", 416)
            Return Build_TrsProgData
        End If
        If (gueltig_bis.Year >= 2099) Then
            '' alle Dates ab 2099 = 31.12.2099
            xGueltigBis = "2099-12-31 23:50:59"
            gueltig_bis = CDate(xGueltigBis)
        End If
        '' Dauer-Modus aus SetValidTo (Byte 1); ohne ExtensionParticipation gilt Gueltig_bis
        Dim xInt As Integer
        ' The first two characters of SetValidTo select the duration mode, read as hex; unless
        ' ExtensionParticipation is '1', mode 3 forces the stored end date.
        Dim xByte As Byte = valHexStrB(Mid(SetValidTo, 1, 2))
        Dim DauerFlg As Byte = xByte
        Dim NewDate As Date
        If (xrecord(13) <> "1") Then
            DauerFlg = 3
        End If
        Select Case DauerFlg
            Case 3
                NewDate = gueltig_bis
            ' Example: SetValidTo '02000A00' reads characters 3 to 6, '000A', as 10 days after
            ' now.
            Case 2
                '' Tage (max. 365)
                xInt = valHexStrI(Mid(SetValidTo, 3, 4))
                xInt = MinI(365, xInt)
                NewDate = DateAdd(DateInterval.Day, xInt, Gueltig_von)
            ' Example: '01180000' reads 0x18 = 24 hours, i.e. 1440 minutes after now.
            Case 1
                '' Stunden (max. 240)
                xInt = valHexStrI(Mid(SetValidTo, 3, 2))
                xInt = MinI(240, xInt)
                xInt = xInt * 60
                NewDate = DateAdd(DateInterval.Minute, xInt, Gueltig_von)
            ' Example: '000A1E00' reads 10:30; when that time has already passed today, as at
            ' 11:00, the end becomes 10:30 tomorrow. Hours are capped at 23 and minutes at 50.
            Case Else
                '' Stunden:Minuten bis heute/morgen
                Dim xHou As Integer = valHexStrI(Mid(SetValidTo, 3, 2))
                Dim xMin As Integer = valHexStrI(Mid(SetValidTo, 5, 2))
                xHou = MinI(23, xHou)
                xMin = MinI(50, xMin)
                xMin = xHou * 60 + xMin
                NewDate = DateAdd(DateInterval.Minute, xMin, Today)
                If (NewDate < Gueltig_von) Then
                    NewDate = DateAdd(DateInterval.Day, 1, NewDate)
                End If
        End Select
        ' The duration end never goes past the stored end date.
        If (NewDate > gueltig_bis) Then
            '' Datum der Dauer ist größer als Gueltig_bis
            NewDate = gueltig_bis
        Else
            '' Datum der Dauer liegt innerhalb von Gueltig_bis
            If (xstPin > 4) Then
                xstPin = 0
            End If
            ' When bit 0 of characters 7 and 8 is clear and xrecord(0) holds a date, that date
            ' replaces the duration end if it is later; this branch overwrites gueltig_bis.
            xByte = valHexStrB(Mid(SetValidTo, 7, 2))
            If ((xByte And 1) <> 1) Then
                If ((Len(SN) >= 19)) Then
                    gueltig_bis = CDate(SN)
                    If (NewDate < gueltig_bis) Then
                        NewDate = gueltig_bis
                    End If
                End If
            End If
        End If
        ' From here xGueltigBis holds the computed end, which is both programmed and reported
        ' back.
        xGueltigBis = DateToDateTimeDB(NewDate)

        Dim GueltVon As Double = ShortDateTimeDbToDouble(xGueltigVon)
        Dim GueltBis As Double = ShortDateTimeDbToDouble(xGueltigBis)
        Dim o_transponder As New DOMTransponder()
        Dim errMsg As String = ""
        Dim Res As Byte
        Dim xobj As String
        With o_transponder
            ' Each DOMTransponder setter reports success with 1; any other result jumps to
            ' ERR_BuildTrsProgData with the method name in errMsg.
            Res = .SetHeaderVersion(0)
            If (Res <> 1) Then
                errMsg = "SetHeaderVersion(0)"
                GoTo ERR_BuildTrsProgData
            End If
            Res = .SetIntelliConfig(PRO_TRSCONFIG)
            If (Res <> 1) Then
                errMsg = using1I("SetIntelliConfig(#)", PRO_TRSCONFIG)
                GoTo ERR_BuildTrsProgData
            End If
            Res = .SetTZLimiter(0)
            If (Res <> 1) Then
                errMsg = "SetTZLimiter(0)"
                GoTo ERR_BuildTrsProgData
            End If
            ' The transponder serial is read as four hex bytes from characters 1 to 8; TrsNr is
            ' also passed to every block creation below.
            TrsNr(0) = valHexStrB(Mid(xTrsNr, 1, 2))
            TrsNr(1) = valHexStrB(Mid(xTrsNr, 3, 2))
            TrsNr(2) = valHexStrB(Mid(xTrsNr, 5, 2))
            TrsNr(3) = valHexStrB(Mid(xTrsNr, 7, 2))
            .SetTransponder(TrsNr)

            Res = .SetAuthMode(1)
            If (Res <> 1) Then
                errMsg = "SetAuthMode(1)"
                GoTo ERR_BuildTrsProgData
            End If
            Dim xsf As String = "00"
            Res = .SetSFunction(valHexStrB(xsf))
            If (Res <> 1) Then
                errMsg = using1S("SetSFunction(0x#)", xsf)
                GoTo ERR_BuildTrsProgData
            End If
            Dim Datum(4) As Byte
            ' PRO_Insert_Gueltig fills the five Datum bytes for the setter. The same array is
            ' reused for the end date, so after the second call Datum(3) and Datum(4) belong to
            ' the end date.
            PRO_Insert_Gueltig(GueltVon, True, 0, Datum)
            Res = .SetValidFrom(Datum(0), Datum(1), Datum(2), Datum(3), Datum(4))
            If (Res <> 1) Then
                errMsg = using1S("SetValidFrom(#)", CStr(GueltVon))
                GoTo ERR_BuildTrsProgData
            End If
            PRO_Insert_Gueltig(GueltBis, False, 0, Datum)
            Res = .SetValidTo(Datum(0), Datum(1), Datum(2), Datum(3), Datum(4))
            If (Res <> 1) Then
                errMsg = using1S("SetValidTo(#)", CStr(GueltBis))
                GoTo ERR_BuildTrsProgData
            End If
            ' ------------------------------ Stunden, Minuten übernehmen, Sekunden = "00"
            Mid(xGueltigBis, 12, 2) = str0(Datum(3), 2)
            Mid(xGueltigBis, 15, 2) = str0(Datum(4), 2)
            Mid(xGueltigBis, 18, 2) = "00"
            GueltigBisDB = xGueltigBis
            ' The object ID is the six-character str0 form of ANLAGEN_NR split into three
            ' two-character pieces, each read as a hex byte.
            xobj = str0(ANLAGEN_NR, 6)
            Dim objID(2) As Byte
            objID(0) = valHexStrB(Mid(xobj, 1, 2))
            objID(1) = valHexStrB(Mid(xobj, 3, 2))
            objID(2) = valHexStrB(Mid(xobj, 5, 2))
            Res = .SetObjectID(objID)
            If (Res <> 1) Then
                errMsg = using1S("SetObjectID(0x#)", xobj)
                GoTo ERR_BuildTrsProgData
            End If
            ' aSNr is fixed at -1, which MaxI raises to 0, so the indexed ID is the two bytes 0
            ' and 0.
            Dim aSNr As Integer = -1
            Dim Index(1) As Byte
            xobj = hex0(MaxI(0, aSNr), 4)
            Index(0) = valHexStrB(Mid(xobj, 1, 2))
            Index(1) = valHexStrB(Mid(xobj, 3, 2))
            Res = .SetIndexedID(Index)
            If (Res <> 1) Then
                errMsg = using1S("SetIndexedID(0x#)", xobj)
                GoTo ERR_BuildTrsProgData
            End If

            ' The header is built from all settings above, encrypted and rendered as 32 hex
            ' characters; header-only callers get it here without any group or single work.
            Res = .CreateDomHeaderFromTransponder(s16)
            If (Res <> 1) Then
                errMsg = "CreateDomHeaderFromTransponder()"
                GoTo ERR_BuildTrsProgData
            End If
            AES.Encrypt4(s16, AES.ProKey(False), 10)
            xobj = ""
            For i As Integer = 0 To 15
                xobj = xobj & hex0(s16(i), 2)
            Next
            If (BuildFullDataString = False) Then
                Build_TrsProgData = xobj
                Return Build_TrsProgData
            End If
            TrMsg(0) = ""
            TrMsg(1) = xobj
            TrMsg(2) = ""
        End With

        '' Prüfen, ob alle Handhelds mit Devices eine Group-ID besitzen
        PRO_CheckGroupIDs(DbError, DebugMsg)
        If (DbError) Then
            Build_TrsProgData = ""
            Return Build_TrsProgData
        End If

        Dim pr_devAreas As Integer = Get_MaxGroupIDs()
        Dim pr_devSingles As Integer = Get_MaxSingleIDs()
        ' The arrays are sized from the configuration and filled from index 1 by
        ' PRO_GetDeviceRechte; FailedARR starts at (0, 0) and is resized there.
        Dim gARR(pr_devAreas, 2) As Integer
        '' .., 0 = Group-ID auf Handheld, 1 = DeviceNr Handheld, 2 = Default-Group-ID
        Dim sARR(pr_devSingles, 1) As Integer
        '' .., 0 = DeviceNr, 1 = TimezoneNr
        Dim FailedARR(0, 0) As Integer
        Dim gIDs As Integer ' gef. Anzahl der Handhelds mit Group-ID
        Dim sIDs As Integer ' gef. Anzahl der Devices ohne Group-ID
        Dim fIDs As Integer ' Anzahl der Devices, welche auf der ITT keinen Platz haben
        '' FailedARR(x,0) = DeviceNr
        '' FailedARR(x,1) = TimezoneNr

        Dim recNr As Integer
        fIDs = PRO_GetDeviceRechte(xStammNr, pr_devAreas, pr_devSingles, gARR, sARR, FailedARR, gIDs, sIDs, DbError, DebugMsg)
        If (DbError) Then
            Build_TrsProgData = ""
            Return Build_TrsProgData
        End If
        '' ----------------------------------------------------------------------------
        '' Alle GroupIDs auf ITT eintragen
        '' ----------------------------------------------------------------------------
        Dim DataNr As Integer = 3
        Dim Create_xFailed() As Integer
        Dim n As Integer
        Dim Block As Integer
        Dim act As Integer
        Dim xTzNr As Integer
        Dim msg3 As String
        Dim GrpDeviceNr As String
        If (pr_devAreas <> 0) Then
            ' xByte is the number of group blocks of 20 group slots each, e.g. 160 \ 20 = 8;
            ' GroupArray rows 1..xByte are used and row 0 stays empty.
            xByte = pr_devAreas \ 20
            Dim GroupArray(xByte, 19) As Byte
            If (gIDs > 0) Then
                ReDim Create_xFailed(gIDs)
                SortIntegerArray(0, gIDs, gARR, Create_xFailed, False)
                '' sortiert nach GroupIDs gARR(x,0)
                If (DO_DEBUGMODE = True) Then
                    errMsg = "AREA-ID - TZ" & vbCrLf
                Else
                    errMsg = ""
                End If
                ' Group ID g goes to block (g-1) \ 20 + 1 at byte (g-1) Mod 20, and that byte
                ' holds the group's time zone. For example, group ID 45 gives Block 44, block 3,
                ' byte 4. Group IDs without an entry stay 0.
                For recNr = 1 To gIDs
                    act = Create_xFailed(recNr)
                    Block = gARR(act, 0) - 1
                    xTzNr = gARR(act, 2)

                    If (DO_DEBUGMODE = True) Then
                        msg3 = Get_ELS_DeviceDesc(CStr(gARR(act, 1)), DbError, DebugMsg)
                        If (DbError) Then
                            Build_TrsProgData = ""
                            Return Build_TrsProgData
                        End If
                        errMsg = errMsg & CStr(Block + 1) & " - " & Format2(CStr(xTzNr), msg3) & vbCrLf
                    End If
                    n = Block \ 20 + 1
                    xInt = Block Mod 20
                    GroupArray(n, xInt) = xTzNr
                Next
                If (DO_DEBUGMODE = True) Then
                    DebugMsg = AddByCrLf(DebugMsg, errMsg)
                End If
            End If
            ' Every group block is emitted, empty or not, so the block count depends only on the
            ' configuration.
            For act = 1 To xByte
                For recNr = 0 To 19
                    '' die einzelnen Datenbytes (20) für den Block zusammensetzen
                    Data(recNr) = GroupArray(act, recNr)
                Next
                Array.Clear(s16, 0, 16)
                ' DataNr numbers the blocks from 3 and doubles as the TrMsg index.
                Res = o_transponder.CreateGroupIDsBlock(Data, s16, DataNr, TrsNr)
                If (Res <> 1) Then
                    errMsg = using1I("CreateGroupIDsBlock(#)", DataNr)
                    GoTo ERR_BuildTrsProgData
                End If
                AES.Encrypt4(s16, AES.ProKey(False), 10)
                xobj = ""
                For i As Integer = 0 To 15
                    xobj = xobj & hex0(s16(i), 2)
                Next
                TrMsg(DataNr) = xobj
                DataNr = DataNr + 1
            Next
        End If
        If (pr_devSingles <> 0) Then
            ' xByte becomes the number of single blocks, five 4-byte slots each, e.g. 45 \ 5 = 9.
            xByte = pr_devSingles \ 5
            Dim SingleArray(xByte, 4, 3) As Byte
            ' All slots are prefilled first: the first half with time zone 30 and ID 0, the rest
            ' with time zone 31 and ID 07 FF FF, so unused slots carry fixed values.
            For recNr = 1 To pr_devSingles
                n = recNr - 1
                act = n \ 5 + 1
                xInt = n Mod 5
                If (recNr <= (pr_devSingles \ 2)) Then
                    SingleArray(act, xInt, 0) = 30 '' 0x1E TZ0
                    SingleArray(act, xInt, 1) = 0  '' HI
                    SingleArray(act, xInt, 2) = 0  '' MI
                    SingleArray(act, xInt, 3) = 0  '' LO
                Else
                    SingleArray(act, xInt, 0) = 31 '' 0x1F TZ1
                    SingleArray(act, xInt, 1) = 7  '' HI
                    SingleArray(act, xInt, 2) = 255 '' MI
                    SingleArray(act, xInt, 3) = 255 '' LO
                End If
            Next
            If (sIDs > 0) Then
                ReDim Create_xFailed(sIDs)
                SortIntegerArray(0, sIDs, sARR, Create_xFailed, False)
                '' Startposition der Singles in der Mitte des SingleArray()
                recNr = pr_devSingles \ 2
                act = sIDs \ 2
                n = MaxI(0, recNr - act)
                act = n \ 5 + 1
                xInt = n Mod 5
                If (DO_DEBUGMODE = True) Then
                    errMsg = "SINGLE-ID - TZ" & vbCrLf
                Else
                    errMsg = ""
                End If
                For recNr = 1 To sIDs
                    n = Create_xFailed(recNr)
                    ' The six-character str0 text of the device number is split into three
                    ' two-character pieces read as hex bytes, placed after the time zone byte.
                    GrpDeviceNr = str0(sARR(n, 0), 6)
                    xTzNr = sARR(n, 1)
                    If (DO_DEBUGMODE = True) Then
                        msg3 = Get_ELS_DeviceDesc(CStr(sARR(n, 0)), DbError, DebugMsg)
                        If (DbError) Then
                            Build_TrsProgData = ""
                            Return Build_TrsProgData
                        End If
                        errMsg = errMsg & "0x" & GrpDeviceNr & " - " & Format2(CStr(xTzNr), msg3) & vbCrLf
                    End If
                    SingleArray(act, xInt, 0) = xTzNr
                    SingleArray(act, xInt, 1) = valHexStrB(Mid(GrpDeviceNr, 1, 2))
                    SingleArray(act, xInt, 2) = valHexStrB(Mid(GrpDeviceNr, 3, 2))
                    SingleArray(act, xInt, 3) = valHexStrB(Mid(GrpDeviceNr, 5, 2))
                    '' ----------------------------------------------- * 4 Bytes je Single
                    xInt = xInt + 1
                    If (xInt > 4) Then
                        act = act + 1
                        xInt = 0
                    End If
                Next
                If (DO_DEBUGMODE = True) Then
                    errMsg = errMsg & vbCrLf
                    DebugMsg = AddByCrLf(DebugMsg, errMsg)
                End If
            End If
            For act = 1 To xByte
                ' Each block takes five SINGLE_ID entries, each with a time zone and a three-byte
                ' ID.
                Dim Single_IDs(4) As SINGLE_ID
                For recNr = 0 To 4
                    ReDim Single_IDs(recNr).ID(2)
                    Single_IDs(recNr).TZ = SingleArray(act, recNr, 0)
                    Single_IDs(recNr).ID(0) = SingleArray(act, recNr, 1)
                    Single_IDs(recNr).ID(1) = SingleArray(act, recNr, 2)
                    Single_IDs(recNr).ID(2) = SingleArray(act, recNr, 3)
                Next
                '' übernehme die SingleIDs für ITT in den Transponderstring TrMsg()
                Array.Clear(s16, 0, 16)
                Res = o_transponder.CreateSingleIDsBlock(Single_IDs, s16, DataNr, TrsNr)
                If (Res <> 1) Then
                    errMsg = using1I("CreateSingleIDsBlock(#)", DataNr)
                    GoTo ERR_BuildTrsProgData
                End If
                AES.Encrypt4(s16, AES.ProKey(False), 10)
                xobj = ""
                For i As Integer = 0 To 15
                    xobj = xobj & hex0(s16(i), 2)
                Next
                TrMsg(DataNr) = xobj
                DataNr = DataNr + 1 '' nächster Transponderstring
            Next
        End If

        If (fIDs > 0) Then
            ' UBound of FailedARR is the number of rights rows read in PRO_GetDeviceRechte, so
            ' subtracting the failures gives the assigned count, e.g. 30 rights with 4 failures
            ' report 26.
            DataNr = UBound(FailedARR, 1)
            DataNr = DataNr - fIDs
            If (DO_DEBUGMODE = True) Then
                If (DataNr = 1) Then
                    errMsg = "1 authorisation found."
                Else
                    errMsg = using1I("# authorisations found.", DataNr)
                End If
                errMsg = errMsg & vbCrLf & StringS("_", 40) & vbCrLf & vbCrLf
            Else
                errMsg = ""
            End If
            ' With one failure the device description is looked up even outside debug mode, so a
            ' lookup error still aborts the build.
            If (fIDs = 1) Then
                '' 1 authorisation failed to register
                GrpDeviceNr = Get_ELS_DeviceDesc(CStr(FailedARR(1, 0)), DbError, DebugMsg)
                If (DbError) Then
                    Build_TrsProgData = ""
                    Return Build_TrsProgData
                End If
                xTzNr = FailedARR(1, 1)
                If (DO_DEBUGMODE = True) Then
                    errMsg = errMsg & "1 authorisation failed to assign." & vbCrLf
                    errMsg = Format2(errMsg, using1S("Device: #", AddHk(GrpDeviceNr) & " - " & using1I("Timezone: #", xTzNr)))
                End If
            Else
                '' # authorisations failed to register.
                If (DO_DEBUGMODE = True) Then
                    errMsg = errMsg & using1I("# authorisations failed to assign.", fIDs) & vbCrLf & "("
                End If
                ' At most ten failures are listed; an eleventh adds a trailing marker and stops
                ' the list.
                For act = 1 To fIDs
                    If (act > 10) Then
                        errMsg = errMsg & ", .........."
                        Exit For
                    End If
                    If (DO_DEBUGMODE = True) Then
                        GrpDeviceNr = Get_ELS_DeviceDesc(CStr(FailedARR(act, 0)), DbError, DebugMsg)
                        If (DbError) Then
                            Build_TrsProgData = ""
                            Return Build_TrsProgData
                        End If
                        xTzNr = FailedARR(act, 1)
                        If (act > 1) Then errMsg = errMsg & "," & vbCrLf
                        errMsg = errMsg & using1S("Device: #", AddHk(GrpDeviceNr) & " - " & using1I("Timezone: #", xTzNr))
                    End If
                Next
                If (DO_DEBUGMODE = True) Then
                    errMsg = errMsg & ")"
                End If
            End If
            If (DO_DEBUGMODE = True) Then
                DebugMsg = AddByCrLf(DebugMsg, errMsg)
            End If
            ' ProgIncomplete reports the failures, but the data is still returned.
            ProgIncomplete = fIDs
        Else
            If (DO_DEBUGMODE = True) Then
                Dim xNameVorname As String = NameVorname(xName, xVorname)
                Dim trsName As String = KartenName(xStammNr, xKartenNr, xNameVorname)
                errMsg = using1S("Transponder: '#' successfully verified.", trsName)
                errMsg = errMsg & vbCrLf
                ' Without failures, UBound of FailedARR equals the number of rights read, or 0
                ' when PRO_GetDeviceRechte returned before resizing it.
                recNr = UBound(FailedARR, 1)
                If (recNr = 1) Then
                    errMsg = errMsg & "INFO: 1 (intelligent) authorisation is assigned."
                Else
                    errMsg = errMsg & using1I("INFO: # (intelligent) authorisations are assigned.", recNr)
                End If
                errMsg = errMsg & using2I(" [#/#]", gIDs, sIDs)
                errMsg = errMsg & vbCrLf & vbCrLf
                errMsg = errMsg & using1S("Programming is valid until #", DateTimeDbToGr(xGueltigBis, False))
                errMsg = errMsg & vbCrLf & StringS("-", 80)
                DebugMsg = AddByCrLf(DebugMsg, errMsg)
            End If
        End If

        ' Joins blocks 3 to 15, 13 blocks of 32 hex characters, 416 in all; any other length means
        ' the configuration did not fill exactly 13 blocks, and nothing is returned.
        errMsg = TrMsg(3)
        For act = 4 To 15
            errMsg = errMsg & TrMsg(act)
        Next
        If (Len(errMsg) <> 416) Then
            '' Internal error in Build_TrsProgData().!'
            MsgBox1("Internal error in Build_TrsProgData().!", MsgBoxStyle.Critical, "")
            Return ""
        End If
        Return errMsg


' All DOMTransponder failures end here; the message names the failed method, and the result is
' empty.
ERR_BuildTrsProgData:
        errMsg = "Error: GenTrsData.DOMTransponder." & errMsg
        MsgBox1(errMsg, MsgBoxStyle.Exclamation, "")
        Return ""


    End Function

    Private Function Update_TrsProgDates(ByRef DebugMsg As String) As Boolean
        ' Returns True without doing any work, so step 3 of Check_NextStammNr always succeeds.
        Return True
    End Function

    Private Function Check_ITT_Stamms(ByRef DebugMsg As String) As Boolean
        ' Returns True without doing any work, so step 4 of Check_NextStammNr always succeeds.
        Return True
    End Function

    ''' <summary>
    ''' Verifies that the configuration loads, connecting first when needed, and records the outcome
    ''' in ElsConOk. On success it closes the connection only if it opened it here. On failure it
    ''' closes any open connection, including one the caller opened earlier.
    ''' </summary>
    Public Function Check_ElsIttConfig(ByRef DebugMsg As String) As Boolean
        Dim ConnectedHere As Boolean
        If (ELS5_Connected = False) Then
            If (els5_ConnectAsQuadalin(DebugMsg) = False) Then
                ElsConOk = False
                GoTo Finished
            End If
            ConnectedHere = True
        End If

        ElsConOk = True
        '' Started verify: ELS5 ISRV Config...
        DebugMsg = AddByCrLf(DebugMsg, "Started verify: ELS5 ISRV Config...")
        If (Get_ELS_Config(DebugMsg) = False) Then
            '' Verify done with error.!
            DebugMsg = AddByCrLf(DebugMsg, "Verify done with error.!")
            ElsConOk = False
        Else
            '' Verify done.
            DebugMsg = AddByCrLf(DebugMsg, "Verify done.")

            If (ConnectedHere AndAlso els5_DisconnectQuadalin(DebugMsg) = True) Then
                '' ELS database connection closed.
                DebugMsg = AddByCrLf(DebugMsg, "ELS database connection closed.")
            End If
            Return True
        End If

Finished:
        If (els5Connected = True) Then
            els5_DisconnectQuadalin(DebugMsg)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Works in steps chosen by StammNr and is called repeatedly. On entry, below 0 returns True at
    ''' once; 0 starts a full pass with a configuration check; 1 checks one transponder by
    ''' tTyp2/tSNr8; 2 checks transponders changed since the last pass; 3 and 4 run their steps and
    ''' hand back 2 and 3; any other value continues after that StammNr. At most four records are
    ''' read per call. It returns True with the last handled StammNr when more may follow, True with
    ''' -1 when done, and False with -1 on error or cancel.
    ''' </summary>
    Public Function Check_NextStammNr(ByRef StammNr As Integer, ByRef DebugMsg As String, _
                            Optional ByVal tTyp2 As String = "", Optional ByVal tSNr8 As String = "") As Boolean
        ' #######################################################################################
        '            <<<<<<<<<<<<< Prüfe die nächsten Stammsätze für ELS5-ITT >>>>>>>>>>>>>>>>>>>
        ' Return = False, wenn Error / abgebrochen,
        '          True, wenn Prüfung erfolgreich,
        '          StammNr  > 0, wenn Prüfung nicht abgeschlossen und nächster Aufruf ab StammNr
        Static LastDate As String = "" '' Datum der letzten Prüfung
        ' Static values persist across calls: LastDate is the start time of the last completed
        ' pass, and MaxDB is the start time of the current one.
        Static MaxDB As String = ""
        Static LastStammNr As Integer
        Dim rec() As String = New String(13) {} '' Parameter für Build_TrsProgData
        Dim DbError As Boolean
        Dim UpdError As Boolean
        Dim ProgIncomplete As Integer

        If (StammNr < 0) Then
            Return True
        End If

        Dim StammNr_done As Boolean = (StammNr = 0) '' 1. Aufruf von Check_NextStammNr
        Dim TrsNr_done As Boolean = (StammNr = 1)
        Dim TrsDat_done As Boolean = (StammNr = 2)
        Dim Stamm_done As Boolean = (StammNr = 3)
        Dim Trs_deleted As Boolean = (StammNr = 4)
        ' LastDate is initialised only on the very first call, so the first changed-only pass
        ' compares against that moment.
        If (StammNr_done = True) Then
            If (LastDate = "") Then
                LastDate = DateToDateTimeDB(Now)
                MaxDB = LastDate
            End If
            LastStammNr = 100000

        End If
        ' ElsConDone and ElsConOk are shared status flags; the connection stays open between calls
        ' and is closed only on the failure path.
        ElsConDone = True
        If (els5Connected = False) Then
            If (els5_ConnectAsQuadalin(DebugMsg) = False) Then
                ElsConOk = False
                GoTo CheckFinished
            End If
        End If
        ElsConOk = True
        If (StammNr_done = True) Then
            '' Started verify: ELS-ITT-Config...
            DebugMsg = AddByCrLf(DebugMsg, "Started verify: ELS-ITT-Config...")
            If (Get_ELS_Config(DebugMsg) = False) Then
                '' Verify done with error.!
                DebugMsg = AddByCrLf(DebugMsg, "Verify done with error.!")
                ElsConOk = False
                GoTo CheckFinished
            End If
            '' Verify done.
            DebugMsg = AddByCrLf(DebugMsg, "Verify done.")
            '' Started verify: All transponders...
            DebugMsg = AddByCrLf(DebugMsg, "Started verify: All transponders...")

            ' MaxDB is taken before reading, so records changed during the pass are newer than the
            ' next LastDate and are checked again.
            MaxDB = DateToDateTimeDB(Now)

        ElseIf (TrsDat_done = True) Then
            DebugMsg = AddByCrLf(DebugMsg, "Started verify: Changed transponders...")
            MaxDB = DateToDateTimeDB(Now)
        ElseIf (Stamm_done = True) Then
            DebugMsg = AddByCrLf(DebugMsg, "Started verify: TrsProgDates...")
            If (Update_TrsProgDates(DebugMsg) = False) Then
                '' Verify done with error.!
                DebugMsg = AddByCrLf(DebugMsg, "Verify done with error.!")
                GoTo CheckFinished
            End If
            Check_NextStammNr = True
            '' Verify done.
            DebugMsg = AddByCrLf(DebugMsg, "Verify done.")
            ForceStammNrUpdateCnt = 0
            StammNrUpdateDone = False
            ' Hands back 2 so that the next call runs the changed-transponder step.
            StammNr = 2
            GoTo ExitSuccessful

        ElseIf (Trs_deleted = True) Then
            DebugMsg = AddByCrLf(DebugMsg, "Started verify: Deleted transponders...")
            If (Check_ITT_Stamms(DebugMsg) = False) Then
                '' Verify done with error.!
                DebugMsg = AddByCrLf(DebugMsg, "Verify done with error.!")
                GoTo CheckFinished
            End If
            Check_NextStammNr = True
            '' Verify done.
            DebugMsg = AddByCrLf(DebugMsg, "Verify done.")
            Stamm_done = False
            ' Hands back 3 so that the next call runs the TrsProgDates step.
            StammNr = 3
            GoTo ExitSuccessful
        End If

        Dim xField As String = "StammNr,StammTyp,TransponderSNr,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,gesperrt,Gueltig_von,Gueltig_bis,LetzteAenderung_am,TransponderTyp,ST_S1,ST_S2,ST_T1,ST_T2,ST_S3,ST_C7,ST_C8,ExtensionParticipation"
        Dim xWhere As String
        Dim xOrder As String
        ' Step 1 selects by type and serial with quotes doubled. Otherwise only type '0C' rows
        ' after StammNr are read, in StammNr order, and unless ElsCheckAll is set only rows
        ' changed after LastDate.
        If (TrsNr_done = True) Then
            xWhere = using2S("where (TransponderTyp='#') and (TransponderSNr='#')", Replace(tTyp2, "'", "''"), Replace(tSNr8, "'", "''"))
            xOrder = ""
        Else
            If (ElsCheckAll = True) Then
                xWhere = using1I("where (TransponderTyp='0C') and (StammNr > #)", StammNr)
            Else
                xWhere = using2S("where (TransponderTyp='0C') and (StammNr > #) and (LetzteAenderung_am > #)", CStr(StammNr), OdbcConELS.Convert_DateTime(LastDate))
            End If
            xOrder = "order by StammNr"
        End If
        ' Rows per call; record is sized (4, 22) and read 1-based, with columns in xField order.
        Dim MaxRecords As Integer = 4
        Dim nFelder As Integer = 22
        Dim msg2 As String
        Dim msg3 As String
        Dim record(,) As String
        ReDim record(MaxRecords, nFelder)
        Dim ActRecord As Integer
        Dim EndOfTable As Boolean
        ' ---------------------------------------------------------------
        ' Prüfe alle Transponder
        ' ---------------------------------------------------------------
        If (OdbcConELS.ODBC_ReadXRowsXFields("quadalin.Stamms", xField, xWhere, xOrder, nFelder, _
                                MaxRecords, record, 100, ActRecord, EndOfTable, DebugMsg, 0, 4) = False) Then
            ElsConOk = False
            GoTo CheckFinished
        End If

        Dim ix As Integer
        Dim TrsDat As Boolean
        Dim UpdDat As Boolean
        Dim ChangeReq As Boolean
        Dim FullProgData As Boolean
        For ix = 1 To ActRecord
            StammNr = valI(record(ix, 1))
            Dim xAenderung As String = record(ix, 13)
            Dim xTransponderTyp As String = record(ix, 14)
            Dim xST_S1 As Integer = valI(record(ix, 15))
            Dim xST_S2 As Integer = valI(record(ix, 16))
            Dim xST_T2 As String = record(ix, 18)
            Dim xST_C7 As String = record(ix, 20)
            Dim xST_C8 As String = record(ix, 21)
            Dim xTrsProgData As String
            ' An ST_C7 of exactly 224 characters holds the 19-character date of the stored data,
            ' 13 spaces and the first 192 data characters; any other length counts as no stored
            ' data.
            If (xST_C7.Length = 224) Then
                '' die ersten 19 Stellen sind das Datum der letzten TrsProgData
                xTrsProgData = Mid(xST_C7, 1, 19)
            Else
                xTrsProgData = ""
            End If
            ' Only type '0C' with ST_S1 = 1 and ST_S2 = -1 is rebuilt.
            TrsDat = ((xTransponderTyp = "0C") AndAlso (xST_S1 = 1) AndAlso (xST_S2 = -1))
            UpdDat = False
            ChangeReq = ElsCheckAll And TrsDat
            If (DO_DEBUGMODE = True) Then
                '' Verifying SID: #
                msg2 = "Verifying SID: " & CStr(StammNr) & " - " & record(ix, 3) & " - " & NameVorname(record(ix, 5), record(ix, 6))
                DebugMsg = AddByCrLf(DebugMsg, msg2)
            End If
            If (TrsDat = False) Then
                If (DO_DEBUGMODE = True) Then
                    msg2 = "Transponder is not in Auth.-Mode.!"
                    DebugMsg = AddByCrLf(DebugMsg, msg2)
                    If (ElsCheckAll = True) Then
                        msg2 = StringS("-", 80)
                        DebugMsg = AddByCrLf(DebugMsg, msg2)
                    End If
                End If
            End If
            ' Data is rebuilt when none is stored, when the stored date is older than
            ' LetzteAenderung_am, or for every qualifying row when ElsCheckAll is set.
            If (xTrsProgData = "") Then
                UpdDat = True
            Else
                '' Suche: gibt es einen neueren Eintrag im Stamm
                Dim StammDate As Date
                Dim ProgDate As Date
                StammDate = DateTimeDBToDate(xAenderung)
                ProgDate = DateTimeDBToDate(xTrsProgData)
                If (ProgDate < StammDate) Then
                    ChangeReq = True
                End If
            End If
            If TrsDat AndAlso (UpdDat Or ChangeReq) Then
                FullProgData = True
                Dim NichtGueltig As Boolean = False
                Dim GueltigBisDB As String = ""
                ' rec(0) takes ST_T2, rec(1..12) take the columns StammNr..Gueltig_bis, and
                ' rec(13) takes ExtensionParticipation, matching what Build_TrsProgData reads.
                rec(0) = xST_T2
                Dim i As Integer
                For i = 1 To 12
                    rec(i) = record(ix, i)
                Next
                rec(13) = record(ix, 22) '' ExtensionParticipation
                ' Always builds full data with the fixed SetValidTo argument; an empty result,
                ' from DOMTransponder errors or a wrong length, writes nothing.
                Dim dParam As String = Build_TrsProgData(rec, FullProgData, DebugMsg, DbError, NichtGueltig, GueltigBisDB, ProgIncomplete, "00173201")
                If (DbError = True) Then
                    ElsConOk = False
                    GoTo CheckFinished
                End If
                DoEvents(False)
                DoEvents(False)
                DoEvents(False)
                DoEvents(False)
                If (dParam <> "") Then
                    ' The stored 416 characters are ST_C7 from position 33 (19 + 13 + 1) plus
                    ' ST_C8; only a difference triggers an update.
                    Dim xdata As String = Mid(xST_C7, 33) & xST_C8
                    If (dParam <> xdata) Then
                        If (DO_DEBUGMODE = True) Then
                            msg2 = "TrsProgData has been changed, updating database"
                            DebugMsg = AddByCrLf(DebugMsg, msg2)
                            msg2 = StringS("-", 80)
                            DebugMsg = AddByCrLf(DebugMsg, msg2)
                        End If
                        '' neue TrsProgData mit Datum in ST_C7 / ST_C8 speichern
                        xST_C7 = DateToDateTimeDB(Now) & StringS(" ", 13) & Mid(dParam, 1, 192)
                        xST_C8 = Mid(dParam, 193)
                        msg3 = "update quadalin.Stamms set "
                        msg3 = msg3 & "ST_S3=1"
                        msg3 = msg3 & ",ST_C7=" & AddHk(xST_C7)
                        msg3 = msg3 & ",ST_C8=" & AddHk(xST_C8)
                        msg3 = msg3 & " " & WhereStammNr(StammNr)
                        ' A failed update ends the pass through CheckFinished, which closes the
                        ' connection and returns False.
                        If (OdbcConELS.ODBC_ExecUpdateStatement("quadalin.Stamms", msg3, 0, UpdError, True, DebugMsg) = False) Then
                            GoTo CheckFinished
                        End If
                    End If
                End If
            End If
            If (ElsCheckAll = True) Then
                LastStammNr = StammNr
            End If
            DoEvents(False)
            DoEvents(False)
            DoEvents(False)
            DoEvents(False)
            ' CancelProgram aborts the pass. When HandleTrsDataActive and CheckStammNrActive are
            ' both set, the batch stops early, so the next call continues after this StammNr.
            If (CancelProgram = True) Then
                GoTo CheckFinished
            End If
            If (HandleTrsDataActive = True) And (CheckStammNrActive = True) Then
                Exit For
            End If
        Next

        ' A full batch of four rows, or an early stop before the last row, means more may follow:
        ' return True with StammNr at the last handled row. After a normal loop ix is ActRecord +
        ' 1, and after Exit For it is at most ActRecord.
        If (ActRecord >= MaxRecords) Or ((TrsNr_done = False) And (ix < ActRecord)) Then
            Return True
        End If
        If (TrsNr_done = False) Then
            '' Verify transponders done.
            DebugMsg = AddByCrLf(DebugMsg, "Verify transponders done.")
            ' The pass is complete: the next changed-only pass compares against this pass's start
            ' time, and full checking is switched off.
            LastDate = MaxDB
            ElsCheckAll = False
        End If
        If (TrsNr_done = True) Then
            ' For step 1, a StammNr still equal to 1 means no matching row was read; otherwise
            ' that row becomes StammData.
            If (StammNr = 1) Then
                StammNr = -1
                StammData.Initialize()
            Else
                Build_StammData(record)
            End If
        Else
            StammNr = -1
        End If
        GoTo ExitSuccessful
' Failure path: closes the connection if it is open and returns False with StammNr -1.
CheckFinished:
        If (els5Connected = True) Then
            If (els5_DisconnectQuadalin(DebugMsg) = True) Then
                '' ELS database connection closed.
                DebugMsg = AddByCrLf(DebugMsg, "ELS database connection closed. (FctFailed)")
            End If
        End If
        StammNr = -1
        Return False

ExitSuccessful:
        Return True

    End Function

    '################################################################
    '################# Verbinden mit der ELS Datenbank ##############
    '################################################################

    Public Property els5_RunAsThread() As Boolean
        Get
            ' Passes the threading flag straight through to the ODBC object.
            Return OdbcConELS.ODBC_RunAsThread
        End Get
        Set(ByVal value As Boolean)
            OdbcConELS.ODBC_RunAsThread = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when already connected. Otherwise GDNP fills the database name and password,
    ''' the ODBC object is initialised for the configured database type and opened with DB_DSN, and
    ''' only then is els5Connected set.
    ''' </summary>
    Private Function els5_ConnectAsQuadalin(ByRef DebugMsg As String) As Boolean
        '' Verbindung nur öffnen, wenn sie geschlossen ist
        If (els5Connected = True) Then Return True
        Dim Database As String = ""
        Dim xpass As String = ""
        GDNP(Database, xpass)
        OdbcConELS.ODBC_Init(USE_MSSQL, USE_FBSQL)
        If (OdbcConELS.ODBC_OpenDatabase(Database, xpass, DB_DSN, DebugMsg) = False) Then
            Return False
        End If
        Dim psMsg As String = using1S("Connection to database: '#' opened...", DB_START)
        DebugMsg = AddByCrLf(DebugMsg, psMsg)
        els5Connected = True
        Return True
    End Function

    Public Function els5_DisconnectQuadalin(ByRef DebugMsg As String) As Boolean
        If (els5Connected = False) Then Return True
        ' The flag is cleared after the close attempt even when closing fails, after a 100 ms wait
        ' through xWait.
        els5_DisconnectQuadalin = OdbcConELS.ODBC_CloseDatabase(DB_DSN, DebugMsg)
        xWait = 100
        els5Connected = False
    End Function

    ''' <summary>
    ''' Writing a value starts a wait of that many milliseconds and loops with DoEvents until
    ''' xWaitTimer reports the end.
    ''' </summary>
    Private WriteOnly Property xWait() As Integer
        Set(ByVal value As Integer)
            xWaitTimer(value, 1)
            While (xWaitTimer(0, 2) = False)
                DoEvents(False)
            End While
        End Set
    End Property

    ''' <summary>
    ''' Mode 1 stores the start tick and duration in static variables, and mode 2 reports whether
    ''' the time has passed; because the state is static, only one wait is tracked at a time. For
    ''' example, a start of 1000 with 100 ms gives False at tick 1050 and True at 1100.
    ''' </summary>
    Private Function xWaitTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTime As Integer
        Static msecTime As Integer
        Dim ActTime As Integer
        Select Case mode
            Case 1
                StartTime = Get_TickCount()
                msecTime = msec
            Case 2
                ActTime = Get_TickCount()
                ' A tick count lower than the start, as after the counter wraps, ends the wait at
                ' once.
                If ((StartTime > ActTime) Or ((ActTime - StartTime) >= msecTime)) Then
                    msecTime = 0
                    Return True
                End If
        End Select
    End Function

End Class
