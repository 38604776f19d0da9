''' <summary>
''' Prints the rows of a list view as a paged table. Print_ListView_lv asks for confirmation, writes
''' the chosen rows as tab-separated lines to a temporary file, copies column titles, widths and
''' alignments into PrintInfo, then hands over to PrintTabFile. PrintTabFile creates the shared
''' fonts, pen and string format, reopens the file into PrintInfo.XF and starts printing; each
''' PrintPage event then reads further lines from that open file until it ends. The fonts, pen and
''' format exist only during that print call and are disposed afterwards, so PrintFormat,
''' GetLineString and the page handler may run only inside it.
''' </summary>
Module PRINT_LV
    Private Const pr_F = "F"
    Private Const pr_N = "N"
    Private Const PRN_LEFT = 1, PRN_CENTER = 2, PRN_RIGHT = 3
    Private WithEvents prnDoc As New System.Drawing.Printing.PrintDocument
    Private strFmt As Drawing.StringFormat
    Private prnFont As Drawing.Font, prnFontBold As Drawing.Font, prnPen As Drawing.Pen
    Public PrinterDeviceName As String
    ''' <summary>
    ''' Shared state between Print_ListView_lv and the page handler. The column arrays are 1-based,
    ''' index 0 is left unused, and XF stays open across all pages of one print job.
    ''' </summary>
    Private PrintInfo As PrintInfoStructure
    Private Structure PrintInfoStructure
        Public XF As Integer
        Public PageNr As Integer
        Public Columns As Integer
        Public Title1, Title2, Title3 As String
        Public ColTitle() As String
        Public PixelWidth() As Integer
        Public ColAlign() As System.Windows.Forms.HorizontalAlignment
    End Structure
    Public Function Get_Printer_DeviceName() As String
        Dim ss As String
        ' Any error while reading the name is ignored, so ss stays Nothing and the function
        ' returns Nothing.
        On Error Resume Next
        ss = prnDoc.PrinterSettings.PrinterName
        On Error GoTo 0
        Get_Printer_DeviceName = ss
    End Function
    Public Function Select_Printer() As Boolean
        On Error GoTo Lerr
        ' pr gets one slot more than there are printers, so indexes 0 to Count-1 are always valid.
        Dim pr() As String, ps As String, i As Integer, ipos As Integer = 9
        Dim icur As Integer = -1
        With selectF
            .Text = lg(63)
            .lblSelect.Text = lg(64)

            .lvSelect.Clear(True)

            .lvSelect.ColumnHeaders.Add(lg(65), CPixelsX(5500), System.Windows.Forms.HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
            ReDim pr(Drawing.Printing.PrinterSettings.InstalledPrinters.Count)
            With selectF.lvSelect
                For i = 0 To Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                    pr(i) = Drawing.Printing.PrinterSettings.InstalledPrinters.Item(i)
                    ps = using1I("prn-#", i)
                    .ListItems.Add(ps, pr(i), ipos)
                    If pr(i) = PrinterDeviceName Then icur = i
                Next i
                If .ListItems.Count > 0 Then
                    ' Preselection order: the printer chosen earlier in PrinterDeviceName, and if
                    ' that is not installed, the printer the document currently uses.
                    If icur = -1 Then
                        For i = 0 To Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                            If pr(i) = prnDoc.PrinterSettings.PrinterName Then
                                icur = i
                                Exit For
                            End If
                        Next i
                    End If
                    If icur >= 0 Then
                        .ListItems.Item(icur).Selected = True
                        .ListItems.Item(icur).EnsureVisible()
                    End If
                End If
            End With
            ' On Cancel the function returns False and both the stored name and the document's
            ' printer stay unchanged.
            If selectF.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Function
            icur = valI(Mid(selectF.Tag, 5))
            PrinterDeviceName = pr(icur)
            prnDoc.PrinterSettings.PrinterName = PrinterDeviceName
            Select_Printer = True
        End With
Lexit:
        Exit Function
Lerr:
        ' Any error shows its number and description and returns False.
        MsgBoxDbg(using1I(lg(66), Err.Number) & vbCrLf & Err.Description, 48, "")
        Resume Lexit
    End Function
    ''' <summary>
    ''' Splits xxx at each tr into xrec(1..found) and returns True only when exactly anz fields
    ''' result. Example with anz = 3 and "a&lt;tab&gt;&lt;tab&gt;b": fields "a", "" and "b", found =
    ''' 3, True. A trailing separator adds no empty field, so "a&lt;tab&gt;" gives found = 1. xrec
    ''' must have at least anz + 1 slots.
    ''' </summary>
    Private Function BuildArray(ByVal anz As Integer, ByRef xrec() As String, ByVal xxx As String, ByVal tr As String, ByRef found As Integer) As Boolean
        Dim p1, pair As Integer
        p1 = 1 : pair = 1
        found = 0
        Do
            p1 = InStr(pair, xxx, tr, vbTextCompare)
            If p1 <= 0 Then Exit Do
            found = found + 1
            ' When there are more fields than anz, it stops early with found = anz + 1 and returns
            ' False; the caller clamps found.
            If found > anz Then Exit Function
            If p1 > pair Then
                xrec(found) = Mid(xxx, pair, p1 - pair)
            Else
                xrec(found) = ""
            End If
            pair = p1 + 1
        Loop
        If pair <= Len(xxx) Then
            found = found + 1
            If found > anz Then Exit Function
            xrec(found) = Mid(xxx, pair)
        End If
        If found = anz Then BuildArray = True
    End Function
    ''' <summary>
    ''' Returns a space followed by one dash more than the smallest count whose measured width
    ''' exceeds xLen. If 10 dashes are the first to exceed it, the result is a space and 11 dashes.
    ''' It uses the shared prnFont, so it works only while PrintTabFile holds the fonts.
    ''' </summary>
    Private Function GetLineString(ByVal g As Graphics, ByVal xLen As Integer) As String
        Dim i As Integer, Zstr As String
        i = 1
        Do
            Zstr = StringS("-", i)
            If CInt(g.MeasureString(Zstr, prnFont).Width) > xLen Then Exit Do
            i = i + 1
        Loop
        Zstr = " " & StringS("-", i + 1)
        GetLineString = Zstr
    End Function

    Public Sub Print_ListView_lv(ByVal f As Form, ByVal lv As galrarel.ctrl_lv, ByVal titl1 As String, ByVal titl2 As String, ByVal TempFile As String, Optional ByVal DisplayPrintDialog As Boolean = False)
        Dim Zstr As String = "", XF As Integer, msg_start As String, dd As String, ss As String, xPrintFile As String
        Dim xmult As Boolean
        If prnDoc Is Nothing Then Exit Sub
        ' With one selected item or none, every row is printed. Only two or more selected items
        ' switch to printing just the selection (xmult), and the count in the message follows that
        ' choice.
        Select Case lv.ListItems.Count
            Case 0
                MsgBox1(lg(69), vbInformation, "")
                Exit Sub
            Case 1
                msg_start = lg(70)
            Case Else
                Dim anz As Integer
                anz = lv.SelectedItems.Count
                If anz > 1 Then
                    xmult = True
                Else
                    anz = lv.ListItems.Count
                End If
                msg_start = using1I(lg(71), anz)
        End Select
        If xmult Then Zstr = lg(72)
        dd = using2S(lg(73), titl1, titl2) & vbCrLf
        dd = dd & "<" & PrinterDeviceName & ">" & vbCrLf & msg_start
        ' The form stays disabled from the question until printing ends, and every exit path below
        ' enables it again.
        f.Enabled = False
        If MsgBox1(dd, vbQuestion + vbYesNo, "") <> vbYes Then
            f.Enabled = True
            Exit Sub
        End If
        prnDoc.DocumentName = titl1
        If DisplayPrintDialog Then
            Dim pdlg As New System.Windows.Forms.PrintDialog
            pdlg.Document = prnDoc
            If pdlg.ShowDialog <> Windows.Forms.DialogResult.OK Then
                pdlg = Nothing : f.Enabled = True : Exit Sub
            Else
                ' The printer chosen in the dialog is also kept for the next confirmation message.
                PrinterDeviceName = pdlg.PrinterSettings.PrinterName
            End If
            pdlg = Nothing
        End If

        f.Cursor = Cursors.WaitCursor
        xPrintFile = AppDir & TempFile
        XF = FreeFile()
        FileOpen(XF, xPrintFile, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        ' Print_ListView always returns True, so this branch is a guard only.
        If Print_ListView(lv, XF, xmult) = False Then
            FileClose(XF)
            f.Enabled = True : f.Cursor = Cursors.Default : Exit Sub
        End If
        FileClose(XF)

        Dim pci As Integer, i As Integer, fsize As Single
        pci = lv.ColumnHeaders.Count
        fsize = lv.Font.SizeInPoints
        With PrintInfo
            ' Arrays get ColumnHeaders.Count + 1 slots, and header i goes to index i + 1 to match
            ' the 1-based fields of BuildArray.
            ReDim .ColTitle(pci)
            ReDim .PixelWidth(pci)
            ReDim .ColAlign(pci)
            For i = 0 To pci - 1
                ' The leading space matches the space Print_ListView puts before left-aligned
                ' cells.
                .ColTitle(i + 1) = " " + lv.ColumnHeaders(i).Text
                .PixelWidth(i + 1) = lv.ColumnHeaders(i).Width
                .ColAlign(i + 1) = lv.ColumnHeaders(i).TextAlign
            Next i
            .PageNr = 0 : .Title1 = titl1 : .Title2 = titl2 : .Title3 = Zstr : .Columns = pci
        End With
        PrintTabFile(xPrintFile, pci, fsize)
        f.Enabled = True : f.Cursor = Cursors.Default
        pause(100)
        f.BringToFront()
    End Sub
    ''' <summary>
    ''' Writes one line per row: cells are separated by tabs, left-aligned cells get a leading space
    ''' and right-aligned cells a trailing one. Column 0 comes from the item text, the others from
    ''' SubItems(j).
    ''' </summary>
    Private Function Print_ListView(ByVal lv1 As galrarel.ctrl_lv, ByVal XF As Integer, ByVal mselect As Boolean) As Boolean
        Dim i, j As Integer, prnString As String
        For i = 0 To lv1.ListItems.Count - 1
            Dim blong As Boolean, xoK As Boolean
            If mselect Then
                xoK = lv1.ListItems(i).Selected
            Else
                xoK = True
            End If
            If xoK Then
                blong = False
                For j = 0 To lv1.ColumnHeaders.Count - 1
                    If blong Then Print(XF, vbTab)
                    blong = True
                    If j = 0 Then
                        prnString = lv1.ListItems(i).Text
                    Else
                        prnString = lv1.ListItems(i).SubItems.Item(j).Text
                    End If
                    Select Case lv1.ColumnHeaders(j).TextAlign
                        Case System.Windows.Forms.HorizontalAlignment.Left : Print(XF, " " & prnString)
                        Case System.Windows.Forms.HorizontalAlignment.Right : Print(XF, prnString & " ")
                        Case Else : Print(XF, prnString)
                    End Select
                Next j
                PrintLine(XF, "")
            End If
        Next i
        Print_ListView = True
    End Function
    ''' <summary>
    ''' Draws one text cell in the rectangle x, y, w, h. Bold is used when opt is "F". Mode 1, 2 or
    ''' 3 sets the alignment on the shared strFmt; any other value keeps the alignment of the
    ''' previous call. DoEvents lets the window repaint between cells.
    ''' </summary>
    Private Sub PrintFormat(ByVal g As Graphics, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal PrnOut As String, ByVal mode As Integer, ByVal opt As String)
        System.Windows.Forms.Application.DoEvents()

        Dim pr_Font As Drawing.Font, rectF As Drawing.RectangleF
        If opt = pr_F Then
            pr_Font = prnFontBold
        Else
            pr_Font = prnFont
        End If
        rectF = New Drawing.RectangleF(x, y, w, h)
        Select Case mode
            Case PRN_LEFT
                strFmt.Alignment = Drawing.StringAlignment.Near
            Case PRN_CENTER
                strFmt.Alignment = Drawing.StringAlignment.Center
            Case PRN_RIGHT
                strFmt.Alignment = Drawing.StringAlignment.Far
        End Select
        g.DrawString(PrnOut, pr_Font, Brushes.Black, rectF, strFmt)
    End Sub

    Private Sub PrintTabFile(ByVal Printfile As String, ByVal anzcol As Integer, ByVal fsize As Single)
        Dim x As Integer, Zstr As String, pr_out As Integer
        Dim ps As MsgBoxResult, SysErr As Integer, SysText As String
        On Error GoTo errprint
        Cursor.Current = Cursors.WaitCursor
        ' Font sizes are divided by 0.72 because the page handler scales drawing by 0.72. For
        ' example, a 9-point list font becomes 12.5 and prints at 9.
        prnFont = New Drawing.Font("Arial", fsize / 0.72F)
        prnFontBold = New Drawing.Font("Arial", fsize / 0.72F, Drawing.FontStyle.Bold)
        prnPen = New Drawing.Pen(Drawing.Color.Black)
        strFmt = New Drawing.StringFormat
        ' Quarters the default pen width, which gives 0.25 for a default pen.
        prnPen.Width = prnPen.Width / 4
        With prnDoc.DefaultPageSettings
            .Landscape = False
            ' Margins are in hundredths of an inch, so 50 gives half an inch on each side.
            .Margins.Left = 50
            .Margins.Right = 50
            .Margins.Top = 50
            .Margins.Bottom = 50
        End With
        Dim xpos, wb As Integer
        For x = 1 To anzcol
            ' xpos totals the column widths (indexes 1..anzcol) for comparison with the printable
            ' paper width.
            xpos = xpos + PrintInfo.PixelWidth(x)
        Next x
        With prnDoc.DefaultPageSettings
            ' Printable width is the paper width minus both margins; a paper 850 wide leaves 750.
            wb = .PaperSize.Width - (.Margins.Left + .Margins.Right)
        End With
        If xpos > wb Then
            ps = MsgBox1(lg(75), vbOKCancel + MsgBoxStyle.AbortRetryIgnore + vbQuestion, "")
            ' Cancel prints nothing, Yes switches to landscape, and any other answer prints in
            ' portrait anyway.
            Select Case ps
                Case MsgBoxResult.Cancel : GoTo PFINISH
                Case MsgBoxResult.Yes : prnDoc.DefaultPageSettings.Landscape = True
            End Select
        End If
        PrintInfo.XF = FreeFile()
        FileOpen(PrintInfo.XF, Printfile, OpenMode.Input, OpenAccess.Read, OpenShare.LockReadWrite)
        ' Print raises PrintPage once per page, and each call keeps reading PrintInfo.XF where the
        ' previous one stopped.
        prnDoc.Print()
PFINISH:
        ' Cleanup runs after printing, after Cancel and after an error, so the file is closed and
        ' the drawing objects are released in every case.
        On Error Resume Next
        FileClose(PrintInfo.XF)
        Cursor.Current = Cursors.Default
        strFmt.Dispose() : prnPen.Dispose() : prnFontBold.Dispose() : prnFont.Dispose()
        strFmt = Nothing : prnPen = Nothing : prnFontBold = Nothing : prnFont = Nothing
        Exit Sub
errprint:
        SysErr = Err.Number : SysText = Err.Description
        MsgBoxDbg(using1I(lg(66), SysErr) & vbCrLf & SysText, 48, "")
        Resume PFINISH
    End Sub
    ''' <summary>
    ''' Draws one page. At the top come a rule, the application title, Title1 and the optional
    ''' Title2 and Title3, then another rule. After that come column titles, a dashed row under each
    ''' column, and data lines from the open file. A rule with date and page number closes the page.
    ''' Row positions are multiples of LineHeight from the top margin.
    ''' </summary>
    Private Sub prnDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles prnDoc.PrintPage
        Dim tmparr() As String, found As Integer, pagesize As Drawing.SizeF
        Dim txtline As String, txtcontent As String, pstring As String
        Dim prtFont As Drawing.Font = prnFont
        Dim xpos As Single = e.MarginBounds.Left
        Dim rightpos As Single = e.MarginBounds.Right
        Dim curXpos, maxxpos As Single, Ypos As Single = e.MarginBounds.Top
        ' Mono's printer graphics place text in points whatever the page unit: the page is drawn in
        ' points scaled to hundredths of an inch (the fonts are larger by as much, PrintTabFile)
        e.Graphics.PageUnit = GraphicsUnit.Point
        ' With this scale, 0.72 points equal one hundredth of an inch, so margin bounds and column
        ' widths can be used directly.
        e.Graphics.ScaleTransform(0.72F, 0.72F)
        Dim LineHeight As Single = prtFont.GetHeight(e.Graphics)
        Dim printWidth As Single
        Dim nlen As Integer
        Dim x, lines_per_page, y, CellLen, alignment As Integer
        Dim querline, spalttitel, newpage As Boolean
        printWidth = rightpos - xpos
        ' One row is kept back. For example, a height of 1000 with LineHeight 20 gives 49; data
        ' rows stop once y exceeds 45, and the footer uses rows 47 and 48.
        lines_per_page = CInt(e.MarginBounds.Height / LineHeight) - 1
        With PrintInfo
            .PageNr += 1
            txtcontent = lg(74)
            e.Graphics.DrawLine(prnPen, xpos, Ypos, rightpos, Ypos)
            y = 1
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, AppTitle, PRN_CENTER, pr_F)
            y = y + 1
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            If .PageNr = -1 Then
                pstring = Format(Now, "dd.MM.yyyy HH:mm")
                txtcontent = .Title1 & " - " & using1S(lg(67), pstring)
            Else
                txtcontent = .Title1
            End If
            PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, txtcontent, PRN_CENTER, pr_F)
            y = y + 1
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            If .Title2 <> "" Then
                PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, .Title2, PRN_CENTER, pr_N)
                y = y + 1
                Ypos = e.MarginBounds.Top + (y * LineHeight)
            End If
            If .Title3 <> "" Then
                PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, .Title3, PRN_CENTER, pr_N)
                y = y + 1
                Ypos = e.MarginBounds.Top + (y * LineHeight)
            End If
            y = y + 1
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            e.Graphics.DrawLine(prnPen, xpos, Ypos, rightpos, Ypos)
            y = y + 2
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            ReDim tmparr(.Columns)
            ' Column titles and the dashed row are repeated at the top of every page, because
            ' newpage is set again on each call.
            newpage = True
            Do While Not EOF(.XF)
                If newpage Then
                    Dim c As Integer
                    txtline = .ColTitle(1)
                    For c = 2 To .Columns
                        txtline = txtline & vbTab & .ColTitle(c)
                    Next c
                    ' Title row: querline and spalttitel are both set, so the title text is
                    ' shortened to fit and drawn left-aligned.
                    newpage = False : querline = True : spalttitel = True
                ElseIf querline Then
                    Dim pix As Integer
                    pix = .PixelWidth(1)
                    txtline = GetLineString(e.Graphics, pix)
                    Dim c As Integer
                    For c = 2 To .Columns
                        pix = .PixelWidth(c)
                        txtline = txtline & vbTab & GetLineString(e.Graphics, pix)
                    Next c
                    ' Dashed row: spalttitel is set without querline, so this row skips shortening
                    ' and is drawn left-aligned.
                    querline = False : spalttitel = True
                Else
                    txtline = LineInput(.XF)
                End If
                BuildArray(.Columns, tmparr, txtline, vbTab, found)
                ' Extra fields beyond the column count are dropped. tmparr is reused across rows,
                ' but only indexes 1..found are read.
                If found > .Columns Then found = .Columns
                ' Only an empty line gives found = 0. It is printed as a bold message row, and no
                ' cells are drawn.
                If found = 0 Then
                    txtcontent = lg(76) & txtline
                    PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, txtcontent, PRN_LEFT, pr_F)
                End If
                curXpos = xpos
                For x = 1 To found
                    txtcontent = tmparr(x)
                    If .PixelWidth(x) > 5 Then
                        If Not (spalttitel And Not querline) Then
                            pagesize = e.Graphics.MeasureString(txtcontent, prtFont)
                            nlen = CInt(pagesize.Width)
                            ' Characters are dropped from the end until the text fits within the
                            ' column width plus 2, or fewer than 4 remain. Shortened text then
                            ' ends in "..": "Hamburg" cut to "Hambu" becomes "Ham..".
                            Do While nlen > (.PixelWidth(x) + 2)
                                CellLen = Len(txtcontent)
                                If CellLen < 4 Then Exit Do
                                txtcontent = Left(txtcontent, CellLen - 1)
                                pagesize = e.Graphics.MeasureString(txtcontent, prtFont)
                                nlen = CInt(pagesize.Width)
                            Loop
                            If txtcontent <> tmparr(x) Then
                                CellLen = Len(txtcontent)
                                If CellLen > 2 Then Mid(txtcontent, CellLen - 1, 2) = ".."
                            End If
                        End If
                        If spalttitel Then
                            alignment = PRN_LEFT
                        Else
                            Select Case .ColAlign(x)
                                Case System.Windows.Forms.HorizontalAlignment.Left : alignment = PRN_LEFT
                                Case System.Windows.Forms.HorizontalAlignment.Right : alignment = PRN_RIGHT
                                Case Else : alignment = PRN_CENTER
                            End Select
                        End If
                        maxxpos = .PixelWidth(x)
                        PrintFormat(e.Graphics, curXpos, Ypos, maxxpos, LineHeight, txtcontent, alignment, pr_N)
                    End If
                    curXpos = curXpos + .PixelWidth(x)
                Next x
                y = y + 1
                Ypos = e.MarginBounds.Top + (y * LineHeight)
                ' When the next row would run into the footer area, the page ends. A further page
                ' is requested only while unread lines remain in the file.
                If y > lines_per_page - 4 Then
                    If EOF(.XF) = False Then e.HasMorePages = True
                    Exit Do
                End If
                ' Only the header rows keep spalttitel, so all data rows use the column alignment
                ' from ColAlign.
                spalttitel = False
            Loop
            ' The footer is always placed at the bottom of the page, even when the data ends
            ' early.
            y = lines_per_page - 2
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            e.Graphics.DrawLine(prnPen, xpos, Ypos, rightpos, Ypos)
            y = y + 1
            Ypos = e.MarginBounds.Top + (y * LineHeight)
            txtline = Format(Now, "dd.MM.yyyy HH:mm")
            PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, txtline, PRN_LEFT, pr_N)
            txtline = using1I(lg(68), .PageNr)
            ' The page-number text is drawn on the same row as the date, centered across the full
            ' width.
            PrintFormat(e.Graphics, xpos, Ypos, printWidth, LineHeight, txtline, PRN_CENTER, pr_N)
        End With
    End Sub
End Module
