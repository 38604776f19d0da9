' Turns a selection in the tv1 tree into the contents of lv1 and lv2 and into the menu and edit
' state that fits it. tv1X_Click reads the selected node's Name, matches it by prefix against
' category keys such as "tvlv-geraet", and hands the node to the matching TVLV_FCT handler. An
' empty category node gets a "-" child named "<name>_x" so it still shows an expand marker.
' Collapsing a node discards its children and puts that placeholder back. tv1_ClickX keeps clicks
' from overlapping by using MousePointer and az, and Select_tv1, Refresh_tv1 and UnExpand_tv1 move
' the selection before calling tv1X_Click.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class els5F
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True only while tv1_ClickX is inside its busy section; a click arriving then copies it into
    ''' NeedToActualizeTv1, so the finished pass runs once more.
    ''' </summary>
    Dim az As Boolean
    ''' <summary>
    ''' SearchInLv2 is passed on to the geraet and trspndr handlers. When CallerIsLv2 is True, the
    ''' edit-mode and menu changes are skipped and only the list contents are rebuilt.
    ''' </summary>
    Private Sub tv1X_Click(ByVal SearchInLv2 As Boolean, ByVal CallerIsLv2 As Boolean)
		Dim SelNode As TreeNode
		Dim aryKey() As String
		Dim Typ As String
		Dim Ix As Integer
		Dim sMinIx1 As Integer
		
		
		'UPGRADE_WARNING: On Error GoTo statement has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
		On Error GoTo tv1X_Click_Err
		
		' With no selection, RootNode is selected first, so every later SelNode.Name access has a
		' node to read.
		SelNode = tv1.SelectedNode
		If (SelNode Is Nothing) Then
			tv1.NodeSelect(RootNode)
			SelNode = tv1.SelectedNode
		End If
		'GdZugriff li's raus TV
		TVLV_FCT.tvlv_ListX(Me.tv1)
		
		If SelNode.Name = "tvlv-root" Then
            ' A key of "tvlv-root" means the root listing is already shown, so it is not rebuilt;
            ' callers set lKey to another value, such as "tvlv_refresh", to force a rebuild.
            If lv1.lKey = "tvlv-root" Then
                Exit Sub
            End If

            If LoadingForm Then
                Exit Sub
            End If

            With lv1
                .Clear(True)
                .lKey = "tvlv-root"

                ' The single column gets the list width minus 24, but never less than 80: a width
                ' of 300 gives 276, while a width of 90 gives 66 and is raised to 80.
                sMinIx1 = .Width - 24
                .ColumnHeaders.Add("tvlv-root", SelNode.Text, ELS5_FCT.MaxI(80, sMinIx1))

                For Ix = 0 To RootNode.Nodes.Count - 1
                    .ListItems.Add(RootNode.Nodes.Item(Ix).Name, RootNode.Nodes.Item(Ix).Text, RootNode.Nodes.Item(Ix).ImageIndex)
                Next Ix

                .UnSelectAll()
                If .View = System.Windows.Forms.View.List Then
                    ' In List view the column width is the larger of 140 and half the width, minus
                    ' 40: a width of 400 gives 200-40=160, and a width of 200 gives 140-40=100.
                    .Columns(0).Width = ELS5_FCT.MaxI(140, .Width \ 2) - 40
                End If

            End With

            Show_Els5Logo()
            ' Jumps past BuildSelectedKey_lv2 and the empty-list pruning, which apply only to the
            ' category branches.
            GoTo tv1X_Click_End

        ElseIf InStr(1, SelNode.Name, "tvlv-zzone", 1) = 1 Then
            ' Each branch tests InStr(...) = 1 with text comparison, which is a case-insensitive
            ' prefix match, so a category branch also catches its child keys; the first matching
            ' branch wins.
            TVLV_FCT.clsZzone.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then
                DoEditModeNew()
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-line", 1) = 1 Then
            TVLV_FCT.clsLine.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then
                DoEditModeNew()
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-hheld", 1) = 1 Then
            TVLV_FCT.clsHheld.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then
                DoEditModeNew()
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-area", 1) = 1 Then
            TVLV_FCT.clsArea.ShowInLv(SelNode, lv1, lv2)
            ' Only the category node itself gets the "-" placeholder and the "new" edit mode; its
            ' child nodes get the full edit mode, and lv1/lv2 are unselected.
            If SelNode.Name = "tvlv-area" Then
                If SelNode.GetNodeCount(False) = 0 Then
                    SelNode.Nodes.Add("tvlv-area_x", "-")
                End If
                If CallerIsLv2 = False Then DoEditModeNew()
            Else 'is tvlv-area_nn
                If CallerIsLv2 = False Then DoEditModeAll()
                If (InStr(1, SelNode.Name, "tvlv-area", 1) = 1) Then
                    Call lv12_Unselect(False)   'active Lv2-Branch is not active any more, compare in lv1X_Click()
                End If
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-geraet", 1) = 1 Then
            TVLV_FCT.clsGeraet.ShowInLv(SelNode, SearchInLv2, lv1, lv2)
            If SelNode.Name = "tvlv-geraet_MX" Then
                If SelNode.GetNodeCount(False) = 0 Then
                    SelNode.Nodes.Add("tvlv-geraet_MX_x", "-")
                End If

            ElseIf SelNode.Name = "tvlv-geraet_HX" Then
                If DEFAULT_ELS_VERSION Then
                    If SelNode.GetNodeCount(False) = 0 Then
                        SelNode.Nodes.Add("tvlv-geraet_HX_x", "-")
                    End If
                End If
            End If

            Select Case SelNode.Name
                Case "tvlv-geraet", "tvlv-geraet_HX", "tvlv-geraet_MX", "tvlv-geraet_X0", "tvlv-geraet_X1"
                    'Meldung unten: xxx
                    If CallerIsLv2 = False Then
                        DoEditModeNew()
                    End If

                Case Else
                    If CallerIsLv2 = False Then
                        DoEditModeAll()
                        If (InStr(1, SelNode.Name, "tvlv-geraet_HX", 1) = 1) Then
                            ' Splits a device key on "_" so that aryKey(2) holds the third part;
                            ' for a key ending in "_31", that part is "31", which is in the list
                            ' below.
                            aryKey = Split(SelNode.Name, "_", -1, CompareMethod.Text)

                            Select Case aryKey(2)
                                Case "0E", "31", "33", "35", "3D", "24", "63"   'see remark in els5F-mnuEdit_WriteData_Click()
                                    ' Jumps to the label at the end of this Case, so the listed
                                    ' device types never get the WriteData, ReadEvents and x4 menu
                                    ' items shown.
                                    GoTo DoEditModeUpdateMenues 'ELS 6.40+
                            End Select

                            mEditXx_Visible(mEdit_x4) = True            'active Lv2-Branch is not active any more, compare in mnuEdit_WriteData_Click()

                            mEditX_Visible(mEdit_WriteData) = True     'active Lv2-Branch is not active any more, compare in mnuEdit_WriteData_Click()
                            mEditX_Visible(mEdit_ReadEvents) = True    'active Lv2-Branch is not active any more, compare in mnuEdit_WriteData_Click()

                            ' DEFAULT_ELS_VERSION decides whether only lv1's selection is cleared
                            ' or both lists are unselected through lv12_Unselect.
                            If DEFAULT_ELS_VERSION Then
                                lv1.UnSelectAll()
                            Else
                                Call lv12_Unselect(False) 'active Lv2-Branch is not active any more, VERSIONREM
                            End If

                        ElseIf (InStr(1, SelNode.Name, "tvlv-geraet_MX", 1) = 1) Then
                            mEditXx_Visible(mEdit_x1) = True            'active Lv2-Branch is not active any more, compare in mnuEdit_Connect_Click()
                            mEditX_Visible(mEdit_Connect) = True       'active Lv2-Branch is not active any more, compare in mnuEdit_Connect_Click()

                            If DEFAULT_ELS_VERSION Then
                                lv1.UnSelectAll()
                            Else
                                Call lv12_Unselect(False) 'active Lv2-Branch is not active any more, VERSIONREM
                            End If

                        End If
                    End If
DoEditModeUpdateMenues: 'ELS 6.40+
            End Select

            ' The help context depends on the exact node name and is set only under
            ' DEFAULT_ELS_VERSION; any deeper device node falls to 4210.
            If DEFAULT_ELS_VERSION Then
                Select Case SelNode.Name
                    Case "tvlv-geraet_HX"
                        Me.HelpContextID = 4231
                    Case "tvlv-geraet_MX"
                        Me.HelpContextID = 4241

                    Case "tvlv-geraet_X0"
                        Me.HelpContextID = 4251

                    Case "tvlv-geraet_X1"
                        Me.HelpContextID = 4246

                    Case Else
                        Me.HelpContextID = 4210
                End Select
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-rfnm", 1) = 1 Then
            TVLV_FCT.clsElsRfnm.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then
                DoEditModeNew()
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-rf6D", 1) = 1 Then 'ENIQ
            TVLV_FCT.clsEniqRfnm.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then
                DoEditModeNew()
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-gruppe", 1) = 1 Then
            TVLV_FCT.clsGruppe.ShowInLv(SelNode, lv1, lv2)
            If SelNode.Name = "tvlv-gruppe" Then
                If SelNode.GetNodeCount(False) = 0 Then
                    SelNode.Nodes.Add("tvlv-gruppe_x", "-")
                End If
                If CallerIsLv2 = False Then DoEditModeNew()

            Else
                If CallerIsLv2 = False Then DoEditModeAll()
                If (InStr(1, SelNode.Name, "tvlv-gruppe", 1) = 1) Then
                    ' DoEditModeAll has just enabled every item, so the "new" menu item and
                    ' toolbar item 8 are turned off again for group members. Adding a group is
                    ' then possible only on the group category node.
                    mEditX_Enabled(mEdit_EditMode_New) = False   'Gruppe hinzufuegen nur auf Gruppen, Zu Gruppe hinzufuegen nur auf Geraete
                    tbToolBar.Items.Item(8).Enabled = False      'Gruppe hinzufuegen nur auf Gruppen, Zu Gruppe hinzufuegen nur auf Geraete
                    mEditXx_Visible(mEdit_x5) = True           'active Lv2-Branch is not active any more, compare in mnuEdit_GroupMembers_Click()
                    mEditX_Visible(mEdit_GroupMembers) = True  'active Lv2-Branch is not active any more, compare in mnuEdit_GroupMembers_Click()
                    Call lv12_Unselect(False) 'active Lv2-Branch is not active any more, compare in mnuEdit_GroupMembers_Click()
                End If
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-user", 1) = 1 Then
            TVLV_FCT.clsUser.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then DoEditModeNew()

        ElseIf InStr(1, SelNode.Name, "tvlv-ftagkl", 1) = 1 Then
            TVLV_FCT.clsFtag.ShowInLv(SelNode, lv1, lv2)
            If SelNode.Name = "tvlv-ftagkl" Then
                If SelNode.GetNodeCount(False) = 0 Then
                    SelNode.Nodes.Add("tvlv-ftagkl_x", "-")
                End If
                If CallerIsLv2 = False Then DoEditModeNew()
            Else
                If CallerIsLv2 = False Then DoEditModeAll()
                If (InStr(1, SelNode.Name, "tvlv-ftagkl", 1) = 1) Then
                    Call lv12_Unselect(False)   'active Lv2-Branch is not active any more, compare in lv1X_Click()
                End If
            End If

        ElseIf InStr(1, SelNode.Name, "tvlv-szeit", 1) = 1 Then
            TVLV_FCT.clsSzeit.ShowInLv(SelNode, lv1, lv2)
            If CallerIsLv2 = False Then DoEditModeNew()

        ElseIf InStr(1, SelNode.Name, "tvlv-trspndr", 1) = 1 Then
            TVLV_FCT.clsTrspndr.ShowInLv(SelNode, SearchInLv2, lv1, lv2)
            If CallerIsLv2 = False Then
                If SelNode.Name = "tvlv-trspndr" Then
                    DoEditModeNone()
                Else
                    DoEditModeNew()
                End If
            End If
            aryKey = Split(SelNode.Name, "_", -1, CompareMethod.Text)
            ' An empty second key part means the "tvlv-trspndr" category itself: the type number
            ' is reset to -1 with an empty name. Otherwise the part is parsed as a number and its
            ' name is taken from column 4 of ELS_5.xFeld.
            Typ = TVLV_FCT.tvlv_SplitX(SelNode.Name, 1)
            If (Typ = "") Then
                STAMM1.xUsedStammTypNr = -1
                STAMM1.xUsedStammTyp = ""
            Else
                STAMM1.xUsedStammTypNr = ELS5_FCT.valI(Typ, False)
                STAMM1.xUsedStammTyp = ELS_5.xFeld(STAMM1.xUsedStammTypNr, 4)
            End If

            ' Only the menu entry whose index equals the type number is checked; -1 leaves all
            ' five entries unchecked.
            For Ix = 0 To 4
                Me.mStamm_Typen.Item(Ix).Checked = (STAMM1.xUsedStammTypNr = Ix)
            Next Ix

            ' Cut and paste are off on the category node and are enabled per type number on its
            ' children.
            If (SelNode.Name = "tvlv-trspndr") Then
                Call DisableCutAndPaste()
            Else
                Call EnableCutAndPaste(STAMM1.xUsedStammTypNr) 'siehe dom5main.DomBuildTrspndrVar()
            End If

        Else
            ' An unknown key prefix clears lv1, drops all edit modes and empties SelectedKey
            ' before leaving, with a message from MsgBoxDbg.
            lv1.Clear(True)
            Call DoEditModeNone()
            MsgBoxDbg(using2S("Unknown Node.Key: ""#"" in ""#"".!", SelNode.Name, SelNode.Text), MsgBoxStyle.Exclamation, "")
            SelectedKey = ""
            GoTo tv1X_Click_End
        End If

        ' Runs after every recognised category branch, because the root branch and the unknown-key
        ' branch both jump past it.
        Call BuildSelectedKey_lv2()

        ' If the handler produced no list items, all children of the node are removed, including
        ' its "-" placeholder, so the node shows no expand marker. RemoveAt(FirstNode.Index)
        ' always removes the current first child until none are left.
        If lv1.ListItems.Count = 0 Then
            Do While SelNode.GetNodeCount(False) > 0
                SelNode.Nodes.RemoveAt(SelNode.FirstNode.Index)
            Loop
        End If

tv1X_Click_End:
        ' The normal end and the error path both finish here.
        SelNode = Nothing
        Exit Sub

' An error is reported only in debug mode; either way, Resume leads to the normal exit, and the
' lists stay as far as they were filled.
tv1X_Click_Err:
        If DO_DEBUGMODE Then
            MsgBox1("Error in function: tv1X_Click()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "DEBUGMODE")
        End If
        Resume tv1X_Click_End
        Resume Next
    End Sub 'tv1X_Click

    ''' <summary>
    ''' MousePointer 0 means idle and 11 (hourglass) means a pass is running. A click that arrives
    ''' during a pass only beeps and raises NeedToActualizeTv1, and the running pass then repeats
    ''' itself until no such request is left.
    ''' </summary>
    Private Sub tv1_ClickX() Handles tv1.ClickX
        Select Case MousePointer
            Case 0
                az = True
                MousePointer = 11

                If DO_DEBUGMODE Then
                    On Error Resume Next
                    ' Errors are ignored here because SelectedNode can be Nothing, and the status
                    ' text is a debug aid only.
                    sb2.Items.Item(4).Text = (" " & tv1.SelectedNode.Name & " ")
                    On Error GoTo 0
                End If

                'UPGRADE_WARNING: ctrl_lv property lv2.Tag has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                If CStr(lv2.Tag) = "Key_SelStamms" Then
                    ' Moves lv1.lKey off any current key, so the next tv1X_Click cannot skip a
                    ' rebuild because of the "tvlv-root" check.
                    lv1.lKey = "tvlv_refresh" 'see lv1X_Click()
                End If

                tv1X_Click(True, False)

                MousePointer = 0
                az = False

                Do While NeedToActualizeTv1
                    NeedToActualizeTv1 = False
                    Call tv1_ClickX()
                Loop

            Case 11
                ' lv1_ItemClick set Refresh, including also lv12_Unselect() to UnSelect Ctrl
                ' here, on tv1_ClickX called from Windows after lv1_ItemClick(), we may have lost it!
                Call BeepZ()
                NeedToActualizeTv1 = az 'siehe jmOpenProject()
        End Select
    End Sub  'tv1_ClickX
    ''' <summary>
    ''' Finds the last child first and then removes children from last to first, recursing into
    ''' grandchildren before their parent goes. Removing from the end keeps the indices of the
    ''' remaining siblings valid. ParentNode must have at least one child, because FirstNode is used
    ''' without a check; both callers make sure of this.
    ''' </summary>
    Private Sub tv1_RemoveSubNodes(ByVal ParentNode As TreeNode)
        Dim hNode As TreeNode
        Dim Ix As Integer

        hNode = ParentNode.FirstNode
        Do Until hNode.NextNode Is Nothing
            hNode = hNode.NextNode
        Loop

        Do Until hNode Is Nothing
            If hNode.GetNodeCount(False) > 0 Then
                Call tv1_RemoveSubNodes(hNode)
            End If
            ' Index and PrevNode are read before RemoveAt, because the node is detached from its
            ' siblings once it is removed.
            Ix = hNode.Index
            hNode = hNode.PrevNode
            ParentNode.Nodes.RemoveAt(Ix)
        Loop
    End Sub  'tv1_RemoveSubNodes
    'XX-x ELS5.Main1
    Private Sub tv1_BeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tv1.BeforeCollapse
        Call UnloadNewFindTvF(f0)
    End Sub
    Private Sub tv1_AfterCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tv1.AfterCollapse
        Dim hNode As TreeNode

        hNode = e.Node
        ' The root is never reset. Any other node loses its whole subtree and is given the single
        ' "-" placeholder, the same shape tv1X_Click gives an empty category node.
        If hNode.Name = "tvlv-root" Then Exit Sub

        If hNode.GetNodeCount(False) > 0 Then
            Call tv1_RemoveSubNodes(hNode)
        End If

        Call hNode.Nodes.Add((hNode.Name & "_x"), "-")
    End Sub  'tv1_AfterCollapse

    ''' <summary>
    ''' Acts only on a node without children. The node is taken as editable when its key part 0
    ''' names the category and the next part is non-empty: part 2 for devices and part 1 for areas,
    ''' groups and ftagkl. Other categories never start editing.
    ''' </summary>
    Private Sub tv1_DblClick() Handles tv1.DblClick
        Dim Parent As String
        Dim GD As String
        Dim Bus As String

        Dim DoEditModeEdit As Boolean

        '- treeView-item may be expanded (or not), if so,
        '  action is done on next ctrl_branch (if visible)

        If tv1.SelectedNode.GetNodeCount(False) = 0 Then

            Parent = TVLV_FCT.tvlv_SplitX(tv1.SelectedNode.Name, 0)
            GD = TVLV_FCT.tvlv_SplitX(tv1.SelectedNode.Name, 1)
            Bus = TVLV_FCT.tvlv_SplitX(tv1.SelectedNode.Name, 2)
            If (Parent = "tvlv-area") Then
                DoEditModeEdit = (GD <> "")    'Area_name
            ElseIf (Parent = "tvlv-geraet") Then
                DoEditModeEdit = (Bus <> "")    'Atc_name
            ElseIf (Parent = "tvlv-gruppe") Then
                DoEditModeEdit = (GD <> "")    'Atc_name
            ElseIf (Parent = "tvlv-ftagkl") Then
                DoEditModeEdit = (GD <> "")
            End If
            If (DoEditModeEdit = True) Then
                ' The double click follows the Edit menu's enabled state and beeps instead when
                ' that item is disabled.
                If (Me.mEdit_EditMode_Edit.Enabled = True) Then
                    Call mEdit_EditMode_Edit_Click(Me.mEdit_EditMode_Edit, New System.EventArgs)
                Else
                    Call BeepZ()
                End If
            End If

        End If
    End Sub  'tv1_DblClick

    '------------------------------------------------------------------
    '- aufgerufen für TVLVDelNode() [COMM.TVLV_SUB]
    '------------------------------------------------------------------
    Public Sub Remove_lv1tv1(ByVal tvlvKey As String)
        ' Removes the entry with this key from both tv1 and lv1, each only where it exists; a tree
        ' node without a parent, such as the root, stays in the tree.
        Dim hNode As TreeNode
        Dim Ix As Integer

        hNode = tv1.FindNode(tvlvKey)
        If hNode IsNot Nothing Then
            Ix = hNode.Index
            If hNode.Parent IsNot Nothing Then
                hNode.Parent.Nodes.RemoveAt(Ix)
            End If
        End If
        If lv1.ItemExists(tvlvKey) Then
            Ix = lv1.ListItems.Item(tvlvKey).Index
            lv1.ListItems.RemoveAt(Ix)
        End If
    End Sub  'Remove_lv1tv1

    Private Sub UnExpand_tv1()
        Dim OldNode As Boolean

        ' Notes whether the selection was on some node other than the root before everything is
        ' reset to the root.
        OldNode = (tv1.SelectedNode.Name <> "tvlv-root")

        ' Collapses each category under RootNode; an error from a node that is missing or
        ' unexpected is ignored, so the remaining categories are still handled.
        On Error Resume Next
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-trspndr"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-szeit"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-ftagkl"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-user"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-gruppe"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_X0"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_X1"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_MX"))
        ' USE_AREA_ZUO decides which pair of categories is collapsed: area and hheld, or geraet_HX
        ' and geraet.
        If USE_AREA_ZUO Then
            Call NodeUnExpand(RootNode.Nodes.Item("tvlv-area"))
            Call NodeUnExpand(RootNode.Nodes.Item("tvlv-hheld"))
        Else
            Call NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_HX"))
            Call NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet"))
        End If
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-line"))
        Call NodeUnExpand(RootNode.Nodes.Item("tvlv-zzone"))
        On Error GoTo 0

        ' The lists are rebuilt only if the selection moved away from another node; when the root
        ' was already selected, lv1 already holds the root listing.
        Call tv1.NodeSelect(RootNode)
        If (OldNode = True) Then
            Call tv1X_Click(False, False)
        End If
    End Sub  'UnExpand_tv1

    ''' <summary>
    ''' Does nothing when the key is not in the tree. Otherwise it selects the node, optionally
    ''' collapses it, rebuilds the lists and then optionally expands it, in that order, so the
    ''' expansion sees the newly built state.
    ''' </summary>
    Public Sub Select_tv1(ByVal tv1Key As String, ByVal UnexpandNode As Boolean, ByVal ExpandNode As Boolean)
        Dim hNode As TreeNode

        hNode = tv1.FindNode(tv1Key)
        If (hNode IsNot Nothing) Then

            Call tv1.NodeSelect(hNode)
            If (UnexpandNode = True) Then
                Call NodeUnExpand(hNode)
            End If
            Call tv1X_Click(False, False)
            If (ExpandNode = True) Then
                Call NodeExpand(hNode)
            End If
            ' UPGRADE_NOTE: Object hNode may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            hNode = Nothing
        End If
    End Sub  'Select_tv1

    ''' <summary>
    ''' Unless tv1ClickOnly is True, the selected node is collapsed and lv1.lKey is set to a value
    ''' that forces the handlers to rebuild. SearchInLv2 is passed as both flags, so a refresh that
    ''' searches lv2 leaves the edit mode unchanged and then calls lv2X_Click. Afterwards, lKey is
    ''' set back to the selected node's name.
    ''' </summary>
    Public Sub Refresh_tv1(ByVal SearchInLv2 As Boolean, ByVal ReLoadLv2 As Boolean, ByVal tv1ClickOnly As Boolean)
        If (tv1ClickOnly = False) Then
            If (tv1.SelectedNode.GetNodeCount(False) > 0) Then
                Call NodeUnExpand(tv1.SelectedNode)
            End If

            If ReLoadLv2 = True Then
                lv1.lKey = "tvlv_refresh"
            Else
                lv1.lKey = "tvlv_slist"
            End If
        End If
        Call tv1X_Click(SearchInLv2, SearchInLv2)
        lv1.lKey = tv1.SelectedNode.Name
        If (SearchInLv2 = True) Then
            Call lv2X_Click()
        End If
    End Sub  'Refresh_tv1

    'XX-x ELS5.Main1
    Private Sub tv1_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tv1.AfterExpand
        ' Expanding and collapsing (see tv1_BeforeCollapse) both call UnloadNewFindTvF(f0) before
        ' the tree changes.
        Call UnloadNewFindTvF(f0)
    End Sub
End Class
