' Handles clicks in the second list view and the configuration and communication menus of the main
' form. A click in lv2 builds a selection key, turns the item name into a tv1 node key according
' to the category string in lv2.Tag, sets the edit mode and moves tv1 to the node that shows the
' item, often running the tree click handler again. The menu handlers share one guard: a nonzero
' MousePointer acts as a busy flag, so a click while busy only beeps; otherwise the pointer is set
' to 11 for the duration and reset to 0. Most configuration entries jump to a fixed root node of
' tv1, while the communication entries open dialogs or start device operations.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class els5F
    Inherits System.Windows.Forms.Form

#Region "lv2X_Click"

    ''' <summary>
    ''' Reacts to the current lv2 selection. After BuildSelectedKey_lv2, an empty ELS_5.SelectedKey
    ''' sends control to SelectInLv1; otherwise the Tag branch computes nodKey. ExpandFirstNode
    ''' starts True, so SelectInLv1 normally runs at the end. Only the HX/MX device branch clears
    ''' it, and then the final loop searches the children of nod for nodKey instead. Branches that
    ''' return early skip EnableEditDomcom.
    ''' </summary>
    Private Sub lv2X_Click()
        Dim lvKeys() As String
        Dim LvKey As String
        Dim nodKey As String
        Dim DeviceNr As Integer
        Dim ZuoDev As CONSTS.ZuoDeviceType
        Dim deviceNotExists As Boolean
        Dim ZuoDevStatus As Integer
        Dim nod As TreeNode
        Dim nod0 As TreeNode
        Dim ExpandFirstNode As Boolean
        ' nod stays Nothing in branches that never look up a tree node; the final loop only reads
        ' it when ExpandFirstNode is False, which happens only after nod was found.
        nod = Nothing
        ZuoDev.Initialize()

        BuildSelectedKey_lv2()

        ' An empty key means no usable lv2 selection, so the lv1 selection is used instead.
        If ELS_5.SelectedKey = "" Then
            SelectInLv1()
        Else

            If Not lv2.SelectedItem Is Nothing Then
                ' Item names are dash-separated; the group, area-device and device branches read
                ' lvKeys(1) and lvKeys(2), so their names need at least three parts. For example,
                ' the name "a-0A-12" gives lvKeys(1) = "0A" and lvKeys(2) = "12".
                lvKeys = VB.Split(lv2.SelectedItem.Name, "-", -1, CompareMethod.Text)
                ExpandFirstNode = True

                ' lv2.Tag names the category currently loaded in lv2; each case turns the item
                ' name into the key of the matching tv1 node.
                Select Case CStr(lv2.Tag)
                    Case "Key_Zeitzonen"
                        nodKey = TVLV_FCT.tvlvZzoneKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Lines"
                        nodKey = TVLV_FCT.tvlvLineKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Handhelds"
                        nodKey = TVLV_FCT.tvlvHheldKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Areas"
                        nodKey = TVLV_FCT.tvlvAreaKey(lv2.SelectedItem.Name)
                        DoEditModeAll()
                        nod = tv1.FindNode("tvlv-area")
                        ' When the area root is open but does not yet contain nodKey, it is
                        ' collapsed and expanded again so that its children are reloaded and can
                        ' include the new entry.
                        If Not nod Is Nothing Then
                            If nod.IsExpanded Then
                                If Not tv1.NodeExists(nodKey) Then
                                    ELS5_FCT.NodeUnExpand(nod)
                                    ELS5_FCT.NodeExpand(nod)
                                End If
                            End If
                        End If

                    Case "Key_Area_Devices"
                        ' The key is built from the selected tree node plus the second and third
                        ' name parts. For example, node "N" and item "a-b-c" give "N_b_c". tv1
                        ' must have a selected node at this point.
                        nodKey = tv1.SelectedNode.Name & "_" & lvKeys(1) & "_" & lvKeys(2)
                        DoEditModeAll()

                    Case "Key_Devices"
                        ' When the lookup reports the device as missing, the handler stops before
                        ' it changes the edit mode or the tree.
                        nodKey = TVLV_FCT.tvlvDeviceKey(lv2.SelectedItem.Name, lv1.lKey, deviceNotExists)
                        If deviceNotExists Then Return
                        DoEditModeAll()
                        nod = tv1.FindNode("tvlv-geraet")
                        If nod Is Nothing Then Exit Select
                        ELS5_FCT.NodeExpand(nod)

                        ' Type codes from the item name are folded into the two group names HX and
                        ' MX. Any other code keeps its value and goes to the per-device lookup
                        ' below.
                        Select Case lvKeys(1)
                            Case "04", "05", "06", "07", "08", "09"
                                lvKeys(1) = "HX"
                            Case "0A", "0B"
                                lvKeys(1) = "MX"
                            Case "0E", "31", "33", "35", "3D"
                                lvKeys(1) = "HX"
                            Case "24", "63" ' DCF Server*
                                lvKeys(1) = "HX"
                        End Select

                        Select Case lvKeys(1)
                            ' For HX/MX, the group node under the device root is opened and
                            ' selected. If it has children, ExpandFirstNode is cleared so that the
                            ' loop after this Select looks for nodKey among them. An empty group
                            ' is handled by running the tree click again.
                            Case "HX", "MX"
                                lv1.UnSelectAll()
                                LvKey = "tvlv-geraet_" & lvKeys(1)
                                nod = tv1.FindNode(LvKey)
                                If nod Is Nothing Then Exit Select
                                ELS5_FCT.NodeExpand(nod)
                                tv1.NodeSelect(nod)
                                If nod.GetNodeCount(False) > 0 Then
                                    ExpandFirstNode = False
                                Else
                                    tv1X_Click(False, True)
                                End If

                            Case Else
                                ' Other types are resolved by device number, taken from the third
                                ' name part. An assignment with DeviceNr > 0 places the device
                                ' under the MX group, the area root or the HX group. The child key
                                ' is the group key plus "_" type "_" number; for example,
                                ' "tvlv-geraet_HX" with type T and number 7 gives
                                ' "tvlv-geraet_HX_T_7".
                                DeviceNr = ELS5_FCT.valI(lvKeys(2), False)
                                HANDHELD1.Get_Device_Zuordnung(DeviceNr, ZuoDev, deviceNotExists)
                                If deviceNotExists = True Then Return
                                If ZuoDev.DeviceNr > 0 Then
                                    If ZuoDev.IsModem Then
                                        LvKey = "tvlv-geraet_MX"
                                    ElseIf ZuoDev.IsArea Then
                                        LvKey = "tvlv-area"
                                    Else
                                        LvKey = "tvlv-geraet_HX"
                                    End If
                                    nod = tv1.FindNode(LvKey)
                                    If nod Is Nothing Then Exit Select
                                    ELS5_FCT.NodeExpand(nod)
                                    tv1.NodeSelect(nod)
                                    ' Only the group node is selected if the device's own child
                                    ' node does not exist.
                                    LvKey = LvKey & "_" & ZuoDev.DeviceTyp.Value & "_" & ZuoDev.DeviceNr
                                    nod = tv1.FindNode(LvKey)
                                    If nod Is Nothing Then Exit Select
                                    tv1.NodeSelect(nod)
                                    tv1X_Click(False, True)
                                Else
                                    ' Without an assignment, the device status picks the node:
                                    ' status 0 selects the X0 node, and any other status selects
                                    ' the X1 node.
                                    ZuoDevStatus = DEVICE1.Get_Device_Status(DeviceNr, deviceNotExists)
                                    If deviceNotExists Then Return
                                    If ZuoDevStatus = 0 Then
                                        LvKey = "tvlv-geraet_X0"
                                    Else
                                        LvKey = "tvlv-geraet_X1"
                                    End If
                                    nod = tv1.FindNode(LvKey)
                                    If nod Is Nothing Then Exit Select
                                    tv1.NodeSelect(nod)
                                    tv1X_Click(False, True)
                                End If
                        End Select

                    Case "Key_RFNM"
                        nodKey = TVLV_FCT.tvlvRfnmKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_RFNM_6D"
                        nodKey = TVLV_FCT.tvlvRfnm6DKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Gruppen"
                        nodKey = TVLV_FCT.tvlvGruppeKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Group_Devices"
                        nodKey = tv1.SelectedNode.Name & "_" & lvKeys(1) & "_" & lvKeys(2)
                        DoEditModeAll()

                    Case "Key_Users"
                        nodKey = TVLV_FCT.tvlvUserKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_FTagKalender"
                        nodKey = TVLV_FCT.tvlvFTagKlKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Feiertage"
                        nodKey = TVLV_FCT.tvlvFtagKey(lv2.SelectedItem.Name, deviceNotExists)
                        If deviceNotExists Then Return
                        DoEditModeAll()

                    Case "Key_Sommerzeit"
                        nodKey = TVLV_FCT.tvlvSzeitKey(lv2.SelectedItem.Name)
                        DoEditModeAll()

                    Case "Key_Stamms", "Key_SelStamms"
                        nodKey = TVLV_FCT.tvlvStammKey(lv2.SelectedItem.Name, deviceNotExists)
                        If deviceNotExists Then Return

                        DoEditModeAll()

                        ' The print entries are only made visible when their menu items are
                        ' already enabled. The CSV print entry appears only when more than one
                        ' item is selected in lv1 or lv2.
                        If mEdit_PrintForm.Enabled Then
                            mEditXx_Visible(mEdit_x2) = True
                            mEditX_Visible(mEdit_PrintForm) = True
                        End If
                        If mEdit_PrintCSV.Enabled Then
                            Dim bVisible As Boolean = lv1.SelectCount > 1 OrElse lv2.SelectCount > 1
                            mEditXx_Visible(mEdit_x7) = bVisible
                            mEditX_Visible(mEdit_PrintCSV) = bVisible
                        End If
                        nod = tv1.FindNode("tvlv-trspndr")
                        If nod Is Nothing Then Exit Select
                        ' The lv2 focus is remembered because selecting tree nodes below can move
                        ' focus to tv1; if it did, focus is given back to lv2 at the end.
                        Dim lv2Foc As Boolean = lv2.Focused
                        ' In the selected-items view with xUsedStammTypNr equal to -1, the
                        ' transponder root is collapsed and only selected. Otherwise, the child
                        ' keyed "tvlv-trspndr_" plus the second part of nodKey (from tvlv_SplitX)
                        ' is selected and the tree click runs again.
                        If CStr(lv2.Tag) = "Key_SelStamms" And STAMM1.xUsedStammTypNr = -1 Then
                            ELS5_FCT.NodeUnExpand(nod)
                            tv1.NodeSelect(nod)
                        Else
                            ELS5_FCT.NodeExpand(nod)
                            tv1.NodeSelect(nod)
                            LvKey = "tvlv-trspndr_" & TVLV_FCT.tvlv_SplitX(nodKey, 1)
                            nod = tv1.FindNode(LvKey)
                            If Not nod Is Nothing Then
                                tv1.NodeSelect(nod)
                                tv1X_Click(False, True)
                            End If
                        End If
                        If tv1.Focused Then
                            If lv2Foc Then ELS5_FCT.xSetFocus(lv2, False)
                        End If

                    Case "Key_StammTypen"
                        ' Unlike the other branches, this one switches editing off. It refreshes
                        ' the transponder root only when that root is open but lacks nodKey, as
                        ' the area branch does.
                        nodKey = TVLV_FCT.tvlvTransponderKey(lv2.SelectedItem.Name)
                        DoEditModeNone()
                        nod = tv1.FindNode("tvlv-trspndr")
                        If nod Is Nothing Then Exit Select
                        If nod.IsExpanded Then
                            If Not tv1.NodeExists(nodKey) Then
                                ELS5_FCT.NodeUnExpand(nod)
                                ELS5_FCT.NodeExpand(nod)
                            End If
                        End If

                    Case Else
                        ' An unknown Tag switches editing off, shows its value in a debug message
                        ' box and returns before EnableEditDomcom.
                        DoEditModeNone()
                        ELS5_FCT.MsgBoxDbg(USINGX.using1S("Unknown lv2.Tag: ""#"" in els5F.lv2_Click.!", CStr(lv2.Tag)), MsgBoxStyle.Exclamation, "")
                        Return
                End Select

                If Not ExpandFirstNode Then
                    ' Reached only from the HX/MX branch, where nod is the group node with
                    ' children. The first direct child whose Name equals nodKey is selected,
                    ' scrolled into view and clicked again. If no child matches, nothing further
                    ' is selected.
                    nod0 = nod.FirstNode
                    While Not nod0 Is Nothing
                        If nod0.Name = nodKey Then
                            tv1.NodeSelect(nod0)
                            nod0.EnsureVisible()
                            tv1X_Click(False, True)
                            Exit While
                        End If
                        nod0 = nod0.NextNode
                    End While
                Else
                    SelectInLv1()
                End If
                ' Runs on every path that did not return early.
                EnableEditDomcom()

            End If
        End If

    End Sub

#End Region

#Region "lv2_..."

    Private Sub lv2_ClickX() Handles lv2.ClickX
        ' The busy pointer is shown while the click is processed. In debug mode, the selected item
        ' name goes to status bar panel 6, and On Error Resume Next keeps a missing selection or
        ' panel from aborting the handler.
        MousePointer = 11
        If ELS_5.DO_DEBUGMODE Then
            On Error Resume Next
            sb2.Items(6).Text = " " & lv2.SelectedItem.Name & " "
            On Error GoTo 0
        End If
        lv2X_Click()
        MousePointer = 0
    End Sub

    Private Sub lv2_DblClick() Handles lv2.DblClick

        ' Double-click enters edit mode only for a concrete selection: an empty key does nothing
        ' and a multiselection only beeps.
        Select Case ELS_5.SelectedKey
            Case ""

            Case "multiselect"
                ELS5_FCT.BeepZ()

            Case Else
                MousePointer = 0
                mEdit_EditMode_Edit_Click(mEdit_EditMode_Edit, New System.EventArgs)
        End Select

    End Sub

    ''' <summary>
    ''' Shift is a modifier mask in which 2 means Ctrl. F3 without modifiers, Ctrl+A in a
    ''' multiselect list and Ctrl+F all refresh the lv2 title.
    ''' </summary>
    Private Sub lv2_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lv2.KeyDownX

        ' Für lv2 !!
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F3
                If Shift = 0 Then
                    lv2_RefreshTitle()
                End If

            Case System.Windows.Forms.Keys.A
                If Shift = 2 Then
                    If lv2.MultiSelect Then
                        lv2_RefreshTitle()
                    End If
                End If

            Case System.Windows.Forms.Keys.F
                If Shift = 2 Then
                    lv2_RefreshTitle()
                End If
        End Select

    End Sub

    Private Sub lv2_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv2.xStartFind

        ' Wichtig: - sonst hat man 2 Selected Nodes
        If Not FindNext Then
            lv1.UnSelectAll()
            lv2.UnSelectAll()
        End If
        TVLV_FCT.Find_lv(Me, f2, lv2, FindNext)

        ' Reported back by reference as True once Find_lv has returned.
        findlvF_loaded = True

    End Sub

#End Region

#Region "mConfig_..."

    ''' <summary>
    ''' Like the other root-item entries below, this one moves tv1 to a fixed root key through
    ''' Select_RootItem.
    ''' </summary>
    Private Sub mConfig_Area_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Area.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-area")
        MousePointer = 0


    End Sub

    Private Sub mConfig_Device_AS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Device_AS.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        ' Opens the MX device group, the same node the lv2 click selects for devices whose
        ' assignment is a modem.
        Select_RootItem("tvlv-geraet_MX")
        MousePointer = 0

    End Sub

    Private Sub mConfig_Device_X0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Device_X0.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        ' X0 and X1 are the two groups the lv2 click chooses between by device status, zero or
        ' nonzero.
        Select_RootItem("tvlv-geraet_X0")
        MousePointer = 0

    End Sub

    Private Sub mConfig_Device_X1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Device_X1.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-geraet_X1")
        MousePointer = 0

    End Sub

    Private Sub mConfig_RFNM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_RFNM.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-rfnm")
        MousePointer = 0

    End Sub

    Private Sub mConfig_RFNM_6D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_RFNM_6D.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-rf6D")
        MousePointer = 0


    End Sub

    Private Sub mConfig_Group_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Group.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-gruppe")
        MousePointer = 0


    End Sub

    Private Sub mConfig_Hheld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Hheld.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-hheld")
        MousePointer = 0

    End Sub

    Private Sub mConfig_Holiday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Holiday.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-ftagkl")
        MousePointer = 0

    End Sub

    Private Sub mConfig_Line_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Line.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-line")
        MousePointer = 0

    End Sub

    Private Sub mConfig_Summertime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Summertime.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-szeit")
        MousePointer = 0

    End Sub

    Private Sub mConfig_MasterCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_MasterCard.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        ' The master-card dialog is created with editing and the full list switched on, shown
        ' modally, then unloaded after pause(50).
        Dim masterCardForm As New mastercardF With {.ShowEditMasterCards = True, .ShowAllMasterCards = True}
        masterCardForm.ShowDialog()
        ELS5_FCT.pause(50)
        masterCardForm.Unload()
        MousePointer = 0

    End Sub

    Private Sub mConfig_Upgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Upgrade.Click
        mConfig_UpgradeX()

    End Sub

    ''' <summary>
    ''' In the demo version, the license dialog must be accepted first. A Yes/No/Cancel question
    ''' with No as default then picks the mode. Yes opens the upgrade dialog only if
    ''' Handle_UpgradeFile succeeds, No opens it directly, and Cancel leaves. An OK result logs in
    ''' again through the login menu unless ELS_5.LicenseUpdateRequired is set.
    ''' </summary>
    Private Sub mConfig_UpgradeX()
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        Dim anModus As Boolean
        Dim accept_License As Boolean
        Show_Els5Logo()
        If ELS_5.DEMO_VERSION Then
            MousePointer = 11
            If licenseF.ShowDialog() = Windows.Forms.DialogResult.OK Then
                accept_License = True
            End If
            ELS5_FCT.DoEvents(False) ' !!!!!!!
            licenseF.Unload()
            MousePointer = 0
            ' A declined license jumps to Err_, which only ends the Sub; the pointer has already
            ' been reset.
            If Not accept_License Then GoTo Err_
        End If

        Select Case ELS5_FCT.MsgBox1(ELS_5.LG(58) & Space(10), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2, "")
            Case MsgBoxResult.Yes
                anModus = True
            Case MsgBoxResult.No
                anModus = False
            Case Else
                ' MsgBoxResult.Cancel
                Exit Sub
        End Select
        MousePointer = 11
        ' OrElse keeps Handle_UpgradeFile from running in No mode. If it returns False in Yes
        ' mode, the dialog is skipped and only the cleanup below runs.
        If Not anModus OrElse upgradeF.Handle_UpgradeFile() Then
            Dim dlgResult As System.Windows.Forms.DialogResult = upgradeF.ShowDialog()
            ELS5_FCT.DoEvents(False)
            If dlgResult = Windows.Forms.DialogResult.OK Then
                ELS5_FCT.pause(100) ' !!!!!!!
                upgradeF.Unload()
                MousePointer = 0
                ' upgradeF is already unloaded here, so the jump to Err_ ends the Sub without a
                ' second Unload.
                If ELS_5.LicenseUpdateRequired Then GoTo Err_
                mFile_Login_Click(mFile_Login, New System.EventArgs)
                Exit Sub
            End If
        End If
        upgradeF.Unload()
        MousePointer = 0
Err_:

    End Sub


    Private Sub mConfig_User_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_User.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_RootItem("tvlv-user")
        MousePointer = 0


    End Sub

#End Region

#Region "mDomCom_..."

    Private Sub mDomCom_Handheld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_Handheld.Click


        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11

        ' The modal handheld dialog blocks here; the pointer returns to 0 only after it closes.
        handheldF.ShowDialog()
        ELS5_FCT.DoEvents(False) ' !!!!!!!
        MousePointer = 0

    End Sub

    Private Sub mDomCom_history_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_History.Click

        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11

        ' Only one history window, in slot 0, is kept. An open one is unloaded and cleared first,
        ' and xLfdNr is reset to -1 before a new historyF is created, tagged "0" and shown
        ' modelessly.
        If HISTORY1.historyFX_loaded(0) Then
            HISTORY1.historyFX(0).Unload()
            HISTORY1.historyFX(0) = Nothing '28.01.2013
            ELS5_FCT.pause(100)
        End If
        HISTORY1.xLfdNr = -1
        HISTORY1.historyFX(0) = New historyF
        HISTORY1.historyFX(0).Tag = "0"
        HISTORY1.historyFX(0).Show()
        MousePointer = 0


    End Sub

    Private Sub mDomCom_KdsZuo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_KdsZuo.Click

    End Sub


    Private Sub mDomCom_ReadCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_ReadCards.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Show_Els5Logo()
        ' Any open card-read form is unloaded before Execute_Carddev runs. The form is then shown
        ' only when its Tag equals "ok".
        If ELS_5.cardreadF_loaded Then
            cardreadF.Unload()
            ELS5_FCT.pause(100) ' !!!!!!!
        End If
        DEVICE1.Execute_Carddev()
        ELS5_FCT.pause(100) ' !!!!!!!
        If CStr(cardreadF.Tag) = "ok" Then cardreadF.Show()
        MousePointer = 0


    End Sub

    Private Sub mDomCom_ReadEvents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_ReadEvents.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        DEVICE1.Read_Events("")
        MousePointer = 0

    End Sub

    Private Sub mDomCom_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_Search.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        ' Display-only users cannot search; this check comes before the pointer changes, so
        ' nothing needs resetting.
        If USER1.DisplayUserOnly Then
            Exit Sub
        End If
        MousePointer = 11
        Dim dlgResult As System.Windows.Forms.DialogResult = searchdeviceF.ShowDialog()
        ELS5_FCT.DoEvents(False)
        If dlgResult = Windows.Forms.DialogResult.OK Then
            ' Errors from here on jump to Err_, which resumes at Exit_ so the pointer is still
            ' reset.
            On Error GoTo Err_
            ' After a successful search, focus goes to the visible list if exactly one item is
            ' selected in it. Unless the device was found by RF or IR, mEditIndex is set to 1 and
            ' Timer1 is armed to fire after 10 ms.
            If Not tv1.SelectedNode Is Nothing Then
                If lv1.Visible Then
                    If lv1.SelectCount = 1 Then ELS5_FCT.xSetFocus(lv1, False)
                ElseIf lv2.Visible Then
                    If lv2.SelectCount = 1 Then ELS5_FCT.xSetFocus(lv2, False)
                End If
                If Not searchdeviceF.DeviceSearchedByRFOrIR Then
                    mEditIndex = 1
                    Timer1.Interval = 10
                    Timer1.Enabled = True
                End If
            End If
        End If
Exit_:
        MousePointer = 0
        Exit Sub
Err_:
        Resume Exit_

    End Sub

    Public Sub mDomCom_SetNetCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_SetNetCard.Click

        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        LINE1.SelectNetworkCardDialog()
        MousePointer = 0

    End Sub

    Private Sub mDomCom_SetPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_SetPort.Click

        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11

        ' The port dialog is modal and is unloaded once it closes.
        comportF.ShowDialog()
        ELS5_FCT.DoEvents(False) ' !!!!!!!
        comportF.Unload()
        MousePointer = 0
    End Sub

    Private Sub mDomCom_ShowCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_ShowCards.Click

        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        ' An open card list form is unloaded first; Execute_ShowCards then runs for the current
        ' mandant number.
        If ELS_5.cardshowF_loaded Then
            cardshowF.Unload()
            ELS5_FCT.pause(100) ' !!!!!!!
        End If
        DEVICE1.Execute_ShowCards(False, False, ELS_5.mandant.MandantNr)
        MousePointer = 0

    End Sub

    Private Sub mDomCom_WriteData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_WriteData.Click
        If MousePointer <> 0 Then
            ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        DEVICE1.Execute_Progdev("", "", "")
        MousePointer = 0

    End Sub

    Private Sub mDomCom_PDAGate_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mDomCom_PDAGate_Start.Click
        ' Unlike the other entries, this one starts els5-pdaGate.exe without the busy-pointer
        ' guard.
        ELS5_FCT.StartProgramm(Me, "els5-pdaGate.exe", "", True)
    End Sub

#End Region

End Class
