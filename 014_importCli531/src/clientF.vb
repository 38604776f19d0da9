' Lets a user pick a delimited text file, checks that its first line is the expected seven-field
' header, and shows each data line in the list view lv1; it then checks each row and passes the
' valid ones to ELS_CLI_2.InsertTransponder. cmdOpenCSV_Click drives the reading through
' ReadCsvFile and ReadCsvFileX, which clean each line with CheckAscii, CheckSeparator,
' ConvertAscii and FormatXX, while cmdImp_Click drives ImportCsvData. The MousePointer property
' doubles as a busy flag shared by both buttons and the closing handler. Window size, column
' widths and the last folder persist through GetSetting and SaveSetting under "xSettings".
Imports els5

Friend Class clientF

#Region " MouseCursor"

    ''' <summary>
    ''' Backing value of MousePointer; 0 means idle, any other accepted value means a handler is
    ''' running.
    ''' </summary>
    Private FormMousePtr As Integer

    Private Property MousePointer() As Integer

        Get
            Return FormMousePtr
        End Get

        Set(ByVal Value As Integer)
            ' The value is stored before the cursor is chosen, so it stays changed even when
            ' Err.Raise(5) rejects a code other than 0, 11 or 13.
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0          '(0 - Default)
                    Me.Cursor = Cursors.Default
                Case 11         ' (11 - Arrow and hourglass)
                    Me.Cursor = Cursors.WaitCursor
                Case 13         '(13 - Arrow and question mark)
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

#End Region

    ''' <summary>
    ''' DoEvents lets pending messages run first; any error from Activate is ignored.
    ''' </summary>
    Public Sub xSetFocus()
        System.Windows.Forms.Application.DoEvents()
        On Error Resume Next
        Me.Activate()
        On Error GoTo 0
    End Sub
    ''' <summary>
    ''' Picks the field separator by counting tabs, commas and semicolons. A tab wins only if tabs
    ''' outnumber semicolons; otherwise semicolons win whenever present, then commas, and ";" is the
    ''' fallback. Example: "a&lt;tab&gt;b&lt;tab&gt;c;d" has 2 tabs and 1 semicolon and gives a tab,
    ''' while "a,b;c" gives ";".
    ''' </summary>
    Private Function CheckSeparator(ByVal sx As String) As String
        Dim i As Integer
        Dim xca As Integer
        Dim xcs As Integer
        Dim xct As Integer
        Dim x As Integer
        Dim sy As String

        sy = Trim$(sx)
        xca = 0
        xcs = 0
        xct = 0
        For i = 1 To Len(sy)
            x = Asc(Mid$(sy, i, 1))
            Select Case x
                Case 9
                    xct = xct + 1
                Case 44
                    xca = xca + 1
                Case 59
                    xcs = xcs + 1
            End Select
        Next i
        If xct > xcs Then Return vbTab
        If xcs > 0 Then Return ";"
        If xca > 0 Then Return ","
        Return ";"
    End Function
    ''' <summary>
    ''' Returns the trimmed line, or "" when it is empty or holds a control character other than a
    ''' tab. Callers treat "" as a rejected line, so a blank line is reported as bad too.
    ''' </summary>
    Private Function CheckAscii(ByVal sx As String) As String
        Dim i As Integer
        Dim x As Integer
        Dim sy As String
        sy = Trim$(sx)
        If Len(sy) = 0 Then Return ""
        For i = 1 To Len(sy)
            x = Asc(Mid(sy, i, 1))
            If x < 32 Then
                If x <> 9 Then Return ""
            End If
        Next i
        Return sy
    End Function
    ''' <summary>
    ''' Makes a rejected line printable for an error message by turning each control character into
    ''' ".", keeping the string length.
    ''' </summary>
    Private Function ConvertAscii(ByVal sx As String) As String
        Dim i As Integer
        Dim x As Integer
        Dim sy As String
        sy = Trim$(sx)
        If Len(sy) = 0 Then Return ""
        For i = 1 To Len(sy)
            x = Asc(Mid(sy, i, 1))
            If x < 32 Then Mid(sy, i, 1) = "."
        Next i
        Return sy
    End Function
    ''' <summary>
    ''' Applied to every header and cell before it reaches lv1: strips double quotes and turns
    ''' apostrophes into acute accents.
    ''' </summary>
    Private Function FormatXX(ByVal sx As String) As String
        '04.08.09
        Dim i As String
        i = Trim$(sx)
        i = Replace(i, Chr$(34), "")
        i = Replace(i, "'", "´")
        Return i
    End Function
    ''' <summary>
    ''' Fills lv1 from file f and returns False on any rejection. An empty file returns False with
    ''' no message. The header must match seven fixed captions exactly, in order, with the separator
    ''' found from that line; the same separator then splits every data line.
    ''' </summary>
    Private Function ReadCsvFileX(ByVal f As String) As Boolean
        '05.08.09
        '04.07.13 importcli522 reduziert auf export-format
        Dim data() As String
        Dim item() As String
        Dim xi1 As System.Windows.Forms.ListViewItem
        Dim x As Integer
        Dim i As Integer
        Dim y As Integer
        Dim yc As Integer
        Dim f1 As Boolean
        Dim ms As String
        Dim sx As String
        Dim sy As String
        Dim sep As String
        lv1.Clear(True)
        ' Lines are decoded with the system default ANSI code page, not UTF-8.
        data = System.IO.File.ReadAllLines(f, System.Text.Encoding.Default)
        If UBound(data) = -1 Then Return False
        'check erste zeile
        sy = CheckAscii(data(0))
        If sy = "" Then
            ms = f & vbCrLf & vbCrLf
            ms = ms & USINGX.using1I(lg(7), 1) & vbCrLf
            ms = ms & "(" & ConvertAscii(data(0)) & ")"
            MsgBox1(ms, MsgBoxStyle.Exclamation, "")
            Return False
        End If
        sep = CheckSeparator(sy)
        item = Split(sy, sep)
        f1 = False
        If item.Length = 7 Then
            If item(0) = "T.-Serien-Nr." Then
                If item(1) = "T.-Typ" Then
                    If item(2) = "Nummer" Then
                        If item(3) = "Crypto-Modus" Then
                            If item(4) = "Typbeschreibung" Then
                                If item(5) = "Einsatzort/Kommission" Then
                                    If item(6) = "Händler" Then
                                        f1 = True
                                        ' checks ok
                                        item(0) = LOAD_LG.lg(8)
                                        item(1) = LOAD_LG.lg(9)
                                        item(2) = LOAD_LG.lg(10)
                                        item(3) = LOAD_LG.lg(11)
                                        item(4) = LOAD_LG.lg(12)
                                        item(5) = LOAD_LG.lg(13)
                                        item(6) = LOAD_LG.lg(14)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If Not (f1) Then
            ms = f & vbCrLf & vbCrLf
            ms = ms & USINGX.using1I(lg(7), 1) & vbCrLf
            ms = ms & "(" & ConvertAscii(data(0)) & ")"
            MsgBox1(ms, MsgBoxStyle.Exclamation, "")
            Return False
        End If
        'erste zeile passt, kopfzeile einlesen
        yc = UBound(item)
        For i = 0 To yc
            sx = FormatXX(item(i))
            ' Saved width, default 120, is clamped to 50..200; a saved 30 becomes 50 and 250
            ' becomes 200.
            x = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "lvColWidth" & CStr(i), "120"))
            If x < 50 Then x = 50
            If x > 200 Then x = 200
            lv1.ColumnHeaders.Add(sx, x)
        Next i
        'datenzeilen einlesen
        For i = 1 To UBound(data)
            sy = CheckAscii(data(i))
            If sy = "" Then
                ms = f & vbCrLf & vbCrLf
                ms = ms & USINGX.using1I(lg(7), i + 1) & vbCrLf
                ms = ms & "(" & ConvertAscii(data(i)) & ")"
                ' OK skips this line and goes on with the next, while Cancel aborts the whole read
                ' and returns False, leaving rows added so far in lv1.
                If MsgBox1(ms, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") <> MsgBoxResult.Cancel Then
                    GoTo LoopEnd
                Else
                    Return False
                End If
            End If
            item = Split(sy, sep)
            'anzahl felder prüfen
            If UBound(item) <> yc Then
                ms = f & vbCrLf & vbCrLf
                ms = ms & USINGX.using1I(lg(7), i + 1) & vbCrLf
                ms = ms & "(" & ConvertAscii(data(i)) & ")"
                If MsgBox1(ms, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") <> MsgBoxResult.Cancel Then
                    GoTo LoopEnd
                Else
                    Return False
                End If
            End If
            sx = FormatXX(item(0))
            ' The first field becomes the item text with image 2, and fields 1..yc are written as
            ' subitems through the item's index.
            xi1 = lv1.ListItems.Add(sx, 2)
            x = xi1.Index
            For y = 1 To yc
                sx = FormatXX(item(y))
                lv1.xSubItems(x, y) = sx
            Next y
            'endekennzeiche für weiterlesen
LoopEnd:
        Next i

        Return True
    End Function
    ''' <summary>
    ''' Wraps ReadCsvFileX so that any run-time error is shown with its number in hex and decimal;
    ''' in that case the function value is never assigned and stays False.
    ''' </summary>
    Private Function ReadCsvFile(ByVal f As String) As Boolean
        '03.08.09
        Dim emsg As String
        Dim xerr As Integer
        Dim s As String
        On Error GoTo Errex
        ReadCsvFile = ReadCsvFileX(f)
Errex0:
        Exit Function
Errex:
        xerr = Err.Number
        emsg = Err.Description
        s = USINGX.using2S(lg(37), Hex(xerr), CStr(xerr)) & vbCrLf & emsg
        MsgBox1(s, MsgBoxStyle.Exclamation, "")
        Resume Errex0
    End Function
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub
    Private Sub cmdOpenCSV_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpenCSV.Click
        ' Static, so the folder survives between clicks; it is loaded from the settings only on
        ' the first use and falls back to AppDir when the saved folder no longer exists.
        Static LastDir As String = ""
        Dim dx As DialogResult
        Dim bRead As Boolean
        ' Runs only when idle, so a second click during a read does nothing.
        If MousePointer = 0 Then
            MousePointer = 11
            'last dir
            If LastDir = "" Then
                LastDir = GetSetting(ELS_CLI_1.AppTitle, "xSettings", "LastOpenDir", ELS_CLI_1.AppDir0)
                If Not (IO.Directory.Exists(LastDir)) Then LastDir = ELS_CLI_1.AppDir
            End If
            With dlgOpenCSV
                .Title = lg(4)
                .RestoreDirectory = False
                .ShowReadOnly = False
                .InitialDirectory = LastDir
                .Multiselect = False
                dx = .ShowDialog
                If dx = DialogResult.OK Then
                    ' Folder is the full path minus the bare file name: "C:\data\list.csv" minus
                    ' "list.csv" gives "C:\data\".
                    LastDir = Replace(.FileName, .SafeFileName, "", 1, 1, CompareMethod.Text)
                    SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "LastOpenDir", LastDir)
                    ' The current drive and directory are reset to AppDir0 after the dialog,
                    ' before reading.
                    ChDrive(ELS_CLI_1.AppDir0)
                    ChDir(ELS_CLI_1.AppDir0)
                    lblCount.Text = ""
                    lv1.Clear(False)
                    System.Windows.Forms.Application.DoEvents()
                    If Not (Me.ReadCsvFile(.FileName)) Then GoTo cmdOpenCSV_Click_1
                    bRead = True
                End If
            End With
' Reached after a read, a failed read or a cancelled dialog; the count label is refreshed in all
' three cases.
cmdOpenCSV_Click_1:
            lblCount.Text = USINGX.using1I(lg(15), lv1.Count)
            If dx = DialogResult.OK Then
                ' Import is enabled only after a successful read with at least one row; a
                ' cancelled dialog leaves the button as it was.
                cmdImp.Enabled = bRead AndAlso (lv1.Count > 0)
            End If
            MousePointer = 0
        End If
    End Sub
    ''' <summary>
    ''' Runs ImportCsvData under the busy cursor. On an error the message is shown, both buttons are
    ''' enabled again, and Resume Errex0 still restores the idle pointer.
    ''' </summary>
    Private Sub cmdImp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImp.Click
        Dim emsg As String
        Dim xerr As Integer
        Dim s As String
        If MousePointer = 0 Then
            MousePointer = 11
            On Error GoTo Errex
            ImportCsvData()
Errex0:
            MousePointer = 0
        End If
        Exit Sub
Errex:
        xerr = Err.Number
        emsg = Err.Description

        s = USINGX.using2S(lg(37), Hex(xerr), CStr(xerr)) & vbCrLf & emsg
        MsgBox1(s, MsgBoxStyle.Exclamation, "")
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
        Resume Errex0
    End Sub
    Private Function IsValidLength(ByRef xx As String) As Boolean
        Dim i As Integer
        If xx = "27" Then xx = "30" : Return True
        For i = 30 To 170 Step 5
            If CStr(i) = xx Then Return True
        Next i
        Return False
    End Function
    ''' <summary>
    ''' Checks each lv1 row and inserts the valid ones. Columns 1, 2 and 3 (ctyPos, ctxPos, cnoPos)
    ''' are the second, third and fourth header fields checked in ReadCsvFileX. The icon of each row
    ''' records its outcome: 10 when xResult comes back True, the type's icon (5 to 9) on a plain
    ''' insert, 4 with red cells when rejected. Both buttons are disabled for the whole run and
    ''' enabled again at the end.
    ''' </summary>
    Private Sub ImportCsvData()
        Dim i As Integer
        Dim sy As String
        Dim sz As String
        Dim sa As String
        Dim cty As String
        Dim cno As String
        Dim x_ok() As Boolean
        Dim xi1 As System.Windows.Forms.ListViewItem
        Dim xmsg As String
        Dim ize0 As Boolean
        Dim xx_ok As Integer
        Dim xx_ex As Integer
        Dim xx_cor As Integer
        Dim xx_err As Integer
        Dim xx_chg As Boolean
        Dim f As Boolean
        Dim cty_i As Integer
        Dim xuser As Byte
        Dim xcancel As Boolean
        Dim stammnr As Integer
        Dim xResult As Boolean
        Dim x_row As Integer
        Dim ctyPos As Integer = 1
        Dim ctxPos As Integer = 2
        Dim cnoPos As Integer = 3
        ReDim x_ok(2)
        cmdOpenCSV.Enabled = False
        cmdImp.Enabled = False
        System.Windows.Forms.Application.DoEvents()

        'user check
        If Not (ELS_CLI_2.GetLoggedUser()) Then GoTo cmdImp_Click_Ende
        xuser = ELS_CLI_2.Select_StammTypNr(Me.Text, stammnr, xcancel)
        If xcancel OrElse xuser > 4 Then GoTo cmdImp_Click_Ende

        sy = ""
        sz = ""

        lv1.UnSelectAll()
        lv1.SortKey = -1
        xx_chg = False
        ' Clears the marks of a previous run: icon back to 2 and every cell to the list
        ' background. UseItemStyleForSubItems must be False for per-cell colours to apply, and is
        ' set back afterwards.
        For x_row = 0 To lv1.Count - 1
            xi1 = lv1.ListItems.Item(x_row)
            If xi1.ImageIndex <> 2 Then xi1.ImageIndex = 2 : xx_chg = True
            xi1.UseItemStyleForSubItems = False
            For i = 0 To xi1.SubItems.Count - 1
                If xi1.SubItems(i).BackColor <> lv1.BackColor Then xi1.SubItems(i).BackColor = lv1.BackColor
            Next
            xi1.UseItemStyleForSubItems = True
        Next

        ' The pause happens only when at least one icon was actually reset.
        If xx_chg Then
            pause(400)
        End If

        For x_row = 0 To lv1.Count - 1
            xi1 = lv1.ListItems.Item(x_row)
            x_ok(1) = True
            x_ok(2) = True
            f = False
            'sa = transpondernummer
            sa = Trim$(xi1.SubItems.Item(0).Text)
            ' Column 0 must be exactly 8 characters that VB accepts as a hex literal after "&H";
            ' "0A1B2C3D" passes, while "12345" fails on length.
            If Len(sa) <> 8 Then x_ok(1) = False
            If x_ok(1) Then
                If Not (IsNumeric("&H" & sa)) Then x_ok(1) = False
            End If
            'sz = stammdatennummer
            sz = Trim$(xi1.SubItems.Item(ctxPos).Text)
            'sy = modeInfo
            cty = Trim$(xi1.SubItems.Item(ctyPos).Text)
            ' The type code chooses the mode text passed as sy and the icon used on success; any
            ' other code rejects the row.
            Select Case cty
                Case "00"
                    sy = Format2("Hitag-2", sz)
                    cty_i = 5
                Case "01"
                    sy = Format2("Hitag-1", sz)
                    cty_i = 6
                Case "0C"
                    sy = Format2("Hitag-S", sz)
                    cty_i = 7
                Case "2A"
                    sy = Format2("EM4100/4102", sz)
                    cty_i = 8
                Case "2B"
                    sy = Format2("EM4450/4550", sz)
                    cty_i = 9
                Case Else
                    x_ok(2) = False
                    cty_i = 2
            End Select
            cno = Trim$(xi1.SubItems.Item(cnoPos).Text)
            ' Normalizes column 3. "0" is kept for types "00" and "01" and emptied for others, and
            ' "1" is always kept. For type "01", "2", "3" and "6" reject the row, "4" and "5" are
            ' kept, and anything else is emptied; for other types any other value becomes "0", so
            ' type "2A" with "7" is sent as "0".
            Select Case cno
                Case "0"
                    If cty <> "01" Then
                        If cty <> "00" Then
                            cno = ""
                        End If
                    End If
                Case "1"
                    'o.k.
                Case Else
                    If cty = "01" Then
                        Select Case cno
                            Case "2"
                                x_ok(2) = False
                            Case "3"
                                x_ok(2) = False
                            Case "4"
                                'o.k.
                            Case "5"
                                'o.k.
                            Case "6"
                                x_ok(2) = False
                            Case Else
                                cno = ""
                        End Select
                    Else
                        cno = "0"
                    End If
            End Select
            If x_ok(1) And x_ok(2) Then
                ' A False return stops the whole import at this row, which is scrolled into view
                ' and selected; rows after it stay unprocessed.
                If Not (ELS_CLI_2.InsertTransponder(xuser, stammnr, cty, sa, sy, sz, cno, xResult, xx_ex)) Then
                    xi1.EnsureVisible()
                    xi1.Selected = True
                    xi1.Focused = True
                    GoTo cmdImp_Click_Ende
                End If
                If xResult Then
                    xi1.ImageIndex = 10
                    xx_cor = xx_cor + 1
                Else
                    xi1.ImageIndex = cty_i
                    xx_ok = xx_ok + 1
                End If
            Else
                xi1.UseItemStyleForSubItems = False
                ' Only the failing cells turn red: column 0 for a bad number, column 1 for a bad
                ' type or mode.
                If Not (x_ok(1)) Then
                    f = True
                    xi1.SubItems.Item(0).BackColor = Color.Red
                End If
                If Not (x_ok(2)) Then
                    f = True
                    xi1.SubItems(ctyPos).BackColor = Color.Red
                End If
                xi1.ImageIndex = 4
                xx_err = xx_err + 1
            End If
            ' DoEvents runs after each row except a rejected one, so the list repaints as the
            ' import advances.
            If Not (f) Then System.Windows.Forms.Application.DoEvents()
        Next

        ' Summary wording depends on whether any row counted as ok: with none, the headline is
        ' lg(19), or the xx_ex count when xx_ex is above zero; otherwise the ok count leads and
        ' lg(23) always closes the message.
        If xx_ok = 0 Then
            If xx_ex = 0 Then
                xmsg = lg(18) & ": " & lg(19)
            Else
                xmsg = lg(18) & ": " & using1I(lg(38), xx_ex)
            End If
            If xx_cor > 0 Then
                xmsg = xmsg & vbCrLf & using1I(lg(20), xx_cor)
            End If
            If xx_err > 0 Then
                xmsg = xmsg & vbCrLf & using1I(lg(21), xx_err)
            End If
            If xx_ex > 0 Then
                xmsg = xmsg & vbCrLf & lg(23)
            End If
        Else
            xmsg = lg(18) & ": " & vbCrLf
            xmsg = xmsg & using1I(lg(22), xx_ok) & vbCrLf
            If xx_ex > 0 Then
                xmsg = xmsg & "(" & using1I(lg(38), xx_ex) & ")" & vbCrLf
            End If
            If xx_cor > 0 Then
                xmsg = xmsg & using1I(lg(20), xx_cor) & vbCrLf
            End If
            If xx_err > 0 Then
                xmsg = xmsg & using1I(lg(21), xx_err) & vbCrLf
            End If
            xmsg = xmsg & lg(23)
        End If
        MsgBox1(xmsg, MsgBoxStyle.Information, "")
        ' ize0 marks a completed run; after an early jump to the label it stays False, and a short
        ' message reports the rows already inserted only if there are any.
        ize0 = True
cmdImp_Click_Ende:
        If Not (ize0) Then
            If xx_ok > 0 Then
                xmsg = lg(18) & ": " & vbCrLf
                xmsg = xmsg & using1I(lg(22), xx_ok) & vbCrLf
                xmsg = xmsg & lg(23)
                MsgBox1(xmsg, MsgBoxStyle.Information, "")
            End If
        End If
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True

    End Sub

    Private Sub clientF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim s1 As String
        Dim s2 As String
        Dim xw As Integer

        ' Saved size only ever enlarges the form; a smaller saved value leaves the size from the
        ' form designer.
        xw = CInt(Val(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "ClientWidthP", CStr(Me.Width))))
        If xw > Me.Width Then Me.Width = xw
        xw = CInt(Val(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "ClientHeightP", CStr(Me.Height))))
        If xw > Me.Height Then Me.Height = xw
        Me.CenterToScreen()

        Me.Text = ELS_CLI_1.AppTitle
        lblCount.Text = ""
        lv1.SmallIcons = imgSmallIcons
        lv1.MultiSelect = False
        ' Single placeholder column and item with image 4 are shown until a file is read.
        lv1.ColumnHeaders.Add(LOAD_LG.lg(2))
        lv1.ListItems.Add(LOAD_LG.lg(3), 4)
        lv1.FitColumnWidth0(0, 500)

        lv1.Sorting = SortOrder.Descending
        lv1.SortKey = 0

        dlgOpenCSV.DefaultExt = "csv"
        s1 = LOAD_LG.lg(5)
        s2 = LOAD_LG.lg(6)
        ' Filter template gets its two descriptions from lg(5) and lg(6) through using2S.
        dlgOpenCSV.Filter = USINGX.using2S("# (*.csv)|*.csv|# (*.*)|*.*", s1, s2)

        cmdOpenCSV.Text = LOAD_LG.lg(24)
        cmdImp.Text = LOAD_LG.lg(25)
        cmdEsc.Text = LOAD_LG.lg(26)


        ' Import stays disabled until cmdOpenCSV_Click has read a non-empty file.
        cmdImp.Enabled = False

    End Sub

    Private Sub clientF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '04.06.09
        Dim i As Integer
        ' Closing is refused with a beep while a read or import is running.
        If MousePointer <> 0 Then
            Beep()
            eventArgs.Cancel = True
            Exit Sub
        End If
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "ClientWidthP", CStr(Me.Width))
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "ClientHeightP", CStr(Me.Height))
        ' Widths are saved only when more than one column exists, so the single placeholder column
        ' never overwrites the stored column widths.
        If lv1.ColumnHeaders.Count > 1 Then
            For i = 0 To lv1.ColumnHeaders.Count - 1
                SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "lvColWidth" & CStr(i), CStr(lv1.Columns(i).Width))
            Next
        End If
    End Sub
    Private Sub clientF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ELS_CLI_1.DisposeClient()
    End Sub

End Class
