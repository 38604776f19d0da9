' Sets up, checks and tears down the dialog for editing one user. InitializeForm fills the array
' ar with eight fields, either read from xview in update mode or copied from xxuser in insert
' mode. It then sets the text boxes, the mandant checklist, the rights toolbars and the checkboxes
' from ar. It also locks controls according to the caller's ZUGRIFFSRECHT and the edited user's
' DBA or mandant-0 status. Get_Mandanten_lv must fill lvMndtZuo before InitializeForm checks its
' rows, and Set_Buttons, Set_DeviceCheck and Set_OtherCheck only work while ar holds the rights
' string in ar(4). ReleaseForm puts every control back to a neutral state and drops ar so the form
' can be shown again, while the xx5 routines keep the user's mandant list in
' quadalin.User_OtherData in step with the checklist.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing

Imports cyviLor
Imports cyviLor.TVLV_FCT
Imports cyviLor.ctrl_lv
Imports cyviLor.ctrl_tv
Imports Microsoft.VisualBasic.Compatibility
Imports skWcomm5.skE_STRUKTUR
Imports skWcomm5.CONSTS
Imports skWcomm5.ENUMS
Imports skWcomm5.DB_STRUKTUR
Imports skWcomm5.skGlobals
Imports skWcomm5.skMemory
Imports skWcomm5.skUtil
Imports skWcomm5.skE_Sort
Imports skWcomm5.skMemoryS
Imports skWcomm5.skString
Imports skWcomm5.skFileSys
Imports skWcomm5.skDialog
Imports skWcomm5.skVariant

Partial Friend Class userF
    Inherits System.Windows.Forms.Form

    Public WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Holds one checkable row per mandant taken from cbMandant, with the mandant number in Tag;
    ''' its checked rows make up the list stored in xx5.
    ''' </summary>
    Public WithEvents lvMndtZuo As cyviLor.ctrl_lv

    ''' <summary>
    ''' Arms UnloadTimer for 40 ms and marks UnloadMode as ulUnload, which is distinct from the
    ''' ulCancel that cmdEsc_Click sets.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Empties the mandant list and combo before closing, and sets UnloadMode first so closing is
    ''' treated as an unload.
    ''' </summary>
    Public Sub Unload()
        lvMndtZuo.Clear(True)
        cbMandant.Items.Clear()
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    '#########################################################################

    Public WriteOnly Property PasswordChangeRequired() As Boolean
        Set(ByVal Value As Boolean)
            ' Read by InitializeForm to hide everything except the password fields; ReleaseForm
            ' resets it to False, so it must be set again before each showing.
            _PasswordChangeRequired = Value
        End Set
    End Property


#Region "Form Control"
    '===========================================================================


    '===================================================================================================================
    Private Property MousePointer() As Integer
        Set(ByVal Value As Integer)
            ' Maps the VB6 cursor codes 0, 11 and 13 to WinForms cursors; any other code raises
            ' runtime error 5.
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default '0 – Standardzeiger
                Case 11
                    Me.Cursor = Cursors.WaitCursor '11 – Sanduhr (Warten)
                Case 13
                    Me.Cursor = Cursors.AppStarting '13 – UpArrowCursor (Funkzeiger)
                Case Else
                    Err.Raise(5)
            End Select
        End Set
        Get
            ' cmdEsc_Click reads this value; 11 means InitializeForm is still running.
            Return FormMousePtr
        End Get
    End Property

#End Region

    '##################################################################################################################

    Private Sub Get_Mandanten_lv()
        ' Rebuilds the list with one Name column and one row per combo entry from index 1 on,
        ' copying ItemData into Tag; a combo with 4 entries gives 3 rows.
        Dim i As Integer
        With lvMndtZuo
            .Clear(True)
            .Columns.Add(LG(441)) 'Name
            .FitColumnWidth0(0, 120)
            ' Entry 0 is left out, so the list has ListCount - 1 rows, which Get_MandantSelect
            ' relies on when it compares counts.
            For i = 1 To cbMandant.ListCount - 1 '0 auslassen
                .Items.Add(cbMandant.List(i)).Tag = cbMandant.ItemData(i)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no restriction, or the Tags of the checked rows joined
    ''' through AddByComma1, the same list InitializeForm later splits on commas.
    ''' </summary>
    Private Function Get_MandantSelect(ByVal FullAccess As Boolean) As String
        Dim i As Integer

        Get_MandantSelect = ""
        If FullAccess Then
            Get_MandantSelect = ""
        Else
            ' Every row checked counts as no restriction, so it is stored as empty rather than as
            ' a full list; e.g. 3 of 3 rows checked gives "".
            If lvMndtZuo.CheckCount = cbMandant.ListCount - 1 Then
                Get_MandantSelect = ""
            Else
                For i = 0 To lvMndtZuo.CheckedItems.Count - 1
                    Get_MandantSelect = AddByComma1(Get_MandantSelect, CStr(lvMndtZuo.CheckedItems(i).Tag))
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Removes the User_OtherData row for the user name in ar(2), so ar must still be loaded, which
    ''' means before ReleaseForm runs.
    ''' </summary>
    Private Sub Delete_UserOtherData_xx5()
        Dim usr As String
        Dim xx5 As String
        Dim Tb As String
        Dim SqlS As String
        Dim DeleteOk As Boolean
        Dim FetchError As Boolean

        If MANDANTEN_VERSION Then
            usr = ar(2)
            xx5 = ""
            ' Deletes when the select found a row, or when it failed without a fetch error and
            ' LastFetchError is not 100, the SQL no-data code; a plain no-row result skips the
            ' delete.
            If SelectUserOtherData_xx5(usr, xx5, FetchError) OrElse (Not FetchError AndAlso LastFetchError <> 100) Then
                Tb = "quadalin.User_OtherData"
                SqlS = using2S("delete from # where user_name=#", Tb, AddHk(usr))
                SQL_ExecDeleteStatement(Tb, "", "", SqlS, 100, DeleteOk, "", -1, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the current checklist selection for the name in txtEdit(1): inserts a row when none
    ''' exists, otherwise updates xx5 only if the value differs; a fetch error jumps to Schluss and
    ''' writes nothing.
    ''' </summary>
    Private Sub Write_UserOtherData_xx5(ByVal FullAccess As Boolean)
        Dim usr As String
        Dim xx5 As String
        Dim xx5Select As String
        Dim Tb As String
        Dim SqlS As String
        Dim WriteCmd As String
        Dim InsteadOf As Boolean
        Dim FetchError As Boolean
        Dim EOF_BOF As Boolean
        If MANDANTEN_VERSION Then
            usr = txtEdit(1).Text
            xx5 = ""
            xx5Select = ""
            If Not SelectUserOtherData_xx5(usr, xx5, FetchError) Then
                If FetchError Then GoTo Schluss
                ' InsteadOf becomes True only on the no-row code 100; when the select succeeds it
                ' stays False and the update branch is taken.
                InsteadOf = LastFetchError = 100
            End If
            Tb = "quadalin.User_OtherData"
            xx5Select = Get_MandantSelect(FullAccess)
            If InsteadOf Then
                ' No column list is given, so the value order (name, empty string, 0, two nulls,
                ' hex-encoded list) must match the table's column order.
                WriteCmd = AddHk(usr) & ",'',0,null,null," & AddHk(SqlInSelectToHex(xx5Select))
                SqlS = using2S("insert into # values (#)", Tb, WriteCmd)
                SQL_ExecInsertStatement(Tb, "", "", SqlS, 0, EOF_BOF, "", -1, True)
            ElseIf xx5Select <> xx5 Then
                ' Only xx5 is changed; the other columns of the existing row keep their values.
                WriteCmd = "xx5=" & AddHk(SqlInSelectToHex(xx5Select))
                SqlS = using2S("update # set # ", Tb, WriteCmd)
                SqlS = SqlS & "where user_name=" & AddHk(usr)
                SQL_ExecUpdateStatement(Tb, "", "", SqlS, 0, EOF_BOF, "", -1, True)

            End If

        End If
Schluss:
    End Sub

    ''' <summary>
    ''' Same insert-or-update flow as Write_UserOtherData_xx5, but it writes MandantSelectX, the
    ''' list InitializeForm loaded when the form opened, instead of the current checks.
    ''' </summary>
    Private Sub Write_UserOldOtherData_xx5()
        Dim usr As String
        Dim xx5 As String
        Dim xx5Select As String
        Dim Tb As String
        Dim SqlS As String
        Dim WriteCmd As String
        Dim InsteadOf As Boolean
        Dim FetchError As Boolean
        Dim EOF_BOF As Boolean
        If MANDANTEN_VERSION Then
            usr = txtEdit(1).Text
            xx5 = ""
            xx5Select = ""
            If Not SelectUserOtherData_xx5(usr, xx5, FetchError) Then
                If FetchError Then GoTo Schluss
                InsteadOf = LastFetchError = 100
            End If
            Tb = "quadalin.User_OtherData"
            xx5Select = MandantSelectX
            If InsteadOf Then
                WriteCmd = AddHk(usr) & ",'',0,null,null," & AddHk(SqlInSelectToHex(xx5Select))
                SqlS = using2S("insert into # values (#)", Tb, WriteCmd)
                SQL_ExecInsertStatement(Tb, "", "", SqlS, 0, EOF_BOF, "", -1, True)
            ElseIf xx5Select <> xx5 Then
                WriteCmd = "xx5=" & AddHk(SqlInSelectToHex(xx5Select))
                SqlS = using2S("update # set # ", Tb, WriteCmd)
                SqlS = SqlS & "where user_name=" & AddHk(usr)
                SQL_ExecUpdateStatement(Tb, "", "", SqlS, 0, EOF_BOF, "", -1, True)

            End If

        End If
Schluss:
    End Sub

    '#############################################################################################################################

    Private Sub InitializeForm()

        ' Index 0 shows the user number, 1 the name and 2 the description; indices 3 and 4 get
        ' placeholders and a Tag naming the mode.
        Dim tb As VB6.TextBoxArray = txtEdit

        Dim db(,) As String
        Dim Field As String
        Dim where As String
        Dim group As String
        Dim anz_rec As Integer
        Dim anz_fld As Integer
        Dim ct As Integer
        Dim cm As Integer
        Dim Rec As Integer = Nothing
        Dim EOF_BOF As Boolean
        Dim xf As Short
        Dim ok As Boolean

        Dim FullAccess As Boolean

        ' Besides the wait cursor, value 11 makes cmdEsc_Click beep instead of closing while setup
        ' runs.
        MousePointer = 11 '11 – Sanduhr (Warten)
        Me.Refresh()

        If CStr(Me.Tag) = "update" Then
            cbMandant.Visible = IDE_ACTIVE
            cbMandant.Left = 280
            lvMndtZuo.Visible = True
            tb(0).Text = CStr(xxuser.UserNr)

            ' One record of eight fields is requested; db is dimensioned from index 0, and fields
            ' are read from db(1, 1..8).
            anz_rec = 1
            anz_fld = 8
            ReDim db(anz_rec, anz_fld)
            Field = "*"
            where = using1S("where UserNr=#", tb(0).Text)
            group = ""
            ' A failed read aborts the dialog silently, and a read with Rec = 0 shows a message
            ' first; both restore the cursor before leaving.
            If ReadXRowsXFields(xview, Field, where, group, anz_fld, anz_rec,
                                db, 100, Rec, EOF_BOF, 0, 0) = False Then
                db = Nothing
                MousePointer = 0
                DialogResult = Windows.Forms.DialogResult.Abort
                Exit Sub
            ElseIf Rec = 0 Then
                MousePointer = 0
                MsgBoxDbg(xview & "." & using1S(LG(402), tb(0).Text),
                     MsgBoxStyle.Exclamation, "")
                DialogResult = Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            ' ar is used from index 1: ar(2) name, ar(3) description, ar(4) rights string, ar(5)
            ' change date, ar(6) the line shown under it, ar(7) mandant number.
            ReDim ar(8)

            For xf = 1 To 8
                ar(xf) = db(1, xf)
            Next xf
            db = Nothing

            ' Six "%" characters fill tb(3) and tb(4), and their Tag records update mode.
            tb(3).Text = StringS("%", 6)
            tb(4).Text = StringS("%", 6)
            tb(3).Tag = "update"
            tb(4).Tag = "update"
            lblAction.Text = using1S(LG(403), ar(2))
            lblLastChanged.Text = DateTimeDbToGr(ar(5)) & vbCrLf & ar(6)
            UserMandant = valI(ar(7))
            ' Selects the combo entry whose ItemData equals UserMandant; if none matches,
            ' SelectedIndex stays as it was.
            If ShowMandant Then
                With cbMandant
                    For cm = 0 To .Items.Count - 1
                        'On 1.2.2006 Combo.Itemdata wieder auf 0 based index changed
                        If VB6.GetItemData(cbMandant, cm) = UserMandant Then
                            .SelectedIndex = cm
                            Exit For
                        End If
                    Next
                End With
            End If

        Else
            ' In insert mode the combo takes the list's place, the mandant comes from the current
            ' mandant, and ar is built from the xxuser template with fields 5, 6 and 8 empty.
            cbMandant.Visible = True
            cbMandant.Left = lvMndtZuo.Left
            lvMndtZuo.Visible = False
            UserMandant = mandant.MandantNr
            TabX.SelectedTab = _TabX_TabSystem
            ReDim ar(8)
            With xxuser
                ar(1) = CStr(.UserNr)
                ar(2) = Trim(.Username.Value)
                ar(3) = Trim(.UserDesc.Value)
                ar(4) = .UserAccess.Value
                ar(5) = ""
                ar(6) = ""
                ar(7) = CStr(UserMandant)
                ar(8) = ""
            End With

            lblAction.Text = LG(404)
            lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)

            tb(0).Text = ar(1)
            tb(3).Tag = "insert"
            tb(4).Tag = "insert"

        End If

        tb(1).Text = ar(2)
        ' EditedUserIsMndt0 compares the text of ar(7) with "0".
        EditedUserIsDBA = USER1.Get_User_DBAauth(ar(2), True)
        EditedUserIsMndt0 = (ar(7) = "0")

        ' Whatever list is loaded below stays in MandantSelectX for Write_UserOldOtherData_xx5.
        MandantSelectX = ""

        ' All rows are cleared first. Mandant below 1 with a DBA user checks every row; without
        ' DBA it checks the stored xx5 list, or every row when the select returns False. Mandant 1
        ' or above checks only that mandant.
        If MANDANTEN_VERSION Then

            For ct = 0 To lvMndtZuo.Count - 1
                lvMndtZuo.Items(ct).Checked = False
                lvMndtZuo.Items(ct).Selected = False
            Next ct

            If UserMandant < 1 Then
                If EditedUserIsDBA Then
                    For ct = 0 To lvMndtZuo.Count - 1
                        lvMndtZuo.Items(ct).Checked = True
                    Next ct
                Else
                    MandantSelectX = ""
                    ok = SelectUserOtherData_xx5(ar(2), MandantSelectX, FullAccess)
                    If ok Then
                        ' Each entry is matched to a row by comparing text with its Tag; for "3,7"
                        ' the row tagged 3 is checked, centred and focused because it is the first
                        ' check, then row 7 is checked.
                        Dim arse() As String = Split(MandantSelectX, ",")
                        If arse.Length > 0 Then
                            For cm = 0 To arse.Length - 1
                                For ct = 0 To lvMndtZuo.Count - 1
                                    If arse(cm) = CStr(lvMndtZuo.Items(ct).Tag) Then
                                        lvMndtZuo.Items(ct).Checked = True
                                        If lvMndtZuo.CheckCount = 1 Then
                                            CenterListItemIndex(lvMndtZuo, ct, False)
                                            lvMndtZuo.Items(ct).Focused = True
                                        End If
                                        Exit For
                                    End If
                                Next ct
                            Next cm
                        End If
                    Else
                        For ct = 0 To lvMndtZuo.Count - 1
                            lvMndtZuo.Items(ct).Checked = True
                        Next ct
                    End If
                End If
            Else
                ' MandantSelectX becomes the single number, e.g. "5", and only the row tagged 5 is
                ' checked and centred.
                MandantSelectX = CStr(UserMandant)
                For ct = 0 To lvMndtZuo.Count - 1
                    If UserMandant = CInt(lvMndtZuo.Items(ct).Tag) Then
                        lvMndtZuo.Items(ct).Checked = True
                        CenterListItemIndex(lvMndtZuo, ct, False)
                        lvMndtZuo.Items(ct).Focused = True
                        Exit For
                    End If
                Next ct
            End If
        End If

        tb(2).Text = ar(3)

        ' The rights tab opens only if the caller's ZGR_BEDIENER right has the update bit in
        ' update mode, or the insert bit in insert mode.
        If CStr(Me.Tag) = "update" Then
            TabX.Enabled = ((ZUGRIFFSRECHT(ZGR_BEDIENER) And ACCESS_UPDATE) > 0)
        Else
            TabX.Enabled = ((ZUGRIFFSRECHT(ZGR_BEDIENER) And ACCESS_INSERT) > 0)
        End If

        ' When the caller edits their own user, the name box and the rights tab are locked.
        UserIsEditedUser = (bediener = ar(2))

        If UserIsEditedUser Then
            tb(1).Enabled = False
            ' Locked boxes get this fixed back colour; ReleaseForm restores &HF0FFFF.
            tb(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            TabX.SelectedTab = _TabX_TabSystem
            TabX.Enabled = False
        End If

        ' A caller who is not DBA may not edit a DBA or mandant-0 user: fields 1 to 4, the tab,
        ' set-all and OK are all disabled.
        If TabX.Enabled Then
            If EditedUserIsDBA OrElse EditedUserIsMndt0 Then
                If Not UserIsDBA Then
                    For xf = 1 To 4
                        tb(xf).Enabled = False
                        tb(xf).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                    Next xf
                    TabX.SelectedTab = _TabX_TabSystem
                    TabX.Enabled = False
                    cmdSetAll.Enabled = False
                    cmdOk.Enabled = False
                End If
            End If
        Else
            ' With the tab disabled and the caller's right below 2, a caller editing themselves
            ' loses boxes 1 and 2, and anyone else loses boxes 1 to 4 and OK; a right of 2 or more
            ' locks none.
            If ZUGRIFFSRECHT(ZGR_BEDIENER) < 2 Then
                If UserIsEditedUser Then
                    xf = 2 'zugriffsrecht
                Else
                    xf = 4 'think I have no access to users to myself
                    cmdOk.Enabled = False
                End If
            Else
                xf = 0
            End If

            If xf > 0 Then
                ' The bound is evaluated once before xf is reused as the counter, so with xf = 2
                ' the loop locks tb(1) and tb(2).
                For xf = 1 To xf
                    tb(xf).Enabled = False
                    tb(xf).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                Next xf
                cmdSetAll.Enabled = False
            End If

        End If

        ' These loops read ar(4), so they must come after ar is filled.
        For cm = 0 To 9
            Set_Buttons(cm)
        Next cm

        For xf = 0 To 6
            Set_DeviceCheck(xf)
        Next xf

        For xf = 0 To 1
            Set_OtherCheck(xf) '0 = gesperrt , 1 = aktiviert
        Next xf

        ' In password-change mode the description box, set-all, the rights tab and the enforce
        ' link are all hidden or disabled.
        If _PasswordChangeRequired Then
            txtEdit(2).Enabled = False
            cmdSetAll.Visible = False
            TabX.Visible = False
            llEnforcePwd.Visible = False
        Else
            ' The enforce link appears only in update mode; for a caller who is not DBA, it also
            ' requires that the edited user is not DBA.
            ok = (CStr(Me.Tag) = "update")
            If ok Then If Not UserIsDBA Then ok = Not EditedUserIsDBA
            llEnforcePwd.Visible = ok
        End If

        MousePointer = 0 '0 – Standardzeiger

        ' In update mode the name is read-only and grey and focus goes to the description; in
        ' insert mode the name is editable and focused.
        If CStr(Me.Tag) = "update" Then
            txtEdit(1).ReadOnly = True 'User Name
            txtEdit(1).ForeColor = Color.Gray
            xSetFocus(txtEdit(2), False)
        Else
            txtEdit(1).ReadOnly = False
            txtEdit(1).ForeColor = SystemColors.ControlText
            xSetFocus(txtEdit(1), False)
        End If

        ' Set last, after the combo selection made above; ReleaseForm clears it first.
        cbMandantClickOk = MANDANTEN_VERSION
    End Sub

    '============================================================================================================================

    Private Sub ReleaseForm()

        ' Errors during reset are skipped unless DO_DEBUGMODE is on.
        If Not DO_DEBUGMODE Then On Error Resume Next

        cbMandantClickOk = False
        lblAction.Text = ""
        lblLastChanged.Text = ""
        Dim tb As VB6.TextBoxArray = txtEdit
        Dim cb As VB6.CheckBoxArray = chkDevice
        Dim co As VB6.CheckBoxArray = chkOther
        Dim xf As Short
        Dim tbx As ToolStrip

        For xf = 0 To 4
            txtEdit(xf).Text = ""
        Next xf

        ' Every lock path in InitializeForm disables tb(1), so its state shows whether boxes 1 to
        ' 4 need re-enabling.
        If Not tb(1).Enabled Then
            For xf = 1 To 4
                tb(xf).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                tb(xf).Enabled = True
            Next xf
        End If

        ' Items 0, 2, 3 and 4 of each of the ten toolbars are re-enabled, unchecked and set to
        ' image 0; item 1 is not touched.
        For xf = 0 To 9
            Select Case xf
                Case 1
                    tbx = tb1
                Case 2
                    tbx = tb2
                Case 3
                    tbx = tb3
                Case 4
                    tbx = tb4
                Case 5
                    tbx = tb5
                Case 6
                    tbx = tb6
                Case 7
                    tbx = tb7
                Case 8
                    tbx = tb8
                Case 9
                    tbx = tb9
                Case Else
                    tbx = tb0
            End Select

            tbx.Items(0).Enabled = True
            tbx.Items(2).Enabled = True
            tbx.Items(3).Enabled = True
            tbx.Items(4).Enabled = True
            DirectCast(tbx.Items(0), ToolStripButton).Checked = False
            DirectCast(tbx.Items(2), ToolStripButton).Checked = False
            DirectCast(tbx.Items(3), ToolStripButton).Checked = False
            DirectCast(tbx.Items(4), ToolStripButton).Checked = False
            tbx.Items(0).ImageIndex = 0
            tbx.Items(2).ImageIndex = 0
            tbx.Items(3).ImageIndex = 0
            tbx.Items(4).ImageIndex = 0
        Next xf

        For xf = 0 To 6
            cb(xf).Enabled = True
            cb(xf).CheckState = CheckState.Unchecked
        Next xf

        For xf = 0 To 1
            co(xf).Enabled = True
            co(xf).CheckState = CheckState.Unchecked
        Next xf

        cbMandant.SelectedIndex = -1

        cmdSetAll.Enabled = True
        cmdOk.Enabled = True

        ' ar is released here, so the Set_ routines must not run again until InitializeForm
        ' refills it.
        ReDim Preserve ar(0)
        ar = Nothing
        llEnforcePwd.Visible = False
        ' Undoes the password-change hiding and clears the flag, so the next showing starts in
        ' normal mode.
        If _PasswordChangeRequired Then
            txtEdit(2).Enabled = True
            cmdSetAll.Visible = True
            TabX.Visible = True
            _PasswordChangeRequired = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True at once when USE_FBSQL is off and the runtime engine is in use or the edited
    ''' user is DBA. Otherwise it grants access per toolbar and checkbox and returns False at the
    ''' first grant that fails.
    ''' </summary>
    Private Function Grant_Access() As Boolean
        Dim mt As Short
        Dim tb As VB6.TextBoxArray = txtEdit
        Dim fullAccess As Boolean

        If Not USE_FBSQL AndAlso (IsRuntimeEngine Or EditedUserIsDBA) Then
            Grant_Access = True
        Else
            ' Any of tb2's items 2 to 4 being checked turns on fullAccess for every grant that
            ' follows.
            For mt = 2 To 4
                If DirectCast(tb2.Items(mt), ToolStripButton).Checked Then
                    fullAccess = True
                    Exit For
                End If
            Next mt

            For mt = 0 To 9
                If Not Grant_Tb_Access(lblAction, tb(1).Text, fullAccess, mt, EditedUserIsDBA) Then Exit Function
                ' DoEvents between grants lets the form repaint, for example lblAction, which each
                ' grant call receives.
                System.Windows.Forms.Application.DoEvents()
            Next mt

            For mt = 0 To 6
                If Not Grant_Chk_Access(lblAction, tb(1).Text, fullAccess, Me.chkDevice.Item(mt), EditedUserIsDBA) Then Exit Function
                System.Windows.Forms.Application.DoEvents()
            Next mt

            For mt = 0 To 1
                If Not Grant_Chk_Access(lblAction, tb(1).Text, fullAccess, Me.chkOther.Item(mt), EditedUserIsDBA) Then Exit Function
                System.Windows.Forms.Application.DoEvents()
            Next mt

            Grant_Access = True
        End If

    End Function

    ''' <summary>
    ''' Chooses a toolbar by index, with any other index falling back to tb0; the toolbar's Tag
    ''' gives wz, the position in both ZUGRIFFSRECHT and the rights string ar(4).
    ''' </summary>
    Private Sub Set_Buttons(ByVal tbIndex As Integer)
        Dim wz As Integer
        Dim nz As Integer
        Dim ToolBar As ToolStrip
        Dim dd As Boolean

        Select Case tbIndex
            Case 1
                ToolBar = tb1
            Case 2
                ToolBar = tb2
            Case 3
                ToolBar = tb3
            Case 4
                ToolBar = tb4
            Case 5
                ToolBar = tb5
            Case 6
                ToolBar = tb6
            Case 7
                ToolBar = tb7
            Case 8
                ToolBar = tb8
            Case 9
                ToolBar = tb9
            Case Else
                ToolBar = tb0
        End Select

        wz = valI(ToolBar.Tag)

        ' Items 2, 3 and 4 follow the caller's read, update and delete bits, and disabled ones
        ' show image 5; New is enabled if any of them is, otherwise by bit 1.
        If TabX.Enabled Then
            ToolBar.Items(2).Enabled = ((ZUGRIFFSRECHT(wz) And 2) > 0) 'Lesen
            ToolBar.Items(3).Enabled = ((ZUGRIFFSRECHT(wz) And ACCESS_UPDATE) > 0) 'Ändern
            ToolBar.Items(4).Enabled = ((ZUGRIFFSRECHT(wz) And ACCESS_DELETE) > 0) 'Löschen
            If Not ToolBar.Items(2).Enabled Then ToolBar.Items(2).ImageIndex = 5 'read
            If Not ToolBar.Items(3).Enabled Then ToolBar.Items(3).ImageIndex = 5 'change
            If Not ToolBar.Items(4).Enabled Then ToolBar.Items(4).ImageIndex = 5 'delete

            If ToolBar.Items(2).Enabled Or ToolBar.Items(3).Enabled Or ToolBar.Items(4).Enabled Then
                ToolBar.Items(0).Enabled = True
            Else
                ToolBar.Items(0).Enabled = ((ZUGRIFFSRECHT(wz) And 1) > 0) '1 = Neu
                If Not ToolBar.Items(0).Enabled Then ToolBar.Items(0).ImageIndex = 5 'New
            End If
        End If

        ' nz is the character code minus 64; "G" (71) gives 7, bits 1, 2 and 4, so New, Read and
        ' Change are checked. A string shorter than wz makes Mid$ return "" and Asc raises an
        ' error.
        nz = Asc(Mid$(ar(4), wz, 1)) - 64

        ' And binds tighter than Or here: New is checked when in insert mode with New enabled, or
        ' when bit 1 is set.
        If CStr(Me.Tag) = "insert" And ToolBar.Items(0).Enabled Or (nz And 1) > 0 Then
            DirectCast(ToolBar.Items(0), ToolStripButton).Checked = True 'Neu
            ToolBar.Items(0).ImageIndex = 1
        End If

        If (nz And 2) > 0 Then
            DirectCast(ToolBar.Items(2), ToolStripButton).Checked = True 'Lesen
            ToolBar.Items(2).ImageIndex = 2
            dd = True
        End If

        If (nz And 4) > 0 Then
            DirectCast(ToolBar.Items(3), ToolStripButton).Checked = True 'Ä
            ToolBar.Items(3).ImageIndex = 3
            dd = True
        End If

        If (nz And 8) > 0 Then
            DirectCast(ToolBar.Items(4), ToolStripButton).Checked = True
            ToolBar.Items(4).ImageIndex = 4
            dd = True
        End If

        ' If Read, Change or Delete is checked and the caller lacks all ACCESS_ALL bits, New is
        ' disabled.
        If dd AndAlso (ZUGRIFFSRECHT(wz) And ACCESS_ALL) <> ACCESS_ALL Then 'not fullaccess
            ToolBar.Items(0).Enabled = False 'Neu
        End If
    End Sub

    ''' <summary>
    ''' The checkbox Tag indexes ZUGRIFFSRECHT and ar(4); the box is checked when that character is
    ''' not "@" (code 64), and it is never unchecked here, only by ReleaseForm.
    ''' </summary>
    Private Sub Set_DeviceCheck(ByVal Index As Short)
        Dim indx As Integer
        Dim nz As Integer
        With chkDevice.Item(Index)
            indx = valI(CStr(.Tag))
            .Enabled = ZUGRIFFSRECHT(indx) <> 0
            nz = Asc(Mid$(ar(4), indx, 1)) - 64
            If nz <> 0 Then .CheckState = CheckState.Checked
        End With
    End Sub

    ''' <summary>
    ''' Same rule as Set_DeviceCheck, applied to the chkOther boxes.
    ''' </summary>
    Private Sub Set_OtherCheck(ByVal Index As Short)
        Dim indx As Integer
        Dim nz As Integer
        With chkOther.Item(Index)
            indx = valI(CStr(.Tag))
            .Enabled = ZUGRIFFSRECHT(indx) <> 0
            nz = Asc(Mid$(ar(4), indx, 1)) - 64
            If nz <> 0 Then .CheckState = CheckState.Checked
        End With
    End Sub

    ''' <summary>
    ''' While the wait cursor shows, it beeps and sets DialogResult None, which keeps the form open.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        If MousePointer = 11 Then '11 – Sanduhr
            BeepZ()
            DialogResult = Windows.Forms.DialogResult.None
        Else
            UnloadMode = UnloadModeEnum.ulCancel
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Guards cmdOk_Click against re-entry, so a second click delivered while cmdOkX_Click runs
    ''' returns at once.
    ''' </summary>
    Dim cn As Boolean
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If cn Then Exit Sub
        cn = True
        Me.cmdOkX_Click()
        cn = False
    End Sub

End Class
