' A dialog of checkboxes in a control array, with captions built from localized strings and device
' counts, and OK and Cancel buttons. Load sets the fixed captions, and SelectProgOptions sets
' boxes 0–2 from the device counts. On Shown, the form records the state of boxes 0–4. Boxes 5 and
' 6 can then clear and disable their dependent boxes and later restore them from that record. The
' result is reported through Tag and DialogResult, and UnloadMode tells FormClosing how the form
' is closing.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class progselF
    Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' The state of boxes 0–4 as they were when the form was shown; a master box restores its
    ''' dependents from this record.
    ''' </summary>
    Private chkValue(4) As System.Windows.Forms.CheckState
	Private chkEnabled(4) As Boolean
	
    ''' <summary>
    ''' FormClosing reads this; only ulUser, meaning a close by neither button nor Unload, is turned
    ''' into a cancel.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormLoaded As Boolean
	''' <summary>
	''' Acts only once the form has loaded; it sets ulUnload so that FormClosing leaves Tag
	''' unchanged.
	''' </summary>
	Public Sub Unload()
		If FormLoaded Then
			System.Array.Clear(chkValue, 0, chkValue.Length)
			System.Array.Clear(chkEnabled, 0, chkEnabled.Length)
			Me.HelpContextID = 0
			UnloadMode = UnloadModeEnum.ulUnload
			Me.Close()
		End If
	End Sub

	Public Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property

	Sub SelectProgOptions(ByVal OtherDeviceCnt As Integer, ByVal STG_MFS_Cnt As Integer, ByVal STG_OEM_Cnt As Integer, ByVal STG_BUT_Cnt As Integer, ByVal ZYL_PRO_Cnt As Integer, ByVal DisplayFerien As Boolean)
        Dim TempString As String

        ' Other devices exclude MFS/OEM controllers, and OEM excludes BUT.
        Debug.Assert(OtherDeviceCnt = 0 OrElse STG_MFS_Cnt + STG_OEM_Cnt = 0)
        Debug.Assert(STG_OEM_Cnt = 0 OrElse STG_BUT_Cnt = 0)

        ' Picks the second half of box 1's caption; with every count zero it falls through to a
        ' row of dots.
        If (OtherDeviceCnt > 0) Then
            TempString = LG(84)
            If (STG_MFS_Cnt > 0) Then TempString = Format2(TempString, LG(212))
        ElseIf (STG_MFS_Cnt + STG_OEM_Cnt > 0) Then
            TempString = LG(212)
        ElseIf (STG_BUT_Cnt > 0) Then
            TempString = LG(84)
        Else
            TempString = ".........."
        End If

        ' Any OEM, BUT or cylinder count forces the longer caption, e.g. ZYL_PRO_Cnt=1 with
        ' DisplayFerien False gives box 2 both texts.
        If (Not DisplayFerien) AndAlso (STG_OEM_Cnt + STG_BUT_Cnt + ZYL_PRO_Cnt > 0) Then DisplayFerien = True

        If (DisplayFerien) Then
            Me.chkSelect(2).Text = LG(335) & "/" & LG(1224)
        Else
            Me.chkSelect(2).Text = LG(335)
        End If

        Me.chkSelect(0).Text = LG(381)
        Me.chkSelect(1).Text = LG(334) & "/" & TempString

    End Sub


    ''' <summary>
    ''' Box 5 governs boxes 3–4 and box 6 governs 0–2. Rechecking restores the record from Shown, so
    ''' edits made to dependents since then are lost.
    ''' </summary>
    Private Sub chkSelect_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelect.CheckStateChanged
        Dim Index As Short = chkSelect.GetIndex(sender)
        Dim NewValue As CheckState = chkSelect(Index).CheckState
        Dim q As Short

        Select Case Index
            Case 5
                If (NewValue = CheckState.Unchecked) Then
                    For q = 3 To 4
                        Me.chkSelect(q).CheckState = Windows.Forms.CheckState.Unchecked
                        Me.chkSelect(q).Enabled = False
                    Next q
                Else
                    For q = 3 To 4
                        Me.chkSelect(q).CheckState = chkValue(q)
                        Me.chkSelect(q).Enabled = chkEnabled(q)
                    Next q
                End If
            Case 6
                If (NewValue = CheckState.Unchecked) Then
                    For q = 0 To 2
                        Me.chkSelect(q).CheckState = Windows.Forms.CheckState.Unchecked
                        Me.chkSelect(q).Enabled = False
                    Next q
                Else
                    For q = 0 To 2
                        Me.chkSelect(q).CheckState = chkValue(q)
                        Me.chkSelect(q).Enabled = chkEnabled(q)
                    Next q
                End If
        End Select

    End Sub

    ''' <summary>
    ''' On a modal form, setting DialogResult also closes it; UnloadMode is set first so FormClosing
    ''' keeps "cancel".
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Sets ulOk before the close so that FormClosing does not overwrite Tag with "cancel".
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.Tag = "ok"
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub progselF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim q As Short

        ' If box 5 was checked, forcing it off runs the change handler, which clears and disables
        ' boxes 3–4 before the record below is taken.
        If (directconnectF_active AndAlso xdevice(1).DeviceTyp2.Value = "2D") Then
            Me.chkSelect(5).CheckState = Windows.Forms.CheckState.Unchecked
            Me.chkSelect(5).Enabled = False
        End If

        For q = 0 To 4
            chkValue(q) = Me.chkSelect(q).CheckState
            chkEnabled(q) = Me.chkSelect(q).Enabled
        Next q

        ' From here on, closing the window counts as a user close.
        UnloadMode = UnloadModeEnum.ulUser


    End Sub

    Private Sub progselF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Disposed clears FormLoaded, so the setup runs once per form instance.
        If (FormLoaded) Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        Me.CenterToParent()

        Me.pic1.Image = My.Forms.els5F.imgLargeIcons.Images.Item(29)

        Me.chkSelect(6).Text = RemoveShortCut(LG(34))
        Me.chkSelect(5).Text = Format2(LG(1008), LG(380))
        Me.chkSelect(3).Text = LG(336)
        Me.chkSelect(4).Text = LG(337)

        Me.cmdOk.Text = LG(9)
        Me.cmdEsc.Text = LG(10)

        Me.HelpContextID = 0

    End Sub
    
    Private Sub progselF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Button clicks and Unload change UnloadMode first, so only other closes land here.
        If (UnloadMode = UnloadModeEnum.ulUser) Then Me.Tag = "cancel"
    End Sub

    Private Sub progselF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
