' Works through the queued commands of one handheld in table quadalin.HandheldCmd and shows what
' was done in a coloured log (txt1) and a device list (lv1). handheldF_Shown reads the handheld
' number from Tag and loads the handheld into hdev. It then calls Execute_HandheldCmd in a loop:
' each call takes the oldest queued row, runs the matching Prog_*, Delete_* or Insert_lv1 routine,
' and deletes the row and its equivalent rows. Those routines share the fields DeviceNr, StammNr,
' tTyp/tSNr/tName/tKarte and dTyp/dSNr/dName/dLeser, which the Get_*Data functions fill, and they
' send data through progdev over DOMCOM1. DC_Error and CancelRequest stop every loop. Closing is
' routed through UnloadMode and UnloadTimer to Unload.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports ZuoDev = els5.CONSTS.ZuoDeviceType
Imports Dev = els5.CONSTS.DeviceType

Friend Class handheldF
#Region "DB definitions"
#Disable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
#Disable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
    ''' <summary>
    ''' Pending commands per handheld. xfield_1 picks the oldest queued row (lowest LfdNr), and
    ''' xfield_2 lists the four columns that Execute_HandheldCmd reads into xarr(1,1..4) in this
    ''' order.
    ''' </summary>
    Const xtable_1 = "quadalin.HandheldCmd"
    Const xfield_1 = "min(LfdNr)"
    Const xfield_2 = "Kommando,DeviceNr,StammNr,Parameter"
    ''' <summary>
    ''' The # is filled in by using1I: xwhere_1 with HandheldNr once in Shown (kept as xwhere1), and
    ''' xwhere_2 with the LfdNr of each command as it is processed.
    ''' </summary>
    Const xwhere_1 = "where HandheldNr=#"
    Const xwhere_2 = "where LfdNr=#"

#Enable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
#Enable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
#End Region
    ''' <summary>
    ''' Limits used by AddToText to trim the log. Once it exceeds MAX_TEXTLEN characters, the text
    ''' up to the first line feed at or after position CLR_TEXTLEN is cut away.
    ''' </summary>
    Const MAX_TEXTLEN = 30000
    Const CLR_TEXTLEN = 6000
    ''' <summary>
    ''' Image indexes for lv1 rows, chosen from DeviceTyp2 in Add_lv1.
    ''' </summary>
    Const HH_ICON_NEW = 1
    Const HH_ICON_KNAUFZYL = 2
    Const HH_ICON_HANDHELD = 3
    Const HH_ICON_LESEREINHEIT = 4
    Const HH_ICON_STG_MFS = 5
    Const HH_ICON_STG_V10 = 6
    Const HH_ICON_STG_OEM = 7
    Const HH_ICON_STG_BUT = 8
    Const HH_ICON_STG_ACM = 9
    Const HH_ICON_ZYL_PRO = 10
    Const HH_ICON_ACM3_PELSAZO = 11
    Const HH_ICON_BSL_PRO = 12
    Const HH_ICON_ZYL_ELS_47 = 13
    Const HH_ICON_GUARD_28 = 14

    ''' <summary>
    ''' Colour numbers passed to QBColor in AddToText. Headings use dark blue, deletions dark red,
    ''' errors red, and per-device actions violet or turquoise.
    ''' </summary>
    Const COL_SCHWARZ = &H0
    Const COL_D_BLAU = &H1
    Const COL_D_GRUEN = &H2
    Const COL_TUERKIS = &H3
    Const COL_D_ROT = &H4
    Const COL_D_VIOLETT = &H5
    Const COL_OCKER = &H6
    Const COL_BLAU = &H9
    Const COL_ROT = &HC
    Const COL_VIOLETT = &HD
    Const COL_GELB = &HE
    Const COL_WEISS = &HF

    ''' <summary>
    ''' Closing is deferred through this timer: StartUnloadTimer arms it, and its tick calls Unload
    ''' outside the event handler that requested the close.
    ''' </summary>
    Private WithEvents UnloadTimer As Timer = New Timer()
    Private f1 As findlvF
    Private xwhere1 As String
    Private kommando As String
    Private tTyp As String
    Private tSNr As String
    Private tName As String
    Private tKarte As String
    Private dTyp As String
    Private dSNr As String
    Private dName As String
    Private dLeser As String
    Private hdev As Dev
    ''' <summary>
    ''' FormClosing compares this with 0 to tell a close by the user apart from one driven by the
    ''' code.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormMousePtr As Integer
    Private StammNr As Integer
    Private DeviceNr As Integer
    Private HandheldNr As Integer
    ''' <summary>
    ''' CancelRequest is set by cmdEsc during programming, and DC_Error by progdev when a DomCom
    ''' send fails. Either one ends the command loop in Shown and the per-key and per-device loops,
    ''' and Unload uses them to pick its message.
    ''' </summary>
    Private CancelRequest As Boolean
    Private DC_Error As Boolean
    ''' <summary>
    ''' Becomes True once the command loop in Shown has finished. It switches cmdEsc from cancelling
    ''' to showing the list or closing, and lets FormClosing proceed.
    ''' </summary>
    Private UpdateDone As Boolean
    ''' <summary>
    ''' Reset for each command in Execute_HandheldCmd and set by the key routines when the key no
    ''' longer exists or was removed from the handheld.
    ''' </summary>
    Private KeyDeleted As Boolean

    ''' <summary>
    ''' Marks the close as code-driven before the timer fires, so that the tick 40 ms later calls
    ''' Unload.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Only when els5.handheldF_loaded is set does it report an interrupted run, hide
    ''' els5F.mDomCom_Handheld, release f1 and reset hdev. In every case it sets UnloadMode to
    ''' ulUnload and then closes the form.
    ''' </summary>
    Public Sub Unload()
        Dim msg As String
        If els5.handheldF_loaded Then
            If CancelRequest Or DC_Error Then
                If CancelRequest Then
                    msg = LG(382) 'Vom Benutzer abgebrochen
                Else
                    msg = LG(383) 'Leser anschließen und laufenden Prozeßl wieder aufnehmen
                End If
                msg = msg & vbNewLine & LG(384) 'Prozeß nochmals aufrufen
                els5.MsgBox1(msg, vbExclamation, "")
            End If
            els5F.mDomCom_Handheld.Visible = False
            els5.UnloadNewFindLvF(f1)
            hdev = New Dev
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Mimics the numeric cursor codes: 0, 11 and 13 map to cursors, and any other value raises
    ''' error 5. Shown treats a non-zero value as "programming already running".
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal MP As Integer)
            FormMousePtr = MP
            Select Case FormMousePtr
                Case 0 : Me.Cursor = System.Windows.Forms.Cursors.Default 'vbDefault
                Case 11 : Me.Cursor = System.Windows.Forms.Cursors.WaitCursor 'vbHourglass
                Case 13 : Me.Cursor = System.Windows.Forms.Cursors.AppStarting 'vbAppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Appends one coloured line to the rich text log. A msg starting with a tab is added as is, as
    ''' an indented detail line; any other msg gets a time prefix. An empty msg adds nothing but
    ''' still pumps messages.
    ''' </summary>
    Private Sub AddToText(ByVal msg As String, selcol As Integer)
        Dim AddText As String
        Dim tlen As Integer

        AddText = ""
        tlen = Len(txt1.Text)
        ' Example: with 30500 characters in the log, InStr searches from position 6000 and finds a
        ' line feed at 6040. The first 6040 characters are removed, so the log restarts on a whole
        ' line. If no line feed follows position 6000, the whole log is cleared.
        If tlen > MAX_TEXTLEN Then
            AddText = txt1.Text
            Dim cmax As Integer
            cmax = InStr(CLR_TEXTLEN, AddText, vbLf)
            If cmax > 0 Then
                txt1.SelectionStart = 0
                txt1.SelectionLength = cmax
                txt1.SelectedText = ""
            Else
                txt1.Text = ""
            End If
            ' tlen is re-read so the new line is inserted at the real end of the log after
            ' trimming.
            tlen = Len(txt1.Text)
            AddText = ""
        End If
        If msg <> "" Then
            If Mid(msg, 1, 1) = vbTab Then
                AddText = msg & vbNewLine
            Else
                AddText = VB6.Format(Now, "  H:mm:ss") & " - " & msg & vbNewLine
            End If
        End If

        ' Placing an empty selection at the end and replacing it gives only the new text the
        ' chosen colour, leaving earlier lines unchanged.
        txt1.SelectionStart = tlen
        txt1.SelectionColor = System.Drawing.ColorTranslator.FromOle(QBColor(selcol))
        txt1.SelectedText = AddText
        ' DoEvents keeps the log repainting and lets a click on cmdEsc set CancelRequest while
        ' DomCom sends are running.
        Application.DoEvents()

    End Sub

    '<summary>Add zuzuordnende Devices (inkl. Detail-Devices) zu Listbox lb1</summary>
    Public Sub xAdd_ZU_lv1(ByVal xDeviceIndex As Integer, IncludeSysProg As Boolean)
        '
        ' ... Add zuzuordnende Devices (inkl. Detail-Devices) zu Listbox lb1

        Add_lv1(DEVICE1.xdevice(xDeviceIndex), "ZU")
        ' ZU always marks the assignment column; with IncludeSysProg the same row also gets its
        ' time zone and holiday columns ticked.
        If IncludeSysProg Then
            Add_lv1(DEVICE1.xdevice(xDeviceIndex), "ZE")
            Add_lv1(DEVICE1.xdevice(xDeviceIndex), "FE")
        End If
        '
    End Sub

    ''' <summary>
    ''' Finds or creates the lv1 row for xdev, keyed and tagged "D-" plus DeviceNr, and ticks the
    ''' column named by xOption. The handheld itself is never listed. Column indexes shift by
    ''' mndtpos when MANDANTEN_VERSION adds the client column: the ZU mark goes to sub item 4 with
    ''' it and to 3 without it.
    ''' </summary>
    Private Sub Add_lv1(ByRef xdev As Dev, ByVal xOption As String)
        '
        ' ... Key-Devices in Liste (lv1) einfügen

        Dim Iic As Integer
        Dim myItem As System.Windows.Forms.ListViewItem
        Dim s, s1, tmp, errtxt As String
        Dim iitem, lerr As Integer

        If xdev.DeviceNr = HandheldNr Then Exit Sub
        Dim mndtpos = If(MANDANTEN_VERSION, 1, 0)

        ' Unknown types fall back to 1, the value of HH_ICON_NEW. Types 26 and the 3x group use 9,
        ' the value of HH_ICON_STG_ACM.
        Select Case xdev.DeviceTyp2.Value
            Case "04", "05" : Iic = HH_ICON_HANDHELD
            Case "11" : Iic = HH_ICON_KNAUFZYL
            Case "12" : Iic = HH_ICON_STG_MFS
            Case "13" : Iic = HH_ICON_LESEREINHEIT
            Case "14" : Iic = HH_ICON_STG_V10
            Case "15" : Iic = HH_ICON_STG_OEM
            Case "16" : Iic = HH_ICON_STG_BUT
            Case "21", "22" : Iic = HH_ICON_BSL_PRO
            Case "26" : Iic = 9
            Case "32", "34", "36", "3C", "3E" : Iic = 9
            Case "3F" : Iic = HH_ICON_ACM3_PELSAZO 'ACM3-dom
            Case "40", "41", "49", "4B", "4D", "4F" : Iic = HH_ICON_ZYL_PRO 'Guard-Pro
            Case "47" : Iic = HH_ICON_ZYL_ELS_47 'ELS-47
            Case "48" : Iic = HH_ICON_ZYL_ELS_47 'Prime
            Case "28", "29" : Iic = HH_ICON_GUARD_28
            Case Else : Iic = 1
        End Select
        s = "D-" & xdev.DeviceNr
        ' Looking the row up by tag first means repeated calls for one device, such as once per
        ' block from progdev, only update its existing row.
        myItem = lv1.FindItemTag(s)
        ' From here on, any runtime error is written to the log and shown in a debug box instead
        ' of being raised to the caller.
        On Error GoTo Add_lv1_Err
        If myItem Is Nothing Then
            myItem = lv1.ListItems.Add(s, xdev.DeviceDesc, Iic)

            myItem.Tag = s
            iitem = myItem.Index
            lv1.xSubItems(iitem, 1) = CStr(xdev.DeviceNr)
            lv1.xSubItems(iitem, 2) = xdev.LeserNr
            lv1.xSubItems(iitem, 5 + mndtpos) = ""
        Else
            iitem = myItem.Index
        End If
        If myItem.Selected Then myItem.Selected = False


        If MANDANTEN_VERSION Then
            lv1.xSubItems(iitem, 3) = CStr(xdev.DeviceMndt)
        End If

        Select Case xOption
            Case "ZE"
                ' Returning when the cell already holds "x" makes repeated marks harmless. For ZU
                ' it also limits the journal entry below to the first mark of each device in a
                ' run.
                If lv1.Items(iitem).SubItems(4 + mndtpos).Text = "x" Then Exit Sub
                lv1.xSubItems(iitem, 4 + mndtpos) = "x"
            Case "FE"
                If lv1.Items(iitem).SubItems(5 + mndtpos).Text = "x" Then Exit Sub
                lv1.xSubItems(iitem, 5 + mndtpos) = "x"
            Case "SZ" 'macht nur sense bein einzelnen DeviceNr
                Exit Sub
            Case "ZU"
                If lv1.Items(iitem).SubItems(3 + mndtpos).Text = "x" Then Exit Sub
                lv1.xSubItems(iitem, 3 + mndtpos) = "x"
                ' When Tag is "done", rows are only marked. Otherwise the first assignment mark
                ' writes a journal entry with the device name and the operator (bediener).
                If CStr(Me.Tag) = "done" Then Exit Sub
                s = LeserName50(xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.DeviceTyp.Value)
                s1 = s & " : " & LG(940)
                Write_Journal("O", TBL_LESER, "", s1, bediener, xdev.DeviceMndt, True)
            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Add_lv1", vbExclamation, "ELS5 <Internal error>")
        End Select
Add_lv1_End:
        Exit Sub

Add_lv1_Err:
        ' Captures the error number and text before any other call can reset Err. It builds a red
        ' indented log line with the device name, then leaves through Add_lv1_End.
        lerr = Err.Number : errtxt = Err.Description
        s = LeserName50(xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.DeviceTyp.Value)
        s1 = using1I(LG(772), lerr) '<Fehler #&>
        tmp = Format2(errtxt, "handheldF.Add_lv1")
        AddToText(vbTab & s & " - " & s1 & " - " & tmp, COL_ROT)
        MsgBoxDbg(s & vbNewLine & s1 & vbNewLine & tmp, vbExclamation, "")
        Resume Add_lv1_End
    End Sub

    ''' <summary>
    ''' Fills xdevice(1..HD_Entries) with Get_ZuodevDevicesOrAreas for hdev and DeviceNr, then marks
    ''' each entry in lv1 with xOption. On a lookup error nothing is marked.
    ''' </summary>
    Private Sub Insert_lv1(ByVal DeviceNr As Integer, ByVal xOption As String)
        '
        ' ... Key-Devices into Liste (lv1) einfügen

        Dim HD_Entries As Integer
        Dim i As Integer
        Dim KeyErr As Boolean

        Get_ZuodevDevicesOrAreas(False, hdev, DeviceNr, HD_Entries, KeyErr)
        If KeyErr Then Exit Sub
        For i = 1 To HD_Entries
            Add_lv1(xdevice(i), xOption)
        Next
    End Sub

    ''' <summary>
    ''' Sends cmd to xdev in xblock numbered blocks, one Send_DomCom per block, and marks xdev as
    ''' assigned in lv1 after each successful block. It stops at the first failed send, setting
    ''' DC_Error, or when CancelRequest is set. With xblock 0 nothing is sent, but DC_Error is still
    ''' cleared.
    ''' </summary>
    Private Sub progdev(ByRef xdev As Dev, ByVal xblock As Integer, ByVal cmd As String)
        Dim txt As String
        Dim BlockNr As Integer
        Dim ShowBlockProgress As Boolean

        txt = ""
        DC_Error = False
        If xblock = 0 Then Exit Sub

        ' For more than one block, a second bar pb1(1) temporarily replaces pb1(0). For example,
        ' xblock 5 gives a 0..5 bar that advances once per block. It is unloaded afterwards so
        ' pb1(0) shows command progress again.
        If xblock > 1 Then
            pb1.Load(1)
            pb1(1).Maximum = xblock
            pb1(1).Value = 0
            pb1(1).Visible = True
            pb1(0).Visible = False
            Application.DoEvents()
            ShowBlockProgress = True
        End If
        '
        Do
            BlockNr = BlockNr + 1
            If Not DOMCOM1.Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, BlockNr, 0, True, txt) Then
                DC_Error = True
                Exit Do
            End If
            Add_lv1(xdev, "ZU")
            If ShowBlockProgress Then
                pb1(1).Value = pb1(1).Value + 1
                Application.DoEvents()
            End If
        Loop Until BlockNr >= xblock OrElse CancelRequest
        If ShowBlockProgress Then
            pb1(0).Visible = True
            pb1.Unload(1)
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Counts Device_Rights rows for StammNr on the devices that Device_Zuordnung assigns to
    ''' HandheldNr, using a subquery. It returns True only when the query succeeds and at least one
    ''' row is found. StammNr and HandheldNr must already be set.
    ''' </summary>
    Private Function IsHandheldKey() As Boolean
        '
        ' ... TRUE, wenn StammNr nur im Handheld eingesetzt ist
        '
        Dim xtable = "quadalin.Device_Rechte"
        Dim xfield = "count(StammNr)"
        Dim xDev = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
        Dim xwhere = "where DeviceNr in (" & xDev & ")"
        Dim KeyErr As Boolean
        Dim anz As Integer
        xwhere = xwhere & " and StammNr=" & StammNr
        anz = Get_Result(xtable, xfield, xwhere, KeyErr)
        IsHandheldKey = Not KeyErr And anz > 0
    End Function

    ''' <summary>
    ''' Reads every StammNr with rights on the current DeviceNr. Each key that no longer has rights
    ''' on any device of this handheld is logged and deleted from the handheld. StammNr and the t*
    ''' fields are overwritten for each key.
    ''' </summary>
    Private Sub Check_DeviceStamm()
        Dim xtable, xfields, xwhere, xoptions As String
        Dim xarr(,) As String
        Dim Found_so_far, Blk As Integer
        Dim KeyCount, SearchCount As Integer
        Dim FoundData, ReadErr, KeyErr As Boolean

        '
        ' ... Alle LeserNr aufgrund gefundenem Transponder in Liste (lv1) einfügen
        xtable = "quadalin.Device_Rechte"
        xfields = "StammNr"
        xwhere = "where DeviceNr=" & DeviceNr
        xoptions = ""
        KeyCount = Get_Count(xtable, xwhere, MAX_PERSON, KeyErr)
        If KeyErr Then Exit Sub
        SearchCount = 1
        ' xarr is sized for KeyCount rows of one field. ReadXRowsXFields fills it from row 1, and
        ' Found_so_far gives the number of rows filled.
        ReDim xarr(KeyCount, SearchCount)
        FoundData = ReadXRowsXFields(xtable, xfields, xwhere, xoptions, SearchCount, KeyCount, xarr, 100, Found_so_far, ReadErr, 0, 0)
        If Not FoundData Then GoTo Check_DeviceStamm_DoNothing
        If Found_so_far = 0 Then GoTo Check_DeviceStamm_DoNothing
        For Blk = 1 To Found_so_far
            StammNr = valI(xarr(Blk, 1))
            ' Keys still used by this handheld are kept, and keys whose Stamms row cannot be read
            ' are skipped rather than deleted.
            If IsHandheldKey() Then Continue For

            If Not Get_StammData() Then Continue For
            AddToText(vbTab & using1S(LG(352), tName), COL_D_ROT) 'Transponder gelöscht: & #1
            Delete_StammInHandheld("")
            ' A failed send or a cancel stops the loop, so the remaining keys stay for a later
            ' run.
            If DC_Error Or CancelRequest Then Exit For
        Next
Check_DeviceStamm_DoNothing:
        Erase xarr
    End Sub

    ''' <summary>
    ''' Looks up StammNr from tTyp and tSNr, with single quotes doubled inside the SQL literals. It
    ''' returns True only for a found, positive number; StammNr is overwritten in every case.
    ''' </summary>
    Private Function Get_TransponderData() As Boolean
        Dim xtable, xfields, xwhere As String
        Dim KeyErr As Boolean

        Get_TransponderData = False
        xtable = "quadalin.Stamms"
        xfields = "StammNr"
        xwhere = "where TransponderTyp='" & Replace(tTyp, "'", "''") & "' and TransponderSNr='" & Replace(tSNr, "'", "''") & "'"
        StammNr = Get_Result(xtable, xfields, xwhere, KeyErr)
        If KeyErr Then GoTo Get_TransponderData_err
        If StammNr <= 0 Then GoTo Get_TransponderData_err
        '
        Get_TransponderData = True
Get_TransponderData_err:
    End Function

    ''' <summary>
    ''' Loads type, serial, card number and display name of StammNr into the t* fields. They are
    ''' cleared first, so after a False result they are all empty.
    ''' </summary>
    Private Function Get_StammData() As Boolean
        Dim xtable, xfields, xwhere, xoptions As String
        Dim xarr(,) As String
        Dim SearchCount, Found_so_far As Integer
        Dim FoundData, ReadErr As Boolean

        Get_StammData = False
        tTyp = "" : tSNr = "" : tName = "" : tKarte = ""
        SearchCount = 5
        ReDim xarr(1, SearchCount)
        xtable = "quadalin.Stamms"
        xfields = "Transpondertyp,TransponderSNr,Name,Vorname,KartenNr"
        xwhere = "where StammNr=" & StammNr
        xoptions = ""
        FoundData = ReadXRowsXFields(xtable, xfields, xwhere, xoptions, SearchCount, 1, xarr, 100, Found_so_far, ReadErr, 0, 0)
        If Not FoundData Then GoTo Get_StammData_Exit
        If Found_so_far <= 0 Then GoTo Get_StammData_Exit
        tTyp = xarr(1, 1)
        tSNr = xarr(1, 2)
        tKarte = xarr(1, 5)
        ' Columns 3 and 4 are Name and Vorname, combined by NameVorname and then with StammNr and
        ' the card number into tName.
        tName = KartenName50(StammNr, tKarte, NameVorname(xarr(1, 3), xarr(1, 4)))
        Get_StammData = True
Get_StammData_Exit:
        Erase xarr
    End Function

    ''' <summary>
    ''' Loads the current DeviceNr into the d* fields, in xfields order: 1 type, 2 serial, 3 reader
    ''' number, 4 description. If no row is found, the fields stay empty and the result stays False.
    ''' </summary>
    Private Function Get_DeviceData() As Boolean
        Dim xtable, xfields, xwhere, xoptions As String
        Dim xarr(,) As String
        Dim SearchCount, Found_so_far As Integer
        Dim FoundData, ReadErr As Boolean

        dTyp = "" : dSNr = "" : dName = "" : dLeser = ""
        SearchCount = 4
        ReDim xarr(1, SearchCount)
        xtable = "quadalin.Devices"
        xwhere = "where DeviceNr=" & DeviceNr
        xfields = "DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung"
        xoptions = ""
        FoundData = ReadXRowsXFields(xtable, xfields, xwhere, xoptions, SearchCount, 1, xarr, 100, Found_so_far, ReadErr, 0, 0)
        If Not FoundData Then GoTo Get_DeviceData_Exit
        If Found_so_far <= 0 Then GoTo Get_DeviceData_Exit
        dTyp = xarr(1, 1)
        dSNr = xarr(1, 2)
        dLeser = xarr(1, 3)
        dName = LeserName50(DeviceNr, dLeser, xarr(1, 4), xarr(1, 1))
        Get_DeviceData = True
Get_DeviceData_Exit:
        Erase xarr
    End Function

    Private Sub Prog_Sommerzeit()
        AddToText(LG(353), COL_D_BLAU)         'Sommerzeit:
        ' Daylight saving data goes to the handheld as a single D block, and only if
        ' Prepare_Sommerzeit succeeds.
        If Prepare_Sommerzeit() Then progdev(hdev, 1, "D")
    End Sub

    Private Sub Prog_Zeitzonen()
        '
        '... Handheld programmieren (Zeitzonen)
        '
        Dim block As Integer

        AddToText(LG(354), COL_D_BLAU)         'Zeitzonen:
        ' Prepare_Zeitzonen returns the number of blocks to send as L. Afterwards every device of
        ' the handheld is ticked in the time zone column.
        If Prepare_Zeitzonen(True, False, False, block) Then
            progdev(hdev, block, "L")
            Insert_lv1(0, "ZE")
        End If
    End Sub

    Private Sub Prog_Feiertage()
        '
        ' ... Handheld programmieren (gefundenen Kalender übertragen)
        '
        Dim block As Integer

        AddToText(LG(355), COL_D_BLAU)         'Feiertage:
        ' The holiday calendar is chosen by hdev.FTagKalenderNr and sent as one K block. The
        ' devices of the handheld are then ticked in the holiday column.
        If Prepare_Feiertage(hdev.FTagKalenderNr, block) Then
            progdev(hdev, 1, "K")
            Insert_lv1(0, "FE")
        End If
    End Sub

    ''' <summary>
    ''' Handles a DN command. If the device row is gone, it logs a rename plus a "not present" line.
    ''' If the device is now assigned to another handheld, it is deleted here and keys left without
    ''' any device are purged. Otherwise its new description is sent to the handheld as S1 blocks.
    ''' </summary>
    Private Sub Prog_DeviceDesc()
        Dim s As String
        Dim block As Integer
        Dim xOldZu As New ZuoDev
        Dim KeyErr As Boolean

        xOldZu.Initialize()
        If Not Get_DeviceData() Then
            s = LG(169) & ": " & DeviceNr 'Lesereinheit
            AddToText(using1S(LG(356), s), COL_D_BLAU)    'Lesereinheit umbenannt: #1
            AddToText(vbTab & using1S(LG(357), s), COL_ROT)   'Lesereinheit nicht vorhanden: #1
            Exit Sub
        End If
        Get_Device_Zuordnung(DeviceNr, xOldZu, KeyErr)
        If KeyErr Then Exit Sub

        ' xOldZu.DeviceNr is compared with HandheldNr to see whether the device still belongs to
        ' this handheld.
        If xOldZu.DeviceNr <> HandheldNr Then
            'Lesereinheit wurde einem anderen Handheld zugeordnet
            AddToText(using1S(LG(358), dName), COL_D_ROT)     'Andere Lesereinheit: #1
            Delete_DeviceInHandheld("")
            If DC_Error Or CancelRequest Then Exit Sub
            ' Check_DeviceStamm runs only after the device delete succeeded and no cancel is
            ' pending.
            Check_DeviceStamm()
        Else
            '
            ' ... Prärare and program to the Device
            '
            AddToText(using1S(LG(356), dName), COL_D_BLAU)    'Lesereinheit umbenannt: #1
            If Not Prepare_DeviceDesc(DeviceNr, False, False, False, block) Then Exit Sub
            progdev(hdev, block, "S1")
        End If
    End Sub


    ''' <summary>
    ''' Handles an SN command. A key that cannot be read is only logged. A key that no longer has
    ''' rights on this handheld is deleted from it. Otherwise its description is prepared for
    ''' HandheldNr and sent as S2 blocks.
    ''' </summary>
    Private Sub Prog_KeyDesc()
        '
        ' ... Prärare and program Key des to the handheld
        Dim s As String
        Dim block As Integer

        If Not Get_StammData() Then
            s = LG(359) & ": " & StammNr 'Transponder
            AddToText(using1S(LG(360), s), COL_D_BLAU)          'Transponder umbenannt: #1
            AddToText(vbTab & using1S(LG(357), s), COL_ROT)         'Lesereinheit nicht vorhanden: #1
            KeyDeleted = True
            Exit Sub
        End If

        If Not IsHandheldKey() Then
            AddToText(using1S(LG(352), tName), COL_D_ROT)         'Transponder gelöscht: #1
            Delete_StammInHandheld("")
            KeyDeleted = True
        Else
            '
            ' ... Prärare and program to the Handheld
            '
            AddToText(using1S(LG(360), tName), COL_D_BLAU)
            If Not Prepare_TrspndrDesc(HandheldNr, "", "", StammNr, False, block) Then Exit Sub
            progdev(hdev, block, "S2")
        End If
    End Sub

    ''' <summary>
    ''' A 10-character parameter carries the device type in characters 1–2 and the serial in the
    ''' next 8. Without it, dTyp and dSNr left by an earlier Get_DeviceData are used. The delete
    ''' goes to the handheld as one C8 block.
    ''' </summary>
    Private Sub Delete_DeviceInHandheld(ByVal cmdpara As String)

        If Len(cmdpara) = 10 Then
            dTyp = Mid(cmdpara, 1, 2)
            dSNr = Mid(cmdpara, 3)
            AddToText(using2S(LG(361), dTyp, dSNr), COL_D_ROT)                      'Lesereinheit gelöscht: #1.#2
        End If

        ' The address and the "01" record must be placed on DOMCOM1.dalvobex before progdev,
        ' because progdev passes only the command letters.
        DOMCOM1.dalvobex.Set_EpromAddr(6, 65535)
        DOMCOM1.dalvobex.Set_EpromHexBuf("01" & dTyp & dSNr)
        progdev(hdev, 1, "C8")

        Exit Sub

    End Sub

    ''' <summary>
    ''' A parameter of at least 10 characters is split as 2 characters type, 8 serial, then card
    ''' number; the card is logged only if present. Without a parameter, callers rely on
    ''' Get_StammData having filled tTyp and tSNr, and Delete_HandheldStamm removes the key for this
    ''' handheld first. When it sets zout, nothing is sent.
    ''' </summary>
    Private Sub Delete_StammInHandheld(ByVal cmdpara As String)
        '
        ' ... Transponder delete from Handheld
        ' ... Transponder delete from Devices of the Handheld in the stammzuord directory
        Dim s1, s, tmp, errtxt As String
        Dim lerr As Integer
        Dim zout As Boolean
        If Len(cmdpara) >= 10 Then
            tTyp = Mid(cmdpara, 1, 2)
            tSNr = Mid(cmdpara, 3, 8)
            tKarte = Mid(cmdpara, 11)
            s1 = tTyp & "." & tSNr
            If tKarte <> "" Then
                s = karte & ": " & tKarte
                AddToText(using2S(LG(362), s, s1), COL_D_ROT)             'Transponder gelöscht: #1 (#2)
            Else
                AddToText(using1S(LG(363), s1), COL_D_ROT)             'Transponder gelöscht: #1
            End If
        ElseIf StammNr > 0 Then
            Delete_HandheldStamm(HandheldNr, StammNr, False, zout)
            If zout Then Exit Sub ' --- end of hh_stamm delete
        End If

        ' Errors while sending are logged with the key's type and serial and do not reach the
        ' command loop.
        On Error GoTo Delete_StammInHandheld_Err
        DOMCOM1.dalvobex.Set_EpromAddr(6, -1) ' 02...
        DOMCOM1.dalvobex.Set_EpromHexBuf("02" & tTyp & tSNr)
        progdev(hdev, 1, "C8")

        ' Only a specific DeviceNr gets its lv1 rows refreshed after the delete.
        If DeviceNr <= 0 Then Exit Sub
        Insert_lv1(DeviceNr, "ZU")

Delete_StammInHandheld_xit:
        Exit Sub

Delete_StammInHandheld_Err:
        lerr = Err.Number : errtxt = Err.Description
        s1 = "Transponder: '#.#'" 'Transponder
        s = using2S(s1, tTyp, tSNr)
        s1 = using1I(LG(772), lerr) '<Fehler #&>
        tmp = Format2(errtxt, "handheldF.Delete_StammInHandheld")
        AddToText(vbTab & s & " - " & s1 & " - " & tmp, COL_ROT)
        MsgBoxDbg(s & vbNewLine & s1 & vbNewLine & tmp, vbExclamation, "")
        Resume Delete_StammInHandheld_xit
    End Sub

    ''' <summary>
    ''' Handles a DI command. It only reports that a key was deleted at a device and marks the
    ''' device; nothing is sent. The parameter is split like the one for DS, and a device without a
    ''' row is shown by its number.
    ''' </summary>
    Private Sub DeviceInfo_StammDeleted(ByVal cmdpara As String)
        If Not Get_DeviceData() Then
            dName = LG(169) & ": " & DeviceNr '"Lesereinheit"
        End If
        tTyp = Mid(cmdpara, 1, 2)
        tSNr = Mid(cmdpara, 3, 8)
        tKarte = Mid(cmdpara, 11)
        Dim s = tTyp & "." & tSNr
        If tKarte <> "" Then
            Dim kk As String = karte & ": " & tKarte
            AddToText(dName _
             & " - " & using2S(LG(364), kk, s), COL_VIOLETT) 'Transponder gelöscht: #1 (#2)
        Else
            AddToText(dName _
             & " - " & using1S(LG(365), s), COL_VIOLETT) 'Transponder gelöscht: #1
        End If
        Insert_lv1(DeviceNr, "ZU")
    End Sub

    ''' <summary>
    ''' Handles a ZU command. It sends one key, StammNr, to the devices returned for DeviceNr. For
    ''' each device, Prepare_DeviceTransponder decides between an F command, when DeviceKeyCount is
    ''' non-zero, and a G command carrying this single key. A failed send or a cancel stops after
    ''' the current device.
    ''' </summary>
    Private Sub Prog_Key()
        Dim s1, s2, s3, LstxtD As String
        Dim i As Integer
        Dim block, DevCntg, StammNr4, lr As Integer
        Dim SendKey2, KeyErr As Boolean
        Dim zu As String
        Dim ServerKey As Boolean

        s2 = LG(359) & ": " & StammNr
        ' The first heading uses only the number; it is rebuilt with tName and dName once they are
        ' known.
        s1 = using1S(LG(366), s2)                                             ' "Transponder: '#.##x#.###' [#.#]"

        ServerKey = Get_StammData()
        If Not ServerKey Then
            AddToText(s1, COL_D_BLAU)
            AddToText(vbTab & using1S(LG(357), s2), COL_ROT)   'Lesereinheit nicht vorhanden: #1
            KeyDeleted = True
            Exit Sub
        End If

        '
        ' ... Find DeviceSNr
        If DeviceNr = 0 Then
            s1 = using1S(LG(367), tName)         'Transponder: '#' [#.###]
        Else
            s3 = LG(169) & ": " & DeviceNr         'Lesereinheit
            ' When the device row is missing, the "not present" line is logged and processing goes
            ' on with an empty dName.
            If Not Get_DeviceData() Then
                AddToText(s1, COL_D_BLAU)
                AddToText(vbTab & using1S(LG(357), s3), COL_ROT)  'Lesereinheit nicht vorhanden: #1
            End If
            s1 = using2S(LG(368), tName, dName)  'Transponder: '#' [#.###] an Lesereinheit: #
        End If


        ' A key without rights on any device of this handheld is deleted from the handheld instead
        ' of being sent.
        If Not IsHandheldKey() Then
            'Transponder wurde aus handheld gelöscht
            AddToText(s1, COL_D_BLAU)
            AddToText(vbTab & using1S(LG(352), tName), COL_D_ROT) 'Transponder gelöscht: #1
            Delete_StammInHandheld("")
            KeyDeleted = True
            Exit Sub
        End If


        ' ... Kommando bearbeiten
        StammNr4 = 0

        Get_ZuodevDevicesOrAreas(False, hdev, DeviceNr, DevCntg, KeyErr)
        If KeyErr Then Exit Sub
        If DevCntg = 0 Then
            'Transponder wurde in handheld gelöscht
            AddToText(s1, COL_D_BLAU)
            If DeviceNr = 0 Then
                AddToText(vbTab & LG(369), COL_ROT)            'Transponder hat keine Lesereinheit
            Else
                AddToText(vbTab & using1S(LG(370), dName), COL_ROT)      'Lesereinheit: '#' nicht zugeordnet
            End If
            Exit Sub
        End If

        AddToText(s1, COL_D_BLAU)


        ' The handheld's type and serial are passed through valHexStrB and valHexStrI. The counts
        ' are set before the loop so every per-device buffer refers to this handheld and one key.
        DOMCOM1.dalvobex.Set_HandheldDevice(valHexStrB(hdev.DeviceTyp.Value), valHexStrI(hdev.DeviceSNr.Value))
        DOMCOM1.dalvobex.DeviceCount = DevCntg
        DOMCOM1.dalvobex.KeyCount = 1
        For i = 1 To DevCntg
            SendKey2 = False
            If Not Prepare_DeviceTransponder(False, i, xdevice(i).DeviceNr, StammNr, lr) Then Exit For
            DOMCOM1.dalvobex.KeyDevice = i
            If xdevice(i).LeserNr = "" Then
                zu = LG(169) & ": " & xdevice(i).DeviceNr '"Lesereinheit" 
            Else
                zu = leser & ": " & xdevice(i).LeserNr
            End If
            LstxtD = Format2(zu, xdevice(i).DeviceDesc)
            If DOMCOM1.dalvobex.DeviceKeyCount <> 0 Then
                'Lesereinheit momentan delete
                AddToText(vbTab & LG(371) & " - " & LstxtD, COL_TUERKIS)            'Lesereinheit gelöscht: 
                progdev(xdevice(i), 1, "F")
            Else
                ' For DeviceNr 0, each device's own rights decide through Get_Device_Rechte
                ' whether the key is sent. For a specific device, the key is always sent.
                If DeviceNr = 0 Then
                    SendKey2 = Get_Device_Rechte(StammNr, xdevice(i).DeviceNr, StammNr4)
                Else
                    SendKey2 = True
                End If
                If SendKey2 Then
                    'If Key is tagged to this device
                    AddToText(vbTab & LG(372) & " - " & LstxtD, COL_VIOLETT)       'Transponder zugeordnet: 
                    ' Slot 1 of device i holds the one key, built from the converted tTyp and
                    ' tSNr.
                    DOMCOM1.dalvobex.Set_DevKeyCntBuf(i, 1)
                    DOMCOM1.dalvobex.Set_KeyBuf(i, 1, valHexStrB(tTyp), valHexStrI(tSNr), 0)
                    progdev(xdevice(i), 1, "G")
                End If
            End If


            If DC_Error Or CancelRequest Then Exit For

        Next
    End Sub

    ''' <summary>
    ''' Takes the oldest queued command of this handheld, runs it, then deletes it together with
    ''' every queued row that the same run already satisfied. It returns False when no command is
    ''' left, when reading or deleting fails, or when DC_Error or CancelRequest is set. In those
    ''' cases the row stays queued, which ends the loop in Shown.
    ''' </summary>
    Private Function Execute_HandheldCmd(ByRef Refresh_pb1 As Boolean) As Boolean
#Disable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
        Dim xarr(,) As String
#Enable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
#Disable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
        Dim s1, s2, xwhere2, cmdpara As String
#Enable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
        Dim AllCmd, DelErr, DevCmd, IsHHD, SendHHD, isZuP, isSerP, misc, cmd_ok As Boolean
#Disable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
        Dim SearchCount, Found_so_far, LfdNr As Integer
#Enable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.
        Dim xoptions As String
#Enable Warning BC42105 ' Funktion ist für keinen Pfad einen Wert zurückzugeben.

        Execute_HandheldCmd = False
        xoptions = ""
        LfdNr = Get_Result(xtable_1, xfield_1, xwhere1, misc)
        ' misc is reused as the error flag of both reads. A LfdNr of 0 means the queue for this
        ' handheld is empty.
        If misc Or LfdNr = 0 Then Exit Function

        '
        ' ... Get TransponderDaten from Datenbank
        SearchCount = 4
        ReDim xarr(1, SearchCount)
        xwhere2 = using1I(xwhere_2, LfdNr)
        cmd_ok = ReadXRowsXFields(xtable_1, xfield_2, xwhere2, xoptions, SearchCount, 1, xarr, 100, Found_so_far, misc, 0, 0)
        If Not cmd_ok Then GoTo Execute_HandheldCmd_Error
        kommando = xarr(1, 1)
        DeviceNr = valI(xarr(1, 2))
        StammNr = valI(xarr(1, 3))
        cmdpara = xarr(1, 4)
        KeyDeleted = False
        '
        ' ... Kommando bearbeiten
        Select Case kommando
            Case "DD" 'Device delete
                Delete_DeviceInHandheld(cmdpara)
                IsHHD = True
            Case "DI" 'Device info
                DeviceInfo_StammDeleted(cmdpara)
            Case "DN" 'Device desc
                Prog_DeviceDesc()
                isZuP = True
            Case "DS" 'Stamm delete
                Delete_StammInHandheld(cmdpara)
                IsHHD = True
            Case "FE"
                Prog_Feiertage()
                DevCmd = True            'Feiertage immer programmieren
            Case "SN" 'Stamm desc
                Prog_KeyDesc()
                isSerP = True
            Case "SZ"
                Insert_lv1(0, "SZ")
                DevCmd = True            'Sommerzeit immer programmieren
            Case "YY"
                Prog_Sommerzeit()
            Case "ZE" 'Zeitzonen
                Prog_Zeitzonen()
                DevCmd = True           'Zeitzonen immer programmieren
            Case "ZU"
                If DeviceNr = 0 Then
                    Prog_Key()
                    isSerP = True
                Else
                    Prog_Key() 'if devicenr
                    SendHHD = True
                End If
            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Execute_HandhelCmd", vbExclamation, "ELS5 <Internal error>")
                DevCmd = True
        End Select

        ' Delete scope by group flag: DevCmd removes every row of this Kommando for the handheld,
        ' for example three queued ZE rows after one programming; isZuP matches Kommando and
        ' DeviceNr; isSerP matches Kommando and StammNr; IsHHD matches Kommando and Parameter;
        ' SendHHD matches Kommando, DeviceNr and StammNr; otherwise only this LfdNr is removed.
        If Not (DC_Error Or CancelRequest) Then
            Refresh_pb1 = True
            If AllCmd Then
                s2 = xwhere1 & " and StammNr=" & StammNr
            ElseIf DevCmd Then 'If dev cmd del all kommando for this device
                s2 = xwhere1 & " and Kommando='" & Replace(kommando, "'", "''") & "'"
            ElseIf isZuP Then 'If zuo prog del all certain kommando for this Handheld
                s2 = xwhere1 & " and Kommando='" & Replace(kommando, "'", "''") & "' and DeviceNr=" & DeviceNr
            ElseIf isSerP Then 'If stammnr same desc for this Handheld
                s2 = xwhere1 & " and Kommando='" & Replace(kommando, "'", "''") & "' and StammNr=" & StammNr
            ElseIf IsHHD Then
                s2 = xwhere1 & " and Kommando='" & Replace(kommando, "'", "''") & "' and Parameter='" & Replace(cmdpara, "'", "''") & "'"
            ElseIf SendHHD Then
                s2 = xwhere1 & " and Kommando='" & Replace(kommando, "'", "''") & "' and DeviceNr=" & DeviceNr & " and StammNr=" & StammNr
            Else
                s2 = xwhere2
                ' Only a single-row delete leaves Refresh_pb1 False, so Shown advances the bar by
                ' one instead of recounting the queue.
                Refresh_pb1 = False
            End If
            s1 = using2S("delete from # #", xtable_1, s2)

            DelErr = False
            ' A failed delete rolls back and returns False. When no row was found, a debug message
            ' is shown but the command still counts as done.
            If Not SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", s1, 100100, DelErr, "", -1, True) Then
                Rollback() : GoTo Execute_HandheldCmd_Error
            Else
                If DelErr Then
                    Rollback() 'no effect
                    MsgBoxDbg("Internal error (Row not found)" & vbNewLine & s1, vbExclamation, "")
                End If
                Execute_HandheldCmd = True
            End If
        End If
        Exit Function

Execute_HandheldCmd_Error:
    End Function

    ''' <summary>
    ''' While programming runs, the button requests a cancel: it sets CancelRequest and
    ''' DOMCOM1.DC_CancelRequest and shows the hourglass. Afterwards, an interrupted run closes via
    ''' the timer. After a successful run, the first press lays lv1 over the log and shows cmdPrint,
    ''' and the second press ends the dialog with Cancel.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If UpdateDone Then
            If CancelRequest Or DC_Error Then
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                StartUnloadTimer()
                Exit Sub
            End If

            If lv1.Visible Then
                els5F.mDomCom_Handheld.Visible = True
                UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                ' The list is only hidden (DomCom > Handheld shows it again): Mono closes the form
                ' on the button's own Cancel result before this handler, which started the unload.
                UnloadTimer.Enabled = False
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            Else
                ' The list takes the exact bounds of the log, so the two swap places in the
                ' dialog.
                lv1.Left = txt1.Left
                lv1.Top = txt1.Top
                lv1.Width = txt1.Width
                lv1.Height = txt1.Height
                lv1.Visible = True
                txt1.TabStop = False
                lv1.BringToFront()
                cmdPrint.Text = LG(373)   'Druck 
                cmdPrint.Width = pb1(0).Width + 12
                cmdPrint.Visible = True
                cmdPrint.BringToFront()
                cmdPrint.Focus()
            End If
        Else
            'Userprogramm:
            'If User wants to cancel execution of Handheld Command Prog
            If CancelRequest Then GoTo cmdEsc_Click_Exit
            AddToText(LG(374), COL_ROT)   'Diese Transaktion wird abgebrochen
            DOMCOM1.DC_CancelRequest = True
            'Userprogramm:
            CancelRequest = True
            MousePointer = 11 'vbHourglass
        End If
cmdEsc_Click_Exit:
        ' DialogResult None keeps the form open after the button, which may carry a dialog result
        ' of its own.
        Me.DialogResult = System.Windows.Forms.DialogResult.None
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim fhdl, lvtitle As String

        ' The temporary file name is prefixed with TS_SESSION_ID.
        fhdl = TS_SESSION_ID & "handheld.$$$"
        els5F.mDomCom_Handheld.Visible = True
        lvtitle = Format2(Text, LG(376)) 'Drucke 
        Call Print_ListView_lv(Me, lv1, LG(375), lvtitle, fhdl, False) 'Stock report for 
    End Sub

    Private Sub handheldF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim ikey As System.Windows.Forms.Keys
        ' KeyData \ &H10000 moves Shift, Control and Alt into bits 1, 2 and 4. For example,
        ' Ctrl+F1 gives 2, so the help opens only when no modifier is held.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ikey = eventArgs.KeyCode

        If (Shift And 7) = 0 Then
            Select Case ikey
                Case System.Windows.Forms.Keys.F1 : els5F.ShowHelpContextID(6110)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns at once if the run already finished or is under way (non-zero cursor). A Tag of
    ''' "done" jumps straight to the result view. Otherwise Tag holds the handheld number, and
    ''' xdevice(1) from Get_TaggedDevices becomes hdev. A lookup error or an unknown handheld closes
    ''' via the timer.
    ''' </summary>
    Private Sub handheldF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim msg As String
        Dim HD_Entries, CmdCount As Integer
        Dim KeyDel, DevDel, Refresh_pb1, KeyErr As Boolean

        If UpdateDone Or MousePointer <> 0 Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If
        If CStr(Me.Tag) = "done" Then
            UpdateDone = True
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            cmdEsc_Click(cmdEsc, New System.EventArgs())
            Exit Sub
        End If

        MousePointer = 13 'vbAppStarting
        Me.Refresh()
        HandheldNr = valI(CStr(Me.Tag))
        xwhere1 = using1I(xwhere_1, HandheldNr)
        HD_Entries = 1
        Get_TaggedDevices(CStr(Me.Tag), HD_Entries, KeyDel, DevDel, KeyErr, False)
        If KeyErr Then
            StartUnloadTimer()
            Exit Sub
        End If
        If HD_Entries = 0 Then
            msg = LG(169) & ": " & HandheldNr 'Lesereinheit
            MsgBoxDbg(using1S(LG(377), msg), vbExclamation, "")
            StartUnloadTimer()
            Exit Sub
        End If

        hdev = New Dev
        hdev.Initialize()
        hdev = xdevice(1)
        lv1.Clear(False)
        ' The bar's maximum is the number of commands queued at the start.
        pb1(0).Maximum = Get_HandheldCmdCount(HandheldNr, KeyErr)
        If KeyErr Then
            StartUnloadTimer()
            Exit Sub
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Do
            If Not Execute_HandheldCmd(Refresh_pb1) Then Exit Do
            If Refresh_pb1 Then
                CmdCount = Get_HandheldCmdCount(HandheldNr, KeyErr)
                ' Example: with Maximum 10 and 4 rows left after a group delete, Value becomes 6.
                ' MaxI keeps it at 0 when more rows are queued than at the start.
                pb1(0).Value = MaxI(pb1(0).Maximum - CmdCount, 0)
            ElseIf pb1(0).Value < pb1(0).Maximum Then
                pb1(0).Value = pb1(0).Value + 1
            End If
            Application.DoEvents()
        Loop Until CancelRequest

        ' Only a complete run queues the YY online command for the handheld and clears the
        ' programming flag of all its assigned devices.
        If Not (CancelRequest Or DC_Error) Then
            Send_OnlineCmd("YY", 0, 0, CStr(HandheldNr), True, 0, False)
            Clear_ProgFlag(using2S("select DeviceNr from # where HandheldNr=#", "quadalin.Device_Zuordnung", CStr(HandheldNr)), True)
            AddToText(LG(378), COL_SCHWARZ)
        End If
        UpdateDone = True
        MousePointer = 0 'vbDefault
        cmdEsc.Text = LG(379)
    End Sub

    ''' <summary>
    ''' Runs the load handler directly. The handheldF_loaded flag keeps its setup to one pass even
    ''' if the Load event follows.
    ''' </summary>
    Public Sub LoadForm()
        handheldF_Load(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' The column order set here defines the sub item indexes used by Add_lv1, including the
    ''' optional client column.
    ''' </summary>
    Private Sub handheldF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If Not els5.handheldF_loaded Then
            els5.handheldF_loaded = True

            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            CenterToParent()
            If Left < 50 Or Top < 50 Then CenterForm(Me, Nothing)
            cmdEsc.Text = LG(10)  'Abbrechen

            With lv1
                .ColumnHeaders.Add(LG(255), 134) 'Name
                .ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center) 'Lesereinheit
                ' The reader column is at least 80 wide, or 7 per character of LeserNrLen; for
                ' example, 15 characters gives 105.
                .ColumnHeaders.Add(leser, MaxI(80, (LeserNrLen * 7)), HorizontalAlignment.Center) 'Text7

                If MANDANTEN_VERSION Then .ColumnHeaders.Add(LG(291), 40, HorizontalAlignment.Center) 'Mndt

                .ColumnHeaders.Add(LG(380), 71, HorizontalAlignment.Center) 'Zuordnung
                .ColumnHeaders.Add(LG(334), 71, HorizontalAlignment.Center) 'Zeitzonen
                .ColumnHeaders.Add(LG(335), 71, HorizontalAlignment.Center) 'Feiertage

                .FitColumnWidth0(0, 134)
                .Sorting = SortOrder.Ascending
                .SortKey = 0
            End With
            '
            lv1.SmallIcons = imgTreeIcons


            '
            '   --- Global Constants
            '
            CancelRequest = False
            DC_Error = False 'No Dom Comm error
            UpdateDone = False

        End If
    End Sub

    Private Sub handheldF_FormClosing(eventSender As Object, eventArgs As FormClosingEventArgs) Handles MyBase.FormClosing
        ' A close by the user before programming finished is turned into a cancel request and
        ' vetoed, so the loop in Shown can stop cleanly first.
        If UnloadMode = 0 Then
            'User hat Kontrollbox angekickt -> Dokument darf noch nicht
            'nicht freigegeben werden.
            '
            If Not UpdateDone Then 'Handheld not programed yet
                'If User wants to cancel execution of Handheld Command Prog
                cmdEsc_Click(cmdEsc, New System.EventArgs()) 'cancel_handel
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If
        If UnloadMode = 0 Then
            'Userprogramm: verschiebe Entladen des Dokuments in einen
            'unkritischen Zeitpunkt (ActivateEvent)
            StartUnloadTimer()
        End If
    End Sub

    Private Sub handheldF_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets the next LoadForm or Load run the setup again.
        els5.handheldF_loaded = False
    End Sub

    Private Sub lv1_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv1.xStartFind
        Find_lv(Me, f1, lv1, FindNext)
        ' Tells the list that f1 is now loaded after Find_lv.
        findlvF_loaded = True
    End Sub

    Private Sub UnloadTimer_Tick(sender As Object, e As EventArgs) Handles UnloadTimer.Tick
        ' The timer is disabled before Unload so each StartUnloadTimer leads to exactly one
        ' Unload.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
