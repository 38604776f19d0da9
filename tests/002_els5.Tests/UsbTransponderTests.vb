Imports System.Windows.Forms
Imports Xunit

' Toolbar drop-downs 22/23 (read / write transponder) at a USB reader (type 24, device 96424)
' through DOMHID and the device stand-in on port 29760; numbers 96400-96499 are this file's own.
<Collection("els5")>
Public Class UsbTransponderTests
    Implements IDisposable

    Private Shared Started As Boolean
    Private ReadOnly OtherHid As String = Environment.GetEnvironmentVariable("ELS5_USB_HID")

    ' Each test finds the reader on this file's stand-in; after it the one found before is found again.
    Public Sub New()
        Environment.SetEnvironmentVariable("ELS5_USB_HID", "127.0.0.1:29760")
        els5.DOMCOM1.CloseUSB()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("ELS5_USB_HID", OtherHid)
        els5.DOMCOM1.CloseUSB()
    End Sub

    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("T")
        devices.NetManager.Start({"29760", "24:00964024"})
        Sql("delete from Devices where DeviceNr between 96400 and 96499;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status) values (96424, '24', '00964024', 'Reader 96424', 0, 1);")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
        DeviceKeyTests.PressTerminalButton(96424)
    End Sub

    Private Shared Function Texts(c As Control) As String
        Return c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) Texts(x)))
    End Function

    ' Runs the toolbar entry of the reader in drop-down button b while a timer confirms message
    ' boxes and gueltigx4F, returns stammF's texts and closes deviceF (which the main window's loop
    ' then unloads).
    Private Shared Function Click(b As ToolStripDropDownButton) As String
        Dim main = els5.My.MyProject.Forms.els5F
        main.Fill_HHeld_DropDownItems()
        Dim item = b.DropDownItems.Cast(Of ToolStripItem).First(Function(i) CStr(i.Tag) = "96424")
        Dim shown As String = "", clock = Stopwatch.StartNew()
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           f.DialogResult = BoxAnswer(f)
                                       ElseIf f.GetType().Name = "gueltigx4F" Then
                                           CType(f.Controls.Find("cmdOk", True).First(), Button).PerformClick()
                                       ElseIf f.GetType().Name = "stammF" AndAlso shown = "" Then
                                           shown = Texts(f) : f.Close()
                                       ElseIf f.GetType().Name = "deviceF" AndAlso (shown <> "" Or clock.ElapsedMilliseconds > 15000) Then
                                           Esc(CType(f, els5.deviceF))
                                       End If
                                   Next
                               End Sub
            t.Start()
            item.PerformClick()
        End Using
        WaitFor(Function() Not els5.ELS_5.deviceF_loaded)
        Return shown
    End Function

    ' Toolbar drop-down 22 (read transponder) at the coupled USB reader: deviceF reads the card
    ' presented at it (IA*, in the crypted service with the reader's key) and opens its person.
    <Fact>
    Public Sub ToolbarRead_AtTheUsbReader_OpensThePresentedKeysRecord()
        StartEls5()
        Sql("delete from stamms where StammNr=96401;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (96401, '00', '01', '00964055', 'Person 96401', 0, '2000-01-01', '2099-12-31', 0);")
        devices.NetManager.Find(&H24, &H964024UI).Present(1, &H964055UI)
        Assert.Contains("Person 96401", Click(els5.My.MyProject.Forms.els5F._tbToolBar_Button22))
    End Sub

    ' Toolbar drop-down 23 (write transponder) at the USB reader, intelligent transponder mode:
    ' the Hitag-S card presented (type 0C) of a known person is programmed.
    <Fact>
    Public Sub ToolbarWrite_AtTheUsbReader_ProgramsThePresentedCard()
        StartEls5()
        Sql("delete from stamms where StammNr=96402; delete from Stamm_Blacklist where TransponderTypSNr='0C00964056';" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (96402, '00', '0C', '00964056', 'Person 96402', 0, '2000-01-01', '2099-12-31', 0);")
        devices.NetManager.Find(&H24, &H964024UI).Present(&HC, &H964056UI)
        els5.ELS_5.PRO_TRSMODE_INTELLIGENT = True : els5.ELS_5.ELSLINE_ONLINE2 = False
        Try
            Click(els5.My.MyProject.Forms.els5F._tbToolBar_Button23)
        Finally
            els5.ELS_5.PRO_TRSMODE_INTELLIGENT = False : els5.ELS_5.ELSLINE_ONLINE2 = True
        End Try
        Assert.Equal("1 2099-12-31 00:00:00", Sql("select concat(ST_T1 > now() - interval 1 minute, ' ', ST_T2) from stamms where StammNr=96402;"))
        Assert.True(devices.NetManager.Find(&H24, &H964024UI).Conf.ContainsKey(&HEC))
    End Sub

End Class
