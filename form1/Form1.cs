/*
 * Merges and splits Excel workbooks from a single form, in two ways: Excel automation through COM
 * interop, or reading and writing the files directly with NPOI. The folder merge copies every
 * sheet of every .xls/.xlsx file in a folder into one new workbook. The sheet merge stacks all
 * sheets of one workbook into a single summary sheet. The split writes each sheet of one workbook
 * to its own file. Each button handler runs start to finish on the UI thread and writes its output
 * under the application's startup folder. The folder merges collect failed files in a shared list
 * that becomes an error-list text file.
 */
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Timers;
using System.Windows.Forms;

namespace ExcelMerge {
	/// <summary>
	/// The main window. Its click handlers do the work; every operation is gated on isRegister and
	/// on the chosen file or folder existing.
	/// </summary>
	public class Form1 : Form {
		/// <summary>
		/// Command-line arguments, read once by Form1_Load to decide whether the form stays open.
		/// </summary>
		private string[] args;
		private IContainer components;

		private Label label1;

		private Label lb_State_1;

		private PictureBox weixinQRCodePb;

		private Label label4;

		private TextBox tb_sheetMergeNPOI;

		private CheckBox cb_FileMergeNPOI;

		private CheckBox cb_sheetMergeNPOI;

		private Button btn_sheetMergeNPOI;

		private Button btn_FileMergeNPOI;

		private GroupBox groupBox2;

		private GroupBox groupBox1;

		/// <summary>
		/// The arguments are stored before InitializeComponent so they are ready when the Load
		/// event fires.
		/// </summary>
		public Form1(string[] args) {
			this.args = args;
			this.InitializeComponent();
		}

		/// <summary>
		/// Lets the user pick the source folder for the folder merge. The dialog opens on a
		/// subfolder of the startup folder.
		/// </summary>
		private void btn_FolderSelect_Click(object sender, EventArgs e) {
			FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
			folderBrowserDialog.SelectedPath = Path.Combine(Application.StartupPath, "合并");
			if (folderBrowserDialog.ShowDialog() == DialogResult.OK) {
				this.tb_Folder.Text = "";
				this.tb_Folder.Text = folderBrowserDialog.SelectedPath;
			}
		}

		/// <summary>
		/// Folder merge through Excel automation. A new workbook gets each source sheet appended
		/// after its current last sheet. The placeholder sheet it started with is then deleted, and
		/// the result is saved under a timestamped name in the startup folder.
		/// </summary>
		private void btn_FileMerge_Click(object sender, EventArgs e) {
			hangNamespace.hang.CloseProcess("excel");
			hangNamespace.hang.CloseProcess("et");
			// Nothing happens, not even the error-list update, unless the folder path in the text
			// box exists.
			if (this.isRegister && Directory.Exists(this.tb_Folder.Text.Trim())) {
				bool anyXlsx = false;
				string mergedPath = "";
				try {
					Microsoft.Office.Interop.Excel._Application excel = new Microsoft.Office.Interop.Excel.ApplicationClass();
					Microsoft.Office.Interop.Excel._Workbook mergedWorkbook = excel.Workbooks.Add(true);
					// A new workbook cannot be empty, so its first sheet serves as a
					// timestamp-named anchor that the copies follow. It is removed once all copies
					// are in.
					Microsoft.Office.Interop.Excel._Worksheet firstSheet = (Microsoft.Office.Interop.Excel._Worksheet)mergedWorkbook.Sheets[1];
					firstSheet.Name = DateTime.Now.ToString("yyyyMMddHHmmss");
					Microsoft.Office.Interop.Excel._Worksheet lastSheet = null;
					List<string> fileNameInFolder = hangNamespace.hang.GetFileName(this.tb_Folder.Text, ".xls", ".xlsx", "FullName");
					for (int i = 0; i < fileNameInFolder.Count; i++) {
						this.lb_State_1.ForeColor = Color.Red;
						this.lb_State_1.Text = "(" + (i + 1).ToString() + ")" + fileNameInFolder[i] + " 合并中...";
						// DoEvents repaints the status label between files; without it the label
						// would stay frozen until the whole loop ends.
						Application.DoEvents();
						// Any .xlsx among the inputs switches the saved result to .xlsx, whatever
						// the other files are.
						if (Regex.IsMatch(fileNameInFolder[i], ".xlsx$", RegexOptions.IgnoreCase)) {
							anyXlsx = true;
						}
						try {
							Microsoft.Office.Interop.Excel._Workbook sourceWorkbook = excel.Workbooks.Open(fileNameInFolder[i], this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing);
							for (int j = 1; j < sourceWorkbook.Sheets.Count + 1; j++) {
								// The last sheet is fetched again before each copy, so every
								// copied sheet lands after the previous one. For example, a book
								// with sheets A and B followed by one with C gives anchor, A, B,
								// C.
								lastSheet = (Microsoft.Office.Interop.Excel._Worksheet)mergedWorkbook.Sheets[mergedWorkbook.Sheets.Count];
								Microsoft.Office.Interop.Excel._Worksheet sourceSheet = (Microsoft.Office.Interop.Excel._Worksheet)sourceWorkbook.Sheets[j];
								sourceSheet.Copy(System.Reflection.Missing.Value, lastSheet);
							}
							sourceWorkbook.Close(false, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						} catch {
							this.g_errorLogArr.Add(fileNameInFolder[i]);
						}
					}
					firstSheet.Delete();
					excel.AlertBeforeOverwriting = false;
					if (anyXlsx) {
						mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xlsx");
						// The format argument is the code that matches the .xlsx extension of the
						// path; the .xls branch below passes the code for the older binary format.
						mergedWorkbook.SaveAs(mergedPath, 51, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
					} else {
						mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xls");
						mergedWorkbook.SaveAs(mergedPath, 56, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
					}
					mergedWorkbook.Close(false, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
					hangNamespace.hang.CloseProcess("excel");
					MessageBox.Show("成功合并到：" + mergedPath);
				} catch {
					hangNamespace.hang.CloseProcess("excel");
					MessageBox.Show("当前环境不支持此合并方式，请尝试使用兼容合并！");
				}
				// Failed paths are written one per line to a text file in the startup folder. If
				// nothing failed, an old copy of that file is deleted, so a stale list never
				// describes this run. The shared list is cleared after writing so the next merge
				// starts empty.
				string errorListPath = Path.Combine(Application.StartupPath, "出错文件目录.txt");
				if (this.g_errorLogArr.Count > 0) {
					string errorList = "";
					for (int k = 0; k < this.g_errorLogArr.Count; k++) {
						errorList = errorList + this.g_errorLogArr[k] + "\r\n";
					}
					this.g_errorLogArr.Clear();
					hangNamespace.hang.WriteTxt(errorListPath, errorList);
				} else if (File.Exists(errorListPath)) {
					File.Delete(errorListPath);
				}
				this.lb_State_1.ForeColor = Color.Black;
				this.lb_State_1.Text = "-";
			}
		}

		/// <summary>
		/// Folder merge without Excel, using NPOI. Each source sheet becomes its own sheet in a new
		/// in-memory workbook, copied cell by cell. The workbook is then written to a timestamped
		/// file in the startup folder.
		/// </summary>
		private void btn_FileMergeNPOI_Click(object sender, EventArgs e) {
			hangNamespace.hang.CloseProcess("excel");
			hangNamespace.hang.CloseProcess("et");
			if (this.isRegister && Directory.Exists(this.tb_Folder.Text.Trim())) {
				bool anyXlsx = false;
				string mergedPath = "";
				try {
					List<string> fileNameInFolder = hangNamespace.hang.GetFileName(this.tb_Folder.Text, ".xls", ".xlsx", "FullName");
					int count = fileNameInFolder.Count;
					// The output workbook type must be chosen before any sheet is created, so the
					// file list is scanned once for .xlsx ahead of the copy loop.
					for (int i = 0; i < count; i++) {
						if (Regex.IsMatch(fileNameInFolder[i], "\\.xlsx$", RegexOptions.IgnoreCase)) {
							anyXlsx = true;
						}
					}
					NPOI.SS.UserModel.IWorkbook workbook = null;
					NPOI.SS.UserModel.ISheet sheet = null;
					NPOI.SS.UserModel.IRow row = null;
					NPOI.SS.UserModel.ICell cell = null;
					NPOI.SS.UserModel.IWorkbook mergedWorkbook = null;
					NPOI.SS.UserModel.ISheet mergedSheet = null;
					NPOI.SS.UserModel.IRow mergedRow = null;
					NPOI.SS.UserModel.ICell mergedCell = null;
					string sheetName = "";
					Dictionary<string, NPOI.SS.UserModel.ICellStyle> dateStyles = new Dictionary<string, NPOI.SS.UserModel.ICellStyle>();
					if (anyXlsx) {
						mergedWorkbook = new NPOI.XSSF.UserModel.XSSFWorkbook();
					} else {
						mergedWorkbook = new NPOI.HSSF.UserModel.HSSFWorkbook();
					}
					for (int i = 0; i < count; i++) {
						this.lb_State_1.ForeColor = Color.Red;
						this.lb_State_1.Text = "(" + (i + 1).ToString() + ")" + fileNameInFolder[i] + " 合并中...";
						Application.DoEvents();
						try {
							if (Regex.IsMatch(fileNameInFolder[i], "\\.xlsx$", RegexOptions.IgnoreCase)) {
								// The stream is closed right after NPOI has read the file; the
								// workbook is then worked on in memory only.
								using (FileStream fileStream = File.Open(fileNameInFolder[i], FileMode.Open, FileAccess.Read)) {
									workbook = new NPOI.XSSF.UserModel.XSSFWorkbook(fileStream);
								}
							} else {
								using (FileStream fileStream = File.Open(fileNameInFolder[i], FileMode.Open, FileAccess.Read)) {
									workbook = new NPOI.HSSF.UserModel.HSSFWorkbook(fileStream);
								}
							}
							int numberOfSheets = workbook.NumberOfSheets;
							for (int j = 0; j < numberOfSheets; j++) {
								sheet = workbook.GetSheetAt(j);
								sheetName = sheet.SheetName;
								while (true) {
									try {
										mergedSheet = mergedWorkbook.CreateSheet(sheetName);
										break;
									} catch {
										// An existing trailing "(n)" is incremented rather than
										// nested, so "Data(2)" becomes "Data(3)" and not
										// "Data(2)(2)". A sheet name holds at most 31 characters,
										// so a longer one is cut before its "(n)".
										Match match = Regex.Match(sheetName, "\\(([0-9]*?)\\)$");
										if (match.Success) {
											sheetName = Regex.Replace(sheetName, "\\(([0-9]*?)\\)$", "(" + (int.Parse(match.Groups[1].Value) + 1).ToString() + ")");
										} else {
											sheetName += "(2)";
										}
										if (sheetName.Length > 31) {
											match = Regex.Match(sheetName, "\\(([0-9]*?)\\)$");
											sheetName = sheetName.Substring(0, 31 - match.Length) + match.Value;
										}
									}
								}
								// With the skip-empty option checked, a sheet with no rows at all
								// (LastRowNum 0 and no row 0) is removed again. The sheet just
								// added is the last one, so removing at NumberOfSheets - 1 targets
								// it.
								if (this.cb_FileMergeNPOI.Checked && sheet.LastRowNum == 0 && sheet.GetRow(0) == null) {
									mergedWorkbook.RemoveSheetAt(mergedWorkbook.NumberOfSheets - 1);
								} else {
									// Rows run from 0 to LastRowNum inclusive. A missing row is
									// created in the source sheet so every index yields a row
									// object. Each row is written at the same index in the output
									// sheet, so gaps come out as empty rows.
									for (int k = 0; k < sheet.LastRowNum + 1; k++) {
										if (sheet.GetRow(k) == null) {
											row = sheet.CreateRow(k);
										} else {
											row = sheet.GetRow(k);
										}
										mergedRow = mergedSheet.CreateRow(k);
										int lastCellNum = row.LastCellNum;
										// LastCellNum is one past the last used column, so l
										// covers every column up to it. Missing cells are created
										// the same way as missing rows.
										for (int l = 0; l < lastCellNum; l++) {
											if (row.GetCell(l) == null) {
												cell = row.CreateCell(l);
											} else {
												cell = row.GetCell(l);
											}
											NPOI.SS.UserModel.CellType cellType = cell.CellType;
											mergedCell = mergedRow.CreateCell(l);
											// The output cell gets the source cell's type before
											// the value is set. Blank cells therefore end up as
											// typed empty cells with no value.
											mergedCell.SetCellType(cellType);
											if (cellType == NPOI.SS.UserModel.CellType.Numeric) {
												// Numeric cells with a date format are copied as
												// DateTime with that format so they keep their date
												// meaning.
												if (NPOI.SS.UserModel.DateUtil.IsCellDateFormatted(cell)) {
													mergedCell.SetCellValue(cell.DateCellValue);
													mergedCell.CellStyle = DateStyle(mergedWorkbook, dateStyles, cell.CellStyle.GetDataFormatString());
												} else {
													mergedCell.SetCellValue(cell.NumericCellValue);
												}
											} else if (cellType == NPOI.SS.UserModel.CellType.String) {
												mergedRow.CreateCell(l).SetCellValue(cell.StringCellValue);
											} else if (cellType == NPOI.SS.UserModel.CellType.Formula) {
												mergedRow.CreateCell(l).SetCellFormula(cell.CellFormula);
											} else if (cellType != NPOI.SS.UserModel.CellType.Blank) {
												if (cellType == NPOI.SS.UserModel.CellType.Error) {
													mergedRow.CreateCell(l).SetCellErrorValue(cell.ErrorCellValue);
												} else if (cellType == NPOI.SS.UserModel.CellType.Boolean) {
													mergedCell.SetCellValue(cell.BooleanCellValue);
												}
											}
										}
									}
								}
							}
						} catch {
							this.g_errorLogArr.Add(fileNameInFolder[i]);
						}
					}
					if (anyXlsx) {
						mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xlsx");
					} else {
						mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xls");
					}
					// FileMode.Create replaces a file of the same name. The name carries a
					// timestamp down to the second, so a clash needs two merges within one second.
					using (FileStream fileStream = new FileStream(mergedPath, FileMode.Create)) {
						mergedWorkbook.Write(fileStream);
					}
					MessageBox.Show("成功合并到：" + mergedPath);
				} catch {
					MessageBox.Show("兼容模式合并失败，请尝试用一般合并！");
				}
				string errorListPath = Path.Combine(Application.StartupPath, "出错文件目录.txt");
				if (this.g_errorLogArr.Count > 0) {
					string errorList = "";
					for (int k = 0; k < this.g_errorLogArr.Count; k++) {
						errorList = errorList + this.g_errorLogArr[k] + "\r\n";
					}
					this.g_errorLogArr.Clear();
					hangNamespace.hang.WriteTxt(errorListPath, errorList);
				} else if (File.Exists(errorListPath)) {
					File.Delete(errorListPath);
				}
				this.lb_State_1.ForeColor = Color.Black;
				this.lb_State_1.Text = "-";
			}
		}

		/// <summary>
		/// Fills the single-workbook path for the sheet merge from a file dialog limited to .xls,
		/// .xlsx and .xlsm.
		/// </summary>
		private void btn_ExcelSelect_Click(object sender, EventArgs e) {
			this.tb_ExcelFile.Text = "";
			this.tb_ExcelFile.Text = hangNamespace.hang.OpenFileDialog("Excel files(*.xls,*.xlsx,*.xlsm)|*.xls;*.xlsx;*.xlsm");
		}

		/// <summary>
		/// Sheet merge through Excel automation. A summary sheet is added after the last sheet.
		/// Each original sheet's used range is copied and pasted into it, then the originals are
		/// deleted. The workbook is saved under a new timestamped name, so the source file is not
		/// overwritten.
		/// </summary>
		private void btn_sheetMerge_Click(object sender, EventArgs e) {
			hangNamespace.hang.CloseProcess("excel");
			hangNamespace.hang.CloseProcess("et");
			try {
				bool isXlsx = false;
				string mergedPath = "";
				string sourcePath = this.tb_ExcelFile.Text.Trim();
				// The output extension follows only the source: .xlsx stays .xlsx, and anything
				// else, .xlsm included, is saved as .xls.
				if (Regex.IsMatch(sourcePath, "\\.xlsx$", RegexOptions.IgnoreCase)) {
					isXlsx = true;
				}
				if (this.isRegister && File.Exists(sourcePath)) {
					Microsoft.Office.Interop.Excel._Application excel = new Microsoft.Office.Interop.Excel.ApplicationClass();
					Microsoft.Office.Interop.Excel._Workbook workbook = excel.Workbooks.Open(sourcePath, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing);
					int count = workbook.Sheets.Count;
					// The first count worksheets are the originals, and the summary sheet goes
					// after the last of them. Loops by index 1..count then touch only the
					// originals.
					Microsoft.Office.Interop.Excel._Worksheet lastSheet = (Microsoft.Office.Interop.Excel._Worksheet)excel.Worksheets[count];
					Microsoft.Office.Interop.Excel._Worksheet mergedSheet = (Microsoft.Office.Interop.Excel._Worksheet)excel.Worksheets.Add(System.Reflection.Missing.Value, lastSheet, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
					mergedSheet.Name = "汇总Sheet" + DateTime.Now.ToString("(yyyyMMddHHmmss)");
					int nextRow = 1;
					int nextColumn = 1;
					Microsoft.Office.Interop.Excel.Range range = null;
					for (int i = 1; i < count + 1; i++) {
						Microsoft.Office.Interop.Excel._Worksheet sheet = (Microsoft.Office.Interop.Excel._Worksheet)excel.Worksheets[i];
						this.lb_State_1.ForeColor = Color.Red;
						this.lb_State_1.Text = sheet.Name + " 合并中...";
						Application.DoEvents();
						// The paste target is chosen by the orientation radio button. In vertical
						// mode it is column 1 of the next free row; in horizontal mode it is row 1
						// of the next free column.
						sheet.UsedRange.Copy(Type.Missing);
						if (this.rbtn_RowsMerge.Checked) {
							range = mergedSheet.get_Range(mergedSheet.Cells[nextRow, 1], mergedSheet.Cells[nextRow, 1]);
						} else {
							range = mergedSheet.get_Range(mergedSheet.Cells[1, nextColumn], mergedSheet.Cells[1, nextColumn]);
						}
						// Alerts are switched off before pasting so Excel prompts do not block the
						// loop; they stay off for the deletions below.
						excel.DisplayAlerts = false;
						range.get_Range("A1", Type.Missing).PasteSpecial(Microsoft.Office.Interop.Excel.XlPasteType.xlPasteAll, Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, Type.Missing, Type.Missing);
						// Both positions are updated after every paste from the summary sheet's
						// used range. For example, if the first sheet fills 10 rows and 4 columns,
						// the next vertical paste starts at row 11, or at column 5 in horizontal
						// mode.
						nextRow = mergedSheet.UsedRange.Cells.Rows.Count + 1;
						nextColumn = mergedSheet.UsedRange.Cells.Columns.Count + 1;
					}
					// Deleting index 1 count times removes the originals one after another,
					// because each deletion shifts the rest down. Only the summary sheet is left
					// to save.
					for (int i = 1; i < count + 1; i++) {
						((Microsoft.Office.Interop.Excel._Worksheet)excel.Worksheets[1]).Delete();
					}
					excel.AlertBeforeOverwriting = false;
					if (isXlsx) {
						mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xlsx");
						workbook.SaveAs(mergedPath, 51, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
					} else {
						mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xls");
						workbook.SaveAs(mergedPath, 56, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
					}
					workbook.Close(false, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
					hangNamespace.hang.CloseProcess("excel");
					MessageBox.Show("成功合并到：" + mergedPath);
				}
			} catch {
				hangNamespace.hang.CloseProcess("excel");
				MessageBox.Show("当前环境不支持此合并方式，请尝试使用兼容合并！");
			}
			this.lb_State_1.ForeColor = Color.Black;
			this.lb_State_1.Text = "-";
		}

		/// <summary>
		/// Sheet merge with NPOI. Every row of every sheet is appended, in order, to one output
		/// sheet. With the option checked, rows whose key column is empty are left out. Only
		/// vertical merging is supported; the horizontal choice is refused up front.
		/// </summary>
		private void btn_sheetMergeNPOI_Click(object sender, EventArgs e) {
			hangNamespace.hang.CloseProcess("excel");
			hangNamespace.hang.CloseProcess("et");
			if (!this.rbtn_RowsMerge.Checked) {
				MessageBox.Show("兼容模式暂不支持横向合并，请重新选择！");
			} else {
				try {
					// The text box is 1-based while NPOI columns are 0-based, so "1" becomes
					// column 0. Values below 1 are clamped to 0. Text that is not a number makes
					// int.Parse throw, which the catch reports as a failed merge.
					int keyColumn = int.Parse(this.tb_sheetMergeNPOI.Text) - 1;
					if (keyColumn < 0) {
						keyColumn = 0;
					}
					string sourcePath = this.tb_ExcelFile.Text.Trim();
					if (this.isRegister && File.Exists(sourcePath)) {
						// The path defaults to .xls and is replaced with .xlsx when the source is
						// .xlsx. For any other extension both workbooks stay null, so the next
						// call on them throws into the catch.
						string mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xls");
						NPOI.SS.UserModel.IWorkbook workbook = null;
						NPOI.SS.UserModel.ISheet sheet = null;
						NPOI.SS.UserModel.IRow row = null;
						NPOI.SS.UserModel.ICell cell = null;
						NPOI.SS.UserModel.IWorkbook mergedWorkbook = null;
						NPOI.SS.UserModel.ISheet mergedSheet = null;
						NPOI.SS.UserModel.IRow mergedRow = null;
						NPOI.SS.UserModel.ICell mergedCell = null;
						NPOI.SS.UserModel.ICell keyCell = null;
						Dictionary<string, NPOI.SS.UserModel.ICellStyle> dateStyles = new Dictionary<string, NPOI.SS.UserModel.ICellStyle>();
						if (Regex.IsMatch(sourcePath, "\\.xlsx$", RegexOptions.IgnoreCase)) {
							mergedWorkbook = new NPOI.XSSF.UserModel.XSSFWorkbook();
							using (FileStream fileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)) {
								workbook = new NPOI.XSSF.UserModel.XSSFWorkbook(fileStream);
							}
							mergedPath = Path.Combine(Application.StartupPath, "汇总" + DateTime.Now.ToString("(yyyyMMddHHmmss)") + ".xlsx");
						} else if (Regex.IsMatch(sourcePath, "\\.xls$", RegexOptions.IgnoreCase)) {
							mergedWorkbook = new NPOI.HSSF.UserModel.HSSFWorkbook();
							using (FileStream fileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)) {
								workbook = new NPOI.HSSF.UserModel.HSSFWorkbook(fileStream);
							}
						}
						string sheetName = "汇总Sheet";
						mergedSheet = mergedWorkbook.CreateSheet(sheetName);
						for (int i = 0; i < workbook.NumberOfSheets; i++) {
							sheet = workbook.GetSheetAt(i);
							this.lb_State_1.ForeColor = Color.Red;
							this.lb_State_1.Text = sheet.SheetName + " 合并中...";
							Application.DoEvents();
							for (int j = 0; j < sheet.LastRowNum + 1; j++) {
								// PhysicalNumberOfRows is the number of rows already in the output
								// sheet, which makes it the next free index. After three rows are
								// appended, the next row is created at index 3.
								int physicalNumberOfRows = mergedSheet.PhysicalNumberOfRows;
								if (sheet.GetRow(j) == null) {
									row = sheet.CreateRow(j);
								} else {
									row = sheet.GetRow(j);
								}
								mergedRow = mergedSheet.CreateRow(physicalNumberOfRows);
								keyCell = row.GetCell(keyColumn);
								// A row is skipped when its key cell is missing, blank, or an
								// empty string. The output row was already created, so it is
								// removed again and the next row reuses the same index.
								if (this.cb_sheetMergeNPOI.Checked) {
									if (keyCell == null || keyCell.CellType == NPOI.SS.UserModel.CellType.Blank || (keyCell.CellType == NPOI.SS.UserModel.CellType.String && keyCell.StringCellValue == "")) {
										mergedSheet.RemoveRow(mergedRow);
										continue;
									}
								}
								for (int k = 0; k < row.LastCellNum; k++) {
									if (row.GetCell(k) == null) {
										cell = row.CreateCell(k);
									} else {
										cell = row.GetCell(k);
									}
									NPOI.SS.UserModel.CellType cellType = cell.CellType;
									mergedCell = mergedRow.CreateCell(k);
									mergedCell.SetCellType(cellType);
									if (cellType == NPOI.SS.UserModel.CellType.Numeric) {
										if (NPOI.SS.UserModel.DateUtil.IsCellDateFormatted(cell)) {
											mergedCell.SetCellValue(cell.DateCellValue);
											mergedCell.CellStyle = DateStyle(mergedWorkbook, dateStyles, cell.CellStyle.GetDataFormatString());
										} else {
											mergedCell.SetCellValue(cell.NumericCellValue);
										}
									} else if (cellType == NPOI.SS.UserModel.CellType.String) {
										mergedRow.CreateCell(k).SetCellValue(cell.StringCellValue);
									} else if (cellType == NPOI.SS.UserModel.CellType.Formula) {
										mergedRow.CreateCell(k).SetCellFormula(cell.CellFormula);
									} else if (cellType != NPOI.SS.UserModel.CellType.Blank) {
										if (cellType == NPOI.SS.UserModel.CellType.Error) {
											mergedRow.CreateCell(k).SetCellErrorValue(cell.ErrorCellValue);
										} else if (cellType == NPOI.SS.UserModel.CellType.Boolean) {
											mergedCell.SetCellValue(cell.BooleanCellValue);
										}
									}
								}
							}
						}
						// OpenOrCreate with ReadWrite writes into the timestamped path, whether or
						// not a file of that name is already there.
						using (FileStream fileStream = File.Open(mergedPath, FileMode.OpenOrCreate, FileAccess.ReadWrite)) {
							mergedWorkbook.Write(fileStream);
						}
						MessageBox.Show("成功合并到：" + mergedPath);
					}
				} catch {
					MessageBox.Show("兼容模式合并失败，请尝试用一般合并！");
				}
				this.lb_State_1.ForeColor = Color.Black;
				this.lb_State_1.Text = "-";
			}
		}

		/// <summary>
		/// Fills the source path for the split from a file dialog with the same filter as the
		/// merge.
		/// </summary>
		private void btn_ExcelSelectSplit_Click(object sender, EventArgs e) {
			this.tb_ExcelFileSplit.Text = "";
			this.tb_ExcelFileSplit.Text = hangNamespace.hang.OpenFileDialog("Excel files(*.xls,*.xlsx,*.xlsm)|*.xls;*.xlsx;*.xlsm");
		}

		/// <summary>
		/// Split through Excel automation. Each sheet is copied into a fresh workbook behind a
		/// placeholder sheet, the placeholder is deleted, and the workbook is saved as the sheet's
		/// name in a subfolder of the startup folder.
		/// </summary>
		private void btn_sheetSplit_Click(object sender, EventArgs e) {
			hangNamespace.hang.CloseProcess("excel");
			hangNamespace.hang.CloseProcess("et");
			try {
				if (this.isRegister && File.Exists(this.tb_ExcelFileSplit.Text.Trim())) {
					// The split subfolder is passed to DeleteFolderFile before any sheet is
					// written.
					hangNamespace.hang.DeleteFolderFile(Path.Combine(Application.StartupPath, "拆分"));
					Microsoft.Office.Interop.Excel._Application excel = new Microsoft.Office.Interop.Excel.ApplicationClass();
					Microsoft.Office.Interop.Excel._Workbook workbook = excel.Workbooks.Open(this.tb_ExcelFileSplit.Text, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing, this.missing);
					Microsoft.Office.Interop.Excel._Workbook splitWorkbook = null;
					Microsoft.Office.Interop.Excel._Worksheet firstSheet = null;
					Microsoft.Office.Interop.Excel._Worksheet sheet = null;
					string splitPath = "";
					for (int i = 1; i < workbook.Sheets.Count + 1; i++) {
						splitWorkbook = excel.Workbooks.Add(true);
						firstSheet = (Microsoft.Office.Interop.Excel._Worksheet)splitWorkbook.Sheets[1];
						firstSheet.Name = DateTime.Now.ToString("yyyyMMddHHmmss");
						sheet = (Microsoft.Office.Interop.Excel._Worksheet)workbook.Sheets[i];
						sheet.Copy(System.Reflection.Missing.Value, firstSheet);
						firstSheet.Delete();
						// This extension test is case-sensitive, so a source ending in .XLSX is
						// saved as .xls.
						if (Regex.IsMatch(this.tb_ExcelFileSplit.Text, "xlsx$")) {
							// The sheet name is used as the file name. Two sheets can't share a
							// name within one workbook, so each sheet gets its own file.
							splitPath = Path.Combine(Application.StartupPath, "拆分\\" + sheet.Name + ".xlsx");
							splitWorkbook.SaveAs(splitPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
						} else {
							splitPath = Path.Combine(Application.StartupPath, "拆分\\" + sheet.Name + ".xls");
							splitWorkbook.SaveAs(splitPath, 56, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
						}
						splitWorkbook.Close(false, this.missing, this.missing);
					}
					MessageBox.Show("成功拆分到" + Path.Combine(Application.StartupPath, "拆分"));
					excel.AlertBeforeOverwriting = false;
					workbook.Close(false, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
					hangNamespace.hang.CloseProcess("excel");
				}
			} catch {
				hangNamespace.hang.CloseProcess("excel");
				MessageBox.Show("当前环境不支持此合并方式，请尝试使用兼容合并！");
			}
		}

		/// <summary>
		/// Split with NPOI. For each sheet, the source is loaded again, every other sheet is
		/// removed, and what is left is written to a file named after the kept sheet.
		/// </summary>
		private void btn_sheetSplitNPOI_Click(object sender, EventArgs e) {
			hangNamespace.hang.CloseProcess("excel");
			hangNamespace.hang.CloseProcess("et");
			try {
				string sourcePath = this.tb_ExcelFileSplit.Text.Trim();
				if (this.isRegister && File.Exists(sourcePath)) {
					hangNamespace.hang.DeleteFolderFile(Path.Combine(Application.StartupPath, "拆分"));
					bool isXlsx = false;
					string splitPath = "";
					NPOI.SS.UserModel.IWorkbook workbook = null;
					if (Regex.IsMatch(sourcePath, "\\.xlsx$", RegexOptions.IgnoreCase)) {
						isXlsx = true;
						using (FileStream fileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)) {
							workbook = new NPOI.XSSF.UserModel.XSSFWorkbook(fileStream);
						}
					} else if (Regex.IsMatch(sourcePath, "\\.xls$", RegexOptions.IgnoreCase)) {
						using (FileStream fileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)) {
							workbook = new NPOI.HSSF.UserModel.HSSFWorkbook(fileStream);
						}
					}
					// Any extension other than .xls or .xlsx leaves the workbook null, so reading
					// NumberOfSheets throws and the catch reports failure.
					int numberOfSheets = workbook.NumberOfSheets;
					for (int i = 0; i < numberOfSheets; i++) {
						// Each pass removes sheets from the in-memory workbook, so the file is
						// read again to start from the full set of sheets every time.
						if (isXlsx) {
							using (FileStream fileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)) {
								workbook = new NPOI.XSSF.UserModel.XSSFWorkbook(fileStream);
							}
						} else {
							using (FileStream fileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)) {
								workbook = new NPOI.HSSF.UserModel.HSSFWorkbook(fileStream);
							}
						}
						// A byte is enough here because removeIndex only ever holds 0 or 1.
						byte removeIndex = 0;
						for (int j = 0; j < numberOfSheets; j++) {
							if (i == j) {
								removeIndex = 1;
							} else {
								// removeIndex is 0 until the kept sheet is passed and 1 after
								// it, so removing at that index always drops the next unwanted
								// sheet and leaves the kept one at index 0. With sheets A, B, C
								// and i = 1: j = 0 removes A at index 0, j = 1 sets removeIndex
								// = 1, and j = 2 removes C at index 1, leaving only B.
								workbook.RemoveSheetAt(removeIndex);
							}
						}
						if (isXlsx) {
							// After the removals the kept sheet is the only one, at index 0, and
							// its name gives the output file name.
							splitPath = Path.Combine(Application.StartupPath, "拆分\\" + workbook.GetSheetName(0) + ".xlsx");
						} else {
							splitPath = Path.Combine(Application.StartupPath, "拆分\\" + workbook.GetSheetName(0) + ".xls");
						}
						using (FileStream fileStream = File.Open(splitPath, FileMode.OpenOrCreate, FileAccess.ReadWrite)) {
							workbook.Write(fileStream);
						}
					}
					MessageBox.Show("成功拆分到" + Path.Combine(Application.StartupPath, "拆分"));
				}
			} catch {
				MessageBox.Show("兼容模式合并失败，请尝试用一般合并！");
			}
		}

		/// <summary>
		/// Runs on a background thread started by Form1_Load and hands the picture box and a fixed
		/// image address to PictureBoxLoadImage.
		/// </summary>
		private void ThreadLoadImage() {
			hangNamespace.hang.PictureBoxLoadImage(this.weixinQRCodePb, "http://www.softupdate.example/softwareUpdate/weixinpay.png");
		}

		/// <summary>
		/// The form keeps running only when the first command-line argument equals the expected
		/// switch. Otherwise it hides itself and calls Application.Exit.
		/// </summary>
		private void Form1_Load(object sender, EventArgs e) {
			if (this.args.Length == 0 || this.args[0] != "-hangsoftware") {
				base.Hide();
				base.ShowInTaskbar = false;
				base.WindowState = FormWindowState.Minimized;
				Application.Exit();
			} else {
				// IsBackground lets the process end even if the image load is still running when
				// the form closes.
				new Thread(new ThreadStart(this.ThreadLoadImage)) {
					IsBackground = true
				}.Start();
			}
		}

		/// <summary>
		/// Fires once: the timer stops itself first and then posts a machine identifier, built from
		/// cupSN and the executable's base name, to a fixed address.
		/// </summary>
		private void ti_ZendetecUsageCount_Tick(object sender, EventArgs e) {
			this.ti_ZendetecUsageCount.Stop();
			hangNamespace.hang.Post("http://www.softupdate.example/php/usagecount.php", "machinename=" + this.cupSN + "_" + Form1.thisName, Encoding.UTF8);
		}

		/// <summary>
		/// The timer starts only after the form is first shown. With its 60000 ms interval, the
		/// post happens one minute later.
		/// </summary>
		private void Form1_Shown(object sender, EventArgs e) {
			this.ti_ZendetecUsageCount.Start();
		}

		/// <summary>
		/// Lets through only backspace and the digits 0-9. Any other key is marked handled, so it
		/// never reaches the text box.
		/// </summary>
		private void JustNumberKeys(KeyPressEventArgs e) {
			if (e.KeyChar != '\b' && (e.KeyChar < '0' || e.KeyChar > '9')) {
				e.Handled = true;
			}
		}

		// The style of a date cell copied into book: one per date format, kept in styles, as a
		// workbook holds only so many styles.
		private static NPOI.SS.UserModel.ICellStyle DateStyle(NPOI.SS.UserModel.IWorkbook book, Dictionary<string, NPOI.SS.UserModel.ICellStyle> styles, string format) {
			if (!styles.ContainsKey(format)) {
				styles[format] = book.CreateCellStyle();
				styles[format].DataFormat = book.CreateDataFormat().GetFormat(format);
			}
			return styles[format];
		}

		/// <summary>
		/// Keeps the key-column box to digits through JustNumberKeys.
		/// </summary>
		private void tb_sheetMergeNPOI_KeyPress(object sender, KeyPressEventArgs e) {
			this.JustNumberKeys(e);
		}

		/// <summary>
		/// Disposes the designer's component container, which holds the usage timer, then the form
		/// itself.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && this.components != null) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds and places the controls and wires each button's Click handler and the form's Load
		/// and Shown handlers. It also sets the usage timer interval, 60000 ms (one minute). The
		/// vertical radio button and the skip-empty-sheet box start checked, and the key-column box
		/// starts at "1".
		/// </summary>
		private void InitializeComponent() {
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(Form1));
			this.groupBox7 = new GroupBox();
			this.btn_sheetSplitNPOI = new Button();
			this.btn_sheetSplit = new Button();
			this.tb_ExcelFileSplit = new TextBox();
			this.btn_ExcelSelectSplit = new Button();
			this.groupBox8 = new GroupBox();
			this.groupBox2 = new GroupBox();
			this.cb_sheetMergeNPOI = new CheckBox();
			this.label4 = new Label();
			this.tb_sheetMergeNPOI = new TextBox();
			this.btn_sheetMergeNPOI = new Button();
			this.rbtn_ColumnsMerge = new RadioButton();
			this.rbtn_RowsMerge = new RadioButton();
			this.btn_sheetMerge = new Button();
			this.tb_ExcelFile = new TextBox();
			this.btn_ExcelSelect = new Button();
			this.groupBox9 = new GroupBox();
			this.groupBox1 = new GroupBox();
			this.cb_FileMergeNPOI = new CheckBox();
			this.btn_FileMergeNPOI = new Button();
			this.btn_FileMerge = new Button();
			this.tb_Folder = new TextBox();
			this.btn_FolderSelect = new Button();
			this.textBox2 = new TextBox();
			this.ti_ZendetecUsageCount = new System.Windows.Forms.Timer(this.components);
			this.weixinQRCodePb = new PictureBox();
			this.label1 = new Label();
			this.lb_State_1 = new Label();
			this.groupBox7.SuspendLayout();
			this.groupBox8.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox9.SuspendLayout();
			this.groupBox1.SuspendLayout();
			((ISupportInitialize)this.weixinQRCodePb).BeginInit();
			base.SuspendLayout();
			this.groupBox7.Controls.Add(this.btn_sheetSplitNPOI);
			this.groupBox7.Controls.Add(this.btn_sheetSplit);
			this.groupBox7.Controls.Add(this.tb_ExcelFileSplit);
			this.groupBox7.Controls.Add(this.btn_ExcelSelectSplit);
			this.groupBox7.Location = new Point(12, 245);
			this.groupBox7.Name = "groupBox7";
			this.groupBox7.Size = new Size(960, 86);
			this.groupBox7.TabIndex = 23;
			this.groupBox7.TabStop = false;
			this.groupBox7.Text = "一个Excel文件中的多个sheet表拆分为多个Excel文件(存放在<拆分后>文件夹)";
			this.btn_sheetSplitNPOI.Location = new Point(841, 35);
			this.btn_sheetSplitNPOI.Margin = new System.Windows.Forms.Padding(4);
			this.btn_sheetSplitNPOI.Name = "btn_sheetSplitNPOI";
			this.btn_sheetSplitNPOI.Size = new Size(100, 29);
			this.btn_sheetSplitNPOI.TabIndex = 8;
			this.btn_sheetSplitNPOI.Text = "(兼容WPS)拆分";
			this.btn_sheetSplitNPOI.UseVisualStyleBackColor = true;
			this.btn_sheetSplitNPOI.Click += new EventHandler(this.btn_sheetSplitNPOI_Click);
			this.btn_sheetSplit.Location = new Point(728, 35);
			this.btn_sheetSplit.Margin = new System.Windows.Forms.Padding(4);
			this.btn_sheetSplit.Name = "btn_sheetSplit";
			this.btn_sheetSplit.Size = new Size(112, 29);
			this.btn_sheetSplit.TabIndex = 6;
			this.btn_sheetSplit.Text = "执行sheet拆分";
			this.btn_sheetSplit.UseVisualStyleBackColor = true;
			this.btn_sheetSplit.Click += new EventHandler(this.btn_sheetSplit_Click);
			this.tb_ExcelFileSplit.Location = new Point(30, 40);
			this.tb_ExcelFileSplit.Margin = new System.Windows.Forms.Padding(4);
			this.tb_ExcelFileSplit.Name = "tb_ExcelFileSplit";
			this.tb_ExcelFileSplit.Size = new Size(596, 21);
			this.tb_ExcelFileSplit.TabIndex = 5;
			this.btn_ExcelSelectSplit.Location = new Point(634, 35);
			this.btn_ExcelSelectSplit.Margin = new System.Windows.Forms.Padding(4);
			this.btn_ExcelSelectSplit.Name = "btn_ExcelSelectSplit";
			this.btn_ExcelSelectSplit.Size = new Size(86, 29);
			this.btn_ExcelSelectSplit.TabIndex = 4;
			this.btn_ExcelSelectSplit.Text = "选择Excel";
			this.btn_ExcelSelectSplit.UseVisualStyleBackColor = true;
			this.btn_ExcelSelectSplit.Click += new EventHandler(this.btn_ExcelSelectSplit_Click);
			this.groupBox8.Controls.Add(this.groupBox2);
			this.groupBox8.Controls.Add(this.rbtn_ColumnsMerge);
			this.groupBox8.Controls.Add(this.rbtn_RowsMerge);
			this.groupBox8.Controls.Add(this.btn_sheetMerge);
			this.groupBox8.Controls.Add(this.tb_ExcelFile);
			this.groupBox8.Controls.Add(this.btn_ExcelSelect);
			this.groupBox8.Location = new Point(12, 119);
			this.groupBox8.Name = "groupBox8";
			this.groupBox8.Size = new Size(960, 90);
			this.groupBox8.TabIndex = 22;
			this.groupBox8.TabStop = false;
			this.groupBox8.Text = "Excel文件中多个sheet合并为一个(使用前请先关闭所有excel文件)";
			this.groupBox2.Controls.Add(this.cb_sheetMergeNPOI);
			this.groupBox2.Controls.Add(this.label4);
			this.groupBox2.Controls.Add(this.tb_sheetMergeNPOI);
			this.groupBox2.Controls.Add(this.btn_sheetMergeNPOI);
			this.groupBox2.Location = new Point(634, 12);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new Size(320, 66);
			this.groupBox2.TabIndex = 11;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "兼容WPS";
			this.cb_sheetMergeNPOI.AutoSize = true;
			this.cb_sheetMergeNPOI.Location = new Point(106, 27);
			this.cb_sheetMergeNPOI.Name = "cb_sheetMergeNPOI";
			this.cb_sheetMergeNPOI.Size = new Size(36, 16);
			this.cb_sheetMergeNPOI.TabIndex = 13;
			this.cb_sheetMergeNPOI.Text = "第";
			this.cb_sheetMergeNPOI.UseVisualStyleBackColor = true;
			this.label4.AutoSize = true;
			this.label4.Location = new Point(186, 28);
			this.label4.Name = "label4";
			this.label4.Size = new Size(125, 12);
			this.label4.TabIndex = 12;
			this.label4.Text = "列数据为空的行不合并";
			this.tb_sheetMergeNPOI.Location = new Point(146, 24);
			this.tb_sheetMergeNPOI.Name = "tb_sheetMergeNPOI";
			this.tb_sheetMergeNPOI.Size = new Size(34, 21);
			this.tb_sheetMergeNPOI.TabIndex = 11;
			this.tb_sheetMergeNPOI.Text = "1";
			this.tb_sheetMergeNPOI.KeyPress += new KeyPressEventHandler(this.tb_sheetMergeNPOI_KeyPress);
			this.btn_sheetMergeNPOI.Location = new Point(22, 20);
			this.btn_sheetMergeNPOI.Margin = new System.Windows.Forms.Padding(4);
			this.btn_sheetMergeNPOI.Name = "btn_sheetMergeNPOI";
			this.btn_sheetMergeNPOI.Size = new Size(64, 29);
			this.btn_sheetMergeNPOI.TabIndex = 10;
			this.btn_sheetMergeNPOI.Text = "合并";
			this.btn_sheetMergeNPOI.UseVisualStyleBackColor = true;
			this.btn_sheetMergeNPOI.Click += new EventHandler(this.btn_sheetMergeNPOI_Click);
			this.rbtn_ColumnsMerge.AutoSize = true;
			this.rbtn_ColumnsMerge.Location = new Point(526, 55);
			this.rbtn_ColumnsMerge.Name = "rbtn_ColumnsMerge";
			this.rbtn_ColumnsMerge.Size = new Size(47, 16);
			this.rbtn_ColumnsMerge.TabIndex = 8;
			this.rbtn_ColumnsMerge.Text = "横向";
			this.rbtn_ColumnsMerge.UseVisualStyleBackColor = true;
			this.rbtn_RowsMerge.AutoSize = true;
			this.rbtn_RowsMerge.Checked = true;
			this.rbtn_RowsMerge.Location = new Point(526, 24);
			this.rbtn_RowsMerge.Name = "rbtn_RowsMerge";
			this.rbtn_RowsMerge.Size = new Size(47, 16);
			this.rbtn_RowsMerge.TabIndex = 7;
			this.rbtn_RowsMerge.TabStop = true;
			this.rbtn_RowsMerge.Text = "纵向";
			this.rbtn_RowsMerge.UseVisualStyleBackColor = true;
			this.btn_sheetMerge.Location = new Point(580, 32);
			this.btn_sheetMerge.Margin = new System.Windows.Forms.Padding(4);
			this.btn_sheetMerge.Name = "btn_sheetMerge";
			this.btn_sheetMerge.Size = new Size(46, 29);
			this.btn_sheetMerge.TabIndex = 6;
			this.btn_sheetMerge.Text = "合并";
			this.btn_sheetMerge.UseVisualStyleBackColor = true;
			this.btn_sheetMerge.Click += new EventHandler(this.btn_sheetMerge_Click);
			this.tb_ExcelFile.Location = new Point(30, 36);
			this.tb_ExcelFile.Margin = new System.Windows.Forms.Padding(4);
			this.tb_ExcelFile.Name = "tb_ExcelFile";
			this.tb_ExcelFile.Size = new Size(396, 21);
			this.tb_ExcelFile.TabIndex = 5;
			this.btn_ExcelSelect.Location = new Point(434, 31);
			this.btn_ExcelSelect.Margin = new System.Windows.Forms.Padding(4);
			this.btn_ExcelSelect.Name = "btn_ExcelSelect";
			this.btn_ExcelSelect.Size = new Size(83, 29);
			this.btn_ExcelSelect.TabIndex = 4;
			this.btn_ExcelSelect.Text = "选择Excel";
			this.btn_ExcelSelect.UseVisualStyleBackColor = true;
			this.btn_ExcelSelect.Click += new EventHandler(this.btn_ExcelSelect_Click);
			this.groupBox9.Controls.Add(this.groupBox1);
			this.groupBox9.Controls.Add(this.btn_FileMerge);
			this.groupBox9.Controls.Add(this.tb_Folder);
			this.groupBox9.Controls.Add(this.btn_FolderSelect);
			this.groupBox9.Location = new Point(12, 12);
			this.groupBox9.Name = "groupBox9";
			this.groupBox9.Size = new Size(960, 71);
			this.groupBox9.TabIndex = 21;
			this.groupBox9.TabStop = false;
			this.groupBox9.Text = "多个Excel文件合并为一个，同时支持xls和xlsx文件(使用前请先关闭所有excel文件)";
			this.groupBox1.Controls.Add(this.cb_FileMergeNPOI);
			this.groupBox1.Controls.Add(this.btn_FileMergeNPOI);
			this.groupBox1.Location = new Point(634, 10);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new Size(320, 55);
			this.groupBox1.TabIndex = 6;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "兼容WPS";
			this.cb_FileMergeNPOI.AutoSize = true;
			this.cb_FileMergeNPOI.Checked = true;
			this.cb_FileMergeNPOI.CheckState = CheckState.Checked;
			this.cb_FileMergeNPOI.Location = new Point(125, 23);
			this.cb_FileMergeNPOI.Name = "cb_FileMergeNPOI";
			this.cb_FileMergeNPOI.Size = new Size(84, 16);
			this.cb_FileMergeNPOI.TabIndex = 6;
			this.cb_FileMergeNPOI.Text = "不合并空表";
			this.cb_FileMergeNPOI.UseVisualStyleBackColor = true;
			this.btn_FileMergeNPOI.Location = new Point(22, 17);
			this.btn_FileMergeNPOI.Margin = new System.Windows.Forms.Padding(4);
			this.btn_FileMergeNPOI.Name = "btn_FileMergeNPOI";
			this.btn_FileMergeNPOI.Size = new Size(64, 29);
			this.btn_FileMergeNPOI.TabIndex = 5;
			this.btn_FileMergeNPOI.Text = "合并";
			this.btn_FileMergeNPOI.UseVisualStyleBackColor = true;
			this.btn_FileMergeNPOI.Click += new EventHandler(this.btn_FileMergeNPOI_Click);
			this.btn_FileMerge.Location = new Point(580, 27);
			this.btn_FileMerge.Margin = new System.Windows.Forms.Padding(4);
			this.btn_FileMerge.Name = "btn_FileMerge";
			this.btn_FileMerge.Size = new Size(45, 29);
			this.btn_FileMerge.TabIndex = 4;
			this.btn_FileMerge.Text = "合并";
			this.btn_FileMerge.UseVisualStyleBackColor = true;
			this.btn_FileMerge.Click += new EventHandler(this.btn_FileMerge_Click);
			this.tb_Folder.Location = new Point(30, 31);
			this.tb_Folder.Margin = new System.Windows.Forms.Padding(4);
			this.tb_Folder.Name = "tb_Folder";
			this.tb_Folder.Size = new Size(396, 21);
			this.tb_Folder.TabIndex = 3;
			this.btn_FolderSelect.Location = new Point(434, 27);
			this.btn_FolderSelect.Margin = new System.Windows.Forms.Padding(4);
			this.btn_FolderSelect.Name = "btn_FolderSelect";
			this.btn_FolderSelect.Size = new Size(86, 29);
			this.btn_FolderSelect.TabIndex = 2;
			this.btn_FolderSelect.Text = "选择文件夹";
			this.btn_FolderSelect.UseVisualStyleBackColor = true;
			this.btn_FolderSelect.Click += new EventHandler(this.btn_FolderSelect_Click);
			this.textBox2.BackColor = SystemColors.Control;
			this.textBox2.BorderStyle = BorderStyle.None;
			this.textBox2.Font = new Font("宋体", 12f, FontStyle.Regular, GraphicsUnit.Point, 134);
			this.textBox2.Location = new Point(14, 358);
			this.textBox2.Multiline = true;
			this.textBox2.Name = "textBox2";
			this.textBox2.ReadOnly = true;
			this.textBox2.Size = new Size(624, 312);
			this.textBox2.TabIndex = 24;
			this.textBox2.Text = resources.GetString("textBox2.Text");
			this.ti_ZendetecUsageCount.Interval = 60000;
			this.ti_ZendetecUsageCount.Tick += new EventHandler(this.ti_ZendetecUsageCount_Tick);
			this.weixinQRCodePb.Location = new Point(682, 363);
			this.weixinQRCodePb.Name = "weixinQRCodePb";
			this.weixinQRCodePb.Size = new Size(290, 317);
			this.weixinQRCodePb.SizeMode = PictureBoxSizeMode.Zoom;
			this.weixinQRCodePb.TabIndex = 25;
			this.weixinQRCodePb.TabStop = false;
			this.label1.AutoSize = true;
			this.label1.Font = new Font("宋体", 9f, FontStyle.Bold, GraphicsUnit.Point, 134);
			this.label1.Location = new Point(680, 348);
			this.label1.Name = "label1";
			this.label1.Size = new Size(299, 12);
			this.label1.TabIndex = 26;
			this.label1.Text = "若软件对您有帮助,可微信支付表示感谢!金额随意!";
			this.lb_State_1.AutoSize = true;
			this.lb_State_1.Location = new Point(12, 95);
			this.lb_State_1.Name = "lb_State_1";
			this.lb_State_1.Size = new Size(11, 12);
			this.lb_State_1.TabIndex = 27;
			this.lb_State_1.Text = "-";
			base.AutoScaleDimensions = new SizeF(6f, 12f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(994, 682);
			base.Controls.Add(this.lb_State_1);
			base.Controls.Add(this.label1);
			base.Controls.Add(this.weixinQRCodePb);
			base.Controls.Add(this.textBox2);
			base.Controls.Add(this.groupBox7);
			base.Controls.Add(this.groupBox8);
			base.Controls.Add(this.groupBox9);
			base.Name = "Form1";
			this.Text = "Excel文件合并拆分能手2.0";
			base.Load += new EventHandler(this.Form1_Load);
			base.Shown += new EventHandler(this.Form1_Shown);
			this.groupBox7.ResumeLayout(false);
			this.groupBox7.PerformLayout();
			this.groupBox8.ResumeLayout(false);
			this.groupBox8.PerformLayout();
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			this.groupBox9.ResumeLayout(false);
			this.groupBox9.PerformLayout();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			((ISupportInitialize)this.weixinQRCodePb).EndInit();
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		/// <summary>
		/// File name of the running executable, with its extension.
		/// </summary>
		private static string thisExeName = Path.GetFileName(Application.ExecutablePath);

		/// <summary>
		/// The executable's name up to its last dot, so "Tool.exe" gives "Tool". Used in the usage
		/// post.
		/// </summary>
		private static string thisName = Form1.thisExeName.Substring(0, Form1.thisExeName.LastIndexOf("."));

		/// <summary>
		/// The executable path with a trailing .exe replaced by .ini, ignoring case, so "Tool.EXE"
		/// gives "Tool.ini".
		/// </summary>
		private static string iniFilePath = Regex.Replace(Application.ExecutablePath, "\\.exe$", ".ini", RegexOptions.IgnoreCase);

		/// <summary>
		/// Passed for every optional parameter of the COM calls that open and close workbooks.
		/// </summary>
		private object missing = Missing.Value;

		private string thisPath = Application.StartupPath;

		private string cpuSNorUSBID = "";

		/// <summary>
		/// Every merge and split handler checks this flag first; it starts as true here.
		/// </summary>
		private bool isRegister = true;

		private string regeditKey = "ZendeTecKey001";

		/// <summary>
		/// Filled when the form is constructed and sent by the usage timer as the first part of the
		/// machine identifier.
		/// </summary>
		private string cupSN = hangNamespace.hang.getCPUHardDiskSN();

		/// <summary>
		/// The executable path with a trailing .exe replaced by .txt, ignoring case.
		/// </summary>
		private string pathStringTxt = Regex.Replace(Application.ExecutablePath, "\\.exe$", ".txt", RegexOptions.IgnoreCase);

		/// <summary>
		/// Paths of files that failed during a folder merge. Both folder-merge handlers fill it and
		/// clear it once the list is written to disk.
		/// </summary>
		private List<string> g_errorLogArr = new List<string>();

		private System.Windows.Forms.Timer ti_ZendetecUsageCount;

		private TextBox tb_Folder;

		private Button btn_FolderSelect;

		private TextBox textBox2;

		private Button btn_FileMerge;

		private GroupBox groupBox7;

		private Button btn_sheetSplitNPOI;

		private Button btn_sheetSplit;

		private TextBox tb_ExcelFileSplit;

		private Button btn_ExcelSelectSplit;

		private GroupBox groupBox8;

		private RadioButton rbtn_ColumnsMerge;

		private RadioButton rbtn_RowsMerge;

		private Button btn_sheetMerge;

		private TextBox tb_ExcelFile;

		private Button btn_ExcelSelect;

		private GroupBox groupBox9;
	}
}
