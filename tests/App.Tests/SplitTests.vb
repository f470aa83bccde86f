' The split panel (分割): file and folder pickers, the three ways of splitting, stop, missing inputs.
' Every run here is unregistered: 8 rows per file, 3 sheets.
Public Class SplitTests
    ' A workbook of four sheets; the first has a header and 30 rows whose 地区 cycles through 北京, 上海, A/B.
    Private Shared Function Source(dir As String) As String
        ' The source is .xls, so the sheet split shows output kept in the source format.
        Dim file As String = Path.Combine(dir, "数据.xls")
        Dim keys() As String = {"北京", "上海", "A/B"}
        Dim rows As New List(Of Object()) From {New Object() {"编号", "地区", "金额"}}
        For i As Integer = 1 To 30
            ' Row i holds i, keys((i-1) Mod 3) and i*10; row 4 gives 4, 北京, 40.
            rows.Add(New Object() {CDbl(i), keys((i - 1) Mod 3), i * 10.0})
        Next
        ' Four sheets, one more than the trial's limit of three.
        Books.Make(file, ("明细", rows.ToArray()), ("二", {New Object() {"b", 2.0}}), ("三", {New Object() {"c", 3.0}}), ("四", {New Object() {"d", 4.0}}))
        Return file
    End Function

    <Fact>
    Public Sub ByRowCountWithTheFileAndFolderPicked()
        Dim out As String = Books.NewFolder(), file As String = Source(Books.NewFolder())
        Try
            ' The file picker is answered with file and the folder picker with out; the handlers
            ' below fill fgfiletext and fgsavedir from them.
            Using f As main = Window.Open(), d As New Dialogs(file, out)
                Window.Handle(f, "fgbt_Click")
                Window.Handle(f, "Button9_Click")
                Window.Handle(f, "Button10_Click")
                Assert.Equal(file, f.fgfiletext.Text)
                Assert.Equal(out, f.fgsavedir.Text)
                f.fgrow.Text = "10"
                f.fgsavefile.Text = "部分"
                ' fgtorow is called directly, so the run has finished when the asserts after it
                ' read its results.
                f.fgtorow()
                Assert.Equal({"分割过程中请不要启动Excel程序！", "软件未注册前只能按8行数据进行分割！"}, d.Messages)
                Assert.Equal("拆分完成！", f.jdlabel3.Text)
            End Using
            ' 10 rows asked, 8 under the trial, each file with the header; the last holds the 6 rows left.
            Assert.Equal(4, Directory.GetFiles(out).Length)
            For n As Integer = 1 To 4
                Dim rows = Books.Rows(Path.Combine(out, "部分" & n & ".xlsx"))
                Assert.Equal({"编号", "地区", "金额"}, rows(0))
                ' 30 rows in chunks of 8 give 8, 8, 8, 6, and each file adds the header row.
                Assert.Equal(If(n < 4, 9, 7), rows.Count)
                ' For n = 2 the first data row is source row 9: number 9, keys(8 Mod 3) = A/B,
                ' amount 2*80-70 = 90.
                Assert.Equal({CDbl(n * 8 - 7), {"北京", "上海", "A/B"}((n * 8 - 8) Mod 3), n * 80.0 - 70}, rows(1))
            Next
        Finally
            ' Deleted in Finally, so the file goes even when an assert fails.
            IO.File.Delete(Path.Combine(Application.StartupPath, "sz.ini"))
        End Try
    End Sub

    <Fact>
    Public Sub ByRowCountWithoutHeaderTakesRowOneAsData()
        Dim out As String = Books.NewFolder()
        Using f As main = Window.Open(), d As New Dialogs()
            f.fgfiletext.Text = Source(Books.NewFolder())
            f.fgsavedir.Text = out
            ' With the header off, row 1 counts as data: 31 rows give 8, 8, 8, 7.
            f.fgbtcheck.Checked = False
            f.fgrow.Text = "8"
            f.fgsavefile.Text = "块"
            f.fgtorow()
        End Using
        ' Rows 1-8, 9-16, 17-24, 25-31.
        Assert.Equal(4, Directory.GetFiles(out).Length)
        Assert.Equal({"编号", "地区", "金额"}, Books.Rows(Path.Combine(out, "块1.xlsx"))(0))
        Assert.Equal(8, Books.Rows(Path.Combine(out, "块1.xlsx")).Count)
        ' The second file starts at source row 9, whose 编号 is 8.
        Assert.Equal(8.0, Books.Rows(Path.Combine(out, "块2.xlsx"))(0)(0))
        Assert.Equal(7, Books.Rows(Path.Combine(out, "块4.xlsx")).Count)
    End Sub

    <Fact>
    Public Sub ByKeyColumnOneFilePerValueNamedWithoutForbiddenCharacters()
        Dim out As String = Books.NewFolder()
        Using f As main = Window.Open(), d As New Dialogs()
            f.fgfiletext.Text = Source(Books.NewFolder())
            f.fgsavedir.Text = out
            f.fgfs2.Checked = True
            ' Index 1 picks the second column, 地区, as the key.
            f.fggjzl.SelectedIndex = 1
            f.fgtorow()
            Assert.Equal({"分割过程中请不要启动Excel程序！", "软件未注册前只能按8行数据进行分割！"}, d.Messages)
        End Using
        ' Ordinal order fixes the comparison; the / in A/B is dropped from the file name.
        Assert.Equal({"AB_分割.xlsx", "上海_分割.xlsx", "北京_分割.xlsx"}, Directory.GetFiles(out).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal))
        For Each key As String In {"北京", "上海", "A/B"}
            Dim rows = Books.Rows(Path.Combine(out, key.Replace("/", "") & "_分割.xlsx"))
            ' The header and 8 of the key's 10 rows (the trial's limit).
            Assert.Equal(9, rows.Count)
            Assert.Equal({"编号", "地区", "金额"}, rows(0))
            Assert.All(rows.Skip(1), Sub(r) Assert.Equal(key, r(1)))
        Next
    End Sub

    <Fact>
    Public Sub ByKeyColumnKeepsTheColumnsTheLastRowLeavesBlank()
        Dim out As String = Books.NewFolder(), file As String = Path.Combine(Books.NewFolder(), "数据.xls")
        ' The last row has no 金额, yet the output keeps the header's three columns.
        Books.Make(file, ("明细", {New Object() {"编号", "地区", "金额"}, New Object() {1.0, "北京", 10.0}, New Object() {2.0, "上海", 20.0}, New Object() {3.0, "北京"}}))
        Using f As main = Window.Open(), d As New Dialogs()
            f.fgfiletext.Text = file
            f.fgsavedir.Text = out
            f.fgfs2.Checked = True
            f.fggjzl.SelectedIndex = 1
            f.fgtorow()
        End Using
        ' Rows of one key keep their source order, and the short row stays short.
        Assert.Equal({New Object() {"编号", "地区", "金额"}, New Object() {1.0, "北京", 10.0}, New Object() {3.0, "北京"}}, Books.Rows(Path.Combine(out, "北京_分割.xlsx")))
        Assert.Equal({New Object() {"编号", "地区", "金额"}, New Object() {2.0, "上海", 20.0}}, Books.Rows(Path.Combine(out, "上海_分割.xlsx")))
    End Sub

    <Fact>
    Public Sub BySheetOneFilePerSheetInTheSourceFormat()
        Dim out As String = Books.NewFolder()
        Using f As main = Window.Open(), d As New Dialogs()
            f.fgfiletext.Text = Source(Books.NewFolder())
            f.fgsavedir.Text = out
            f.fgfs3.Checked = True
            f.fgtorow()
            Assert.Equal({"分割过程中请不要启动Excel程序！", "软件未注册前只能分割出3个工作表！"}, d.Messages)
        End Using
        ' Three of the four sheets under the trial.
        Assert.Equal(3, Directory.GetFiles(out).Length)
        Assert.Equal({"明细"}, Books.SheetNames(Path.Combine(out, "明细_分割.xls")))
        ' A whole sheet is copied: 31 rows, not cut to 8.
        Assert.Equal(31, Books.Rows(Path.Combine(out, "明细_分割.xls")).Count)
        Assert.Equal({"二"}, Books.SheetNames(Path.Combine(out, "二_分割.xls")))
        Assert.Equal({New Object() {"c", 3.0}}, Books.Rows(Path.Combine(out, "三_分割.xls"), "三"))
    End Sub

    <Fact>
    Public Sub StopDuringARunWritesNoFurtherFile()
        Dim out As String = Books.NewFolder()
        Using f As main = Window.Open(), d As New Dialogs()
            ' 停止 is clicked while the run's first message box is up.
            d.WhileUp = Sub() Window.Handle(f, "tzfgbt_Click")
            f.fgfiletext.Text = Source(Books.NewFolder())
            f.fgsavedir.Text = out
            f.fgrow.Text = "5"
            f.fgtorow()
            ' A stopped run still reports completion and enables the start button again.
            Assert.Equal("拆分完成！", f.jdlabel3.Text)
            Assert.True(f.ksfgbt.Enabled)
        End Using
        Assert.Empty(Directory.GetFiles(out))
    End Sub

    <Fact>
    Public Sub MissingInputsAreAskedForAndNothingStarts()
        Using f As main = Window.Open(), d As New Dialogs()
            ' pubthread unchanged after the clicks means no run was started.
            Dim before As Threading.Thread = pubthread
            Window.Handle(f, "ksfgbt_Click")
            ' Each click fills one more input, so the messages follow the order of the checks.
            f.fgfiletext.Text = "\tmp\a.xls"
            Window.Handle(f, "ksfgbt_Click")
            f.fgsavedir.Text = "\tmp\out"
            Window.Handle(f, "ksfgbt_Click")
            ' A row count of 0 is taken as none set (it would never move on through the rows).
            f.fgrow.Text = "0"
            Window.Handle(f, "ksfgbt_Click")
            ' Key mode with no key column chosen gives its own message.
            f.fgfs2.Checked = True
            Window.Handle(f, "ksfgbt_Click")
            Assert.Same(before, pubthread)
            Assert.True(f.ksfgbt.Enabled)
            ' fgtorow itself takes the 选择文件夹 label showing its prompt as no folder.
            f.selfolder.Text = "选择保存文件夹"
            f.fgtorow()
            ' One message per click, then fgtorow's own folder message.
            Assert.Equal({"请选择要分割的文件！", "请设置分割文件保存位置！", "请设置分割行数！", "请设置分割行数！", "请选择分割关键字列！", "请选择分割后的文件保存位置！"}, d.Messages)
        End Using
    End Sub
End Class
