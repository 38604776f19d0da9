' Fills two list views from the tree node the user selects, and adds the areas branch to the tree
' when the user and area settings allow it. ShowInLv reads the node name and picks a list builder:
' the area overview, or the devices of one area. lv1.lKey records what lv1 currently shows, so a
' repeated selection reloads nothing. The marker value "tvlv_refresh" forces a reload that keeps
' lv2 and reselects its entry in lv1.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class AreaCls
	
	''' <summary>
	''' Loads the area list into lv1 and, unless a search is running, the areas into lv2. It sets
	''' lv1.lKey to "tvlv-area" only after a successful load.
	''' </summary>
	Private Sub Show_Areas_lv(ByVal NodeKey As String, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv)
		Dim bRefresh As Boolean
		
		bRefresh = (lv1.lKey = "tvlv_refresh")
		If lv1.lKey <> "tvlv-area" Then
			Dim bSearch As Boolean
			
			bSearch = (lv1.lKey = "tvlv_slist")
			' A search or refresh keeps lv2's current content; any other reload empties lv2 first.
			If Not bSearch And Not bRefresh Then
				lv2.Clear()
				lv2.Refresh()
			End If
			
			If HANDHELD1.Get_HandheldsShort_lv1("'FF'", NodeKey, lv1) Then
				' For a search, only lv1 is refreshed, and lv2 is left as it is.
				If bSearch Then
					lv1.lKey = "tvlv-area"
					Exit Sub
				End If
				If HANDHELD1.Get_HandheldsOrAreas_lv2(-1, lv2, bRefresh) Then
					Dim AKey As String
					
					' On refresh, the entry selected in lv2 is mapped to its lv1 key so that lv1
					' keeps the same selection.
					If bRefresh Then
						If lv2.SelectedItem Is Nothing = False Then
							AKey = tvlv_fct.tvlvAreaKey(lv2.SelectedItem.Name)
							lv1.SelectKeyItem(AKey, False, False, True)
						End If
					End If
					lv1.lKey = "tvlv-area"
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Loads one device's entries into lv1 and its devices into lv2. The node key becomes lv1's
	''' marker, so switching to another device node reloads the lists.
	''' </summary>
	Private Sub Show_Area_lv(ByVal DeviceNr As Integer, ByVal NodeKey As String, ByVal lv1 As cyvilor.ctrl_lv, ByRef lv2 As cyvilor.ctrl_lv)
		Dim bRefresh As Boolean
		
		bRefresh = (lv1.lKey = "tvlv_refresh")
		If lv1.lKey <> NodeKey Then
			If Not bRefresh Then
				lv2.Clear()
				lv2.Refresh()
			End If
			
			If HANDHELD1.Get_Handheld_DevicesShort_lv1(DeviceNr, NodeKey, lv1) Then
				Dim DKey As String
				Dim Found As Boolean
				
				If DEVICE1.Get_Devices_lv2(DeviceNr, lv2, bRefresh) Then
					If bRefresh Then
						If lv2.SelectedItem Is Nothing = False Then
							DKey = tvlv_fct.tvlvDeviceKey(lv2.SelectedItem.Name, NodeKey, Found)
							lv1.SelectKeyItem(DKey, False, False, True)
						End If
					End If
					lv1.lKey = NodeKey
				End If
			End If
		End If
	End Sub
	
	Sub ShowInLv(ByVal xNode As System.Windows.Forms.TreeNode, ByVal lv1 As cyvilor.ctrl_lv, ByRef lv2 As cyvilor.ctrl_lv)
		Dim NodeKey As String
		Dim KSplit() As String
		Dim DeviceNr As Integer
		Dim stmp As String
		
		' A name with no "_" goes to the area overview, and a name with exactly two "_" goes to a
		' single device. For "a_b_7", UBound is 2 and DeviceNr is 7. Any other count raises error
		' 10001.
		KSplit = VB.Split(xNode.Name, "_", -1, CompareMethod.Text)
		Select Case UBound(KSplit)
			Case 0
				Show_Areas_lv(xNode.Name, lv1, lv2)
			Case 2
				NodeKey = xNode.Name
				DeviceNr = valI(KSplit(2))
				Show_Area_lv(DeviceNr, NodeKey, lv1, lv2)
			Case Else
				stmp = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
				Err.Raise(10000 + 1, "AreaCls.ShowInLv", stmp)
		End Select
	End Sub
	
	Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
		If Not USER1.DisplayUserOnly Then
			If ELS_5.USE_AREA_ZUO Then
				Dim N1 As System.Windows.Forms.TreeNode
				
				N1 = RootNode.Nodes.Add("tvlv-area", NodeDesc, ICON_AREAS)
				N1.SelectedImageIndex = ICON_AREAS
				' The "-" child makes the node show as expandable before it has real children.
				N1.Nodes.Add("tvlv-area_x", "-")
			End If
		End If
	End Sub
End Class
