''' <summary>
''' Fills lv1 with a short list and lv2 with the full list from FEIERTAG1 when the "tvlv-szeit" node
''' is chosen. The node is added only when DisplayUserOnly is off and XXX_ELS_DEVICES or
''' XXX_PTG_DEVICES is set.
''' </summary>
Friend Class SZeitCls
    Private Sub Show_SZeit_lv(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        If lv1.lKey <> "tvlv-szeit" Then
            Dim newRoot As Boolean = (lv1.lKey = "tvlv_slist")
            If Not newRoot Then
                lv2.Clear(False)
                lv2.Refresh()
            End If
            ' lKey is stored only after the loads succeed; with "tvlv_slist", lv2 is neither
            ' cleared nor loaded.
            If FEIERTAG1.Get_SZeitShort_lv1(lv1) Then
                If newRoot Then
                    lv1.lKey = "tvlv-szeit"
                Else
                    If FEIERTAG1.Get_SZeit_lv2(lv2, False) Then lv1.lKey = "tvlv-szeit"
                End If
            End If
        End If
    End Sub

    Sub ShowInLv(ByVal xNode As TreeNode, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
        Dim xKey As String = xNode.Name
        ' Only a key without an underscore is accepted; any other key raises error 10001.
        Dim Index As Integer = UBound(Split(xKey, "_", -1, CompareMethod.Text))
        Select Case Index
            Case 0
                Show_SZeit_lv(lv1, lv2)
            Case Else
                Dim prompt As String = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "SZeitCls.ShowInLv", prompt) 'Parameter Error
        End Select
    End Sub
    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        If Not DisplayUserOnly AndAlso (XXX_ELS_DEVICES Or XXX_PTG_DEVICES) Then
            Dim nodeX As System.Windows.Forms.TreeNode = RootNode.Nodes.Add("tvlv-szeit", NodeDesc, ICON_SOMMERZEIT)
            nodeX.SelectedImageIndex = ICON_SOMMERZEIT
        End If
    End Sub
End Class
