// Drives the real window as a user would: fills its controls, presses its buttons and answers
// the message boxes and file dialogs the press opens. Also makes the test workbooks with NPOI.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using NPOI.HSSF.UserModel;
using ExcelMerge;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

static class Ui {
	// The window writes beside the running exe, here the test runner's folder.
	public static readonly string Out = Application.StartupPath;
	public static readonly string ErrorList = Path.Combine(Out, "出错文件目录.txt");
	public static readonly string SplitDir = Path.Combine(Out, "拆分");

	public static Form1 Open() {
		Clean();
		Form1 f = new Form1(new[] { "-hangsoftware" });
		f.Show();
		return f;
	}

	public static T Get<T>(this Form1 f, string name) where T : Control { return (T)f.Controls.Find(name, true)[0]; }

	// Presses the button; each message box is read and closed with OK, each file dialog gets
	// `pick` typed into its file name box (kept as proposed if null) and is confirmed. Returns the
	// messages and the dialogs' picks.
	public static List<string> Press(this Form1 f, string button, string pick = null) {
		List<string> said = new List<string>();
		int seen = 0;
		Timer t = new Timer { Interval = 100 };
		t.Tick += delegate {
			foreach (Form d in Application.OpenForms.Cast<Form>().Where(x => x != f).ToList()) {
				if (d.GetType().Name == "MessageBoxForm") {
					said.Add((string)d.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(d));
					d.DialogResult = DialogResult.OK;
				} else if (++seen > 10) {   // a dialog is answered once it has settled
					List<Control> all = Flat(d).ToList();
					ComboBox name = all.OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
					if (name != null && pick != null) name.Text = pick;
					all.OfType<Button>().First(b => b.Text == "Open" || b.Text == "OK").PerformClick();
					object dialog = d.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(d);
					said.Add(dialog is FolderBrowserDialog ? ((FolderBrowserDialog)dialog).SelectedPath : ((FileDialog)dialog).FileName);
				}
			}
		};
		t.Start();
		try { f.Get<Button>(button).PerformClick(); } finally { t.Stop(); t.Dispose(); }
		return said;
	}

	static IEnumerable<Control> Flat(Control c) {
		foreach (Control k in c.Controls) { yield return k; foreach (Control g in Flat(k)) yield return g; }
	}

	// The one workbook a merge wrote beside the exe.
	public static string Merged() { return Directory.GetFiles(Out, "汇总(*).xls*").Single(); }

	public static void Clean() {
		foreach (string p in Directory.GetFiles(Out, "汇总(*).xls*")) File.Delete(p);
		if (File.Exists(ErrorList)) File.Delete(ErrorList);
		if (Directory.Exists(SplitDir)) Directory.Delete(SplitDir, true);
	}

	public static IWorkbook Read(string path) {
		using (FileStream s = File.OpenRead(path))
			return path.EndsWith(".xlsx") ? (IWorkbook)new XSSFWorkbook(s) : new HSSFWorkbook(s);
	}

	public static object Value(this ISheet s, int r, int c) {
		ICell x = s.GetRow(r)?.GetCell(c);
		if (x == null || x.CellType == CellType.Blank) return null;
		if (x.CellType == CellType.Formula) return "=" + x.CellFormula;
		if (x.CellType == CellType.Numeric) return x.NumericCellValue;
		if (x.CellType == CellType.Boolean) return x.BooleanCellValue;
		return x.StringCellValue;
	}

	public static List<string> SheetNames(this IWorkbook w) {
		return Enumerable.Range(0, w.NumberOfSheets).Select(i => w.GetSheetName(i)).ToList();
	}
}

// Input files, made at run time: in/ holds a.xlsx (Data, Empty, Notes), b.xls (Data, Sheet2),
// broken.xlsx and a text file; xls/ holds b.xls alone.
static class Data {
	public static readonly DateTime Day = new DateTime(2024, 1, 15);
	public static readonly string Dir = Path.Combine(Path.GetTempPath(), "form1-tests");
	public static readonly string In = Path.Combine(Dir, "in"), XlsOnly = Path.Combine(Dir, "xls");
	public static readonly string A = Path.Combine(In, "a.xlsx"), B = Path.Combine(In, "b.xls");

	static Data() {
		if (Directory.Exists(Dir)) Directory.Delete(Dir, true);
		Directory.CreateDirectory(In);
		Directory.CreateDirectory(XlsOnly);
		Save(new XSSFWorkbook(), A);
		Save(new HSSFWorkbook(), B, true);
		File.Copy(B, Path.Combine(XlsOnly, "b.xls"));
		File.WriteAllText(Path.Combine(In, "broken.xlsx"), "not a workbook");
		File.WriteAllText(Path.Combine(In, "readme.txt"), "not merged");
	}

	static void Save(IWorkbook w, string path, bool second = false) {
		ICellStyle date = w.CreateCellStyle();
		date.DataFormat = w.CreateDataFormat().GetFormat("yyyy-mm-dd");
		ISheet d = w.CreateSheet("Data");
		Row(d, 0, "Name", "Amount", "Date", "Total");
		Row(d, 1, second ? "plum" : "apple", 3.0, Day, "B2*2").GetCell(2).CellStyle = date;
		Row(d, 2, "pear", 4.5, Day.AddDays(1), "B3*2").GetCell(2).CellStyle = date;
		if (second) {
			Row(w.CreateSheet("Sheet2"), 0, "only", 7.0);
		} else {
			w.CreateSheet("Empty");
			ISheet n = w.CreateSheet("Notes");
			Row(n, 0, "x", 1.0, true);
			Row(n, 2, "", 2.0);   // row 1 is missing, row 2 has an empty first cell
			Row(n, 3, "y", 3.0);
		}
		using (FileStream s = File.Create(path)) w.Write(s);
	}

	// Strings that look like "B2*2" become formulas.
	static IRow Row(ISheet s, int r, params object[] v) {
		IRow row = s.CreateRow(r);
		for (int c = 0; c < v.Length; c++) {
			ICell cell = row.CreateCell(c);
			if (v[c] is double) cell.SetCellValue((double)v[c]);
			else if (v[c] is DateTime) cell.SetCellValue((DateTime)v[c]);
			else if (v[c] is bool) cell.SetCellValue((bool)v[c]);
			else if (((string)v[c]).Contains("*")) cell.SetCellFormula((string)v[c]);
			else cell.SetCellValue((string)v[c]);
		}
		return row;
	}
}
