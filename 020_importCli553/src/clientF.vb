' Loads a delimited text file into the list view lv1 and then imports its rows through
' InsertStamm, using a column mapping the user picks in fieldzuoF. cmdOpenCSV_Click reads the file
' through ReadCsvFile/ReadCsvFileX and enables the import button only when rows were loaded.
' cmdImp_Click runs ImportCsvData, which marks each row's icon with its outcome and sums the
' counts in a message. The MousePointer property is also the busy flag: any value other than 0
' makes both buttons and the form's closing refuse to act.
Option Explicit On

Friend Class clientF
    '-----------------------------------------
    'Set Mouse-Pointer:
    '
    '0:     Default-Pointer
    '11:    HourGlass (Wait)
    '13:    AppStarting
    '
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Setting the value also changes the form cursor; 0 means idle, and any value other than 0, 11
    ''' or 13 raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get

        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11
                    Cursor = Cursors.WaitCursor
                Case 13
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    '-----------------------------------------
    Public Sub xSetFocus()
        ' Pending window messages are handled before activation so that the form can come to the
        ' front; any error from Activate is ignored.
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next
        Me.Activate()
        On Error GoTo 0
    End Sub
    '-----------------------------------------
    Private Function CheckSeparator(ByVal sx As String) As String
        ' Picks the field separator from one line by counting tabs, commas and semicolons. A tab
        ' wins only when tabs outnumber semicolons, then any semicolon, then any comma, and
        ' semicolon is the fallback. For example "a;b<tab>c<tab>d" gives ct=2 and st=1, so the
        ' result is a tab.
        Dim s1 As String
        Dim i As Int32
        Dim st, sc, cx, ct As Int32
        '
        s1 = Trim(sx)
        Len(s1)
        '
        st = 0
        sc = 0
        cx = 0
        ct = 0
        '
        For i = 1 To Len(s1)
            Select Case Asc(Mid$(s1, i, 1))
                Case 9  'Tab
                    ct += 1
                    GoTo cont_i
                Case 44 ','
                    cx += 1
                    GoTo cont_i
                ' A semicolon falls through to st += 1; every other case jumps past the counter.
                Case 59 ';'
                    '
                Case Else
                    GoTo cont_i
            End Select
            '
            st += 1
            '
cont_i:
        Next i
        '
        If ct > st Then
            CheckSeparator = vbTab
        ElseIf st > 0 Then
            CheckSeparator = ";"
        ElseIf (cx > 0) Then
            CheckSeparator = ","
        Else
            CheckSeparator = ";"
        End If
    End Function
    '-----------------------------------------
    Private Function CheckAscii(ByVal sx As String) As String
        ' Returns the trimmed line, or "" when the trimmed text is empty or holds any control
        ' character below 32 other than a tab. Callers treat "" as an unreadable line.
        Dim s1 As String
        Dim i, ai As Int32
        '
        s1 = Trim(sx)
        If Len(s1) = 0 Then
            CheckAscii = ""
        Else
            For i = 1 To Len(s1)
                ai = Asc(Mid$(s1, i, 1))
                If ai < 32 Then
                    If ai <> 9 Then
                        CheckAscii = ""
                        Exit Function
                    End If
                End If
            Next i
            CheckAscii = s1
        End If
    End Function
    '-----------------------------------------
    Private Function ConvertAscii(ByVal sx As String) As String
        Dim s1 As String
        Dim i, ai As Int32
        '
        s1 = Trim(sx)
        If Len(s1) = 0 Then
            ConvertAscii = ""
        Else
            For i = 1 To Len(s1)
                ai = Asc(Mid$(s1, i, 1))
                If ai < 32 Then
                    Mid$(s1, i, 1) = "."
                End If
            Next i
            ConvertAscii = s1
        End If
    End Function
    '-----------------------------------------
    Private Function FormatXX(ByVal sx As String) As String
        ' Trims the cell, removes double quotes and turns apostrophes into the acute accent
        ' U+00B4.
        FormatXX = Replace(Replace(Trim(sx), Chr(34), ""), Chr(39), ChrW(&HB4))
        '
    End Function
    '-----------------------------------------
    Private Function ReadCsvFileX(ByVal f As String) As Boolean
        ' Returns False on an empty file, on a bad header line, on either recognised foreign
        ' header, or when the user cancels on a bad data line. Rows loaded before a cancel stay in
        ' lv1.
        lv1.Clear(True)
        ' The file is ANSI (Windows-1252).
        Dim q() As String = System.IO.File.ReadAllLines(f, System.Text.Encoding.GetEncoding(1252))
        ' An empty file yields an empty array, whose UBound is -1.
        If UBound(q) = -1 Then Return False
        '
        Dim s, ctext(), sep As String
        Dim kx, last_col, ki As Int32
        '
        s = CheckAscii(q(0))
        If s = "" Then
            MsgBox1(f & vbCrLf & vbCrLf & using1I(lg(8), 1) & vbCrLf & "(" & ConvertAscii(q(0)) & ")", MsgBoxStyle.Exclamation, "")
            Return False
        End If
        '
        sep = CheckSeparator(s)
        ctext = Split(s, sep)
        last_col = UBound(ctext)
        For kx = 0 To last_col
            s = FormatXX(ctext(kx))
            lv1.ColumnHeaders.Add(s, 120)
        Next kx
        '
        If (ctext.Length = 7) Then
            If ctext(0) = "T.-Serien-Nr." Then
                If ctext(1) = "T.-Typ" Then
                    If ctext(2) = "Nummer" Then
                        MsgBox1(f & vbCrLf & vbCrLf & using1S(lg(5), lg(6)) & vbCrLf & "(" & ConvertAscii(q(0)) & ")", MsgBoxStyle.Exclamation, "")
                        Return False
                    End If
                End If
            End If
        End If
        '
        If (ctext.Length = 9) Then
            If ctext(0) = "G.-Serien-Nr." Then
                If ctext(1) = "G.-Typ" Then
                    If ctext(2) = "Körper-Nr." Then
                        MsgBox1(f & vbCrLf & vbCrLf & using1S(lg(5), lg(7)) & vbCrLf & "(" & ConvertAscii(q(0)) & ")", MsgBoxStyle.Exclamation, "")
                        Return False
                    End If
                End If
            End If
        End If
        '
        For ki = 1 To UBound(q)
            '
            s = CheckAscii(q(ki))
            ' Blank lines also end up here, because CheckAscii returns "" for them. The message
            ' shows the 1-based line number, ki + 1; OK skips the line and Cancel stops the load.
            If s = "" Then
                If MsgBox1(f & vbCrLf & vbCrLf & using1I(lg(8), ki + 1) & vbCrLf & "(" & ConvertAscii(q(ki)) & ")", MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, "") = MsgBoxResult.Cancel Then
                    Return False
                End If
                '
            Else
                ctext = Split(s, sep)
                ' A row is taken only if it has exactly as many fields as the header. Its first
                ' cell becomes the item text with icon 2, and the remaining cells become sub-items
                ' 1 to last_col.
                If UBound(ctext) = last_col Then
                    Dim item_idx As Int32
                    '
                    s = FormatXX(ctext(0))
                    item_idx = lv1.ListItems.Add(s, 2).Index
                    '
                    For kx = 1 To last_col
                        s = FormatXX(ctext(kx))
                        lv1.xSubItems(item_idx, kx) = s
                    Next kx
                Else
                    If MsgBox1(f & vbCrLf & vbCrLf & using1I(lg(8), ki + 1) & vbCrLf & "(" & ConvertAscii(q(ki)) & ")", MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, "") = MsgBoxResult.Cancel Then
                        Return False
                    End If
                End If
            End If

cont_ki:
        Next ki
        '
        Return True
    End Function
    '-----------------------------------------
    Private Function ReadCsvFile(ByVal f As String) As Boolean
        ' Any error raised while reading (missing file, access denied, list errors) is shown with
        ' its number in hex and decimal. Because the handler never assigns a result, the function
        ' then returns False.
        On Error GoTo err_handler
        ReadCsvFile = ReadCsvFileX(f)
        Exit Function

err_handler:
        Dim n As Int32 = Err.Number
        Dim d As String = Err.Description
        MsgBox1(using2S(lg(44), Hex(n), n) & vbCrLf & d, MsgBoxStyle.Exclamation, "")
        Resume ex_
ex_:
    End Function
    '-----------------------------------------
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub
    '-----------------------------------------
    Private Sub cmdOpenCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenCSV.Click
        ' Static, so the last used folder survives between clicks. It is read from the settings
        ' only on the first click, with AppDir as the fallback when the stored folder no longer
        ' exists.
        Static s2 As String = ""
        '
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        '
        If s2 = "" Then
            s2 = GetSetting(AppTitle, "xSettings", "LastOpenDir", AppDir0)
            If Not IO.Directory.Exists(s2) Then
                s2 = AppDir
            End If
        End If
        '
        With dlgOpenCSV
            .Title = lg(2)
            .RestoreDirectory = False
            .ShowReadOnly = False
            .InitialDirectory = s2
            .Multiselect = False
            '
            Dim q As DialogResult = .ShowDialog()
            Dim bRead As Boolean
            If q = DialogResult.OK Then
                ' Takes the folder by removing the file name from the full path (first match,
                ' case-insensitive).
                s2 = Replace(.FileName, .SafeFileName, "", 1, 1, CompareMethod.Text)
                SaveSetting(AppTitle, "xSettings", "LastOpenDir", s2)
                '
                If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a path with a drive letter
                ChDir(AppDir0)
                '
                lblCount.Text = ""
                lv1.Clear(False)
                '
                Application.DoEvents()
                If ReadCsvFile(.FileName) Then
                    bRead = True
                End If
            End If
            ' The count label is refreshed even when the dialog was cancelled, so it still shows
            ' the rows from the previous load.
            lblCount.Text = using1I(lg(9), lv1.Count)
            If q = DialogResult.OK Then
                ' The import button stays disabled when the file yielded no rows or its loading
                ' was cancelled.
                cmdImp.Enabled = bRead AndAlso (lv1.Count > 0)
            End If
        End With
        MousePointer = 0
    End Sub
    '-----------------------------------------
    Private Sub cmdImp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImp.Click
        ' Ignores the click while another operation is busy. Any error raised by the import is
        ' reported, the buttons are enabled again, and ex_ resets the cursor.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        '
        On Error GoTo err_handler
        ImportCsvData()
ex_:
        MousePointer = 0
        Exit Sub
        '
err_handler:
        Dim n As Int32 = Err.Number
        Dim d As String = Err.Description
        MsgBox1(using2S(lg(44), Hex(n), n) & vbCrLf & d, MsgBoxStyle.Exclamation, "")
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
        Resume ex_
    End Sub
    '-----------------------------------------
    Private Sub ImportCsvData()
        ' Returns early through ex_ on every cancel or failure. Counters: nE is rows newly
        ' inserted, nOK is rows that already existed or were replaced, and nUmb is whatever
        ' InsertStamm reports back.
        Dim s1, s2, s3, s4, s5, s7, s9, s10 As String
        Dim k, nOK, nE, nUmb, pi, utCC As Int32
        Dim Err_Exists, Dlg1, bDone As Boolean
        '
        cmdOpenCSV.Enabled = False
        cmdImp.Enabled = False
        System.Windows.Forms.Application.DoEvents()
        '
        ReDim lvColumns(lv1.Columns.Count)
        lvColumns(0).colName = lg(22)   'Picture
        '
        Dim i As Int32
        For i = 1 To lv1.Columns.Count
            lvColumns(i).colName = CStr(lv1.Columns.Item(i - 1).Text)
        Next i
        '
        Dim fX As fieldzuoF
        fX = New fieldzuoF
        Dim qr As DialogResult = fX.ShowDialog
        '
        If qr = DialogResult.OK Then
            Dim cbx1, cbx2, cbx3, cbx4, cbx5, cbx6, cbx7 As Int32
            Dim TerminalTyp As Byte
            '
            cbx1 = fX.cbName.ListIndex - 1
            cbx2 = fX.cbVorname.ListIndex - 1
            cbx3 = fX.cbKartenNr.ListIndex - 1
            cbx4 = fX.cbPersNum.ListIndex - 1
            cbx5 = fX.cbFunktion.ListIndex - 1
            cbx6 = fX.cbAbteilung.ListIndex - 1
            cbx7 = fX.cbTrsSNr.ListIndex - 1
            '
            fX.Close()
            fX.Dispose()
            fX = Nothing
            '
            If GetLoggedUser() Then
                '
                Dim text_i As ListViewItem
                Dim q As Boolean = False
                ' Resets every row to the pending icon 2 before a new run. The 400 ms pause is
                ' only taken when some icon actually changed.
                For k = 0 To lv1.Count - 1
                    text_i = lv1.ListItems(k)
                    If text_i.ImageIndex <> 2 Then
                        text_i.ImageIndex = 2
                        q = True
                    End If
                Next k
                If q Then
                    pause(400)
                End If
                '
                Dim trsMode As Boolean = (cbx7 >= 0)
                Dim trsTyp As String
                Dim trsReverse, trsCryptoMode As Boolean
                If trsMode Then
                    Dim dlg As trsselectF
                    dlg = New trsselectF
                    If dlg.ShowDialog() = DialogResult.OK Then
                        trsTyp = GetSetting(AppTitle, "xSettings", "tTyp2", "0C")
                        trsReverse = (GetSetting(AppTitle, "xSettings", "trsReverse", "0") = "1")
                        trsCryptoMode = (GetSetting(AppTitle, "xSettings", "trsCryptoMode", "1") = "1")
                        ' For types "00" and "0C" with crypto mode off, the user is warned. Only
                        ' an explicit No lets the import go on; any other answer aborts.
                        If (trsTyp = "00" OrElse trsTyp = "0C") Then
                            If trsCryptoMode = False Then
                                If trsTyp = "00" Then
                                    s1 = lg(55)   'Crypto-Mode ist "0"
                                Else
                                    s1 = lg(56)   'Crypto-Mode ist "1"
                                End If
                                s1 &= vbCrLf & lg(54)   'NICHT korrekt konvertierte Transpondernummern starten den Transponder niemals! Transpondernummern vor Installation abcheken!
                                If MsgBox1(s1, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.No Then
                                    dlg.Dispose()
                                    GoTo ex_
                                End If
                            End If
                        End If
                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing
                    Else
                        dlg.Dispose()
                        GoTo ex_
                    End If
                Else
                    trsTyp = ""
                    trsReverse = False
                End If
                '
                If cbx4 >= 0 AndAlso Not trsMode Then
                    If GetPersonalNrAll(lstTrsp) = False Then GoTo ex_
                End If
                '
                TerminalTyp = Select_StammTypNr(Text, utCC, Dlg1)
                If Dlg1 Then
                    GoTo ex_
                End If
                '
                If TerminalTyp > 4 Then
                    GoTo ex_
                End If
                '
                s1 = ""
                s3 = ""
                s5 = ""
                s7 = ""
                s9 = ""
                s10 = ""
                lv1.UnSelectAll()
                lv1.SortKey = -1
                '
                pause(100)
                '
                Dim itx1, itx4, itx5 As ListViewItem.ListViewSubItem
                For k = 0 To lv1.Count - 1
                    text_i = lv1.ListItems(k)
                    '
                    If trsMode Then
                        If cbx4 >= 0 Then
                            itx4 = text_i.SubItems(cbx4)
                            s3 = itx4.Text
                        End If
                        '
                        itx5 = text_i.SubItems(cbx7)
                        s7 = itx5.Text
                        ' A transponder number must be exactly 8 characters. When the cell is
                        ' empty, Yes skips the row without inserting it and No aborts; any other
                        ' length aborts after a message.
                        If Len(s7) <> 8 Then
                            text_i.EnsureVisible()
                            text_i.Selected = True
                            text_i.Focused = True
                            System.Windows.Forms.Application.DoEvents()
                            '
                            s4 = lg(45)   'Transponder
                            s2 = using1S(lg(46), s4)
                            If Len(s7) = 0 Then
                                s2 &= vbCrLf & lg(59)   'Fehlermeldung löschen und Wiederholung versuchen ...
                                If MsgBox1(s2, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                                    GoTo cont_k
                                Else
                                    GoTo ex_
                                End If
                            End If
                            '
                            MsgBox1(s2, MsgBoxStyle.Exclamation, "")
                            GoTo ex_
                        End If
                        ' Rows for which valHexStrI returns 0 are highlighted and stop the import.
                        If valHexStrI(s7) = 0 Then
                            text_i.EnsureVisible()
                            text_i.Selected = True
                            text_i.Focused = True
                            System.Windows.Forms.Application.DoEvents()
                            '
                            s4 = lg(47)
                            s2 = using1S(lg(46), s4)
                            MsgBox1(s2, MsgBoxStyle.Exclamation, "")
                            GoTo ex_
                        End If
                        ' Reverses the byte order of the 8 hex digits, e.g. "12345678" becomes
                        ' "78563412".
                        If trsReverse Then s7 = Mid$(s7, 7, 2) & Mid$(s7, 5, 2) & Mid$(s7, 3, 2) & Mid$(s7, 1, 2)
                        '
                        pi = -1
                    Else
                        s7 = ""
                        If cbx4 >= 0 Then
                            itx4 = text_i.SubItems(cbx4)
                            s3 = itx4.Text
                            If s3 <> "" Then
                                pi = lstTrsp.FindStringExact(s3, 0)
                            Else
                                pi = -1
                            End If
                        Else
                            pi = -1
                        End If
                    End If
                    '
                    If pi < 0 Then
                        '
                        itx1 = text_i.SubItems(cbx1)
                        s2 = itx1.Text
                        If s2 = "" Then s2 = lg(10)   'NoName
                        '
                        If cbx2 >= 0 Then
                            itx1 = text_i.SubItems(cbx2)
                            s1 = itx1.Text
                        End If
                        '
                        If cbx3 >= 0 Then
                            itx1 = text_i.SubItems(cbx3)
                            s5 = itx1.Text
                        End If
                        '
                        If cbx5 >= 0 Then
                            itx1 = text_i.SubItems(cbx5)
                            s9 = itx1.Text
                        End If
                        '
                        If cbx6 >= 0 Then
                            itx1 = text_i.SubItems(cbx6)
                            s10 = itx1.Text
                        End If
                        '
                        If InsertStamm(TerminalTyp, utCC, s2, s1, s5, s3, s9, s10, trsTyp, s7, Err_Exists, nUmb, lstTrsp, trsCryptoMode) = False Then
                            text_i.EnsureVisible()
                            text_i.Selected = True
                            text_i.Focused = True
                            GoTo ex_
                        Else
                            If Err_Exists Then
                                text_i.ImageIndex = 6   'OK, Eintrag ERSETZT:
                                nOK += 1
                            Else
                                text_i.ImageIndex = 5   'OK:
                                nE += 1
                            End If
                        End If
                    Else
                        text_i.ImageIndex = 3   'Dieser Eintrag befindet sich bereits im List-Control:
                        nOK += 1
                    End If
cont_k:
                    ' Lets the window repaint so that each icon change is visible while the loop
                    ' runs.
                    System.Windows.Forms.Application.DoEvents()
                Next k
                '
                If nE = 0 Then
                    If nUmb = 0 Then
                        s1 = lg(11) & ": " & lg(12)
                    Else
                        s1 = lg(11) & ": " & using1I(lg(48), nUmb)
                    End If
                    If nOK > 0 Then
                        If trsMode Then
                            s1 &= vbCrLf & using1I(lg(49), nOK)   '%i Transponder im ganzen Bereich sind bereits in der Liste.
                        Else
                            s1 &= vbCrLf & using1I(lg(13), nOK)   '%i Mitarbeiter sind bereits in der Liste.
                        End If
                    End If
                    If nUmb > 0 Then
                        s1 &= vbCrLf & lg(15)   'Bezeichnung, Transponder- und/oder Personalnummer SIND INKORREKT!
                    End If
                Else
                    s1 = lg(11) & ": " & vbCrLf   'Hinzugefügte Datensätze:
                    s1 &= using1I(lg(14), nE) & vbCrLf   '%i Datensätze sind noch nicht auf dem System vorhanden und wurden neu importiert!
                    '
                    If nUmb > 0 Then
                        s1 &= "(" & using1I(lg(48), nUmb) & ")" & vbCrLf  '(%i Mitarbeiter(umbuchung(en)) durchgeführt. - siehe hinzugefüate Datensätze)
                    End If
                    If nOK > 0 Then
                        If trsMode Then
                            s1 &= using1I(lg(49), nOK) & vbCrLf  '%i Transponder im ganzen Bereich sind bereits in der Liste.
                        Else
                            s1 &= using1I(lg(13), nOK) & vbCrLf   '%i Mitarbeiter sind bereits in der Liste.
                        End If
                    End If
                    s1 &= lg(15)   'Bezeichnung, Transponder- und/oder Personalnummer SIND INKORREKT!
                End If
                MsgBox1(s1, MsgBoxStyle.Information, "")
                bDone = True
            End If
        End If
ex_:
        ' fX is Nothing here once the mapping dialog was accepted. Only an aborted or cancelled
        ' mapping dialog is disposed at this point.
        If fX IsNot Nothing Then fX.Dispose()
        ' After an abort, rows already inserted are still reported so the user knows the database
        ' changed.
        If (bDone = False) Then
            If nE > 0 Then
                s1 = lg(11) & ": " & vbCrLf   'Hinzugefügte Datensätze:
                s1 &= using1I(lg(14), nE) & vbCrLf   '%i Datensätze sind noch nicht auf dem System vorhanden und wurden neu importiert!
                s1 &= lg(15)   'Bezeichnung, Transponder- und/oder Personalnummer SIND INKORREKT!
                MsgBox1(s1, MsgBoxStyle.Information, "")
            End If
        End If
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
    End Sub
    Private Sub clientF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Int32
        '
        i = CInt(Val(GetSetting(AppTitle, "xSettings", "ClientWidthP", CStr(Me.Width))))
        If (i > Me.Width) Then Me.Width = i
        i = CInt(Val(GetSetting(AppTitle, "xSettings", "ClientHeightP", CStr(Me.Height))))
        If (i > Me.Height) Then Me.Height = i
        CenterToScreen()
        '
        Me.Text = AppTitle
        lblCount.Text = ""
        '
        lv1.SmallIcons = imgSmallIcons
        lv1.MultiSelect = False
        '
        dlgOpenCSV.DefaultExt = "csv"
        Dim s1 As String = lg(3)
        Dim s2 As String = lg(4)
        ' Builds the two-entry filter (*.csv and *.*) from the pattern and the two localized
        ' descriptions.
        dlgOpenCSV.Filter = using2S("#|*.csv|#|*.*", s1, s2)
        cmdOpenCSV.Text = lg(16)
        cmdImp.Text = lg(17)
        cmdEsc.Text = lg(18)
        lstTrsp.Visible = False
        ' Import stays disabled until a file has been loaded with at least one row.
        cmdImp.Enabled = False
    End Sub
    Private Sub clientF_FormClosing(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Nur schließen, wenn eine Funktion beendet ist:
        '
        If MousePointer <> 0 Then
            ' Closing is refused while the busy cursor is set. Otherwise the current size is
            ' stored for the next clientF_Load.
            Beep()
            e.Cancel = True
            Exit Sub
        End If
        '
        SaveSetting(AppTitle, "xSettings", "ClientWidthP", CStr(Me.Width))
        SaveSetting(AppTitle, "xSettings", "ClientHeightP", CStr(Me.Height))
        '
    End Sub
    Private Sub clientF_FormClosed(ByVal sender As Object, _
                               ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        '
        DisposeClient()
    End Sub
End Class
