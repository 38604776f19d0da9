' Runs a modal dialog that sets the date and time in dtBis. Four radio options give today at
' 23:50:59, tomorrow at 23:50:59, the end of a span of numTage days, or a date picked by hand.
' Load restores the last option and day count from the application settings, and FormClosing
' stores them again. When ExtensionParticipation is False, only the manual option is available,
' and the date held in dtBis.Tag is shown read-only. FormLoaded decides when the option handlers
' may redirect errors, and Disposed resets it.
Option Explicit On 
Imports System.Windows.Forms

Friend Class gueltigx4F
    Inherits System.Windows.Forms.Form

    Sub Unload()
        Close()
    End Sub

    Public Property ExtensionParticipation() As Boolean

    ''' <summary>
    ''' Maps 0 to the default cursor, 11 to the wait cursor and 13 to the app-starting cursor. Any
    ''' other value is stored in FormMousePtr first and then raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Private FormMousePtr As Integer
    ''' <summary>
    ''' Stops Load from running its setup twice. It also arms the error handlers in the option and
    ''' numTage handlers only after setup is finished.
    ''' </summary>
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Resets dtBis to the Date stored in its Tag, which is also the value TB_DTBis shows in
    ''' restricted mode.
    ''' </summary>
    Private Sub cmdMaxGU_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMaxGU.Click
        dtBis.Value = CType(dtBis.Tag, Date)
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub gueltigx4F_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Wtext As String
        Dim VonGr As String
        Dim numDefault As Decimal

        If FormLoaded Then Exit Sub

        CenterToParent()
        Me.Text = LG(523)
        ' Reads opt1.Enabled before this method sets it. A disabled opt1 makes the frame caption
        ' include the formatted dtVon date, drawn in dark red.
        If opt1.Enabled = False Then
            Dim WDB As String
            WDB = DateToDateTimeDB(dtVon.Value)
            VonGr = using1S(LG(511), DateTimeDbToGr(WDB))
            frm1.Text = TTText(Format2(LG(1354), VonGr) & " <!>")
            frm1.ForeColor = System.Drawing.Color.DarkRed
        Else
            frm1.Text = TTText(LG(1354))
        End If
        opt1.Text = LG(1431)
        opt2.Text = LG(1432)
        opt3.Text = LG(1433)
        opt4.Text = LG(1434) & " ..."

        ' Restricted mode allows only the manual option, and the value is shown as text instead of
        ' in the picker.
        If ExtensionParticipation = False Then
            opt1.Enabled = False
            opt2.Enabled = False
            opt3.Enabled = False
            numTage.Enabled = False
            opt4.Select()
            opt4.Enabled = True
            TB_DTBis.Visible = True
            TB_DTBis.Text = String.Format("{0}", CType(dtBis.Tag, Date))
            cmdMaxGU.Visible = False
            dtBis.Visible = False
        Else
            ' The saved option is restored. An empty, "4" or unknown value falls back to the
            ' manual option.
            Wtext = GetSetting(AppTitle, "Settings", "gueltigx4F_opt", "")
            Select Case Wtext
                Case "1"
                    opt1.Select()
                Case "2"
                    opt2.Select()
                Case "3"
                    opt3.Select()
                Case Else ' "" and "4"
                    opt4.Select()
            End Select
            opt1.Enabled = True
            opt2.Enabled = True
            opt3.Enabled = True
            opt4.Enabled = True
            TB_DTBis.Visible = False
            cmdMaxGU.Visible = True
            dtBis.Visible = True
        End If

        ' If the saved day count cannot be converted, numDefault stays 0 and is then clamped.
        ' Resume Next continues after the failing line, and the manual option is selected if it is
        ' enabled.
        On Error GoTo errorExit1
        numTage.Left = MinI(260, opt3.Left + opt3.Width + 2)
        ' The current numTage value is the default when nothing is saved. The saved value is
        ' clamped to the control's range, so with Maximum 30 a saved 45 becomes 30.
        numDefault = CType(GetSetting(AppTitle, "Settings", "gueltigx4F_numTage", numTage.Value), Decimal)
        If numDefault > numTage.Maximum Then
            numTage.Value = numTage.Maximum
        ElseIf numDefault < numTage.Minimum Then
            numTage.Value = numTage.Minimum
        Else
            numTage.Value = numDefault
        End If
        On Error GoTo 0

        ToolTip1.SetToolTip(cmdMaxGU, TTText(CType(cmdMaxGU.Tag, String)))
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
        FormLoaded = True
        Exit Sub

errorExit1:
        If opt4.Enabled Then opt4.Select()
        Resume Next
    End Sub
    Private Sub gueltigx4F_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Wtext As String

        ' opt1 is enabled only in the unrestricted mode, so restricted use never overwrites the
        ' saved choice. Saving happens on every close, whether OK or Cancel.
        If opt1.Enabled Then
            If opt1.Checked Then
                Wtext = "1"
            ElseIf opt2.Checked Then
                Wtext = "2"
            ElseIf opt3.Checked Then
                Wtext = "3"
            Else
                Wtext = "4"
            End If
            SaveSetting(AppTitle, "Settings", "gueltigx4F_opt", Wtext)

            SaveSetting(AppTitle, "Settings", "gueltigx4F_numTage", CStr(numTage.Value))
        End If
    End Sub
    Private Sub gueltigx4F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Sets today at 23:50:59, built from the DateToDB() string. If the conversion fails after
    ''' load, the dialog falls back to the manual option and beeps.
    ''' </summary>
    Private Sub opt1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt1.Click
        numTage.Enabled = False
        dtBis.Enabled = False
        cmdMaxGU.Enabled = False
        If FormLoaded = True Then
            On Error GoTo errorExit1
        End If
        dtBis.Value = CType(DateToDB() & " 23:50:59", Date)
        Exit Sub

errorExit1:
        If opt4.Enabled Then opt4.Select()
        BeepZ()
        Resume Exit1
Exit1:
    End Sub

    ''' <summary>
    ''' Same as opt1 but one day later, which gives tomorrow at 23:50:59.
    ''' </summary>
    Private Sub opt2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt2.Click
        numTage.Enabled = False
        dtBis.Enabled = False
        cmdMaxGU.Enabled = False
        If FormLoaded = True Then
            On Error GoTo errorExit1
        End If
        dtBis.Value = CType(DateToDB() & " 23:50:59", Date)
        dtBis.Value = DateAdd(DateInterval.Day, 1, dtBis.Value)
        Exit Sub

errorExit1:
        If opt4.Enabled Then opt4.Select()
        BeepZ()
        Resume Exit1
Exit1:
    End Sub

    ''' <summary>
    ''' Counts today as day one, so numTage 1 gives today and numTage 3 gives the day after
    ''' tomorrow, each at 23:50:59.
    ''' </summary>
    Private Sub opt3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3.Click
        numTage.Enabled = True
        dtBis.Enabled = False
        cmdMaxGU.Enabled = False
        If FormLoaded = True Then
            On Error GoTo errorExit1
        End If
        dtBis.Value = CType(DateToDB() & " 23:50:59", Date)
        dtBis.Value = DateAdd(DateInterval.Day, Convert.ToInt32(numTage.Value) - 1, dtBis.Value)
        Exit Sub

errorExit1:
        If opt4.Enabled Then opt4.Select()
        BeepZ()
        Resume Exit1
Exit1:
    End Sub

    ''' <summary>
    ''' Only the manual option unlocks the picker and cmdMaxGU. It does not change the current
    ''' value.
    ''' </summary>
    Private Sub opt4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt4.Click
        numTage.Enabled = False
        dtBis.Enabled = True
        cmdMaxGU.Enabled = True
    End Sub

    ''' <summary>
    ''' The value read here is discarded.
    ''' </summary>
    Private Sub numTage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles numTage.KeyUp
        Dim X As Decimal = 0

        X = numTage.Value
    End Sub

    ''' <summary>
    ''' Keeps dtBis in line with the day count once loaded, using the same arithmetic as opt3.
    ''' numTage is enabled only after opt3 is clicked. Changes made while Load sets the value are
    ''' ignored because FormLoaded is still False.
    ''' </summary>
    Private Sub numTage_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numTage.ValueChanged
        If FormLoaded = True Then
            On Error GoTo errorExit1

            dtBis.Value = CType(DateToDB() & " 23:50:59", Date)
            dtBis.Value = DateAdd(DateInterval.Day, Convert.ToInt32(numTage.Value) - 1, dtBis.Value)
            Exit Sub

errorExit1:
            opt4.Select()
            BeepZ()
            Resume Exit1
Exit1:
        End If
    End Sub

End Class
