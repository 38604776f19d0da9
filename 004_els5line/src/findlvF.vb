' Find dialog that searches the rows of a galrarel.ctrl_lv list for the text typed in cbFind,
' selecting and clicking each hit in turn. The caller hands over the list with Set_ListView and
' positions the dialog with Set_ParentData before cmdSearch_Click drives cmdSearchX. Static locals
' in cmdSearchX carry the patterns, the start row and the first and last hit between clicks. This
' lets repeated clicks cycle through the matches and wrap around the list. Me.Tag decides whether
' the search is rebuilt ("insert"), restarted from a moved selection ("update") or simply
' continued.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class findlvF
	Inherits System.Windows.Forms.Form

   Private lvX As galrarel.ctrl_lv
	Private lvCaption As String
   Private UnloadMode As CONFIG.UnloadModeEnum = CONFIG.UnloadModeEnum.ulUser
	Private CancelClosing As Boolean
	Private FormLoaded As Boolean
   Public Sub Unload()
      Me.UnloadMode = CONFIG.UnloadModeEnum.ulUnload
      Me.Close()
   End Sub
	Public Sub ValidateVisible(ByVal f As System.Windows.Forms.Form)
		Dim fHeight As Integer
		Dim fWidth As Integer
		Dim sHeight As Integer
		Dim swidth As Integer
		
		fWidth = f.Width
		fHeight = f.Height
		swidth = ScreenWidth
		sHeight = ScreenHeight
		
		If f.Left < 0 Then
			f.Left = 0
		Else
			' Moves the form left in steps of 20 until its right edge fits: Left 1000 with width
			' 300 on a 1200-wide screen stops at 900. The top edge is moved the same way but is
			' never clamped at 0.
			While f.Left + fWidth > swidth
				f.Left = f.Left - 20
			End While
		End If
		While f.Top + fHeight > sHeight
			f.Top = f.Top - 20
		End While
	End Sub
	Public Sub Set_ListView(ByVal lv1 As galrarel.ctrl_lv)
		lvX = lv1
	End Sub
	Public Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
		lvCaption = xxCaption
		' Subtracting cbFind.Left lines the combo box up with xLeft. Only X and Y are applied, so
		' the size is unchanged.
		Me.SetBounds(xLeft - cbFind.Left, xTop, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
		Call ValidateVisible(Me)
	End Sub
	
	Public Sub cmdSearchX()
		Static vP(8) As String
		Static ssearchV As String
		Static lvSearchRF As Integer
		Static lvSearchRL As Integer
		Static lvSearchRow As Integer
		Dim cS As String
		Dim i As Integer

		cS = cbFind.Text
		If cS = "" Then
			If Me.Visible Then
				Beep()
				Call cbFind.Focus()
			End If
			Exit Sub
		End If
		
		Dim xLen As Integer
		Dim xEnd As Integer
		Dim v1 As String
		Dim pCount As Integer
		Dim pI As Integer
		Static pIx As Integer
		Dim vIx As Integer
      With lvX
         ' A changed text, or a start row now beyond the item count, forces the patterns and hit
         ' markers to be rebuilt.
         If cS <> ssearchV Or lvSearchRow > .ListItems.Count Then
            Me.Tag = "insert"
         End If
         ssearchV = cS

         ' pCount is a 1-based row. The loop below increments it before checking, so the search
         ' begins on the row after the selection.
         If .SelectedItem Is Nothing Then
            pCount = .Count
         Else
            pCount = .SelectedItem.Index + 1
         End If

         If CStr(Me.Tag) = "insert" Then
            ' Splits the text on * into at most eight non-empty pieces: "ab*cd" becomes "ab*cd*",
            ' giving vP(1)="ab", vP(2)="cd" and pIx=2.
            v1 = ssearchV & "*"
            pIx = 0
            xEnd = 1

            While 1=1
               xLen = InStr(xEnd, v1, "*", CompareMethod.Text)
               If xLen = 0 Then Exit While
               If xLen - xEnd > 0 Then
                  cS = Mid(v1, xEnd, xLen - xEnd)
                  pIx = pIx + 1
                  vP(pIx) = cS
                  If pIx = 8 Then Exit While
               End If
               xEnd = xLen + 1
            End While
            ' A lone pattern of "" matches every row, since InStr finds an empty string at its
            ' start position.
            If pIx = 0 Then pIx = 1 : vP(1) = "" '--- no text in this string
            With cbFind
               For i = 0 To .Items.Count - 1
                  If GetItemString(cbFind, i) = ssearchV Then Exit For
               Next i
               ' Adds the text to the top of the history only when it is not already listed.
               If .Items.Count = 0 Or i = .Items.Count Then 
                  Call .Items.Insert(0, ssearchV)
               End If
            End With
            Call .UnSelectAll
            lvSearchRF = -1
            lvSearchRL = -1
            lvSearchRow = pCount
            Me.Tag = "Key_nothing"
         ElseIf CStr(Me.Tag) = "update" Then
           ' If the selection moved since the last hit, the cycle restarts from the new row.
           If pCount <> lvSearchRL Then
              Call .UnSelectAll
              lvSearchRF = -1
              lvSearchRL = -1
              lvSearchRow = pCount
           End If
         End If
         Do
            pCount = pCount + 1
            If .ListItems.Count = 0 Then Exit Do
            If pCount > .ListItems.Count Then pCount = 1

            ' Joins the lowercase text of each column into one space-separated string per row.
            For pI = 1 To .ColumnHeaders.Count
               If pI = 1 Then
                  cS = LCase(.ListItems(pCount - 1).Text)
               Else
                  cS = cS & " " & LCase(.ListItems(pCount - 1).SubItems(pI - 1).Text)
               End If
            Next pI

            pI = 1
            vIx = 1
            ' Pieces must occur in order, and each later piece is searched from one past the
            ' previous match start. For example, "ab*cd" matches "xabycd": ab is found at 2, then
            ' cd is found at 5.
            Do While 1=1
               xLen = InStr(pI, cS, vP(vIx), CompareMethod.Text)
               If xLen <= 0 Then Exit Do
               If pIx <= 1 Or vIx >= pIx Then Exit Do
               vIx = vIx + 1
               pI = xLen + 1
            Loop
            If xLen > 0 Then
               ' Coming back to the first hit of this cycle means every match has been shown, so
               ' the search stops and falls through to the message.
               If pCount = lvSearchRF Then Exit Do
               With .ListItems(pCount - 1)
                  Call .EnsureVisible
                  .Selected = True
                  .Focused = True
               End With
               Call .DoClick(True)
               ' ssearchV is kept, so the next click continues after this row.
               If lvSearchRF = -1 Then lvSearchRF = pCount
               lvSearchRL = pCount
               Exit Sub
            End If
         Loop While pCount <> lvSearchRow

         Dim MsgBox_EnableBackColor As Boolean
         ' Background auto-set is suspended around the message only if it was active, and is
         ' restored afterwards.
         If .DisableBackColorAutoSet = False Then
            .DisableBackColorAutoSet = True
            MsgBox_EnableBackColor = True
         End If
         Call MsgBox1(lg(235) & "...", MsgBoxStyle.Information, lvCaption)
         If MsgBox_EnableBackColor = True Then
            .DisableBackColorAutoSet = False
         End If
      End With
      ' Clearing the text makes the next search rebuild everything from scratch.
      ssearchV = ""
   End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		
		Me.Tag = "cancel"
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
   Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
      ' CancelClosing makes FormClosing refuse to close while DoEvents and the search run. The
      ' buttons are disabled so a click cannot re-enter the search.
      CancelClosing = True
      cmdSearch.Enabled = False
      cmdEsc.Enabled = False
      Dim oCursor As System.Windows.Forms.Cursor
      oCursor = System.Windows.Forms.Cursor.Current
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
      System.Windows.Forms.Application.DoEvents()
      Call cmdSearchX()
      ' Selects the whole text so the user can type a new search over it directly.
      cbFind.SelectionStart = 0
      cbFind.SelectionLength = Len(cbFind.Text)
      System.Windows.Forms.Cursor.Current = oCursor
      cmdEsc.Enabled = True
      cmdSearch.Enabled = True
      CancelClosing = False
   End Sub
	
   Private Sub findlvF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
      Call xSetFocus(cbFind)
      UnloadMode = CONFIG.UnloadModeEnum.ulUser
   End Sub
	
	Private Sub findlvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' FormLoaded stops repeated Load events from redoing the setup, and Disposed resets it.
		If FormLoaded Then Exit Sub
		
		FormLoaded = True
      UnloadMode = CONFIG.UnloadModeEnum.ulLoading
		
		Me.Text = lg(234)
		lblFind.Text = lg(236)
		cmdSearch.Text = lg(237)
		cmdEsc.Text = lg(195)
		
	End Sub
	Private Sub findlvF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		
		If CancelClosing Then
			eventArgs.Cancel = True
			Exit Sub
		End If
		
	End Sub
	Private Sub findlvF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub

End Class
