' Merge modes 5, 6 (cell range: add values / join text) and 9, 10 (by key: add values / join text), as 开始合并 runs them.
Public Class CellMergeTests
    Private Const Trial As String = "未注册该软件，汇总出来的部分数据将以*显示！"
    Private Const KeyTrial As String = "软件未注册部分数据将以***显示，要想完整合并数据请注册正式版。"

    ' Three files of one layout: header, key (K2 in all, K1 in two, K in one), text, numbers with a blank and a text.
    Private Shared Function Inputs() As String()
        Dim dir = Books.NewFolder(), h = New Object() {"编号", "名称", "数量", "金额"}
        Dim a = Path.Combine(dir, "a.xlsx"), b = Path.Combine(dir, "b.xls"), c = Path.Combine(dir, "c.xlsx")
        Books.Make(a, ("Sheet1", {h, New Object() {"K1", "甲", 3.0, Nothing}, New Object() {"K2", "乙", 2.0, 1.5}}))
        Books.Make(b, ("Sheet1", {h, New Object() {"K2", "丙", 4.0, 2.5}, New Object() {"K", "丁", 1.0, "x"}}))
        Books.Make(c, ("Sheet1", {h, New Object() {"K1", "戊", 5.0, 1.0}, New Object() {"K2", "己", Nothing, 3.0}}))
        Return {a, b, c}
    End Function

    ' Lists the files, sets the mode's radio button and range (columns from Combo3 to Combo4), runs the Sub that 开始合并 starts
    ' for that mode, answering its boxes with OK; returns the saved result's rows and the boxes' texts.
    Private Shared Function Run(mode As Func(Of main, RadioButton), routine As Action(Of main), col1 As Integer, col2 As Integer) As (Rows As List(Of Object()), Messages As List(Of String))
        Dim out = Books.NewFolder()
        Using f As main = Window.Open(), d As New Dialogs()
            f.filelistbox.Items.AddRange(Inputs())
            mode(f).Checked = True
            f.Combo3.SelectedIndex = col1
            f.Combo4.SelectedIndex = col2
            f.dygszsjstartrow.Text = "2"
            f.dygszsjendrow.Text = "3"
            f.Combo1.SelectedIndex = 0
            f.hbstartrow.Text = "2"
            f.hbsavedir.Text = out
            f.hbfilename.Text = "结果"
            routine(f)
            Return (Books.Rows(Path.Combine(out, "结果.xlsx")), d.Messages)
        End Using
    End Function

    ' Each cell holds the wanted value or, as the trial masks it, *** (a joined cell: *** then what later files joined).
    Private Shared Sub Check(want As Object()(), got As List(Of Object()))
        Assert.Equal(want.Length, got.Count)
        For r = 0 To want.Length - 1
            For c = 0 To 3
                Dim w = If(c < want(r).Length, want(r)(c), Nothing), g = If(c < got(r).Length, got(r)(c), Nothing)
                If TypeOf g Is String AndAlso CStr(g).StartsWith("***") AndAlso Convert.ToString(w).EndsWith(CStr(g).Substring(3)) Then Continue For
                Assert.Equal(w, g)
            Next
        Next
    End Sub

    <Fact>
    Public Sub CellValuesAddedIntoTheFirstFile()
        Dim res = Run(Function(f) f.dygszljradio, Sub(f) f.dygszljhb(), 2, 3)
        Assert.Equal({"合并过程中请不要启动Excel程序！", Trial}, res.Messages.ToArray())
        ' C2 3+4+5; D2 blank+2.5 is 2.5, +1; C3 2+1 (a blank adds nothing); D3 1.5 with "x" stays 1.5, +3.
        Check({New Object() {"编号", "名称", "数量", "金额"}, New Object() {"K1", "甲", 12.0, 3.5}, New Object() {"K2", "乙", 3.0, 4.5}}, res.Rows)
    End Sub

    <Fact>
    Public Sub CellTextsJoinedIntoTheFirstFile()
        Dim res = Run(Function(f) f.dygsjljradio, Sub(f) f.dygsjljhb(), 1, 3)
        Assert.Equal({"合并过程中请不要启动Excel程序！", Trial}, res.Messages.ToArray())
        ' A join that reads as a number is taken as one ("3"&"4"&"5" = 345, "2.5"&"1" = 2.51), others stay text.
        Check({New Object() {"编号", "名称", "数量", "金额"}, New Object() {"K1", "甲丙戊", 345.0, 2.51}, New Object() {"K2", "乙丁己", 21.0, "1.5x3"}}, res.Rows)
    End Sub

    ' Sheets chosen by name while the number box still holds "1" from an earlier run; the first file has no sheet of that
    ' name, so the second file's 数据 becomes the base (its other sheet left out) and the third's is added or joined into it.
    <Fact>
    Public Sub NamedSheetFirstFoundInTheSecondFile()
        Dim dir = Books.NewFolder(), out = Books.NewFolder(), h = New Object() {"名称", "数量"}
        Dim a = Path.Combine(dir, "a.xlsx"), b = Path.Combine(dir, "b.xlsx"), c = Path.Combine(dir, "c.xlsx")
        Books.Make(a, ("Sheet1", {h, New Object() {"子", 100.0}}))
        Books.Make(b, ("数据", {h, New Object() {"甲", 1.0}, New Object() {"乙", 2.0}}), ("其他", {h, New Object() {"丑", 200.0}}))
        Books.Make(c, ("数据", {h, New Object() {"丙", 10.0}, New Object() {"丁", 20.0}}))
        Using f As main = Window.Open(), d As New Dialogs()
            f.filelistbox.Items.AddRange({a, b, c})
            f.zdhb2.Checked = True
            f.zdhbtext1.Text = "1"
            f.zdhbtext2.Text = "数据"
            f.Combo3.SelectedIndex = 0
            f.Combo4.SelectedIndex = 1
            f.dygszsjstartrow.Text = "2"
            f.dygszsjendrow.Text = "3"
            f.hbsavedir.Text = out
            f.hbfilename.Text = "结果"
            f.dygszljradio.Checked = True
            f.dygszljhb()
            Check({h, New Object() {"甲", 11.0}, New Object() {"乙", 22.0}}, Books.Rows(Path.Combine(out, "结果.xlsx")))
            f.dygsjljradio.Checked = True
            f.dygsjljhb()
            Check({h, New Object() {"甲丙", 110.0}, New Object() {"乙丁", 220.0}}, Books.Rows(Path.Combine(out, "结果.xlsx")))
            Assert.Equal({"合并过程中请不要启动Excel程序！", Trial, "合并过程中请不要启动Excel程序！", Trial}, d.Messages.ToArray())
        End Using
    End Sub

    ' 停止 pressed while the run's first box is up: the first file, nothing merged into it yet, is still saved.
    <Fact>
    Public Sub StopBeforeTheSecondFileSavesTheFirst()
        Dim files = Inputs(), out = Books.NewFolder()
        Using f As main = Window.Open(), d As New Dialogs()
            f.filelistbox.Items.AddRange(files)
            f.allhb.Checked = True
            f.Combo3.SelectedIndex = 2
            f.Combo4.SelectedIndex = 3
            f.dygszsjstartrow.Text = "2"
            f.dygszsjendrow.Text = "3"
            f.hbsavedir.Text = out
            f.hbfilename.Text = "结果"
            d.WhileUp = Sub() Window.Handle(f, "stophb_Click_1")
            f.dygsjljradio.Checked = True
            f.dygsjljhb()
            Assert.Equal(Books.Rows(files(0)), Books.Rows(Path.Combine(out, "结果.xlsx")))
            File.Delete(Path.Combine(out, "结果.xlsx"))
            d.WhileUp = Sub() Window.Handle(f, "stophb_Click_1")
            f.dygszljradio.Checked = True
            f.dygszljhb()
            Assert.Equal(Books.Rows(files(0)), Books.Rows(Path.Combine(out, "结果.xlsx")))
            Assert.Equal("汇总成功完成！", f.jdlabel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub KeyRowsAddedFoundOrAppended()
        Dim res = Run(Function(f) f.gjzdygsz, Sub(f) f.gjzflszljhb(), 2, 3)
        Assert.Equal({"合并过程中请不要启动Excel程序！", KeyTrial}, res.Messages.ToArray())
        ' K1 3+5 and blank+1, K2 2+4 (+blank) and 1.5+2.5+3; K (a whole-cell key, not K1 or K2) appended with key and range only.
        Check({New Object() {"编号", "名称", "数量", "金额"}, New Object() {"K1", "甲", 8.0, 1.0}, New Object() {"K2", "乙", 6.0, 7.0}, New Object() {"K", Nothing, 1.0}}, res.Rows)
    End Sub

    <Fact>
    Public Sub KeyRowsJoinedFoundOrAppended()
        Dim res = Run(Function(f) f.gjzdyglj, Sub(f) f.gjzflsjljhb(), 1, 3)
        Assert.Equal({"合并过程中请不要启动Excel程序！", KeyTrial}, res.Messages.ToArray())
        Check({New Object() {"编号", "名称", "数量", "金额"}, New Object() {"K1", "甲戊", 35.0, 1.0}, New Object() {"K2", "乙丙己", 24.0, "1.52.53"}, New Object() {"K", "丁", 1.0, "x"}}, res.Rows)
    End Sub

    ' A scheme of a range mode is saved only with its range (rows for 5 and 6 only); a key mode run without a start row stops at its message.
    <Fact>
    Public Sub MissingRangeSettingsGetTheirMessages()
        Dim dir = Application.StartupPath, szk = File.ReadAllText(Path.Combine(dir, "szk.z"))
        Const Range As String = "请设置单元格数值/数据汇总合并的"
        Try
            Using f As main = Window.Open(), d As New Dialogs("OK", "OK", "Yes", "OK", "Yes", "OK", "Yes")
                f.szcom.Text = "区域"
                f.dygszljradio.Checked = True
                f.Combo3.SelectedIndex = -1
                Window.Handle(f, "Button11_Click")
                f.Combo3.SelectedIndex = 2 : f.Combo4.SelectedIndex = -1
                Window.Handle(f, "Button11_Click")
                f.Combo4.SelectedIndex = 3 : f.dygszsjstartrow.Text = ""
                Window.Handle(f, "Button11_Click")
                f.dygsjljradio.Checked = True : f.dygszsjstartrow.Text = "2" : f.dygszsjendrow.Text = " "
                Window.Handle(f, "Button11_Click")
                f.gjzdygsz.Checked = True : f.dygszsjstartrow.Text = ""
                Window.Handle(f, "Button11_Click")
                Dim exists = "区域方案已经存在,是否覆盖?"
                Assert.Equal({Range & "起始列！", Range & "终止列！", exists, Range & "起始行！", exists, Range & "终止行！", exists, "区域 方案保存成功！"}, d.Messages.ToArray())

                f.hbstartrow.Text = ""
                f.hbsavedir.Text = Books.NewFolder()
                f.gjzflszljhb()
                f.gjzdyglj.Checked = True
                f.gjzflsjljhb()
                Dim halt = {"合并过程中请不要启动Excel程序！", KeyTrial, "本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！"}
                Assert.Equal(halt.Concat(halt), d.Messages.Skip(8))
                Assert.Empty(Directory.GetFiles(f.hbsavedir.Text))
            End Using
        Finally
            File.WriteAllText(Path.Combine(dir, "szk.z"), szk)
            File.Delete(Path.Combine(dir, "区域.ini"))
        End Try
    End Sub

    ' Modes 9 and 10 on a workbook of five sheets, the third empty: a sheet that the choice leaves out, or an empty one, is
    ' skipped and the sheets after it are still merged; names are matched though the number box still holds text; with
    ' neither open nor shut down when done, Excel is quit once the result is saved; 停止 pressed before does not stop a run.
    <Fact>
    Public Sub KeySheetsSkippedOneByOne()
        Dim book = Path.Combine(Books.NewFolder(), "五表.xlsx"), h = New Object() {"编号", "数量"}
        Books.Make(book, ("甲", {h, New Object() {"A", 1.0}}), ("乙", {h, New Object() {"B", 2.0}}), ("丙", New Object()() {}),
                   ("丁", {h, New Object() {"D", 4.0}}), ("戊", {h, New Object() {"E", 5.0}}))
        Dim before = Microsoft.Office.Interop.Excel.Application.Running
        Using f As main = Window.Open(), d As New Dialogs()
            f.hbwcopen.Checked = False : f.hbwcshutdown.Checked = False
            For Each routine As Action(Of main) In {Sub(g As main) g.gjzflszljhb(), Sub(g As main) g.gjzflsjljhb()}
                Window.Handle(f, "stophb_Click_1")
                f.allhb.Checked = True
                Assert.Equal({"编号", "A", "B", "D", "E"}, Keys(f, routine, book))
                f.jshb.Checked = True
                Assert.Equal({"编号", "A", "E"}, Keys(f, routine, book))
                f.oshb.Checked = True
                Assert.Equal({"编号", "B", "D"}, Keys(f, routine, book))
                f.zdhb1.Checked = True : f.zdhbtext1.Text = "2,4-5"
                Assert.Equal({"编号", "B", "D", "E"}, Keys(f, routine, book))
                f.zdhb2.Checked = True : f.zdhbtext2.Text = "乙,戊"
                Assert.Equal({"编号", "B", "E"}, Keys(f, routine, book))
            Next
            Assert.Equal(before, Microsoft.Office.Interop.Excel.Application.Running)
        End Using
    End Sub

    ' Modes 9 and 10: no key column chosen stops at its message; an empty save folder, and a result that can't be saved (a
    ' folder has its name), end at the error message, not in a crash or a reported success, and Excel is quit.
    <Fact>
    Public Sub KeyMergeStopsAtNoKeyColumnEmptyFolderOrFailedSave()
        Const Halt As String = "本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！"
        Dim before = Microsoft.Office.Interop.Excel.Application.Running
        Using f As main = Window.Open(), d As New Dialogs()
            For Each routine As Action(Of main) In {Sub(g As main) g.gjzflszljhb(), Sub(g As main) g.gjzflsjljhb()}
                d.Messages.Clear()
                Dim result = KeySet(f, Inputs())
                f.Combo1.SelectedIndex = -1
                routine(f)
                f.Combo1.SelectedIndex = 0 : f.hbsavedir.Text = ""
                routine(f)
                f.hbsavedir.Text = Path.GetDirectoryName(result)
                Directory.CreateDirectory(result)
                routine(f)
                Assert.Equal({"请选择分类关键字所在列！", Halt, "合并过程中请不要启动Excel程序！", KeyTrial, Halt}, d.Messages.ToArray())
            Next
            Assert.Equal(before, Microsoft.Office.Interop.Excel.Application.Running)
        End Using
    End Sub

    ' Lists the files and sets a key mode's columns (key A, column B merged), start row 2 and a new output folder; returns
    ' the result's path.
    Private Shared Function KeySet(f As main, ParamArray files() As String) As String
        Dim out = Books.NewFolder()
        f.filelistbox.Items.Clear()
        f.filelistbox.Items.AddRange(files)
        f.Combo1.SelectedIndex = 0 : f.Combo3.SelectedIndex = 1 : f.Combo4.SelectedIndex = 1
        f.hbstartrow.Text = "2" : f.hbsavedir.Text = out : f.hbfilename.Text = "结果"
        Return Path.Combine(out, "结果.xlsx")
    End Function

    ' Runs a key mode so set on the files; returns the result's column A.
    Private Shared Function Keys(f As main, routine As Action(Of main), ParamArray files() As String) As String()
        Dim result = KeySet(f, files)
        routine(f)
        Return Books.Rows(result).Select(Function(r) If(r.Length > 0, CStr(r(0)), Nothing)).ToArray()
    End Function
End Class
