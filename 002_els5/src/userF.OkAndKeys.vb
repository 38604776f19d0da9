Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class userF
    Inherits System.Windows.Forms.Form

    Private Function Check_EnforcePwd(ByRef EnforcePwdActive As Boolean) As Boolean
        Dim b, failed As Boolean
        Dim cInfo, pwdmndt As String
        Dim i, pwdmin, pwddays, pwdflags As Integer
        Dim nocase, upper, lower As Boolean
        Dim hasUpper, hasLower, hasNum As Boolean
        EnforcePwdActive = False
        If txtEdit(3).Text <> StringS("%", 6) OrElse txtEdit(4).Text <> StringS("%", 6) Then
            cInfo = Read_VarConfig("S7", failed)
            If Not failed Then
                Dim pwddb As Boolean
                If cInfo <> "" Then 'S7=1 (Passwordprüfung: 0=keine, 1=wenn gesetzt) 
                    pwdflags = valHexStrI(Mid(hex0(valI(cInfo, False), 4), 1, 2))
                    EnforcePwdActive = (pwdflags And 15) > 0
                End If
                pwddb = SelectOrInsertUserOtherData_xx3_xx4(UCase(txtEdit(1).Text), nocase, upper, lower, pwddays, pwdmin, Nothing, failed)
                If Not failed Then
                    If Not pwddb AndAlso CStr(Me.Tag) = "update" Then
                        b = True 'bisher kein Eintrag vorhanden, Password nicht angegeben
                    Else
                        If Not EnforcePwdActive Then
                            EnforcePwdActive = nocase OrElse upper OrElse lower
                        End If
                        pwdmndt = txtEdit(3).Text
                        If nocase Then
                            If pwdmndt.Length < pwdmin Then
                                MsgBox1(LG(1360) & vbNewLine & vbNewLine & using1I(LG(214 + 1360), pwdmin), MsgBoxStyle.Exclamation, "")
                                b = False : GoTo X
                            Else
                                For i = 1 To pwdmndt.Length
                                    If Char.IsUpper(pwdmndt.Chars(i - 1)) Then hasUpper = True
                                    If Char.IsLower(pwdmndt.Chars(i - 1)) Then hasLower = True
                                    If Char.IsNumber(pwdmndt.Chars(i - 1)) Then hasNum = True
                                    If hasUpper And hasLower And hasNum Then
                                        If UserIsEditedUser AndAlso kennwort = pwdmndt Then
                                            MsgBox1(LG(215 + 1360), MsgBoxStyle.Exclamation, "")
                                            b = False : GoTo X
                                        Else
                                            kennwort = pwdmndt
                                            b = True : GoTo X : 'alles OK
                                        End If
                                    End If
                                Next i
                            End If
                        Else
                            If UserIsEditedUser Then
                                If kennwort = pwdmndt Then
                                    If upper Then
                                        MsgBox1(LG(215 + 1360), MsgBoxStyle.Exclamation, "")
                                        b = False : GoTo X
                                    End If
                                End If
                                kennwort = pwdmndt
                            End If
                            b = True : GoTo X : 'alles OK
                        End If
                        MsgBox1(LG(1360) & vbNewLine & vbNewLine & LG(216 + 1360), MsgBoxStyle.Exclamation, "")
                        b = False
                    End If
                End If
            End If
        Else
            b = True
        End If
X:
        Return b
    End Function
    Private Sub cmdOkX_Click()
        Dim msg As String
        With txtEdit
            Dim cbar As System.Windows.Forms.ToolStrip
            Dim ff As String
            Dim ss, sset, sql As String
            Dim S1, rol As String
            Dim i, j As Short
            Dim ist, sqlcode As Integer
            Dim b As Boolean
            Dim name_changed, AllRights, beschreibung_changed, pwd_changed, rechte_changed, mandant_changed, mandantselect_changed, OtherDataDeleted As Boolean
            For i = 1 To 4
                Select Case i
                    Case 1 : ff = UCase(Trim(.Item(i).Text))
                    Case 2 : ff = CheckSql(Trim(.Item(i).Text), True)
                    Case Else : ff = Trim(.Item(i).Text)
                End Select
                If ff = "" Then
                    ELS5_FCT.xSetFocus(.Item(i), False) : ELS5_FCT.BeepZ()
                    Exit Sub
                Else
                    .Item(i).Text = ff
                End If
            Next i
            If .Item(3).Text <> .Item(4).Text Then
                msg = LG(394) & vbNewLine & CHECK_INPUT
                MsgBox1(msg, MsgBoxStyle.Information, "")
                xSetFocus(.Item(4), False)
                Exit Sub
            End If
            Select Case LCase(.Item(1).Text)
                Case "sys", "dba", "public", "dbo", "quadalin", "elsline", "elsza", "sa", "sysdba", "domelsdba"
                    msg = using1S(LG(395), .Item(1).Text) & vbNewLine & CHECK_INPUT
                    MsgBox1(msg, MsgBoxStyle.Information, "")
                    xSetFocus(.Item(1), False)
                    Exit Sub
            End Select
            Dim EnforcePwdActive, UserOtherDataOK As Boolean
            If Not Check_EnforcePwd(EnforcePwdActive) Then
                xSetFocus(.Item(3), False)
                Exit Sub
            End If

            MousePointer = 11 : 'vor ConnectAsQuadalin

            Dim BaseUserExists, UserExists As Boolean
            Dim Mn As Integer

            UserExists = User1.Check_Username(.Item(1).Text, .Item(3).Text, BaseUserExists)
            AllRights = True

            S1 = ar(4) : For j = 0 To 9
                Select Case j
                    Case 1 : cbar = tb1
                    Case 2 : cbar = tb2
                    Case 3 : cbar = tb3
                    Case 4 : cbar = tb4
                    Case 5 : cbar = tb5
                    Case 6 : cbar = tb6
                    Case 7 : cbar = tb7
                    Case 8 : cbar = tb8
                    Case 9 : cbar = tb9
                    Case Else : cbar = tb0
                End Select : ist = 0
                If CType(cbar.Items(0), ToolStripButton).Checked Then ist = 1
                If CType(cbar.Items(2), ToolStripButton).Checked Then ist = ist Or 2
                If CType(cbar.Items(3), ToolStripButton).Checked Then ist = ist Or 4
                If CType(cbar.Items(4), ToolStripButton).Checked Then ist = ist Or 8
                Mid(S1, valI(cbar.Tag, False), 1) = Chr(64 + ist)
                If AllRights Then AllRights = (ist = 15)
            Next j
            For j = 0 To 6
                If chkDevice(j).CheckState = System.Windows.Forms.CheckState.Checked Then ist = 15 Else ist = 0
                Mid(S1, valI(chkDevice(j).Tag, False), 1) = Chr(64 + ist)
                If AllRights Then AllRights = (ist = 15)
            Next

            For j = 0 To 1
                If chkOther(j).CheckState = System.Windows.Forms.CheckState.Checked Then ist = 15 Else ist = 0
                Mid(S1, valI(chkOther(j).Tag, False), 1) = Chr(64 + ist)
                If AllRights Then AllRights = (ist = 15)
            Next
            rechte_changed = ar(4) <> S1

            If ShowMandant Then
                If cbMandant.SelectedIndex = -1 Then
                    BeepZ()
                    TabX.SelectedTab = _TabX_TabMandant
                    ELS5_FCT.xSetFocus(cbMandant, True)
                    SendKeys.SendWait("%{Down}")
                    MousePointer = 0
                    Exit Sub
                ElseIf lvMndtZuo.CheckCount = 0 Then
                    BeepZ()
                    TabX.SelectedTab = _TabX_TabMandant
                    ELS5_FCT.xSetFocus(lvMndtZuo, True)
                    MousePointer = 0
                    Exit Sub
                Else
                    UserOtherDataOK = True
                    If lvMndtZuo.CheckCount > 1 Then
                        Mn = 0
                    ElseIf cbMandant.ListCount = 2 Then 'nur ein Mandant
                        Mn = VB6.GetItemData(cbMandant, cbMandant.SelectedIndex)
                    Else
                        Mn = lvMndtZuo.CheckedItems.Item(0).Tag
                    End If

                    mandant_changed = (Mn <> UserMandant)
                    If AllRights Then AllRights = Mn < 1 AndAlso (lvMndtZuo.CheckCount = cbMandant.ListCount - 1)
                    mandantselect_changed = Get_MandantSelect(AllRights) <> MandantSelectX
                End If
            Else
                Mn = mandant.MandantNr
                If MANDANTEN_VERSION AndAlso Not EditedUserIsDBA Then AllRights = False
            End If

            Select Case CStr(Me.Tag)
                Case "update"
                    name_changed = (.Item(1).Text <> ar(2))
                    If name_changed Then
                        If UserExists Then
                            msg = using1S(LG(396), .Item(1).Text)
                            If BaseUserExists Then msg = msg & " (SECURITY.FDB)"
                            msg = msg & vbNewLine & CHECK_INPUT
                            MsgBox1(msg, MsgBoxStyle.Information, "")
                            ELS5_FCT.xSetFocus(.Item(1), False)
                            MousePointer = 0
                            Exit Sub
                        ElseIf MANDANTEN_VERSION AndAlso Not ShowMandant AndAlso UserIsDBA AndAlso MandantSelectX <> "" Then
                            OtherDataDeleted = True
                        End If
                    End If
                    beschreibung_changed = (.Item(2).Text <> ar(3))
                    pwd_changed = (.Item(3).Text <> StringS("%", 6) OrElse .Item(4).Text <> StringS("%", 6))
                    If name_changed Then
                        If Not pwd_changed Then
                            MsgBox1(LG(397), MsgBoxStyle.Information, "")
                            ELS5_FCT.xSetFocus(.Item(3), False)
                            MousePointer = 0
                            Exit Sub
                        End If
                        rechte_changed = True
                    End If
                    If Not pwd_changed AndAlso _PasswordChangeRequired Then
                        MsgBox1(StringS("_", 31) & vbNewLine & vbNewLine & LG(1569) & vbNewLine & StringS("_", 31), MsgBoxStyle.Exclamation, "")
                        ELS5_FCT.xSetFocus(.Item(3), False)
                        MousePointer = 0
                        Exit Sub
                    End If
                    If Not (name_changed Or beschreibung_changed Or pwd_changed Or rechte_changed Or mandant_changed Or mandantselect_changed) Then
                        MousePointer = 0
                        cmdEsc_Click(cmdEsc, New System.EventArgs())
                        Exit Sub
                    End If

                    If Not ConnectAsQuadalin() Then
                        DisconnectQuadalin()
                        MousePointer = 0 : Exit Sub
                    End If
                    If name_changed AndAlso Not Revoke_Connect(lblAction, ar(2)) Then
                        DisconnectQuadalin()
                        MousePointer = 0 : Exit Sub
                    End If

                    If pwd_changed Then
                        If USE_MSSQL Then
                            If name_changed Then
                                If Not Grant_Connect(lblAction, .Item(1).Text, .Item(3).Text) Then
                                    DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                                End If
                            ElseIf Not ChangePassword(lblAction, .Item(1).Text, .Item(3).Text) Then
                                DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                            End If
                        ElseIf Not Grant_Connect(lblAction, .Item(1).Text, .Item(3).Text) Then
                            DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                        End If

                        If Not rechte_changed Then rechte_changed = ar(6) = "<import>"

                        If UserIsDBA And AllRights AndAlso Not UserIsEditedUser Then
                            If MsgBox1(LG(398), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                                If Not Grant_DBA(lblAction, .Item(1).Text) Then
                                    DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                                End If
                                EditedUserIsDBA = True
                                S1 = StringS(UCase("o"), 60)
                                rechte_changed = True
                            ElseIf EditedUserIsDBA Then
                                If Not Revoke_DBA(lblAction, .Item(1).Text) Then
                                    DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                                End If
                                EditedUserIsDBA = False
                                rechte_changed = True
                            End If
                        End If
                    End If

                    If rechte_changed Or mandant_changed Or mandantselect_changed Then
                        If Not name_changed AndAlso UserIsDBA AndAlso EditedUserIsDBA AndAlso Not AllRights Then
                            If Not Revoke_DBA(lblAction, .Item(1).Text) Then 'User deDBAen
                                DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                            End If
                            EditedUserIsDBA = False
                        End If
                        If Not Grant_Access() Then
                            DisconnectQuadalin()
                            MousePointer = 0
                            Exit Sub
                        End If
                    End If

                    DisconnectQuadalin()

                    If ZUGRIFFSRECHT(ZGR_BEDIENER) < 2 Then MousePointer = 0 : Me.Hide() : Exit Sub

                    ss = using1S("update # ", xtable)

                    sset = ""
                    msg = Format2(.Item(0).Text, ar(2)) & " : "
                    If name_changed Then
                        sset = sset & using1S("user_name='#',", Replace(.Item(1).Text, "'", "''"))
                        msg = AddByComma(msg, using2S("# -> #", ar(2), .Item(1).Text))
                    End If
                    If beschreibung_changed Then
                        sset = sset & using1S("beschreibung='#',", .Item(2).Text)
                        msg = AddByComma(msg, using2S("# -> #", ar(3), .Item(2).Text))
                    End If
                    If pwd_changed Then msg = AddByComma(msg, LG(4))
                    If rechte_changed Then
                        sset = sset & using1S("zugriffsrechte='#',", S1)
                        msg = AddByComma(msg, LG(399))
                    End If
                    If mandant_changed Then
                        sset = sset & using1I("MandantNr=#,", Mn)
                        msg = AddByComma(msg, using1I(LG(191), Mn))
                    End If
                    sset = sset & "letzteaenderung_am=now(*),"
                    sset = sset & using1S("letzteaenderung_von='#'", bediener)
                    rol = using2S("set # where UserNr=#", sset, .Item(0).Text)
                    sql = ss & rol
                    sqlcode = -196
                    Do
                        If name_changed Then Delete_UserOtherData_xx5()
                        If Not SQL_ExecUpdateStatement(TBL_BEDIENER, "", msg, sql, sqlcode, b, bediener, UserMandant, True) Then MousePointer = 0 : Exit Sub
                        If Not b Then Exit Do 'updated: exit loop; else delete user (again), try again
                        If Not Delete_Username(.Item(1).Text, bediener, UserMandant) Then MousePointer = 0 : Exit Sub
                        sqlcode = 0
                    Loop
                Case Else
                    If UserExists Then
                        msg = using1S(LG(396), .Item(1).Text)
                        If BaseUserExists Then msg = msg & " (SECURITY.FDB)"
                        msg = msg & vbNewLine & CHECK_INPUT
                        MsgBox1(msg, MsgBoxStyle.Information, "")
                        ELS5_FCT.xSetFocus(.Item(1), False)
                        MousePointer = 0
                        Exit Sub
                    End If

                    If Not ConnectAsQuadalin() Then
                        DisconnectQuadalin()
                        MousePointer = 0 : Exit Sub
                    End If

                    If Not Grant_Connect(lblAction, .Item(1).Text, .Item(3).Text) Then
                        DisconnectQuadalin()
                        MousePointer = 0 : Exit Sub
                    End If
                    If UserIsDBA And AllRights Then
                        If MsgBox1(LG(398), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                            If Not Grant_DBA(lblAction, .Item(1).Text) Then
                                DisconnectQuadalin() : MousePointer = 0 : Exit Sub
                            End If
                            EditedUserIsDBA = True
                        End If
                    End If
                    If Not Grant_Access() Then
                        DisconnectQuadalin()
                        MousePointer = 0
                        Exit Sub
                    End If
                    DisconnectQuadalin()

                    If USE_FBSQL And EditedUserIsDBA Then
                        S1 = StringS(UCase("o"), 60)
                    End If
                    ss = xxuser.UserNr & ",'"
                    ss = ss & Replace(.Item(1).Text, "'", "''") & "','"
                    ss = ss & .Item(2).Text & "','" 'beschreibung
                    ss = ss & S1 & "',"
                    ss = ss & "now(*),'" & bediener & "',"
                    ss = ss & Mn
                    sql = using2S("insert into # values(#)", xtable, ss)
                    sqlcode = -196
                    msg = Format2(.Item(1).Text, .Item(2).Text)
                    Do
                        If Not SQL_ExecInsertStatement(TBL_BEDIENER, "", msg, sql, sqlcode, b, bediener, Mn, True) Then MousePointer = 0 : Exit Sub
                        If Not b Then Exit Do 'inserted: exit loop; else delete user (again), try again
                        If Not Delete_Username(.Item(1).Text, bediener, Mn) Then MousePointer = 0 : Exit Sub
                        sqlcode = 0
                    Loop
            End Select

            If UserOtherDataOK Then
                Write_UserOtherData_xx5(AllRights)
            ElseIf OtherDataDeleted Then
                Write_UserOldOtherData_xx5()
            End If

            MousePointer = 0
            If CStr(Me.Tag) = "insert" Then
                If EnforcePwdActive Then
                    llEnforcePwd_LinkExecute()
                    UpdateOrInsertUserOtherData_xx4(.Item(1).Text, Now)
                End If
            Else
                If _PasswordChangeRequired OrElse EnforcePwdActive Then
                    If pwd_changed Then
                        UpdateOrInsertUserOtherData_xx4(.Item(1).Text, Now)
                        Clear_MustChangePwd_UserOtherData_xx3(.Item(1).Text)
                    End If
                End If
            End If

            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End With
    End Sub

    Private Sub cmdSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click
        Dim cbar As System.Windows.Forms.ToolStrip
        Dim msg As String
        If MousePointer = 11 Then BeepZ() : Exit Sub

        If Not TabX.Enabled Then
            If UserIsEditedUser Then
                msg = LG(400)
            Else
                msg = LG(401)
            End If
            MsgBox1(msg, MsgBoxStyle.Information, "") : Exit Sub
        End If

        Dim tt, ii As Integer
        Dim i As Short
        For i = 0 To 9
            Select Case i
                Case 1 : cbar = tb1
                Case 2 : cbar = tb2
                Case 3 : cbar = tb3
                Case 4 : cbar = tb4
                Case 5 : cbar = tb5
                Case 6 : cbar = tb6
                Case 7 : cbar = tb7
                Case 8 : cbar = tb8
                Case 9 : cbar = tb9
                Case Else : cbar = tb0
            End Select
            tt = 0
            For ii = 0 To 4
                If ii = 1 Then Continue For
                tt = tt + 1
                If cbar.Items(ii).Enabled Then
                    If Not CType(cbar.Items(ii), ToolStripButton).Checked Then
                        CType(cbar.Items(ii), ToolStripButton).Checked = True
                        cbar.Items(ii).ImageIndex = tt
                    End If
                End If
            Next ii
        Next i
        For i = 0 To 6
            If chkDevice(i).Enabled Then chkDevice(i).CheckState = System.Windows.Forms.CheckState.Checked
        Next i
        For i = 0 To 1
            If chkOther(i).Enabled Then chkOther(i).CheckState = System.Windows.Forms.CheckState.Checked
        Next i
    End Sub

    Private Sub userF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    My.Forms.els5F.ShowHelpContextID(4310)
            End Select
        End If
    End Sub

    Private Sub userF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            SendKeys.SendWait("{Tab}")
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub userF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Call InitializeForm()
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

End Class
