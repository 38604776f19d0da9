' Fills tree nodes lazily: a node that holds only a child whose name ends in "_x" is treated as
' not yet loaded, and expanding it replaces that child with real children. The node's name prefix
' picks the domain class whose ShowInLv fills the shared list lvX, and each item in lvX then
' becomes a child node with a chosen icon. Device children of a top-level device node may
' themselves get a new "_x" child, so loading repeats level by level as the user expands. Errors
' and aborted device queries all leave through one exit block that restores the pointer.
Imports exio5.pgbms
Imports skmain5.dbfunc1
Imports skmain5.mathfunc1
Imports tvlvMain5.TVLV_FCT
Imports cyvilor.util_editbox1
Imports cyvilor.util_lv1
Imports exio5.pgconvol
Imports skmain5.util_fmt2
Imports tvlvMain5.TV1_MAIN
Imports cyvilor.util_color1
Imports cyvilor.status_dlg
Imports cyvilor.util_img1
Imports cyvilor.util_gen1
Partial Class els5F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs before the node opens, so the children added here are shown as soon as it expands; a
    ''' node with real children is left untouched.
    ''' </summary>
    Private Sub tv1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeExpand
        Dim xKeys() As String
        Dim xlKeys() As String
        Dim xlKey As String
        Dim xN As TreeNode
        Dim xN0 As TreeNode
        Dim iCAO As Integer
        Dim bHasChildren As Boolean
        Dim bAbort As Boolean
        Dim sTyp As String
        Dim iPtr_Norm As Integer
        Dim iMp As Integer

        xN = e.Node

        ' Set after reading e.Node, so xN is already assigned when the error path reaches the exit
        ' block.
        On Error GoTo tv1_Expand_Error
        ' Exactly one child whose name ends in "_x" means the node is still unloaded; after
        ' loading, the check fails and later expands skip straight to the final Exit Sub.
        If xN.GetNodeCount(False) = 1 _
        And Microsoft.VisualBasic.Strings.Right(xN.FirstNode.Name, Len("_x")) = "_x" Then
            ' The old pointer value is saved here and put back at tv1_Expand_Exit on every path,
            ' including errors.
            iMp = MousePointer
            MousePointer = 11
            ' The "_x" child is removed first, so only real items remain under the node after
            ' loading.
            xN.Nodes.RemoveAt(xN.FirstNode.Index)

            ' xKeys is used only for its length: a name with no "_" gives UBound 0, and only such
            ' nodes get "_x" children for device items.
            xKeys = Split(xN.Name, "_", -1, CompareMethod.Text)
            ' InStr returning 1 makes this a case-insensitive prefix test, so a longer name
            ' starting with "tvlv-line" also matches.
            If InStr(1, xN.Name, "tvlv-line", vbTextCompare) = 1 Then
                ' lvX is shared by every branch: it is rekeyed and filled by ShowInLv, then read
                ' back item by item to build the child nodes.
                lvX.lKey = "tvlv_slist"
                clsLine.ShowInLv(xN, lvX, lv2)
                With lvX
                    For iCAO = 0 To .ListItems.Count - 1
                        xN0 = xN.Nodes.Add(.ListItems(iCAO).name, .ListItems(iCAO).Text, ICON_LINE)
                        xN0.selectedimageindex = ICON_LINE
                    Next
                End With
            ElseIf InStr(1, xN.Name, "tvlv-area", vbTextCompare) = 1 Then
                lvX.lKey = "tvlv_slist"
                clsArea.ShowInLv(xN, lvX, lv2)
                With lvX
                    For iCAO = 0 To .ListItems.Count - 1
                        xN0 = xN.Nodes.Add(.ListItems(iCAO).name, .ListItems(iCAO).Text, .ListItems(iCAO).ImageIndex)
                        xN0.selectedimageindex = .ListItems(iCAO).ImageIndex
                    Next
                End With
            ElseIf InStr(1, xN.Name, "tvlv-geraet", vbTextCompare) = 1 Then
                lvX.lKey = "tvlv_slist"
                clsGeraet.ShowInLv(xN, False, lvX, lv2)
                With lvX
                    For iCAO = 0 To .ListItems.Count - 1
                        ' Item names are expected to have at least two "_" parts; the second picks
                        ' the icon, and for "HX" the third refines it.
                        xlKeys = Split(.ListItems(iCAO).name, "_", -1, CompareMethod.Text)
                        xlKey = xlKeys(1)
                        Select Case xlKey
                            Case "HX"
                                iPtr_Norm = 4 'HausInstallation
                                ' Example: an item whose name splits into three parts, the second
                                ' "HX" and the third "0E", gets icon 43; with only two parts the
                                ' version flags below decide between 40 and 4.
                                If UBound(xlKeys) > 1 Then
                                    Select Case xlKeys(2)
                                        Case "08", "09" 'CAMERA
                                            iPtr_Norm = 40
                                        Case "0E" 'SOUND
                                            iPtr_Norm = 43
                                        Case "24" 'HEIZUNG
                                            iPtr_Norm = 57
                                        Case "31" 'Fenster
                                            iPtr_Norm = 57
                                        Case "33" 'Steckdosen
                                            iPtr_Norm = 57
                                        Case "35" 'Dimmer
                                            iPtr_Norm = 57
                                        Case "3D" 'Jalous
                                            iPtr_Norm = 57
                                        Case "63" 'RCDetection
                                            iPtr_Norm = 57
                                        Case Else
                                            iPtr_Norm = 4
                                    End Select
                                Else
                                    If ELS_5.OEM_VERSION Or ELS_5.BUT_VERSION Or ELS_5.ACM_VERSION _
                                    Or ELS_5.PRO_VERSION Then
                                        iPtr_Norm = 40
                                    Else
                                        iPtr_Norm = 4
                                    End If
                                End If
                            Case "MX"
                                iPtr_Norm = 17
                            Case "X1"
                                iPtr_Norm = 29 'Local_TRSP
                            Case "X0"
                                iPtr_Norm = 30 'Remote_TRSP
                            Case Else
                                iPtr_Norm = 7 'default = defekt
                        End Select
                        ' The chosen index is used for both the normal and the selected image, so
                        ' the icon stays the same when the node is selected.
                        xN0 = xN.Nodes.Add(.ListItems(iCAO).name, .ListItems(iCAO).Text, iPtr_Norm)
                        xN0.selectedimageindex = iPtr_Norm

                        'Check if EXPAND image should be drawn.
                        If UBound(xKeys) < 1 Then
                            'Expand ID not already set, check if any child exists.
                            xlKeys = Split(.ListItems(iCAO).name, "_", -1, CompareMethod.Text)
                            bHasChildren = False
                            ' The last name part is tested, not the second one; for a two-part
                            ' name like "…_HX" these are the same.
                            sTyp = xlKeys(UBound(xlKeys))
                            Select Case sTyp
                                Case "MX"
                                    ' DeviceTypExists also sets bAbort; when it is set, loading
                                    ' stops at once and the nodes added so far stay in place.
                                    bHasChildren = DEVICE1.DeviceTypExists("'0A','0B'", bAbort)
                                    If bAbort Then GoTo tv1_Expand_Exit
                                Case "HX"
                                    bHasChildren = DEVICE1.DeviceTypExists("'04','05','06','07','08','09'", bAbort)
                                    If bAbort Then GoTo tv1_Expand_Exit
                            End Select

                            If bHasChildren Then
                                ' A "-" child named with "_x" is what makes this node count as
                                ' unloaded on its own first expand.
                                xN0.Nodes.Add(.ListItems(iCAO).name & "_x", "-")
                            End If
                        End If
                    Next
                End With
            ElseIf InStr(1, xN.Name, "tvlv-gruppe", vbTextCompare) = 1 Then
                lvX.lKey = "tvlv_slist"
                clsGruppe.ShowInLv(xN, lvX, lv2)
                With lvX
                    For iCAO = 0 To .ListItems.Count - 1
                        xN0 = xN.Nodes.Add(.ListItems(iCAO).name, .ListItems(iCAO).Text, ICON_GRUPPE)
                        xN0.selectedimageindex = ICON_GRUPPE
                    Next
                End With
            ElseIf InStr(1, xN.Name, "tvlv-ftagkl", vbTextCompare) = 1 Then
                lvX.lKey = "tvlv_slist"
                clsFtag.ShowInLv(xN, lvX, lv2)
                With lvX
                    For iCAO = 0 To .ListItems.Count - 1
                        xN0 = xN.Nodes.Add(.ListItems(iCAO).name, .ListItems(iCAO).Text, ICON_KALENDER)
                        xN0.selectedimageindex = ICON_KALENDER
                    Next
                End With
            ElseIf InStr(1, xN.Name, "tvlv-trspndr", vbTextCompare) = 1 Then
                lvX.lKey = "tvlv_slist"
                clsTrspndr.ShowInLv(xN, False, lvX, lv2)
                With lvX
                    For iCAO = 0 To .ListItems.Count - 1
                        ' Called once per item with the same arguments, so every transponder child
                        ' gets the same icon.
                        iPtr_Norm = STAMM1.Select_Trsp_Icon("", False)
                        xN0 = xN.Nodes.Add(.ListItems(iCAO).name, .ListItems(iCAO).Text, iPtr_Norm)
                        xN0.selectedimageindex = iPtr_Norm
                    Next
                End With
            Else
                ' An unknown prefix adds no children, so the node ends empty and the exit block
                ' below handles it.
                ELS5_FCT.MsgBoxDbg(USINGX.using2S("Unknown xNode.Key: ""#"" in ""#"".!", xN.Name, xN.Text), _
                    MsgBoxStyle.Exclamation, "")
            End If

tv1_Expand_Exit:
            If Not xN Is Nothing Then
                ' If loading yielded no children, for example on an unknown prefix, an empty list
                ' or an abort before the first add, tv1.ClearExpand is called.
                If xN.GetNodeCount(False) = 0 Then
                    tv1.ClearExpand()
                End If
            End If
            MousePointer = iMp
            Exit Sub
        End If
        Exit Sub
tv1_Expand_Error:
        ' Any runtime error, such as an item name with no "_", shows the error text and then
        ' continues at the exit block so the pointer is still restored.
        ELS5_FCT.MsgBoxDbg("Error in function: tv1_Expand()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume tv1_Expand_Exit
        Resume Next
    End Sub
End Class
