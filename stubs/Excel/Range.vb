' Stands in for Excel's object model (Microsoft.Office.Interop.Excel) over NPOI 2.4.1:
' a block of cells on a worksheet (1-based, absolute), with values, find, copy/paste and filters.

Namespace Microsoft.Office.Interop.Excel
    Public Class Range
        Friend ReadOnly Ws As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        ' 0 a block of cells, 1 its rows, 2 its columns (what Count counts).
        Private ReadOnly kind As Integer
        ' The visible rows of a SpecialCells(xlCellTypeVisible) result.
        Private sel As List(Of Integer)

        Friend Sub New(ws As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Integer = 0)
            Dim unused = ws.Sh
            If r1 < 1 OrElse c1 < 1 OrElse r2 > ws.MaxRow OrElse c2 > ws.MaxCol OrElse r1 > r2 OrElse c1 > c2 Then
                Throw New COMException("Application-defined or object-defined error", &H800A03EC)
            End If
            Me.Ws = ws : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2 : Me.kind = kind
        End Sub

        Private Function Cell(RowIndex As Object, ColumnIndex As Object) As Range
            If Given(ColumnIndex) Then Return New Range(Ws, R1 + CInt(RowIndex) - 1, C1 + CInt(ColumnIndex) - 1, R1 + CInt(RowIndex) - 1, C1 + CInt(ColumnIndex) - 1)
            Dim n = CInt(RowIndex) - 1, w = C2 - C1 + 1
            If n < 0 Then Throw New COMException("Application-defined or object-defined error", &H800A03EC)
            Return New Range(Ws, R1 + n \ w, C1 + n Mod w, R1 + n \ w, C1 + n Mod w)
        End Function

        ' Cells(r, c) relative to this block's top-left; setting it writes the value as if typed.
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return Cell(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                Dim c = Cell(RowIndex, ColumnIndex)
                If TypeOf value Is Range Then value = CType(value, Range).Value
                SetTyped(Ws, GetCell(Ws.Sh, c.R1, c.C1, True), value)
                Ws.Wb.Touch()
            End Set
        End Property

        ' The top-left cell's value: Double, String, Boolean, DateTime, an error code, or Nothing.
        Public ReadOnly Property Value As Object
            Get
                ' Always gives the top-left cell's value and cannot be assigned, unlike Excel,
                ' where Value of a multi-cell block is a two-dimensional array and the property is
                ' writable.
                Return ValueOf(Ws, GetCell(Ws.Sh, R1, C1, False))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Dim unused = Ws.Sh
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Dim unused = Ws.Sh
                Return C1
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Ws, R1, C1, R2, C2, 1) With {.sel = sel}
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Ws, R1, C1, R2, C2, 2) With {.sel = sel}
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Ws, R1, C1, R2, C2) With {.sel = sel}
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Ws, 1, C1, Ws.MaxRow, C2, 2)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Dim unused = Ws.Sh
                Dim nr = If(sel Is Nothing, R2 - R1 + 1, sel.Count)
                If kind = 1 Then Return nr
                If kind = 2 Then Return C2 - C1 + 1
                Return CInt(CLng(nr) * (C2 - C1 + 1))
            End Get
        End Property

        ' Width of the first column in characters; setting sets every column of the block.
        Public Property ColumnWidth As Object
            Get
                ' Gives the first column's width even when the block's columns differ, unlike
                ' Excel, which then returns Null.
                Return Ws.Sh.GetColumnWidth(C1 - 1) / 256.0
            End Get
            Set(value As Object)
                Dim sh = Ws.Sh
                For c = C1 To C2
                    sh.SetColumnWidth(c - 1, CInt(CDbl(value) * 256))
                Next
                Ws.Wb.Touch()
            End Set
        End Property

        ' The block spanned by two cells or A1-style addresses; addresses count from this block's top-left.
        Friend Function Span(Cell1 As Object, Cell2 As Object) As Range
            Dim a = Area(Cell1), b = If(Given(Cell2), Area(Cell2), a)
            Return New Range(Ws, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
        End Function

        Private Function Area(x As Object) As Range
            If TypeOf x Is Range Then
                Dim g = CType(x, Range)
                If g.Ws IsNot Ws Then Throw New COMException("Method 'Range' of object '_Worksheet' failed", &H800A03EC)
                Return g
            End If
            Dim parts = CStr(x).Replace("$", "").Split(":"c)
            Dim p(3) As Integer
            For i = 0 To parts.Length - 1
                Dim m = Regex.Match(parts(i), "^([A-Za-z]{1,3})([0-9]+)$")
                If Not m.Success Then Throw New COMException("Method 'Range' of object '_Worksheet' failed", &H800A03EC)
                Dim col = 0
                For Each ch In m.Groups(1).Value.ToUpperInvariant()
                    col = col * 26 + AscW(ch) - 64
                Next
                p(i * 2) = R1 + CInt(m.Groups(2).Value) - 1 : p(i * 2 + 1) = C1 + col - 1
            Next
            If parts.Length = 1 Then p(2) = p(0) : p(3) = p(1)
            Return New Range(Ws, Math.Min(p(0), p(2)), Math.Min(p(1), p(3)), Math.Max(p(0), p(2)), Math.Max(p(1), p(3)))
        End Function

        ' C#'s view of Range.Range: an address relative to this block ("A1" is its top-left cell).
        Public Function get_Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return Span(Cell1, Cell2)
        End Function

        ' Absolute rows of the block, leaving out rows an AutoFilter hides (or hidden rows when visibleOnly).
        Friend Function RowList(visibleOnly As Boolean) As List(Of Integer)
            If sel IsNot Nothing Then Return sel
            Dim sh = Ws.Sh, l As New List(Of Integer)
            For r = R1 To R2
                If Ws.Filtered.Contains(r) Then Continue For
                If visibleOnly AndAlso r <= sh.LastRowNum + 1 AndAlso sh.GetRow(r - 1) IsNot Nothing AndAlso sh.GetRow(r - 1).ZeroHeight Then Continue For
                l.Add(r)
            Next
            Return l
        End Function

        ' Excel's Find: the first non-empty cell after After (default: the top-left cell) in search order,
        ' wrapping around; * and ? are wildcards (~ escapes); Nothing when nothing matches.
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing,
                Optional SearchOrder As Object = Nothing, Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext,
                Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
            Dim app = Ws.Wb.App
            If Given(LookAt) Then app.FindLookAt = CInt(LookAt)
            If Given(LookIn) Then app.FindLookIn = CInt(LookIn)
            If Given(SearchOrder) Then app.FindOrder = CInt(SearchOrder)
            If Given(MatchCase) Then app.FindCase = CBool(MatchCase)
            ' SearchFormat is ignored in this stub, unlike Excel, where a true SearchFormat limits
            ' matches to cells with the search format.
            Dim rx = Wildcard(If(TypeOf What Is Range, CStr(CType(What, Range).Value), CStr(What)), app.FindLookAt = XlLookAt.xlWhole, app.FindCase)
            Dim byCols = app.FindOrder = 2
            Dim a = If(Given(After), CType(After, Range), Me)
            Dim key = Function(r As Integer, c As Integer) If(byCols, CLng(c) * 2000000 + r, CLng(r) * 20000 + c)
            Dim ak = key(a.R1, a.C1)
            Dim found As New List(Of KeyValuePair(Of Long, ICell))
            Dim sh = Ws.Sh
            Dim rows = If(sel, Enumerable.Range(Math.Max(R1, sh.FirstRowNum + 1), Math.Max(0, Math.Min(R2, sh.LastRowNum + 1) - Math.Max(R1, sh.FirstRowNum + 1) + 1)))
            For Each r In rows
                Dim row = sh.GetRow(r - 1)
                If row Is Nothing Then Continue For
                For Each c In row.Cells
                    If c.ColumnIndex + 1 < C1 OrElse c.ColumnIndex + 1 > C2 Then Continue For
                    Dim t = CellText(Ws, c, app.FindLookIn = -4163)
                    If t <> "" AndAlso rx.IsMatch(t) Then found.Add(New KeyValuePair(Of Long, ICell)(key(r, c.ColumnIndex + 1), c))
                Next
            Next
            If found.Count = 0 Then Return Nothing
            found.Sort(Function(x, y) x.Key.CompareTo(y.Key))
            Dim hit As ICell
            If SearchDirection = XlSearchDirection.xlPrevious Then
                Dim i = found.FindLastIndex(Function(x) x.Key < ak)
                hit = found(If(i >= 0, i, found.Count - 1)).Value
            Else
                Dim i = found.FindIndex(Function(x) x.Key > ak)
                hit = found(If(i >= 0, i, 0)).Value
            End If
            Return New Range(Ws, hit.RowIndex + 1, hit.ColumnIndex + 1, hit.RowIndex + 1, hit.ColumnIndex + 1)
        End Function

        ' Copies the block to the clipboard, or straight to Destination when given.
        Public Sub Copy(Optional Destination As Object = Nothing)
            Dim cl = Snap(Me)
            If Given(Destination) Then
                Dim d = CType(Destination, Range)
                PasteClip(cl, d.Ws, d.R1, d.C1, XlPasteType.xlPasteAll)
            Else
                Ws.Wb.App.Clip = cl
            End If
        End Sub

        ' Pastes the clipboard at the top-left cell; the clipboard stays for further pastes.
        Public Sub PasteSpecial(Optional PasteType As XlPasteType = XlPasteType.xlPasteAll,
                Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing)
            Dim cl = Ws.Wb.App.Clip
            If cl Is Nothing Then Throw New COMException("PasteSpecial method of Range class failed", &H800A03EC)
            ' Operation, SkipBlanks and Transpose are ignored here, unlike Excel, which applies
            ' the arithmetic operation, skips blank source cells and transposes the block when
            ' they are given.
            PasteClip(cl, Ws, R1, C1, PasteType)
        End Sub

        ' Sets each column of the block to the width of its longest shown text within the block.
        Public Sub AutoFit()
            ' Always sets column widths from character counts, even on a Rows range, unlike Excel,
            ' which fits row heights when AutoFit is called on rows and measures text in the
            ' cell's font.
            Dim sh = Ws.Sh
            Dim w As New Dictionary(Of Integer, Integer)
            For r = Math.Max(R1, sh.FirstRowNum + 1) To Math.Min(R2, sh.LastRowNum + 1)
                Dim row = sh.GetRow(r - 1)
                If row Is Nothing OrElse row.ZeroHeight Then Continue For
                For Each c In row.Cells
                    Dim ci = c.ColumnIndex + 1
                    If ci < C1 OrElse ci > C2 Then Continue For
                    Dim n = 0
                    For Each ch In CellText(Ws, c, True)
                        n += If(AscW(ch) > 255, 2, 1)
                    Next
                    Dim old = 0
                    w.TryGetValue(ci, old)
                    w(ci) = Math.Max(old, n)
                Next
            Next
            For Each kv In w
                If kv.Value > 0 Then sh.SetColumnWidth(kv.Key - 1, Math.Min(255, kv.Value + 1) * 256)
            Next
            Ws.Wb.Touch()
        End Sub

        ' xlFilterCopy: copies the header and the rows below it (distinct rows, case-insensitive, when Unique) to CopyToRange.
        Public Sub AdvancedFilter(Action As XlFilterAction, Optional CriteriaRange As Object = Nothing, Optional CopyToRange As Object = Nothing, Optional Unique As Object = Nothing)
            ' Action and CriteriaRange are ignored and the block is always copied to CopyToRange,
            ' unlike Excel, where xlFilterInPlace hides rows in place and CriteriaRange decides
            ' which rows pass.
            Dim uniq = Given(Unique) AndAlso CBool(Unique)
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim keep As New List(Of Integer)
            Dim sh = Ws.Sh
            For r = R1 To R2
                Dim k = ""
                For c = C1 To C2
                    k &= CellText(Ws, GetCell(sh, r, c, False), True) & ChrW(1)
                Next
                If r = R1 OrElse Not uniq OrElse seen.Add(k) Then keep.Add(r)
            Next
            Dim d = CType(CopyToRange, Range)
            PasteClip(Snap(New Range(Ws, R1, C1, R2, C2) With {.sel = keep}), d.Ws, d.R1, d.C1, XlPasteType.xlPasteAll)
        End Sub

        ' Filters the rows below the header: a row stays visible when column Field matches Criteria1
        ' (text as shown, case-insensitive, * ? wildcards, optional = <> > < >= <= operator).
        Public Sub AutoFilter(Optional Field As Object = Nothing, Optional Criteria1 As Object = Nothing)
            Dim sh = Ws.Sh
            Dim area = R1 & "," & C1 & "," & R2 & "," & C2
            If Ws.FilterArea <> area Then Ws.Criteria.Clear()
            Ws.FilterArea = area
            ' Called with no Field, this reapplies the stored criteria and keeps the filter,
            ' unlike Excel, where AutoFilter with no arguments toggles the AutoFilter off or on.
            If Given(Field) Then Ws.Criteria(CInt(Field)) = If(Given(Criteria1), CStr(Criteria1), Nothing)
            Ws.ShowFiltered()
            For r = R1 + 1 To Math.Min(R2, sh.LastRowNum + 1)
                For Each kv In Ws.Criteria
                    If kv.Value IsNot Nothing AndAlso Not Meets(CellText(Ws, GetCell(sh, r, C1 + kv.Key - 1, False), True), kv.Value) Then
                        Ws.Filtered.Add(r)
                        If sh.GetRow(r - 1) Is Nothing Then sh.CreateRow(r - 1)
                        sh.GetRow(r - 1).ZeroHeight = True
                        Exit For
                    End If
                Next
            Next
            Ws.Wb.Touch()
        End Sub

        ' xlCellTypeVisible: the rows of the block that are not hidden.
        Public Function SpecialCells(Type As XlCellType, Optional Value As Object = Nothing) As Range
            ' Type and Value are ignored and only hidden rows are left out, unlike Excel, which
            ' selects cells by type and also leaves hidden columns out of the visible cells.
            Dim l = RowList(True)
            If l.Count = 0 Then Throw New COMException("No cells were found.", &H800A03EC)
            Return New Range(Ws, R1, C1, R2, C2) With {.sel = l}
        End Function
    End Class
End Namespace
