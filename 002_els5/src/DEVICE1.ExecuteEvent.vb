' Lets the user pick devices for an event and passes the chosen device numbers to Execute_EventX.
' Active devices are read from the VDevices view into a 1-based string grid, and each row becomes
' an item in the shared selectF list. The dialog's selection is then checked against rules about
' which device types may be combined. On a rule break, a message is shown and control jumps back
' to nextCheck, which shows the dialog again with the selection unchanged. Execute_CarddevX
' separately shows carddevF for one device while a quadalin connection is held.
Imports VB = Microsoft.VisualBasic
Imports els5.ELS5_FCT
Imports els5.DATABASE
Imports System.Math
Partial Module DEVICE1

    Public Sub Execute_Event()
        Dim i As Integer, iM As Integer, DeviceTypX As Integer, Cancel As Boolean, NoData As Boolean
        Dim XA As String, DBase As String, XFields As String, XWhere As String, XSort As String
        Dim MyData(,) As String, DeviceNrX As String, DeviceTypX2 As String

        ' The device count sizes the grid; the loop below reads rows 1 to iM, so row 0 is never
        ' filled.
        Dim DeviceCount As Integer = Get_Count("quadalin.Devices", "", 1, NoData)
        If NoData Then Exit Sub

        ' Columns 1 to 6 follow the XFields order, so column 1 is DeviceNr, 2 DeviceTyp, 3
        ' DT_Beschreibung, 4 LeserNr, 5 Beschreibung and 6 Max_Transponder.
        Dim MFmax As Integer = 6
        ReDim MyData(DeviceCount, MFmax)

        DBase = "quadalin.VDevices"
        XFields = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,Max_Transponder"
        ' One mode allows only types 04 to 09, the other excludes a fixed set; using1S puts the
        ' quoted list in place of the #.
        If ELSLINE_ONLINE2 Then
            XWhere = using1S("where DeviceTyp in (#) and status=1", "'04','05','06','07','08','09'")
        Else
            XWhere = using1S("where status=1 and not (DeviceTyp in (#))", "'0E','25','31','33','35','3B','3D','63','24'")
        End If
        XSort = "order by DeviceTyp,Beschreibung,LeserNr"

        CheckMandant = True
        ' iM receives the number of rows read; on failure the sub returns before the dialog is set
        ' up.
        If Not ReadXRowsXFields(DBase, XFields, XWhere, XSort, MFmax, DeviceCount, MyData, 100, iM, Cancel, 0, 0) Then
            MyData = Nothing
            Exit Sub
        End If

        With selectF
            If ELSLINE_ONLINE2 Then
                .Text = LG(308)
            Else
                .Text = LG(309) & " ..."
            End If
            .lblSelect.Text = LG(310)
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(255), CPixelsX(1885))
            .lvSelect.ColumnHeaders.Add(LG(256), CPixelsX(1885))
            .lvSelect.ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center)
            ' The width is at least 1200 and grows by 105 per character of LeserNrLen, so a length
            ' of 15 gives 1575.
            .lvSelect.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            .lvSelect.MultiSelect = True
            .lvSelect.FitColumnWidth1(1, 1885)
        End With
        ' With no rows, only a message is shown and the dialog is never opened.
        If iM = 0 Then
            Dim XM As String
            If ELSLINE_ONLINE2 Then
                XM = LG(311)
            Else
                XM = LG(312)
            End If
            MsgBox1(XM, vbInformation, "")
            MyData = Nothing
            Exit Sub
        End If
        For i = 1 To iM
            XA = MyData(i, 2)
            ' The item key carries type and number, for example "D-0A-17". The check phase reads
            ' characters 3 to 4 as the type and everything from character 6 on as the number,
            ' which relies on a two-character type.
            XWhere = using2S("D-#-#", XA, MyData(i, 1))
            ' Maps the type to the value passed as the third argument of ListItems.Add. Type 42 is
            ' resolved through its stored DeviceTyp, and a failed lookup ends the whole sub
            ' without showing the dialog.
            Select Case XA
                Case "04", "05", "06", "07"
                    DeviceTypX = 4
                Case "08", "09"
                    DeviceTypX = 18
                Case "0A", "0B"
                    DeviceTypX = 7
                Case "11"
                    DeviceTypX = 3
                Case "12"
                    DeviceTypX = 6
                Case "13"
                    DeviceTypX = 10
                Case "14"
                    DeviceTypX = 11
                Case "15"
                    DeviceTypX = 17
                Case "16"
                    DeviceTypX = 19
                Case "18"
                    DeviceTypX = 24
                Case "21", "22"
                    DeviceTypX = 35
                Case "32", "34", "36", "3C", "3E"
                    DeviceTypX = 30
                Case "3F"
                    DeviceTypX = 34
                Case "40", "41", "49", "4B", "4D", "4F"
                    DeviceTypX = 33
                Case "42"
                    Dim DeviceNrA As Integer = valI(MyData(i, 1), False)
                    Dim XA1 As String = ""
                    If Get_DeviceOtherData(DeviceNrA, 300, "DeviceTyp", XA1, "") Then
                        Select Case XA1
                            Case "21", "22"
                                DeviceTypX = 35
                            Case "26", "36"
                                DeviceTypX = 30
                            Case "47"
                                DeviceTypX = 37
                            Case "48"
                                DeviceTypX = 37
                            Case "28", "29"
                                DeviceTypX = 39
                            Case Else
                                DeviceTypX = 33
                        End Select
                    Else
                        Exit Sub
                    End If
                Case "47"
                    DeviceTypX = 37
                Case "48"
                    DeviceTypX = 37
                Case "28", "29"
                    DeviceTypX = 39
                Case Else
                    DeviceTypX = 2  'Dummy
            End Select

            With selectF.lvSelect
                Dim lvX As ListViewItem = .ListItems.Add(XWhere, MyData(i, 5), DeviceTypX)
                ' Check_XL rewrites column 3 from the type and column 6 before it is shown.
                MyData(i, 3) = Check_XL(XA, MyData(i, 3), MyData(i, 6))
                lvX.SubItems.Add(MyData(i, 3))
                lvX.SubItems.Add(MyData(i, 1))
                lvX.SubItems.Add(MyData(i, 4))
            End With
        Next i
        MyData = Nothing

        ' DeviceTypX holds the value from the last row, which is the only row when iM is 1. A
        ' single device of type 04 to 07 is then selected automatically and the dialog is skipped
        ' unless ShowMandant is set.
        If iM = 1 AndAlso DeviceTypX = 4 AndAlso ShowMandant = False Then
            selectF.lvSelect.ListItems(0).Selected = True
            GoTo startCheck
        End If
nextCheck:
        ' This is the re-entry point after a failed check. lvX is emptied because every check pass
        ' adds the 0A/0B numbers to it again.
        If selectF.lvX.ListItems.Count > 0 Then selectF.lvX.Clear(False)
        selectF.Width = CPixelsX(8400)
        CenterForm(selectF, Nothing)
        selectF.HelpContextID = 6210
        If selectF.ShowDialog() <> DialogResult.OK Then
            DoEvents(False)
            Exit Sub
        End If
        DoEvents(False)

startCheck:
        ' DeviceCounter counts types 04 to 09, DeviceCounterY counts all other types, and
        ' DeviceCounterX counts the 0A/0B subset. Counters A, B, C, D and Z count specific groups
        ' after type 42 has been resolved.
        Dim DeviceCounter As Integer = 0, DeviceCounterX As Integer = 0, DeviceCounterY As Integer = 0, DeviceCounterZ As Integer = 0, DeviceCounterA As Integer = 0, DeviceCounterB As Integer = 0, DeviceCounterC As Integer = 0, DeviceCounterD As Integer = 0
        Dim DeviceNr1 As String = ""
        With selectF.lvSelect
            For i = 0 To .ListItems.Count - 1
                If .ListItems(i).Selected Then
                    DeviceTypX2 = Mid(.ListItems(i).Name, 3, 2)
                    Select Case DeviceTypX2
                        Case "04", "05", "06", "07", "08", "09"
                            ' The number replaces DeviceNr1 instead of being appended, because the
                            ' check below allows only one such device.
                            DeviceNr1 = Mid(.ListItems(i).Name, 6)
                            DeviceCounter += 1
                        Case Else
                            Select Case DeviceTypX2
                                Case "0A", "0B"
                                    ' 0A/0B numbers go to lvX, normalised through valI and str0
                                    ' with width 8, and never into DeviceNr1.
                                    DeviceNrX = str0(valI(Mid(.ListItems(i).Name, 6), False), 8)
                                    selectF.lvX.ListItems.Add(DeviceNrX)
                                    incrI(DeviceCounterX, 1)
                                Case Else
                                    If DeviceNr1 <> "" Then DeviceNr1 &= ","
                                    DeviceNr1 &= Mid(.ListItems(i).Name, 6)
                            End Select
                            incrI(DeviceCounterY, 1)
                            XA = ""
                            If DeviceTypX2 = "42" Then
                                ' A failed lookup ends the sub silently.
                                If Not Get_DeviceOtherData(valI(Mid(.ListItems(i).Name, 6), False), 300, "DeviceTyp", XA, "") Then Exit Sub
                            Else
                                XA = DeviceTypX2
                            End If
                            Select Case XA
                                Case "14"
                                    incrI(DeviceCounterA, 1)
                                Case "15"
                                    incrI(DeviceCounterB, 1)
                                Case "16"
                                    incrI(DeviceCounterC, 1)
                                Case "21", "22"
                                    incrI(DeviceCounterZ, 1)
                                Case "32", "34", "36", "3C", "3E", "3F"
                                    incrI(DeviceCounterD, 1)
                                Case "40", "41", "49", "4B", "4D", "4F"
                                    incrI(DeviceCounterZ, 1)
                                Case "47"
                                    incrI(DeviceCounterZ, 1)
                            End Select
                    End Select
                End If
            Next i
        End With
        ' A device of type 04 to 09 must be selected alone. Selecting it together with any other
        ' device, or selecting two of them, reshows the dialog.
        If DeviceCounter > 0 Then
            XA = ""
            If DeviceCounterY > 0 Then
                XA = LG(313)
            ElseIf DeviceCounter > 1 Then
                XA = LG(314)
            End If
            If XA <> "" Then
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            End If
        End If
        ' After the 0A/0B count is subtracted, DeviceCounterY is the number of devices placed in
        ' DeviceNr1. Each group below must then make up all of them. For example, two of type 14
        ' plus one of type 11 give Y=3, which is greater than A=2, so the selection is rejected.
        decrI(DeviceCounterY, DeviceCounterX)
        If DeviceCounterA > 0 Then
            If DeviceCounterY > DeviceCounterA Then
                DeviceTypX2 = "ELS-V"
                XA = using1S(LG(1062), DeviceTypX2)
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            End If
        End If
        If DeviceCounterB > 0 Then
            If DeviceCounterY > DeviceCounterB Then
                DeviceTypX2 = "ELS-P"
                XA = using1S(LG(1062), DeviceTypX2)
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            End If
        End If
        If DeviceCounterC > 0 Then
            If DeviceCounterY > DeviceCounterC Then
                DeviceTypX2 = "DOM butler"
                XA = using1S(LG(1062), DeviceTypX2)
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            ElseIf DeviceCounterC > 1 Then
                DeviceTypX2 = "DOM butler"
                XA = using1S(LG(1061), DeviceTypX2)
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            End If
        End If
        If DeviceCounterD > 0 Then
            If DeviceCounterY > DeviceCounterD Then
                DeviceTypX2 = "DOM AccessManager"
                XA = using1S(LG(1062), DeviceTypX2)
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            End If
        End If
        ' For these types, at most one device besides the 0A/0B ones is allowed; the message lists
        ' column 3 of the selected items.
        If DeviceCounterZ > 0 Then
            If DeviceCounterY > 1 Then
                XFields = selectF.lvSelect.SelectedItemsString(3, ",")
                XA = LG(309) & " ..."
                XA = Format2(XA, XFields)
                XA &= vbCrLf & LG(315)
                MsgBox1(XA, vbExclamation, "")
                GoTo nextCheck
            End If
        End If

        ' DeviceNr1 is either one number of type 04 to 09 or a comma-separated list of the others.
        ' It stays empty when only 0A/0B devices were chosen, whose numbers are held in
        ' selectF.lvX instead.
        Execute_EventX(DeviceNr1)
    End Sub

    ''' <summary>
    ''' The device number reaches carddevF through its Tag. The dialog is shown only if
    ''' ConnectAsQuadalin succeeds.
    ''' </summary>
    Public Sub Execute_CarddevX(DeviceNrX As String)
        With carddevF
            .Tag = DeviceNrX
            If ConnectAsQuadalin() Then
                .ShowDialog()
                DoEvents(False)
                .Unload()
            End If
        End With
        ' Runs even when ConnectAsQuadalin fails, so both paths end disconnected.
        DisconnectQuadalin()
    End Sub

End Module
