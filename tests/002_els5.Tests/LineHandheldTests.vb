Imports System.Windows.Forms
Imports Xunit

<Collection("els5")>
Public Class LineHandheldTests

    Private Shared ReadOnly Messages As New List(Of String)
    Private Shared Started As Boolean

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "H"
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted) AndAlso els5.ELS_5.Check_User("ADMIN"))
        els5.ELS_5.bediener = "ADMIN"
        Sql("delete from Devices where DeviceNr between 95401 and 95499 or LineNr in (7);" &
            "delete from quadalin.Lines where LineNr=7; insert into quadalin.Lines (LineNr, Beschreibung, PC_Name, LX_S1) values (7, 'Line 7', '" & LCase(els5.ELS_5.PC_NAME) & "', 1);")
        Assert.True(els5.LINE1.Read_Lines())
        SaveSetting("ELS5 LINE7", "Settings", "online5F_Running_7", "0")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    Private Shared Sub WithDialog(formName As String, act As Action(Of Form), run As Action)
        Dim done As Boolean
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           Messages.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           f.DialogResult = If(f.Controls.Cast(Of Control).Any(Function(c) c.Text.Contains("Yes") OrElse c.Text.Contains("Ja")), DialogResult.Yes, DialogResult.OK)
                                       ElseIf f.GetType().Name = formName AndAlso Not done Then
                                           done = True
                                           act(f)
                                       End If
                                   Next
                               End Sub
            t.Start()
            run()
        End Using
    End Sub

    Private Shared Sub Log(s As String)
        IO.File.AppendAllText("/tmp/lines/log.txt", s & vbLf)
    End Sub

    <Fact>
    Public Sub Explore_ShowDir()
        StartEls5()
        WithDialog("lineF", Sub(f) f.BeginInvoke(Sub()
                                                     Dim l = CType(f, els5.lineF)
                                                     Log("lineF shown: " & l.txtEdit(2).Text & " / " & l.txtEdit(3).Text & " cmdLine " & l.cmdLine.Visible & l.cmdNet.Visible & l.cmdUM.Visible & " ok " & l.cmdOk.Enabled & " frame " & l.Frame1.Text)
                                                     WithDialog("showdirF", Sub(s) s.BeginInvoke(Sub() ShowDirAct(CType(s, els5.showdirF))), Sub() l.cmdLine.PerformClick())
                                                     Log("after showdir: " & l.txtEdit(3).Text & " msgs " & String.Join(" | ", Messages))
                                                     l.cmdOk.PerformClick()
                                                     Log("lineF visible after OK: " & l.Visible)
                                                     If l.Visible Then l.cmdEsc.PerformClick()
                                                 End Sub),
                   Sub()
                       els5.ELS_5.SelectedKey = "Line_7"
                       els5.LINE1.Handle_Lines(Nothing, Nothing, 1)
                   End Sub)
        Log("msgs: " & String.Join(" | ", Messages))
        Log("db: " & Sql("select concat_ws(' ', LX_C1, PC_Name) from quadalin.Lines where LineNr=7;"))
    End Sub

    Private Shared Sub ShowDirAct(d As els5.showdirF)
        Log("lineF ok now " & els5.My.MyProject.Forms.lineF.cmdOk.Enabled & els5.My.MyProject.Forms.lineF.Enabled)
        Log("showdir nodes: " & String.Join(",", d.tv1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Name & "=" & CStr(n.Tag))))
        Dim c = d.tv1.Nodes(0).Nodes(0)
        Log("expanding")
        c.Expand()
        Log("children: " & String.Join(",", c.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name & "=" & CStr(n.Tag))))
        Try
        For Each name In {"tmp", "lines", "line7"}
            Log("looking for " & name & " in " & String.Join(",", c.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)))
            c = c.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = name)
            c.Expand()
        Next
        d.tv1.SelectedNode = c
        Log("ok enabled " & d.cmdOk.Enabled & " sel " & CStr(d.tv1.SelectedNode.Tag))
        d.cmdOk.PerformClick()
        Log("clicked " & els5.ELS_5.SelectResult & " visible " & d.Visible)
        Catch ex As Exception
            Log(ex.ToString())
            d.cmdEsc.PerformClick()
        End Try
    End Sub

End Class
