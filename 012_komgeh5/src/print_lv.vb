' Prints the rows of a list view control as a paginated table. Print_ListView_lv asks the user to
' confirm and can show a print dialog. It writes the items, either all of them or only the
' selected ones, to a tab-separated temp file and copies column titles, widths and alignments into
' the module-level PrintInfo. PrintTabFile then creates the fonts, pen and StringFormat, sets
' margins and orientation, reopens the temp file for input and calls prnDoc.Print. For each page,
' prnDoc_PrintPage reads lines from that open file number and draws a header, column titles, a
' dashed separator, trimmed cells and a footer, while PrintTabFile disposes the shared drawing
' objects once Print returns.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports System.IO.Directory
Imports System.Drawing.Printing
Imports System.Timers

Module PRINT_LV
    '===== printformat modes
    Private Const pr_F As String = "F" 'bold
    Private Const pr_N As String = "N" 'normal
    ''' <summary>
    ''' Alignment modes for PrintFormat, mapped to StringAlignment Near, Center and Far.
    ''' </summary>
    Private Const PRN_LEFT As Integer = 1
    Private Const PRN_CENTER As Integer = 2
    Private Const PRN_RIGHT As Integer = 3
    ''' <summary>
    ''' Holds the state of one print job, shared between the setup code and the page handler; the
    ''' column arrays are used from index 1 to Columns, and index 0 stays unused.
    ''' </summary>
    Private Structure PrintInfoStructure
        ''' <summary>
        ''' File number of the tab file that the page handler reads with LineInput and EOF.
        ''' </summary>
        Public XF As Integer
        ''' <summary>
        ''' Reset to 0 before each job and incremented at the start of every page, so the first page
        ''' prints as 1.
        ''' </summary>
        Public PageNr As Integer
        Public Columns As Integer
        Public Title1 As String
        Public Title2 As String
        Public Title3 As String
        Public ColTitle() As String
        ''' <summary>
        ''' Taken from the list view column widths and used directly as print column widths in page
        ''' units; a column of 5 or less is left blank but still takes its space.
        ''' </summary>
        Public PixelWidth() As Integer
        Public ColAlign() As HorizontalAlignment
    End Structure
    '======================================================================
    Private WithEvents prnDoc As New Printing.PrintDocument
    Private strFmt As StringFormat
    Private prnFont As Font
    Private prnFontBold As Font
    Private prnPen As Pen
    ''' <summary>
    ''' Shown in the confirmation message when no dialog is used, and replaced by the printer chosen
    ''' in the dialog.
    ''' </summary>
    Public PrinterDeviceName As String
    Private PrintInfo As PrintInfoStructure
    '======================================================================
    Public Function Get_Printer_DeviceName() As String
        ' If reading the printer name fails, the function returns its default value, Nothing.
        On Error Resume Next
        Get_Printer_DeviceName = prnDoc.PrinterSettings.PrinterName
        On Error GoTo 0
    End Function
    '======================================================================
    Private Function BuildArray(ByVal anz As Integer, ByRef xrec() As String, ByVal xxx As String, ByVal tr As String, ByRef found As Integer) As Boolean
        Dim bItemOK As Boolean
        Dim e As Integer
        Dim mstart As Integer
        e = 1
        mstart = 1
        found = 0
        Do
            e = InStr(mstart, xxx, tr, CompareMethod.Text)
            If e <= 0 Then Exit Do 'it is S-Ende
            found = found + 1
            If found > anz Then Exit Function
            If e > mstart Then
                xrec(found) = Mid(xxx, mstart, e - mstart)
            Else
                xrec(found) = ""
            End If
            mstart = e + 1
        Loop
        ' The text after the last delimiter becomes the final field, so a trailing delimiter adds
        ' no empty field, and an empty string gives found = 0.
        If mstart <= Len(xxx) Then
            found = found + 1
            If found > anz Then Exit Function ' too loong
            xrec(found) = Mid(xxx, mstart)
        End If
        If found = anz Then bItemOK = True
        Return bItemOK
    End Function
    '======================================================================
    Private Function GetLineString(ByVal g As Graphics, ByVal xLen As Integer) As String
        Dim s As String
        Dim anz As Integer
        Dim w As SizeF
        Dim sWidth As Integer
        anz = 1
        Do
            s = StringS("-", anz)
            w = g.MeasureString(s, prnFont)
            sWidth = w.Width
            If sWidth > xLen Then Exit Do
            anz = anz + 1
        Loop
        s = " " & StringS("-", anz + 1)
        GetLineString = s
    End Function
    '======================================================================
    Public Sub Print_ListView_lv(ByVal f As Form, ByVal lv As galrarel.ctrl_lv, ByVal titl1 As String, ByVal titl2 As String, ByVal TempFile As String, _
                          Optional ByVal DisplayPrintDialog As Boolean = False)
        Dim ColAnz As Integer
        Dim pointSize As Single
        Dim xi As Integer
        Dim Resp As Microsoft.VisualBasic.MsgBoxResult
        Dim mselect As Boolean
        Dim msgall As Integer
        Dim titl3 As String = ""
        Dim resultatText As String
        Dim msgText As String
        ' With one item nothing counts as selected, so the whole list is printed. With several
        ' items, the selection is used only when more than one is selected; e.g. 10 items with one
        ' selected prints all 10.
        Select Case lv.ListItems.Count
            Case 0
                MsgBox1(lg(42), MsgBoxStyle.Information, "") 'no data
                Exit Sub
            Case 1
                resultatText = lg(43) 'printing 1 Element
            Case Else
                msgall = lv.SelectedItems.Count 'selected items
                If msgall > 1 Then
                    mselect = True
                Else
                    msgall = lv.ListItems.Count 'all items
                End If
                resultatText = using1I(lg(44), msgall) 'printing xx Elements
        End Select
        If mselect Then
            titl3 = lg(45) 'printing selected elements only
        End If

        msgText = using2S(lg(46), titl1, titl2) & vbNewLine
        ' The printer name is shown only without a dialog, because the dialog may still change it.
        If Not DisplayPrintDialog Then
            msgText = msgText & "<" & PrinterDeviceName & ">" & vbNewLine
        End If
        msgText = msgText & resultatText
        ' The form stays disabled from here on, and every later exit path enables it again.
        f.Enabled = False
        Resp = MsgBox1(msgText, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") 'printing --> print it for test ?
        If Resp <> MsgBoxResult.Yes Then
            f.Enabled = True
            Exit Sub
        End If
        prnDoc.DocumentName = titl1
        ' Cancelling the dialog returns before the temp file is written.
        If DisplayPrintDialog Then
            Dim p As New PrintDialog
            With p
                .Document = prnDoc
                If .ShowDialog() <> DialogResult.OK Then
                    p = Nothing
                    f.Enabled = True
                    Exit Sub
                End If
                PrinterDeviceName = .PrinterSettings.PrinterName
            End With
            p = Nothing
        End If

        f.Cursor = Cursors.WaitCursor
        Dim lvPath As String = AppDir & TempFile

        'write file 
        Dim XF As Integer = FreeFile()
        FileOpen(XF, lvPath, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        'print
        mselect = Print_ListView(lv, XF, mselect)
        FileClose(XF)
        If Not mselect Then  '--> no items selected
            f.Enabled = True
            f.Cursor = Cursors.Default
            Exit Sub
        End If

        ColAnz = lv.ColumnHeaders.Count
        pointSize = lv.Font.SizeInPoints 'dont change function
        ' The arrays are sized ColAnz + 1 so that index c matches field c as numbered by
        ' BuildArray in the page handler.
        ReDim PrintInfo.ColTitle(ColAnz)
        ReDim PrintInfo.PixelWidth(ColAnz)
        ReDim PrintInfo.ColAlign(ColAnz)
        For xi = 0 To ColAnz - 1
            ' The leading space matches the space that Print_ListView writes before left-aligned
            ' cells.
            PrintInfo.ColTitle(xi + 1) = " " & lv.ColumnHeaders(xi).Text
            PrintInfo.PixelWidth(xi + 1) = lv.ColumnHeaders(xi).Width
            PrintInfo.ColAlign(xi + 1) = lv.ColumnHeaders(xi).TextAlign
        Next

        PrintInfo.PageNr = 0
        PrintInfo.Title1 = titl1
        PrintInfo.Title2 = titl2
        PrintInfo.Title3 = titl3
        PrintInfo.Columns = ColAnz

        ' Reads back the file written above; the print font size comes from the list view's font.
        PrintTabFile(lvPath, ColAnz, pointSize)
        f.Enabled = True
        f.Cursor = Cursors.Default
        pause(100)
        f.BringToFront()
    End Sub
    ''' <summary>
    ''' Writes one line per item with its cells separated by tabs. Left-aligned cells get a leading
    ''' space, right-aligned ones a trailing space, and centred ones are written unchanged.
    ''' </summary>
    Private Function Print_ListView(ByVal lv1 As galrarel.ctrl_lv, ByVal XF As Integer, ByVal mselect As Boolean) As Boolean
        Dim mstart As Integer = 0 'index begins with 0
        Dim xs As String
        Dim citem As Integer
        Dim ccol As Integer
        Dim gesendet As Boolean
        Dim found As Boolean
        Dim result As Boolean

        For citem = mstart To lv1.ListItems.Count - 1
            If mselect Then
                found = lv1.ListItems(citem).Selected 'Only if Item is Selected
            Else
                found = True
            End If
            If found Then
                gesendet = False
                For ccol = 0 To lv1.ColumnHeaders.Count - 1
                    ' A tab goes before every column except the first, so N columns give N - 1
                    ' tabs per line.
                    If gesendet Then
                        Print(XF, vbTab)
                    End If
                    gesendet = True
                    If ccol = 0 Then 'First column--> get Text Property (not subitem text)
                        xs = lv1.ListItems(citem).Text
                    Else
                        xs = (lv1.ListItems(citem).SubItems(ccol).Text)
                    End If
                    Select Case lv1.ColumnHeaders.Item(ccol).TextAlign
                        Case HorizontalAlignment.Left
                            Print(XF, " " & xs)
                        Case HorizontalAlignment.Right
                            Print(XF, xs & " ")
                        Case HorizontalAlignment.Center
                            Print(XF, xs)
                    End Select
                Next
                PrintLine(XF, "")
            End If
        Next
        result = True
        Return result
    End Function
    '========================================================================
    Private Sub PrintFormat(ByVal g As Graphics, ByVal x As Single, ByVal y As Single, _
                      ByVal w As Single, ByVal h As Single, ByVal PrnOut As String, ByVal mode As Integer, ByVal opt As String)
        '================================================================
        System.Windows.Forms.Application.DoEvents()
        Dim drawFont As Font

        If opt = pr_F Then
            drawFont = prnFontBold
        Else
            drawFont = prnFont
        End If
        Dim drawRect As New RectangleF(x, y, w, h)

        ' Because strFmt is shared, a mode outside 1 to 3 keeps whatever alignment the previous
        ' call set.
        Select Case mode
            Case PRN_LEFT
                strFmt.Alignment = StringAlignment.Near
            Case PRN_CENTER
                strFmt.Alignment = StringAlignment.Center
            Case PRN_RIGHT
                strFmt.Alignment = StringAlignment.Far
        End Select


        g.DrawString(PrnOut, drawFont, Brushes.Black, drawRect, strFmt)
    End Sub
    Private Sub PrintTabFile(ByVal Printfile As String, ByVal anzcol As Integer, ByVal fsize As Single)
        Dim w As Integer
        Dim PixelBreite As Integer
        Dim prnWidth As Integer
        Dim emsg As String
        Const PrnHoch As Integer = 0
        Const PrnDuerch As Integer = 1
        On Error GoTo Err_Handler
        Cursor.Current = Cursors.WaitCursor
        ' The size is divided by 0.72 because the page handler scales drawing by 0.72. A 9 pt list
        ' font becomes 12.5 pt and prints as 9 pt.
        prnFont = New Font("Arial", fsize / 0.72F)
        prnFontBold = New Font("Arial", fsize / 0.72F, FontStyle.Bold)
        prnPen = New Pen(Color.Black)
        strFmt = New StringFormat
        prnPen.Width = prnPen.Width / 4
        ' With Option Strict Off the integers convert to Boolean, so PrnHoch (0) means portrait
        ' and PrnDuerch (1) means landscape.
        With prnDoc.DefaultPageSettings
            .Landscape = PrnHoch
            ' Page margins are in hundredths of an inch, so each margin is half an inch.
            .Margins.Left = 50
            .Margins.Right = 50
            .Margins.Top = 50
            .Margins.Bottom = 50
        End With

        ' The summed column widths are compared with the paper width minus margins. Example:
        ' columns of 300, 400 and 250 make 950, which exceeds 850 on 850-wide paper.
        For w = 1 To anzcol
            PixelBreite = PixelBreite + PrintInfo.PixelWidth(w)
        Next
        With prnDoc.DefaultPageSettings
            prnWidth = .PaperSize.Width - (.Margins.Left + .Margins.Right)
        End With
        If PixelBreite > prnWidth Then
            Dim Msgbr As Microsoft.VisualBasic.MsgBoxResult
            ' OkCancel (1) plus AbortRetryIgnore (2) gives style 3, YesNoCancel: Cancel stops, Yes
            ' switches to landscape, and No prints in portrait.
            Msgbr = MsgBox1(lg(47), MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, "") 'format too wide- use landscape ?
            If Msgbr = Microsoft.VisualBasic.MsgBoxResult.Cancel Then
                GoTo Exitprn
            ElseIf Msgbr = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                prnDoc.DefaultPageSettings.Landscape = PrnDuerch
            End If
        End If

        ' The file stays open while Print runs, because the page handler reads it through
        ' PrintInfo.XF; it is closed at Exitprn after Print returns.
        PrintInfo.XF = FreeFile()
        FileOpen(PrintInfo.XF, Printfile, OpenMode.Input, OpenAccess.Read, OpenShare.LockReadWrite)
        prnDoc.Print()

' This cleanup is shared by success, Cancel and errors; Resume Next lets each close and dispose
' run even if an earlier one fails, e.g. when the file was never opened.
Exitprn:
        On Error Resume Next
        FileClose(PrintInfo.XF)
        Cursor.Current = Cursors.Default
        strFmt.Dispose()
        strFmt = Nothing
        prnPen.Dispose()
        prnPen = Nothing
        prnFontBold.Dispose()
        prnFontBold = Nothing
        prnFont.Dispose()
        prnFont = Nothing
        Exit Sub
' Shows the error number and description, then resumes at the cleanup so the fonts and file are
' still released.
Err_Handler:
        Dim Errnr1 As Integer = Err.Number
        Dim Errnr2 As String = Err.Description
        emsg = using1I(lg(36), Errnr1) & vbNewLine & Errnr2
        MsgBox1(emsg, MsgBoxStyle.Exclamation, "")
        Resume Exitprn
    End Sub

    ''' <summary>
    ''' Runs once per page; the header and column titles are redrawn each time, and the data
    ''' continues from the current position of the open file.
    ''' </summary>
    Private Sub prnDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles prnDoc.PrintPage
        Dim lineHeight As Single
        Dim xLeft As Single
        Dim xRight As Single
        Dim ypos As Single
        Dim i As Integer
        Dim rows As Integer
        Dim line As String
        Dim PrnLine As String
        Dim IsSum2 As Boolean
        Dim gotsum As Boolean
        Dim getsum As Boolean
        Dim CenterFormat As Integer
        Dim PixelBreite As Single
        Dim FieldWidth As Single
        Dim xCol As Single
        Dim w As Integer
        Dim PrintField() As String
        Dim wh As SizeF
        Dim stringWidth As Integer
        Dim length As Integer

        ' Mono's printer graphics place text in points whatever the page unit: the page is drawn in
        ' points scaled to hundredths of an inch (the fonts are larger by as much, PrintTabFile)
        e.Graphics.PageUnit = GraphicsUnit.Point
        e.Graphics.ScaleTransform(0.72F, 0.72F)
        '== margins ===

        xLeft = e.MarginBounds.Left
        xRight = e.MarginBounds.Right
        ypos = e.MarginBounds.Top
        lineHeight = prnFont.GetHeight(e.Graphics)
        PixelBreite = xRight - xLeft

        rows = CInt(e.MarginBounds.Height / lineHeight)
        rows = rows - 1

        '==== print header, all rows
        PrintInfo.PageNr = PrintInfo.PageNr + 1
        line = lg(48)
        e.Graphics.DrawLine(prnPen, xLeft, ypos, xRight, ypos)
        i = 1
        ypos = e.MarginBounds.Top + i * lineHeight
        PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, Format2(AppTitle, CStr(Now)), PRN_CENTER, pr_F)
        i = i + 1
        ypos = e.MarginBounds.Top + i * lineHeight
        If PrintInfo.PageNr = -1 Then
            Dim ipDate As String
            ipDate = Format(Now, "dd.MM.yyyy HH:mm")
            line = PrintInfo.Title1 & " - " & using1S(lg(49), ipDate)
        Else
            line = PrintInfo.Title1
        End If
        PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, line, PRN_CENTER, pr_F)
        i = i + 1
        ypos = e.MarginBounds.Top + i * lineHeight

        If PrintInfo.Title2 <> "" Then
            PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, PrintInfo.Title2, PRN_CENTER, pr_N)
            i = i + 1
            ypos = e.MarginBounds.Top + i * lineHeight
        End If

        If PrintInfo.Title3 <> "" Then
            PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, PrintInfo.Title3, PRN_CENTER, pr_N)
            i = i + 1
            ypos = e.MarginBounds.Top + i * lineHeight
        End If

        ' Leaves a blank line before the rule and another one after it, before the first table
        ' row.
        i = i + 1
        ypos = e.MarginBounds.Top + i * lineHeight
        e.Graphics.DrawLine(prnPen, xLeft, ypos, xRight, ypos)
        i = i + 2

        ypos = e.MarginBounds.Top + i * lineHeight
        ReDim PrintField(PrintInfo.Columns)
        ' Each page therefore starts with a title row, then a dash row, and only then rows read
        ' from the file; an empty file at the start prints neither.
        gotsum = True

        Do Until EOF(PrintInfo.XF)
            If gotsum Then
                PrnLine = PrintInfo.ColTitle(1)
                For w = 2 To PrintInfo.Columns
                    PrnLine = PrnLine & vbTab & PrintInfo.ColTitle(w)
                Next
                gotsum = False
                getsum = True
                IsSum2 = True
            ElseIf getsum Then
                stringWidth = PrintInfo.PixelWidth(1) 'print separator line ------
                PrnLine = GetLineString(e.Graphics, stringWidth)
                For w = 2 To PrintInfo.Columns
                    stringWidth = PrintInfo.PixelWidth(w)
                    PrnLine = PrnLine & vbTab & GetLineString(e.Graphics, stringWidth)
                Next
                getsum = False
                IsSum2 = True
            Else
                PrnLine = LineInput(PrintInfo.XF) ' Read line of data
            End If
            ' w is reused here to hold the field count, capped at Columns so that extra fields are
            ' dropped.
            BuildArray(PrintInfo.Columns, PrintField, PrnLine, vbTab, w)
            If w > PrintInfo.Columns Then w = PrintInfo.Columns
            ' Only an empty line gives zero fields; it is printed in bold with the lg(50) text in
            ' front.
            If w = 0 Then
                line = lg(50) & PrnLine
                PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, line, PRN_LEFT, pr_F)
            End If
            xCol = xLeft
            For c As Integer = 1 To w
                line = PrintField(c)
                If PrintInfo.PixelWidth(c) > 5 Then
                    ' Title and data rows are trimmed to fit, but the dash row (IsSum2 True,
                    ' getsum False) is drawn as built.
                    If Not (IsSum2 And Not getsum) Then 'Fieldkuerzen
                        wh = e.Graphics.MeasureString(line, prnFont)
                        stringWidth = wh.Width 'string width in pixels while length > fieldwidth+1
                        '----- cop off end of string to fit column width
                        Do While stringWidth > PrintInfo.PixelWidth(c) + 2
                            length = Len(line)
                            If length < 4 Then Exit Do
                            line = Left(line, length - 1)
                            wh = e.Graphics.MeasureString(line, prnFont)
                            stringWidth = wh.Width
                        Loop
                        If line <> PrintField(c) Then
                            length = Len(line)
                            If length > 2 Then Mid(line, length - 1, 2) = ".." 'add dots if text too long for column
                        End If
                    End If
                    ' Title and dash rows are always left-aligned; data cells follow the column
                    ' alignment, where anything other than Left or Right is centred.
                    If IsSum2 Then
                        CenterFormat = PRN_LEFT
                    Else
                        Select Case PrintInfo.ColAlign(c)
                            Case HorizontalAlignment.Right
                                CenterFormat = PRN_RIGHT
                            Case HorizontalAlignment.Left
                                CenterFormat = PRN_LEFT
                            Case Else
                                CenterFormat = PRN_CENTER
                        End Select
                    End If
                    FieldWidth = PrintInfo.PixelWidth(c)
                    PrintFormat(e.Graphics, xCol, ypos, FieldWidth, lineHeight, line, CenterFormat, pr_N)
                End If
                xCol = xCol + PrintInfo.PixelWidth(c)
            Next
            i = i + 1
            ypos = e.MarginBounds.Top + i * lineHeight
            ' Once the row counter passes rows - 4 with data still unread, HasMorePages makes the
            ' print system call this handler again for the next page.
            If i <= rows - 4 Then
                IsSum2 = False
            Else
                If EOF(PrintInfo.XF) Then Exit Do
                e.HasMorePages = True
                Exit Do
            End If
        Loop

        '=== print footer -- latest line
        i = rows - 2
        ypos = e.MarginBounds.Top + i * lineHeight
        e.Graphics.DrawLine(prnPen, xLeft, ypos, xRight, ypos)
        i = i + 1
        ypos = e.MarginBounds.Top + i * lineHeight

        ' The date, drawn left-aligned, and the page number, centred, share one line across the
        ' full width.
        line = Format(Now, "dd.MM.yyyy HH:mm")
        PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, line, PRN_LEFT, pr_N)
        line = using1I(lg(51), PrintInfo.PageNr)

        PrintFormat(e.Graphics, xLeft, ypos, PixelBreite, lineHeight, line, PRN_CENTER, pr_N)
    End Sub
    '========================================================================
End Module
