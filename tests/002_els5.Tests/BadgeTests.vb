Imports System.Windows.Forms
Imports Xunit

' The person's badge (printbadgeF, from badge.png and badge.rtf beside els5.exe) as stammF opens
' it for a key read at a USB reader (toolbar Read transponder), logged in as admin behind the
' licence. Reader 93524 on the device stand-in and person 93521 are this file's own.
<Collection("els5")>
Public Class BadgeTests
    Implements IDisposable

    Private ReadOnly OtherHid As String = Environment.GetEnvironmentVariable("ELS5_USB_HID")
    Private Shared Port As Integer

    Public Sub New()
        If Port = 0 Then Port = devices.NetManager.Start({"0", "24:00935024"})
        Environment.SetEnvironmentVariable("ELS5_USB_HID", "127.0.0.1:" & Port)
        els5.DOMCOM1.CloseUSB()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("ELS5_USB_HID", OtherHid)
        els5.DOMCOM1.CloseUSB()
    End Sub

    ' Toolbar drop-down 22 (read transponder) at the coupled USB reader opens the person of the key
    ' presented; its Badge shows the card (the background, the template filled with the person's
    ' data) and offers it to the printer (cancelled here).
    <Fact>
    Public Sub Badge_OfThePersonReadIsShownAndOfferedForPrint()
        Sql("delete from Devices where DeviceNr=93524; delete from stamms where StammNr=93521;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status) values (93524, '24', '00935024', 'Reader 93524', 0, 1);" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (93521, '00', '01', '00935055', 'T935Badge', 'Berta', 0, '2000-01-01', '2099-12-31', 0);")
        LoginAsAdmin("BG")
        Dim main = els5.My.MyProject.Forms.els5F
        main.Show()
        Application.DoEvents()
        DeviceKeyTests.PressTerminalButton(93524)
        devices.NetManager.Find(&H24, &H935024UI).Present(1, &H935055UI)
        main.Fill_HHeld_DropDownItems()
        Dim item = main._tbToolBar_Button22.DropDownItems.Cast(Of ToolStripItem).First(Function(i) CStr(i.Tag) = "93524")
        Dim badge As String = Nothing, image As Boolean, printer As Boolean, limit = Now.AddSeconds(30)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   Dim p = Application.OpenForms.OfType(Of els5.printbadgeF).FirstOrDefault(Function(x) x.Visible)
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible OrElse f Is main OrElse f Is p Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           f.DialogResult = BoxAnswer(f)
                                       ElseIf f.GetType().Name = "gueltigx4F" Then
                                           CType(f.Controls.Find("cmdOk", True).First(), Button).PerformClick()
                                       ElseIf TypeOf f Is els5.stammF Then
                                           If badge Is Nothing Then
                                               badge = ""
                                               Dim b = CType(f.Controls.Find("cmdBadge", True).First(), Button)
                                               Post(f, Sub() b.PerformClick())
                                           ElseIf p Is Nothing AndAlso (printer OrElse Now > limit) Then
                                               f.Close()
                                           End If
                                       ElseIf TypeOf f Is els5.deviceF Then
                                           If (printer OrElse Now > limit) AndAlso Not Application.OpenForms.OfType(Of els5.stammF).Any(Function(x) x.Visible) Then Esc(CType(f, els5.deviceF))
                                       ElseIf p IsNot Nothing Then ' the printer dialog over the badge
                                           printer = True
                                           badge = p.rtb1.Text : image = p.pic1.Image IsNot Nothing
                                           f.DialogResult = DialogResult.Cancel
                                       End If
                                   Next
                               End Sub
            t.Start()
            item.PerformClick()
            WaitFor(Function() Not els5.ELS_5.deviceF_loaded)
        End Using
        Assert.True(printer)
        Assert.True(image)
        Assert.Contains("T935Badge", badge)
        Assert.Contains("Berta", badge)
    End Sub

End Class
