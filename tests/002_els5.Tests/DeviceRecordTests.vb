Imports System.Windows.Forms
Imports Xunit

' The device record jobs as a user runs them from els5's main window (Config > devices, then Edit >
' New/Edit/Delete and the dialogs of deviceF), logged in as admin with the rights a licensed admin
' login gives (no licence row is made). Serial numbers 00951xxx and devices 95101-95199 are this
' file's own; New takes the next free number, which lies above every other file's.
<Collection("els5")>
Public Class DeviceRecordTests

    Private Shared Started As Boolean
    Private Shared ReadOnly Errors As New List(Of String)
    Private Shared ReadOnly Boxes As New List(Of String)

    Private Shared Function Main() As els5.els5F
        If Not Started Then
            Started = True
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
            LoginAsAdmin("R")
            els5.My.MyProject.Forms.els5F.Show()
            Application.DoEvents()
        End If
        Return els5.My.MyProject.Forms.els5F
    End Function

    ' Runs start while each window that shows gets once what answer gives for it (run after the
    ' tick, a dialog it opens has its own loop; Nothing: not yet); message boxes are kept and
    ' confirmed (Yes/OK). An exception that reaches WinForms fails the test.
    Private Shared Sub Run(start As Action, answer As Func(Of Form, Action), Optional seconds As Integer = 6)
        Errors.Clear() : Boxes.Clear()
        Dim done As New HashSet(Of Form)
        Dim tick = Sub(s As Object, e As EventArgs)
                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                           If Not f.Visible OrElse TypeOf f Is els5.els5F OrElse done.Contains(f) Then Continue For
                           If f.GetType().Name.Contains("MessageBox") Then
                               Boxes.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                               f.DialogResult = BoxAnswer(f)
                               Continue For
                           End If
                           Dim act = answer(f)
                           If act IsNot Nothing Then done.Add(f) : f.BeginInvoke(act)
                       Next
                   End Sub
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, tick
            timer.Start()
            start()
            Dim t As Date = Now.AddSeconds(seconds)
            Do While Now < t
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        End Using
        Assert.Empty(Errors)
    End Sub

    Private Shared Function Dev(serial As String, column As String) As String
        Return Sql("select " & column & " from Devices where DeviceTyp='11' and DeviceSerienNr='" & serial & "';")
    End Function

    ' Config > devices, Edit > New: the type (lock, 11, a row db/schema.sql ships) is picked, the
    ' serial number entered (geraetenrF) and the name given (deviceF); the new lock shows in the list
    ' and the database, with a five-digit number that DeviceNrX keeps as the last one handed out.
    ' Edit > Edit renames it; Edit > Delete, confirmed, removes it from both.
    <Fact>
    Public Sub NewEditDelete_TheDeviceRecord()
        Dim m = Main()
        Sql("delete from Devices where DeviceTyp='11' and DeviceSerienNr='00951001';")
        m.mConfig_Device.PerformClick()
        Application.DoEvents()
        Run(AddressOf m.mEdit_EditMode_New.PerformClick,
            Function(f)
                Select Case True
                    Case TypeOf f Is els5.selectF
                        Dim s = CType(f, els5.selectF)
                        Return Sub()
                                   For Each it As ListViewItem In s.lvSelect.Items
                                       it.Selected = it.SubItems(1).Text = "11"
                                   Next
                                   If s.lvSelect.SelectedItems.Count = 0 Then s.cmdEsc.PerformClick() Else s.cmdOK.PerformClick()
                               End Sub
                    Case TypeOf f Is els5.geraetenrF AndAlso CType(f, els5.geraetenrF).cbDeviceTyp.SelectedIndex >= 0
                        Dim g = CType(f, els5.geraetenrF)
                        Return Sub()
                                   g.txtDeviceSNr.Text = "00951001"
                                   g.cmdOK.PerformClick()
                               End Sub
                    Case TypeOf f Is els5.deviceF
                        Dim d = CType(f, els5.deviceF)
                        Return Sub()
                                   d.txtEdit(1).Text = "Door 95101"
                                   d.cmdOk.PerformClick()
                               End Sub
                End Select
                Return Nothing
            End Function)
        Assert.Equal("Door 95101", Dev("00951001", "Beschreibung"))
        Assert.Matches("^[1-9][0-9]{4}$", Dev("00951001", "DeviceNr"))
        Assert.Equal(Sql("select DeviceNr from DeviceNrX;"), Dev("00951001", "DeviceNr"))
        Assert.Equal("Door 95101", m.lv2.SelectedItems.Cast(Of ListViewItem).Single().Text)

        Run(AddressOf m.mEdit_EditMode_Edit.PerformClick,
            Function(f) If(TypeOf f Is els5.deviceF, Sub()
                                                        CType(f, els5.deviceF).txtEdit(1).Text = "Door 95101 hall"
                                                        CType(f, els5.deviceF).cmdOk.PerformClick()
                                                    End Sub, Nothing))
        Assert.Equal("Door 95101 hall", Dev("00951001", "Beschreibung"))
        Assert.Equal("Door 95101 hall", m.lv2.SelectedItems.Cast(Of ListViewItem).Single().Text)

        Run(AddressOf m.mEdit_EditMode_Delete.PerformClick, Function(f) Nothing)
        Assert.Equal("", Dev("00951001", "DeviceNr"))
        Assert.DoesNotContain(m.lv2.Items.Cast(Of ListViewItem), Function(i) i.Text.StartsWith("Door 95101"))
    End Sub

    ' Device > Properties (Handle_Devices 1) on an ACM terminal (type 2F, a PRO device): deviceF reads its IO settings from
    ' Device_OtherData (DXOD_S1/DXOD_S2) and opens without a database error; Cancel closes it.
    <Fact>
    Public Sub EditProDevice_ReadsItsIOSettings()
        Dim m = Main()
        Sql("delete from Devices where DeviceNr=95102; delete from Device_OtherData where DeviceNr=95102;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values (95102, '2F', '00951002', 'Door 95102', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            "insert into Device_OtherData (DeviceNr, LeserIdx, DXOD_S1, DXOD_S2) values (95102, 200, '1', '12');")
        Dim shown = False
        els5.ELS_5.SelectedKey = "ge2F_95102"
        Run(Sub() els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1),
            Function(f) If(TypeOf f Is els5.deviceF, Sub()
                                                        shown = True
                                                        CType(f, els5.deviceF).cmdEsc.PerformClick()
                                                    End Sub, Nothing))
        Assert.True(shown)
        Assert.Empty(Boxes)
    End Sub

End Class
