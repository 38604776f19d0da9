' Keeps the event history. It decodes raw event records read from access devices, maps their codes
' to event numbers and log groups, and stores them in the event tables with a duplicate check. It
' also maintains the blacklist, Stamm and device change-history tables and shows stored rows in
' list views. Device reads enter through Get_Events or Insert_EventBlock. These lock the event
' tables with Lock_EventTables, call Write_History once per record without committing, and commit
' in batches. Write_History relies on xEventDesc, xLogNr and xZEBucDesc, so Read_EventDesc and
' Read_ZEBucDesc must have filled them first. Clocking records go either to a random-access log
' file, which AppendLogZutritt later moves to a second file, or to a transfer table.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports cyvilor
Imports System.Windows.Forms
Module HISTORY1

    ''' <summary>
    ''' UNKNOWN_EVENT is the event number stored for codes that no mapping recognises. Its
    ''' neighbours are used in EreigLogDataType.EreigNr as markers: 253 (UNKNOWN_EVENT-3) for
    ''' filtered, 254 for block-marker and 255 for empty records. Write_EventLog prints these with
    ''' x, dash and dot fillers.
    ''' </summary>
    Public Const UNKNOWN_EVENT As Integer = 256
    Public Const MAX_EREIGNISGRUPPE As Short = 5
    ''' <summary>
    ''' Upper bound of xEventDesc and xLogNr, so event numbers 0 to 299 each have a slot.
    ''' Get_Events_lv1 clamps stored numbers to it before indexing, and Read_EventDesc reports table
    ''' rows outside it instead of storing them.
    ''' </summary>
    Public Const MAX_EREIGNISNR As Short = 299
    Public Const MAX_GERAETETYP As Short = 20
    ''' <summary>
    ''' Bounds xZEBucDesc to indices 0 to 4. Read_ZEBucDesc reports rows with other booking numbers
    ''' instead of storing them.
    ''' </summary>
    Public Const MAX_ZE_BUCHUNG As Short = 4

    ''' <summary>
    ''' Image indices for the items Get_Events_lv1 inserts. The icon is chosen from the row's
    ''' EreignisLogNr, and ICON_STAMM marks the group header rows of the -7 search mode.
    ''' </summary>
    Const ICON_ALARM As Integer = 1
    Const ICON_ZUTRITT As Integer = 2
    Const ICON_ZVERSUCH As Integer = 3
    Const ICON_SYSTEM As Integer = 4
    Const ICON_STAMM As Integer = 5
    Const ICON_OTHEREVENT As Integer = 6

    ''' <summary>
    ''' Values of the EreignisLogNr column. Get_Events_lv1 writes the same numbers as literals into
    ''' its filters: search codes -2 to -6 select log numbers 0 to 4.
    ''' </summary>
    Public Const LOG_SYSTEM As Integer = 0
    Public Const LOG_ZUTRITT As Integer = 1
    Public Const LOG_ZVERSUCH As Integer = 2
    Public Const LOG_ALARM As Integer = 3
    Public Const LOG_SONSTIG As Integer = 4

    ''' <summary>
    ''' Shared record buffer. Write_KomGeh1 fills it field by field before storing it, and
    ''' AppendLogZutritt reuses it while copying. Len(komgehRec) is the record length of both
    ''' random-access log files.
    ''' </summary>
    Public komgehRec As KomGehRecType
    ''' <summary>
    ''' Random-access file that Write_KomGeh1 appends clocking records to when ELS_ZA_KOMGEH is off.
    ''' AppendLogZutritt moves its records to the end of ZUTRITT_X_LOGFILE and then empties it.
    ''' </summary>
    Public ZUTRITT_LOGFILE As String
    Public ZUTRITT_X_LOGFILE As String

    ''' <summary>
    ''' Two history forms, addressed by the hIndex argument of Get_Events_lv1, which writes the list
    ''' title into the chosen form's lblTitle.
    ''' </summary>
    Public historyFX(1) As historyF
    Public historyFX_loaded(1) As Boolean

    ''' <summary>
    ''' Filled by Read_EventDesc. Each slot holds the description of that event number, or "(n)"
    ''' when the table has no row for n, so every number in range displays something.
    ''' </summary>
    Public xEventDesc(MAX_EREIGNISNR) As String
    Public xZEBucDesc(MAX_ZE_BUCHUNG) As String
    ''' <summary>
    ''' Maps an event number to its log group (EreignisLogNr); -1 means the number is not defined.
    ''' Write_History reads it to classify every decoded event, so Read_EventDesc must run before
    ''' any import.
    ''' </summary>
    Public xLogNr(MAX_EREIGNISNR) As Integer

    ''' <summary>
    ''' Both are yyyymmdd integers, today and the first valid day. CheckIfEventInDateRange computes
    ''' them and reuses them while the calendar date stays the same.
    ''' </summary>
    Public xActualDate As Integer
    Public xValidDate As Integer
    Public xLfdNr As Integer

    ''' <summary>
    ''' Handshake between Lock_EventTables and LockThread. LockThreadResult is 0 while the update
    ''' runs, 1234 after success and -1 after failure.
    ''' </summary>
    Private EventLockThread As Threading.Thread
    ''' <summary>
    ''' Collects valid-to entries from HandleValidToData1 until a matching access event consumes
    ''' them in HandleValidToData2. Entries are joined with "_". Each is the device serial, matched
    ''' on its first 8 characters, followed by a 19-character "yyyy-mm-dd hh:mm:ss" stamp.
    ''' </summary>
    Private ValidToData As String
    Private LockThreadResult As Integer

    ''' <summary>
    ''' Returns True when the blacklist row for the combined token key has DeInitialisiert "0" or
    ''' "1". Any other value, including the empty result this module treats as a missing row, gives
    ''' False. On a database error DbError is set and False is returned, so callers must check
    ''' DbError to tell "not listed" from "lookup failed".
    ''' </summary>
    Public Function Get_StammBlacklisted(ByVal tTypSNr1X As String, ByRef DbError As Boolean) As Boolean

        Dim tab1 As String
        Dim retval As Boolean
        Dim ffields, fwhere As String
        Dim wert As String

        tab1 = "quadalin.Stamm_Blacklist"
        ffields = "DeInitialisiert"
        fwhere = "where TransponderTypSNr=" & AddHk(tTypSNr1X)
        wert = Get_Field(tab1, ffields, fwhere, DbError)
        If Not DbError Then
            If (wert = "0") _
            Or (wert = "1") Then
                retval = True
            Else
                retval = False
            End If
        End If
        Return retval

    End Function

    ''' <summary>
    ''' Updates the de-init flag of an existing blacklist row from an event, and only in
    ''' PRO_TRSMODE_INTELLIGENT mode. Returns True without writing when no row exists or when the
    ''' event is older than the row's last change, so a replayed old event cannot overwrite a newer
    ''' blacklist edit. Returns False after a read error or a failed update.
    ''' </summary>
    Public Function DeInit_StammBlacklisted(ByVal tTypSNr1X As String, ByVal DeInitFlag As Integer, ByVal erDatum As String,
                                            ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Dim tab1 As String
        Dim xfields, fwhere, xSet As String

        Dim blVal As String
        Dim blTs As Double
        Dim erDat As Double
        Dim DataDone As Boolean

        Dim DbError As Boolean

        If Not PRO_TRSMODE_INTELLIGENT Then
            Return True
        End If

        tab1 = "quadalin.Stamm_Blacklist"
        xfields = "LetzteAenderung_am"
        fwhere = "where TransponderTypSNr=" & AddHk(tTypSNr1X)
        blVal = Get_Field(tab1, xfields, fwhere, DbError)
        If DbError Then
            Exit Function
        End If

        If blVal = "" Then
            Return True
        End If

        ' Both timestamps are compared as numbers from DateTimeDbToDouble. For an event one hour
        ' earlier than LetzteAenderung_am, erDat is smaller than blTs and the function returns
        ' True here without any update.
        erDat = DateTimeDbToDouble(erDatum)
        blTs = DateTimeDbToDouble(blVal)

        If erDat < blTs Then
            Return True
        End If

        xSet = "DeInitialisiert=" & CStr(DeInitFlag)
        xSet = xSet & ",BL_TS=" & Convert_DateTime(erDatum)

        ' The update reuses fwhere, so only this token's row changes. DoCommit decides whether
        ' SQL_ExecUpdateStatement commits; Write_History passes False to keep the change inside
        ' its own transaction.
        xfields = using2S("update # set # ", tab1, xSet) & fwhere

        If SQL_ExecUpdateStatement(tab1, "", "", xfields, 0, DataDone, , , DoCommit) Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Makes sure a token is in the blacklist table and announces it to the devices with an online
    ''' "BL" command. It only runs in intelligent mode with IndexNr -1; otherwise it returns True at
    ''' once. An existing row sets InBlacklistFound and is rewritten only when UpdateIfExists is
    ''' set; a missing row is inserted. True comes back only when both the database step and
    ''' Send_OnlineCmd succeed.
    ''' </summary>
    Public Function Write_StammBlacklisted(ByVal tTypSNr10 As String, ByVal IndexNr As Integer,
                                           ByVal DeInitFlag As Integer, ByVal NameVorname As String,
                                           ByVal ProgDateTime As String, ByVal ProgGUbis As String,
                                           ByVal UpdateIfExists As Boolean, ByRef InBlacklistFound As Boolean,
                                           ByVal uid As String, ByVal StammMndt As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim tab1 As String
        Dim xfields, fwhere, xSet As String
        Dim wert As String
        Dim DataDone As Boolean
        Dim xerDatum As String
        Dim DbError As Boolean

        InBlacklistFound = False
        If Not PRO_TRSMODE_INTELLIGENT Then
            Return True
        End If
        If IndexNr <> -1 Then
            Return True
        End If


        tab1 = "quadalin.Stamm_Blacklist"
        xfields = "DeInitialisiert"
        fwhere = "where TransponderTypSNr=" & AddHk(tTypSNr10)
        wert = Get_Field(tab1, xfields, fwhere, DbError)
        If DbError Then
            Exit Function
        End If

        ' A non-empty DeInitialisiert value means the row exists. The command payload is the token
        ' key followed by at most 20 characters of the name: key "0A12345678" with name
        ' "ABCDEFGHIJKLMNOPQRSTUV" sends "0A12345678ABCDEFGHIJKLMNOPQRST".
        If wert <> "" Then
            InBlacklistFound = True
            If UpdateIfExists Then
                xSet = "DeInitialisiert=" & CStr(DeInitFlag)
                xSet = xSet & ",NameVorname=" & AddHk(NameVorname)
                xSet = xSet & ",Programmiert_am=" & Convert_DateTime(ProgDateTime)
                xSet = xSet & ",Prog_Gueltig_bis=" & Convert_DateTime(ProgGUbis)
                xSet = xSet & ",LetzteAenderung_am=now(*)"
                xSet = xSet & ",LetzteAenderung_von=" & AddHk(uid)
                xSet = xSet & ",MandantNr=" & CStr(StammMndt)
                xfields = using2S("update # set # ", tab1, xSet) & fwhere

                If Not SQL_ExecUpdateStatement(tab1, "", "", xfields, 0, DataDone, , , DoCommit) Then
                    Exit Function
                End If
            End If

            xSet = tTypSNr10 & StringMaxChars(NameVorname, 20)
            If Send_OnlineCmd("BL", 0, DeInitFlag, xSet, DoCommit, 0, False) Then
                Return True
            End If
            Exit Function
        End If

        'wert not found

        xSet = AddHk(tTypSNr10) & ","
        ' The insert has no column list, so the values must follow the table's column order: key,
        ' flag, name, programmed date, valid-until date, five null columns, change time, user and
        ' MandantNr.
        xSet = xSet & CStr(DeInitFlag) & ","
        xSet = xSet & AddHk(NameVorname) & ","
        xSet = xSet & Convert_DateTime(ProgDateTime) & ","
        xSet = xSet & Convert_DateTime(ProgGUbis) & ","
        xSet = xSet & "null,null,null,null,null,"
        xSet = xSet & "now(*),"
        xSet = xSet & AddHk(uid) & ","
        xSet = xSet & CStr(StammMndt)

        ' using2S fills each "#" with its arguments in order, giving "insert into <table> values
        ' (<list>)".
        xerDatum = using2S("insert into # values (#)", tab1, xSet)

        If SQL_ExecInsertStatement(tab1, "", "", xerDatum, 0, DataDone, , , DoCommit) Then
            xSet = tTypSNr10 & StringMaxChars(NameVorname, 20)
            If Send_OnlineCmd("BL", 0, DeInitFlag, xSet, DoCommit, 0, False) Then
                Return True
            End If
        End If


    End Function

    ''' <summary>
    ''' Reads one Stamms row for StammNr and passes its fields to Write_StammHistory. TransponderTyp
    ''' and TransponderSNr are joined into the combined key used by the history table. Returns False
    ''' without writing when the read fails or no row matches.
    ''' </summary>
    Public Function Write_StammHistory_X(ByVal StammNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Dim tab1, fields, xwhere As String
        Dim StammTyp, KartenNr, tTypSNr1X, xName, xVorname As String
        Dim ret As Boolean
        Dim xData(,) As String
        Dim anz, cols, zeincount As Integer
        Dim dbError As Boolean
        Dim ZE_Buchung_Ok As Integer
        Dim StammMndt As Integer

        anz = 1
        cols = 8

        tab1 = "quadalin.Stamms"
        fields = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,StammTyp,ZE_Buchung_Ok,MandantNr"

        xwhere = WhereStammNr(StammNr)

        ' xData is sized (1, 8) but used 1-based: row 1, and columns 1 to 8 in the order of the
        ' fields list.
        ReDim xData(anz, cols)

        If ReadXRowsXFields(tab1, fields, xwhere, "", cols, anz, xData, 100, zeincount, dbError) Then
            If zeincount > 0 Then
                tTypSNr1X = xData(1, 1) & xData(1, 2)
                KartenNr = xData(1, 3)
                xName = xData(1, 4)
                xVorname = xData(1, 5)
                StammTyp = xData(1, 6)
                ZE_Buchung_Ok = valI(xData(1, 7))
                StammMndt = valI(xData(1, 8))

                ret = Write_StammHistory(tTypSNr1X, KartenNr, xName, xVorname, StammNr, StammTyp, ZE_Buchung_Ok,
                                     uid, StammMndt, DoCommit)
            End If

        End If

        Return ret

    End Function

    ''' <summary>
    ''' Appends one snapshot row to Stamm_History, stamped with the database time. Name and first
    ''' name are cut to 40 characters, and optional values pass through EncloseOrNull. The values
    ''' list is positional, so it must follow the table's column order. Returns False when the
    ''' insert fails.
    ''' </summary>
    Public Function Write_StammHistory(ByVal tTyp2SNrX As String, ByVal KartenNr As String,
                                 ByVal xName As String, ByVal xVorname As String, ByVal StammNr As Integer, ByVal StammTyp As String,
                                 ByVal ZE_Buchung_Ok As Integer, ByVal uid As String, ByVal StammMndt As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim xData, xStr, xField As String
        Dim DataDone As Boolean

        xStr = StringMaxChars(xName, 40)
        xField = StringMaxChars(xVorname, 40)

        xData = "now(*)," & AddHk(tTyp2SNrX) & "," & EncloseOrNull(KartenNr) & ","
        xData = xData & AddHk(xStr) & "," & EncloseOrNull(xField) & ","
        xData = xData & CStr(StammNr) & "," & AddHk(StammTyp) & ","
        xData = xData & CStr(ZE_Buchung_Ok) & "," & AddHk(uid) & "," & CStr(StammMndt)

        xStr = using2S("insert into # values (#)", "quadalin.Stamm_History", xData)

        If SQL_ExecInsertStatement("quadalin.Stamm_History", "", "", xStr, 0, DataDone, , , DoCommit) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Device counterpart of Write_StammHistory_X. It reads one Devices row by DeviceNr, joins
    ''' DeviceTyp and DeviceSerienNr into the combined key and writes a Device_History row through
    ''' Write_DeviceHistory. Returns False when nothing is read.
    ''' </summary>
    Public Function Write_DeviceHistory_X(ByVal DeviceNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Dim tab1, fields, xDeviceDesc, xwhere As String
        Dim dTypSNrX, xLeserNr As String
        Dim ret As Boolean
        Dim xData(,) As String
        Dim anz, cols, zeincount As Integer
        Dim dbError As Boolean
        Dim xZE_Buchung As Short
        Dim DeviceMndt As Integer

        anz = 1
        cols = 6

        tab1 = "quadalin.Devices"
        fields = "DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"

        xwhere = "where DeviceNr=" & CStr(DeviceNr)

        ReDim xData(anz, cols)

        If ReadXRowsXFields(tab1, fields, xwhere, "", cols, anz, xData, 100, zeincount, dbError) Then
            If zeincount > 0 Then
                dTypSNrX = xData(1, 1) & xData(1, 2)
                xLeserNr = xData(1, 3)
                xDeviceDesc = xData(1, 4)
                ' Option Strict Off lets the ZE_Buchung text convert implicitly to Short in this
                ' assignment.
                xZE_Buchung = xData(1, 5)
                DeviceMndt = valI(xData(1, 6))

                ret = Write_DeviceHistory(dTypSNrX, xLeserNr, xDeviceDesc, DeviceNr, xZE_Buchung,
                                     uid, DeviceMndt, DoCommit)
            End If
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Appends a Device_History row stamped with the database time. The description is cut to 60
    ''' characters, and DoCommit is True when omitted.
    ''' </summary>
    Public Function Write_DeviceHistory(ByVal dTypSNr As String, ByVal LeserNr As String,
                                 ByVal DeviceDesc As String, ByVal DeviceNr As Integer, ByVal ZE_Buchung As Integer,
                                 ByVal uid As String, ByVal DeviceMndt As Integer, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim xData, xStr As String
        Dim DataDone As Boolean

        xStr = StringMaxChars(DeviceDesc, 60)
        xData = "now(*)," & AddHk(dTypSNr) & "," & EncloseOrNull(LeserNr) & ","
        xData = xData & AddHk(xStr) & ","
        xData = xData & CStr(DeviceNr) & "," & CStr(ZE_Buchung) & ","
        xData = xData & AddHk(uid) & "," & CStr(DeviceMndt)

        xStr = using2S("insert into # values (#)", "quadalin.Device_History", xData)

        If SQL_ExecInsertStatement("quadalin.Device_History", "", "", xStr, 0, DataDone, , , DoCommit) Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Fills lv1 with event rows from the event view and sets the form title and status text. In
    ''' search mode the filter comes from searchF: log group or event number by xxLfdNr, info and
    ''' device selections, date range and sort option. Otherwise xxLfdNr -1 lists the latest events,
    ''' and any other value lists only rows after that LfdNr, optionally limited to xDeviceList.
    ''' Rows arrive newest first and each is inserted at the top, so the list ends oldest first with
    ''' the newest focused. Returns False on a read or temp-table failure.
    ''' </summary>
    Public Function Get_Events_lv1(ByVal hIndex As Integer, ByVal lv1 As ctrl_lv, ByVal sb As StatusStrip,
                                   ByVal IsSearchCondition As Boolean, ByVal xxLfdNr As Integer,
                                   Optional ByVal xDeviceList As String = "") As Boolean
        Dim xTitle, str1 As String
        Dim bedingung As String = ""
        Dim xfields As String
        Dim tab1 As String

        Dim i, imgIndex As Integer
        Dim xdata(,) As String
        Dim xfields1(,) As String = Nothing

        ' where(1) to where(5) hold date-from, date-to, the log/event filter, the info filter and
        ' the device filter. Only the non-empty ones are joined into wherestring.
        Dim where(5) As String
        Dim item As ListViewItem
        Dim xts, xLogNr As Integer
        Dim wherestring As String = ""
        Dim zeincount, posCount As Integer
        Dim pidx As Integer
        Dim xanz, xidx As Integer
        Dim dbError, tmpError As Boolean
        Dim erInfoList As String = ""
        Dim deviceList As String = ""
        Dim DeviceNr, EreignisNr, DeviceDesc As String
        Dim ereignisInfo As String
        Dim KartenNr As String
        Dim dd, dMask As Integer
        Dim EreignisDatumFrom As String = ""
        Dim EreignisDatumTo As String = ""
        Dim DeviceTitel As String
        Dim ZEBuc As Integer
        Dim StammNr As String
        Dim lastStammVal As String = ""
        Dim StammNr_Old As String = ""
        Dim usePosReader As Boolean
        Dim fromReader As Boolean
        Dim TraceFeldIdx As Integer


        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
            lv1.Refresh()
        End If

        ' SortKey -1 turns column sorting off, so the insertion order built below is what the user
        ' sees.
        lv1.SortKey = -1

        If Not sb.Items(0).Text = "" Then
            sb.Items(0).Text = ""
        End If

        'Initialize Dialogbox 
        DeviceTitel = ""

        If IsSearchCondition Then

            ' Negative codes select a log group: -1 no filter, -2 to -6 EreignisLogNr 0 to 4, and
            ' -7 log 1 with ZE_Buchung above 0 plus grouping by EreignisInfo and StammNr
            ' (usePosReader). Any other value is an event number and indexes xEventDesc, so it
            ' must lie within 0 to MAX_EREIGNISNR.
            Select Case xxLfdNr
                Case -1
                    xTitle = LG(649)
                Case -2
                    where(3) = "EreignisLogNr=0"
                    xTitle = LG(233)
                Case -3
                    where(3) = "EreignisLogNr=1"
                    xTitle = LG(234)
                Case -4
                    where(3) = "EreignisLogNr=2"
                    xTitle = LG(235)
                Case -5
                    where(3) = "EreignisLogNr=3"
                    xTitle = LG(236)
                Case -6
                    where(3) = "EreignisLogNr=4"
                    xTitle = LG(237)
                Case -7
                    usePosReader = True
                    where(3) = "EreignisLogNr=1 and ZE_Buchung >0"
                    xTitle = LG(636)
                Case Else
                    where(3) = using1I("EreignisNr=#", xxLfdNr)
                    xTitle = LG(650) & " :" & xEventDesc(xxLfdNr)

            End Select

            'ErInfoList Selection 
            With searchF.lvEreignisInfo
                ' The info filter is added only when some, but not all, entries are selected,
                ' since selecting every entry equals no filter. zeincount counts the selections so
                ' the title names at most two: three picks give "A, B, .....".
                xidx = searchF.Get_ErInfoSelectCount
                If xidx > 0 And xidx < .ListItems.Count Then
                    xanz = .ListItems.Count - 1
                    For i = 0 To xanz
                        If .ListItems(i).Selected Then
                            If erInfoList = "" Then
                                erInfoList = .ListItems(i).Tag
                                zeincount = 1
                            Else
                                erInfoList = erInfoList & ", " & .ListItems(i).Tag
                                zeincount = zeincount + 1
                            End If
                            Select Case zeincount
                                Case 1
                                    DeviceTitel = .ListItems(i).Text
                                Case 2
                                    DeviceTitel = DeviceTitel & ", " & .ListItems(i).Text
                                Case 3
                                    DeviceTitel = DeviceTitel & ", ....."
                            End Select
                        End If
                    Next i
                    where(4) = "EreignisInfoNr in (" & erInfoList & ")"
                    xTitle = xTitle & " (" & DeviceTitel & ")"
                End If
            End With

            'ErDeviceList Selection 
            With searchF.lvEreigInfoDevice
                ' Unlike the info list, the device filter applies whenever at least one device is
                ' selected. zeincount restarts at 1 here, so DeviceTitel is rebuilt from the
                ' device names only.
                xanz = searchF.Get_ErDeviceSelectCount
                If xanz > 0 Then
                    xanz = .ListItems.Count - 1
                    For i = 0 To xanz
                        If .ListItems(i).Selected Then
                            If deviceList = "" Then
                                deviceList = .ListItems(i).Tag
                                zeincount = 1
                            Else
                                deviceList = deviceList & ", " & .ListItems(i).Tag
                                zeincount = zeincount + 1
                            End If
                            Select Case zeincount
                                Case 1
                                    DeviceTitel = .ListItems(i).Text
                                Case 2
                                    DeviceTitel = DeviceTitel & ", " & .ListItems(i).Text
                                Case 3
                                    DeviceTitel = DeviceTitel & ", ....."
                            End Select
                        End If
                    Next i
                    where(5) = "DeviceNr in (" & deviceList & ")"
                    xTitle = xTitle & " (" & DeviceTitel & ")"
                End If
            End With

            ' Bit 1 of dMask enables the lower date bound and bit 2 the upper one; dMask 3 sets
            ' both.
            searchF.Get_DateSelect(dMask, EreignisDatumFrom, EreignisDatumTo)
            If (dMask And 1) = 1 Then
                where(1) = "EreignisDatum >= " & Convert_DateTime(EreignisDatumFrom)
            End If

            If (dMask And 2) = 2 Then
                where(2) = "EreignisDatum <= " & Convert_DateTime(EreignisDatumTo)
            End If

            If dMask <> 0 Then
                ' Any date bound adds the range to the title. Both values are formatted with
                ' DateTimeDbToGr, even when only one bound is active.
                xTitle = xTitle & using2S(" (# - #)", DateTimeDbToGr(EreignisDatumFrom), DateTimeDbToGr(EreignisDatumTo))
            End If

            ' WhereOrAnd runs before each part, so wherestring gets its joining keyword before the
            ' condition text is appended.
            For dd = 1 To 5
                If where(dd) <> "" Then
                    WhereOrAnd(wherestring)
                    wherestring = wherestring & where(dd)
                End If
            Next dd

            ' Without the ZGR_HISTORY_ZUTRITT right, log group 1 rows are hidden, unless a log or
            ' event filter is already set in where(3).
            If ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = 0 Then
                If where(3) = "" Then
                    WhereOrAnd(wherestring)
                    wherestring = wherestring & "not (EreignisLogNr=1)"
                End If
            End If

            historyFX(hIndex).lblTitle.Text = xTitle & " ..."

        Else 'Look for latest Events 

            ' Any value other than -1 means "reread": only rows with a larger LfdNr are fetched,
            ' newest first, and fromReader skips the sort options below. Setting xxLfdNr to -1
            ' only changes the local copy, since it is passed ByVal.
            If xxLfdNr <> -1 Then 'Reread for New Events
                wherestring = "where LfdNr > " & CStr(xxLfdNr)
                xxLfdNr = -1

                If xDeviceList <> "" Then
                    wherestring = wherestring & using1S(" and DeviceNr in (#)", xDeviceList)
                End If

                historyFX(hIndex).lblTitle.Text = LG(651)
                bedingung = "order by LfdNr desc"
                fromReader = True
            Else
                historyFX(hIndex).lblTitle.Text = LG(652)
            End If
        End If

        historyFX(hIndex).lblTitle.Refresh()

        tab1 = "quadalin.VEreignisse"
        xfields = "LfdNr,EreignisDatum,EreignisNr,EreignisLogNr,LeserNr,DeviceDesc,KartenNr,EreignisInfo,ZE_Buchung,StammNr,SystemDatum,DeviceNr,MandantNr"

        If Not fromReader Then

            ' Sort option 0 orders by event date. The other options order by LfdNr. On
            ' installations without any of the listed device families they also split events at
            ' 128: option 1 shows the lower part, the other option 128 and above.
            If searchF.optSort(0).Checked Then
                bedingung = "order by EreignisDatum desc, LfdNr desc"
            Else
                If Not (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) Then
                    WhereOrAnd(wherestring)
                    If searchF.optSort(1).Checked Then
                        wherestring = wherestring & "EreignisNr < 128"
                    Else
                        wherestring = wherestring & "EreignisNr > 127"
                    End If
                End If
                bedingung = "order by LfdNr desc"
            End If

            xTitle = historyFX(hIndex).lblTitle.Text
            ' The title gains the caption of the checked sort option through Format2; only the
            ' first checked option of the three is used.
            For xts = 0 To 2
                If searchF.optSort(xts).Checked Then
                    historyFX(hIndex).lblTitle.Text = Format2(xTitle, searchF.optSort(xts).Text)
                    Exit For
                End If
            Next xts
        End If

        ' 13 is the number of names in xfields. xdata rows and columns are used 1-based, so column
        ' k holds the k-th field: 1 LfdNr, 2 EreignisDatum, up to 13 MandantNr.
        xanz = 13 'size of xdata 
        ReDim xdata(MaxListEntries, xanz)
        CheckMandant = True
        ' Reads at most MaxListEntries rows. A failed read returns False and leaves the cleared
        ' list empty.
        If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, xanz, MaxListEntries, xdata, 100, zeincount, dbError, , MaxListEntries) Then
            xdata = Nothing
            Exit Function
        End If

        ' An empty result still returns True. The filter text is shown only when UserIsQuadalin,
        ' and a reread limited to devices shows no message.
        If zeincount = 0 Then
            If Not wherestring = "" Then
                If xDeviceList = "" Then
                    If UserIsQuadalin Then
                        MsgBox1(using1S(LG(653), wherestring), vbInformation, "")
                    Else
                        MsgBox1(LG(654), vbInformation, "")
                    End If
                End If
            End If

            xdata = Nothing
            sb.Items(0).Text = LG(432)

            Get_Events_lv1 = True
            Exit Function
        End If

        ' In grouping mode the rows are copied into a temp table with their row position in
        ' RecIdx, and only RecIdx is read back, ordered by info, StammNr, date and LfdNr. The
        ' result is a permutation of xdata rows that puts each group together; nothing is read
        ' again from the event view.
        If usePosReader Then

            ' With USE_MSSQL or USE_FBSQL, pending work is committed and a permanent table is
            ' emptied inside the new transaction, and the cleanup at read_devicenr rolls
            ' everything back. Otherwise a local temporary table is declared, and the cleanup
            ' commits.
            If USE_MSSQL Or USE_FBSQL Then
                Commit()
                tab1 = "quadalin.TEMP_ZE_Ereignisse"
                xfields = "delete from " & tab1

                If Not SQL_ExecDeleteStatement(tab1, "", "", xfields, 100, tmpError) Then
                    GoTo read_devicenr
                End If
            Else
                tab1 = "TEMP_ZE_Ereignisse"
                xfields = using1S("declare local temporary table # (", tab1)
                xfields = xfields & "EreignisInfo char(80), StammNr INT, EreignisDatum timestamp, LfdNr INT, RecIdx INT,"
                xfields = xfields & "PRIMARY KEY( EreignisInfo,StammNr,EreignisDatum,LfdNr ))"

                ' -110 is passed through to SQL_ExecSqlStatement. When the call reports tmpError,
                ' a Commit must succeed before rows can be inserted; if it fails, the function
                ' returns False.
                If Not SQL_ExecSqlStatement(xfields, -110, tmpError) Then
                    xdata = Nothing
                    Exit Function
                End If

                If tmpError Then
                    If Not Commit() Then
                        xdata = Nothing
                        Exit Function
                    End If
                End If
            End If

            ' Each insert carries EreignisInfo with apostrophes doubled, StammNr, EreignisDatum,
            ' LfdNr and the row position pidx, which becomes RecIdx. Any failing insert jumps to
            ' the cleanup, and the function then returns False.
            xfields = using1S("insert into # values (", tab1)

            For pidx = 1 To zeincount
                str1 = xfields & "'" & Replace(xdata(pidx, 8), "'", "''") & "',"
                str1 = str1 & xdata(pidx, 10) & ","
                str1 = str1 & Convert_DateTime(xdata(pidx, 2)) & ","
                str1 = str1 & xdata(pidx, 1) & ","
                str1 = str1 & CStr(pidx) & ")"

                If Not SQL_ExecSqlStatement(str1, 0, tmpError) Then
                    GoTo read_devicenr
                End If
            Next pidx

            xfields = "RecIdx"

            wherestring = ""
            bedingung = "order by EreignisInfo desc, StammNr desc, EreignisDatum desc, LfdNr desc"

            xanz = zeincount
            xfields1 = New String(xanz, 1) {}

            ' posCount must equal zeincount for the permutation to be complete. Otherwise the temp
            ' work is discarded and the list falls back to the plain query order.
            If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, 1, xanz, xfields1, 100, posCount, dbError, , 0) Then
                GoTo read_devicenr
            End If

            If Not posCount = zeincount Then
                If USE_MSSQL Or USE_FBSQL Then
                    Rollback()
                Else
                    Commit()
                End If
                usePosReader = False
            End If
        End If

        'Erzeugen der ListView Items aufgrund der DB-Daten ---------------
        TraceFeldIdx = lv1.Columns.Count - 1

        ' pidx is the xdata row shown at position i: the RecIdx permutation in grouping mode, i
        ' itself otherwise. Each item's key is "E-" plus LfdNr.
        For i = 1 To zeincount

            If usePosReader Then
                pidx = valI(xfields1(i, 1))
            Else
                pidx = i
            End If

            StammNr = "E-" & xdata(pidx, 1)

            ' xts holds the StammNr column and is compared with xLogNr, a local Integer that hides
            ' the module array of the same name and remembers the previous StammNr. StammNr_Old
            ' likewise remembers the previous EreignisInfo. When either changes, a header for the
            ' finished group is inserted above it, keyed with that group's last "E-" key plus
            ' "..." and padded with blank subitems up to the column count.
            If usePosReader Then 'From Reader
                xts = valI(xdata(pidx, 10))
                ereignisInfo = xdata(pidx, 8)
                If Not xts = xLogNr Or Not ereignisInfo = StammNr_Old Then

                    If Not i = 1 Then
                        item = lv1.ListItems.Insert(0, lastStammVal & "...", StammNr_Old, ICON_STAMM)
                        For dMask = 1 To TraceFeldIdx
                            item.SubItems.Add(" ")
                        Next dMask
                    End If
                    xLogNr = xts
                    StammNr_Old = ereignisInfo
                End If
                lastStammVal = StammNr
            End If

            ' The event number is clamped to MAX_EREIGNISNR before indexing xEventDesc, so
            ' UNKNOWN_EVENT (256) still finds its table text or the "(256)" default.
            xts = MinI(valI(xdata(pidx, 3)), MAX_EREIGNISNR)
            ereignisInfo = xEventDesc(xts)

            EreignisNr = xdata(pidx, 4)

            ' The icon follows the log group. For log group 1, a booking type of 1 to 4 appends
            ' its xZEBucDesc text in brackets after the event text.
            Select Case EreignisNr

                Case "0" 'System
                    imgIndex = ICON_SYSTEM

                Case "1"
                    imgIndex = ICON_ZUTRITT
                    ZEBuc = valI(xdata(pidx, 9))
                    If (ZEBuc > 0) And (ZEBuc <= 4) Then
                        ereignisInfo = ereignisInfo & " [" & xZEBucDesc(ZEBuc) & "]"
                    End If

                Case "2"
                    imgIndex = ICON_ZVERSUCH

                Case "3"
                    imgIndex = ICON_ALARM

                Case Else
                    imgIndex = ICON_OTHEREVENT

            End Select

            ' Empty reader and card numbers become blank strings of the configured width
            ' (LeserNrLen, STAMM1.KartenNrLen), or a single space when no width is set.
            DeviceNr = xdata(pidx, 5)
            If DeviceNr = "" Then
                If LeserNrLen > 0 Then
                    DeviceNr = StringS(" ", LeserNrLen)
                Else
                    DeviceNr = " "
                End If
            End If

            DeviceDesc = xdata(pidx, 6)
            KartenNr = xdata(pidx, 7)

            If KartenNr = "" Then
                If STAMM1.KartenNrLen > 0 Then
                    KartenNr = StringS(" ", STAMM1.KartenNrLen)
                Else
                    KartenNr = " "
                End If
            End If


            ' DO_DEBUGMODE includes seconds in the event time through DateTimeDbToGrSS. bedingung
            ' is reused as a scratch string, since the query is finished.
            If DO_DEBUGMODE Then
                bedingung = DateTimeDbToGrSS(xdata(pidx, 2))
            Else
                bedingung = DateTimeDbToGr(xdata(pidx, 2))
            End If

            ' Inserting at index 0 reverses the descending query order. Subitems must follow the
            ' exact column order of lv1, because the header rows assume Columns.Count - 1
            ' subitems.
            item = lv1.ListItems.Insert(0, StammNr, bedingung, imgIndex)
            item.SubItems.Add(DeviceNr)
            item.SubItems.Add(DeviceDesc)
            item.SubItems.Add(KartenNr)
            item.SubItems.Add(ereignisInfo)
            item.SubItems.Add(xdata(pidx, 8))

            ' Database administrators get three extra columns: system date (its first 19
            ' characters in debug mode), DeviceNr and StammNr, with "0" shown blank.
            If UserIsDBA Then

                If DO_DEBUGMODE Then
                    ereignisInfo = Mid(xdata(pidx, 11), 1, 19)
                Else
                    ereignisInfo = DateTimeDbToSort(xdata(pidx, 11))
                End If

                item.SubItems.Add(ereignisInfo)
                If xdata(pidx, 12) = "0" Then
                    item.SubItems.Add("")
                Else
                    item.SubItems.Add(xdata(pidx, 12))
                End If

                If xdata(pidx, 10) = "0" Then
                    item.SubItems.Add("")
                Else
                    item.SubItems.Add(xdata(pidx, 10))
                End If
            End If
            ' LfdNr is always added; MandantNr follows only when ShowMandant is set.
            item.SubItems.Add(xdata(pidx, 1))
            If ShowMandant Then
                item.SubItems.Add(xdata(pidx, 13))
            End If
        Next i


        ' The loop emits a header only when the next group starts, so the last group's header is
        ' added here.
        If usePosReader Then

            If Not StammNr_Old = "" Then
                item = lv1.ListItems.Insert(0, lastStammVal & "...", StammNr_Old, ICON_STAMM)
                For dMask = 1 To TraceFeldIdx
                    item.SubItems.Add(" ")
                Next dMask

            End If
        End If


        xdata = Nothing

        If lv1.ListItems.Count > 0 Then
            xSetFocused(lv1.ListItems(lv1.ListItems.Count - 1), False)
        End If

        ' Reaching MaxListEntries switches to the status text that reports the limit instead of
        ' the plain count.
        If zeincount >= MaxListEntries Then
            sb.Items(0).Text = using1I(LG(655), zeincount)
        Else
            sb.Items(0).Text = using1I(LG(76), zeincount)
        End If

        Get_Events_lv1 = True

' Reached both after success and by the jumps from the temp-table steps. Those jumps skip setting
' the result, so they return False. The temp-table work is rolled back or committed here to match
' how it was created.
read_devicenr:

        If usePosReader Then
            If USE_MSSQL Or USE_FBSQL Then
                Rollback()
            Else
                Commit()
            End If
            xfields1 = Nothing
        End If

        xdata = Nothing

    End Function

    ''' <summary>
    ''' Returns the highest LfdNr in Ereignisse, or 0 when the read fails or yields no row.
    ''' </summary>
    Public Function Get_Last_LfdNr() As Integer
        Dim anz, cols As Integer
        Dim zeincount As Integer
        Dim dbError As Boolean
        Dim xfields, xwhere, bedingung As String
        Dim xdata(,) As String

        xfields = "max(lfdnr)"
        xwhere = ""
        bedingung = ""
        cols = 1
        anz = 1

        ReDim xdata(anz, cols)

        If Not ReadXRowsXFields("quadalin.Ereignisse", xfields, xwhere, bedingung, cols, anz, xdata, 100, zeincount,
            dbError) Or (zeincount = 0) Then
            Get_Last_LfdNr = 0
            xdata = Nothing
        Else
            Get_Last_LfdNr = valI(xdata(1, 1))
        End If


    End Function

    ''' <summary>
    ''' Resolves a list row to its StammNr and StammTyp, ignoring group header keys that end in
    ''' "...". The event's StammNr and transponder are read first. The function returns True only
    ''' when the Stamms row that now holds that transponder has the same StammNr, so StammNr can be
    ''' set even when the result is False.
    ''' </summary>
    Public Function Get_StammFromEvent(ByVal lfdnr As String, ByRef StammNr As Integer,
                                       ByRef StammTyp As String) As Boolean
        Dim xdata(,) As String

        Dim anz, cols, tstammNr As Integer
        Dim tab1 As String
        Dim xfields, wherestring, bedingung As String
        Dim tTyp1, tTypSNr1 As String
        Dim zeincount As Integer
        Dim dbError As Boolean

        ' These defaults are what callers receive on the early failure paths.
        StammNr = 0
        StammTyp = "00"

        If Not Right(lfdnr, 3) = "..." Then
            tab1 = "quadalin.Ereignisse"
            xfields = "StammNr,TransponderTyp,TransponderSNr"
            wherestring = using1S("where LfdNr=#", lfdnr)
            bedingung = ""
            cols = 3
            anz = 1
            ReDim xdata(anz, cols)

            If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, cols, anz, xdata, 100, zeincount,
                dbError) Or (zeincount = 0) Or (xdata(1, 1) = "") Then
                xdata = Nothing
                Exit Function
            End If

            StammNr = valI(xdata(1, 1))
            tTyp1 = xdata(1, 2)
            tTypSNr1 = xdata(1, 3)

            tab1 = "quadalin.Stamms"
            xfields = "StammNr,StammTyp"
            wherestring = using2S("where TransponderTyp='#' and TransponderSNr='#'", tTyp1, tTypSNr1)
            bedingung = ""
            cols = 2
            anz = 1
            ReDim xdata(anz, cols)

            CheckMandant = True
            If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, cols, anz, xdata, 100, zeincount,
                dbError) Or (zeincount = 0) Then
                xdata = Nothing
                Exit Function
            End If

            tstammNr = valI(xdata(1, 1))

            If StammNr = tstammNr Then
                StammTyp = xdata(1, 2)
                Get_StammFromEvent = True
            End If

            xdata = Nothing
        End If

    End Function

    ''' <summary>
    ''' Loads the event table into xEventDesc and xLogNr. The description column is chosen by
    ''' xLG_DB: 2 reads Beschreibung_2. Every slot is first reset to "(n)" and log -1, so numbers
    ''' missing from the table still display. Returns False on a count error, an empty table or a
    ''' read failure.
    ''' </summary>
    Public Function Read_EventDesc() As Boolean

        Dim anz, cols As Integer
        Dim xdata(,) As String
        Dim tab1 As String
        Dim xfields, wherestring, bedingung As String
        Dim aTxt, rtxt As String
        Dim rInt As Integer
        Dim i, zeincount As Integer
        Dim dblError As Boolean
        Dim MoreRows As Boolean

        ' xLogNr is cleared before the count, so after the early failures every slot holds log
        ' group 0 rather than -1.
        Array.Clear(xLogNr, 0, xLogNr.Length)

        'Read eventNr Table
        tab1 = "quadalin.Ereignis_Nummern"
        anz = Get_Count(tab1, "", 0, dblError)

        If dblError Then
            Exit Function
        End If

        If anz = 0 Then
            MsgBoxDbg(LG(656), MsgBoxStyle.Critical)
            xdata = Nothing
            Exit Function
        End If

        xfields = using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_DB)
        wherestring = ""
        bedingung = ""
        cols = 3
        ReDim xdata(anz, cols)

        If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, cols, anz, xdata, 0, zeincount, MoreRows) Then
            xdata = Nothing
            Exit Function
        End If

        Array.Clear(xEventDesc, 0, xEventDesc.Length)
        For i = 0 To MAX_EREIGNISNR
            xLogNr(i) = -1
            xEventDesc(i) = "(" & i & ")"
        Next i

        'Einlesen der LogNr
        For i = 1 To zeincount
            rInt = valI(xdata(i, 1))
            Select Case rInt
                Case 0 To MAX_EREIGNISNR
                    ' "$(MID)" in a description is replaced once, ignoring case, by the
                    ' MASTER_CARD text. For example "Delete $(MID)" becomes "Delete " followed by
                    ' that text.
                    aTxt = "$(MID)"
                    rtxt = xdata(i, 2)

                    If InStr(1, xdata(i, 2), aTxt, CompareMethod.Text) > 0 Then
                        rtxt = Replace(xdata(i, 2), aTxt, MASTER_CARD, 1, 1, CompareMethod.Text)
                    End If

                    xEventDesc(rInt) = rtxt
                    xLogNr(rInt) = valI(xdata(i, 3))

                Case Else
                    MsgBoxDbg(using2S(LG(657), CStr(rInt), xdata(i, 2)), MsgBoxStyle.Exclamation)
            End Select
        Next i

        xdata = Nothing
        Read_EventDesc = True

    End Function

    ''' <summary>
    ''' Loads booking-type texts into xZEBucDesc for numbers 0 to MAX_ZE_BUCHUNG and reports rows
    ''' with other numbers. Returns False on a count error, an empty table or a read failure,
    ''' leaving the previous texts in place.
    ''' </summary>
    Public Function Read_ZEBucDesc() As Boolean

        Dim anz, cols, i As Integer
        Dim xdata(,) As String
        Dim tab1 As String
        Dim xfields, wherestring, bedingung As String
        Dim rInt As Integer
        Dim dblError As Boolean
        Dim Dummy As Boolean
        Dim zeincount As Integer

        'Read eventNr Table
        tab1 = "quadalin.ZE_Buchungen"
        anz = Get_Count(tab1, "", 0, dblError)

        If dblError Then
            Exit Function
        End If

        If anz = 0 Then
            MsgBoxDbg(LG(658), MsgBoxStyle.Critical)
            xdata = Nothing
            Exit Function
        End If

        xfields = "ZE_Buchung,Beschreibung"
        wherestring = ""
        bedingung = ""
        cols = 2
        ReDim xdata(anz, cols)

        If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, cols, anz, xdata, 100, zeincount, Dummy) Then
            xdata = Nothing
            Exit Function
        End If

        'Einlesen der Beschreibung
        Array.Clear(xZEBucDesc, 0, xZEBucDesc.Length)

        For i = 1 To zeincount
            rInt = valI(xdata(i, 1))
            Select Case rInt
                Case 0 To MAX_ZE_BUCHUNG
                    xZEBucDesc(rInt) = xdata(i, 2)
                Case Else
                    MsgBoxDbg(using2S(LG(659), CStr(rInt), xdata(i, 2)), MsgBoxStyle.Exclamation)
            End Select
        Next i

        xdata = Nothing
        Read_ZEBucDesc = True

    End Function

    ''' <summary>
    ''' Writes a plain-text report of one processed event block to AppDir\EventLogs, one
    ''' tab-separated line per record with sequence number, date, token and event text.
    ''' Insert_EventBlock calls it only when some event fell outside the date window. Returns False,
    ''' after showing the error, when the folder or file cannot be created.
    ''' </summary>
    Private Function Write_EventLog(ByRef xdev As DeviceType,
                                    ByVal EreigCnt As Integer,
                                    ByRef xlog() As EreigLogDataType) As Boolean

        Dim lin, flin, lf As Integer
        Dim dn, fn As String
        Dim xfeld, tText As String
        Dim tDat, tZeit As String
        Dim xtNr As Integer
        Dim tStr As String
        Dim LogDir As String
        Dim DatenLenMin As Boolean
        Dim DatenLenH As Integer

        ' Device types 11 to 13 use a 3-digit sequence and dates without year and seconds. All
        ' other types use 4 digits and a full dd.mm.yy hh:mm:ss date.
        Select Case xdev.DeviceTyp.Value

            Case "11", "12", "13"
                DatenLenMin = False
                DatenLenH = 3

            Case Else
                DatenLenMin = True
                DatenLenH = 4

        End Select

        LogDir = AppDir & "EventLogs"
        ' MkDir raising error 75 (path/file access error, as for an existing folder) continues
        ' with the next line; any other error ends the function.
        On Error GoTo makedirerror
        MkDir(LogDir)
        On Error GoTo 0

        tStr = CStr(DateToInteger())
        dn = str0(TimeToInteger6(), 6)

        On Error GoTo filecreateerror

        ' The file name joins DeviceNr with the DateToInteger value and a 6-digit time through
        ' Format2, so each call creates a new file.
        fn = LogDir & "\" & Format2(CStr(xdev.DeviceNr), tStr & " " & dn) & ".txt"

        flin = FreeFile()
        FileOpen(flin, fn, OpenMode.Output)
        PrintLine(flin, StringS("-", 76))
        PrintLine(flin, LG(452) & ": " & CStr(Now))
        PrintLine(flin, LG(204) & ": " & Format2(CStr(xdev.DeviceNr), xdev.DeviceDesc))
        PrintLine(flin, StringS("-", 76))
        For lin = 1 To EreigCnt

            With xlog(lin)
                ' Sequence numbers count from the last block-marker record. A 254 row sets xtNr to
                ' its lfdnr, so the rows after it restart at 1.
                lf = .lfdnr - xtNr

                dn = str0(lf, DatenLenH)

                ' EreigNr -1 marks a record whose Write_History call set no event number; it beeps
                ' and prints question marks. 253 prints the date with x fillers, and 254 and 255
                ' print dashes and dots.
                Select Case .EreigNr
                    Case -1
                        BeepX()
                        If DatenLenMin Then
                            tDat = StringS("?", 12)
                        Else
                            tDat = StringS("?", 14)
                        End If
                        tZeit = StringS("?", 11)
                        xfeld = StringS("?", 11)

                    Case UNKNOWN_EVENT - 3
                        tDat = str0(.erTag, 2) & "."
                        tDat = tDat & str0(.erMonat, 2) & "."
                        If DatenLenMin Then
                            tDat = tDat & Right(CStr(.erJahr), 2)
                        End If

                        tDat = tDat & " " & str0(.erStunde, 2) & ":"
                        tDat = tDat & str0(.erMinute, 2)
                        If DatenLenMin Then
                            tDat = tDat & ":" & str0(.erSekunde, 2)
                        End If

                        tZeit = StringS("x", 11)
                        xfeld = StringS("x", 11)

                    Case UNKNOWN_EVENT - 2
                        xtNr = .lfdnr
                        dn = StringS("-", DatenLenH)
                        If DatenLenMin Then
                            tDat = StringS("-", 12)
                        Else
                            tDat = StringS("-", 14)
                        End If
                        tZeit = StringS("-", 11)
                        xfeld = StringS("-", 11)

                    Case UNKNOWN_EVENT - 1
                        If DatenLenMin Then
                            tDat = StringS(".", 12)
                        Else
                            tDat = StringS(".", 14)
                        End If
                        tZeit = StringS(".", 11)
                        xfeld = StringS(".", 11)

                    Case Else
                        tDat = str0(.erTag, 2) & "."
                        tDat = tDat & str0(.erMonat, 2) & "."
                        If DatenLenMin Then
                            tDat = tDat & Right(CStr(.erJahr), 2)
                        End If
                        tDat = tDat & " " & str0(.erStunde, 2) & ":"
                        tDat = tDat & str0(.erMinute, 2)
                        If DatenLenMin Then
                            tDat = tDat & ":" & str0(.erSekunde, 2)
                        End If

                        If .tTypSNr = "" Then
                            tZeit = StringS("-", 11)
                        Else
                            tZeit = .tTypSNr
                        End If

                        ' Format2 combines the event description with the record's own EreigInfo
                        ' text.
                        xfeld = Format2(xEventDesc(.EreigNr), .EreigInfo)

                End Select

                tText = dn & vbTab & " " & tDat & vbTab & " " & tZeit & vbTab & xfeld

                PrintLine(flin, tText)
            End With 'xlog(idx)

        Next lin

        FileClose(flin)
        Write_EventLog = True

Exit_WriteEventLog:
        Exit Function

filecreateerror:

        ' FileClose runs only when FreeFile had already assigned a file number before the error.
        If flin <> 0 Then
            FileClose(flin)
        End If

        Display_ErrMsg(Err(), "HISTORY1", "Write_EventLog", fn)

        Resume Exit_WriteEventLog

makedirerror:
        If Err().Number = 75 Then
            Resume Next
        End If

        Display_ErrMsg(Err(), "HISTORY1", "Write_EventLog", LogDir)
        Resume Exit_WriteEventLog


    End Function

    ''' <summary>
    ''' Imports one raw event block read from a device. ereig is cut into ModValue-sized records,
    ''' and ptrIn is the ring position of the newest one, so processing starts one past it and runs
    ''' oldest first. Each record goes through Write_History without commit, and work is committed
    ''' every 16 records. inserted is reset here, while duplicated and NotInDate are only
    ''' incremented, so the caller sets their start values. Returns False when the user stops after
    ''' an error or a commit or lock fails.
    ''' </summary>
    Public Function Insert_EventBlock(ByVal SourceIsPDA As Boolean, ByRef xdev As DeviceType, ByVal pbX As ProgressBar,
                                      ByVal ptrIn As Integer, ByVal ModValue As Integer, ByVal ereig As String,
                                      ByRef inserted As Integer, ByRef duplicated As Integer,
                                      ByRef NotInDate As Integer,
                                      ByVal IsBlockInsert As Boolean,
                                      ByVal FirstBlockEventNo As Long) As Boolean
        Dim dl As Integer
        Dim pidx, pidx1, pptr, LoopIdx, LogDataDimIdx As Integer
        Dim ln, Tag, Monat, Jahr As Integer
        Dim tstring As String
        Dim EreigString() As String
        Dim erJahr() As Integer
        Dim EreigData() As EreigLogDataType
        Dim eInserted, eNotInDate, eEmptyBlock As Boolean
        Dim result As Boolean
        Dim isMifareBlock As Boolean
        Dim dblVal As Double
        Dim FirstBlockRead As Boolean
        Dim EventNo As Long
        Dim xDay, xMonat, xYr As Integer
        Dim hexStr As String
        Dim chrText As String
        Dim xx As Integer

        inserted = 0
        ln = Len(ereig)

        ' ln is expected to be a multiple of ModValue. dl is the record count, and the three
        ' arrays are used 1-based with dl as their last index.
        dl = ln \ ModValue

        ReDim EreigData(dl)
        ReDim EreigString(dl)
        ReDim erJahr(dl)

        LoopIdx = 0
        For pidx = 1 To ln Step ModValue
            LoopIdx = LoopIdx + 1
            EreigString(LoopIdx) = Mid(ereig, pidx, ModValue)
        Next pidx

        ' DateString has the form mm-dd-yyyy, so month, day and year are read from positions 1, 4
        ' and 7.
        tstring = DateString
        Tag = valI(Mid(tstring, 4, 2))
        Monat = valI(Mid(tstring, 1, 2))
        Jahr = valI(Mid(tstring, 7, 4))

        ' For the listed device types, devices passing IsMifareDevice and PDA sources, the block
        ' is already in oldest-first order, so ptrIn becomes dl. Other devices pass their own ring
        ' pointer. Only block sizes 173, 174, 349, 500, 760 and 771 are accepted, a pointer of 0
        ' is treated as dl, and any other size is reported.
        Select Case xdev.DeviceTyp2.Value

            Case "15", "16", "21", "22", "32", "34", "36", "3C", "3E", "3F", "40", "41", "47", "49", "4B", "4D", "4F"
                ptrIn = dl

            Case Else
                If IsMifareDevice(xdev.DeviceTyp2.Value, True) Then
                    ptrIn = dl
                    isMifareBlock = True
                    ' EventNo starts at FirstBlockEventNo and is appended to each record in the
                    ' main loop.
                    EventNo = FirstBlockEventNo
                Else

                    If SourceIsPDA Then
                        ptrIn = dl
                    Else
                        Select Case dl
                            Case 173, 174, 349, 500, 760, 771
                                If ptrIn = 0 Then
                                    ptrIn = dl
                                End If
                            Case Else
                                MsgBoxDbg(using2S(LG(660), CStr(xdev.DeviceNr), xdev.DeviceDesc) & vbCrLf &
                                    using1I(LG(661), dl), MsgBoxStyle.Exclamation)
                        End Select
                    End If
                End If
        End Select

        ' A pointer outside 1 to dl is reported and replaced by dl. For example, ptrIn 600 with dl
        ' 500 starts at record 1.
        If Not ((ptrIn >= 1) And (ptrIn <= dl)) Then

            MsgBoxDbg(using2S(LG(660), CStr(xdev.DeviceNr), xdev.DeviceDesc) & vbCrLf &
                using1I(LG(662), dl) & vbCrLf & using1I(LG(663), ptrIn), MsgBoxStyle.Exclamation)
            ptrIn = dl
        End If

        Select Case xdev.DeviceTyp.Value

            ' Records of types 11 to 13 store no year. The ring is walked backwards from the
            ' newest record, and Find_HistoryYear finds each record's year relative to the next
            ' newer one. Example with today 15.03 of year Y: a record of 20.12 lies later in the
            ' year, so it gets Y-1, and the older 05.11 record, checked against 20.12, keeps Y-1.
            ' A record that fails the check gets the current reference year minus 4.
            Case "11", "12", "13" '5xxx

                pidx = ptrIn
                xDay = Tag
                xMonat = Monat
                xYr = Jahr
                Do
                    ' In PDA block imports, the first record that starts with 0xFE 0xFE resets the
                    ' reference to today, and this happens only once per block.
                    If SourceIsPDA Then
                        If IsBlockInsert Then
                            If Not FirstBlockRead Then
                                pidx1 = Asc(Mid(EreigString(pidx), 1, 1))
                                pptr = Asc(Mid(EreigString(pidx), 2, 1))
                                If pidx1 = &HFE Then
                                    If pptr = &HFE Then
                                        xDay = Tag
                                        xMonat = Monat
                                        xYr = Jahr
                                        dblVal = 0D
                                        FirstBlockRead = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If Find_HistoryYear(EreigString(pidx), xDay, xMonat, xYr, dblVal) Then
                        erJahr(pidx) = xYr
                    Else
                        erJahr(pidx) = xYr - 4
                    End If

                    pidx = pidx - 1
                    If pidx = 0 Then
                        pidx = dl
                    End If
                Loop While pidx <> ptrIn

        End Select

        pidx = ptrIn
        LoopIdx = -1
        ' Starts one past ptrIn and stops after ptrIn itself, visiting every record exactly once.
        ' With dl 5 and ptrIn 3 the order is 4, 5, 1, 2, 3.
        Do
            pidx = pidx + 1
            If pidx > dl Then
                pidx = 1
            End If

            ' Every 16 records the open transaction is committed and Lock_EventTables takes the
            ' event lock again, so a transaction holds at most 16 events. A failed commit or lock
            ' returns False.
            LoopIdx = LoopIdx + 1

            'Insert EventBlock Transaction Control 
            If LoopIdx Mod 16 = 0 Then
                If LoopIdx > 0 Then
                    If Not Commit() Then
                        Rollback()
                        GoTo exit_insert_block_error
                    End If
                End If

                If Not Lock_EventTables() Then
                    GoTo exit_insert_block_error
                End If
            End If

            ' The progress bar advances once per ModValue records and never goes past its maximum.
            If LoopIdx Mod ModValue = 0 Then
                If pbX.Value < pbX.Maximum Then
                    pbX.Value = pbX.Value + 1
                    pbX.Refresh()
                End If
            End If

            ' EreigData is filled in processing order, 1 to dl, which is the order Write_EventLog
            ' prints.
            LogDataDimIdx = LoopIdx + 1

            EreigData(LogDataDimIdx).lfdnr = LogDataDimIdx
            EreigData(LogDataDimIdx).EreigNr = -1
            ' For these devices the running event number is appended as four characters taken from
            ' its 8-digit hex form. EventNo 258 gives "00000102" and the characters 0x00, 0x00,
            ' 0x01, 0x02. PDA records are left unchanged.
            If isMifareBlock Then

                hexStr = hex0L(EventNo, 8)
                chrText = ""
                For xx = 1 To 7 Step 2
                    chrText = chrText & Chr(valHexStrB(Mid(hexStr, xx, 2)))
                Next xx

                EventNo = EventNo + 1
                If Not SourceIsPDA Then
                    EreigString(pidx) &= chrText
                End If
            End If


            ' DoCommit is False, so the record joins the current batch. On failure the user
            ' chooses: Yes continues, and anything else commits the work so far and returns False.
            If Not Write_History(xdev, xlog:=EreigData(LogDataDimIdx), er:=EreigString(pidx),
                                 erJahr:=erJahr(pidx), aTag:=Tag, aMonat:=Monat, aJahr:=Jahr,
                                 InsertHistoryDone:=result,
                                 EventNotInDateRange:=eNotInDate, IsEmptyEvent:=eEmptyBlock,
                                 DoCommit:=False, IsBlockInsert:=IsBlockInsert) Then
                If MsgBoxDbg(LG(664) & vbCrLf & LG(665),
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
                    If Not Commit() Then
                        Rollback()
                    End If
                    GoTo exit_insert_block_error
                End If
            End If

            ' An inserted record counts in inserted and an out-of-window one in NotInDate. A
            ' record that was neither inserted nor empty counts as duplicated, since result False
            ' then equals eEmptyBlock False.
            If result Then
                inserted = inserted + 1
            End If
            If eNotInDate Then
                eInserted = True
                NotInDate = NotInDate + 1

            Else
                If Not result Then
                    If result = eEmptyBlock Then
                        duplicated = duplicated + 1
                    End If
                End If
            End If

        Loop While pidx <> ptrIn


        ' The final commit closes the last batch. If any record was outside the date window, the
        ' whole block is then written to a text log and the device's EventsOutOfDate counter is
        ' increased.
        If Not Commit() Then
            Rollback()
            Exit Function
        End If

        If eInserted Then
            If Not Write_EventLog(xdev, dl, EreigData) Then
                Exit Function
            End If
            incrI(xdev.EventsOutOfDate)
        End If

        Return True

exit_insert_block_error:

    End Function

    ''' <summary>
    ''' Moves all records of ZUTRITT_LOGFILE to the end of ZUTRITT_X_LOGFILE, then empties the first
    ''' file. Both files are opened with exclusive locks; if either cannot be opened, the sub
    ''' returns and the records stay where they are. Does nothing when ELS_ZA_KOMGEH sends records
    ''' to the database instead.
    ''' </summary>
    Public Sub AppendLogZutritt()
        Dim i, datlen, kglen, addidx As Integer
        Dim kglogf, komglogx As Integer
        Dim err1 As Integer

        If ELS_ZA_KOMGEH Then
            Exit Sub
        End If

        kglen = Len(komgehRec)
        kglogf = FreeFile()
        On Error Resume Next
        FileOpen(kglogf, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, kglen)
        err1 = Err().Number
        On Error GoTo 0
        If Not (err1 = 0) Then
            Exit Sub
        End If
        datlen = CInt(LOF(kglogf)) \ kglen
        If datlen = 0 Then
            FileClose(kglogf)
            Exit Sub
        End If

        komglogx = FreeFile()
        On Error Resume Next
        FileOpen(komglogx, ZUTRITT_X_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, kglen)
        err1 = Err().Number
        On Error GoTo 0
        If Not (err1 = 0) Then
            'Open Error occured
            FileClose(kglogf)
            Exit Sub
        End If

        ' Record numbers are 1-based: with 3 records already in the target, source record 1 goes
        ' to position 4.
        addidx = CInt(LOF(komglogx)) \ kglen

        For i = 1 To datlen
            FileGet_KG(kglogf, komgehRec, i)
            FilePut(komglogx, komgehRec, i + addidx)
        Next i

        FileClose(komglogx)
        FileClose(kglogf)

        ' Reopening for Output truncates the source file to zero length after the copy.
        kglogf = FreeFile()

        FileOpen(kglogf, ZUTRITT_LOGFILE, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        FileClose(kglogf)

    End Sub

    ''' <summary>
    ''' Writes one clocking record through Write_KomGeh1 and retries error 70 (permission denied) up
    ''' to 4 times with a one-second pause. lastTime keeps the "hh:mm" of the last reported failure.
    ''' A further error 70 within that same minute returns silently instead of showing another
    ''' message, and a success clears lastTime.
    ''' </summary>
    Public Sub Write_KomGeh(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String,
                            ByVal LeserNr As String, ByVal ZEBuchung As Integer, ByVal DoCommit As Boolean)

        Static lastTime As New FixedLengthString(5)
        Dim MaxWait As Integer
        Dim curErr As Integer
        Dim curErrDesc As String

        curErr = 0
        curErrDesc = ""
retry_write:
        If Write_KomGeh1(erDatum, KartenNr, EreignisInfo,
                         LeserNr, ZEBuchung, curErr, curErrDesc, DoCommit) Then
            lastTime.Value = ""
        Else
            If (curErr = 70) And (MaxWait < 4) Then
                If Mid(TimeString, 1, 5) = lastTime.Value Then
                    Exit Sub
                Else
                    MaxWait = MaxWait + 1
                    pause(1000)
                    GoTo retry_write
                End If
            End If
            MsgBoxDbg(using2S(LG(715), Format2(CStr(curErr), curErrDesc), ZUTRITT_LOGFILE), MsgBoxStyle.Exclamation)
            lastTime.Value = TimeString
        End If
    End Sub

    ''' <summary>
    ''' Builds komgehRec from an event and stores it, either as a row of ZE_TransferDaten when
    ''' ELS_ZA_KOMGEH is set or as the next record of ZUTRITT_LOGFILE. Returns True on success.
    ''' Otherwise err1 and ErrDesc describe the failure, with err1 10000 for an unsupported
    ''' ZEBuchung value.
    ''' </summary>
    Private Function Write_KomGeh1(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String,
                            ByVal LeserNr As String, ByVal ZEBuchung As Integer, ByRef err1 As Integer,
                            ByRef ErrDesc As String, ByVal DoCommit As Boolean) As Boolean

        Dim datidx As Integer
        Dim kgfn As Integer
        Dim kgx As Integer
        Dim datenstring, sqlVals As String
        Dim DataDone As Boolean


        err1 = 0
        ErrDesc = ""

        'Build KomGeh String from event data
        kgx = Len(EreignisInfo)

        With komgehRec
            ' erDatum must be "yyyy-mm-dd hh:mm:ss": datum takes yyyymmdd and zeit hhmmss. Card
            ' and reader numbers are padded to 6 and 3 digits, so reader "7" gives "007".
            .datum.Value = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
            .zeit.Value = Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & Mid(erDatum, 18, 2)
            .karte.Value = str0(StringToInt(KartenNr), 6)
            .leser.Value = str0(StringToInt(LeserNr), 3)

            ' EreignisInfo arrives quoted, so its first and last characters are dropped: "'ABC'"
            ' gives "ABC". For the file path the text is also converted with WinToOem. Shorter
            ' inputs give a single space.
            If kgx < 2 Then
                .nameA.Value = " "
            Else
                If ELS_ZA_KOMGEH Then
                    .nameA.Value = Trim(Mid(EreignisInfo, 2, kgx - 2))
                Else
                    .nameA.Value = WinToOem(Trim(Mid(EreignisInfo, 2, kgx - 2)))
                End If
            End If

            ' ZEBuchung maps to the action code: -1 "++", 1 "KO", 2 "GE", 3 "KG", 4 "DG".
            Select Case ZEBuchung

                Case -1
                    .aktion.Value = "++"
                Case 1
                    .aktion.Value = "KO"
                Case 2
                    .aktion.Value = "GE"
                Case 3
                    .aktion.Value = "KG"
                Case 4
                    .aktion.Value = "DG"
                Case Else
                    'Undefinierter Eingang
                    err1 = 10000
                    ErrDesc = using1I("<Invalid value: ZEBuchung = #>", ZEBuchung)

                    Exit Function
            End Select
        End With

        'Save record via append method
        On Error GoTo WrKomgehError

        If ELS_ZA_KOMGEH Then

            With komgehRec

                ' The fields are concatenated into one quoted text value. Without USE_MSSQL, a
                ' leading null fills the first column.
                If USE_MSSQL Then
                    sqlVals = "'"
                Else
                    sqlVals = "null,'"
                End If

                sqlVals &= .datum.Value & .zeit.Value & .karte.Value & .leser.Value & .aktion.Value & RTrim(.nameA.Value) & "'"
            End With

            datenstring = "insert into quadalin.ZE_TransferDaten values (" & sqlVals & ")"

            If Not SQL_ExecInsertStatement("ZE_TransferDaten", "", "", datenstring, 0, DataDone, , , DoCommit) Then
                ErrDesc = "<Insert failed: ZE_TransferDaten>"
                Exit Function
            End If

        Else
            ' Appending: the next record number is the file length divided by the record length,
            ' plus 1. For example, 300 bytes with 50-byte records gives position 7.
            datidx = Len(komgehRec)

            kgfn = FreeFile()

            FileOpen(kgfn, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, datidx)
            kgx = CInt(LOF(kgfn)) \ datidx + 1
            FilePut(kgfn, komgehRec, kgx)
            FileClose(kgfn)

        End If

        Write_KomGeh1 = True

Exit_WriteKomgeh:
        Exit Function

WrKomgehError:
        err1 = Err().Number
        ErrDesc = Err().Description
        Resume Exit_WriteKomgeh
    End Function

    ''' <summary>
    ''' Finds or creates the Ereignis_Infos row for a StammNr, card number, info text and MandantNr,
    ''' returns its number in ErInfoNr and links it to the device through Insert_EreignisInfoDevice.
    ''' The row's EreignisDatum moves to this event's date when the stored date is older or lies in
    ''' the future. An info of "null" uses number 0. Returns False after any database error; in most
    ''' of those cases ErInfoNr is "0".
    ''' </summary>
    Private Function Write_EreignisInfo(ByVal EreignisNr As Integer, ByVal StammNr As Integer,
                                        ByVal DeviceNr As Integer, ByVal KartenNr As String,
                                        ByVal EreignisInfo As String, ByVal erDatum As String,
                                        ByRef ErInfoNr As String, ByVal MandantNr As Integer) As Boolean

        Dim id, where1, fields, values As String
        Dim DataDone As Boolean
        Dim tab1 As String
        Dim dbError As Boolean
        Dim tmpStr As String
        Dim kartenNrStr As String

        tab1 = "quadalin.Ereignis_Infos"

        If EreignisInfo = "null" Then
            ErInfoNr = "0"
            MandantNr = 0
        Else

            ' EreignisInfo is already quoted. When longer than 82 characters (80 plus the quotes),
            ' it is cut to 80 characters after the opening quote and quoted again.
            If Len(EreignisInfo) > 82 Then
                tmpStr = AddHk(StringMaxChars(Mid(EreignisInfo, 2), 80))
            Else
                tmpStr = EreignisInfo
            End If

            If KartenNr = "null" Then
                kartenNrStr = "''"
            Else
                kartenNrStr = AddHk(KartenNr)
            End If

            fields = "EreignisInfoNr"
            where1 = "where StammNr=" & CStr(StammNr) & " and KartenNr=" & kartenNrStr & " and EreignisInfo=" & tmpStr
            where1 = where1 & " and MandantNr=" & CStr(MandantNr)

            ErInfoNr = Get_Field(tab1, fields, where1, dbError)

            If dbError Then
                ErInfoNr = "0"
                GoTo write_einheitok
            End If

            ' A missing row is inserted and its number is read back with the same where clause.
            ' Under USE_MSSQL the key is left out of the values; other databases get null for it.
            If ErInfoNr = "" Then
                If USE_MSSQL Then
                    values = Convert_DateTime(erDatum) & "," & CStr(StammNr) & ","
                Else
                    values = "null," & Convert_DateTime(erDatum) & "," & CStr(StammNr) & ","
                End If
                values = values & kartenNrStr & "," & tmpStr & "," & CStr(MandantNr)
                id = using2S("insert into # values(#)", tab1, values)

                If Not SQL_ExecInsertStatement(TBL_EREIGNISINFO, "", "", id, -196, DataDone, , , False) Then
                    GoTo write_einheitok
                End If

                ErInfoNr = Get_Field(tab1, fields, where1, dbError)
                If dbError Or (ErInfoNr = "") Then
                    ErInfoNr = "0"
                    GoTo write_einheitok
                End If
            End If
        End If

        ' The update only moves EreignisDatum forward or pulls back a future value. For number 0,
        ' a null date is replaced as well.
        values = "EreignisDatum=" & Convert_DateTime(erDatum) & ",MandantNr=" & CStr(MandantNr)
        id = using2S("update # set # ", tab1, values)
        id += "where EreignisInfoNr=" & ErInfoNr
        id += " and (EreignisDatum < " & Convert_DateTime(erDatum)
        id += " or EreignisDatum > now(*)"

        If ErInfoNr = "0" Then
            id += " or EreignisDatum is null)"
        Else
            id += ")"
        End If

        If SQL_ExecUpdateStatement(TBL_EREIGNISINFO, "", "", id, 100, DataDone, , , False) Then
            Write_EreignisInfo = Insert_EreignisInfoDevice(valI(ErInfoNr), DeviceNr, False)
        End If

write_einheitok:

    End Function

    ''' <summary>
    ''' Tells whether a yyyymmdd event date lies between the first day of the month eleven months
    ''' back and today. The bounds are kept in xActualDate and xValidDate and recomputed only when
    ''' DateString changes. When EventDeleteDone is set, a later "D1" configuration date raises the
    ''' lower bound. ClearLastDate only resets the cache and returns False.
    ''' </summary>
    Public Function CheckIfEventInDateRange(ByVal EventDate As Integer, ByVal ClearLastDate As Boolean) As Boolean
        Static lastDateString As String
        Dim xDate As String
        Dim eMonat, Tag, Monat, Jahr As Integer
        Dim datum As Integer
        Dim i As Integer
        Dim dblError As Boolean

        If ClearLastDate Then
            lastDateString = ""
        Else
            xDate = DateString
            If xDate = lastDateString Then
                GoTo nextcheck
            End If
            Jahr = valI(Mid(xDate, 7, 4))
            Monat = valI(Mid(xDate, 1, 2))
            Tag = valI(Mid(xDate, 4, 2))
            xActualDate = valI(CStr(Jahr) & str0(Monat, 2) & str0(Tag, 2))

            'Calc new Valid Date
            eMonat = Monat
            ' Example on 15.03 of year Y: stepping back 11 months wraps past January to month 4 of
            ' Y-1. xValidDate becomes (Y-1)*10000+401 and xActualDate Y*10000+315.
            For i = 1 To 11
                eMonat = eMonat - 1
                If eMonat = 0 Then
                    eMonat = 12
                    Jahr = Jahr - 1
                End If
            Next i
            lastDateString = xDate

            xDate = CStr(Jahr) & str0(eMonat, 2) & "01"

            datum = valI(xDate)
            If EventDeleteDone Then
                ' The "D1" value is read as yyyy-mm-dd, and Jahr is reused to hold it as yyyymmdd.
                xDate = Read_VarConfig("D1", dblError)
                Jahr = valI(Mid(xDate, 1, 4) & Mid(xDate, 6, 2) & Mid(xDate, 9, 2))
                xValidDate = MaxI(datum, Jahr)
            Else
                xValidDate = datum
            End If

nextcheck:
            CheckIfEventInDateRange = ((EventDate >= xValidDate) And (EventDate <= xActualDate))
        End If
    End Function

    ''' <summary>
    ''' Decodes day, month, hour and minute from an 8-byte record with the same bit layout as
    ''' Find_HistoryYear and returns the derived year. A record of all 0xFF returns 0. An invalid
    ''' value, or a date after the reference, returns the first four characters of the reference
    ''' value's text as the year and resets erDatumX to the reference.
    ''' </summary>
    Private Function Find_HistoryYear_XXX(ByVal er As String, ByVal aTag As Integer, ByVal aMonat As Integer,
                                 ByVal aJahr As Integer, ByRef erDatumX As Double) As Integer
        Dim erTagX, erMonatX As Integer
        Dim erMinuteX As Integer
        Dim xfac, xInt As Integer
        Dim erTagErr, erStundeErr As Boolean

        Dim erTagStr, erMonatStr, erJahrStr, erStundeStr, erMinuteStr, erDatum As String
        Dim erDblCheck As Double
        Dim b(8) As Byte
        Dim i As Integer
        Dim erIsEmpty As Boolean

        If erDatumX = 0 Then
            erDblCheck = DateTimeDbToDouble(DateTimeToDB())
            erDatumX = erDblCheck
        Else
            erDblCheck = erDatumX
        End If

        erIsEmpty = True
        For i = 1 To 8
            b(i) = CByte(Asc(Mid(er, i, 1)))

            If erIsEmpty Then
                erIsEmpty = (b(i) = 255)
            End If

        Next i

        If erIsEmpty Then
            'empty Event
            GoTo find_year_ok

        End If

        erTagX = (b(2) And &HF8) \ 8
        'Tag Kontrolle
        If (erTagX < 1) Or (erTagX > 31) Then
            erTagErr = True
        End If

        erMonatX = b(4) \ 16
        b(4) = CByte(b(4) And &HF)
        If (erMonatX < 1) Or (erMonatX > 12) Then
            erTagErr = True
        End If

        xfac = aJahr

        If erMonatX > aMonat Then
            xfac = xfac - 1
        ElseIf erMonatX = aMonat Then
            If erTagX > aTag Then
                xfac = xfac - 1
            End If
        End If

        'Schalttag
        Select Case erTagX
            Case 29
                If erMonatX = 2 Then
                    erTagErr = IsSchaltjahr(xfac) = False
                End If
            Case 30
                If erMonatX = 2 Then
                    erTagErr = True
                End If
            Case 31
                Select Case erMonatX
                    Case 3, 5, 8, 10
                    Case 2
                        erTagErr = True
                    Case 4, 6, 9, 11
                        erTagErr = True
                End Select
        End Select

        xInt = (b(2) And &H7) * 4 + (b(3) And &HC0) \ 64
        If (xInt > 23) Then
            erStundeErr = True
        Else
            erMinuteX = b(3) And &H3F
        End If

        If erMinuteX > 59 Then
            erStundeErr = True
        End If

        erTagStr = str0(erTagX, 2)
        erMonatStr = str0(erMonatX, 2)
        erJahrStr = CStr(xfac)
        erStundeStr = str0(xInt, 2)
        erMinuteStr = str0(erMinuteX, 2)
        erDatum = erJahrStr & "-" & erMonatStr & "-" & erTagStr & " " _
                         & erStundeStr & ":" & erMinuteStr & ":" & "00"

        erDatumX = DateTimeDbToDouble(erDatum)

        If (erDatumX > erDblCheck) _
        Or (erTagErr) _
        Or (erStundeErr) _
        Then
            'Zu grosses Eventdatum
            xfac = CShort(Mid(CStr(erDblCheck), 1, 4))
            erDatumX = erDblCheck
        End If

find_year_ok:
        Find_HistoryYear_XXX = xfac
    End Function

    ''' <summary>
    ''' Derives the year of an 8-byte record that stores none. The reference arrives in erTagX,
    ''' erMonatX, erJahrX and erDatumX, where erDatumX 0 means now. The record gets the reference
    ''' year, or one less when its month and day lie after the reference. On success the outputs
    ''' become the record's own date, so calling it from newest to oldest chains each record to the
    ''' next newer one. On an empty, invalid or too-late record it returns False and leaves day,
    ''' month and year unchanged.
    ''' </summary>
    Private Function Find_HistoryYear(ByVal er As String, ByRef erTagX As Integer, ByRef erMonatX As Integer,
                                 ByRef erJahrX As Integer, ByRef erDatumX As Double) As Boolean
        Dim erTag, erMonat As Integer
        Dim erMinuteX As Integer
        Dim xfac, xInt As Integer
        Dim erTagErr, erStundeErr As Boolean
        Dim erIsEmpty As Boolean

        Dim erTagStr, erMonatStr, erJahrStr, erStundeStr, erMinuteStr, erDatum As String
        Dim erDblCheck As Double
        Dim b(8) As Byte
        Dim i As Integer

        If erDatumX = 0 Then
            erDblCheck = DateTimeDbToDouble(DateTimeToDB())
            erDatumX = erDblCheck
        Else
            erDblCheck = erDatumX
        End If

        erIsEmpty = True
        For i = 1 To 8
            ' Asc over Mid reads one character per byte, so er needs at least 8 characters. Eight
            ' 0xFF bytes mean an empty slot.
            b(i) = CByte(Asc(Mid(er, i, 1)))

            If erIsEmpty Then
                erIsEmpty = (b(i) = 255)
            End If

        Next i

        If erIsEmpty Then
            'empty Event
            erTagErr = True
        Else
            ' Byte 2 holds the day in its top five bits and the hour's high three bits. Byte 3
            ' holds the hour's low two bits and the minute, and byte 4 holds the month in its high
            ' nibble. Example: byte 2 0xA9 and byte 3 0x8F give day 21, hour 1*4+2 = 6 and minute
            ' 15.
            erTag = (b(2) And &HF8) \ 8
            'Tag Kontrolle
            If (erTag < 1) Or (erTag > 31) Then
                erTagErr = True
            Else
                erMonat = b(4) \ 16
                b(4) = CByte(b(4) And &HF)
                If (erMonat < 1) Or (erMonat > 12) Then
                    erTagErr = True
                Else
                    xfac = erJahrX

                    ' Example with reference 10.06 of year Y: a record of 12.06 lies after the
                    ' reference and gets Y-1, while one of 09.06 keeps Y.
                    If erMonat > erMonatX Then
                        xfac = xfac - 1
                    ElseIf erMonat = erMonatX Then
                        If erTag > erTagX Then
                            xfac = xfac - 1
                        End If
                    End If

                    'Schalttag
                    Select Case erTag
                        ' Day 29 in February is checked against the derived year's leap status. 30
                        ' February, 31 February and the 31st in the listed 30-day months are
                        ' rejected.
                        Case 29
                            If erMonat = 2 Then
                                erTagErr = IsSchaltjahr(xfac) = False
                            End If
                        Case 30
                            If erMonat = 2 Then
                                erTagErr = True
                            End If
                        Case 31
                            Select Case erMonat
                                Case 3, 5, 8, 10
                                Case 2
                                    erTagErr = True
                                Case 4, 6, 9, 11
                                    erTagErr = True
                            End Select
                    End Select

                    If Not erTagErr Then
                        xInt = (b(2) And &H7) * 4 + (b(3) And &HC0) \ 64
                        If (xInt > 23) Then
                            erStundeErr = True
                        Else
                            erMinuteX = b(3) And &H3F

                            If erMinuteX > 59 Then
                                erStundeErr = True
                            Else
                                erTagStr = str0(erTag, 2)
                                erMonatStr = str0(erMonat, 2)
                                erJahrStr = CStr(xfac)
                                erStundeStr = str0(xInt, 2)
                                erMinuteStr = str0(erMinuteX, 2)
                                erDatum = erJahrStr & "-" & erMonatStr & "-" & erTagStr & " " _
                                                 & erStundeStr & ":" & erMinuteStr & ":" & "00"

                                erDatumX = DateTimeDbToDouble(erDatum)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' A decoded date later than the reference also counts as a failure: erDatumX goes back to
        ' the reference and False is returned.
        If (erDatumX > erDblCheck) _
        Or (erTagErr) _
        Or (erStundeErr) _
        Then
            'Zu grosses Eventdatum
            erDatumX = erDblCheck
            Return False
        End If

        erTagX = erTag
        erMonatX = erMonat
        erJahrX = xfac

        Return True

    End Function

    ''' <summary>
    ''' In intelligent mode, for devices of type 3E or 3F, appends the device serial and a valid-to
    ''' stamp to ValidToData, for example "AB12CD34" followed by "yyyy-mm-dd hh:mm:ss", joined to
    ''' earlier entries with "_". HandleValidToData2 consumes the entries later.
    ''' </summary>
    Private Sub HandleValidToData1(ByVal DeviceTyp As String, ByVal DeviceSNr As String,
                               ByVal vtTag As Integer, ByVal vtMonat As Integer, ByVal vtJahr As Integer,
                               ByVal vtStunde As Integer, ByVal vtMinute As Integer, ByVal vtSekunde As Integer)

        Dim xstr As String

        If Not PRO_TRSMODE_INTELLIGENT Then
            Exit Sub
        End If

        'Computing VaildTodate for devices
        Select Case DeviceTyp

            Case "3E", "3F"
                xstr = str0(vtJahr, 4) & "-" & str0(vtMonat, 2) & "-" & str0(vtTag, 2) & " "
                xstr = xstr & str0(vtStunde, 2) & ":" & str0(vtMinute, 2) & ":" & str0(vtSekunde, 2)
                If ValidToData = "" Then
                    ValidToData = DeviceSNr & xstr
                Else
                    ValidToData = ValidToData & "_" & DeviceSNr & xstr
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Consumes the ValidToData entries of one device. All of them are removed from the list, and
    ''' the stamp of the last one is written to the Stamms row as ST_T2, with the event date in
    ''' ST_T1. The update applies only when ST_T2 is empty or older, so a stale value never replaces
    ''' a later one. A failed update sets DbError.
    ''' </summary>
    Private Sub HandleValidToData2(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal StammNr As Integer,
                                   ByVal erDatum As String, ByRef DbError As Boolean, ByVal DoCommit As Boolean)

        Dim xlist() As String
        Dim xstr As String
        Dim i As Integer
        Dim logitemDatumStr As String
        Dim updStr As String
        Dim logitemdatum As String
        Dim DataDone As Boolean

        If Not PRO_TRSMODE_INTELLIGENT Then
            Exit Sub
        End If

        'Computing VaildTodate for devices
        Select Case DeviceTyp
            Case "3E", "3F"
                If Not ValidToData = "" Then
                    xlist = Split(ValidToData, "_")

                    xstr = ""
                    For i = 0 To UBound(xlist)
                        If Left(xlist(i), 8) = DeviceSNr Then
                            xstr = Mid(xlist(i), 9)
                            xlist(i) = ""
                        End If
                    Next i
                    If Not xstr = "" Then
                        ' Only a full 19-character stamp is written; a shorter remainder is
                        ' dropped together with the other matches.
                        If Len(xstr) = 19 Then
                            logitemDatumStr = Convert_DateTime(erDatum)
                            logitemdatum = Convert_DateTime(xstr)

                            updStr = using1S("update # set ", "quadalin.Stamms")
                            updStr = updStr & using2S("ST_T1=#, ST_T2=# ", logitemDatumStr, logitemdatum)
                            updStr = updStr & using2S("where StammNr=# and ((ST_T2 is null) or (ST_T2 < #))",
                                      CStr(StammNr), logitemdatum)

                            If Not SQL_ExecUpdateStatement("", "", "", updStr, 100, DataDone, , , DoCommit) Then
                                DbError = True
                            End If
                        End If
                    End If

                    ValidToData = ""

                    ' The list is rebuilt from the entries of other devices, keeping their order.
                    For i = 0 To UBound(xlist)
                        If Not xlist(i) = "" Then
                            If ValidToData = "" Then
                                ValidToData = xlist(i)
                            Else
                                ValidToData = ValidToData & "_" & xlist(i)
                            End If
                        End If
                    Next i
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Unpacks a 4-byte date and time starting at buffer(idx): day 5 bits, month 4 bits, year 6
    ''' bits added to 2000, hour 5 bits, minute 6 bits and second 6 bits. Example: 0x7A, 0x34, 0x5C,
    ''' 0x8A give day 15, month 4, year offset 26, hour 5, minute 50 and second 10.
    ''' </summary>
    Private Sub Convert_OEM_ACM_PRO_DateTime(ByVal buffer() As Byte, ByVal idx As Integer, ByRef xtag As Integer,
                                             ByRef xmonat As Integer, ByRef xjahr As Integer,
                                             ByRef xstunde As Integer, ByRef xminute As Integer,
                                             ByRef xsekunde As Integer)

        xtag = (buffer(idx) And &HF8) \ 8
        xmonat = (buffer(idx) And &H7) * 2 + (buffer(idx + 1) And &H80) \ 128
        xjahr = (buffer(idx + 1) And &H7E) \ 2 + 2000
        xstunde = (buffer(idx + 1) And &H1) * 16 + (buffer(idx + 2) And &HF0) \ 16
        xminute = (buffer(idx + 2) And &HF) * 4 + (buffer(idx + 3) And &HC0) \ 64
        xsekunde = buffer(idx + 3) And &H3F

    End Sub

    ''' <summary>
    ''' Turns an 11-byte record into the 14-byte layout of the is_HHLD path in Write_History. Byte 0
    ''' stays, and byte 10 moves to position 1. The local date and time in bytes 1 to 4 become UTC
    ''' seconds since 1970, written low byte first into positions 2 to 5. Bytes 5 to 9 move to
    ''' positions 6 to 10, and 11 to 13 stay zero. Input of another length, or with an invalid date,
    ''' is returned unchanged.
    ''' </summary>
    Private Function ConvertHheldEventToMifare(ByVal er As String) As String
        Dim hhEvent As Byte()
        Dim tday As Integer
        Dim tmonat As Integer
        Dim tyear As Integer
        Dim thour As Integer
        Dim tminute As Integer
        Dim tsecond As Integer
        Dim x_datetime As DateTime
        Dim utc_datetimeS As Integer
        Dim retValByteArray As Byte()
        Dim ii As Integer

        hhEvent = StringToByteArray(er)
        If hhEvent.Length <> 11 Then
            Return er
        End If
        Convert_OEM_ACM_PRO_DateTime(hhEvent, 1, tday, tmonat, tyear, thour, tminute, tsecond)

        Try
            x_datetime = New DateTime(tyear, tmonat, tday, thour, tminute, tsecond)
            utc_datetimeS = Set_DateTimeS_1970(x_datetime.ToUniversalTime)
        Catch ex As Exception
            'invalid datum -> return er
            Return er
        End Try

        ReDim retValByteArray(13)
        retValByteArray(0) = hhEvent(0)
        retValByteArray(1) = hhEvent(10)
        For ii = 2 To 5
            ' Low byte first: seconds 0x12345678 are stored as 78, 56, 34, 12.
            retValByteArray(ii) = CByte((utc_datetimeS And &HFF) And &HFF)
            utc_datetimeS = utc_datetimeS >> 8
        Next ii

        For ii = 6 To 10
            retValByteArray(ii) = hhEvent(ii - 1)
        Next ii

        ' The byte array passes through hex text and back, so the result is again one character
        ' per byte, like the other raw records.
        Return Hex2StringToString(ByteArrayToHexAscii(retValByteArray, False))
    End Function

    ''' <summary>
    ''' Decodes one raw event record and stores it in Ereignisse together with its side effects. The
    ''' device family from DeviceTyp2 selects the record layout, the date decoding and the mapping
    ''' of raw codes to event numbers and log groups. The token, Stamm record and info text are then
    ''' resolved, a unique key guards against duplicates, and the row, booking record, stay and
    ''' master-card rights are written. Empty, out-of-window and filtered events return True without
    ''' inserting; InsertHistoryDone reports whether a row was stored. With DoCommit False the
    ''' caller owns the transaction.
    ''' </summary>
    Public Function Write_History(ByRef xdev1 As DeviceType, ByRef xlog As EreigLogDataType, ByVal er As String,
                             ByVal erJahr As Integer, ByVal aTag As Integer, ByVal aMonat As Integer,
                             ByVal aJahr As Integer, ByRef InsertHistoryDone As Boolean,
                             ByRef EventNotInDateRange As Boolean, ByRef IsEmptyEvent As Boolean,
                             ByVal DoCommit As Boolean, Optional ByVal IsBlockInsert As Boolean = False) As Boolean
        Dim bytestring(14) As Byte
        Dim xdev As DeviceType
        Dim datatype, ev, eln As Integer
        Dim erTag, erMonat, erStunde, erMinute, erSekunde As Integer
        Dim erTagStr, erMonatStr, erJahrStr, erStundeStr, erMinuteStr, erSekundeStr As String
        Dim EreignisDatum As String
        Dim ErInfoNometa As String
        Dim tmpStr As String
        Dim likeStr As String
        Dim erStr, KartenNr, HeldenId, BlValue As String
        Dim StammKartenNr As String = ""
        Dim tValue As String = ""
        Dim tDatum As String = ""
        Dim ErInfoNr As String = ""
        Dim StammNr, ptgNr, ReaderNo, TransponderLastDate As Integer
        Dim EreignisInfo, xInfo As String
        Dim EreignisInfoNr, ZEBuc, ioFlag, tDevNr, idx, uex, devnr1, extype As Integer
        Dim erTestDatum, ntNr As Double
        Dim tag3, stopOnDuplicate As Boolean
        Dim InsertEvent As Boolean
        Dim erDatumErr, erZeitErr As Boolean
        Dim Uz1Value, eventprint, MasterTokenMissEvent, DeleteRights1, PtgTranspTypeInEvent, Is_ZEEvent As Boolean
        Dim DataDone, dbError, IsPostLoadStamm As Boolean
        Dim RechteFlag1, RechteFlag2, lockedStamm As Boolean
        Dim is_Dev14, is_Dev15, is_Dev16, is_Dev18, is_Dev6xxx, is_DevPro, is_Dev5xxx As Boolean
        Dim FoundEveNotInFilter, IsUnblockSecureLine, IsValidToDevice, is_HHLD, is_ELS As Boolean
        Dim vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde As Integer
        Dim fwText, fwRevText, fwOk, fwFail As String
        Dim fwRev As Integer
        Dim ueb, ue1, ue2 As String
        Dim insStr As String

        xdev.Initialize()

        'Initialize Function Result
        InsertHistoryDone = False
        EventNotInDateRange = False
        IsEmptyEvent = False
        ' InsertEvent starts True and is cleared only by the booking filter. ErInfoNometa "null"
        ' means there is no info text.
        InsertEvent = True
        tag3 = True
        ErInfoNometa = "null"

        xdev = xdev1

        ' Family flags from DeviceTyp2: 14, 15, 16, 18, 6xxx, the Pro types (which include 5xxx),
        ' or devices passing IsMifareDevice for is_HHLD. is_ELS is set only for type 47. A type
        ' matching none of these uses the 8-byte layout below.
        Select Case xdev.DeviceTyp2.Value

            Case "14"
                is_Dev14 = True

            Case "15"
                is_Dev15 = True

            Case "16"
                is_Dev16 = True

            Case "18"
                is_Dev18 = True

            Case "21", "22" '5XXX
                is_Dev5xxx = True
                is_DevPro = True

            Case "32", "34", "36", "3C", "3E", "3F" '6XXX
                is_Dev6xxx = True

            Case "40", "41", "47", "49", "4B", "4D", "4F"
                is_DevPro = True
                is_ELS = (xdev.DeviceTyp2.Value = "47")

            Case Else
                If IsMifareDevice(xdev.DeviceTyp2.Value, True) Then
                    is_HHLD = True
                End If

        End Select

        ' 8-byte layout: byte 1 is the raw code, 255 marks an empty slot, and 254 254 is a block
        ' marker during block imports. Date bits are as in Find_HistoryYear. The year comes from
        ' erJahr, or today's year when erJahr is 0, and drops by one when it is the current year
        ' and the record's month and day lie after today. Seconds are not stored.
        If Not (is_Dev14 Or is_Dev15 Or is_Dev16 Or is_Dev18 Or is_Dev6xxx Or is_DevPro Or is_HHLD) Then

            stopOnDuplicate = False

            For idx = 1 To 8
                bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))
            Next idx

            datatype = bytestring(1)

            tag3 = (datatype = 255)
            If tag3 Then
                xlog.EreigNr = 255
                IsEmptyEvent = True
                Return True
            End If

            If bytestring(1) = 254 Then
                If IsBlockInsert AndAlso bytestring(2) = 254 Then
                    xlog.EreigNr = 254
                    IsEmptyEvent = True
                    Return True
                End If
            End If

            erTag = (bytestring(2) And &HF8) \ 8
            erMonat = bytestring(4) \ 16
            bytestring(4) = CByte(bytestring(4) And &HF)

            If erJahr = 0 Then
                erJahr = aJahr
            End If

            If erJahr = aJahr Then
                If erMonat > aMonat Then
                    erJahr = erJahr - 1
                ElseIf erMonat = aMonat AndAlso erTag > aTag Then
                    erJahr = erJahr - 1
                End If
            End If

            erStunde = (bytestring(2) And &H7) * 4 + (bytestring(3) And &HC0) \ 64
            erMinute = bytestring(3) And &H3F
            erSekunde = 0

        ElseIf is_Dev16 Then

            ' Family 16 is empty when all eight bytes are 0xFF or bytes 4 to 8 are all zero. Byte
            ' 3 is the raw code. Byte 5 carries the year since 2000 in its top seven bits and the
            ' month's high bit, byte 4 the month's low three bits and the day, and bytes 6 to 8
            ' the hour, minute and second as BCD.
            stopOnDuplicate = IsBlockInsert

            For idx = 1 To 8
                bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))

                If tag3 Then
                    tag3 = (bytestring(idx) = 255)
                End If
            Next idx

            datatype = bytestring(3)

            If Not tag3 Then
                tag3 = (bytestring(4) = 0) And (bytestring(5) = 0) And
                       (bytestring(6) = 0) And (bytestring(7) = 0) And
                       (bytestring(8) = 0)
            End If

            If tag3 Then
                xlog.EreigNr = 255
                IsEmptyEvent = True
                Return True
            End If

            erJahr = bytestring(5) \ 2
            erJahr = erJahr + 2000

            erMonat = (bytestring(5) And &H1) * 8 + bytestring(4) \ 32
            erTag = bytestring(4) And &H1F
            erStunde = bcdB(bytestring(6))
            erMinute = bcdB(bytestring(7))
            erSekunde = bcdB(bytestring(8))

        ElseIf is_Dev18 Then

            ' Family 18 stores day, month, year as two bytes (century times 100 plus year), hour
            ' and minute in plain binary, with the raw code in byte 1.
            stopOnDuplicate = False

            For idx = 1 To 10
                bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))
            Next idx

            datatype = bytestring(1)

            erTag = bytestring(2)
            erMonat = bytestring(3)
            erJahr = bytestring(4) * 100 + bytestring(5)
            erStunde = bytestring(6)
            erMinute = bytestring(7)
            erSekunde = 0

        ElseIf is_DevPro Then

            ' Pro families use 10 bytes with the packed date and time at bytes 2 to 5. In debug
            ' mode a 14-byte record also carries a 4-byte event counter in bytes 11 to 14.
            stopOnDuplicate = IsBlockInsert

            For idx = 1 To 10
                bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))
            Next idx

            If DO_DEBUGMODE AndAlso er.Length = 14 Then
                For idx = 11 To 14
                    bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))
                Next idx
            End If

            datatype = bytestring(1)

            Convert_OEM_ACM_PRO_DateTime(bytestring, 2, erTag, erMonat, erJahr, erStunde, erMinute, erSekunde)

            ' Type 47 stores UTC. The device's local init date is read once from DX_T2 and cached
            ' on xdev1, as "0" when absent so it is not read again. With a full 19-character init
            ' date, the time is converted to local and used only when it lies after the init date
            ' and at most 600 seconds ahead of now; otherwise the raw value stays.
            If xdev.DeviceTyp2.Value = "47" Then
                If xdev1.UTC_LocalInitDate = "" Then
                    xdev1.UTC_LocalInitDate = Get_DeviceFieldX(xdev.DeviceNr, "DX_T2", dbError)
                    If dbError Then
                        GoTo write_history_error
                    End If
                    If xdev1.UTC_LocalInitDate = "" Then
                        xdev1.UTC_LocalInitDate = "0"
                    End If
                End If

                If xdev1.UTC_LocalInitDate.Length >= 19 Then
                    Try
                        Dim xdt As DateTime = DateTimeDBToDate(xdev1.UTC_LocalInitDate)
                        Dim xdt1 As DateTime = New DateTime(erJahr, erMonat, erTag, erStunde, erMinute, erSekunde)
                        Dim xdt2 As DateTime = xdt1.ToLocalTime

                        If (DateDiff(DateInterval.Second, xdt, xdt2, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) > 0) AndAlso
                            (DateDiff(DateInterval.Second, Now, xdt2, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) <= 600) Then
                            erJahr = xdt2.Year
                            erMonat = xdt2.Month
                            erTag = xdt2.Day
                            erStunde = xdt2.Hour
                            erMinute = xdt2.Minute
                            erSekunde = xdt2.Second
                        End If

                    Catch ex As Exception
                        If DO_DEBUGMODE Then
                            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
                        End If
                    End Try
                End If
            End If

            ' Debug only: Next_HTEventCounterOk compares the event counter with the two stored
            ' counters, and the line is shown in green, goldenrod, blue or red for the result. The
            ' stored counters are then moved to the new value.
            If DO_DEBUGMODE AndAlso er.Length = 14 Then
                Dim bs1() As Byte = New Byte(3) {}
                Dim hex1 As String
                Dim dbgStr As String
                Dim ret As Integer

                bs1(0) = bytestring(11)
                bs1(1) = bytestring(12)
                bs1(2) = bytestring(13)
                bs1(3) = bytestring(14)

                hex1 = ByteArrayToHexAscii(bs1, True)
                dbgStr = xdev1.DeviceTyp2.Value & "." & xdev1.DeviceSNr.Value & " - " & hex1
                ret = Next_HTEventCounterOk(xdev1.HTEventCounter1, bs1)

                Select Case ret
                    Case -2
                        DisplayDebug2(dbgStr, Color.DarkGreen, True)
                    Case -1
                        DisplayDebug2(dbgStr, Color.DarkGoldenrod, True)
                        Array.Copy(bs1, xdev1.HTEventCounter1, bs1.Length)
                        Array.Copy(bs1, xdev1.HTEventCounter2, bs1.Length)
                    Case 1
                        DisplayDebug2(dbgStr, Color.Blue, True)
                        Array.Copy(bs1, xdev1.HTEventCounter1, bs1.Length)
                        Array.Copy(bs1, xdev1.HTEventCounter2, bs1.Length)
                    Case Else

                        ret = Next_HTEventCounterOk(xdev1.HTEventCounter2, bs1)
                        If ret = 1 Then
                            DisplayDebug2(dbgStr, Color.Blue, True)
                            Array.Copy(bs1, xdev1.HTEventCounter1, bs1.Length)
                            Array.Copy(bs1, xdev1.HTEventCounter2, bs1.Length)
                        Else
                            DisplayDebug2(dbgStr, Color.Red, True)
                            Array.Copy(bs1, xdev1.HTEventCounter1, bs1.Length)
                        End If
                End Select

            End If

        ElseIf is_HHLD Then

            stopOnDuplicate = IsBlockInsert

            ' 11-byte records are converted to the 14-byte layout; when conversion fails, three
            ' zero characters are appended so bytes 1 to 14 can still be read. An 18-byte record
            ' carries a 4-byte device time in bytes 15 to 18, kept as hex text and cleared when it
            ' is zero.
            If er.Length = 11 Then
                er = ConvertHheldEventToMifare(er)

                If er.Length = 11 Then
                    er &= vbNullChar & vbNullChar & vbNullChar
                End If

            End If

            For idx = 1 To 14
                bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))
            Next idx

            Dim deviceTime(3) As Byte

            If er.Length = 18 Then
                For idx = 15 To 18
                    deviceTime(idx - 15) = CByte(Asc(Mid(er, idx, 1)))
                Next idx
                tDatum = ByteArrayToHexAscii(deviceTime, False)
                If tDatum = StringS("0", 8) Then
                    tDatum = ""
                End If
            End If

            datatype = bytestring(1)

            ' The low two bits of byte 2 give the reader number. Bytes 3 to 6 hold seconds since
            ' 1970, converted into a database date string whose day, month, year and time are then
            ' parsed by position.
            extype = (bytestring(2) And &HE0) \ 32
            ReaderNo = bytestring(2) And &H3

            Dim dbdate_x As String = MIFARE1.Get_DateTimeS_1970(MIFARE1.valH8DLoHi_UInt(hex0(bytestring(3), 2) & hex0(bytestring(4), 2) & hex0(bytestring(5), 2) & hex0(bytestring(6), 2)))

            Dim xdate As String = Mid(dbdate_x, 6, 10)
            Dim xtime As String = Mid(dbdate_x, 17, 8)

            erTag = valI(Mid(xdate, 1, 2))
            erMonat = valI(Mid(xdate, 4, 2))
            erJahr = valI(Mid(xdate, 7, 4))
            erStunde = valI(Mid(xtime, 1, 2))
            erMinute = valI(Mid(xtime, 4, 2))
            erSekunde = valI(Mid(xtime, 7, 2))

            ' Same UTC-to-local adjustment and init-date cache as for type 47 above.
            If xdev1.UTC_LocalInitDate = "" Then
                xdev1.UTC_LocalInitDate = Get_DeviceFieldX(xdev.DeviceNr, "DX_T2", dbError)
                If dbError Then
                    GoTo write_history_error
                End If
                If xdev1.UTC_LocalInitDate = "" Then
                    xdev1.UTC_LocalInitDate = "0"
                End If
            End If

            If xdev1.UTC_LocalInitDate.Length >= 19 Then
                Try
                    Dim xdt As DateTime = DateTimeDBToDate(xdev1.UTC_LocalInitDate)
                    Dim xdt1 As DateTime = New DateTime(erJahr, erMonat, erTag, erStunde, erMinute, erSekunde)
                    Dim xdt2 As DateTime = xdt1.ToLocalTime

                    If (DateDiff(DateInterval.Second, xdt, xdt2, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) > 0) AndAlso
                        (DateDiff(DateInterval.Second, Now, xdt2, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) <= 600) Then
                        erJahr = xdt2.Year
                        erMonat = xdt2.Month
                        erTag = xdt2.Day
                        erStunde = xdt2.Hour
                        erMinute = xdt2.Minute
                        erSekunde = xdt2.Second
                    End If

                Catch ex As Exception
                    If DO_DEBUGMODE Then
                        MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
                    End If
                End Try
            End If

        Else

            ' Families 14, 15 and 6xxx use 10 bytes with the packed date and time at bytes 2 to 5.
            ' A record is empty when the raw code is 255 or bytes 2 to 5 are all zero.
            stopOnDuplicate = IsBlockInsert

            For idx = 1 To 10
                bytestring(idx) = CByte(Asc(Mid(er, idx, 1)))

                If tag3 Then
                    tag3 = (bytestring(idx) = 255)
                End If
            Next idx

            datatype = bytestring(1)

            tag3 = (datatype = 255)
            If Not tag3 Then
                tag3 = (bytestring(2) = 0) And (bytestring(3) = 0) And
                       (bytestring(4) = 0) And (bytestring(5) = 0)
            End If

            If tag3 Then
                xlog.EreigNr = 255
                IsEmptyEvent = True
                Return True
            End If

            Convert_OEM_ACM_PRO_DateTime(bytestring, 2, erTag, erMonat, erJahr, erStunde, erMinute, erSekunde)

        End If

        ' Date checks: day 1 to 31, month 1 to 12, 29 February only in leap years, no 30 February
        ' and no 31st in 30-day months. The time check runs only for valid dates.
        If (erTag < 1) Or (erTag > 31) Then
            erDatumErr = True
        End If

        If Not erDatumErr AndAlso ((erMonat < 1) Or (erMonat > 12)) Then
            erDatumErr = True
        End If

        If Not erDatumErr Then
            Select Case erTag
                Case 29
                    If erMonat = 2 Then
                        erDatumErr = IsSchaltjahr(erJahr) = False
                    End If
                Case 30
                    If erMonat = 2 Then
                        erDatumErr = True
                    End If
                Case 31
                    Select Case erMonat
                        Case 3, 5, 8, 10
                        Case 2
                            erDatumErr = True
                        Case 4, 6, 9, 11
                            erDatumErr = True
                    End Select
            End Select
        End If

        If Not erDatumErr AndAlso (erStunde > 23 Or erMinute > 59 Or erSekunde > 59) Then
            erZeitErr = True
        End If

        ' xlog keeps the decoded values even when they are invalid, so Write_EventLog shows what
        ' the device sent.
        xlog.erTag = erTag
        xlog.erMonat = erMonat
        xlog.erJahr = erJahr
        xlog.erStunde = erStunde
        xlog.erMinute = erMinute
        xlog.erSekunde = erSekunde

        ' An invalid date or time is replaced by 1 January 00:00:00 of the year before today, so
        ' the event is still stored and counted.
        If erDatumErr Or erZeitErr Then
            If DO_DEBUGMODE Then
                tmpStr = CStr(erTag) & "." & CStr(erMonat) & "." & CStr(erJahr) & " "
                tmpStr = tmpStr & CStr(erStunde) & ":" & CStr(erMinute) & ":" & CStr(erSekunde)

                MsgBoxDbg(using1S("Date/Time Overflow in Write_History(#)", tmpStr), MsgBoxStyle.Exclamation)
            End If

            erTag = 1
            erMonat = 1
            erJahr = aJahr - 1
            erStunde = 0
            erMinute = 0
            erSekunde = 0
        End If

        erTagStr = str0(erTag, 2)
        erMonatStr = str0(erMonat, 2)
        erJahrStr = CStr(erJahr)
        erStundeStr = str0(erStunde, 2)
        erMinuteStr = str0(erMinute, 2)
        erSekundeStr = str0(erSekunde, 2)

        EreignisDatum = erJahrStr & "-" & erMonatStr & "-" & erTagStr & " " _
                         & erStundeStr & ":" & erMinuteStr & ":" & erSekundeStr

        tDevNr = xdev.DeviceNr

        ' Get_DeviceInfo refreshes reader number, description, booking type and client for the
        ' event date. The device number is restored afterwards, so the event stays with the device
        ' that delivered it.
        Get_DeviceInfo(EreignisDatum, "'" & xdev.DeviceTyp.Value & "'",
                       "'" & xdev.DeviceSNr.Value & "'",
                       xdev.DeviceNr,
                       xdev.LeserNr,
                       xdev.DeviceDesc,
                       xdev.ZE_Buchung,
                       xdev.DeviceMndt)

        If xdev.DeviceNr <> tDevNr Then
            xdev.DeviceNr = tDevNr
        End If

        ' ev keeps the raw code for the unique key and the unknown-event text. eln starts as the
        ' raw code's log group, and the mappings below replace both.
        ev = datatype
        eln = xLogNr(datatype)

        Select Case xdev.DeviceTyp.Value

            Case "12"

                ' Type 12 I/O codes 96 to 103 and 104 to 111 become I/O events described by
                ' Get_SPS_IO_Desc. Example 100: |100-105| = 5, idx 2, ioFlag 0 because 5 is odd,
                ' description of I/O 6, event 101. CInt(True) is -1 in VB, so Math.Abs turns the
                ' even test into 1 or 0.
                Select Case datatype
                    Case 96 To 103
                        eln = 4
                        datatype = Math.Abs(datatype - 105)
                        idx = datatype \ 2
                        ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                        ErInfoNometa = Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, idx + 4, ioFlag)
                        datatype = 99 + idx
                    Case 104 To 111
                        eln = 4
                        datatype = Math.Abs(datatype - 113)
                        idx = datatype \ 2
                        ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                        ErInfoNometa = Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, idx, ioFlag)
                        datatype = 95 + idx
                End Select

            Case "13"

                Select Case datatype
                    Case 110
                        datatype = 96
                        eln = 4
                        ErInfoNometa = LG(280)
                    Case 111
                        datatype = 96
                        eln = 4
                        ErInfoNometa = LG(283)
                    Case 185
                        datatype = 176
                        eln = xLogNr(datatype)
                    Case 186
                        datatype = 177
                        eln = xLogNr(datatype)
                    Case 187
                        datatype = 183
                        eln = xLogNr(datatype)
                    Case 188
                        datatype = 184
                        eln = xLogNr(datatype)
                End Select

            Case Else

                ' Family 14 uses offsets instead. For example, raw 98 becomes 4, giving idx 2,
                ' ioFlag 1, the description of I/O 6 and event 101.
                If is_Dev14 Then

                    Select Case datatype
                        Case 96 To 103
                            eln = 4
                            datatype = datatype - 94
                            idx = datatype \ 2
                            ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                            ErInfoNometa = Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, idx + 4, ioFlag)
                            datatype = 99 + idx
                        Case 112 To 119
                            eln = 4
                            datatype = datatype - 110
                            idx = datatype \ 2
                            ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                            ErInfoNometa = Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, idx, ioFlag)
                            datatype = 95 + idx
                        Case 128 To 131
                            Select Case datatype
                                Case 128, 129
                                    datatype = 132
                                    eln = xLogNr(datatype)
                                Case 130, 131
                                    datatype = 133
                                    eln = xLogNr(datatype)
                            End Select
                        Case 144
                            datatype = 147
                            eln = xLogNr(datatype)
                        Case 178
                            datatype = 198
                            eln = xLogNr(datatype)
                        Case 181
                            datatype = 201
                            eln = xLogNr(datatype)
                        Case 182
                            datatype = 202
                            eln = xLogNr(datatype)
                    End Select

                ElseIf is_Dev15 OrElse is_Dev6xxx Then

                    ' Families 15 and 6xxx split raw codes by range: below 4 SPS inputs and below
                    ' 32 additional inputs from Get_AddInputDesc (both event 104); below 36 SPS
                    ' outputs and below 100 additional outputs (both event 105). Higher codes go
                    ' through the table. Example: raw 10 gives idx 7, the description of
                    ' additional input 7.
                    If datatype < 4 Then
                        eln = 4
                        datatype = datatype + 2
                        idx = datatype \ 2
                        ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                        ErInfoNometa = Get_SPS_IO_Desc(xdev.DeviceTyp2.Value, xdev.SPS_ConfigNr, idx, ioFlag)
                        datatype = 104
                    ElseIf datatype < 32 Then
                        eln = 4
                        idx = datatype - 3
                        ErInfoNometa = Get_AddInputDesc(xdev.DeviceNr, idx, dbError)
                        If dbError Then
                            GoTo write_history_error
                        End If
                        datatype = 104
                    ElseIf datatype < 36 Then
                        eln = 4
                        datatype = datatype - 30
                        idx = datatype \ 2
                        ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                        ErInfoNometa = Get_SPS_IO_Desc(xdev.DeviceTyp2.Value, xdev.SPS_ConfigNr, idx + 2, ioFlag)
                        datatype = 105
                    ElseIf datatype < 100 Then
                        eln = 4
                        datatype = datatype - 34
                        idx = datatype \ 2
                        ioFlag = Math.Abs(CInt(datatype Mod 2 = 0))
                        ErInfoNometa = Get_AddOutputDesc(xdev.DeviceNr, idx, ioFlag, dbError)
                        If dbError Then
                            GoTo write_history_error
                        End If
                        datatype = 105
                    Else
                        Select Case datatype
                            Case 109
                                datatype = 218
                                ErInfoNometa = LG(1349)
                            Case 110
                                datatype = 218
                                ErInfoNometa = LG(1350)
                            Case 111
                                datatype = 219
                                ErInfoNometa = LG(1351)
                            Case 112
                                datatype = 219
                                ErInfoNometa = LG(1352)
                            Case 113
                                datatype = 220
                            Case 114
                                datatype = 221
                            Case 115
                                datatype = 15
                            Case 116
                                datatype = 164
                            Case 117
                                datatype = 176
                                ErInfoNometa = "<" & LG(12) & ">"
                            Case 118
                                datatype = 177
                                ErInfoNometa = "<" & LG(12) & ">"
                            Case 119
                                datatype = 183
                                ErInfoNometa = "<" & LG(12) & ">"
                            Case 120
                                datatype = 184
                                ErInfoNometa = "<" & LG(12) & ">"
                            Case 121
                                datatype = 176
                                ErInfoNometa = "<" & LG(119) & ">"
                            Case 122
                                datatype = 177
                                ErInfoNometa = "<" & LG(119) & ">"
                            Case 123
                                datatype = 163
                            Case 124
                                datatype = 82
                            Case 125
                                datatype = 80
                            Case 126
                                datatype = 83
                            Case 127
                                datatype = 162
                            Case 129
                                datatype = 147
                            Case 130
                                datatype = 146
                            Case 131
                                datatype = 149
                            Case 132
                                datatype = 150
                            Case 144
                                datatype = 203
                            Case 145, 146
                                datatype = 202
                            Case 147, 148
                                datatype = 180
                            Case 149, 150
                                datatype = 201
                            Case 151, 152
                                datatype = 179
                            Case 153, 154
                                datatype = 178
                            Case 157
                                datatype = 27
                                ' Raw 157 carries a valid-to date in bytes 7 to 10. It is shown in
                                ' the info text and queued by HandleValidToData1 for the next
                                ' matching access event.
                                Convert_OEM_ACM_PRO_DateTime(bytestring, 7, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)
                                ErInfoNometa = LG(1170) & " = " & str0(vtTag, 2) & "." & str0(vtMonat, 2) & "." & str0(vtJahr, 4) & " " & str0(vtStunde, 2) & ":" & str0(vtMinute, 2)
                                HandleValidToData1(xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)
                            Case 158
                                datatype = 27
                                ErInfoNometa = LG(1323) & ".!"
                            Case 160, 161
                                datatype = 34
                            Case 168
                                datatype = 194
                            Case 169
                                datatype = 195
                            Case 176
                                datatype = 10
                            Case 177
                                datatype = 11
                            Case 178
                                datatype = 12
                            Case 184
                                datatype = 17
                            Case 185
                                datatype = 16
                            Case 186
                                datatype = 23
                            Case 192, 193
                                datatype = 2
                            Case 194, 195
                                datatype = 1
                            Case 196, 197
                                datatype = 3
                            Case 205
                                datatype = 234
                            Case 206
                                datatype = 145
                            Case 208
                                datatype = 48
                            Case 209
                                datatype = 49
                            Case 210
                                datatype = 64
                            Case 211
                                datatype = 4
                            Case 212
                                datatype = 14
                            Case 213
                                datatype = 52
                            Case 224
                                IsUnblockSecureLine = True
                                datatype = 166
                            Case 231
                                datatype = 26
                                ErInfoNometa = LG(1250)
                            Case 232
                                datatype = 26
                                ErInfoNometa = LG(204)
                            Case 233
                                datatype = 26
                                ErInfoNometa = LG(1442)
                            Case 234
                                datatype = 26
                                ErInfoNometa = LG(1250) & "-2"
                            Case 236
                                datatype = 26
                                ErInfoNometa = LG(1444)
                            Case 237
                                datatype = 24
                                ErInfoNometa = LG(334) & ", " & LG(335) & ", " & LG(1224)
                            Case 238
                                datatype = 151
                                ErInfoNometa = LG(1101)
                            Case 128
                            Case Else
                                eln = -2
                        End Select

                        ' eln -2 marks a code missing from the table and becomes -1 (unknown).
                        ' Mapped codes, and 128, take the log group of their new event number.
                        If eln = -2 Then
                            eln = -1
                        Else
                            eln = xLogNr(datatype)
                        End If
                    End If

                ElseIf is_Dev16 Then

                    ' Family 16 maps raw codes through a fixed table; codes 38 and 39 also show
                    ' byte 2 in the info text.
                    Select Case datatype
                        Case 1
                            datatype = 128
                        Case 2
                            datatype = 147
                        Case 3
                            datatype = 146
                        Case 4
                            datatype = 81
                        Case 5
                            datatype = 83
                        Case 6
                            datatype = 176
                        Case 7
                            datatype = 177
                        Case 8
                            datatype = 183
                        Case 9
                            datatype = 184
                        Case 10
                            datatype = 180
                        Case 11
                            datatype = 179
                        Case 12
                            datatype = 178
                        Case 13
                            datatype = 34
                        Case 14
                            datatype = 148
                        Case 15
                            datatype = 203
                        Case 16
                            datatype = 162
                        Case 17
                            datatype = 176
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 18
                            datatype = 177
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 19
                            datatype = 183
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 20
                            datatype = 184
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 21
                            datatype = 2
                        Case 22
                            datatype = 80
                        Case 23
                            datatype = 6
                        Case 24
                            datatype = 5
                        Case 32
                            datatype = 202
                        Case 33
                            datatype = 201
                        Case 34
                            datatype = 10
                        Case 35
                            datatype = 13
                        Case 36
                            datatype = 11
                        Case 37
                            datatype = 12
                        Case 38
                            datatype = 72
                            ErInfoNometa = LG(539) & ": " & CStr(bytestring(2))
                        Case 39
                            datatype = 73
                            ErInfoNometa = LG(539) & ": " & CStr(bytestring(2))
                        Case 64
                            datatype = 50
                        Case 65
                            datatype = 51
                        Case 66
                            datatype = 48
                        Case 67
                            datatype = 64
                        Case 68
                            datatype = 65
                        Case 69
                            datatype = 16
                        Case 70
                            datatype = 66
                        Case 71
                            datatype = 17
                        Case 72
                            datatype = 1
                        Case 73
                            datatype = 67
                        Case 74
                            datatype = 68
                        Case 75
                            datatype = 69
                        Case 76
                            datatype = 70
                        Case 77
                            datatype = 71
                        Case Else
                            eln = -2
                    End Select

                    If eln = -2 Then
                        eln = -1
                    Else
                        eln = xLogNr(datatype)
                    End If

                ElseIf is_DevPro Then

                    ' Pro families: raw 100 shows byte 6 and bytes 7 to 10 as hex in the info
                    ' text.
                    Select Case datatype
                        Case 100
                            datatype = 22
                            ErInfoNometa = hex0(bytestring(6), 2) & " "
                            ErInfoNometa = ErInfoNometa & "(" & hex0(bytestring(7), 2) & hex0(bytestring(8), 2) & hex0(bytestring(9), 2) & hex0(bytestring(10), 2) & ")"
                        Case 113
                            datatype = 220
                        Case 116
                            datatype = 168
                        Case 117
                            datatype = 176
                        Case 118
                            datatype = 177
                        Case 119
                            datatype = 183
                        Case 120
                            datatype = 184
                        Case 121
                            datatype = 72
                            ErInfoNometa = LG(1284)
                        Case 122
                            datatype = 73
                            ErInfoNometa = LG(1284)
                        Case 123
                            datatype = 163
                        Case 127
                            datatype = 162
                        Case 129
                            datatype = 147
                        Case 130
                            datatype = 146
                        Case 131
                            datatype = 149
                        Case 133
                            datatype = 165
                        Case 134
                            If is_ELS Then
                                datatype = 35
                            End If
                        Case 137
                            datatype = 176
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 138
                            datatype = 177
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 139
                            datatype = 183
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 140
                            datatype = 184
                            ErInfoNometa = "<" & LG(1232) & ">"
                        Case 141
                            datatype = 25
                            ErInfoNometa = "<" & LG(249) & ">"
                        Case 142
                            datatype = 25
                            ErInfoNometa = "<" & LG(248) & ">"
                        Case 144
                            datatype = 203
                        Case 145, 146
                            datatype = 202
                        Case 147, 148
                            datatype = 180
                        Case 149, 150
                            datatype = 201
                        Case 151, 152
                            datatype = 179
                        Case 153, 154
                            datatype = 178
                        Case 155
                            datatype = 205
                        Case 156
                            datatype = 204
                        Case 160, 161
                            datatype = 34
                        Case 163
                            datatype = 174
                        Case 164
                            datatype = 175
                        Case 170
                            datatype = 210
                        Case 171
                            datatype = 211
                        Case 176
                            datatype = 10
                        Case 177
                            datatype = 11
                        Case 178
                            datatype = 12
                        Case 184
                            datatype = 17
                        Case 185
                            datatype = 16
                        Case 186
                            datatype = 23
                        Case 192, 193
                            datatype = 2
                        Case 194, 195
                            datatype = 1
                        Case 196, 197
                            datatype = 3
                        Case 198
                            datatype = 206
                            ' Codes 198 to 201 map to 206, or to 207 for 5xxx and 209 for type 47.
                            ' Code 198 also shows the quality value of byte 10 through
                            ' RFQualityString.
                            If is_Dev5xxx Then
                                datatype = 207
                            ElseIf is_ELS Then
                                datatype = 209
                            End If
                            ErInfoNometa = RFQualityString(bytestring(10))
                        Case 199
                            datatype = 206
                            If is_Dev5xxx Then
                                datatype = 207
                            ElseIf is_ELS Then
                                datatype = 209
                            End If
                            ErInfoNometa = LG(1464)
                        Case 200
                            datatype = 206
                            If is_Dev5xxx Then
                                datatype = 207
                            ElseIf is_ELS Then
                                datatype = 209
                            End If
                            ErInfoNometa = LG(1465)
                        Case 201
                            datatype = 206
                            If is_Dev5xxx Then
                                datatype = 207
                            ElseIf is_ELS Then
                                datatype = 209
                            End If
                            ErInfoNometa = LG(1466)
                        Case 202
                            datatype = 28
                        Case 203
                            datatype = 29
                        Case 206
                            datatype = 145
                        Case 207
                            datatype = 189
                            fwText = "FW-Update"
                            fwRevText = "FW-Update Rev.-Info"
                            fwOk = "(+)"
                            fwFail = "(--)"
                            ' Firmware info: the revision is byte 8 times 256 plus byte 7, so 0x12
                            ' and 0x34 give r4660. Byte 6 selects the text, and status 48 combines
                            ' bytes 7 and 10 instead.
                            fwRev = bytestring(8) * 256 + bytestring(7)
                            Select Case bytestring(6)
                                Case 1
                                    ErInfoNometa = LG(1701)
                                Case 5
                                    ErInfoNometa = fwRevText & fwOk & ": r" & CStr(fwRev)
                                Case 6
                                    ErInfoNometa = fwRevText & fwFail & ": r" & CStr(fwRev)
                                Case 7, 8
                                    ErInfoNometa = LG(1323) & ": " & Format2(fwText, xEventDesc(19))
                                Case 9
                                    ErInfoNometa = fwText & fwOk & ": r" & CStr(fwRev)
                                Case 10
                                    ErInfoNometa = fwText & fwFail & ": r" & CStr(fwRev)
                                Case 48
                                    fwRev = bytestring(7) * 256 + bytestring(10)
                                    ErInfoNometa = fwText & fwOk & ": r" & CStr(fwRev)
                                Case Else
                                    ErInfoNometa = LG(1323) & ": " & fwText & " - <!>"
                            End Select
                        Case 208
                            datatype = 48
                        Case 209
                            datatype = 49
                        Case 210
                            datatype = 64
                        Case 213
                            datatype = 52
                        Case 214
                            datatype = 83
                        Case 215
                            datatype = 80
                        Case 216
                            datatype = 80
                            ErInfoNometa = LG(1462)
                        Case 217
                            datatype = 211
                        Case 218
                            datatype = 210
                            ErInfoNometa = LG(294)
                        Case 219
                            datatype = 82
                        Case 220
                            datatype = 189
                        Case 221
                            datatype = 19
                            ErInfoNometa = using1I(LG(1364), 1)
                        Case 222
                            datatype = 19
                            ErInfoNometa = using1I(LG(1364), 2)
                        Case 223
                            datatype = 19
                            ErInfoNometa = using1I(LG(1364), 3)
                        Case 224
                            IsUnblockSecureLine = True
                            datatype = 166
                        Case 225
                            datatype = 167
                        Case 226
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1370)
                        Case 227
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1365)
                        Case 228
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1366)
                        Case 229
                            datatype = 21
                            ErInfoNometa = LG(1367)
                        Case 230
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1284)
                        Case 231
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1250)
                        Case 232
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(204)
                        Case 233
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1442)
                        Case 234
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1250) & "-2"
                        Case 235
                            datatype = 68
                        Case 236
                            datatype = 20
                            If is_Dev5xxx Then
                                datatype = 30
                            End If
                            ErInfoNometa = LG(1444)
                        Case 237
                            datatype = 24
                            ErInfoNometa = LG(334) & ", " & LG(335) & ", " & LG(1224)
                        Case 238
                            datatype = 151
                            ErInfoNometa = LG(1101)
                        Case 128
                        Case Else
                            eln = -2
                    End Select

                    If eln = -2 Then
                        eln = -1
                    Else
                        eln = xLogNr(datatype)
                    End If

                ElseIf is_HHLD Then

                    ' The is_HHLD family uses its own translator, which also sets eln and the info
                    ' text. Result 299 is not stored: outside debug mode, pending work is
                    ' committed and True is returned without an insert.
                    datatype = TranslateFromMifareEvent(bytestring, eln, xdev.DeviceTyp2.Value, ErInfoNometa, EreignisDatum)
                    Select Case datatype
                        Case 166
                            IsUnblockSecureLine = True
                        Case 299
                            If Not DO_DEBUGMODE Then
                                Commit()
                                Return True
                            End If
                    End Select

                End If

        End Select

        ' An unknown code is stored as UNKNOWN_EVENT in log group 4, with the raw code in the info
        ' text, for example "(157)". For family 16 the text is "(0x9D-0x" followed by bytes 1 and
        ' 2 in hex and ")".
        If eln = -1 Then
            datatype = UNKNOWN_EVENT
            If DO_DEBUGMODE Then
                If is_Dev18 Then
                    MsgBoxDbg(using1S("Unknown data (#) received.!", DOMCOM1.dalvobex.PTG_UnknownData), MsgBoxStyle.Exclamation)
                End If
            End If

            If is_Dev16 Then
                tmpStr = "0x" & hex0(bytestring(1), 2)
                tmpStr = tmpStr & hex0(bytestring(2), 2)
                ErInfoNometa = "(0x" & hex0(ev, 2) & "-" & tmpStr & ")"
            ElseIf is_HHLD Then
                If ErInfoNometa = "null" OrElse ErInfoNometa = "" Then
                    ErInfoNometa = "(" & CStr(ev) & ")"
                End If
            Else
                ErInfoNometa = "(" & CStr(ev) & ")"
            End If
            eln = 4
        End If

        ' When the device knows its newest stored event date, this replaces the family's
        ' stopOnDuplicate choice. A duplicate stops the import if this event is not newer than
        ' that date, or if that date lies in the future.
        If xdev.MaxEventDateDb > 0 Then
            erTestDatum = DateTimeDbToDouble(EreignisDatum)
            ntNr = DateTimeDbToDouble(DateTimeToDB())
            stopOnDuplicate = ((erTestDatum <= xdev.MaxEventDateDb) Or (xdev.MaxEventDateDb > ntNr))
        End If

        ' An event outside the date window is still fully decoded but returns True before
        ' insertion, so InsertHistoryDone stays False.
        If Not CheckIfEventInDateRange(valI(erJahrStr & erMonatStr & erTagStr), False) Then
            EventNotInDateRange = True
        End If

        ' Token by layout: KartenNr is the quoted 2-digit hex type, HeldenId 8 hex digits from
        ' four id bytes, and BlValue the quoted HeldenId. Type 15 in this layout, or "FF" in the
        ' others, means no token, giving null values and "FFFFFFFF".
        If Not (is_Dev14 Or is_Dev15 Or is_Dev16 Or is_Dev18 Or is_Dev6xxx Or is_DevPro Or is_HHLD) Then

            erStr = hex0(bytestring(4), 2)

            If bytestring(4) = 15 Then
                KartenNr = "null"
                HeldenId = "FFFFFFFF"
                BlValue = "null"
            Else
                KartenNr = AddHk(erStr)
                HeldenId = ""
                For idx = 5 To 8
                    HeldenId &= hex0(bytestring(idx), 2)
                Next idx
                BlValue = AddHk(HeldenId)
            End If

        ElseIf is_Dev16 Then

            ' Family 16 has only 16 id bits: HeldenId is "0000" plus bytes 1 and 2, with type
            ' "0A", or no token when those bytes read FFFF.
            HeldenId = StringS("0", 4)
            HeldenId = HeldenId & hex0(bytestring(1), 2)
            HeldenId = HeldenId & hex0(bytestring(2), 2)

            If HeldenId = "0000FFFF" Then
                erStr = "FF"
            Else
                erStr = "0A"
            End If

            If erStr = "FF" Then
                KartenNr = "null"
                HeldenId = "FFFFFFFF"
                BlValue = "null"
            Else
                KartenNr = AddHk(erStr)
                BlValue = AddHk(HeldenId)
            End If

        ElseIf is_Dev18 Then

            ' Family 18: bytes 8 to 10 form a 24-bit number, so 00 01 02 gives 258. HeldenId is
            ' PTG_CUSTOM_DATA plus its hex, and the type comes from Get_PtgTrspndrTyp.
            If Not (bytestring(8) = 255) Or Not (bytestring(9) = 255) Or Not (bytestring(10) = 255) Then
                erStr = "0X"
            Else
                erStr = "FF"
            End If

            If erStr = "FF" Then
                KartenNr = "null"
                HeldenId = "FFFFFFFF"
                BlValue = "null"
            Else
                ptgNr = bytestring(8) * &H10000 + bytestring(9) * 256 + bytestring(10)
                HeldenId = PTG_CUSTOM_DATA & hex0(ptgNr, 4)
                erStr = Get_PtgTrspndrTyp(EreignisDatum, HeldenId, dbError)

                If dbError Then
                    GoTo write_history_error
                End If

                KartenNr = AddHk(erStr)
                BlValue = AddHk(HeldenId)
            End If

        ElseIf is_Dev6xxx Or is_DevPro Then

            ' 6xxx and Pro: byte 6 holds the type in its low six bits and the reader number in its
            ' top two, so 0x4A gives type "0A" on reader 1. Raw code 22 uses the whole byte. A
            ' reader above 0 reloads the reader number, description and booking type for that
            ' reader.
            erStr = hex0(bytestring(6), 2)

            If erStr = "FF" Then
                KartenNr = "null"
                HeldenId = "FFFFFFFF"
                BlValue = "null"
            Else
                If datatype = 22 Then
                    erStr = hex0(bytestring(6), 2)
                    ReaderNo = 0
                Else
                    erStr = hex0(bytestring(6) And &H3F, 2)
                    ReaderNo = bytestring(6) \ &H40
                End If

                If ReaderNo > 0 Then
                    Get_DeviceReaderInfo(xdev.DeviceTyp2.Value, EreignisDatum, xdev.DeviceNr, ReaderNo, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung)
                End If

                KartenNr = AddHk(erStr)
                HeldenId = ""
                For idx = 7 To 10
                    HeldenId &= hex0(bytestring(idx), 2)
                Next idx
                BlValue = AddHk(HeldenId)
            End If

        ElseIf is_HHLD Then

            ' The is_HHLD layout keeps the type in byte 7 and either 4 or 7 id bytes (bytes 8 to
            ' 11 or 8 to 14), depending on the device-type check.
            erStr = hex0(bytestring(7), 2)

            If ReaderNo > 0 Then
                Get_DeviceReaderInfo(xdev.DeviceTyp2.Value, EreignisDatum, xdev.DeviceNr, ReaderNo, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung)
            End If

            KartenNr = AddHk(erStr)

            If MIFARE1.IsElsTWDevice(xdev.DeviceTyp2.Value, False) Then
                devnr1 = 11
            Else
                devnr1 = 14
            End If

            HeldenId = ""
            For idx = 8 To devnr1
                HeldenId &= hex0(bytestring(idx), 2)
            Next idx
            BlValue = AddHk(HeldenId)

        Else
            erStr = hex0(bytestring(6), 2)

            If erStr = "FF" Then
                KartenNr = "null"
                HeldenId = "FFFFFFFF"
                BlValue = "null"
            Else
                KartenNr = AddHk(erStr)
                HeldenId = ""
                For idx = 7 To 10
                    HeldenId &= hex0(bytestring(idx), 2)
                Next idx
                BlValue = AddHk(HeldenId)
            End If

        End If

        ' The device filters SP_EreigLogs and SP_Ereignis decide storage for known events. On
        ' booking devices, log-1 events outside the filter are dropped unless the Stamm lookup
        ' later sets Uz1Value. Other filtered events get marker 253 and return True without being
        ' stored.
        If datatype < UNKNOWN_EVENT Then
            If (eln = 1) And (xdev.ZE_Buchung > 0) Then
                Is_ZEEvent = True
                If Not ((xdev.SP_EreigLogs(eln) = 1) And (xdev.SP_Ereignis(datatype) = 1)) Then
                    InsertEvent = False
                End If
            ElseIf Not ((xdev.SP_EreigLogs(eln) = 1) And (xdev.SP_Ereignis(datatype) = 1)) Then
                xlog.EreigNr = 253
                FoundEveNotInFilter = True
            End If
        End If

        ' Stays take their info from the device's booking type when it is 1 or 2; otherwise they
        ' get none.
        Select Case xdev.ZE_Buchung
            Case 1, 2
                EreignisInfoNr = xdev.ZE_Buchung
                EreignisInfo = xZEBucDesc(EreignisInfoNr)
            Case Else
                EreignisInfoNr = 0
                EreignisInfo = ""
        End Select

        ' Log groups 1 and 2 resolve the Stamm record by token with Get_StammInfo, which fills
        ' StammNr, card number and info text. For is_HHLD the translator's text is kept and
        ' combined with it. Code 35 on is_HHLD or type 47 suppresses the booking and the stay
        ' entry.
        Select Case eln

            Case 1 'Zutritt
                If is_HHLD Then
                    xInfo = ErInfoNometa
                Else
                    xInfo = ""
                End If

                If Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate) Then
                    eventprint = True
                    IsValidToDevice = (xdev.DeviceTyp.Value = "3E" OrElse xdev.DeviceTyp.Value = "3F")

                    If is_HHLD Then
                        If xInfo <> "" Then
                            ErInfoNometa = Format2(ErInfoNometa, xInfo)
                        End If
                        If datatype = 35 Then
                            Uz1Value = False
                            eventprint = False
                        End If
                    End If

                    If is_ELS AndAlso datatype = 35 Then
                        ErInfoNometa = Format2(ErInfoNometa, LG(1447) & ": 1. " & LG(523))
                        Uz1Value = False
                        eventprint = False
                    End If
                End If

            Case 2 'Gerät

                If datatype <> 220 Then
                    If is_HHLD Then
                        xInfo = ErInfoNometa
                    Else
                        xInfo = ""
                    End If

                    If Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate) Then
                        IsValidToDevice = (xdev.DeviceTyp.Value = "3E" OrElse xdev.DeviceTyp.Value = "3F")
                        If is_HHLD AndAlso xInfo <> "" Then
                            ErInfoNometa = Format2(ErInfoNometa, xInfo)
                        End If
                    End If
                End If

            ' Other log groups look up the Stamm record only for specific event numbers. Several
            ' of them turn the token into "type.id" text, or change the event number by token type
            ' (types 04/05 move to 280 or 281).
            Case Else

                Select Case datatype
                    ' Validity events add the Stamm text to the decoded info: after it for 27 and
                    ' 38, before it for 8 and 31.
                    Case 27 'ValidTo
                        If Not KartenNr = "null" Then
                            Dim vtInfo As String = ""
                            Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, vtInfo, Uz1Value, TransponderLastDate)
                            ErInfoNometa = Format2(ErInfoNometa, vtInfo)
                        End If

                    Case 8, 31, 38 'ValidFrom
                        If Not KartenNr = "null" Then
                            Dim vfInfo As String = ""
                            Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, vfInfo, Uz1Value, TransponderLastDate)
                            If datatype = 38 Then
                                ErInfoNometa = Format2(ErInfoNometa, vfInfo)
                            Else
                                ErInfoNometa = Format2(vfInfo, ErInfoNometa)
                            End If
                        End If

                    Case 29, 35, 174, 175, 176, 177, 183, 184
                        If Not KartenNr = "null" Then
                            Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate)
                        End If

                    ' Codes 1 to 3 with token types 08 or 09 name the token; ids starting with 00
                    ' are marked "<PC>".
                    Case 1, 2, 3
                        If (erStr = "08") Or (erStr = "09") Then
                            If Mid(HeldenId, 1, 2) = "00" Then
                                ErInfoNometa = using2S("#.# <PC>", erStr, HeldenId)
                            Else
                                ErInfoNometa = using2S(LG(666), erStr, HeldenId)
                            End If
                        End If

                    Case 14
                        ErInfoNometa = AddHdLR(InsertDots(erStr & HeldenId))

                    Case 68
                        If is_DevPro AndAlso ((erStr = "08") Or (erStr = "09")) Then
                            If Mid(HeldenId, 1, 2) = "00" Then
                                ErInfoNometa = using2S("#.# <PC>", erStr, HeldenId)
                            Else
                                ErInfoNometa = using2S(LG(666), erStr, HeldenId)
                            End If
                        End If

                    Case 82
                        If is_Dev18 AndAlso ptgNr > 0 Then
                            Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate)
                        End If

                    Case 145
                        If Not Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate) Then
                            ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        End If

                    Case 178
                        MasterTokenMissEvent = True

                    Case 179
                        If erStr = "04" OrElse erStr = "05" Then
                            datatype = 281
                            ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        ElseIf Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate) Then
                            DeleteRights1 = True
                        End If

                    Case 180
                        Select Case erStr
                            Case "00", "02", "03", "09", "0A", "0C", "2A", "2B", "47"
                                ' For code 180 with the listed token types, an unknown token is
                                ' created as a dummy Stamm record and looked up again, so the
                                ' rights step below has a StammNr.
                                If Get_StammInfo(EreignisDatum, KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate) Then
                                    PtgTranspTypeInEvent = True
                                ElseIf Insert_Stamm_Dummy(-1, "00", KartenNr, BlValue, "", "", "", "", "", "", MASTER_CARD, xdev.DeviceMndt, StammNr, False) AndAlso
                                       Get_StammInfo("", KartenNr, BlValue, StammNr, tValue, StammKartenNr, ErInfoNometa, Uz1Value, TransponderLastDate) Then
                                    PtgTranspTypeInEvent = True
                                End If
                            Case "01"
                                ErInfoNometa = using2S("#.# <Hitag-1>", erStr, HeldenId)
                            Case "04", "05"
                                datatype = 280
                                ErInfoNometa = using2S("#.#", erStr, HeldenId)
                            Case Else
                                If is_HHLD Then
                                    ErInfoNometa = using2S("#.#", erStr, HeldenId)
                                Else
                                    ErInfoNometa = using1S(LG(667), erStr)
                                End If
                        End Select

                    Case 181 'knock event
                        If erStr = "04" OrElse erStr = "05" Then
                            datatype = 281
                            ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        Else
                            ErInfoNometa = using2S("#.#", erStr, HeldenId)
                            If Not xdev.DeviceTyp.Value = "13" Then
                                datatype = 201
                            End If
                        End If

                    Case 182
                        ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        If erStr = "04" OrElse erStr = "05" Then
                            datatype = 280
                        ElseIf Not xdev.DeviceTyp.Value = "13" Then
                            datatype = 202
                        End If

                    ' Firmware events: raw 207 appends "type.id" to the status text. Raw 220
                    ' becomes event 18, except for type 01 with a real id, which keeps 189 with
                    ' the LG(1762) text.
                    Case 189 'Firmware update
                        If Not is_HHLD Then
                            If ev = 207 Then
                                If ErInfoNometa <> "" Then
                                    If ErInfoNometa = "null" Then
                                        ErInfoNometa = ""
                                    Else
                                        ErInfoNometa = ErInfoNometa & " - "
                                    End If
                                End If
                                ErInfoNometa = ErInfoNometa & using2S("#.#", erStr, HeldenId)
                            End If

                            If ev = 220 Then
                                If erStr = "01" Then
                                    If HeldenId = "00000000" OrElse HeldenId = "FFFFFFFF" Then
                                        'Clear Hhld factory initialized Flag
                                        datatype = 18
                                    Else
                                        ErInfoNometa = LG(1762)
                                    End If
                                Else
                                    datatype = 18
                                End If
                                If ErInfoNometa <> "" Then
                                    If ErInfoNometa = "null" Then
                                        ErInfoNometa = ""
                                    Else
                                        ErInfoNometa = ErInfoNometa & " - "
                                    End If
                                End If

                                ErInfoNometa = ErInfoNometa & using2S("#.#", erStr, HeldenId)
                            End If
                        End If

                    ' Codes 201 and 202 with token types 06 to 09 move to 281 and 280.
                    Case 201
                        ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        If erStr = "06" OrElse erStr = "07" Then
                            datatype = 281
                        ElseIf erStr = "08" OrElse erStr = "09" Then
                            datatype = 281
                            If Mid(HeldenId, 1, 2) = "00" Then
                                ErInfoNometa = using2S("#.# <PC>", erStr, Mid(BlValue, 2, 8))
                            End If
                        End If

                    Case 202
                        ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        If erStr = "06" OrElse erStr = "07" Then
                            datatype = 280
                        ElseIf erStr = "08" OrElse erStr = "09" Then
                            datatype = 280
                            If Mid(HeldenId, 1, 2) = "00" Then
                                ErInfoNometa = using2S("#.# <PC>", erStr, HeldenId)
                            End If
                        End If

                    Case 203
                        ErInfoNometa = using2S("#.#", erStr, HeldenId)

                    Case 204, 205
                        If is_HHLD Then
                            ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        Else
                            ErInfoNometa = LG(436) & ": " & CStr(bytestring(9) * 256 + bytestring(10))
                        End If

                    Case UNKNOWN_EVENT
                        If ErInfoNometa = "" OrElse ErInfoNometa = "null" Then
                            ErInfoNometa = using2S("#.#", erStr, HeldenId)
                        Else
                            ErInfoNometa = ErInfoNometa & using2S(" - #.#", erStr, HeldenId)
                        End If

                End Select

        End Select

        ' An empty info becomes "null". Any other text passes through CheckSql and is quoted,
        ' because it goes into the statements verbatim.
        If ErInfoNometa = "" Then
            ErInfoNometa = "null"
        End If

        If Not ErInfoNometa = "null" Then
            ErInfoNometa = AddHk(CheckSql(ErInfoNometa, True))
        End If

        ' The booking type is stored only for booking events whose Stamm record allows booking
        ' (Uz1Value), and such events are inserted even when the filter had dropped them.
        If Is_ZEEvent And Uz1Value Then
            ZEBuc = xdev.ZE_Buchung
            InsertEvent = True
        Else
            ZEBuc = 0
        End If

        If is_Dev18 AndAlso ptgNr > 0 Then
            StammKartenNr = CStr(ptgNr)
        End If

        If Not FoundEveNotInFilter Then
            xlog.EreigNr = datatype
        End If

        If Not KartenNr = "null" Then
            xlog.tTypSNr = erStr & "." & HeldenId
        End If

        If Not ErInfoNometa = "null" Then
            xlog.EreigInfo = ErInfoNometa
        End If

        If EventNotInDateRange Or FoundEveNotInFilter Then
            Return True
        End If

        ' Unique key: yyyymmddhhmm, the seconds, a letter starting at A, the 3-digit raw code,
        ' device type and serial, then the token ("FF00000000" without one, or "XX" plus the
        ' device time). If the key exists, stopOnDuplicate ends with True and no insert; otherwise
        ' the next letter is tried, so identical events in the same second get A, B, C. After Z
        ' the row is stored with a null key.
        If InsertEvent Then
            ueb = "quadalin.Ereignisse"
            uex = 65

            Do
                ue1 = Mid(EreignisDatum, 1, 4) & Mid(EreignisDatum, 6, 2) & Mid(EreignisDatum, 9, 2)
                ue1 = ue1 & Mid(EreignisDatum, 12, 2) & Mid(EreignisDatum, 15, 2) & erSekundeStr & Chr(uex)
                ue1 = ue1 & str0(ev, 3) & xdev.DeviceTyp.Value & xdev.DeviceSNr.Value
                If is_HHLD AndAlso tDatum <> "" Then
                    ue1 = ue1 & "XX" & tDatum
                ElseIf KartenNr = "null" Then
                    ue1 = ue1 & "FF00000000"
                Else
                    If is_HHLD Then
                        ue2 = erStr & Mid(HeldenId, 1, 8)
                    Else
                        ue2 = erStr & HeldenId
                    End If
                    ue1 = ue1 & ue2
                End If

                tmpStr = Get_Field(ueb, "UniqueCheck", "where UniqueCheck='" & ue1 & "'", dbError)
                If dbError Then
                    GoTo write_history_error
                End If

                ' For is_HHLD, a match on the first 28 characters also counts: stamp, letter, code
                ' and device part when type and serial take 2 and 8 characters. So the same event
                ' is found with or without a device time.
                If is_HHLD AndAlso tmpStr = "" Then
                    If tDatum = "" Then
                        likeStr = Mid(ue1, 1, 28) & "XX%"
                        tmpStr = Get_Field(ueb, "UniqueCheck", "where UniqueCheck like '" & likeStr & "'", dbError)
                        If dbError Then
                            GoTo write_history_error
                        End If
                    Else
                        likeStr = Mid(ue1, 1, 28) & "%"
                        tmpStr = Get_Field(ueb, "UniqueCheck", "where UniqueCheck like '" & likeStr & "'", dbError)
                        If dbError Then
                            GoTo write_history_error
                        End If
                    End If
                End If

                If tmpStr = "" Then
                    GoTo write_event
                End If

                If stopOnDuplicate Then
                    Return True
                End If
                incrI(uex)

            Loop While uex < 91
            ue1 = ""

write_event:
            If Not Write_EreignisInfo(datatype, StammNr, xdev.DeviceNr, StammKartenNr, ErInfoNometa, EreignisDatum, ErInfoNr, xdev.DeviceMndt) Then
                dbError = True
                GoTo write_history_error
            End If

            ' The values are positional and must follow the column order of Ereignisse. Under
            ' USE_MSSQL the key is left out and current_timestamp starts the list; other databases
            ' get null and now(*).
            If USE_MSSQL Then
                tmpStr = "current_timestamp,"
            Else
                tmpStr = "null,now(*),"
            End If

            tmpStr = tmpStr & Convert_DateTime(EreignisDatum) & ","
            tmpStr = tmpStr & CStr(datatype) & ","
            tmpStr = tmpStr & CStr(eln) & ","
            tmpStr = tmpStr & CStr(xdev.DeviceNr) & ",'"
            tmpStr = tmpStr & xdev.DeviceTyp.Value & "','"
            tmpStr = tmpStr & xdev.DeviceSNr.Value & "',"
            tmpStr = tmpStr & EncloseOrNull(xdev.LeserNr) & ",'"
            tmpStr = tmpStr & Replace(xdev.DeviceDesc, "'", "''") & "',"
            tmpStr = tmpStr & CStr(StammNr) & ","
            tmpStr = tmpStr & KartenNr & ","
            tmpStr = tmpStr & BlValue & ","
            tmpStr = tmpStr & EncloseOrNull(StammKartenNr) & ","
            tmpStr = tmpStr & ErInfoNr & ","
            tmpStr = tmpStr & CStr(ZEBuc) & ","
            tmpStr = tmpStr & CStr(xdev.DeviceMndt) & ","
            tmpStr = tmpStr & EncloseOrNull(ue1)

            insStr = using2S("insert into # values(#)", ueb, tmpStr)

            If Not SQL_ExecInsertStatement(TBL_EREIGNIS, "", "", insStr, 0, DataDone, , , False) Then
                dbError = True
                GoTo write_history_error
            End If

        End If

        ' With EXTERN_KOMGEH, a stored booking is also written to the clocking file or transfer
        ' table.
        If ZEBuc > 0 AndAlso EXTERN_KOMGEH Then
            Write_KomGeh(EreignisDatum, StammKartenNr, ErInfoNometa, xdev.LeserNr, ZEBuc, False)
        End If

        ' A failed stay insert sets dbError and skips the master-card and blacklist steps. Those
        ' steps run otherwise, and each of their failures jumps to the error exit.
        If eventprint AndAlso Not Insert_Aufenthalt(StammNr, EreignisDatum,
                                    xdev.DeviceNr, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value,
                                    xdev.LeserNr, xdev.DeviceDesc, EreignisInfoNr, EreignisInfo, ErInfoNometa,
                                    KartenNr, BlValue, StammKartenNr, False) Then
            dbError = True
        Else
            ' A missing master token with MASTERCARD_DELETE_ALL_OK calls Delete_Device_Rechte with
            ' -1 in place of a StammNr for this device.
            If MasterTokenMissEvent AndAlso MASTERCARD_DELETE_ALL_OK Then
                IsPostLoadStamm = True

                If Not Delete_Device_Rechte(-1, xdev.DeviceNr, MASTER_CARD, xdev.DeviceMndt, False, IsPostLoadStamm, True, False, lockedStamm) Then
                    dbError = True
                    GoTo write_history_error
                End If
            End If

            If DeleteRights1 AndAlso MASTERCARD_DELETE_1_OK Then
                IsPostLoadStamm = Check_Stamm_Gueltig(StammNr, dbError)

                If dbError Then
                    GoTo write_history_error
                End If

                If Not Delete_Device_Rechte(StammNr, xdev.DeviceNr, MASTER_CARD, xdev.DeviceMndt, False, IsPostLoadStamm, True, False, lockedStamm) Then
                    dbError = True
                    GoTo write_history_error
                End If

                If Not Update_StammAenderung(StammNr, MASTER_CARD, False) Then
                    dbError = True
                    GoTo write_history_error
                End If
            End If

            If PtgTranspTypeInEvent AndAlso MASTERCARD_INSERT_OK Then
                IsPostLoadStamm = Check_Stamm_Gueltig(StammNr, dbError)

                If dbError Then
                    GoTo write_history_error
                End If

                If Not Insert_Device_Rechte(StammNr, xdev.DeviceNr, 32, MASTER_CARD, xdev.DeviceMndt, False, True, IsPostLoadStamm, False, RechteFlag1, RechteFlag2) Then
                    dbError = True
                    GoTo write_history_error
                End If

                If Not Update_StammAenderung(StammNr, MASTER_CARD, False) Then
                    dbError = True
                    GoTo write_history_error
                End If
            End If

            ' An unblock event de-initialises the token in the blacklist as of the event date. A
            ' token of type 0C on a 3E or 3F device instead writes the queued valid-to data.
            If IsUnblockSecureLine AndAlso KartenNr <> "null" AndAlso Not DeInit_StammBlacklisted(erStr & HeldenId, 1, EreignisDatum, bediener, False) Then
                dbError = True
            ElseIf IsValidToDevice AndAlso erStr = "0C" Then
                HandleValidToData2(xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, StammNr, EreignisDatum, dbError, False)
            End If
        End If

' With DoCommit, the error path rolls back and success commits. Without it, nothing is committed
' or rolled back here, and the result only reports success.
write_history_error:
        If dbError Then
            If DoCommit Then
                Rollback()
            End If
        ElseIf DoCommit AndAlso Not Commit() Then
            Rollback()
        Else
            InsertHistoryDone = True
            Write_History = True
        End If

    End Function


    ''' <summary>
    ''' Runs on a worker thread and increments the lock counter row without committing, so the
    ''' updated row stays locked for the current transaction until the caller commits or rolls back.
    ''' The result code tells Lock_EventTables the outcome.
    ''' </summary>
    Private Sub LockThread()
        Dim x As String
        Dim LockDone As Boolean

        x = "update quadalin.Ereignis_LockNr set LockNr = LockNr + 1"
        If SQL_ExecUpdateStatement("quadalin.Ereignis_LockNr", "", "", x, 0, LockDone, , , False) Then
            LockThreadResult = 1234
        Else
            LockThreadResult = -1
        End If

    End Sub

    ''' <summary>
    ''' Starts LockThread and pumps DoEvents until it reports, keeping the UI responsive while the
    ''' update waits for other writers. Returns True only for result 1234.
    ''' </summary>
    Public Function Lock_EventTables() As Boolean

        LockThreadResult = 0
        EventLockThread = New Threading.Thread(AddressOf LockThread)
        EventLockThread.IsBackground = False
        EventLockThread.Start()

        Do While LockThreadResult = 0
            DoEvents(True)
        Loop
        EventLockThread = Nothing

        If LockThreadResult = 1234 Then
            Lock_EventTables = True
        End If

    End Function

    ''' <summary>
    ''' Reads events from one device through Send_DomCom and stores each fixed-length record through
    ''' Write_History in one locked transaction. Some families return True early for "W" or
    ''' DataRequest 1, and DataRequest 1 otherwise only reports the command's success. evFound
    ''' receives the record count, evInserted the stored count and evNotInDate the out-of-window
    ''' count. Returns False on transport, length or pointer errors or a failed commit.
    ''' </summary>
    Public Function Get_Events(ByVal DataRequest As Integer, ByRef xdev As DeviceType, ByVal cmd As String,
                                ByRef evFound As Integer, ByRef evInserted As Integer,
                                ByRef evNotInDate As Integer) As Boolean

        Dim eln, mifareBlockLen As Integer
        Dim etmp As String = ""
        Dim astr As String
        Dim netmp As String = ""
        Dim d1, d2, d1tmp As Integer
        Dim aTag, aMonat, aJahr As Integer
        Dim idx As Integer
        Dim idx1, idx2, idx3, idx4 As Byte
        Dim evLog As EreigLogDataType
        Dim InsertHistoryDone, EventNotInDateRange, IsEmptyEvent As Boolean

        evFound = 0
        evInserted = 0

        ' Record length by family: 10 for 14, 15, 16, 18 and 6xxx; 14 for 5xxx and Pro; 8
        ' otherwise.
        Select Case xdev.DeviceTyp2.Value

            Case "14"
                mifareBlockLen = 10

            Case "15", "16", "18"
                If cmd = "W" Then
                    Return True
                End If
                mifareBlockLen = 10

            Case "21", "22"
                If DataRequest = 1 Then
                    Return True
                End If
                mifareBlockLen = 14

            Case "32", "34", "36", "3C", "3E", "3F"
                If cmd = "W" Then
                    Return True
                End If
                mifareBlockLen = 10

            Case "40", "41", "47", "49", "4B", "4D", "4F"
                If DataRequest = 1 Then
                    Return True
                End If
                mifareBlockLen = 14

            Case Else
                mifareBlockLen = 8

        End Select

        If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, -1, DataRequest, False, etmp) Then

            Select Case DataRequest

                Case 1 'Simple data related command
                    Get_Events = True

                Case Else

                    If etmp = "" Then
                        Return True
                    End If

                    eln = Len(etmp)
                    ' The answer must be a whole number of records.
                    If (eln Mod mifareBlockLen) <> 0 Then
                        MsgBoxDbg("GET_EVENTS: MOD-ERROR", MsgBoxStyle.Critical)
                        Exit Function
                    End If

                    ' Type 16 first answers with read and write pointers as four hex bytes, low
                    ' byte first: "20010002" gives R 0x0120 and W 0x0200. Pointers at or above
                    ' &H6D60 are rejected. The distance, wrapping at &H6D60, must be a multiple of
                    ' 8, and equal pointers mean there are no events.
                    If xdev.DeviceTyp.Value = "16" Then
                        If Not (Len(etmp) = mifareBlockLen) Then
                            MsgBoxDbg(using1S("GET_EVENTS: R/W-PTR-ERROR (#)", etmp), MsgBoxStyle.Critical)
                            Exit Function
                        End If

                        idx1 = valB("&H" & Mid(etmp, 1, 2))
                        idx2 = valB("&H" & Mid(etmp, 3, 2))
                        d1 = &H100 * CInt(idx2) + idx1

                        idx3 = valB("&H" & Mid(etmp, 5, 2))
                        idx4 = valB("&H" & Mid(etmp, 7, 2))
                        d2 = &H100 * CInt(idx4) + idx3

                        If (d1 >= &H6D60) Or (d2 >= &H6D60) Then
                            'ACM
                            MsgBoxDbg(using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(d1, 4), hex0(d2, 4)), MsgBoxStyle.Critical)
                            Exit Function
                        End If

                        If d1 = d2 Then
                            eln = 0
                        Else
                            If d1 < d2 Then
                                d1tmp = d2 - d1
                            Else
                                d1tmp = &H6D60 + d2 - d1
                            End If
                            If d1tmp Mod 8 <> 0 Then
                                MsgBoxDbg(using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(d1, 4), hex0(d2, 4)), MsgBoxStyle.Critical)
                                Exit Function
                            End If

                            ' Set_EpromAddr(4, -1) and the pointer text are set before the "W"
                            ' command fetches the records.
                            DOMCOM1.dalvobex.Set_EpromAddr(4, -1)
                            DOMCOM1.dalvobex.Set_EpromHexBuf(etmp)
                            cmd = "W"

                            If Not Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, -1, DataRequest, False, etmp) Then
                                Exit Function
                            End If

                            eln = Len(etmp)
                            If (eln Mod mifareBlockLen) <> 0 Then
                                MsgBoxDbg("GET_EVENTS: MOD-ERROR", MsgBoxStyle.Critical)
                                Exit Function
                            End If

                            ' The last two bytes hold a pointer with 0x80 set in the high byte. It
                            ' is stripped, advanced by 8 (wrapping to 0 at &H6D60) and sent back
                            ' with command "B" after Set_EpromAddr(2, &H4C).
                            If eln > 0 Then
                                idx1 = CByte(Asc(Mid(etmp, eln - 1, 1)))
                                idx2 = CByte(Asc(Mid(etmp, eln, 1)))
                                If (idx2 - 128) < 0 Then
                                    'ACM
                                    MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(idx2, 2) & hex0(idx1, 2)), MsgBoxStyle.Critical)
                                    Exit Function
                                End If

                                idx2 = CByte(idx2 - 128)
                                d1 = &H100 * CInt(idx2) + idx1

                                If d1 >= &H6D60 Then
                                    'ACM
                                    MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(d1, 4)), MsgBoxStyle.Critical)
                                    Exit Function
                                End If

                                DOMCOM1.dalvobex.IncrLoHi(idx1, idx2, 8)
                                d1 = &H100 * CInt(idx2) + idx1
                                If d1 >= &H6D60 Then
                                    idx1 = 0
                                    idx2 = 0
                                    d1 = 0
                                End If
                                astr = hex0(idx1, 2) & hex0(idx2, 2)
                                cmd = "B"
                                DOMCOM1.dalvobex.Set_EpromAddr(2, &H4C)
                                DOMCOM1.dalvobex.Set_EpromHexBuf(astr)
                                If Not Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, -1, DataRequest, False, netmp) Then
                                    Exit Function
                                End If
                            End If
                        End If
                    End If

                    ' Today's date from DateString (mm-dd-yyyy) is the reference for the year
                    ' logic in Write_History.
                    netmp = DateString
                    aTag = valI(Mid(netmp, 4, 2))
                    aMonat = valI(Mid(netmp, 1, 2))
                    aJahr = valI(Mid(netmp, 7, 4))

                    ' All records share one lock and one transaction, since each Write_History
                    ' call passes DoCommit False. If the user stops after an error, the records
                    ' already processed are still committed.
                    If Lock_EventTables() Then

                        For idx = 1 To eln Step mifareBlockLen
                            If Not Write_History(xdev, evLog, Mid(etmp, idx, mifareBlockLen),
                                    0, aTag, aMonat, aJahr, InsertHistoryDone, EventNotInDateRange, IsEmptyEvent, False, False) Then

                                If MsgBoxDbg(LG(664) & vbCrLf & LG(665), MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) <>
                                        MsgBoxResult.Yes Then
                                    Exit For
                                End If

                            End If

                            If InsertHistoryDone Then
                                incrI(evInserted)
                            End If

                            If EventNotInDateRange Then
                                incrI(evNotInDate)
                            End If

                        Next idx

                        ' After a failed commit, evFound reflects the loop position instead of the
                        ' full record count.
                        If Not Commit() Then
                            Rollback()
                            evFound = idx \ mifareBlockLen
                        Else
                            evFound = eln \ mifareBlockLen

                            Get_Events = True
                        End If

                    End If

            End Select

        End If

    End Function

    ''' <summary>
    ''' Lists the Stamm_History rows of one token, oldest first, and focuses the newest. The booking
    ''' column appears only with KOMGEH and the client column only with MANDANTEN_VERSION, so
    ''' subitem positions shift with these flags. Returns False when counting or reading fails.
    ''' </summary>
    Public Function Get_StammHistory_lv1(ByVal tTypSNr As String, ByVal lv1 As ctrl_lv) As Boolean

        Dim anz, cols, i As Integer
        Dim xdata(,) As String
        Dim tab1 As String
        Dim xfields, wherestring, bedingung As String
        Dim zeincount, xi As Integer
        Dim item As ListViewItem = Nothing
        Dim dblError As Boolean
        Dim Dummy As Boolean
        Dim msstelle As Integer


        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
        End If

        tab1 = "quadalin.Stamm_History"
        xfields = "LetzteAenderung_am,LetzteAenderung_von,Name,Vorname,StammNr,KartenNr,ZE_Buchung_Ok,StammTyp,MandantNr"
        wherestring = "where TransponderTypSNr=" & AddHk(tTypSNr)
        bedingung = "order by LetzteAenderung_am"
        cols = 9
        anz = Get_Count(tab1, wherestring, 1, Dummy)
        If Dummy Then
            Get_StammHistory_lv1 = False
            Exit Function
        End If

        ReDim xdata(anz, cols)

        If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, cols, anz, xdata, 100, zeincount, dblError) Then
            xdata = Nothing
            Exit Function
        End If

        For i = 1 To zeincount
            item = lv1.ListItems.Add(DateTimeDbToGr(xdata(i, 1)))
            xi = item.Index
            lv1.xSubItems(xi, 1) = xdata(i, 2)
            lv1.xSubItems(xi, 2) = NameVorname(xdata(i, 3), xdata(i, 4))
            lv1.xSubItems(xi, 3) = xdata(i, 5)
            lv1.xSubItems(xi, 4) = xdata(i, 6)
            msstelle = 4
            If KOMGEH Then
                msstelle = msstelle + 1
                lv1.xSubItems(xi, msstelle) = xdata(i, 7)
            End If
            On Error Resume Next
            ' StammTyp is replaced by its xFeld text. If that raises an error, the raw value is
            ' kept.
            xdata(i, 8) = xFeld(valI(xdata(i, 8)), 4)
            On Error GoTo 0

            msstelle = msstelle + 1
            lv1.xSubItems(xi, msstelle) = xdata(i, 8)
            If MANDANTEN_VERSION Then
                msstelle = msstelle + 1
                lv1.xSubItems(xi, msstelle) = xdata(i, 9)
            End If
        Next i

        If Not item Is Nothing Then
            xSetFocused(item, True)
            item = Nothing
        End If

        xdata = Nothing

        Get_StammHistory_lv1 = True

    End Function

    ''' <summary>
    ''' Device counterpart of Get_StammHistory_lv1: lists the Device_History rows of one combined
    ''' type and serial, with the same optional booking and client columns. Returns False when
    ''' counting or reading fails.
    ''' </summary>
    Public Function Get_DeviceHistory_lv1(ByVal dTypSNr As String, ByVal lv1 As ctrl_lv) As Boolean

        Dim anz, cols, i As Integer
        Dim xdata(,) As String
        Dim tab1 As String
        Dim xfields, wherestring, bedingung As String
        Dim zeincount, xi As Integer
        Dim dblError As Boolean
        Dim item As ListViewItem = Nothing
        Dim Dummy As Boolean
        Dim msstelle As Integer

        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
        End If

        tab1 = "quadalin.Device_History"
        xfields = "LetzteAenderung_am,LetzteAenderung_von,Beschreibung,DeviceNr,LeserNr,ZE_Buchung,MandantNr"
        wherestring = "where DeviceTypSNr=" & AddHk(dTypSNr)
        bedingung = "order by LetzteAenderung_am"
        cols = 7
        anz = Get_Count(tab1, wherestring, 1, Dummy)

        If Dummy Then
            Exit Function
        End If

        ReDim xdata(anz, cols)

        If Not ReadXRowsXFields(tab1, xfields, wherestring, bedingung, cols, anz, xdata, 100, zeincount, dblError) Then
            xdata = Nothing

            Exit Function
        End If

        For i = 1 To zeincount
            item = lv1.ListItems.Add(DateTimeDbToGr(xdata(i, 1)))
            xi = item.Index
            lv1.xSubItems(xi, 1) = xdata(i, 2)
            lv1.xSubItems(xi, 2) = xdata(i, 3)
            lv1.xSubItems(xi, 3) = xdata(i, 4)
            lv1.xSubItems(xi, 4) = xdata(i, 5)
            msstelle = 4
            If KOMGEH Then
                msstelle = msstelle + 1
                lv1.xSubItems(xi, msstelle) = xdata(i, 6)
            End If
            If MANDANTEN_VERSION Then
                msstelle = msstelle + 1
                lv1.xSubItems(xi, msstelle) = xdata(i, 7)
            End If
        Next i

        If Not item Is Nothing Then
            xSetFocused(item, True)
            item = Nothing
        End If

        xdata = Nothing

        Get_DeviceHistory_lv1 = True

    End Function

    ''' <summary>
    ''' Checks a new 4-byte event counter against a stored one, byte by byte. Returns -2 when the
    ''' new counter is zero and -1 when none is stored. Returns 1 when each byte equals the stored
    ''' byte or its successor, with 255 wrapping to 0, and 0 otherwise. Example: stored 00 00 01 FF
    ''' and new 00 00 01 00 give 1.
    ''' </summary>
    Private Function Next_HTEventCounterOk(ByVal cnt1() As Byte, ByVal cnt2() As Byte) As Integer

        'Devicecounter if eventvalue=0000000
        If (cnt2(0) = 0) _
        AndAlso (cnt2(1) = 0) _
        AndAlso (cnt2(2) = 0) _
        AndAlso (cnt2(3) = 0) _
        Then
            Return -2
        End If

        'No events to store
        If (cnt1(0) = 0) _
        AndAlso (cnt1(1) = 0) _
        AndAlso (cnt1(2) = 0) _
        AndAlso (cnt1(3) = 0) _
        Then
            Return -1
        End If

        Dim eCounterOk(3) As Boolean

        Try
            For idx As Integer = 0 To 3
                eCounterOk(idx) = (cnt2(idx) = cnt1(idx))

                If Not eCounterOk(idx) Then
                    If cnt1(idx) = 255 Then
                        eCounterOk(idx) = (cnt2(idx) = 0)
                    Else
                        eCounterOk(idx) = cnt2(idx) = (cnt1(idx) + 1)
                    End If
                End If
            Next
        Catch ex As Exception
            DisplayDebug2(ex.Message, Color.Red, True)
            Return 0
        End Try

        If eCounterOk(0) AndAlso eCounterOk(1) AndAlso eCounterOk(2) AndAlso eCounterOk(3) Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Module
