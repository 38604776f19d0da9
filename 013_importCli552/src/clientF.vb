''' <summary>
''' Loads a delimited text file into FileListView, checks its nine-column header and each row, and
''' then passes each row to ELS_CLI_2.InsertDevice, marking rows with an image and cell colors by
''' outcome. The open button fills the list through ReadCsvFile and ReadCsvFileX, which also set
''' UseCustomDesc; the import button runs ImportCsvData over the rows already in the list. The
''' MousePointer property doubles as a busy flag, so both button handlers and FormClosing do nothing
''' while it is non-zero. Window size and column widths persist through GetSetting/SaveSetting under
''' the "xSettings" section.
''' </summary>
Friend Class clientF

    ' modifiziertes mousePointer-Property,
    ' weil Default-Cursor verschwindet, wenn MDI-Formular geladen wird
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set by ReadCsvFileX from the header's seventh column and read by ImportCsvData, where True
    ''' makes each row's column 6 text the device description and is also passed on to InsertDevice.
    ''' </summary>
    Private UseCustomDesc As Boolean

    ''' <summary>
    ''' Besides setting the cursor, the stored value works as a busy flag: handlers set 11 on entry,
    ''' reset 0 on exit, and refuse to start while it is non-zero.
    ''' </summary>
    Private Property MousePointer As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal aMousePtr As Integer)

            FormMousePtr = aMousePtr
            ' Only 0, 11 and 13 are accepted; each maps to one cursor, so reading the property
            ' back always returns one of these three codes.
            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11
                    Cursor = Cursors.WaitCursor
                Case 13
                    Cursor = Cursors.AppStarting
                Case Else
                    ' Any other code raises run-time error 5; FormMousePtr has already been
                    ' overwritten with that code.
                    Err.Raise(5)
            End Select

        End Set
    End Property

    ''' <summary>
    ''' DoEvents first lets pending window messages finish; errors from Activate are ignored, so
    ''' callers never see a failure.
    ''' </summary>
    Public Sub xSetFocus()
        System.Windows.Forms.Application.DoEvents()
        On Error Resume Next
        Activate()
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Picks the field separator by counting tabs, commas and semicolons in the trimmed line. Tabs
    ''' win only if they outnumber semicolons; otherwise semicolons win if any exist, then commas; a
    ''' line with none of these falls back to ";". Example: "a;b\tc\td" has 2 tabs and 1 semicolon,
    ''' giving tab; "a,b;c" gives ";".
    ''' </summary>
    Private Function CheckSeparator(ByVal sx As String) As String
        Dim i As Integer
        Dim k As Integer
        Dim [sByte] As Integer
        Dim xTab As Integer = 0
        Dim xScol As Integer = 0
        Dim xComa As Integer = 0
        Dim s As String
        s = Trim(sx)
        k = Len(s)
        For i = 1 To k
            [sByte] = Asc(Mid$(s, i, 1))
            Select Case [sByte]
                Case 9
                    xTab = xTab + 1
                Case 44
                    xComa = xComa + 1
                Case 59
                    xScol = xScol + 1
            End Select
        Next i
        ' Commas are only consulted when there are no semicolons and tabs do not exceed
        ' semicolons, so a comma inside a semicolon line never changes the choice.
        If xTab > xScol Then
            CheckSeparator = vbTab
        Else
            If xScol > 0 Then
                CheckSeparator = ";"
            Else
                If xComa > 0 Then
                    CheckSeparator = ","
                Else
                    CheckSeparator = ";"
                End If
            End If
        End If
    End Function

    ' ==============================================================================================
    ' Prüfung auf unerlaubte Zeichen
    ' ==============================================================================================
    Private Function CheckAscii(ByVal sx As String) As String
        Dim i As Integer
        Dim k As Integer
        Dim [sByte] As Integer
        Dim s As String
        s = Trim(sx)
        k = Len(s)
        ' An empty or all-space line returns "", the same value as a rejected line, so callers
        ' treat blank lines as errors.
        If k = 0 Then
            CheckAscii = ""
            Exit Function
        End If
        For i = 1 To k
            [sByte] = Asc(Mid$(s, i, 1))
            ' Any control character other than tab (code 9) rejects the whole line; otherwise the
            ' trimmed text is returned unchanged.
            If [sByte] < 32 Then
                If [sByte] <> 9 Then
                    CheckAscii = ""
                    Exit Function
                End If
            End If
        Next i
        CheckAscii = s
    End Function

    ''' <summary>
    ''' Unlike CheckAscii this never rejects: every control character, tab included, becomes "." so
    ''' the raw line can be shown in a message box.
    ''' </summary>
    Private Function ConvertAscii(ByVal sx As String) As String
        Dim i As Integer
        Dim k As Integer
        Dim s As String
        s = Trim(sx)
        k = Len(s)
        If k = 0 Then
            ConvertAscii = ""
            Exit Function
        End If
        For i = 1 To k
            If Asc(Mid$(s, i, 1)) < 32 Then
                Mid$(s, i, 1) = "."
            End If
        Next i
        ConvertAscii = s
    End Function

    ' ------------------------------------------------------------------
    ' evtl. Hochkommata limieren
    ' ------------------------------------------------------------------
    Private Function FormatXX(ByVal sx As String) As String
        ' Trims, removes all double quotes and replaces each single quote with ChrW(180); applied
        ' to every header title and cell before it enters the list.
        FormatXX = Replace(Replace(Trim(sx), Chr(34), ""), Chr(39), ChrW(180))
    End Function

    ' ------------------------------------------------------------------
    ' Stringvergleich, der Umlaute berücksichtigt
    ' ------------------------------------------------------------------
    Private Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        ' Compares trimmed texts case-insensitively; ReadCsvFileX uses it only for the alternative
        ' seventh header title.
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    ''' <summary>
    ''' Returns True only when the header passes and every data line was either loaded or skipped
    ''' with OK. Cancel on any bad line returns False, leaving in the list the rows loaded so far.
    ''' </summary>
    Private Function ReadCsvFileX(ByVal f As String) As Boolean

        Dim r As Boolean
        Dim ColOk As Boolean

        Dim SP As Integer

        Dim i As Integer
        Dim m As Integer
        Dim n As Integer

        Dim a() As String
        Dim b() As String

        Dim s As String
        Dim xSep As String

        Dim lvWidth As Integer

        FileListView.Clear(True)

        ' The file is ANSI (Windows-1252), so the umlaut header titles match.
        a = System.IO.File.ReadAllLines(f, System.Text.Encoding.GetEncoding(1252))

        ' ReadAllLines yields an empty array for an empty file, so UBound is -1 and no header
        ' exists.
        i = UBound(a)
        If i = -1 Then
            ReadCsvFileX = False
            Exit Function
        End If

        ' Kopfzeile lesen
        s = CheckAscii(a(0))
        If s = "" Then
            MsgBox(f & vbNewLine & vbNewLine & USINGX.using1I(LOAD_LG.LanguageTexts(7), 1) & vbNewLine & "(" & ConvertAscii(a(0)) & ")", MsgBoxStyle.Exclamation, AppContext.AppTitle)
            ReadCsvFileX = False
            Exit Function
        End If

        ' The separator is decided once from the header and reused for every data line, so a file
        ' that mixes separators fails the field-count check on the differing lines.
        xSep = CheckSeparator(s)
        b = Split(s, xSep)

        ' Reset before each load so a previous file's header variant does not carry over.
        UseCustomDesc = False

        ' MONTAGE-SPEZIAL (!!!)
        ' Buchstabendreher hier schon korrigieren, bevor die Tabellenspalten angelegt werden; 
        ' dazu, 'Einsatzort/Kommission' suchen
        If b.Length = 9 Then
            ' The exact title is replaced by a language text; the alternative title is compared
            ' without case and trim, and switches on UseCustomDesc instead of renaming.
            ColOk = (b(6) = "Einsatzort/Kommission")
            If ColOk Then
                b(6) = LOAD_LG.LanguageTexts(14)
            Else
                ' Guard-spezifischer Header OHNE EO-Spalte
                ColOk = StrEqual(b(6), "Raumbezeichnung")
                ' Any nine-field header whose seventh field is not the exact first title sets
                ' UseCustomDesc, before the remaining titles are checked.
                UseCustomDesc = True
            End If
            If ColOk Then
                ' All other eight titles must match exactly, case and umlauts included, which is
                ' why the file is decoded as code page 1252; only on a full match is r set and the
                ' titles replaced by language texts.
                If b(0) = "G.-Serien-Nr." Then
                    If b(1) = "G.-Typ" Then
                        If b(2) = "Körper-Nr." Then
                            If b(3) = "A-Länge" Then
                                If b(4) = "I-Länge" Then
                                    If b(5) = "Bauart" Then
                                        If b(7) = "Händler" Then
                                            If b(8) = "Version" Then
                                                r = True

                                                b(0) = LOAD_LG.LanguageTexts(8)
                                                b(1) = LOAD_LG.LanguageTexts(9)
                                                b(2) = LOAD_LG.LanguageTexts(10)
                                                b(3) = LOAD_LG.LanguageTexts(11)
                                                b(4) = LOAD_LG.LanguageTexts(12)
                                                b(5) = LOAD_LG.LanguageTexts(13)
                                                b(7) = LOAD_LG.LanguageTexts(15)
                                                b(8) = LOAD_LG.LanguageTexts(16)

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' r stays False for a wrong field count, a wrong title or a wrong seventh column, so all
        ' these cases give the same message.
        If Not r Then
            MsgBox(f & vbNewLine & vbNewLine & USINGX.using1I(LOAD_LG.LanguageTexts(7), 1) & vbNewLine & "(" & ConvertAscii(a(0)) & ")", MsgBoxStyle.Exclamation, AppContext.AppTitle)
            ReadCsvFileX = False
            Exit Function
        End If

        ' m is the header's last index (8), and every data line must split into exactly m+1
        ' fields.
        m = UBound(b)
        For n = 0 To m
            s = FormatXX(b(n))
            ' Widths saved per column index by FormClosing are reused and clamped to 50..200; a
            ' missing setting gives 120, a stored 30 gives 50 and a stored 260 gives 200.
            lvWidth = valI(GetSetting(AppContext.AppTitle, "xSettings", "lvColWidth" & n, "120"))
            If lvWidth < 50 Then lvWidth = 50
            If lvWidth > 200 Then lvWidth = 200
            FileListView.ColumnHeaders.Add(s, lvWidth)
        Next n

        ' Data starts at index 1; messages report i + 1 so the number is the 1-based line in the
        ' file.
        For i = 1 To UBound(a)
            s = CheckAscii(a(i))
            ' OK skips this line and goes on; Cancel aborts the whole load.
            If s = "" Then
                If MsgBox(f & vbNewLine & vbNewLine & USINGX.using1I(LOAD_LG.LanguageTexts(7), i + 1) & vbNewLine & "(" & ConvertAscii(a(i)) & ")", vbCritical + vbQuestion + vbOKCancel, AppContext.AppTitle) = vbCancel Then
                    ReadCsvFileX = False
                    Exit Function
                Else
                    GoTo xNextLine
                End If
            End If

            b = Split(s, xSep)
            ' Test: Zeilenlänge == Kopfzeilenlänge ?
            If UBound(b) <> m Then
                ' A line with more or fewer fields than the header is handled like a line with
                ' control characters.
                If MsgBox(f & vbNewLine & vbNewLine & USINGX.using1I(LOAD_LG.LanguageTexts(7), i + 1) & vbNewLine & "(" & ConvertAscii(a(i)) & ")", vbCritical + vbQuestion + vbOKCancel, AppContext.AppTitle) = vbCancel Then
                    ReadCsvFileX = False
                    Exit Function
                Else
                    GoTo xNextLine
                End If
            End If

            ' Zeile ist o.k.
            s = FormatXX(b(0))
            ' The first field becomes the item text with image 2; the returned index addresses the
            ' subitems filled below.
            SP = FileListView.ListItems.Add(s, 2).Index

            For n = 1 To m
                s = FormatXX(b(n))
                ' For rows whose second column is "11", the fifth-column value "Knaufzylinder" is
                ' replaced by a language text; other values pass unchanged.
                If n = 5 Then
                    If b(1) = "11" Then
                        If s = "Knaufzylinder" Then s = LOAD_LG.LanguageTexts(18)
                    End If
                End If
                FileListView.xSubItems(SP, n) = s
            Next n

' Skipped lines jump here, so the row is never added to the list.
xNextLine:
        Next i

        ReadCsvFileX = True

    End Function

    ''' <summary>
    ''' Any run-time error from ReadCsvFileX, such as an unreadable file, is shown with its number
    ''' in hex and decimal; the function then returns its default False.
    ''' </summary>
    Private Function ReadCsvFile(ByVal f As String) As Boolean

        On Error GoTo xErr
        ReadCsvFile = ReadCsvFileX(f)
xExit:
        Exit Function
xErr:
        Dim E As Integer
        Dim txt As String
        E = Err.Number
        txt = Err.Description
        ' Language text 39 receives the hex and decimal error number; the error description
        ' follows on a new line.
        MsgBox(USINGX.using2S(LOAD_LG.LanguageTexts(39), Hex(E), E) & vbNewLine & txt, MsgBoxStyle.Exclamation, AppContext.AppTitle)
        Resume xExit

    End Function

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' DlgPath is Static, so the folder of the last chosen file is kept between clicks and the
    ''' setting is read only once.
    ''' </summary>
    Private Sub cmdOpenCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenCSV.Click

        Static DlgPath As String = ""
        Dim DlgResult As System.Windows.Forms.DialogResult
        Dim bRead As Boolean

        ' Busy guard: a click during a running load or import is ignored.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11

        ' The first use takes the last saved folder, defaulting to AppDir0, and falls back to
        ' AppDir when that folder no longer exists.
        If DlgPath = "" Then
            DlgPath = GetSetting(AppContext.AppTitle, "xSettings", "LastOpenDir", AppContext.AppDir0)
            If Not System.IO.Directory.Exists(DlgPath) Then
                DlgPath = AppContext.AppDir
            End If
        End If

        With dlgOpenCSV
            .Title = LOAD_LG.LanguageTexts(4)
            .RestoreDirectory = False
            .ShowReadOnly = False
            .InitialDirectory = DlgPath
            .Multiselect = False
            DlgResult = .ShowDialog()
            If DlgResult = Windows.Forms.DialogResult.OK Then
                ' Removes the first case-insensitive occurrence of the bare file name from the
                ' full path, leaving the folder with its trailing separator, which is then saved
                ' as the next start folder.
                DlgPath = Replace(.FileName, .SafeFileName, "", 1, 1, CompareMethod.Text)
                SaveSetting(AppContext.AppTitle, "xSettings", "LastOpenDir", DlgPath)
                ' The process's current drive and directory are set back to AppDir0 after the
                ' dialog; ChDrive is called only when the second character is a colon.
                If Mid(AppContext.AppDir0, 2, 1) = ":" Then ChDrive(AppContext.AppDir0) ' a path with a drive letter
                ChDir(AppContext.AppDir0)
                lblCount.Text = ""
                ' The list is cleared and DoEvents repaints it before the file is read, so the old
                ' rows vanish even if reading then fails.
                FileListView.Clear(False)
                System.Windows.Forms.Application.DoEvents()
                If ReadCsvFile(.FileName) Then
                    bRead = True
                End If
            End If
        End With

        ' The count label is refreshed even when the dialog was cancelled, showing whatever the
        ' list holds.
        lblCount.Text = USINGX.using1I(LOAD_LG.LanguageTexts(17), FileListView.Count)
        ' The import button is only re-evaluated after a file was chosen. A list whose loading
        ' was cancelled leaves it disabled.
        If DlgResult = Windows.Forms.DialogResult.OK Then
            cmdImp.Enabled = bRead AndAlso (FileListView.Count > 0)
        End If

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Same busy guard as the open button; any error escaping ImportCsvData is reported here and
    ''' the cursor is reset at xExit.
    ''' </summary>
    Private Sub cmdImp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImp.Click
        Dim ErrNr As Integer
        Dim txt As String

        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11

        On Error GoTo xErr
        ImportCsvData()

xExit:
        MousePointer = 0
        Exit Sub
xErr:
        ErrNr = Err.Number
        txt = Err.Description
        MsgBox(USINGX.using2S(LOAD_LG.LanguageTexts(39), Hex(ErrNr), ErrNr) & vbNewLine & txt, MsgBoxStyle.Exclamation, AppContext.AppTitle)
        ' ImportCsvData disables both buttons at its start, so after an error they must be
        ' re-enabled here.
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
        Resume xExit

    End Sub

    ''' <summary>
    ''' Accepts only exact strings: 27 and the multiples of 5 from 30 to 170; with IsInsideLength it
    ''' also accepts 10, 12, 15, 17, 20, 22 and 25. Example: "35" passes either way, "15" only as an
    ''' inside length, "33" and "035" never.
    ''' </summary>
    Private Function IsValidLength(ByVal xx As String, ByVal IsInsideLength As Boolean) As Boolean
        Dim i As Integer
        If IsInsideLength Then
            Select Case xx
                Case "10", "12", "15", "17", "20", "22", "25"
                    IsValidLength = True
                    Exit Function
            End Select
        End If
        If xx = "27" Then
            IsValidLength = True
        Else
            ' Compares against CStr(i), so leading zeros or spaces make a value invalid.
            For i = 30 To 170 Step 5
                If CStr(i) = xx Then
                    IsValidLength = True
                    Exit Function
                End If
            Next i
            IsValidLength = False
        End If
    End Function

    ''' <summary>
    ''' Runs two passes over the list: first it resets every row to image 2 and uncolored cells,
    ''' then it checks each row and inserts it, marking the outcome. SQ counts inserts, ES rows
    ''' InsertDevice did not insert without rfiX, and XS rows that failed the local checks; together
    ''' they build the closing summary.
    ''' </summary>
    Private Sub ImportCsvData()

        Dim SQ As Integer ' SQ: success-F
        Dim ES As Integer ' ES: extended-success-F
        Dim XS As Integer ' XS: error-Zaehler

        Dim DontCloseX As Boolean ' DontClose: bEscape
        Dim bSuccess As Boolean
        Dim nbr_exists As Integer
        Dim myQue As String

        Dim w1 As String
        Dim w2 As String
        Dim w3 As String
        Dim w4 As String
        Dim w5 As String
        Dim l1 As String
        Dim l2 As Integer
        Dim LV As System.Windows.Forms.ListViewItem
        Dim IsInsertPossible(2) As Boolean

        Dim ItemImage As Integer

        ' Both buttons stay disabled for the whole import; every exit path, including the error
        ' handler in cmdImp_Click, enables them again.
        cmdOpenCSV.Enabled = False
        cmdImp.Enabled = False
        System.Windows.Forms.Application.DoEvents()

        Dim ixNbr As Integer ' 0 ' Spaltenindizes
        Dim ixDesc As Integer ' 1 '            "
        Dim ixType As Integer ' 2 '            "
        Dim ixOutL As Integer ' 3 '            "
        Dim ixInsL As Integer ' 4 '            "
        Dim ixObjN As Integer ' 6 '            "
        Dim ixResl As Integer ' 8 '            "

        ' Fixed column positions of the nine-column header; column 5 is read directly by index
        ' further down.
        ixNbr = 0
        ixDesc = 1
        ixType = 2
        ixOutL = 3
        ixInsL = 4
        ixObjN = 6
        ixResl = 8

        ' Without a logged user nothing is checked or inserted, and ImportCsvData2 only re-enables
        ' the buttons because ES is still 0.
        If Not ELS_CLI_2.GetLoggedUser() Then GoTo ImportCsvData2

        Dim Laenge As String
        Dim Objekt As String
        Dim RowError As Boolean
        Dim isX As Boolean
        Dim rfiX As Boolean

        Dim xCount As Boolean
        Dim i As Integer
        Dim m As Integer
        Dim PreError As Boolean

        w5 = ""
        l1 = ""
        Objekt = "0"
        Laenge = "0"

        ' The sort key is cleared so the positions walked by index do not change while images are
        ' updated.
        FileListView.UnSelectAll()
        ' SortierRichtung (0=asc, 1=des) und SpaltenIndex der Sortierspalte
        FileListView.SortKey = -1

        ' PreError is set when any row still carries an image from an earlier import, so a
        ' repeated import visibly resets first.
        PreError = False
        For i = 0 To FileListView.Count - 1
            LV = FileListView.ListItems(i)
            If LV.ImageIndex <> 2 Then
                LV.ImageIndex = 2
                PreError = True
            End If
            ' Subitem colors only take effect while UseItemStyleForSubItems is False; turning it
            ' back on makes the row show the item style again.
            LV.UseItemStyleForSubItems = False
            For m = 0 To LV.SubItems.Count - 1
                If LV.SubItems(m).BackColor <> FileListView.BackColor Then
                    LV.SubItems(m).BackColor = FileListView.BackColor
                End If
            Next m
            LV.UseItemStyleForSubItems = True
        Next i

        ' The 400 ms pause keeps the reset rows on screen briefly before the new results are
        ' drawn.
        If PreError Then
            pause(400)
        End If


        For i = 0 To FileListView.Count - 1

            LV = FileListView.ListItems(i)

            ' Both flags start True for each row; flag 1 covers the serial number and flag 2 the
            ' type code.
            IsInsertPossible(1) = True
            IsInsertPossible(2) = True
            RowError = False

            ' Seriennummer sollte jedenfalls 8-stellig hex sein
            ' 1. Check (Länge) der Seriennummer
            w1 = Trim(LV.SubItems(ixNbr).Text)
            ' The serial must be exactly 8 characters and parse as hex: "0012ABCF" passes,
            ' "12ABCF" and "0012ABCG" fail.
            If Len(w1) <> 8 Then IsInsertPossible(1) = False
            ' 2. Check (hex) der Seriennummer
            If IsInsertPossible(1) = True Then
                If Not IsNumeric("&H" & w1) Then IsInsertPossible(1) = False
            End If

            isX = False
            ' isX is True when column 8 ends with "XL"; for some codes it raises l2.
            isX = (Microsoft.VisualBasic.Strings.Right(LV.SubItems(ixResl).Text, 2) = "XL")

            ' hier: w2 = Modulgehäuse (GTE-Laenge)
            w2 = Trim(LV.SubItems(ixType).Text)
            ' Removes the first case-sensitive "GTE-" from column 2, so "GTE-30" gives l1 = "30";
            ' text without the prefix is kept as is.
            l1 = Replace(w2, "GTE-", "", 1, 1, vbBinaryCompare)
            xCount = False
            w3 = Trim(LV.SubItems(ixDesc).Text)
            ' The code in column 1 selects the numeric value l2, the description w5 and the image
            ' used when the insert does not succeed.
            Select Case w3
                Case "04"       ' Topsafe PG1-Lang 0G1-W; 0G1-M2; 0G1-M3; ????
                    If isX Then
                        l2 = 2000
                    Else
                        l2 = 500
                    End If
                    w5 = Format2("PG1", l1)
                    ItemImage = 5

                Case "08"       ' Topsafe PG1-Kurz W1-1 W1-2
                    l2 = 3000
                    w5 = "PDA"
                    ItemImage = 6

                Case "11"
                    If isX Then
                        l2 = 3000
                    Else
                        l2 = 500
                    End If
                    w5 = Format2(LOAD_LG.LanguageTexts(18), l1)
                    ItemImage = 7

                Case "12"
                    If isX Then
                        l2 = 3000
                    Else
                        l2 = 1000
                    End If
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 8

                Case "13"
                    If isX Then
                        l2 = 3000
                    Else
                        l2 = 500
                    End If
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 9

                Case "15"
                    l2 = 1000
                    w5 = Format2("ELS-P", l1)
                    ItemImage = 10

                Case "16"
                    l2 = 32000
                    w5 = Format2("SOLTEDOR butler", l1)
                    ItemImage = 11


                Case "21"
                    ' Only codes "21" and "22" set xCount, which later sends l1 alone instead of
                    ' the three-part value.
                    xCount = True
                    l2 = 3000
                    w5 = Format2("Guardian", l1)
                    ItemImage = 15


                Case "22"
                    xCount = True
                    l2 = 3000
                    w5 = Format2("Guardian Online", l1)
                    ItemImage = 15


                ' These groups take their description from column 5 instead of a fixed name.
                Case "26", "2E", "2F"
                    l2 = 3000
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 12

                Case "2D"
                    l2 = 0
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 17

                Case "32", "34"
                    l2 = 1000
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 12

                Case "36", "3E", "3F"
                    l2 = 3000
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 12

                Case "3C"
                    l2 = 32000
                    w5 = Format2(Trim(LV.SubItems(5).Text), l1)
                    ItemImage = 12

                Case "40"
                    l2 = 1000
                    w5 = Format2("Protector Basic", l1)
                    ItemImage = 13


                Case "41"
                    l2 = 3000
                    w5 = Format2("Protector Basic-plus", l1)
                    ItemImage = 13


                Case "47"
                    l2 = 3000
                    w5 = Format2("ELS Pro", l1)
                    ItemImage = 16


                Case "48"
                    l2 = 3000
                    w5 = Format2("ELS Pro", l1)
                    ItemImage = 16


                Case "28"
                    l2 = 3000
                    w5 = Format2("Guard Online", l1)
                    ItemImage = 15


                Case "49"
                    l2 = 3000
                    w5 = Format2("Protector", l1)
                    ItemImage = 13


                Case "4B"
                    l2 = 3000
                    w5 = Format2("Protector Online", l1)
                    ItemImage = 13


                Case "4D"
                    l2 = 3000
                    w5 = Format2("Protector BS", l1)
                    ItemImage = 13


                Case "4F"
                    l2 = 3000
                    w5 = Format2("Protector BS Online", l1)
                    ItemImage = 13


                Case Else
                    ' An unknown code blocks the insert and later colors the code cell red.
                    IsInsertPossible(2) = False
                    ItemImage = 2
            End Select

            ' Objekt and Laenge default to "0" whenever the length cells are not numeric or not in
            ' the accepted set.
            Objekt = "0"
            w4 = Trim(LV.SubItems(ixOutL).Text)
            ' Only the first ".0" or ".5" is removed, so "45.5" and "45.0" both become "45"; other
            ' decimals stay and then fail IsValidLength.
            w4 = Replace(w4, ".0", "", 1, 1, vbBinaryCompare)
            w4 = Replace(w4, ".5", "", 1, 1, vbBinaryCompare)
            If IsNumeric(w4) = True Then
                If IsValidLength(w4, False) Then Objekt = w4
            End If


            Laenge = "0"
            w4 = Trim(LV.SubItems(ixInsL).Text)
            w4 = Replace(w4, ".0", "", 1, 1, vbBinaryCompare)
            w4 = Replace(w4, ".5", "", 1, 1, vbBinaryCompare)
            If IsNumeric(w4) = True Then
                If IsValidLength(w4, True) Then Laenge = w4
            End If

            ' Both flags must hold; the type code and serial checks are independent, so a row can
            ' fail on both.
            If IsInsertPossible(1) = True And IsInsertPossible(2) = True Then
                ' With the alternative header, column 6 text replaces the description built from
                ' the code.
                If UseCustomDesc Then
                    w5 = Trim(LV.SubItems(ixObjN).Text)
                End If
                ' Example: outer length "45", inner "12.5" and type "GTE-30" give myQue =
                ' "45;12;30", or just "30" for codes "21" and "22".
                If xCount Then
                    myQue = l1
                Else
                    myQue = Objekt & ";" & Laenge & ";" & l1
                End If
                ' A False return stops the whole import at this row: it is scrolled into view and
                ' selected, and the summary below is skipped.
                If Not ELS_CLI_2.InsertDevice(w3, w1, w5, myQue, l2, bSuccess, nbr_exists, UseCustomDesc, rfiX) Then
                    LV.EnsureVisible()
                    LV.Selected = True
                    LV.Focused = True

                    GoTo ImportCsvData2
                End If
                ' Success gets image 14; when rfiX is set the row gets image 4 and is not counted
                ' in ES.
                If bSuccess Then
                    LV.ImageIndex = 14
                    SQ = SQ + 1
                Else
                    If rfiX Then
                        LV.ImageIndex = 4       ' microsoft/!attention
                    Else
                        LV.ImageIndex = ItemImage

                        ES = ES + 1
                    End If
                End If
            Else
                ' Rows failing the local checks are not sent; only the failing cells turn red,
                ' which requires per-subitem styling.
                LV.UseItemStyleForSubItems = False
                If IsInsertPossible(1) = False Then
                    RowError = True
                    LV.SubItems(ixNbr).BackColor = System.Drawing.Color.Red
                End If
                If IsInsertPossible(2) = False Then
                    RowError = True
                    LV.SubItems(ixDesc).BackColor = System.Drawing.Color.Red
                End If
                ' Image 4 here marks rows that failed the local checks; XS counts them.
                LV.ImageIndex = 4
                XS = XS + 1
            End If

            ' Only rows that passed the local checks yield to the message loop, keeping the list
            ' repainting during inserts.
            If Not RowError Then System.Windows.Forms.Application.DoEvents()

        Next i

        ' Anzeigen:
        If ES = 0 Then
            ' With ES at 0, nbr_exists chooses between language text 21 and a message carrying its
            ' number.
            If nbr_exists = 0 Then
                w1 = LOAD_LG.LanguageTexts(20) & ": " & LOAD_LG.LanguageTexts(21)
            Else
                w1 = LOAD_LG.LanguageTexts(20) & ": " & USINGX.using1I(LOAD_LG.LanguageTexts(40), nbr_exists)
            End If
            If SQ > 0 Then
                w1 = w1 & vbNewLine & USINGX.using1I(LOAD_LG.LanguageTexts(22), SQ)
            End If
            If XS > 0 Then
                w1 = w1 & vbNewLine & USINGX.using1I(LOAD_LG.LanguageTexts(23), XS)
            End If
            If nbr_exists > 0 Then
                w1 = w1 & vbNewLine & LOAD_LG.LanguageTexts(25)
            End If
        Else
            ' Any ES row switches to a longer summary that lists ES first and always ends with
            ' language text 25.
            w1 = LOAD_LG.LanguageTexts(20) & ": " & vbNewLine
            w1 = w1 & USINGX.using1I(LOAD_LG.LanguageTexts(24), ES) & vbNewLine
            If nbr_exists > 0 Then
                w1 = w1 & "(" & USINGX.using1I(LOAD_LG.LanguageTexts(40), nbr_exists) & ")" & vbNewLine
            End If
            If SQ > 0 Then w1 = w1 & USINGX.using1I(LOAD_LG.LanguageTexts(22), SQ) & vbNewLine
            If XS > 0 Then w1 = w1 & USINGX.using1I(LOAD_LG.LanguageTexts(23), XS) & vbNewLine
            w1 = w1 & LOAD_LG.LanguageTexts(25)

        End If

        MsgBox(w1, MsgBoxStyle.Information, AppContext.AppTitle)

        ' Marks the full summary as shown so ImportCsvData2 does not show a second ES message.
        DontCloseX = True

' Reached at the normal end, when no user is logged in, or when InsertDevice returned False.
ImportCsvData2:

        ' After an InsertDevice failure, rows already counted in ES are still reported with a
        ' shorter message.
        If Not DontCloseX Then
            If ES > 0 Then
                ' ExtendedSuccess -Errors:
                w1 = LOAD_LG.LanguageTexts(20) & ": " & vbNewLine
                w1 = w1 & USINGX.using1I(LOAD_LG.LanguageTexts(24), ES) & vbNewLine
                w1 = w1 & LOAD_LG.LanguageTexts(25)
                MsgBox(w1, MsgBoxStyle.Information, AppContext.AppTitle)
            End If
        End If

        ' Re-enables both buttons on every path, so import can be repeated on the same list.
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True

    End Sub

    ''' <summary>
    ''' Saved width and height are only applied when larger than the designer size, so the form can
    ''' grow but never shrink below it.
    ''' </summary>
    Private Sub clientF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim w As Integer

        ' Val yields 0 for a non-numeric setting, which is never larger than the current size and
        ' so leaves it unchanged.
        w = Val(GetSetting(AppContext.AppTitle, "xSettings", "ClientWidthP", CStr(Me.Width)))
        If w > Me.Width Then
            Me.Width = w
        End If

        w = Val(GetSetting(AppContext.AppTitle, "xSettings", "ClientHeightP", CStr(Me.Height)))
        If w > Me.Height Then
            Me.Height = w
        End If

        CenterToScreen()

        Me.Text = AppContext.AppTitle
        lblCount.Text = ""

        FileListView.SmallIcons = imgSmallIcons
        FileListView.MultiSelect = False

        ' Spaltenüberschriften anlegen (eine dummy)
        FileListView.ColumnHeaders.Add(LOAD_LG.LanguageTexts(2))
        ' A single placeholder column and row with image 4 are shown until a file is loaded; the
        ' one-column state also keeps FormClosing from saving widths.
        FileListView.ListItems.Add(LOAD_LG.LanguageTexts(3), 4)

        FileListView.FitColumnWidth0(0, 500)

        ' SortierRichtung (0=asc, 1=des) und SpaltenIndex der Sortierspalte
        FileListView.Sorting = SortOrder.Descending
        ' Descending sort on column 0; ImportCsvData clears the sort key before walking rows.
        FileListView.SortKey = 0


        With dlgOpenCSV
            .DefaultExt = "csv"
            Dim w1 As String = LOAD_LG.LanguageTexts(5)
            Dim w2 As String = LOAD_LG.LanguageTexts(6)
            ' Two language texts are passed with the filter pattern for CSV files and all files.
            .Filter = USINGX.using2S$("#|*.csv|#|*.*", w1, w2)
        End With

        cmdOpenCSV.Text = LOAD_LG.LanguageTexts(26)
        cmdImp.Text = LOAD_LG.LanguageTexts(27)
        cmdEsc.Text = LOAD_LG.LanguageTexts(28)

        ' Import stays unavailable until cmdOpenCSV_Click loads at least one row.
        cmdImp.Enabled = False

    End Sub

    Private Sub clientF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused with a beep while a load or import is running.
        If MousePointer <> 0 Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If

        ' aktuelle Fenstergeometrie speichern
        SaveSetting(AppContext.AppTitle, "xSettings", "ClientWidthP", CStr(Me.Width))
        SaveSetting(AppContext.AppTitle, "xSettings", "ClientHeightP", CStr(Me.Height))

        ' Column widths are saved only when a real file header exists; ReadCsvFileX reads them
        ' back by the same index keys.
        If FileListView.ColumnHeaders.Count > 1 Then
            Dim cx As Integer
            For cx = 0 To FileListView.ColumnHeaders.Count - 1
                SaveSetting(AppContext.AppTitle, "xSettings", "lvColWidth" & cx, CStr(FileListView.Columns(cx).Width))
            Next cx
        End If


    End Sub

    ''' <summary>
    ''' Runs only after a close was allowed, so AppContext is told the form is gone.
    ''' </summary>
    Private Sub clientF_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        AppContext.DisposeClient()
    End Sub

End Class
