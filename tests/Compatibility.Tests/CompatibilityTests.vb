Imports System.Windows.Forms
Imports Xunit
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Public Class CompatibilityTests

    <Fact>
    Public Sub FixedLengthString_PadsAndCuts()
        Dim f As New VB6.FixedLengthString(4, "ab")
        Assert.Equal("ab  ", f.Value)
        f.Value = "abcdef"
        Assert.Equal("abcd", f.Value)
        Assert.Equal("x-abcd", "x-" & f)
    End Sub

    <Fact>
    Public Sub ControlArray_RaisesElementEventWithItsIndex()
        Dim arr As New VB6.ButtonArray
        Dim b0 As New Button, b1 As New Button
        arr.SetIndex(b0, 0)
        arr.SetIndex(b1, 1)
        Dim clicked As Short = -1
        AddHandler arr.Click, Sub(s, e) clicked = arr.GetIndex(s)
        b1.PerformClick()
        Assert.Equal(1S, clicked)
        Assert.Same(b1, arr(1))
    End Sub

    <Fact>
    Public Sub Format_DateAndPlaceholders()
        Assert.Equal("05.03.2024 07:09", VB6.Format(New Date(2024, 3, 5, 7, 9, 0), "dd.MM.yyyy HH:mm"))
        Assert.Equal("  42", VB6.Format(42, "@@@@"))
    End Sub

    <Fact>
    Public Sub ItemData_KeptPerItem()
        Dim lst As New ListBox
        lst.Items.Add("a")
        lst.Items.Add(New VB6.ListBoxItem("b", -3))
        VB6.SetItemData(lst, 0, 7)
        Assert.Equal(7, VB6.GetItemData(lst, 0))
        Assert.Equal(-3, VB6.GetItemData(lst, 1))
        Assert.Equal("a", VB6.GetItemString(lst, 0))
    End Sub
End Class
