/*
 * Drives the window end to end through Ui and checks what each button writes. Each test opens a
 * Form1 with -hangsoftware, sets its text boxes, check boxes or radio buttons, and presses a
 * button with Ui.Press. It then reads the merged workbook, split folder or error list beside the
 * test runner with NPOI. Ui.Clean runs inside Open and again in Dispose, so each test starts with
 * no leftover output and Ui.Merged can demand exactly one file.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using Xunit;
using ExcelMerge;

public class Form1Tests : IDisposable {
	/// <summary>
	/// xUnit makes a fresh instance for each test and disposes it afterwards, so output left by a
	/// failed assertion is removed before the next test.
	/// </summary>
	public void Dispose() { Ui.Clean(); }

	/// <summary>
	/// Checks the header and first two data rows of Data.Save's layout from row top. The date reads
	/// back as its serial number and the formula as "=B2*2". The date cell must also keep its
	/// yyyy-mm-dd format.
	/// </summary>
	static void CheckData(ISheet s, int top, string first) {
		Assert.Equal(new object[] { "Name", "Amount", "Date", "Total" }, Enumerable.Range(0, 4).Select(c => s.Value(top, c)));
		Assert.Equal(new object[] { first, 3.0, DateUtil.GetExcelDate(Data.Day), "=B2*2" }, Enumerable.Range(0, 4).Select(c => s.Value(top + 1, c)));
		Assert.Equal("pear", s.Value(top + 2, 0));
		Assert.Equal("yyyy-mm-dd", s.GetRow(top + 1).GetCell(2).CellStyle.GetDataFormatString());   // still shown as a date
	}

	/// <summary>
	/// Folds "" into null, so a missing row and a row whose first cell is empty read alike; for
	/// Notes this gives x, null, null, y.
	/// </summary>
	static object[] ColumnA(ISheet s) { return Enumerable.Range(0, s.LastRowNum + 1).Select(r => s.Value(r, 0) as string == "" ? null : s.Value(r, 0)).ToArray(); }

	// Excel names a copied sheet "Data (2)", NPOI's path "Data(2)"; only the NPOI path leaves out empty sheets.
	[Theory]
	[InlineData("btn_FileMerge", "Data,Empty,Notes,Data (2),Sheet2")]
	[InlineData("btn_FileMergeNPOI", "Data,Notes,Data(2),Sheet2")]
	public void FileMerge_PutsEverySheetOfTheFolderInOneWorkbook(string button, string sheets) {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_Folder").Text = Data.In;
			// Single also asserts that exactly one message box came up.
			string said = f.Press(button).Single();
			Assert.Equal("成功合并到：" + Ui.Merged(), said);
			IWorkbook w = Ui.Read(Ui.Merged());
			Assert.Equal(sheets.Split(','), w.SheetNames());
			CheckData(w.GetSheet("Data"), 0, "apple");
			// The next-to-last name is b.xls's renamed Data sheet, whose first data row holds
			// plum.
			CheckData(w.GetSheet(sheets.Split(',')[sheets.Split(',').Length - 2]), 0, "plum");
			Assert.Equal(new object[] { "x", null, null, "y" }, ColumnA(w.GetSheet("Notes")));
			// C1 of Notes holds a boolean, so the merge must keep cell types rather than text.
			Assert.Equal(true, w.GetSheet("Notes").Value(0, 2));
		}
	}

	[Fact]
	public void FileMergeNPOI_NumbersASheetNameOfFullLengthWithinTheLimit() {
		// The name uses all 31 characters a sheet name allows. The copy keeps the first 28,
		// "Quarterly sales summary 2024", so that adding "(2)" gives 28 + 3 = 31.
		string dir = Path.Combine(Data.Dir, "long"), name = "Quarterly sales summary 2024 Q1";   // 31 characters
		Directory.CreateDirectory(dir);
		foreach (string file in new[] { "a", "b" }) {
			IWorkbook w = new XSSFWorkbook();
			w.CreateSheet(name).CreateRow(0).CreateCell(0).SetCellValue(file);
			using (FileStream s = File.Create(Path.Combine(dir, file + ".xlsx"))) w.Write(s);
		}
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_Folder").Text = dir;
			string said = f.Press("btn_FileMergeNPOI").Single();
			Assert.Equal("成功合并到：" + Ui.Merged(), said);
			IWorkbook w = Ui.Read(Ui.Merged());
			Assert.Equal(new[] { name, "Quarterly sales summary 2024(2)" }, w.SheetNames());
			// The renamed sheet must hold file b's cell, so it comes from the second file.
			Assert.Equal("b", w.GetSheetAt(1).Value(0, 0));
		}
	}

	[Fact]
	public void SheetMerge_PutsTheSheetsBelowOrBesideEachOtherThroughExcel() {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_ExcelFile").Text = Data.A;
			Assert.StartsWith("成功合并到：", f.Press("btn_sheetMerge").Single());
			IWorkbook w = Ui.Read(Ui.Merged());
			Assert.StartsWith("汇总Sheet(", w.SheetNames().Single());
			CheckData(w.GetSheetAt(0), 0, "apple");
			// Notes' rows follow pear directly: x, the missing row, the row with an empty first
			// cell, then y. Empty adds no rows.
			Assert.Equal(new object[] { "Name", "apple", "pear", "x", null, null, "y" }, ColumnA(w.GetSheetAt(0)));
			// Removes the first output so that Merged again finds a single file.
			Ui.Clean();
			f.Get<RadioButton>("rbtn_ColumnsMerge").Checked = true;
			f.Press("btn_sheetMerge");
			ISheet s = Ui.Read(Ui.Merged()).GetSheetAt(0);
			CheckData(s, 0, "apple");
			Assert.Equal(new object[] { "x", null, null, "y" }, Enumerable.Range(0, 4).Select(r => s.Value(r, 4)));
			// Side by side, Notes starts at column E (index 4) in the same rows, so F4 holds
			// Notes' 3.0 from its row 3.
			Assert.Equal(3.0, s.Value(3, 5));
		}
	}

	[Fact]
	public void SheetMergeNPOI_StacksTheSheetsOfOneWorkbook() {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_ExcelFile").Text = Data.A;
			Assert.StartsWith("成功合并到：", f.Press("btn_sheetMergeNPOI").Single());
			ISheet s = Ui.Read(Ui.Merged()).GetSheet("汇总Sheet");
			CheckData(s, 0, "apple");
			// This path leaves one empty row (index 3) after Data. Notes therefore starts at row
			// 4, which puts its true in C5 and its 3.0 in B8.
			Assert.Equal(new object[] { "Name", "apple", "pear", null, "x", null, null, "y" }, ColumnA(s));
			Assert.Equal(3.0, s.Value(7, 1));
			Assert.Equal(true, s.Value(4, 2));
		}
	}

	[Theory]
	[InlineData("btn_sheetSplit")]
	[InlineData("btn_sheetSplitNPOI")]
	public void SheetSplit_WritesOneFilePerSheetIntoAnEmptiedSplitFolder(string button) {
		using (Form1 f = Ui.Open()) {
			Directory.CreateDirectory(Ui.SplitDir);
			// The stale file must be gone afterwards, which shows that the split folder is emptied
			// before writing.
			File.WriteAllText(Path.Combine(Ui.SplitDir, "old.xlsx"), "from an earlier run");
			f.Get<TextBox>("tb_ExcelFileSplit").Text = Data.A;
			Assert.Equal(new[] { "成功拆分到" + Ui.SplitDir }, f.Press(button));
			Assert.Equal(new[] { "Data.xlsx", "Empty.xlsx", "Notes.xlsx" }, Directory.GetFiles(Ui.SplitDir).Select(Path.GetFileName).OrderBy(n => n));
			IWorkbook w = Ui.Read(Path.Combine(Ui.SplitDir, "Data.xlsx"));
			Assert.Equal(new[] { "Data" }, w.SheetNames());
			CheckData(w.GetSheetAt(0), 0, "apple");
			Assert.Equal(new[] { "Notes" }, Ui.Read(Path.Combine(Ui.SplitDir, "Notes.xlsx")).SheetNames());
		}
	}

	[Fact]
	public void Pickers_FillTheFolderAndFileBoxes() {
		using (Form1 f = Ui.Open()) {
			// With no pick, the dialog is confirmed on whatever folder it proposes, so the test
			// checks only that the result is non-empty and copied into the box.
			string folder = f.Press("btn_FolderSelect").Single();   // OK on the folder the dialog shows
			Assert.NotEmpty(folder);
			Assert.Equal(folder, f.Get<TextBox>("tb_Folder").Text);
			Assert.Equal(new[] { Data.A }, f.Press("btn_ExcelSelect", Data.A));
			Assert.Equal(Data.A, f.Get<TextBox>("tb_ExcelFile").Text);
			Assert.Equal(new[] { Data.B }, f.Press("btn_ExcelSelectSplit", Data.B));
			Assert.Equal(Data.B, f.Get<TextBox>("tb_ExcelFileSplit").Text);
		}
	}

	// Rules the jobs rest on.

	[Theory]
	[InlineData("btn_FileMerge", "btn_sheetMerge", "btn_sheetSplit")]
	[InlineData("btn_FileMergeNPOI", "btn_sheetMergeNPOI", "btn_sheetSplitNPOI")]
	public void OutputIsXlsWhenNoInputIsXlsx(string folderMerge, string sheetMerge, string split) {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_Folder").Text = Data.XlsOnly;
			f.Press(folderMerge);
			// Only b.xls is present, so the output keeps the .xls format.
			Assert.EndsWith(".xls", Ui.Merged());
			Assert.Equal(new[] { "Data", "Sheet2" }, Ui.Read(Ui.Merged()).SheetNames());
			Ui.Clean();
			f.Get<TextBox>("tb_ExcelFile").Text = Data.B;
			f.Press(sheetMerge);
			CheckData(Ui.Read(Ui.Merged()).GetSheetAt(0), 0, "plum");
			f.Get<TextBox>("tb_ExcelFileSplit").Text = Data.B;
			f.Press(split);
			Assert.Equal(new[] { "Data.xls", "Sheet2.xls" }, Directory.GetFiles(Ui.SplitDir).Select(Path.GetFileName).OrderBy(n => n));
		}
	}

	[Fact]
	public void BlankRowsAndEmptySheets_AreLeftOutOnlyWhenTicked() {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_ExcelFile").Text = Data.A;
			f.Get<CheckBox>("cb_sheetMergeNPOI").Checked = true;
			f.Press("btn_sheetMergeNPOI");
			// Ticking the box drops Notes' missing row, its row with an empty first cell and the
			// separator row, leaving five names.
			Assert.Equal(new object[] { "Name", "apple", "pear", "x", "y" }, ColumnA(Ui.Read(Ui.Merged()).GetSheet("汇总Sheet")));
			Ui.Clean();
			f.Get<TextBox>("tb_Folder").Text = Data.In;
			f.Get<CheckBox>("cb_FileMergeNPOI").Checked = false;
			f.Press("btn_FileMergeNPOI");
			// Unticked, Empty stays in, unlike the default run of the first test.
			Assert.Equal(new[] { "Data", "Empty", "Notes", "Data(2)", "Sheet2" }, Ui.Read(Ui.Merged()).SheetNames());
		}
	}

	[Theory]
	[InlineData("btn_FileMerge")]
	[InlineData("btn_FileMergeNPOI")]
	public void ErrorList_NamesTheBrokenFiles_AndGoesAfterACleanRun(string button) {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_Folder").Text = Data.In;
			f.Press(button);
			// Only broken.xlsx is listed, as a full path ending in CRLF; readme.txt is not listed.
			Assert.Equal(Path.Combine(Data.In, "broken.xlsx") + "\r\n", File.ReadAllText(Ui.ErrorList));
			f.Get<TextBox>("tb_Folder").Text = Data.XlsOnly;
			f.Press(button);
			// A run with no failures removes the list left by the previous run.
			Assert.False(File.Exists(Ui.ErrorList));
		}
	}

	[Fact]
	public void SheetMergeNPOI_RefusesColumns() {
		using (Form1 f = Ui.Open()) {
			f.Get<TextBox>("tb_ExcelFile").Text = Data.A;
			f.Get<RadioButton>("rbtn_ColumnsMerge").Checked = true;
			Assert.Equal(new[] { "兼容模式暂不支持横向合并，请重新选择！" }, f.Press("btn_sheetMergeNPOI"));
			// No merged file of any extension exists, so the refusal comes before anything is
			// written.
			Assert.Empty(Directory.GetFiles(Ui.Out, "汇总(*)*"));
		}
	}

	[Fact]
	public void Program_StaysOpenOnlyWithHangsoftware() {
		string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Form1.exe");
		string mono = Process.GetCurrentProcess().MainModule.FileName;
		// Both copies run as separate processes through the same executable that runs the tests.
		// Without the flag the window must exit on its own with code 0; with the flag it must
		// still be running after 5 seconds, and is then killed.
		using (Process bare = Process.Start(mono, "\"" + exe + "\""), hang = Process.Start(mono, "\"" + exe + "\" -hangsoftware")) {
			Assert.True(bare.WaitForExit(30000));
			Assert.Equal(0, bare.ExitCode);
			Assert.False(hang.WaitForExit(5000));
			hang.Kill();
		}
	}
}
