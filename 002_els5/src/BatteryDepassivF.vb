' Provides a dialog for editing four six-byte parameter zones that live side by side as
' 12-character hex groups in one string. LoadForm copies BattDepassivParams4 into the working copy
' BattDepassivParams4x, and LoadParams decodes each zone into two check boxes and two combo boxes.
' On save, SaveParams encodes each zone back into the working copy. Only if the copy then differs
' is it stored to BattDepassivParams4, written with Write_VarConfig under "C6", and journalled.
' MousePointer holds a busy state that blocks closing the form until it is cleared.
Imports cyvilor

Friend Class BatteryDepassivF
    Inherits System.Windows.Forms.Form

    Private Sub btnBack_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnSave_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim i As Integer
        Dim OK As Boolean
        ' The wait cursor (11) also makes FormClosing cancel any close attempt until every exit
        ' path below resets it to 0.
        MousePointer = 11
        i = 0
        ' Runs SaveParams for zones 0 to 3 and stops at the first that returns False. Zones
        ' encoded before that stay in the working copy, and the dialog stays open.
        Do
            OK = SaveParams(i)
            If Not OK Then Exit Do
            i = i + 1
        Loop Until i > 3
        If OK Then
            '++
            If BattDepassivParams4x <> BattDepassivParams4 Then
                ' The stored value is replaced before Write_VarConfig runs, so it already holds
                ' the new string when that write or the journal entry fails.
                BattDepassivParams4 = BattDepassivParams4x
                If Not Write_VarConfig("C6", ELS5_FCT.AddHk(BattDepassivParams4), True) Then MousePointer = 0 : Exit Sub
                If Not DATABASE.Write_Journal("U", LG(84), "", LG(1551), bediener, 0, True) Then MousePointer = 0 : Exit Sub
                MsgBox1(LG(1521) & vbNewLine & LG(1552), MsgBoxStyle.Exclamation, "")
            End If
            '--
            pause(200)
            MousePointer = 0
            DialogResult = System.Windows.Forms.DialogResult.OK
            Exit Sub
        End If
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Binds the four controls of group p (0 to 3) and fills the combo lists. It then decodes that
    ''' zone's hex and sets the controls; any other p returns without touching the form.
    ''' </summary>
    Private Sub LoadParams(ByVal p As Integer)
        Dim The_LblValue As Label
        Dim The_LblCaption As Label
        Dim The_ChkValue As CheckBox
        Dim The_ChkCaption As CheckBox
        Dim The_CbValue As ctrl_cb
        Dim The_CbCaption As ctrl_cb
        Dim i, err As Integer
        Dim b As Byte
        Dim depassivparaZone() As Byte
        Dim depassivparaZone_hk As String

        Select Case p
            Case 0
                The_LblValue = lblHour1
                The_LblCaption = lblWeekday1
                The_ChkValue = chkServiceEvents1
                The_ChkCaption = chkSignaling1
                The_CbValue = cbHour1
                The_CbCaption = cbWeekday1
            Case 1
                The_LblValue = lblHour2
                The_LblCaption = lblWeekday2
                The_ChkValue = chkServiceEvents2
                The_ChkCaption = chkSignaling2
                The_CbValue = cbHour2
                The_CbCaption = cbWeekday2
            Case 2
                The_LblValue = lblHour3
                The_LblCaption = lblWeekday3
                The_ChkValue = chkServiceEvents3
                The_ChkCaption = chkSignaling3
                The_CbValue = cbHour3
                The_CbCaption = cbWeekday3
            Case 3
                The_LblValue = lblHour4
                The_LblCaption = lblWeekday4
                The_ChkValue = chkServiceEvents4
                The_ChkCaption = chkSignaling4
                The_CbValue = cbHour4
                The_CbCaption = cbWeekday4
            Case Else
                Exit Sub
        End Select

        The_ChkValue.Text = Format2(LG(93), LG(1553))
        The_ChkCaption.Text = LG(1365) '>Meldung, >Quit
        The_LblValue.Text = LG(1554) 'Tag/Stunde
        The_LblCaption.Text = LG(1204) ' Wochentag

        With The_CbValue 'Stunde
            .Clear()
            ' Hours offered are 1 to 23, and ItemData holds the hour itself, which the decode loop
            ' below matches.
            For i = 1 To 23
                err = .AddItem(str0(i, 2), -1)
                .ItemData(err) = i
            Next
        End With

        With The_CbCaption 'wTag
            .Clear()
            ' ItemData 0 to 6 is the weekday number that is stored in byte 5.
            err = .AddItem(wTag(0), -1) : .ItemData(err) = 0
            err = .AddItem(wTag(1), -1) : .ItemData(err) = 1
            err = .AddItem(wTag(2), -1) : .ItemData(err) = 2
            err = .AddItem(wTag(3), -1) : .ItemData(err) = 3
            err = .AddItem(wTag(4), -1) : .ItemData(err) = 4
            err = .AddItem(wTag(5), -1) : .ItemData(err) = 5
            err = .AddItem(wTag(6), -1) : .ItemData(err) = 6
        End With

        ReDim depassivparaZone(5)
        ' Zone p starts at character 1 + p*12, so p = 2 reads characters 25 to 36.
        i = 1 + p * 12
        depassivparaZone_hk = Mid$(BattDepassivParams4x, i, 12)
        i = 0
        ' err takes the values 1, 3, 5, 7, 9 and 11, giving two hex characters per byte. For
        ' example, "1101111E0703" decodes to &H11, 1, 17, 30, 7 and 3, which checks both boxes and
        ' selects hour 17 and weekday item 3.
        For err = 1 To 11 Step 2
            depassivparaZone(i) = valHexStrB(Mid$(depassivparaZone_hk, err, 2))
            i = i + 1
        Next

        With The_ChkValue 'Meldung/Quit
            b = depassivparaZone(0)
            ' Bit &H10 drives the first check box and bit &H1 the second, both taken from byte 0.
            .Checked = (b And &H10) = &H10
        End With
        With The_ChkCaption 'ch#-Signalisierung
            .Checked = (b And &H1) = &H1
        End With
        b = depassivparaZone(1) 'res

        With The_CbValue 'Stunde
            b = depassivparaZone(2) ' Std
            ' An hour byte outside 1 to 23 matches no item, so this loop selects nothing.
            ' SaveParams then refuses to save until an hour is picked.
            For err = 0 To .Items.Count - 1
                If .ItemData(err) = b Then
                    .SelectedIndex = err
                    Exit For
                End If
            Next
        End With

        b = depassivparaZone(3) 'Minute
        b = depassivparaZone(4) 'Sek

        With The_CbCaption 'Wochentag
            b = depassivparaZone(5) ' WochenTag
            For err = 0 To .Items.Count - 1
                If .ItemData(err) = b Then
                    .SelectedIndex = err
                    Exit For
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Encodes group p back into its 12 characters of BattDepassivParams4x and returns True. It
    ''' returns False, by falling out with the default value, when p is out of range or a combo box
    ''' has no selection.
    ''' </summary>
    Private Function SaveParams(ByVal p As Integer) As Boolean
        Dim The_ChkValue As CheckBox
        Dim The_ChkCaption As CheckBox
        Dim The_CbValue As ctrl_cb
        Dim The_CbCaption As ctrl_cb
        Dim i As Integer
        Dim b As Byte
        Dim depassivparaZone() As Byte
        Dim depassivparaZone_hk As String

        Select Case p
            Case 0
                The_ChkValue = chkServiceEvents1
                The_ChkCaption = chkSignaling1
                The_CbValue = cbHour1
                The_CbCaption = cbWeekday1
            Case 1
                The_ChkValue = chkServiceEvents2
                The_ChkCaption = chkSignaling2
                The_CbValue = cbHour2
                The_CbCaption = cbWeekday2
            Case 2
                The_ChkValue = chkServiceEvents3
                The_ChkCaption = chkSignaling3
                The_CbValue = cbHour3
                The_CbCaption = cbWeekday3
            Case 3
                The_ChkValue = chkServiceEvents4
                The_ChkCaption = chkSignaling4
                The_CbValue = cbHour4
                The_CbCaption = cbWeekday4
            Case Else
                Exit Function
        End Select

        ReDim depassivparaZone(5)

        b = 0
        If The_ChkValue.Checked Then b = b Or CByte(&H10)
        If The_ChkCaption.Checked Then b = b Or CByte(&H1)
        depassivparaZone(0) = b

        ' Byte 1 is always written as 1, and bytes 3 and 4 are fixed at 30 and 7, whatever was
        ' loaded for them.
        depassivparaZone(1) = 1
        With The_CbValue
            ' The empty combo box gets the focus and a beep so the user sees which field blocks
            ' saving.
            If .SelectedIndex = -1 Then .Focus() : BeepZ() : Exit Function
            ' The mask keeps only the low eight bits, so CByte cannot overflow.
            b = CByte(.ItemData(.SelectedIndex) And 255)
            depassivparaZone(2) = b
        End With

        depassivparaZone(3) = 30
        depassivparaZone(4) = 7

        With The_CbCaption
            If .SelectedIndex = -1 Then .Focus() : BeepZ() : Exit Function
            b = CByte(.ItemData(.SelectedIndex) And 255)
            depassivparaZone(5) = b
        End With

        depassivparaZone_hk = ""
        For i = 0 To 5
            depassivparaZone_hk = depassivparaZone_hk & hex0(depassivparaZone(i), 2)
        Next

        i = 1 + p * 12
        ' The Mid$ statement overwrites in place and never lengthens the string. The working copy
        ' must already hold 48 characters for zone 3 to be stored in full.
        Mid$(BattDepassivParams4x, i, 12) = depassivparaZone_hk
        Return True
    End Function

    ''' <summary>
    ''' The FormLoaded guard makes repeated calls do nothing. The working copy is reset from the
    ''' stored value here, so unsaved edits from an earlier session are discarded.
    ''' </summary>
    Public Sub LoadForm()
        If FormLoaded Then Exit Sub
        FormLoaded = True
        LoadFormSettings(Me)
        Text = ELS5_INFO & LG(84) & " (3)"
        lblTitle.Text = LG(1551)
        frm1.Text = " #1 "
        frm2.Text = " #2 "
        frm3.Text = " #3 "
        frm4.Text = " #4 "
        BattDepassivParams4x = BattDepassivParams4
        For i As Integer = 0 To 3
            LoadParams(i)
        Next
        btnBack.Text = LG(103)
        btnSave.Text = LG(92)
    End Sub

    Private Sub serviceF_Shown(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        btnBack.Focus()
    End Sub

    Private Sub serviceF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub

    ''' <summary>
    ''' A nonzero MousePointer means a save is in progress, so the close is refused and form
    ''' settings are not saved.
    ''' </summary>
    Private Sub serviceF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If MousePointer <> 0 Then e.Cancel = True : Exit Sub
        SaveFormSettings(Me)
    End Sub

    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Only the values 0 (default), 11 (wait) and 13 (app starting) are accepted; anything else
    ''' raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FrmMousePtr
        End Get
        Set(ByVal value As Integer)
            FrmMousePtr = value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
            Try
                ' Copies the form cursor to each direct child control. Any exception from this
                ' loop is ignored.
                For Each ctl As Control In Me.Controls
                    ctl.Cursor = Me.Cursor
                Next
            Catch
            End Try
            pause(20)
        End Set
    End Property

    Private FormLoaded As Boolean
    Private BattDepassivParams4x As String

    Private Sub serviceF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets LoadForm run in full again if it is called after disposal.
        FormLoaded = False
    End Sub
End Class
