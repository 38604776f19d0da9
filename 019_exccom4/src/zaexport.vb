Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Expected order is ReDimRowColArray, SetColValues for each column, SetRowValues for each row,
''' ExcelSheetName and Protect, then ShowExcelSheet. Row 1 of the data is the header row.
''' </summary>
<ProgId("zaexport_NET.zaexport")> Public Class zaexport
    Private Structure xlColumnType         'array structure for each excel column format options
        Dim RowInteriorColor As Integer
        Dim ColInteriorColor As Integer
        Dim ColumnWidth As Integer
        Dim HorizontalAlignment As Integer
        Dim VerticalAlignment As Integer
        Dim FormulaR1C1 As String
        Dim NumberFormat As String
    End Structure
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As Integer) As Integer
    Private Declare Function MessageBox Lib "user32" Alias "MessageBoxA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer

    Const xlMaximized = -4137
    Const xlMinimized = -4140
    Const xlNormal = -4143
    Const xlNoRestrictions = 0
    Const xlUnlockedCells = 1
    Const xlNoSelection = -4142
    Const xlVAlignBottom = -4107
    Const xlVAlignCenter = -4108
    Const xlHAlignCenter = -4108
    Const xlHAlignLeft = -4131
    Const xlHAlignRight = -4152
    Const xlVAlignTop = -4160
    Const MB_OK = 0
    Const MB_ICONEXCLAMATION = 48

    Dim xlApp, xlBook, xlSheet, xlCell, xlRange                     'Excel objects
    Dim ColArray() As xlColumnType                                  'store format options for each excel column
    Dim RowColArray(,) As String                                    'store data values for each excel cell
    Dim xlSheetName As String
    Dim sProtect As String
    Dim xErrDescription As String
    Dim xErrNumber As Integer
    Dim xlRowCount As Integer, xlColumnCount As Integer
    Dim ReDimDone As Boolean

    Public Sub ReDimRowColArray(ByVal r As Integer, ByVal c As Integer)         'ActiveX subroutine definition; define array rows / excel rows and columns to excel sheet
        ' A zero or negative size frees both arrays if they were sized, and otherwise does
        ' nothing.
        If r < 1 Or c < 1 Then
            If ReDimDone = True Then
                Erase RowColArray
                Erase ColArray
                xlRowCount = 0
                xlColumnCount = 0
                ReDimDone = False
            End If
            Exit Sub
        End If
        ' ReDim takes upper bounds, so index 0 of each dimension is unused. ReDimRowColArray(5, 3)
        ' gives rows 0 to 5 and columns 0 to 3, with data in 1..5 by 1..3.
        ReDim ColArray(c)                                                       'add 1 extra to arrays because first row is empty (not used) - all arrays base on 1
        ReDim RowColArray(r, c)                                                 'See previous comment
        xlRowCount = r                                                          'total number of rows
        xlColumnCount = c                                                       'total number of columns
        ReDimDone = True
    End Sub

    Public Function SetColValues(ByVal c As Integer, ByVal RowInteriorColor As Integer, ByVal ColInteriorColor As Integer, _
                                ByVal ColumnWidth As Integer, ByVal HorizontalAlignment As Integer, ByVal VerticalAlignment As Integer, _
                                ByVal FormulaR1C1 As String, ByVal NumberFormat As String) As Boolean      'ActiveX subroutine definition; define excel column format properties
        ' A c out of range or an unsized ColArray is reported through ErrNumber and
        ' ErrDescription, and the function returns False.
        On Error GoTo L1

        With ColArray(c)                            'set column properties
            .RowInteriorColor = RowInteriorColor         'set color for every other cell down a column
            .ColInteriorColor = ColInteriorColor         'set color for every cell along a row
            .ColumnWidth = ColumnWidth
            .HorizontalAlignment = HorizontalAlignment
            .VerticalAlignment = VerticalAlignment
            .FormulaR1C1 = FormulaR1C1
            .NumberFormat = NumberFormat
        End With

        ' Defaults are set only here. A column never passed to SetColValues keeps width 0, which
        ' hides it in Excel, and alignment 0.
        If ColArray(c).ColumnWidth = 0 Then ColArray(c).ColumnWidth = 10            'set default width to 10
        If ColArray(c).HorizontalAlignment = 0 Then ColArray(c).HorizontalAlignment = xlHAlignLeft   'set default alignment to left
        If ColArray(c).VerticalAlignment = 0 Then ColArray(c).VerticalAlignment = xlVAlignBottom

        SetColValues = True
L0:     Exit Function
L1:     xErrNumber = Err.Number
        xErrDescription = Err.Description
        Resume L0
    End Function

    Public Function SetRowValues(ByVal r As Integer, ByRef xvalues() As String) As Boolean      'ActiveX subroutine definition; define excel data values
        Dim c As Integer
        On Error GoTo L1
        ' xvalues must reach index xlColumnCount, and element 0 is ignored. If it is too short,
        ' the columns before the failing index are already stored and the function returns False.
        For c = 1 To xlColumnCount              'add 1 to all array values, so that the array is base 1 instead of base 0
            RowColArray(r, c) = xvalues(c)      'set values for single array row
        Next c
        SetRowValues = True
L0:     Exit Function

L1:     xErrNumber = Err.Number
        xErrDescription = Err.Description
        Resume L0
    End Function

    Public WriteOnly Property ExcelSheetName() As String                        'ActiveX property definition
        Set(ByVal Value As String)
            xlSheetName = Value
        End Set
    End Property

    Public WriteOnly Property Protect() As String
        Set(ByVal Value As String)
            sProtect = Value
        End Set
    End Property

    Public ReadOnly Property ErrDescription() As String
        Get
            ' Each read resets the stored error, so a second read gets an empty string.
            ErrDescription = xErrDescription
            xErrDescription = ""
        End Get
    End Property

    Public ReadOnly Property ErrNumber() As Integer
        Get
            ' Each read resets the stored number to 0.
            ErrNumber = xErrNumber
            xErrNumber = 0
        End Get
    End Property

    Private Function SetFormulaR1C1(ByVal xxRange As Object, ByVal xxFormulaR1C1 As String) As Boolean    'ActiveX function; define excel cell formula
        'Note: This function exists so that a formula which Excel rejects is trapped here
        ' and reported to the caller as False instead of stopping the export.
        On Error GoTo L1
        xxRange.FormulaR1C1 = xxFormulaR1C1
        SetFormulaR1C1 = True
L0:     Exit Function
L1:     Resume L0
    End Function

    Public Function ShowExcelSheet(ByVal DoProtect As Boolean, ByVal rx As Integer, ByVal cx As Integer, ByVal cxx As Integer, ByVal BookSaved As Boolean) As Boolean
        Dim twork As String, tCell1 As String, tCell2 As String, xerror As Boolean
        Dim xcount As Integer, xwindow As Integer, xActive As Boolean, XWindowExists As Boolean
        Dim c As Integer, r As Integer
        On Error GoTo L1

        'See if Excel If running already
        xwindow = FindWindow("XLMAIN", 0)
        ' When an Excel window exists, the running instance is reused and gets a new workbook.
        ' Otherwise a hidden instance is created.
        XWindowExists = xwindow <> 0
        If XWindowExists = True Then
            xlApp = GetObject(Class:="Excel.Application")           'Application
            xActive = True

        Else
            xlApp = CreateObject("Excel.Application")

        End If
        xlBook = xlApp.Workbooks.Add                    'set workbook
        ' Dates passed as text are stored as serials counted from 1904, 1462 lower than in the
        ' 1900 system.
        xlBook.Date1904 = True                          'set to 1904 date system
        ' Sheet 2 is activated while sheet 1 is filled, so at least two sheets must exist.
        Do While xlBook.Worksheets.Count < 2            'check number of worksheets in workbook, must have at least 2
            xlSheet = xlBook.Worksheets.Add             'add new worksheet to workbook if less than 2
        Loop
        xlSheet = xlBook.Worksheets(1)                  'set worksheet 1 for worksheetname
        xlSheet.Name = xlSheetName                      'set xlSheetName
        xlBook.Worksheets(2).Activate()                 'activate second worksheet
        xlCell = xlSheet.Cells(1, 1)                    'set Excel cell object
        ' Cells(1,1).Style is a style object shared by every cell using that style, so the font
        ' and border changes reach more than A1.
        xlCell.Style.Font.Name = "Arial"                'set font name
        xlCell.Style.Font.Size = 8                      'set font size

        'set border "index" i.e. top, bottom, left right, horizontal cell separator, vertical cell separator
        xlCell.Style.Borders(1).LineStyle = 1                       'LineStyle is a set of values
        xlCell.Style.Borders(1).Color = &H80C0FF                    'color is variable
        xlCell.Style.Borders(3).LineStyle = 1
        xlCell.Style.Borders(3).Color = &H80C0FF

        r = 1
        For c = 1 To xlColumnCount                                                      'repeat for each column, set column options
            With xlSheet.Cells(r, c)                                                    'Specify "With" object
                If c = 1 Then .RowHeight = 30                                           'if column = 1, 1st column, then set rowheight
                .ColumnWidth = ColArray(c).ColumnWidth                                  'set column width option
                .WrapText = True                                                        'enable cell wrap text
                ' This color goes only on the row 1 cell of the column. 0 means no color, so black
                ' cannot be chosen here or for RowInteriorColor.
                If ColArray(c).ColInteriorColor <> 0 Then .Interior.Color = ColArray(c).ColInteriorColor    'set column background color
                ' Alignment is written to rows 1 to xlRowCount only when the row 1 cell differs
                ' from the requested value.
                If .HorizontalAlignment <> ColArray(c).HorizontalAlignment Then         'vertical/horizontal alignment
                    tCell1 = xlSheet.Cells(r, c).Address()
                    tCell2 = xlSheet.Cells(xlRowCount, c).Address()
                    xlRange = xlSheet.Range(tCell1, tCell2)
                    xlRange.HorizontalAlignment = ColArray(c).HorizontalAlignment
                End If
                If .VerticalAlignment <> ColArray(c).VerticalAlignment Then
                    tCell1 = xlSheet.Cells(r, c).Address()
                    tCell2 = xlSheet.Cells(xlRowCount, c).Address()
                    xlRange = xlSheet.Range(tCell1, tCell2)
                    xlRange.VerticalAlignment = ColArray(c).VerticalAlignment
                End If

                ' One color fills rows 2 to xlRowCount of the column.
                If ColArray(c).RowInteriorColor <> 0 Then                               'Set row background color
                    tCell1 = xlSheet.Cells(2, c).Address()
                    tCell2 = xlSheet.Cells(xlRowCount, c).Address()
                    xlRange = xlSheet.Range(tCell1, tCell2)
                    xlRange.Interior.Color = ColArray(c).RowInteriorColor
                End If

                If ColArray(c).NumberFormat <> "" Then                                  'set cell number format
                    tCell1 = xlSheet.Cells(2, c).Address()
                    tCell2 = xlSheet.Cells(xlRowCount, c).Address()
                    xlRange = xlSheet.Range(tCell1, tCell2)
                    xlRange.NumberFormat = ColArray(c).NumberFormat
                End If

                ' A non-empty value written later into a formula column replaces the formula in
                ' that cell.
                If ColArray(c).FormulaR1C1 <> "" Then
                    tCell1 = xlSheet.Cells(2, c).Address()
                    tCell2 = xlSheet.Cells(xlRowCount, c).Address()
                    xlRange = xlSheet.Range(tCell1, tCell2)
                    ' A rejected formula leaves a marker in every data cell of the column instead
                    ' of stopping the export.
                    If SetFormulaR1C1(xlRange, ColArray(c).FormulaR1C1) = False Then
                        xlRange.Interior.Color = &H80C0FF
                        xlRange.NumberFormat = ""
                        xlRange.Value = "fx() error"
                    End If
                End If
                If RowColArray(r, c) <> "" Then .Value = RowColArray(r, c)              'set cell value
            End With
        Next c

        ' A zero or too large rx or cx falls back to 1.
        If rx = 0 Then rx = 1
        If rx > xlRowCount Then rx = 1
        If cx = 0 Then cx = 1
        If cx > xlColumnCount Then cx = 1

        'Now set cell values of the columns left of cx.
        '   A value starting with "$(&H" sets the cell color, "$(CR)", "$(CF)" and "$(CL)" in the first column
        '   clear the row's cells, formats or formulas before the rest of the value is written.
        For r = 2 To xlRowCount
            For c = 1 To cx - 1
                With xlSheet.Cells(r, c)
                    If RowColArray(r, c) <> "" Then
                        ' A value of the form "$(&H" + 8 hex digits + one more character + text
                        ' sets the fill color. For "$(&H000000FF)Due" the color is
                        ' Val("&H000000FF") = 255 and "Due" becomes the value. The text is always
                        ' taken from character 14, so fewer than 8 digits shift it.
                        If Mid(RowColArray(r, c), 1, 4) = "$(&H" Then           'if string starts with $(&H
                            twork = Mid(RowColArray(r, c), 3, 10)
                            .Interior.Color = Val(twork)
                            twork = Mid(RowColArray(r, c), 14)
                            If twork <> "" Then .Value = twork
                        Else
                            If c = 1 Then
                                ' Clear markers are checked only in column 1 and act on the row up
                                ' to xlColumnCount. They run before the pass over columns cx and
                                ' beyond, so those values are still written into the cleared row.
                                ' The colors, number formats and formulas from the header pass are
                                ' lost for that row.
                                If Mid(RowColArray(r, c), 1, 5) = "$(CR)" Then
                                    tCell1 = xlSheet.Cells(r, c).Address()
                                    tCell2 = xlSheet.Cells(r, xlColumnCount).Address()
                                    xlRange = xlSheet.Range(tCell1, tCell2)
                                    xlRange.Clear()                             'clear cell value(s) and format(s)
                                    twork = Mid(RowColArray(r, c), 6)
                                    If twork <> "" Then .Value = twork
                                ElseIf Mid(RowColArray(r, c), 1, 5) = "$(CF)" Then
                                    tCell1 = xlSheet.Cells(r, c).Address()
                                    tCell2 = xlSheet.Cells(r, xlColumnCount).Address()
                                    xlRange = xlSheet.Range(tCell1, tCell2)
                                    xlRange.ClearFormats()                      'clear cell format(s)
                                    twork = Mid(RowColArray(r, c), 6)
                                    If twork <> "" Then .Value = twork
                                ElseIf Mid(RowColArray(r, c), 1, 5) = "$(CL)" Then
                                    tCell1 = xlSheet.Cells(r, c).Address()
                                    tCell2 = xlSheet.Cells(r, xlColumnCount).Address()
                                    xlRange = xlSheet.Range(tCell1, tCell2)
                                    ' Unlike Clear, this blanks values and formulas but keeps the
                                    ' row's colors and number formats.
                                    xlRange.Formula = ""
                                    twork = Mid(RowColArray(r, c), 6)
                                    If twork <> "" Then .Value = twork
                                Else
                                    .Value = RowColArray(r, c)
                                End If
                            Else
                                ' A column 1 value without a marker is written untrimmed, while
                                ' other columns are trimmed.
                                .Value = Trim(RowColArray(r, c))        'truncate leading/trailing spaces
                            End If
                        End If
                    End If
                End With
            Next c
        Next r
        xlSheet.Activate()

        xlSheet.Cells(rx, cx).Activate()
        If rx > 1 And cx > 1 Then
            ' FreezePanes splits at the active cell, so it must run before the loop below moves
            ' the active cell. When rx or cx is 1, nothing is frozen.
            xlApp.ActiveWindow.FreezePanes = True
        End If

        If xlApp.WindowState = xlMinimized Then
            xlApp.WindowState = xlNormal                                            'make excel visible (if minimized)
        End If
        xlApp.Visible = True            'make excel visible
        xActive = True
        Application.DoEvents()
        ' SendKeys goes to whatever window has focus. This Alt press is paired with the Esc sent
        ' after protection.
        SendKeys.SendWait("%")
        Application.DoEvents()

        ' A cxx outside 1 to xlColumnCount falls back to cx.
        If cxx < 1 Or cxx > xlColumnCount Then cxx = cx
        ' Walking upward and activating a cell of column cxx on each row leaves the active cell at
        ' row 2, column cxx.
        For r = xlRowCount To 2 Step -1
            xlSheet.Cells(r, cxx).Activate()
            For c = cx To xlColumnCount
                With xlSheet.Cells(r, c)                'set formatting options for each cell
                    If RowColArray(r, c) <> "" Then
                        If Mid(RowColArray(r, c), 1, 4) = "$(&H" Then
                            twork = Mid(RowColArray(r, c), 3, 10)
                            .Interior.Color = Val(twork)
                            twork = Mid(RowColArray(r, c), 14)                      'strip out "$(&HXXXXXX" color string
                            If twork <> "" Then .Value = twork
                        Else
                            .Value = Trim(RowColArray(r, c))        'truncate leading/trailing spaces
                        End If
                    End If
                End With
            Next
        Next r

        If DoProtect = True Then
            ' 0 is xlNoRestrictions, so protected cells stay selectable.
            xlSheet.EnableSelection = 0                                     'default, not really needed cause xlNoRestrictions is 0
            xlSheet.Protect(sProtect)                                           'protect the excel worksheet
            xlBook.Protect(sProtect)                                            'protect the excel workbook
        End If

        ' Marking the book saved stops Excel from asking to save it on close.
        If BookSaved = True Then xlBook.Saved = True
        Application.DoEvents()
        SendKeys.SendWait("{ESC}")
        Application.DoEvents()

        ShowExcelSheet = Not xerror         'clean up excel objects
' From here errors are ignored so every reference is released. Excel itself stays open.
L0:     On Error Resume Next

        ' xActive is still False only when a new instance was created and an error came before it
        ' was shown. Showing it keeps it from running hidden.
        If xActive = False Then                     'if excel is still hidden, make it visible
            If Not xlApp.Visible Then xlApp.Visible = True
        End If

        If xlRange IsNot Nothing Then
            xlRange = Nothing
        End If
        If xlCell IsNot Nothing Then
            xlCell = Nothing
        End If
        If xlSheet IsNot Nothing Then
            xlSheet = Nothing
        End If
        If xlBook IsNot Nothing Then
            xlBook = Nothing
        End If
        If xlApp IsNot Nothing Then
            xlApp = Nothing
        End If
        Exit Function

L1:     xErrNumber = Err.Number
        xErrDescription = Err.Description
        ' Excel raises 1004 for many rejected calls. It is recorded and the export carries on with
        ' the next statement, so the function ends returning False and keeps only the last error.
        ' Any other error minimizes Excel and goes straight to cleanup.
        If xErrNumber = 1004 Then xerror = True : Resume Next                   'xlsheetname invalid or name too long
        If xlApp IsNot Nothing AndAlso xlApp.Visible Then xlApp.WindowState = xlMinimized           'make excel minimized
        Resume L0
    End Function

End Class
