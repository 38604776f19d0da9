' Prints the rows of a list view control as a paginated table. Print_ListView_lv confirms the job
' with the user, writes the chosen rows to a tab-delimited temporary file through Print_ListView,
' copies column titles, widths and alignments into the shared PrintInfo record, then hands over to
' PrintTabFile. PrintTabFile creates the fonts, pen and string format, opens the temporary file
' into PrintInfo.XF and starts the shared PrintDocument. Its PrintPage handler reads that file
' line by line, splits each line with BuildArray and draws the header, cells and footer through
' PrintFormat. Select_Printer lets the user pick an installed printer and stores it in
' PrinterDeviceName and on the document's settings.
Option Strict Off
Option Explicit On

Module PRINT_LV
    ''' <summary>
    ''' Print job state shared by Print_ListView_lv, PrintTabFile and the PrintPage handler; the
    ''' three column arrays are used from index 1 to Columns, and index 0 stays unused.
    ''' </summary>
    Private Structure PrintInfoStructure
        ''' <summary>
        ''' File number of the tab-delimited file while the document prints; PrintPage reads its
        ''' rows with LineInput.
        ''' </summary>
        Dim XF As Integer
        ''' <summary>
        ''' Reset to 0 before each job and incremented at the start of every PrintPage call, so the
        ''' first page is 1.
        ''' </summary>
        Dim PageNr As Integer
        Dim Columns As Integer
        Dim Title1 As String
        Dim Title2 As String
        Dim Title3 As String
        Dim ColTitle() As String
        ''' <summary>
        ''' Widths come straight from the list view headers and are used as drawing widths on the
        ''' page; columns of 5 or less are not drawn but still take up their width.
        ''' </summary>
        Dim PixelWidth() As Integer
        Dim ColAlign() As System.Windows.Forms.HorizontalAlignment
    End Structure

    ''' <summary>
    ''' Values for the opt argument of PrintFormat: "F" picks the bold font, anything else the
    ''' normal one.
    ''' </summary>
    Const pr_F As String = "F" 'FETT
    Const pr_N As String = "N" 'Normal
    ''' <summary>
    ''' Mode values for PrintFormat, mapped to near, center and far string alignment.
    ''' </summary>
    Const PRN_LEFT As Integer = 1
    Const PRN_CENTER As Integer = 2
    Const PRN_RIGHT As Integer = 3

    ''' <summary>
    ''' One document is shared by all print calls, so the printer choice and page settings carry
    ''' over between jobs.
    ''' </summary>
    Private WithEvents prnDoc As New System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Created in PrintTabFile before printing and disposed after it; PrintFormat and PrintPage
    ''' rely on them being set while prnDoc.Print runs.
    ''' </summary>
    Private strFmt As System.Drawing.StringFormat
    Private prnFont As System.Drawing.Font
    Private prnFontBold As System.Drawing.Font
    Private prnPen As System.Drawing.Pen
    ''' <summary>
    ''' Set by Select_Printer or the print dialog, and compared with the installed printers to
    ''' preselect one.
    ''' </summary>
    Public PrinterDeviceName As String
    Private PrintInfo As PrintInfoStructure

    ''' <summary>
    ''' Returns the printer name of the shared document; if reading it raises an error, the function
    ''' returns Nothing.
    ''' </summary>
    Public Function Get_Printer_DeviceName() As String
        On Error Resume Next
        Get_Printer_DeviceName = prnDoc.PrinterSettings.PrinterName
        On Error GoTo 0
    End Function

    Public Function Select_Printer() As Boolean
        'W‰hlt einen Drucker aus Select_Printer=False - Fehler oder abbruch

        On Error GoTo ErrorHandler

        Dim DeviceNames() As String
        Dim selectIndex As Integer
        Dim anzDruck As Integer
        Dim I As Integer
        Dim nodX As System.Windows.Forms.ListViewItem
        Dim Key As String

        ' Fills selectF with one entry per installed printer, preselects the remembered or current
        ' printer, and after OK sets both PrinterDeviceName and the document's printer from the
        ' chosen entry.
        With selectF
            .Text = lg(63)
            .lblSelect.Text = lg(64)

            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(lg(65), TMPRECHT1.CPixelsX(5500), System.Windows.Forms.HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
        End With

        anzDruck = 9
        selectIndex = -1
        ' Sized one larger than the printer count, so the last element stays empty; valid indexes
        ' run from 0 to Count-1.
        ReDim DeviceNames(System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count)

        With selectF.lvSelect
            For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                DeviceNames(I) = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(I)
                ' Each item key is built from the pattern "prn-#" and the loop index, which ties
                ' the key to the printer's slot in DeviceNames.
                Key = using1I("prn-#", I)
                nodX = .ListItems.Add(Key, DeviceNames(I), anzDruck)
                'Pr¸fe ob Printerdevice  bereits im Tmprecht.INI vorhanden.
                If DeviceNames(I) = PrinterDeviceName Then
                    selectIndex = I
                End If
            Next I

            If .ListItems.Count > 0 Then
                'Kein Drucker im Tmprecht.INI vorhanden. Pr¸fe ob System Default Drucker vorhanden.
                If selectIndex = -1 Then
                    For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                        ' Falls back to the printer currently set on the shared document when no
                        ' installed name equals PrinterDeviceName.
                        If DeviceNames(I) = prnDoc.PrinterSettings.PrinterName Then
                            selectIndex = I
                            Exit For
                        End If
                    Next
                End If

                If selectIndex >= 0 Then
                    .ListItems(selectIndex).Selected = True
                    .ListItems(selectIndex).EnsureVisible()
                End If
            End If
        End With

        ' Cancel returns False and leaves PrinterDeviceName unchanged.
        If selectF.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
            Exit Function
        End If

        ' The index is read from the fifth character of selectF.Tag onward, just past the
        ' four-character "prn-" prefix; for a Tag of "prn-3", Mid returns "3".
        selectIndex = valI(Mid(selectF.Tag, 5))
        PrinterDeviceName = DeviceNames(selectIndex)
        prnDoc.PrinterSettings.PrinterName = PrinterDeviceName
        Select_Printer = True
L0:
        Exit Function

ErrorHandler:
        ' Any error shows its number and text and returns False through L0.
        MsgBoxDbg(using1I(lg(66), Err.Number) & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume L0
    End Function

    ''' <summary>
    ''' Splits xxx at every tr into xrec(1), xrec(2) and so on. It returns the piece count in found,
    ''' and True only when exactly anz pieces were found. Example: "a", tab, "b", two tabs, "c" with
    ''' anz 4 gives "a", "b", "", "c" and True.
    ''' </summary>
    Private Function BuildArray(ByVal anz As Integer, ByRef xrec() As String, ByVal xxx As String, ByVal tr As String, ByRef found As Integer) As Boolean
        Dim xp As Integer, ixOldPoint As Integer

        xp = 1
        ixOldPoint = 1
        found = 0 'Zeile - wir fangen mit 1 an

        Do
            'sobald ein Zeichen (‹bergabe als String !) gefunden (Byte-Zeichen) wird
            'wird cmd, arg mit dem Teil der Zeile bis zu diesem Zeichen gef¸llt.

            'Point findet das Zeichen (das Zeichen wird nicht verÈndert wie bei Mid)
            xp = InStr(ixOldPoint, xxx, tr, CompareMethod.Text)
            If xp <= 0 Then Exit Do
            found = found + 1

            ' On more than anz pieces it returns False with found one above anz; the extra piece
            ' is not stored, so xrec needs slots only up to anz.
            If found > anz Then Exit Function

            If xp > ixOldPoint Then
                'Ergebnis gefunden
                xrec(found) = Mid(xxx, ixOldPoint, xp - ixOldPoint)
            Else
                ' Two separators in a row produce an empty field instead of being merged.
                xrec(found) = "" 'nichts gefunden - Ergebnis leer
            End If
            ixOldPoint = (xp + 1)
        Loop

        'Befehl aus der Inputzeile holen den Rest der Restlichen Zeile als Info
        'Befehl von Kommano trennen und bis zum Kommano I (Informationen abholen)
        If ixOldPoint <= Len(xxx) Then
            ' Text after the last separator becomes the final field. A line ending in a separator
            ' adds no trailing empty field, and an empty line yields found = 0.
            found = found + 1

            If found > anz Then Exit Function

            xrec(found) = Mid(xxx, ixOldPoint)
        End If

        If found = anz Then BuildArray = True
    End Function

    ''' <summary>
    ''' Grows a run of dashes one at a time until its width in prnFont exceeds xLen, then returns a
    ''' space plus one more dash than that count, so the underline is always wider than the column.
    ''' If 8 dashes first exceed xLen, the result is a space and 9 dashes.
    ''' </summary>
    Private Function GetLineString(ByVal g As System.Drawing.Graphics, ByVal xLen As Integer) As String
        Dim s, ret As String
        Dim I As Integer
        Dim ix As Integer
        Dim size As System.Drawing.SizeF

        I = 1
        Do
            ret = StringS("-", I)
            size = g.MeasureString(ret, prnFont)
            ix = CInt(size.Width)
            If ix > xLen Then
                Exit Do
            End If
            I = I + 1
        Loop

        s = " " & StringS("-", I + 1)
        GetLineString = s
    End Function

    Public Sub Print_ListView_lv(ByVal f As System.Windows.Forms.Form, ByVal lv As galrarel.ctrl_lv, ByVal titl1 As String, ByVal titl2 As String, ByVal TempFile As String, Optional ByVal DisplayPrintDialog As Boolean = False)
        Dim maxFields As Integer
        Dim H1 As Integer
        Dim fntSize As Single
        Dim I As Integer
        Dim selSel As Boolean
        Dim titl3 As String
        Dim pdl As System.Windows.Forms.PrintDialog
        Dim XF As Integer
        Dim HSDATEI As String
        Dim ret As Boolean
        Dim prncap As String
        Dim rec As String

        ' Asks for confirmation, optionally shows the print dialog, writes the rows to AppDir &
        ' TempFile, fills PrintInfo and prints; f stays disabled from the confirmation until
        ' printing returns.
        titl3 = ""
        If prnDoc Is Nothing Then Exit Sub

        Select Case lv.ListItems.Count
            Case 0
                MsgBox1(lg(69), MsgBoxStyle.Information, "")
                Exit Sub

            Case 1
                prncap = lg(70)

            Case Else
                ' With several items, only a selection of more than one row switches to printing
                ' the selection; a single selected row still prints every row, and H1 falls back
                ' to the total count.
                H1 = lv.SelectedItems.Count
                If H1 > 1 Then
                    selSel = True
                Else
                    H1 = lv.ListItems.Count
                End If
                prncap = using1I(lg(71), H1)
        End Select

        If selSel Then
            titl3 = lg(72)
        End If

        rec = using2S(lg(73), titl1, titl2) & vbCrLf & _
           "<" & PrinterDeviceName & ">" & vbCrLf & _
            prncap

        ' The form is re-enabled on each exit below: refusal, dialog cancel, failed export and
        ' after printing.
        f.Enabled = False

        If MsgBox1(rec, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then
            f.Enabled = True
            Exit Sub
        End If

        'wird als Head bei der Druckvorschau angezeigt.
        prnDoc.DocumentName = titl1

        If DisplayPrintDialog Then
            pdl = New System.Windows.Forms.PrintDialog
            pdl.Document = prnDoc
            If pdl.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                pdl = Nothing
                f.Enabled = True
                Exit Sub
            End If
            ' The printer chosen in the dialog is shown in the confirmation of the next job.
            PrinterDeviceName = pdl.PrinterSettings.PrinterName
            pdl = Nothing
        End If

        f.Cursor = System.Windows.Forms.Cursors.WaitCursor
        HSDATEI = AppDir & TempFile
        XF = FreeFile()
        ' The file is written and closed here before PrintTabFile reopens it for reading.
        FileOpen(XF, HSDATEI, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)

        ret = Print_ListView(lv, XF, selSel)
        FileClose(XF)

        If ret = False Then
            f.Enabled = True
            f.Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        maxFields = lv.ColumnHeaders.Count
        fntSize = lv.Font.SizeInPoints

        ReDim PrintInfo.ColTitle(maxFields)
        ReDim PrintInfo.PixelWidth(maxFields)
        ReDim PrintInfo.ColAlign(maxFields)
        With lv
            For I = 0 To maxFields - 1
                ' The leading space matches the space Print_ListView puts before left-aligned cell
                ' text.
                PrintInfo.ColTitle(I + 1) = " " & .ColumnHeaders.Item(I).Text
                PrintInfo.PixelWidth(I + 1) = .ColumnHeaders.Item(I).Width
                PrintInfo.ColAlign(I + 1) = .ColumnHeaders.Item(I).TextAlign
            Next I
        End With

        ' Page numbering restarts for each job because PrintPage increments this before drawing.
        PrintInfo.PageNr = 0
        PrintInfo.Title1 = titl1
        PrintInfo.Title2 = titl2
        PrintInfo.Title3 = titl3
        PrintInfo.Columns = maxFields

        PrintTabFile(HSDATEI, maxFields, fntSize)

        f.Enabled = True
        f.Cursor = System.Windows.Forms.Cursors.Default
        pause(100)
        f.BringToFront()
    End Sub

    ''' <summary>
    ''' Writes one line per row to file XF: all rows, or only the selected ones when mselect is
    ''' True. The first field is the item text and the others are its subitems. Left-aligned fields
    ''' get a leading space, right-aligned ones a trailing space, and centered ones none. A tab
    ''' inside a cell adds an extra field when the line is parsed back.
    ''' </summary>
    Private Function Print_ListView(ByVal lv1 As galrarel.ctrl_lv, ByVal XF As Integer, ByVal mselect As Boolean) As Boolean
        Dim I As Integer
        Dim Field As Integer
        Dim IXO As Boolean
        Dim XCUR As String
        Dim Select_item As Boolean

        For I = 0 To lv1.ListItems.Count - 1
            'Has to be selected?
            If mselect Then
                Select_item = lv1.ListItems.Item(I).Selected
            Else
                Select_item = True
            End If

            If Select_item Then
                'Get the fields from the selected row and turn into a string
                IXO = False
                For Field = 0 To lv1.ColumnHeaders.Count - 1
                    ' A tab goes before every field except the first, so a row of n columns has
                    ' n-1 tabs.
                    If IXO Then Print(XF, vbTab)
                    IXO = True

                    If Field = 0 Then
                        XCUR = lv1.ListItems.Item(I).Text
                    Else
                        XCUR = lv1.ListItems.Item(I).SubItems(Field).Text
                    End If

                    'Format on defined Alignment
                    Select Case lv1.ColumnHeaders.Item(Field).TextAlign
                        Case System.Windows.Forms.HorizontalAlignment.Left
                            Print(XF, " " & XCUR)
                        Case System.Windows.Forms.HorizontalAlignment.Right
                            Print(XF, XCUR & " ")
                        Case Else
                            Print(XF, XCUR)
                    End Select
                Next Field
                PrintLine(XF, "")
            End If
        Next I
        Print_ListView = True
    End Function

    ''' <summary>
    ''' Draws PrnOut in black inside the rectangle x, y, w, h using the shared strFmt, whose
    ''' alignment is set from mode; any other mode keeps the alignment that was last set.
    ''' </summary>
    Private Sub PrintFormat(ByVal g As System.Drawing.Graphics, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal PrnOut As String, ByVal mode As Integer, ByVal opt As String)

        ' DoEvents runs for every drawn string, so the UI processes messages during page
        ' rendering.
        System.Windows.Forms.Application.DoEvents()
        Dim pfont As System.Drawing.Font

        'x = X Position
        'y = Y Position
        'w = Breite, width
        'h = hˆhe, height
        'Mode = draw Mode
        'opt = Fett / Normal - F fett, N = Normal

        If opt = pr_F Then
            pfont = prnFontBold
        Else
            pfont = prnFont
        End If

        Dim rec As System.Drawing.RectangleF = New System.Drawing.RectangleF(x, y, w, h)

        Select Case mode
            Case PRN_LEFT
                strFmt.Alignment = System.Drawing.StringAlignment.Near
            Case PRN_CENTER
                strFmt.Alignment = System.Drawing.StringAlignment.Center
            Case PRN_RIGHT
                strFmt.Alignment = System.Drawing.StringAlignment.Far
        End Select

        g.DrawString(PrnOut, pfont, System.Drawing.Brushes.Black, rec, strFmt) 'HDC of Printer

    End Sub

    Private Sub PrintTabFile(ByVal Printfile As String, ByVal anzcol As Integer, ByVal fsize As Single)
        'Read a ***tab delimeted file XFsize. des File$***

        On Error GoTo ErrorHandler

        ' Creates the drawing objects, sets 50-unit margins in portrait, offers landscape when the
        ' columns are too wide, opens Printfile into PrintInfo.XF and prints. The cleanup at
        ' L_19998 runs after printing, after Cancel and after errors.
        Dim ErrNr As Integer
        Dim ErrDesc As String
        Dim breit, I As Integer
        Dim ret As MsgBoxResult
        Dim lcrec As Integer

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        prnFont = New System.Drawing.Font("Arial", fsize)
        prnFontBold = New System.Drawing.Font("Arial", fsize, Drawing.FontStyle.Bold)
        prnPen = New System.Drawing.Pen(System.Drawing.Color.Black)
        strFmt = New System.Drawing.StringFormat

        ' The default pen width of 1 becomes 0.25 for thin rule lines.
        prnPen.Width = prnPen.Width / 4.0

        With prnDoc.DefaultPageSettings
            .Landscape = False
            .Margins.Left = 50
            .Margins.Right = 50
            .Margins.Top = 50
            .Margins.Bottom = 50
        End With

        ' The sum of all column widths is compared with the paper width less both margins; a paper
        ' width of 827 with 50 on each side leaves 727.
        For I = 1 To anzcol
            lcrec = lcrec + PrintInfo.PixelWidth(I)
        Next
        With prnDoc.DefaultPageSettings
            breit = .PaperSize.Width - (.Margins.Left + .Margins.Right)
        End With

        If lcrec > breit Then
            ' Yes switches to landscape, No keeps portrait, and Cancel skips printing but still
            ' runs the cleanup.
            ret = MsgBox1(lg(75), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "")
            Select Case ret
                Case MsgBoxResult.Yes
                    prnDoc.DefaultPageSettings.Landscape = True
                Case MsgBoxResult.Cancel
                    GoTo L_19998
            End Select
        End If

        PrintInfo.XF = FreeFile()
        ' Must be open before Print, because the PrintPage handler reads rows directly from
        ' PrintInfo.XF.
        FileOpen(PrintInfo.XF, Printfile, OpenMode.Input, OpenAccess.Read, OpenShare.LockReadWrite)

        ' Print raises PrintPage once per page until HasMorePages stays False, so the file and
        ' drawing objects must live until it returns.
        prnDoc.Print()

L_19998:
        ' Errors during cleanup are ignored, including closing a file that was never opened on the
        ' Cancel path.
        On Error Resume Next

        FileClose(PrintInfo.XF)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        strFmt.Dispose()
        strFmt = Nothing
        prnPen.Dispose()
        prnPen = Nothing
        prnFontBold.Dispose()
        prnFontBold = Nothing
        prnFont.Dispose()
        prnFont = Nothing

        Exit Sub

ErrorHandler:
        ' Shows the error and jumps to the cleanup so the fonts and file are still released.
        ErrNr = Err.Number
        ErrDesc = Err.Description
        MsgBoxDbg(using1I(lg(66), ErrNr) & vbCrLf & ErrDesc, MsgBoxStyle.Exclamation, "")
        Resume L_19998

    End Sub

    ''' <summary>
    ''' Draws one page. The header holds the app title, Title1, and Title2 and Title3 when set,
    ''' between two rules. Below come column titles, a dashed underline row and data rows from
    ''' PrintInfo.XF, then a footer with date and page number. Because firstTime and startline are
    ''' local, titles and underlines repeat on every page.
    ''' </summary>
    Private Sub prnDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles prnDoc.PrintPage

        'does the pagebreak
        Dim firstTime As Boolean
        Dim startline As Boolean
        Dim titprinted As Boolean
        Dim PL As Single
        Dim PR As Single
        Dim PT As Single
        Dim lin As String
        Dim lineheight As Single
        Dim ix As Integer
        Dim widthusable As Single
        Dim PrintToMaxChar As Integer
        Dim oldx As Integer
        Dim I, ii As Integer
        Dim CellWidth As Single
        Dim ParseArray() As String
        Dim ArrayCount As Integer
        Dim astyle As Integer
        Dim impdate As String
        Dim lynr As Integer
        Dim Totwidth As Single

        PL = e.MarginBounds.Left   'Left Position/Margin
        PR = e.MarginBounds.Right  'Right Position/Margin
        PT = e.MarginBounds.Top    'Top Position/Margin
        ' Every vertical position is Top plus lynr times lineheight, so lynr counts text lines
        ' from the top margin.
        lineheight = prnFont.GetHeight(e.Graphics)

        widthusable = PR - PL
        PrintToMaxChar = CInt(e.MarginBounds.Height / lineheight) - 1

        PrintInfo.PageNr = PrintInfo.PageNr + 1

        lin = lg(74)
        'Ausgabe der Kopfzeile
        'Zeichne Top Line
        e.Graphics.DrawLine(prnPen, PL, PT, PR, PT)

        lynr = 1
        PT = (e.MarginBounds.Top + (lynr * lineheight))
        PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, TMPRECHT1.AppTitle, PRN_CENTER, pr_F)
        lynr = lynr + 1

        PT = (e.MarginBounds.Top + (lynr * lineheight))
        If PrintInfo.PageNr = -1 Then
            impdate = Format(Now(), "dd.MM.yyyy HH:mm")
            lin = PrintInfo.Title1 & " - " & using1S(lg(67), impdate)
        Else
            lin = PrintInfo.Title1
        End If

        PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, lin, PRN_CENTER, pr_F)
        lynr = lynr + 1

        PT = (e.MarginBounds.Top + (lynr * lineheight))
        If PrintInfo.Title2 <> "" Then
            PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, PrintInfo.Title2, PRN_CENTER, pr_N)
            lynr = lynr + 1
            PT = (e.MarginBounds.Top + (lynr * lineheight))
        End If

        If PrintInfo.Title3 <> "" Then
            PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, PrintInfo.Title3, PRN_CENTER, pr_N)
            lynr = lynr + 1
            PT = (e.MarginBounds.Top + (lynr * lineheight))
        End If

        ' One empty line comes before the second rule, and the table starts two lines below it.
        lynr = lynr + 1
        PT = (e.MarginBounds.Top + (lynr * lineheight))
        e.Graphics.DrawLine(prnPen, PL, PT, PR, PT)

        lynr = lynr + 2
        PT = (e.MarginBounds.Top + (lynr * lineheight))

        ReDim ParseArray(PrintInfo.Columns)
        firstTime = True
        ' The loop stops at end of file before drawing anything, so an empty file prints the page
        ' frame without column titles.
        Do Until EOF(PrintInfo.XF)
            ' The first pass draws the column titles and the second the dashed underlines; only
            ' later passes read lines from the file.
            If firstTime Then
                lin = PrintInfo.ColTitle(1)
                For ii = 2 To PrintInfo.Columns
                    lin = lin & vbTab & PrintInfo.ColTitle(ii)
                Next
                firstTime = False
                startline = True
                titprinted = True
            ElseIf startline Then
                ix = PrintInfo.PixelWidth(1)
                lin = GetLineString(e.Graphics, ix)
                For ii = 2 To PrintInfo.Columns
                    ix = PrintInfo.PixelWidth(ii)
                    lin = lin & vbTab & GetLineString(e.Graphics, ix)
                Next
                startline = False
                titprinted = True
            Else
                lin = LineInput(PrintInfo.XF)
            End If
            BuildArray(PrintInfo.Columns, ParseArray, lin, vbTab, ArrayCount)
            ' BuildArray reports Columns+1 when a line has too many fields, so the count is
            ' clamped and only the first Columns fields are drawn.
            If ArrayCount > PrintInfo.Columns Then ArrayCount = PrintInfo.Columns

            ' An empty line has no fields; it is drawn in bold across the full width with lg(76)
            ' in front.
            If ArrayCount = 0 Then
                lin = lg(76) & lin
                PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, lin, PRN_LEFT, pr_F)
            End If

            Totwidth = PL
            For I = 1 To ArrayCount 'Scan line for fields
                lin = ParseArray(I)
                ' Columns of width 5 or less are not drawn, but Totwidth below still moves on by
                ' their width.
                If PrintInfo.PixelWidth(I) > 5 Then
                    ' Only the underline row (titprinted set, startline already cleared) skips
                    ' truncation; title and data rows are shortened to fit.
                    If titprinted And Not startline Then
                    Else
                        Dim szx As System.Drawing.SizeF
                        szx = e.Graphics.MeasureString(lin, prnFont)
                        ix = CInt(szx.Width)

                        ' Removes trailing characters until the text fits within the column width
                        ' plus 2, but never cuts below 3 characters.
                        Do While ix > (PrintInfo.PixelWidth(I) + 2)
                            'shorten the string
                            oldx = Len(lin)

                            If oldx < 4 Then
                                Exit Do
                            End If

                            lin = Left(lin, oldx - 1)
                            szx = e.Graphics.MeasureString(lin, prnFont)
                            ix = CInt(szx.Width)
                        Loop

                        If lin <> ParseArray(I) Then
                            oldx = Len(lin)

                            If oldx > 2 Then
                                ' Shortened text ends in "..": "Hello World!" trimmed to "Hello
                                ' Worl" becomes "Hello Wo..".
                                Mid(lin, oldx - 1, 2) = ".." 'damit in der druckvorschau erkennbar.
                            End If
                        End If
                    End If

                    ' Titles and underlines are always left-aligned; data cells follow the list
                    ' view column alignment.
                    If titprinted Then
                        astyle = PRN_LEFT
                    Else
                        Select Case PrintInfo.ColAlign(I)
                            Case System.Windows.Forms.HorizontalAlignment.Right
                                astyle = PRN_RIGHT
                            Case System.Windows.Forms.HorizontalAlignment.Left
                                astyle = PRN_LEFT
                            Case Else
                                astyle = PRN_CENTER
                        End Select
                    End If

                    CellWidth = PrintInfo.PixelWidth(I)
                    PrintFormat(e.Graphics, Totwidth, PT, CellWidth, lineheight, lin, astyle, pr_N)
                End If
                Totwidth = Totwidth + (PrintInfo.PixelWidth(I) * 1)
            Next I

            lynr = lynr + 1
            PT = (e.MarginBounds.Top + (lynr * lineheight))
            ' Once lynr passes PrintToMaxChar - 4 the page ends. HasMorePages is set only if rows
            ' remain, and the next call continues from the current file position.
            If lynr > (PrintToMaxChar - 4) Then
                If EOF(PrintInfo.XF) Then
                    Exit Do
                Else
                    e.HasMorePages = True
                    Exit Do
                End If
            End If
            ' Cleared after each row, so only the title and underline rows count as title rows.
            titprinted = False
        Loop

        ' The footer sits at fixed lines from the bottom, however many rows were drawn.
        lynr = PrintToMaxChar - 2
        PT = (e.MarginBounds.Top + (lynr * lineheight))
        e.Graphics.DrawLine(prnPen, PL, PT, PR, PT)

        lynr = lynr + 1
        PT = (e.MarginBounds.Top + (lynr * lineheight))
        lin = Format(Now(), "dd.MM.yyyy HH:mm")
        ' The date on the left and the centered page number share the same footer line.
        PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, lin, PRN_LEFT, pr_N)
        lin = using1I(lg(68), PrintInfo.PageNr)
        PrintFormat(e.Graphics, PL, PT, widthusable, lineheight, lin, PRN_CENTER, pr_N)

    End Sub

End Module
