' Edits the area-control setup of one line: up to four areas, each with a description, in and out
' readers, three alarms with optional time zones, a stay duration and a person-count trigger. Load
' logs in, reads the line's devices into xDevice, makes sure the alarm event rows exist, then
' ReadAreaInOutDevices parses the line INI file into the AreaCtrl_ arrays and into each device's
' ausgZeit slot per area. Choosing an area in cbArea sorts the devices into lv1 (in), lv2 (out)
' and lv3 (free) by that slot and fills the controls, keeping each value in the control's Tag so
' the checkbox and option handlers can restore it. OK and Delete write changed keys back to the
' INI, remove database rows of readers that left the area, re-read the file and journal the
' change. xMousePointer doubles as a busy flag that blocks the buttons and closing while a save or
' delete runs.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class areaconfigF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Small-icon indexes chosen per device type in cbArea_SelectedIndexChanged; type "11" uses the
	''' literal 2, which equals ICON_KNAUFZYL.
	''' </summary>
	Private Const ICON_KNAUFZYL As Integer = 2
	Private Const ICON_STG_MFS As Integer = 3
	Private Const ICON_LESE_EINHEIT As Integer = 4
	Private Const ICON_STG_OEM As Integer = 5
	Private Const ICON_STG_BUT As Integer = 6
	Private Const ICON_PTG_RDR As Integer = 7
	Private Const ICON_STG_ACM As Integer = 8
	Private Const ICON_ZYL_PRO As Integer = 9
	Private Const ICON_BSL_PRO As Integer = 10
	Private Const ICON_UNDEF As Integer = 11
	Private Const ICON_STOP As Integer = 12
	Private Const ICON_ZYL_PRO_47 As Integer = 13
	Private Const ELS5_LINE_TITLE As String = "ELS5 LINE"

	Private f1 As findlvF
	Private f2 As findlvF
	Private f3 As findlvF

    ''' <summary>
    ''' Backing value of xMousePointer; any value above 0 is treated as busy by the click handlers
    ''' and by FormClosing.
    ''' </summary>
    Private FrmMousePtr As Integer
	''' <summary>
	''' Set once a save or delete has changed the INI; FormClosing then tells the operator about the
	''' running line window, if one is found.
	''' </summary>
	Private StopStartLineInfo As Boolean

    ''' <summary>
    ''' Setting the value also switches the cursor: 0 gives the default cursor, 11 the wait cursor
    ''' and 13 the app-starting cursor; any other value raises error 5, so callers must use only
    ''' these three codes.
    ''' </summary>
    Private Property xMousePointer() As Integer
        Get
            xMousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
	
    ''' <summary>
    ''' Reads MandantNr of the current line (xLineNr) from quadalin.Lines and converts it with valI;
    ''' DbError is passed on by reference so the caller can tell a failed read from a real value.
    ''' </summary>
    Private Function Get_LineMndt(ByRef DbError As Boolean) As Integer
        Dim r As Integer
        Dim fields As String = "MandantNr"
        Dim where_clause As String = "where LineNr=" & xLineNr
        r = valI(Get_Field("quadalin.Lines", fields, where_clause, DbError))
        Return r
    End Function

    ''' <summary>
    ''' Writes a "U" journal entry for the area: the area label from lg(198) with the number, the
    ''' area description, the operator bediener and the line's MandantNr. It returns False without
    ''' writing if the MandantNr read fails. cmdOk_Click calls it after ReadAreaInOutDevices, so the
    ''' description journaled is the newly saved one.
    ''' </summary>
    Private Function Journalize_AreaChange(ByVal xarea As Integer) As Boolean
        Dim BERE As String
        Dim UNR As String
        Dim x As Integer
        Dim dberror As Boolean
        BERE = AreaCtrl_AreaDesc(xarea)

        x = Get_LineMndt(dberror)
        If dberror Then Exit Function

        UNR = lg(198) & ": " & xarea
        Journalize_AreaChange = Write_Journal("U", UNR, BERE, bediener, x, False)
    End Function
    ''' <summary>
    ''' Same as Journalize_AreaChange but with type "D". DeleteArea calls it before the INI is
    ''' re-read, so AreaCtrl_AreaDesc still holds the description of the area being deleted; a False
    ''' result makes DeleteArea roll back.
    ''' </summary>
    Private Function Journalize_AreaDelete(ByVal xarea As Integer) As Boolean
        Dim BERE As String
        Dim UNR As String
        Dim x As Integer
        Dim dberror As Boolean
        BERE = AreaCtrl_AreaDesc(xarea)

        x = Get_LineMndt(dberror)
        If dberror Then Exit Function

        UNR = lg(198) & ": " & xarea
        Journalize_AreaDelete = Write_Journal("D", UNR, BERE, bediener, x, False)
    End Function


    ''' <summary>
    ''' True when a top-level window titled with the prefix plus this line's number is found by
    ''' FindWindowByEnum.
    ''' </summary>
    Private Function LineXActive() As Boolean
		Dim Win_Handle As Integer
		LineXActive = FindWindowByEnum(ELS5_LINE_TITLE & xLineNr, Win_Handle, False)
	End Function
	
	''' <summary>
	''' Inserts event numbers 227 to 231 into quadalin.Ereignis_Nummern, one statement each, passing
	''' IGNORE_PRIMARYKEY_ERROR for every insert so rows already present do not end the chain when
	''' the form is opened again. The inserts are nested: the first one that fails stops the rest
	''' and the function returns False, which makes Load close the form.
	''' </summary>
	Private Function InsertNewAlarmEvents() As Boolean
		Dim table, fields, values As String
		Dim DbError As Boolean
		
		table = "quadalin.Ereignis_Nummern"
		
		' No column list is given, so each values text must list its fields in the table's own
		' column order: number, nine texts, two numbers, a timestamp and a code.
		fields = "insert into " & table & " values("
		
		values = "227,'Doppelter Zutritt','Double access','Dubbel ingaan','Double accès',"
		values = values & "'Double access','Double access','Double access','Double access',"
		' now(*) is evaluated by the database at insert time, not by this program.
		values = values & "3,2,now(*),'DOM')"
		
		If SQL_ExecInsertStatement(table, "", fields & values, IGNORE_PRIMARYKEY_ERROR, DbError, "", -1, True) Then
			values = "228,'Doppelter Austritt','Double exit','Dubbel uitgaan','Double départ',"
			values = values & "'Double exit','Double exit','Double exit','Double exit',"
			values = values & "3,2,now(*),'DOM')"
			If SQL_ExecInsertStatement(table, "", fields & values, IGNORE_PRIMARYKEY_ERROR, DbError, "", -1, True) Then
				values = "229,'Aufenthaltsdauer überschritten','Duration of stay exceeded','Tijdsduur verblijf overschreden','Durée du séjour est excéder',"
				values = values & "'Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded',"
				values = values & "3,2,now(*),'DOM')"
				If SQL_ExecInsertStatement(table, "", fields & values, IGNORE_PRIMARYKEY_ERROR, DbError, "", -1, True) Then
					values = "230,'Trigger(+): Personenanzahl','Trigger(+): Number of persons','Trigger(+): Personen','Trigger(+): Personnes',"
					values = values & "'Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons',"
					values = values & "3,2,now(*),'DOM')"
					If SQL_ExecInsertStatement(table, "", fields & values, IGNORE_PRIMARYKEY_ERROR, DbError, "", -1, True) Then
						values = "231,'Trigger(--): Personenanzahl','Trigger(--): Number of persons','Trigger(--): Personen','Trigger(--): Personnes',"
						values = values & "'Trigger(--): Number of persons','Trigger(--): Number of persons','Trigger(--): Number of persons','Trigger(--): Number of persons',"
						values = values & "3,2,now(*),'DOM')"
						If SQL_ExecInsertStatement(table, "", fields & values, IGNORE_PRIMARYKEY_ERROR, DbError, "", -1, True) Then
							InsertNewAlarmEvents = True
						End If
					End If
				End If
			End If
		End If
	End Function
	
    ''' <summary>
    ''' Deletes the Stamm_OtherData rows whose STOD_I1 is this area and whose STOD_C1 is one of the
    ''' area's readers, then journals the deletion. It commits only when both the delete and the
    ''' journal succeed; if the journal fails it rolls back and returns False, and if the delete
    ''' fails it returns False without either call. The reader list is "''" for an area without
    ''' readers once ReadAreaInOutDevices has passed that area, which keeps the IN clause valid.
    ''' </summary>
    Private Function DeleteArea(ByVal xarea As Integer) As Boolean
        Dim x_select As String
        Dim DbError As Boolean
        x_select = "delete from quadalin.Stamm_OtherData"
        x_select = x_select & " where (STOD_I1=" & xarea & ")"
        x_select = x_select & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
        If SQL_ExecDeleteStatement("quadalin.Stamm_OtherData", "", x_select, IGNORE_ROWNOTFOUND, DbError, "", -1, False) Then
            If Not Journalize_AreaDelete(xarea) Then
                Rollback()
            Else
                DeleteArea = Commit()
            End If
        End If
    End Function
	
	''' <summary>
	''' Turns a comma-separated list into the text used inside an SQL IN (...) clause: each item has
	''' its single quotes doubled and is passed through AddHk, and the items are joined again with
	''' commas. An empty input returns "''" so the clause never becomes IN ().
	''' </summary>
	Private Function AddListHK(ByVal sx As String) As String
		Dim tmp As String
		Dim sL() As String
		tmp = ""
		If sx = "" Then
			AddListHK = "''"
			Exit Function
		End If
		
		sL = Split(sx, ",", -1, CompareMethod.Text)
        Dim n As Integer
        For n = 0 To UBound(sL)
            If n = 0 Then
                tmp = AddHk(Replace(sL(0), "'", "''"))
            Else
                tmp = tmp & "," & AddHk(Replace(sL(n), "'", "''"))
            End If
        Next
		
		AddListHK = tmp
	End Function
	
	''' <summary>
	''' Removes the Stamm_OtherData rows of readers that were in the area's old list but are not in
	''' the new one; for old "10001,10002" and new "10002" only rows for 10001 match. An empty old
	''' list means nothing to remove and returns True; an empty new list returns False without
	''' deleting. The commit runs only after a successful delete.
	''' </summary>
	Private Function DeleteAreaDeviceList(ByVal xarea As Integer, ByVal InListBefore As String, ByVal InListNow As String) As Boolean
        Dim x_select, SL_eAkt, SL_NACH As String
		Dim DbError As Boolean
		
		If InListBefore = "" Then
			DeleteAreaDeviceList = True
			Exit Function
		End If
		
		If InListNow = "" Then Exit Function
		
		x_select = "delete from quadalin.Stamm_OtherData"
		SL_eAkt = AddListHK(InListBefore)
		SL_NACH = AddListHK(InListNow)
		x_select = x_select & " where (STOD_I1=" & xarea & ")"
        x_select = x_select & " and (STOD_C1 in (" & SL_eAkt & "))"
		x_select = x_select & " and not (STOD_C1 in (" & SL_NACH & "))"
		If SQL_ExecDeleteStatement("quadalin.Stamm_OtherData", "", x_select, IGNORE_ROWNOTFOUND, DbError, "", -1, False) Then
            DeleteAreaDeviceList = Commit()
        End If
	End Function
	
    ''' <summary>
    ''' Sets STOD_I2 to the new minute value for this area's reader rows, but only on rows whose
    ''' STOD_I2 is above 0, so rows holding 0 or a negative value keep it. Nothing runs while the
    ''' area's reader list is an empty string.
    ''' </summary>
    Private Sub UpdateMinuten(ByVal xarea As Integer, ByVal Minuten As Integer)
        Dim x_select As String
        Dim DbError As Boolean

        If AreaCtrl_ReaderList(xarea) <> "" Then

            x_select = "update quadalin.Stamm_OtherData set STOD_I2=" & Minuten
            x_select = x_select & " where (STOD_I1=" & xarea & ") and (STOD_I2 >0)"
            x_select = x_select & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
            SQL_ExecUpdateStatement("quadalin.Stamm_OtherData", "", x_select, IGNORE_ROWNOTFOUND, DbError, "", -1, True)
        End If
    End Sub
	
	''' <summary>
	''' Rebuilds all area state from the INI. Everything is cleared first, so an area or device that
	''' disappears from the file falls back to defaults. Per device and area, ausgZeit ends up as
	''' the stay in minutes or -2 for an in reader, -1 for an out reader and 0 for a device not in
	''' that area; cbArea_SelectedIndexChanged sorts the lists by exactly these values.
	''' </summary>
	Private Sub ReadAreaInOutDevices()
        Dim DsNr_List() As String
        Dim xs, sValue, xSection, xKey As String
		Dim n, i, dn, aus_z, j As Integer
		
		Dim DeviceFound As Boolean
		' cbArea must already hold four items (added in Load); their texts are reset to "1 : "
		' through "4 : " and get the description appended further down.
		For j = 0 To 3
            VB6.SetItemString(cbArea, j, CStr(j + 1) & " : ")
        Next
		txtXXDesc.Text = ""
		txtDesc.Text = ""
		AreaCtrl_AreaCount = 0
        Array.Clear(AreaCtrl_AreaDesc, 0, AreaCtrl_AreaDesc.Length)
        Array.Clear(AreaCtrl_Minutes, 0, AreaCtrl_Minutes.Length)
        Array.Clear(AreaCtrl_TriggerMode, 0, AreaCtrl_TriggerMode.Length)
        Array.Clear(AreaCtrl_TriggerPersons, 0, AreaCtrl_TriggerPersons.Length)
        Array.Clear(AreaCtrl_DoubleAccess, 0, AreaCtrl_DoubleAccess.Length)
        Array.Clear(AreaCtrl_TimeOver, 0, AreaCtrl_TimeOver.Length)
        Array.Clear(AreaCtrl_IfTriggered, 0, AreaCtrl_IfTriggered.Length)
        Array.Clear(AreaCtrl_DoubleAccessTZone, 0, AreaCtrl_DoubleAccessTZone.Length)
        Array.Clear(AreaCtrl_TimeOverTZone, 0, AreaCtrl_TimeOverTZone.Length)
        Array.Clear(AreaCtrl_IfTriggeredTZone, 0, AreaCtrl_IfTriggeredTZone.Length)
        Array.Clear(AreaCtrl_ReaderList, 0, AreaCtrl_ReaderList.Length)
        ' Clearing every device's slots first is what moves a device removed from the INI back to
        ' the free list.
        For dn = 1 To ActiveDevices
            Array.Clear(xDevice(dn).ausgZeit, 0, xDevice(dn).ausgZeit.Length)
        Next
		' Without devices, or further down without a main description, the method returns before
		' the area loop, so no reader list gets the "''" placeholder.
		If ActiveDevices = 0 Then Exit Sub
		
		xSection = "AREA_XX"
		xKey = "AreaControlMainDescription"
		' The main description in section AREA_XX is required; if it is missing, no area is read
		' at all.
		sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
		If sValue <> "" Then
            xs = CheckSql(sValue)
            txtXXDesc.Text = xs
        Else
            Exit Sub
		End If
		
		For i = 1 To 4
			
			' Built with the same str0 call as in cmdOk_Click and cmdDel_Click, so all three
			' address the same section.
			xSection = "AREA_" & str0(i, 2)
			DeviceFound = False
			
			xKey = "AreaDescription"
			sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
			' An empty description, or "+++" as written by cmdDel_Click, skips the area and leaves
			' all of its values cleared.
			If sValue = "" Then
				GoTo next_i
			ElseIf sValue = "+++" Then 
				GoTo next_i
			End If
			
			xs = CheckSql(sValue)
			AreaCtrl_AreaDesc(i) = xs
			VB6.SetItemString(cbArea, i - 1, CStr(i) & " : " & xs)
			
			xKey = "AlarmDoubleAccess"
			sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
            ' Only the exact text "1" turns an alarm on; cmdOk_Click writes the checkbox state as
            ' CStr(CheckState), which gives "1" for checked.
            AreaCtrl_DoubleAccess(i) = (sValue = "1")
			
			xKey = "AlarmTimeOver"
			sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
            AreaCtrl_TimeOver(i) = (sValue = "1")

            xKey = "AlarmIfTriggered"
            sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
            AreaCtrl_IfTriggered(i) = (sValue = "1")

            xKey = "AlarmDoubleAccessTZone"
			sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
			' Time-zone values are signed: the absolute value is the time-zone number and a
			' negative value means the inverted zone, as shown by chkTZInvers.
			AreaCtrl_DoubleAccessTZone(i) = valI(sValue)

            xKey = "AlarmTimeOverTZone"
			sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
			AreaCtrl_TimeOverTZone(i) = valI(sValue)

            xKey = "AlarmIfTriggeredTZone"
            sValue = SearchIniString(LINE_Inifile, xSection, xKey, "")
            AreaCtrl_IfTriggeredTZone(i) = valI(sValue)

            ' TimeDuration holds hhmm digits, or -2 for never leaving; text that is not numeric or
            ' longer than four characters leaves aus_z at 0, so the area's in readers get 0 and
            ' show in the free list.
            xKey = "TimeDuration"
			xs = SearchIniString(LINE_Inifile, xSection, xKey, "")
			aus_z = 0
			If xs <> "" Then
                If IsNumeric(xs) And Len(xs) <= 4 Then
                    n = valI(xs)

                    If n = -2 Then
                        'Never leave.
                        AreaCtrl_Minutes(i) = 0
                        aus_z = -2
                    Else
                        ' Out-of-range values are clamped to 1..2000 and padded to four digits,
                        ' then split into hours and minutes: 130 becomes "0130", 1*60+30 = 90
                        ' minutes; 2000 gives 1200; 75 gives "0075" = 75 minutes, as the minute
                        ' part is not limited to 59. The 0 written by cmdDel_Click is clamped to 1
                        ' minute.
                        If n < 1 Then
                            n = 1
                        ElseIf n > 2000 Then 
                            n = 2000
                        End If
                        sValue = str0(n, 4)
                        n = valI(Mid(sValue, 1, 2))
                        aus_z = valI(Mid(sValue, 3, 2))
                        aus_z = aus_z + (n * 60)
                        AreaCtrl_Minutes(i) = aus_z
                    End If
                End If
            End If
			
			xKey = "TriggerPersons"
			xs = SearchIniString(LINE_Inifile, xSection, xKey, "")
            ' An empty value counts as -1. "<n" gives mode 1, ">n" mode 2 and a plain number mode
            ' 0; mode 0 with -1 is shown as an empty count box.
            If xs = "" Then xs = "-1"
            If Microsoft.VisualBasic.Left(xs, 1) = "<" Then
                AreaCtrl_TriggerMode(i) = 1
                AreaCtrl_TriggerPersons(i) = valI(Mid(xs, 2))
            ElseIf Microsoft.VisualBasic.Left(xs, 1) = ">" Then
                AreaCtrl_TriggerMode(i) = 2
                AreaCtrl_TriggerPersons(i) = valI(Mid(xs, 2))
            Else
                AreaCtrl_TriggerMode(i) = 0
                AreaCtrl_TriggerPersons(i) = valI(xs)
            End If
			
			' Only items that are numeric and exactly five characters long are used, and only if a
			' loaded device has that number; the first such device gets the area's minutes and is
			' added to the reader list.
			xKey = "InDeviceID"
			xs = SearchIniString(LINE_Inifile, xSection, xKey, "")
			If xs <> "" Then
                DsNr_List = Split(xs, ",", -1, CompareMethod.Text)
                For n = 0 To UBound(DsNr_List)
                    If IsNumeric(DsNr_List(n)) Then
                        If Len(DsNr_List(n)) = 5 Then
                            For dn = 1 To ActiveDevices
                                If xDevice(dn).DeviceNr = valI(DsNr_List(n)) Then
                                    xDevice(dn).ausgZeit(i) = aus_z
                                    AreaCtrl_ReaderList(i) = AddByComma1(AreaCtrl_ReaderList(i), AddHk(xDevice(dn).DeviceNr))
                                    DeviceFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            End If
			
			' Out readers are handled after in readers, so a device listed in both ends up with -1
			' and shows in the out list.
			xKey = "OutDeviceID"
			xs = SearchIniString(LINE_Inifile, xSection, xKey, "")
			If xs <> "" Then

                DsNr_List = Split(xs, ",", -1, CompareMethod.Text)

                For n = 0 To UBound(DsNr_List)
                    If IsNumeric(DsNr_List(n)) Then
                        If Len(DsNr_List(n)) = 5 Then
                            For dn = 1 To ActiveDevices
                                If xDevice(dn).DeviceNr = valI(DsNr_List(n)) Then
                                    xDevice(dn).ausgZeit(i) = -1
                                    AreaCtrl_ReaderList(i) = AddByComma1(AreaCtrl_ReaderList(i), AddHk(xDevice(dn).DeviceNr))
                                    DeviceFound = True
                                    Exit For
                                End If
                            Next
                        End If

                    End If

                Next

            End If
			
            ' Because areas run from 1 to 4, this ends as the highest area number that has at
            ' least one matched device.
            If DeviceFound Then
                AreaCtrl_AreaCount = i
            End If
			
next_i: 
			
            ' Skipped areas also land here, so every area from 1 to 4 leaves the loop with a
            ' non-empty reader list for the IN clauses.
            If AreaCtrl_ReaderList(i) = "" Then
                AreaCtrl_ReaderList(i) = "''"
            End If
			
		Next 
	End Sub
	
	
	
	''' <summary>
	''' Loads the devices of the current line whose type is in the listed codes into xDevice, using
	''' 1-based rows and fields of DeviceFieldsArray. No rows returns True and leaves xDevice and
	''' ActiveDevices untouched. A failed read returns False, which closes the form in Load. For
	''' type "42" the displayed type is read from the device's other data (key 300, "DeviceTyp");
	''' every other device uses its own type. DeviceTyp2 drives the icon choice.
	''' </summary>
	Private Function ReadDevices() As Boolean
		Dim where_clause As String
		Dim AnzF, AnzR, n As Integer
		Dim DbError As Boolean
        Dim DeviceFieldsArray(,) As String
		
		Dim DeviceTable As String = "quadalin.VDevices"
		Dim DeviceFields As String = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung"
		where_clause = using2S("where LineNr=# and DeviceTyp in (#)", xLineNr, "'11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','6E','71'")
		
		Const order As String = ""
		
		AnzR = Get_Count(DeviceTable, where_clause, 0, DbError)
		
		If AnzR = 0 Then
			ReadDevices = True
            Exit Function
        End If
		
		AnzF = 8
		' ReDim allocates indexes 0..AnzR and 0..AnzF; row 0 and field 0 are never used.
		ReDim DeviceFieldsArray(AnzR, AnzF)
		
		' The row count is tested again after the read, so an empty result is also treated as
		' success with no devices.
		If Not ReadXRowsXFields(DeviceTable, DeviceFields, where_clause, order, AnzF, AnzR, DeviceFieldsArray, IGNORE_ROWNOTFOUND, False, AnzR, DbError, 0) Then
			DeviceFieldsArray = Nothing
			Exit Function
		ElseIf AnzR = 0 Then 
			DeviceFieldsArray = Nothing
			ReadDevices = True
			Exit Function
		End If
		
		' Element 0 stays unused; Initialize runs on each element before any of its fields are
		' set.
		ReDim xDevice(AnzR)
        Dim sResult As String

        For n = 1 To AnzR
            xDevice(n).Initialize()
            xDevice(n).DeviceNr = valI(DeviceFieldsArray(n, 1))
            xDevice(n).DeviceTyp1.Value = str0S(DeviceFieldsArray(n, 2), 2)
            xDevice(n).DeviceTypDesc = DeviceFieldsArray(n, 3)
            xDevice(n).DeviceSNr.Value = str0S(DeviceFieldsArray(n, 4), 8)
            xDevice(n).LeserNr = DeviceFieldsArray(n, 5)
            xDevice(n).IP_Adresse = DeviceFieldsArray(n, 6)
            xDevice(n).Port = DeviceFieldsArray(n, 7)
            xDevice(n).DeviceDesc = DeviceFieldsArray(n, 8)
            
            If (xDevice(n).DeviceTyp1.Value = "42") Then
                sResult = ""
                ' A failed lookup returns False before ActiveDevices is updated.
                If Not Get_DeviceOtherData(xDevice(n).DeviceNr, 300, "DeviceTyp", sResult) Then
                    Exit Function
                End If
            Else
                sResult = xDevice(n).DeviceTyp1.Value
            End If

            xDevice(n).DeviceTyp2.Value = sResult
        Next

        DeviceFieldsArray = Nothing
        ActiveDevices = AnzR
		ReadDevices = True
	End Function
	
	''' <summary>
	''' Moves every selected item of lvSrc to lvDst with its key, text, icon and device-number
	''' subitem. Each pass takes the first selected item and removes it from the source, which
	''' shrinks the selection until the loop ends. The copy is selected, so the target list's click
	''' handler enables its move buttons. On an error a message is shown and execution resumes with
	''' the next statement.
	''' </summary>
	Private Sub MoveSelListItems(ByVal lvSrc As galrarel.ctrl_lv, ByVal lvDst As galrarel.ctrl_lv)
        Dim lvSrcItem, x As System.Windows.Forms.ListViewItem
        Dim msg As String

        On Error GoTo Err_Hndl


        Do While lvSrc.SelectedItems.Count > 0

            lvSrcItem = lvSrc.SelectedItems.Item(0)

            x = lvDst.ListItems.Add(lvSrcItem.Name, lvSrcItem.Text, lvSrcItem.ImageIndex)

            ' Subitem 1 carries the device number, which cmdOk_Click reads back to build
            ' InDeviceID and OutDeviceID, so it must always be copied.
            If x.SubItems.Count > 1 Then
                x.SubItems(1).Text = lvSrcItem.SubItems(1).Text
            Else
                x.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, lvSrcItem.SubItems(1).Text))
            End If

            If Not x.Selected Then x.Selected = True
            lvSrc.ListItems.RemoveAt(lvSrcItem.Index)
        Loop

        Exit Sub
Err_Hndl: 
        msg = "Function: " & Me.Name & ".MoveSelListItems()" & vbCrLf
        msg = msg & lg(145) & ": " & Err.Number & vbCrLf & Err.Description
        MsgBox(msg, MsgBoxStyle.Exclamation)
        Resume Next
    End Sub

	''' <summary>
	''' Shows area SelectedIndex+1 (1..4). Each device goes to lv2 when its slot is -1, to lv3 when
	''' it is 0 and to lv1 otherwise (minutes or -2), keyed "DSNR-" plus its number. Each value is
	''' put into the control's Tag first and then copied into the control, so the alarm and option
	''' handlers can later restore it from the Tag.
	''' </summary>
	Private Sub cbArea_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbArea.SelectedIndexChanged
		Dim xarea, i, ok As Integer
		Dim j As Short
        Dim s0, DeviceTypNr As String
        Dim li As System.Windows.Forms.ListViewItem
		
		
		xarea = cbArea.SelectedIndex + 1
		
		For j = 0 To 3
			cmdDevZuo(j).Enabled = False
		Next 
		
		txtDesc.Text = AreaCtrl_AreaDesc(xarea)
		
		lv1.Clear(False)
		lv2.Clear(False)
		lv3.Clear(False)
		
		For ok = 1 To ActiveDevices
            DeviceTypNr = xDevice(ok).DeviceTyp2.Value
            ' The icon follows DeviceTyp2, so a type-"42" device is shown by the type read from
            ' its other data.
            Select Case DeviceTypNr
                Case "11"
                    i = 2
                Case "12"
                    i = ICON_STG_MFS
                Case "13"
                    i = ICON_LESE_EINHEIT
                Case "15"
                    i = ICON_STG_OEM
                Case "16"
                    i = ICON_STG_BUT
                Case "18"
                    i = ICON_PTG_RDR
                Case "22"
                    i = ICON_BSL_PRO
                Case "47", "48"
                    i = ICON_ZYL_PRO_47
                Case "26", "2E", "2F", "62"
                    i = ICON_STG_ACM
                Case "28"
                    i = ICON_BSL_PRO
                Case "32", "34", "36", "3C", "3E", "3F"
                    i = ICON_STG_ACM
                Case "4B", "4F", "50", "53", "58", "5C"
                    i = ICON_ZYL_PRO
                Case "71"
                    i = ICON_UNDEF
                Case Else
                    i = ICON_UNDEF
            End Select
			
            s0 = "DSNR-" & xDevice(ok).DeviceNr
            li = Nothing

			If xDevice(ok).ausgZeit(xarea) = -1 Then
				li = lv2.ListItems.Add(s0, xDevice(ok).DeviceDesc, i)
				If li.SubItems.Count > 1 Then
                    li.SubItems(1).Text = xDevice(ok).DeviceNr
                Else
                    li.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, xDevice(ok).DeviceNr))
                End If
			ElseIf xDevice(ok).ausgZeit(xarea) = 0 Then 
				li = lv3.ListItems.Add(s0, xDevice(ok).DeviceDesc, i)
				If li.SubItems.Count > 1 Then
                    li.SubItems(1).Text = xDevice(ok).DeviceNr
                Else
                    li.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, xDevice(ok).DeviceNr))
                End If
			Else
				li = lv1.ListItems.Add(s0, xDevice(ok).DeviceDesc, i)
				If li.SubItems.Count > 1 Then
                    li.SubItems(1).Text = xDevice(ok).DeviceNr
                Else
                    li.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, xDevice(ok).DeviceNr))
                End If
			End If
			If Not li Is Nothing Then
                If li.Index = 1 Then
                    li.Selected = False
                End If
            End If

        Next

        ' An area with no description and 0 minutes gets defaults: only the time-over alarm on, no
        ' time zones, 00:00, no count and the timed option.
        If txtDesc.Text = "" And AreaCtrl_Minutes(xarea) = 0 Then
            chkAlarmDoubleAccess.Tag = "0"
            chkAlarmTimeOver.Tag = "1"
            chkAlarmIfTriggered.Tag = "0"
            For i = 0 To 2
                txtTZone(i).Tag = ""
                chkTZInvers(i).Tag = "0"
            Next
            txtTime.Tag = "00:00"
            txtCount.Tag = ""
            For i = 0 To 2
                txtTZone(i).Text = CStr(txtTZone(i).Tag)
                chkTZInvers(i).CheckState = CCheckBoxState(valI(CStr(chkTZInvers(i).Tag)))
            Next
            txtTime.Text = CStr(txtTime.Tag)
            txtCount.Text = CStr(txtCount.Tag)
            chkAlarmDoubleAccess.CheckState = CCheckBoxState(valI(CStr(chkAlarmDoubleAccess.Tag)))
            chkAlarmTimeOver.CheckState = CCheckBoxState(valI(CStr(chkAlarmTimeOver.Tag)))
            chkAlarmIfTriggered.CheckState = CCheckBoxState(valI(CStr(chkAlarmIfTriggered.Tag)))
            ' Setting Checked to the value it already has raises no CheckedChanged, so the handler
            ' is called directly in that case; either way it runs once.
            If optTime(1).Checked Then
                optTime_CheckedChanged(optTime(1), New System.EventArgs())
            Else
                optTime(1).Checked = True
            End If
        Else
            ' The minutes are formatted with hhmm60 for the time box; cmdOk_Click later removes
            ' the first colon and checks the digits as hhmm.
            txtTime.Tag = hhmm60(AreaCtrl_Minutes(xarea))
            If AreaCtrl_TriggerMode(xarea) = 1 Then
                txtCount.Tag = "<" & AreaCtrl_TriggerPersons(xarea)
            ElseIf AreaCtrl_TriggerMode(xarea) = 2 Then
                txtCount.Tag = ">" & AreaCtrl_TriggerPersons(xarea)
            ElseIf AreaCtrl_TriggerPersons(xarea) = -1 Then
                txtCount.Tag = ""
            Else
                txtCount.Tag = CStr(AreaCtrl_TriggerPersons(xarea))
            End If

            ' CInt(True) is -1 in Visual Basic, so Math.Abs turns the flags into "1" or "0" for
            ' the Tag.
            chkAlarmDoubleAccess.Tag = CStr(Math.Abs(CInt(AreaCtrl_DoubleAccess(xarea))))
            chkAlarmTimeOver.Tag = CStr(Math.Abs(CInt(AreaCtrl_TimeOver(xarea))))
            chkAlarmIfTriggered.Tag = CStr(Math.Abs(CInt(AreaCtrl_IfTriggered(xarea))))

            ' Zone 0 shows as an empty box; the sign moves to chkTZInvers below, so -5 shows as
            ' "5" with the invers box checked.
            If AreaCtrl_DoubleAccessTZone(xarea) = 0 Then
                txtTZone(0).Tag = ""
            Else
                txtTZone(0).Tag = CStr(Math.Abs(AreaCtrl_DoubleAccessTZone(xarea)))
            End If

            If AreaCtrl_TimeOverTZone(xarea) = 0 Then
                txtTZone(1).Tag = ""
            Else
                txtTZone(1).Tag = CStr(Math.Abs(AreaCtrl_TimeOverTZone(xarea)))
            End If

            If AreaCtrl_IfTriggeredTZone(xarea) = 0 Then
                txtTZone(2).Tag = ""
            Else
                txtTZone(2).Tag = CStr(Math.Abs(AreaCtrl_IfTriggeredTZone(xarea)))
            End If

            chkTZInvers(0).Tag = CStr(Math.Abs(CInt(AreaCtrl_DoubleAccessTZone(xarea) < 0)))
            chkTZInvers(1).Tag = CStr(Math.Abs(CInt(AreaCtrl_TimeOverTZone(xarea) < 0)))
            chkTZInvers(2).Tag = CStr(Math.Abs(CInt(AreaCtrl_IfTriggeredTZone(xarea) < 0)))

            For i = 0 To 2
                txtTZone(i).Text = CStr(txtTZone(i).Tag)
                chkTZInvers(i).CheckState = CCheckBoxState(valI(CStr(chkTZInvers(i).Tag)))
            Next
            txtTime.Text = CStr(txtTime.Tag)
            txtCount.Text = CStr(txtCount.Tag)
            chkAlarmDoubleAccess.CheckState = CCheckBoxState(valI(CStr(chkAlarmDoubleAccess.Tag)))
            chkAlarmTimeOver.CheckState = CCheckBoxState(valI(CStr(chkAlarmTimeOver.Tag)))
            chkAlarmIfTriggered.CheckState = CCheckBoxState(valI(CStr(chkAlarmIfTriggered.Tag)))
            ' Here 0 minutes comes from TimeDuration -2, so such an area opens with the
            ' never-leave option.
            If AreaCtrl_Minutes(xarea) = 0 Then
                If optTime(0).Checked Then
                    optTime_CheckedChanged(optTime(0), New System.EventArgs())
                Else
                    optTime(0).Checked = True
                End If
            Else
                If optTime(1).Checked Then
                    optTime_CheckedChanged(optTime(1), New System.EventArgs())
                Else
                    optTime(1).Checked = True
                End If
            End If
        End If

        ' Called directly because setting CheckState to its current value raises no event; this
        ' brings the time-zone boxes in line with the alarm checkboxes in every case.
        chkAlarmDoubleAccess_CheckStateChanged(chkAlarmDoubleAccess, New System.EventArgs())
        chkAlarmTimeOver_CheckStateChanged(chkAlarmTimeOver, New System.EventArgs())
        chkAlarmIfTriggered_CheckStateChanged(chkAlarmIfTriggered, New System.EventArgs())

        li = Nothing
    End Sub
	
	
	''' <summary>
	''' Any state other than unchecked enables time zone 0 and restores its text and invers state
	''' from their Tags. Unchecking empties the box and unchecks the invers box, so cmdOk_Click
	''' writes 0 for a disabled alarm.
	''' </summary>
	Private Sub chkAlarmDoubleAccess_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlarmDoubleAccess.CheckStateChanged
		Dim Index As Short = 0
		If chkAlarmDoubleAccess.CheckState Then
			txtTZone(Index).Text = CStr(txtTZone(Index).Tag)
			txtTZone(Index).Enabled = True
            txtTZone(Index).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			chkTZInvers(Index).Enabled = True
			chkTZInvers(Index).CheckState = CCheckBoxState(valI(CStr(chkTZInvers(Index).Tag)))
        Else
            txtTZone(Index).Text = ""
            txtTZone(Index).Enabled = False
            txtTZone(Index).BackColor = frmAlarm.BackColor
            chkTZInvers(Index).Enabled = False
            chkTZInvers(Index).CheckState = CheckState.Unchecked
        End If
	End Sub
	
	''' <summary>
	''' Same pattern as chkAlarmDoubleAccess_CheckStateChanged for the second time-zone box and
	''' invers box.
	''' </summary>
	Private Sub chkAlarmTimeOver_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlarmTimeOver.CheckStateChanged
		Dim Index As Short = 1
		If chkAlarmTimeOver.CheckState Then
			txtTZone(Index).Text = CStr(txtTZone(Index).Tag)
			txtTZone(Index).Enabled = True
            txtTZone(Index).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			chkTZInvers(Index).Enabled = True
			chkTZInvers(Index).CheckState = CCheckBoxState(valI(CStr(chkTZInvers(Index).Tag)))
		Else
            txtTZone(Index).Text = ""
            txtTZone(Index).Enabled = False
            txtTZone(Index).BackColor = frmAlarm.BackColor
            chkTZInvers(Index).Enabled = False
            chkTZInvers(Index).CheckState = CheckState.Unchecked
        End If
	End Sub
	''' <summary>
	''' Same pattern for the third time-zone box and invers box.
	''' </summary>
	Private Sub chkAlarmIfTriggered_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlarmIfTriggered.CheckStateChanged
		Dim Index As Short = 2
		If chkAlarmIfTriggered.CheckState Then
			txtTZone(Index).Text = CStr(txtTZone(Index).Tag)
			txtTZone(Index).Enabled = True
            txtTZone(Index).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			chkTZInvers(Index).Enabled = True
			chkTZInvers(Index).CheckState = CCheckBoxState(valI(CStr(chkTZInvers(Index).Tag)))
		Else
            txtTZone(Index).Text = ""
            txtTZone(Index).Enabled = False
            txtTZone(Index).BackColor = frmAlarm.BackColor
            chkTZInvers(Index).Enabled = False
            chkTZInvers(Index).CheckState = CheckState.Unchecked
        End If
	End Sub
	
	''' <summary>
	''' Button 0 moves free to in, 1 in to free, 2 free to out, 3 out to free; afterwards the three
	''' click handlers set every move button from the lists' current selections.
	''' </summary>
	Private Sub cmdDevZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDevZuo.Click
		Dim Index As Short = cmdDevZuo.GetIndex(eventSender)
		If Index = 0 Then
            MoveSelListItems(lv3, lv1)
        ElseIf Index = 1 Then
            MoveSelListItems(lv1, lv3)
        ElseIf Index = 2 Then
            MoveSelListItems(lv3, lv2)
        ElseIf Index = 3 Then
            MoveSelListItems(lv2, lv3)
        End If
        lv1_Click()
        lv2_Click()
        lv3_Click()
    End Sub

    ''' <summary>
    ''' Validates first; each failed check focuses the control, beeps and jumps to err_exit, so
    ''' nothing is written. Then each INI key is written only when its text differs from the stored
    ''' one, and every write sets TimeInfoToRefresh. If anything changed, the file is re-read, the
    ''' current area redrawn and the change journaled. The routine always ends by waiting on xTimer1
    ''' while pumping messages, then clearing the busy state.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim TrimTime, s0, s1, s2, sL0, ListTxt As String
        Dim Tinval(2), xarea, i, n As Integer
        Dim TimeInfoToRefresh As Boolean

        ' A value above 0 means a save, delete or dialog is still running, so a second click is
        ' refused.
        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If

        xMousePointer = 11

        TrimTime = ""

        'Area-Desc. ----------------------------------------------------------------------------------
        sL0 = Trim(txtXXDesc.Text)

        ' The box gets the CheckSql result, but the empty test uses the trimmed text from before
        ' CheckSql.
        txtXXDesc.Text = CheckSql(sL0)

        If sL0 = "" Then
            xSetFocus(txtXXDesc)
            Beep()
            GoTo err_exit
        End If

        'Area-Desc. ----------------------------------------------------------------------------------
        sL0 = Trim(txtDesc.Text)
        txtDesc.Text = sL0
        If sL0 = "" Then
            xSetFocus(txtDesc)
            Beep()
            GoTo err_exit
        End If

        ' Both the in list and the out list need at least one device; this also means the list
        ' texts built below always start at n = 0.
        If lv1.ListItems.Count = 0 Then
            xSetFocus(lv1)
            Beep()
            GoTo err_exit
        End If

        If lv2.ListItems.Count = 0 Then
            xSetFocus(lv2)
            Beep()
            GoTo err_exit
        End If

        'Minuten ----------------------------------------------------------------------------------
        If optTime(1).Checked Then
            ' Only the first colon is removed, so "01:30" becomes "0130" = 130 and passes; it must
            ' be numeric, not 0 and at most 2000, so "25:00" giving 2500 is refused. In
            ' never-leave mode the box is not checked and TrimTime stays empty.
            TrimTime = Replace(txtTime.Text, ":", "", 1, 1, CompareMethod.Text)
            If Not IsNumeric(TrimTime) Or Val(TrimTime) = 0 Or Val(TrimTime) > 2000 Then
                xSetFocus(txtTime)
                Beep()
                GoTo err_exit
            End If
        End If

        'AlarmDoubleAccessTZone ----------------------------------------------------------------------------------
        If chkAlarmDoubleAccess.CheckState Then
            ' Zones run from 0 to 31. Zone 0 with invers is refused because the invers flag is
            ' stored as the sign of the zone number, and 0 has no sign.
            Tinval(0) = valI(txtTZone(0).Text)
            If Tinval(0) > 31 Or (chkTZInvers(0).CheckState = CheckState.Checked And Tinval(0) = 0) Then
                xSetFocus(txtTZone(0))
                Beep()
                GoTo err_exit
            End If

        End If

        'AlarmTimeOverTZone ----------------------------------------------------------------------------------
        If chkAlarmTimeOver.CheckState Then
            Tinval(1) = valI(txtTZone(1).Text)
            If Tinval(1) > 31 Or (chkTZInvers(1).CheckState = CheckState.Checked And Tinval(1) = 0) Then
                xSetFocus(txtTZone(1))
                Beep()
                GoTo err_exit
            End If
        End If

        'AlarmIfTriggeredTZone ----------------------------------------------------------------------------------
        If chkAlarmIfTriggered.CheckState Then
            Tinval(2) = valI(txtTZone(2).Text)
            If Tinval(2) > 31 Or (chkTZInvers(2).CheckState = CheckState.Checked And Tinval(2) = 0) Then
                xSetFocus(txtTZone(2))
                Beep()
                GoTo err_exit
            End If

        End If
        'TriggerPersons (Anzahl der Personen im Bereich, damit Area sperren) -------------------
        If chkAlarmIfTriggered.CheckState Then
            If txtCount.Text = "" Then
                xSetFocus(txtCount)
                Beep()
                GoTo err_exit
            End If

        End If

        'TriggerPersons --------------------------------------------------------------------------------
        If txtCount.Text <> "" Then
            ' A "<" or ">" prefix needs a number of 0 or more after it; without a prefix, -1 is
            ' the lowest value allowed. The text is rewritten from the parsed number before
            ' saving.
            If Microsoft.VisualBasic.Left(txtCount.Text, 1) = "<" Or Microsoft.VisualBasic.Left(txtCount.Text, 1) = ">" Then
                i = valI(Mid(txtCount.Text, 2))
                If i < 0 Then
                    xSetFocus(txtCount)
                    Beep()
                    GoTo err_exit
                End If
                txtCount.Text = Microsoft.VisualBasic.Left(txtCount.Text, 1) & CStr(i)
            Else
                i = valI(txtCount.Text)
                If i < -1 Then
                    xSetFocus(txtCount)
                    Beep()
                    GoTo err_exit
                End If
                txtCount.Text = CStr(i)
            End If
        End If

        xTimer1(500, 1)

        xarea = cbArea.SelectedIndex + 1

        s0 = "AREA_XX"

        s1 = "AreaControlMainDescription"
        ' The description is written inside double quotes, and the stored text is wrapped the same
        ' way for the comparison.
        s2 = """" & txtXXDesc.Text & """"
        If s2 <> """" & SearchIniString(LINE_Inifile, s0, s1, "") & """" Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        s0 = "AREA_" & str0(xarea, 2)

        s1 = "AreaDescription"
        s2 = """" & txtDesc.Text & """"
        If s2 <> """" & SearchIniString(LINE_Inifile, s0, s1, "") & """" Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        '3005 InDeviceID
        s1 = "InDeviceID"
        ' Built from subitem 1 in list order; the comparison is plain text, so the same devices in
        ' a different order still count as a change.
        For n = 0 To lv1.ListItems.Count - 1
            If n = 0 Then
                ListTxt = lv1.ListItems(n).SubItems(1).Text
            Else
                ListTxt = ListTxt & "," & lv1.ListItems(n).SubItems(1).Text
            End If
        Next

        'Read Altes InDeviceID from Ini.
        s2 = SearchIniString(LINE_Inifile, s0, s1, "")

        If ListTxt <> s2 Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, ListTxt)
            ' Drops the database rows of readers that left this list.
            DeleteAreaDeviceList(xarea, s2, ListTxt)
        End If

        '3007 OutDeviceID
        s1 = "OutDeviceID"
        For n = 0 To lv2.ListItems.Count - 1
            If n = 0 Then
                ListTxt = lv2.ListItems(n).SubItems(1).Text
            Else
                ListTxt = ListTxt & "," & lv2.ListItems(n).SubItems(1).Text
            End If
        Next
        'Read Altes OutDeviceID from Ini.
        s2 = SearchIniString(LINE_Inifile, s0, s1, "")
        If ListTxt <> s2 Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, ListTxt)
            DeleteAreaDeviceList(xarea, s2, ListTxt)
        End If

        '5008  ALARM_DOUBLE_ACCESS="ASCII" 'Alarm bei doppeltem Zutritt Ein/Aus ------------------
        s1 = "AlarmDoubleAccess"
        s2 = CStr(chkAlarmDoubleAccess.CheckState)
        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'CheckState von TZone invers ?
        'Aber aus Kompatibilitätsgründen zur älteren Software kein CHECKED oder UNCHECKED in die INI schreiben sondern 1 oder 0.

        '5009  ALARM_TIME_OVER="ASCII" 'Alarm bei überschreiten der Zeit bei Zutritt Ein/Aus -----
        s1 = "AlarmTimeOver"
        s2 = CStr(chkAlarmTimeOver.CheckState) 'Alarm bei überschreiten der Zeit
        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        '5010  ALARM_IF_TRIGGERED="ASCII" 'Alarm bei auslösen Ein/Aus -------------------------------
        s1 = "AlarmIfTriggered"
        s2 = CStr(chkAlarmIfTriggered.CheckState) 'Alarm bei auslösen
        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        '5011 ALARM_DOUBLE_ACCESS_TIME_ZONE="ASCII" 'Alarm bei Zutritt Ein/Aus in Zeitzone-------
        s1 = "AlarmDoubleAccessTZone"
        ' The invers flag is written as a minus sign: zone 5 inverted becomes "-5". A disabled
        ' alarm leaves its Tinval at 0.
        If chkTZInvers(0).CheckState Then
            s2 = "-" & Tinval(0)
        Else
            s2 = CStr(Tinval(0))
        End If

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        '5012 ALARM_TIME_OVER_TIME_ZONE="ASCII" 'Alarm bei Überschreitung Ein/Aus in Zeitzone ----
        s1 = "AlarmTimeOverTZone"
        If chkTZInvers(1).CheckState Then
            s2 = "-" & Tinval(1)
        Else
            s2 = CStr(Tinval(1))
        End If

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        '5013 ALARM_IF_TRIGGERED_TIME_ZONE="ASCII" 'Alarm bei Einsperrung in Zeitzone -------------
        s1 = "AlarmIfTriggeredTZone"
        If chkTZInvers(2).CheckState Then
            s2 = "-" & Tinval(2)
        Else
            s2 = CStr(Tinval(2))
        End If

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)

        End If

        '5014 TIME_DURATION="ASCII" 'Alarm nach Minuten ---------------------------------------------
        s1 = "TimeDuration"
        ' Never leave is stored as "-2"; otherwise the hhmm digits from the time box, for example
        ' "0130".
        If optTime(0).Checked Then
            s2 = "-2"
        Else
            s2 = TrimTime
        End If

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
            ' AreaCtrl_ReaderList still holds the readers read before this save, because
            ' ReadAreaInOutDevices runs only further down. The saved hhmm digits are passed as
            ' minutes, as ReadAreaInOutDevices reads them (0130 gives 90); -2 stays -2.
            UpdateMinuten(xarea, (valI(s2) \ 100) * 60 + valI(s2) Mod 100)
        End If
        'TriggerPersons (Anzahl der Personen im Bereich, damit Area sperren) -------------------
        s1 = "TriggerPersons"
        ' An empty count box is stored as "-1", which reads back as no trigger.
        If txtCount.Text = "" Then s2 = "-1" Else s2 = txtCount.Text
        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        ' Nothing changed: no re-read and no journal entry, but the timer wait still runs.
        If Not TimeInfoToRefresh Then GoTo err_cmd

        ' Re-reading and redrawing shows the values as parsed from the file, for example a clamped
        ' duration, and must run before the journal call so the new description is journaled.
        ReadAreaInOutDevices()
        cbArea_SelectedIndexChanged(cbArea, New System.EventArgs())

        StopStartLineInfo = True

        Journalize_AreaChange(xarea)

err_cmd:
        ' Waits until xTimer1(0, 2) returns True, pumping window messages, with the busy cursor
        ' still set.
        Do Until xTimer1(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop

err_exit:
        xMousePointer = 0
    End Sub
	
	''' <summary>
	''' Asks for confirmation only when the area has a description, then writes the empty-area
	''' values: description "+++", no readers, every alarm and zone 0, duration 0 and trigger -1. If
	''' any key changed, the area's database rows are deleted and the file re-read. When no area has
	''' a description left afterwards, the main description is cleared as well.
	''' </summary>
	Private Sub cmdDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDel.Click
        Dim msg, s0, s1, s2 As String
        Dim xarea, r, i As Integer
        Dim TimeInfoToRefresh As Boolean

        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If

        xMousePointer = 11
        xTimer1(500, 1)

        xarea = cbArea.SelectedIndex + 1
        If AreaCtrl_AreaDesc(xarea) <> "" Then
            s0 = lg(198) & " " & CStr(xarea)
            msg = using2S(lg(222), s0, AreaCtrl_AreaDesc(xarea))
            ' DefaultButton2 makes No the default answer.
            r = MsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2)
            If r <> MsgBoxResult.Yes Then GoTo err_exit
        End If

        s0 = "AREA_" & str0(xarea, 2)
		
		'AreaDescription
        s1 = "AreaDescription"
        s2 = """+++"""
        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'InDeviceID
        s1 = "InDeviceID"
        s2 = ""

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'OutDeviceID
        s1 = "OutDeviceID"
        s2 = ""

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'TimeDuration
        s1 = "TimeDuration"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'TriggerPersons
        s1 = "TriggerPersons"
        s2 = "-1"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'AlarmDoubleAccess
        s1 = "AlarmDoubleAccess"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'AlarmTimeOver
        s1 = "AlarmTimeOver"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'AlarmIfTriggered
        s1 = "AlarmIfTriggered"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'AlarmDoubleAccessTZone
        s1 = "AlarmDoubleAccessTZone"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'AlarmTimeOverTZone
        s1 = "AlarmTimeOverTZone"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        'AlarmIfTriggeredTZone
        s1 = "AlarmIfTriggeredTZone"
        s2 = "0"

        If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
            TimeInfoToRefresh = True
            WriteIniString(LINE_Inifile, s0, s1, s2)
        End If

        If Not TimeInfoToRefresh Then GoTo err_cmd
        StopStartLineInfo = True

        ' DeleteArea must run before ReadAreaInOutDevices, since it uses the reader list and
        ' description of the area as they were before the delete.
        If Not DeleteArea(xarea) Then GoTo err_cmd

        ReadAreaInOutDevices()

        ' i reaches 5 only when the loop finishes without Exit For, meaning none of the four areas
        ' has a description.
        For i = 1 To 4
            If AreaCtrl_AreaDesc(i) <> "" Then Exit For
        Next

        If i = 5 Then 'Kein KeyXX mehr vorhanden.
            s0 = "AREA_XX"
			
			s1 = "AreaControlMainDescription"
			s2 = ""
			If s2 <> SearchIniString(LINE_Inifile, s0, s1, "") Then
				WriteIniString(LINE_Inifile, s0, s1, s2)
				txtXXDesc.Text = ""
			End If
        End If

        cbArea_SelectedIndexChanged(cbArea, New System.EventArgs())

err_cmd:
        Do Until xTimer1(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop
err_exit:
        xMousePointer = 0
    End Sub
	
	''' <summary>
	''' Closing is refused while a save, delete or dialog is busy.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If

        Me.Close()
    End Sub
	
	''' <summary>
	''' Shows aufenthaltF modally for the selected area, passing the area number 1..4 as text in its
	''' Tag, with the busy flag set for as long as it is open.
	''' </summary>
	Private Sub cmdShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShow.Click
        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If

        xMousePointer = 11

        Dim x_frm As New aufenthaltF
        x_frm.Tag = CStr(cbArea.SelectedIndex + 1)
        VB6.ShowForm(x_frm, 1, Me)
        x_frm.Unload()

        xMousePointer = 0
    End Sub
	
	''' <summary>
	''' Enables the in-to-free button while lv1 has a selection.
	''' </summary>
	Private Sub lv1_Click() Handles lv1.ClickX

        cmdDevZuo(1).Enabled = lv1.SelectCount > 0

    End Sub
	
	''' <summary>
	''' A double click in lv1 acts as button 1, moving the selection back to the free list.
	''' </summary>
	Private Sub lv1_DblClick() Handles lv1.DblClick
		cmdDevZuo_Click(cmdDevZuo.Item(1), New System.EventArgs())
	End Sub

    ''' <summary>
    ''' Find_lv gets the form, this list's own findlvF field and the find-next flag; findlvF_loaded
    ''' is then reported as True to the list.
    ''' </summary>
    Private Sub lv1_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv1.xStartFind
		Find_lv(Me, f1, lv1, FindNext)
		findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' Enables the out-to-free button while lv2 has a selection.
    ''' </summary>
    Private Sub lv2_Click() Handles lv2.ClickX
        cmdDevZuo(3).Enabled = lv2.SelectCount > 0
    End Sub

    Private Sub lv2_DblClick() Handles lv2.DblClick
		cmdDevZuo_Click(cmdDevZuo.Item(3), New System.EventArgs())
    End Sub

    Private Sub lv2_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv2.xStartFind
		Find_lv(Me, f2, lv2, FindNext)
		findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' A selection in the free list enables both move-to-in and move-to-out.
    ''' </summary>
    Private Sub lv3_Click() Handles lv3.ClickX
        cmdDevZuo(0).Enabled = lv3.SelectCount > 0
        cmdDevZuo(2).Enabled = cmdDevZuo(0).Enabled
    End Sub

    ''' <summary>
    ''' A double click in the free list moves the selection to the in list (button 0).
    ''' </summary>
    Private Sub lv3_DblClick() Handles lv3.DblClick
        cmdDevZuo_Click(cmdDevZuo.Item(0), New System.EventArgs())
    End Sub
    Private Sub lv3_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv3.xStartFind
		Find_lv(Me, f3, lv3, FindNext)
		findlvF_loaded = True
    End Sub
	
	''' <summary>
	''' F1 opens the help file chosen in Load, only if one was found; On Error Resume Next ignores
	''' any failure while showing it.
	''' </summary>
	Private Sub areaconfigF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
		If e.KeyCode = System.Windows.Forms.Keys.F1 Then
			If Not AppHelpFile = "" Then
                On Error Resume Next
                System.Windows.Forms.Help.ShowHelp(Me, AppHelpFile, HelpNavigator.TableOfContents)
                On Error GoTo 0
			End If
		End If
	End Sub
	
    ''' <summary>
    ''' The Static flag limits the initial focus to the first Shown event: the main description when
    ''' it is still empty, otherwise the area combo.
    ''' </summary>
    Private Sub areaconfigF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Static StartUp As Boolean

        If Not StartUp Then
            StartUp = True

            If txtXXDesc.Text = "" Then
                xSetFocus(txtXXDesc)
            Else
                xSetFocus(cbArea)
            End If
        End If
    End Sub
	''' <summary>
	''' A cancelled login dialog stops the database session and closes the form. After the controls
	''' are set up, the C1 and C2 config values, the devices and the alarm events are loaded; any
	''' database failure closes the form. The INI is read last, then selecting area 1 fills the
	''' lists.
	''' </summary>
	Private Sub areaconfigF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim dbError As Boolean
        Dim xText As String
		Dim i As Short
		
        Dim dlg As New loginF()
        Dim result As Boolean = (dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK)
        dlg.Dispose()

        If Not result Then
            Stop_els5db()
            Me.Close()
            Exit Sub
        End If

        Text = AppTitle

        frmXX.Text = ""

        frmXX.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lblXXDesc.Text = lg(199) & ": "
        txtXXDesc.Text = ""

        lblArea.Text = lg(198) & ": "
        ' Exactly four items; ReadAreaInOutDevices rewrites items 0 to 3 and cmdOk_Click derives
        ' the area number from SelectedIndex.
        cbArea.Items.Add("1")
        cbArea.Items.Add("2")
        cbArea.Items.Add("3")
        cbArea.Items.Add("4")


        lblDesc.Text = lg(200) & ": "
        txtDesc.Text = ""
        lblInReader.Text = "  " & lg(202) & " :"

		lv1.SmallIcons = imgSmallIcons
        lv1.MultiSelect = True

        With lv1.ColumnHeaders
            .Add(lg(201), CPixelsX(1885))
            .Add(lg(91), CPixelsX(660), HorizontalAlignment.Center)
        End With

        lv1.FitColumnWidth1(1, 1885)

        lblOutReader.Text = "  " & lg(203) & " :"

		lv2.SmallIcons = imgSmallIcons
		lv2.MultiSelect = True

        With lv2.ColumnHeaders
            .Add(lg(201), CPixelsX(1885))
            .Add(lg(91), CPixelsX(660), HorizontalAlignment.Center)
        End With
        lv2.FitColumnWidth1(1, 1885)

        lblFreeReader.Text = "  " & lg(204) & " :"

		lv3.SmallIcons = imgSmallIcons
		lv3.MultiSelect = True

        With lv3.ColumnHeaders
            .Add(lg(201), CPixelsX(1885))
            .Add(lg(91), CPixelsX(660), HorizontalAlignment.Center)
        End With
        lv3.FitColumnWidth1(1, 1885)

        For i = 0 To 3
            cmdDevZuo(i).Text = ""
        Next

		ToolTip1.SetToolTip(cmdDevZuo.Item(0), " " & lg(205) & " ")
		ToolTip1.SetToolTip(cmdDevZuo.Item(1), " " & lg(206) & " ")
		ToolTip1.SetToolTip(cmdDevZuo.Item(2), " " & lg(205) & " ")
		ToolTip1.SetToolTip(cmdDevZuo.Item(3), " " & lg(206) & " ")

        For i = 0 To 3
            cmdDevZuo(i).Enabled = False
        Next

        frmFrames.Text = ""

        frmAlarm.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
        frmAlarm.Text = " " & lg(215) & " ..."
        frmAlarm.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        chkAlarmDoubleAccess.Text = lg(216)
        chkAlarmTimeOver.Text = lg(217)
        chkAlarmIfTriggered.Text = lg(218)

        For i = 0 To 2
            lblTZone(i).Text = ">>> " & lg(165) & ": "
            txtTZone(i).Text = ""
            chkTZInvers(i).Text = lg(219)
        Next

        frmTime.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
        frmTime.Text = " " & lg(209) & " "
        frmTime.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        optTime(0).Text = lg(207)
        optTime(1).Text = lg(208)
        lblTime.Text = lg(210) & ": "
        txtTime.Text = "00:00"
		lblTimeInfo.Text = lg(211) 'Minuten
        ' The timed option is the starting choice; cbArea_SelectedIndexChanged sets the real one
        ' per area.
        optTime(1).Checked = True

        frmCount.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
        frmCount.Text = " " & lg(212) & " "
        frmCount.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        lblCount.Text = lg(213) & ": "
        txtCount.Text = ""
        lblCountInfo.Text = lg(214)

        frmButtons.Text = ""
        frmButtons.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        cmdDel.Text = "&" & lg(221)
        cmdOk.Text = "&" & lg(220)
        cmdShow.Text = "&" & lg(18) & " ..."
        cmdEsc.Text = "&" & lg(223)

        ' Falls back to lg(171) and lg(2) when the config values are empty.
        karte = Read_VarConfig("C1", dbError)
        If dbError Then
            Me.Close()
            Exit Sub
        End If
        If karte = "" Then karte = lg(171)

        leser = Read_VarConfig("C2", dbError)
        If dbError Then
            Me.Close()
            Exit Sub
        End If
        If leser = "" Then leser = lg(2)

        If Not ReadDevices Then
            Me.Close()
            Exit Sub
        End If

        If Not InsertNewAlarmEvents Then
            Me.Close()
            Exit Sub
        End If

        ReadAreaInOutDevices()

        ' Setting SelectedIndex raises cbArea_SelectedIndexChanged, which depends on
        ' ReadAreaInOutDevices having run just before.
        cbArea.SelectedIndex = 0

        ' xLG_PG = 1 selects the "-gr" help file, anything else the "-uk" one; AppHelpFile stays
        ' empty if the file is missing, which disables F1 help.
        If xLG_PG = 1 Then
            xText = AppDir & "areacfg-gr.chm"
        Else
            xText = AppDir & "areacfg-uk.chm"
        End If
        AppHelpFile = ""
        If FileExists(xText, False) Then
            AppHelpFile = xText
        End If
    End Sub
	
	''' <summary>
	''' Refused while busy. Otherwise the lists are cleared, the find forms unloaded and the user
	''' and database session closed. If a save or delete changed the INI and the line window is
	''' found, a message is shown framed by underscore rows at least as wide as the text.
	''' </summary>
	Private Sub areaconfigF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		If xMousePointer > 0 Then
            Beep()
            eventArgs.Cancel = True
            Exit Sub
        End If

        lv1.Clear(True)
        UnloadFindForm(f1)

        lv2.Clear(True)
        UnloadFindForm(f2)

        lv3.Clear(True)
        UnloadFindForm(f3)

        DisconnectUser()
        Stop_els5db()

        Dim msg, xTitle, xName As String
        Dim w As Integer

        If StopStartLineInfo AndAlso LineXActive() Then
            xTitle = ELS5_LINE_TITLE & xLineNr

            xName = using1S(lg(231), xTitle) & "!" 'LINE_xxxx wurde neu gestartet.      ;7000
            ' Widths are measured with lv1's font; the frame starts at 60 underscores and grows
            ' one at a time until it reaches the message width, then gets 10 trailing spaces.
            w = TextWidth(lv1, xName)
            xTitle = StringS("_", 60)

            Do While (TextWidth(lv1, xTitle) < w)
                xTitle = xTitle & "_"
            Loop

            xTitle = xTitle & Space(10)

            msg = xTitle & vbCrLf & vbCrLf & xName & vbCrLf & xTitle
            MsgBox(msg, MsgBoxStyle.Information)
        End If
    End Sub
	
	Private Sub areaconfigF_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

	End Sub
	
	''' <summary>
	''' Both option buttons raise this event, and only the one becoming checked acts. Never leave
	''' (index 0) turns off and locks the time-over alarm and the time box, which gets placeholder
	''' text that cmdOk_Click does not read. Timed (index 1) restores the alarm and the time from
	''' their Tags. Both then refresh the time-over zone controls.
	''' </summary>
	Private Sub optTime_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optTime.CheckedChanged
        Dim eventSenderTmp As System.Windows.Forms.RadioButton = CType(eventSender, System.Windows.Forms.RadioButton)
        Dim Index As Short = optTime.GetIndex(eventSender)

        If eventSenderTmp.Checked Then
            If Index = 0 Then
                chkAlarmTimeOver.Enabled = False
                chkAlarmTimeOver.CheckState = CheckState.Unchecked
                txtTime.Enabled = False
                txtTime.Text = "00:00  " & "'@"
            Else
                chkAlarmTimeOver.Enabled = True
                If CStr(chkAlarmTimeOver.Tag) = "1" Then
                    chkAlarmTimeOver.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkAlarmTimeOver.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
                txtTime.Enabled = True
                txtTime.Text = CStr(txtTime.Tag)
            End If

            chkAlarmTimeOver_CheckStateChanged(chkAlarmTimeOver, New System.EventArgs())

        End If
    End Sub
	
	''' <summary>
	''' Lets through backspace, "-", digits, "&lt;" and "&gt;"; any other key beeps and KeyAscii is
	''' set to 0. cmdOk_Click checks the resulting text.
	''' </summary>
	Private Sub txtCount_KeyPressX(ByRef KeyAscii As Integer) Handles txtCount.KeyPressX
		Select Case KeyAscii
            Case System.Windows.Forms.Keys.Back, Asc("-")

                Exit Sub
            Case Asc("0") To Asc("9")
                
			Case Asc("<"), Asc(">")

            Case Else
                Beep()
                KeyAscii = 0
        End Select
	End Sub
	
	''' <summary>
	''' Only digits and backspace pass, so a zone number cannot be typed negative; inversion comes
	''' only from chkTZInvers.
	''' </summary>
	Private Sub txtTZone_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTZone.KeyPress
		Dim Index As Short = txtTZone.GetIndex(sender)
		Dim KeyAscii As Short = Asc(e.KeyChar)
		Select Case KeyAscii
            Case System.Windows.Forms.Keys.Back

            Case Asc("0") To Asc("9")

            Case Else
                Beep()
				e.Handled = True
        End Select
	End Sub
	End Class
