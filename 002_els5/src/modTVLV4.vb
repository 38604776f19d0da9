' Builds the device, group, handheld and line branches of a tree view, fills the two list controls
' lv1 and lv2 when a node is picked, and adds IPv4 address and hostname helpers. Each branch class
' adds its nodes in Class_Init and dispatches in ShowInLv on how many "_"-separated parts the node
' name has. The Show_ routines share state through lv1.lKey, which holds the key of the node lv1
' now shows, so picking the same node again does nothing. "tvlv_refresh" forces a reload that
' restores the selection, and "tvlv_slist" marks a search list that several routines fill without
' clearing. Data comes from the DEVICE1, HANDHELD1, ONLINE, GRUPPE1 and LINE1 calls, and when one
' of them returns False the routine stops before lKey is updated.
Imports System.Net

Friend Class GeraetCls
  ''' <summary>
  ''' Caption texts for the tree nodes and list items. They stay Nothing until Language_Init is
  ''' called.
  ''' </summary>
  Private GeraeteDesc As String
  Private ProgrammierGeraeteDesc As String
  Private AussenstellenDesc As String
  Private OnlineGeraeteDesc As String
  Private OfflineGeraeteDesc As String
  Private AktiveGeraeteDesc As String
  Private InaktiveGeraeteDesc As String
  Private OhneZuoDesc As String

  Public Sub Language_Init(GD As String, pgGD As String, asD As String, onlGD As String, offGD As String, akGD As String, inGD As String, oZuoD As String)
    GeraeteDesc = GD
    ProgrammierGeraeteDesc = pgGD
    AussenstellenDesc = asD
    OnlineGeraeteDesc = onlGD
    OfflineGeraeteDesc = offGD
    AktiveGeraeteDesc = akGD
    InaktiveGeraeteDesc = inGD
    OhneZuoDesc = oZuoD
  End Sub

  ''' <summary>
  ''' dTyp goes verbatim into an SQL IN list, so it must already be quoted, e.g. "'0A'" or
  ''' "'0A','0B'".
  ''' </summary>
  Private Function DeviceTyp_Count(ByVal dTyp As String, ByRef DbError As Boolean) As Integer
    Dim Tabelle As String, Where As String

    Tabelle = "quadalin.Devices"
    Where = using1S("where DeviceTyp in (#)", dTyp)
    DeviceTyp_Count = Get_Count(Tabelle, Where, 0, DbError)
  End Function

  Private Sub CheckModemAndISDN(ByRef ModemOk As Boolean,
    ByRef ISDN_Ok As Boolean,
    ByRef DbError As Boolean)

    ' Both flags stay False unless AUSSENSTELLEN is set. ISDN is only counted when no modem was
    ' found and no database error occurred.
    ModemOk = False
    ISDN_Ok = False
    If AUSSENSTELLEN Then
      ModemOk = (DeviceTyp_Count("'0A'", DbError) > 0)  ' Modem
      If Not (ModemOk Or DbError) Then
        ISDN_Ok = (DeviceTyp_Count("'0B'", DbError) > 0)  ' ISDN
        ' When neither a modem nor an ISDN device exists, both flags are set True, so the
        ' remote-sites entry is still listed.
        If Not (ISDN_Ok Or DbError) Then
          ModemOk = True
          ISDN_Ok = True
        End If
      End If
    End If
  End Sub

  Private Sub Show_GeraeteGruppen_lv(ByVal lv1 As cyvilor.ctrl_lv,
                                     ByVal lv2 As cyvilor.ctrl_lv)
    Dim nKey As String
    Dim nodeIx As Integer
    Dim ModemOK As Boolean, ISDN_Ok As Boolean
    Dim DbError As Boolean

    CheckModemAndISDN(ModemOK, ISDN_Ok, DbError)
    ' On a database error the lists are left exactly as they were.
    If Not DbError Then

      With lv1
        ' The group list is only rebuilt when lv1 does not already show it. The "tvlv_refresh" and
        ' "tvlv_slist" markers also pass this test.
        If (.lKey <> "tvlv-geraet") Then
          .Clear(True)  ' clear ctrl_lv with ColumnHeaders
          ' Width is the list width minus 360 in the CTwipsX scale, never below 1000, converted
          ' back with CPixelsX. A value of 6000 gives 5640, and a value of 1200 gives 1000.
          .ColumnHeaders.Add(GeraeteDesc, CPixelsX(MaxI(1000, CTwipsX(.Width) - 360)))

          ' In area-assignment mode the programming devices are not listed here.
          If Not USE_AREA_ZUO Then
            If (OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION) Then nodeIx = ICON_PDA_OEMBUTACM Else nodeIx = ICON_HANDHELD
            nKey = "tvlv-geraet_HX"
            .ListItems.Add(nKey, ProgrammierGeraeteDesc, nodeIx).Selected = False
          End If

          If ModemOK Or ISDN_Ok Then
            nKey = "tvlv-geraet_MX"
            .ListItems.Add(nKey, AussenstellenDesc, ICON_MODEM)
          End If

          ' The active/online entry needs ELSDB_ONLINE1, and its caption depends on
          ' ELSLINE_ONLINE2. The inactive/offline entry below is always added.
          If ELSDB_ONLINE1 Then
            nKey = "tvlv-geraet_X1"
            If ELSLINE_ONLINE2 Then
              .ListItems.Add(nKey, OnlineGeraeteDesc, ICON_ONLINEDEVICES)
            Else
              .ListItems.Add(nKey, AktiveGeraeteDesc, ICON_ONLINEDEVICES)
            End If
          End If

          nKey = "tvlv-geraet_X0"
          If ELSLINE_ONLINE2 Then
            .ListItems.Add(nKey, Format2(OfflineGeraeteDesc, OhneZuoDesc), ICON_OFFLINEDEVICES)
          Else
            .ListItems.Add(nKey, Format2(InaktiveGeraeteDesc, OhneZuoDesc), ICON_OFFLINEDEVICES)
          End If

          ' In a search list lKey is left unchanged, so the next normal call rebuilds the group
          ' list.
          If (lv1.lKey <> "tvlv_slist") Then
            ' lv2 is reloaded with all devices (-1) only in area mode, on refresh, or when its Tag
            ' is not "Key_Devices".
            If (USE_AREA_ZUO Or lv1.lKey = "tvlv_refresh" Or CStr(lv2.Tag) <> "Key_Devices") Then
              If Not DEVICE1.Get_Devices_lv2(-1, lv2, False) Then
                Exit Sub
              End If
            End If

            lv1.lKey = "tvlv-geraet"
          End If

        End If '  ............lv1.lKey <> "tvlv-geraet" .........
      End With
    End If

  End Sub

  Private Sub Show_GeraeteGruppe_lv(ByVal DeviceTyp As String,
                                    ByVal NodeKey As String,
                                    ByVal lv1 As cyvilor.ctrl_lv,
                                    ByVal lv2 As cyvilor.ctrl_lv)
    Dim Refresh As Boolean
    Dim SList As Boolean
    Dim found As Boolean
    Dim nKey As String

    Refresh = (lv1.lKey = "tvlv_refresh")

    ' lv1 already shows this group, so neither list is touched.
    If (lv1.lKey = NodeKey) Then Exit Sub

    SList = (lv1.lKey = "tvlv_slist")
    If SList Then
      'no clear() and no seving of lv1.Items 
      'der Enumerator darf Items in SearchInLv1 aus lv1 entfernen

    ElseIf ((USE_AREA_ZUO Or Refresh) Or
      (CStr(lv2.Tag) <> "Key_Devices")) Then
      'clear
      lv2.Clear(False)
      lv2.Refresh()
    End If

    ' The last part of the node key selects which devices fill lv1. HX and MX are lists of quoted
    ' device types, and X1/X0 are online or offline devices. Any other value leaves lv1 unchanged.
    Select Case DeviceTyp

      Case "HX" 'Programmier-Geraete  Ausnahme
        ' This type list must match the handheld list in HheldCls.Show_Handhelds_lv.
        DeviceTyp = AddByComma("'04','05','06','07','08','09'", AddHk("0E"))
        DeviceTyp = AddByComma(DeviceTyp, AddHk("24"))
        DeviceTyp = AddByComma(DeviceTyp, AddHk("31"))
        DeviceTyp = AddByComma(DeviceTyp, AddHk("33"))
        DeviceTyp = AddByComma(DeviceTyp, AddHk("35"))
        DeviceTyp = AddByComma(DeviceTyp, AddHk("3D"))
        DeviceTyp = AddByComma(DeviceTyp, AddHk("63"))
        ' The jump lands inside the MX case so HX and MX share one lv1 call.
        GoTo Show_DevicesIn_lv1

      Case "MX" ' Ausserstellen   Ausnahme
        DeviceTyp = "'0A','0B'"

Show_DevicesIn_lv1:
        If Not HANDHELD1.Get_HandheldsShort_lv1(DeviceTyp, NodeKey, lv1) Then Exit Sub

      Case "X1" 'active
        GoTo Show_OnOrOffOrActiveDevices

      Case "X0" 'inactive

Show_OnOrOffOrActiveDevices:  'nur Online oder Offline
        ' The second argument is True only for X0, so one call serves both the online and the
        ' offline view.
        If Not ONLINE.Get_OnOrOfflineDevicesShort_lv1(NodeKey, DeviceTyp = "X0", lv1) Then Exit Sub
    End Select

    'Show Devices in lv2
    If Not SList Then

      ' The condition matches the one used to clear lv2 above, so a cleared lv2 is always
      ' refilled.
      If (USE_AREA_ZUO Or Refresh Or
        (CStr(lv2.Tag) <> "Key_Devices")) Then

        If Not DEVICE1.Get_Devices_lv2(-1, lv2, Refresh) Then
          Exit Sub
        End If
      End If

      ' After a refresh, lv1 selects the row matching the device still selected in lv2.
      ' tvlvDeviceKey maps the lv2 name to the lv1 key under NodeKey.
      If Refresh Then
        If lv2.SelectedItem IsNot Nothing Then
          nKey = tvlvDeviceKey(lv2.SelectedItem.Name, NodeKey, found)
          lv1.SelectKeyItem(nKey, False, False, True)
        End If
      End If
      ' immer setzen !
      lv1.lKey = NodeKey   ' save where we are now
    End If

  End Sub

  Private Sub Show_Geraete_lv(ByVal DeviceNr As Integer,
                              ByVal NodeKey As String,
                              ByVal SearchInLv2 As Boolean,
                              ByVal lv1 As cyvilor.ctrl_lv,
                              ByRef lv2 As cyvilor.ctrl_lv)
    Dim Refresh As Boolean
    Dim s() As String
    Dim GeraetKey As String
    Dim nKey As String
    Dim found As Boolean

    Refresh = (lv1.lKey = "tvlv_refresh")
    ' lv1 and lv2 are only reloaded when another node was shown before. The selection step below
    ' runs on every call.
    If (lv1.lKey <> NodeKey) Then
      If Not HANDHELD1.Get_Handheld_DevicesShort_lv1(DeviceNr, NodeKey, lv1) Then Exit Sub
      If (lv1.lKey <> "tvlv_slist") Then
        If (USE_AREA_ZUO Or Refresh Or
          (CStr(lv2.Tag) <> "Key_Devices")) Then
          If Not DEVICE1.Get_Devices_lv2(-1, lv2, Refresh) Then Exit Sub
        End If
      End If
    End If

    If SearchInLv2 Then
      ' Only a NodeKey with at least four "_" parts selects in lv2, since s(2) and s(3) are read.
      s = Split(NodeKey, "_", , CompareMethod.Text)
      ' For a NodeKey split into "tvlv-geraet", "X1", "12" and "7", the lv2 key is "D-12-7".
      If UBound(s) >= 3 Then
        GeraetKey = using2S("D-#-#", s(2), s(3))
        lv2.SelectKeyItem(GeraetKey, False, False, True)
      End If
    Else
      If Refresh Then
        If lv2.SelectedItem IsNot Nothing Then
          nKey = tvlvDeviceKey(lv2.SelectedItem.Name, NodeKey, found)
          lv1.SelectKeyItem(nKey, False, False, True)
        End If
      End If
    End If

    ' immer setzen !
    lv1.lKey = NodeKey   ' save where we are now

  End Sub

  Public Sub ShowInLv(ByVal xNode As TreeNode,
                      ByVal SearchInLv2 As Boolean,
                      ByVal lv1 As cyvilor.ctrl_lv,
                      ByRef lv2 As cyvilor.ctrl_lv)
    Dim s() As String
    Dim msg As String
    Dim SL As Integer
    Dim DeviceNr As Integer

    ' The separator is "_" only, so "tvlv-geraet" is one part (SL = 0), "tvlv-geraet_X1" has SL =
    ' 1, and so on. A device number is read from the last part when SL is 2 or 3.
    s = Split(xNode.Name, "_", , CompareMethod.Text)
    SL = UBound(s)

    Select Case SL
      Case 0 'tvlv-geraet
        Show_GeraeteGruppen_lv(lv1, lv2)

      Case 1 'tvlv-geraet_X1 "Online" oder "Active"
        Show_GeraeteGruppe_lv(s(1), xNode.Name, lv1, lv2)

      Case 2 ' tvlv-geraet_x_Devicenr
        DeviceNr = valI(s(2), False)
        Show_Geraete_lv(DeviceNr, xNode.Name, SearchInLv2, lv1, lv2)

      Case 3 'tvlv-geraet_99_Geraet_x_DeviceNr / tvlv_refresh_tvlv-geraet_99_Geraet_x_DeviceNr
        DeviceNr = valI(s(3), False)
        Show_Geraete_lv(DeviceNr, xNode.Name, SearchInLv2, lv1, lv2)

      Case Else
        msg = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
        ' Any other node shape raises error 10001 with the node name and text, and the caller has
        ' to handle it.
        Err.Raise(10001, "GeraetCls.ShowInLv", msg)

    End Select

  End Sub

  Public Sub Class_Init(ByVal RootNode As TreeNode)
    Dim UserKey As String
    Dim nodeIx As Integer
    Dim tnode As TreeNode

    ' Users restricted to their own display get no device nodes at all.
    If USER1.DisplayUserOnly Then Exit Sub

    ' In area mode the groups sit directly under RootNode. Otherwise there is one "tvlv-geraet"
    ' node whose children are listed in lv1.
    If USE_AREA_ZUO Then

      If AUSSENSTELLEN Then
        UserKey = "tvlv-geraet_MX"
        tnode = RootNode.Nodes.Add(UserKey, AussenstellenDesc, ICON_MODEM)
        tnode.SelectedImageIndex = ICON_MODEM
        ' The "-" child gives the node an expand button before any real children exist.
        tnode.Nodes.Add(UserKey & "_x", "-")  'dummy node
      End If

      ' These version flags pick the ELS5 offline icon for the X0 node.
      If V10_VERSION Or OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION Then
        nodeIx = ICON_OFFLINEDEVICES_ELS5
      Else
        nodeIx = ICON_OFFLINEDEVICES
      End If

      ' X1
      If ELSLINE_ONLINE2 Then
        UserKey = "tvlv-geraet_X1"
        ' With online lines the "without assignment" text goes on the X0 node, as in the list view.
        RootNode.Nodes.Add(UserKey, OnlineGeraeteDesc, ICON_ONLINEDEVICES).SelectedImageIndex = ICON_ONLINEDEVICES
        ' X0
        UserKey = "tvlv-geraet_X0"
        RootNode.Nodes.Add(UserKey, Format2(OfflineGeraeteDesc, OhneZuoDesc), nodeIx).SelectedImageIndex = nodeIx

      Else
        ' X1
        UserKey = "tvlv-geraet_X1"
        RootNode.Nodes.Add(UserKey, AktiveGeraeteDesc, ICON_ONLINEDEVICES).SelectedImageIndex = ICON_ONLINEDEVICES
        ' X0
        UserKey = "tvlv-geraet_X0"
        RootNode.Nodes.Add(UserKey, Format2(InaktiveGeraeteDesc, OhneZuoDesc), nodeIx).SelectedImageIndex = nodeIx
      End If

    Else
      '!USE_AREA_ZUO
      Dim nuNode As TreeNode = RootNode.Nodes.Add("tvlv-geraet", GeraeteDesc, ICON_GERAETE)
      nuNode.SelectedImageIndex = ICON_GERAETE
      nuNode.Nodes.Add("tvlv-geraet_x", "-")  'dummy node
    End If

  End Sub

End Class

Friend Class GruppeCls

  Private Sub Show_Gruppen_lv(ByVal lv1 As cyvilor.ctrl_lv,
                              ByVal lv2 As cyvilor.ctrl_lv)
    Dim GruppenNr As Integer
    Dim nKey As String
    Dim Refresh As Boolean
    Dim SList As Boolean

    Refresh = (lv1.lKey = "tvlv_refresh")
    ' The group overview is already shown in lv1.
    If (lv1.lKey = "tvlv-gruppe") Then Exit Sub

    SList = (lv1.lKey = "tvlv_slist")
    If SList Then
      'no clear()
      'der Enumerator darf Items in SearchInLv1 aus lv1 entfernen
      'and no seving of lv1.Items 
    Else
      ' lv2 is cleared outside a search list, so it does not show stale rows while the groups
      ' load.
      lv2.Clear(False)
      lv2.Refresh()
    End If

    If GRUPPE1.Get_GruppenShort_lv1(lv1) Then
      ' A search list only needs lv1, so lv2 is not loaded.
      If SList Then
        lv1.lKey = "tvlv-gruppe" ' always setzen!

      Else

        If Refresh And Not (lv2.SelectedItem Is Nothing) Then
          If lv2.SelectedItem.Selected Then
            ' Mid from character 3 drops a two-character prefix, so a name like "G-12" gives 12.
            ' -1 means no preselected group.
            GruppenNr = valI(Mid(lv2.SelectedItem.Name, 3), False)
          Else
            GruppenNr = -1
          End If
        Else
          GruppenNr = -1
        End If

        ' On refresh the previously selected group number is passed, so lv2 can keep that
        ' selection.
        If GRUPPE1.Get_Gruppen_lv2(GruppenNr, lv2, Refresh) Then
          If Refresh Then
            If Not (lv2.SelectedItem Is Nothing) Then
              nKey = tvlvGruppeKey(lv2.SelectedItem.Name)
              lv1.SelectKeyItem(nKey, False, False, True)
            End If
          End If
          lv1.lKey = "tvlv-gruppe" ' always setzen!

        End If
      End If
    End If

  End Sub

  Private Sub Show_Gruppe_lv(ByVal GruppenNr As Integer,
                             ByVal NodeKey As String,
                             ByVal lv1 As cyvilor.ctrl_lv,
                             ByRef lv2 As cyvilor.ctrl_lv)
    Dim sKey As String
    Dim nKey As String
    Dim Refresh As Boolean

    sKey = ""
    ' The group's devices are only reloaded when lv1 shows a different node.
    Refresh = (lv1.lKey = "tvlv_refresh")
    If (lv1.lKey <> NodeKey) Then
      ' The lv2 selection is captured before Get_Group_Devices_lv12 repopulates lv2 and would
      ' otherwise lose it.
      If Refresh AndAlso (lv2.SelectedItem IsNot Nothing) Then
        If lv2.SelectedItem.Selected Then
          sKey = lv2.SelectedItem.Name ' bisiken oder bisiken_nn_6dev  ' is a Device ?
        End If
      End If

      If GRUPPE1.Get_Group_Devices_lv12(GruppenNr, NodeKey, lv1, lv2, Refresh) Then
        If Refresh Then
          If sKey <> "" Then
            lv2.SelectKeyItem(sKey, False, False, True)
            ' For sKey "D-12-345", Mid(sKey,3,2) is "12" and Mid(sKey,6) is "345", so lv1 selects
            ' NodeKey & "_12_345".
            nKey = NodeKey & "_" & Mid(sKey, 3, 2) & "_" & Mid(sKey, 6) 'sec is GroupName
            lv1.SelectKeyItem(nKey, False, False, True)
          End If
        End If
        ' immer setzen !
        lv1.lKey = NodeKey   ' save where we are now
      End If
    End If

  End Sub

  Public Sub ShowInLv(ByVal xNode As TreeNode,
                      ByVal lv1 As cyvilor.ctrl_lv,
                      ByVal lv2 As cyvilor.ctrl_lv)
    Dim s() As String
    Dim msg As String
    Dim SL As Integer
    Dim GruppenNr As Integer

    s = Split(xNode.Name, "_", , CompareMethod.Text)
    SL = UBound(s)

    Select Case SL
      Case 0
        Show_Gruppen_lv(lv1, lv2)

      Case 1
        ' The second part is the group number, e.g. "tvlv-gruppe_7" gives 7.
        GruppenNr = valI(s(1), False)
        Show_Gruppe_lv(GruppenNr, xNode.Name, lv1, lv2)

      Case Else
        msg = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
        Err.Raise(10001, "GruppeCls.ShowInLv", msg)
    End Select

  End Sub

  Public Sub Class_Init(ByVal RootNode As TreeNode,
                        ByVal NodeDesc As String)

    If USER1.DisplayUserOnly Then Exit Sub

    ' The group node only exists when XXX_GRUPPEN is set, and it gets a "-" child so it can be
    ' expanded.
    If XXX_GRUPPEN Then
      Dim nuNode As TreeNode = RootNode.Nodes.Add("tvlv-gruppe", NodeDesc, ICON_GRUPPE) 'ServerIndex
      nuNode.SelectedImageIndex = ICON_GRUPPE
      nuNode.Nodes.Add("tvlv-gruppe_x", "-")  'dummy node
    End If

  End Sub

End Class

Friend Class HheldCls

  Private Sub Show_Handhelds_lv(ByVal NodeKey As String,
                                ByVal lv1 As cyvilor.ctrl_lv,
                                ByVal lv2 As cyvilor.ctrl_lv)
    Dim nKey As String
    Dim Refresh As Boolean
    Dim found As Boolean

    Refresh = (lv1.lKey = "tvlv_refresh")
    If (lv1.lKey <> "tvlv-hheld") Then
      'Device Typ's fuer Handhelds
      '04 - Procon-E
      '05 - Procon-M2k1ch
      '06 - Procon-IR
      '07 - Procon-BaRo
      '08 - Handheld-IR-BaRo
      '09 - Procon-E-literal
      '0E - HII
      '24 - ACM
      '31 - Laser-II
      '33 - Helix
      '35 - Summit
      '3D - ACM reader
      '63 - Pentagon
      If HANDHELD1.Get_HandheldsShort_lv1(AddByComma(
        AddByComma(
        AddByComma(
        AddByComma(
        AddByComma(
        AddByComma(
        AddByComma(
        "'04','05','06','07','08','09'", AddHk("0E")), AddHk("24")), AddHk("31")), AddHk("33")), AddHk("35")), AddHk("3D")), AddHk("63")),
        NodeKey, lv1) Then

        ' A search list only fills lv1. lKey is set at once and lv2 is left as it is.
        If (lv1.lKey = "tvlv_slist") Then
          lv1.lKey = "tvlv-hheld" ' always setzen!
          Exit Sub
        End If

        ' lv2 is loaded with all handhelds or areas (-1). On refresh, lv1 reselects the row
        ' matching lv2's selection, keyed under "tvlv-hheld".
        If HANDHELD1.Get_HandheldsOrAreas_lv2(-1, lv2, Refresh) Then
          If Refresh Then
            If lv2.SelectedItem IsNot Nothing Then
              nKey = tvlvDeviceKey(lv2.SelectedItem.Name, "tvlv-hheld", found)
              lv1.SelectKeyItem(nKey, False, False, True)
            End If
          End If
          lv1.lKey = "tvlv-hheld" ' always setzen!
        End If
      End If
    End If

  End Sub

  Public Sub ShowInLv(ByVal xNode As TreeNode,
                      ByVal lv1 As cyvilor.ctrl_lv,
                      ByRef lv2 As cyvilor.ctrl_lv)
    Dim s() As String
    Dim msg As String
    Dim SL As Integer

    s = Split(xNode.Name, "_", , CompareMethod.Text)
    SL = UBound(s)

    Select Case SL
      Case 0
        Show_Handhelds_lv(xNode.Name, lv1, lv2)

      Case Else
        msg = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
        Err.Raise(10001, "HheldCls.ShowInLv", msg)
    End Select

  End Sub

  Public Sub Class_Init(ByVal RootNode As TreeNode,
                        ByVal NodeDesc As String)
    Dim nodeIx As Integer

    If USER1.DisplayUserOnly Then Exit Sub

    If USE_AREA_ZUO Then

      ' The handheld node is added only in area mode, and is skipped for Pentagon-only setups
      ' unless XXX_ACM_LESER is set.
      If Not PentagonOnly OrElse XXX_ACM_LESER Then
        If OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION Then nodeIx = ICON_PDA_OEMBUTACM Else nodeIx = ICON_HANDHELD
        Dim nuNode As TreeNode = RootNode.Nodes.Add("tvlv-hheld", NodeDesc, nodeIx)
        nuNode.SelectedImageIndex = nodeIx
      End If

    End If

  End Sub

End Class

Friend Class IP_FCT

  ''' <summary>
  ''' Invalid input leaves the result at Integer's default of 0.
  ''' </summary>
  Public Function IpToLong(ByVal ip As String) As Integer

    If IsIpAddr(ip) Then
      IpToLong = valHexStrI(IpToString4Hex(ip))
    End If

  End Function

  Public Function LongToIP(ByVal lIP As Integer) As String
    Dim s As String, RS As String
    Dim i As Integer

    s = hex0(lIP, 8)
    RS = ""
    i = 1
    Do
      Dim b As Byte
      b = valHexStrB(Mid(s, i, 2))
      If i = 1 Then
        RS = CStr(b)
      Else
        RS = RS & "." & b
      End If

      ' Pairs start at characters 1, 3, 5 and 7, and the loop stops once i reaches 9.
      i += 2
    Loop Until i > 8

    LongToIP = RS

  End Function

  Public Function IpToString4Hex(ByVal ip As String) As String

    Dim s As Integer
    Dim e As Integer
    Const ZZ As Integer = 1

    ' A missing dot makes InStr return 0, which gives Mid a negative length and raises an error.
    ' The handler then returns "00000000".
    On Error GoTo L1

    s = ZZ
    e = InStr(s, ip, ".", CompareMethod.Text)
    IpToString4Hex = hex0(CInt(Val(Mid(ip, s, e - s))), 2)
    s = e + 1
    e = InStr(s, ip, ".", CompareMethod.Text)
    IpToString4Hex = IpToString4Hex & hex0(CInt(Val(Mid(ip, s, e - s))), 2)
    s = e + 1
    e = InStr(s, ip, ".", CompareMethod.Text)
    IpToString4Hex = IpToString4Hex & hex0(CInt(Val(Mid(ip, s, e - s))), 2)
    s = e + 1
    ' The last octet runs to the end of the string, since no dot follows it.
    IpToString4Hex = IpToString4Hex & hex0(CInt(Val(Mid(ip, s))), 2)
L0:
    Exit Function
L1:
    IpToString4Hex = New String("0"c, 8)
    Resume L0
  End Function

  Public Function IsIpAddr(ByVal ip As String) As Boolean

    If Len(ip) > 15 Then Exit Function

    Dim sa() As String, ix As Integer, s As String
    'aaa.bbb.ccc.ddd
    sa = Split(ip, ".", , CompareMethod.Text)
    ' Exactly four dot-separated parts are required.
    If UBound(sa) <> 3 Then Exit Function

    For ix = 0 To 3
      s = sa(ix)
      If (Len(s) = 0) Then GoTo L0
      If (Len(s) > 3) Then GoTo L0
      If (s Like "*[!0-9]*" OrElse Val(s) > 255) Then GoTo L0
    Next ix
    IsIpAddr = True
L0:

  End Function

  ''' <summary>
  ''' Resolves hostname through DNS and returns its IPIndex-th IPv4 address. IPv6 entries are
  ''' skipped when counting. The result is Nothing when the index is out of range or the lookup
  ''' fails.
  ''' </summary>
  Private Function RemoteHostIP(ByVal hostname As String,
                                ByVal IPIndex As Integer) As String

    ' .AddressList kann mehrfach sein
    Dim hosts As IPHostEntry = Nothing
    Dim hostAddress As IPAddress = Nothing

    On Error GoTo L1
    hosts = Dns.GetHostEntry(hostname) '  V ErrTxt is hw - instead of name of target !

    Dim ip As Integer
    Dim hostAddressIndex As Integer
    Dim hostAddressCount As Integer

    hostAddressIndex = -1
    ' UBound gives the last index, not the count, so a host with two addresses gives 1.
    hostAddressCount = UBound(hosts.AddressList)

    ' The range check uses all addresses, IPv6 included, so an index that passes may still find no
    ' IPv4 match.
    If (IPIndex < 0) Or (IPIndex > hostAddressCount) Then
    Else
      For ip = 0 To hostAddressCount

        hostAddress = hosts.AddressList(ip)

        ' hostAddressIndex starts at -1, so the first IPv4 address has index 0.
        If hostAddress.AddressFamily = Sockets.AddressFamily.InterNetwork Then
          hostAddressIndex += 1
        End If

        If hostAddressIndex = IPIndex Then
          RemoteHostIP = hostAddress.ToString()
          GoTo L0
        End If
      Next ip
    End If
L0:
    Exit Function

L1:
    ' On a resolver error the result stays Nothing.
    Dim errNum As Integer, errTxt As String

    errNum = Err.Number
    errTxt = Err.Description ' V                        ErrTxt is hw - instead of name of target !
    Resume L0

  End Function

  Public Function IsInvalidHostname(ByVal hostname As String) As Boolean
    Dim hstr As String
    Dim hlen As Integer
    Dim hix As Integer
    Dim hzei As String

    hstr = Trim(hostname)
    ' A blank name is invalid. Otherwise every character must be a letter, a digit, "-" or ".".
    If (hstr = "") Then
      IsInvalidHostname = True
    Else
      ' The untrimmed name is scanned, so surrounding spaces count as invalid characters.
      ' "my_host" is invalid because of the "_".
      hstr = UCase(hostname)
      hlen = Len(hstr)
      For hix = 1 To hlen
        hzei = Mid(hstr, hix, 1)
        If (hzei <> "-") And (hzei <> ".") Then
          If (hzei < "0") Or (hzei > "9") Then
            If (hzei < "A") Or (hzei > "Z") Then
              IsInvalidHostname = True
              GoTo L0
            End If
          End If
        End If
      Next hix
      IsInvalidHostname = False
    End If
L0:
  End Function

  Public Function IsIncompleteIpAddr(ByVal ip As String) As Boolean

    Dim sip As String

    sip = Trim(ip)
    If sip = "" Then
      IsIncompleteIpAddr = False
    ElseIf InStr(1, ip, ".", CompareMethod.Text) = 0 Then
      IsIncompleteIpAddr = False
    ElseIf Not IsNumeric(Replace(ip, ".", "", 1, -1, CompareMethod.Text)) Then
      IsIncompleteIpAddr = False
    Else
      IsIncompleteIpAddr = True
    End If

  End Function

  Public Function Get_RemoteIP(ByVal hostname As String , _
                               Optional ByVal IPIndex As Integer = 0) As String

    ' A literal IPv4 address is returned unchanged and IPIndex is ignored. Anything else goes to
    ' DNS and may come back as Nothing.
    If IsIpAddr(hostname) Then
      Get_RemoteIP = hostname
    Else
      Get_RemoteIP = RemoteHostIP(hostname, IPIndex)

    End If

  End Function

End Class

Friend Class LineCls

  Private Sub Show_Lines_lv(ByVal lv1 As cyvilor.ctrl_lv,
                            ByVal lv2 As cyvilor.ctrl_lv)
    ' lv1 already shows the lines.
    If (lv1.lKey = "tvlv-line") Then Exit Sub

    ' A search list only gets the short line list in lv1. Otherwise Get_Lines_lv12 fills both
    ' lists with all lines (-1).
    If (lv1.lKey = "tvlv_slist") Then

      If Not LINE1.Get_LinesShort_lvX(lv1) Then
        Exit Sub
      End If
      'no clear() and no seving of lv1.Items 
      'der Enumerator darf Items in SearchInLv1 aus lv1 entfernen

    Else
      If Not LINE1.Get_Lines_lv12(lv1, lv2, -1, False) Then
        Exit Sub
      End If
    End If
    ' immer setzen !
    lv1.lKey = "tvlv-line" ' always setzen!

  End Sub

  Public Sub ShowInLv(ByVal xNode As TreeNode,
                      ByVal lv1 As cyvilor.ctrl_lv,
                      ByVal lv2 As cyvilor.ctrl_lv)
    Dim s() As String
    Dim msg As String
    Dim SL As Integer

    s = Split(xNode.Name, "_", , CompareMethod.Text)
    SL = UBound(s)

    Select Case SL
      Case 0
        Show_Lines_lv(lv1, lv2)

      Case Else
        msg = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
        Err.Raise(10001, "LineCls.ShowInLv", msg)
    End Select

  End Sub

  Public Sub Class_Init(ByVal RootNode As TreeNode,
                        ByVal NodeDesc As String)

    If USER1.DisplayUserOnly Then Exit Sub

    ' The line node needs online lines and more than one line. In the MANDANTEN_VERSION build it
    ' also needs ShowMandant.
    If ELSLINE_ONLINE2 And LINE1.MultiLine Then
      If Not MANDANTEN_VERSION OrElse ShowMandant Then
        Dim nuNode As TreeNode = RootNode.Nodes.Add("tvlv-line", NodeDesc, ICON_LINE)
        nuNode.SelectedImageIndex = ICON_LINE   '20=gris / 33=line
      End If
    End If

  End Sub

End Class
