Option Strict Off
Option Explicit On

Partial Friend Class els5F
    Inherits System.Windows.Forms.Form


    Private Sub lv1X_Click()
        '----------------------------------------------------------------------------------------------------------------------------''
        If lv1.SelectedItem Is Nothing Then
            ' A right-click into an empty list starts new-entry edit mode. lv1RightButton is set
            ' from the last mouse-down.
            If (lv1RightButton = True) And (lv1.ListItems.Count = 0) Then
                DoEditModeNew()
            End If
            Exit Sub
        End If
        '----------------------------------------------------------------------------------------------''
        On Error GoTo lv1X_Click_Error
        '----------------------------------------------------------------------------------------------''
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim lvItemX As String
        Dim lvItemA() As String
        Dim lKeyLv2 As String
        Dim ignorIniMultiSelect As Boolean

        Dim ShiftIsSelected As Boolean
        Dim BaseKeyNow As String

        Dim KeyIsSelected As Boolean
        Dim KeyIsMultiSele As Boolean
        Dim DbError As Boolean
        Dim sw As Boolean
        Dim n As Integer

        '----------------------------------------------------------------------------------------------''
        lvItem = lv1.SelectedItem
        ' True when the clicked item reports Selected = False; this same value is passed as the
        ' selection flag for the matching lv2 key below.
        KeyIsSelected = (lvItem.Selected = False)

        KeyIsMultiSele = IsMultiSelect_lv12(lv1, ignorIniMultiSelect)
        '----------------------------------------------------------------------------------------------''
        If Not ignorIniMultiSelect Then
            ShiftIsSelected = lv1.ShiftSelected
        ElseIf DEFAULT_ELS_VERSION Then
            ' In the default version, a tree node whose name starts with "tvlv-geraet"
            ' (case-insensitive) turns select-all into a per-key Shift walk.
            If InStr(1, tv1.SelectedNode.Name, "tvlv-geraet", CompareMethod.Text) = 1 Then
                ignorIniMultiSelect = False
                ShiftIsSelected = True
            End If
        End If
        '----------------------------------------------------------------------------------------------''
        lvItemX = lvItem.Name
        ' lv1 names split on "_", while lv2 names split on "-" (see SelectInLv1). The two key
        ' formats must stay distinct.
        lvItemA = Split(lvItemX, "_", , CompareMethod.Text)

        BaseKeyNow = BuildLv2Key(lvItemA, True, DbError)

        If Not DbError Then

            lKeyLv2 = BaseKeyNow

            ' Runs at most twice. The second pass sets ShiftIsSelected, and the exit test after it
            ' always leaves, so a mismatch in counts gets exactly one retry.
            Do
                If (ignorIniMultiSelect = True) Then
                    lv2.SelectAll()
                ElseIf (ShiftIsSelected = True) Then

                    n = 0
                    For i As Integer = 0 To lv1.SelectCount - 1
                        lvItem = lv1.SelectedItems(i)
                        lvItemX = lvItem.Name
                        lvItemA = Split(lvItemX, "_", , CompareMethod.Text)
                        BaseKeyNow = BuildLv2Key(lvItemA, False, DbError)
                        If DbError Then
                            ' Leaving here skips BuildSelectedKey_lv2 and EnableEditDomcom, so lv2
                            ' keeps whatever keys were selected before the failure.
                            Exit Sub
                        End If
                        ' The clicked item's own key is skipped here because it is selected after
                        ' the loop, with True as the last argument.
                        If BaseKeyNow <> lKeyLv2 Then
                            ' n counts only keys other than the anchor. The third argument is
                            ' False for the first such key and True from the second on.
                            incrI(n, 1)
                            sw = lvItem.Selected
                            lv2.SelectKeyItem(BaseKeyNow, sw = False, n > 1, False)
                        End If
                    Next
                    lvItem = Nothing
                End If
                '----------------------------------------------------------------------------------------------------------'
                lv2.SelectKeyItem(lKeyLv2, KeyIsSelected, KeyIsMultiSele, True)
                '----------------------------------------------------------------------------------------------------------'
                If (ignorIniMultiSelect = True) Or (ShiftIsSelected = True) OrElse
                   (lv1.SelectCount = lv2.SelectCount) OrElse (tv1.SelectedNode.Name = "tvlv-root") Then Exit Do

                ' The first pass did not leave lv1 and lv2 with equal selection counts, so the
                ' retry walks every selected lv1 item as if Shift were held.
                ShiftIsSelected = True
                '----------------------------------------------------------------------------------------------------------'
            Loop
            ' SelectedKey is taken from lv2 only after both lists are in step.
            BuildSelectedKey_lv2()
            '----------------------------------------------------------------------------------------------------------'
            EnableEditDomcom()
        End If
        '----------------------------------------------------------------------------------------------------------'
lv1X_Click_Exit:
        Exit Sub
        '----------------------------------------------------------------------------------------------------------'
lv1X_Click_Error:
        ' Error 35600 raised while lv2 has no page is dropped without a message. Every other error
        ' is shown.
        If (Err.Number = 35600) AndAlso (lv2.PageCount < 1) Then
            Resume lv1X_Click_Exit
        End If
        MsgBoxDbg("Error in function: lv1X_Click()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume lv1X_Click_Exit
    End Sub

    Private Sub lv1_ClickX() Handles lv1.ClickX
        ' 11 shows the hourglass and 0 restores the default pointer. lv1X_Click handles its own
        ' errors, so the reset below is reached.
        MousePointer = 11
        If DO_DEBUGMODE Then
            ' Skips errors when nothing is selected or the status strip has fewer than six items.
            On Error Resume Next
            sb2.Items(5).Text = " " & lv1.SelectedItem.Name & " "
            On Error GoTo 0
        End If
        lv1X_Click()
        MousePointer = 0
    End Sub

    Private Sub lv1X_DblClick()
        Dim lvKey As String
        Dim nKey As String
        Dim n1 As System.Windows.Forms.TreeNode
        Dim n2 As System.Windows.Forms.TreeNode

        If lv1.SelectedItem Is Nothing Then Exit Sub

        '----------------------------------------------------------------------------------------------------------- 
        On Error GoTo Lv1X_DblClick_Error
        '-----------------------------------------------------------------------------------------------------------
        lvKey = lv1.SelectedItem.Name
        nKey = lv1.lKey

        ' An item without its own tree node falls back to the node for lv1.lKey. That node is
        ' expanded if it has children, otherwise the action is treated as a double-click in lv2.
        n1 = tv1.FindNode(lvKey)
        If n1 Is Nothing Then
            n2 = tv1.FindNode(nKey)
            If Not n2 Is Nothing Then
                tv1.NodeSelect(n2)
                If Not n2.IsExpanded Then
                    If n2.GetNodeCount(False) > 0 Then
                        ELS5_FCT.NodeExpand(n2)
                    Else
                        BuildSelectedKey_lv2()
                        lv2_DblClick()
                    End If

                End If

            ElseIf (nKey = "tvlv-seltrspndr") Then
                BuildSelectedKey_lv2()
                lv2_DblClick()
            End If
        End If
        '-----------------------------------------------------------------------------------------------------------'
        If n1 Is Nothing Then n1 = tv1.FindNode(lvKey)
        If n1 Is Nothing Then Exit Sub
        '-----------------------------------------------------------------------------------------------------------'
        tv1.NodeSelect(n1)
        tv1X_Click(False, False)
        '-----------------------------------------------------------------------------------------------------------'
Lv1X_DblClick_Exit:
        Exit Sub
        '-----------------------------------------------------------------------------------------------------------'
Lv1X_DblClick_Error:
        ' Unlike the single-click handler, errors are shown only in debug mode.
        If DO_DEBUGMODE Then MsgBoxDbg("Error in function: lv1X_DblClick()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume Lv1X_DblClick_Exit
    End Sub

    Private Sub lv1_DblClick() Handles lv1.DblClick
        MousePointer = 11
        lv1X_DblClick()
        MousePointer = 0
    End Sub

    Private Sub BuildSelectedKey_lv2()
        ' SelectedKey stays empty when lv2 has no item or its current item is not actually
        ' Selected.
        If lv2.SelectedItem Is Nothing Then
            SelectedKey = ""

        ElseIf lv2.SelectedItem.Selected = False Then
            SelectedKey = ""

        Else
            SelectedKey = lv2.SelectedItem.Name
        End If
        lv2_RefreshTitle()
    End Sub

    ''' <summary>
    ''' Maps the first "-" segment of an lv2 name to the lv1 key. An unknown prefix, or "S" with an
    ''' unhandled lv2.Tag, beeps and returns "". DbError is set only by the device, master and
    ''' holiday lookups.
    ''' </summary>
    Private Function BuildLv1Key(ByVal SplitKey() As String, ByVal xKey As String, ByVal DoEditMode As Boolean,
                                 ByRef DbError As Boolean) As String
        Dim BaseStr As String
        BuildLv1Key = ""
        BaseStr = SplitKey(0)
        Select Case BaseStr
            Case "D"
                BuildLv1Key = tvlvDeviceKey(xKey, lv1.lKey, DbError)

            Case "G"
                BuildLv1Key = tvlvGruppeKey(xKey)

            Case "S"
                ' "S" is ambiguous, so the list type stored in lv2.Tag decides which key builder
                ' is used.
                Select Case CStr(lv2.Tag)
                    Case "Key_Stamms", "Key_SelStamms"
                        BuildLv1Key = tvlvStammKey(xKey, DbError)

                    Case "Key_Sommerzeit"
                        BuildLv1Key = tvlvSzeitKey(xKey)

                    Case Else
                        BeepZ()
                End Select

            Case "FTKL"
                BuildLv1Key = tvlvFTagKlKey(xKey)

            Case "FTAG"
                BuildLv1Key = tvlvFtagKey(xKey, DbError)

            Case "U"
                BuildLv1Key = tvlvUserKey(xKey)

            Case "Z"
                BuildLv1Key = tvlvZzoneKey(xKey)

            Case "LINE"
                BuildLv1Key = tvlvLineKey(xKey)

            Case "STYP"
                BuildLv1Key = tvlvTransponderKey(xKey)

            Case "RF2D"
                BuildLv1Key = tvlvRfnmKey(xKey)

            Case "RF6D"
                BuildLv1Key = tvlvRfnm6DKey(xKey)

            Case Else
                '------------------------------------------------------------------------------------------------------------------'
                BeepZ()
                '------------------------------------------------------------------------------------------------------------------'
        End Select
    End Function


    ''' <summary>
    ''' Mirror of lv1X_Click from lv2 to lv1, with the same two-pass retry but without the
    ''' version-specific override.
    ''' </summary>
    Private Sub SelectInLv1()
        '----------------------------------------------------------------------------------------------------------- 

        Dim KeyIsSelected As Boolean
        Dim KeyIsMultiSele As Boolean
        Dim ignorIniMultiSelect As Boolean
        Dim ShiftIsSelected As Boolean
        Dim lKeyLv1 As String
        Dim BaseKeyNow As String
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim lvItemX As String
        Dim lvItemA() As String
        Dim DbError As Boolean
        Dim sw As Boolean
        Dim n As Integer

        '----------------------------------------------------------------------------------------------------------- 
        If lv2.SelectedItem Is Nothing Then Exit Sub

        '----------------------------------------------------------------------------------------------------------- 
        On Error GoTo SelectInLv1_Error
        '----------------------------------------------------------------------------------------------------------- 
        lvItem = lv2.SelectedItem
        lvItemX = lvItem.Name
        lvItemA = Split(lvItemX, "-", , CompareMethod.Text)
        KeyIsSelected = (lvItem.Selected = False)
        KeyIsMultiSele = IsMultiSelect_lv12(lv2, ignorIniMultiSelect)

        If Not ignorIniMultiSelect Then
            ShiftIsSelected = lv2.ShiftSelected
        End If
        BaseKeyNow = BuildLv1Key(lvItemA, lvItemX, True, DbError)

        If DbError Then Exit Sub

        lKeyLv1 = BaseKeyNow
        Do
            If (ignorIniMultiSelect = True) Then
                lv1.SelectAll()

            ElseIf (ShiftIsSelected = True) Then
                n = 0
                For i As Integer = 0 To lv2.SelectCount - 1
                    lvItem = lv2.SelectedItems.Item(i)
                    lvItemX = lvItem.Name
                    lvItemA = Split(lvItemX, "-", , CompareMethod.Text)
                    BaseKeyNow = BuildLv1Key(lvItemA, lvItemX, False, DbError)
                    If DbError Then Exit Sub

                    If BaseKeyNow <> lKeyLv1 Then
                        incrI(n, 1)
                        sw = lvItem.Selected
                        lv1.SelectKeyItem(BaseKeyNow, sw = False, n > 1, False)
                    End If
                Next
                lvItem = Nothing
            End If
            '----------------------------------------------------------------------------------------------------------- 
            lv1.SelectKeyItem(lKeyLv1, KeyIsSelected, KeyIsMultiSele, True)
            '----------------------------------------------------------------------------------------------------------- 
            If (ignorIniMultiSelect = True) Or (ShiftIsSelected = True) OrElse
                (lv2.SelectCount = lv1.SelectCount) OrElse (tv1.SelectedNode.Name = "tvlv-root") Then Exit Do

            ShiftIsSelected = True
            '----------------------------------------------------------------------------------------------------------- 
        Loop
        ' Keeps the normal path from falling into the error handler.
        Exit Sub
        '----------------------------------------------------------------------------------------------------------- 
SelectInLv1_Error:
        MsgBoxDbg("Error in function: SelectInLv1()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume SelectInLv1_Exit
        '----------------------------------------------------------------------------------------------------------- 
SelectInLv1_Exit:
        '----------------------------------------------------------------------------------------------------------- 
    End Sub

    Private Sub lv1_MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Handles lv1.MouseDownX

        ' 2 is the right mouse button. The value is remembered for the next click event.
        lv1RightButton = (Button = 2)
    End Sub

    ''' <summary>
    ''' DragIsOk is only ever set to True, so for any other key the caller's value stands. Each case
    ''' requires a key segment to be non-empty.
    ''' </summary>
    Private Sub lv1_xStartDrag(ByRef DragIsOk As Boolean) Handles lv1.xStartDrag
        Dim lvItem As System.Windows.Forms.ListViewItem
        '-------------------------------------------------------------------------------------------------------------------'
        lvItem = lv1.SelectedItem
        If lvItem Is Nothing Then Exit Sub
        '-------------------------------------------------------------------------------------------------------------------'
        If DO_DEBUGMODE Then
            sb2.Items(5).Text = " " & lvItem.Name & " "
        End If
        '-------------------------------------------------------------------------------------------------------------------'
        Select Case tvlv_SplitX(lvItem.Name, 0)

            Case "tvlv-geraet"
                Select Case tvlv_SplitX(lvItem.Name, 1)
                    ' X0/X1 device keys need segment 3, while MX/HX device keys need segment 5.
                    Case "X0", "X1"
                        '-------------------------------------------------------------------------------------------------------------------'
                        If tvlv_SplitX(lvItem.Name, 3) <> "" Then DragIsOk = True
                    Case "MX", "HX"
                        '-------------------------------------------------------------------------------------------------------------------'
                        If tvlv_SplitX(lvItem.Name, 5) <> "" Then DragIsOk = True
                End Select
                Exit Sub

            Case "tvlv-trspndr"
                '-------------------------------------------------------------------------------------------------------------------'
                If tvlv_SplitX(lvItem.Name, 2) <> "" Then DragIsOk = True
                Exit Sub

                '-------------------------------------------------------------------------------------------------------------------'
            Case "tvlv-area"
                '-------------------------------------------------------------------------------------------------------------------'
                If tvlv_SplitX(lvItem.Name, 4) <> "" Then DragIsOk = True

        End Select
    End Sub

    Private Sub lv1_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv1.xStartFind

        ' A new search clears both selections first. Find-next keeps them so the search continues
        ' from the current position.
        If FindNext = False Then
            lv1.UnSelectAll()
            lv2.UnSelectAll()
        End If
        Call Find_lv(Me, f1, lv1, FindNext)
        ' Set on every call, including find-next.
        findlvF_loaded = True
    End Sub


End Class
