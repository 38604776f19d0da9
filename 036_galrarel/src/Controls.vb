Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms

''' <summary>
''' Sorts ListView rows on the text of column SortColumn, ignoring case. When both texts are numeric
''' their values decide instead, so "9" comes before "10".
''' </summary>
Friend Class ListViewItemComparer
	Implements System.Collections.IComparer
	'class to facilitate sorting with the ListView class
	'sorts on the column text, numerically when both values are numeric
	'
    Private OrderOfSort As SortOrder = SortOrder.None
    Private col As Integer = 0
	
	Property SortColumn() As Integer
		Get
			SortColumn = col
		End Get
		Set(ByVal Value As Integer)
			col = Value
		End Set
	End Property
	
	Property Order() As SortOrder
		Get
			Order = OrderOfSort
		End Get
		Set(ByVal Value As SortOrder)
			' None is turned into Ascending, so once Order has been set Compare always sorts. Only
			' the initial None makes every pair compare as equal.
			If Value = SortOrder.None Then
				Value = SortOrder.Ascending
			End If
			OrderOfSort = Value
		End Set
	End Property
	
	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Compares two ListViewItems on the text of the sort column.
        ' Returns a negative, zero or positive Integer.
        On Error GoTo errCompare

        Dim listItem1 As ListViewItem
        Dim listItem2 As ListViewItem

        Dim item1 As String
        Dim item2 As String

        Dim Rslt As Integer

        ' If the sort order is not none, then sort the result set.
        If OrderOfSort <> 0 Then
            listItem1 = x
            listItem2 = y

            ' Select items from the sub-items.
            item1 = listItem1.SubItems.Item(col).Text
            item2 = listItem2.SubItems.Item(col).Text

            ' Do the comparison
            Rslt = String.Compare(item1, item2, True)

            ' The numeric check runs only when the texts differ. Example: "10" against "9"
            ' compares as text to -1, but both are numeric and 10 > 9, so the result becomes 1.
            If Rslt <> 0 Then
                ' see if it is numeric and sort on that basis
                If (IsNumeric(item1)) And (IsNumeric(item2)) Then
                    If (CDbl(item1) > CDbl(item2)) Then
                        Rslt = 1
                    ElseIf (CDbl(item1) < CDbl(item2)) Then
                        Rslt = -1
                    Else
                        Rslt = 0
                    End If
                End If
            End If

            ' Determine whether the sort order is descending or ascending.
            If (OrderOfSort = SortOrder.Ascending) Then
                Compare = Rslt
            Else
                Compare = -Rslt
            End If
        End If
exitCompare:
        Exit Function

' Any error, such as SortColumn being past an item's last sub-item, happens before a result is
' assigned. The function then returns 0, so the pair counts as equal.
errCompare:
        Rslt = 0
        Resume exitCompare
    End Function
End Class

''' <summary>
''' Sorts only the direct children of SortNode, and any other pair, including root nodes, compares
''' as equal. Unlike the ListView comparer, an Order of None is kept and makes every pair compare as
''' equal.
''' </summary>
Friend Class TreeViewNodeComparer
    Implements System.Collections.IComparer
    ' ///************************************************************
    ' ///
    ' /// Description: 
    ' ///	Compares nodes in a treeview to see if they are sorted
    ' ///	properly.  This is to sort nodes when they get entered
    ' ///	in the order they should not be entered (A-Z rather than
    ' ///	Z-A and so forth.
    ' ///	Numeric values are sorted numerically.
    ' ///
    ' ///*************************************************************

    Private OrderOfSort As SortOrder = SortOrder.None
    Private node As TreeNode

    Property SortNode() As TreeNode
        Get
            SortNode = node
        End Get
        Set(ByVal Value As TreeNode)
            node = Value
        End Set
    End Property

    Property Order() As SortOrder
        Get
            Order = OrderOfSort
        End Get
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
    End Property

    Public Function Compare(ByVal x1 As Object, ByVal x2 As Object) As Integer Implements System.Collections.IComparer.Compare
        ' ///************************************************************
        ' ///
        ' /// Description: 
        ' ///	Sorts the child nodes of the selected node on their text.
        ' ///
        ' /// Input parameters:  
        ' ///	Two objects to be compared
        ' ///
        ' /// Returns:  
        ' ///	Integer
        ' ///
        ' ///*************************************************************
        On Error GoTo errCompare

        Dim checkType As TreeNode
        Dim checkRSrc As TreeNode
        Dim item1 As String
        Dim item2 As String
        Dim intResult As Integer

        ' If the sort order is not none, then sort the result set.
        If OrderOfSort <> 0 Then
            checkType = x1
            checkRSrc = x2

            ' Select the node texts.
            item1 = checkType.Text
            item2 = checkRSrc.Text

            ' Under Option Strict Off, False converts to 0, so these early exits report the two
            ' nodes as equal. With SortNode left unset no parent matches, so every pair gives 0.
            If checkType.Parent Is Nothing Then
                Compare = False
                Exit Function
            Else
                ' parent of the actual object is not the parent of the node.  so exit
                If Not (checkType.Parent.Equals(node)) Then
                    Compare = False
                    Exit Function
                End If
            End If

            If checkRSrc.Parent Is Nothing Then
                Compare = False
                Exit Function
            Else
                ' parent of the actual object is not the parent of the node.  so exit
                If Not (checkRSrc.Parent.Equals(node)) Then
                    Compare = False
                    Exit Function
                End If
            End If

            ' Do the comparison
            intResult = String.Compare(item1, item2, True)

            If intResult <> 0 Then
                ' see if it is numeric and sort on that basis
                If (IsNumeric(item1)) And (IsNumeric(item2)) Then
                    If (CDbl(item1) > CDbl(item2)) Then
                        intResult = 1
                    ElseIf (CDbl(item1) < CDbl(item2)) Then
                        intResult = -1
                    Else
                        intResult = 0
                    End If
                End If
            End If

            ' Determine whether the sort order is descending or ascending.
            If (OrderOfSort = SortOrder.Ascending) Then
                Compare = intResult
            Else
                Compare = -intResult
            End If
        End If
exitCompare:
        Exit Function

errCompare:
        intResult = 0
        Resume exitCompare
    End Function
End Class
