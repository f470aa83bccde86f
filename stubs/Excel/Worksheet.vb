' Stands in for Excel's object model (Microsoft.Office.Interop.Excel) over NPOI 2.4.1:
' a worksheet (an NPOI sheet) with its cells, used range, paste, copy, filter and delete.

Namespace Microsoft.Office.Interop.Excel
    Public Interface _Worksheet
        Property Name As String
        ReadOnly Property Cells As Range
        ReadOnly Property UsedRange As Range
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        Sub Delete()
    End Interface

    Public Class Worksheet
        Implements _Worksheet
        Friend ReadOnly Wb As Workbook
        Private s As ISheet
        Private deleted As Boolean
        ' Rows hidden by AutoFilter, and the filter's range and criteria by field.
        Friend ReadOnly Filtered As New HashSet(Of Integer)
        Friend FilterArea As String
        Friend ReadOnly Criteria As New Dictionary(Of Integer, String)

        Friend Sub New(wb As Workbook, sh As ISheet)
            Me.Wb = wb : s = sh
        End Sub

        ' The NPOI sheet; a deleted sheet or a closed workbook throws as Excel does.
        Friend ReadOnly Property Sh As ISheet
            Get
                If deleted Then Throw New COMException("The object invoked has disconnected from its clients.", &H80010108)
                Dim unused = Wb.B
                Return s
            End Get
        End Property

        Friend Sub Rebind(sh As ISheet)
            s = sh
        End Sub

        Friend ReadOnly Property MaxRow As Integer
            Get
                Return Ver(Wb.B).MaxRows
            End Get
        End Property

        Friend ReadOnly Property MaxCol As Integer
            Get
                Return Ver(Wb.B).MaxColumns
            End Get
        End Property

        Public Property Name As String Implements _Worksheet.Name
            Get
                Return Sh.SheetName
            End Get
            Set(value As String)
                Dim sh0 = Sh
                If value Is Nothing OrElse value.Length = 0 OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 _
                        OrElse value.StartsWith("'") OrElse value.EndsWith("'") OrElse Wb.HasSheet(value, Me) Then
                    Throw New COMException("You typed an invalid name for a sheet, or the name is already taken.", &H800A03EC)
                End If
                Wb.B.SetSheetName(Wb.B.GetSheetIndex(sh0), value)
                Wb.Touch()
            End Set
        End Property

        ' Shows again the rows that AutoFilter hid.
        Friend Sub ShowFiltered()
            For Each r In Filtered
                Dim row = Sh.GetRow(r - 1)
                If row IsNot Nothing Then row.ZeroHeight = False
            Next
            Filtered.Clear()
        End Sub

        Private Function OthersVisible() As Boolean
            For Each w In Wb.List
                If w IsNot Me AndAlso w.Visible = XlSheetVisibility.xlSheetVisible Then Return True
            Next
            Return False
        End Function

        Public Property Visible As XlSheetVisibility
            Get
                Dim i = Wb.B.GetSheetIndex(Sh)
                If Wb.B.IsSheetVeryHidden(i) Then Return XlSheetVisibility.xlSheetVeryHidden
                If Wb.B.IsSheetHidden(i) Then Return XlSheetVisibility.xlSheetHidden
                Return XlSheetVisibility.xlSheetVisible
            End Get
            Set(value As XlSheetVisibility)
                Dim i = Wb.B.GetSheetIndex(Sh)
                If value <> XlSheetVisibility.xlSheetVisible AndAlso Not OthersVisible() Then
                    Throw New COMException("Unable to set the Visible property of the Worksheet class", &H800A03EC)
                End If
                Wb.B.SetSheetHidden(i, If(value = XlSheetVisibility.xlSheetVeryHidden, SheetState.VeryHidden,
                                         If(value = XlSheetVisibility.xlSheetHidden, SheetState.Hidden, SheetState.Visible)))
                Wb.Touch()
            End Set
        End Property

        Public ReadOnly Property Cells As Range Implements _Worksheet.Cells
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, 1)
            End Get
        End Property

        ' The block from the first to the last used row and column; A1 alone on an empty sheet.
        Public ReadOnly Property UsedRange As Range Implements _Worksheet.UsedRange
            Get
                Dim sh0 = Sh
                Dim r1 = Integer.MaxValue, c1 = Integer.MaxValue, r2 = 0, c2 = 0
                For r = sh0.FirstRowNum To sh0.LastRowNum
                    Dim row = sh0.GetRow(r)
                    If row Is Nothing Then Continue For
                    For Each c In row.Cells
                        If c.CellType = CellType.Blank AndAlso c.CellStyle.Index = Plain(Wb.B) Then Continue For
                        r1 = Math.Min(r1, r + 1) : r2 = Math.Max(r2, r + 1)
                        c1 = Math.Min(c1, c.ColumnIndex + 1) : c2 = Math.Max(c2, c.ColumnIndex + 1)
                    Next
                Next
                If r2 = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, r1, c1, r2, c2)
            End Get
        End Property

        ' The block spanned by two cells (or A1-style addresses), in either order.
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Worksheet.Range
            Get
                Return Cells.Span(Cell1, Cell2)
            End Get
        End Property

        ' Setting False removes the filter and shows the rows it hid.
        Public WriteOnly Property AutoFilterMode As Boolean
            Set(value As Boolean)
                ' Only a setter exists here, unlike Excel, where AutoFilterMode can also be read
                ' to tell whether the filter arrows are shown.
                If value Then Throw New COMException("Unable to set the AutoFilterMode property of the Worksheet class", &H800A03EC)
                Dim sh0 = Sh
                ShowFiltered()
                Criteria.Clear() : FilterArea = Nothing
                Dim x = TryCast(sh0, XSSFSheet)
                Dim ct = If(x Is Nothing, Nothing, CType(Inner(x, "GetCTWorksheet"), NPOI.OpenXmlFormats.Spreadsheet.CT_Worksheet))
                If ct IsNot Nothing AndAlso ct.autoFilter IsNot Nothing Then
                    Dim a = CellRangeAddress.ValueOf(ct.autoFilter.ref)
                    For r = a.FirstRow + 1 To a.LastRow
                        Dim row = sh0.GetRow(r)
                        If row IsNot Nothing Then row.ZeroHeight = False
                    Next
                    ct.autoFilter = Nothing
                End If
                Wb.Touch()
            End Set
        End Property

        ' Pastes the clipboard with everything at Destination's top-left cell, or at A1 when none is given.
        Public Sub Paste(Optional Destination As Object = Nothing, Optional Link As Object = Nothing)
            If Wb.App.Clip Is Nothing Then Throw New COMException("Paste method of Worksheet class failed", &H800A03EC)
            ' With no Destination the clip lands at A1, unlike Excel, which pastes into the
            ' current selection; Link is ignored here, whereas Excel pastes a link when it is
            ' True.
            Dim d = If(Given(Destination), CType(Destination, Range), New Range(Me, 1, 1, 1, 1))
            PasteClip(Wb.App.Clip, d.Ws, d.R1, d.C1, XlPasteType.xlPasteAll)
        End Sub

        ' Saves the whole parent workbook.
        Public Sub SaveAs(Filename As String)
            ' Only a file name is taken, unlike Excel's Worksheet.SaveAs, which also accepts a
            ' file format, passwords and other optional arguments.
            Dim unused = Sh
            Wb.SaveAs(Filename)
        End Sub

        ' Deleting the last visible sheet throws, as Excel does.
        Public Sub Delete() Implements _Worksheet.Delete
            Dim sh0 = Sh
            If Visible = XlSheetVisibility.xlSheetVisible AndAlso Not OthersVisible() Then
                Throw New COMException("A workbook must contain at least one visible worksheet.", &H800A03EC)
            End If
            ' The sheet is removed without asking, unlike Excel, which shows a confirmation prompt
            ' while Application.DisplayAlerts is True.
            Wb.B.RemoveSheetAt(Wb.B.GetSheetIndex(sh0))
            Wb.List.Remove(Me)
            deleted = True
            Wb.Touch()
        End Sub

        ' Copies the sheet (cells, formulas, styles, widths, merges) before or after a sheet of any
        ' open workbook; a taken name becomes "Name (2)".
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing) Implements _Worksheet.Copy
            Dim unused = Sh
            Dim t = CType(If(Given(After), After, Before), Worksheet)
            ' Giving neither Before nor After throws here, unlike Excel, which then copies the
            ' sheet into a new workbook.
            If t Is Nothing Then Throw New COMException("Copy method of Worksheet class failed", &H800A03EC)
            Dim dst = t.Wb
            Dim pos = dst.List.IndexOf(t) + If(Given(After), 1, 0)
            Dim nm = Name, k = 1
            While dst.HasSheet(nm, Nothing)
                k += 1
                Dim sfx = " (" & k & ")"
                nm = Name.Substring(0, Math.Min(Name.Length, 31 - sfx.Length)) & sfx
            End While
            CopySheet(Me, dst.NewSheet(nm, pos))
        End Sub
    End Class
End Namespace
