' Shows card-holder records for the devices tagged in the form's Tag, with one column of grant
' values per device. When the form is first shown, the tagged devices are resolved and
' Get_Devices_Cards builds the columns and rows from a record query plus one grants query per
' record. The grant, screen-bit and delete menu actions are deferred through Timer1 with
' mGrantsIndex, open modal dialogs, and then re-read the affected rows via Refresh_Devices_Card.
' TaggedDevices, DeviceList and SpecialFunction fix the column layout that every row writer
' depends on. Closing is routed through UnloadTimer and Unload, which saves the window geometry
' and switches UnloadMode so the second Close is not cancelled.
Option Explicit On

Imports cyvilor

Friend Class cardshowF
  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Toolbar item index of the first view-mode button; view modes 0 to 3 map to toolbar items 4 to
  ''' 7.
  ''' </summary>
  Private Const LISTVIEW_BUTTON As Short = 4
  ''' <summary>
  ''' Fires once, shortly after StartUnloadTimer, to run Unload outside the key or menu handler that
  ''' requested the close.
  ''' </summary>
  Private WithEvents UnloadTimer As New Timer
  Dim imgList1 As ImageList
  Dim imgList2 As ImageList
  Private f1 As findlvF
  ''' <summary>
  ''' Comma-separated DeviceNr values of the tagged devices, built in Get_Devices_Cards and reused
  ''' inside SQL "in (...)" lists by both query methods.
  ''' </summary>
  Dim DeviceList As String
  Dim xUsedMandantNr As String
  ''' <summary>
  ''' Set by the caller; only the value "6" turns on the show-all mode in cardshowF_Shown.
  ''' </summary>
  Dim xDoShowAll As String
  ''' <summary>
  ''' Gates FormClosing: only ulUser closes are cancelled and redirected to the timer, while
  ''' ulLoading and ulUnload let Close proceed.
  ''' </summary>
  Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
  ''' <summary>
  ''' Backing value for MousePointer; StartUnloadTimer checks it for 0, so a close request is
  ''' ignored while a wait cursor is set.
  ''' </summary>
  Dim FormMousePtr As Integer
  ''' <summary>
  ''' Number of device columns; every sub-item index after the card number column is computed from
  ''' it.
  ''' </summary>
  Dim TaggedDevices As Integer
  ''' <summary>
  ''' Which deferred action Timer1_Tick runs: 1 edit grants, 2 screen bits or grant bits, 3 delete.
  ''' </summary>
  Dim mGrantsIndex As Integer
  ''' <summary>
  ''' Makes the initialisation in cardshowF_Shown run only once per load; Unload resets it.
  ''' </summary>
  Dim InitDone As Boolean
  ''' <summary>
  ''' True only while an Escape press started on this form, so that releasing Escape closes the form
  ''' only after a matching KeyDown.
  ''' </summary>
  Dim EscKeyDown As Boolean
  Dim IsHandheld As Boolean
  Dim IsModem As Boolean
  ''' <summary>
  ''' Set by MouseDownX for a plain right-button press; ClickX consumes it to rebuild the context
  ''' menu.
  ''' </summary>
  Dim lvRightButton As Boolean
  ''' <summary>
  ''' True only when exactly one device is tagged and its type is in the special list; it adds the
  ''' screen-bits column at TaggedDevices + 4.
  ''' </summary>
  Dim SpecialFunction As Boolean
  ''' <summary>
  ''' Controls the screen-bits menu entries and makes a double-click edit always refresh the row.
  ''' </summary>
  Dim SBitsVisible As Boolean
  ''' <summary>
  ''' Chooses grantabF instead of grantsbitsF in Timer1_Tick and is passed on to Build_SBytes.
  ''' </summary>
  Dim IsProBSDevice As Boolean

  ''' <summary>
  ''' Requests a deferred close; while MousePointer is non-zero the request is silently dropped.
  ''' </summary>
  Private Sub StartUnloadTimer()
    If MousePointer = 0 Then
      UnloadTimer.Interval = 40
      UnloadTimer.Enabled = True
      ' Marks the coming Close as intended, so FormClosing will not cancel it.
      UnloadMode = UnloadModeEnum.ulUnload
    End If
  End Sub

  ''' <summary>
  ''' Clears the client filter, unloads the find form and persists the window state before closing.
  ''' A maximized window stores only state "2" so the last normal size is kept, a normal window
  ''' stores its size with state "0", and a minimized one stores nothing.
  ''' </summary>
  Public Sub Unload()
    xUsedMandantNr = ""
    UnloadNewFindLvF(f1)
    If Not WindowState = FormWindowState.Minimized Then
      If WindowState = FormWindowState.Maximized Then
        SaveSetting(AppTitle, "Settings", "cardshowF_WindowState", "2")
      Else
        SaveSetting(AppTitle, "Settings", "cardshowF_PWidth", CStr(Me.Width))
        SaveSetting(AppTitle, "Settings", "cardshowF_PHeight", CStr(Me.Height))
        SaveSetting(AppTitle, "Settings", "cardshowF_WindowState", "0")
      End If
    End If
    InitDone = False
    UnloadMode = UnloadModeEnum.ulUnload
    Me.Close()
  End Sub
  ''' <summary>
  ''' Maps the legacy cursor codes 0, 11 and 13 to default, wait and app-starting cursors; any other
  ''' code raises runtime error 5.
  ''' </summary>
  Private Property MousePointer() As Integer
    Get
      MousePointer = FormMousePtr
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
          Err.Raise(5)
      End Select
    End Set
  End Property
  ''' <summary>
  ''' Client number filter; when non-empty, Get_Devices_Cards passes it to MANDANT1.MandantSelectX1
  ''' to narrow the record query.
  ''' </summary>
  Public WriteOnly Property UsedMandantNr() As String
    Set(ByVal Value As String)
      xUsedMandantNr = Value
    End Set
  End Property
  Public WriteOnly Property DoShowAll() As String
    Set(ByVal Value As String)
      xDoShowAll = Value
    End Set
  End Property
  '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  Private Function Get_Devices_Cards(ByVal ShowAll As Boolean) As Boolean
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Dim i As Integer
    Dim xSubItems(,) As String
    Dim stammarray(,) As String
    Dim befehl As String
    Dim where_befehl As String
    Dim where_devices As String
    Dim order_by_befehl As String
    Dim iANr As Integer
    Dim iRows As Integer
    Dim more_data As Boolean
    Dim GetError As Boolean
    Dim tabelle As String
    Dim ignored_requested_rows As Integer
    Dim k As Integer
    Dim NoLocal As Boolean
    Dim icon_row As Integer
    Dim MifCode As String = ""
    Dim ProgressText As String

    Dim GUELTIG_BIS As Double
    Dim GUELTIG_VON As Double
    Dim jetztZ As Double
    Dim stamm As Integer
    Dim xNameVorname As String
    Dim BitFlag As Integer
    Dim DeviceIndex As Integer
    Dim ip As Integer
    Dim iPercent As Integer
    Dim TransponderName As String
    Dim itmX As System.Windows.Forms.ListViewItem
    Dim ListIndex As Integer
    Dim sBytes_Basis1 As Integer
    Dim sBytes_BasisUser As Integer
    Dim ColIndex As Integer

    ' SpecialFunction depends only on the first tagged device's type and requires exactly one
    ' tagged device; with two tagged devices it is always False.
    Select Case DEVICE1.xdevice(1).DeviceTyp2.Value
      Case "13", "15", "16"
        SpecialFunction = (TaggedDevices = 1)
      Case "21", "22"
        SpecialFunction = (TaggedDevices = 1)
      Case "40", "41", "47", "49", "4B", "4D", "4F" 'BasicStandard & Pro (85Khz)
        SpecialFunction = (TaggedDevices = 1)
      Case Else
        SpecialFunction = False
    End Select

    IsProBSDevice = False
    SBitsVisible = False
    ' Of the special types, only "15", "4D" and "4F" show the bits menu; "4D"/"4F" also switch to
    ' the grant-bits dialog and hide the menu when PRO_TRSMODE_INTELLIGENT is set.
    If SpecialFunction Then
      Select Case DEVICE1.xdevice(1).DeviceTyp2.Value
        Case "15"
          mGrants_SBits.Text = Format2(LG(380), "&" & LG(1172) & " - " & LG(1276)) 'Bildschirmbits - .....
          cmsGrants_SBits.Text = RemoveShortCut(mGrants_SBits.Text)
          SBitsVisible = True
        Case "4D", "4F"
          mGrants_SBits.Text = Format2(LG(380), "&" & LG(1452) & " - " & LG(1453)) 'Grantsbits - BasicStandard Pro
          cmsGrants_SBits.Text = RemoveShortCut(mGrants_SBits.Text)
          IsProBSDevice = True
          SBitsVisible = Not PRO_TRSMODE_INTELLIGENT
        Case Else
      End Select
    End If
    mGrants_SBits.Visible = SBitsVisible
    cmsGrants_SBits.Visible = SBitsVisible

    ' The card number length is needed both for the card column width and for padding card
    ' numbers; if it cannot be read, no columns or rows are built and the function returns False.
    STAMM1.KartenNrLen = STAMM1.Get_KartenLen(GetError)

    If Not GetError Then
      ' Fixed columns: 0 name, 1 record number and 2 card number. The device columns follow at 3
      ' to TaggedDevices + 2, then validity at TaggedDevices + 3, optional screen bits at
      ' TaggedDevices + 4, and the optional DBA transponder column after that.
      lvCardShow.ColumnHeaders.Add(LG(337), 126) 'Name, Vorname
      lvCardShow.ColumnHeaders.Add(LG(359), 56, HorizontalAlignment.Center) 'Nr.
      ' Width grows with the card number length, with a floor of 80: a length of 14 gives 98 and a
      ' length of 8 gives 80.
      lvCardShow.ColumnHeaders.Add(karte, MaxI(80, STAMM1.KartenNrLen * 7), HorizontalAlignment.Center) 'Kartennr.    

      ' Device column width shrinks as devices are added, with a floor of 39. For example 2
      ' devices give 220 - 80 = 140, 4 give 60, and 5 give 20, which is raised to 39; above 6
      ' devices it is 39 directly.
      NoLocal = (TaggedDevices > 6)
      If NoLocal Then
        iANr = 39
      Else
        iANr = MaxI(39, 220 - TaggedDevices * 40)
      End If
      DeviceList = ""
      For i = 1 To TaggedDevices
        If i = 1 Then
          DeviceList = CStr(DEVICE1.xdevice(i).DeviceNr)
        Else
          DeviceList = DeviceList & ", " & CStr(DEVICE1.xdevice(i).DeviceNr)
        End If
        If DEVICE1.xdevice(i).LeserNr = "" Then
          TransponderName = DEVICE1.xdevice(i).DeviceDesc
        Else
          TransponderName = Format2(DEVICE1.xdevice(i).LeserNr, DEVICE1.xdevice(i).DeviceDesc)
        End If
        lvCardShow.ColumnHeaders.Add(TransponderName, iANr, HorizontalAlignment.Center)
        ' In show-all mode each device's type sets one category bit in ColIndex; a type that fits
        ' no listed case sets &H100 for Mifare or &H200 otherwise.
        If ShowAll Then
          Select Case DEVICE1.xdevice(i).DeviceTyp2.Value
            Case "11", "12", "13" 'handheld
              ColIndex = ColIndex Or 1
            Case "14", "15" 'handheld clock
              ColIndex = ColIndex Or 2
            Case "16" 'handheld tabacco
              ColIndex = ColIndex Or 4
            Case "18", "3C" 'Deister Spectrum & Quadalin Spectrum
              ColIndex = ColIndex Or 8
            Case "21", "22" 'modem 201 and Quadalin Modem
              ColIndex = ColIndex Or 64
            Case "26", "2E", "2F", "48" 'O&O
              ColIndex = ColIndex Or 64
            Case "28", "29"  'simple models
              ColIndex = ColIndex Or 64
            Case "32" 'TS
              ColIndex = ColIndex Or 16
            Case "34" 'DS
              ColIndex = ColIndex Or 32
            Case "36", "3E", "3F" 'EB
              ColIndex = ColIndex Or 64
            Case "40", "41"  'basic Standard & Pro Wandleser 85Khz
              ColIndex = ColIndex Or 128
            Case "47"
              ColIndex = ColIndex Or 128
            Case "49"
              ColIndex = ColIndex Or 128
            Case "4B" 'basic Standard & Pro Wandleser Argus
              ColIndex = ColIndex Or 128
            Case "4D"
              ColIndex = ColIndex Or 128
            Case "4F" 'BasicStandard & Pro (85Khz)
              ColIndex = ColIndex Or 128
            Case Else
              If MIFARE1.IsMifareDevice(DEVICE1.xdevice(i).DeviceTyp2.Value, True) Then
                ColIndex = ColIndex Or &H100
              Else
                ColIndex = ColIndex Or &H200
              End If
          End Select
        End If
      Next i
      lvCardShow.ColumnHeaders.Add(LG(206), 86) 'Gültig bis
      If SpecialFunction Then
        lvCardShow.ColumnHeaders.Add(LG(1172), 140) 'Bildschirmbits
      End If
      If UserIsDBA Then
        lvCardShow.ColumnHeaders.Add(LG(523), 192) ' <User>
      End If

      ' The row count of the base table sizes stammarray before the view is queried; the array is
      ' 1-based with 12 fields per row, matching order_by_befehl.
      tabelle = "quadalin.Stamms"
      iRows = Get_Count(tabelle, "", 1, GetError)
      If Not GetError Then
        iANr = 12 'all fields
        ReDim stammarray(iRows, iANr)
        tabelle = "quadalin.VStamms"
        '>>Stamm
        order_by_befehl = "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,TT_Beschreibung,KartenNr,gesperrt,Gueltig_von,Gueltig_bis,StammTyp,ST_I1"
        where_befehl = STAMM1.Get_STyp_Select
        WhereOrAnd(where_befehl)

        If ShowAll Then
          ' The transponder-type filter applies only when all tagged devices fall into a single
          ' category. Mixed categories, for example a handheld "11" plus a clock "14" giving
          ' ColIndex 3, or an unlisted non-Mifare type giving &H200, fall to the else branch,
          ' which only excludes type "FF".
          If ColIndex = 1 Or ColIndex = 2 Or ColIndex = 4 Or ColIndex = 8 Or _
             ColIndex = 16 Or ColIndex = 32 Or ColIndex = 64 Or ColIndex = 128 Or ColIndex = &H100 Then
            Select Case ColIndex
              Case 1 'handheld
                MifCode = AddHk("00") & "," & AddHk("01") & "," & AddHk("02") & "," & AddHk("03")
              Case 2 'handheld clock
                MifCode = AddHk("00") & "," & AddHk("01")
              Case 4 'handheld Tabacco
                MifCode = AddHk("0A")
              Case 8 'Spectrum
                MifCode = AddHk("02") & "," & AddHk("03")
              Case 16 'Fingerprint
                MifCode = AddHk("00") & "," & AddHk("01") & "," & AddHk("0C")
              Case 32 'Touchles Swipe X2
                MifCode = AddHk("00") & "," & AddHk("01") & "," & AddHk("02") & "," & AddHk("03") & "," & _
                          AddHk("0C") & "," & AddHk("2A") & "," & AddHk("2B")
              Case 64 'EB & O&O
                MifCode = AddHk("00") & "," & AddHk("01") & "," & AddHk("0C") & "," & AddHk("2A") & "," & AddHk("2B")
              Case 128 'Basic standard & Pro
                MifCode = AddHk("00") & "," & AddHk("01") & "," & AddHk("0C") & "," & AddHk("2A") & "," & AddHk("2B")
                ' Under XXX_PRO_DEISTER the Basic Standard/Pro category also admits types "02" and
                ' "03".
                If XXX_PRO_DEISTER Then
                  MifCode = MifCode & "," & AddHk("02") & "," & AddHk("03")
                End If
              Case &H100 'Mifare
                MifCode = AddHk("09") & "," & AddHk("47")
            End Select
            where_befehl = where_befehl & using1S("TransponderTyp in (#)", MifCode)

          Else
            If DO_DEBUGMODE Then
              MsgBox1("Invalid transponder type(s) found in xdevice()", MsgBoxStyle.Exclamation, "")
            End If
            where_befehl = where_befehl & using1S("not (TransponderTyp='#')", "FF")
          End If
        Else
          ' Without show-all, only records that have at least one grant row on a tagged device are
          ' listed.
          where_befehl = where_befehl & "StammNr in (select StammNr from quadalin.Device_Rechte where DeviceNr in (" & DeviceList & "))"
        End If
        '<<Stamm
        befehl = "order by Name,Vorname"
        '>>Mandant
        If xUsedMandantNr <> "" Then
          ' A client number restricts the query through MandantSelectX1, which receives the view
          ' name and the where clause to extend.
          MANDANT1.MandantSelectX1(valI(xUsedMandantNr, False), tabelle, where_befehl)
        Else
          CheckMandant = True
        End If
        '<<mandant
        Me.sb1.Items(0).Text = ">> " & LG(580) & " >>" 'Suchen
        ' Reads up to iRows rows into stammarray and reports the count actually read in
        ' ignored_requested_rows; a failed read clears the array and leaves the function result
        ' False.
        If ReadXRowsXFields(tabelle, _
                            order_by_befehl, _
                            where_befehl, _
                            befehl, _
                            iANr, _
                            iRows, _
                            stammarray, _
                            100, _
                            ignored_requested_rows, _
                            more_data, 0, 0) = False Then
          stammarray = Nothing
        ElseIf ignored_requested_rows = 0 Then
          Me.sb1.Items(0).Text = using1I(LG(76), lvCardShow.ListItems.Count) 'Anzahl Datensätze: #
          stammarray = Nothing
          Get_Devices_Cards = True
        Else
          ' The per-record grant query reads 3 fields (device, time zone, screen bytes) for at
          ' most TaggedDevices rows, because a record has at most one grant row per tagged device.
          iANr = 3
          iRows = TaggedDevices
          tabelle = "quadalin.VDevice_Rechte"
          order_by_befehl = "DeviceNr,ZeitzonenNr,sBytes"
          where_devices = using1S("where DeviceNr in (#) ", DeviceList)
          befehl = ""
          ' Current date and time as one number: the date integer followed by the time padded to
          ' four digits, so that 9:30 contributes "0930". It is compared numerically with the
          ' converted validity bounds.
          jetztZ = Val(CStr(DateToInteger) & str0(TimeToInteger, 4))
          ProgressText = LG(380)
          ProgressText = ProgressText & " ..... ( # % )"
          Me.sb1.Items(0).Text = using1I(ProgressText, iPercent)
          For stamm = 1 To ignored_requested_rows
            ' The grants buffer is re-dimensioned for each record so rows from the previous record
            ' cannot leak into this one.
            ReDim xSubItems(iRows, iANr)
            where_befehl = where_devices & "and StammNr=" & stammarray(stamm, 1)
            ' A failed grants read aborts the whole fill and returns False, leaving the rows added
            ' so far in the list.
            If ReadXRowsXFields(tabelle, _
                                order_by_befehl, _
                                where_befehl, _
                                befehl, _
                                iANr, _
                                iRows, _
                                xSubItems, _
                                100, _
                                k, _
                                more_data, 0, 0) = False Then
              xSubItems = Nothing
              stammarray = Nothing
              Exit Function
            End If
            ' Without show-all, a record with no grant row (k = 0) gets no list item.
            If ShowAll Or (k > 0) Then
              xNameVorname = NameVorname(stammarray(stamm, 2), stammarray(stamm, 3))
              ' The item key has the form "T-type.serial-record", for example "T-00.12345678-42".
              ' The menu and delete handlers later cut the record number back out at position 15,
              ' or 21 for a 14-character Mifare serial.
              TransponderName = using2S("T-#.#", stammarray(stamm, 4), stammarray(stamm, 5))
              TransponderName &= "-" & stammarray(stamm, 1)
              ' Icon choice: a blocked record uses icon 3. Otherwise each transponder type has an
              ' even base icon, and a record outside its validity window moves to the next odd
              ' icon, for example type "01" gives 8 when valid and 9 when expired.
              If stammarray(stamm, 8) <> "0" Then
                icon_row = 3
              Else
                GUELTIG_VON = DateTimeDbToDouble(stammarray(stamm, 9))
                GUELTIG_BIS = DateTimeDbToDouble(stammarray(stamm, 10))
                Select Case stammarray(stamm, 4)
                  Case "00"
                    icon_row = 6
                  Case "01"
                    icon_row = 8
                  Case "02"
                    icon_row = 10
                  Case "03"
                    icon_row = 12
                  Case "0A"
                    icon_row = 14
                  Case "0C"
                    icon_row = 16
                  Case "2A"
                    icon_row = 18
                  Case "2B"
                    icon_row = 20
                  Case "09" 'Mifare
                    icon_row = 10
                  Case "47" 'Mifare
                    icon_row = 12
                  Case Else
                    icon_row = 4
                End Select
                If Not (GUELTIG_VON <= jetztZ And GUELTIG_BIS >= jetztZ) Then
                  incrI(icon_row, 1)
                End If
              End If
              itmX = lvCardShow.ListItems.Add(TransponderName, xNameVorname, icon_row)
              ListIndex = itmX.Index
              itmX.Tag = stammarray(stamm, 11) 'StammTyp
              lvCardShow.xSubItems(ListIndex, 1) = _
                 strSpaceS(stammarray(stamm, 1), 6) 'Stammnr
              lvCardShow.xSubItems(ListIndex, 2) = _
                  strSpaceS(stammarray(stamm, 7), STAMM1.KartenNrLen) 'KartenNr
              For DeviceIndex = 1 To TaggedDevices
                lvCardShow.xSubItems(ListIndex, DeviceIndex + 2) = "--"
              Next DeviceIndex
              ' The status column is derived from the icon: 3 means blocked, any odd icon from 5
              ' to 21 means outside the validity window, and everything else shows dots.
              Select Case icon_row
                Case 3
                  lvCardShow.xSubItems(ListIndex, TaggedDevices + 3) = LG(538)  'Gesperrt!
                Case 5, 7, 9, 11, 13, 15, 17, 19, 21
                  lvCardShow.xSubItems(ListIndex, TaggedDevices + 3) = LG(677)   'User-Update
                Case Else
                  lvCardShow.xSubItems(ListIndex, TaggedDevices + 3) = "....."
              End Select
              ' BitFlag is the offset of the DBA column: TaggedDevices + 4 normally, or
              ' TaggedDevices + 5 when the screen-bits column takes TaggedDevices + 4.
              BitFlag = 4
              If SpecialFunction Then
                'Bildschirmbits
                If stammarray(stamm, 12) = "" And xSubItems(1, 3) = "" Then
                  lvCardShow.xSubItems(ListIndex, TaggedDevices + 4) = "....."
                Else
                  sBytes_Basis1 = valI(stammarray(stamm, 12), False)
                  sBytes_BasisUser = valHexStrI(xSubItems(1, 3))
                  lvCardShow.xSubItems(ListIndex, TaggedDevices + 4) = _
                      Build_SBytes(sBytes_Basis1, sBytes_BasisUser, ".....", IsProBSDevice)
                End If
                BitFlag = BitFlag + 1
              End If
              If UserIsDBA Then
                lvCardShow.xSubItems(ListIndex, TaggedDevices + BitFlag) = stammarray(stamm, 4) & "." & _
                                      stammarray(stamm, 5) & " (" & _
                                      stammarray(stamm, 6) & ")"  'Transpondertyp
              End If
              ' Places each grant row in the column of the tagged device whose DeviceNr matches,
              ' stopping at the first match. Values are right-aligned to two characters, so "5"
              ' shows as " 5" and "105" as "05".
              For i = 1 To k
                For DeviceIndex = 1 To TaggedDevices
                  If valL(xSubItems(i, 1)) = DEVICE1.xdevice(DeviceIndex).DeviceNr Then
                    If xSubItems(i, 2) = "32" Then
                      lvCardShow.xSubItems(ListIndex, DeviceIndex + 2) = "32"
                    Else
                      lvCardShow.xSubItems(ListIndex, DeviceIndex + 2) = Microsoft.VisualBasic.Right(" " & xSubItems(i, 2), 2)
                    End If
                    Exit For
                  End If
                Next DeviceIndex
              Next i
            End If

            ' Integer percent of records processed; the status bar is only rewritten when it
            ' changes. For example, with 250 records, record 3 gives 300 \ 250 = 1.
            ip = (stamm * 100) \ ignored_requested_rows
            If ip <> iPercent Then
              iPercent = ip
              Me.sb1.Items(0).Text = using1I(ProgressText, iPercent) 'Geräteabfrage %i
            End If
          Next stamm
          Me.sb1.Items(0).Text = using1I(LG(76), lvCardShow.ListItems.Count) 'Anzahl Datensätze: #
          xSubItems = Nothing
          stammarray = Nothing
          Get_Devices_Cards = True
        End If
      End If
    End If

  End Function
  ''' <summary>
  ''' Re-reads one record and its grants and rewrites an existing row in place: the device cells and
  ''' screen bits are reset first, then name, card number, icon, status and grants are refilled. The
  ''' record number column and the item Tag are not touched. It returns True when both reads
  ''' succeed, otherwise False.
  ''' </summary>
  Private Function Refresh_Devices_Card(ByVal StammNr As Integer, ByVal itmX As ListViewItem) As Boolean
    Dim xSubItems(,) As String
    Dim stammarray(,) As String
    Dim where_befehl As String
    Dim order_by_befehl As String
    Dim iANr As Integer
    Dim more_data As Boolean
    Dim tabelle As String
    Dim ignored_requested_rows As Integer
    Dim k As Integer
    Dim icon_row As Integer

    Dim GUELTIG_BIS As Double
    Dim GUELTIG_VON As Double
    Dim jetztZ As Double
    Dim stamm As Integer
    Dim xNameVorname As String
    Dim DeviceIndex As Integer
    Dim ListIndex As Integer
    Dim sBytes_Basis1 As Integer
    Dim sBytes_BasisUser As Integer
    Dim i As Integer
    Dim lv1 As ctrl_lv

    ListIndex = itmX.Index()
    'Delete limits
    lv1 = CType(itmX.ListView, ctrl_lv)
    ' Resetting to "--" first means a device whose grant was removed shows no stale value after
    ' the refresh.
    For DeviceIndex = 1 To TaggedDevices
      lv1.xSubItems(ListIndex, DeviceIndex + 2) = "--"
    Next DeviceIndex
    If SpecialFunction Then
      lv1.xSubItems(ListIndex, TaggedDevices + 4) = "....."
    End If

    ' This query reads 11 fields without the record type, so the base screen bits come from index
    ' 11 here, not index 12 as in Get_Devices_Cards.
    iANr = 11
    i = 1
    ReDim stammarray(i, iANr)
    tabelle = "quadalin.VStamms"
    '>>Stamm
    order_by_befehl = "StammNr,Name,Vorname,Transpondertyp,TransponderSNr,TT_Beschreibung,KartenNr,gesperrt,Gueltig_von,Gueltig_bis,ST_I1"
    where_befehl = "where StammNr=" & CStr(StammNr)

    If Not ReadXRowsXFields(tabelle, _
                        order_by_befehl, _
                        where_befehl, _
                        "", _
                        iANr, _
                        i, _
                        stammarray, _
                        100, _
                        ignored_requested_rows, more_data, 0, 0) Then
      stammarray = Nothing
    ElseIf ignored_requested_rows = 0 Then
      stammarray = Nothing
    Else
      stamm = 1
      xNameVorname = NameVorname(stammarray(stamm, 2), stammarray(stamm, 3))
      itmX.Text() = xNameVorname
      ' Selecting the refreshed row keeps the selection on the record that was just edited.
      itmX.Selected() = True
      lv1.xSubItems(ListIndex, 2) = strSpaceS(stammarray(stamm, 7), STAMM1.KartenNrLen) 'KartenNr
      If stammarray(stamm, 8) <> "0" Then
        icon_row = 3
      Else
        GUELTIG_VON = DateTimeDbToDouble(stammarray(stamm, 9))
        GUELTIG_BIS = DateTimeDbToDouble(stammarray(stamm, 10))
        Select Case stammarray(stamm, 4)
          Case "00"
            icon_row = 6
          Case "01"
            icon_row = 8
          Case "02"
            icon_row = 10
          Case "03"
            icon_row = 12
          Case "0A"
            icon_row = 14
          Case "0C"
            icon_row = 16
          Case "2A"
            icon_row = 18
          Case "2B"
            icon_row = 20
          Case "09" 'Mifare
            icon_row = 10
          Case "47" 'Mifare
            icon_row = 12
          Case Else
            icon_row = 4
        End Select
        ' Same date-time number as in Get_Devices_Cards, so the icon and status logic match the
        ' initial fill.
        jetztZ = Val(CStr(DateToInteger) & str0(TimeToInteger, 4))
        If Not (GUELTIG_VON <= jetztZ And GUELTIG_BIS >= jetztZ) Then
          incrI(icon_row, 1)
        End If
      End If
      itmX.ImageIndex() = icon_row
      Select Case icon_row
        Case 3
          lv1.xSubItems(ListIndex, TaggedDevices + 3) = LG(538)  'Gesperrt!
        Case 5, 7, 9, 11, 13, 15, 17, 19, 21
          lv1.xSubItems(ListIndex, TaggedDevices + 3) = LG(677)   'User-Update
        Case Else
          lv1.xSubItems(ListIndex, TaggedDevices + 3) = "....."
      End Select
      iANr = 3
      ReDim xSubItems(TaggedDevices, iANr)
      ' Grants are read from the base table here, not from the view used in Get_Devices_Cards; the
      ' field list and filter are the same.
      tabelle = "quadalin.Device_Rechte"
      order_by_befehl = "DeviceNr,ZeitzonenNr,sBytes"
      where_befehl = using1S("where DeviceNr in (#) ", DeviceList)
      where_befehl = where_befehl & "and StammNr=" & CStr(StammNr)
      If Not ReadXRowsXFields(tabelle, _
                          order_by_befehl, _
                          where_befehl, _
                          "", _
                          iANr, _
                          TaggedDevices, _
                          xSubItems, _
                          100, _
                          k, _
                          more_data, 0, 0) Then
        xSubItems = Nothing
        stammarray = Nothing
      ElseIf k = 0 Then
        If SpecialFunction And stammarray(stamm, 11) <> "" Then
          lv1.xSubItems(ListIndex, TaggedDevices + 4) = _
              Build_SBytes(valI(stammarray(stamm, 11), False), valHexStrI(xSubItems(1, 3)), ".....", IsProBSDevice)
        End If
        xSubItems = Nothing
        stammarray = Nothing
        Return True
      Else
        If SpecialFunction Then

          If stammarray(stamm, 11) = "" And xSubItems(TaggedDevices, 3) = "" Then
            lv1.xSubItems(ListIndex, TaggedDevices + 4) = "....."
          Else
            sBytes_Basis1 = valI(stammarray(stamm, 11), False)
            sBytes_BasisUser = valHexStrI(xSubItems(1, 3))
            lv1.xSubItems(ListIndex, TaggedDevices + 4) = _
                Build_SBytes(sBytes_Basis1, sBytes_BasisUser, ".....", IsProBSDevice)

          End If
        End If

        For i = 1 To k
          For DeviceIndex = 1 To TaggedDevices
            If valI(xSubItems(i, 1), False) = DEVICE1.xdevice(DeviceIndex).DeviceNr Then
              If xSubItems(i, 2) = "32" Then
                lv1.xSubItems(ListIndex, DeviceIndex + 2) = "32"
              Else
                lv1.xSubItems(ListIndex, DeviceIndex + 2) = Microsoft.VisualBasic.Right(" " & xSubItems(i, 2), 2)
              End If
              Exit For
            End If
          Next DeviceIndex
        Next i
        xSubItems = Nothing
        stammarray = Nothing

        Return True
      End If
    End If
    lv1 = Nothing


  End Function
  ''' <summary>
  ''' F1 opens context help 6510. Any unmodified key other than Escape clears EscKeyDown, so only an
  ''' uninterrupted Escape press and release closes the form.
  ''' </summary>
  Private Sub cardshowF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    If Not (e.Shift Or e.Control Or e.Alt) Then
      If e.KeyCode = Keys.F1 Then
        els5F.ShowHelpContextID(6510)
      End If
      Select Case e.KeyCode
        Case Keys.Escape
          EscKeyDown = True
        Case Else
          EscKeyDown = False
      End Select
    End If
  End Sub
  Private Sub cardshowF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
    If Not (e.Shift Or e.Control Or e.Alt) Then
      Select Case e.KeyCode
        Case Keys.Escape
          If EscKeyDown Then
            StartUnloadTimer()
          End If
        Case Else
      End Select
    End If
  End Sub
  ''' <summary>
  ''' Runs on every show, but only the first run after load initialises. The tagged devices are
  ''' resolved from Tag, the form closes itself when none are found, and then the grid is filled.
  ''' UnloadMode becomes ulUser at the end, so later user closes are intercepted.
  ''' </summary>
  Private Sub cardshowF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    Dim dummDevice As DeviceType = Nothing
    dummDevice.Initialize()
    EscKeyDown = False
    Dim UseAll As Boolean
    Dim NoDevice As Boolean
    If Not InitDone Then
      MousePointer = 11
      ' Lets the wait cursor appear before the long device and record queries block the UI thread.
      System.Windows.Forms.Application.DoEvents()
      InitDone = True
      '-----------------------------------------start init
      CType(tbToolBar.Items(7), ToolStripButton).Checked = True
      TaggedDevices = 0
      Get_TaggedDevices(CStr(Me.Tag), TaggedDevices, IsHandheld, IsModem, NoDevice, False)

      ' NoDevice closes without a message; zero tagged devices shows a message first and then
      ' closes.
      If NoDevice Then
        MousePointer = 0
        StartUnloadTimer()
        Exit Sub
      ElseIf TaggedDevices = 0 Then
        MsgBox1(LG(318), MsgBoxStyle.Information, "")  'Keine Leser abgewählt!
        MousePointer = 0
        StartUnloadTimer()
        Exit Sub
      End If
      ' For handheld or modem devices the first tagged device is replaced by the devices or areas
      ' mapped to it, and TaggedDevices is recomputed from that mapping.
      If IsHandheld Or IsModem Then
        dummDevice = DEVICE1.xdevice(1)
        Get_ZuodevDevicesOrAreas(False, dummDevice, 0, TaggedDevices, NoDevice)
        If NoDevice Then
          MousePointer = 0
          StartUnloadTimer()
          Exit Sub
        ElseIf TaggedDevices = 0 Then
          MsgBox1(using1S(LG(678), dummDevice.DeviceDesc), MsgBoxStyle.Information, "")
          '#Mapping to device description not found    
          MousePointer = 0
          StartUnloadTimer()
          Exit Sub
        End If
      End If
      If V10_VERSION Then
        ' Delete is only enabled when the user's access rights for record type 0 include the
        ' delete bit.
        mGrants_Delete.Enabled = ((USER1.ZUGRIFFSRECHT(ZGR_STAMMTYP_0) And ACCESS_DELETE) = ACCESS_DELETE)
        cmsGrants_Delete.Enabled = ((USER1.ZUGRIFFSRECHT(ZGR_STAMMTYP_0) And ACCESS_DELETE) = ACCESS_DELETE)

      End If
      UseAll = (xDoShowAll = CStr(6))

      Get_Devices_Cards(UseAll)
      MousePointer = 0
      '-----------------------------------------end init
    End If
    UnloadMode = UnloadModeEnum.ulUser
  End Sub

  ''' <summary>
  ''' Re-enables the list's automatic background colour while the form is active; Deactivate
  ''' disables it again.
  ''' </summary>
  Private Sub cardreadF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    lvCardShow.DisableBackColorAutoSet = False
  End Sub
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub cardshowF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++
        lvCardShow.DisableBackColorAutoSet = True
    End Sub
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub cardshowF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++

    If cardshowF_loaded Then Exit Sub
    ' A shared flag makes Load run once per instance lifetime and is reset in Disposed.
    cardshowF_loaded = True
    UnloadMode = UnloadModeEnum.ulLoading
    ' The saved size defaults to 660 x 420 and is clamped to the primary screen before centring.
    Me.Width = CInt(GetSetting(AppTitle, "Settings", "cardshowF_PWidth", "660"))
    Me.Height = CInt(GetSetting(AppTitle, "Settings", "cardshowF_PHeight", "420"))
    If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width
    If Me.Height > Screen.PrimaryScreen.Bounds.Height Then Me.Height = Screen.PrimaryScreen.Bounds.Height
    Me.CenterToScreen()
    imgList1 = imgLargeIcons
    imgList2 = imgSmallIcons
    lvCardShow.Icons = imgList1
    lvCardShow.SmallIcons = imgList2

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'init language specific controls
    'caller translates form
    Me.Text() = ELS5_INFO & LG(1075)  'Karten anzeigen
    lblTitle.Text() = LG(1079)

    ' Existing columns are cleared because Get_Devices_Cards appends its headers to whatever is
    ' already there.
    If lvCardShow.ColumnHeaders.Count > 0 Then
      lvCardShow.Clear(True)
    End If
    Me.mFile.Text = LG(17) 'File= "&Datei"
    Me.mFile_Print.Text = LG(20) ' print = "&Drucken ..."
    Me.mFile_Exit.Text = LG(6) ' exit = "&Beenden"
    Me.mView.Text = LG(28) 'View = "Ansicht"
    Me.mView_ListMode(0).Text() = LG(29) 'large icons = "&Grosse Symbole"
    Me.mView_ListMode(1).Text() = LG(30) 'small icons = "&Kleine Symbole"
    Me.mView_ListMode(2).Text() = LG(31) 'list = "&Liste"
    Me.mView_ListMode(3).Text() = LG(32) 'details = "&Details"
    Me.mGrants.Text() = ""
    mGrants_Edit.Text() = using1S(LG(607), LG(1077)) 'Cards = "&Karten  anzeigen ..."
    cmsGrants_Edit.Text() = RemoveShortCut(mGrants_Edit.Text)
    mGrants_Delete.Text() = LG(1011)
    cmsGrants_Delete.Text() = RemoveShortCut(mGrants_Delete.Text)
    ' Delete menu entries exist only in V10 without XXX_TRANSPONDER; their enabled state is
    ' decided later in cardshowF_Shown.
    mGrants_Delete.Visible = (V10_VERSION And Not XXX_TRANSPONDER)
    cmsGrants_Delete.Visible = (V10_VERSION And Not XXX_TRANSPONDER)

    Me.mStamm.Text() = ""
    mStamm_Edit.Text() = LG(679) 'Cards = "&Bearbeiten ..."
    cmsStamm_Edit.Text() = RemoveShortCut(mStamm_Edit.Text)

    Me.tbToolBar.Items(1).ToolTipText() = TTText(mFile_Print.Text) ' print = "&Drucken ..."
    Me.tbToolBar.Items(2).ToolTipText() = TTText(mFile_Exit.Text) ' exit = "&Beenden"
    Me.tbToolBar.Items(4).ToolTipText() = TTText(mView_ListMode(0).Text) 'large icons = "&Grosse Symbole"
    Me.tbToolBar.Items(5).ToolTipText() = TTText(mView_ListMode(1).Text) 'small icons = "&Kleine Symbole"
    Me.tbToolBar.Items(6).ToolTipText() = TTText(mView_ListMode(2).Text) 'list = "&Liste"
    Me.tbToolBar.Items(7).ToolTipText() = TTText(mView_ListMode(3).Text) 'details = "&Details"
    Me.tbToolBar.Items(9).ToolTipText() = mGrants_Edit.Text() 'Cards = "&Karten  anzeigen ..."


    EscKeyDown = False
    ' Restores the saved window state last, after size and centring, so a maximized state covers
    ' the restored bounds.
    Me.WindowState = cFormWindowState(valI(GetSetting(AppTitle, "Settings", "cardshowF_WindowState", "0"), False))
  End Sub
  ''' <summary>
  ''' A close by the user is cancelled and replaced by the deferred Unload path, which saves the
  ''' window settings first.
  ''' </summary>
  Private Sub cardshowF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    If UnloadMode = UnloadModeEnum.ulUser Then
      StartUnloadTimer()
      e.Cancel = True
    End If

  End Sub

  Private Sub cardshowF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    'MDI Child!!
    cardshowF_loaded = False
  End Sub
  ''' <summary>
  ''' Runs only after a plain right-button press, and builds the context menu from the selected
  ''' record types. The record type is read from the item Tag and clamped to 1 to 4, or 0 otherwise.
  ''' A single selection gets the grants menu only if that type may be updated, and otherwise the
  ''' record menu. Multiple selections get the grants menu with its edit entries disabled if any
  ''' selected type may not be updated.
  ''' </summary>
  Private Sub lvCardshow_ClickX() Handles lvCardShow.ClickX
    ' Static guard against re-entry while the selection is being scanned.
    Static lockL As Boolean
    Dim selected(4) As Boolean
    Dim StammtypX As Integer
    Dim i As Integer
    Dim sel_cnt As Integer
    If lockL Then Exit Sub
    lockL = True

    If Me.lvRightButton Then
      lvRightButton = False

      With lvCardShow
        For i = 0 To .ListItems.Count - 1
          If .ListItems.Item(i).Selected Then
            sel_cnt += 1
            StammtypX = valI(CStr(.ListItems.Item(i).Tag), False)
            Select Case StammtypX
              Case 1 To 4
              Case Else
                StammtypX = 0 'Error!
            End Select
            ' When StammtypenSelectX is 1 or less, the scan stops at the first selected item, so
            ' sel_cnt never exceeds 1 in that mode.
            If STAMM1.StammtypenSelectX <= 1 Then
              Exit For
            Else
              selected(StammtypX) = True
            End If
          End If
        Next i
      End With
      mGrants_Edit.Enabled = True
      cmsGrants_Edit.Enabled = True
      mGrants_SBits.Enabled = True
      cmsGrants_SBits.Enabled = True
      If sel_cnt = 1 Then
        If STAMM1.StammTypUpdOk(StammtypX) Then
          lvCardShow.ContextMenuStrip = cmsGrants
        Else
          lvCardShow.ContextMenuStrip = cmsStamm
        End If
      ElseIf sel_cnt > 1 Then
        For i = 0 To 4
          If selected(i) And Not STAMM1.StammTypUpdOk(i) Then
            mGrants_Edit.Enabled = False
            cmsGrants_Edit.Enabled = False
            mGrants_SBits.Enabled = False
            cmsGrants_SBits.Enabled = False
            Exit For
          End If
        Next i
        lvCardShow.ContextMenuStrip = cmsGrants
      Else
        lockL = False
        Exit Sub
      End If
    End If
    lockL = False
  End Sub
  ''' <summary>
  ''' Opens the record editor for the selected row. The transponder type and serial are cut out of
  ''' the item key, the record is looked up, and the row is refreshed afterwards when bits are shown
  ''' or the editor was not cancelled.
  ''' </summary>
  Private Sub lvCardshow_DblClick() Handles lvCardShow.DblClick
    If lvCardShow.SelectedItem Is Nothing Then
      BeepZ()
      Exit Sub
    End If
    MousePointer = 11
    Dim StammNr As String
    Dim KeyTaste As String
    Dim xName As String = ""
    Dim StammTyp As String = ""
    Dim Vorname As String = ""
    Dim StammNrI As Integer
    Dim KundenNr As Integer
    Dim schedit As Boolean
    With lvCardShow.SelectedItem
      ' From a key such as "T-00.12345678-42", characters 3-4 give the type "00"; the serial
      ' starts at position 6 and is 14 characters for Mifare or 8 otherwise.
      KeyTaste = AddHk(Mid(.Name, 3, 2))
      If MIFARE1.IsMifareTransponder(Mid(KeyTaste, 2, 2)) Then
        StammNr = AddHk(Mid(.Name, 6, 14))
      Else
        StammNr = AddHk(Mid(.Name, 6, 8))
      End If
    End With

    If Not STAMM1.Get_StammInfo("", KeyTaste, StammNr, _
                          StammNrI, _
                          StammTyp, _
                          xName, _
                          Vorname, _
                          schedit, _
                          KundenNr) Then
      MsgBox1(LG(642), MsgBoxStyle.Information, "") 'Stammdatensatz nicht gefunden
      MousePointer = 0
      Exit Sub
    End If
    ' An editor that is already open for a different record type is unloaded first, so Edit_Stamm
    ' opens it for the right type.
    If stammF_loaded Then
      If Not (stamm.StammTyp.Value = StammTyp) Then
        stammF.Unload()
      End If
    End If
    ' The first tagged device is passed to the editor only for this call and reset to 0
    ' afterwards.
    stamm.ZuoDeviceNr = DEVICE1.xdevice(1).DeviceNr
    STAMM1.Edit_Stamm(StammNrI, StammTyp, False)
    stamm.ZuoDeviceNr = 0
    If SBitsVisible Then
      Refresh_Devices_Card(StammNrI, lvCardShow.SelectedItem)
    ElseIf stammF_loaded Then
      If CStr(stammF.Tag) <> "cancel" Then
        Refresh_Devices_Card(StammNrI, lvCardShow.SelectedItem)
      End If
    End If
    MousePointer = 0
  End Sub

  ''' <summary>
  ''' Enter acts as a double-click; KeyAscii is zeroed to consume the key, and a static lock
  ''' prevents nested edits.
  ''' </summary>
  Private Sub lvCardShow_KeyPressX(ByRef KeyAscii As Integer) Handles lvCardShow.KeyPressX
    Static lockL As Boolean
    If KeyAscii = 13 Then
      KeyAscii = 0
      If Not lockL Then
        lockL = True
        Call lvCardshow_DblClick()
        lockL = False
      End If
    End If

  End Sub

  Private Sub lvCardShow_MouseDownX(ByVal mButton As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Handles lvCardShow.MouseDownX
    lvRightButton = (mButton = 2 And Shift = 0)
  End Sub

  ''' <summary>
  ''' Starts or continues a search in the list and reports the find form as loaded to the list
  ''' control.
  ''' </summary>
  Private Sub lvCardShow_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvCardShow.xStartFind
    Find_lv(Me, f1, lvCardShow, FindNext)
    findlvF_loaded = True
  End Sub

  Public Sub mFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
    StartUnloadTimer()
  End Sub

  Public Sub mFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Print.Click
    Dim xFilename As String
    MousePointer = 11
    ' The temporary print file is prefixed with the session id, so concurrent sessions do not
    ' share a file name.
    xFilename = TS_SESSION_ID & "cardshow.$$$"
    Print_ListView_lv(Me, lvCardShow, LG(1075), lblTitle.Text, xFilename, False)
    MousePointer = 0
  End Sub

  ''' <summary>
  ''' The dialog gets the device count in Tag and returns the number of edited records in cmdOk.Tag.
  ''' Afterwards every selected row is refreshed, and DisconnectQuadalin runs on every path.
  ''' </summary>
  Private Sub mGrantsX_Edit_Click()

    Dim msgbxresult As System.Windows.Forms.DialogResult
    Dim AnzText As String
    Dim selectedcount As Integer
    Dim StammNrX As Integer
    Dim stamminfo2 As String
    Dim key2 As String
    Dim iLenX As Integer
    Dim Index As Integer
    MousePointer = 11


    ' Every exit path runs through disconnect_error, so DisconnectQuadalin also runs after a
    ' failed connect.
    If Not ConnectAsQuadalin() Then GoTo disconnect_error
    granteditF.Tag = CStr(TaggedDevices)
    granteditF.cmdOk.Tag = "Key_Devices"
    msgbxresult = granteditF.ShowDialog()
    ' The comment marks this DoEvents call as needed; it runs right after the modal dialog closes
    ' and before the rows are refreshed.
    DoEvents(False) 'needed
    If msgbxresult = System.Windows.Forms.DialogResult.OK Then
      selectedcount = valI(CStr(granteditF.cmdOk.Tag), False)
      If selectedcount > 0 Then
        '>>>mGrantsX_Edit
        With lvCardShow
          For Index = 0 To .SelectCount - 1
            ' Every 20 rows pending UI messages are processed, so a long refresh keeps the window
            ' responsive.
            If Index Mod 20 = 0 Then
              System.Windows.Forms.Application.DoEvents()
            End If

            stamminfo2 = .SelectedItems.Item(Index).Name
            key2 = Mid(stamminfo2, 3, 2)
            iLenX = 0
            ' The record number normally starts at position 15; for a Mifare key whose first dash
            ' after position 3 is at 20 (a 14-character serial) it starts at 21.
            If MIFARE1.IsMifareTransponder(key2) AndAlso InStr(3, stamminfo2, "-") = 20 Then
              iLenX = 6
            End If
            StammNrX = valI(Mid(.SelectedItems.Item(Index).Name, 15 + iLenX), False)
            Refresh_Devices_Card(StammNrX, .SelectedItems.Item(Index))
          Next Index
        End With
        If selectedcount = 1 Then
          AnzText = LG(1081) 'Es wurde ein Kundendatensatzeditiert.
        Else
          AnzText = using1I(LG(1082), selectedcount) 'Es wurden # Kundendatensätzeeditiert.
        End If
      Else
        AnzText = LG(1083) 'Es wurden keine Kundendatensätzebearbeitet.
      End If
      MsgBox1(AnzText, MsgBoxStyle.Information, "")
    End If
    granteditF.Unload()
disconnect_error:
    DisconnectQuadalin()
    MousePointer = 0
  End Sub
  ''' <summary>
  ''' Opens the screen-bits dialog and refreshes every selected row if the dialog reports edited
  ''' records; it then shows a count message. The dialog's Tag and OK-button Tag are preset to
  ''' "cancel" and "0", so a dialog that leaves them unchanged counts as zero edits.
  ''' </summary>
  Private Sub mGrantsX_SBits_Click()

    Dim msgbxresult As System.Windows.Forms.DialogResult
    Dim AnzText As String
    Dim selectedcount As Integer
    Dim StammNrX As Integer
    Dim iLenX As Integer
    Dim Index As Integer
    MousePointer = 11

    If Not ConnectAsQuadalin() Then GoTo disconnect_error
    grantsbitsF.Tag = "cancel"
    grantsbitsF.cmdOk.Tag = "0"
    msgbxresult = grantsbitsF.ShowDialog()
    DoEvents(False) 'needed

    ' Cancel unloads the dialog and skips both the refresh and the count message.
    If Not msgbxresult = System.Windows.Forms.DialogResult.OK Then
      grantsbitsF.Unload()
      GoTo disconnect_error
    End If

    selectedcount = valI(CStr(grantsbitsF.cmdOk.Tag), False)
    If selectedcount > 0 Then
      '>>>mGrantsX_SBits
      With lvCardShow
        For Index = 0 To .ListItems.Count - 1
          If .ListItems.Item(Index).Selected Then
            ' Here the Mifare offset depends only on the type code, unlike the edit handler, which
            ' also checks the dash position.
            If MIFARE1.IsMifareTransponder(Mid(.ListItems.Item(Index).Name, 3, 2)) Then
              iLenX = 6
            Else
              iLenX = 0
            End If
            StammNrX = valI(Mid(.ListItems.Item(Index).Name, 15 + iLenX), False)
            Refresh_Devices_Card(StammNrX, .ListItems.Item(Index))
          End If
        Next Index
      End With
      'mGrantsX_SBits End<<<
      If selectedcount = 1 Then
        AnzText = LG(1081) 'Es wurde ein Kundendatensatzeditiert.
      Else
        AnzText = using1I(LG(1082), selectedcount) 'Es wurden # Kundendatensätzeeditiert.
      End If
    Else
      AnzText = LG(1083) 'Es wurden keine Kundendatensätzebearbeitet.
    End If

    grantsbitsF.Unload()

disconnect_error:
    DisconnectQuadalin()
    MousePointer = 0

  End Sub
  ''' <summary>
  ''' Same flow as the screen-bits handler, but with the grant-bits dialog used for Pro BS devices;
  ''' a zero count skips the refresh and shows no message.
  ''' </summary>
  Private Sub mGrantsX_AB_Click()

    Dim msgbxresult As System.Windows.Forms.DialogResult
    Dim selectedcount As Integer
    Dim StammNrX As Integer
    Dim iLenX As Integer
    Dim Index As Integer
    MousePointer = 11

    If Not ConnectAsQuadalin() Then GoTo disconnect_error
    grantabF.Tag = "cancel"
    grantabF.cmdOk.Tag = "0"
    msgbxresult = grantabF.ShowDialog()
    DoEvents(False) 'needed
    If Not msgbxresult = System.Windows.Forms.DialogResult.OK Then
      grantabF.Unload()
      GoTo disconnect_error
    End If
    selectedcount = valI(CStr(grantabF.cmdOk.Tag), False)
    If selectedcount <= 0 Then GoTo unload_Grant_eF

    '>>>mGrantsX_AB
    With lvCardShow
      For Index = 0 To .ListItems.Count - 1
        If .ListItems.Item(Index).Selected Then
          If MIFARE1.IsMifareTransponder(Mid(.ListItems.Item(Index).Name, 3, 2)) Then
            iLenX = 6
          Else
            iLenX = 0
          End If
          StammNrX = valI(Mid(.ListItems.Item(Index).Name, 15 + iLenX), False)
          Refresh_Devices_Card(StammNrX, .ListItems.Item(Index))
        End If
      Next Index
    End With
    'mGrantsX_AB End<<<
unload_Grant_eF:
    grantabF.Unload()
disconnect_error:
    DisconnectQuadalin()
    MousePointer = 0

  End Sub

  Public Sub mStamm_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mStamm_Edit.Click
    Call lvCardshow_DblClick()
  End Sub

  ''' <summary>
  ''' The menu and context-menu handlers only record the action and start a 10 ms timer, so the
  ''' dialog opens after the click handler has returned.
  ''' </summary>
  Public Sub mGrants_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mGrants_Edit.Click
    mGrantsIndex = 1
    Timer1.Interval = 10
    Timer1.Enabled = True
  End Sub
  Public Sub mGrants_SBits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mGrants_SBits.Click
    mGrantsIndex = 2
    Timer1.Interval = 10
    Timer1.Enabled = True
  End Sub
  Public Sub mGrants_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mGrants_Delete.Click
    mGrantsIndex = 3
    Timer1.Interval = 10
    Timer1.Enabled = True
  End Sub
  Public Sub cmsStamm_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsStamm_Edit.Click
    Call lvCardshow_DblClick()
  End Sub

  Public Sub cmsGrants_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsGrants_Edit.Click
    mGrantsIndex = 1
    Timer1.Interval = 10
    Timer1.Enabled = True
  End Sub
  Public Sub cmsGrants_SBits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsGrants_SBits.Click
    mGrantsIndex = 2
    Timer1.Interval = 10
    Timer1.Enabled = True
  End Sub
  Public Sub cmsGrants_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsGrants_Delete.Click
    mGrantsIndex = 3
    Timer1.Interval = 10
    Timer1.Enabled = True
  End Sub

  ''' <summary>
  ''' The old view is derived from the list itself, and both its menu entry and its toolbar button
  ''' are unchecked before the new ones are checked. For example, switching from details (3) to list
  ''' (2) unchecks toolbar item 7 and checks item 6.
  ''' </summary>
  Public Sub mView_ListMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click
    Dim Index As Short
    Dim IndexOld As Integer
    Index = mView_ListMode.GetIndex(CType(sender, System.Windows.Forms.ToolStripMenuItem))
    IndexOld = CToVb6LvView(lvCardShow.View)
    mView_ListMode(CShort(IndexOld)).Checked = False
    CType(tbToolBar.Items(IndexOld + LISTVIEW_BUTTON), ToolStripButton).Checked = False
    lvCardShow.View = CToVb8LvView(Index)
    mView_ListMode(Index).Checked = True
    CType(tbToolBar.Items(Index + LISTVIEW_BUTTON), ToolStripButton).Checked = True
  End Sub

  ''' <summary>
  ''' Dispatches toolbar clicks by the button's Tag string; buttons whose tag is not listed do
  ''' nothing.
  ''' </summary>
  Private Sub tbToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button9.Click, _tbToolBar_Button8.Click, _tbToolBar_Button7.Click, _tbToolBar_Button6.Click, _tbToolBar_Button5.Click, _tbToolBar_Button4.Click, _tbToolBar_Button3.Click, _tbToolBar_Button2.Click, _tbToolBar_Button10.Click, _tbToolBar_Button1.Click
    Select Case CStr(CType(sender, ToolStripItem).Tag)
      Case "Print" : Call mFile_Print_Click(Me.mFile_Print, New System.EventArgs())
      Case "Exit" : Call mFile_Exit_Click(Me.mFile_Exit, New System.EventArgs())
      Case "ViewLarge" : Call mView_ListMode_Click(Me.mView_ListMode(0), New System.EventArgs())
      Case "ViewSmall" : Call mView_ListMode_Click(Me.mView_ListMode(1), New System.EventArgs())
      Case "ViewList" : Call mView_ListMode_Click(Me.mView_ListMode(2), New System.EventArgs())
      Case "ViewDetails" : Call mView_ListMode_Click(Me.mView_ListMode(3), New System.EventArgs())
      Case "GrantsEdit" : Call mGrants_Edit_Click(Me.mGrants_Edit, New System.EventArgs())
    End Select


  End Sub
  ''' <summary>
  ''' The timer is disabled first so each menu click runs its action only once.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    Dim i As Integer
    Dim n As Integer
    Dim ok As Boolean
    Dim Mult As Boolean
    Dim Deleted As Boolean
    Timer1.Enabled = False

    If mGrantsIndex = 1 Then
      mGrantsX_Edit_Click()
    ElseIf mGrantsIndex = 2 Then
      If IsProBSDevice Then
        Call mGrantsX_AB_Click()
      Else
        Call mGrantsX_SBits_Click()
      End If
    ElseIf mGrantsIndex = 3 Then
      ' Only multiple deletions ask for a confirmation here; a single deletion passes Not Mult to
      ' Delete_Stamm instead.
      Mult = (lvCardShow.SelectCount > 1)
      'Terminal-Zeiten sollen gelöscht werden!
      If Mult Then
        If MsgBox1(LG(1012), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.No Then
          Exit Sub
        End If
      End If
      With lvCardShow
        i = lvCardShow.SelectCount
        n = lvCardShow.ListItems.Count
        If i = 0 Or n = 0 Then
          BeepZ()
          Exit Sub
        End If
        Dim itmX As ListViewItem
        Dim Index As Integer
        ' Each pass restarts the search from index 0. Deleted items are removed and items that
        ' were not deleted are deselected, so the loop ends when no selection remains or when
        ' Delete_Stamm returns False.
        Do
          Index = 0
          itmX = lvCardShow.Get_NextSelected(Index)
          If itmX Is Nothing Then
            Exit Do
          ElseIf Not STAMM1.Delete_Stamm("S-XX-" & Mid(itmX.Name, If(MIFARE1.IsMifareTransponder(Mid(itmX.Name, 3, 2)), 21, 15)), Not Mult, True, ok) Then
            Exit Do
          ElseIf ok Then
            .ListItems.RemoveAt(itmX.Index)
            itmX = Nothing
            Deleted = True
          Else
            itmX.Selected = False
          End If
        Loop
        ' All deletions are committed together; if the commit fails they are rolled back and the
        ' form closes, because the list no longer matches the database.
        If Deleted Then
          If Not Commit() Then
            Rollback()
            MousePointer = 0
            Call StartUnloadTimer()
          End If
        End If
      End With

    End If
  End Sub


  ''' <summary>
  ''' Disabled before unloading so the tick cannot run Unload twice.
  ''' </summary>
  Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UnloadTimer.Tick
    UnloadTimer.Enabled = False
    Call Unload()
  End Sub

End Class
