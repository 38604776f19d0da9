''' <summary>
''' Shows holiday calendars in two list views driven by a tree node: ShowInLv reads the node name
''' and either lists all calendars or the holidays of one calendar, both loaded through FEIERTAG1.
''' lv1.lKey is the shared state: it records which node lv1 currently shows, so repeating the same
''' node does nothing, while "tvlv_refresh" forces a reload that tries to keep the lv2 selection.
''' Class_Init adds the tree node whose names ShowInLv expects.
''' </summary>
Friend Class FTagCls

    Private Sub Show_FTagKalender_lv(ByVal lv1 As cyvilor.ctrl_lv, _
                                     ByVal lv2 As cyvilor.ctrl_lv)

        Dim Key As String

        Dim RefreshPar As Boolean
        Dim RefreshLv As Boolean
        Dim Lv1NodeKey As String = ""
        Dim FTagKalenderNr As Integer

        ' A refresh reloads both views and keeps the selected calendar, while "tvlv_slist" loads
        ' only lv1, marks it loaded and leaves lv2 as it is.
        RefreshPar = lv1.lKey = "tvlv_refresh"
        If lv1.lKey <> "tvlv-ftagkl" Then

            RefreshLv = lv1.lKey = "tvlv_slist"
            If Not RefreshLv Then
                lv2.Clear(False)
                lv2.Refresh()
            End If

            If FEIERTAG1.Get_FTagKalenderShort_lv1(lv1) Then
                If RefreshLv Then
                    lv1.lKey = "tvlv-ftagkl"
                    Exit Sub
                End If
                If RefreshPar = False Or lv2.SelectedItem Is Nothing Then
                    FTagKalenderNr = -1
                Else
                    If lv2.SelectedItem.Selected Then

                        Lv1NodeKey = lv2.SelectedItem.Name

                        ' The row name carries the calendar number after its first two characters,
                        ' and the full name is kept to reselect the matching row in lv1.
                        FTagKalenderNr = valI(Mid(Lv1NodeKey, 3), False)

                    Else
                        FTagKalenderNr = -1
                    End If
                End If

                If FEIERTAG1.Get_FTagKalender_lv2(FTagKalenderNr, _
                                                  lv2, _
                                                  RefreshPar) Then


                    If RefreshPar Then
                        If Not lv2.SelectedItem Is Nothing Then
                            If Lv1NodeKey <> "" Then
                                Key = TVLV_FCT.tvlvFTagKlKey(Lv1NodeKey)
                                lv1.SelectKeyItem(Key, False, False, True)
                            End If
                        End If
                    End If
                    ' Set only after a successful load, so a failed load is tried again on the
                    ' next call.
                    lv1.lKey = "tvlv-ftagkl"
                End If
            End If
        End If
    End Sub

    Private Sub Show_Ftage_lv(ByVal FTagKalenderNr As Integer, _
                              ByVal NodeKey As String, _
                              ByVal lv1 As cyvilor.ctrl_lv, _
                              ByVal lv2 As cyvilor.ctrl_lv)
        Dim RefreshPar As Boolean
        Dim ZeitkontenNr As Integer
        RefreshPar = lv1.lKey = "tvlv_refresh"

        If lv1.lKey <> NodeKey Then
            If FEIERTAG1.Get_FtageShort_lv1(lv1, NodeKey) Then
                If RefreshPar = False Or lv2.SelectedItem Is Nothing Then
                    ZeitkontenNr = -1
                ElseIf CStr(lv2.Tag) = "Key_Feiertage" Then
                    If lv2.SelectedItem.Selected Then
                        ZeitkontenNr = valI(Mid(lv2.SelectedItem.Name, 6), False)
                    Else
                        ZeitkontenNr = -1
                    End If
                Else
                    ZeitkontenNr = -1
                End If
                If FEIERTAG1.Get_Ftage_lv2(FTagKalenderNr, _
                                           lv2, _
                                           ZeitkontenNr, _
                                           RefreshPar) Then

                    lv1.lKey = NodeKey
                End If
            End If
        End If
    End Sub
    Public Sub ShowInLv(ByVal xNode As System.Windows.Forms.TreeNode, _
                        ByVal lv1 As cyvilor.ctrl_lv, _
                        ByVal lv2 As cyvilor.ctrl_lv)
        Dim FTagKalenderNr As Integer
        Dim UNames() As String
        ' The underscore count picks the view: "tvlv-ftagkl" has none and lists calendars, a name
        ' such as "tvlv-ftagkl_3" has one and shows calendar 3, and more raise error 10001.
        UNames = Split(xNode.Name, "_", -1, CompareMethod.Text)
        Dim Msg As String
        Select Case UBound(UNames)
            Case 0
                Show_FTagKalender_lv(lv1, lv2)
            Case 1
                FTagKalenderNr = valI(UNames(1), False)
                Show_Ftage_lv(FTagKalenderNr, xNode.Name, lv1, lv2)
            Case Else
                Msg = "Unknown Node.Key: ""#"" in ""#"".!"
                Msg = using2S(Msg, xNode.Name, xNode.Text)
                Err.Raise(10001, "FTagCls.ShowInLv", Msg)
        End Select
    End Sub
    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, _
                          ByVal NodeDesc As String)
        Dim xNode As System.Windows.Forms.TreeNode

        If DisplayUserOnly Then Exit Sub
        If XXX_FEIERTAGE = False Then Exit Sub

        xNode = RootNode.Nodes.Add("tvlv-ftagkl", NodeDesc, ICON_FEIERTAG)
        xNode.SelectedImageIndex = ICON_FEIERTAG
        ' The "-" child gives the node an expand button before real children exist.
        xNode.Nodes.Add("tvlv-ftagkl_x", "-")

    End Sub

End Class
