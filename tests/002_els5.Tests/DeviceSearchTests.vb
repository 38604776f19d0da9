Imports System.Windows.Forms
Imports Xunit

' DomCom > Search (searchdeviceF) as a user runs it from els5's main window, behind the licence
' (what a licensed admin login sets): the device found is selected in the main window and opens
' with Edit. Device 97301 (serial 00973001) is this file's own.
<Collection("els5")>
Public Class DeviceSearchTests

    ' The search by serial number finds the lock; "Anzeigen" selects it in the device list, where
    ' Edit opens its record (deviceF) with its name.
    <Fact>
    Public Sub SearchBySerial_SelectsTheDeviceWhichEditOpens()
        LoginAsAdmin("DS")
        els5.ELS_5.UserIsDBA = True
        Sql("delete from Devices where DeviceNr=97301;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(97301, '11', '00973001', 'Door 97301', 0, 1, 100, repeat('1', 16), repeat('1', 256));")
        Dim m = els5.My.MyProject.Forms.els5F
        WithDialog("-", Nothing, Sub()
                                     m.Show()
                                     m.mConfig_Device.PerformClick()
                                     m.mView_Refresh.PerformClick()      ' the device list brought up to date
                                 End Sub)
        WithDialog("searchdeviceF", Sub(f)
                                        Dim s = CType(f, els5.searchdeviceF)
                                        Post(f, Sub()
                                                          For i = 0 To s.lstSearch.Items.Count - 1
                                                              s.lstSearch.SetSelected(i, s.lstSearch.ItemData(i) = 4)     ' serial number
                                                          Next
                                                          s.txtSearch.Text = "00973001"
                                                          s.cmdSearch.PerformClick()
                                                          If s.lvFound.Items.Count <> 1 Then s.cmdEsc.PerformClick() : Return
                                                          s.lvFound.Items(0).Selected = True
                                                          s.cmdOk.PerformClick()
                                                      End Sub)
                                    End Sub,
                   Sub() m.mDomCom_Search.PerformClick())
        Assert.Equal("Door 97301", m.lv2.SelectedItems.Cast(Of ListViewItem).Single().Text)
        Dim shown As String = Nothing
        WithDialog("deviceF", Sub(f)
                                  shown = CType(f, els5.deviceF).txtEdit(1).Text
                                  CType(f, els5.deviceF).cmdEsc.PerformClick()
                              End Sub,
                   Sub()
                       m.mEdit_EditMode_Edit.PerformClick()
                       WaitFor(Function() shown IsNot Nothing)
                   End Sub)
        Assert.Equal("Door 97301", shown)
    End Sub

End Class
