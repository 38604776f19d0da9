' Implements a find dialog for a cyvilor.ctrl_tv tree view. Set_TreeView flattens the tree under
' its first root node into NodeArray, and Set_ParentData places the dialog next to its caller.
' Each Search click runs cmdSearchX, which walks NodeArray cyclically from the node after the
' current selection, matching "*"-separated words in order. It keeps its position in Static locals
' between clicks. CancelClosing stops the form from closing while a search is running.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms

Friend Class findtvF
    Inherits System.Windows.Forms.Form
    Dim NodeArray() As TreeNode
    Dim tvX As cyvilor.ctrl_tv
    Dim tvCaption As String
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	Dim NodesCount As Integer
	Dim CancelClosing As Boolean
	Dim FormLoaded As Boolean

	Sub Unload()
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Depth-first and pre-order, so array order matches display order. A child whose only child
	''' has the text "-" is stored itself, but nothing below it is visited.
	''' </summary>
	Private Sub BuildNodesArray(ByVal ParentNode As TreeNode)
		Dim i As Integer
		
		For i = 0 To ParentNode.Nodes.Count - 1
			NodesCount += 1
			NodeArray(NodesCount) = ParentNode.Nodes.Item(i)
			
			If ParentNode.Nodes(i).GetNodeCount(False) > 0 AndAlso Not (ParentNode.Nodes.Item(i).Nodes.Count = 1 And ParentNode.Nodes.Item(i).Nodes.Item(0).Text = "-") Then
				BuildNodesArray(ParentNode.Nodes.Item(i))
			End If
		Next 
	End Sub

	
	Public Sub Set_TreeView(ByVal tv1 As cyvilor.ctrl_tv)
		tvX = tv1

		' Upper bound is total nodes minus 2, leaving room for every node except the root.
		' NodesCount starts at -1 so the first stored child lands at index 0.
		ReDim NodeArray(tvX.GetNodeCount(True) - 2)
		NodesCount = -1
		
		Call BuildNodesArray(tvX.Nodes.Item(0))
		
		' Turns the last used index into a count of filled entries.
		NodesCount += 1
	End Sub

	Public Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
		tvCaption = xxCaption
		' Sets only X and Y, placing the form so that cbFind's left edge sits at xLeft.
		Me.SetBounds(xLeft - cbFind.Left, xTop, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
        TVLV_FCT.ValidateVisible(Me)
	End Sub
	
	''' <summary>
	''' The Static locals keep the word list, the wrap-around start (vr), the first hit of the cycle
	''' (k) and the last hit between calls.
	''' </summary>
	Sub cmdSearchX()
		Static LabelX(8) As String
		Static WordCount As Integer
		Static rootKey As String = ""
		Static k As Integer
		Static lastFound As Integer
		Static vr As Integer
		
		Dim Searching As Boolean
		Dim xstr As String
        Dim i, j, l, w As Integer

        xstr = cbFind.Text

        If xstr = "" Then
            If Me.Visible = True Then
                Call ELS5_FCT.BeepZ()
                cbFind.Focus()
            End If
            Exit Sub
        End If

        With tvX
            ' A changed search text, or a stale start position, forces the word list and cycle
            ' state to be rebuilt.
            If xstr <> rootKey Or vr > NodesCount Then
                Me.Tag = "insert"
            End If
            rootKey = xstr
            If NodesCount < 1 Then Exit Sub

            For j = 0 To NodesCount - 1
                If NodeArray(j).IsSelected Then Exit For
            Next j

            ' Makes j the 1-based position of the selected node, so the loop below starts with the
            ' next node. With no selection, j stays at NodesCount and the loop wraps to 1.
            If j <> NodesCount Then j += 1

            If CStr(Me.Tag) = "insert" Then
                Dim buf As String
                ' The trailing "*" closes the last word. For example, "ab*cd" gives
                ' LabelX(1)="ab", LabelX(2)="cd" and WordCount=2. Empty pieces are skipped, and at
                ' most 8 words are kept.
                buf = rootKey & "*"
                WordCount = 0
                l = 1
                Do
                    i = InStr(l, buf, "*", CompareMethod.Text)
                    If i > 0 Then
                        If i - l > 0 Then
                            xstr = Mid(buf, l, i - l)
                            WordCount = WordCount + 1
                            LabelX(WordCount) = xstr
                            If WordCount = 8 Then Exit Do
                        End If
                        l = i + 1
                    Else
                        Exit Do
                    End If
                Loop

                If WordCount = 0 Then WordCount = 1
                With cbFind
                    For l = 0 To .ListCount - 1
                        If .List(l) = rootKey Then Exit For
                    Next l

                    ' Adds a new search text to the top of the combo's history, without
                    ' duplicates.
                    If .ListCount = 0 Or l = .ListCount Then
                        .AddItem(rootKey, 0)
                    End If
                End With
                k = -1
                lastFound = -1
                vr = j
                Me.Tag = "Key_nothing"
            ElseIf CStr(Me.Tag) = "update" AndAlso j <> lastFound Then
                k = -1
                lastFound = -1
                vr = j
            End If

            Do
                j += 1
                If j > NodesCount Then j = 1
                xstr = LCase(NodeArray(j - 1).Text)
                l = 1
                w = 1
                Do
                    ' Each word must appear after the start of the previous word's match. For
                    ' example, "ab","cd" matches "xabycd" (2, then 5) but not "cdab".
                    i = InStr(l, xstr, LabelX(w), CompareMethod.Text)
                    If i <= 0 OrElse WordCount <= 1 OrElse w >= WordCount Then Exit Do
                    w += 1
                    l = i + 1
                Loop

                If i > 0 Then
                    ' Coming back to the first hit of this cycle means every match has been shown,
                    ' so the code falls through to the not-found message.
                    If j = k Then Exit Do
                    .SelectedNode = NodeArray(j - 1)
                    NodeArray(j - 1).EnsureVisible()
                    .DoClick()
                    If k = -1 Then k = j
                    lastFound = j
                    Exit Sub
                End If
            Loop While j <> vr

            'Not found
            If Not tvX.DisableBackColorAutoSet Then
                ' Turns the automatic back colour off only while the message box is up, and
                ' restores it only if this code changed it.
                tvX.DisableBackColorAutoSet = True
                Searching = True
            End If
            Call ELS5_FCT.MsgBox1(ELS_5.LG(936) & "...", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, tvCaption)

            If Searching = True Then tvX.DisableBackColorAutoSet = False

        End With

		' Clearing rootKey makes the next call rebuild its state.
		rootKey = ""
	End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel" 'performed to close form
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		
	End Sub
	
	Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
		Dim OldMP As Integer
		
		' Blocks FormClosing for the whole search. The buttons are disabled and DoEvents lets the
		' disabled state and pointer repaint before the search loop runs.
		CancelClosing = True

        cmdSearch.Enabled = False

        cmdEsc.Enabled = False

        OldMP = ELS5_FCT.ScreenMousePointer
		ELS5_FCT.ScreenMousePointer = 13


        System.Windows.Forms.Application.DoEvents()

		cmdSearchX()

        ' Selects the whole search text so the next typing replaces it.
        cbFind.SelectionStart = 0
      
		cbFind.SelectionLength = Len(cbFind.Text)
		
		ELS5_FCT.ScreenMousePointer = OldMP
		cmdEsc.Enabled = True
        cmdSearch.Enabled = True
		CancelClosing = False
	End Sub
	
	
	Private Sub findtvF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			
			Select Case eventArgs.KeyCode
				Case System.Windows.Forms.Keys.F1 ' Help
                    My.Forms.els5F.ShowHelpContextID(0)
			End Select
			
		End If
	End Sub
	
	Private Sub findtvF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) Handles MyBase.Shown
		ELS5_FCT.xSetFocus(cbFind, False)
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	Private Sub findtvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        ' FormLoaded makes the captions load once per instance. Disposed resets the flag.
        If Not FormLoaded Then
            FormLoaded = True

            UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            Me.Text = ELS_5.LG(583)

            lblFind.Text = ELS_5.LG(937)
            cmdSearch.Text = ELS_5.LG(934)
            cmdEsc.Text = ELS_5.LG(10)
        End If
    End Sub
	
	Private Sub findtvF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		If CancelClosing Then eventArgs.Cancel = True
	End Sub
	
	Private Sub findtvF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
End Class
