' Dialog for choosing an operator, an action and a date/time range to search the journal table.
' The first Shown event fills the operator list and preloads the range with the journal's earliest
' and latest days as whole days. Later Shown events only move focus. OK checks the four fields
' with ZeitraumCheck, flags in SelectDatum which bounds the user changed, puts the operator's item
' data in Tag and sets DialogResult, after which the caller reads the range through
' Get_DateSelect. UnloadMode records why the form is closing, and only a close in ulUser mode
' starts the unload timer.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports cyvilor
Imports calderio
Imports skwsock5
Imports exccom4
Friend Class search1F
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Range strings built by ZeitraumCheck from the OK button and handed out by Get_DateSelect.
    ''' </summary>
    Private xDateTimeVon As String
    Private xDateTimeBis As String
    ''' <summary>
    ''' Whole-day journal bounds set in Shown, e.g. an 11-character date part plus "00:00:00" makes
    ''' exactly 19 characters; OK compares the user's range against them.
    ''' </summary>
    Private DateTimeVon As New VB6.FixedLengthString(19)
    Private DateTimeBis As New VB6.FixedLengthString(19)
    ''' <summary>
    ''' Goes ulLoading in Load, ulUser once Shown finishes, ulOk or ulCancel from the buttons,
    ''' ulUnload when unloading; FormClosing reads it to decide whether to schedule Unload.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Bit flags set on OK: 1 means the start differs from the journal default, 2 means the end
    ''' differs, so changing both gives 3.
    ''' </summary>
    Private SelectDatum As Integer
    Private FormMousePtr As Integer

    Private InitDone As Boolean

    ''' <summary>
    ''' Defers Unload by 40 ms so it runs after the current closing event; switching to ulUnload
    ''' stops a repeated FormClosing from starting the timer again.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Clearing InitDone makes the next Shown reload the lists and dates; ulUnload is set before
    ''' Close so FormClosing does not schedule another unload.
    ''' </summary>
    Public Sub Unload()
        InitDone = False
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps the numeric pointer codes 0, 11 and 13 to cursors; any other value raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal NewValue As Integer)
            FormMousePtr = NewValue
            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11
                    Cursor = Cursors.WaitCursor
                Case 13
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns the values left by the last OK click; because ZeitraumCheck writes xVon before
    ''' checking the end fields, a failed OK can leave a new start beside an old end.
    ''' </summary>
    Public Sub Get_DateSelect(ByRef SelectFlag As Integer, ByRef xVon As String, ByRef xBis As String)
        SelectFlag = SelectDatum
        xVon = xDateTimeVon
        xBis = xDateTimeBis
    End Sub

    ''' <summary>
    ''' Checks start date, start time, end date and end time in that order and stops at the first
    ''' failure, returning False; with DoAction it beeps, focuses the failing field and writes
    ''' normalized text back. The start gets ":00" seconds and the end ":59", so the end minute is
    ''' included.
    ''' </summary>
    Private Function ZeitraumCheck(ByRef xVon As String, ByRef xBis As String, ByVal DoAction As Boolean) As Boolean

        Dim xValue As String
        Dim xTime As String
        Dim xValueFr As Double
        Dim xValueTo As Double

        xValue = ""
        xTime = ""
        If Not DATE_CHK.DateCheck((txtDatumVon.Text), xValue) Then
            If DoAction Then
                Call ELS5_FCT.BeepZ()
                Call ELS5_FCT.xSetFocus(txtDatumVon, False)
            End If
            Exit Function
        End If
        If DoAction Then txtDatumVon.Text = xValue
        If Not DATE_CHK.TimeCheck((txtZeitVon.Text), xTime) Then
            If DoAction Then
                Call ELS5_FCT.BeepZ()
                Call ELS5_FCT.xSetFocus(txtZeitVon, False)
            End If
            Exit Function
        End If
        If DoAction Then txtZeitVon.Text = xTime
        xVon = DATE_CHK.Date10ToDb(xValue) & " " & xTime & ":00"
        ' Numeric sort key: the date integer followed by the time integer zero-padded to 4 digits,
        ' e.g. time 930 becomes "0930", so the numbers compare by date first, then by time.
        xValueFr = Val(CStr(DATE_CHK.Date10ToInteger(xValue)) & ELS5_FCT.str0(DATE_CHK.Time5ToInteger(xTime), 4))
        If Not DATE_CHK.DateCheck((txtDatumBis.Text), xValue) Then
            If DoAction Then
                Call ELS5_FCT.BeepZ()
                Call ELS5_FCT.xSetFocus(txtDatumBis, False)
            End If
            Exit Function
        End If
        If DoAction Then txtDatumBis.Text = xValue
        If Not DATE_CHK.TimeCheck((txtZeitBis.Text), xTime) Then
            If DoAction Then
                Call ELS5_FCT.BeepZ()
                Call ELS5_FCT.xSetFocus(txtZeitBis, False)
            End If
            Exit Function
        End If
        If DoAction Then txtZeitBis.Text = xTime
        xBis = DATE_CHK.Date10ToDb(xValue) & " " & xTime & ":59"
        xValueTo = Val(CStr(DATE_CHK.Date10ToInteger(xValue)) & ELS5_FCT.str0(DATE_CHK.Time5ToInteger(xTime), 4))
        ' Both halves test the same thing; an end before the start fails, an equal start and end
        ' pass.
        If xValueTo < xValueFr Or xValueFr > xValueTo Then
            If DoAction Then
                Call ELS5_FCT.BeepZ()
                Call ELS5_FCT.xSetFocus(txtDatumBis, False)
            End If
            Exit Function
        End If
        ZeitraumCheck = True
    End Function


    ''' <summary>
    ''' ulCancel is set before DialogResult closes the form, so FormClosing does not start the
    ''' unload timer.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
        Call ELS5_FCT.xSetFocus(cmdOk, False)
        SelectDatum = 0
        ' The fields are passed ByRef and are filled directly, even when a later check fails.
        If Not ZeitraumCheck(xDateTimeVon, xDateTimeBis, True) Then
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If
        If xDateTimeVon <> DateTimeVon.Value Then SelectDatum = 1
        If xDateTimeBis <> DateTimeBis.Value Then SelectDatum = SelectDatum Or 2
        ' The placeholder at index 0 has item data 0, so choosing it gives Tag "SEL0".
        Me.Tag = "SEL" & VB6.GetItemData(cbBediener, cbBediener.SelectedIndex)
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub search1F_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles Me.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    ' F1 with no modifier key opens help context 7110.
                    els5F.ShowHelpContextID(7110)
            End Select
        End If
    End Sub

    Private Sub search1F_Shown(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Shown

        Dim xVon As String
        Dim xBis As String
        Dim xCount As Integer

        xVon = ""
        xBis = ""
        Me.Tag = ""
        ' When the form is shown again, no data is read again; focus goes to the operator list and
        ' the mode returns to ulUser.
        If InitDone Then
            Call ELS5_FCT.xSetFocus(cbBediener, False)
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If
        InitDone = True
        Me.Refresh()
        MousePointer = 11
        ELS5_FCT.ScreenMousePointer = 11

        ' DoEvents lets the refresh and the wait cursor appear before the database reads.
        Call System.Windows.Forms.Application.DoEvents()
        'Liest die Anzahl der Zeilen zurück.
        If DATABASE.Read_RowCount("quadalin.Journal", "LfdNr", "", 32000, xCount) Then
            ' The list is filled from the user group only when the count is 32000 or less; the
            ' placeholder entry is inserted at index 0 in either case.
            If xCount <= 32000 Then
                'Füllen der Bedienerkombobox in abhängigkeit der Usergruppe
                Call USER1.Get_Usergroup_cb(cbBediener)
            End If

            With cbBediener
                .AddItem(LG(683), 0)
                .ItemData(0) = 0
                .ListIndex = 0
            End With

            ' Keeps the first 11 characters of each journal bound and widens them to the start and
            ' end of their days; the text fields show the same range.
            If Get_MinMaxDatum("quadalin.Journal", "Datum", xVon, xBis) Then
                DateTimeVon.Value = Mid(xVon, 1, 11) & "00:00:00"
                DateTimeBis.Value = Mid(xBis, 1, 11) & "23:59:59"
                txtDatumVon.Text = VB.Left(DATABASE.DateTimeDbToGr(DateTimeVon.Value), 10)
                txtZeitVon.Text = "00:00"
                txtDatumBis.Text = VB.Left(DATABASE.DateTimeDbToGr(DateTimeBis.Value), 10)
                txtZeitBis.Text = "23:59"
            End If
        End If
        ' Restores the cursors; from here on, a close by the user goes through the unload timer.
        ELS5_FCT.ScreenMousePointer = 0
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub search1F_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load

        ' The flag stops Load from running twice until Disposed clears it.
        If search1F_loaded Then Exit Sub
        search1F_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        ' Mono closes the dialog when the button's DialogResult is set, before cmdEsc_Click has set
        ' ulCancel (FormClosing would take Cancel for a user close): cmdEsc_Click sets it itself.
        cmdEsc.DialogResult = DialogResult.None
        Me.Text = LG(684)
        frmSearch.Text = LG(631)
        lblBediener.Text = LG(65) & " :"
        lblAktion.Text = LG(685) & " :"
        lblVonBis.Text = LG(637) & " :"
        txtDatumVon.Text = ""
        txtZeitVon.Text = ""
        txtDatumBis.Text = ""
        txtZeitBis.Text = ""
        cbAktion.Items.Add(LG(686))
        cbAktion.Items.Add(LG(427))
        cbAktion.Items.Add(LG(428))
        cbAktion.Items.Add(LG(429))
        cbAktion.Items.Add(LG(527))
        cbAktion.SelectedIndex = 0
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

    End Sub


    ''' <summary>
    ''' Only a close in ulUser mode schedules Unload; OK, Cancel and Unload set other modes first.
    ''' </summary>
    Private Sub search1F_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Call StartUnloadTimer()
        End If

    End Sub

    Private Sub search1F_Disposed(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Disposed
        ' Resetting the flag lets the next instance run Load in full.
        search1F_loaded = False
    End Sub


    ''' <summary>
    ''' MouseDown sets Tag to "cancel", and GotFocus or LostFocus turns it back to "ok", so a click
    ''' that gives focus ends with "ok"; the other three text fields follow the same pattern.
    ''' </summary>
    Private Sub txtDatumBis_GotFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtDatumBis.GotFocus
        If CStr(txtDatumBis.Tag) = "cancel" Then 'Cancel bei Mausklick?
            txtDatumBis.Tag = "ok" 'ok
        End If
    End Sub

    Private Sub txtDatumBis_LostFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtDatumBis.LostFocus
        txtDatumBis.Tag = "ok" 'ok
    End Sub

    Private Sub txtDatumBis_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDatumBis.MouseDown
        txtDatumBis.Tag = "cancel" 'cancel
    End Sub


    Private Sub txtDatumVon_GotFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtDatumVon.GotFocus
        If CStr(txtDatumVon.Tag) = "cancel" Then 'Cancel bei Mausklick?
            txtDatumVon.Tag = "ok" 'ok
        End If
    End Sub

    Private Sub txtDatumVon_LostFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtDatumVon.LostFocus
        txtDatumVon.Tag = "ok" 'ok
    End Sub

    Private Sub txtDatumVon_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDatumVon.MouseDown
        txtDatumVon.Tag = "cancel" 'cancel
    End Sub


    Private Sub txtZeitBis_GotFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtZeitBis.GotFocus
        If CStr(txtZeitBis.Tag) = "cancel" Then 'Cancel bei Mausklick?
            txtZeitBis.Tag = "ok" 'ok
        End If
    End Sub

    Private Sub txtZeitBis_LostFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtZeitBis.LostFocus
        txtZeitBis.Tag = "ok" 'ok
    End Sub

    Private Sub txtZeitBis_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZeitBis.MouseDown
        txtZeitBis.Tag = "cancel" 'cancel
    End Sub


    Private Sub txtZeitVon_GotFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtZeitVon.GotFocus
        If CStr(txtZeitVon.Tag) = "cancel" Then 'Cancel bei Mausklick?
            txtZeitVon.Tag = "ok" 'ok
        End If
    End Sub

    Private Sub txtZeitVon_LostFocus(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtZeitVon.LostFocus
        txtZeitVon.Tag = "ok" 'ok
    End Sub

    Private Sub txtZeitVon_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZeitVon.MouseDown
        txtZeitVon.Tag = "cancel" 'cancel
    End Sub

    ''' <summary>
    ''' The timer is turned off before Unload, so it fires only once.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Call Unload()
    End Sub
End Class
