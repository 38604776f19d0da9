''' <summary>
''' Three classes each add one root node in Class_Init and, through ShowInLv, fill the lv1 and lv2
''' list views when that node is chosen. ShowInLv picks a handler from the number of underscores in
''' the node key. Each handler compares lv1.lKey with its own key to avoid reloading, and writes the
''' key back only after the load succeeds; the value "tvlv_slist" marks a call where lv2 is left
''' untouched. TrspndrCls queries the quadalin tables so that it lists only the Stamm types that
''' exist and that the current user may access.
''' </summary>
Friend Class TrspndrCls
    Private TrspndrDesc As String

    Function StammTyp_Exists(ByVal sTyp As String, ByRef DbError As Boolean) As Boolean
        Dim wTable As String = "quadalin.Stamm_Typen"
        Dim wField As String = "Beschreibung"
        Dim wWhere As String = using1S("where StammTyp=#", AddHk(sTyp))
        Dim Desc As String = Get_Field(wTable, wField, wWhere, DbError, False)
        ' On a database error the function returns its default False, so callers must check
        ' DbError before trusting the result.
        If DbError = False Then
            StammTyp_Exists = (Desc <> "")
        End If
    End Function

    Public Function Get_StammTypCount(ByVal sTyp As String, ByRef DbError As Boolean) As Integer
        Dim wTable As String = "quadalin.Stamms"
        Dim wField As String = "count(*)"
        Dim wWhere As String
        ' A two-character type limits the count to that type, and any other length counts all
        ' types; rows with TransponderTyp 'F2' are excluded in both cases.
        If Len(sTyp) = 2 Then
            wWhere = using1S("where StammTyp=#", AddHk(sTyp))
            wWhere &= using1S(" and not (TransponderTyp='#')", "F2")
        Else
            wWhere = using1S("where not (TransponderTyp='#')", "F2")
        End If
        CheckMandant = True
        Get_StammTypCount = Get_Result(wTable, wField, wWhere, DbError)
    End Function

    Private Sub Show_StammTypen_lv(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        If lv1.lKey <> "tvlv-trspndr" Then
            Dim StammTypDesc As String
            Dim sKey, sTyp, sIcon As String
            Dim Index, iconIndex As Integer
            Dim OK As Boolean
            Dim DbError As Boolean
            Dim newRoot As Boolean = (lv1.lKey = "tvlv_slist")
            ' lv2 is cleared only when it is refilled below; with "tvlv_slist" it keeps its
            ' content.
            If Not newRoot Then lv2.Clear(False) : lv2.Refresh()
            With lv1
                .Clear(True)
                ' The width is converted to twips, reduced by 360, held at no less than 1000, and
                ' converted back to pixels.
                .ColumnHeaders.Add(TrspndrDesc, CPixelsX(MaxI(1000, CTwipsX(.Width) - 360)))
                iconIndex = Select_Trsp_Icon("", False)
                ' Checks the five types 0 to 4, each guarded by its own access right
                ' ZGR_STAMMTYP_0 + Index; item keys become "tvlv-trspndr_" plus sTyp, which
                ' ShowInLv routes to Show_StammTyp_lv.
                For Index = 0 To 4
                    If USER1.ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + Index) Then
                        sTyp = str0(Index, 2)
                        OK = StammTyp_Exists(sTyp, DbError)
                        ' A database error leaves lv1 partly filled and lKey unchanged, so the
                        ' next selection rebuilds the list.
                        If DbError Then Exit Sub
                        If OK = True Then
                            sKey = "tvlv-trspndr_" & sTyp
                            sIcon = xFeld(Index, 4)
                            .ListItems.Add(sKey, sIcon, iconIndex)
                        End If
                    End If
                Next
                ' In list view the column takes half the width, at least 140, minus 40: a width of
                ' 400 gives 160, and a width of 200 gives 100.
                If .View = System.Windows.Forms.View.List Then .Columns.Item(0).Width = MaxI(140, .Width \ 2) - 40
            End With
            ' With "tvlv_slist", lv2 is not loaded and lKey is not set, so the next call builds
            ' lv1 again.
            If Not newRoot AndAlso Get_StammTypen_lv2(lv2) Then lv1.lKey = "tvlv-trspndr"
        End If
    End Sub

    Private Sub Show_StammTyp_lv(ByVal StammTyp As String, ByVal NodeKey As String, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        If lv1.lKey <> "tvlv-seltrspndr" Then
            ' Nothing is reloaded while lv1 shows "tvlv-seltrspndr" or already shows this type's
            ' node.
            If lv1.lKey <> NodeKey Then
                Dim Prod As Integer = valI(StammTyp, False)
                If Get_Stamms_lv12(lv1, lv2, Prod, False) Then
                    lv1.lKey = NodeKey
                End If
            End If
        End If
    End Sub

    Sub ShowInLv(ByVal xNode As TreeNode, ByVal SearchInLv2 As Boolean, ByVal lv1 As cyvilor.ctrl_lv, ByRef lv2 As cyvilor.ctrl_lv)
        Dim xKey As String = xNode.Name
        Dim Parts() As String = Split(xKey, "_", -1, CompareMethod.Text)
        ' For example, "tvlv-trspndr" gives index 0 and the type overview, while "tvlv-trspndr_05"
        ' gives index 1 and passes "05" as the type.
        Dim Index As Integer = UBound(Parts)
        Select Case Index
            Case 0
                Show_StammTypen_lv(lv1, lv2)
            Case 1
                Dim prod As String = Parts(1)
                Show_StammTyp_lv(prod, xNode.Name, lv1, lv2)
            Case Else
                Dim prompt As String = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "TrspndrCls.ShowInLv", prompt) 'Parameter Error
        End Select
    End Sub
    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        If Not DisplayUserOnly AndAlso XXX_TRANSPONDER Then
            TrspndrDesc = NodeDesc
            Dim nodeIcon As Integer = Select_Trsp_Icon("", False)
            Dim nodeX As System.Windows.Forms.TreeNode
            nodeX = RootNode.Nodes.Add("tvlv-trspndr", TrspndrDesc, nodeIcon)
            nodeX.SelectedImageIndex = nodeIcon
            ' The placeholder child makes the node expandable; its key "tvlv-trspndr_x" has one
            ' underscore, so ShowInLv would route it to Case 1 with type "x".
            nodeX.Nodes.Add("tvlv-trspndr_x", "-")
        End If
    End Sub

End Class

Friend Class UserCls
    Private Sub Show_User_lv(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim NewKey As String
        Dim OldKey As String = ""
        Dim OK As Boolean
        Dim Refresh As Boolean = (lv1.lKey = "tvlv_refresh")
        If lv1.lKey <> "tvlv-user" Then
            Dim newRoot As Boolean = (lv1.lKey = "tvlv_slist")
            If Not newRoot Then lv2.Clear(False) : lv2.Refresh()
            OK = USER1.Get_UsersShort_lv1(lv1)
            If OK Then
                If newRoot Then
                    lv1.lKey = "tvlv-user"
                Else
                    ' The selected key is saved only when that item is still marked selected, and
                    ' only on a "tvlv_refresh" call.
                    If Refresh AndAlso lv2.SelectedItem IsNot Nothing AndAlso lv2.SelectedItem.Selected Then OldKey = lv2.SelectedItem.Name
                    OK = USER1.Get_Users_lv2(lv2, Refresh)
                    If OK Then
                        If Refresh AndAlso OldKey <> "" Then
                            ' After the reload, the saved item is selected again in lv2, together
                            ' with the lv1 item whose key tvlvUserKey derives from it.
                            lv2.SelectKeyItem(OldKey, False, False, True) : NewKey = tvlvUserKey(OldKey)
                            lv1.SelectKeyItem(NewKey, False, False, True)
                        End If
                        lv1.lKey = "tvlv-user"
                    End If
                End If
            End If
        End If
    End Sub
    Sub ShowInLv(ByVal xNode As TreeNode, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim xKey As String = xNode.Name
        Dim Index As Integer = UBound(Split(xKey, "_", -1, CompareMethod.Text))
        Select Case Index
            Case 0
                Show_User_lv(lv1, lv2)
            Case Else
                Dim prompt As String = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "UserCls.ShowInLv", prompt) 'Parameter Error
        End Select
    End Sub
    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        ' The user node is added whether or not DisplayUserOnly is set.
        Dim nodeX As System.Windows.Forms.TreeNode = RootNode.Nodes.Add("tvlv-user", NodeDesc, ICON_USERS)
        nodeX.SelectedImageIndex = ICON_USERS
    End Sub
End Class

Friend Class ZzoneCls
    Private Sub Show_Zeitzonen_lv(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        If lv1.lKey <> "tvlv-zzone" Then
            Dim newRoot As Boolean = (lv1.lKey = "tvlv_slist")
            If newRoot OrElse Get_Zeitzonen_lv12(lv1, lv2, -1, False) Then
                lv1.lKey = "tvlv-zzone"
            End If
        End If
    End Sub

    Sub ShowInLv(ByVal xNode As TreeNode, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim xKey As String = xNode.Name
        Dim Index As Integer = UBound(Split(xKey, "_", -1, CompareMethod.Text))
        Select Case Index
            Case 0
                Show_Zeitzonen_lv(lv1, lv2)
            Case Else
                Dim prompt As String = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "ZzoneCls.ShowInLv", prompt) 'Parameter Error
        End Select
    End Sub
    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        If Not DisplayUserOnly Then
            Dim nodeX As System.Windows.Forms.TreeNode
            nodeX = RootNode.Nodes.Add("tvlv-zzone", NodeDesc, ICON_ZEITZONE)
            nodeX.SelectedImageIndex = ICON_ZEITZONE
        End If
    End Sub
End Class
