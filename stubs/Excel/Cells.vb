' Stands in for Excel's object model (Microsoft.Office.Interop.Excel) over NPOI 2.4.1:
' how Excel reads, writes, shows, copies and pastes cell contents, styles and formulas.

Namespace Microsoft.Office.Interop.Excel
    ' One copied cell: its place in the block, its source position, stored value, formula and style.
    Friend Class ClipCell
        Friend R, C, SrcR, SrcC As Integer
        Friend V As Object
        Friend F As String
        Friend St As ICellStyle
    End Class

    ' The clipboard: a snapshot of a copied block.
    Friend Class Clip
        Friend Src As Worksheet
        Friend Book As IWorkbook
        Friend SheetIx, NRows, NCols As Integer
        Friend ReadOnly Cells As New List(Of ClipCell)
    End Class

    Friend Module Xl
        Private ReadOnly shown As New DataFormatter(CultureInfo.CurrentCulture)

        Friend Function Ver(b As IWorkbook) As NPOI.SS.SpreadsheetVersion
            Return If(TypeOf b Is HSSFWorkbook, NPOI.SS.SpreadsheetVersion.EXCEL97, NPOI.SS.SpreadsheetVersion.EXCEL2007)
        End Function

        ' The index of the plain cell style: 15 in .xls (0-14 are style records there), 0 in .xlsx.
        Friend Function Plain(b As IWorkbook) As Short
            Return If(TypeOf b Is HSSFWorkbook, 15S, 0S)
        End Function

        ' The object an NPOI member that 2.4.1 keeps internal returns (the OOXML beans under XSSF objects).
        Friend Function Inner(o As Object, member As String) As Object
            Return o.GetType().GetMethod(member, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic).Invoke(o, Nothing)
        End Function

        ' Missing (Type.Missing / an omitted argument) and Nothing both mean "not supplied".
        Friend Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

        Friend Function GetCell(sh As ISheet, r As Integer, c As Integer, create As Boolean) As ICell
            Dim row = sh.GetRow(r - 1)
            If row Is Nothing Then
                If Not create Then Return Nothing
                row = sh.CreateRow(r - 1)
            End If
            Dim cell = row.GetCell(c - 1)
            If cell Is Nothing AndAlso create Then cell = row.CreateCell(c - 1)
            Return cell
        End Function

        ' The stored value: Double, String, Boolean, Byte (error code) or Nothing; a formula gives its result.
        Friend Function RawOf(ws As Worksheet, c As ICell) As Object
            If c Is Nothing Then Return Nothing
            Dim t = c.CellType
            If t = CellType.Formula Then
                Try
                    Dim v = ws.Wb.Eval.Evaluate(c)
                    If v Is Nothing Then Return Nothing
                    Select Case v.CellType
                        Case CellType.Numeric : Return v.NumberValue
                        Case CellType.String : Return v.StringValue
                        Case CellType.Boolean : Return v.BooleanValue
                        Case CellType.Error : Return CByte(v.ErrorValue)
                    End Select
                    Return Nothing
                Catch
                    t = c.CachedFormulaResultType
                End Try
            End If
            Select Case t
                Case CellType.Numeric : Return c.NumericCellValue
                Case CellType.String : Return c.StringCellValue
                Case CellType.Boolean : Return c.BooleanCellValue
                Case CellType.Error : Return c.ErrorCellValue
            End Select
            Return Nothing
        End Function

        Private Function IsDateStyle(c As ICell) As Boolean
            Return DateUtil.IsADateFormat(c.CellStyle.DataFormat, c.CellStyle.GetDataFormatString())
        End Function

        ' What Excel's Range.Value returns: dates as DateTime, errors as CVErr codes.
        Friend Function ValueOf(ws As Worksheet, c As ICell) As Object
            Dim v = RawOf(ws, c)
            If TypeOf v Is Double AndAlso IsDateStyle(c) AndAlso DateUtil.IsValidExcelDate(CDbl(v)) Then Return DateUtil.GetJavaDate(CDbl(v))
            If TypeOf v Is Byte Then Return -2146826288 + CInt(v)
            Return v
        End Function

        ' Stores a value as it is: Nothing clears, DateTime gets a date format.
        Friend Sub SetRaw(ws As Worksheet, c As ICell, v As Object)
            If c.CellType = CellType.Formula Then c.SetCellType(CellType.Blank)
            If Not Given(v) OrElse TypeOf v Is DBNull Then
                c.SetCellType(CellType.Blank)
            ElseIf TypeOf v Is String Then
                c.SetCellValue(CStr(v))
            ElseIf TypeOf v Is Boolean Then
                c.SetCellValue(CBool(v))
            ElseIf TypeOf v Is DateTime Then
                c.SetCellValue(CDate(v))
                ' A written date gets this fixed year/month/day format in this stub, unlike Excel,
                ' which formats a date assigned through Range.Value with the system's short date
                ' format.
                If Not IsDateStyle(c) Then c.CellStyle = FmtStyle(ws.Wb, c.CellStyle, If(CDate(v).TimeOfDay.Ticks = 0, "yyyy/m/d", "yyyy/m/d h:mm"))
            ElseIf TypeOf v Is Byte Then
                c.SetCellErrorValue(CByte(v))
            Else
                c.SetCellValue(System.Convert.ToDouble(v))
            End If
        End Sub

        ' Stores a value as if typed into the cell: "=..." is a formula, numeric, TRUE/FALSE and date text
        ' become numbers, booleans and dates; a leading apostrophe keeps text.
        Friend Sub SetTyped(ws As Worksheet, c As ICell, v As Object)
            If Not TypeOf v Is String Then SetRaw(ws, c, v) : Return
            Dim s = CStr(v), t = s.Trim(), d As Double, dt As DateTime
            If s.Length > 1 AndAlso s.StartsWith("=") Then
                c.SetCellFormula(s.Substring(1))
            ElseIf s.StartsWith("'") Then
                SetRaw(ws, c, s.Substring(1))
            ElseIf s = "" Then
                SetRaw(ws, c, Nothing)
            ElseIf Double.TryParse(t, NumberStyles.Float, CultureInfo.CurrentCulture, d) AndAlso Not Double.IsInfinity(d) AndAlso Not Double.IsNaN(d) Then
                SetRaw(ws, c, d)
            ElseIf t.Equals("TRUE", StringComparison.OrdinalIgnoreCase) OrElse t.Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then
                SetRaw(ws, c, t.Length = 4)
            ElseIf DateTime.TryParseExact(t, {"yyyy/M/d", "yyyy-M-d", "yyyy/M/d H:mm", "yyyy-M-d H:mm", "yyyy/M/d H:mm:ss", "yyyy-M-d H:mm:ss"},
                                          CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                SetRaw(ws, c, dt)
            Else
                SetRaw(ws, c, s)
            End If
        End Sub

        ' The cell's text as shown (LookIn xlValues), or as in the formula bar (xlFormulas).
        Friend Function CellText(ws As Worksheet, c As ICell, asShown As Boolean) As String
            If c Is Nothing OrElse c.CellType = CellType.Blank Then Return ""
            If Not asShown Then
                If c.CellType = CellType.Formula Then Return "=" & c.CellFormula
                If c.CellType = CellType.String Then Return c.StringCellValue
                If c.CellType = CellType.Boolean Then Return If(c.BooleanCellValue, "TRUE", "FALSE")
                If c.CellType = CellType.Numeric AndAlso Not IsDateStyle(c) Then Return c.NumericCellValue.ToString("G15", CultureInfo.CurrentCulture)
            End If
            Try
                Return shown.FormatCellValue(c, ws.Wb.Eval)
            Catch
                Return shown.FormatCellValue(c)
            End Try
        End Function

        ' Excel's * ? ~ wildcards as a regular expression over the whole text or any part.
        Friend Function Wildcard(what As String, whole As Boolean, matchCase As Boolean) As Regex
            Dim sb As New StringBuilder(If(whole, "^", ""))
            Dim i = 0
            While i < what.Length
                Dim ch = what(i)
                If ch = "~"c AndAlso i + 1 < what.Length AndAlso "*?~".IndexOf(what(i + 1)) >= 0 Then
                    sb.Append(Regex.Escape(what(i + 1).ToString())) : i += 2 : Continue While
                End If
                sb.Append(If(ch = "*"c, ".*", If(ch = "?"c, ".", Regex.Escape(ch.ToString()))))
                i += 1
            End While
            If whole Then sb.Append("$")
            Return New Regex(sb.ToString(), If(matchCase, RegexOptions.Singleline, RegexOptions.Singleline Or RegexOptions.IgnoreCase))
        End Function

        ' An AutoFilter criterion against a cell's shown text.
        Friend Function Meets(text As String, crit As String) As Boolean
            Dim op = "="
            For Each o In {"<>", ">=", "<=", "=", ">", "<"}
                If crit.StartsWith(o) Then op = o : crit = crit.Substring(o.Length) : Exit For
            Next
            Dim a, b As Double
            Dim cmp As Integer
            If Double.TryParse(text, a) AndAlso Double.TryParse(crit, b) Then
                cmp = a.CompareTo(b)
            ElseIf op = "=" OrElse op = "<>" Then
                Return Wildcard(crit, True, False).IsMatch(text) = (op = "=")
            Else
                cmp = String.Compare(text, crit, StringComparison.CurrentCultureIgnoreCase)
            End If
            Select Case op
                Case "=" : Return cmp = 0
                Case "<>" : Return cmp <> 0
                Case ">" : Return cmp > 0
                Case "<" : Return cmp < 0
                Case ">=" : Return cmp >= 0
                Case Else : Return cmp <= 0
            End Select
        End Function

        ' A style of workbook dst looking like src (of book srcBook), optionally without borders.
        Friend Function MapStyle(src As ICellStyle, srcBook As IWorkbook, dst As Workbook, noBorders As Boolean) As ICellStyle
            Dim b = dst.B
            If srcBook Is b AndAlso Not noBorders Then Return src
            Dim key = "s" & RuntimeHelpers.GetHashCode(srcBook) & ":" & src.Index & ":" & noBorders
            Dim st As ICellStyle = Nothing
            If dst.StyleMap.TryGetValue(key, st) Then Return st
            st = b.CreateCellStyle()
            If TypeOf srcBook Is HSSFWorkbook AndAlso TypeOf b Is HSSFWorkbook Then
                st.CloneStyleFrom(src)
            Else
                st.Alignment = src.Alignment : st.VerticalAlignment = src.VerticalAlignment : st.WrapText = src.WrapText
                st.DataFormat = b.CreateDataFormat().GetFormat(src.GetDataFormatString())
                Dim f1 = src.GetFont(srcBook), f2 = b.CreateFont()
                f2.FontName = f1.FontName : f2.FontHeightInPoints = f1.FontHeightInPoints : f2.IsBold = f1.IsBold : f2.IsItalic = f1.IsItalic
                f2.Underline = f1.Underline : f2.Color = f1.Color : f2.IsStrikeout = f1.IsStrikeout
                If TypeOf f1 Is XSSFFont AndAlso TypeOf f2 Is XSSFFont AndAlso CType(f1, XSSFFont).GetXSSFColor() IsNot Nothing Then CType(f2, XSSFFont).SetColor(CType(f1, XSSFFont).GetXSSFColor())
                st.SetFont(f2)
                If TypeOf b Is XSSFWorkbook Then
                    XssfBorderFill(CType(st, XSSFCellStyle), CType(b, XSSFWorkbook), src, noBorders)
                Else
                    st.BorderLeft = src.BorderLeft : st.BorderRight = src.BorderRight : st.BorderTop = src.BorderTop : st.BorderBottom = src.BorderBottom
                    st.LeftBorderColor = src.LeftBorderColor : st.RightBorderColor = src.RightBorderColor
                    st.TopBorderColor = src.TopBorderColor : st.BottomBorderColor = src.BottomBorderColor
                    st.FillPattern = src.FillPattern : st.FillForegroundColor = src.FillForegroundColor : st.FillBackgroundColor = src.FillBackgroundColor
                End If
            End If
            If noBorders AndAlso TypeOf b Is HSSFWorkbook Then
                st.BorderLeft = BorderStyle.None : st.BorderRight = BorderStyle.None : st.BorderTop = BorderStyle.None : st.BorderBottom = BorderStyle.None
            End If
            dst.StyleMap(key) = st
            Return st
        End Function

        ' NPOI 2.4.1's XSSF border and fill setters edit a record other styles may share, so an XSSF style
        ' gets its border and fill as whole new records.
        Private Sub XssfBorderFill(st As XSSFCellStyle, b As XSSFWorkbook, src As ICellStyle, noBorders As Boolean)
            Dim bd As CT_Border, fl As CT_Fill
            If TypeOf src Is XSSFCellStyle Then
                bd = CType(Inner(src, "GetCTBorder"), CT_Border).Copy()
                fl = CType(Inner(src, "GetCTFill"), CT_Fill).Copy()
            Else
                bd = New CT_Border()
                Dim sides = {bd.AddNewLeft(), bd.AddNewRight(), bd.AddNewTop(), bd.AddNewBottom()}
                Dim styles = {src.BorderLeft, src.BorderRight, src.BorderTop, src.BorderBottom}
                Dim colors = {src.LeftBorderColor, src.RightBorderColor, src.TopBorderColor, src.BottomBorderColor}
                For i = 0 To 3
                    sides(i).style = CType(CInt(styles(i)), ST_BorderStyle)
                    If styles(i) <> BorderStyle.None Then sides(i).color = New CT_Color() With {.indexed = CUInt(colors(i)), .indexedSpecified = True}
                Next
                fl = New CT_Fill()
                Dim pf = fl.AddNewPatternFill()
                pf.patternType = CType(CInt(src.FillPattern), ST_PatternType)
                pf.fgColor = New CT_Color() With {.indexed = CUInt(src.FillForegroundColor), .indexedSpecified = True}
                pf.bgColor = New CT_Color() With {.indexed = CUInt(src.FillBackgroundColor), .indexedSpecified = True}
            End If
            If noBorders Then bd = New CT_Border()
            Dim xf = CType(Inner(st, "GetCoreXf"), CT_Xf)
            xf.borderId = CUInt(b.GetStylesSource().PutBorder(New NPOI.XSSF.UserModel.Extensions.XSSFCellBorder(bd)))
            xf.applyBorder = True
            xf.fillId = CUInt(b.GetStylesSource().PutFill(New NPOI.XSSF.UserModel.Extensions.XSSFCellFill(fl)))
            xf.applyFill = True
        End Sub

        ' The style baseStyle with number format fmt, in workbook wb.
        Friend Function FmtStyle(wb As Workbook, baseStyle As ICellStyle, fmt As String) As ICellStyle
            If baseStyle.GetDataFormatString() = fmt Then Return baseStyle
            Dim key = "f" & baseStyle.Index & ":" & fmt
            Dim st As ICellStyle = Nothing
            If wb.StyleMap.TryGetValue(key, st) Then Return st
            st = wb.B.CreateCellStyle()
            st.CloneStyleFrom(baseStyle)
            st.DataFormat = wb.B.CreateDataFormat().GetFormat(fmt)
            wb.StyleMap(key) = st
            Return st
        End Function

        ' A formula of sheet sheetIx in book moved by dr rows and dc columns: relative references shift,
        ' references pushed off the sheet become #REF!.
        Friend Function ShiftFormula(f As String, book As IWorkbook, sheetIx As Integer, dr As Integer, dc As Integer, maxR As Integer, maxC As Integer) As String
            If dr = 0 AndAlso dc = 0 Then Return f
            Dim ew As Object
            If TypeOf book Is HSSFWorkbook Then ew = HSSFEvaluationWorkbook.Create(book) Else ew = XSSFEvaluationWorkbook.Create(book)
            Dim ptgs = FormulaParser.Parse(f, CType(ew, IFormulaParsingWorkbook), FormulaType.Cell, sheetIx)
            Dim lastR = Ver(book).LastRowIndex, lastC = Ver(book).LastColumnIndex
            For i = 0 To ptgs.Length - 1
                If TypeOf ptgs(i) Is RefPtgBase Then
                    Dim q = CType(ptgs(i), RefPtgBase)
                    If q.IsRowRelative Then q.Row += dr
                    If q.IsColRelative Then q.Column += dc
                    If q.Row < 0 OrElse q.Row >= maxR OrElse q.Column < 0 OrElse q.Column >= maxC Then ptgs(i) = New RefErrorPtg()
                ElseIf TypeOf ptgs(i) Is AreaPtgBase Then
                    Dim q = CType(ptgs(i), AreaPtgBase)
                    If Not (q.FirstRow = 0 AndAlso q.LastRow = lastR) Then
                        If q.IsFirstRowRelative Then q.FirstRow += dr
                        If q.IsLastRowRelative Then q.LastRow += dr
                    End If
                    If Not (q.FirstColumn = 0 AndAlso q.LastColumn = lastC) Then
                        If q.IsFirstColRelative Then q.FirstColumn += dc
                        If q.IsLastColRelative Then q.LastColumn += dc
                    End If
                    If q.FirstRow < 0 OrElse q.LastRow >= Math.Max(maxR, lastR + 1) OrElse q.FirstColumn < 0 OrElse q.LastColumn >= Math.Max(maxC, lastC + 1) Then ptgs(i) = New AreaErrPtg()
                End If
            Next
            Return FormulaRenderer.ToFormulaString(CType(ew, IFormulaRenderingWorkbook), ptgs)
        End Function

        ' A snapshot of a block (its rows as Range.RowList gives them, leaving out filtered rows).
        Friend Function Snap(rg As Range) As Clip
            Dim ws = rg.Ws, sh = ws.Sh
            Dim cl As New Clip With {.Src = ws, .Book = ws.Wb.B, .SheetIx = ws.Wb.B.GetSheetIndex(sh), .NCols = rg.C2 - rg.C1 + 1}
            Dim rows = rg.RowList(False)
            cl.NRows = rows.Count
            For i = 0 To rows.Count - 1
                If rows(i) > sh.LastRowNum + 1 Then Exit For
                Dim row = sh.GetRow(rows(i) - 1)
                If row Is Nothing Then Continue For
                For Each c In row.Cells
                    Dim cc = c.ColumnIndex + 1
                    If cc < rg.C1 OrElse cc > rg.C2 Then Continue For
                    cl.Cells.Add(New ClipCell With {.R = i, .C = cc - rg.C1, .SrcR = rows(i), .SrcC = cc, .V = RawOf(ws, c),
                                 .F = If(c.CellType = CellType.Formula, c.CellFormula, Nothing), .St = c.CellStyle})
                Next
            Next
            Return cl
        End Function

        ' Pastes a snapshot with its top-left at (r0, c0) of ws, by paste kind.
        Friend Sub PasteClip(cl As Clip, ws As Worksheet, r0 As Integer, c0 As Integer, kind As XlPasteType)
            Dim sh = ws.Sh
            If r0 + cl.NRows - 1 > ws.MaxRow OrElse c0 + cl.NCols - 1 > ws.MaxCol Then
                Throw New System.Runtime.InteropServices.COMException("The paste area does not fit the sheet.", &H800A03EC)
            End If
            ' Every paste kind other than xlPasteFormats writes cell values in this stub, so kinds
            ' such as xlPasteColumnWidths or xlPasteComments also overwrite contents, unlike
            ' Excel, where they paste only column widths or comments.
            Dim content = kind <> XlPasteType.xlPasteFormats
            ' xlPasteFormulasAndNumberFormats is not one of these kinds and is not handled below,
            ' so it pastes only values here, unlike Excel, which pastes formulas and number
            ' formats for it.
            Dim formulas = kind = XlPasteType.xlPasteAll OrElse kind = XlPasteType.xlPasteFormulas OrElse kind = XlPasteType.xlPasteAllExceptBorders
            Dim styles = kind = XlPasteType.xlPasteAll OrElse kind = XlPasteType.xlPasteFormats OrElse kind = XlPasteType.xlPasteAllExceptBorders
            Dim have As New HashSet(Of Long)
            For Each x In cl.Cells
                have.Add(CLng(x.R) * 100000 + x.C)
            Next
            ' Cells of the target block with no copied counterpart are emptied (and unformatted when styles paste).
            For r = 0 To Math.Min(cl.NRows - 1, sh.LastRowNum + 1 - r0)
                Dim row = sh.GetRow(r0 + r - 1)
                If row Is Nothing Then Continue For
                For Each c In row.Cells.ToArray()
                    Dim cc = c.ColumnIndex + 1 - c0
                    If cc < 0 OrElse cc >= cl.NCols OrElse have.Contains(CLng(r) * 100000 + cc) Then Continue For
                    If styles AndAlso content Then
                        row.RemoveCell(c)
                    ElseIf styles Then
                        c.CellStyle = ws.Wb.B.GetCellStyleAt(Plain(ws.Wb.B))
                    Else
                        SetRaw(ws, c, Nothing)
                    End If
                Next
            Next
            For Each x In cl.Cells
                Dim tr = r0 + x.R, tc = c0 + x.C
                Dim c = GetCell(sh, tr, tc, True)
                If content Then
                    SetRaw(ws, c, x.V)
                    If x.F IsNot Nothing AndAlso formulas Then
                        Try
                            c.SetCellFormula(ShiftFormula(x.F, cl.Book, cl.SheetIx, tr - x.SrcR, tc - x.SrcC, ws.MaxRow, ws.MaxCol))
                        Catch
                            SetRaw(ws, c, x.V)
                        End Try
                    End If
                End If
                If styles Then c.CellStyle = MapStyle(x.St, cl.Book, ws.Wb, kind = XlPasteType.xlPasteAllExceptBorders)
                If kind = XlPasteType.xlPasteValuesAndNumberFormats Then c.CellStyle = FmtStyle(ws.Wb, c.CellStyle, x.St.GetDataFormatString())
            Next
            ws.Wb.Touch()
        End Sub

        ' Copies a whole sheet's cells, formulas, styles, row heights, column widths and merged cells.
        Friend Sub CopySheet(src As Worksheet, dst As Worksheet)
            ' Only cells, row heights and hidden rows, column widths and hidden columns, and
            ' merged regions are copied, unlike Excel's Worksheet.Copy, which also carries
            ' comments, data validation, conditional formats, drawings and page setup.
            Dim s = src.Sh, d = dst.Sh, book = src.Wb.B, maxc = 0
            For r = s.FirstRowNum To s.LastRowNum
                Dim row = s.GetRow(r)
                If row Is Nothing Then Continue For
                Dim nr = d.CreateRow(r)
                nr.Height = row.Height : nr.ZeroHeight = row.ZeroHeight
                For Each c In row.Cells
                    Dim nc = nr.CreateCell(c.ColumnIndex)
                    nc.CellStyle = MapStyle(c.CellStyle, book, dst.Wb, False)
                    SetRaw(dst, nc, RawOf(src, c))
                    If c.CellType = CellType.Formula Then
                        Try
                            nc.SetCellFormula(c.CellFormula)
                        Catch
                            SetRaw(dst, nc, RawOf(src, c))
                        End Try
                    End If
                    maxc = Math.Max(maxc, c.ColumnIndex + 1)
                Next
            Next
            d.DefaultColumnWidth = s.DefaultColumnWidth : d.DefaultRowHeight = s.DefaultRowHeight
            For c = 0 To maxc - 1
                d.SetColumnWidth(c, s.GetColumnWidth(c))
                If s.IsColumnHidden(c) Then d.SetColumnHidden(c, True)
            Next
            For i = 0 To s.NumMergedRegions - 1
                d.AddMergedRegion(s.GetMergedRegion(i))
            Next
            dst.Wb.Touch()
        End Sub

        ' Reads CSV text (UTF-8, or the Chinese ANSI code page) into a sheet, each field as if typed.
        Friend Sub ReadCsv(ws As Worksheet, bytes As Byte())
            Dim text As String
            Try
                text = New UTF8Encoding(False, True).GetString(bytes)
            Catch ex As DecoderFallbackException
                text = Encoding.GetEncoding(936).GetString(bytes)
            End Try
            text = text.TrimStart(ChrW(&HFEFF))
            Dim r = 1, c = 1, i = 0, field As New StringBuilder(), quoted = False
            Dim flush = Sub()
                            If field.Length > 0 Then SetTyped(ws, GetCell(ws.Sh, r, c, True), field.ToString())
                            field.Clear()
                        End Sub
            While i < text.Length
                Dim ch = text(i)
                If quoted Then
                    If ch = """"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                        field.Append(ch) : i += 1
                    ElseIf ch = """"c Then
                        quoted = False
                    Else
                        field.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    quoted = True
                ElseIf ch = ","c Then
                    flush() : c += 1
                ElseIf ch = vbCr OrElse ch = vbLf Then
                    If ch = vbCr AndAlso i + 1 < text.Length AndAlso text(i + 1) = vbLf Then i += 1
                    flush() : r += 1 : c = 1
                Else
                    field.Append(ch)
                End If
                i += 1
            End While
            flush()
        End Sub

        ' Writes a sheet's rows 1..last used as CSV of the shown text (UTF-8 with BOM).
        Friend Sub WriteCsv(ws As Worksheet, file As String)
            Dim u = ws.UsedRange, sb As New StringBuilder()
            If u.R2 > 1 OrElse u.C2 > 1 OrElse GetCell(ws.Sh, 1, 1, False) IsNot Nothing Then
                For r = 1 To u.R2
                    For c = 1 To u.C2
                        Dim t = CellText(ws, GetCell(ws.Sh, r, c, False), True)
                        If t.IndexOfAny({","c, """"c, ChrW(10), ChrW(13)}) >= 0 Then t = """" & t.Replace("""", """""") & """"
                        sb.Append(If(c > 1, ",", "")).Append(t)
                    Next
                    sb.Append(vbCrLf)
                Next
            End If
            System.IO.File.WriteAllText(file, sb.ToString(), New UTF8Encoding(True))
        End Sub
    End Module
End Namespace
