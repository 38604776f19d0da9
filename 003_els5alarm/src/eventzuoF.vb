' Lets the user view, for each alarm device, the events it reports and, when D_OUT_cnt is above
' zero, bind each event to a D-OUT output. Load_Devices fills lvDevices on form load, and Timer1
' then triggers the device-click handler once the form is visible. lvDevices_ClickX decodes the
' selected device's Tag, a string of two-digit hex event codes, into lvEvents and merges in the
' DOUT entry from the alarm ini file. SetNewDOutValue edits the D-OUT column in place and raises
' DOUT_Changed. cmdSave_Click writes that column back as the device's DOUT ini entry.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Friend Class eventzuoF
  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Set once eventxdevF has been shown, so that closing this form disposes that dialog only if it
  ''' was opened.
  ''' </summary>
  Private eventxdevF_loaded As Boolean

  ''' <summary>
  ''' True while the D-OUT column holds edits not yet written to the ini file; switching device
  ''' discards them.
  ''' </summary>
  Private DOUT_Changed As Boolean

  ''' <summary>
  ''' Returns True only when every row was added; an early exit returns False and may leave the list
  ''' partly filled.
  ''' </summary>
  Private Function Load_Devices() As Boolean
    Dim mVRA, mCR, mCK As Boolean
    Dim AA(,) As String
    Dim mSource As String = "quadalin.VDevices"
    Dim mFields As String = "DeviceNr,DeviceTyp,Beschreibung,DT_Beschreibung,DX_C4"
    Dim mSort As String = "order by DeviceTyp,Beschreibung,LeserNr"
    Dim mCondition As String
    ' Newer database versions admit more device types. From 50000 on, types 2D and 6D are added
    ' outside the parenthesised clause, so they are listed even without LineNr > 0.
    If DB_I8Version >= 50000 Then
      mCondition = "where ((LineNr > 0) and DeviceTyp in ('11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','71'))"
      mCondition = mCondition & " or DeviceTyp in ('2D','6D')"
    ElseIf DB_I8Version >= 40000 Then
      mCondition = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F')"
    ElseIf DB_I8Version >= 30200 Then
      mCondition = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','32','34')"
    ElseIf DB_I8Version >= 30100 Then
      mCondition = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','32')"
    ElseIf DB_I8Version >= 20104 Then
      mCondition = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18')"
    Else
      mCondition = "where status = 1 and DeviceTyp in ('11','12','13','15','16','18')"
    End If
    Dim mRecords As Integer
    Dim mXX As Integer
    ' Devices
    mRecords = Get_Count(mSource, mCondition, 1, mCK)
    ' Leaves the function, so it returns False, when Get_Count sets the flag in mCK.
    If mCK = True Then Exit Function
    Dim mFieldCnt As Integer = 5
    ' AA holds the five fields in columns 1 to 5 (DeviceNr, DeviceTyp, Beschreibung,
    ' DT_Beschreibung, DX_C4), and the loop below reads rows 1 to mXX.
    ReDim AA(mRecords, mFieldCnt)
    mVRA = ReadXRowsXFields(mSource, mFields, mCondition, mSort, mFieldCnt, mRecords, AA, IGNORE_ROWNOTFOUND, mXX, mCR)
    If mVRA = False Then
      AA = Nothing
      Exit Function
    End If
    Dim mItm As ListViewItem
    Dim mIX As Integer
    Dim mAA As String
    Dim mDeviceNr As Integer
    Dim mRow As Integer
    Dim msDescText As String

    ' --- A L L E    S U C H E R --- -
    For mRow = 1 To mXX
      ' Picks the image index in imgDeviceIcons from the two-character device type; unknown types
      ' get index 5.
      Select Case AA(mRow, 2)
        Case "11" : mIX = 2 'Type contact sensor
        Case "12" : mIX = 3 'Type passive infra-red
        Case "13" : mIX = 4 'Type microwave
        Case "15" : mIX = 6 'Type smoke detector
        Case "16" : mIX = 7 'Type shock sensor
        Case "18" : mIX = 9 'Type glas bruch
        Case "22" : mIX = 12 'video verification
        Case "26", "2E", "2F" : mIX = 10 'Type DA-sensor
        Case "2D", "6D" : mIX = 15 'Type GSM
        Case "32" : mIX = 10 ' rs-4-K
        Case "34" : mIX = 10  ' door-opener
        Case "36" : mIX = 10
        Case "3C" : mIX = 10  ' Reader-Controll
        Case "3E" : mIX = 10  ' Reader-Controll
        Case "3F" : mIX = 13  ' Reader-Controll
        ' Type 42 takes its icon from the device type stored in the device's other data (slot
        ' 300). If that lookup fails, the whole load stops and returns False.
        Case "42"
          mAA = ""
          mDeviceNr = valI(AA(mRow, 1))
          If ALARM1.Get_DeviceOtherData(mDeviceNr, 300, "DeviceTyp", mAA) = False Then Exit Function
          Select Case mAA
            Case "22" : mIX = 12
            Case "26" : mIX = 10
            Case "36" : mIX = 10
            Case "47" : mIX = 14
            Case "48" : mIX = 14
            Case "28" : mIX = 16
            Case Else : mIX = 11
          End Select
        Case "47" : mIX = 14
        Case "48" : mIX = 12 'smart condens
        Case "28" : mIX = 16 'panic-controler
        Case "4B" : mIX = 11 'IQ-Blue 2,5
        Case "4F" : mIX = 11
        Case "50", "53", "58", "5C" : mIX = 11
        Case "62" : mIX = 10 'DOMI
        Case "71" : mIX = 12
        Case Else
          mIX = 5
      End Select
      ' The key is built from type and number; the text is the description, followed by
      ' DT_Beschreibung and then DeviceNr, which becomes SubItems(2) and serves as the ini section
      ' for this device.
      mAA = USINGX.using2S("DX-#-#", AA(mRow, 2), AA(mRow, 1))
      mItm = lvDevices.ListItems.Add(mAA, AA(mRow, 3), mIX)
      mItm.SubItems.Add(AA(mRow, 4))
      mItm.SubItems.Add(AA(mRow, 1))
      ' An ini DXC4 entry for the device number overrides the database DX_C4 field, with "@"
      ' marking a missing entry. The chosen string becomes the Tag that lvDevices_ClickX decodes
      ' into events.
      msDescText = SearchIniString(Alarm_IniFile, AA(mRow, 1), "DXC4", "@")
      If msDescText = "@" Then msDescText = AA(mRow, 5)
      mItm.Tag = msDescText
    Next
    AA = Nothing
    Load_Devices = True
  End Function

  Private Sub cmdChg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChg.Click
    ' Also reached by double click, so it beeps when no device is selected.
    If cmdChg.Enabled = False Then Beep() : Exit Sub
    eventxdevF.Tag = ""
    ' Keeps the event string so a change made by the dialog can be detected; a selected item is
    ' assumed, because cmdChg is only enabled when one exists.
    Dim OldDeviceID As String = lvDevices.SelectedItem.Tag.ToString.ToString
    eventxdevF.ShowDialog()
    eventxdevF_loaded = True
    ' Only when the dialog changed the Tag is the event list rebuilt. With D-OUTs, the rebuilt
    ' column is then saved at once, so that entries for the new event set replace the old DOUT
    ' entry.
    If OldDeviceID <> lvDevices.SelectedItem.Tag.ToString Then
      lvDevices.DoClick(True)
      If D_OUT_cnt > 0 Then
        'D-Out was changed, save it..
        DOUT_Changed = True
        cmdSave_Click(cmdSave, New System.EventArgs)
      End If
    End If
  End Sub


  Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
    Dim mWriteIni, mIniKey, mIniDaten As String
    ' Without D-OUTs, or with nothing changed, the save only clears the flag and disables the
    ' button.
    If D_OUT_cnt > 0 Then
      If DOUT_Changed = True Then
        Dim mItm As ListViewItem
        Dim mEventText, mWK, mDOUT_Text As String
        Dim mEB As Integer
        Dim mEWert, mDWert As Integer
        Dim mEState As ALARM2.OUT_STATE
        mItm = Me.lvDevices.SelectedItem
        If mItm Is Nothing = False Then
          mIniKey = mItm.SubItems(2).Text
          mIniDaten = ""
          For mEB = 0 To lvEvents.Count - 1
            mItm = Me.lvEvents.ListItems(mEB)
            ' The D-OUT text length encodes its state: four characters "--NN" is off, three "+NN"
            ' is on, and two "NN" is normal. A plain "--" means no output and is skipped below.
            If Len(mItm.SubItems(3).Text) = 4 Then
              mDOUT_Text = VB.Right(mItm.SubItems(3).Text, 2)
              mEState = ALARM2.OUT_STATE.xOFF
            ElseIf Len(mItm.SubItems(3).Text) = 3 Then
              mDOUT_Text = VB.Right(mItm.SubItems(3).Text, 2)
              mEState = ALARM2.OUT_STATE.xON
            Else
              mDOUT_Text = mItm.SubItems(3).Text
              mEState = ALARM2.OUT_STATE.xNormal
            End If
            If mDOUT_Text <> "--" Then
              If Len(mDOUT_Text) >= 2 Then
                If IsNumeric(mDOUT_Text) = True Then
                  mEWert = valI(mItm.SubItems(1).Text)
                  mDWert = valI(mDOUT_Text)
                  ' Bit 7 (&H80) stores off and bit 6 (&H40) stores on, above the output number in
                  ' the low six bits. For example, "--03" gives &H83.
                  If mEState = ALARM2.OUT_STATE.xOFF Then 'eventxdev set or clear Bit7 (D_OUT State On/Off)
                    mDWert = mDWert Or &H80
                  ElseIf mEState = ALARM2.OUT_STATE.xON Then
                    mDWert = mDWert Or &H40
                  End If
                  ' Reverses the +4 display shift of events FD and FE: a shown 257 is stored as FD
                  ' and 258 as FE.
                  If mEWert = &H101 Then mEWert = &HFD
                  If mEWert = &H102 Then mEWert = &HFE
                  If mIniDaten = "" Then
                    ' Each entry is four hex digits, event then D-OUT byte, joined by "-"; event
                    ' 253 with "--03" gives "FD83".
                    mIniDaten = hex0(mEWert, 2) & hex0(mDWert, 2)
                  Else
                    mIniDaten = mIniDaten & "-" & hex0(mEWert, 2) & hex0(mDWert, 2)
                  End If
                End If
              End If
            End If
          Next
          WriteIniString(Alarm_IniFile, mIniKey, "DOUT", mIniDaten)
          Get_xDeviceEventZuo()
        Else
          ' With no selected device the save aborts, and DOUT_Changed and the Save button stay as
          ' they were.
          Exit Sub
        End If
      End If
    End If
    DOUT_Changed = False
    cmdSave.Enabled = False
  End Sub

  Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

  End Sub

  Private Sub eventzuoF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    ' "+" and "-" step the focused event's D-OUT forward or back through the cycle in
    ' SetNewDOutValue.
    If CStr(e.KeyChar) = "+" Then
      SetNewDOutValue(True)
      e.Handled = True
    ElseIf CStr(e.KeyChar) = "-" Then
      SetNewDOutValue(False)
      e.Handled = True
    End If
  End Sub

  Private Sub eventzuoF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Text = "ELS5 " & lg(16)
    lblDevices.Text = lg(17)
    lblEvents.Text = lg(18)

    With lvDevices
      .SmallIcons = imgDeviceIcons
      .ColumnHeaders.Add(lg(19), CPixelsX(3300))
      .ColumnHeaders.Add(lg(20), CPixelsX(1800))
      .ColumnHeaders.Add(lg(21), CPixelsX(900))
    End With
    With lvEvents
      .SmallIcons = imgEventIcons
      .ColumnHeaders.Add(lg(22), CPixelsX(3300))
      .ColumnHeaders.Add(lg(23), CPixelsX(900), HorizontalAlignment.Right)
      .ColumnHeaders.Add(lg(24), CPixelsX(1800))
      ' The fourth event column exists only when D_OUT_cnt is above zero. SubItems(3) in the D-OUT
      ' code relies on it.
      If D_OUT_cnt > 0 Then
        .ColumnHeaders.Add("D-OUT #", 80, HorizontalAlignment.Right)
      End If
    End With
    If D_OUT_cnt > 0 Then
      ToolTip1.IsBalloon = True
      ToolTip1.AutomaticDelay = 1200
      ToolTip1.AutoPopDelay = 2000
      ToolTip1.InitialDelay = 2000
      Dim s As String
      If LGGR Then
        s = " Doppelklicken oder '+' oder '-' um D-OUT zu ändern "
      Else
        s = " Double click or press '+' or '-' to change D-OUT "
      End If
      ToolTip1.SetToolTip(lvEvents, s)
    End If
    cmdSave.Text = lg(33)
    cmdChg.Text = lg(25)
    cmdChg.Enabled = False
    cmdEsc.Text = lg(26)
    LoadFormSettings(Me)
    LoadListViewSettings(Me, lvDevices)
    LoadListViewSettings(Me, lvEvents)
    DOUT_Changed = False
    Load_Devices()
    ' The first device is selected, but the event list is filled by Timer1 only after the form is
    ' visible.
    If lvDevices.Count > 0 Then
      lvDevices.ListItems(0).Selected = True
      Timer1.Interval = 50
      Timer1.Enabled = True
    End If
  End Sub

  Private Sub eventzuoF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    ' Disposes eventxdevF only when cmdChg_Click has shown it.
    If eventxdevF_loaded Then
      eventxdevF.Dispose()
      eventxdevF_loaded = False
    End If
    ' Settings are saved while the columns still exist; the lists are cleared afterwards.
    SaveFormSettings(Me)
    SaveListViewSettings(Me, lvDevices)
    SaveListViewSettings(Me, lvEvents)
    With lvDevices
      .ListItems.Clear()
      .ColumnHeaders.Clear()
      .SmallIcons = Nothing
    End With
    With lvEvents
      .ListItems.Clear()
      .ColumnHeaders.Clear()
      .SmallIcons = Nothing
    End With
  End Sub

  Private Sub lvDevices_DblClick() Handles lvDevices.DblClick
    Call cmdChg_Click(cmdChg, New System.EventArgs)
  End Sub
  Private Sub lvDevices_ClickX() Handles lvDevices.ClickX
    Dim mDevName, mWK, mDX_C6 As String
    Dim mDevNr As String
    Dim mAA As Integer
    Dim mItm, mItmP As ListViewItem
    Dim mDOUT_Ini_Text, mDOUT_UI_Text As String
    Dim mDOUT_Daten() As Byte = Nothing
    mItmP = lvDevices.SelectedItem
    ' With no selection the event list keeps its old rows, but cmdChg is disabled.
    If mItmP Is Nothing = True Then
      cmdChg.Enabled = False
      Exit Sub
    End If
    cmdChg.Enabled = True
    lvEvents.ListItems.Clear()
    lblEvents.Text = Format2(lg(18), mItmP.Text)
    Dim mEtext As String
    Dim mB As Integer
    Dim mLog As Integer
    Dim mDX_C4 As String
    If D_OUT_cnt > 0 Then
      ' Switching device drops unsaved D-OUT edits: the flag is cleared and Save is disabled.
      If DOUT_Changed = True Then
        cmdSave.Enabled = False
        DOUT_Changed = False
      End If
      mDX_C4 = mItmP.SubItems(2).Text
      mDOUT_Ini_Text = SearchIniString(Alarm_IniFile, mDX_C4, "DOUT", "@")
      If mDOUT_Ini_Text = "@" Then mDOUT_Ini_Text = ""
      ' A 256-entry table indexed by event code. &HFF means no D-OUT is assigned.
      ReDim mDOUT_Daten(255)
      For mB = 0 To 255
        mDOUT_Daten(mB) = &HFF
      Next
      If mDOUT_Ini_Text <> "" Then
        Dim mD() As String
        ' Entries that are not four hex digits are ignored, and so are entries whose output number
        ' (low six bits) is not below D_OUT_cnt. For example, "FD83" maps event 253 to byte &H83,
        ' which shows as "--03".
        mD = Split(mDOUT_Ini_Text, "-", 256)
        For mB = 0 To mD.Length - 1
          If Len(mD(mB)) = 4 Then
            If IsNumeric("&H" & mD(mB)) Then
              Dim mEvent As Byte = valHexStrB(Mid(mD(mB), 1, 2))
              Dim mOUT_Dx As Byte = valHexStrB(Mid(mD(mB), 3, 2))
              If (mOUT_Dx And &H3F) < D_OUT_cnt Then
                mDOUT_Daten(mEvent) = mOUT_Dx
              End If
            End If
          End If
        Next
      End If
    End If
    ' Each two hex characters of the Tag are one event code, for example "1A2B" gives events 26
    ' and 43.
    For mB = 1 To Len(mItmP.Tag.ToString) Step 2
      Dim mDWert As Byte
      mDWert = valHexStrB(Mid(mItmP.Tag.ToString, mB, 2))
      mLog = xLogNr(mDWert)
      mEtext = xEventDesc(mDWert)
      If mEtext = "" Then mEtext = StringS(".", 10)
      ' The event's log group chooses the icon: groups 0 to 3 map to indexes 5, 3, 4 and 2, and
      ' anything else to 7.
      Select Case mLog
        Case 0 : mAA = 5
        Case 1 : mAA = 3
        Case 2 : mAA = 4
        Case 3 : mAA = 2
        Case Else : mAA = 7
      End Select
      mItm = lvEvents.ListItems.Add(mEtext, mAA)
      ' Events FD and FE are shown as 257 and 258; cmdSave_Click maps them back.
      If mDWert = &HFD Or mDWert = &HFE Then
        mItm.SubItems.Add(CStr(mDWert + 4))
      Else
        mItm.SubItems.Add(CStr(mDWert))
      End If
      If mLog < 0 Or mLog > 4 Then
        mItm.SubItems.Add(StringS(".", 10))
      Else
        mItm.SubItems.Add(xEventGroupDesc(mLog))
      End If
      If D_OUT_cnt > 0 Then
        If mDOUT_Daten(mDWert) < &HFF Then
          'Event hat einen D_OUT
          Dim mOUT_Wert As Integer = mDOUT_Daten(mDWert) And &H3F
          Dim mOUT_State As ALARM2.OUT_STATE
          ' Bit 7 wins over bit 6, so a byte with both bits set shows as off.
          If (mDOUT_Daten(mDWert) And &H80) = &H80 Then
            mOUT_State = ALARM2.OUT_STATE.xOFF
          ElseIf (mDOUT_Daten(mDWert) And &H40) = &H40 Then
            mOUT_State = ALARM2.OUT_STATE.xON
          Else
            mOUT_State = ALARM2.OUT_STATE.xNormal
          End If
          If mOUT_State = ALARM2.OUT_STATE.xOFF Then 'eventxdev set or clear Bit7 (D_OUT State On/Off)
            mItm.SubItems.Add("--" & str0(mOUT_Wert, 2))
          ElseIf mOUT_State = ALARM2.OUT_STATE.xON Then
            mItm.SubItems.Add("+" & str0(mOUT_Wert, 2))
          Else
            mItm.SubItems.Add(str0(mOUT_Wert, 2))
          End If
        Else
          'Kein D_OUT zugeordnet
          mItm.SubItems.Add("--")
        End If
      End If
    Next
    ' An empty Tag yields one placeholder row. Its D-OUT cell of ten dots makes SetNewDOutValue
    ' refuse edits.
    If lvEvents.ListItems.Count = 0 Then
      mEtext = lg(27) '"unvollständig oder generisch"
      mItm = lvEvents.ListItems.Add(mEtext)
      mItm.SubItems.Add(StringS(".", 10))
      mItm.SubItems.Add(StringS(".", 10))
      If D_OUT_cnt > 0 Then
        mItm.SubItems.Add("..........")
      End If
    End If
    mItm = Nothing
    mItmP = Nothing
  End Sub
  ''' <summary>
  ''' Steps the focused event's D-OUT through a cycle. Increasing from "--" goes 00, +00, --00, 01,
  ''' +01, --01 and so on, up to --NN with NN = D_OUT_cnt - 1, then back to "--". Decreasing walks
  ''' the same cycle in reverse. With D_OUT_cnt = 2, increasing runs --, 00, +00, --00, 01, +01,
  ''' --01, --.
  ''' </summary>
  Private Sub SetNewDOutValue(ByVal DoIncrease As Boolean)
    If D_OUT_cnt = 0 Then Exit Sub

    Dim mItm As ListViewItem
    mItm = lvEvents.FocusedItem
    If mItm Is Nothing Then Beep() : Exit Sub
    If mItm.SubItems(3).Text = ".........." Then Exit Sub
    ' The first edit reveals Save beside Change, shifts the buttons over, and makes Save the
    ' form's accept button.
    If cmdSave.Visible = False Then
      cmdSave.Top = cmdChg.Top
      cmdSave.Left = (cmdChg.Left - (cmdChg.Width \ 2) - 15)
      cmdEsc.Left = cmdEsc.Left + (cmdEsc.Width \ 2)
      cmdChg.Left = cmdChg.Left + (cmdChg.Width \ 2)
      Me.AcceptButton = cmdSave
      cmdSave.Visible = True
    End If
    Dim mWK As String = mItm.SubItems(3).Text
    Dim mOUT_State As ALARM2.OUT_STATE
    If Len(mWK) = 3 Then
      mOUT_State = ALARM2.OUT_STATE.xON
    ElseIf Len(mWK) = 4 Then
      mOUT_State = ALARM2.OUT_STATE.xOFF
    Else
      mOUT_State = ALARM2.OUT_STATE.xNormal
    End If
    Dim mDOUT_Wert As Integer
    If DoIncrease Then
      'Wert erhöhen -> nach unten wandern
      If mWK = "--" Then
        mItm.SubItems(3).Text = "00"
        cmdSave.Enabled = True
        DOUT_Changed = True
        Exit Sub
      End If
      If mOUT_State = ALARM2.OUT_STATE.xOFF Then
        mDOUT_Wert = valI(Mid(mWK, 3))
      ElseIf mOUT_State = ALARM2.OUT_STATE.xON Then
        mDOUT_Wert = valI(Mid(mWK, 2))
      Else
        mDOUT_Wert = valI(mWK)
      End If
      If mOUT_State = ALARM2.OUT_STATE.xOFF Then
        mDOUT_Wert += 1
        ' Leaving the off state of the last output wraps to "--".
        If mDOUT_Wert >= D_OUT_cnt Then
          mItm.SubItems(3).Text = "--"
          cmdSave.Enabled = True
          DOUT_Changed = True
          Exit Sub
        Else
          mOUT_State = ALARM2.OUT_STATE.xNormal
        End If
      ElseIf mOUT_State = ALARM2.OUT_STATE.xON Then
        mOUT_State = ALARM2.OUT_STATE.xOFF
      Else
        mOUT_State = ALARM2.OUT_STATE.xON
      End If
    Else
      'Wert verringern -> nach oben wandern
      If mWK = "--" Then
        ' Stepping down from "--" starts at D_OUT_cnt. The normal branch below then lowers it to
        ' the last output in the off state.
        mDOUT_Wert = D_OUT_cnt
      ElseIf mOUT_State = ALARM2.OUT_STATE.xOFF Then
        mDOUT_Wert = valI(Mid(mWK, 3))
      ElseIf mOUT_State = ALARM2.OUT_STATE.xON Then
        mDOUT_Wert = valI(Mid(mWK, 2))
      Else
        mDOUT_Wert = valI(mWK)
      End If
      If mOUT_State = ALARM2.OUT_STATE.xNormal Then
        mDOUT_Wert -= 1
        ' Stepping down from normal 00 returns to "--".
        If mDOUT_Wert < 0 Then
          mItm.SubItems(3).Text = "--"
          cmdSave.Enabled = True
          DOUT_Changed = True
          Exit Sub
        Else
          mOUT_State = ALARM2.OUT_STATE.xOFF
        End If
      ElseIf mOUT_State = ALARM2.OUT_STATE.xON Then
        mOUT_State = ALARM2.OUT_STATE.xNormal
      Else
        mOUT_State = ALARM2.OUT_STATE.xON
      End If
    End If
    If mOUT_State = ALARM2.OUT_STATE.xOFF Then
      mItm.SubItems(3).Text = "--" & str0(mDOUT_Wert, 2)
    ElseIf mOUT_State = ALARM2.OUT_STATE.xON Then
      mItm.SubItems(3).Text = "+" & str0(mDOUT_Wert, 2)
    Else
      mItm.SubItems(3).Text = str0(mDOUT_Wert, 2)
    End If
    cmdSave.Enabled = True
    DOUT_Changed = True
  End Sub

  Private Sub lvEvents_DblClick() Handles lvEvents.DblClick
    Call SetNewDOutValue(True)
  End Sub
  Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    ' One-shot: waits until the form is shown, then stops and repeats the device-click handling
    ' for the first selected device.
    If Me.Visible Then
      Timer1.Enabled = False
      lvDevices.DoClick(True)
    End If
  End Sub

End Class
