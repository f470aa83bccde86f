// The window's own helper class (missing from the source), written from its callers in Form1.cs.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Management;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace hangNamespace {
	public static class hang {
		public static void CloseProcess(string name) {
			foreach (Process p in Process.GetProcessesByName(name)) {
				try { p.Kill(); } catch { }
			}
		}

		// The files of a folder whose extension is one of the given ones; the last argument
		// "FullName" asks for full paths, anything else for bare file names.
		public static List<string> GetFileName(string folder, string ext1, string ext2, string kind) {
			List<string> list = new List<string>();
			foreach (string f in Directory.GetFiles(folder)) {
				string ext = Path.GetExtension(f);
				if (ext.Equals(ext1, StringComparison.OrdinalIgnoreCase) || ext.Equals(ext2, StringComparison.OrdinalIgnoreCase)) {
					list.Add(kind == "FullName" ? f : Path.GetFileName(f));
				}
			}
			list.Sort(StringComparer.Ordinal);
			return list;
		}

		public static void WriteTxt(string path, string text) {
			File.WriteAllText(path, text, Encoding.UTF8);
		}

		// Empties the folder, creating it when missing.
		public static void DeleteFolderFile(string folder) {
			Directory.CreateDirectory(folder);
			foreach (string f in Directory.GetFiles(folder)) {
				File.Delete(f);
			}
		}

		public static string OpenFileDialog(string filter) {
			using (OpenFileDialog d = new OpenFileDialog()) {
				d.Filter = filter;
				return d.ShowDialog() == DialogResult.OK ? d.FileName : "";
			}
		}

		// Shows the picture at url; a host that can't be reached leaves the box empty.
		public static void PictureBoxLoadImage(PictureBox box, string url) {
			try {
				WebRequest req = WebRequest.Create(url);
				req.Timeout = 5000;
				using (WebResponse res = req.GetResponse())
				using (Stream s = res.GetResponseStream()) {
					Image img = Image.FromStream(s);
					box.BeginInvoke(new Action(() => box.Image = img));
				}
			} catch { }
		}

		// Sends the form data in the background; failures are ignored.
		public static void Post(string url, string data, Encoding encoding) {
			ThreadPool.QueueUserWorkItem(delegate {
				try {
					byte[] body = encoding.GetBytes(data);
					HttpWebRequest req = (HttpWebRequest)WebRequest.Create(url);
					req.Method = "POST";
					req.Timeout = 5000;
					req.ContentType = "application/x-www-form-urlencoded";
					req.ContentLength = body.Length;
					using (Stream s = req.GetRequestStream()) s.Write(body, 0, body.Length);
					req.GetResponse().Close();
				} catch { }
			});
		}

		// The processor id of the first CPU.
		public static string getCPUHardDiskSN() {
			foreach (ManagementObject mo in new ManagementObjectSearcher("SELECT * FROM Win32_Processor").Get()) {
				return mo["ProcessorId"].ToString();
			}
			return "";
		}
	}
}
