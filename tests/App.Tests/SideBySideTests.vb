' Merge modes 7 (简单横向合并, jdlhb) and 8 (智能横向合并, znlhb), run as 开始合并 starts them; unregistered: 10 rows.
Public Class SideBySideTests
    Private ReadOnly dir As String = Books.NewFolder()
    Private ReadOnly outDir As String = Books.NewFolder()

    Private Shared Function R(ParamArray v() As Object) As Object()
        Return v
    End Function

    ' p.xlsx (甲: 12 rows; 乙: some of 甲's headers in another order and one of its own), q.xls (丙, an empty sheet, 丁)
    ' and r.csv; listed as the Windows program lists them (folder\name).
    Private Function Form() As main
        Books.Make(Path.Combine(dir, "p.xlsx"),
            ("甲", {R("姓名", "年龄", "城市")}.Concat(Enumerable.Range(1, 12).Select(Function(i) R("p" & i, 20 + i, "c" & i))).ToArray()),
            ("乙", {R("城市", "姓名", "电话"), R("北京", "q1", 111), R("上海", "q2", 222)}))
        Books.Make(Path.Combine(dir, "q.xls"),
            ("丙", {R("年龄", "姓名", "邮箱"), R(31, "s1", "s1@x"), R(32, "s2", "s2@x")}),
            ("空", {}),
            ("丁", {R("姓名"), R("never")}))
        Books.Make(Path.Combine(dir, "r.csv"), ("r", {R("电话", "姓名"), R(333, "t1")}))
        Dim f As main = Window.Open()
        f.filelistbox.Items.AddRange({dir & "\p.xlsx", dir & "\q.xls", dir & "\r.csv"})
        f.hbsavedir.Text = outDir
        Return f
    End Function

    Private Function Out(name As String) As List(Of Object())
        Return Books.Rows(Path.Combine(outDir, name))
    End Function

    Private Shared ReadOnly Report As Object()() = {R("文件名", "合并结果"), R("p.xlsx", "成功"), R("q.xls", "成功"), R("r.csv", "成功")}

    ' Each used block goes to the right of the last used column, from row 1; 甲 gives 10 rows; the empty sheet is skipped
    ' and q's later sheet 丁 is merged; with neither after-merge action the hidden Excel is quit.
    <Fact>
    Public Sub Mode7SheetsSideBySide()
        Dim before = Microsoft.Office.Interop.Excel.Application.Running
        Using f As main = Form(), d As New Dialogs()
            f.jdlhbradio.Checked = True
            f.hbwcopen.Checked = False
            f.jdlhb()
            Assert.Equal("软件未注册只能合并每个Excel文件的前 10行，要想完整合并数据请注册正式版。", d.Messages.Last())
        End Using
        Assert.Equal(before, Microsoft.Office.Interop.Excel.Application.Running)
        Dim rows = Out("合并后的excel文件.xlsx")
        Assert.Equal(10, rows.Count)
        Assert.Equal(R("姓名", "年龄", "城市", "城市", "姓名", "电话", "年龄", "姓名", "邮箱", "姓名", "电话", "姓名"), rows(0))
        Assert.Equal(R("p1", 21.0, "c1", "北京", "q1", 111.0, 31.0, "s1", "s1@x", "never", 333.0, "t1"), rows(1))
        Assert.Equal(R("p2", 22.0, "c2", "上海", "q2", 222.0, 32.0, "s2", "s2@x"), rows(2))
        Assert.Equal(R("p9", 29.0, "c9"), rows(9))
        Assert.Equal(Report, Out("合并结果报告.xlsx"))
    End Sub

    ' The first sheet whole (10 rows), then each column under its header or under a new one at the right, below the rows there;
    ' the empty sheet is skipped and 丁 after it merged; with neither after-merge action the hidden Excel is quit.
    <Fact>
    Public Sub Mode8ColumnsByHeader()
        Dim before = Microsoft.Office.Interop.Excel.Application.Running
        Using f As main = Form(), d As New Dialogs()
            f.znlhbradio.Checked = True
            f.hbwcopen.Checked = False
            f.znlhb()
            Assert.Equal("软件未注册只能合并每个Excel文件的前 10行，要想完整合并数据请注册正式版。", d.Messages.Last())
        End Using
        Assert.Equal(before, Microsoft.Office.Interop.Excel.Application.Running)
        Dim rows = Out("合并后的excel文件.xlsx")
        Assert.Equal(16, rows.Count)
        Assert.Equal(R("姓名", "年龄", "城市", "电话", "邮箱"), rows(0))
        Assert.Equal(R("p9", 29.0, "c9"), rows(9))
        Assert.Equal({R("q1", Nothing, "北京", 111.0), R("q2", Nothing, "上海", 222.0), R("s1", 31.0, Nothing, Nothing, "s1@x"),
                      R("s2", 32.0, Nothing, Nothing, "s2@x"), R("never"), R("t1", Nothing, Nothing, 333.0)}, rows.Skip(10))
        Assert.Equal(Report, Out("合并结果报告.xlsx"))
    End Sub

    ' Headers match whole and case-insensitively, the last match wins and is written again as the sheet spells it; a blank
    ' header ends a sheet's columns; a header-only sheet adds its headers and no rows.
    <Fact>
    Public Sub Mode8HeaderRules()
        Books.Make(Path.Combine(dir, "h1.xlsx"), ("a", {R("Name", "值", "值", "值2"), R("a", 1, 2, 9)}))
        Books.Make(Path.Combine(dir, "h2.xlsx"),
            ("b", {R("NAME", "值", Nothing, "后"), R("b", 3, Nothing, 5)}),
            ("c", {R("值2", "只有表头")}))
        Using f As main = Window.Open(), d As New Dialogs()
            f.filelistbox.Items.AddRange({dir & "\h1.xlsx", dir & "\h2.xlsx"})
            f.hbsavedir.Text = outDir
            f.znlhbradio.Checked = True
            f.znlhb()
        End Using
        Assert.Equal({R("NAME", "值", "值", "值2", "只有表头"), R("a", 1.0, 2.0, 9.0), R("b", Nothing, 3.0)}, Out("合并后的excel文件.xlsx"))
    End Sub

    ' Sheets chosen by name while the number box still holds earlier text: the names choose (only p's 乙). 停止 pressed
    ' before (in an earlier run) does not stop this one.
    <Fact>
    Public Sub SheetNamesWithNumberBoxText()
        For Each mode In {"jdlhb", "znlhb"}
            Using f As main = Form(), d As New Dialogs()
                Window.Handle(f, "stophb_Click_1")
                f.zdhb2.Checked = True
                f.zdhbtext1.Text = "1"
                f.zdhbtext2.Text = "乙"
                If mode = "jdlhb" Then f.jdlhb() Else f.znlhb()
            End Using
            Assert.Equal({R("城市", "姓名", "电话"), R("北京", "q1", 111.0), R("上海", "q2", 222.0)}, Out("合并后的excel文件.xlsx"))
        Next
    End Sub

    ' A sheet whose data begins in column B is copied up to its last column, and the next sheet goes to its right.
    <Fact>
    Public Sub Mode7DataNotInColumnA()
        Books.Make(Path.Combine(dir, "b.xlsx"), ("b", {R(Nothing, "x", "y", "z"), R(Nothing, 1, 2, 3)}))
        Books.Make(Path.Combine(dir, "c.xlsx"), ("c", {R("w"), R(4)}))
        Using f As main = Window.Open(), d As New Dialogs()
            f.filelistbox.Items.AddRange({dir & "\b.xlsx", dir & "\c.xlsx"})
            f.hbsavedir.Text = outDir
            f.jdlhb()
        End Using
        Assert.Equal({R(Nothing, "x", "y", "z", "w"), R(Nothing, 1.0, 2.0, 3.0, 4.0)}, Out("合并后的excel文件.xlsx"))
    End Sub

    ' Saving fails (the output name is a folder): the failure is shown, not success.
    <Fact>
    Public Sub SaveFails()
        Directory.CreateDirectory(Path.Combine(outDir, "out.xlsx"))
        For Each mode In {"jdlhb", "znlhb"}
            Using f As main = Form(), d As New Dialogs()
                f.hbfilename.Text = "out.xlsx"
                If mode = "jdlhb" Then f.jdlhb() Else f.znlhb()
                Assert.Equal(If(mode = "jdlhb", "文件保存遇到未知错误，请手动保存！", "本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！"), d.Messages.Last())
                Assert.NotEqual("合并成功完成！", f.jdlabel.Text)
            End Using
        Next
    End Sub
End Class
