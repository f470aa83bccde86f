static class Program {
	static void Main(string[] args) {
		// Under Mono the form that Form1_Load closes (no -hangsoftware) is disposed before Run shows it.
		try { System.Windows.Forms.Application.Run(new ExcelMerge.Form1(args)); } catch (System.ObjectDisposedException) { }
	}
}
