' Removes devices from the device list views and tree, and maintains device assignment rows
' together with their command rows, group rights, mandant links and line numbers.
' Delete_Devices_lv2 deletes one or several selected items through Delete_Device, updates lv1, tv1
' and lv2, then commits or rolls back and sends "RD" online commands for the affected lines.
' Delete_Device_Zuordnung and Insert_Device_Zuordnung run their SQL steps in a fixed order and
' jump to a single DoExit label; there they commit or roll back only when DoCommit is set,
' otherwise the caller must end the transaction. Get_NextFreeDeviceNr reserves a device number
' above both Devices and DeviceNrX, and two helpers turn a "1"/"0" string into bytes and read the
' longest LeserNr for the active SQL dialect.
Option Strict Off
Option Explicit On

Imports cyvilor.modConst
Imports cyvilor.modFnk
Imports cyvilor.modMsg

Partial Module DEVICE1
#Region "Deklarationen"
    Public Sub Delete_Devices_lv2(ByVal tv1 As cyvilor.ctrl_tv, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim DeviceNr, LineNr As Integer
        Dim DataChanged, IsAccessDevice, IsOnline, IsHheldDelete As Boolean
        Dim n1 As TreeNode
        Dim i1 As ListViewItem
        Dim DbError As Boolean
        Dim IsOnlineArray() As Boolean
        Dim xMsg, DevType, KeyPtr As String
        Dim CurrKey As String = ""
        Dim cnt, k, selcount, dummy As Integer

        ' An empty SelectedKey means nothing is selected, so it beeps and leaves before any data
        ' is touched.
        If SelectedKey = "" Then Call BeepZ() : Exit Sub
        '------------------------------------------------------------------------------
        If SelectedKey = "multiselect" Then
            ' In multiselect mode only the device type of each selected key is read here, so the
            ' confirmation can warn about access devices; numbers and lines are resolved per item
            ' later.
            With lv2
                selcount = .SelectCount
                For k = 0 To selcount - 1
                    i1 = lv2.SelectedItems.Item(k)
                    CurrKey = i1.Name
                    ' Keys are read by position: characters 3-4 give the device type and the text
                    ' from position 6 the device number, e.g. key "xx4B_17" yields type "4B" and
                    ' number 17.
                    DevType = Mid$(CurrKey, 3, 2)
                    If Device_IsAccessDevice(DevType) Then IsAccessDevice = True
                Next
            End With
        Else
            ' A single key counts as a one-item selection; its line number and online state are
            ' read before Delete_Device runs, because the send step after deletion needs them.
            selcount = 1
            CurrKey = SelectedKey
            DevType = Mid$(CurrKey, 3, 2)
            DeviceNr = valI(Mid$(CurrKey, 6), False)
            LineNr = Get_LineNr(DeviceNr, DbError) : If DbError Then Exit Sub
            IsAccessDevice = Device_IsAccessDevice(DevType)
            IsOnline = Device_IsOnline2Device(DevType, DeviceNr, True)    'UDP multicast
        End If
        '------------------------------------------------------------------------------
        If selcount = 0 Then
            Call BeepZ() : Exit Sub
            '------------------------------------------------------------------------------
        ElseIf selcount = 1 Then
            ' KeyPtr is the key of the matching lv1/tv1 entry, resolved by whichever tree is
            ' active: handheld, area or device.
            If IsHheldTv Then
                KeyPtr = tvlvHheldKey(CurrKey)
            ElseIf IsAreaTv Then
                KeyPtr = tvlvAreaKey(CurrKey)
            Else
                KeyPtr = tvlvDeviceKey(CurrKey, els5F.lv1.lKey, DbError) : If DbError Then Exit Sub
            End If
            ' IsHheldDelete comes back ByRef from Delete_Device and alone decides whether views
            ' are changed and DataChanged is set.
            If Not Delete_Device(CurrKey, True, True, IsHheldDelete) Then
                Call Rollback()
            Else
                If IsHheldDelete Then
                    device = New DeviceType
                    device.Initialize()
                    ' An entry found in lv1 is removed by the form from both lv1 and tv1;
                    ' otherwise the tree node is removed from its parent's collection, and a root
                    ' node (no parent) is left in place.
                    If lv1.ItemExists(KeyPtr) Then
                        Call els5F.Remove_lv1tv1(KeyPtr)
                    Else
                        n1 = tv1.FindNode(KeyPtr)
                        If Not n1 Is Nothing Then
                            cnt = n1.Index
                            If n1.Parent Is Nothing Then
                            Else
                                dummy = els5F.MousePointer
                                ' The busy cursor is shown while the node is removed and the
                                ' previous pointer is restored afterwards.
                                els5F.MousePointer = 13
                                n1.Parent.Nodes.RemoveAt(cnt)
                                els5F.MousePointer = dummy
                            End If
                            n1 = Nothing
                        End If
                    End If
                    If lv2.ItemExists(CurrKey) Then
                        ' Removes by the index of the first selected item, which in this
                        ' single-item path is the deleted one.
                        lv2.ListItems.RemoveAt(lv2.SelectedItems.Item(0).Index)
                    End If
                    DataChanged = True
                    'senden
                    If LineNr > 0 Then
                        If IsOnline Then
                            Call Send_OnlineCmd("RD", DeviceNr, 0, "null", True, LineNr, False)
                        End If
                    End If
                End If
            End If
            '------------------------------------------------------------------------------
        Else
            If IsHheldList Then
                xMsg = using2S(LG(999), LG(1056), els5F.lblTitle.Text)       'xx Handheldgeräte löschen? | Liste: #
            ElseIf IsAreaList Then
                xMsg = using2S(LG(999), LG(1042), els5F.lblTitle.Text)       'xx Bereiche löschen? | Liste: #
            ElseIf IsModemList Then
                xMsg = using2S(LG(999), LG(811), els5F.lblTitle.Text)       'xx Geräte löschen? | Liste: #
            Else
                xMsg = using2S(LG(999), LG(67), els5F.lblTitle.Text)       'xx Geräte löschen? | Liste: #
            End If
            If Not (IsHheldList Or IsAreaList Or IsModemList) Then
                ' The password warning is added only for plain device lists and only when a
                ' selected item is an access device.
                If IsAccessDevice Then
                    xMsg &= vbNewLine
                    xMsg &= LG(287)   '"| Passwort wird ungültig..."
                End If
            End If
            ' Anything other than OK cancels before any deletion.
            If MsgBox1(xMsg, vbQuestion + vbOKCancel + vbDefaultButton2, "") <> vbOK Then Exit Sub
            ' One flag per line number from 0 up to LineArray(xLineCount), so a LineNr from
            ' Get_LineNr indexes it directly; e.g. three lines give indexes 0 to 3.
            ReDim IsOnlineArray(LineArray(xLineCount))
            '---
            With lv2
                Do
                    ' k is reset so each pass starts from the top; handled items leave the
                    ' selection by being removed or deselected, so the loop ends when none remain
                    ' selected.
                    k = 0
                    i1 = .Get_NextSelected(k) : If i1 Is Nothing Then Exit Do
                    CurrKey = i1.Name
                    If IsHheldTv Then
                        KeyPtr = tvlvHheldKey(CurrKey)
                    ElseIf IsAreaTv Then
                        KeyPtr = tvlvAreaKey(CurrKey)
                    Else
                        KeyPtr = tvlvDeviceKey(CurrKey, lv1.lKey, DbError) : If DbError Then Exit Sub
                    End If
                    DevType = Mid$(CurrKey, 3, 2)
                    DeviceNr = valI(Mid$(CurrKey, 6), False)
                    LineNr = Get_LineNr(DeviceNr, DbError) : If DbError Then Exit Sub
                    ' Flags are kept per line rather than per device, so each line later gets one
                    ' "RD" however many of its devices were deleted.
                    If Device_IsOnline2Device(DevType, DeviceNr, True) Then IsOnlineArray(LineNr) = True    'UDP multicast
                    ' False, False keeps the deletion inside one transaction. A single failure
                    ' rolls back every deletion of this run, the lists are reloaded from the
                    ' database, and DataChanged is reset so nothing is sent or committed.
                    If Not Delete_Device(CurrKey, False, False, IsHheldDelete) Then
                        Rollback()
                        ' The views are reloaded only if earlier items of this run were already
                        ' removed from them.
                        If DataChanged Then Get_Devices_lv2(-1, lv2, True) : Call els5F.Refresh_tv1(False, False, True)
                        DataChanged = False
                        Exit Do
                    Else
                        If IsHheldDelete Then
                            If lv1.ItemExists(KeyPtr) Then
                                Call els5F.Remove_lv1tv1(KeyPtr)
                            End If
                            If lv2.ItemExists(CurrKey) Then
                                .ListItems.RemoveAt(i1.Index)
                            End If
                            DataChanged = True
                        Else
                            ' An item not deleted as a handheld is deselected so the next pass
                            ' does not pick it again.
                            i1.Selected = False
                        End If
                    End If
                Loop
                If DataChanged Then
                    If Commit() Then
                        For LineNr = 1 To LineArray(xLineCount)
                            If IsOnlineArray(LineNr) Then
                                Call Send_OnlineCmd("RD", -LineNr, 0, "null", True, 0, False)
                            End If
                        Next
                    Else
                        Call Rollback()
                        Get_Devices_lv2(-1, lv2, True)
                    End If
                End If
            End With
            '------------------------------------------------------------------------------
        End If
        ' After any change the title is reset, the tree refreshed and the selection key cleared.
        If DataChanged Then els5F.lblTitle.Text = Last_EditTitle : Call els5F.Refresh_tv1(False, False, True) : SelectedKey = ""
    End Sub
#End Region

#Region "Device Zuordnung"
    ''' <summary>
    ''' Removes all assignments of DeviceNr: group rights (count returned in zrDeleteCnt),
    ''' HandheldCmd rows, then Device_Zuordnung rows, sending "DN" in between. Returns True only if
    ''' every step succeeded and, with DoCommit, the commit did too.
    ''' </summary>
    Public Function Delete_Device_Zuordnung(ByVal DeviceNr As Integer, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean, ByRef zrDeleteCnt As Integer) As Boolean
        Dim DbError, SqlError As Boolean
        Dim Sqlstr, TableName, SqlWhere, HheldLeserName As String
        ' The prog flag is reset only in intelligent mode, with MandantNr >= 0, for the listed
        ' handheld type codes, and only when the device is currently assigned to a type "FF"
        ' device.
        If PRO_TRSMODE_INTELLIGENT Then
            If MandantNr >= 0 Then
                Dim DevTyp As String = Get_DeviceTyp(DeviceNr, DbError) : If DbError Then GoTo DoExit
                Select Case DevTyp
                    Case "21", "22", "36", "3F", "41", "47", "49", "4B", "4D", "4F"       'wenn handheld
                        Dim hhZuoDevTyp As String = Get_Device_ZuoDevTyp2(DeviceNr, DbError) : If DbError Then GoTo DoExit
                        If hhZuoDevTyp = "FF" Then
                            If Not Write_ProgFlag(0, DeviceNr, False) Then
                                DbError = True : GoTo DoExit
                            End If
                        End If
                End Select
            End If
        End If

        If Not CheckAndDeleteGroupRights(DeviceNr, zrDeleteCnt, False) Then
            DbError = True : GoTo DoExit
        End If

        TableName = "quadalin.HandheldCmd"
        SqlWhere = "where DeviceNr=" & DeviceNr
        Sqlstr = using2S("DELETE FROM # #", TableName, SqlWhere)
        If Not SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", Sqlstr, 100, SqlError, "", -1, False) Then
            DbError = True : GoTo DoExit
        End If
        ' "DN" is sent after the command rows are deleted but before the assignment rows are
        ' deleted and before any commit.
        Send_OnlineCmd("DN", DeviceNr, 0, "null", False, 0, False)

        TableName = "quadalin.Device_Zuordnung"
        Sqlstr = using2S("DELETE FROM # #", TableName, SqlWhere)
        HheldLeserName = Get_LeserName50(DeviceNr)
        If Not SQL_ExecDeleteStatement(TBL_GERAETEZUORDNUNG, "", HheldLeserName, Sqlstr, 100, SqlError, uid, MandantNr, False) Then
            DbError = True
        End If

' Single exit: with DoCommit False neither Commit nor Rollback runs here, so a caller batching
' several calls keeps one transaction open.
DoExit:
        If DbError Then
            If DoCommit Then Call Rollback()
        Else
            ' Because of the single-line If, Rollback and Exit Function run only when Commit
            ' fails, leaving the result False.
            If DoCommit Then If Not Commit() Then Call Rollback() : Exit Function
            Delete_Device_Zuordnung = True
        End If
    End Function

    ''' <summary>
    ''' Inserts the assignment row (ZuoDeviceNr, DeviceNr, time, uid), then adjusts the device's
    ''' line number, sends "DN", links mandants, adds group rights and resets the prog flag where
    ''' needed, all in one transaction unless the caller owns it.
    ''' </summary>
    Public Function Insert_Device_Zuordnung(ByVal ZuoDeviceNr As Integer, ByVal DeviceNr As Integer, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean, ByRef zrInsertCnt As Integer, ByRef zrUpdateCnt As Integer) As Boolean
        Dim DbError, SqlError, MandFlag As Boolean
        Dim DeviceTyp As String = Get_DeviceTyp(ZuoDeviceNr, DbError)
        Dim Sqlstr, TableName, SqlWhere, HheldLeserName As String

        If Not DbError Then
            ' In debug mode with area assignment, a target of type 04-09 shows a message and jumps
            ' to DoExit with DbError still False, so the remaining steps are skipped.
            If DO_DEBUGMODE AndAlso USE_AREA_ZUO Then
                Select Case DeviceTyp
                    Case "04", "05", "06", "07", "08", "09"
                        Call MsgBox1(using2I("Zuordnungsfehler: # -> #", DeviceNr, ZuoDeviceNr), vbExclamation, "") : GoTo DoExit
                End Select
            End If
            ' Values follow the column order: target number, device number, now(*) timestamp and
            ' uid, with single quotes doubled so it stays one literal, e.g. a'b becomes 'a''b'.
            SqlWhere = ZuoDeviceNr & ", "
            SqlWhere &= DeviceNr & ", "
            SqlWhere &= "now(*), '" & Replace(uid, "'", "''") & "'"

            TableName = "quadalin.Device_Zuordnung"
            Sqlstr = using2S("insert into # values(#)", TableName, SqlWhere)
            HheldLeserName = using2S("# --> #", Get_LeserName50(DeviceNr), Get_LeserName50(ZuoDeviceNr))
            If Not SQL_ExecInsertStatement(TBL_GERAETEZUORDNUNG, "", HheldLeserName, Sqlstr, 0, SqlError, bediener, MandantNr, False) Then
                DbError = True : GoTo DoExit
            End If

            Dim LineNr As Integer = Get_LineNr(DeviceNr, DbError)  'LineNr vom Leser nicht der Handheld !!!
            If Not DbError Then
                Dim newLineNr As Integer
                Select Case DeviceTyp
                    Case "04", "05", "06", "07", "08", "09"
                        newLineNr = 0
                    Case "0A", "0B"      'immer offline
                        newLineNr = 0
                    Case Else
                        newLineNr = LineNr
                End Select
                If LineNr <> newLineNr Then
                    SqlWhere = using2I("LineNr=# where DeviceNr=#", newLineNr, DeviceNr)
                    Sqlstr = using2S("update # set #", "quadalin.Devices", SqlWhere)
                    If Not SQL_ExecUpdateStatement(TBL_LESER, "", "", Sqlstr, 0, SqlError, "", -1, False) Then
                        DbError = True : GoTo DoExit
                    End If
                End If
                Send_OnlineCmd("DN", DeviceNr, 0, "null", False, 0, False)
                'HB PLUS
                If HAENDLER_VERSION = True Then
                    If ZuoDeviceNr > 0 Then
                        Dim zuoMand As Integer = Get_Device_Mandant(ZuoDeviceNr, DbError)
                        If DbError Then GoTo DoExit
                        If zuoMand = 0 Then           'wenn kein Mandant 0, neuer Mandant bleibt unberührt
                            Dim oldMand As Integer = Get_Device_Mandant(DeviceNr, DbError)
                            If DbError Then GoTo DoExit
                            If oldMand = 0 Then       'alter und zuo Mand gleich 0: Mand 0 in Handheld einsetzen
                                If Not Insert_MandantenHandheld0(ZuoDeviceNr, DeviceNr, False) Then
                                    DbError = True : GoTo DoExit
                                End If
                            Else
                                If Not Insert_MandantenDevice(ZuoDeviceNr, oldMand, False, MandFlag) Then
                                    DbError = True : GoTo DoExit
                                End If
                            End If
                        End If
                    End If
                End If
                'GR
                '##########################################################
                If Not CheckAndInsertGroupRights(DeviceTyp, ZuoDeviceNr, DeviceNr, zrInsertCnt, zrUpdateCnt, False) Then
                    DbError = True : GoTo DoExit
                End If
                '##########################################################
                If (PRO_TRSMODE_INTELLIGENT And DeviceTyp = "FF") Then
                    Dim HheldTyp As String = Get_DeviceTyp(DeviceNr, DbError)
                    If Not DbError Then
                        Select Case HheldTyp
                            Case "21", "22", "36", "3F", "41", "47", "49", "4B", "4D", "4F"       'wenn handheld
                                If Not Write_ProgFlag(0, DeviceNr, False) Then
                                    DbError = True : GoTo DoExit
                                End If
                        End Select
                    End If
                End If
            End If
        End If
' Same exit rule as Delete_Device_Zuordnung: commit or rollback only when DoCommit is set.
DoExit:
        If DbError Then
            If DoCommit Then Call Rollback()
        Else
            If DoCommit Then If Not Commit() Then Call Rollback() : Exit Function
            Insert_Device_Zuordnung = True
        End If
    End Function
#End Region

#Region "Device Insert"
    ''' <summary>
    ''' Picks one above the larger maximum of Devices and DeviceNrX, e.g. 120 and 125 give 126, and
    ''' writes it back to DeviceNrX so the next call goes higher even before a device row exists.
    ''' Returns 0 if a read or the update fails.
    ''' </summary>
    Public Function Get_NextFreeDeviceNr(ByVal DoCommit As Boolean) As Integer
        Dim szSqlstr As String
        Dim NextDeviceNr, LeserNr, DeviceNrX As Integer
        Dim DbError, z As Boolean

        LeserNr = Get_Result("quadalin.Devices", "max(DeviceNr)", "", DbError) : If DbError Then Exit Function
        DeviceNrX = Get_Result("quadalin.DeviceNrX", "max(DeviceNr)", "", DbError) : If DbError Then Exit Function
        NextDeviceNr = MaxI(LeserNr, DeviceNrX) + 1
        szSqlstr = "update quadalin.DeviceNrX set DeviceNr=" & NextDeviceNr
        If SQL_ExecUpdateStatement("DeviceNrX", "", "", szSqlstr, 0, z, "", -1, DoCommit) Then
            Get_NextFreeDeviceNr = NextDeviceNr
        End If
    End Function

    ''' <summary>
    ''' Fills indexes 0 to x, so a needs at least x+1 elements; each byte is 1 where that character
    ''' of s is "1", else 0, and positions past the end give 0, e.g. "101" with x=3 gives 1,0,1,0.
    ''' </summary>
    Public Sub String1ToArray(ByVal s As String, ByRef a() As Byte, ByVal x As Integer)
        Dim i As Integer
        For i = 0 To x
            a(i) = CByte(Math.Abs(CInt(Mid$(s, i + 1, 1) = "1")))
        Next
    End Sub

    ''' <summary>
    ''' Uses the length function of the active dialect (len for MSSQL, strlen for Firebird, length
    ''' otherwise) and ignores rows with a null LeserNr.
    ''' </summary>
    Public Function Get_LeserLen(ByRef DbError As Boolean) As Integer
        If USE_MSSQL Then
            Get_LeserLen = Get_Result("quadalin.Devices", "max(len(LeserNr))", "where LeserNr is not null", DbError)
        ElseIf USE_FBSQL Then
            Get_LeserLen = Get_Result("quadalin.Devices", "max(strlen(LeserNr))", "where LeserNr is not null", DbError)
        Else
            Get_LeserLen = Get_Result("quadalin.Devices", "max(length(LeserNr))", "where LeserNr is not null", DbError)
        End If
    End Function
#End Region


End Module
