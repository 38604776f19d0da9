' Handles the device form's version query, SPS configuration load and OK buttons. A nonzero
' MousePointer marks a running version query, which the SPS load handler checks, and the field au
' stops the OK handler from re-entering.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

    Private at As String
    Private au As Boolean


Private Sub cmdGetVersion_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGetVersion.Click
    MousePointer = 11
    If deviceX.IsModem Then
        modemparaF.Tag = CStr(ELS_5.device.DeviceNr)
        modemparaF.ShowDialog()
        ELS5_FCT.DoEvents(False)
        modemparaF.Unload()
    Else
        Get_Version()
    End If
    MousePointer = 0
End Sub


Private Sub cmdLoadSPS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadSPS.Click

    'read XML SPS file and get SPS_Configuration_tb & SPS_Description_tb
    Dim n As Integer
    ' A nonzero pointer means a version query is still running, so this click is refused with a
    ' beep.
    If MousePointer Then ELS5_FCT.BeepZ() : Exit Sub
    If TabX.TabPages.Item(TabX.SelectedIndex).Name <> _TabX_Switch.Name Then
        TabX.SelectedTab = _TabX_Switch
        ELS5_FCT.DoEvents(False)
    End If
    ELS5_FCT.xSetFocus(TabX, False)
    ' The combo box is filled only when the load succeeds, using the count n from that load.
    If SPS1.Load_SPS_Config_deviceF(_DeviceTyp2, n, at) Then Call SPS1.Get_SPS_Config_cb(_DeviceTyp, _DeviceTyp2, n, cbSPSConfig)
    ELS5_FCT.xSetFocus(cmdLoadSPS, False)
End Sub


Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
    If au Then Exit Sub
    ' Set before cmdOkX_Click runs, so a second click during that call exits at once.
    au = True
    LastTabIndex = TabX.SelectedIndex

    cmdOkX_Click(True)
    au = False

End Sub

End Class
