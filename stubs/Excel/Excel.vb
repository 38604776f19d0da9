' Stand-in for Microsoft Excel's automation server "Excel.Application" (COM), which neither Linux
' nor Mono has. 019_exccom4 creates it late bound with CreateObject("Excel.Application"); Mono's
' CreateObject finds this class by its ProgId in the assemblies beside the program. It holds only
' the members that 019_exccom4 calls. A workbook keeps its sheets and cells (values, R1C1 formulas
' and the formats set on them); nothing is shown on screen. When a book is marked saved
' (Saved = True) it is written as <book name>.xml to the current folder, an XML Spreadsheet 2003
' file with the sheets, values and formulas (no formats), which Excel and LibreOffice Calc open.
Imports System.Runtime.InteropServices
Imports <xmlns="urn:schemas-microsoft-com:office:spreadsheet">
Imports <xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet">

<ProgId("Excel.Application")> Public Class Application
    Public Property Visible As Boolean
    Public Property WindowState As Integer = -4143          'xlNormal
    Public ReadOnly Property Workbooks As New Workbooks
    Public ReadOnly Property ActiveWindow As New Window
End Class

Public Class Window
    Public Property FreezePanes As Boolean
End Class

Public Class Workbooks
    Private Shared Made As Integer
    Private ReadOnly Books As New List(Of Workbook)

    Public Function Add() As Workbook
        Made += 1
        Books.Add(New Workbook("Book" & Made))
        Return Books(Books.Count - 1)
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Workbook
        Get
            Return Books(Index - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Books.Count
        End Get
    End Property

    Public Sub Close()
        Books.Clear()
    End Sub
End Class

Public Class Workbook
    Public ReadOnly Property Name As String
    Public Property Date1904 As Boolean
    Public ReadOnly Property Worksheets As New Sheets(Me)
    Friend ReadOnly Style As New Style
    Private Password As String
    Private IsSaved As Boolean

    Friend Sub New(ByVal BookName As String)
        Name = BookName
        Worksheets.Add()
    End Sub

    Public Sub Protect(Optional ByVal Password As Object = Nothing)
        Me.Password = CStr(Password)
    End Sub

    Public Property Saved As Boolean
        Get
            Return IsSaved
        End Get
        Set(ByVal Value As Boolean)
            IsSaved = Value
            If Value Then Save()
        End Set
    End Property

    Friend Sub Changed()
        IsSaved = False
    End Sub

    Private Sub Save()
        Dim x = <?xml version="1.0"?>
                <?mso-application progid="Excel.Sheet"?>
                <Workbook>
                    <%= From s In Worksheets.List Select
                        <Worksheet ss:Name=<%= s.Name %>>
                            <Table>
                                <%= From g In s.Kept.Where(Function(k) k.Value.Value IsNot Nothing OrElse k.Value.Formula IsNot Nothing).
                                        OrderBy(Function(k) k.Key.Item2).GroupBy(Function(k) k.Key.Item1).OrderBy(Function(k) k.Key) Select
                                    <Row ss:Index=<%= g.Key %>>
                                        <%= From k In g Select
                                            <Cell ss:Index=<%= k.Key.Item2 %> ss:Formula=<%= k.Value.Formula %>>
                                                <%= If(k.Value.Value Is Nothing, Nothing,
                                                    <Data ss:Type=<%= If(TypeOf k.Value.Value Is String, "String", "Number") %>><%= Convert.ToString(k.Value.Value, Globalization.CultureInfo.InvariantCulture) %></Data>) %>
                                            </Cell> %>
                                    </Row> %>
                            </Table>
                        </Worksheet> %>
                </Workbook>
        x.Save(Name & ".xml")
    End Sub
End Class

Public Class Sheets
    Private ReadOnly Book As Workbook
    Friend ReadOnly List As New List(Of Worksheet)

    Friend Sub New(ByVal Book As Workbook)
        Me.Book = Book
    End Sub

    Public Function Add() As Worksheet
        List.Add(New Worksheet(Book, "Sheet" & (List.Count + 1)))
        Return List(List.Count - 1)
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
        Get
            Return List(Index - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property
End Class

Public Class Worksheet
    Public Property Name As String
    Public Property EnableSelection As Integer
    Friend ReadOnly Book As Workbook
    Friend ReadOnly Kept As New Dictionary(Of (Integer, Integer), Cell)
    Private Password As String

    Friend Sub New(ByVal Book As Workbook, ByVal SheetName As String)
        Me.Book = Book
        Name = SheetName
    End Sub

    ' Cells(row, column) in the late-bound calls.
    Public Function Cells(ByVal Row As Integer, ByVal Column As Integer) As Range
        Return New Range(Me, Row, Column, Row, Column)
    End Function

    ' Range("C1") or Range("$A$1", "$C$4"): the block between two cell addresses.
    Public Function Range(ByVal Cell1 As String, Optional ByVal Cell2 As String = Nothing) As Range
        Dim a = Excel.Range.Parse(Cell1), b = Excel.Range.Parse(If(Cell2, Cell1))
        Return New Range(Me, Math.Min(a.Item1, b.Item1), Math.Min(a.Item2, b.Item2), Math.Max(a.Item1, b.Item1), Math.Max(a.Item2, b.Item2))
    End Function

    Public Sub Protect(Optional ByVal Password As Object = Nothing)
        Me.Password = CStr(Password)
    End Sub

    ' Nothing is shown, so activating only has to be accepted.
    Public Sub Activate()
    End Sub
End Class

Public Class Cell
    Public Value As Object
    Public Formula As String
    Public ReadOnly Format As New Dictionary(Of String, Object)
End Class

Public Class Range
    Private ReadOnly Sheet As Worksheet
    Private ReadOnly R1, C1, R2, C2 As Integer

    Friend Sub New(ByVal Sheet As Worksheet, ByVal R1 As Integer, ByVal C1 As Integer, ByVal R2 As Integer, ByVal C2 As Integer)
        Me.Sheet = Sheet : Me.R1 = R1 : Me.C1 = C1 : Me.R2 = R2 : Me.C2 = C2
    End Sub

    ' "$AB$12" or "AB12" to (row, column).
    Friend Shared Function Parse(ByVal Address As String) As (Integer, Integer)
        Dim c = 0, i = 0
        Address = Address.Replace("$", "").ToUpperInvariant()
        While Char.IsLetter(Address(i))
            c = c * 26 + AscW(Address(i)) - 64
            i += 1
        End While
        Return (CInt(Address.Substring(i)), c)
    End Function

    Private Iterator Function All() As IEnumerable(Of Cell)
        For r = R1 To R2
            For c = C1 To C2
                If Not Sheet.Kept.ContainsKey((r, c)) Then Sheet.Kept((r, c)) = New Cell
                Yield Sheet.Kept((r, c))
            Next
        Next
    End Function

    Private Function First() As Cell
        Return All().First()
    End Function

    Private Sub SetAll(ByVal Value As Object, ByVal Formula As String)
        For Each x In All()
            x.Value = Value
            x.Formula = Formula
        Next
        Sheet.Book.Changed()
    End Sub

    Private Function GetFmt(ByVal Name As String, ByVal Preset As Object) As Object
        Dim v As Object = Nothing
        Return If(First().Format.TryGetValue(Name, v), v, Preset)
    End Function

    Private Sub SetFmt(ByVal Name As String, ByVal Value As Object)
        For Each x In All()
            x.Format(Name) = Value
        Next
    End Sub

    ' A text that reads as a number is kept as the number, unless it starts with an apostrophe:
    ' then it is kept as text without it.
    Public Property Value As Object
        Get
            Return First().Value
        End Get
        Set(ByVal v As Object)
            Dim d As Double
            If TypeOf v Is String AndAlso CStr(v).StartsWith("'") Then
                v = CStr(v).Substring(1)
            ElseIf TypeOf v Is String AndAlso Double.TryParse(CStr(v), Globalization.NumberStyles.Float, Nothing, d) Then
                v = d
            End If
            SetAll(If(TypeOf v Is String AndAlso CStr(v) = "", Nothing, v), Nothing)
        End Set
    End Property

    ' Only clearing ("") is asked for; other text is kept as a value.
    Public WriteOnly Property Formula As String
        Set(ByVal v As String)
            Value = v
        End Set
    End Property

    Public WriteOnly Property FormulaR1C1 As String
        Set(ByVal v As String)
            If v.StartsWith("=") Then SetAll(Nothing, v) Else Value = v
        End Set
    End Property

    Public Sub Clear()
        SetAll(Nothing, Nothing)
        ClearFormats()
    End Sub

    Public Sub ClearFormats()
        For Each x In All()
            x.Format.Clear()
        Next
    End Sub

    Public Function Address() As String
        Dim s = "", c = C1
        While c > 0
            s = ChrW(65 + (c - 1) Mod 26) & s
            c = (c - 1) \ 26
        End While
        Return "$" & s & "$" & R1
    End Function

    Public Property HorizontalAlignment As Object
        Get
            Return GetFmt("HorizontalAlignment", 1)                 'xlGeneral
        End Get
        Set(ByVal v As Object)
            SetFmt("HorizontalAlignment", v)
        End Set
    End Property

    Public Property VerticalAlignment As Object
        Get
            Return GetFmt("VerticalAlignment", -4107)               'xlBottom
        End Get
        Set(ByVal v As Object)
            SetFmt("VerticalAlignment", v)
        End Set
    End Property

    Public WriteOnly Property ColumnWidth As Object
        Set(ByVal v As Object)
            SetFmt("ColumnWidth", v)
        End Set
    End Property

    Public WriteOnly Property RowHeight As Object
        Set(ByVal v As Object)
            SetFmt("RowHeight", v)
        End Set
    End Property

    Public WriteOnly Property WrapText As Object
        Set(ByVal v As Object)
            SetFmt("WrapText", v)
        End Set
    End Property

    Public WriteOnly Property NumberFormat As Object
        Set(ByVal v As Object)
            SetFmt("NumberFormat", v)
        End Set
    End Property

    Public WriteOnly Property Orientation As Object
        Set(ByVal v As Object)
            SetFmt("Orientation", v)
        End Set
    End Property

    Public WriteOnly Property Locked As Object
        Set(ByVal v As Object)
            SetFmt("Locked", v)
        End Set
    End Property

    Public ReadOnly Property Interior As Part
        Get
            Return New Part(Sub(n, v) SetFmt("Interior." & n, v))
        End Get
    End Property

    Public ReadOnly Property Font As Part
        Get
            Return New Part(Sub(n, v) SetFmt("Font." & n, v))
        End Get
    End Property

    ' Cells(1, 1).Style is the workbook's one style, shared by all its cells.
    Public ReadOnly Property Style As Style
        Get
            Return Sheet.Book.Style
        End Get
    End Property

    ' Nothing is shown, so activating and selecting only have to be accepted.
    Public Sub Activate()
    End Sub

    Public Sub [Select]()
    End Sub
End Class

Public Class Style
    Friend ReadOnly Values As New Dictionary(Of String, Object)

    Public ReadOnly Property Font As Part
        Get
            Return New Part(Sub(n, v) Values("Font." & n) = v)
        End Get
    End Property

    Public Function Borders(ByVal Index As Integer) As Part
        Return New Part(Sub(n, v) Values("Border" & Index & "." & n) = v)
    End Function
End Class

' The font, fill or border of a range or of the style: each setting goes to its owner.
Public Class Part
    Private ReadOnly Keep As Action(Of String, Object)

    Friend Sub New(ByVal Keep As Action(Of String, Object))
        Me.Keep = Keep
    End Sub

    Public WriteOnly Property Name As Object
        Set(ByVal v As Object)
            Keep("Name", v)
        End Set
    End Property

    Public WriteOnly Property Size As Object
        Set(ByVal v As Object)
            Keep("Size", v)
        End Set
    End Property

    Public WriteOnly Property Bold As Object
        Set(ByVal v As Object)
            Keep("Bold", v)
        End Set
    End Property

    Public WriteOnly Property Color As Object
        Set(ByVal v As Object)
            Keep("Color", v)
        End Set
    End Property

    Public WriteOnly Property LineStyle As Object
        Set(ByVal v As Object)
            Keep("LineStyle", v)
        End Set
    End Property
End Class
