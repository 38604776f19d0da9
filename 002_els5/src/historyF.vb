' Shows the event history in the lvHistory list view and manages how that window loads, refills,
' resizes and closes. Load restores the saved size and state, builds the columns, and sets the
' localized menu and toolbar texts. Shown runs a one-time setup: a Tag index above 0 loads events
' straight away, while index 0 first shows the searchF dialog and then either loads from the
' chosen event number, switches to a delete-only layout for DBA users, or closes the window. Every
' close goes through a 40 ms timer whose tick calls Unload, so the cancelled user close and the
' real close are separate passes through FormClosing. Resizing is debounced by a second timer
' before columns are refitted, and the delete command removes events older than MaxListMonths
' months inside a transaction.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Friend Class historyF
   Inherits System.Windows.Forms.Form

   '-------------------------------------------------------------------------------
   '       Module     : historyF.frm
   '       Date       : 01.03.2007
   '
   '       Description: history screen
   '
   '       Changes: 01.03.2007, neu
   '-------------------------------------------------------------------------------

   Private Const LISTVIEW_BUTTON As Short = 8
   ''' <summary>
   ''' Width of the two date and time columns; also passed to FitColumnWidth0 at setup and after
   ''' each resize.
   ''' </summary>
   Private Const CW45 As Integer = 220

   ''' <summary>
   ''' Closing is deferred to this timer's tick, so Unload runs outside the handler that asked for
   ''' the close.
   ''' </summary>
   Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
   ''' <summary>
   ''' Ticks every 10 ms after a resize until xResizeTimer reports that resizing has paused.
   ''' </summary>
   Private WithEvents ResizeTimer As New System.Windows.Forms.Timer

   Private imgList1 As ImageList
   Private imgList2 As ImageList

   ''' <summary>
   ''' Find window instance that Find_lv works with and that Unload releases through
   ''' UnloadNewFindLvF.
   ''' </summary>
   Private f1 As findlvF

   ''' <summary>
   ''' FormClosing lets a close through only when this is not ulUser; Load sets ulLoading, and the
   ''' end of Shown sets ulUser.
   ''' </summary>
   Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

   Private FormMousePtr As Integer
   Private xDeviceList As String

   ''' <summary>
   ''' Event number passed to Get_Events_lv1: the global xLfdNr for indexed instances, the searchF
   ''' result for index 0, or -1 in delete mode; Refresh reuses it.
   ''' </summary>
   Private xxLfdNr As Integer
   ''' <summary>
   ''' Parsed from Tag in Shown; 0 is the search-driven instance, and a value above 0 hides search
   ''' and refresh; also indexes historyFX_loaded.
   ''' </summary>
   Private me_Index As Integer

   Private FormHelpContextID As Integer

   ''' <summary>
   ''' True from Load until Shown, so the Resize handler ignores the resizes caused by restoring
   ''' size and state.
   ''' </summary>
   Private LoadingForm As Boolean
   ''' <summary>
   ''' Makes the Shown setup run once; Unload clears it.
   ''' </summary>
   Private InitDone As Boolean
   Private EscKeyDown As Boolean
   Private FormLoaded As Boolean

   ''' <summary>
   ''' Sets ulUnload here, but Unload sets it again before Close, so a later reset to ulUser by
   ''' Shown does not block the close.
   ''' </summary>
   Private Sub StartUnloadTimer()
      '
      ' timer to Unload form
      '
      UnloadTimer.Interval = 40
      UnloadTimer.Enabled = True
      UnloadMode = UnloadModeEnum.ulUnload
   End Sub

   ''' <summary>
   ''' Cleanup runs only if Load ran; Close is always called, and the ulUnload mode lets that second
   ''' FormClosing pass through.
   ''' </summary>
   Public Sub Unload()
      If FormLoaded Then
         ' While the event connection is up, it is dropped and any open searchF is unloaded with
         ' it.
         If EvtConnected Then
            EvtDisconnectQuadalin()
            If searchF_loaded Then
               searchF.Unload()
            End If
         End If

         ' The main window is shown again unless a modem or direct connection form is active.
         If (Not els5F.Visible) AndAlso Not (modemconnectF_active Or directconnectF_active) Then
            els5F.Visible = True
         End If

         UnloadNewFindLvF(f1)
         '
         ' save form pos and form size
         '
         If Not Me.WindowState = FormWindowState.Minimized Then
            If Me.WindowState = FormWindowState.Maximized Then
               SaveSetting(AppTitle, "Settings", "historyF_WindowState", CStr(FormWindowStateConstants.vbMaximized))
            Else
               SaveSetting(AppTitle, "Settings", "historyF_PWidth", CStr(Me.Width))
               SaveSetting(AppTitle, "Settings", "historyF_PHeight", CStr(Me.Height))
               SaveSetting(AppTitle, "Settings", "historyF_WindowState", CStr(FormWindowStateConstants.vbNormal))
            End If
         End If

         ' Clearing InitDone lets Shown run the full setup again if this instance is shown again.
         InitDone = False
         historyFX_loaded(me_Index) = False

      End If

      UnloadMode = UnloadModeEnum.ulUnload
      Me.Close()

   End Sub

   '
   ' Set FormMousePtr
   '
   Private Property MousePointer() As Integer
      Get
         MousePointer = FormMousePtr
      End Get
      Set(ByVal Value As Integer)
         ' Only vbDefault, 11 and 13 are accepted; any other value raises run-time error 5 after
         ' FormMousePtr has already been stored.
         FormMousePtr = Value
         Select Case FormMousePtr
            Case vbDefault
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

   '
   ' Help: HelpContext and HelpFile
   '
   Public Property HelpContextID() As Integer
      Get
         HelpContextID = FormHelpContextID
      End Get
      Set(ByVal Value As Integer)
         FormHelpContextID = Value
      End Set
   End Property

   '
   ' evaluate DeviceList
   '
   Public Property DeviceList() As String
      Get
         DeviceList = xDeviceList
      End Get
      Set(ByVal Value As String)
         xDeviceList = Value
      End Set
   End Property

   '
   ' Keys
   '
   Private Sub historyF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

      ' The three modifier flags combine to 0 only when none of them is held.
      If (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) = 0 Then
         '
         ' handle F1 Key without Shift, Ctrl or Alt
         '
         Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
               els5F.ShowHelpContextID(HelpContextID)
         End Select

         '
         ' handle Esc Key KeyDown
         '
         Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.Escape
               ' Records that Escape went down on this form, so KeyUp closes only when the press
               ' also started here and not in a dialog that has just closed.
               EscKeyDown = True
            Case Else
               EscKeyDown = False
         End Select
      End If

   End Sub

   '
   ' handle Esc Key KeyUp
   '
   Private Sub historyF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
      Select Case eventArgs.KeyCode
         Case System.Windows.Forms.Keys.Escape
            If (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) = 0 Then
               If EscKeyDown Then
                  StartUnloadTimer()
               End If
            End If
      End Select
   End Sub

   '
   ' Form activate
   '
   Private Sub historyF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

      Dim rc As System.Windows.Forms.DialogResult

      ' Reset on every Shown, so a stale Escape press from earlier cannot close the window.
      EscKeyDown = False

      If InitDone Then Exit Sub

      '
      ' set mouse pointer
      '
      MousePointer = 11

      ' The caller's Tag picks the instance; a secondary instance hides toolbar items 5 and 13
      ' along with the matching search and refresh menus.
      me_Index = valI(Me.Tag, False)
      If me_Index > 0 Then
         Me.Text = ELS_5.ELS5_INFO + LG(629) + " (...)"
         tbToolBar.Items(5).Visible = False
         tbToolBar.Items(13).Visible = False
         mSearch.Visible = False
         mView_x1.Visible = False
         mView_Refresh.Visible = False
      End If
      ' Marks this slot as open; Unload clears the same slot.
      historyFX_loaded(me_Index) = True

      ' From here on, resizes start the debounce timer.
      LoadingForm = False

      '
      ' set listview active
      '
      lvHistory.Visible = True

      '
      ' set column size
      '
      lvHistory.FitColumnWidth0(5, CW45)
      Me.Refresh()

      '
      ' listview key controls OK (Find)
      '
      lvHistory.Tag = "Key_nothing"

      '
      ' set Init to true
      '
      InitDone = True

      ' Item 11 is the details-view button (list mode 3 plus LISTVIEW_BUTTON).
      CType(tbToolBar.Items(11), System.Windows.Forms.ToolStripButton).Checked = True
      If me_Index > 0 Then

         '
         ' get events
         '
         xxLfdNr = xLfdNr
         ' Uses the global xLfdNr and the DeviceList set by the caller; DeviceList is cleared
         ' afterwards so it is not used a second time.
         Get_Events_lv1(me_Index, lvHistory, sb1, False, xxLfdNr, DeviceList)
         DeviceList = ""
         ' A failure to focus the list is ignored.
         On Error Resume Next
         lvHistory.Focus()
         On Error GoTo 0

      Else

         ' Any searchF already open is unloaded first, so the dialog starts from a fresh load.
         If searchF_loaded Then
            searchF.Unload()
            pause(100)
         End If
         MousePointer = vbDefault

         '
         ' show searchF
         '
         rc = searchF.ShowDialog
         pause(100)

         '
         ' unload form, null-modem and direct-connect not searchF_loaded
         '
         If Not searchF_loaded Then
            StartUnloadTimer()
            GoTo Exit_Form_Activate
         End If

         ' Cancel means delete mode for a DBA who is offline: only the delete and exit buttons
         ' stay, the list view uses List mode, and events are fetched with number -1. Anyone else
         ' closes the window.
         If rc = System.Windows.Forms.DialogResult.Cancel Then
            '
            ' delete form
            '
            If UserIsDBA And Not (EvtConnected Or ELSLINE_ONLINE2) Then
               mFile_Delete.Visible = True
               tbToolBar.Items(2).Visible = True
               tbToolBar.Items(1).Visible = False
               tbToolBar.Items(5).Visible = False
               tbToolBar.Items(10).Visible = False
               tbToolBar.Items(11).Visible = False
               tbToolBar.Items(13).Visible = False
               mFile_Print.Visible = False
               mSearch.Visible = False
               mView.Visible = False
               lvHistory.View = System.Windows.Forms.View.List
               searchF.cbEreignisNr.ListIndex = 0
               xxLfdNr = -1
            Else
               StartUnloadTimer()
               GoTo Exit_Form_Activate
            End If
         ElseIf rc = System.Windows.Forms.DialogResult.OK Then
            ' On OK, Mid from position 4 drops the first three characters of searchF.Tag before
            ' valI converts the rest to the event number.
            xxLfdNr = valI(Mid(searchF.Tag, 4), False)
         Else
            StartUnloadTimer()
            GoTo Exit_Form_Activate
         End If

         Me.Refresh()
         MousePointer = 11
         Get_Events_lv1(me_Index, lvHistory, sb1, True, xxLfdNr, "")

      End If

      MousePointer = vbDefault

Exit_Form_Activate:
      ' Every path, including those that started the unload timer, ends here with ulUser restored.
      UnloadMode = UnloadModeEnum.ulUser

   End Sub

   '
   ' set form active
   '
   Private Sub historyF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
      ' Automatic back-colour setting on the list is turned on while the form is active and off
      ' while it is inactive.
      lvHistory.DisableBackColorAutoSet = False
   End Sub

   Private Sub historyF_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
      lvHistory.DisableBackColorAutoSet = True
   End Sub

   '
   ' load form
   '
   Private Sub historyF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

      ' Guards against a second Load; Disposed clears the flag.
      If FormLoaded Then Exit Sub
      FormLoaded = True

      '
      ' set Unload Mode
      '
      UnloadMode = UnloadModeEnum.ulLoading

      LoadingForm = True

      '
      ' set form size
      '
      Me.Width = valI(GetSetting(AppTitle, "Settings", "historyF_PWidth", "660"), False)
      ' Defaults are 660 x 420, and each side is clipped to the primary screen. For example, a
      ' stored width of 2000 on a 1920-wide screen becomes 1920.
      Me.Height = valI(GetSetting(AppTitle, "Settings", "historyF_PHeight", "420"), False)
      '
      If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width
      If Me.Height > Screen.PrimaryScreen.Bounds.Height Then Me.Height = Screen.PrimaryScreen.Bounds.Height
      CenterToScreen()

      '
      ' listview icons
      '
      imgList1 = imgLargeIcons
      imgList2 = imgSmallIcons
      lvHistory.Icons = imgList1
      lvHistory.SmallIcons = imgList2
      Me.Text = ELS_5.ELS5_INFO + LG(629)
      lblTitle.Text = ""
      lvHistory.DisplayFind = False

      '
      ' add column headers
      '
      With lvHistory
         ' Stays 0 unless debug mode is on; then 13 pixels are added to the event-text and
         ' user-info columns.
         Dim csubtypeplus As Integer
         If DO_DEBUGMODE Then
            csubtypeplus = 13
         End If
         '
         ' Ereignis-Text
         '
         .ColumnHeaders.Add(ELS_5.LG(639), 112 + csubtypeplus)

         '
         ' Leser-Nr
         '
         .ColumnHeaders.Add(ELS_5.leser, MaxI(80, DEVICE1.LeserNrLen * 7), System.Windows.Forms.HorizontalAlignment.Center)

         '
         ' Stamm-Info
         '
         .ColumnHeaders.Add(ELS_5.LG(255), 140)

         '
         ' Karten-Nr
         '
         .ColumnHeaders.Add(ELS_5.karte, MaxI(80, STAMM1.KartenNrLen * 7), System.Windows.Forms.HorizontalAlignment.Center)

         '
         ' Datum, Zeit
         '
         .ColumnHeaders.Add(ELS_5.LG(632), CW45)
         .ColumnHeaders.Add(ELS_5.LG(633), CW45)

         ' DBA users get three extra columns, inserted after the date and time columns.
         If UserIsDBA Then
            '
            ' Userinfo
            '
            .ColumnHeaders.Add(ELS_5.LG(640), 103 + csubtypeplus)

            '
            ' archiviert
            '
            .ColumnHeaders.Add(ELS_5.LG(169), 50, System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(ELS_5.LG(359), 56, System.Windows.Forms.HorizontalAlignment.Center)
         End If

         '
         ' Ereignis-Nr
         '
         .ColumnHeaders.Add(ELS_5.LG(641), 63, System.Windows.Forms.HorizontalAlignment.Center)

         If ShowMandant Then
            .ColumnHeaders.Add(LG(291), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center)
         End If

         ' Index 5 is the second CW45 column (time), counting from 0. Adding columns in front of
         ' it changes which column this call and ResizeTimer_Tick adjust.
         .FitColumnWidth0(5, 220)

      End With

      mFile.Text = LG(17)
      mFile_Print.Text = LG(20)
      mFile_Delete.Text = LG(27)
      mFile_Exit.Text = LG(6)
      mSearch.Text = LG(42)
      mSearch_Find.Text = LG(42)
      mSearch_FindNext.Text = LG(934)
      mSearch_Search.Text = LG(935)
      mView.Text = LG(28)
      mView_ListMode(0).Text = LG(29)
      mView_ListMode(1).Text = LG(30)
      mView_ListMode(2).Text = LG(31)
      mView_ListMode(3).Text = LG(32)
      mView_Refresh.Text = LG(33)

      With tbToolBar
         .ImageList = imgButtonIcons
         '
         ' ## print button
         '
         .Items(1).ToolTipText = TTText(mFile_Print.Text)
         .Items(1).ImageIndex = 0
         '
         ' ## delete button
         '
         .Items(2).ToolTipText = TTText(mFile_Delete.Text)
         .Items(2).ImageIndex = 1
         '
         ' ## exit button
         '
         .Items(3).ToolTipText = TTText(mFile_Exit.Text)
         .Items(3).ImageIndex = 2
         '
         ' ## text button
         '
         .Items(5).ToolTipText = TTText(mSearch_Search.Text)
         .Items(5).ImageIndex = 3
         '
         ' ## view mode button
         '
         .Items(8).ToolTipText = TTText(mView_ListMode(0).Text)
         .Items(8).ImageIndex = 4
         .Items(9).ToolTipText = TTText(mView_ListMode(1).Text)
         .Items(9).ImageIndex = 5
         .Items(10).ToolTipText = TTText(mView_ListMode(2).Text)
         .Items(10).ImageIndex = 6
         .Items(11).ToolTipText = TTText(mView_ListMode(3).Text)
         .Items(11).ImageIndex = 7
         '
         ' ## refresh button
         '
         .Items(13).ToolTipText = mView_Refresh.Text
         .Items(13).ImageIndex = 8
      End With
      '
      ' HelpContextID
      '
      HelpContextID = 6310

      '---------------------------------------------------------------------------
      ' other identifiers
      '

      EscKeyDown = False

      ' The window state is applied last, after size and centering, and is converted from the
      ' stored VB6 constant by CFormWindowState.
      WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "historyF_WindowState", CStr(FormWindowStateConstants.vbNormal)), False))

   End Sub

   '
   ' form resize
   '
   Private Sub historyF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
      If Not LoadingForm Then

         ' Mode 1 restarts the 400 ms window on every resize. During a drag, each new resize
         ' pushes the column refit back, and it runs about 400 ms after the last one.
         xResizeTimer(400, 1)
         '
         ' start resize timer
         '
         If Not ResizeTimer.Enabled Then
            ResizeTimer.Interval = 10
            ResizeTimer.Enabled = True
         End If
      End If

   End Sub

   '
   ' unload form by close button or by control box
   '
   Private Sub historyF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
      ' A user close (control box, Alt+F4) is cancelled and turned into a deferred Unload. A close
      ' issued by Unload carries ulUnload and goes ahead.
      Dim Cancel As Boolean = eventArgs.Cancel
      '
      ' set Unload Mode
      '
      If UnloadMode = UnloadModeEnum.ulUser Then
         StartUnloadTimer()
         Cancel = True
      End If
      eventArgs.Cancel = Cancel
   End Sub

   '
   ' form disposed
   '
   Private Sub historyF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
      ' Lets Load run again if the form is recreated.
      FormLoaded = False
   End Sub

   '
   ' List column click
   '
   Private Sub lvHistory_ColumnClickX1(ByRef SortOk As Boolean) Handles lvHistory.ColumnClickX
      ' Sorting by column is refused; the list keeps the order in which it was filled.
      SortOk = False
      BeepZ()
   End Sub

   '
   ' Edit Stamm from Historie
   '
   Private Sub lvHistory_DblClick() Handles lvHistory.DblClick

      '
      ' exit if no item selected or online
      '
      If lvHistory.SelectedItem Is Nothing Or EvtConnected Then
         BeepZ()
         Exit Sub
      End If
      '
      ' set mouse pointer
      '
      MousePointer = 11
      '
      ' get stamm from lvHistory
      '
      Dim System As String = ""
      Dim StammNr As Integer
      Dim s As String
      ' The item name minus its first two characters is the event key. On failure, a StammNr of 0
      ' gives one message, and any other value gives a message that includes the number.
      If Not HISTORY1.Get_StammFromEvent(Mid(lvHistory.SelectedItem.Name, 3), StammNr, System) Then
         If StammNr = 0 Then
            s = LG(642)
         Else
            s = LG(643) + vbCrLf
            s = s + using1I(LG(644), StammNr)
         End If
         MsgBox1(s, MsgBoxStyle.Information, "")
         MousePointer = vbDefault
         Exit Sub
      End If

      '
      ' unload stammF if StammTyp is different
      '
      If stammF_loaded Then
         If stamm.StammTyp.Value <> System Then
            stammF.Unload()
         End If
      End If
      '
      ' edit stamm
      '
      Edit_Stamm(StammNr, System, False)
      '
      ' reset mouse pointer
      '
      MousePointer = vbDefault

   End Sub

   '
   ' KeyPressX
   '   Chr(13)  edit values of selected line
   '
   Private xEnter1 As Boolean
   Private Sub lvHistory_KeyPressX(ByRef KeyAscii As Integer) Handles lvHistory.KeyPressX
      Select Case KeyAscii
         Case 13 'vbKeyReturn
            ' Zeroing KeyAscii consumes the Enter key, so the list view does not also handle it.
            KeyAscii = 0
            If Not xEnter1 Then
               xEnter1 = True
               Call lvHistory_DblClick()
               xEnter1 = False
            End If
      End Select
   End Sub
   '
   ' find
   '
   Private Sub lvHistory_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvHistory.xStartFind
      Find_lv(Me, f1, lvHistory, FindNext)
      ' Reports back through the ByRef argument that the find window is now loaded.
      findlvF_loaded = True
   End Sub

   '
   ' delete events
   '
   Public Sub mFile_Delete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Delete.Click
      Dim xDate As String
      Dim s As String

      ' DateString is mm-dd-yyyy, so characters 7 to 10 are the year and 1 to 2 the month. The
      ' loop steps back MaxListMonths months and wraps into the previous year; for example, month
      ' 2 with 3 months back gives month 11 of the year before.
      xDate = DateString
      Dim year1 As Integer = valI(Mid(xDate, 7, 4), False)
      Dim month1 As Integer = valI(Mid(xDate, 1, 2), False)
      For i As Integer = 1 To MaxListMonths
         month1 = month1 - 1
         If month1 = 0 Then
            month1 = 12
            year1 = year1 - 1
         End If
      Next
      ' Display form of the cutoff (1.mm.yyyy), used in the messages.
      xDate = "1." & str0(month1, 2) & "." & year1

      If MsgBox1(using1S(LG(645), xDate), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
         Exit Sub
      End If
      '
      ' set mouse pointer
      '
      MousePointer = 11

      Dim xxDateTo As String
      Dim xxDate As String
      Dim xxNext As Boolean
      Dim xxDelete As Boolean
      Dim xxDateMin As String
      Dim xxDateMinI As String = ""
      Dim xxDateToI As String
      Dim anz2 As Integer
      '
      xxDateTo = year1 & "-" & str0(month1, 2) & "-01 00:00:00"

      ' xxNext set to True signals a failed query and ends the command.
      xxDateMin = Get_Field("quadalin.Ereignisse", "min(EreignisDatum)", "", xxNext, False)
      If xxNext Then
         GoTo Exit_lvHistory_Delete_Click
      End If
      If xxDateMin <> "" Then
         ' The first ten characters of the oldest date, without dashes, form an eight-digit
         ' yyyymmdd number compared with the cutoff built the same way. An empty result (no
         ' events) leaves xxDelete False.
         xxDateMinI = Replace(Mid(xxDateMin, 1, 10), "-", "", 1, -1, CompareMethod.Text)
         xxDateToI = year1 & str0(month1, 2) & "01"
         xxDelete = CInt(xxDateMinI) < CInt(xxDateToI)
      End If
      '
      ' nothing to delete
      '
      If Not xxDelete Then
         MsgBox1(LG(647), MsgBoxStyle.Information, "")
         GoTo Exit_lvHistory_Delete_Click
      End If

      ' Number of days between the oldest event and the cutoff, shown in the second confirmation.
      anz2 = SelectDaysToDay(xxDateMin, xxDateTo, xxNext)
      If xxNext Then
         GoTo Exit_lvHistory_Delete_Click
      End If
      s = using2S(LG(1336), xDate, CStr(anz2)) + vbCrLf + LG(1337) + vbCrLf + vbCrLf + LG(1338)
      If MsgBox1(s, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
         GoTo Exit_lvHistory_Delete_Click
      End If

      ' The event tables must be locked before any delete; if locking fails, nothing is deleted.
      If Not HISTORY1.Lock_EventTables Then
         GoTo Exit_lvHistory_Delete_Click
      End If

      xxDate = using1S(LG(646), xDate)
      '
      Dim anz As Integer = 0
      '
      Dim nextOK1 As Boolean
      Dim where As String

      where = using2S("delete from # where EreignisDatum < #", "quadalin.Ereignisse", Convert_DateTime(xxDateTo))
      ' Events are deleted first, then their info rows. Only a successful commit of both keeps the
      ' change, and any failure rolls back.
      If SQL_ExecDeleteStatement(TBL_EREIGNIS, "", xxDate, where, 100, nextOK1, bediener, anz, False) Then

         '
         where = using2S("delete from # where (EreignisDatum < #)", "quadalin.Ereignis_Infos", Convert_DateTime(xxDateTo))
         ' Info rows with EreignisInfoNr 0 are kept even when older than the cutoff.
         where = where + " and not (EreignisInfoNr = 0)"
         If Not SQL_ExecDeleteStatement(TBL_EREIGNISINFO, "", "", where, 100, nextOK1, "", -1, False) Then
            Rollback()
            GoTo Exit_lvHistory_Delete_Click
         End If

         If Commit() Then
            '
            ' Ereignisse gelöscht: ok
            '
            MsgBox1(using1S(LG(648), xDate), MsgBoxStyle.Information, "")
            '
            ' update searchF
            '
            If searchF_loaded Then
               ' searchF is unloaded so its next showing reloads without the deleted events.
               searchF.Unload()
            End If
         Else
            Rollback()
            GoTo Exit_lvHistory_Delete_Click
         End If

         '
         ' Send d1 = '1.1.96' to online
         '
         xDate = "'" & year1 & "-" & str0(month1, 2) & "-01'"
         If Write_VarConfig("D1", xDate, True) Then
            Send_OnlineCmd("ED", 0, 0, "null", True, 0, False)
            ' EventDeleteDone is set only when ELSLINE_ONLINE2 is off.
            EventDeleteDone = Not ELSLINE_ONLINE2
         End If
      Else
         Rollback()
      End If

Exit_lvHistory_Delete_Click:
      MousePointer = vbDefault

   End Sub

   '
   ' exit button
   '
   Public Sub mFile_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Exit.Click
      StartUnloadTimer()
   End Sub

   '
   ' print button
   '
   Public Sub mFile_Print_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Print.Click
      Dim IniFileName As String

      ' The print settings file is per session, and a secondary instance embeds its index, so
      ' parallel windows do not share one file.
      If me_Index = 0 Then
         IniFileName = TS_SESSION_ID & "history.$$$"
      Else
         IniFileName = TS_SESSION_ID & using1I("history#.$$$", me_Index)
      End If
      Print_ListView_lv(Me, lvHistory, LG(629), lblTitle.Text, IniFileName, False)
   End Sub

   '
   ' search button
   '
   Public Sub mSearch_Find_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mSearch_Find.Click
      lvHistory.ShowFindWindow(False)
   End Sub

   '
   ' findnext button
   '
   Public Sub mSearch_FindNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mSearch_FindNext.Click
      lvHistory.ShowFindWindow(True)
   End Sub

   '
   ' ##### M_Search_Search_Click
   '
   Public Sub mSearch_Search_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mSearch_Search.Click
      ' Secondary instances cannot search, in line with the search controls hidden in Shown.
      If me_Index > 0 Then Exit Sub
      Dim rc As System.Windows.Forms.DialogResult
      '
      ' show searchF
      '
      rc = searchF.ShowDialog
      DoEvents(False)
      If rc = System.Windows.Forms.DialogResult.OK Then
         '
         ' set event no.
         '
         xxLfdNr = valI(Mid(searchF.Tag, 4), False)
         '
         ' get events
         '
         MousePointer = 11
         Get_Events_lv1(me_Index, lvHistory, sb1, True, xxLfdNr, "")
         MousePointer = vbDefault
      End If
   End Sub

   '
   ' ##### M_ViewListMode_Click
   '
   Public Sub mView_ListMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_ListMode.Click
      ' The current view's menu item and toolbar button are unchecked before the new one is
      ' checked, so exactly one mode shows as checked.
      Dim Index As Short = mView_ListMode.GetIndex(eventSender)
      Dim iview As Integer = CToVb6LvView(lvHistory.View)
      mView_ListMode(iview).Checked = False
      CType(tbToolBar.Items(iview + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = False

      lvHistory.View = CToVb8LvView(Index)
      mView_ListMode(Index).Checked = True
      CType(tbToolBar.Items(Index + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True

   End Sub

   '
   ' ##### M_View_Refresh_Click
   '
   Public Sub mView_Refresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_Refresh.Click

      If me_Index > 0 Then Exit Sub

      MousePointer = 11
      '
      ' change view to details view
      '
      If Not mView_ListMode(3).Checked Then
         mView_ListMode_Click(mView_ListMode(3), New System.EventArgs())
      End If
      Get_Events_lv1(me_Index, lvHistory, sb1, True, xxLfdNr, "")
      lvHistory.Focus()
      MousePointer = vbDefault

   End Sub

   '
   ' ## toolbar click
   '
   Private Sub tbToolBar_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click, _tbToolBar_Button9.Click, _tbToolBar_Button10.Click, _tbToolBar_Button11.Click, _tbToolBar_Button12.Click, _tbToolBar_Button13.Click, _tbToolBar_Button14.Click
      Dim Button As System.Windows.Forms.ToolStripItem = eventSender
      ' Buttons are dispatched by their Tag text; a button with any other Tag does nothing.
      Select Case CStr(Button.Tag)
         Case "Print"
            mFile_Print_Click(mFile_Print, New System.EventArgs())
         Case "Delete"
            mFile_Delete_Click(mFile_Delete, New System.EventArgs())
         Case "Exit"
            mFile_Exit_Click(mFile_Exit, New System.EventArgs())
         Case "Search"
            mSearch_Search_Click(mSearch_Search, New System.EventArgs())
         Case "ViewLarge"
            mView_ListMode_Click(mView_ListMode(0), New System.EventArgs())
         Case "ViewSmall"
            mView_ListMode_Click(mView_ListMode(1), New System.EventArgs())
         Case "ViewList"
            mView_ListMode_Click(mView_ListMode(2), New System.EventArgs())
         Case "ViewDetails"
            mView_ListMode_Click(mView_ListMode(3), New System.EventArgs())
         Case "Refresh"
            mView_Refresh_Click(mView_Refresh, New System.EventArgs())
      End Select
   End Sub

   ''' <summary>
   ''' Debounce state is kept in Static variables shared by all calls. Mode 1 arms the timer with
   ''' the start tick and a length. Mode 2 returns True once the length has elapsed or the tick
   ''' counter has wrapped (t1 &gt; t2); otherwise it returns False.
   ''' </summary>
   Private Function xResizeTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
      Static t1, tc As Integer
      Select Case mode
         Case 1
            t1 = Get_TickCount()
            tc = msec
         Case 2
            Dim t2 As Integer = Get_TickCount()
            If t1 > t2 OrElse t2 - t1 >= tc Then
               ' Zeroing tc makes every later mode 2 call return True until mode 1 arms the timer
               ' again.
               tc = 0
               xResizeTimer = True
            End If
      End Select
   End Function

   Private Sub ResizeTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ResizeTimer.Tick
      If xResizeTimer(0, 2) Then
         '
         ' disable resize timer
         '
         ResizeTimer.Enabled = False
         ' Refits the columns once the size has stayed unchanged for the debounce period.
         lvHistory.FitColumnWidth0(5, CW45)
      End If
   End Sub

   Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
      ' The timer is stopped before Unload, so the unload runs once per StartUnloadTimer call.
      UnloadTimer.Enabled = False
      Unload()
   End Sub

End Class
