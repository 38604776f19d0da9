Imports System.Windows.Forms
Imports Xunit

Public Class ControlTests

    Private Class TestLv
        Inherits cyvilor.ctrl_lv
        Public Sub ClickColumn(ByVal Column As Integer)
            OnColumnClick(New ColumnClickEventArgs(Column))
        End Sub
    End Class

    Private Class TestTxt
        Inherits cyvilor.ctrl_txt
        Public Function PressKey(ByVal c As Char) As Boolean
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            Return e.Handled
        End Function
        Public Function TypeKey(ByVal c As Char) As Char
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            Return e.KeyChar
        End Function
    End Class

    Private Class TestTv
        Inherits cyvilor.ctrl_tv
        Public Sub PressKey(ByVal k As Keys)
            OnKeyDown(New KeyEventArgs(k))
        End Sub
    End Class

    Private Shared Function Column(ByVal lv As cyvilor.ctrl_lv, ByVal col As Integer) As String
        Dim s As String = ""
        For Each li As ListViewItem In lv.ListItems
            s &= li.SubItems(col).Text & " "
        Next
        Return s.Trim()
    End Function

    <Fact>
    Public Sub CtrlLv_ColumnClickSortsRowsNumericallyAndSecondClickReverses()
        Using f As New Form, lv As New TestLv
            lv.View = View.Details
            f.Controls.Add(lv)
            f.Show()
            lv.ColumnHeaders.Add("Name")
            lv.ColumnHeaders.Add("Nr")
            lv.ListItems.Add("k1", "b", 0).SubItems.Add("10")
            lv.ListItems.Add("k2", "c", 0).SubItems.Add("9")
            lv.ListItems.Add("k3", "a", 0).SubItems.Add("100")

            lv.ClickColumn(1)
            Assert.Equal("9 10 100", Column(lv, 1))
            Assert.Equal(1, lv.SortKey)

            lv.ClickColumn(1)
            Assert.Equal("100 10 9", Column(lv, 1))

            lv.ClickColumn(0)
            Assert.Equal("a b c", Column(lv, 0))
        End Using
    End Sub

    <Fact>
    Public Sub CtrlTv_CtrlCWithOneRootAndNoSelection_CopiesTheRoot()
        Using f As New Form, tv As New TestTv
            f.Controls.Add(tv)
            f.Show()
            tv.Nodes.Add("r", "Root")
            tv.SelectedNode = Nothing
            tv.PressKey(Keys.Control Or Keys.C)
            Assert.Equal("Root", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub CtrlTxt_IntegerKeyCheckRefusesLetterAndTakesDigit()
        Using t As New TestTxt
            t.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
            Assert.True(t.PressKey("a"c))
            Assert.False(t.PressKey("7"c))
        End Using
    End Sub

    <Fact>
    Public Sub CtrlTxt_KeepsTypedLetterOutsideAnsiCodePage()
        Using t As New TestTxt
            Assert.Equal(ChrW(&H142), t.TypeKey(ChrW(&H142)))
        End Using
    End Sub

    <Fact>
    Public Sub CtrlTxt_DateWithFourPartsIsAnErrorAndKeepsText()
        Using t As New TestTxt
            t.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
            t.Text = "24.12.2024."
            Assert.True(t.DateError())
            Assert.Equal("24.12.2024.", t.Text)
        End Using
    End Sub

End Class
