' Decides which drag-and-drop effect the main form's tree view shows while something is dragged
' over a node, and also handles the tree's find request and a timer-driven shutdown. The drag
' handler reads the first entry of the dragged file list as a key, splits it and the target node's
' name into segments with TVLV_FCT.tvlv_SplitX, and picks the effect from the target's first
' segment. Some node kinds that are not yet fully specified are expanded instead of accepting the
' drop. Any runtime error in the handler ends with no drop effect.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft
Partial Friend Class els5F
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' The effect starts as Move and is cleared to None for each case that refuses the drop. Effect
	''' is assigned only at the shared exit label, so the early exit on an empty key leaves the
	''' caller's value untouched.
	''' </summary>
	Private Sub tv1_xDragOver(ByVal xNode As System.Windows.Forms.TreeNode, ByVal xData As System.Windows.Forms.DataObject, ByRef Effect As System.Windows.Forms.DragDropEffects, ByRef DoHighLight As Boolean) Handles tv1.xDragOver
		Dim xfile As String
		Dim r As System.Windows.Forms.DragDropEffects
		On Error GoTo Err_2
		
		r = System.Windows.Forms.DragDropEffects.Move
		xfile = xData.GetFileDropList().Item(0)
		
		If xfile = "" Then Exit Sub
		
		Dim Dragfromtrsevent As Boolean
		
		Dragfromtrsevent = (TVLV_FCT.tvlv_SplitX(xfile, 0) = "tvlv-trspndr")
		
		If ELS_5.DO_DEBUGMODE Then
			' Status-bar writes run under Resume Next so a missing panel does not reach the error
			' handler and cancel the drop.
			On Error Resume Next
			sb2.Items(4).Text = " " & xNode.Name & " "
			sb2.Items(5).Text = " " & xfile & " "
			On Error GoTo Err_2
		End If
		
		' The dragged key starting with the target node's name (case-insensitive) means the target
		' is the dragged item itself or has a name that prefixes it, so the drop is refused.
		If InStr(1, xfile, xNode.Name, CompareMethod.Text) = 1 Then
			r = System.Windows.Forms.DragDropEffects.None
		Else
			Select Case TVLV_FCT.tvlv_SplitX(xNode.Name, 0)
				Case "tvlv-root"
					r = System.Windows.Forms.DragDropEffects.None
					DoHighLight = False
				Case "tvlv-geraet"
					Select Case TVLV_FCT.tvlv_SplitX(xNode.Name, 1)
						Case "HX"
							If TVLV_FCT.tvlv_SplitX(xNode.Name, 2) = "" Then
								ELS5_FCT.NodeExpand(xNode)
								r = System.Windows.Forms.DragDropEffects.None
							End If
						Case "MX"
							If TVLV_FCT.tvlv_SplitX(xNode.Name, 2) = "" Then
								ELS5_FCT.NodeExpand(xNode)
								r = System.Windows.Forms.DragDropEffects.None
							End If
						' Only X0 and X1 devices keep the Move effect without further checks.
						Case "X0", "X1"
						Case Else
							If xNode.Name = "tvlv-geraet" Then
								ELS5_FCT.NodeExpand(xNode)
							End If
							r = System.Windows.Forms.DragDropEffects.None
					End Select
				Case "tvlv-area"
					If TVLV_FCT.tvlv_SplitX(xNode.Name, 2) = "" Then
						ELS5_FCT.NodeExpand(xNode)
						r = System.Windows.Forms.DragDropEffects.None
					End If
				Case "tvlv-gruppe"
					If ELS_5.USE_AREA_ZUO Then
						r = System.Windows.Forms.DragDropEffects.None
					Else
						If TVLV_FCT.tvlv_SplitX(xNode.Name, 1) = "" Then
							ELS5_FCT.NodeExpand(xNode)
							r = System.Windows.Forms.DragDropEffects.None
						End If
					End If
				' A transponder node accepts only items that were themselves dragged from a
				' transponder node.
				Case "tvlv-trspndr"
					If (Not Dragfromtrsevent) Then r = System.Windows.Forms.DragDropEffects.None
				Case Else
					r = System.Windows.Forms.DragDropEffects.None
			End Select
		End If
Err_: 
		Effect = r
		Exit Sub
' Any error, including a failing read of the drop list, falls back to None and resumes at the
' common exit so Effect is still set.
Err_2: 
		r = System.Windows.Forms.DragDropEffects.None
		Resume Err_
	End Sub
	
	
	Private Sub tv1_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles tv1.xStartFind
		TVLV_FCT.Find_tv(Me, f0, tv1, FindNext)
		' Reports the find window as loaded after the search has started.
		findlvF_loaded = True
	End Sub
	
	Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
		' The timer is disabled first so the shutdown runs only once, then this form closes before
		' the login form.
		UnloadTimer.Enabled = False
		Unload()
		My.Forms.loginF.Unload()
	End Sub
	
End Class
