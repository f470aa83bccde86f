' Stands in for Excel's object model (Microsoft.Office.Interop.Excel) over NPOI 2.4.1:
' a workbook, its sheet collection and its defined names; saving writes real files.

Namespace Microsoft.Office.Interop.Excel
    Public Interface _Workbook
        ReadOnly Property Sheets As Sheets
        Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing,
                Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                Optional Local As Object = Nothing)
        Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
    End Interface

    Public Class Workbook
        Implements _Workbook
        Friend ReadOnly App As Application
        Private bk As IWorkbook
        Friend Name As String, FullName As String, OwnExt As String, RO As Boolean
        Friend Closed As Boolean
        Friend Raw As Byte()
        Friend ReadOnly List As New List(Of Worksheet)
        Friend ReadOnly StyleMap As New Dictionary(Of String, ICellStyle)
        Private ReadOnly shs As Sheets
        Private ev As IFormulaEvaluator
        Private vbp As VBProject

        Friend Sub New(app As Application, b As IWorkbook, name As String, full As String, ext As String, ro As Boolean)
            Me.App = app : bk = b : Me.Name = name : FullName = full : OwnExt = ext : Me.RO = ro
            For i = 0 To b.NumberOfSheets - 1
                List.Add(New Worksheet(Me, b.GetSheetAt(i)))
            Next
            shs = New Sheets(Me)
        End Sub

        ' The NPOI workbook; using a closed workbook throws as Excel does.
        Friend ReadOnly Property B As IWorkbook
            Get
                App.Alive()
                If Closed Then Throw New COMException("The object invoked has disconnected from its clients.", &H80010108)
                Return bk
            End Get
        End Property

        ' Any change drops the formula evaluator, so values are worked out afresh.
        Friend Sub Touch()
            ev = Nothing
        End Sub

        Friend ReadOnly Property Eval As IFormulaEvaluator
            Get
                If ev Is Nothing Then ev = If(TypeOf B Is HSSFWorkbook, CType(New HSSFFormulaEvaluator(B, New NoDependencies()), IFormulaEvaluator), New XSSFFormulaEvaluator(CType(B, XSSFWorkbook), New NoDependencies()))
                Return ev
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets Implements _Workbook.Sheets
            Get
                Dim unused = B
                Return shs
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Dim unused = B
                Return App
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return New Names(Me)
            End Get
        End Property

        Public ReadOnly Property VBProject As VBProject
            Get
                Dim unused = B
                If vbp Is Nothing Then vbp = New VBProject(Me)
                Return vbp
            End Get
        End Property

        ' Inserts a new sheet at 0-based position pos.
        Friend Function NewSheet(name As String, pos As Integer) As Worksheet
            Dim sh = B.CreateSheet(name)
            B.SetSheetOrder(name, pos)
            Dim ws As New Worksheet(Me, sh)
            List.Insert(pos, ws)
            Touch()
            Return ws
        End Function

        Friend Function HasSheet(name As String, except As Worksheet) As Boolean
            For Each w In List
                If w IsNot except AndAlso String.Equals(w.Sh.SheetName, name, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public Sub Save()
            If RO Then Throw New COMException("'" & Name & "' is read-only.", &H800A03EC)
            SaveAs(If(FullName = "", Name, FullName))
        End Sub

        ' Writes the format FileFormat (51 xlsx, 52 xlsm, 56 xls, 6 csv) or the file name's extension names;
        ' a name without a known extension gets the workbook's own (.xlsx for a new one).
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing,
                Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                Optional Local As Object = Nothing) Implements _Workbook.SaveAs
            Dim unused = B
            ' Only Filename and FileFormat are used. Password, AccessMode, TextCodepage and the
            ' other arguments are ignored, so unlike Excel no password is set on the saved file.
            Dim fn = If(Given(Filename), CStr(Filename), Name)
            Dim leaf = fn.Substring(Math.Max(fn.LastIndexOf("\"c), fn.LastIndexOf("/"c)) + 1)
            Dim dot = leaf.LastIndexOf("."c)
            Dim ext = If(dot >= 0, leaf.Substring(dot).ToLowerInvariant(), "")
            Dim known = ext = ".xls" OrElse ext = ".xlsx" OrElse ext = ".xlsm" OrElse ext = ".csv"
            Dim fmt = If(known, ext, OwnExt)
            If Given(FileFormat) Then
                Select Case CInt(FileFormat)
                    Case 51 : fmt = ".xlsx"
                    Case 52 : fmt = ".xlsm"
                    Case 56 : fmt = ".xls"
                    Case 6 : fmt = ".csv"
                    Case Else : Throw New COMException("SaveAs method of Workbook class failed", &H800A03EC)
                End Select
            End If
            If Not known Then fn &= fmt
            Dim full = Path.GetFullPath(fn)
            If RO AndAlso String.Equals(full, FullName, StringComparison.OrdinalIgnoreCase) Then
                Throw New COMException("Cannot access read-only document '" & Name & "'.", &H800A03EC)
            End If
            If fmt = ".csv" Then
                WriteCsv(List(Math.Max(0, Math.Min(bk.ActiveSheetIndex, List.Count - 1))), full)
            Else
                If fmt = ".xls" AndAlso Not TypeOf bk Is HSSFWorkbook Then Convert(New HSSFWorkbook())
                If fmt <> ".xls" AndAlso TypeOf bk Is HSSFWorkbook Then Convert(New XSSFWorkbook())
                If vbp IsNot Nothing Then vbp.Strip()
                Dim act = bk.ActiveSheetIndex
                If act >= bk.NumberOfSheets OrElse bk.IsSheetHidden(act) OrElse bk.IsSheetVeryHidden(act) Then
                    act = List.FindIndex(Function(w) w.Visible = XlSheetVisibility.xlSheetVisible)
                    bk.SetActiveSheet(act)
                    bk.FirstVisibleTab = act
                End If
                Using ms As New MemoryStream()
                    bk.Write(ms)
                    File.WriteAllBytes(full, ms.ToArray())
                End Using
            End If
            FullName = full : Name = Path.GetFileName(full) : OwnExt = fmt : RO = False
        End Sub

        ' Moves every sheet into a workbook of the other file type (for saving .xls as .xlsx and back).
        Private Sub Convert(nb As IWorkbook)
            Dim tmp As New Workbook(App, nb, Name, "", OwnExt, False)
            For Each w In List
                tmp.List.Add(New Worksheet(tmp, nb.CreateSheet(w.Sh.SheetName)))
            Next
            For i = 0 To List.Count - 1
                CopySheet(List(i), tmp.List(i))
                If bk.IsSheetVeryHidden(i) Then
                    nb.SetSheetHidden(i, SheetState.VeryHidden)
                ElseIf bk.IsSheetHidden(i) Then
                    nb.SetSheetHidden(i, SheetState.Hidden)
                End If
            Next
            nb.SetActiveSheet(Math.Min(bk.ActiveSheetIndex, List.Count - 1))
            bk = nb
            For i = 0 To List.Count - 1
                List(i).Rebind(nb.GetSheetAt(i))
            Next
            StyleMap.Clear()
            Touch()
        End Sub

        ' Closes without saving unless SaveChanges is True; the workbook leaves Workbooks.
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing) Implements _Workbook.Close
            ' RouteWorkbook is ignored. When SaveChanges is omitted, the workbook closes unsaved,
            ' where Excel would ask about unsaved changes.
            Dim unused = B
            If Given(SaveChanges) AndAlso CBool(SaveChanges) Then
                If Given(Filename) Then SaveAs(Filename) Else Save()
            End If
            Closed = True
            Dim books = App.Workbooks
            books.List.Remove(Me)
            If books.Active Is Me Then books.Active = If(books.List.Count > 0, books.List(books.List.Count - 1), Nothing)
            If App.Clip IsNot Nothing AndAlso App.Clip.Src.Wb Is Me Then App.Clip = Nothing
        End Sub
    End Class

    ' Every change drops the evaluator, so it needs no dependency tracking (whose cache set indexes by
    ' hash code and fails on Mono when the hash is negative).
    Friend Class NoDependencies
        Inherits NPOI.SS.Formula.IStabilityClassifier
        Public Overrides Function IsCellFinal(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As Boolean
            Return True
        End Function
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly wb As Workbook

        Friend Sub New(wb As Workbook)
            Me.wb = wb
        End Sub

        ' 1-based index.
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim unused = wb.B
                ' Only a number is accepted. Excel's Sheets.Item also takes a sheet name, which
                ' CInt here cannot convert.
                Dim i = CInt(Index)
                If i < 1 OrElse i > wb.List.Count Then Throw New COMException("Invalid index.", &H8002000B)
                Return wb.List(i - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Dim unused = wb.B
                Return wb.List.Count
            End Get
        End Property

        ' Adds Count new sheets (SheetN) before Before, after After, or before the active sheet; returns the last one added.
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            ' The Type argument is ignored, so only worksheets are added, whereas Excel can add
            ' other sheet types by Type.
            Dim b = wb.B
            Dim pos As Integer
            If Given(After) Then
                pos = wb.List.IndexOf(CType(After, Worksheet)) + 1
                If pos = 0 Then Throw New COMException("Add method of Sheets class failed", &H800A03EC)
            ElseIf Given(Before) Then
                pos = wb.List.IndexOf(CType(Before, Worksheet))
                If pos < 0 Then Throw New COMException("Add method of Sheets class failed", &H800A03EC)
            Else
                pos = Math.Min(b.ActiveSheetIndex, wb.List.Count)
            End If
            Dim ws As Worksheet = Nothing
            For k = 1 To If(Given(Count), CInt(Count), 1)
                Dim n = wb.List.Count + 1
                While wb.HasSheet("Sheet" & n, Nothing)
                    n += 1
                End While
                ws = wb.NewSheet("Sheet" & n, pos)
            Next
            Return ws
        End Function

        ' Enumerates a snapshot, so sheets deleted inside the loop do not disturb it.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim unused = wb.B
            Return wb.List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Names
        Private ReadOnly wb As Workbook

        Friend Sub New(wb As Workbook)
            Me.wb = wb
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return wb.B.NumberOfNames
            End Get
        End Property

        ' 1-based index.
        Public Function Item(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
            Dim b = wb.B
            ' IndexLocal and RefersTo are ignored and Index must be a number, whereas Excel's
            ' Names.Item can also find a name by its text.
            Dim i = CInt(Index)
            If i < 1 OrElse i > b.NumberOfNames Then Throw New COMException("Invalid index.", &H8002000B)
            Return New Name(wb, b.GetNameAt(i - 1))
        End Function
    End Class

    Public Class Name
        Private ReadOnly wb As Workbook, nm As IName

        Friend Sub New(wb As Workbook, nm As IName)
            Me.wb = wb : Me.nm = nm
        End Sub

        Private Function Index() As Integer
            Dim b = wb.B
            For i = 0 To b.NumberOfNames - 1
                If b.GetNameAt(i) Is nm Then Return i
            Next
            Throw New COMException("The name was deleted.", &H800A03EC)
        End Function

        ' False for hidden names (as Excel keeps _FilterDatabase and names hidden by code).
        Public ReadOnly Property Visible As Boolean
            Get
                ' Read-only in this stub, whereas Excel's Name.Visible can also be set.
                Dim i = Index()
                Dim h = TryCast(wb.B, HSSFWorkbook)
                If h IsNot Nothing Then Return Not h.GetNameRecord(i).IsHiddenName
                Return Not CType(Inner(nm, "GetCTName"), NPOI.OpenXmlFormats.Spreadsheet.CT_DefinedName).hidden
            End Get
        End Property

        Public Sub Delete()
            wb.B.RemoveName(Index())
            wb.Touch()
        End Sub
    End Class
End Namespace
