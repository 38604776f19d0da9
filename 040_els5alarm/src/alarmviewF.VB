#Region "Imports"
Imports System.IO
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
#End Region

Partial Friend Class alarmviewF
	Inherits System.Windows.Forms.Form

    Const MAX_LIST_EVENTS As Integer = 200
    Private FrmMousePtr As Integer

    Private SendDeviceColumn As Integer
    Private SendDeviceColumnMKC As Integer
    Private alarmviewF_loaded As Boolean
    Private RefreshActive As Boolean
    Private OutStateItemRemoved As Boolean

	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
			With Me
				Select Case FrmMousePtr
					Case 0 ' Standard (Systemsteuerung)
						.Cursor = System.Windows.Forms.Cursors.Default
                    Case 11 ' Sanduhr
						.Cursor = System.Windows.Forms.Cursors.WaitCursor
                    Case 13 '(Windows 95/NT 4.0): Anwendung startet
                        .Cursor = System.Windows.Forms.Cursors.AppStarting
                    Case Else ' ungültige Eigenschaftseinstellung
						Err.Raise(5)
				End Select
			End With
		End Set
	End Property
	Private Sub Check_AlarmData()
		Try
			Dim sFileDest As String
			If System.IO.Directory.Exists(AppDir & "AlarmData") = False Then
				Dim xdi As DirectoryInfo = Directory.CreateDirectory(AppDir & "AlarmData")
				Dim di As DirectoryInfo = xdi.Parent
				Dim aFiles As FileInfo() = di.GetFiles("alarm-*.dat")
				Dim sFile As FileInfo
				For Each sFile In aFiles
					sFileDest = AppDir & "AlarmData\" & sFile.Name
					If System.IO.File.Exists(sFileDest) = False Then System.IO.File.Move(sFile.FullName, sFileDest)
				Next sFile
			End If
		Catch ex As Exception
			MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
		End Try
    End Sub
    Public Function ReadAlarmFile(ByVal ErLfdNr As Integer, ByVal xkey As String) As String
        If LogAlarmData = False Then Return ""
        If ErLfdNr < 1 Then Return ""
        Dim sDate As String = CStr(ErLfdNr \ 10000)
        Dim xFName As String = AppDir & "AlarmData\alarm-" & sDate & ".dat"
        ReadAlarmFile = SearchIniString(xFName, CStr(ErLfdNr), xkey, "")
    End Function
    Public Function WriteAlarmFile(ByVal ErLfdNr As Integer, ByVal xkey As String, ByVal xText As String) As Boolean
        If LogAlarmData = False Then Return True
        If ErLfdNr < 1 Then Return False
        Dim sDate As String = CStr(ErLfdNr \ 10000)
        Dim xFName As String = AppDir & "AlarmData\alarm-" & sDate & ".dat"
        If WriteIniString(xFName, CStr(ErLfdNr), xkey, xText) = False Then
            MsgBox1(using1S(lg(1), xFName), MsgBoxStyle.Exclamation, "")
            Return False
        End If
        Return True
    End Function
	Private Sub Refresh_List()
		If CancelRequest Or RefreshActive Or ConnectInProgress Or ALARM2.UserConnected Then Exit Sub
		RefreshActive = True : xTimer2(150, 1)
		stb2.Items(3).Text = "X"
		Dim iX As Integer
		Dim iZ As Integer
		Dim DeviceNr As Integer
		Dim xZeit As String
		Dim EreignisNr As Integer
		Dim xText As String
		Dim nzRoot_i As Integer
		Dim iRoot As System.Windows.Forms.ListViewItem
		Dim ErLfdNr_Init As Boolean
		Dim DevNr As Integer
		Dim ev, evm As Integer
        Dim xynew As ALARM2.OUT_STATE
        Dim mtD_OUT As Boolean
        Dim lvMessage As Boolean
        Dim uK As String
        Dim f_anz As Integer
        Dim aLFDNR As Integer
        Dim uFieldCount As Integer
        Dim tbl_Xr(,) As String
        Dim uRows As Integer
        Dim MsgNoData As Boolean
        Dim uLFDNR As Integer
        Dim ZeitUrs As Boolean
        Dim xAltNeu As String
        Dim xStammNr As Integer
        Dim xEreignisNr As Integer
        Dim sMsg As String

		Dim db_FName As String
		Dim db_xForm As String
		Dim SelWhere As String
		Dim SelOrder As String
		Dim lAnz As Integer

		db_FName = "quadalin.Ereignisse"
		db_xForm = "max(LfdNr)"
        SelWhere = ""
        SelOrder = ""
        f_anz = 1
        uFieldCount = 1
        ReDim tbl_Xr(f_anz, uFieldCount)
        If ReadXRowsXFields(db_FName, db_xForm, SelWhere, SelOrder, uFieldCount, f_anz, tbl_Xr, 100, uRows, MsgNoData) = False Then
            CancelRequest = True
            GoTo Exit_Refresh_List
        End If
		aLFDNR = valI(tbl_Xr(1, 1))

		If Lfd_Nr = 0 Then
			Lfd_Nr = aLFDNR - 5000
			If Lfd_Nr < 1 Then Lfd_Nr = 0
            With lvAlarms
                If .Count > 0 Then
                    sh2.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFC0)
                    stb2.Items(0).Text = ""
                End If
            End With
			lvEvents.ListItems.Clear()
			lvAlarms.ListItems.Clear()

			System.Windows.Forms.Application.DoEvents()
			ErLfdNr_Init = True
		End If
		If aLFDNR <= Lfd_Nr Then GoTo Exit_Refresh_List
		db_FName = "quadalin.VEreignisse"
		db_xForm = "LfdNr,EreignisDatum,EreignisNr,EreignisLogNr,DeviceNr,LeserNr,DeviceDesc,KartenNr,EreignisInfo,ZE_Buchung,StammNr"
		SelWhere = "where LfdNr > " & Lfd_Nr & " and LfdNr <= " & aLFDNR
		If ErLfdNr_Init Then
			SelOrder = "order by LfdNr desc"
		Else
			SelOrder = "order by LfdNr"
		End If
        lAnz = aLFDNR - Lfd_Nr
        If lAnz > 16000 Then lAnz = 16000
        f_anz = lAnz
        uFieldCount = 11
        ReDim tbl_Xr(f_anz, uFieldCount)
        If ReadXRowsXFields(db_FName, db_xForm, SelWhere, SelOrder, uFieldCount, f_anz, tbl_Xr, 100, uRows, MsgNoData) = False Then
            If ErLfdNr_Init Then Lfd_Nr = 0
            GoTo Exit_Refresh_List
        End If

		For iX = 1 To uRows
			EreignisNr = valI(tbl_Xr(iX, 3))
			DeviceNr = valI(tbl_Xr(iX, 5))

            xynew = OUT_STATE.xNormal
            If DeviceNr < xLoDevNr Or DeviceNr > xHiDevNr Then Continue For
            If EreignisNr = 257 Then
                EreignisNr = 253
            ElseIf EreignisNr = 258 Then
                EreignisNr = 254
            End If
            If EreignisNr < 0 Or EreignisNr > 255 Then Continue For 'ab Ereignisnummer 256 sind es Alarm-Massnahmen
            DevNr = DeviceNr - xLoDevNr
            If xDeviceEventZuo(DevNr, EreignisNr) Then
                uK = xEventDesc(EreignisNr)
				Select Case tbl_Xr(iX, 4)
					Case CStr(0)
						nzRoot_i = 5
					Case CStr(1)
						nzRoot_i = 3
						ev = valI(tbl_Xr(iX, 10))
						If ev > 0 And ev <= 4 Then
							uK = uK & " [" & xZEBucDesc(ev) & "]"
						End If
					Case CStr(2)
						nzRoot_i = 4
					Case CStr(3)
						nzRoot_i = 2
					Case Else
						nzRoot_i = 7
				End Select
                xZeit = DateTimeDbToGr(tbl_Xr(iX, 2))
				If ErLfdNr_Init Then
					iRoot = lvEvents.ListItems.Insert(0, xZeit, nzRoot_i)
				Else
					iRoot = lvAlarms.ListItems.Add(xZeit, nzRoot_i)
                    lvMessage = True

					evm = MaxI(AutoConfirmAlarm, AutoConfirmAlarmMKC)
					If evm > 0 Then xTimer3(evm, 1) : Timer3.Interval = 800 : Timer3.Enabled = True
				End If
				xText = tbl_Xr(iX, 8)
				If xText = "" Then xText = " "
                iRoot.SubItems.Add(tbl_Xr(iX, 6) & " (" & tbl_Xr(iX, 7) & ")")
                iRoot.SubItems.Add(xText)
                iRoot.SubItems.Add(uK)
                iRoot.SubItems.Add(tbl_Xr(iX, 9))
                iRoot.SubItems.Add(tbl_Xr(iX, 1))

                uLFDNR = valI(tbl_Xr(iX, 1))
                If ErLfdNr_Init Then
                    uK = ReadAlarmFile(uLFDNR, "XxxText")
                    If uK <> "" Then
                        iRoot.ForeColor = System.Drawing.Color.Blue
                    End If
                End If
				If SendDeviceAnz > 0 Then
					If ErLfdNr_Init Then
						uK = ReadAlarmFile(uLFDNR, "TCP_IP")
						If uK = "" Then uK = ".........."
                        iRoot.SubItems.Add(uK)
					Else
                        xStammNr = valI(tbl_Xr(iX, 11)) 'StammNr, ID
                        xEreignisNr = valI(tbl_Xr(iX, 3)) 'EreignisNr
                        sMsg = ".........."
                        If Send_RemoteHost(xStammNr, DeviceNr, tbl_Xr(iX, 2), xEreignisNr, uK, tbl_Xr(iX, 9), tbl_Xr(iX, 8), tbl_Xr(iX, 6), sMsg) Then
                            iRoot.SubItems.Add("Ok")
                        Else
                            iRoot.SubItems.Add(sMsg)
                        End If
                    End If
                End If
                If SendDeviceAnzMKC > 0 Then
                    If ErLfdNr_Init Then
                        uK = ReadAlarmFile(uLFDNR, "MKC_IONet0")
                        If uK = "" Then uK = ReadAlarmFile(uLFDNR, "MKC_IONet1")
                        If uK = "" Then uK = ".........."
                        iRoot.SubItems.Add(uK)
                    Else
                        ev = xDeviceEventDOutZuo(DevNr, EreignisNr)
                        If ev < 255 Then
                            Dim mx As Integer = ev
                            uK = ".........."
                            If (mx And 128) = 128 Then 'OFF
                                xynew = OUT_STATE.xOFF
                                mx = mx Xor 128
                                If D_OUT_data(mx).IO_Value = 0 Then xAltNeu = "[0 -> 0]" Else xAltNeu = "[1 -> 0]"
                                If Set_D_OUT_MKC_IONet(mx, False, uK) Then
                                    iRoot.SubItems.Add(using2S("D-OUT: # # (--)", str0(mx, 2), xAltNeu))
                                Else
                                    iRoot.SubItems.Add(uK)
                                End If
                            ElseIf (mx And 64) = 64 Then 'ON
                                xynew = OUT_STATE.xON
                                mx = mx Xor 64
                                If D_OUT_data(mx).IO_Value = 0 Then xAltNeu = "[0 -> 1]" Else xAltNeu = "[1 -> 1]"
                                If Set_D_OUT_MKC_IONet(mx, True, uK) Then
                                    iRoot.SubItems.Add(using2S("D-OUT: # # (+)", str0(mx, 2), xAltNeu))
                                Else
                                    iRoot.SubItems.Add(uK)
                                End If
                            Else
                                If D_OUT_data(mx).IO_Value = 0 Then xAltNeu = "[0 -> 1]" Else xAltNeu = "[1 -> 1]"
                                If Set_D_OUT_MKC_IONet(mx, True, uK) Then
                                    iRoot.SubItems.Add(using2S("D-OUT: # #", str0(mx, 2), xAltNeu))
                                Else
                                    iRoot.SubItems.Add(uK)
                                End If
                            End If
                        Else
                            iRoot.SubItems.Add("..........")
                        End If
                    End If
                End If
				If ErLfdNr_Init = False Then
					xText = iRoot.Text
					For iZ = 1 To 5
						xText = xText & " - " & iRoot.SubItems(iZ).Text
					Next iZ
					WriteAlarmFile(uLFDNR, "AlarmText", xText)
					xZeit = SelectNow(ZeitUrs)
					WriteAlarmFile(uLFDNR, "SysDateTime", xZeit)

					If SendDeviceAnz > 0 Then
						uK = iRoot.SubItems(SendDeviceColumn).Text
						WriteAlarmFile(uLFDNR, "TCP_IP", uK)
                    End If
                    If SendDeviceAnzMKC > 0 Then
                        uK = iRoot.SubItems(SendDeviceColumnMKC).Text
                        If xynew = OUT_STATE.xOFF Then
                            WriteAlarmFile(uLFDNR, "MKC_IONet0", uK)
                        Else
                            WriteAlarmFile(uLFDNR, "MKC_IONet1", uK)
                        End If
                    End If
                End If
                If ErLfdNr_Init Then
                    If lvEvents.ListItems.Count >= MAX_LIST_EVENTS Then GoTo LND_lvEvents
                Else
                    If xynew = OUT_STATE.xNormal Then
                        mtD_OUT = True
                    Else
                        sh2.BackColor = System.Drawing.Color.Red
                        pause(1000)
                        lvAlarmsDblClick(True)
                        OutStateItemRemoved = True
                    End If
                End If
            End If
        Next iX

LND_lvEvents:
		If lvEvents.ListItems.Count > MAX_LIST_EVENTS Then 'Limit
			lvEvents.ListItems.RemoveAt(0)
			GoTo LND_lvEvents
		End If

		If ErLfdNr_Init Then
			If lvEvents.ListItems.Count > 0 Then
				System.Windows.Forms.Application.DoEvents()
				lvEvents.ListItems(lvEvents.ListItems.Count - 1).EnsureVisible()
				lvEvents.ListItems(lvEvents.ListItems.Count - 1).Selected = True
				lvEvents.ListItems(lvEvents.ListItems.Count - 1).Focused = True
				System.Windows.Forms.Application.DoEvents()
				xZeit = SelectNow(ZeitUrs) : If ZeitUrs Then GoTo Exit_Refresh_List
                With lvEvents
                    For iX = 0 To .ListItems.Count - 1
                        uLFDNR = valI(.ListItems(iX).SubItems(5).Text)
                        xText = ReadAlarmFile(uLFDNR, "AlarmText")
                        If xText = "" Then
                            xText = .ListItems(iX).Text
                            For iZ = 1 To 5
                                xText = xText & " - " & .ListItems(iX).SubItems(iZ).Text
                            Next iZ
                            WriteAlarmFile(uLFDNR, "AlarmText", xText)
                            WriteAlarmFile(uLFDNR, "SysDateTime", xZeit)

                            If SendDeviceAnz > 0 Then
                                uK = .ListItems(iX).SubItems(SendDeviceColumn).Text
                                WriteAlarmFile(uLFDNR, "TCP_IP", uK)
                            End If
                            If SendDeviceAnzMKC > 0 Then
                                uK = .ListItems(iX).SubItems(SendDeviceColumnMKC).Text
                                WriteAlarmFile(uLFDNR, "MKC_IONet1", uK)
                            End If
                        End If
                    Next iX
                End With
            End If
        Else
            If lvMessage Then
                Beep()
                If mtD_OUT OrElse SetForegroundWindowIfOnOrOff Then
                    If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
                    SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
                    pause(100)
                    SetWindowPos(Me.Handle.ToInt32, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
                    pause(30)
                    SetForegroundWindow(Me.Handle.ToInt32)
                    If lvAlarms.Count > 0 Then
                        sh2.BackColor = System.Drawing.Color.Red
                        stb2.Items(0).Text = using1S(lg(2), CStr(lvAlarms.ListItems.Count))
                    End If
                End If
                If lvAlarms.Count > 0 Then
                    lvAlarms.ListItems(0).Selected = True
                    lvAlarms.ListItems(0).Focused = True
                End If
                xSetFocus(lvAlarms)
            End If
        End If
        Lfd_Nr = aLFDNR
Exit_Refresh_List:
        Do While Not xTimer2(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop
		stb2.Items(2).Text = " " & CStr(Lfd_Nr) & " "
		stb2.Items(3).Text = ""
        tbl_Xr = Nothing
		iRoot = Nothing
		RefreshActive = False
	End Sub
    Private Sub IONet_StatusInfo()
        If SendDeviceAnzMKC < 1 Then Exit Sub
        Dim DOutLoop As Integer
        Dim hasnotZero As Boolean
        Dim xK, xT As String
        If D_OUT_cnt < 1 Then
            stb2.Items(0).ForeColor = System.Drawing.Color.DarkViolet
            If lgGr Then xT = "<< # ist nicht verfügbar.! >>" Else xT = "<< # is not available.! >>"
            stb2.Items(0).Text = using1S(xT, "MKC-IONet")
            Exit Sub
        End If
        hasnotZero = False
        xK = "MKC-IONet: D-OUT: "

        For DOutLoop = 0 To D_OUT_cnt - 1
            xK = xK & using2S("# [#]", str0(DOutLoop, 2), CStr(D_OUT_data(DOutLoop).IO_Value))
            If DOutLoop < D_OUT_cnt - 1 Then xK = xK & " - "
            If D_OUT_data(DOutLoop).IO_Value <> 0 Then hasnotZero = True
        Next

        stb2.Items(0).Text = xK
        If hasnotZero Then
            stb2.Items(0).ForeColor = System.Drawing.Color.Red
        Else
            stb2.Items(0).ForeColor = System.Drawing.Color.DarkGreen
        End If


        If lvAlarms.ListItems.Count = 0 Then
            sh2.Text = ""
        Else
            xK = vbLf & vbLf & vbLf
            xT = CStr(lvAlarms.ListItems.Count)
            For DOutLoop = 1 To Len(xT)
                xK = xK & vbLf & " " & Mid(xT, DOutLoop, 1)
            Next
            sh2.Text = xK
        End If
    End Sub
	Private Sub alarmviewF_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		lvEvents.Refresh()
	End Sub
	Private Sub alarmviewF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		If eventArgs.KeyCode = System.Windows.Forms.Keys.F11 Then
			If Me.WindowState = FormWindowState.Minimized Then Exit Sub
			Timer2.Interval = 10
			Timer2.Enabled = True
		End If
    End Sub
    Private Sub alarmviewF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Error_Found As Boolean
        Me.Text = AppTitle
        Me.Tag = Me.Text
        Dim x As Integer
        Dim w As Integer
        Dim Kunden_Name As String = Get_Field("quadalin.ELS_Config", "Kunden_Name", "", Error_Found)
        If Error_Found Then GoTo Error_in_Load
        Dim s1 As String = ""
        If USE_MSSQL Then s1 = "MSSQL - "
        If USE_FBSQL Then s1 = "FBSQL - "
        Me.Text = Me.Tag.ToString & " - " & s1 & Kunden_Name
        karte = Read_VarConfig("C1", Error_Found)
        If Error_Found Then GoTo Error_in_Load
        If karte = "" Then karte = lg(3) 'Kartennummer
        leser = Read_VarConfig("C2", Error_Found)
        If Error_Found Then GoTo Error_in_Load
        If leser = "" Then leser = lg(4) 'Leser
        If Read_EventDesc() = False Then GoTo Error_in_Load
        If Read_ZEBucDesc() = False Then GoTo Error_in_Load
        If Read_XDevTypes() = False Then GoTo Error_in_Load
        DB_I8Version = valI(Read_VarConfig("I8", Error_Found))
        If Error_Found Then GoTo Error_in_Load
        Dim FileVersion As String

        With Me.lvEvents
            .SmallIcons = imgSmallIcons
            .ColumnHeaders.Add(lg(5), 115) 'Zeitpunkt, (Ereignis)
            .ColumnHeaders.Add(leser, 105)
            .ColumnHeaders.Add(karte, 85)
            .ColumnHeaders.Add(lg(6), 155) 'Sperrbereich
            .ColumnHeaders.Add(lg(7), 130) 'Meldung
            .ColumnHeaders.Add(lg(8), 65, System.Windows.Forms.HorizontalAlignment.Center) 'Text
            If SendDeviceAnz > 0 Then
                .ColumnHeaders.Add(Format2("--> " & lg(9), SendDevice.RemoteHost), 160) 'Meldung weiterleiten
                SendDeviceColumn = .ColumnHeaders.Count - 1
            End If
            If SendDeviceAnzMKC > 0 Then
                .ColumnHeaders.Add(Format2("--> MKC-IONet", SendDeviceMKC.RemoteHost), 160)
                SendDeviceColumnMKC = .ColumnHeaders.Count - 1
            End If
        End With
        With Me.lvAlarms
            .SmallIcons = imgSmallIcons
            .ColumnHeaders.Add(lg(5), 115) 'Zeitpunkt, (Alarm)
            .ColumnHeaders.Add(leser, 105)
            .ColumnHeaders.Add(karte, 85)
            .ColumnHeaders.Add(lg(6), 155) 'Sperrbereich
            .ColumnHeaders.Add(lg(7), 130) 'Meldung
            .ColumnHeaders.Add(lg(8), 65, System.Windows.Forms.HorizontalAlignment.Center) 'Text
            If SendDeviceAnz > 0 Then
                .ColumnHeaders.Add(Format2("--> " & lg(9), SendDevice.RemoteHost), 160) 'Meldung weiterleiten
            End If
            If SendDeviceAnzMKC > 0 Then
                .ColumnHeaders.Add(Format2("--> MKC-IONet", SendDeviceMKC.RemoteHost), 160)
            End If
        End With
        Me.Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "Width", CTwipsX(Me.Width))))
        Me.Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "Height", CTwipsY(Me.Height))))

        For x = 0 To lvEvents.ColumnHeaders.Count - 1
            w = CInt(GetSetting(AppTitle, "Settings", "ColWidth" & CStr(x + 1), CTwipsX(lvEvents.ColumnHeaders(x).Width)))
            If w < 600 Then w = 600 '1,0 cm
            lvEvents.ColumnHeaders(x).Width = CPixelsX(w)
            lvAlarms.ColumnHeaders(x).Width = CPixelsX(w)
        Next x

        If GetSetting(AppTitle, "Settings", "WindowState", CStr(FormWindowState.Normal)) = CStr(System.Windows.Forms.FormWindowState.Maximized) Then
            Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        End If
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2
        Me.Show() 'necassary for loading the Form
        ScreenMousePointer = 11 : pause(100)
        Check_AlarmData()
        FileVersion = using2I("Version #.#", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        If My.Application.Info.Version.Revision > 0 Then
            FileVersion = FileVersion & Chr(My.Application.Info.Version.Revision + Asc("`"))
        End If
        Try
            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppDir & "els5-alarm.exe")
            If fvi.FilePrivatePart > 0 Then
                FileVersion = FileVersion & " R" & fvi.FilePrivatePart
            End If

        Catch ex As Exception
            Dim xtext As String = ex.Message
        End Try
        stb2.Items.Item(1).Text = FileVersion
        If SendDeviceAnzMKC > 0 Then
            If Initialize_MKC_IONet() = False Then
                AutoConfirmAlarmMKC = 0
            End If
            Call IONet_StatusInfo()
        End If
        If Get_xDeviceEventZuo() = False Then GoTo Error_in_Load
        Call Refresh_List()
        If CancelRequest Then GoTo Error_in_Load
        Timer1.Interval = 10000 'alle 10 Sekunden
        Timer1.Enabled = True
        Timer4.Interval = 1000 'alle 1 Sekunden
        Timer4.Enabled = True
        ScreenMousePointer = 0
        alarmviewF_loaded = True
        Exit Sub '------
Error_in_Load:
        Me.Close()
    End Sub
    Private Sub alarmviewF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If RefreshActive Then CancelRequest = True : eventArgs.Cancel = True : Exit Sub
        If eventArgs.CloseReason = CloseReason.UserClosing Then
            Dim sMsg As String = lg(10)
        End If

        Timer1.Enabled = False
        Timer4.Enabled = False
        DisconnectQuadalin()
        Stop_els5db()
        If alarmviewF_loaded Then
            If Me.WindowState = FormWindowState.Normal Then
                SaveSetting(AppTitle, "Settings", "Width", CTwipsX(Me.Width))
                SaveSetting(AppTitle, "Settings", "Height", CTwipsY(Me.Height))
                SaveSetting(AppTitle, "Settings", "WindowState", CStr(System.Windows.Forms.FormWindowState.Normal))
            ElseIf Me.WindowState = FormWindowState.Minimized Then
                SaveSetting(AppTitle, "Settings", "WindowState", CStr(System.Windows.Forms.FormWindowState.Normal))
            ElseIf Me.WindowState = FormWindowState.Maximized Then
                SaveSetting(AppTitle, "Settings", "WindowState", CStr(System.Windows.Forms.FormWindowState.Maximized))
            End If

            Dim x As Integer
            For x = 0 To lvEvents.ColumnHeaders.Count - 1
                SaveSetting(AppTitle, "Settings", "ColWidth" & CStr(x + 1), CTwipsX(lvEvents.ColumnHeaders(x).Width))
            Next x
        End If
        lvAlarms.ListItems.Clear()
        lvAlarms.ColumnHeaders.Clear()
        lvAlarms.SmallIcons = Nothing
        lvEvents.ListItems.Clear()
        lvEvents.ColumnHeaders.Clear()
        lvEvents.SmallIcons = Nothing
        xDeviceEventZuo = Nothing
        xDeviceEventDOutZuo = Nothing
    End Sub
    Private Sub alarmviewF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        On Error Resume Next
        If CTwipsX(Me.Width) < 6000 Then Me.Width = CPixelsX(6000)
        If CTwipsY(Me.Height) < 4500 Then Me.Height = CPixelsY(4500)
        Dim ipicStatus_Height As Integer = CTwipsY(stb2.Height)
        With lvEvents
            .Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - CTwipsX(.Left))
            sh1.Top = CPixelsY(CTwipsY(.Top) + 15)
            Dim my_Height As Integer = CTwipsY(Me.ClientRectangle.Height) - (ipicStatus_Height + 60)
            .Height = CPixelsY(Int(my_Height / 2))
            sh1.Height = CPixelsY(CTwipsY(.Height) - 45)
            '
            lvAlarms.Top = CPixelsY(CTwipsY(.Height) + 60)
            sh2.Top = CPixelsY(CTwipsY(lvAlarms.Top) + 15)
        End With
        With lvAlarms
            .Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - CTwipsX(.Left))
            .Height = lvEvents.Height
            sh2.Height = CPixelsY(CTwipsY(.Height) - 45)
        End With
    End Sub
    Private Sub alarmviewF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        alarmviewF_loaded = False
    End Sub
    Private Sub lvAlarms_ColumnClickX(ByRef SortOk As Boolean) Handles lvAlarms.ColumnClickX
        Beep()
        SortOk = False
    End Sub
    Private Sub lvEvents_ColumnClickX(ByRef SortOk As Boolean) Handles lvEvents.ColumnClickX
        Beep()
        SortOk = False
    End Sub
    Private Sub lvEvents_DblClick() Handles lvEvents.DblClick
        If LogAlarmData = False Then Exit Sub
        Dim iRoot As ListViewItem = lvEvents.SelectedItem
        If iRoot Is Nothing Then Exit Sub
        Dim DialogResult As Windows.Forms.DialogResult
        Dim alarmtext As alarmtextF = New alarmtextF
        DialogResult = alarmtext.ShowDialog()
        pause(100)
        alarmtext.Dispose()
        alarmtext = Nothing
        If DialogResult = System.Windows.Forms.DialogResult.OK Then iRoot.ForeColor = System.Drawing.Color.Blue
    End Sub
    Private Sub lvAlarms_DblClick() Handles lvAlarms.DblClick
        Static LockDblClick As Boolean
        If LockDblClick Then Exit Sub
        If RefreshActive Then Exit Sub
        LockDblClick = True : lvAlarmsDblClick()
        LockDblClick = False
    End Sub
    Private Sub lvAlarmsDblClick(Optional ByVal DeleteOutStateItem As Boolean = False)
        Dim ldt As Boolean
        Dim xZeit As String
        Dim uLFDNR As Integer
        Dim SubNr As Integer
        Dim iRoot As System.Windows.Forms.ListViewItem
        Dim iRoot2 As System.Windows.Forms.ListViewItem

        Dim zIndex As Integer
        If DeleteOutStateItem Then
            zIndex = lvAlarms.Items.Count - 1
            If zIndex < 0 Then Exit Sub
            iRoot = lvAlarms.Items(zIndex)
        Else
            iRoot = lvAlarms.SelectedItem
            If iRoot Is Nothing Then Exit Sub
            If iRoot.Index > 0 Then
                MsgBox1(lg(11), MsgBoxStyle.Information, "")
                pause(100)
                lvAlarms.ListItems(0).EnsureVisible()
                lvAlarms.ListItems(0).Selected = True
                lvAlarms.ListItems(0).Focused = True
                Exit Sub
            End If
        End If
        uLFDNR = valI(iRoot.SubItems(5).Text)
        xZeit = SelectNow(ldt)
        WriteAlarmFile(uLFDNR, "AckDateTime", xZeit)
        ' Set up a ListView item to be inserted.
        iRoot2 = lvEvents.ListItems.Add(iRoot.Text, iRoot.ImageIndex)
        For SubNr = 1 To lvAlarms.ColumnHeaders.Count - 1
            iRoot2.SubItems.Add(iRoot.SubItems(SubNr))
        Next SubNr

        System.Windows.Forms.Application.DoEvents()
        iRoot2.EnsureVisible()
        iRoot2.Selected = True
        iRoot2.Focused = True

        lvAlarms.ListItems.RemoveAt(iRoot.Index)
        If DeleteOutStateItem Then
        Else
            Dim uK As String
            If SendDeviceAnzMKC > 0 Then
                uK = ReadAlarmFile(uLFDNR, "MKC_IONet1")
                If uK <> "" AndAlso Len(uK) = 18 AndAlso Mid(uK, 1, 7) = "D-OUT: " Then 'z.b: D-OUT: 15 [1 -> 0]
                    Dim doutnr As Integer = valI(Mid(uK, 8, 2))
                    Dim xAltNeu As String
                    Dim sMsg As String = ".........."
                    If D_OUT_data(doutnr).IO_Value = 0 Then xAltNeu = "[0 -> 0]" Else xAltNeu = "[1 -> 0]"
                    If Set_D_OUT_MKC_IONet(doutnr, False, sMsg) Then
                        iRoot2.SubItems(SendDeviceColumnMKC).Text = using2S("D-OUT: # #", str0(doutnr, 2), xAltNeu)
                    Else
                        iRoot2.SubItems(SendDeviceColumnMKC).Text = sMsg
                    End If
                    uK = iRoot2.SubItems(SendDeviceColumnMKC).Text
                    WriteAlarmFile(uLFDNR, "MKC_IONet0", uK)
                End If
            End If

            If Not lvAlarms.SelectedItem Is Nothing Then
                zIndex = lvAlarms.SelectedItem.Index
                lvAlarms.ListItems(zIndex).Selected = True
                lvAlarms.ListItems(zIndex).Focused = True
            End If
        End If
        iRoot2 = Nothing : iRoot = Nothing
        If lvAlarms.ListItems.Count = 0 Then
            sh2.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFC0)
            stb2.Items(0).Text = ""
        Else
            stb2.Items(0).Text = using1S(lg(2), CStr(lvAlarms.ListItems.Count))
        End If
        Call IONet_StatusInfo()

        If OutStateItemRemoved Then
            lvEvents.SortKey = 5 : lvEvents.Sort() : lvEvents.SortKey = -1
            If lvAlarms.ListItems.Count = 0 Then OutStateItemRemoved = False
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Static mRecursive1Flag As Boolean
        If mRecursive1Flag Then Exit Sub
        mRecursive1Flag = True
        Dim i1 As Boolean
        If Lfd_Nr = 0 Then
            If ScreenMousePointer = 0 Then
                ScreenMousePointer = 11 : i1 = True
            End If
        End If
        Call Refresh_List()
        Call IONet_StatusInfo()
        If i1 Then ScreenMousePointer = 0
        If CancelRequest Then Timer1.Enabled = False : Timer4.Enabled = False : Me.Close()
        mRecursive1Flag = False
    End Sub
    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        MousePointer = 11
        loginF.Tag = ""
        MousePointer = 0
        Dim LoginD As loginF
        LoginD = New loginF
        Call LoginD.ShowDialog()
        pause(100)
        LoginD.Dispose()
        LoginD = Nothing
        If LoginOk Then
            System.Windows.Forms.Application.DoEvents()
            eventzuoF.ShowDialog()
            pause(100)
            eventzuoF.Dispose()
        End If
    End Sub
    Private Sub Timer3_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer3.Tick
        If Not xTimer3(0, 2) Then Exit Sub
        If CancelRequest Or RefreshActive Or ConnectInProgress Or ALARM2.UserConnected Then Exit Sub
        If lvAlarms.Count = 0 Then Timer3.Enabled = False : Exit Sub
        lvAlarms.ListItems(0).Selected = True
        lvAlarms.ListItems(0).Focused = True
        lvAlarms_DblClick()
        Timer3.Enabled = lvAlarms.Count > 0
    End Sub
    Private Sub Timer4_Tick(sender As System.Object, e As System.EventArgs) Handles Timer4.Tick
        Static mRecursive4Flag As Boolean
        If CancelRequest Or RefreshActive Or ConnectInProgress Or ALARM2.UserConnected Then Exit Sub
        If mRecursive4Flag Then Exit Sub
        mRecursive4Flag = True
        Dim f1 As Short
        Dim a1 As String = "CHECK_ALARM5_EVENT" & vbNullChar
        f1 = GlobalFindAtom(a1)
        If f1 Then
            Timer1_Tick(Me, New System.EventArgs)
            f1 = GlobalDeleteAtom(f1)
        End If
        mRecursive4Flag = False
    End Sub
End Class
