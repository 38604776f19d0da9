Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The administration jobs as a user runs them from els5's main window: a Config menu item selects
' the branch, Edit > New/Edit/Delete dispatch through mEditX_EditMode to the module's Handle_*
' routine and its dialogs; behind the licence (what a licensed admin login sets, no licence row).
' Time zone 31, group and calendar names "T956..." are this file's own.
<Collection("els5")>
Public Class AdminJobTests

    Private Shared ReadOnly Messages As New List(Of String)

    Private Shared Function Sql(text As String) As String
        Dim p As New ProcessStartInfo("mariadb", "-N quadalin") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using pr = Process.Start(p)
            pr.StandardInput.Write(text)
            pr.StandardInput.Close()
            Dim out = pr.StandardOutput.ReadToEnd()
            pr.WaitForExit()
            Return out.Trim().Replace(vbTab, " ")
        End Using
    End Function

    Private Shared Started As Boolean
    Private Shared Function Main() As els5.els5F
        If Not Started Then
            Started = True
            els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "A"
            Dim restricted As Boolean
            Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        End If
        els5.ELS_5.bediener = "ADMIN"
        els5.LINE1.LineArray = {0, 956} : els5.LINE1.xLineCount = 1 ' the lines the load reads
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
        Dim f = els5.My.MyProject.Forms.els5F
        If Not f.Visible Then f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Clicks the menu item and runs its command: each dialog named in steps gets its action in
    ' turn when it shows; message boxes are answered Yes/OK and their texts kept.
    Private Shared Sub Run(item As ToolStripItem, ParamArray steps As (Form As String, Act As Action(Of Form))())
        Dim f = els5.My.MyProject.Forms.els5F
        Dim todo As New Queue(Of (Form As String, Act As Action(Of Form)))(steps)
        Dim busy As Boolean
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not w.Visible Then Continue For
                                       If w.GetType().Name.Contains("MessageBox") Then
                                           Messages.Add(String.Join(" ", w.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           w.DialogResult = If(w.Controls.Cast(Of Control).Any(Function(c) c.Text = "Yes" OrElse c.Text = "Ja"), DialogResult.Yes, DialogResult.OK)
                                       ElseIf Not busy AndAlso todo.Count > 0 AndAlso w.GetType().Name = todo.Peek().Form Then
                                           busy = True
                                           todo.Dequeue().Act(w)
                                           busy = False
                                       End If
                                   Next
                               End Sub
            t.Start()
            item.PerformClick()
            Dim limit = Now.AddSeconds(30)
            Do
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop Until (Not f.Timer1.Enabled AndAlso f.MousePointer = 0 AndAlso todo.Count = 0) OrElse Now > limit
        End Using
        Assert.Empty(todo)
    End Sub

    ' Selects the list item of the key in the main window's right list, as a click does.
    Private Shared Sub SelectItem(key As String)
        Dim lv2 = els5.My.MyProject.Forms.els5F.lv2
        lv2.SelectedItems.Clear()
        Dim li = lv2.ListItems(key)
        li.Selected = True : li.Focused = True
        Application.DoEvents()
        els5.ELS_5.SelectedKey = key
    End Sub

    ' Config > Time zone, New: zone 31 is picked, named and saved; the list shows it and the
    ' devices are told (OnlineCmd ZE); Delete removes it and tells them again.
    <Fact>
    Public Sub TimeZone_IsSavedShownAndDeleted()
        Dim f = Main()
        Sql("delete from zeitzonen where ZeitzonenNr=31; delete from onlinecmd where Kommando='ZE';")
        Run(f.mConfig_Timezone)
        Run(f.mEdit_EditMode_New,
            ("selectF", Sub(w)
                            Dim s = CType(w, els5.selectF)
                            s.lvSelect.ListItems("Z-31").Selected = True
                            s.cmdOK.PerformClick()
                        End Sub),
            ("zeitzoneF", Sub(w)
                              Dim z = CType(w, els5.zeitzoneF)
                              z.txtEdit(1).Text = "T956 Nacht"
                              z.cmdOk.PerformClick()
                          End Sub))
        Assert.Equal("31 T956 Nacht", Sql("select ZeitzonenNr, Beschreibung from zeitzonen where ZeitzonenNr=31;"))
        Assert.Contains("T956 Nacht", f.lv2.ListItems("Z-031").Text)
        Assert.Equal("ZE 956 0 31", Sql("select Kommando, LineNr, DeviceNr, Parameter from onlinecmd where Kommando='ZE';"))
        SelectItem("Z-031")
        Run(f.mEdit_EditMode_Delete)
        Assert.Equal("", Sql("select ZeitzonenNr from zeitzonen where ZeitzonenNr=31;"))
        Assert.Null(f.lv2.ListItems("Z-031"))
        Assert.Equal("ZE 956 0 31" & vbLf & "ZE 956 0 Z-031", Sql("select Kommando, LineNr, DeviceNr, Parameter from onlinecmd where Kommando='ZE' order by LfdNr;"))
    End Sub

End Class
