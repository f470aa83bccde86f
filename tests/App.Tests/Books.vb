' Makes the input workbooks of a test and reads back what a job wrote, with NPOI.
Public Module Books
    ' A folder of its own for one test's files.
    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "excelmerge_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' Writes a .xlsx, .xls or .csv (first sheet only) with the given sheets: a name and its rows of cell values (Double, String, Nothing; "=..." is a formula).
    Public Sub Make(file As String, ParamArray sheets() As (Name As String, Rows As Object()()))
        If file.EndsWith(".csv") Then
            IO.File.WriteAllLines(file, sheets(0).Rows.Select(Function(r) String.Join(",", r)))
            Return
        End If
        Dim book As IWorkbook = If(file.EndsWith(".xls"), CType(New NPOI.HSSF.UserModel.HSSFWorkbook(), IWorkbook), New NPOI.XSSF.UserModel.XSSFWorkbook())
        For Each s In sheets
            Dim sheet As ISheet = book.CreateSheet(s.Name)
            For r As Integer = 0 To s.Rows.Length - 1
                Dim row As IRow = sheet.CreateRow(r)
                For c As Integer = 0 To s.Rows(r).Length - 1
                    Dim v As Object = s.Rows(r)(c)
                    If TypeOf v Is Double OrElse TypeOf v Is Integer Then
                        row.CreateCell(c).SetCellValue(CDbl(v))
                    ElseIf TypeOf v Is String AndAlso CStr(v).StartsWith("=") Then
                        row.CreateCell(c).SetCellFormula(CStr(v).Substring(1))
                    ElseIf v IsNot Nothing Then
                        row.CreateCell(c).SetCellValue(CStr(v))
                    End If
                Next
            Next
        Next
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
    End Sub

    ' The rows of a sheet of a written workbook as cell values (Double, String, Boolean, "=formula", Nothing), up to its last used cell.
    Public Function Rows(file As String, Optional sheet As Object = 0) As List(Of Object())
        Dim book As IWorkbook
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            book = WorkbookFactory.Create(stream)
        End Using
        Dim s As ISheet = If(TypeOf sheet Is String, book.GetSheet(CStr(sheet)), book.GetSheetAt(CInt(sheet)))
        Dim result As New List(Of Object())
        For r As Integer = 0 To s.LastRowNum
            Dim row As IRow = s.GetRow(r)
            Dim cells As New List(Of Object)
            If row IsNot Nothing Then
                For c As Integer = 0 To row.LastCellNum - 1
                    Dim cell As ICell = row.GetCell(c)
                    If cell Is Nothing OrElse cell.CellType = CellType.Blank Then
                        cells.Add(Nothing)
                    ElseIf cell.CellType = CellType.Formula Then
                        cells.Add("=" & cell.CellFormula)
                    ElseIf cell.CellType = CellType.Numeric Then
                        cells.Add(cell.NumericCellValue)
                    ElseIf cell.CellType = CellType.Boolean Then
                        cells.Add(cell.BooleanCellValue)
                    Else
                        cells.Add(cell.StringCellValue)
                    End If
                Next
            End If
            result.Add(cells.ToArray())
        Next
        Return result
    End Function

    ' The sheet names of a written workbook, in order.
    Public Function SheetNames(file As String) As List(Of String)
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            Dim book As IWorkbook = WorkbookFactory.Create(stream)
            Return Enumerable.Range(0, book.NumberOfSheets).Select(Function(i) book.GetSheetName(i)).ToList()
        End Using
    End Function
End Module
