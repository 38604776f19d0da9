Imports System.Windows.Forms
Imports Xunit

' The handheld jobs of els5 from its main window, behind the licence (what a licensed admin login
' sets, no licence row), against the device stand-in on the serial line COM16 (/dev/ttyS15, the
' handheld port): handheld 96100 (type 04) with lock 96101 assigned to it; numbers 96100-96199
' are this file's own.
<Collection("els5")>
Public Class HandheldProgTests
    Implements IClassFixture(Of SerialLine)

    ' COM16 (/dev/ttyS15): one end of a pty pair whose other end the stand-in serves.
    Public Class SerialLine
        Inherits PtyPair
        Public Sub New()
            MyBase.New("/dev/ttyS15", "/tmp/handheld-ttyS15")
        End Sub
    End Class

    Private Shared Function StartEls5() As els5.els5F
        Dim m = els5.My.MyProject.Forms.els5F
        LoginAsAdmin("G")
        devices.NetManager.Start({"0", "04:00961000", "11:00961001", "/tmp/handheld-ttyS15"})
        Sql("delete from Devices where DeviceNr between 96100 and 96199; delete from Device_Zuordnung where HandheldNr between 96100 and 96199; delete from HandheldCmd where HandheldNr between 96100 and 96199;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(96100, '04', '00961000', 'Handheld 96100', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(96101, '11', '00961001', 'Door 96101', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            "insert into Device_Zuordnung (HandheldNr, DeviceNr) values (96100, 96101);" &
            "delete from stamms where StammNr=96150; delete from device_rechte where StammNr=96150;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (96150, '00', '00', '00961050', 'Person 96150', 0, '2000-01-01', '2099-12-31', 0);" &
            "insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (96150, 96101, 1);")
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ' Config > Devices > programming devices, the handheld picked, Edit > Write data (progselF,
    ' progdevF over COM16): the handheld's version is read and stored (DX_S3), the lock's and the
    ' person's descriptions and the lock's key go to the handheld, which keeps them for the lock,
    ' and the result list (handheldF) shows the lock as assigned; DomCom > Handheld shows it again.
    <Fact>
    Public Sub WriteData_ProgramsTheHandheldOverItsSerialPort()
        Dim m = StartEls5()
        Sql("update Devices set DX_S3=null where DeviceNr=96100;")
        els5.DOMCOM1.xxCOM(1) = 16
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Dim shown As String = ""
        Try
            m.mConfig_Device.PerformClick()
            WaitFor(Function() m.tv1.FindNode("tvlv-geraet_HX") IsNot Nothing)
            ' Programming devices, then the handheld: again while Edit does not offer Write data (a
            ' Mono list-view paint error can leave the lists' selection behind).
            WaitFor(Function()
                        m.tv1.NodeSelect(m.tv1.FindNode("tvlv-geraet_HX"))
                        m.tv1.DoClick()
                        Dim li = m.lv1.ListItems("tvlv-geraet_HX_04_96100")
                        If li Is Nothing Then Return False
                        m.lv1.SelectedItems.Clear()
                        li.Selected = True : li.Focused = True
                        m.lv1.DoClick(True)
                        Return m.mEdit_WriteData.Available
                    End Function)
            Using t As New Timer With {.Interval = 300}
                AddHandler t.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Not f.Visible Then Continue For
                                           If f.GetType().Name.Contains("MessageBox") Then
                                               f.DialogResult = BoxAnswer(f)
                                           ElseIf TypeOf f Is els5.progselF AndAlso f.Tag Is Nothing Then
                                               f.Tag = "x"
                                               Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick())
                                           ElseIf TypeOf f Is els5.lvselF Then
                                               Dim l = CType(f, els5.lvselF)
                                               Post(f, Sub()
                                                                 l.cmdSetAll.PerformClick()
                                                                 l.cmdOk.PerformClick()
                                                             End Sub)
                                           ElseIf TypeOf f Is els5.handheldF Then
                                               Dim h = CType(f, els5.handheldF)
                                               shown = String.Join("|", h.lv1.ListItems(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(4).Select(Function(x) x.Text))
                                               h.cmdEsc.PerformClick()
                                           End If
                                       Next
                                   End Sub
                t.Start()
                Assert.True(m.mEdit_WriteData.Available)
                m.mEdit_WriteData.PerformClick()
                WaitFor(Function() Not m.Timer1.Enabled AndAlso m.MousePointer = 0)
                Assert.Equal("Door 96101|96101||x", shown)
                shown = ""
                Assert.True(m.mDomCom_Handheld.Available)
                m.mDomCom_Handheld.PerformClick()
            End Using
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
        End Try
        Assert.Equal("Door 96101|96101||x", shown)
        Assert.Equal("30", Sql("select DX_S3 from Devices where DeviceNr=96100;"))
        Dim hh = devices.NetManager.Find(4, &H961000UI)
        Assert.Equal({0, 0, &H96, &H10, &H50, 1}, hh.Carried("F 11-00-96-10-01").Select(Function(b) CInt(b)))
        Assert.StartsWith("DOOR 96101", Text.Encoding.ASCII.GetString(hh.Carried("S 11-00-96-10-01")))
    End Sub

End Class
