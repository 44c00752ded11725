// Tests of 024_ZendaVan's browsing jobs: the program is started as Notetaker does (Pronto.Loader.RunPronto,
// against the program installed in /Pronto), pages served here on 127.0.0.1 are offered to the apps
// (AppManager.OfferFile, as the file manager does), and the browser is driven through its menus, dialogs and
// the device key script. Its page service (stubs/WebBrowserService) runs as its own process.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
	/// <summary>
	/// Shared by every test in the "Web browser" collection: one page server and one running
	/// Pronto, so a browser opened by one test may still be open in the next. The server is started
	/// before Pronto so pages already answer when the browser first asks for one.
	/// </summary>
	public class WebFixture : IDisposable
	{
		public readonly Form Menu;
		readonly Thread ui;
		readonly HttpListener server = new HttpListener();
		/// <summary>
		/// UrlThatDoesNotAnswer uses Port + 1, where this fixture serves nothing.
		/// </summary>
		public const int Port = 18924;
		public static readonly string Root = "http://127.0.0.1:" + Port + "/";
		/// <summary>
		/// 200000 bytes of (i * 7) % 251, always below 251 so the cast keeps the value; e.g. i = 40
		/// gives 280 % 251 = 29. The download test compares them byte for byte.
		/// </summary>
		public static readonly byte[] FileBytes = Enumerable.Range(0, 200000).Select(i => (byte)(i * 7 % 251)).ToArray();

		public WebFixture()
		{
			server.Prefixes.Add(Root);
			server.Start();
			// Requests are served on a background thread, so the test thread and Pronto's UI
			// thread can wait on the browser while it loads.
			new Thread(Serve) { IsBackground = true }.Start();
			ui = new Thread(Pronto.Loader.RunPronto) { IsBackground = true };
			ui.Start();
			// Stays null if the main menu is not shown within 90 s; Dispose checks for that.
			Menu = ViewerFixture.Wait(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "ProntoMainMenu" && f.Visible), 90000);
		}

		/// <summary>
		/// Answers one request at a time until the listener is closed. GetContext then throws,
		/// which ends the loop.
		/// </summary>
		void Serve()
		{
			while (server.IsListening)
			{
				HttpListenerContext c;
				try { c = server.GetContext(); } catch (Exception) { return; }
				// Every page is UTF-8 HTML unless a case sets body and type itself.
				string path = c.Request.Url.AbsolutePath, type = "text/html; charset=utf-8", html = null;
				byte[] body = null;
				switch (path)
				{
					case "/index.html":
						html = "<html><head><title>Test Home</title></head><body><h1>Welcome</h1><p>First paragraph text.</p>"
							+ "<h2>Links</h2><p>Go to the <a href=\"second.html\">second page</a> now.</p></body></html>";
						break;
					case "/second.html":
						html = "<html><head><title>Second Page</title></head><body><h1>Second heading</h1><p>You followed the link.</p></body></html>";
						break;
					case "/form.html":
						html = "<html><head><title>Form</title></head><body><form action=\"answer\" method=\"post\">"
							+ "<label for=\"n\">Name</label> <input id=\"n\" name=\"name\"> <select name=\"color\"><option>red</option><option>blue</option></select>"
							+ " <input type=\"submit\" value=\"Send\"></form></body></html>";
						break;
					case "/answer":
						// The form arrives URL-encoded, e.g. "name=Ada&color=blue". '+' is turned
						// into a space before unescaping, and the page answers "Hello Ada, you
						// chose blue."
						string form = new StreamReader(c.Request.InputStream).ReadToEnd();
						var v = form.Split('&').Select(kv => kv.Split('=')).ToDictionary(kv => kv[0], kv => Uri.UnescapeDataString(kv[1].Replace('+', ' ')));
						html = "<html><head><title>Answer</title></head><body><p>Hello " + v["name"] + ", you chose " + v["color"] + ".</p></body></html>";
						break;
					case "/file.bin":
						type = "application/octet-stream";
						body = FileBytes;
						break;
					default:
						// Any other path gets a 404 with a short page of its own.
						c.Response.StatusCode = 404;
						html = "<html><body>not here</body></html>";
						break;
				}
				// Only /file.bin sets body; all other cases encode their html here.
				if (body == null) body = Encoding.UTF8.GetBytes(html);
				c.Response.ContentType = type;
				// The length is set before the body is written, so the whole download arrives in
				// one known size.
				c.Response.ContentLength64 = body.Length;
				// Write failures, such as a client that closed early, are dropped so the loop
				// keeps serving.
				try { c.Response.OutputStream.Write(body, 0, body.Length); c.Response.Close(); } catch (Exception) { }
			}
		}

		/// <summary>
		/// Runs f on Pronto's UI thread through the main menu's Invoke and waits for its result;
		/// every control access below goes through this.
		/// </summary>
		public T Ui<T>(Func<T> f) { return (T)Menu.Invoke(f); }
		public void Ui(Action a) { Menu.Invoke(a); }

		/// <summary>
		/// Null when no visible form of that name appears within Wait's default 15 s.
		/// </summary>
		public Form Form(string name) { return ViewerFixture.Wait(() => Ui(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == name && f.Visible))); }

		/// <summary>Offers a URL to the apps, as the file manager does; returns the browser once it shows the page's first line.</summary>
		public Form Open(string url, string firstLine)
		{
			// A browser already open starts from an empty line, so the last page's text is not taken for the new one.
			Ui(() => { foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Name == "WebBrowser").ToList()) f.Controls["BrowserIPC"].Text = "<display />"; });
			// Same call as the file manager's; consumed is not looked at here.
			Ui(() => { bool consumed = false; Pronto.AppManager.OfferFile(url, null, ref consumed); });
			Form b = Form("WebBrowser");
			Assert.NotNull(b);
			// WaitText returns the last text even on a timeout, so a failure shows what the
			// browser did display.
			Assert.Equal(firstLine, WaitText(b, firstLine));
			return b;
		}

		/// <summary>
		/// Starts at the form's first top-level menu and walks the path by item text. A missing
		/// item makes First throw, which fails the test.
		/// </summary>
		public void ClickMenu(Form f, params string[] path)
		{
			Ui(() =>
			{
				MenuItem mi = f.Menu.MenuItems[0];
				foreach (string p in path) mi = mi.MenuItems.Cast<MenuItem>().First(m => m.Text == p);
				mi.PerformClick();
			});
		}

		/// <summary>Waits until the browser's braille line (its IPC control) shows text containing part; returns it.</summary>
		public string WaitText(Form b, string part)
		{
			// Falls back to the current text after the wait, so Assert.Equal reports it.
			return ViewerFixture.Wait(() => { string t = Ui(() => b.Controls["BrowserIPC"].Text); return t.Contains(part) ? t : null; }) ?? Ui(() => b.Controls["BrowserIPC"].Text);
		}

		/// <summary>The joystick centre, pressed through the device's key script.</summary>
		public void Enter()
		{
			// The device reads this key script, so the press arrives as a real key rather than a
			// menu click.
			File.AppendAllText(Environment.GetEnvironmentVariable("PRONTO_KEYS") ?? "/Temp/keys.txt", "joystick center\n");
		}

		/// <summary>
		/// Calls the form's private completion handler by reflection with BtSave and a device path,
		/// as if the user had confirmed the Save As dialog.
		/// </summary>
		public void Done(Form f, string method, string deviceFile)
		{
			Ui(() => f.GetType().GetMethod(method, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(f, new object[] { Pronto.StandardDialogs.SaveAsDlg.enButton.BtSave, deviceFile }));
		}

		public string Message(string part)
		{
			return ViewerFixture.Wait(() => Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MsgBox")
				.SelectMany(f => f.Controls.Cast<Control>()).Select(c => c.Text).FirstOrDefault(t => t.Contains(part))));
		}

		/// <summary>
		/// Browsers are exited before the UI thread is stopped. The sleep gives them time to close,
		/// then ExitThread ends Pronto's message loop. Closing the listener last ends Serve.
		/// </summary>
		public void Dispose()
		{
			if (Menu != null)
			{
				// File / Exit also ends the page service.
				foreach (Form v in Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.Name == "WebBrowser").ToList()))
					ClickMenu(v, "File", "Exit");
				Thread.Sleep(500);
				Menu.BeginInvoke(new MethodInvoker(Application.ExitThread));
				ui.Join(10000);
			}
			server.Close();
		}
	}

	/// <summary>
	/// Tests of this collection run one after another and share one WebFixture.
	/// </summary>
	[CollectionDefinition("Web browser")]
	public class WebBrowserCollection : ICollectionFixture<WebFixture> { }

	[Collection("Web browser")]
	public class WebBrowserTests
	{
		readonly WebFixture p;
		public WebBrowserTests(WebFixture p) { this.p = p; }

		[Fact]
		public void OpenUrl_ReadsByHeadingsAndLinks()
		{
			Form b = p.Open(WebFixture.Root + "index.html", "Welcome");
			// On index.html the next heading after "Welcome" is the h2 "Links".
			p.ClickMenu(b, "Go To", "Heading", "Next Heading");
			Assert.Equal("Links", p.WaitText(b, "Links"));
			p.ClickMenu(b, "Go To", "Link", "Next Link");
			Assert.Equal("Go to the second page now.", p.WaitText(b, "second page"));
		}

		[Fact]
		public void FollowLink_RefreshThenBack_GoesToThePageBefore()
		{
			Form b = p.Open(WebFixture.Root + "index.html", "Welcome");
			p.ClickMenu(b, "Go To", "Link", "Next Link");
			p.WaitText(b, "second page");
			// The line now shows the link, so the joystick centre follows it to second.html.
			p.Enter();
			Assert.Equal("Second heading", p.WaitText(b, "Second heading"));
			// The refreshed page takes the place of the old one in the history.
			p.ClickMenu(b, "View", "Refresh");
			// The history still holds index.html before second.html, so Back reads its link line
			// again.
			p.ClickMenu(b, "Go To", "Page", "Back a Page");
			Assert.Equal("Go to the second page now.", p.WaitText(b, "second page"));
		}

		[Fact]
		public void FillAndSubmitForm_ShowsTheServersAnswer()
		{
			Form b = p.Open(WebFixture.Root + "form.html", "Name");
			// The text box shows the typed value in brackets, as the assertion below expects.
			p.ClickMenu(b, "Go To", "Text Box", "Next Text Box");
			p.Enter();
			Form t = p.Form("TextBox");
			p.Ui(() => t.Controls["TextBoxData"].Text = "Ada");
			p.Ui(() => ((Button)t.Controls["OkButton"]).PerformClick());
			Assert.Contains("[Ada]", p.WaitText(b, "[Ada]"));
			p.ClickMenu(b, "Go To", "Control", "Next Control");
			p.Enter();
			Form s = p.Form("SelectionList");
			// Index 1 is "blue"; the service answers with the new choice on the line.
			p.Ui(() => ((ListBox)s.Controls["SelectListBox"]).SelectedIndex = 1);
			p.Ui(() => ((Button)s.Controls["OkButton"]).PerformClick());
			Assert.Contains("blue", p.WaitText(b, "blue"));
			// After the select comes the Send button; pressing it posts the form to /answer.
			p.ClickMenu(b, "Go To", "Control", "Next Control");
			p.Enter();
			Assert.Equal("Hello Ada, you chose blue.", p.WaitText(b, "Hello"));
		}

		[Fact]
		public void TextFieldWithoutText_OpensEmpty()
		{
			Form b = p.Open(WebFixture.Root + "form.html", "Name");
			// The service's message for a field that holds no text: it has no text element.
			p.Ui(() => b.GetType().GetMethod("OnRxedMsg", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(b, new object[] { "<textbox cursor=\"0\"><label>Name</label></textbox>" }));
			Form t = p.Form("TextBox");
			// Read before Cancel closes the dialog.
			string text = p.Ui(() => t.Controls["TextBoxData"].Text);
			p.Ui(() => ((Button)t.Controls["CancelButton"]).PerformClick());
			Assert.Equal("", text);
		}

		[Fact]
		public void SettingsWithTextBlockSizeEmptied_KeepTheSize()
		{
			Form b = p.Open(WebFixture.Root + "second.html", "Second heading");
			p.ClickMenu(b, "View", "Settings");
			Form s = p.Form("Settings");
			// Kept so that the value after reopening can be compared with it.
			string size = p.Ui(() => s.Controls["TextBlockSizeTextBox"].Text);
			p.Ui(() => s.Controls["TextBlockSizeTextBox"].Text = "");
			p.Ui(() => ((Button)s.Controls["OKButton"]).PerformClick());
			p.ClickMenu(b, "View", "Settings");
			s = p.Form("Settings");
			Assert.Equal(size, p.Ui(() => s.Controls["TextBlockSizeTextBox"].Text));
			p.Ui(() => ((Button)s.Controls["CancelButton"]).PerformClick());
		}

		[Fact]
		public void AddFavorite_ThenOpenItFromTheMenu()
		{
			Form b = p.Open(WebFixture.Root + "second.html", "Second heading");
			p.ClickMenu(b, "Favorites", "Add New Favorite");
			// The save dialog's answer, as SaveAsDlg hands it to the browser (a device path).
			p.Done(b, "FavoritesSaveAs_done", @"\Pronto\User\Favorites\Second");
			Assert.True(File.Exists("/Pronto/User/Favorites/Second.url"));
			// Opening another page first shows the favourite really moves the browser.
			p.Open(WebFixture.Root + "index.html", "Welcome");
			p.ClickMenu(b, "Favorites", "View Favorites");
			p.ClickMenu(p.Form("Favorites"), "Second");
			Assert.Equal("Second heading", p.WaitText(b, "Second heading"));
		}

		[Fact]
		public void Download_ArrivesWhole()
		{
			string saved = "/Flashdisk/file.bin";
			File.Delete(saved);
			Form b = p.Open(WebFixture.Root + "index.html", "Welcome");
			// Offered while the browser is open; the message below comes once all 200000 bytes are
			// in.
			p.Ui(() => { bool consumed = false; Pronto.AppManager.OfferFile(WebFixture.Root + "file.bin", null, ref consumed); });
			Assert.NotNull(p.Message("Download complete"));
			// The Save As dialog that follows, answered as SaveAsDlg hands it to the browser (a device path).
			p.Done(b, "DownloadSaveAs_done", @"\Flashdisk\file.bin");
			Assert.Equal(WebFixture.FileBytes, File.ReadAllBytes(saved));
		}

		[Fact]
		public void UrlThatDoesNotAnswer_GivesTheBrowsersMessage()
		{
			// Nothing listens on Port + 1, so the browser shows its own page for a server it
			// cannot reach.
			p.Open("http://127.0.0.1:" + (WebFixture.Port + 1) + "/", "The page you are looking for is currently unavailable. The Web site might be experiencing"
				+ " technical difficulties, or you may need to adjust your browser settings. Cannot find server or DNS Error");
		}
	}
}
