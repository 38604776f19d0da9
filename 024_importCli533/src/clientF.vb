''' <summary>
''' Loads a delimited text file into the list view and then imports its rows as master records.
''' cmdOpenCSV_Click picks the file and calls ReadCsvFile, which wraps ReadCsvFileX: the header line
''' gives the separator and the columns, and each later line with the same field count becomes one
''' list item. cmdImp_Click calls ImportCsvData. That method asks for a column mapping, optionally a
''' transponder setup, then calls InsertStamm for each row and marks each row with an icon. The
''' MousePointer value also works as a busy flag: both click handlers return at once while it is not
''' the default, and FormClosing refuses to close.
''' </summary>
Friend Class clientF
    '
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Stores the value and maps it to a WinForms cursor. Only default, hourglass and app-starting
    ''' are accepted; any other value raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case MousePointerConstants.vbDefault
                    Me.Cursor = Cursors.Default
                Case MousePointerConstants.vbHourglass
                    Me.Cursor = Cursors.WaitCursor
                Case MousePointerConstants.vbAppStarting
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    '
    Public Sub xSetFocus()
        ' DoEvents lets pending messages run before Activate. Any error from Activate is ignored,
        ' and On Error GoTo 0 then restores normal error handling for the caller.
        System.Windows.Forms.Application.DoEvents()
        On Error Resume Next
        Me.Activate()
        On Error GoTo 0
    End Sub
    '
    Private Function CheckSeparator(ByVal sx As String) As String
        ' Counts tabs, commas and semicolons in the trimmed line and returns one of them as the
        ' separator. Example: "a;b,c;d" has 2 semicolons, 1 comma and 0 tabs, so the result is
        ' ";". A line with no separator at all also gets ";", so it splits into a single field.
        Dim cKomma As Integer 'Komma
        Dim cSemik As Integer ' Strichpunkt
        Dim cTab As Integer  ' Tabulator
        Dim c, k As Integer
        Dim w As Integer
        '
        CheckSeparator = ""
        w = Len(Trim$(sx))
        For k = 1 To Len(Trim$(sx))
            c = Asc(Mid$(Trim$(sx), k, 1))
            Select Case (c)
                Case 9 ' Tab
                    cTab = cTab + 1
                Case 44 ' Komma
                    cKomma = cKomma + 1
                Case 59 ' Strichpunkt
                    cSemik = cSemik + 1
            End Select
        Next k
        '
        ' bevorzuge Tab vor Strichpunkt vor Komma
        If (cTab > cSemik) Then
            ' Tabs win only when they outnumber semicolons, so a tie goes to semicolon: "a" & Tab
            ' & "b;c" has 1 tab and 1 semicolon and returns ";".
            CheckSeparator = CStr(Chr(9))
        ElseIf (cSemik > 0) Then
            CheckSeparator = ";"
        ElseIf (cKomma > 0) Then
            CheckSeparator = ","
        Else
            CheckSeparator = ";"
        End If
        '
    End Function
    '
    Private Function CheckAscii(ByVal sx As String) As String
        ' Returns the trimmed line if it has no control characters other than tab. Otherwise it
        ' returns "". Callers treat "" as a rejected line, so an empty line and a line holding for
        ' example Chr(0) are handled alike.
        Dim c As Integer
        Dim k As Integer
        Dim s As String
        '
        s = Trim$(sx)
        CheckAscii = ""
        c = Len(s)
        If (c = 0) Then
            CheckAscii = ""
            Exit Function
        End If
        '
        For k = 1 To Len(s)
            c = Asc(Mid$(s, k, 1))
            If (c < 32) Then
                If (c <> 9) Then
                    CheckAscii = ""
                    Exit Function
                End If
            End If
        Next k
        '
        CheckAscii = s
    End Function
    '
    Private Function ConvertAscii(ByVal sx As String) As String
        ' Replaces every character below 32, tab included, with "." in place, so the length stays
        ' the same. The result is only used to show an offending line in a message; for example
        ' "x" & Tab & "y" becomes "x.y".
        Dim c As Integer
        Dim k As Integer
        Dim s As String
        '
        s = Trim$(sx)
        c = Len(s)
        If (c = 0) Then
            ConvertAscii = ""
            Exit Function
        End If
        '
        For k = 1 To Len(s)
            c = Asc(Mid$(s, k, 1))
            If (c < 32) Then
                Mid$(s, k, 1) = "."
            End If
        Next k
        '
        ConvertAscii = s
    End Function
    '
    Private Function FormatXX(ByVal sx As String) As String
        '
        Dim s As String
        '
        s = Trim(sx)
        ' Double quotes are removed entirely and apostrophes become an acute accent; for example a
        ' field "O'Neil" with surrounding quotes becomes O´Neil.
        s = Replace(s, ControlChars.Quote, "")
        s = Replace(s, "'", "´")
        '
        FormatXX = s
    End Function
    '
    Private Function ReadCsvFileX(ByVal f As String) As Boolean
        '
        lv1.Clear(True)
        '

        Dim zText() As String = IO.File.ReadAllLines(f, System.Text.Encoding.Default)

        ' zText holds every line, read with Encoding.Default. The first line supplies the column
        ' headers and the separator, and each later line becomes one list item. The result is True
        ' only when the loop reaches its end; an empty file, a bad header, a refused layout or a
        ' user Cancel all leave it False.
        Dim zt() As String
        Dim k, c, z, t As Integer
        Dim w, o As String
        Dim s As String
        Dim itm As ListViewItem
        '
        ReadCsvFileX = False
        ' An empty file gives UBound -1 and returns False with no message.
        If UBound(zText) = -1 Then
            Exit Function
        End If
        '
        '--Titelzeile
        w = CheckAscii(zText(0))
        If w = "" Then
            s = f & vbCrLf & vbCrLf
            s = s & using1I(lg(8), 1) & vbCrLf
            s = s & "(" & ConvertAscii(zText(0)) & ")"
            MsgBox1(s, vbExclamation + vbOKOnly)
            Exit Function
        End If
        '
        o = CheckSeparator(w)
        ' The separator o and the upper bound c are fixed from the header for all data lines; for
        ' example the header "Name;Vorname;Nr" gives c = 2.
        zt = Split(w, o)
        c = UBound(zt)
        '
        For k = 0 To c
            s = FormatXX(zt(k))
            ' One column of width 120 is added per header field, with the text cleaned by
            ' FormatXX.
            lv1.ColumnHeaders.Add(s, 120)
        Next
        '
        If zt.Length = 7 Then
            If zt(0) = "T.-Serien-Nr." Then
                If zt(1) = "T.-Typ" Then
                    If zt(2) = "Nummer" Then
                        s = f & vbCrLf & vbCrLf
                        s = s & using1S(lg(5), lg(6)) & vbCrLf
                        s = s & "(" & ConvertAscii(zText(0)) & ")"
                        MsgBox1(s, vbExclamation + vbOKOnly)
                        Exit Function
                    End If
                End If
            End If
        End If
        If zt.Length = 9 Then
            If zt(0) = "G.-Serien-Nr." Then
                If zt(1) = "G.-Typ" Then
                    If zt(2) = "Körper-Nr." Then
                        s = f & vbCrLf & vbCrLf
                        s = s & using1S(lg(5), lg(7)) & vbCrLf
                        s = s & "(" & ConvertAscii(zText(0)) & ")"
                        MsgBox1(s, vbExclamation + vbOKOnly)
                        Exit Function
                    End If
                End If
            End If
        End If
        '
        For t = 1 To UBound(zText)
            '
            w = CheckAscii(zText(t))
            If w = "" Then
                '--leerzeile ignorieren
                s = f & vbCrLf & vbCrLf
                s = s & using1I(lg(8), t + 1) & vbCrLf
                s = s & "(" & ConvertAscii(zText(t)) & ")"
                If (MsgBox1(s, vbOKCancel Or vbExclamation Or vbQuestion) = vbCancel) Then
                    Exit Function
                End If
                '
            Else
                '
                zt = Split(w, o)
                ' A row whose field count differs from the header is handled the same way; for
                ' example, with 3 header fields the row "a;b" has UBound 1, not 2.
                If (UBound(zt) <> c) Then
                    s = f & vbCrLf & vbCrLf
                    s = s & using1I(lg(8), t + 1) & vbCrLf
                    s = s & "(" & ConvertAscii(zText(t)) & ")"
                    If (MsgBox1(s, vbOKCancel Or vbExclamation Or vbQuestion) = vbCancel) Then
                        Exit Function
                    End If
                    '
                Else
                    '
                    s = FormatXX(zt(0))
                    ' The first field becomes the item text with image 2. Fields 1..c are written
                    ' as subitems at the new item's index z.
                    itm = lv1.ListItems.Add(s, 2)
                    z = itm.Index
                    For k = 1 To c
                        s = FormatXX(zt(k))
                        lv1.xSubItems(z, k) = s
                    Next k
                    '
                End If
                '
            End If
            '
        Next t
        '
        ReadCsvFileX = True
        '
    End Function
    '
    Private Function ReadCsvFile(ByVal f As String) As Boolean
        ' Any run-time error inside ReadCsvFileX, such as one raised by ReadAllLines, shows its
        ' number in hex and decimal plus its description. The function value is then never set, so
        ' the result is False, and Resume Ende clears the error state.
        On Error GoTo Exception
        ReadCsvFile = ReadCsvFileX(f)
        '
Ende:
        Exit Function
Exception:
        Dim ec As Integer
        Dim em, s As String
        ec = Err.Number
        em = Err.Description
        '
        s = using2S(lg(44), Hex(ec), CStr(ec)) & vbCrLf
        s = s & em
        '
        MsgBox1(s, vbExclamation)
        Resume Ende
    End Function
    '
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' Closing goes through FormClosing, which cancels the close while the busy cursor is set.
        Me.Close()
    End Sub
    '
    Private Sub cmdOpenCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenCSV.Click
        '
        Static lastPath As String = ""
        Dim res As DialogResult
        Dim bRead As Boolean
        '
        If (MousePointer <> MousePointerConstants.vbDefault) Then Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        '
        If (lastPath = "") Then
            ' lastPath is Static, so the stored folder is read only on the first click, and later
            ' clicks reuse the folder from the last OK. A stored folder that no longer exists
            ' falls back to AppDir.
            lastPath = GetSetting(AppTitle, "xSettings", "LastOpenDir", AppDir0)
            If (IO.Directory.Exists(lastPath) = False) Then
                lastPath = AppDir
            End If
        End If
        '
        With dlgOpenCSV
            .Title = lg(2)
            .RestoreDirectory = False
            .ShowReadOnly = False
            .InitialDirectory = lastPath
            .Multiselect = False
            '
            res = .ShowDialog()
            If (res = DialogResult.OK) Then
                ' Removes the first case-insensitive occurrence of the file name from the full
                ' path to keep the folder with its trailing separator; for example
                ' C:\Data\list.csv gives C:\Data\.
                lastPath = Replace(.FileName, .SafeFileName, "", , 1, CompareMethod.Text)
                SaveSetting(AppTitle, "xSettings", "LastOpenDir", lastPath)
                ' With RestoreDirectory set to False the dialog may change the process's current
                ' directory, so drive and directory are set back to AppDir0.
                ChDrive(AppDir0)
                ChDir(AppDir0)
                '
                lblCount.Text = ""
                lv1.Clear(False)
                ' Lets the cleared list and label repaint before a read that may take long.
                System.Windows.Forms.Application.DoEvents()
                '
                If Not ReadCsvFile(.FileName) Then GoTo Weiter
                bRead = True
            End If
        End With
        '
Weiter:
        ' The count label is refreshed on every path, including a dialog Cancel where the list was
        ' not cleared.
        lblCount.Text = using1I(lg(9), lv1.Count)
        ' Import is enabled only after a dialog OK and only when at least one row was loaded and
        ' reading was not stopped partway.
        If (res = DialogResult.OK) Then cmdImp.Enabled = bRead AndAlso (lv1.Count > 0)
        MousePointer = MousePointerConstants.vbDefault
    End Sub
    '
    Private Sub cmdImp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImp.Click
        '
        If (MousePointer <> MousePointerConstants.vbDefault) Then Exit Sub
        ' The hourglass is set before the error handler is armed, and the Ende label resets it on
        ' both the normal and the error path.
        MousePointer = MousePointerConstants.vbHourglass
        '
        On Error GoTo Exception
        ImportCsvData()
        '
Ende:
        MousePointer = MousePointerConstants.vbDefault
        Exit Sub
Exception:
        Dim ec As Integer
        Dim em, s As String
        ec = Err.Number
        em = Err.Description
        '
        s = using2S(lg(44), Hex(ec), CStr(ec)) & vbCrLf
        s = s & em
        '
        MsgBox1(s, vbExclamation)
        ' ImportCsvData disables both buttons at its start, and an error skips its own re-enable
        ' at Ende, so they are re-enabled here.
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
        Resume Ende
    End Sub
    '
    Private Sub ImportCsvData()
        ' Runs in a fixed order: disable the buttons, build lvColumns for the mapping dialog, read
        ' the mapping, check the logged user, reset the icons, handle the optional transponder
        ' dialog and settings, load the optional personal-number list, pick the target type, then
        ' process each row. Every abort jumps to Ende, which re-enables the buttons and reports
        ' new records when nX > 0.
        Dim itm As ListViewItem
        Dim Snr, Tpn, PersNum, TrsTyp As String
        Dim Abteilung, Funktion As String
        Dim Vorname, Name As String
        Dim s, w As String
        Dim k, nG, nX, ni, nHex As Integer
        Dim nTyp As Byte
        Dim eGefunden, bTmp, eNeu As Boolean
        Dim bError, bUseTrsGrSnr, bDone As Boolean
        Dim res, res2 As DialogResult
        Dim id As Integer
        Dim vorname_index, name_index, trsSnr_index As Integer
        Dim kartenNr_index, persNum_index As Integer
        Dim funktion_index, abteilung_index As Integer
        Dim b As Boolean
        Dim ta As Integer
        Dim Rev As String
        '
        cmdOpenCSV.Enabled = False
        cmdImp.Enabled = False
        System.Windows.Forms.Application.DoEvents()
        '
        ReDim lvColumns(lv1.Columns.Count)
        lvColumns(0).colName = (lg(22))
        For k = 1 To lv1.Columns.Count
            lvColumns(k).colName = lv1.Columns(k - 1).Text
        Next k

        '
        Using frmZuo As New fieldzuoF
        With frmZuo
            res = .ShowDialog
            If (res <> Windows.Forms.DialogResult.OK) Then GoTo Ende
            ' Example: with the header Name;Vorname;Nr, choosing "Nr" at ListIndex 3 gives index
            ' 2, that is SubItems(2); index 0 is the item text, the first field.
            name_index = (.cbName.ListIndex - 1)
            vorname_index = (.cbVorname.ListIndex - 1)
            kartenNr_index = (.cbKartenNr.ListIndex - 1)
            persNum_index = (.cbPersNum.ListIndex - 1)
            funktion_index = (.cbFunktion.ListIndex - 1)
            abteilung_index = (.cbAbteilung.ListIndex - 1)
            trsSnr_index = (.cbTrsSNr.ListIndex - 1)
            .Close()
        End With
        End Using
        '
        If (GetLoggedUser() = False) Then GoTo Ende
        '
        b = False
        ' Sets every row's icon back to 2 so markers from an earlier run disappear. pause(400)
        ' runs only if at least one icon changed.
        For k = 0 To (lv1.Count - 1)
            itm = lv1.ListItems.Item(k)
            If (itm.ImageIndex <> 2) Then
                itm.ImageIndex = 2
                b = True
            End If
        Next k
        If (b = True) Then pause(400)
        '
        bUseTrsGrSnr = (trsSnr_index >= 0)
        If (bUseTrsGrSnr) Then
            '
            Using frmTrs As New trsselectF
            With frmTrs
                res2 = .ShowDialog()
                If (res2 <> Windows.Forms.DialogResult.OK) Then GoTo Ende
                '
                TrsTyp = CStr(GetSetting(AppTitle, "xSettings", "tTyp2", "0C"))
                bTmp = CStr(GetSetting(AppTitle, "xSettings", "trsReverse", "0")) = "1"
                bError = CStr(GetSetting(AppTitle, "xSettings", "trsCryptoMode", "1")) = "1"
                Select Case (TrsTyp)
                Case "00", "0C"
                    ' For types "00" and "0C" with crypto mode off, the user is asked; only the
                    ' answer No lets the import continue.
                    If (bError = False) Then
                        If (TrsTyp = "00") Then
                            w = lg(55)
                        Else
                            w = lg(56)
                        End If
                        w = w & vbCrLf & lg(54)
                        If MsgBox1(w, vbYesNo + vbQuestion) <> vbNo Then
                            GoTo Ende
                        End If
                    End If
                End Select
                .Close()
            End With
            End Using
            '
        Else
            ' Without a serial column, TrsType is empty and no byte reversal is done.
            TrsTyp = ""
            bTmp = False
        End If
        '
        If (persNum_index >= 0) Then
            ' lstTrsp, hidden since Load, is filled only when a personal-number column is mapped
            ' outside transponder mode; it is used for the exact lookup per row below.
            If Not bUseTrsGrSnr Then
                If (GetPersonalNrAll(lstTrsp) = False) Then GoTo Ende
            End If
        End If
        '
        nTyp = Select_StammTypNr(Me.Text, id, eNeu)
        If (eNeu = True) Then GoTo Ende
        If (nTyp > 4) Then GoTo Ende
        '
        Vorname = ""
        Snr = ""
        PersNum = ""
        Funktion = ""
        Abteilung = ""
        Tpn = ""
        ' Selection is cleared and SortKey set to -1 before the loop addresses the items by index
        ' k.
        lv1.UnSelectAll()
        lv1.SortKey = -1
        pause(100)
        '
        For k = 0 To (lv1.Count - 1)
            itm = lv1.ListItems(k)
            If (bUseTrsGrSnr) Then
                '
                If (persNum_index >= 0) Then
                    PersNum = itm.SubItems(persNum_index).Text
                End If
                Tpn = itm.SubItems(trsSnr_index).Text
                ' The serial must be exactly 8 characters long. An empty value asks whether to
                ' skip the row: Yes goes to NextItem, where the row keeps icon 2 and is not
                ' counted. Any other wrong length always stops the import.
                If Len(Tpn) <> 8 Then
                    '--Fehler: 8-stellige strTrsSnr
                    itm.EnsureVisible()
                    itm.Selected = True
                    itm.Focused = True
                    System.Windows.Forms.Application.DoEvents()
                    s = lg(45)
                    w = using1S(lg(46), s)
                    If (Len(Tpn) = 0) Then
                        w = w & vbCrLf & lg(59)
                        If (MsgBox1(w, vbYesNo + vbQuestion) = vbYes) Then
                            GoTo NextItem
                        Else
                            GoTo Ende
                        End If
                    End If
                    MsgBox1(w, vbExclamation + vbOKOnly)
                    GoTo Ende
                End If
                '
                nHex = valHexStrI(Tpn)
                ' A result of 0 from valHexStrI stops the import, after the row is scrolled into
                ' view and selected.
                If (nHex = 0) Then
                    itm.EnsureVisible()
                    itm.Selected = True
                    itm.Focused = True
                    System.Windows.Forms.Application.DoEvents()
                    s = lg(47)
                    w = using1S(lg(46), s)
                    MsgBox1(w, vbExclamation + vbOKOnly)
                    GoTo Ende
                End If
                If (bTmp) Then
                    ' Reverses the order of the four two-character groups; for example "12345678"
                    ' becomes "78563412".
                    Rev = Mid(Tpn, 7, 2) & Mid(Tpn, 5, 2) & Mid(Tpn, 3, 2) & Mid(Tpn, 1, 2)
                    Tpn = Rev
                End If
                '--ohne Trsponderzuordnung, gefunden = False/True
                ni = -1
                '
            Else
                '--Trsponderzuordnung
                Tpn = ""
                If (persNum_index >= 0) Then
                    PersNum = itm.SubItems(persNum_index).Text
                    If (PersNum <> "") Then
                        ' A personal number found in lstTrsp makes ni >= 0. That row is not
                        ' inserted; it gets icon 3 and counts as found. In transponder mode ni is
                        ' always -1, so every valid row is inserted.
                        ni = lstTrsp.FindStringExact(PersNum, 0)
                    Else
                        ni = -1
                    End If
                Else
                    ni = -1
                End If
                '--mit PersNum: gefunden = False/True
            End If
            '
            If (ni < 0) Then
                '
                Name = itm.SubItems(name_index).Text
                ' An empty name is replaced by a fixed text, so InsertStamm never gets an empty
                ' name.
                If (Name = "") Then Name = (lg(10))
                ' Vorname, Snr, Funktion and Abteilung start as "" before the loop and are set
                ' only when mapped, so unmapped fields stay empty for every row.
                If (vorname_index >= 0) Then
                    Vorname = itm.SubItems(vorname_index).Text
                End If
                If (kartenNr_index >= 0) Then
                    Snr = itm.SubItems(kartenNr_index).Text
                End If
                If (funktion_index >= 0) Then
                    Funktion = itm.SubItems(funktion_index).Text
                End If
                If (abteilung_index >= 0) Then
                    Abteilung = itm.SubItems(abteilung_index).Text
                End If
                '
                If Not InsertStamm(nTyp, id, Name, Vorname, Snr, PersNum, Funktion, Abteilung, TrsTyp, Tpn, eGefunden, ta, lstTrsp, bError) Then
                    '
                    itm.EnsureVisible()
                    itm.Selected = True
                    itm.Focused = True
                    'special exit
                    GoTo Ende
                End If
                ' eGefunden True gives icon 6 and counts the row in nG; otherwise the record is
                ' new, gets icon 5 and counts in nX.
                If (eGefunden) Then
                    itm.ImageIndex = 6
                    nG = nG + 1
                Else
                    itm.ImageIndex = 5
                    nX = nX + 1
                End If
            Else
                itm.ImageIndex = 3
                nG = nG + 1
            End If
            '
NextItem:
            ' Runs once per row so the icons update. Re-entry is blocked by the MousePointer guard
            ' in both click handlers and in FormClosing.
            System.Windows.Forms.Application.DoEvents()
        Next k
        '
        If (nX = 0) Then
            '
            If (ta = 0) Then
                ' No new records (nX = 0): the text depends on ta, which is passed to InsertStamm
                ' for every row and is 0 if never changed. Example: nX = 0, ta = 0, nG = 5 gives
                ' the heading with lg(12), then the found-count line for 5.
                s = lg(11) & ": " & lg(12)
            Else
                s = lg(11) & ": " & using1I(lg(48), ta)
            End If
            If (nG > 0) Then
                If (bUseTrsGrSnr) Then
                    s = s & vbCrLf & using1I(lg(49), nG)
                Else
                    s = s & vbCrLf & using1I(lg(13), nG)
                End If
            End If
            If (ta > 0) Then
                s = s & vbCrLf & lg(15)
            End If
            '
        Else
            ' With nX > 0 the new-record count comes first, then ta in brackets if above 0, then
            ' the found count, then lg(15).
            s = lg(11) & ": " & vbCrLf
            s = s & using1I(lg(14), nX) & vbCrLf
            If (ta > 0) Then
                s = s & "(" & using1I(lg(48), ta) & ")" & vbCrLf
            End If
            If (nG > 0) Then
                If (bUseTrsGrSnr) Then
                    s = s & using1I(lg(49), nG) & vbCrLf
                Else
                    s = s & using1I(lg(13), nG) & vbCrLf
                End If
            End If
            s = s & lg(15)
        End If
        '
        MsgBox1(s, vbOKOnly + vbInformation)
        ' bDone keeps Ende from showing a second summary. After an abort only a short note with nX
        ' appears, and only when nX > 0.
        bDone = True
Ende:
        If Not bDone Then
            '
            If (nX > 0) Then
                s = lg(11) & ": " & vbCrLf
                s = s & using1I(lg(14), nX) & vbCrLf
                s = s & lg(15)
                MsgBox1(s, vbOKOnly + vbInformation)
            End If
            '
        End If
        ' Reached on every exit, including a Cancel in the mapping dialog, so both buttons are
        ' enabled again.
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
    End Sub
    '
    Private Sub clientF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim px As String
        Dim px2 As String
        Dim nx As Integer

        ' The saved size is applied only if it is larger than the designer size. The default is
        ' the current Width or Height, so the first run keeps the size unchanged.
        nx = Val(GetSetting(AppTitle, "xSettings", "ClientWidthP", Width))
        If (nx > Width) Then Width = nx
        nx = Val(GetSetting(AppTitle, "xSettings", "ClientHeightP", Height))
        If (nx > Height) Then Height = nx
        '
        CenterToScreen()
        Me.Text = AppTitle
        '
        lblCount.Text = ""
        lv1.SmallIcons = imgSmallIcons
        lv1.MultiSelect = False
        dlgOpenCSV.DefaultExt = "csv"
        '
        px = lg(3)
        px2 = lg(4)
        ' The two placeholders in the template take the two captions, giving one entry for *.csv
        ' and one for *.*.
        dlgOpenCSV.Filter = using2S("#|*.csv|#|*.*", px, px2)
        '
        cmdOpenCSV.Text = lg(16)
        cmdImp.Text = lg(17)
        cmdEsc.Text = lg(18)
        '
        lstTrsp.Visible = False
        '
        cmdImp.Enabled = False
        '
    End Sub
    '
    Private Sub clientF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '
        If (MousePointer <> MousePointerConstants.vbDefault) Then
            ' Closing is refused with a beep while an operation is running. Otherwise the size is
            ' saved for the next Load.
            Beep()
            eventArgs.Cancel = True
            Exit Sub
        End If
        SaveSetting(AppTitle, "xSettings", "ClientWidthP", Width)
        SaveSetting(AppTitle, "xSettings", "ClientHeightP", Height)
    End Sub
    '
    Private Sub clientF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '
        DisposeClient()
    End Sub


End Class
