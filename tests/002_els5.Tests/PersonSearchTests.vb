Imports System.Windows.Forms
Imports Xunit

' The person search as a user runs it from els5's main window (toolbar Search, searchstammF),
' logged in as admin with the rights and labels a licensed admin login gives (no licence row is
' made). Person 93511 and its name "T935Finder" are this file's own.
<Collection("els5")>
Public Class PersonSearchTests

    Private Shared Function Texts(c As Control) As String
        Return c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) Texts(x)))
    End Function

    ' Toolbar Search: the beginning of the name finds the person; OK opens the person picked
    ' (stammF); the search then shows again and Esc closes it.
    <Fact>
    Public Sub Search_FindsThePersonOpensItAndEscCloses()
        LoginAsAdmin("PS")
        Sql("delete from stamms where StammNr=93511;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, Gesperrt, Gueltig_von, Gueltig_bis) values (93511, '00', '00', '9351AA01', '93511', 'T935Finder', 'Tina', 0, '2000-01-01', '2099-12-31');")
        Dim main = els5.My.MyProject.Forms.els5F
        If Not main.Visible Then main.Show()
        Assert.True(els5.STAMM1.Get_Stamm_Typen(False)) ' the person types, as the main window reads them when it shows
        Dim found As String = Nothing, person As String = Nothing, closed As Boolean, limit = Now.AddSeconds(30)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible OrElse f Is main Then Continue For
                                       If Now > limit Then ' a window the search leaves open
                                           f.DialogResult = DialogResult.Cancel
                                       ElseIf f.GetType().Name.Contains("MessageBox") Then
                                           f.DialogResult = BoxAnswer(f)
                                       ElseIf TypeOf f Is els5.stammF AndAlso person Is Nothing Then
                                           person = Texts(f) : f.Close()
                                       ElseIf TypeOf f Is els5.searchstammF AndAlso found Is Nothing Then
                                           Dim s = CType(f, els5.searchstammF)
                                           found = ""
                                           Post(s, Sub()
                                                             s.txt1(0).Text = "T935Find"
                                                             s.cmdOk.PerformClick() ' search
                                                             found = String.Join(" | ", s.lstFound.Items.Cast(Of Object))
                                                             s.cmdOk.PerformClick() ' the one found is picked: OK
                                                         End Sub)
                                       ElseIf TypeOf f Is els5.searchstammF AndAlso person IsNot Nothing AndAlso Not closed Then
                                           closed = True
                                           Post(f, Sub() CType(f, els5.searchstammF).cmdEsc.PerformClick())
                                       End If
                                   Next
                               End Sub
            t.Start()
            main._tbToolBar_Button25.PerformClick()
        End Using
        Assert.StartsWith("T935Finder, Tina - ", found)
        Assert.Contains("T935Finder", person)
        Assert.True(closed)
        Assert.False(els5.My.MyProject.Forms.searchstammF.Visible)
    End Sub

End Class
