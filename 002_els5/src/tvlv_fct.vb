' Holds the key scheme shared by a tree view and its list views, along with helpers for both.
' Every tree or list key starts with one of the prefix constants below, and extra parts are joined
' with "_". The tvlv…Key functions turn list item keys such as "D-05-12" (parts joined with "-")
' into tree keys such as "tvlv-hheld_05_12", and tvlv_SplitX takes them apart again. Add_RootItems
' creates the module-wide category handlers once and re-initialises them under a root node.
' tvlv_ListX reads the selected tree node and sets the Is… flags that other code checks. The rest
' are search-dialog launchers, window placement and column helpers for the list views.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module TVLV_FCT
    Public Const tvlv_root As String = "tvlv-root"
    Public Const tvlv_zzone As String = "tvlv-zzone"
    ''' <summary>
    ''' Key prefixes are split on "_", so a prefix made only with "-" is part 0 of its key; for
    ''' "tvlv-area_0C_1", tvlv_SplitX gives "tvlv-area", "0C", "1".
    ''' </summary>
    Public Const tvlv_line As String = "tvlv-line" ' ->tvlv-Line_6 
    Public Const tvlv_hheld As String = "tvlv-hheld"
    Public Const tvlv_area As String = "tvlv-area" ' ->tvlv-area_0C_1 ODER  tvlv-area_0C_1d3e_0C_0021
    Public Const tvlv_geraet As String = "tvlv-geraet"
    Public Const tvlv_rfnm As String = "tvlv-rfnm" ' ->tvlv-rfnm_000001
    Public Const tvlv_rfnm_6D As String = "tvlv-rf6D" ' ->tvlv-rf6D_000001
    Public Const tvlv_gruppe As String = "tvlv-gruppe"
    Public Const tvlv_user As String = "tvlv-user"
    Public Const tvlv_ftagkl As String = "tvlv-ftagkl"
    Public Const tvlv_szeit As String = "tvlv-szeit"
    Public Const tvlv_trspndr As String = "tvlv-trspndr" ' geändert 20.07.06
    Public Const tvlv_seltrspndr As String = "tvlv-seltrspndr" ' geändert 20.07.06
    ''' <summary>
    ''' Unlike the prefixes above, these four contain "_". Split on "_", "tvlv-geraet_HX_04_12"
    ''' gives "tvlv-geraet", "HX", "04", "12", so their type part is at index 2, not 1.
    ''' </summary>
    Public Const tvlv_hheldX As String = "tvlv-geraet_HX"
    Public Const tvlv_modemX As String = "tvlv-geraet_MX"

    Public Const tvlv_offline As String = "tvlv-geraet_X0"
    Public Const tvlv_online As String = "tvlv-geraet_X1"

    Public Const tvlv_refresh As String = "tvlv_refresh" ' neu 4.9.2013
    Public Const tvlv_slist As String = "tvlv_slist" ' neu 4.9.2013
    Public Const tvlv_x As String = "_x" ' neu 4.9.2013

    ''' <summary>
    ''' One handler per tree category, shared by the whole module. Add_RootItems creates all of them
    ''' together, using clsZzone Is Nothing as the sign that none exist yet.
    ''' </summary>
    Public clsZzone As ZzoneCls
    Public clsLine As LineCls
    Public clsHheld As HheldCls
    Public clsArea As AreaCls
    Public clsGeraet As GeraetCls
    Public clsElsRfnm As ElsRfnmCls
    Public clsEniqRfnm As EniqRfnmCls
    Public clsGruppe As GruppeCls
    Public clsUser As UserCls
    Public clsFtag As FTagCls
    Public clsSzeit As SZeitCls
    Public clsTrspndr As TrspndrCls

    ''' <summary>
    ''' True only while a modal search dialog from Find_tv or Find_lv is open.
    ''' </summary>
    Public findF_Active As Boolean '3.7.2008

    ''' <summary>
    ''' View-state flags. tvlv_ListX resets all of them and then sets them from the selected tree
    ''' node's key.
    ''' </summary>
    Public IsHheldTv As Boolean
    Public IsHheldList As Boolean
    Public IsAreaTv As Boolean
    Public IsAreaList As Boolean
    Public IsAreaDeviceList As Boolean
    Public IsModemTv As Boolean
    Public IsModemList As Boolean
    Public IsModemDeviceList As Boolean
    Public IsOfflineDeviceList As Boolean
    Public IsOnlineDeviceList As Boolean

    ''' <summary>
    ''' When Visible is False, removes the node and the list item keyed tvlvKey. A tree node is
    ''' removed only if it has a parent, by its index in the parent's Nodes. A missing node or item
    ''' is skipped without error.
    ''' </summary>
    Public Sub Check_RootItem(ByVal tvlvKey As String, ByVal Visible As Boolean, ByVal tv1 As cyvilor.ctrl_tv, ByVal lv1 As cyvilor.ctrl_lv)
        If Visible = False Then

            Dim Nx As System.Windows.Forms.TreeNode
            Dim Nox As Integer

            Nx = tv1.FindNode(tvlvKey)
            If Nx IsNot Nothing Then
                Nox = Nx.Index
                If Nx.Parent IsNot Nothing Then
                    Nx.Parent.Nodes.RemoveAt(Nox)
                End If
            End If

            If lv1.ItemExists(tvlvKey) Then
                Nox = lv1.ListItems.Item(tvlvKey).Index
                lv1.ListItems.RemoveAt(Nox)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handlers are created only on the first call, or after Remove_RootClasses has cleared
    ''' clsZzone. Class_Init still runs on every call, so calling again re-attaches the same
    ''' handlers to a new root node.
    ''' </summary>
    Public Sub Add_RootItems(ByVal RootNode As System.Windows.Forms.TreeNode)
        Dim AreaText As String
        ' AreaText is passed to the device handler below; it is "?" when area assignment is
        ' switched off.
        If USE_AREA_ZUO Then
            AreaText = LG(1029) ' areal - zuordnung
        Else
            AreaText = "?"
        End If
        If clsZzone Is Nothing Then
            clsZzone = New ZzoneCls
            clsLine = New LineCls
            clsHheld = New HheldCls
            clsArea = New AreaCls
            clsGeraet = New GeraetCls
            clsElsRfnm = New ElsRfnmCls
            clsEniqRfnm = New EniqRfnmCls
            clsGruppe = New GruppeCls
            clsUser = New UserCls
            clsFtag = New FTagCls
            clsSzeit = New SZeitCls
            clsTrspndr = New TrspndrCls
        End If

        clsZzone.Class_Init(RootNode, LG(334))
        clsLine.Class_Init(RootNode, LG(1111))
        clsHheld.Class_Init(RootNode, LG(1056))
        clsArea.Class_Init(RootNode, LG(1042) & " (" & LG(67) & ")")

        ' The device handler takes its display strings through Language_Init, which has to run
        ' before its Class_Init.
        clsGeraet.Language_Init(LG(67), LG(1056), LG(811), LG(1021), LG(1025), LG(1023), _
        LG(1027), AreaText)
        clsGeraet.Class_Init(RootNode)

        clsElsRfnm.Class_Init(RootNode, "ELS ACM RF NetManager V7/V8")
        clsEniqRfnm.Class_Init(RootNode, "ENiQ ACM RF NetManager")

        clsGruppe.Class_Init(RootNode, LG(901))
        clsUser.Class_Init(RootNode, LG(425))
        clsFtag.Class_Init(RootNode, LG(335))
        clsSzeit.Class_Init(RootNode, LG(460))

        clsTrspndr.Class_Init(RootNode, LG(1008))

        RootNode.EnsureVisible()

    End Sub
    ''' <summary>
    ''' Clearing clsZzone is what makes the next Add_RootItems create fresh handler objects.
    ''' </summary>
    Public Sub Remove_RootClasses()
        clsZzone = Nothing
        clsArea = Nothing
        clsHheld = Nothing
        clsGeraet = Nothing
        clsElsRfnm = Nothing
        clsEniqRfnm = Nothing
        clsGruppe = Nothing
        clsUser = Nothing
        clsFtag = Nothing
        clsSzeit = Nothing
        clsTrspndr = Nothing
    End Sub

    ''' <summary>
    ''' fx is ByRef so the caller keeps the dialog between calls. On the first call (fx Nothing) the
    ''' dialog is created, placed, and FindNext is forced to False, so it is always shown first.
    ''' Later calls with FindNext True only repeat the search.
    ''' </summary>
    Public Sub Find_tv(ByVal f As Form, ByRef fx As findtvF, ByVal tvX As cyvilor.ctrl_tv, ByRef FindNext As Boolean)
        If fx Is Nothing Then
            fx = New findtvF
            fx.Set_TreeView(tvX)
            Dim pX As Object = tvX.Parent
            ' The on-screen position is worked out by adding the Left/Top of the tree view and of
            ' each container up to the form. For example, form Left 100, panel Left 10 and tree
            ' Left 5 give lx = 115. Late-bound pX.Left needs Option Strict Off.
            Dim lx As Integer = f.Left + tvX.Left
            Dim ty As Integer = f.Top + tvX.Top
            Do Until pX Is Nothing OrElse TypeOf (pX) Is Form
                lx = lx + pX.Left
                ty = ty + pX.Top
                pX = pX.Parent
            Loop
            ' Places the dialog 44 pixels below the bottom edge of the tree view.
            fx.Set_ParentData(lx, ty + tvX.Height + 44, f.Text)
            FindNext = False
        End If

        If FindNext = True Then
            ' With Tag "update", cmdSearchX runs the next search without showing the dialog again.
            fx.Tag = "update"
            fx.cmdSearchX()

        Else

            ' findF_Active stays True for the whole modal ShowDialog, and DoEvents lets pending
            ' messages run before it is cleared.
            findF_Active = True
            fx.Tag = "insert"
            fx.ShowDialog()
            DoEvents(False)
            findF_Active = False
        End If
    End Sub
    ''' <summary>
    ''' Works like Find_tv for a list view, including ByRef reuse of the dialog and the same
    ''' placement.
    ''' </summary>
    Public Sub Find_lv(ByVal f As Form, ByRef fx As findlvF, ByVal lvX As cyvilor.ctrl_lv, ByRef FindNext As Boolean)
        If fx Is Nothing Then

            fx = New findlvF
            fx.Set_ListView(lvX)
            Dim pX As Object = lvX.Parent
            Dim lx As Integer = f.Left + lvX.Left
            Dim ty As Integer = f.Top + lvX.Top
            Do Until pX Is Nothing OrElse TypeOf (pX) Is Form
                lx += pX.Left
                ty += pX.Top

                pX = pX.Parent
            Loop
            fx.Set_ParentData(lx, ty + lvX.Height + 44, f.Text)
            FindNext = False
        End If

        If FindNext = True Then
            fx.Tag = "update"
            fx.cmdSearchX()
        Else
            Dim xLoading As Boolean
            findF_Active = True
            ' Automatic back-colour setting is switched off while the dialog is open. It is
            ' switched back on afterwards only if this call turned it off, so a setting the caller
            ' made is kept.
            If Not lvX.DisableBackColorAutoSet Then
                lvX.DisableBackColorAutoSet = True
                xLoading = True
            End If

            fx.Tag = "insert"
            fx.ShowDialog()
            DoEvents(False)
            If xLoading Then
                lvX.DisableBackColorAutoSet = False
            End If
            findF_Active = False

        End If
        ' als Modal :  .showD 
        ' in diesem Fall von Hauptprogramm gesteuert: .show 
    End Sub

    ''' <summary>
    ''' Keeps the form on screen. A negative Left is clamped to 0; otherwise the form moves left in
    ''' steps of 20 until its right edge fits. Example: screen 1920, width 800, Left 1200 gives
    ''' 1180, 1160, 1140, 1120, and 1120+800=1920 fits.
    ''' </summary>
    Public Sub ValidateVisible(ByVal f As Form)
        Dim PositionH As Integer
        Dim PositionW As Integer
        PositionW = f.Width
        PositionH = f.Height
        Dim ScreenW As Integer
        Dim ScreenH As Integer
        ScreenW = ScreenWidth()
        ScreenH = ScreenHeight()

        If f.Left < 0 Then
            f.Left = 0
        Else
            Do Until f.Left + PositionW <= ScreenW
                f.Left = f.Left - 20
            Loop
        End If
        ' Top moves up in steps of 20 without a lower bound, so a form taller than the screen ends
        ' with a negative Top.
        Do Until f.Top + PositionH <= ScreenH
            f.Top = f.Top - 20
        Loop
    End Sub

    ''' <summary>
    ''' Returns the Index-th "_"-separated part of a key, or "" when Index is negative or past the
    ''' end. Example: ("tvlv-rfnm_000001", 1) gives "000001"; ("tvlv-rfnm_000001", 2) gives "".
    ''' </summary>
    Public Function tvlv_SplitX(ByVal tvlvKey As String, ByVal Index As Integer) As String
        Dim DInfo() As String

        DInfo = Split(tvlvKey, "_", , CompareMethod.Text)
        If UBound(DInfo) >= Index AndAlso Index >= 0 Then
            tvlv_SplitX = DInfo(Index)
        Else
            tvlv_SplitX = ""
        End If

    End Function
    ''' <summary>
    ''' Applies an OLE colour value to the matching item in both lists; either item may be Nothing.
    ''' </summary>
    Public Sub lv12_SetItemForeColor(ByVal xColor As Integer, ByVal ItmLv1 As System.Windows.Forms.ListViewItem, ByVal ItmLv2 As System.Windows.Forms.ListViewItem)
        If ItmLv1 IsNot Nothing Then
            ItmLv1.ForeColor = System.Drawing.ColorTranslator.FromOle(xColor)
        End If
        If ItmLv2 IsNot Nothing Then
            ItmLv2.ForeColor = System.Drawing.ColorTranslator.FromOle(xColor)
        End If
    End Sub
    ''' <summary>
    ''' Finds the column tagged xTag in each list and writes xText into that column of the item.
    ''' Returns the Index from the last GetColumnTagIndex call made, or 0 if neither item was given.
    ''' </summary>
    Public Function lv12_SetColumnText(ByVal xTag As String, ByVal xText As String, ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv1 As System.Windows.Forms.ListViewItem, ByVal ItmLv2 As System.Windows.Forms.ListViewItem) As Integer
        Dim Index As Integer
        If ItmLv1 IsNot Nothing Then
            If lv1.GetColumnTagIndex(xTag, Index) Then
                ' SubItems(0) is the item itself, so an item with only its text has Count 1. For a
                ' tag at column 3, three empty sub-items are added so that SubItems(3) exists.
                Do Until ItmLv1.SubItems.Count > Index
                    ItmLv1.SubItems.Add("")
                Loop
                ' Column 0 is the item's own text, not a sub-item.
                If Index = 0 Then
                    ItmLv1.Text = xText
                Else
                    ItmLv1.SubItems(Index).Text = xText
                End If
            End If
        End If
        If ItmLv2 IsNot Nothing Then
            If lv2.GetColumnTagIndex(xTag, Index) Then
                Do Until ItmLv2.SubItems.Count > Index
                    ItmLv2.SubItems.Add("")
                Loop
                If Index = 0 Then
                    ItmLv2.Text = xText
                Else
                    ItmLv2.SubItems(Index).Text = xText
                End If
            End If
        End If
        lv12_SetColumnText = Index
    End Function

    ''' <summary>
    ''' Same as tvlv_SplitX, but for list keys joined with "-". Example: ("D-05-12", 2) gives "12".
    ''' </summary>
    Public Function lv2_Split(ByVal lv2Key As String, ByVal Index As Integer) As String
        Dim DInfo() As String

        DInfo = Split(lv2Key, "-", , CompareMethod.Text)
        If UBound(DInfo) >= Index Then
            lv2_Split = DInfo(Index)
        Else
            lv2_Split = ""
        End If

    End Function
    ''' <summary>
    ''' Works out which kind of list the selected node shows. Only the first key part is checked, so
    ''' "tvlv-geraet_MX_…", "_X0…" and "_X1…" all arrive as tvlv_geraet and are then told apart by
    ''' prefix. A selected node is required when USE_AREA_ZUO is on.
    ''' </summary>
    Public Sub tvlv_ListX(ByVal tv1 As System.Windows.Forms.TreeView)

        IsHheldTv = False
        IsHheldList = False

        IsAreaTv = False
        IsAreaList = False
        IsAreaDeviceList = False

        IsModemTv = False
        IsModemList = False
        IsModemDeviceList = False

        IsOfflineDeviceList = False 'geraete
        IsOnlineDeviceList = False 'geraete

        If USE_AREA_ZUO Then

            Dim tvKey As String
            Dim text1 As String
            tvKey = tv1.SelectedNode.Name
            text1 = tvlv_SplitX(tvKey, 0)

            Select Case text1
                Case tvlv_hheld
                    IsHheldTv = True
                    IsHheldList = True
                Case tvlv_area
                    IsAreaTv = True
                    ' "tvlv-area" alone is the list of areas; a key with a second part, such as
                    ' "tvlv-area_0C_1", lists the devices of that area.
                    IsAreaDeviceList = (tvlv_SplitX(tvKey, 1) <> "")
                    IsAreaList = Not IsAreaDeviceList
                Case tvlv_geraet
                ' The empty tvlv_geraet case keeps device keys out of the Exit Sub below.
                Case Else
                    Exit Sub
            End Select
            If text1 = tvlv_geraet Then
                ' InStr = 1 means the key starts with the prefix. For modem keys the type part
                ' sits at index 2, so "tvlv-geraet_MX" alone is the modem list and a longer key is
                ' one modem's devices.
                IsModemTv = (InStr(1, tvKey, tvlv_modemX, CompareMethod.Text) = 1)
                If IsModemTv Then
                    IsModemDeviceList = (tvlv_SplitX(tvKey, 2) <> "")
                    IsModemList = Not IsModemDeviceList
                ElseIf InStr(1, tvKey, tvlv_offline, CompareMethod.Text) = 1 Then
                    IsOfflineDeviceList = True
                ElseIf InStr(1, tvKey, tvlv_online, CompareMethod.Text) = 1 Then
                    IsOnlineDeviceList = True
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' "Z-007" gives "tvlv-zzone_7", because Val drops leading zeros and a non-numeric number
    ''' becomes 0. Any other part count or first part beeps and returns "". The line, radio, group,
    ''' user and holiday-class key functions below follow the same pattern.
    ''' </summary>
    Public Function tvlvZzoneKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvZzoneKey = ""
        ElseIf ZKey(0) <> "Z" Then
            BeepZ()
            tvlvZzoneKey = ""
        Else
            tvlvZzoneKey = "tvlv-zzone" & "_" & Val(ZKey(1))
        End If
    End Function

    Public Function tvlvLineKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvLineKey = ""
        ElseIf ZKey(0) <> "LINE" Then
            BeepZ()
            tvlvLineKey = ""
        Else
            tvlvLineKey = "tvlv-line" & "_" & Val(ZKey(1))
        End If
    End Function
    ''' <summary>
    ''' "D-FF-3" gives "tvlv-area_FF_3" directly. For other device types the device's assignment is
    ''' looked up: an area assignment such as type 0C number 1 makes "D-05-12" into
    ''' "tvlv-area_0C_1_05_12". Otherwise, or when the third argument of Get_Device_Zuordnung comes
    ''' back True, the result is "".
    ''' </summary>
    Public Function tvlvAreaKey(ByVal xKey As String) As String
        Dim DInfo As CONSTS.ZuoDeviceType
        DInfo = New CONSTS.ZuoDeviceType
        DInfo.Initialize()
        Dim sInfo() As String
        Dim AreaExists As Boolean
        sInfo = Split(xKey, "-", , CompareMethod.Text)

        If UBound(sInfo) <> 2 Then
            BeepZ()
            tvlvAreaKey = ""
        ElseIf sInfo(0) <> "D" Then
            BeepZ()
            tvlvAreaKey = ""
        Else
            DInfo.IsArea = (sInfo(1) = "FF")
            If DInfo.IsArea Then
                tvlvAreaKey = "tvlv-area" & "_" & sInfo(1) & "_" & sInfo(2)
            Else
                Get_Device_Zuordnung(valI(sInfo(2), False), DInfo, AreaExists)
                If AreaExists Then
                    tvlvAreaKey = ""
                Else
                    If DInfo.IsArea And DInfo.DeviceNr > 0 Then
                        tvlvAreaKey = "tvlv-area" & "_" & DInfo.DeviceTyp.Value & "_" & CStr(DInfo.DeviceNr) & "_" & sInfo(1) & "_" & sInfo(2)
                    Else
                        tvlvAreaKey = ""
                    End If
                End If
            End If
        End If
    End Function
    Public Function tvlvRfnmKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvRfnmKey = ""
        ElseIf ZKey(0) <> "RF2D" Then
            BeepZ()
            tvlvRfnmKey = ""
        Else
            tvlvRfnmKey = "tvlv-rfnm" & "_" & Val(ZKey(1))
        End If
    End Function
    ''' <summary>
    ''' Accepts only "RF6D-n" and builds its key with the "tvlv-rfnm" prefix.
    ''' </summary>
    Public Function tvlvRfnm6DKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvRfnm6DKey = ""
        ElseIf ZKey(0) <> "RF6D" Then
            BeepZ()
            tvlvRfnm6DKey = ""
        Else
            tvlvRfnm6DKey = "tvlv-rfnm" & "_" & Val(ZKey(1))
        End If
    End Function

    Public Function tvlvGruppeKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvGruppeKey = ""
        ElseIf ZKey(0) <> "G" Then
            BeepZ()
            tvlvGruppeKey = ""
        Else
            tvlvGruppeKey = "tvlv-gruppe" & "_" & Val(ZKey(1))
        End If
    End Function
    ''' <summary>
    ''' Keeps both parts as text, so "D-05-12" gives "tvlv-hheld_05_12" with its leading zeros.
    ''' </summary>
    Public Function tvlvHheldKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 2 Then
            BeepZ()
            tvlvHheldKey = ""
        ElseIf ZKey(0) <> "D" Then
            BeepZ()
            tvlvHheldKey = ""
        Else
            tvlvHheldKey = "tvlv-hheld" & "_" & ZKey(1) & "_" & ZKey(2)
        End If
    End Function


    ''' <summary>
    ''' Maps a list item key to the tree key of the node that should hold it. DbError is set only on
    ''' the paths that query the database, so the caller should reset it before the call. An empty
    ''' result means the key could not be mapped.
    ''' </summary>
    Public Function tvlvDeviceKey(ByVal xKey As String, ByVal lv1Key As String, ByRef DbError As Boolean) As String
        Dim DInfo As CONSTS.ZuoDeviceType
        DInfo = New CONSTS.ZuoDeviceType
        DInfo.Initialize()
        Dim sInfo() As String
        Dim DX As String
        Dim DevID As Integer
        sInfo = Split(xKey, "-", , CompareMethod.Text)

        If UBound(sInfo) <> 2 Then
            ' Two-part radio keys ("RF2D-…", "RF6D-…") are passed on to their own functions; every
            ' other non-three-part key beeps.
            If sInfo.Length = 2 Then
                Select Case sInfo(0)
                    Case "RF2D"
                        tvlvDeviceKey = tvlvRfnmKey(xKey)
                        Exit Function
                    Case "RF6D"
                        tvlvDeviceKey = tvlvRfnm6DKey(xKey)
                        Exit Function
                End Select
            End If
            BeepZ()
            tvlvDeviceKey = ""
        ElseIf sInfo(0) <> "D" Then
            BeepZ()
            tvlvDeviceKey = ""
        Else
            ' DX keeps type and number as text, e.g. "_05_12", and is appended to every key built
            ' below.
            DX = "_" & sInfo(1) & "_" & sInfo(2)

            Select Case sInfo(1)
                ' These type codes go straight under the hand-held node; DEFAULT_ELS_VERSION
                ' chooses the HX-prefixed form.
                Case "04", "05", "06", "07", "08", "09", "0E", "24", "31", "33", "35", "3D", "63" 'hheld
                    If DEFAULT_ELS_VERSION Then
                        tvlvDeviceKey = tvlv_hheldX & DX
                    Else
                        tvlvDeviceKey = tvlv_hheld & DX
                    End If
                Case "0A", "0B" 'modem
                    tvlvDeviceKey = tvlv_modemX & DX
                Case "FF" 'area
                    tvlvDeviceKey = tvlv_area & DX
                Case Else
                    DevID = valI(sInfo(2), False)
                    ' Inside a group list the device stays under that group: lv1Key
                    ' "tvlv-gruppe_3" and "D-12-45" give "tvlv-gruppe_3_12_45".
                    If InStr(1, lv1Key, tvlv_gruppe, CompareMethod.Text) = 1 Then
                        tvlvDeviceKey = lv1Key & DX
                    ElseIf Not ((lv1Key = tvlv_offline) Or (lv1Key = tvlv_online)) Then
                        ' Outside the offline/online lists the device's assignment decides where
                        ' it goes. A DeviceNr above 0 nests it under its modem, area or hand-held
                        ' node, e.g. "tvlv-geraet_MX_0A_2_12_45".
                        Get_Device_Zuordnung(DevID, DInfo, DbError)
                        If DbError Then
                            tvlvDeviceKey = ""

                        ElseIf DInfo.DeviceNr > 0 Then 'lagerzentrale
                            If DInfo.IsModem Then
                                tvlvDeviceKey = "tvlv-geraet_MX" & "_" & DInfo.DeviceTyp.Value & "_" & CStr(DInfo.DeviceNr) & DX
                            ElseIf DInfo.IsArea Then
                                tvlvDeviceKey = "tvlv-area" & "_" & DInfo.DeviceTyp.Value & "_" & CStr(DInfo.DeviceNr) & DX
                            Else
                                tvlvDeviceKey = "tvlv-geraet_HX" & "_" & DInfo.DeviceTyp.Value & "_" & CStr(DInfo.DeviceNr) & DX
                            End If
                        Else
                            ' An unassigned device goes under the offline node when its status is
                            ' 0, and under the online node for any other status.
                            Dim dState As Integer = Get_Device_Status(DevID, DbError)
                            If DbError Then
                                tvlvDeviceKey = ""
                            ElseIf dState = 0 Then
                                tvlvDeviceKey = tvlv_offline & DX
                            Else
                                tvlvDeviceKey = tvlv_online & DX
                            End If
                        End If
                    Else
                        ' When already in the offline or online list, the assignment lookup is
                        ' skipped and only the status is used.
                        Dim dState As Integer = Get_Device_Status(DevID, DbError)
                        If DbError Then
                            tvlvDeviceKey = ""
                        ElseIf dState = 0 Then
                            tvlvDeviceKey = tvlv_offline & DX
                        Else
                            tvlvDeviceKey = tvlv_online & DX
                        End If
                    End If
            End Select

        End If
    End Function

    Public Function tvlvUserKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvUserKey = ""
        ElseIf ZKey(0) <> "U" Then
            BeepZ()
            tvlvUserKey = ""
        Else
            tvlvUserKey = "tvlv-user" & "_" & Val(ZKey(1))
        End If
    End Function

    Public Function tvlvFTagKlKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvFTagKlKey = ""
        ElseIf ZKey(0) <> "FTKL" Then
            BeepZ()
            tvlvFTagKlKey = ""
        Else
            tvlvFTagKlKey = "tvlv-ftagkl" & "_" & Val(ZKey(1))
        End If
    End Function

    ''' <summary>
    ''' "FTAG-5" reads the calendar number of holiday 5 from the database; calendar 2 gives
    ''' "tvlv-ftagkl_2_5". The key is built even when DbError comes back True, so callers must check
    ''' the flag.
    ''' </summary>
    Public Function tvlvFtagKey(ByVal xKey As String, ByRef DbError As Boolean) As String
        Dim ZKey() As String
        Dim FtyNr As Integer
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvFtagKey = ""

        ElseIf ZKey(0) <> "FTAG" Then
            BeepZ()
            tvlvFtagKey = ""
        Else
            Dim FtyNr7 As Integer = valI(ZKey(1), False)
            Dim Fld As String
            Dim Cond As String
            Fld = "FTagKalenderNr"
            Cond = "where FeiertagsNr=" & FtyNr7
            FtyNr = valI(Get_Field("quadalin.Feiertage", Fld, Cond, DbError, False), False)
            tvlvFtagKey = "tvlv-ftagkl" & "_" & FtyNr & "_" & FtyNr7

        End If
    End Function

    ''' <summary>
    ''' Any two-part "S-…" key maps to the single node "tvlv-szeit_1". Three-part "S-…" keys go to
    ''' tvlvStammKey instead.
    ''' </summary>
    Public Function tvlvSzeitKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvSzeitKey = ""
        ElseIf ZKey(0) <> "S" Then
            BeepZ()
            tvlvSzeitKey = ""
        Else
            tvlvSzeitKey = "tvlv-szeit" & "_1"
        End If
    End Function

    ''' <summary>
    ''' The middle part of "S-x-7" is replaced by the type that Get_StammTyp returns for 7, giving
    ''' "tvlv-trspndr_&lt;type&gt;_7", or "" on a database error.
    ''' </summary>
    Public Function tvlvStammKey(ByVal xKey As String, ByRef DbError As Boolean) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 2 Then
            BeepZ()
            tvlvStammKey = ""
        ElseIf ZKey(0) <> "S" Then
            BeepZ()
            tvlvStammKey = ""
        Else
            ZKey(1) = Get_StammTyp(valI(ZKey(2), False), DbError)
            If DbError Then
                tvlvStammKey = ""
            Else
                tvlvStammKey = "tvlv-trspndr" & "_" & ZKey(1) & "_" & ZKey(2)
            End If
        End If
    End Function
    ''' <summary>
    ''' The type part is not run through Val, so "STYP-03" gives "tvlv-trspndr_03".
    ''' </summary>
    Public Function tvlvTransponderKey(ByVal xKey As String) As String
        Dim ZKey() As String
        ZKey = Split(xKey, "-", , CompareMethod.Text)
        If UBound(ZKey) <> 1 Then
            BeepZ()
            tvlvTransponderKey = ""
        ElseIf ZKey(0) <> "STYP" Then
            BeepZ()
            tvlvTransponderKey = ""
        Else
            tvlvTransponderKey = "tvlv-trspndr" & "_" & ZKey(1)
        End If
    End Function
    ''' <summary>
    ''' Finds the device type, and for moves that remove an existing assignment the device number,
    ''' from a source tree key. SIndex stays 0 when no prefix matches, so all outputs stay empty.
    ''' InStr &gt; 0 matches a prefix anywhere in the key, and the HX and MX checks come first.
    ''' </summary>
    Public Sub Check_DeviceSourceTyp(ByVal tvlvKey As String, ByVal ZuoDestIsOffline As Boolean, ByRef SourceTyp As String, ByRef SourceDeviceNr As String, ByRef DelDevZuo As Boolean)
        SourceTyp = ""
        SourceDeviceNr = ""
        DelDevZuo = False
        Dim SIndex As Integer
        If InStr(1, tvlvKey, tvlv_hheldX, CompareMethod.Text) > 0 Then
            ' HX and MX keys carry their type at index 2, since the prefix itself contains "_".
            SIndex = 2
            DelDevZuo = True
        ElseIf InStr(1, tvlvKey, tvlv_modemX, CompareMethod.Text) > 0 Then
            SIndex = 2
            DelDevZuo = True
        ElseIf InStr(1, tvlvKey, tvlv_area, CompareMethod.Text) > 0 Then
            SIndex = 1
            ' For area sources, whether the assignment is removed depends on the destination being
            ' offline, and ELSLINE_ONLINE2 reverses that rule.
            If ELSLINE_ONLINE2 Then
                DelDevZuo = Not ZuoDestIsOffline
            Else 'ELSLINE_ONLINE1
                DelDevZuo = ZuoDestIsOffline
            End If

        ElseIf InStr(1, tvlvKey, tvlv_offline, CompareMethod.Text) > 0 Then
            SIndex = 1
        ElseIf InStr(1, tvlvKey, tvlv_online, CompareMethod.Text) > 0 Then
            SIndex = 1
        ElseIf InStr(1, tvlvKey, tvlv_trspndr, CompareMethod.Text) > 0 Then
            SIndex = 1
        End If
        ' Any non-zero SIndex counts as True here.
        If SIndex Then
            SourceTyp = tvlv_SplitX(tvlvKey, SIndex)
            If DelDevZuo Then
                SourceDeviceNr = tvlv_SplitX(tvlvKey, SIndex + 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives lvX the same columns as lvCol. Columns are rebuilt only when the count, any header
    ''' text or any column tag differs. Otherwise lvX is cleared with False and its columns are left
    ''' in place.
    ''' </summary>
    Public Sub CopyColumnHeaders(ByVal lvCol As cyvilor.ctrl_lv, ByRef lvX As cyvilor.ctrl_lv)
        Dim Index As Integer
        Dim IsEqual As Boolean = (lvCol.ColumnHeaders.Count = lvX.ColumnHeaders.Count)

        If IsEqual Then
            For Index = 0 To lvCol.ColumnHeaders.Count - 1
                If lvCol.ColumnHeaders(Index).Text <> lvX.ColumnHeaders(Index).Text Then
                    IsEqual = False
                    Exit For
                End If
                If lvCol.GetColumnTag(Index) <> lvX.GetColumnTag(Index) Then
                    IsEqual = False
                    Exit For
                End If
            Next
        End If
        If IsEqual = False Then
            lvX.Clear(True)
            For Index = 0 To lvCol.ColumnHeaders.Count - 1
                ' SetColumnTag follows each Add, so tags are set in the same order as the headers.
                lvX.ColumnHeaders.Add(lvCol.ColumnHeaders(Index).Text, lvCol.ColumnHeaders(Index).Width, _
                lvCol.ColumnHeaders(Index).TextAlign)
                lvX.SetColumnTag(lvCol.GetColumnTag(Index))
            Next
        Else
            lvX.Clear(False)
        End If
        lvX.Refresh()

    End Sub
    ''' <summary>
    ''' Scrolls the Details view so that item Index sits near the middle. PageNr is half of
    ''' lvX.PageCount, and one less is used above Index when that count is even. Example: PageCount
    ''' 10 and Index 20 make items 16 and 25 visible; PageCount 9 makes items 16 and 24 visible.
    ''' </summary>
    Public Sub CenterListItemIndex(ByVal lvX As cyvilor.ctrl_lv, ByVal Index As Integer, Optional ByVal SetSelected As Boolean = False)

        On Error GoTo M999
        Dim PageNr As Integer
        Dim PageCount As Integer
        Dim Cntr As Integer
        Dim Flg As Integer
        If lvX.View <> Windows.Forms.View.Details Then
            Exit Sub
        End If
        PageCount = lvX.Count
        Cntr = lvX.PageCount
        PageNr = Cntr \ 2

        If Cntr Mod 2 = 0 Then
            Flg = 1
        Else
            Flg = 0
        End If

        ' Both targets are clamped to 0 and Count-1, so items near either end still work.
        lvX.Items(MaxI(Index - (PageNr - Flg), 0)).EnsureVisible()
        lvX.Items(MinI(Index + PageNr, PageCount - 1)).EnsureVisible()

        If SetSelected Then
            lvX.ListItems(Index).Selected = True
            lvX.ListItems(Index).Focused = True
        End If
M998:
        Exit Sub

' Any runtime error, such as an Index outside the list, jumps here and leaves the sub without a
' message.
M999:
        Resume M998
    End Sub

End Module
