' Extends the WinForms ListView into a details-view list with its own click, key, mouse,
' column-click, find and drag events, plus selection helpers, column sorting, clipboard copying
' and column fitting. Mouse clicks, keyboard selection changes (delayed through Timer_Keyb and the
' xTimer_Keyb stopwatch), rectangle selections and programmatic clicks all pass through lv_ClickX.
' The shared flags lvClickDone, lvMouseDown and lvRightButton keep one gesture from raising ClickX
' twice. Code that changes selection itself sets DisableNextSelectionChanged, so the selection
' handler skips the event that change raises. The back colour switches between an edit colour
' while focused and a default colour otherwise.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Public Class ctrl_lv

    Inherits System.Windows.Forms.ListView

    ''' <summary>
    ''' Raised by lv_ClickX, by lv_DoubleClickX when it is asked to, and directly by the Ctrl+A and
    ''' Ctrl+N shortcuts when the list has items.
    ''' </summary>
    Event ClickX()

    Event DblClick()

    ''' <summary>
    ''' Shift is a bit mask built in lv_KeyDown: 1 for Shift, 2 for Ctrl and 4 for Alt, so
    ''' Ctrl+Shift arrives as 3.
    ''' </summary>
    Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    ''' <summary>
    ''' Passed ByRef, so a handler can set KeyAscii to 0 and lv_KeyPress then marks the key as
    ''' handled.
    ''' </summary>
    Event KeyPressX(ByRef KeyAscii As Integer)
    ''' <summary>
    ''' mButton uses the bits 1 for left, 2 for right and 4 for middle; Shift uses the same modifier
    ''' mask as KeyDownX.
    ''' </summary>
    Event MouseDownX(ByVal mButton As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    ''' <summary>
    ''' SortOk starts as True, and a handler that sets it to False stops the column from being
    ''' sorted.
    ''' </summary>
    Event ColumnClickX(ByRef SortOk As Boolean)

    ''' <summary>
    ''' The handler reports in findlvF_loaded whether its find window loaded; FindInLv stores this
    ''' in FindNextIsOk, which becomes the FindNext argument the next time key code 114 is pressed
    ''' with no modifiers.
    ''' </summary>
    Event xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean)
    ''' <summary>
    ''' DragIsOk starts as False, so a drag only begins when a handler sets it to True.
    ''' </summary>
    Event xStartDrag(ByRef DragIsOk As Boolean)

    ''' <summary>
    ''' Polled every 10 ms after a selection change on the focused item, until the xTimer_Keyb delay
    ''' has elapsed.
    ''' </summary>
    Private WithEvents Timer_Keyb As New Timer
    ''' <summary>
    ''' Used as a one-shot 10 ms timer, so that ShowFindWindow returns before xStartFind is raised.
    ''' </summary>
    Private WithEvents Timer_Search As New Timer

    Private lvToolTip As String = ""

    Private lvColumnSorter As ListViewItemComparer

    ''' <summary>
    ''' A new DataObject is built for each drag in lv_OLEStartDrag.
    ''' </summary>
    Private xData As DataObject
    Private lvDefBackColor As Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    Private lvEditBackColor As Color = SystemColors.Window

    Private lvKey As String
    ''' <summary>
    ''' Passed to Get_KeybTimes in the constructor; 30 ms is added to it to get the delay before a
    ''' selection change on the focused item raises a click.
    ''' </summary>
    Private KeybWaitTime As Integer
    Private KeybRepeatTime As Integer

    ''' <summary>
    ''' The last width in pixels that FitColumnWidth0 or FitColumnWidth1 gave a column.
    ''' </summary>
    Private lvFitColumnWidth As Integer
    ''' <summary>
    ''' Compared with the clicked column in SortColumn to decide whether the sort direction flips or
    ''' restarts at ascending.
    ''' </summary>
    Private lvLastSortColumn As Integer

    ''' <summary>
    ''' -1 means no drag decision has been made yet for the current left-button gesture (it is reset
    ''' when the mouse moves without the left button), 2 means the drag was allowed and 0 means it
    ''' was refused, so xStartDrag is raised at most once per gesture.
    ''' </summary>
    Private DragAllowedEffects As Integer

    ''' <summary>
    ''' The mouse-down position, used as the origin for the 5-pixel drag threshold in lv_MouseMove.
    ''' </summary>
    Private MouseX As Integer
    Private MouseY As Integer

    Private lvHasFocus As Boolean
    Private lvAutoFocus As Boolean
    ''' <summary>
    ''' Set True whenever ClickX is raised and cleared by a selection change on the focused item;
    ''' Timer_Keyb only raises its delayed click while this is still False.
    ''' </summary>
    Private lvClickDone As Boolean
    Private lvMouseDown As Boolean
    ''' <summary>
    ''' lvRightButton is True from a plain right press (no modifier keys) until the next lv_ClickX
    ''' and suppresses selection and double-click handling; lvRightButtonBefore keeps its value from
    ''' that click for the RightButton property.
    ''' </summary>
    Private lvRightButton As Boolean
    Private lvRightButtonBefore As Boolean

    Private lvDisplayFind As Boolean = True

    Private lvSearchNext As Boolean

    ''' <summary>
    ''' Guards against re-entry while xStartFind handlers run, for example when a find window pumps
    ''' messages.
    ''' </summary>
    Private findF_Active As Boolean

    Private FindNextIsOk As Boolean

    Private BackColorDisabled As Boolean
    ''' <summary>
    ''' A one-shot skip: the next ItemSelectionChanged event clears it and does nothing else.
    ''' </summary>
    Private DisableNextSelectionChanged As Boolean

    Private lvShiftOnMouseDown As Boolean
    ''' <summary>
    ''' Set when items become selected during a mouse press in a multi-select list, so that
    ''' lv_MouseUp raises one click for the whole rectangle selection.
    ''' </summary>
    Private MouseRectangleSelected As Boolean

    Private lvAllowDrag As Boolean

    ''' <summary>
    ''' The button state is copied into lvRightButtonBefore before ClickX, so handlers that read
    ''' RightButton see this click's button. Restarting xTimer_Click for 200 ms keeps lv_MouseUp
    ''' from raising a second click right after this one.
    ''' </summary>
    Private Sub lv_ClickX()

        lvClickDone = True
        lvRightButtonBefore = lvRightButton
        RaiseEvent ClickX()
        If lvRightButton Then lvRightButton = False
        xTimer_Click(200, 1)

    End Sub

    ''' <summary>
    ''' RaiseClick is True for the Enter key, so that a click comes before DblClick. A mouse
    ''' double-click passes False because the Click event has already raised ClickX.
    ''' </summary>
    Private Sub lv_DoubleClickX(ByVal RaiseClick As Boolean)

        If RaiseClick Then
            lvClickDone = True
            RaiseEvent ClickX()
        End If
        RaiseEvent DblClick()

    End Sub

    ''' <summary>
    ''' Always takes the first entry of SelectedItems and deselects it until the native selected
    ''' count reaches zero. Each change sets DisableNextSelectionChanged, so the handler ignores the
    ''' event that change raises and no delayed clicks are queued.
    ''' </summary>
    Public Sub UnSelectAll()
        Dim xItem As ListViewItem = Nothing
        Do Until SelectCount < 1
            xItem = Me.SelectedItems(0)
            If xItem.Selected Then
                DisableNextSelectionChanged = True
                xItem.Selected = False
            End If
        Loop
        If Not xItem Is Nothing Then
            xItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Selects each unselected item in index order, setting the one-shot skip flag before each
    ''' change for the same reason as UnSelectAll.
    ''' </summary>
    Public Sub SelectAll()
        Dim xItem As ListViewItem = Nothing
        For i As Integer = 0 To Me.Count - 1
            xItem = Me.Items(i)
            If Not xItem.Selected Then
                DisableNextSelectionChanged = True
                xItem.Selected = True
            End If
        Next
        If Not xItem Is Nothing Then xItem = Nothing
    End Sub


    Public Property lKey() As String
        Get
            lKey = lvKey
        End Get
        Set(ByVal value As String)
            lvKey = value
        End Set
    End Property

    ''' <summary>
    ''' Asks the native control through LVM_GETCOUNTPERPAGE how many items fit in the visible area;
    ''' SelectKeyItem uses it to centre an item.
    ''' </summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            PageCount = SendMessage0(Me.Handle.ToInt32(), LVM_GETCOUNTPERPAGE, 0, 0)
        End Get
    End Property

    ''' <summary>
    ''' Prefers the focused item even when it is not selected. Failing that, it falls back to the
    ''' first selected item and tries to give it focus, ignoring any error. Returns Nothing when the
    ''' list is empty, or when nothing is focused and nothing is selected.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As ListViewItem
        Get
            Dim xItem As ListViewItem
            If Me.Count = 0 Then Return Nothing
            xItem = MyBase.FocusedItem
            If Not xItem Is Nothing Then
                SelectedItem = xItem
            ElseIf SelectCount = 0 Then
                Return Nothing
            Else
                xItem = MyBase.SelectedItems(0)
                If xItem.Focused = False Then
                    On Error Resume Next
                    xItem.Focused = True
                    On Error GoTo 0
                End If
                SelectedItem = xItem
            End If

        End Get
    End Property

    ''' <summary>
    ''' xindex is a position in the selection that the caller starts at 0; the method returns that
    ''' item and then advances xindex. With 3 selected items, calls with xindex 0, 1 and 2 return
    ''' items, and the call with 3 returns Nothing and leaves xindex at 3.
    ''' </summary>
    Public Function Get_NextSelected(ByRef xindex As Integer) As ListViewItem

        Dim lCount As Integer = SelectCount
        If lCount = 0 Then
            Get_NextSelected = Nothing
        ElseIf xindex >= lCount Then
            Get_NextSelected = Nothing
        Else
            Dim xItem As ListViewItem = MyBase.SelectedItems(xindex)
            xindex = xindex + 1
            Get_NextSelected = xItem
        End If
    End Function

    ''' <summary>
    ''' Increments before reading, so the caller starts xindex at -1. At the end xindex is reset to
    ''' -1 so the same loop can start again. With 2 selected items, -1 becomes 0 and 0 becomes 1,
    ''' each returning an item, and 1 becomes 2, which returns Nothing and sets xindex back to -1.
    ''' </summary>
    Public Function Get_NextSelected0(ByRef xindex As Integer) As ListViewItem

        Dim lCount As Integer = SelectCount
        If lCount = 0 Then
            Get_NextSelected0 = Nothing
        Else
            xindex = xindex + 1
            If xindex >= lCount Then
                xindex = -1
                Get_NextSelected0 = Nothing
            Else
                Get_NextSelected0 = MyBase.SelectedItems(xindex)
            End If

        End If
    End Function

    Public Property ToolTipText() As String
        Get
            ToolTipText = lvToolTip
        End Get
        Set(ByVal value As String)
            lvToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the colour; it takes effect at the next LostFocus.
    ''' </summary>
    Public Property BackColorDefault() As Color
        Get
            BackColorDefault = lvDefBackColor
        End Get
        Set(ByVal value As Color)
            If Not value.Equals(lvDefBackColor) Then
                lvDefBackColor = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stores the colour; it takes effect at the next GotFocus or MouseMove.
    ''' </summary>
    Public Property EditBackColor() As Color
        Get
            EditBackColor = lvEditBackColor
        End Get
        Set(ByVal value As Color)
            If Not value.Equals(lvEditBackColor) Then
                lvEditBackColor = value
            End If
        End Set
    End Property

    Public Property AutoFocus() As Boolean
        Get
            AutoFocus = lvAutoFocus
        End Get
        Set(ByVal value As Boolean)
            lvAutoFocus = value
        End Set
    End Property

    Public Property Icons() As ImageList
        Get
            Icons = MyBase.LargeImageList
        End Get
        Set(ByVal value As ImageList)
            MyBase.LargeImageList = value
        End Set
    End Property

    Public Property SmallIcons() As ImageList
        Get
            SmallIcons = MyBase.SmallImageList
        End Get
        Set(ByVal value As ImageList)
            MyBase.SmallImageList = value
        End Set
    End Property

    Public ReadOnly Property ColumnHeaders() As System.Windows.Forms.ListView.ColumnHeaderCollection
        Get
            ColumnHeaders = MyBase.Columns
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = MyBase.Items.Count
        End Get
    End Property

    Public ReadOnly Property ListItems() As System.Windows.Forms.ListView.ListViewItemCollection
        Get
            ListItems = MyBase.Items
        End Get
    End Property

    ''' <summary>
    ''' Default write-only indexer that sets a subitem's text, first padding the item with empty
    ''' subitems when it has too few. Example: an item holding only its text has SubItems.Count 1,
    ''' so setting SubItemIndex 3 adds three empty subitems and then writes index 3. An out-of-range
    ''' item index, or a SubItemIndex below 1 (the item's own text), is ignored.
    ''' </summary>
    Default Public WriteOnly Property xSubItems(ByVal ItemIndex As Integer, ByVal SubItemIndex As Integer) As String
        Set(ByVal Value As String)
            If ItemIndex >= 0 Then
                If ItemIndex < MyBase.Items.Count Then
                    If SubItemIndex >= 1 Then
                        Do While MyBase.Items(ItemIndex).SubItems.Count <= SubItemIndex
                            MyBase.Items(ItemIndex).SubItems.Add("")
                        Loop
                        MyBase.Items(ItemIndex).SubItems(SubItemIndex).Text = Value
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads the count from the native control with LVM_GETSELECTEDCOUNT rather than from the
    ''' SelectedItems collection.
    ''' </summary>
    Public ReadOnly Property SelectCount() As Integer
        Get
            SelectCount = SendMessage0(Me.Handle.ToInt32(), LVM_GETSELECTEDCOUNT, 0, 0)
        End Get
    End Property

    ''' <summary>
    ''' Joins the texts of the selected items with the delimiter plus a space, and ends with the
    ''' delimiter and "..." once MaxItemsInText items are shown. Example: selected items A, B and C
    ''' with a maximum of 2 and the delimiter "," give "A, B, ...". While lvText is still empty, an
    ''' item with empty text leaves it empty, so the next item starts the string and the count
    ''' restarts at 1.
    ''' </summary>
    Public Function SelectedItemsString(ByVal MaxItemsInText As Integer, ByVal xDelimiter As String) As String
        Dim ilvx As Integer
        Dim ilvx_Shown As Integer
        Dim lvText As String = ""
        Dim lCount As Integer = SelectCount
        If lCount = 0 Then
            Return ""
        Else
            For ilvx = 0 To lCount - 1
                If lvText = "" Then
                    lvText = MyBase.SelectedItems(ilvx).Text
                    ilvx_Shown = 1
                Else
                    ilvx_Shown = ilvx_Shown + 1
                    If ilvx_Shown > MaxItemsInText Then
                        lvText = lvText & xDelimiter & " ..."
                        Exit For
                    End If
                    lvText = lvText & xDelimiter & " " & MyBase.SelectedItems(ilvx).Text
                End If
            Next
            Return lvText
        End If

    End Function

    ''' <summary>
    ''' True when the most recent click raised through lv_ClickX came from a right press with no
    ''' modifier keys.
    ''' </summary>
    Public ReadOnly Property RightButton() As Boolean
        Get
            RightButton = lvRightButtonBefore
        End Get
    End Property

    Public ReadOnly Property CheckCount() As Integer
        Get
            CheckCount = MyBase.CheckedItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Also removes the sort images from every column header, through SetColumnIcon(-1).
    ''' </summary>
    Private Sub ClearColumnSorter()
        ' Check if the list is already marked for sorting. If not,
        ' don't bother clearing.
        If Not MyBase.ListViewItemSorter Is Nothing Then
            ' Clear the list view sorter and reset the sort order to none.
            MyBase.ListViewItemSorter = Nothing
            lvColumnSorter = Nothing
            MyBase.Sorting = Windows.Forms.SortOrder.None
            Call SetColumnIcon(-1, System.Windows.Forms.SortOrder.None)
        End If
    End Sub

    ''' <summary>
    ''' Uses image 0 of SmallImageList for an ascending column and image 1 for any other order, and
    ''' removes images from all other columns; Column -1 therefore clears them all. Does nothing
    ''' without a SmallImageList, and any error ends the method without raising.
    ''' </summary>
    Private Sub SetColumnIcon(ByVal Column As Integer, ByVal Order As System.Windows.Forms.SortOrder)
        Dim xi As Integer

        If MyBase.SmallImageList Is Nothing Then Exit Sub
        On Error GoTo BadEnd

        For xi = 0 To MyBase.Columns.Count - 1
            If xi = Column Then
                If Order = Windows.Forms.SortOrder.Ascending Then
                    MyBase.Columns(xi).ImageIndex = 0
                Else
                    MyBase.Columns(xi).ImageIndex = 1
                End If
            ElseIf Not MyBase.Columns(xi).ImageIndex = -1 Then
                MyBase.Columns(xi).ImageIndex = -1
                MyBase.Columns(xi).TextAlign = MyBase.Columns(xi).TextAlign
            End If
        Next
SubExit:
        Exit Sub
BadEnd:
        Resume SubExit
    End Sub

    ''' <summary>
    ''' The getter returns -1 when no sorter is installed. The setter treats -1 as clearing the
    ''' sort, while 0 up to the column count minus 1 installs a sorter if needed and sorts by that
    ''' column using the base Sorting property as the order. Any other value is ignored.
    ''' </summary>
    Public Property SortKey() As Integer

        Get
            If MyBase.ListViewItemSorter Is Nothing Then
                SortKey = -1
            Else
                SortKey = lvColumnSorter.SortColumn
            End If
        End Get
        Set(ByVal value As Integer)
            If value = -1 Then
                ClearColumnSorter()
            ElseIf value >= 0 Then
                If value < Me.ColumnHeaders.Count Then
                    If MyBase.ListViewItemSorter Is Nothing Then
                        lvColumnSorter = New ListViewItemComparer
                        MyBase.ListViewItemSorter = lvColumnSorter
                    End If
                    lvColumnSorter.Order = MyBase.Sorting
                    lvColumnSorter.SortColumn = value
                    lvLastSortColumn = value
                    MyBase.Sort()
                    SetColumnIcon(value, lvColumnSorter.Order)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The first sort, or a sorter whose Order is None, starts at ascending. Clicking
    ''' lvLastSortColumn again flips the direction, and clicking another column restarts at
    ''' ascending. Example: click column 2 for ascending, click it again for descending, then click
    ''' column 0 for ascending.
    ''' </summary>
    Private Sub SortColumn(ByVal Column As Integer)
        Dim new_sort_column As Boolean
        ' Toggle the sort direction.
        If MyBase.ListViewItemSorter Is Nothing Then
            lvColumnSorter = New ListViewItemComparer
            MyBase.ListViewItemSorter = lvColumnSorter
            new_sort_column = False
        Else
            new_sort_column = (lvColumnSorter.Order <> Windows.Forms.SortOrder.None)
        End If

        If new_sort_column Then
            If Column = lvLastSortColumn Then
                If lvColumnSorter.Order = Windows.Forms.SortOrder.Ascending Then
                    lvColumnSorter.Order = Windows.Forms.SortOrder.Descending
                Else
                    lvColumnSorter.Order = Windows.Forms.SortOrder.Ascending
                End If
            Else
                lvColumnSorter.Order = Windows.Forms.SortOrder.Ascending
            End If
        Else
            lvColumnSorter.Order = Windows.Forms.SortOrder.Ascending
            new_sort_column = True
        End If
        lvColumnSorter.SortColumn = Column
        MyBase.Sort()
        ' Set the column icons.
        Call SetColumnIcon(Column, lvColumnSorter.Order)
        lvLastSortColumn = Column

    End Sub

    ''' <summary>
    ''' Finds an item by its key (Name), reusing the current SelectedItem when it already has that
    ''' key. DoUnSelect True deselects the item; False selects and focuses it. The item is only
    ''' touched when its state differs. A missing key, an empty list or any error ends the method
    ''' quietly.
    ''' </summary>
    Public Sub SelectKeyItem(ByVal FindKey As String, ByVal DoUnSelect As Boolean, ByVal IsMultiSelect As Boolean, ByVal DoEnsureVisible As Boolean)
        Dim xi As Integer
        Dim IsH As Integer
        On Error GoTo BadEnd
        Dim lCount As Integer = MyBase.Items.Count
        If lCount = 0 Then Exit Sub

        ' In single-select use the other items are cleared first, so only the found item ends up
        ' selected.
        If IsMultiSelect = False Then Call UnSelectAll()


        ' dn is half a page, and IsH is 1 when the page count is even, so the rows above and below
        ' xi together cover one page.
        Dim n As Integer = PageCount
        Dim dn As Integer = n \ 2
        If n Mod 2 = 0 Then IsH = 1 Else IsH = 0

        If Not Me.SelectedItem Is Nothing Then
            If Me.SelectedItem.Name = FindKey Then
                xi = Me.SelectedItem.Index
            ElseIf ItemExists(FindKey) Then
                xi = MyBase.Items(FindKey).Index
            Else
                GoTo SubEnd
            End If
        ElseIf ItemExists(FindKey) Then
            xi = MyBase.Items(FindKey).Index
        Else
            GoTo SubEnd
        End If

        If MyBase.Items(xi).Selected = DoUnSelect Then
            DisableNextSelectionChanged = True
            MyBase.Items(xi).Selected = Not DoUnSelect
            MyBase.Items(xi).Focused = Not DoUnSelect
        End If

        If Not DoEnsureVisible Then GoTo SubEnd

        ' In Details view the rows xi-(dn-IsH) and xi+dn are made visible (passed through maxI and
        ' minI), to bring xi near the middle. Example: a page of 10 and xi 40 give dn 5 and IsH 1,
        ' so items 36 and 45 are made visible.
        If MyBase.View = Windows.Forms.View.Details Then
            MyBase.Items(maxI(xi - (dn - IsH), 0)).EnsureVisible()
            MyBase.Items(minI(xi + dn, lCount - 1)).EnsureVisible()
        Else
            MyBase.Items(xi).EnsureVisible()
        End If
SubEnd:
        Exit Sub
BadEnd:
        Resume SubEnd
    End Sub

    ''' <summary>
    ''' Items(key) looks an item up by Name and gives Nothing when none matches; reading .Name then
    ''' raises an error, which jumps to BadEnd and leaves the result False.
    ''' </summary>
    Public Function ItemExists(ByVal ItemKey As String) As Boolean
        On Error GoTo BadEnd
        If MyBase.Items(ItemKey).Name = ItemKey Then ItemExists = True
SubEnd:
        Exit Function
BadEnd:
        Dim msg As String = Err.Number
        Resume SubEnd
    End Function

    Public Function GetFirstVisible() As ListViewItem
        GetFirstVisible = MyBase.TopItem
    End Function

    ''' <summary>
    ''' Tags the last column in Columns, which is the one most recently appended.
    ''' </summary>
    Public Sub SetColumnTag(ByVal xTag As String)
        Dim Column As Integer = MyBase.Columns.Count - 1
        MyBase.Columns(Column).Tag = xTag
    End Sub

    ''' <summary>
    ''' Returns "" for an untagged column and for any index at or above the column count.
    ''' </summary>
    Public Function GetColumnTag(ByVal Column As Integer) As String
        If Column < MyBase.Columns.Count Then
            If MyBase.Columns(Column).Tag Is Nothing Then
                GetColumnTag = ""
            Else
                GetColumnTag = MyBase.Columns(Column).Tag
            End If
        Else
            GetColumnTag = ""
        End If
    End Function
    ''' <summary>
    ''' Returns True with Column set to the first column whose tag, as a string, equals xTag.
    ''' Otherwise returns False and leaves Column unchanged.
    ''' </summary>
    Public Function GetColumnTagIndex(ByVal xTag As String, ByRef Column As Integer) As Boolean
        For xi As Integer = 0 To MyBase.Columns.Count - 1
            If CStr(MyBase.Columns(xi).Tag) = xTag Then
                Column = xi
                GetColumnTagIndex = True
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Column0 is zero-based. The column gets the control width minus the other columns' widths
    ''' minus 22, but never less than MinWidthPixel. Example: width 500 and other columns of 150 and
    ''' 120 give 500 - (270 + 22) = 208.
    ''' </summary>
    Public Sub FitColumnWidth0(ByVal Column0 As Integer, ByVal MinWidthPixel As Integer)
        Dim lW As Integer
        Dim C_Max As Integer = MyBase.Columns.Count
        If Column0 < C_Max Then
            For xi As Integer = 0 To C_Max - 1
                If xi <> Column0 Then lW = lW + MyBase.Columns(xi).Width
            Next
            lvFitColumnWidth = maxI(MinWidthPixel, Me.Width - (lW + 22))
            MyBase.Columns(Column0).Width = lvFitColumnWidth
        End If
    End Sub

    ''' <summary>
    ''' Like FitColumnWidth0, but Column1 counts from 1 and the minimum is divided by 15 first.
    ''' Example: Column1 2 and MinWidthTwips 1500 resize Columns(1) with a minimum of 100 pixels.
    ''' </summary>
    Public Sub FitColumnWidth1(ByVal Column1 As Integer, ByVal MinWidthTwips As Integer)
        Dim lW As Integer
        Dim C_Max As Integer = MyBase.Columns.Count
        Dim MinWidthPixel As Integer
        If Column1 <= C_Max Then
            For xi As Integer = 1 To C_Max
                If xi <> Column1 Then lW = lW + MyBase.Columns(xi - 1).Width
            Next
            MinWidthPixel = MinWidthTwips \ 15
            lvFitColumnWidth = maxI(MinWidthPixel, Me.Width - (lW + 22))
            MyBase.Columns(Column1 - 1).Width = lvFitColumnWidth
        End If
    End Sub

    Public ReadOnly Property GetFitColumnWidth0() As Integer
        Get
            GetFitColumnWidth0 = lvFitColumnWidth
        End Get
    End Property

    ''' <summary>
    ''' Multiplies the stored pixel width by 15, the inverse of the division in FitColumnWidth1.
    ''' </summary>
    Public ReadOnly Property GetFitColumnWidth1() As Integer
        Get
            GetFitColumnWidth1 = lvFitColumnWidth * 15
        End Get
    End Property

    ''' <summary>
    ''' True when Shift was held at the last mouse-down; lv_MouseUp also forces it True after a
    ''' rectangle selection.
    ''' </summary>
    Public ReadOnly Property ShiftSelected() As Boolean
        Get
            ShiftSelected = lvShiftOnMouseDown
        End Get
    End Property

    ''' <summary>
    ''' Raises a click for the focused item, or for the single selected item when nothing is
    ''' focused; with no focus and zero or several selected items it does nothing. DoSelect selects
    ''' the item first when it is not selected.
    ''' </summary>
    Public Sub DoClick(Optional ByVal DoSelect As Boolean = True)

        Dim xItem As ListViewItem = MyBase.FocusedItem
        If xItem Is Nothing Then
            If Not SelectCount = 1 Then GoTo SubEnd
            xItem = MyBase.SelectedItems(0)
        End If

        If Not xItem.Selected Then If DoSelect = True Then xItem.Selected = True

        Call lv_ClickX()
        xItem = Nothing

SubEnd:
    End Sub

    ''' <summary>
    ''' IncludeColumnHeaders True uses the base Clear, which removes columns as well as items; both
    ''' paths drop the sorter and the header sort images.
    ''' </summary>
    Public Overloads Sub Clear(ByVal IncludeColumnHeaders As Boolean)
        If IncludeColumnHeaders Then
            MyBase.Clear()
        Else
            MyBase.Items.Clear()
        End If
        Call ClearColumnSorter()
    End Sub

    ''' <summary>
    ''' SortOk starts as True and is passed ByRef, so handlers can veto the built-in sort.
    ''' </summary>
    Private Sub lv_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles Me.ColumnClick
        Dim SortOk As Boolean = True
        RaiseEvent ColumnClickX(SortOk)
        If SortOk Then SortColumn(e.Column)
    End Sub

    ''' <summary>
    ''' Clicks on empty space, where no item has focus, raise nothing.
    ''' </summary>
    Private Sub lv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If MyBase.FocusedItem Is Nothing Then Exit Sub
        lv_ClickX()
    End Sub

    ''' <summary>
    ''' A double-click that follows a plain right press is ignored.
    ''' </summary>
    Private Sub lv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        If lvRightButton Then Exit Sub
        lv_DoubleClickX(False)
    End Sub

    ''' <summary>
    ''' A selection change on the focused item (from the keyboard or a click) arms a delayed click:
    ''' lvClickDone is cleared, xTimer_Keyb starts with KeybWaitTime + 30 ms, and Timer_Keyb polls
    ''' every 10 ms. If a mouse click raises ClickX first, lvClickDone turns True and the timer
    ''' raises nothing.
    ''' </summary>
    Private Sub lv_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles MyBase.ItemSelectionChanged
        If DisableNextSelectionChanged Then
            DisableNextSelectionChanged = False : Exit Sub
        End If
        If lvRightButton Then Exit Sub
        ' Events for items no longer attached to a ListView are ignored.
        If e.Item.ListView Is Nothing Then Exit Sub
        If e.Item Is MyBase.FocusedItem Then
            lvClickDone = False
            xTimer_Keyb(KeybWaitTime + 30, 1)
            Timer_Keyb.Interval = 10
            Timer_Keyb.Enabled = True

        ElseIf MyBase.MultiSelect AndAlso (lvMouseDown And e.IsSelected) Then
            If Me.SelectCount = 1 Then Me.FocusedItem = e.Item
            MouseRectangleSelected = True
        End If
    End Sub

    Public Property DisableBackColorAutoSet() As Boolean
        Get
            DisableBackColorAutoSet = BackColorDisabled
        End Get
        Set(ByVal value As Boolean)
            BackColorDisabled = value
        End Set
    End Property

    Private Sub lv_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If Not BackColorDisabled Then
            ' The colours are compared as OLE values, so a named colour and an RGB colour with the
            ' same components count as equal and are not reassigned.
            If System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) <> System.Drawing.ColorTranslator.ToOle(lvEditBackColor) Then
                MyBase.BackColor = lvEditBackColor
            End If
        End If
        ' Clears any mouse-down state left over from before focus arrived.
        lvMouseDown = False
        lvHasFocus = True
    End Sub

    Private Sub lv_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        If Not BackColorDisabled Then
            If System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) <> System.Drawing.ColorTranslator.ToOle(lvDefBackColor) Then
                MyBase.BackColor = lvDefBackColor
            End If
        End If
        lvHasFocus = False
    End Sub

    ''' <summary>
    ''' For a single button, xbutt is 1, 2 or 4; xKey is the same modifier mask as in KeyDownX.
    ''' lvRightButton is True only for a right press with no modifiers.
    ''' </summary>
    Private Sub lv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim xbutt As Integer
        If e.Button = System.Windows.Forms.MouseButtons.Left Then xbutt = 1
        If e.Button = System.Windows.Forms.MouseButtons.Right Then xbutt = xbutt + 2
        If e.Button = System.Windows.Forms.MouseButtons.Middle Then xbutt = xbutt + 4

        Dim xKey As Integer
        If My.Computer.Keyboard.ShiftKeyDown Then xKey = 1
        If My.Computer.Keyboard.CtrlKeyDown Then xKey = xKey + 2
        If My.Computer.Keyboard.AltKeyDown Then xKey = xKey + 4

        lvRightButton = (xbutt = 2 And xKey = 0)

        lvMouseDown = True
        lvShiftOnMouseDown = ((xKey And 1) = 1)
        MouseX = e.X
        MouseY = e.Y
        RaiseEvent MouseDownX(xbutt, xKey, e.X, e.Y)
    End Sub

    Public Property AllowDrag() As Boolean
        Get
            AllowDrag = lvAllowDrag
        End Get
        Set(ByVal value As Boolean)
            lvAllowDrag = value
        End Set
    End Property
    ''' <summary>
    ''' Moving over the list restores the edit colour when focused, or takes focus when AutoFocus is
    ''' on (GotFocus then sets the colour). A left-button move of more than 5 pixels on either axis
    ''' from the mouse-down point starts the drag decision when both AllowDrag and AllowDrop are
    ''' True.
    ''' </summary>
    Private Sub lv_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) <> System.Drawing.ColorTranslator.ToOle(lvEditBackColor) Then

            If lvHasFocus Then
                MyBase.BackColor = lvEditBackColor
            ElseIf lvAutoFocus Then
                On Error Resume Next
                Me.Focus()
                On Error GoTo 0
            End If
        End If

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Math.Abs(MouseX - e.X) > 5 Or Math.Abs(MouseY - e.Y) > 5 Then
                If AllowDrag And Me.AllowDrop Then
                    If DragAllowedEffects = -1 Then
                        Dim DragIsOk As Boolean
                        RaiseEvent xStartDrag(DragIsOk)

                        If DragIsOk Then
                            DragAllowedEffects = 2
                            Call lv_OLEStartDrag()
                        Else
                            DragAllowedEffects = 0
                        End If


                    End If
                Else
                    DragAllowedEffects = 0
                End If
            End If
        Else
            DragAllowedEffects = -1
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Puts the Name of each selected item into a file-drop list and raises a click before the drag
    ''' starts, so handlers see the current selection. It only offers Move, and any error ends the
    ''' method without raising.
    ''' </summary>
    Private Sub lv_OLEStartDrag()
        If DragAllowedEffects = 0 Or MyBase.FocusedItem Is Nothing Then Exit Sub
        On Error GoTo BadEnd

        If xData IsNot Nothing Then xData = Nothing
        xData = New DataObject
        Dim OriginalFilenames As New System.Collections.Specialized.StringCollection

        For xi As Integer = 0 To Me.SelectCount - 1
            OriginalFilenames.Add(Me.SelectedItems(xi).Name)
        Next

        xData.SetFileDropList(OriginalFilenames)

        Call lv_ClickX()


        If Me.DoDragDrop(xData, System.Windows.Forms.DragDropEffects.Move) = System.Windows.Forms.DragDropEffects.Copy Then
            Call RemoveSelectedItems()
        End If

SubExit:
        Exit Sub
BadEnd:
        Resume SubExit
    End Sub

    ''' <summary>
    ''' Accepts the drop as a move only when the source offers exactly Move.
    ''' </summary>
    Private Sub lv_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragOver
        If e.AllowedEffect = Windows.Forms.DragDropEffects.Move Then
            e.Effect = Windows.Forms.DragDropEffects.Move
        End If
    End Sub

    ''' <summary>
    ''' After a rectangle selection, one click is raised unless lv_ClickX ran within the last 200
    ''' ms, and Shift is reported as held so ShiftSelected reads True.
    ''' </summary>
    Private Sub lv_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        lvMouseDown = False
        If MouseRectangleSelected Then
            MouseRectangleSelected = False
            If xTimer_Click(0, 2) Then
                lvShiftOnMouseDown = True
                lv_ClickX()
            End If
        End If

    End Sub


    ''' <summary>
    ''' untereinander True puts each column on its own line (CRLF); False separates them with tabs,
    ''' and every item ends with CRLF. Nothing happens on an empty list, and no selection clears the
    ''' clipboard. A single selection copies only that row. When every item is selected a header row
    ''' comes first. Example: two columns, tabs, all of 2 items gives
    ''' "Name&lt;TAB&gt;Size&lt;CRLF&gt;A&lt;TAB&gt;1&lt;CRLF&gt;B&lt;TAB&gt;2&lt;CRLF&gt;".
    ''' </summary>
    Private Sub CopyItems(ByVal untereinander As Boolean)
        Dim ClipText As StringBuilder
        Dim AppenderText As String

        Dim nCount As Integer = Me.Count
        If nCount = 0 Then Exit Sub
        Dim nSelected As Integer = Me.SelectCount
        If nSelected = 0 Then
            Clipboard.Clear() : Exit Sub
        End If

        Dim oldcrs As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        Dim nColumns As Integer = Me.Columns.Count
        ' The capacity is only an estimate of 32 characters per cell; the StringBuilder still
        ' grows past it.
        Dim CopyMaxLength As Integer = nSelected * (nColumns * 32)
        ClipText = New StringBuilder(CopyMaxLength)

        ' The busy cursor stays on for at least 300 ms, measured by xTimer_Pause and waited out at
        ' SubEnd.
        System.Windows.Forms.Cursor.Current = Cursors.AppStarting
        Call xTimer_Pause(300, 1)

        If untereinander Then
            AppenderText = vbCrLf
        Else
            AppenderText = vbTab
        End If

        Dim lvItem As ListViewItem
        If nSelected = 1 Then
            lvItem = Me.SelectedItems(0)
            For xCol As Integer = 0 To nColumns - 1
                If xCol = 0 Then
                    ClipText.Append(lvItem.Text)
                Else
                    ClipText.Append(AppenderText & lvItem.SubItems(xCol).Text)
                End If
            Next
            ClipText.Append(vbCrLf)
            Clipboard.Clear()
            Clipboard.SetText(ClipText.ToString)
            GoTo SubEnd
        End If

        If nSelected = nCount Then
            For xCol As Integer = 0 To nColumns - 1
                If xCol = 0 Then
                    ClipText.Append(Me.Columns(xCol).Text)
                Else
                    ClipText.Append(AppenderText & Me.Columns(xCol).Text)
                End If
            Next
            ClipText.Append(vbCrLf)
        End If

        ' Reads the selected items through a collection bound to this control.
        Dim selItem As ListView.SelectedListViewItemCollection = New ListView.SelectedListViewItemCollection(Me)
        For xlist As Integer = 0 To selItem.Count - 1
            lvItem = selItem(xlist)

            For xCol As Integer = 0 To nColumns - 1
                If xCol = 0 Then
                    ClipText.Append(lvItem.Text)
                Else
                    ClipText.Append(AppenderText & lvItem.SubItems(xCol).Text)
                End If
            Next
            ClipText.Append(vbCrLf)
        Next
        selItem = Nothing

        Clipboard.Clear()
        Clipboard.SetText(ClipText.ToString)
SubEnd:
        ' Pumps messages until the 300 ms started above have passed, on both the single-row and
        ' multi-row paths, and then restores the cursor.
        While xTimer_Pause(0, 2) = 0
            Application.DoEvents()
        End While
        System.Windows.Forms.Cursor.Current = oldcrs
    End Sub

    ''' <summary>
    ''' Repeatedly removes the first selected item until the native selected count is zero.
    ''' </summary>
    Public Sub RemoveSelectedItems()
        If Me.SelectCount = 0 Then Exit Sub
        Do
            Me.Items.RemoveAt(Me.SelectedItems(0).Index)
        Loop While Not Me.SelectCount = 0
    End Sub

    Public Property DisplayFind() As Boolean
        Get
            DisplayFind = lvDisplayFind
        End Get
        Set(ByVal value As Boolean)
            lvDisplayFind = value
        End Set
    End Property

    ''' <summary>
    ''' Raises xStartFind only when the list has items and no find is already running. The handler's
    ''' loaded flag decides whether the next plain key 114 asks for a find-next.
    ''' </summary>
    Private Sub FindInLv(ByVal FindNext As Boolean)
        Dim findlvF_loaded As Boolean
        If Not findF_Active And MyBase.Items.Count <> 0 Then
            findF_Active = True
            RaiseEvent xStartFind(FindNext, findlvF_loaded)
            FindNextIsOk = findlvF_loaded
            findF_Active = False
        End If
    End Sub

    ''' <summary>
    ''' The Static flag drops key presses that arrive while an earlier one is still being handled,
    ''' for example while ClickX or xStartFind handlers pump messages. Plain key 114 repeats the
    ''' find; Ctrl alone with A, F, N, U, C or 45 runs the commented actions, and other combinations
    ''' are ignored.
    ''' </summary>
    Private Sub KeyCodeCheck(ByVal KeyCode As Integer, ByVal Ctrl As Boolean, ByVal Alt As Boolean, ByVal Shift As Boolean)
        Static inLv_KeyDown As Boolean

        If inLv_KeyDown Then Exit Sub
        inLv_KeyDown = True

        If Not (Ctrl Or Alt Or Shift) Then
            If KeyCode = 114 Then
                If lvDisplayFind Then FindInLv(FindNextIsOk)
            End If
        ElseIf Ctrl And Not (Alt Or Shift) Then

            If KeyCode = 65 Then                  'Select All
                If MyBase.MultiSelect Then
                    SelectAll()
                    If MyBase.Items.Count > 0 Then
                        RaiseEvent ClickX()
                    End If
                End If
            ElseIf KeyCode = 70 Then              'Find new
                If lvDisplayFind Then
                    FindInLv(False)
                End If
            ElseIf KeyCode = 78 Then
                UnSelectAll()                     'Select None
                If MyBase.Items.Count > 0 Then
                    RaiseEvent ClickX()
                End If
            ElseIf KeyCode = 85 Then                  'Copy, one value per line
                CopyItems(True)
            ElseIf KeyCode = 45 Or KeyCode = 67 Then          'Copy, tab separated
                CopyItems(False)
            End If
        End If
        inLv_KeyDown = False
    End Sub

    ''' <summary>
    ''' Ignored while a find is running; otherwise Timer_Search starts the find on its next tick.
    ''' </summary>
    Public Sub ShowFindWindow(ByVal SearchNext As Boolean)
        If Not findF_Active Then
            lvSearchNext = SearchNext
            Timer_Search.Interval = 10
            Timer_Search.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Returns the first item, in index order, whose Tag as a string equals SearchedTag, or
    ''' Nothing.
    ''' </summary>
    Public Function FindItemTag(ByVal SearchedTag As String) As ListViewItem
        Dim xi As Integer

        For xi = 0 To MyBase.Items.Count - 1
            If CStr(MyBase.Items.Item(xi).Tag) = SearchedTag Then
                FindItemTag = MyBase.Items.Item(xi)
                Exit Function
            End If
        Next
        FindItemTag = Nothing
    End Function

    ''' <summary>
    ''' KeyDownX is raised before the built-in shortcuts run.
    ''' </summary>
    Private Sub lv_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim xKey As Integer
        If e.Shift Then xKey = 1
        If e.Control Then xKey = xKey + 2
        If e.Alt Then xKey = xKey + 4

        RaiseEvent KeyDownX(e.KeyCode, xKey)
        Call KeyCodeCheck(e.KeyCode, e.Control, e.Alt, e.Shift)
    End Sub

    ''' <summary>
    ''' Enter (13) acts as a double-click that is preceded by a click; other characters go to
    ''' KeyPressX, and a handler result of 0 suppresses the character.
    ''' </summary>
    Private Sub lv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim xAsc As Integer = Asc(e.KeyChar)
        If xAsc = 13 Then
            Call lv_DoubleClickX(True)
            e.Handled = True
            Exit Sub
        End If

        RaiseEvent KeyPressX(xAsc)
        If xAsc = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' A stopwatch on GetTickCount kept in Static variables. Mode 1 records the start and the
    ''' duration; mode 2 returns True once the elapsed time reaches the duration, or when the stored
    ''' tick is greater than the current one, and then sets the duration to 0 so later checks stay
    ''' True. Example: started at tick 1000 for 200 ms, a check at 1150 is False and one at 1210 is
    ''' True. Any other mode returns False.
    ''' </summary>
    Private Function xTimer_Click(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static retainClick As Integer
        Static ShowCLICK As Integer
        Dim FormATime As Integer
        Select Case mode
            Case 1
                retainClick = GetTickCount
                ShowCLICK = msec
            Case 2
                FormATime = GetTickCount
                If retainClick > FormATime Or FormATime - retainClick >= ShowCLICK Then
                    ShowCLICK = 0
                    xTimer_Click = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' The same stopwatch as xTimer_Click with its own Static state, used for the minimum
    ''' busy-cursor time in CopyItems.
    ''' </summary>
    Private Function xTimer_Pause(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static retainPause As Integer
        Static ShowPAUSE As Integer
        Dim FormATime As Integer
        Select Case mode
            Case 1
                retainPause = GetTickCount
                ShowPAUSE = msec
            Case 2
                FormATime = GetTickCount
                If retainPause > FormATime Or FormATime - retainPause >= ShowPAUSE Then
                    ShowPAUSE = 0
                    xTimer_Pause = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' The same stopwatch again, armed by the selection handler and checked by Timer_Keyb.
    ''' </summary>
    Private Function xTimer_Keyb(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static retainKeyb As Integer
        Static ShowKEYB As Integer
        Dim FormATime As Integer
        Select Case mode
            Case 1
                retainKeyb = GetTickCount
                ShowKEYB = msec
            Case 2
                FormATime = GetTickCount
                If retainKeyb > FormATime Or FormATime - retainKeyb >= ShowKEYB Then
                    ShowKEYB = 0
                    xTimer_Keyb = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Once the delay has passed the timer stops, and a click is raised only if none happened
    ''' meanwhile and the mouse is not held down, since mouse gestures raise their own clicks
    ''' through Click or MouseUp.
    ''' </summary>
    Private Sub Timer_Keyb_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Keyb.Tick
        If xTimer_Keyb(0, 2) = True Then
            Timer_Keyb.Enabled = False
            If Not lvClickDone Then
                If Not lvMouseDown Then
                    lv_ClickX()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Disables itself first so the find runs once per ShowFindWindow call.
    ''' </summary>
    Private Sub Timer_Search_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Search.Tick
        Timer_Search.Enabled = False
        If Not findF_Active Then FindInLv(lvSearchNext)
    End Sub

    ReadOnly Property Get_KeybWaitTime() As Integer
        Get
            Get_KeybWaitTime = KeybWaitTime
        End Get
    End Property

    ''' <summary>
    ''' Starts in Details view with full-row selection, keeps the selection visible without focus,
    ''' and shows the default colour until focus arrives.
    ''' </summary>
    Public Sub New()

        MyBase.View = View.Details
        MyBase.FullRowSelect = True

        MyBase.HideSelection = False
        MyBase.BackColor = lvDefBackColor
        Me.EditBackColor = lvEditBackColor

        Call Get_KeybTimes(KeybWaitTime, KeybRepeatTime)

    End Sub
End Class
