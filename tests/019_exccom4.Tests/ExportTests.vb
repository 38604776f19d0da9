Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports <xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet">

Public Class ExportTests

    ' The workbook that the Excel stand-in saved into the folder, as sheet name -> (row, column) -> text
    ' (a cell with a formula gives the formula).
    Private Shared Function SavedBook(ByVal folder As String) As Dictionary(Of String, Dictionary(Of (Integer, Integer), String))
        Dim book As New Dictionary(Of String, Dictionary(Of (Integer, Integer), String))
        For Each sheet In XDocument.Load(Directory.GetFiles(folder, "*.xml").Single()).Root.<ss:Worksheet>
            Dim cells As New Dictionary(Of (Integer, Integer), String)
            For Each row In sheet.<ss:Table>.<ss:Row>
                For Each cell In row.<ss:Cell>
                    cells((CInt(row.@ss:Index), CInt(cell.@ss:Index))) = If(cell.@ss:Formula, cell.<ss:Data>.Value)
                Next
            Next
            book(sheet.@ss:Name) = cells
        Next
        Return book
    End Function

    Private Shared Sub InFolder(ByVal job As Action(Of String))
        Dim folder = Path.Combine(Path.GetTempPath(), "exccom4-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim old = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        Try
            job(folder)
        Finally
            Environment.CurrentDirectory = old
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Zaexport_ShowExcelSheet_WritesRowsFormulasAndMarkedCells()
        InFolder(Sub(folder)
                     Dim x As New exccom4.zaexport
                     x.ReDimRowColArray(3, 3)
                     For c = 1 To 3
                         x.SetColValues(c, 0, 0, 12, 0, 0, If(c = 3, "=RC[-1]*2", ""), "")
                     Next
                     x.SetRowValues(1, {"", "Name", "Hours", "Double"})
                     x.SetRowValues(2, {"", "Meier", " 7 ", ""})
                     x.SetRowValues(3, {"", "$(&H000000FF)Huber", "8", ""})
                     x.ExcelSheetName = "Zeiten"

                     Assert.True(x.ShowExcelSheet(False, 2, 2, 2, True), x.ErrDescription)

                     Dim sheet = SavedBook(folder)("Zeiten")
                     Assert.Equal({"Name", "Hours", "Double"}, {sheet((1, 1)), sheet((1, 2)), sheet((1, 3))})
                     Assert.Equal({"Meier", "7", "=RC[-1]*2"}, {sheet((2, 1)), sheet((2, 2)), sheet((2, 3))})
                     Assert.Equal({"Huber", "8", "=RC[-1]*2"}, {sheet((3, 1)), sheet((3, 2)), sheet((3, 3))})
                 End Sub)
    End Sub

    <Fact>
    Public Sub Splan_SchliessPlanAnzeigen_WritesZonesAndRightsGrid()
        InFolder(Sub(folder)
                     Dim p As New exccom4.splan
                     p.SchliessPlanName = "Plan"
                     p.ZeitzonenPlanName = "Zonen"
                     p.StammNrAnz = 2
                     p.DeviceNrAnz = 2
                     p.SetStamm(1, False, 101, "C-1", "Meier")
                     p.SetStamm(2, True, 102, "C-2", "Huber")
                     p.SetDevice(1, 7, "1", "Door")
                     p.SetDevice(2, 9, "2", "Gate")
                     p.SetDeviceRechte(1, 2, 3)
                     p.SetDeviceRechte(2, 1, 1)
                     p.SetZeitzone(3, "Office", "080012001300170000000000")

                     Assert.True(p.SchliessPlanAnzeigen(False, False, True), p.ErrDescription)

                     Dim book = SavedBook(folder)
                     Dim zones = book("Zonen")
                     Assert.Equal({"3", "Office", "08:00-12:00, 13:00-17:00, 00:00-00:00"}, {zones((2, 1)), zones((2, 2)), zones((2, 3))})
                     ' Cardholders in rows from row 4, devices in columns from column E, counts in A2 and C1.
                     Dim plan = book("Plan")
                     Assert.Equal({"2", "2", "101", "102", "7", "9"}, {plan((2, 1)), plan((1, 3)), plan((4, 1)), plan((5, 1)), plan((1, 5)), plan((1, 6))})
                     Assert.Equal({"3", "1"}, {plan((4, 6)), plan((5, 5))})
                     Assert.False(plan.ContainsKey((4, 5)))
                 End Sub)
    End Sub

End Class
