Imports System.Windows.Forms
Imports Xunit

' Edit > Read events on the handhelds HandheldEventTests leaves: a P400 before firmware 2.8 and the
' P700 and P900 (types 06-09), from els5's main window behind the licence, against the device
' stand-in on COM19 (/dev/ttyS18); numbers 96800-96899 are this file's own.
<Collection("els5")>
Public Class HandheldOldTests
    Implements IClassFixture(Of SerialLine)

    ' COM19 (/dev/ttyS18): one end of a pty pair whose other end the stand-in serves.
    Public Class SerialLine
        Inherits PtyPair
        Public Sub New()
            MyBase.New("/dev/ttyS18", "/tmp/hhold-ttyS18")
            devices.NetManager.Start({"0", "04:00968100", "11:00968101", "06:00968200", "14:00968201", "08:00968300", "11:00968301",
                                      "04:00968400", "11:00968401", "04:00968500", "11:00968501", "08:00968600", "11:00968601", "08:00968700", "11:00968701", "/tmp/hhold-ttyS18"})
        End Sub
    End Class

    ' Handheld nr (type t, firmware version) was carried to the device nr + 1 (type dt), which
    ' logged key nr * 10 + 5 (hex); Config > Devices > programming devices, the handheld picked, Edit > Read
    ' events, every device offered taken: the history it shows.
    Private Shared Function ReadEvents(nr As Integer, t As String, dt As String, version As Byte) As String
        Dim m = els5.My.MyProject.Forms.els5F
        LoginAsAdmin("X")
        Dim hhSNr As String = "00" & CStr(nr) & "0", devSNr As String = "00" & CStr(nr) & "1"
        Sql($"delete from Devices where DeviceNr between {nr} and {nr + 99}; delete from Device_Zuordnung where HandheldNr={nr}; delete from Ereignisse where DeviceNr between {nr} and {nr + 99};" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            $"({nr}, '{t}', '{hhSNr}', 'Handheld {nr}', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            $"({nr + 1}, '{dt}', '{devSNr}', 'Door {nr + 1}', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            $"insert into Device_Zuordnung (HandheldNr, DeviceNr) values ({nr}, {nr + 1});")
        Dim hh = devices.NetManager.Find(Convert.ToByte(t, 16), Convert.ToUInt32(hhSNr, 16))
        hh.Version = version
        hh.Carried("S " & dt & "-" & String.Join("-", Enumerable.Range(0, 4).Select(Function(i) devSNr.Substring(2 * i, 2)))) = Text.Encoding.ASCII.GetBytes("DOOR")
        devices.NetManager.Find(Convert.ToByte(dt, 16), Convert.ToUInt32(devSNr, 16)).Present(1, Convert.ToUInt32(CStr(nr) & "5", 16))
        m.Show()
        els5.DOMCOM1.xxCOM(1) = 19
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Dim shown As String = "", picked As Boolean
        Try
            m.mConfig_Device.PerformClick()
            WaitFor(Function() m.tv1.FindNode("tvlv-geraet_HX") IsNot Nothing)
            WaitFor(Function()
                        m.tv1.NodeSelect(m.tv1.FindNode("tvlv-geraet_HX"))
                        m.tv1.DoClick()
                        Dim li = m.lv1.ListItems($"tvlv-geraet_HX_{t}_{nr}")
                        ' View > Refresh, once the lists hold another test's devices
                        If li Is Nothing OrElse m.lv2.ListItems($"D-{t}-{nr}") Is Nothing Then m.mView_Refresh.PerformClick() : Return False
                        m.lv1.SelectedItems.Clear()
                        li.Selected = True : li.Focused = True
                        m.lv1.DoClick(True)
                        Return m.mEdit_ReadEvents.Available
                    End Function)
            Dim earlier = Application.OpenForms.OfType(Of els5.historyF).ToList()
            Using tm As New Timer With {.Interval = 300}
                AddHandler tm.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            If Not f.Visible Then Continue For
                                            If f.GetType().Name.Contains("MessageBox") Then
                                                f.DialogResult = BoxAnswer(f)
                                            ElseIf TypeOf f Is els5.lvselF AndAlso Not picked Then
                                                Dim l = CType(f, els5.lvselF)
                                                picked = True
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
                tm.Start()
                Assert.True(m.mEdit_ReadEvents.Available)
                m.mEdit_ReadEvents.PerformClick()
                WaitFor(Function() shown <> "" AndAlso m.MousePointer = 0)
            End Using
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
        End Try
        Assert.Equal(devSNr.Substring(0, 7) & "5", Sql($"select TransponderSNr from Ereignisse where DeviceNr={nr + 1};"))
        Return shown
    End Function

    ' A P400 before firmware 2.8 lists the devices it keeps (B8, not O8), which are read with J and I.
    <Fact>
    Public Sub ReadEvents_P400Before28_ListsItsDevicesWithB8()
        Assert.Contains("11.00968101", ReadEvents(96810, "04", "11", &H27))
        Assert.Equal("27", Sql("select DX_S3 from Devices where DeviceNr=96810;"))
    End Sub

    ' A P700 (06) lists its type 14 devices with B8 and hands their events over with I (a 10-byte
    ' header, 10-byte records), without asking its version.
    <Fact>
    Public Sub ReadEvents_P700_ListsItsType14DevicesWithB8()
        Assert.Contains("14.00968201", ReadEvents(96820, "06", "14", &H30))
    End Sub

    ' A P900 (08) lists its devices with O8 in blocks and hands their events over with I in blocks
    ' of 10-byte records.
    <Fact>
    Public Sub ReadEvents_P900_ReadsEventBlocks()
        Assert.Contains("11.00968301", ReadEvents(96830, "08", "11", &H53))
        Assert.Equal("53", Sql("select DX_S3 from Devices where DeviceNr=96830;"))
    End Sub

    ' Handheld nr (type t, firmware version) keeps lock nr + 1, which the database does not know;
    ' Edit on the handheld (deviceF), its handheld tab, Get devices (cmdGetDevices), the lock taken
    ' on (msgbox4F: Yes): what the tab lists, and the lock's type and description in the database.
    Private Shared Function GetDevices(nr As Integer, t As String, version As Byte) As String
        LoginAsAdmin("X")
        Dim hhSNr As String = "00" & CStr(nr) & "0", devSNr As String = "00" & CStr(nr) & "1"
        Sql($"delete from Devices where DeviceNr between {nr} and {nr + 99} or DeviceSerienNr='{devSNr}'; delete from Device_Zuordnung where HandheldNr={nr};" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            $"({nr}, '{t}', '{hhSNr}', 'Handheld {nr}', 0, 1, 100, repeat('1', 16), repeat('1', 256));")
        Dim hh = devices.NetManager.Find(Convert.ToByte(t, 16), Convert.ToUInt32(hhSNr, 16))
        hh.Version = version
        hh.Carried("S 11-" & String.Join("-", Enumerable.Range(0, 4).Select(Function(i) devSNr.Substring(2 * i, 2)))) = Text.Encoding.ASCII.GetBytes("DOOR " & CStr(nr + 1))
        els5.DOMCOM1.xxCOM(1) = 19
        Dim shown As String = "", opened As Boolean
        Using tm As New Timer With {.Interval = 300}
            AddHandler tm.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If Not f.Visible Then Continue For
                                        If f.GetType().Name.Contains("MessageBox") Then
                                            f.DialogResult = BoxAnswer(f)
                                        ElseIf TypeOf f Is els5.msgbox4F Then
                                            CType(f, els5.msgbox4F).cmdYes.PerformClick()
                                        ElseIf TypeOf f Is els5.deviceF AndAlso Not opened Then
                                            Dim d = CType(f, els5.deviceF)
                                            opened = True
                                            f.BeginInvoke(Sub()
                                                              d.TabX.SelectedTab = d._TabX_Hheld
                                                              d.cmdGetDevices.PerformClick()
                                                              shown = String.Join("|", d.lstDevice.Items.Cast(Of Object).Select(Function(x) x.ToString()))
                                                              d.cmdEsc.PerformClick()
                                                          End Sub)
                                        End If
                                    Next
                                End Sub
            tm.Start()
            els5.ELS_5.ELSLINE_ONLINE2 = False
            els5.ELS_5.SelectedKey = "ge" & t & "_" & nr
            Try
                els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1)
            Finally
                els5.ELS_5.ELSLINE_ONLINE2 = True
            End Try
        End Using
        shown &= " / " & Sql($"select concat(DeviceTyp, ' ', Beschreibung) from Devices where DeviceSerienNr='{devSNr}'; delete from Devices where DeviceSerienNr='{devSNr}';")
        Return shown
    End Function

    ' A P400 before firmware 3.0 lists the devices it keeps with B8 (5-byte records).
    <Fact>
    Public Sub GetDevices_P400Before30_ListsWithB8()
        Assert.Matches("^11\.00968401 \(.+\) / 11 11\.00968401$", GetDevices(96840, "04", &H29))
    End Sub

    ' From firmware 3.0 on, a P400 lists them with P8X (6-byte records).
    <Fact>
    Public Sub GetDevices_P400_ListsWithP8X()
        Assert.Matches("^11\.00968501 \(.+\) / 11 11\.00968501$", GetDevices(96850, "04", &H30))
    End Sub

    ' A P900 before firmware 4.4 lists them with A8 (65-byte records with the description).
    <Fact>
    Public Sub GetDevices_P900Before44_ListsWithA8()
        Assert.Matches("^DOOR 96861 \(.+\) / 11 DOOR 96861$", GetDevices(96860, "08", &H43))
    End Sub

    ' From firmware 4.4 on, a P900 lists them with 7 (75-byte records).
    <Fact>
    Public Sub GetDevices_P900_ListsWith7()
        Assert.Matches("^DOOR 96871 \(.+\) / 11 DOOR 96871$", GetDevices(96870, "08", &H53))
    End Sub

End Class
