Imports System.Windows.Forms
Imports Xunit

' Edit > Read events on a handheld, from els5's main window behind the licence, against the device
' stand-in on COM17 (/dev/ttyS16): handheld 96300 (type 04) was carried to lock 96301, which logged
' a key; numbers 96300-96399 are this file's own.
<Collection("els5")>
Public Class HandheldEventTests
    Implements IClassFixture(Of SerialLine)

    ' COM17 (/dev/ttyS16): one end of a pty pair whose other end the stand-in serves.
    Public Class SerialLine
        Inherits PtyPair
        Public Sub New()
            MyBase.New("/dev/ttyS16", "/tmp/hhevents-ttyS16")
        End Sub
    End Class

    ' Config > Devices > programming devices, the handheld picked, Edit > Read events (eventF over
    ' COM17): the handheld's new version is stored (DX_S3) on the connection the readout holds,
    ' it names the lock with events, the lock picked, its event record is stored in Ereignisse and
    ' the history shows it; the handheld then drops the events it handed over.
    <Fact>
    Public Sub ReadEvents_FromTheHandheld_StoresTheLocksEvent()
        Dim m = els5.My.MyProject.Forms.els5F
        LoginAsAdmin("W")
        devices.NetManager.Start({"0", "04:00963000", "11:00963001", "/tmp/hhevents-ttyS16"})
        Sql("delete from Devices where DeviceNr between 96300 and 96399; delete from Device_Zuordnung where HandheldNr between 96300 and 96399; delete from Ereignisse where DeviceNr between 96300 and 96399;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(96300, '04', '00963000', 'Handheld 96300', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(96301, '11', '00963001', 'Door 96301', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            "insert into Device_Zuordnung (HandheldNr, DeviceNr) values (96300, 96301);")
        Dim hh = devices.NetManager.Find(4, &H963000UI)
        hh.Carried("S 11-00-96-30-01") = Text.Encoding.ASCII.GetBytes("DOOR 96301")
        devices.NetManager.Find(&H11, &H963001UI).Present(1, &H963050UI)
        m.Show()
        els5.DOMCOM1.xxCOM(1) = 17
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Dim shown As String = ""
        Try
            m.mConfig_Device.PerformClick()
            WaitFor(Function() m.tv1.FindNode("tvlv-geraet_HX") IsNot Nothing)
            WaitFor(Function()
                        m.tv1.NodeSelect(m.tv1.FindNode("tvlv-geraet_HX"))
                        m.tv1.DoClick()
                        Dim li = m.lv1.ListItems("tvlv-geraet_HX_04_96300")
                        If li Is Nothing Then Return False
                        m.lv1.SelectedItems.Clear()
                        li.Selected = True : li.Focused = True
                        m.lv1.DoClick(True)
                        Return m.mEdit_ReadEvents.Available
                    End Function)
            Dim earlier = Application.OpenForms.OfType(Of els5.historyF).ToList()     ' an earlier class's history
            Using t As New Timer With {.Interval = 300}
                AddHandler t.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Not f.Visible Then Continue For
                                           If f.GetType().Name.Contains("MessageBox") Then
                                               f.DialogResult = BoxAnswer(f)
                                           ElseIf TypeOf f Is els5.lvselF AndAlso f.Tag Is Nothing Then
                                               Dim l = CType(f, els5.lvselF)
                                               f.Tag = "x"
                                               f.BeginInvoke(Sub()
                                                                 l.cmdSetAll.PerformClick()
                                                                 l.cmdOk.PerformClick()
                                                             End Sub)
                                           ElseIf TypeOf f Is els5.historyF AndAlso shown = "" AndAlso Not earlier.Contains(f) Then
                                               shown = String.Join("|", CType(f, els5.historyF).lvHistory.Items.Cast(Of ListViewItem).SelectMany(Function(x) x.SubItems.Cast(Of ListViewItem.ListViewSubItem)).Select(Function(x) x.Text))
                                               If shown <> "" Then f.Close()
                                           End If
                                       Next
                                   End Sub
                t.Start()
                Assert.True(m.mEdit_ReadEvents.Available)
                Sql("update Devices set DX_S3=null where DeviceNr=96300;")
                m.mEdit_ReadEvents.PerformClick()
                WaitFor(Function() shown <> "" AndAlso m.MousePointer = 0)
            End Using
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
        End Try
        Assert.Equal("30", Sql("select DX_S3 from Devices where DeviceNr=96300;"))
        Assert.Equal("00963050", Sql("select TransponderSNr from Ereignisse where DeviceNr=96301;"))
        Assert.Contains("11.00963001", shown)
        Assert.False(hh.Logged.ContainsKey("11-00-96-30-01"))
    End Sub

End Class
