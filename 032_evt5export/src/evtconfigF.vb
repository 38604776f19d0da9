' Options dialog for an event export: on load it shows the date range of the stored events, fills
' the month-count and event-limit lists, and sets every caption from lg(). Picking a month count
' asks the database for the date that many 30-day blocks back and shows it as the export start. OK
' checks the optional auto-run time before the dialog closes. The time box accepts only digits,
' colons and Backspace, so OK only has to check the shape and range of the text.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class evtconfigF

    ''' <summary>
    ''' Lists 0 to 24 months, with each item's data equal to its text, and selects the item matching
    ''' MaxListMonths. Setting SelectedIndex raises cbMonths_SelectedIndexChanged, so lblExportDate
    ''' is filled during load.
    ''' </summary>
    Private Sub Fill_MonthsList()
        Dim lngItem As Integer
        Dim Dummy As Integer
        With cbMonths
            .Items.Clear()
            For Dummy = 0 To 24
                lngItem = .Items.Add(New VB6.ListBoxItem(CStr(Dummy), Dummy))
                If Dummy = MaxListMonths Then .SelectedIndex = lngItem
            Next Dummy
            ' Since index equals value here, a MaxListMonths outside 0 to 24 falls back to index
            ' 3, which is 3 months.
            If .SelectedIndex = -1 Then .SelectedIndex = 3
        End With
    End Sub

    Private Sub Fill_MaxEvents()
        Dim lngItem As Integer
        Dim Dummy As Integer
        With cbMaxEvents
            .Items.Clear()
            ' Gives four items: 250000, 500000, 750000 and 1000000, so the fallback index 1 means
            ' 500000.
            For Dummy = 250000 To 1000000 Step 250000
                lngItem = .Items.Add(New VB6.ListBoxItem(CStr(Dummy), Dummy))
                If Dummy = MaxEvtEvents Then .SelectedIndex = lngItem
            Next Dummy
            If .SelectedIndex = -1 Then .SelectedIndex = 1
        End With
    End Sub

    ''' <summary>
    ''' Looks up the lowest and highest LfdNr, then the SystemDatum of each of those rows. Any
    ''' failed query leaves the function early, so Frame1 and lblEventDate keep their earlier text.
    ''' </summary>
    Private Function ElsEventsGetMinMax() As Boolean
        Dim Fld As String
        Dim Tbl As String
        Dim Cnd As String
        Dim tMin As String
        Dim dMin As String
        Dim tMax As String
        Dim dMax As String
        Dim ErrorOccured As Boolean
        Dim el As String
        Tbl = "quadalin" & "." & "Ereignisse"
        Fld = "Min(LfdNr)"
        Cnd = ""
        tMin = CStr(Get_Result(Tbl, Fld, Cnd, ErrorOccured))
        If ErrorOccured = True Then Exit Function
        Fld = "SystemDatum"
        Cnd = "where LfdNr=" & tMin
        dMin = Get_Field(Tbl, Fld, Cnd, ErrorOccured)
        If ErrorOccured = True Then Exit Function
        Fld = "Max(LfdNr)"
        Cnd = ""
        tMax = CStr(Get_Result(Tbl, Fld, Cnd, ErrorOccured))
        If ErrorOccured = True Then Exit Function
        Fld = "SystemDatum"
        Cnd = "where LfdNr=" & tMax
        dMax = Get_Field(Tbl, Fld, Cnd, ErrorOccured)
        If ErrorOccured = True Then Exit Function
        el = VB6.Format(Now, "dddd dd.MM.yyyy")
        Dim xMin As String
        ' Only the first ten characters of the database value are used, the date part, before
        ' DateDbToGr converts it.
        xMin = DateDbToGr(Mid(dMin, 1, 10))
        Dim xMax As String
        xMax = DateDbToGr(Mid(dMax, 1, 10))
        Frame1.Text = " " & Format2(lg(30), el) & " "
        lblEventDate.Text = using2S(lg(42), xMin, xMax)
    End Function

    Private Sub cbMonths_SelectedIndexChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles cbMonths.SelectedIndexChanged
        Dim sDate As String
        Dim months As Integer
        Dim ErrorOccured As Boolean
        ' The item data counts months, and each month is taken as 30 days, so choosing 3 gives 90.
        months = CInt(Microsoft.VisualBasic.Compatibility.VB6.GetItemData(cbMonths, cbMonths.SelectedIndex)) * 30
        ' Each database back end needs its own SQL expression to subtract the days from the
        ' current time. The Firebird form reads from rdb$database because that back end needs a
        ' table to select from.
        If USE_MSSQL Then
            sDate = Get_Field("", using1I("current_timestamp - #", months), "", ErrorOccured)
        ElseIf USE_FBSQL Then
            sDate = Get_Field("rdb$database", using1I("current_timestamp - #", months), "", ErrorOccured)
        Else
            sDate = Get_Field("", using1I("date(now(*) - #)", months), "", ErrorOccured)
        End If
        If ErrorOccured = True Then Exit Sub
        lblExportDate.Text = "-> " & DateDbToGr(Mid(sDate, 1, 10))
    End Sub

    Private Sub chkAutoMode_CheckStateChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles chkAutoMode.CheckStateChanged
        If chkAutoMode.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            txtAutoTime.Visible = False
        Else
            txtAutoTime.Visible = True
            xSetFocus(txtAutoTime)
            SetSelText(txtAutoTime)
        End If
    End Sub

    Private Sub cmdEsc_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdEsc.Click
    End Sub

    Private Sub cmdOk_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim words(1) As String
        words(0) = ""
        words(1) = ""
        ' The time is only checked when auto mode has made the box visible. Otherwise OK closes
        ' the dialog with no check.
        If txtAutoTime.Visible = True Then
            Dim Valid As Boolean
            Dim tText As String
            Valid = True
            tText = txtAutoTime.Text
            Valid = InStr(1, tText, ":", 1) > 0
            If Valid = True Then
                words = Split(tText, ":")
                ' Exactly one colon is allowed, so Split must give two parts.
                Valid = UBound(words) = 1
            End If
            If Valid = True Then
                ' Hours need at least one digit and minutes need exactly two, so 7:30 passes and
                ' 7:3 fails.
                Valid = (Len(words(0)) > 0) And (Len(words(1)) = 2)
            End If
            If Valid = True Then
                Valid = (valI(words(0)) < 24) And (valI(words(1)) < 60)
            End If
            If Valid = True Then
                ' The colon is removed and the digits are read as a number, so 7:30 becomes 730.
                ' str0 then formats it with width 4, and the result is stored in Tag for the
                ' caller to read.
                txtAutoTime.Tag = str0(valI(Replace(tText, ":", "")), 4)
            Else
                Beep()
                xSetFocus(txtAutoTime)
                SetSelText(txtAutoTime)
                ' Leaving before DialogResult is set keeps the modal dialog open so the user can
                ' correct the time.
                Exit Sub
            End If
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub evtconfigF_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        Me.Text = lg(40) & " ..."
        Frame1.Text = ""
        Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        ' Runs before the lists are filled and sets the title of Frame1, which was cleared just
        ' above.
        ElsEventsGetMinMax()
        Dim x As String
        x = lg(43)
        lblListMonths.Text = x
        Fill_MonthsList()
        ToolTip1.SetToolTip(cbMonths, " " & lg(44) & " ")
        lblMaxEvents.Text = lg(45)
        Fill_MaxEvents()
        ToolTip1.SetToolTip(cbMaxEvents, " " & lg(46) & " ")
        ' With MS SQL the event limit is hidden, but the list is still filled and keeps a
        ' selection.
        If USE_MSSQL Then
            lblMaxEvents.Visible = False
            cbMaxEvents.Visible = False
        End If

        chkAutoMode.Text = lg(47)
        ToolTip1.SetToolTip(txtAutoTime, " " & lg(48) & " ")
        ToolTip1.SetToolTip(chkAutoMode, " " & lg(48) & " ")

        Frame2.Text = " " & lg(49) & " "
        Frame2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        chkEventGroup(0).Text = lg(50)
        chkEventGroup(1).Text = lg(51)
        chkEventGroup(2).Text = lg(52)
        chkEventGroup(3).Text = lg(53)
        chkEventGroup(4).Text = lg(54)

        cmdOk.Text = lg(55)
        cmdEsc.Text = lg(15)
    End Sub

    Private Sub evtconfigF_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    Private Sub evtconfigF_FormClosed(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

    Private Sub txtAutoTime_KeyPress(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoTime.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            ' Backspace, the colon and the digits 0 to 9 go through. Any other key beeps and is
            ' dropped by setting Handled.
            Case System.Windows.Forms.Keys.Back, Asc(":"), Asc("0") To Asc("9")
            Case Else
                Beep()
                eventArgs.Handled = True
        End Select
    End Sub
End Class
