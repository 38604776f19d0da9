' Handles a drop onto a node of tv1, where each dropped file-list string and each target node name
' is an underscore-separated code. The handler first refuses empty drops and ShowMandant mode. It
' then checks update rights and, in the client edition, the client of every dropped item. Next it
' branches on the target node name: items from a tvlv-trspndr source start a connect action, and
' all others reassign devices, groups or status through helper functions. Failed checks jump to
' labelled message blocks at the end, and every path leaves through ErrHdl so the saved mouse
' pointer is restored.
Option Strict Off
Option Explicit On
Partial Friend Class els5F
    Inherits System.Windows.Forms.Form

#Region "Contacts-drag & -drop"
    Private Sub tv1_xDragDrop(ByVal xNode As System.Windows.Forms.TreeNode, _
                              ByVal xData As System.Windows.Forms.DataObject, _
                              ByRef Effect As System.Windows.Forms.DragDropEffects) _
                              Handles tv1.xDragDrop
        ' Any runtime error beeps and resumes at ErrHdl, so the mouse pointer is still restored
        ' and Effect stays unchanged.
        On Error GoTo ErrTrap

        Dim xNode_ok As Boolean : Dim xConnect_ok As Boolean : Dim db2 As Boolean
        Dim Sender_Art As String : Dim j As Integer
        Dim xStammNr As Integer : Dim Selectstr As String : Dim Alt_Pointer As Integer
        Dim work() As String : Dim Stamm_Text As String
        Dim LgNr As String : Dim FctNr As String : Dim ErrLevel As Integer
        Dim HandheldNr As Integer : Dim DeviceNr As Integer
        Dim xItems As System.Collections.Specialized.StringCollection : Dim Item1 As String
        Dim Item_count As Integer : Dim Msg As String
        Dim xSource_Typ As String : Dim xVersion_Stand As String : Dim ErrOutput As Boolean
        Dim DeviceTyp As String : Dim xLevel As Integer
        Dim StammNr_S As String : Dim HandheldNr_S As String : Dim xMandantNr As Integer
        Dim xMandantDevice As Boolean

        ' Alt_Pointer holds the pointer from before the drop; ErrHdl puts it back after it is
        ' changed below.
        Alt_Pointer = MousePointer : xSource_Typ = ""
        xVersion_Stand = "" : ErrOutput = False

        ' Only drops carrying a file-drop list are handled; its strings are parsed as
        ' underscore-separated item codes below.
        If Not xData.ContainsFileDropList() Then
            BeepZ() : Exit Sub
        End If

        xItems = xData.GetFileDropList() : Item_count = xItems.Count

        If Item_count < 1 Then
            BeepZ() : Exit Sub
        End If

        ' The first item alone decides the source kind, the access right and the field count used
        ' for the whole drop.
        Item1 = xItems(0)

        If ShowMandant Then
            Msg = LG(1102) & vbCrLf
            Msg = Msg & LG(1103)
            MsgBox1(Msg, MsgBoxStyle.Information, "") : Exit Sub
        End If

        ' A first field of tvlv-trspndr switches the handler to connect mode; any other source is
        ' treated as a reassignment.
        xConnect_ok = tvlv_SplitX(Item1, 0) = "tvlv-trspndr"

        If xConnect_ok Then
            ' For Item1 "tvlv-trspndr_3_Name_42", field 1 gives xLevel 3, so the right checked is
            ' ZGR_STAMMTYP_0 + 3.
            xLevel = valI(tvlv_SplitX(Item1, 1), False)
            If Not Check_Access(ZGR_STAMMTYP_0 + xLevel, ACCESS_UPDATE) Then Exit Sub
        Else
            If Not Check_Access(ZGR_GERAETE, ACCESS_UPDATE) Then Exit Sub
        End If

        '== tvlv-Item splitten

        Dim xUpb As Integer = UBound(Split(Item1, "_", -1, CompareMethod.Text))
        ' xUpb is the last field index of the first item, e.g. 3 for four fields. It is reused for
        ' every item, so the type code at xUpb - 1 and the number at xUpb expect all dropped items
        ' to have the same field count.
        MousePointer = 11

        If MANDANTEN_VERSION Then
            ' Every dropped item is checked before anything changes. Its number is the last field
            ' and the text before it is shown in the message, e.g. "tvlv-trspndr_3_Name_42" gives
            ' j 3, number 42, text Name.
            For ErrLevel = 1 To Item_count
                work = Split(xItems.Item(ErrLevel - 1), "_", -1, CompareMethod.Text)

                If xConnect_ok Then
                    j = UBound(work) : xStammNr = valI(work(j), False)
                    xMandantNr = Get_Stamm_Mandant(xStammNr, xMandantDevice)
                    ' A set xMandantDevice aborts silently; a client number of 0 jumps to the
                    ' message block for the stamm entry.
                    If xMandantDevice Then GoTo ErrHdl
                    If xMandantNr = 0 Then
                        Stamm_Text = work(j - 1) : StammNr_S = xStammNr
                        GoTo MandantErrInfo
                    End If
                Else
                    j = UBound(work) : DeviceNr = valI(work(j), False)
                    xMandantNr = Get_Device_Mandant(DeviceNr, xMandantDevice)
                    If xMandantDevice Then GoTo ErrHdl
                    If xMandantNr = 0 Then
                        Stamm_Text = work(j - 1) : HandheldNr_S = DeviceNr
                        GoTo MandantErrInfo1
                    End If
                End If
            Next ErrLevel
        End If

        '== Ziele je Sender (device) ===========================================

        If InStr(1, xNode.Name, "tvlv-geraet_HX", CompareMethod.Text) = 1 Then
            ' For "tvlv-geraet_HX_06_123", LgNr is "06" and FctNr is "123". LgNr selects which
            ' type codes may be dropped, and FctNr feeds the IsPda checks.
            LgNr = tvlv_SplitX(xNode.Name, 2) : FctNr = tvlv_SplitX(xNode.Name, 3)
            If LgNr = "06" Or LgNr = "07" Then
                For ErrLevel = 1 To Item_count
                    Sender_Art = tvlv_SplitX(xItems(ErrLevel - 1), xUpb - 1)
                    ' The first failing item shows the message and nothing is changed for any
                    ' item.
                    If Sender_Art <> "14" Then GoTo IcoErrInfo
                Next ErrLevel

            ElseIf LgNr = "04" Or LgNr = "05" Then
                For ErrLevel = 1 To Item_count
                    Sender_Art = tvlv_SplitX(xItems(ErrLevel - 1), xUpb - 1)
                    If Not (Sender_Art = "11" Or Sender_Art = "12" Or Sender_Art = "13") Then
                        GoTo IcoErrInfo
                    End If
                Next ErrLevel

            ElseIf LgNr = "08" Or LgNr = "09" Then
                For ErrLevel = 1 To Item_count
                    Sender_Art = tvlv_SplitX(xItems(ErrLevel - 1), xUpb - 1)
                    ' Code 15 passes for any FctNr and unlisted codes are rejected. Codes 11 to 13
                    ' need IsPdaV21 true and IsPdaV40 false, and the rest need their listed IsPda
                    ' check.
                    Select Case Sender_Art
                        Case "15"
                        Case "16"
                            If IsPdaV40(FctNr) Then GoTo IcoErrInfo
                        Case "11", "12", "13"
                            If IsPdaV40(FctNr) Then GoTo IcoErrInfo
                            If Not IsPdaV21(FctNr) Then GoTo IcoErrInfo

                        Case "21", "22"
                            If Not IsPdaV41(FctNr) Then GoTo IcoErrInfo

                        Case "26", "48", "28", "29"
                            If Not IsPdaV54(FctNr) Then GoTo IcoErrInfo

                        Case "32"
                            If Not IsPdaV21(FctNr) Then GoTo IcoErrInfo
                        Case "34"
                            If Not IsPdaV22(FctNr) Then GoTo IcoErrInfo
                        Case "36"
                            If Not IsPdaV32(FctNr) Then GoTo IcoErrInfo

                        Case "40", "41", "49", "4B", "4D", "4F"
                            If Not IsPdaV30(FctNr) Then GoTo IcoErrInfo

                        Case "42"
                            If Not IsPdaV53(FctNr) Then GoTo IcoErrInfo
                        Case "47"
                            If Not IsPdaV53(FctNr) Then GoTo IcoErrInfo
                        Case Else : GoTo IcoErrInfo
                    End Select
                Next ErrLevel

            Else
                ' An unknown LgNr on an HX node beeps and aborts without changes.
                BeepZ() : GoTo ErrHdl
            End If

            ' Connect mode builds a subquery of all DeviceNr assigned to the target's HandheldNr
            ' and passes it to Execute_Accessdev. xNode_ok stays False, so lv2 is untouched and no
            ' Copy effect is reported.
            If xConnect_ok Then
                '== ConnectTrspndr für ausgewählten Sender
                HandheldNr = valI(FctNr, False) : Selectstr = "select DeviceNr from quadalin.Device_Zuordnung"
                Selectstr = Selectstr & " where HandheldNr=" & HandheldNr
                Execute_Accessdev(using1S("DeviceNr in (#)", Selectstr))
            Else
                ' The last argument is True for single-device targets and False for area targets.
                xNode_ok = Device_Zuordnung_Aendern(xData, LgNr, FctNr, True)
            End If

            '== Ziele je Sender (transponder) ==================================

        ElseIf InStr(1, xNode.Name, "tvlv-geraet_MX", CompareMethod.Text) = 1 Then
            LgNr = tvlv_SplitX(xNode.Name, 2) : FctNr = tvlv_SplitX(xNode.Name, 3)

            If xConnect_ok Then
                '== ConnectTrspndr für ausgewählten Sender
                HandheldNr = valI(FctNr, False) : Selectstr = "select DeviceNr from quadalin.Device_Zuordnung"
                Selectstr = Selectstr & " where HandheldNr=" & HandheldNr
                Execute_Accessdev(using1S("DeviceNr in (#)", Selectstr))
            Else
                If MANDANTEN_VERSION Then
                    ' The target device's own client is checked in addition to the dropped items'
                    ' clients.
                    xMandantNr = Get_Device_Mandant(valI(FctNr, False), xMandantDevice)
                    If xMandantDevice Then GoTo ErrHdl
                    If xMandantNr = 0 Then
                        Stamm_Text = LgNr : HandheldNr_S = FctNr
                        GoTo MandantErrInfo1
                    End If
                End If

                ' Here the listed codes are rejected and every other code passes, unlike the
                ' whitelist used for HX nodes.
                For ErrLevel = 1 To Item_count
                    Sender_Art = tvlv_SplitX(xItems(ErrLevel - 1), xUpb - 1)
                    Select Case Sender_Art
                        Case "21", "22", "36", "3C", "3E", "3F" : GoTo IcoErrInfo
                        Case "40", "41", "42", "47", "49", "4B", "4D", "4F" : GoTo IcoErrInfo
                        Case "26", "2D", "2E", "2F", "48" : GoTo IcoErrInfo
                        Case "50", "53", "58", "5C", "62", "6D", "71" : GoTo IcoErrInfo
                        Case "28", "29" : GoTo IcoErrInfo
                    End Select
                Next ErrLevel

                xNode_ok = Device_Zuordnung_Aendern(xData, LgNr, FctNr, True)
                ' The moved items are removed from lv2 only outside DEFAULT_ELS_VERSION.
                If xNode_ok Then If Not DEFAULT_ELS_VERSION Then db2 = True
            End If

        ElseIf InStr(1, xNode.Name, "tvlv-area", CompareMethod.Text) = 1 Then '== Device-Bereiche

            LgNr = tvlv_SplitX(xNode.Name, 1)
            FctNr = tvlv_SplitX(xNode.Name, 2)

            If xConnect_ok Then
                '== ConnectTrspndr für alle Sender im ausgewählten Bereich
                HandheldNr = valI(FctNr, False) : Selectstr = "select DeviceNr from quadalin.Device_Zuordnung"
                Selectstr = Selectstr & " where HandheldNr=" & HandheldNr
                Execute_Accessdev(using1S("DeviceNr in (#)", Selectstr))
            Else
                If MANDANTEN_VERSION Then
                    xMandantNr = Get_Device_Mandant(valI(FctNr, False), xMandantDevice)
                    If xMandantDevice Then GoTo ErrHdl
                    If xMandantNr = 0 Then
                        Stamm_Text = LgNr : HandheldNr_S = FctNr
                        GoTo MandantErrInfo1
                    End If
                End If

                ' xSource_Typ is filled from the first item and must be known before the refresh
                ' decision below.
                Call Check_DeviceSourceTyp(Item1, False, xSource_Typ, xVersion_Stand, ErrOutput)
                xNode_ok = Device_Zuordnung_Aendern(xData, LgNr, FctNr, False)

                If xNode_ok Then
                    ' With ELSLINE_ONLINE2, items from X0 refresh lv1's area list instead of
                    ' pruning lv2; without it, the same happens for X1. xNode_ok is cleared so no
                    ' Copy effect follows, and a failed refresh ends at ErrHdl.
                    If ELSLINE_ONLINE2 Then
                        If xSource_Typ = "X0" Then '== Special: aus X0-Stamm
                            xNode_ok = False
                            If RefreshArea_lv1(lv1) Then GoTo LV2_EXIT Else GoTo ErrHdl
                        Else
                            db2 = True
                        End If
                    Else
                        If xSource_Typ = "X1" Then '== Special: aus X1-Stamm
                            xNode_ok = False
                            If RefreshArea_lv1(lv1) Then GoTo LV2_EXIT Else GoTo ErrHdl
                        Else
                            db2 = True
                        End If
                    End If
                End If
            End If

        ElseIf InStr(1, xNode.Name, "tvlv-gruppe", CompareMethod.Text) = 1 Then '== Device-Gruppen

            LgNr = tvlv_SplitX(xNode.Name, 1)
            If xConnect_ok Then
                '== ConnectTrspndr für Sender in der ausgewählten Gruppe
                Execute_Groupdev(LgNr)
            Else
                ' CInt raises an error on a non-numeric LgNr, which ErrTrap turns into a beep.
                xNode_ok = Gruppe_Zuordnung_Aendern(xData, CInt(LgNr))

                ' A successful group change still reports no Copy effect, and db2 stays False, so
                ' lv2 is not pruned.
                If xNode_ok Then xNode_ok = False

            End If

        ElseIf InStr(1, xNode.Name, "tvlv-trspndr", CompareMethod.Text) = 1 Then '== Trspndr-Typ
            LgNr = tvlv_SplitX(xNode.Name, 1)
            If xConnect_ok Then
                '== ConnectTrspndr für alle Trspndr des ausgewählten Typs
                Call STAMM1.Handle_Stamms(lv1, lv2, 2, STAMM1.xUsedStammTypNr, True)
                xNode_ok = STAMM1.Handle_Stamms(lv1, lv2, 4, valI(LgNr, False), True)
                db2 = xNode_ok
                GoTo LV2_EXIT
            Else
                BeepZ() : GoTo ErrHdl
            End If

        ElseIf xNode.Name = "tvlv-geraet_X0" Then '== X0-Devices (online)
            If xConnect_ok Then
                ' The True argument selects the X0 variant of the DeviceNr selection; the X1
                ' branch passes False.
                Selectstr = SelectDevicesFromLvX(True)
                Execute_Accessdev(using1S("DeviceNr in (#)", Selectstr))
            Else
                Call Check_DeviceSourceTyp(Item1, True, xSource_Typ, xVersion_Stand, ErrOutput)
                ' ErrOutput may be changed by the call, and its value afterwards decides between a
                ' full lv2 reload and removing the selected items.
                xNode_ok = Device_Status_Aendern(lv2, xData, "0", xSource_Typ, xVersion_Stand, ErrOutput, ErrOutput)
                If xNode_ok Then
                    ' For source type FF without error output, lv2 is reloaded, and xNode_ok is
                    ' cleared so nothing is removed and no Copy effect is set.
                    If xSource_Typ = "FF" And Not ErrOutput Then
                        xNode_ok = False : Refresh_Device_All_lv2(lv2)
                    Else
                        If Not DEFAULT_ELS_VERSION Then db2 = True
                    End If
                End If
            End If

        ElseIf xNode.Name = "tvlv-geraet_X1" Then '== X1-Devices (online)
            If xConnect_ok Then
                Selectstr = SelectDevicesFromLvX(False)
                Execute_Accessdev(using1S("DeviceNr in (#)", Selectstr))
            Else
                If ELSLINE_ONLINE2 Then
                    For ErrLevel = 1 To Item_count
                        xSource_Typ = tvlv_SplitX(xItems(ErrLevel - 1), xUpb - 1)

                        ' For code 42 the actual device type is read with Get_DeviceOtherData; a
                        ' failed read aborts silently.
                        If xSource_Typ = "42" Then
                            DeviceTyp = ""
                            DeviceNr = valI(tvlv_SplitX(xItems(ErrLevel - 1), xUpb), False)
                            If Not Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DeviceTyp, "") Then GoTo ErrHdl
                        Else
                            DeviceTyp = xSource_Typ
                        End If

                        ' Types in the first case are always rejected, and the second case needs
                        ' AES_NetManager_PRO_OK. Others are rejected only when AES_NetManager_OK
                        ' fails and also sets xOuput_nAuth, so a failure without that flag lets
                        ' the item through.
                        Select Case DeviceTyp
                            Case "21", "40", "41", "49", "4D" : GoTo IcoErrInfo

                            Case "22", "47", "4B", "4F"
                                If ELSLINE_ONLINE2 Then
                                    DeviceNr = valI(tvlv_SplitX(xItems(ErrLevel - 1), xUpb), False)
                                    xNode_ok = AES_NetManager_PRO_OK(DeviceNr, xMandantDevice)

                                    If xMandantDevice Then GoTo ErrHdl
                                    If Not xNode_ok Then GoTo IcoErrInfo
                                End If

                            Case Else
                                If ELSLINE_ONLINE2 Then
                                    Dim xOuput_nAuth As Boolean = False
                                    DeviceNr = valI(tvlv_SplitX(xItems(ErrLevel - 1), xUpb), False)
                                    xNode_ok = AES_NetManager_OK(DeviceNr, xOuput_nAuth, xMandantDevice)

                                    If xMandantDevice Then GoTo ErrHdl
                                    If Not xNode_ok Then If xOuput_nAuth Then GoTo IcoErrInfo
                                End If
                        End Select
                    Next ErrLevel
                End If

                ' This mirrors the X0 branch with status "1", but the source type is read with
                ' False as the second argument.
                Call Check_DeviceSourceTyp(Item1, False, xSource_Typ, xVersion_Stand, ErrOutput)
                xNode_ok = Device_Status_Aendern(lv2, xData, "1", xSource_Typ, xVersion_Stand, ErrOutput, ErrOutput)
                If xNode_ok Then
                    If xSource_Typ = "FF" And Not ErrOutput Then
                        xNode_ok = False : Refresh_Device_All_lv2(lv2)
                    Else
                        If Not DEFAULT_ELS_VERSION Then db2 = True
                    End If
                End If
            End If

        Else
            ' A target matching none of the names beeps and leaves everything unchanged.
            BeepZ() : GoTo ErrHdl
        End If

LV2_EXIT:
        ' After a successful move, the selected lv2 items are removed and lv2's title is
        ' refreshed.
        If db2 Then
            lv2.RemoveSelectedItems()
            lv2_RefreshTitle()
        End If

        ' Effect becomes Copy only while xNode_ok is still True; branches that reload lists
        ' themselves clear it first.
        If xNode_ok Then Effect = DragDropEffects.Copy

' Normal flow falls through into this label, and every message block and ErrTrap also ends here,
' so the pointer is always restored.
ErrHdl:
        MousePointer = Alt_Pointer : Exit Sub

IcoErrInfo:
        ' The message blocks below are reached only by GoTo and always return through ErrHdl.
        Msg = Format2(LG(1105), LG(401)) : MsgBox1(Msg, MsgBoxStyle.Exclamation, "") : GoTo ErrHdl
MandantErrInfo:
        Msg = LG(1105)
        ' Stamm_Text and StammNr_S come from the client check that jumped here.
        MandantStammErrInfo(Stamm_Text, StammNr_S, Msg, xMandantDevice) : GoTo ErrHdl
MandantErrInfo1:
        Msg = LG(1105)
        MandantDeviceErrInfo(Stamm_Text, HandheldNr_S, Msg, xMandantDevice) : GoTo ErrHdl
ErrTrap:
        ' Resume clears the error state and continues at ErrHdl, so no error propagates out of the
        ' handler.
        BeepZ()
        Resume ErrHdl
    End Sub
#End Region

End Class
