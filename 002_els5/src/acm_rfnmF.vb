''' <summary>
''' Dialog that lists the records of quadalin.Devices whose DeviceTyp equals RFNM_Typ and lets the
''' user pick one. Load runs once per instance and builds the columns and the IPF helper. Shown then
''' counts the matching rows, reads them, fills lvDevices and preselects the row whose type matches
''' the text the caller placed in Tag. The result is returned through Tag ("ok" or "cancel") and
''' DialogResult. Closing is refused while the busy cursor is set.
''' </summary>
Friend Class acm_rfnmF
#Region "private objects/variables..."
    Private f As findlvF
    Private IPF As IP_FCT

    ''' <summary>
    ''' Default filter value. Callers can change it through RFNM_Typ before Shown runs the query.
    ''' </summary>
    Private RFNMTyp As String = "2D"

    Private FormMousePtr As Integer

    Private FormLoaded As Boolean
#End Region
#Region "public functions..."
    Public Sub Unload()
        If FormLoaded Then
            UnloadNewFindLvF(f)
            Me.Close()
        End If
    End Sub
#End Region
#Region "private properties..."
    ''' <summary>
    ''' Stores the code and maps it to a WinForms cursor. Any value other than the three handled
    ''' ones raises error 5, and the stored code is kept even then.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal iPtr As Integer)
            FormMousePtr = iPtr
            Select Case FormMousePtr
                Case vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case vbArrowHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Public Property RFNM_Typ() As String
        Get
            RFNM_Typ = RFNMTyp
        End Get
        Set(ByVal sPtr As String)
            RFNMTyp = sPtr
        End Set
    End Property
#End Region
#Region "private/protected event handlers..."
#Region "form events..."
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If lvDevices.SelectedItems.Count = 0 Then
            Me.Tag = "cancel"
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            Me.Tag = "ok"
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub
    ''' <summary>
    ''' The hourglass set here blocks FormClosing until the label Ende restores the default cursor.
    ''' Both buttons stay disabled meanwhile, so the dialog cannot be dismissed mid-load.
    ''' </summary>
    Private Sub acm_rfnmF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        MousePointer = vbHourglass

        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        Dim Feldnamen_lst As String
        Dim Data(,) As String
        Dim ColumnsText() As String
        Dim Daten_Item() As ListViewItem = Nothing
        Dim RFNMDeviceCount As Integer
        Dim NrOfFields As Integer
        Dim Ubound1 As Integer
        Dim i As Integer
        Dim isLongComment As Boolean
        Dim isShortComment As Boolean
        Dim DeviceNrToSelect As String
        Dim SelectedItemIndex As Integer = -1
        Dim SelectString As String
        Dim SortString As String
        Dim ErrFound As Boolean
        Dim ReadErr As Boolean

        ' Read before Tag is overwritten by the OK or Cancel handlers. An empty Tag means no row
        ' is preselected.
        DeviceNrToSelect = CStr(Me.Tag)

        ' Doubling single quotes keeps a value such as O'X inside the SQL literal.
        SelectString = using1S("where DeviceTyp='#'", Replace(RFNMTyp, "'", "''"))
        SortString = "order by Beschreibung"

        ' The row count sizes every array below. A failed count skips straight to Ende with an
        ' empty list.
        Ubound1 = Get_Count("quadalin.Devices", SelectString, 0, ErrFound)
        If Not ErrFound Then
            If Ubound1 = 0 Then GoTo Ende
            frmFound.Text = Format2(LG(586) & " ", CStr(Ubound1))

            Feldnamen_lst = "DeviceNr,TCP_HostAdresse,DX_I1,DX_I2,Beschreibung,DX_C1,DX_C3"
            NrOfFields = 7
            ' Data is indexed from 1 for both rows and fields, so the loop reads Data(i, 1..7).
            ReDim Data(Ubound1, NrOfFields)
            ReDim Daten_Item(Ubound1 - 1)
            ReDim ColumnsText(lvDevices.Columns.Count - 1)
            If ReadXRowsXFields("quadalin.Devices", Feldnamen_lst, SelectString, SortString, NrOfFields, Ubound1, Data, 100, RFNMDeviceCount, ReadErr, 0, 0) Then

                For i = 1 To RFNMDeviceCount
                    Dim DeviceNr As Integer = valI(Data(i, 1), False)
                    Dim DeviceTyp As String = Data(i, 2)
                    ' IPF exists only because Load, which runs before Shown, created it.
                    Dim DeviceHostAdr As String = IPF.LongToIP(valI(Data(i, 3), False))
                    Dim DeviceLokalAdr As String = IPF.LongToIP(valI(Data(i, 4), False))
                    Dim DeviceDescription As String = Data(i, 5)
                    ' Only an exact length counts. An 88-character value shows LG(9) in the
                    ' column, and 87 or 89 characters show ten dots instead.
                    isLongComment = Data(i, 6).Length = 88
                    isShortComment = Data(i, 7).Length = 10

                    ColumnsText(0) = DeviceTyp
                    ColumnsText(1) = DeviceDescription

                    Dim DeviceCount As Integer = Get_AcmRFNM_DeviceCount(DeviceNr, ErrFound)
                    ' A failed per-device count abandons the whole fill, so rows read so far are
                    ' never added.
                    If ErrFound Then GoTo Ende

                    ColumnsText(2) = CStr(DeviceCount)

                    If isLongComment Then
                        ColumnsText(3) = LG(9)
                    Else
                        ColumnsText(3) = StrDup(10, ".")
                    End If
                    If isShortComment Then
                        ColumnsText(4) = LG(9)
                    Else
                        ColumnsText(4) = StrDup(10, ".")
                    End If

                    Daten_Item(i - 1) = New ListViewItem(ColumnsText)
                    ' Typ, host and local address are joined with tabs in Tag, so they travel with
                    ' the row for callers to split on vbTab.
                    Daten_Item(i - 1).Tag = DeviceTyp & vbTab & DeviceHostAdr & vbTab & DeviceLokalAdr

                    ' Only the first row whose type equals the requested text is preselected.
                    If SelectedItemIndex = -1 Then
                        If DeviceNrToSelect <> "" Then
                            If DeviceTyp = DeviceNrToSelect Then
                                SelectedItemIndex = i - 1
                            End If
                        End If
                    End If
                Next
                ' Trims unused slots when fewer rows were read than counted. For example, a count
                ' of 5 with 3 rows read leaves Daten_Item(0..2).
                If RFNMDeviceCount < Ubound1 Then ReDim Preserve Daten_Item(RFNMDeviceCount - 1)
                lvDevices.BeginUpdate()
                lvDevices.Items.AddRange(Daten_Item)
                lvDevices.EndUpdate()

                If SelectedItemIndex >= 0 Then CenterListItemIndex(lvDevices, SelectedItemIndex, True)
            End If
        End If

' Reached on every path, including early exits, so the buttons and cursor are always restored.
Ende:
        cmdEsc.Enabled = True

        ' OK is usable only when exactly one row is selected, matching the SelectedIndexChanged
        ' handler.
        cmdOk.Enabled = lvDevices.SelectCount = 1

        MousePointer = vbDefault

    End Sub
    Private Sub acm_rfnmF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Guards against building the columns and loading settings twice. Disposed resets the
        ' flag.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        LoadFormSettings(Me)
        LoadListViewSettings(Me, lvDevices)

        IPF = New IP_FCT

        Me.Text = "ELS ACM RF NetManager V7/V8"

        With lvDevices
            .ColumnHeaders.Add(LG(209), 96)
            .ColumnHeaders.Add(LG(255), 140)
            .ColumnHeaders.Add(LG(67), 56, HorizontalAlignment.Center)
            .ColumnHeaders.Add("Auth.", 56, HorizontalAlignment.Center)
            .ColumnHeaders.Add("IP", 56, HorizontalAlignment.Center)
            .FitColumnWidth0(1, 140)
        End With

        frmFound.Text = LG(586)

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

    End Sub
    Private Sub acm_rfnmF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Refuses to close while Shown is still loading, since that is when the hourglass is set.
        If MousePointer <> vbDefault Then
            e.Cancel = True
            Exit Sub
        End If

        IPF = Nothing

        SaveFormSettings(Me)
        SaveListViewSettings(Me, lvDevices)
    End Sub
    Private Sub acm_rfnmF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
#End Region
#Region "control events..."
    Private Sub lvDevices_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvDevices.DoubleClick
        ' A double-click goes through the same rule as OK, so double-clicking with nothing
        ' selected yields Cancel.
        cmdOk_Click(cmdOk, New System.EventArgs)
    End Sub
    Private Sub lvDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvDevices.SelectedIndexChanged
        cmdOk.Enabled = lvDevices.SelectCount = 1
    End Sub
    Private Sub lvDevices_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
        Find_lv(Me, f, lvDevices, FindNext)
        ' Reports back to the list view that the find window is now open.
        findlvF_loaded = True
    End Sub
#End Region
#End Region

End Class
