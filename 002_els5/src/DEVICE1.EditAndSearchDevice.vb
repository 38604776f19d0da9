' Looks up and selects devices for the list-view and tree screens of els5F. Build_DeviceNrX walks
' the selected items of a list view and takes each item's type code from its name, or looks it up
' for "42". It joins the device numbers of supported types into a comma list and deselects the
' rest. Edit_Device fills the module-level device record from several lookups, then shows deviceF
' modally in update mode. Search_Device builds a key from a device's type and number, then opens
' the matching tree branch and list entry, choosing the route by version flag, assignment record
' or type code.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module DEVICE1


  ''' <summary>
  ''' Each kept item ORs one group bit into HBits: "11"-"13" give 1, "14"/"15" give 2, "16" gives 4,
  ''' "18"/"3C" give 8, "32" gives 16, "34" gives 32, several other groups share 64, "40"-"4F" give
  ''' 128 and Mifare types give 256. A failed "42" lookup returns "" at once.
  ''' </summary>
  Function Build_DeviceNrX(ByVal lv2 As cyvilor.ctrl_lv, _
                           ByRef EqualTrspForAllDevices As Boolean, _
                           ByRef SelectedDevices As Integer) As String
    Dim lvitem As ListViewItem
    Dim siv As String
    Dim DeviceTchType As String
    Dim DeviceTyp As String
    Dim strListDeviceNr As String
    Dim temp1 As Integer
    Dim HBits As Integer
    strListDeviceNr = ""
    SelectedDevices = 0
    For temp1 = 0 To lv2.SelectCount - 1
      lvitem = lv2.SelectedItems(temp1)
      ' Names follow the D-#-# layout used by Search_Device, so for "D-11-123" characters 3-4 give
      ' the type "11" and Mid$ from 6 gives the number "123".
      siv = Mid$(lvitem.Name, 3, 2)
      DeviceTyp = ""
      If siv = "42" Then
        ' For "42" items the real type is read from stored device data rather than from the name.
        If Get_DeviceOtherData(valI(Mid$(lvitem.Name, 6), False), 300, "DeviceTyp", DeviceTyp, "") = False Then Return ""
      Else
        DeviceTyp = siv
      End If
      ' Counting happens before the type is checked, so items deselected below are still included
      ' in SelectedDevices.
      incrI(SelectedDevices, 1)
      DeviceTchType = DeviceTyp
      Select Case DeviceTchType

        Case "11", "12", "13"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 1

        Case "14", "15"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 2

        Case "16"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 4

        Case "18", "3C"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 8

        Case "21", "22"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 64

        Case "26", "2E", "2F", "48", "28", "29"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 64

        Case "32"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 16

        Case "34"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 32

        Case "36", "3E", "3F"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 64

        Case "40", "41", "47", "49", "4B", "4D", "4F"
          If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
          HBits = HBits Or 128

        Case Else
          If MIFARE1.IsMifareDevice(DeviceTchType, True) Then
            If strListDeviceNr = "" Then strListDeviceNr = Mid$(lvitem.Name, 6) Else strListDeviceNr = strListDeviceNr & "," & Mid$(lvitem.Name, 6)
            HBits = HBits Or 256
          Else
            ' Unsupported types add nothing to the list and are removed from the selection.
            lvitem.Selected = False
          End If

      End Select
    Next
    ' True only when exactly one bit is set. If no device is kept, HBits is 0 and the result is
    ' False. "11" with "14" gives 3, also False. Types that share bit 64 still count as equal.
    EqualTrspForAllDevices = (HBits = 1) Or (HBits = 2) Or (HBits = 4) Or (HBits = 8) Or (HBits = 16) Or (HBits = 32) Or (HBits = 64) Or (HBits = 128) Or (HBits = 256)
    Build_DeviceNrX = strListDeviceNr
  End Function

  Sub Edit_Device(ByVal DeviceNr As Integer)
    Dim Missing As Boolean
    Dim CurMouse As Integer

    ' The Tag marks the dialog as editing an existing device rather than creating one.
    deviceF.Tag = "update"
    device.DeviceNr = DeviceNr

    device.DeviceTyp.Value = Get_DeviceTyp(CStr(DeviceNr), Missing)
    ' Every lookup aborts before the dialog opens, which can leave the device record partly
    ' filled.
    If Missing Then Exit Sub

    device.DeviceTyp2.Value = Get_DeviceTyp2(device.DeviceNr, device.DeviceTyp.Value, Missing)
    If Missing Then Exit Sub

    device.LineNr = LINE1.Get_LineNr(DeviceNr, Missing)
    If Missing Then Exit Sub

    device.BuzzerOn = LINE1.Get_BuzzerActive(device.DeviceNr, Missing)
    If Missing Then Exit Sub

    CurMouse = ScreenMousePointer
    If CurMouse = 0 Then
      ScreenMousePointer = 11
    End If
    ScreenMousePointer = CurMouse
    deviceF.ShowDialog()
    ' Pending messages are processed after the modal dialog closes.
    DoEvents(False)
  End Sub

  ''' <summary>
  ''' Returns True once a navigation path has run, even if SelectKeyItem found no item. Returns
  ''' False on any failed lookup or an unknown assignment kind.
  ''' </summary>
  Function Search_Device(ByVal DeviceNr As Integer, _
                         ByVal DoUnexpand As Boolean) As Boolean
    Dim Missing As Boolean
    Dim Selected As Boolean
    Dim Selektor As Integer
    Dim str64 As String
    Dim DeviceTyp As String
    Dim strKey As String
    Dim QTVL As CONSTS.ZuoDeviceType

    ' The assignment record is reset and initialised so that Get_Device_Zuordnung fills a fresh
    ' structure.
    QTVL = Nothing
    QTVL.Initialize()

    Selected = False
    DeviceTyp = Get_DeviceTyp(CStr(DeviceNr), Missing)
    If Missing Then
      Exit Function
    End If
    ' Keys look like "RF2D-<nr>", "RF6D-<nr>" or "D-<type>-<nr>"; type "11" with number 123 gives
    ' "D-11-123".
    If DeviceTyp = "2D" Then
      str64 = using1I("RF2D-#", DeviceNr)
    ElseIf DeviceTyp = "6D" Then
      str64 = using1I("RF6D-#", DeviceNr)
    Else
      str64 = using2S("D-#-#", DeviceTyp, CStr(DeviceNr))
    End If


    ' In the default version there is only the flat device list, so the key is selected in lv2 and
    ' clicked.
    If DEFAULT_ELS_VERSION Then
      'Unter-Bzw Nebenzuordnung existiert nicht    
      els5F.Select_tv1("tvlv-geraet", DoUnexpand, True)
      els5F.lv2.SelectKeyItem(str64, False, False, True)
      If els5F.lv2.SelectCount > 0 Then
        els5F.lv2.DoClick(True)
      End If
      Selected = True
    Else
      Get_Device_Zuordnung(DeviceNr, QTVL, Missing)
      If Missing Then Exit Function
      ' A nonzero DeviceNr in the assignment means the device sits under an area or a modem, so
      ' the parent node is opened first.
      If QTVL.DeviceNr > 0 Then
        If QTVL.IsArea Then
          strKey = tvlvAreaKey(using2S("D-#-#", QTVL.DeviceTyp.Value, CStr(QTVL.DeviceNr)))
          ' Selektor becomes 1 only when not unexpanding and the parent node already exists. That
          ' skips reselecting the root branch, which is needed to build the child nodes.
          If DoUnexpand = False Then
            If els5F.tv1.NodeExists(strKey) Then
              Selektor = 1
            End If
          End If
          If Selektor = 0 Then
            els5F.Select_tv1("tvlv-area", DoUnexpand, True)
          End If
        ElseIf QTVL.IsModem Then
          strKey = tvlvDeviceKey(using2S("D-#-#", QTVL.DeviceTyp.Value, CStr(QTVL.DeviceNr)), "tvlv-geraet_MX", Missing)
          If Missing Then Exit Function
          If DoUnexpand = False Then
            If els5F.tv1.NodeExists(strKey) Then
              Selektor = 1
            End If
          End If
          If Selektor = 0 Then
            els5F.Select_tv1("tvlv-geraet_MX", DoUnexpand, True)
          End If
        Else
          ' An assignment that is neither an area nor a modem is signalled by a beep and yields
          ' False.
          BeepZ()
          Exit Function
        End If

        els5F.Select_tv1(strKey, DoUnexpand, False)
        ' The device key is built relative to lv1.lKey, which depends on the node just selected in
        ' the tree.
        strKey = tvlvDeviceKey(str64, els5F.lv1.lKey, Missing)
        If Missing Then Exit Function
        els5F.lv1.SelectKeyItem(strKey, False, False, True)
        If els5F.lv1.SelectCount > 0 Then
          els5F.lv1.DoClick(True)
        End If
        Selected = True
      Else
        ' For a device without a parent assignment, its own type code picks the tree branch.
        Select Case DeviceTyp

          Case "04", "05", "06", "07", "08", "09", "0E", "24", "31", "33", "35", "3D", "63"
            els5F.Select_tv1("tvlv-hheld", DoUnexpand, False)
            strKey = tvlvDeviceKey(str64, els5F.lv1.lKey, Missing)
            If Missing Then Exit Function

            els5F.lv1.SelectKeyItem(strKey, False, False, True)
            If els5F.lv1.SelectCount > 0 Then
              els5F.lv1.DoClick(True)
            End If
            Selected = True

          ' These types are nodes under tvlv-geraet_MX themselves, so they are selected in the
          ' tree, not in lv1.
          Case "0A", "0B"
            strKey = tvlvDeviceKey(str64, "tvlv-geraet_MX", Missing)
            If Missing Then Exit Function

            If els5F.tv1.NodeExists(strKey) = False Then
              els5F.Select_tv1("tvlv-geraet_MX", DoUnexpand, True)
            End If
            els5F.Select_tv1(strKey, DoUnexpand, False)
            Selected = True

          ' "FF" devices are area nodes. The area root is opened first when the node is not yet in
          ' the tree.
          Case "FF"
            strKey = tvlvAreaKey(str64)
            If els5F.tv1.NodeExists(strKey) = False Then
              els5F.Select_tv1("tvlv-area", DoUnexpand, True)
              DoEvents(False)
            End If
            els5F.Select_tv1(strKey, DoUnexpand, False)
            DoEvents(False)
            Selected = True

          Case "2D"
            els5F.Select_tv1("tvlv-rfnm", DoUnexpand, False)
            DoEvents(False)
            strKey = tvlvRfnmKey(str64)
            els5F.lv1.SelectKeyItem(strKey, False, False, True)
            If els5F.lv1.SelectCount > 0 Then
              els5F.lv1.DoClick(True)
            End If
            Selected = True

          Case "6D"
            els5F.Select_tv1("tvlv-rf6D", DoUnexpand, False)
            DoEvents(False)
            strKey = tvlvRfnm6DKey(str64)
            els5F.lv1.SelectKeyItem(strKey, False, False, True)
            If els5F.lv1.SelectCount > 0 Then
              els5F.lv1.DoClick(True)
            End If
            Selected = True

          Case Else
            ' The device status picks the branch: 0 goes to tvlv-geraet_X0, and any other value to
            ' tvlv-geraet_X1.
            Selektor = Get_Device_Status(DeviceNr, Missing)
            If Missing Then Exit Function
            If Selektor = 0 Then
              els5F.Select_tv1("tvlv-geraet_X0", DoUnexpand, False)
            Else
              els5F.Select_tv1("tvlv-geraet_X1", DoUnexpand, False)
            End If
            strKey = tvlvDeviceKey(str64, els5F.lv1.lKey, Missing)
            If Missing Then Exit Function

            els5F.lv1.SelectKeyItem(strKey, False, False, True)
            If els5F.lv1.SelectCount > 0 Then
              els5F.lv1.DoClick(True)
            End If
            Selected = True
        End Select

      End If
    End If
    Search_Device = Selected
  End Function
 
End Module
