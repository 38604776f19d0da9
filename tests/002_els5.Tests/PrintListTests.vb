Imports System.Windows.Forms
Imports Xunit

' The persons' list printed from els5's main window as a user prints it, logged in as admin
' (db/setup.sh) with the rights a licensed admin login gives (no licence row is made). The
' machine's default printer els5print (CUPS, README) writes the job as PostScript into
' /tmp/els5-print.ps, read back as text by Ghostscript. Numbers 978xx are this file's.
<Collection("els5")>
Public Class PrintListTests

    Private Const PrintFile As String = "/tmp/els5-print.ps"

    ' The person type's node in the tree lists two persons; the toolbar's Print, its question
    ' answered Yes (and Yes to landscape: the columns are wider than the page), prints both rows'
    ' text on the page.
    <Fact>
    Public Sub PersonsList_PrintsBothRowsText()
        Sql("insert ignore into stamm_typen (StammTyp,Beschreibung) values ('00','Persons');" &
            "delete from stamms where StammNr in (97801,97802);" &
            "insert into stamms (StammNr,StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis) values " &
            "(97801,'00','00','9780AA01','97801','Printrow','Anna',0,'2000-01-01','2099-12-31'),(97802,'00','00','9780AA02','97802','Printrow','Bert',0,'2000-01-01','2099-12-31');")
        LoginAsAdmin("PL")
        Dim m = els5.My.MyProject.Forms.els5F
        m.Show()
        WaitFor(Function() m.MousePointer = 0)
        ' A click on the person type's node in the tree: selected at the press, listed at the click.
        m.tv1.FindNode("tvlv-trspndr").Expand()
        m.tv1.Focus()
        m.tv1.SelectedNode = m.tv1.FindNode("tvlv-trspndr_00")
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m.tv1, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
        WaitFor(Function() m.lv1.ListItems.Cast(Of ListViewItem).Count(Function(i) i.Text.Contains("Printrow")) = 2)
        IO.File.Delete(PrintFile)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Visible AndAlso f.GetType().Name.Contains("MessageBox") Then f.DialogResult = BoxAnswer(f)
                                   Next
                               End Sub
            t.Start()
            m._tbToolBar_Button4.PerformClick()
        End Using
        Assert.True(m.Enabled)
        WaitFor(Function() IO.File.Exists(PrintFile) AndAlso IO.File.ReadAllText(PrintFile).Contains("%%EOF"))
        Dim p = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & PrintFile) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Assert.Contains("Printrow, Anna", text)
        Assert.Contains("Printrow, Bert", text)
    End Sub

End Class
