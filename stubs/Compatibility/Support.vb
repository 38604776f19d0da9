' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support (called as VB6.Format, VB6.GetItemData,
' ...): VB6's Format, item data and item text of list and combo boxes, twips at the screen's dpi, and
' ShowForm.
Public Module Support
    Private m_DpiX, m_DpiY As Single

    ' VB6 Format. "@" and "&" are character placeholders filled from the right ("@" gives a space
    ' where no character is left, characters beyond the placeholders stand in front); the named date
    ' formats become .NET's; all else formats like .NET's ToString.
    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "", Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
        If Style Is Nothing OrElse Style.IndexOfAny("@&".ToCharArray()) < 0 Then
            Select Case LCase(Style)
                Case "long date" : Style = "D"
                Case "short date" : Style = "d"
                Case "long time" : Style = "T"
                Case "short time" : Style = "HH:mm"
            End Select
            Return Strings.Format(Expression, Style)
        End If
        Dim s As String = If(Expression Is Nothing, "", CStr(Expression))
        Dim r As String = ""
        Dim p As Integer = s.Length
        For i As Integer = Style.Length - 1 To 0 Step -1
            Select Case Style(i)
                Case "@"c, "&"c
                    If p > 0 Then
                        p -= 1 : r = s(p) & r
                    ElseIf Style(i) = "@"c Then
                        r = " " & r
                    End If
                Case Else
                    r = Style(i) & r
            End Select
        Next
        Return s.Substring(0, p) & r
    End Function

    Private Function ItemsOf(ByVal LstBox As Control) As IList
        If TypeOf LstBox Is ComboBox Then Return DirectCast(LstBox, ComboBox).Items
        Return DirectCast(LstBox, ListBox).Items
    End Function

    ' Item data lives in the item: a ListBoxItem keeps it; a plain item gets 0.
    Public Function GetItemData(ByVal LstBox As Control, ByVal Index As Integer) As Integer
        Dim o As ListBoxItem = TryCast(ItemsOf(LstBox)(Index), ListBoxItem)
        If o Is Nothing Then Return 0
        Return o.ItemData
    End Function

    ' A plain item is replaced by a ListBoxItem of the same text; the selection and check stay.
    Public Sub SetItemData(ByVal LstBox As Control, ByVal Index As Integer, ByVal ItemData As Integer)
        Dim o As ListBoxItem = TryCast(ItemsOf(LstBox)(Index), ListBoxItem)
        If o IsNot Nothing Then
            o.ItemData = ItemData
        Else
            SetItem(LstBox, Index, New ListBoxItem(GetItemString(LstBox, Index), ItemData))
        End If
    End Sub

    Public Function GetItemString(ByVal LstBox As Control, ByVal Index As Integer) As String
        Return DirectCast(LstBox, ListControl).GetItemText(ItemsOf(LstBox)(Index))
    End Function

    Public Sub SetItemString(ByVal LstBox As Control, ByVal Index As Integer, ByVal ItemString As String)
        Dim o As ListBoxItem = TryCast(ItemsOf(LstBox)(Index), ListBoxItem)
        If o IsNot Nothing Then
            SetItem(LstBox, Index, New ListBoxItem(ItemString, o.ItemData))
        Else
            SetItem(LstBox, Index, ItemString)
        End If
    End Sub

    ' Mono's CheckedListBox clears a replaced item's check: it is given back.
    Private Sub SetItem(ByVal LstBox As Control, ByVal Index As Integer, ByVal Item As Object)
        Dim Sel As Integer = DirectCast(LstBox, ListControl).SelectedIndex
        Dim Chk As CheckedListBox = TryCast(LstBox, CheckedListBox)
        Dim State As CheckState = If(Chk Is Nothing, CheckState.Unchecked, Chk.GetItemCheckState(Index))
        ItemsOf(LstBox)(Index) = Item
        If State <> CheckState.Unchecked Then Chk.SetItemCheckState(Index, State)
        If Sel = Index AndAlso DirectCast(LstBox, ListControl).SelectedIndex <> Sel Then DirectCast(LstBox, ListControl).SelectedIndex = Sel
    End Sub

    Private Sub GetDpi()
        If m_DpiX = 0 Then
            Using g As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                m_DpiX = g.DpiX : m_DpiY = g.DpiY
            End Using
        End If
    End Sub

    Public Function TwipsToPixelsX(ByVal X As Double) As Double
        GetDpi()
        Return X * m_DpiX / 1440
    End Function

    Public Function TwipsToPixelsY(ByVal Y As Double) As Double
        GetDpi()
        Return Y * m_DpiY / 1440
    End Function

    Public Function PixelsToTwipsX(ByVal X As Double) As Double
        GetDpi()
        Return X * 1440 / m_DpiX
    End Function

    Public Function PixelsToTwipsY(ByVal Y As Double) As Double
        GetDpi()
        Return Y * 1440 / m_DpiY
    End Function

    ' Modal = 1 shows the form modally. Mono's ShowDialog disables the open forms and enables them
    ' again only when the form closes, not when it ends by Hide: as in VB6, they are given back however
    ' it ends.
    Public Sub ShowForm(ByVal Form As Form, Optional ByVal Modal As Integer = 0, Optional ByVal OwnerForm As Form = Nothing)
        If Modal <> 1 Then Form.Show(OwnerForm) : Exit Sub
        Dim Others As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Enabled).ToList()
        Form.ShowDialog(OwnerForm)
        Others.ForEach(Sub(f) f.Enabled = True)
    End Sub
End Module
