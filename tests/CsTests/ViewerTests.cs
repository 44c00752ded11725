// Tests of 022_DrasaNia (PDF viewer) and 023_QuaneRexSSViewer (spreadsheet viewer): the program is started
// as Notetaker does (Pronto.Loader.RunPronto, against the program installed in /Pronto), a document made
// here is offered to the apps (AppManager.OfferFile), and the viewer is driven through its menus and dialogs.
// MainMenuAppTests reach the viewers and 024_ZendaVan's web browser by keys through the main menu.
// Its helper services (stubs/pdfconvert, stubs/ssconvert) run as their own processes.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
	public class ViewerFixture : IDisposable
	{
		public readonly Form Menu;
		readonly Thread ui;
		public readonly string Dir = "/tmp/viewertests";

		public ViewerFixture()
		{
			Directory.CreateDirectory(Dir);
			ui = new Thread(Pronto.Loader.RunPronto) { IsBackground = true };
			ui.Start();
			Menu = Wait(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "ProntoMainMenu" && f.Visible), 90000);
		}

		public T Ui<T>(Func<T> f) { return (T)Menu.Invoke(f); }
		public void Ui(Action a) { Menu.Invoke(a); }

		public static T Wait<T>(Func<T> get, int ms = 15000) where T : class
		{
			for (var sw = Stopwatch.StartNew(); sw.ElapsedMilliseconds < ms; Thread.Sleep(100))
			{
				T v = get();
				if (v != null) return v;
			}
			return null;
		}

		public Form Form(string name) { return Wait(() => Ui(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == name && f.Visible))); }

		/// <summary>Offers a file to the apps, as the file manager does.</summary>
		public Form Offer(string file, string formName)
		{
			Ui(() => { bool consumed = false; Pronto.AppManager.OfferFile(file, null, ref consumed); });
			return Form(formName);
		}

		public void ClickMenu(Form f, params string[] path)
		{
			Ui(() =>
			{
				MenuItem mi = f.Menu.MenuItems[0];
				foreach (string p in path) mi = mi.MenuItems.Cast<MenuItem>().First(m => m.Text == p);
				mi.PerformClick();
			});
		}

		public void SetText(Form f, string control, string text) { Ui(() => f.Controls[control].Text = text); }
		public void Press(Form f, string button) { Ui(() => ((Button)f.Controls[button]).PerformClick()); }

		/// <summary>Waits until the named control of f shows text containing part; returns its text.</summary>
		public string WaitText(Form f, string control, string part)
		{
			return Wait(() => { string t = Ui(() => f.Controls[control].Text); return t.Contains(part) ? t : null; }) ?? Ui(() => f.Controls[control].Text);
		}

		/// <summary>Presses the button with this text on the message box Pronto shows.</summary>
		public void Answer(string button)
		{
			Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MsgBox" && f.Visible).SelectMany(f => f.Controls.OfType<Button>()).First(b => b.Visible && b.Text == button).PerformClick());
		}

		/// <summary>The text of the message box Pronto shows, once it contains part.</summary>
		public string Message(string part)
		{
			return Wait(() => Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MsgBox")
				.SelectMany(f => f.Controls.Cast<Control>()).Select(c => c.Text).FirstOrDefault(t => t.Contains(part))));
		}

		public void Dispose()
		{
			if (Menu == null) return;
			// File / Exit of each viewer (and of the browser) also ends its helper service.
			foreach (Form v in Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.Name.EndsWith("Viewer") || f.Name == "WebBrowser").ToList()))
				ClickMenu(v, "File", "Exit");
			Thread.Sleep(500);
			Menu.BeginInvoke(new MethodInvoker(Application.ExitThread));
			ui.Join(10000);
		}
	}

	[CollectionDefinition("Viewers")]
	public class ViewersCollection : ICollectionFixture<ViewerFixture> { }

	[Collection("Viewers")]
	public class PdfViewerTests
	{
		readonly ViewerFixture p;
		readonly string pdf;

		public PdfViewerTests(ViewerFixture p)
		{
			this.p = p;
			pdf = Path.Combine(p.Dir, "two.pdf");
			File.WriteAllText(pdf, TwoPagePdf(), Encoding.ASCII);
		}

		/// <summary>Two pages, a bookmark to page 2 and a link on page 1, in Helvetica.</summary>
		internal static string TwoPagePdf()
		{
			string c1 = "BT /F1 12 Tf 20 160 Td (First page line one.) Tj 0 -20 Td (Second line here.) Tj 0 -20 Td (Visit example site) Tj ET";
			string c2 = "BT /F1 12 Tf 20 160 Td (Page two has the needle word.) Tj ET";
			string page = "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 300 200] /Resources << /Font << /F1 5 0 R >> >> ";
			var objs = new[] {
				"<< /Type /Catalog /Pages 2 0 R /Outlines 7 0 R >>",
				"<< /Type /Pages /Kids [3 0 R 4 0 R] /Count 2 >>",
				page + "/Contents 6 0 R /Annots [9 0 R] >>",
				page + "/Contents 10 0 R >>",
				"<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>",
				"<< /Length " + c1.Length + " >>\nstream\n" + c1 + "\nendstream",
				"<< /Type /Outlines /First 8 0 R /Last 8 0 R /Count 1 >>",
				"<< /Title (Chapter Two) /Parent 7 0 R /Dest [4 0 R /XYZ 0 200 0] >>",
				"<< /Type /Annot /Subtype /Link /Rect [20 115 150 132] /A << /S /URI /URI (http://127.0.0.1/doc) >> >>",
				"<< /Length " + c2.Length + " >>\nstream\n" + c2 + "\nendstream" };
			var sb = new StringBuilder("%PDF-1.4\n");
			var offsets = new List<int>();
			for (int i = 0; i < objs.Length; i++) { offsets.Add(sb.Length); sb.Append(i + 1).Append(" 0 obj\n").Append(objs[i]).Append("\nendobj\n"); }
			int xref = sb.Length;
			sb.Append("xref\n0 " + (objs.Length + 1) + "\n0000000000 65535 f \n");
			foreach (int o in offsets) sb.Append(o.ToString("D10") + " 00000 n \n");
			return sb.Append("trailer\n<< /Size " + (objs.Length + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n").ToString();
		}

		Form Open(string file = null)
		{
			Form v = p.Offer(file ?? pdf, "PDFViewer");
			Assert.NotNull(v);
			return v;
		}

		[Fact]
		public void Open_ShowsFirstLine_AndNextLineAndPageReadTheText()
		{
			Form v = Open();
			Assert.Equal("First page line one.", p.WaitText(v, "PDFViewerIPC", "First page"));
			Assert.NotNull(p.Message("two.pdf open"));
			p.ClickMenu(v, "Go to", "Line", "Next Line");
			Assert.Equal("Second line here.", p.WaitText(v, "PDFViewerIPC", "Second"));
			p.ClickMenu(v, "Go to", "Page", "Next Page");
			Assert.Equal("Page two has the needle word.", p.WaitText(v, "PDFViewerIPC", "Page two"));
		}

		[Fact]
		public void GotoPage_MovesToThatPage_AndRefusesAPageBeyondTheEnd()
		{
			Form v = Open();
			p.WaitText(v, "PDFViewerIPC", "First page");
			p.ClickMenu(v, "Go to", "Page", "Goto Page Number");
			Form g = p.Form("GotoPage");
			p.SetText(g, "PageTextBox", "2");
			p.Press(g, "OkButton");
			Assert.Equal("Page two has the needle word.", p.WaitText(v, "PDFViewerIPC", "Page two"));
			p.ClickMenu(v, "Go to", "Page", "Goto Page Number");
			p.SetText(g = p.Form("GotoPage"), "PageTextBox", "3");
			p.Press(g, "OkButton");
			Assert.NotNull(p.Message("this document has 2 pages"));
			// As the user: OK, which brings the dialog back for another number, then Cancel.
			p.Answer("OK");
			p.Press(p.Form("GotoPage"), "CancelButton");
		}

		[Fact]
		public void BookmarkList_GoesToTheBookmarkedPage()
		{
			Form v = Open();
			p.WaitText(v, "PDFViewerIPC", "First page");
			p.ClickMenu(v, "Go to", "Bookmark", "List of Bookmarks");
			p.ClickMenu(p.Form("Bookmarks"), "Chapter Two");
			Assert.Equal("Page two has the needle word.", p.WaitText(v, "PDFViewerIPC", "Page two"));
		}

		[Fact]
		public void ReturnOnALink_OffersItsAddress()
		{
			Form v = Open();
			string url = "/Pronto/User/_pdfviewer.url";
			File.Delete(url);
			p.ClickMenu(v, "Go to", "Link", "Next Link");
			p.WaitText(v, "PDFViewerIPC", "Visit example");
			// The joystick centre, which Pronto's reader hands to the IPC control as the Return key.
			p.Ui(() => { var m = Microsoft.WindowsCE.Forms.Message.Create(v.Controls["PDFViewerIPC"].Handle, 0x100, new IntPtr(13), IntPtr.Zero); Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(ref m); });
			// Read once written: the file is there a moment before its text.
			string written = ViewerFixture.Wait(() => File.Exists(url) && File.ReadAllText(url).Contains("URL=") ? File.ReadAllText(url) : null);
			Assert.Contains("URL=http://127.0.0.1/doc", written ?? "");
			// The web browser took the link; it is closed again so that it doesn't hold the foreground.
			Form browser = p.Form("WebBrowser");
			if (browser != null) p.ClickMenu(browser, "File", "Exit");
		}

		[Fact]
		public void Find_MovesToTheWord()
		{
			Form v = Open();
			p.WaitText(v, "PDFViewerIPC", "First page");
			p.ClickMenu(v, "Search", "New Search");
			Form f = p.Form("Find");
			p.SetText(f, "FindTxtBox", "NEEDLE");
			p.Press(f, "FindButton");
			Assert.Equal("Page two has the needle word.", p.WaitText(v, "PDFViewerIPC", "needle"));
			Assert.NotNull(p.Message("found NEEDLE"));
		}

		[Fact]
		public void MarkAllAndCopy_PutTheTextOnTheClipboard()
		{
			Form v = Open();
			p.WaitText(v, "PDFViewerIPC", "First page");
			p.ClickMenu(v, "Edit", "Mark All");
			p.ClickMenu(v, "Edit", "Copy");
			Assert.NotNull(ViewerFixture.Wait(() => p.Ui(() => Pronto.Tools.Clipboard.GetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_TEXT))
				is string t && t.StartsWith("First page line one.") && t.Contains("needle") ? t : null));
		}

		[Fact]
		public void SaveAsText_WritesTheDocumentText()
		{
			Form v = Open();
			p.WaitText(v, "PDFViewerIPC", "First page");
			string txt = Path.Combine(p.Dir, "two.txt");
			File.Delete(txt);
			// The save dialog's answer, as SaveAsDlg hands it to the viewer (a device path).
			p.Ui(() => v.GetType().GetMethod("SaveAs_done", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(v, new object[] { Pronto.StandardDialogs.SaveAsDlg.enButton.BtSave, txt.Replace('/', '\\') }));
			Assert.NotNull(p.Message("saved"));
			Assert.Equal("First page line one.\r\nSecond line here.\r\nVisit example site\r\n\r\nPage two has the needle word.\r\n", File.ReadAllText(txt));
		}

		[Fact]
		public void WrongPassword_GivesItsMessage()
		{
			string enc = Path.Combine(p.Dir, "locked.pdf");
			File.Delete(enc);
			// qpdf (Debian package qpdf) encrypts the test document with the user password "secret".
			Process.Start("qpdf", "--encrypt secret owner 256 -- " + pdf + " " + enc).WaitForExit();
			Form v = Open(enc);
			Form pw = p.Form("Password");
			Assert.NotNull(pw);
			p.SetText(pw, "PasswordTextBox", "wrong");
			p.Press(pw, "OkButton");
			Assert.NotNull(p.Message("Password is incorrect"));
			// Answered, the message hides the viewer (left open, the next box would hide it under the next test).
			p.Answer("OK");
			Assert.NotNull(ViewerFixture.Wait(() => p.Ui(() => v.Visible ? null : "hidden")));
		}

		[Fact]
		public void PasswordWithASpace_OpensTheDocument()
		{
			string enc = Path.Combine(p.Dir, "spaced.pdf");
			File.Delete(enc);
			Process.Start("qpdf", "--encrypt \"open sesame\" owner 256 -- " + pdf + " " + enc).WaitForExit();
			Form v = Open(enc);
			Form pw = p.Form("Password");
			Assert.NotNull(pw);
			p.SetText(pw, "PasswordTextBox", "open sesame");
			p.Press(pw, "OkButton");
			Assert.Equal("First page line one.", p.WaitText(v, "PDFViewerIPC", "First page"));
		}
	}

	[Collection("Viewers")]
	public class SpreadsheetViewerTests
	{
		readonly ViewerFixture p;

		public SpreadsheetViewerTests(ViewerFixture p) { this.p = p; }

		/// <summary>A workbook with the sheets Prices (Fruit/Price, Apple 3, Pear 5) and Stock (Item/Count, Plum 12).</summary>
		internal string Workbook(string name)
		{
			string file = Path.Combine(p.Dir, name);
			File.Delete(file);
			const string R = "http://schemas.openxmlformats.org/officeDocument/2006/relationships", P = "http://schemas.openxmlformats.org/package/2006/relationships";
			const string S = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
			using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
			{
				Action<string, string> add = (n, t) => { using (var w = new StreamWriter(zip.CreateEntry(n).Open())) w.Write(t); };
				Func<string[][], string> sheet = rows => "<worksheet xmlns=\"" + S + "\"><sheetData>" + string.Concat(rows.Select((row, r) => "<row r=\"" + (r + 1) + "\">"
					+ string.Concat(row.Select((v, c) => "<c r=\"" + (char)('A' + c) + (r + 1) + (char.IsDigit(v[0]) ? "\"><v>" + v + "</v></c>" : "\" t=\"inlineStr\"><is><t>" + v + "</t></is></c>"))) + "</row>")) + "</sheetData></worksheet>";
				string ws = "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml";
				add("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/>"
					+ "<Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/><Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"" + ws + "\"/>"
					+ "<Override PartName=\"/xl/worksheets/sheet2.xml\" ContentType=\"" + ws + "\"/></Types>");
				add("_rels/.rels", "<Relationships xmlns=\"" + P + "\"><Relationship Id=\"rId1\" Type=\"" + R + "/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>");
				add("xl/workbook.xml", "<workbook xmlns=\"" + S + "\" xmlns:r=\"" + R + "\"><sheets><sheet name=\"Prices\" sheetId=\"1\" r:id=\"rId1\"/><sheet name=\"Stock\" sheetId=\"2\" r:id=\"rId2\"/></sheets></workbook>");
				add("xl/_rels/workbook.xml.rels", "<Relationships xmlns=\"" + P + "\"><Relationship Id=\"rId1\" Type=\"" + R + "/worksheet\" Target=\"worksheets/sheet1.xml\"/>"
					+ "<Relationship Id=\"rId2\" Type=\"" + R + "/worksheet\" Target=\"worksheets/sheet2.xml\"/></Relationships>");
				add("xl/worksheets/sheet1.xml", sheet(new[] { new[] { "Fruit", "Price" }, new[] { "Apple", "3" }, new[] { "Pear", "5" } }));
				add("xl/worksheets/sheet2.xml", sheet(new[] { new[] { "Item", "Count" }, new[] { "Plum", "12" } }));
			}
			return file;
		}

		Form Open(string file)
		{
			Form v = p.Offer(file, "SSViewer");
			Assert.NotNull(v);
			Assert.Equal("Fruit", p.WaitText(v, "Cell", "Fruit"));
			return v;
		}

		string Cell(Form v, string part) { return p.WaitText(v, "Cell", part); }

		[Fact]
		public void Open_AndMoving_ReadTheCellValues()
		{
			Form v = Open(Workbook("moves.xlsx"));
			p.ClickMenu(v, "Go To", "Cell", "Next Cell");
			Assert.Equal("Price", Cell(v, "Price"));
			p.ClickMenu(v, "Go To", "Cell", "Down Column");
			Assert.Equal("3", Cell(v, "3"));
			p.ClickMenu(v, "Go To", "Row", "Last Row");
			Assert.Equal("Pear | 5", Cell(v, "Pear"));
			p.ClickMenu(v, "Go To", "Sheet", "Next Sheet");
			Assert.Equal("Item", Cell(v, "Item"));
		}

		[Fact]
		public void ColumnHeader_IsKeptForTheFile_AfterReopening()
		{
			string file = Workbook("hdr" + DateTime.Now.Ticks + ".xlsx");
			Form v = Open(file);
			p.ClickMenu(v, "Tools", "Set Current Row As Column Header");
			p.ClickMenu(v, "File", "Exit");
			Thread.Sleep(500);
			v = Open(file);
			p.ClickMenu(v, "Go To", "Cell", "Down Column");
			Assert.Equal("Apple [Fruit]", Cell(v, "Apple"));
		}

		[Fact]
		public void Find_MovesToTheValue()
		{
			Form v = Open(Workbook("find.xlsx"));
			p.ClickMenu(v, "Search", "New Search");
			Form f = p.Form("Find");
			p.SetText(f, "FindTxtBox", "PEAR");
			p.Press(f, "FindButton");
			Assert.NotNull(p.Message("found PEAR"));
			p.ClickMenu(v, "Go To", "Cell", "Read Current Cell");
			Assert.Equal("Pear", Cell(v, "Pear"));
		}

		[Fact]
		public void GotoCell_MovesToTheReference_AndRefusesOneThatIsNoCell()
		{
			Form v = Open(Workbook("goto.xlsx"));
			p.ClickMenu(v, "Go To", "Cell", "Go To Cell By Reference");
			Form g = p.Form("GotoCell");
			p.SetText(g, "CellTextBox", "b3");
			p.Press(g, "OkButton");
			Assert.Equal("5", Cell(v, "5"));
			foreach (string bad in new[] { "A0", "3B", "ZZZZ1" })
			{
				p.ClickMenu(v, "Go To", "Cell", "Go To Cell By Reference");
				p.SetText(g = p.Form("GotoCell"), "CellTextBox", bad);
				p.Press(g, "OkButton");
			}
			// Still at B3: the cell before it is A3.
			p.ClickMenu(v, "Go To", "Cell", "Previous Cell");
			Assert.Equal("Pear", Cell(v, "Pear"));
		}

		/// <summary>A binary (BIFF8) workbook in a compound file: the sheet Prices (Fruit/Price, Apple 3, Pear 5) with the
		/// note "cheap today" on B2.</summary>
		string XlsWorkbook(string name)
		{
			var ms = new MemoryStream(); var w = new BinaryWriter(ms);
			Action<int, byte[]> rec = (t, d) => { w.Write((ushort)t); w.Write((ushort)d.Length); w.Write(d); };
			Func<string, byte[]> str = t => new byte[] { (byte)t.Length, 0, 0 }.Concat(Encoding.ASCII.GetBytes(t)).ToArray();
			Func<int, byte[]> bof = dt => new byte[] { 0, 6, (byte)dt, 0, 0xBB, 0x0D, 0xCC, 7, 0, 0, 0, 0, 0, 6, 0, 0 };
			rec(0x0809, bof(5));
			rec(0x0085, new byte[] { 42, 0, 0, 0, 0, 0, 6, 0 }.Concat(Encoding.ASCII.GetBytes("Prices")).ToArray());	// the sheet's BOF at 42
			rec(0x000A, new byte[0]);
			rec(0x0809, bof(0x10));
			string[][] rows = { new[] { "Fruit", "Price" }, new[] { "Apple", "3" }, new[] { "Pear", "5" } };
			for (int r = 0; r < 3; r++)
				for (int c = 0; c < 2; c++) rec(0x0204, new byte[] { (byte)r, 0, (byte)c, 0, 0, 0 }.Concat(str(rows[r][c])).ToArray());
			rec(0x005D, new byte[] { 0x15, 0, 0x12, 0, 0x19, 0, 1, 0, 0x11, 0x40 }.Concat(new byte[16]).ToArray());	// OBJ: note, id 1
			rec(0x01B6, new byte[] { 0x12, 2, 0, 0, 0, 0, 0, 0, 0, 0, 11, 0, 16, 0, 0, 0, 0, 0 });	// TXO: 11 characters
			rec(0x003C, new byte[] { 0 }.Concat(Encoding.ASCII.GetBytes("cheap today")).ToArray());
			rec(0x001C, new byte[] { 1, 0, 1, 0, 0, 0, 1, 0 }.Concat(str("me")).Concat(new byte[1]).ToArray());	// NOTE on B2
			rec(0x000A, new byte[0]);
			byte[] wb = ms.ToArray(); Array.Resize(ref wb, 4608);	// 9 sectors, beyond the mini-stream cutoff
			var f = new BinaryWriter(File.Create(Path.Combine(p.Dir, name)));
			f.Write(new byte[] { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 }); f.Write(new byte[16]);
			foreach (ushort v in new ushort[] { 0x3E, 3, 0xFFFE, 9, 6, 0, 0, 0 }) f.Write(v);
			foreach (int v in new[] { 0, 1, 1, 0, 4096, -2, 0, -2, 0, 0 }) f.Write(v);	// 1 FAT sector (0), directory at 1
			for (int i = 1; i < 109; i++) f.Write(-1);
			foreach (int v in new[] { -3, -2, 3, 4, 5, 6, 7, 8, 9, 10, -2 }) f.Write(v);	// FAT: itself, directory, workbook 2..10
			for (int i = 11; i < 128; i++) f.Write(-1);
			foreach (var e in new[] { Tuple.Create("Root Entry", 5, 1, -2, 0), Tuple.Create("Workbook", 2, -1, 2, 4608), Tuple.Create("", 0, -1, -1, 0), Tuple.Create("", 0, -1, -1, 0) })
			{
				byte[] n = Encoding.Unicode.GetBytes(e.Item1 == "" ? "" : e.Item1 + "\0"); Array.Resize(ref n, 64); f.Write(n);
				f.Write((ushort)(e.Item1 == "" ? 0 : (e.Item1.Length + 1) * 2)); f.Write((byte)e.Item2); f.Write((byte)1);
				f.Write(-1); f.Write(-1); f.Write(e.Item3); f.Write(new byte[36]); f.Write(e.Item4); f.Write(e.Item5); f.Write(0);
			}
			f.Write(wb); f.Close();
			return Path.Combine(p.Dir, name);
		}

		[Fact]
		public void CellComment_OfAnXlsWorkbook_IsRead()
		{
			Form v = Open(XlsWorkbook("notes.xls"));
			p.ClickMenu(v, "Go To", "Cell", "Next Cell");
			p.ClickMenu(v, "Go To", "Cell", "Down Column");
			Assert.Equal("3", Cell(v, "3"));
			p.ClickMenu(v, "Tools", "Read Current Cell Comment");
			Assert.NotNull(p.Message("cheap today"));
		}

		[Fact]
		public void SaveAsText_WritesEverySheet()
		{
			string file = Workbook("save.xlsx"), txt = Path.Combine(p.Dir, "save.txt");
			File.Delete(txt);
			Form v = Open(file);
			p.Ui(() => v.GetType().GetMethod("SaveAs_done", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(v, new object[] { Pronto.StandardDialogs.SaveAsDlg.enButton.BtSave, txt.Replace('/', '\\') }));
			Assert.NotNull(p.Message("saved"));
			Assert.Equal("Fruit,Price\r\nApple,3\r\nPear,5\r\n\r\nItem,Count\r\nPlum,12\r\n", File.ReadAllText(txt));
		}
	}

	[Collection("Viewers")]
	public class MainMenuAppTests
	{
		readonly ViewerFixture p;

		public MainMenuAppTests(ViewerFixture p) { this.p = p; }

		/// <summary>Appends the keys (lines split at |) to the device's key script; once all are pressed, returns the first
		/// speech after the key answerTo.</summary>
		static string Keys(string keys, string answerTo)
		{
			long mark = new FileInfo(ProntoDevice.DeviceLog.Path).Length;
			File.AppendAllText(Environment.GetEnvironmentVariable("PRONTO_KEYS") ?? "/Temp/keys.txt", keys.Replace("|", "\n") + "\n");
			return ViewerFixture.Wait(() =>
			{
				string log = DeviceAppsTests.LogSince(mark);
				var m = Regex.Match(log, " KEY " + answerTo + "\n(?:.*\n)*?.* SPEECH (.*)\n");
				return m.Success && Regex.Matches(log, " KEY ").Count == keys.Split('|').Count(k => !k.StartsWith("wait")) ? m.Groups[1].Value.Trim() : null;
			}, 40000);
		}

		/// <summary>Chosen again from the main menu after S3 long, the PDF viewer, the spreadsheet viewer and the web browser
		/// come to the front and answer keys.</summary>
		[Fact]
		public void ChosenAgainFromTheMainMenu_TheAppComesToTheFront()
		{
			foreach (Form f in p.Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.Visible && f.Name.EndsWith("Viewer")).ToList()))
				p.ClickMenu(f, "File", "Exit");
			string pdf = Path.Combine(p.Dir, "menu.pdf");
			File.WriteAllText(pdf, PdfViewerTests.TwoPagePdf(), Encoding.ASCII);
			// S3 long, then the main menu's first item (lspace dots 1 2 3 7) and down to the app's place in it.
			Func<int, string> choose = n => "S3 long|wait 1500|lspace dots 1 2 3 7|joystick down x" + n + "|wait 500|joystick center|wait 3000|";
			foreach (var v in new[] { Tuple.Create(13, pdf, "PDFViewer"), Tuple.Create(15, new SpreadsheetViewerTests(p).Workbook("menu.xlsx"), "SSViewer") })
			{
				// No document: the open dialog reads its next entry (the main menu would read its next item); then it is cancelled.
				Assert.Matches("^(folder|file) ", Keys(choose(v.Item1) + choose(v.Item1) + "joystick down|wait 1000|lspace dots 7 8", "joystick down"));
				ViewerFixture.Wait(() => p.Ui(() => Application.OpenForms.Cast<Form>().Any(f => f.Name == "OpenFileDialog" && f.Visible)) ? null : "");
				// A document: its "open" message is answered, then the viewer's menu opens (the main menu would read its item) and closes.
				p.Offer(v.Item2, v.Item3);
				Assert.Equal("Menu.", Keys("wait 2000|" + choose(v.Item1) + "joystick center|wait 1000|lspace dots 3 5|wait 1000|lspace dots 3 5", "lspace dots 3 5"));
			}
			// The browser with its home page (one it cannot reach: its own page says so).
			Assert.Equal("Menu.", Keys(choose(17) + choose(17) + "lspace dots 3 5|wait 1000|lspace dots 3 5", "lspace dots 3 5"));
		}
	}
}
