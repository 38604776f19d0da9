''' <summary>
''' Two classes, each managing one tree node for an RFNM listing ("2D" or "6D") and filling two list
''' views from it when the node is chosen. ShowInLv accepts only keys without an underscore and
''' calls Show_RFNM_lv. That method skips reloading while lv1.lKey already holds the node key, and
''' stores the key there once the load through AcmRFNM.Get_RFNM_lv12 succeeds. Class_Init builds the
''' node only when DisplayUserOnly is off, ELSLINE_ONLINE2 is on and DEMO_VERSION is False.
''' Class_Insert adds the node back once if it was created but is not marked inserted.
''' </summary>
Friend Class ElsRfnmCls
    Private nodeX As System.Windows.Forms.TreeNode = Nothing
    Private IsInserted As Boolean

    Private Sub Show_RFNM_lv(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        If lv1.lKey <> "tvlv-rfnm" Then
            Dim newRoot As Boolean = (lv1.lKey = "tvlv_slist")
            ' When lv1 holds "tvlv_slist", OrElse skips the load and only the key is stored;
            ' otherwise the key is stored only if the load succeeds, so a failed load is tried
            ' again on the next call.
            If newRoot OrElse AcmRFNM.Get_RFNM_lv12(lv1, lv2, "2D", -1, False) Then
                lv1.lKey = "tvlv-rfnm"
            End If
        End If
    End Sub

    Sub ShowInLv(ByVal xNode As TreeNode, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim xKey As String = xNode.Name
        ' UBound of the split counts the underscores: "tvlv-rfnm" gives 0, and any key containing
        ' an underscore falls to the error branch.
        Dim Index As Integer = UBound(Split(xKey, "_", -1, CompareMethod.Text))
        Select Case Index
            Case 0
                Show_RFNM_lv(lv1, lv2)
            Case Else
                Dim prompt As String = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "RfnmCls.ShowInLv", prompt) 'Parameter Error
        End Select
    End Sub

    Public Function Class_Insert(ByVal RootNode As System.Windows.Forms.TreeNode) As Boolean
        ' Returns False when Class_Init never created the node or it is already marked inserted,
        ' so repeated calls insert it at most once.
        If Me.nodeX Is Nothing OrElse Me.IsInserted Then Return False
        RootNode.Nodes.Insert(Me.nodeX.Index, Me.nodeX)
        Me.IsInserted = True
        Return True
    End Function

    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        If Not DisplayUserOnly AndAlso ELSLINE_ONLINE2 AndAlso DEMO_VERSION = False Then
            Me.nodeX = RootNode.Nodes.Add("tvlv-rfnm", NodeDesc, ICON_ACM_RFNM)
            Me.nodeX.SelectedImageIndex = ICON_ACM_RFNM
            If ELSLINE_ONLINE2 Then
                Me.IsInserted = True
            Else
                RootNode.Nodes.RemoveAt(Me.nodeX.Index)
            End If
        End If
    End Sub

End Class

Friend Class EniqRfnmCls
    Private nodeX As System.Windows.Forms.TreeNode = Nothing
    Private IsInserted As Boolean
    Private Sub Show_RFNM_lv(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        If lv1.lKey <> "tvlv-rf6D" Then
            Dim newRoot As Boolean = (lv1.lKey = "tvlv_slist")
            If newRoot OrElse AcmRFNM.Get_RFNM_lv12(lv1, lv2, "6D", -1, False) Then
                lv1.lKey = "tvlv-rf6D"
            End If
        End If
    End Sub

    Sub ShowInLv(ByVal xNode As TreeNode, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim xKey As String = xNode.Name
        Dim Index As Integer = UBound(Split(xKey, "_", -1, CompareMethod.Text))
        Select Case Index
            Case 0
                Show_RFNM_lv(lv1, lv2)
            Case Else
                Dim prompt As String = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "RfnmCls.ShowInLv", prompt) 'Parameter Error
        End Select
    End Sub

    Public Function Class_Insert(ByVal RootNode As System.Windows.Forms.TreeNode) As Boolean
        If Me.nodeX Is Nothing OrElse Me.IsInserted Then Return False
        RootNode.Nodes.Insert(Me.nodeX.Index, Me.nodeX)
        Me.IsInserted = True
        Return True
    End Function

    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        If Not DisplayUserOnly AndAlso ELSLINE_ONLINE2 AndAlso DEMO_VERSION = False Then
            Me.nodeX = RootNode.Nodes.Add("tvlv-rf6D", NodeDesc, ICON_ACM_RFNM)
            Me.nodeX.SelectedImageIndex = ICON_ACM_RFNM
            ' The node is created and detached at once, leaving IsInserted False so that
            ' Class_Insert can add it later.
            RootNode.Nodes.RemoveAt(Me.nodeX.Index)
        End If
    End Sub
End Class
