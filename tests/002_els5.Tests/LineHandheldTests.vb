Imports System.Windows.Forms
Imports Xunit

' lineF's dialogs (Line > Properties, Handle_Lines item 1) behind the licence (Els5Start's flags, an
' admin login): line 7 of this PC and its readers 95401-95499 are this file's own.
<Collection("els5")>
Public Class LineHandheldTests

    Private Shared Started As Boolean

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "H"
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted) AndAlso els5.ELS_5.Check_User("ADMIN"))
        els5.ELS_5.bediener = "ADMIN"
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Line 7 of this PC, not running (as an ended line leaves it).
    Private Shared Sub Line7(devices As String)
        StartEls5()
        Sql("delete from Devices where DeviceNr between 95401 and 95499 or LineNr=7; delete from IO_Device_Zuordnung where I_DeviceNr between 95401 and 95499;" &
            "delete from quadalin.Lines where LineNr=7; insert into quadalin.Lines (LineNr, Beschreibung, PC_Name, LX_S1, LX_I1) values (7, 'Line 7', '" & LCase(els5.ELS_5.PC_NAME) & "', 1, 0);" & devices)
        Assert.True(els5.LINE1.Read_Lines())
        SaveSetting("ELS5 LINE7", "Settings", "online5F_Running_7", "0")
    End Sub

    ' Opens lineF for line 7 as its properties do; act runs on it once it is shown, outside the
    ' timer, and the dialog is closed after it.
    Private Shared Sub WithLine7(act As Action(Of els5.lineF))
        WithDialog("lineF", Sub(f) Post(f, Sub()
                                                     Dim l = CType(f, els5.lineF)
                                                     Try
                                                         act(l)
                                                     Finally
                                                         If l.Visible Then l.cmdEsc.PerformClick()
                                                     End Try
                                                 End Sub),
                   Sub()
                       els5.ELS_5.SelectedKey = "Line_7"
                       els5.LINE1.Handle_Lines(Nothing, Nothing, 1)
                   End Sub)
    End Sub

    ' Folder (showdirF): the drive's tree lists the folders on this machine; the folder picked
    ' there becomes the line's folder, which OK saves and fills with the line's settings files.
    <Fact>
    Public Sub LineFolder_IsPickedInTheTreeAndSaved()
        Line7("")
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "els5line7")
        If IO.Directory.Exists(dir) Then IO.Directory.Delete(dir, True)
        IO.Directory.CreateDirectory(dir)
        Dim shown As String = ""
        WithLine7(Sub(l)
                      WithDialog("showdirF", Sub(s) Post(s, Sub()
                                                                      Dim d = CType(s, els5.showdirF)
                                                                      Try
                                                                          Dim n As TreeNode = d.tv1.Nodes(0).Nodes(0)
                                                                          For Each name In {"tmp", "els5line7"}
                                                                              n.Expand()
                                                                              n = n.Nodes.Cast(Of TreeNode).First(Function(x) x.Text = name)
                                                                          Next
                                                                          d.tv1.SelectedNode = n
                                                                          d.cmdOk.PerformClick()
                                                                      Finally
                                                                          If d.Visible Then d.cmdEsc.PerformClick()
                                                                      End Try
                                                                  End Sub), Sub() l.cmdLine.PerformClick())
                      shown = l.txtEdit(3).Text
                      l.cmdOk.PerformClick()
                  End Sub)
        Assert.Equal(dir, shown)
        Assert.Equal(dir, Sql("select LX_C1 from quadalin.Lines where LineNr=7;"))
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "els5line.ini")))
    End Sub

    ' Network (enumnetF): the browse of the network (nothing found on this machine) shows its
    ' root; closed without a choice, the line stays on this PC.
    <Fact>
    Public Sub LineNetwork_ShowsTheBrowseAndKeepsThisPc()
        Line7("")
        Dim root As String = "", pc As String = ""
        WithLine7(Sub(l)
                      l.txtEdit(2).Text = ""
                      WithDialog("enumnetF", Sub(s) Post(s, Sub()
                                                                      Dim n = CType(s, els5.enumnetF)
                                                                      root = n.tv1.Nodes(0).Name
                                                                      n.cmdEsc.PerformClick()
                                                                  End Sub), Sub() l.cmdNet.PerformClick())
                      pc = l.txtEdit(2).Text
                  End Sub)
        Assert.Equal("KeyRoot", root)
        Assert.Equal(LCase(els5.ELS_5.PC_NAME), pc)
    End Sub

    ' Re-registration (ummeldF, with pass control on, on a line with PTG readers): a reader picked
    ' in the selection becomes the follow-on reader of the first reader; re-registration switched
    ' on is saved with OK (bit 2 of LX_I1) and queued for the line (UM).
    <Fact>
    Public Sub ReRegistration_AssignsAFollowOnReader()
        Line7("delete from OnlineCmd where LineNr=7; insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, Beschreibung, LineNr, Status) values " &
              "(95401, '18', '00954001', 'R1', 'Reader 95401', 7, 1), (95402, '18', '00954002', 'R2', 'Reader 95402', 7, 1);")
        els5.ELS_5.PassControlOk = True
        Dim zuo As String = ""
        WithLine7(Sub(l)
                      WithDialog("ummeldF", Sub(s) Post(s, Sub()
                                                                     Dim u = CType(s, els5.ummeldF)
                                                                     Try
                                                                         WithDialog("selectF", Sub(x) Post(x, Sub()
                                                                                                                        Dim sf = CType(x, els5.selectF)
                                                                                                                        sf.lvSelect.ListItems(0).Selected = True
                                                                                                                        sf.cmdOk.PerformClick()
                                                                                                                    End Sub),
                                                                                    Sub()
                                                                                        Dim t = Now.AddSeconds(10)
                                                                                        Do While Now < t And u.Cursor <> Cursors.Default
                                                                                            Application.DoEvents()
                                                                                        Loop
                                                                                        u.tsmZuo_Insert.PerformClick()
                                                                                        Do While Now < t And u.lvLeserZuo.ListItems.Count = 0
                                                                                            Application.DoEvents()
                                                                                        Loop
                                                                                    End Sub)
                                                                         zuo = String.Join(",", u.lvLeserZuo.ListItems.Cast(Of ListViewItem).Select(Function(x) x.SubItems(1).Text))
                                                                         u.chkUM(0).CheckState = CheckState.Checked
                                                                         u.cmdOk.PerformClick()
                                                                     Finally
                                                                         u.cmdEsc.PerformClick()
                                                                     End Try
                                                                 End Sub), Sub() If l.cmdUM.Visible Then l.cmdUM.PerformClick())
                  End Sub)
        els5.ELS_5.PassControlOk = False
        Assert.Equal("95402", zuo)
        Assert.Equal("95401 95402", Sql("select concat(I_DeviceNr, ' ', O_DeviceNr) from IO_Device_Zuordnung where I_DeviceNr between 95401 and 95499;"))
        Assert.Equal("2 UM", Sql("select concat(LX_I1, ' ', (select Kommando from OnlineCmd where LineNr=7)) from quadalin.Lines where LineNr=7;"))
    End Sub

End Class
