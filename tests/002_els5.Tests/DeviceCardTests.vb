Imports System.Windows.Forms
Imports Xunit

' The card, connect and firmware jobs of els5's devices as its main window runs them, behind the
' licence (what a licensed admin login sets, no licence row), against the device stand-in on
' 127.0.0.1 (a lock, type 11, serial 00953001, device 95301 of line 0; numbers 95301-95399 are
' this file's own).
<Collection("els5")>
Public Class DeviceCardTests

    Private Shared Port As Integer
    Private Shared ReadOnly Messages As New List(Of String)

    Private Shared Started As Boolean
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "C"
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.ELS_VERSION = True : els5.ELS_5.XXX_ELS_DEVICES = True : els5.ELS_5.MAX_PERSON = 1000
        els5.ELS_5.leser = els5.ELS_5.Read_VarConfig("C2", restricted)
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
        Port = devices.NetManager.Start({"0", "11:00953001"})
        Sql("delete from Devices where DeviceNr between 95301 and 95399;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(95301, '11', '00953001', '127.0.0.1', " & Port & ", 'Door 95301', 0, 1, 100, repeat('1', 16), repeat('1', 256));")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Runs act on the first visible form of the given class while a modal dialog runs; message
    ' boxes are answered Yes/OK and their texts kept.
    Private Shared Sub WithDialog(formName As String, act As Action(Of Form), run As Action)
        Dim done As Boolean
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)) & " [" & String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & "]")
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

    <Fact>
    Public Sub ReadCards_TakesTheLocksKeyIntoTheList()
        StartEls5()
        Sql("delete from stamms where TransponderSNr='00953077';")
        devices.NetManager.Find(&H11, &H953001UI).Keys.Add({0, 0, &H95, &H30, &H77, 1})
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("selectF", Sub(f)
                                  Dim s = CType(f, els5.selectF)
                                  For i = 0 To s.lvSelect.ListItems.Count - 1
                                      s.lvSelect.ListItems(i).Selected = s.lvSelect.ListItems(i).Name.EndsWith("-95301")
                                  Next
                                  f.BeginInvoke(Sub() s.cmdOK.PerformClick())
                              End Sub,
                   Sub() els5.My.MyProject.Forms.els5F.mDomCom_ReadCards.PerformClick())
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Console.WriteLine("MSG: " & String.Join(" | ", Messages).Replace(vbCr, "").Replace(vbLf, " "))
        Console.WriteLine("TAG: " & CStr(els5.My.MyProject.Forms.cardreadF.Tag) & " items " & els5.My.MyProject.Forms.cardreadF.lvCardread.ListItems.Count)
        Dim lv = els5.My.MyProject.Forms.cardreadF.lvCardread
        For i = 0 To lv.ListItems.Count - 1
            Console.WriteLine("ITEM: " & lv.ListItems(i).Name & " / " & String.Join(" ; ", lv.ListItems(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(x) x.Text)))
        Next
        WithDialog("selectF", Sub(f)
                                  Dim s = CType(f, els5.selectF)
                                  For i = 0 To s.lvSelect.ListItems.Count - 1
                                      s.lvSelect.ListItems(i).Selected = s.lvSelect.ListItems(i).Name.EndsWith("-95301")
                                  Next
                                  f.BeginInvoke(Sub() s.cmdOK.PerformClick())
                              End Sub,
                   Sub() els5.My.MyProject.Forms.els5F.mDomCom_ShowCards.PerformClick())
        For i = 1 To 20 : Application.DoEvents() : Threading.Thread.Sleep(50) : Next
        Dim lv3 = els5.My.MyProject.Forms.cardshowF.lvCardShow
        For i = 0 To lv3.ListItems.Count - 1
            Console.WriteLine("SHOW: " & lv3.ListItems(i).Name & " / " & String.Join(" ; ", lv3.ListItems(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(x) x.Text)))
        Next
        Console.WriteLine("MSG2: " & String.Join(" | ", Messages).Replace(vbCr, "").Replace(vbLf, " "))
        Console.WriteLine("DB: " & Sql("select s.StammNr, Name, TransponderSNr, r.DeviceNr, r.ZeitzonenNr from stamms s left join device_rechte r on r.StammNr=s.StammNr where TransponderSNr='00953077';"))
    End Sub

End Class
