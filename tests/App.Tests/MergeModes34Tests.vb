' Merge modes 3 (多文件分别合并, dwjtoworkbook) and 4 (工作表合并, sheettogzb), run as 开始合并 starts them; unregistered: 5 rows from the start row.
Public Class MergeModes34Tests
    Private ReadOnly dir As String = Books.NewFolder()
    Private ReadOnly outDir As String = Books.NewFolder()
    Private Shared ReadOnly head As Object() = {"编号", "名称", "数量", "备注"}

    ' a.xlsx (一月: 7 rows, 表头: header only, 三月: 2 rows), b.xls, c.csv, bad.xlsx (not a workbook); column D lies past the
    ' last merged column C. Listed as the file dialog lists them.
    Private Function Form(ParamArray names() As String) As main
        Books.Make(Path.Combine(dir, "a.xlsx"),
            ("一月", {head}.Concat(Enumerable.Range(1, 7).Select(Function(i) New Object() {i, "a" & i, i * 10, "x"})).ToArray()),
            ("表头", {head}),
            ("三月", {head, New Object() {8, "c8", 80, "x"}, New Object() {9, "c9", 90, "x"}}))
        Books.Make(Path.Combine(dir, "b.xls"), ("B", {head, New Object() {1, "b1", 1, "x"}, New Object() {2, "b2", 2, "x"}, New Object() {3, "b3", 3, "x"}}))
        Books.Make(Path.Combine(dir, "c.csv"), ("c", {head, New Object() {1, "c1", 5, "x"}, New Object() {2, "c2", 6, "x"}}))
        File.WriteAllText(Path.Combine(dir, "bad.xlsx"), "not a workbook")
        Dim f As main = Window.Open()
        f.filelistbox.Items.AddRange(names.Select(Function(n) Path.Combine(dir, n)).ToArray())
        f.hbsavedir.Text = outDir
        f.Combo1.SelectedIndex = 2
        Return f
    End Function

    Private Function Out(name As String, Optional sheet As Object = 0) As List(Of Object())
        Return Books.Rows(Path.Combine(outDir, name), sheet)
    End Function

    Private Shared Function R(ParamArray v() As Object) As Object()
        Return v
    End Function

    Private Shared ReadOnly H3 As Object() = R("编号", "名称", "数量")
    Private Shared ReadOnly A1to4 As Object()() = {H3, R(1.0, "a1", 10.0), R(2.0, "a2", 20.0), R(3.0, "a3", 30.0), R(4.0, "a4", 40.0)}
    Private Shared ReadOnly B As Object()() = {H3, R(1.0, "b1", 1.0), R(2.0, "b2", 2.0), R(3.0, "b3", 3.0)}
    Private Shared ReadOnly C As Object()() = {H3, R(1.0, "c1", 5.0), R(2.0, "c2", 6.0)}

    <Fact>
    Public Sub Mode3EachFileIntoAWorkbookOfItsOwnWithTheReport()
        Using f As main = Form("a.xlsx", "b.xls", "c.csv", "bad.xlsx"), d As New Dialogs()
            f.dwjhbradio.Checked = True
            f.hbstartrow.Text = "1,2,2"
            f.dwjtoworkbook()
            Assert.Equal({"合并过程中请不要启动Excel程序！", "软件未注册只能合并每个Excel文件的前 5行，要想完整合并数据请注册正式版。"}, d.Messages)
        End Using
        ' a: 一月 from row 1 (5 rows), 表头 skipped (its last row is above start row 2), 三月 from row 2.
        Assert.Equal(A1to4.Concat({R(8.0, "c8", 80.0), R(9.0, "c9", 90.0)}), Out("合并a.xlsx"))
        Assert.Equal(B, Out("合并b.xlsx"))
        Assert.Equal(C, Out("合并c.xlsx"))
        ' The file that won't open leaves its new workbook empty, saved under its name all the same.
        Assert.All(Out("合并bad.xlsx"), Sub(row) Assert.Empty(row))
        Assert.Equal({R("文件名", "合并结果"), R(Path.Combine(dir, "a.xlsx"), "成功"), R(Path.Combine(dir, "b.xls"), "成功"), R(Path.Combine(dir, "c.csv"), "成功"), R(Path.Combine(dir, "bad.xlsx"), "失败")}, Out("合并结果报告.xlsx"))
    End Sub

    ' The output name is 合并 + the name up to its last dot; odd sheets only; the last row left out; rows whose key (column A)
    ' is blank at the end of a block are pasted over; values only (a formula gives its value).
    <Fact>
    Public Sub Mode3NameFromTheFileAndTheMergeOptions()
        Books.Make(Path.Combine(dir, "q1.report.xls"),
            ("S1", {head, R(1, "x1", "=A2*10"), R(2, "x2", "=A3*10"), R(Nothing, "n3", 0), R(9, "end", 0)}),
            ("S2", {head, R(5, "even", 0)}),
            ("S3", {head, R(7, "y7", 70), R(8, "y8", 80), R(9, "end", 0)}))
        Using f As main = Form(), d As New Dialogs()
            f.filelistbox.Items.Add(Path.Combine(dir, "q1.report.xls"))
            f.dwjhbradio.Checked = True
            f.jshb.Checked = True
            f.hbstartrow.Text = "1,2,2"
            f.hbendrow.Text = "1"
            f.Combo2.SelectedIndex = 0
            f.hbgssradio.Checked = True
            f.dwjtoworkbook()
        End Using
        Assert.Equal({H3, R(1.0, "x1", 10.0), R(2.0, "x2", 20.0), R(7.0, "y7", 70.0), R(8.0, "y8", 80.0)}, Out("合并q1.report.xlsx"))
    End Sub

    ' Names chosen while the number box still holds a list; text in 末尾几行 that is no number counts as 0; a sheet whose
    ' rows left out at the end end above its start row gives nothing (三月: last row 3, 2 left out, start row 2).
    <Fact>
    Public Sub Mode3NamedSheetsAndRowsLeftOut()
        For Each endRows In {"x", "2"}
            Using f As main = Form("a.xlsx"), d As New Dialogs()
                f.dwjhbradio.Checked = True
                f.zdhb2.Checked = True
                f.zdhbtext1.Text = "2"
                f.zdhbtext2.Text = "一月,三月"
                f.hbstartrow.Text = "1,2,2"
                f.hbendrow.Text = endRows
                f.dwjtoworkbook()
            End Using
            Assert.Equal(If(endRows = "x", A1to4.Concat({R(8.0, "c8", 80.0), R(9.0, "c9", 90.0)}), A1to4), Out("合并a.xlsx"))
        Next
    End Sub

    <Fact>
    Public Sub Mode4EverySheetIntoASheetOfItsOwnWithTheReport()
        Dim running = Microsoft.Office.Interop.Excel.Application.Running
        Using f As main = Form("bad.xlsx", "a.xlsx", "b.xls", "c.csv"), d As New Dialogs()
            f.gzbhzradio.Checked = True
            f.hbwcopen.Checked = False
            f.sheettogzb()
            Assert.Equal(2, d.Messages.Count)
        End Using
        Assert.Equal(running, Microsoft.Office.Interop.Excel.Application.Running)
        ' 表头 (a used range of one row) gets no sheet; every sheet is taken from row 1.
        Assert.Equal({"1", "2", "3", "4"}, Books.SheetNames(Path.Combine(outDir, "合并后的excel文件.xlsx")))
        Assert.Equal(A1to4, Out("合并后的excel文件.xlsx", "1"))
        Assert.Equal({H3, R(8.0, "c8", 80.0), R(9.0, "c9", 90.0)}, Out("合并后的excel文件.xlsx", "2"))
        Assert.Equal(B, Out("合并后的excel文件.xlsx", "3"))
        Assert.Equal(C, Out("合并后的excel文件.xlsx", "4"))
        Assert.Equal({R("文件名", "合并结果"), R(Path.Combine(dir, "bad.xlsx"), "失败"), R(Path.Combine(dir, "a.xlsx"), "成功"), R(Path.Combine(dir, "b.xls"), "成功"), R(Path.Combine(dir, "c.csv"), "成功")}, Out("合并结果报告.xlsx"))
    End Sub

    ' Chosen sheets by number or by name; the start row raises the trial cap (rows 1 to 8) and drops a sheet that ends above it.
    <Fact>
    Public Sub Mode4SheetNumbersOrNamesAndStartRow()
        Using f As main = Form("a.xlsx", "b.xls"), d As New Dialogs()
            f.gzbhzradio.Checked = True
            f.zdhb1.Checked = True
            f.zdhbtext1.Text = "1,3"
            f.hbstartrow.Text = "4"
            f.sheettogzb()
        End Using
        Assert.Equal({"1", "2"}, Books.SheetNames(Path.Combine(outDir, "合并后的excel文件.xlsx")))
        Assert.Equal(A1to4.Concat({R(5.0, "a5", 50.0), R(6.0, "a6", 60.0), R(7.0, "a7", 70.0)}), Out("合并后的excel文件.xlsx", "1"))
        Assert.Equal(B, Out("合并后的excel文件.xlsx", "2"))
        Assert.Equal({R("文件名", "合并结果"), R(Path.Combine(dir, "a.xlsx"), "成功"), R(Path.Combine(dir, "b.xls"), "成功")}, Out("合并结果报告.xlsx"))
        ' Names, while the number box still holds its list; a start row list (as the other modes take it) gives its first.
        Using f As main = Form("a.xlsx", "b.xls"), d As New Dialogs()
            f.gzbhzradio.Checked = True
            f.zdhb2.Checked = True
            f.zdhbtext1.Text = "1,3"
            f.zdhbtext2.Text = "三月,B"
            f.hbstartrow.Text = "1,2"
            f.sheettogzb()
        End Using
        Assert.Equal({H3, R(8.0, "c8", 80.0), R(9.0, "c9", 90.0)}, Out("合并后的excel文件.xlsx", "1"))
        Assert.Equal(B, Out("合并后的excel文件.xlsx", "2"))
    End Sub

    ' A file that won't open after a result sheet was added is skipped as a first one is: marked 失败, the rest merged and saved.
    <Fact>
    Public Sub Mode4FileThatWontOpenAfterAnAddedSheetIsSkipped()
        Using f As main = Form("a.xlsx", "bad.xlsx", "b.xls"), d As New Dialogs()
            f.gzbhzradio.Checked = True
            f.sheettogzb()
            Assert.Equal(2, d.Messages.Count)
        End Using
        Assert.Equal({"1", "2", "3"}, Books.SheetNames(Path.Combine(outDir, "合并后的excel文件.xlsx")))
        Assert.Equal(B, Out("合并后的excel文件.xlsx", "3"))
        Assert.Equal({R("文件名", "合并结果"), R(Path.Combine(dir, "a.xlsx"), "成功"), R(Path.Combine(dir, "bad.xlsx"), "失败"), R(Path.Combine(dir, "b.xls"), "成功")}, Out("合并结果报告.xlsx"))
    End Sub
End Class
