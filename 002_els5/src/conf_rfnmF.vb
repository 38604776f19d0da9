' Dialog that edits the ordered list of up to eight entries assigned to the current RF net manager
' device (the global device), keeping it in step with the quadalin.Device_OtherData table and with
' the device itself. When shown, it loads the stored entries and merges virtual devices registered
' on the host address passed in the form's Tag. OK writes the list order back to the table. The DX
' button reads the routing slots from the device and cross-checks them against the list in both
' directions, and the Prog button writes the list order into the device's configuration block.
' Each long operation sets the wait cursor and disables the buttons, and closing is refused until
' the cursor is back to default.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Friend Class conf_rfnmF
    Inherits System.Windows.Forms.Form
#Region ":: Declaration ::"
    ''' <summary>
    ''' Filled by Search_DeviceRoutingInfo from index 1 upward, so index 0 stays unused, with at
    ''' most nine entries for slots 2 to 10. Each entry is the two-digit slot number followed by the
    ''' first ten response characters, so characters 3-4 hold the type and 5-12 the serial number,
    ''' which the compare methods read.
    ''' </summary>
    Private RoutingData(9) As String
    ''' <summary>
    ''' Backing value for MousePointer; FormClosing treats anything other than 0 as busy.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set on the first Load and cleared on Disposed, so the Load setup runs once per instance and
    ''' Unload only closes a loaded form.
    ''' </summary>
    Private FormLoaded As Boolean
    Public Sub Unload()
        If FormLoaded Then Close()
    End Sub
    ''' <summary>
    ''' Maps the pointer codes to cursors: 0 default, 11 wait, 13 app-starting. Any other value
    ''' raises run-time error 5 after it has already been stored.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return (FormMousePtr)
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    VB.Err.Raise(5)
            End Select
        End Set
    End Property
#End Region
#Region "Helpers"
    ''' <summary>
    ''' cmdUp and cmdDown are left out here because their state follows the list selection.
    ''' </summary>
    Private Sub EnableButtons(ByVal DoEnable As Boolean)
        cmdEsc.Enabled = DoEnable
        cmdOk.Enabled = DoEnable
        cmdProg.Enabled = DoEnable
        cmdDX.Enabled = DoEnable
    End Sub
    ''' <summary>
    ''' Takes the device number and the "TT.SSSSSSSS" text of a list row. For type prefix "42" it
    ''' replaces the first two characters with the DeviceTyp read under key 300 for that device,
    ''' e.g. "42.00001234" with a stored "XY" becomes "XY.00001234". It returns an empty string if
    ''' that lookup fails, which then matches no routing entry; other types pass through unchanged.
    ''' </summary>
    Private Function CheckForVDX(ByVal sDeviceNr As String, ByVal lvTypSNr As String) As String
        If VB.Mid$(lvTypSNr, 1, 2) = "42" Then
            Dim DeviceTyp As String = ""
            If Not DATABASE.Get_DeviceOtherData(ELS5_FCT.valI(sDeviceNr, False), 300, "DeviceTyp", DeviceTyp, "") Then Return ""
            Mid$(lvTypSNr, 1, 2) = DeviceTyp
        End If
        Return lvTypSNr
    End Function

    ''' <summary>
    ''' Reads the device's block with FA*, compares the 80 characters at position 55 with the
    ''' sequence built from the list and, only if they differ, writes the modified block back with
    ''' EA*. Returns True when unchanged or written, and False when either send fails.
    ''' </summary>
    Private Function Write_DeviceSequence() As Boolean
        Dim sRead As String = ""
        Dim lvIP As String = device.IP_Adresse
        Dim lvPort As String = device.IP_Port
        Dim lvDeviceTyp As String = device.DeviceTyp.Value
        Dim lvSerienNr As String = device.DeviceSNr.Value
        Dim lvAddrDesc As String = device.DeviceDesc
        Dim sSend As String = "FA*"

        ' Data address 0 with no payload for the read request.
        domcom5e.Set_DataAddr(0, -1)
        If Send_DomCom(lvIP, lvPort, lvDeviceTyp, lvSerienNr, lvAddrDesc, sSend, -2, 2 _
           , False, sRead) Then

            ' Characters 55-134 hold eight 10-character entries, each two type characters followed
            ' by eight serial characters.
            Dim Database As String = VB.Mid$(sRead, 55, 80) : Dim DatalistView As String = "" : Dim TypSNr As String
            Dim i As Integer, l As Byte
            For i = 0 To lvDevices.Count - 1
                TypSNr = CheckForVDX(lvDevices.Items(i).SubItems(3).Text, lvDevices.Items(i).SubItems(4).Text)
                ' Takes the type (chars 1-2) and serial (chars 4-11) and drops the dot:
                ' "XY.00001234" becomes "XY00001234".
                DatalistView = DatalistView & VB.Mid$(TypSNr, 1, 2) & VB.Mid$(TypSNr, 4, 8)
            Next i
            ' After the first loop i equals the row count, so this pads with ten zeros per entry
            ' up to index 7, giving eight entries (80 characters); with 3 rows, 5 padding entries
            ' are added.
            For i = i To 7
                DatalistView = DatalistView & ELS5_FCT.StringS("0", 10)
            Next i
            ' Nothing is written when the device already holds this order.
            If DatalistView = Database Then
                MsgBox1(LG(1804), MsgBoxStyle.Information, "") : Return True
            End If
            sSend = "EA*"
            ' The new sequence is placed into the block just read, so the rest of the block goes
            ' back unchanged.
            Mid$(sRead, 55, 80) = DatalistView
            ' The block is a hex string, so its byte count is half its length, kept to the low
            ' eight bits; 160 characters give 80.
            l = CByte(sRead.Length \ 2 And 255)
            domcom5e.Set_DataAddr(l, -1)
            domcom5e.Set_DataHexBuf(sRead)
            If Send_DomCom(lvIP, lvPort, lvDeviceTyp, lvSerienNr, lvAddrDesc, sSend, -2, 2 _
               , False, sRead) Then
                MsgBox1(LG(1805), MsgBoxStyle.Information, "") : Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' For each list row, warns if its type and serial (after CheckForVDX) match none of the
    ''' RoutingData entries read from the device. It only reports and returns True; with no routing
    ''' entries Found stays False and every row is reported.
    ''' </summary>
    Private Function Compare_DatabaseDevices(ByVal RoutingsFound As Integer) As Boolean
        Dim kk As Integer, i As Integer, SNr As String, TNr As String, TypSNr As String, Found As Boolean
        For kk = 0 To lvDevices.Count - 1
            TypSNr = CheckForVDX(lvDevices.Items(kk).SubItems(3).Text, lvDevices.Items(kk).SubItems(4).Text)
            TNr = lvDevices.Items(kk).SubItems(1).Text
            For i = 1 To RoutingsFound
                ' Rebuilds "TT.SSSSSSSS" from characters 3-4 and 5-12 of the entry to match the
                ' list column format.
                SNr = VB.Mid$(RoutingData(i), 3, 2)
                SNr = SNr & "." & VB.Mid$(RoutingData(i), 5, 8)
                Found = (SNr = TypSNr)
                If Found Then Exit For
            Next i
            If Not Found Then MsgBox1(Using1S(LG(1806), Format2(TypSNr, TNr)) & vbCrLf _
               & LG(1807) & vbCrLf & vbCrLf & LG(1808), MsgBoxStyle.Exclamation, "")
        Next kk
        Return True
    End Function
    ''' <summary>
    ''' Checks the opposite direction: for each routing entry on the device, looks for a list row
    ''' with the same type and serial. For each missing one it names the device if known and asks
    ''' whether to delete the entry from the device. Returns True after all entries, or False on a
    ''' lookup error or failed send, which stops the DX check chain.
    ''' </summary>
    Private Function Compare_DeviceRouting(ByVal RoutingsFound As Integer) As Boolean
        Dim sRead As String = ""
        Dim lvIP As String = device.IP_Adresse, lvPort As String = device.IP_Port
        Dim lvDeviceTyp As String = device.DeviceTyp.Value, lvSerienNr As String = device.DeviceSNr.Value
        Dim lvAddrDesc As String = device.DeviceDesc
        Dim TeilNr As String, SerienNr As String, SNr As String, TeilNrName As String
        Dim errmsg As String, sSend As String, Found As Boolean, DeviceNr As Integer
        Dim lvDX As String, n As Integer, i As Integer, ErrFound As Boolean
        For n = 1 To RoutingsFound
            TeilNr = VB.Mid$(RoutingData(n), 3, 2)
            SerienNr = VB.Mid$(RoutingData(n), 5, 8)
            SNr = TeilNr & "." & SerienNr
            Found = False
            For i = 0 To lvDevices.Count - 1
                lvDX = CheckForVDX(lvDevices.Items(i).SubItems(3).Text, lvDevices.Items(i).SubItems(4).Text)
                If lvDX = SNr Then Found = True : Exit For
            Next i
            If Not Found Then
                ' A real device is tried first; when it yields 0, a virtual device with the same
                ' type and serial may supply DeviceNr.
                DeviceNr = DEVICE1.Get_DeviceNr(TeilNr, SerienNr, ErrFound) : If ErrFound Then Exit Function
                If DeviceNr = 0 Then
                    DEVICE1.VirtualDeviceExists(TeilNr, SerienNr, DeviceNr, ErrFound) : If ErrFound Then Exit Function
                End If
                ' A known device gets its description in the message; an unknown one gets a
                ' different explanatory text.
                If DeviceNr > 0 Then
                    TeilNrName = DEVICE1.Get_DeviceDesc(CStr(DeviceNr), ErrFound) : If ErrFound Then Exit Function
                    errmsg = Using1S(LG(1809), Format2(SNr, TeilNrName)) & vbCrLf
                    errmsg = errmsg & LG(1810)
                Else
                    errmsg = Using1S(LG(1809), SNr) & vbCrLf
                    errmsg = errmsg & LG(1811)
                End If
                errmsg = errmsg & vbCrLf & vbCrLf & LG(1812)
                If MsgBox1(errmsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                    '             write_M222 --> delete
                    sSend = "M2*"
                    ' Payload "03" followed by the two type and eight serial characters, sent to
                    ' data address 6 with command M2*.
                    Dim M222Data As String = "03" & TeilNr & SerienNr
                    domcom5e.Set_DataAddr(6, -1)
                    domcom5e.Set_DataHexBuf(M222Data)
                    If Not Send_DomCom(lvIP, lvPort, lvDeviceTyp, lvSerienNr, lvAddrDesc, sSend, -2, 2 _
                       , False, sRead) Then Exit Function
                End If
            End If
        Next n
        Return True
    End Function

    ''' <summary>
    ''' Queries slots 2 through 10 one at a time with L2* and the slot number as a one-byte hex
    ''' payload; a response starting with "00" marks an empty slot. Non-empty slots are stored in
    ''' RoutingData from index 1 and their count is returned. A failed send returns False and leaves
    ''' RoutingsFound at 0.
    ''' </summary>
    Private Function Search_DeviceRoutingInfo(ByRef RoutingsFound As Integer) As Boolean
        Dim RoutingCount As Integer
        RoutingsFound = 0
        Dim lvIP As String = device.IP_Adresse
        Dim lvPort As String = device.IP_Port
        Dim lvDeviceTyp As String = device.DeviceTyp.Value
        Dim lvSerienNr As String = device.DeviceSNr.Value
        Dim lvAddrDesc As String = device.DeviceDesc

        Dim sSend As String
        Dim sRead As String
        For hh As Integer = 2 To 10
            sSend = "L2*"
            sRead = ""
            domcom5e.Set_DataAddr(1, -1)
            domcom5e.Set_DataHexBuf(ELS5_FCT.hex0(hh, 2))
            If Not Send_DomCom(lvIP, lvPort, lvDeviceTyp, lvSerienNr, lvAddrDesc, sSend, -2, 2 _
               , False, sRead) Then Exit Function
            If VB.Mid$(sRead, 1, 2) <> "00" Then
                RoutingCount += 1
                ' Slot 3 answering "XY00001234..." is stored as "03XY00001234".
                RoutingData(RoutingCount) = ELS5_FCT.str0(hh, 2) & VB.Mid$(sRead, 1, 10)
            End If
        Next hh
        RoutingsFound = RoutingCount
        Return True
    End Function
#End Region
#Region ":: Database ::"
    ''' <summary>
    ''' Writes the list order to Device_OtherData for the current device, with the row position as
    ''' LeserIdx. For each row it finds the record by device, type and serial, inserting when none
    ''' exists and otherwise updating only the differing columns plus the change time and user. It
    ''' then deletes records whose LeserIdx lies beyond the list and returns False when any database
    ''' step fails; UpdInsDone is not set here.
    ''' </summary>
    Private Function UpdateOrInsertRfnmDevices(ByRef UpdInsDone As Boolean) As Boolean
        Dim ReadData(0, 0) As String, DeviceTyp As String, DeviceSNr As String, SearchKey As String
        Dim lvDeviceTyp As String, lvDeviceSNr As String, LeserIdx As String, LeserDesc As String
        Dim UpdateFieldData As String, UpdateStatement As String, InsertStatement As String, WhereClause As String
        Dim LeserNr As Integer, RowsFound As Integer, RowsDeleted As Integer
        Dim NoData As Boolean, LeseridxNotSent As Boolean, ExecDone As Boolean
        Dim Diff(3) As Boolean
        Dim lvRowCount As Integer = lvDevices.Count
        For LeserNr = 1 To lvRowCount
            Dim lvdevice As ListViewItem = lvDevices.Items(LeserNr - 1)
            LeserDesc = lvdevice.SubItems(1).Text
            lvDeviceTyp = lvdevice.SubItems(3).Text
            lvDeviceSNr = lvdevice.SubItems(4).Text
            ' Type and serial come from column 4 ("TT.SSSSSSSS"); column 3 holds the device number
            ' and is not part of the key.
            DeviceTyp = VB.Mid$(lvDeviceSNr, 1, 2)
            DeviceSNr = VB.Mid$(lvDeviceSNr, 4, 8)

            Dim SelectData As String = "DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20"
            WhereClause = WhereDeviceNr(device.DeviceNr)
            WhereClause += " and DeviceTyp=" & AddHk(DeviceTyp)
            WhereClause += " and DeviceSerienNr=" & AddHk(DeviceSNr)
            Dim OrderByClause As String = "" _
               , maxRows As Integer = 1, maxFields As Integer = 5
            ' The read buffer is used 1-based: row 1, fields 1 to 5 in SelectData order.
            ReDim ReadData(maxRows, maxFields)
            If Not ReadXRowsXFields("quadalin.Device_OtherData", SelectData, WhereClause, OrderByClause, maxFields, maxRows _
               , ReadData, 100, RowsFound, NoData, 0, 0) Then Exit Function

            Select Case RowsFound
                Case 0  'insert
                    SelectData = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
                    UpdateFieldData = device.DeviceNr & "," & AddHk(DeviceTyp) & "," & AddHk(DeviceSNr) _
                       & "," & LeserNr & "," & AddHk(LeserDesc) & ",null,"
                    UpdateFieldData += "now(*)," & AddHk(VB.Mid$(bediener, 1, 20)) & ","
                    UpdateFieldData &= device.DeviceMndt
                    Dim Info1 As String = Format2("quadalin.Device_OtherData", SelectData)
                    InsertStatement = using2S("insert into # values (#)", Info1, UpdateFieldData)

                    Info1 = DEVICE1.LeserName50(device.DeviceNr, device.LeserNr, device.DeviceDesc _
                               , device.DeviceTyp.Value) & " : "
                    SearchKey = Format2(LG(494), LG(720)) & ": " & LeserNr
                    Info1 = AddByComma(Info1, SearchKey)

                    If Not SQL_ExecInsertStatement("quadalin.Device_OtherData", DeviceTyp, Info1, InsertStatement _
                       , 0, ExecDone, bediener, device.DeviceMndt, True) Then
                        Exit Function
                    End If
                Case 1  'update
                    ' Each Diff flag is True when the stored value already equals the list value,
                    ' so a row with all four flags True is skipped.
                    Diff(0) = (ReadData(1, 1) = DeviceTyp)
                    Diff(1) = (ReadData(1, 2) = DeviceSNr)
                    LeserIdx = ReadData(1, 3)
                    Diff(2) = (LeserIdx = CStr(LeserNr))
                    Diff(3) = (ReadData(1, 4) = LeserDesc)
                    If Not (Diff(0) And Diff(1) And Diff(2) And Diff(3)) Then
                        UpdateFieldData = ""
                        If Not Diff(0) Then
                            SearchKey = "DeviceTyp=" & AddHk(DeviceTyp)
                            UpdateFieldData = AddByComma1(UpdateFieldData, SearchKey)
                        End If
                        If Not Diff(1) Then
                            SearchKey = "DeviceSerienNr=" & AddHk(DeviceSNr)
                            UpdateFieldData = AddByComma1(UpdateFieldData, SearchKey)
                        End If
                        If Not Diff(2) Then
                            SearchKey = "LeserIdx=" & LeserNr
                            UpdateFieldData = AddByComma1(UpdateFieldData, SearchKey)
                        End If
                        If Not Diff(3) Then
                            SearchKey = "Beschreibung=" & AddHk(LeserDesc)
                            UpdateFieldData = AddByComma1(UpdateFieldData, SearchKey)
                        End If

                        Dim sMANr As String = AddHk(VB.Mid$(bediener, 1, 20))
                        ' The change time and user are always set, so the set list is never empty.
                        SearchKey = "LetzteAenderung_am=now(*),LetzteAenderung_von=" & sMANr
                        UpdateFieldData = AddByComma1(UpdateFieldData, SearchKey)
                        UpdateStatement = using2S("update # set # ", "quadalin.Device_OtherData", UpdateFieldData)
                        UpdateStatement = UpdateStatement & WhereDeviceNr(device.DeviceNr) _
                           & " and DeviceTyp=" & AddHk(DeviceTyp) _
                           & " and DeviceSerienNr=" & AddHk(DeviceSNr)
                        Dim Info1 As String = DEVICE1.LeserName50(device.DeviceNr, device.LeserNr, device.DeviceDesc _
                               , device.DeviceTyp.Value) & " : "
                        SearchKey = Format2(LG(494), LG(720)) & ": " & LeserNr
                        Info1 = AddByComma(Info1, SearchKey)

                        If Not SQL_ExecUpdateStatement("quadalin.Device_OtherData", DeviceTyp, Info1 _
                           , UpdateStatement, 100100, ExecDone, bediener, device.DeviceMndt, True) Then Exit Function
                    End If
            End Select
        Next LeserNr

        ' After the For loop LeserNr is one past the last row, so with 3 rows this targets
        ' LeserIdx >= 4, i.e. entries removed from the list; with an empty list every record of
        ' the device matches.
        WhereClause = WhereDeviceNr(device.DeviceNr) & " and LeserIdx >= " & LeserNr
        ' Counting first lets the delete run only when something matches.
        RowsDeleted = Get_Count("quadalin.Device_OtherData", WhereClause, (0), LeseridxNotSent)
        If LeseridxNotSent Then Exit Function

        If Not LeseridxNotSent Then
            If RowsDeleted > 0 Then
                UpdateStatement = using1S("delete from # ", "quadalin.Device_OtherData") & WhereClause
                If Not SQL_ExecDeleteStatement("quadalin.Device_OtherData", "", "", UpdateStatement, 0, ExecDone, "", -1, True) Then Exit Function
            End If
            Return True
        End If
    End Function
#End Region
#Region "Form"
    ''' <summary>
    ''' Tag becomes "cancel" or "ok" for the caller, replacing the host address that Shown read from
    ''' it.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' While saving, the wait cursor blocks closing; on failure the dialog stays open with buttons
    ''' restored.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        MousePointer = 11 : EnableButtons(False)
        Dim UpdInsDone As Boolean
        If Not UpdateOrInsertRfnmDevices(UpdInsDone) Then
            EnableButtons(True) : MousePointer = 0 : Exit Sub
        End If
        EnableButtons(True) : MousePointer = 0
        Me.Tag = "ok"
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Loads the stored entries (LeserIdx 1 to 8, in order) for the current device, dropping
    ''' records whose type and serial no longer resolve to a device. It then merges virtual devices
    ''' whose TCP host address equals the form's Tag and whose type differs from DeviceTyp2. Every
    ''' early exit jumps to Finish to restore buttons and cursor.
    ''' </summary>
    Private Sub conf_rfnmF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim LeserNamen As String = "", LeserName As String, InfoText As String, ip As String
        Dim ItemX As ListViewItem
        Dim RowCount As Integer, SpaceCount As Integer, IconIdx As Integer
        Dim RowsFound As Integer, NoData As Boolean, NoData1 As Boolean, ErrFound As Boolean

        MousePointer = 11 : EnableButtons(False)

        Dim SelectData As String = "DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20" _
           , WhereClause As String = WhereDeviceNr(device.DeviceNr)
        WhereClause += " and LeserIdx in (1,2,3,4,5,6,7,8)"
        Dim OrderByClause As String = "order by LeserIdx" _
           , maxRows As Integer = 8, maxFields As Integer = 5
        Dim ReadData(maxRows, maxFields) As String
        If Not ReadXRowsXFields("quadalin.Device_OtherData", SelectData, WhereClause, OrderByClause, maxFields, maxRows _
           , ReadData, 100, RowsFound, NoData, 0, 0) Then GoTo Finish

        ' The caller passes the host address in Tag before showing the form.
        ip = Me.Tag
        WhereClause = Using1S("where (TCP_HostAdresse='#')", ip)  'nach Virtuelle suchen
        WhereClause &= Using1S(" and not (DeviceTyp='#')", device.DeviceTyp2.Value)

        RowCount = Get_Count("quadalin.Devices", WhereClause, (0), ErrFound)
        If ErrFound Then GoTo Finish
        ' With no virtual devices on that host, loading ends here before any stored row is listed,
        ' so the list stays empty.
        If RowCount = 0 Then GoTo Finish
        ' The count comes from quadalin.Devices while the rows are read from quadalin.VDevices
        ' with the same clause; RowCount is then set to the rows actually read.
        Me.frmFound.Text = Format2(LG(586) & " ", RowCount)
        SelectData = "Beschreibung,DT_Beschreibung,DeviceNr,DeviceTyp,DeviceSerienNr,DX_C3"
        OrderByClause = ""
        maxRows = RowCount : maxFields = 6
        Dim ReadData1(maxRows, maxFields) As String
        If Not ReadXRowsXFields("quadalin.VDevices", SelectData, WhereClause, OrderByClause, maxFields, maxRows _
           , ReadData1, 100, RowCount, NoData, 0, 0) Then GoTo Finish

        Dim DelRowsFound As Integer = 0, DataRow As Integer = 0, RowIdx As Integer
        Dim DeviceNr As Integer, LeserIdxNr As Integer, LeserIdx As String, LeserDesc As String, DeviceTypDesc As String
        Dim TNr As String, SNr As String, DX As String
        Dim DatalistView As String, Found As Boolean
        For RowIdx = 1 To RowsFound
            TNr = ReadData(RowIdx, 1)                    'TeilNr
            DeviceTypDesc = DEVICE1.Get_DeviceTypDesc(TNr, ErrFound) : If ErrFound Then GoTo Finish
            SNr = ReadData(RowIdx, 2)                    'Seriennr
            DeviceNr = DEVICE1.Get_DeviceNr(TNr, SNr, ErrFound) : If ErrFound Then GoTo Finish
            If DeviceNr = 0 Then                           'DeviceNr wurde geloescht
                ' This delete is limited by type, serial and LeserIdx 1 to 8 only, not by the
                ' current device number.
                WhereClause = using2S("where DeviceTyp='#' and DeviceSerienNr='#' and LeserIdx in (1,2,3,4,5,6,7,8)", TNr, SNr)
                Dim DeleteStatement As String = using1S("delete from # ", "quadalin.Device_OtherData") & WhereClause
                If Not SQL_ExecDeleteStatement("quadalin.Device_OtherData", "", "", DeleteStatement, 0, NoData1, "", -1, True) Then GoTo Finish
                DelRowsFound += 1
            Else
                LeserIdxNr = ELS5_FCT.valI(ReadData(RowIdx, 3), False)
                ' Column 3 receives the device number, which the virtual-device matching below
                ' compares against.
                LeserIdx = CStr(DeviceNr) : LeserDesc = ReadData(RowIdx, 4)
                DX = TNr & "." & SNr
                DataRow += 1
                IconIdx = IconIdx_Device(TNr, DeviceNr)
                ItemX = Me.lvDevices.Items.Add(CStr(DataRow), IconIdx)
                ItemX.SubItems.Add(LeserDesc)
                ItemX.SubItems.Add(DeviceTypDesc)
                ItemX.SubItems.Add(LeserIdx)
                ItemX.SubItems.Add(DX)
                ' Violet marks a row whose stored LeserIdx differs from its position in the
                ' ordered read; stored indexes 1, 2, 4 make the third row violet, and OK would
                ' store it as 3.
                If LeserIdxNr <> RowIdx Then
                    ItemX.ForeColor = Color.DarkViolet
                Else
                    ItemX.ForeColor = Color.Black
                End If
            End If
        Next RowIdx
        If DelRowsFound > 0 Then
            ' RowsFound is reduced to the number of rows actually listed, bounding the search
            ' loops below.
            RowsFound = RowsFound - DelRowsFound
        End If

        For RowIdx = 1 To RowCount
            LeserDesc = ReadData1(RowIdx, 1)
            DeviceTypDesc = ReadData1(RowIdx, 2)
            LeserIdx = ReadData1(RowIdx, 3) : DeviceNr = ELS5_FCT.valI(LeserIdx, False)
            TNr = ReadData1(RowIdx, 4)
            SNr = ReadData1(RowIdx, 5)
            DX = TNr & "." & SNr
            ' A virtual device whose DX_C3 value is not 74 characters long is taken out of the
            ' list if present and reported; otherwise it is appended when missing.
            If ReadData1(RowIdx, 6).Length <> 74 Then  'Auswahl vom Benutzer uebernehmen
                For DataIdx As Integer = 1 To RowsFound
                    ' Needed because removals below shrink the list while RowsFound stays
                    ' unchanged.
                    If DataIdx > lvDevices.Count Then Exit For
                    DatalistView = lvDevices.Items(DataIdx - 1).SubItems(3).Text
                    If DatalistView = LeserIdx Then
                        lvDevices.Items.RemoveAt(DataIdx - 1)
                        DoEvents(False)
                        ' Renumbers the position column after a removal so it keeps matching the
                        ' order OK will save.
                        For DataRow = 0 To lvDevices.Count - 1
                            lvDevices.Items(DataRow).Text = DataRow + 1
                        Next DataRow
                        Exit For
                    End If
                Next DataIdx
                SpaceCount += 1 : LeserName = DEVICE1.LeserName50(DeviceNr, "", LeserDesc, TNr)
                LeserNamen = AddByComma(LeserNamen, AddChr34(LeserName))
            Else
                Found = False
                For DataIdx As Integer = 1 To RowsFound
                    If DataIdx > lvDevices.Count Then Exit For
                    DatalistView = lvDevices.Items(DataIdx - 1).SubItems(3).Text
                    If DatalistView = LeserIdx Then Found = True : Exit For
                Next DataIdx
                ' New virtual devices are appended in blue; they reach the table only when OK is
                ' pressed.
                If Not Found Then
                    IconIdx = IconIdx_Device(TNr, DeviceNr)
                    ItemX = Me.lvDevices.Items.Add(CStr(lvDevices.Count + 1), IconIdx)
                    ItemX.SubItems.Add(LeserDesc)
                    ItemX.SubItems.Add(DeviceTypDesc)
                    ItemX.SubItems.Add(LeserIdx)
                    ItemX.SubItems.Add(DX)
                    ItemX.ForeColor = Color.Blue
                End If
            End If
        Next RowIdx
        ' One summary message names all removed devices, using singular or plural texts by count.
        If SpaceCount > 0 Then
            If SpaceCount = 1 Then
                InfoText = LG(1813)
                InfoText = Format2(InfoText, LeserNamen) & vbCrLf & vbCrLf
                InfoText &= LG(1814)
            Else
                InfoText = using1I(LG(1815), SpaceCount)
                InfoText = Format2(InfoText, LeserNamen) & vbCrLf & vbCrLf
                InfoText &= LG(1816)
            End If
            MsgBox1(InfoText, MsgBoxStyle.Information, "")
        End If

Finish:
        EnableButtons(True) : MousePointer = 0
    End Sub

    Private Sub conf_rfnmF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not FormLoaded Then
            FormLoaded = True

            LoadFormSettings(Me)
            LoadListViewSettings(Me, lvDevices)
            With lvDevices
                .SmallIcons = els5F.imgSmallIcons
                .ColumnHeaders.Add("#", 40, HorizontalAlignment.Right)
                .ColumnHeaders.Add(LG(255), 140)
                .ColumnHeaders.Add(LG(256), 140)
                .ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)
                .ColumnHeaders.Add(LG(290), 96)
                .FitColumnWidth0(1, 140)
            End With

            ' The window title depends on whether DeviceTyp2 is "6D".
            If device.DeviceTyp2.Value = "6D" Then
                Me.Text = Format2(LG(195), "ENiQ ACM RF NetManager")
            Else
                Me.Text = Format2(LG(195), "ELS ACM RF NetManager V7/V8")
            End If
            frmFound.Text = LG(586)
            cmdDX.Text = LG(67) & " ?"
            cmdProg.Text = LG(44)

            cmdOk.Text = LG(9)
            cmdEsc.Text = LG(10)

            ToolTip1.SetToolTip(cmdDX, TTText(LG(1817)))
            ToolTip1.SetToolTip(cmdProg, TTText(LG(1818)))

            ' Up and Down stay disabled until a selection enables them.
            cmdUp.Enabled = False : cmdDown.Enabled = False
            ' The device-side DX and Prog buttons are hidden when ELSLINE_ONLINE2 is set.
            cmdDX.Visible = Not ELSLINE_ONLINE2
            cmdProg.Visible = Not ELSLINE_ONLINE2
        End If
    End Sub

    ''' <summary>
    ''' Refuses to close while an operation has a non-default cursor; otherwise saves the form and
    ''' list layout.
    ''' </summary>
    Private Sub conf_rfnmF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MousePointer <> 0 Then
            e.Cancel = True : Exit Sub
        End If
        SaveFormSettings(Me)
        SaveListViewSettings(Me, lvDevices)
    End Sub

    Private Sub conf_rfnmF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    Private Sub lvDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvDevices.SelectedIndexChanged
        ' Up is enabled only when the selected item is not first, Down only when it is not last.
        cmdUp.Enabled = lvDevices.Count > 0 AndAlso lvDevices.SelectCount > 0 AndAlso lvDevices.SelectedItem.Index > 0
        cmdDown.Enabled = lvDevices.Count > 0 AndAlso lvDevices.SelectCount > 0 AndAlso lvDevices.SelectedItem.Index < lvDevices.Count - 1
    End Sub

    ''' <summary>
    ''' Moves the selected item up one place by removing and reinserting the same item, keeps it
    ''' selected, then renumbers column 0 so it matches the order OK will save.
    ''' </summary>
    Private Sub cmdUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUp.Click
        Dim n As Integer
        n = lvDevices.SelectedItem.Index
        If n > 0 Then
            Dim ItemX As ListViewItem = lvDevices.SelectedItem
            ItemX.Selected = False
            lvDevices.Items.RemoveAt(n)
            ItemX = lvDevices.Items.Insert(n - 1, ItemX)
            ItemX.Focused = True : ItemX.Selected = True
            For i As Integer = 1 To lvDevices.Count
                lvDevices.Items(i - 1).Text = i
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Mirrors cmdUp_Click, moving the selected item down one place and renumbering.
    ''' </summary>
    Private Sub cmdDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDown.Click
        Dim n As Integer, LastItem As Integer
        n = lvDevices.SelectedItem.Index
        LastItem = lvDevices.Items.Count - 1
        If n < LastItem Then
            Dim ItemX As ListViewItem = lvDevices.SelectedItem
            ItemX.Selected = False
            lvDevices.Items.RemoveAt(n)
            ItemX = lvDevices.Items.Insert(n + 1, ItemX)
            ItemX.Focused = True : ItemX.Selected = True
            For i As Integer = 1 To lvDevices.Count
                lvDevices.Items(i - 1).Text = i
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Runs three steps in order through AndAlso: read the routing slots, compare them with the
    ''' list (possibly deleting device entries), then warn about list rows missing on the device.
    ''' RoutingData from the first step feeds the other two, and the final message appears only when
    ''' all succeed.
    ''' </summary>
    Private Sub cmdDX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDX.Click
        MousePointer = 11 : EnableButtons(False)
        Dim RoutingsFound As Integer
        If Search_DeviceRoutingInfo(RoutingsFound) _
           AndAlso Compare_DeviceRouting(RoutingsFound) _
           AndAlso Compare_DatabaseDevices(RoutingsFound) Then
            MsgBox1(LG(1533), MsgBoxStyle.Information, "")
        End If
        EnableButtons(True) : MousePointer = 0
        cmdDX.Focus()
    End Sub
    ''' <summary>
    ''' The result of Write_DeviceSequence is ignored; its messages are shown from inside it.
    ''' </summary>
    Private Sub cmdProg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProg.Click
        MousePointer = 11 : EnableButtons(False)
        Write_DeviceSequence()
        EnableButtons(True) : MousePointer = 0
        cmdProg.Focus()
    End Sub
#End Region
End Class
