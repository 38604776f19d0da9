Imports System.Windows.Forms
Imports Xunit

' The reader configuration dialogs of a device record (deviceF) as a user runs them from els5's
' main window: Config > devices, Edit > Edit, the button that opens the dialog; the devices'
' address is the device stand-in on 127.0.0.1:29700 (devices 95701-95799 are this file's own).
<Collection("els5")>
Public Class ReaderConfigTests

    Private Shared Started As Boolean
    Private Shared ReadOnly Errors As New List(Of String)

    ' Device nr (type typ, serial 000957xx) in the database, els5 started once.
    Private Shared Sub AddDevice(nr As Integer, typ As String)
        If Not Started Then
            Started = True
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
            LoginAsAdmin("E")
            devices.NetManager.Start({"29700", "32:00095701", "15:00095705", "3E:00095706", "3F:00095707"})
            els5.My.MyProject.Forms.els5F.Show()
            Application.DoEvents()
            els5.My.MyProject.Forms.els5F.mConfig_Device.PerformClick()
            Application.DoEvents()
        End If
        Sql("delete from Devices where DeviceNr=" & nr & "; delete from Device_OtherData where DeviceNr=" & nr & ";" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, FTagKalenderNr) values " &
            "(" & nr & ", '" & typ & "', '000" & nr & "', '127.0.0.1', 29700, 'Reader " & nr & "', 0, 1, 100, repeat('1', 16), repeat('1', 256), (select min(FTagKalenderNr) from ftagkalender));")
    End Sub

    ' Opens device nr's record and, with the button on its tab, its dialog of the class named
    ' dialog once for each of acts (acts(i) runs on the i-th showing, once it has shown a tick long
    ' and is not busy loading), then closes the record; message boxes are answered Yes/OK. An
    ' exception that reaches WinForms fails the test.
    Friend Shared Sub Run(nr As Integer, typ As String, button As Func(Of els5.deviceF, Button), dialog As String, ParamArray acts() As Action(Of Form))
        Errors.Clear()
        Dim n = 0, done As New HashSet(Of Form), seen As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible OrElse done.Contains(f) Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           f.DialogResult = BoxAnswer(f)
                                       ElseIf TypeOf f Is els5.deviceF Then
                                           done.Add(f)
                                           Dim d = CType(f, els5.deviceF)
                                           Post(f, Sub()
                                                             Dim b = button(d), page = b.Parent
                                                             Do Until TypeOf page Is TabPage
                                                                 page = page.Parent
                                                             Loop
                                                             CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
                                                             For Each a In acts
                                                                 b.PerformClick()
                                                             Next
                                                             d.cmdEsc.PerformClick()
                                                         End Sub)
                                       ElseIf f.GetType().Name = dialog AndAlso Not seen.Add(f) AndAlso f.Cursor Is Cursors.Default Then
                                           done.Add(f)
                                           n += 1
                                           Dim act = acts(n - 1)
                                           Post(f, Sub() act(f))
                                       End If
                                   Next
                               End Sub
            t.Start()
            els5.ELS_5.ELSLINE_ONLINE2 = False
            els5.ELS_5.SelectedKey = "ge" & typ & "_" & nr
            Try
                DeviceProperties()
            Finally
                els5.ELS_5.ELSLINE_ONLINE2 = True
            End Try
        End Using
        Assert.Empty(Errors)
        Assert.Equal(acts.Length, n)
    End Sub

    ' ACM reader (32), conf_leF: the extra reader entered is saved and programmed (U8, X); on
    ' reopening it shows, and the reader query (Q, X, S8X, V8) reads it back from the device.
    <Fact>
    Public Sub AcmReaders_AreProgrammedAndReadBack()
        AddDevice(95701, "32")
        Dim shown As String = "", read As String = ""
        Run(95701, "32", Function(d) d.cmdConfZMLE, "conf_leF",
            Sub(f)
                Dim c = CType(f, els5.conf_leF)
                c.txtDesc(0).Text = "Entry 95701"
                c.txtSNr(0).Text = "00957011"
                c.cmdProg.PerformClick()
                c.cmdEsc.PerformClick()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.conf_leF)
                shown = c.txtDesc(0).Text & " " & c.txtSNr(0).Text
                c.txtSNr(0).Text = ""
                c.cmdLE.PerformClick()
                read = c.txtSNr(0).Text & " " & c.lblInfo(0).Text & " " & c.lblInfo(1).Text.Length
                c.cmdEsc.PerformClick()
            End Sub)
        Assert.Equal("Entry 95701 00957011", shown)
        Assert.Equal("00957011 " & els5.ELS_5.LG(13) & " -> " & els5.ELS_5.LG(9) & " 32", read)
    End Sub

    ' ACM MF terminal (26), conf_lemfF: the extra reader entered is saved on OK and shown again
    ' on reopening (programming it needs the terminal's key from its authentication).
    <Fact>
    Public Sub AcmMfReaders_AreSavedAndShownAgain()
        AddDevice(95703, "26")
        Dim shown As String = ""
        Run(95703, "26", Function(d) d.cmdConfZMLE, "conf_lemfF",
            Sub(f)
                Dim c = CType(f, els5.conf_lemfF)
                c.txtDesc(0).Text = "Entry 95703"
                c.txtSNr(0).Text = "00957031"
                c.cmdOk.PerformClick()
                c.cmdOk.PerformClick()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.conf_lemfF)
                shown = c.txtDesc(0).Text & " " & c.txtSNr(0).Text
                c.cmdEsc.PerformClick()
            End Sub)
        Assert.Equal("Entry 95703 00957031", shown)
    End Sub

    ' PRO BS lock (4D), conf_le2F: the reader's description is saved on OK and shown again.
    <Fact>
    Public Sub ProBsReader_IsSavedAndShownAgain()
        AddDevice(95704, "4D")
        Dim shown As String = ""
        Run(95704, "4D", Function(d) d.cmdConfZMLE, "conf_le2F",
            Sub(f)
                Dim c = CType(f, els5.conf_le2F)
                c.txtDesc.Text = "Entry 95704"
                c.cmdOk.PerformClick()
                c.cmdOk.PerformClick()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.conf_le2F)
                shown = c.txtDesc.Text
                c.cmdEsc.PerformClick()
            End Sub)
        Assert.Equal("Entry 95704", shown)
    End Sub

    ' OEM reader (15), conf_zmF: the add-on module picked and its output's name are saved on OK
    ' and shown again.
    <Fact>
    Public Sub OemModules_AreSavedAndShownAgain()
        AddDevice(95705, "15")
        Dim shown As String = ""
        Run(95705, "15", Function(d) d.cmdConfZMLE, "conf_zmF",
            Sub(f)
                Dim c = CType(f, els5.conf_zmF)
                c.cb(1).SelectedIndex = 1
                c.txt(1).Text = "Light 95705"
                c.cmdOk.PerformClick()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.conf_zmF)
                shown = c.cb(1).SelectedIndex & " " & c.txt(1).Text
                c.cmdEsc.PerformClick()
            End Sub)
        Assert.Equal("1 Light 95705", shown)
        Assert.Equal("3", Sql("select DX_I4 from Devices where DeviceNr=95705;"))
    End Sub

    ' ACM terminal (3E), validconfigF (deviceF's RFIO button): the validity written is saved and
    ' sent (3); on reopening it shows, and Read takes it back from the device.
    <Fact>
    Public Sub AcmValidity_IsWrittenAndReadBack()
        AddDevice(95706, "3E")
        Dim shown As String = "", read As String = ""
        Run(95706, "3E", Function(d) d.cmdRFIO, "validconfigF",
            Sub(f)
                Dim c = CType(f, els5.validconfigF)
                c.optHhmm.Checked = True
                c.txtHhmm.Text = "08:30"
                c.cmdWrite.PerformClick()
                c.Close()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.validconfigF)
                shown = c.txtHhmm.Text
                c.optHours.Checked = True
                c.txtHhmm.Text = ""
                c.cmdRead.PerformClick()
                read = c.txtHhmm.Text
                c.Close()
            End Sub)
        Assert.Equal("08:30", shown)
        Assert.Equal("08:30", read)
    End Sub

    ' DOM ITT (3F), validconfig2F: the first person type's validity is saved and sent (3); on
    ' reopening it shows, and Read takes it back from the device.
    <Fact>
    Public Sub IttValidity_IsWrittenAndReadBack()
        AddDevice(95707, "3F")
        Dim shown As String = "", read As String = ""
        Run(95707, "3F", Function(d) d.cmdRFIO, "validconfig2F",
            Sub(f)
                Dim c = CType(f, els5.validconfig2F)
                c.optHours0.Checked = True
                c.txtHours0.Text = "12"
                c.cmdWrite.PerformClick()
                c.Close()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.validconfig2F)
                shown = c.txtHours0.Text
                c.optHhmm0.Checked = True
                c.cmdRead.PerformClick()
                read = c.txtHours0.Text
                c.Close()
            End Sub)
        Assert.Equal("12", shown)
        Assert.Equal("12", read)
    End Sub

    ' ACM ITT (2F), validconfig3F: the offline validity and the first person type's online
    ' validity are saved on OK and shown again on reopening (writing them to the terminal needs
    ' its key from its authentication).
    <Fact>
    Public Sub AcmIttValidity_IsSavedAndShownAgain()
        AddDevice(95708, "2F")
        Dim shown As String = ""
        Run(95708, "2F", Function(d) d.cmdRFIO, "validconfig3F",
            Sub(f)
                Dim c = CType(f, els5.validconfig3F)
                c.optHoursX.Checked = True
                c.txtHoursX.Text = "5"
                c.optHours0.Checked = True
                c.txtHours0.Text = "12"
                c.cmdOk.PerformClick()
            End Sub,
            Sub(f)
                Dim c = CType(f, els5.validconfig3F)
                shown = c.txtHoursX.Text & " " & c.txtHours0.Text
                c.Close()
            End Sub)
        Assert.Equal("5 12", shown)
    End Sub

End Class
