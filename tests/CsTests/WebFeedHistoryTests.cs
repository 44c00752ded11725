// Tests of 024_ZendaVan's history and web feeds: the program is started as Notetaker does (against the
// program installed in /Pronto), pages and an RSS feed are served by this test on 127.0.0.1, a page is
// offered to the apps (AppManager.OfferFile) and the browser is driven through its menus and dialogs. The
// pages are loaded by the browser's service (stubs/WebBrowserService) in its own process.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
	public class WebFeedHistoryFixture : IDisposable
	{
		public readonly Form Menu;
		/// <summary>
		/// Thread running Pronto.Loader.RunPronto; Dispose joins it for at most ten seconds after
		/// ending its message loop.
		/// </summary>
		readonly Thread ui;
		readonly HttpListener http = new HttpListener();
		/// <summary>
		/// Paths in the order Serve answered them. The Serve thread writes them and test threads
		/// count them, hence a concurrent queue. Nothing is ever removed, so each count only grows
		/// for the life of the fixture.
		/// </summary>
		readonly System.Collections.Concurrent.ConcurrentQueue<string> served = new System.Collections.Concurrent.ConcurrentQueue<string>();
		public readonly string Site;

		/// <summary>
		/// Two items, item one first. After XML parsing its description is "First
		/// &lt;b&gt;item&lt;/b&gt;", yet the item viewer test expects "First item", so the tags
		/// must not reach the viewer's text box.
		/// </summary>
		static readonly string Feed = "<?xml version=\"1.0\"?><rss version=\"2.0\"><channel><title>Test feed</title><link>/a.html</link>" +
			"<description>Two items</description>" +
			"<item><title>Item one</title><link>/item1.html</link><description>First &lt;b&gt;item&lt;/b&gt;</description><guid>i1</guid><pubDate>Tue, 15 Dec 2026 10:00:00 GMT</pubDate></item>" +
			"<item><title>Item two</title><link>/item2.html</link><description>Second item</description><guid>i2</guid><pubDate>Mon, 14 Dec 2026 10:00:00 GMT</pubDate></item>" +
			"</channel></rss>";

		/// <summary>
		/// The description is escaped twice, so XML parsing leaves "Caf&amp;#xE9; number &amp;#65".
		/// The feed code must still turn these character references into characters, and the last
		/// one has no closing semicolon.
		/// </summary>
		static readonly string RefsFeed = "<?xml version=\"1.0\"?><rss version=\"2.0\"><channel><title>Refs feed</title><link>/a.html</link>" +
			"<description>One item</description><item><title>Cafe</title><link>/item1.html</link><description>Caf&amp;#xE9; number &amp;#65</description>" +
			"<guid>r1</guid></item></channel></rss>";

		/// <summary>How many entries the Atom feed (/atom.xml) has now: the newest come first.</summary>
		public volatile int AtomEntries = 1;

		/// <summary>
		/// Built anew on each request, so a change to AtomEntries shows on the next fetch of
		/// /atom.xml.
		/// </summary>
		string Atom()
		{
			var sb = new StringBuilder("<?xml version=\"1.0\"?><feed xmlns=\"http://www.w3.org/2005/Atom\"><title>Atom feed</title>" +
				"<link rel=\"alternate\" href=\"/b.html\"/><updated>2026-12-15T10:00:00Z</updated>");
			// Counts down so the newest comes first. With AtomEntries = 2 the feed holds Entry 2
			// (id e2, link /item2.html) and then Entry 1. The number i also ends the updated
			// stamp, so a higher entry number carries a later time.
			for (int i = AtomEntries; i >= 1; i--)
				sb.Append("<entry><title>Entry " + i + "</title><id>e" + i + "</id><updated>2026-12-1" + i + "T10:00:00Z</updated>" +
					"<link rel=\"alternate\" href=\"/item" + i + ".html\"/><content>Entry number " + i + "</content></entry>");
			return sb.Append("</feed>").ToString();
		}

		public WebFeedHistoryFixture()
		{
			// Removes the stored history and feed databases so a run starts with no visits and no
			// subscriptions.
			File.Delete("/Pronto/User/webhistory.sdf");
			File.Delete("/Pronto/User/webfeeds.sdf");
			// Binding to port 0 lets the OS pick a free port. The port is read and released, then
			// used in the HttpListener prefix, which must end with "/".
			var l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			Site = "http://127.0.0.1:" + ((IPEndPoint)l.LocalEndpoint).Port + "/";
			l.Stop();
			http.Prefixes.Add(Site);
			http.Start();
			new Thread(Serve) { IsBackground = true }.Start();
			ui = new Thread(Pronto.Loader.RunPronto) { IsBackground = true };
			ui.Start();
			// Waits up to 90 seconds for the visible form named ProntoMainMenu, which marks the
			// program as started. Every later UI call goes through this form's Invoke, so it must
			// stay open for the fixture's life.
			Menu = Wait(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "ProntoMainMenu" && f.Visible), 90000);
		}

		/// <summary>
		/// Each page opens with an h1 of its title, which WaitLoaded looks for in the display, and
		/// links to b.html.
		/// </summary>
		static string Page(string title, string head = "")
		{
			return "<html><head><title>" + title + "</title>" + head + "</head><body><h1>" + title + "</h1><p><a href=\"b.html\">Next page</a></p></body></html>";
		}

		/// <summary>
		/// Answers one request at a time. Closing the listener in Dispose makes GetContext throw,
		/// which ends the thread.
		/// </summary>
		void Serve()
		{
			while (http.IsListening)
			{
				HttpListenerContext c;
				try { c = http.GetContext(); } catch (Exception) { return; }
				// Content is HTML unless a feed path is matched. Any unknown path gets a 404 with
				// a plain body.
				string path = c.Request.Url.AbsolutePath, body, type = "text/html; charset=utf-8";
				if (path == "/feed.xml") { body = Feed; type = "application/rss+xml; charset=utf-8"; }
				else if (path == "/refs.xml") { body = RefsFeed; type = "application/rss+xml; charset=utf-8"; }
				else if (path == "/atom.xml") { body = Atom(); type = "application/atom+xml"; }
				else if (path == "/a.html") body = Page("Page A", "<link rel=\"alternate\" type=\"application/rss+xml\" title=\"Test feed\" href=\"/feed.xml\">");
				else if (path == "/b.html") body = Page("Page B");
				else if (path.StartsWith("/item")) body = Page(path == "/item1.html" ? "Item one page" : "Item two page");
				else { c.Response.StatusCode = 404; body = "not found"; }
				// The path is enqueued only after the response is closed, so a counted path means
				// the whole body was sent.
				byte[] b = Encoding.UTF8.GetBytes(body);
				c.Response.ContentType = type;
				c.Response.ContentLength64 = b.Length;
				c.Response.OutputStream.Write(b, 0, b.Length);
				c.Response.Close();
				served.Enqueue(path);
			}
		}

		/// <summary>
		/// Runs f on the UI thread and blocks until it returns. Invoke returns object, hence the
		/// cast.
		/// </summary>
		public T Ui<T>(Func<T> f) { return (T)Menu.Invoke(f); }
		public void Ui(Action a) { Menu.Invoke(a); }

		public static T Wait<T>(Func<T> get, int ms = 20000) where T : class { return ViewerFixture.Wait(get, ms); }

		/// <summary>
		/// Polls until a visible form with the given type name exists, reading OpenForms on the UI
		/// thread for each probe. If a form of that type is already open, it is returned.
		/// </summary>
		public Form Form(string typeName)
		{
			return Wait(() => Ui(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == typeName && f.Visible)));
		}

		/// <summary>
		/// Callers take this count before an action and compare it afterwards, so a page fetched by
		/// an earlier test still needs a new request.
		/// </summary>
		public int Served(string path) { return served.Count(p => p == path); }

		/// <summary>
		/// Waits until the site served path more than before times and the browser's display shows the page's
		/// title (each test page starts with its title as a heading).
		/// </summary>
		public void WaitLoaded(Form browser, string path, int before, string title)
		{
			// Wait needs a reference type, so the condition becomes "" for true and null for
			// false.
			Assert.True(Wait(() => Served(path) > before ? "" : null) != null, path + " was not requested");
			// The browser's display text is read from its BrowserIPC control.
			Assert.NotNull(Wait(() => Ui(() => browser.Controls["BrowserIPC"].Text).Contains(title) ? "" : null));
		}

		/// <summary>Offers a page of the test site to the apps, as the file manager does, and waits until it is loaded.</summary>
		public Form Open(string page, string title)
		{
			int before = Served("/" + page);
			// The consumed flag is required by the signature; its result is not checked here.
			Ui(() => { bool consumed = false; Pronto.AppManager.OfferFile(Site + page, null, ref consumed); });
			Form b = Form("WebBrowser");
			Assert.NotNull(b);
			WaitLoaded(b, "/" + page, before, title);
			return b;
		}

		/// <summary>The texts of the menu a history view shows (History.cs), by path below its root.</summary>
		public string[] HistoryMenu(Form browser, string view, params int[] path)
		{
			// Opens the history view, then reads the items under its first top-level menu
			// following path. For example, path {0} gives the pages listed under the first site.
			// The form is disposed before returning, so the next call finds a fresh one.
			ClickMenu(browser, "View", "History", view);
			Form h = Form("History");
			Assert.NotNull(h);
			return Ui(() =>
			{
				MenuItem mi = h.Menu.MenuItems[0];
				foreach (int i in path) mi = mi.MenuItems[i];
				string[] texts = mi.MenuItems.Cast<MenuItem>().Select(m => m.Text).ToArray();
				h.Dispose();
				return texts;
			});
		}

		public void ClickMenu(Form f, params string[] path)
		{
			Ui(() =>
			{
				MenuItem mi = f.Menu.MenuItems[0];
				// Matches each level by exact text. First throws when no item matches, which fails
				// the test.
				foreach (string p in path) mi = mi.MenuItems.Cast<MenuItem>().First(m => m.Text == p);
				mi.PerformClick();
			});
		}

		public string[] ListItems(Form f, string list)
		{
			return Ui(() => ((ListBox)f.Controls[list]).Items.Cast<object>().Select(o => o.ToString()).ToArray());
		}

		public void SelectFeed(Form viewer, string title)
		{
			// Matches by prefix because each list entry shows counts after the title, such as
			// "Test feed (2/2)".
			Ui(() => { var l = (ListBox)viewer.Controls["WebFeedsList"]; l.SelectedItem = l.Items.Cast<object>().First(o => o.ToString().StartsWith(title)); });
		}

		public void Press(Form f, string button) { Ui(() => ((Button)f.Controls[button]).PerformClick()); }
		public string Text(Form f, string control) { return Ui(() => f.Controls[control].Text); }

		/// <summary>The text of the message box Pronto shows, once it contains part.</summary>
		public string Message(string part)
		{
			// Looks through the controls of every open MsgBox form for a text containing part. The
			// boxes are left open.
			return Wait(() => Ui(() => Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MsgBox")
				.SelectMany(f => f.Controls.Cast<Control>()).Select(c => c.Text).FirstOrDefault(t => t.Contains(part))));
		}

		public void Dispose()
		{
			// Exits the browser through its own menu and pauses. It then ends the UI thread's
			// message loop with BeginInvoke, so the call does not wait on that thread.
			if (Menu != null)
			{
				Form b = Ui(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "WebBrowser"));
				if (b != null) ClickMenu(b, "File", "Exit");
				Thread.Sleep(500);
				Menu.BeginInvoke(new MethodInvoker(Application.ExitThread));
				ui.Join(10000);
			}
			// Closing the listener also ends Serve.
			http.Close();
		}
	}

	[CollectionDefinition("Web feeds and history")]
	public class WebFeedHistoryCollection : ICollectionFixture<WebFeedHistoryFixture> { }

	[Collection("Web feeds and history")]
	public class WebFeedHistoryTests
	{
		readonly WebFeedHistoryFixture p;
		public WebFeedHistoryTests(WebFeedHistoryFixture p) { this.p = p; }

		[Fact]
		public void HistoryListsPagesBySiteAndInVisitOrder()
		{
			p.Open("a.html", "Page A");
			p.Open("b.html", "Page B");
			Form b = p.Open("a.html", "Page A");
			Assert.Equal(new[] { "127.0.0.1" }, p.HistoryMenu(b, "By Site"));
			string[] site = p.HistoryMenu(b, "By Site", 0);
			Assert.Equal(1, site.Count(t => t == "Page A"));
			Assert.Equal(1, site.Count(t => t == "Page B"));
			// A page visited again keeps one entry, now at its last visit.
			string[] today = p.HistoryMenu(b, "Order Visited Today");
			// Only the last two entries are checked, since visits from other tests in the
			// collection may come before them.
			Assert.Equal(new[] { "Page B", "Page A" }, today.Skip(today.Length - 2));
			Assert.Equal(1, today.Count(t => t == "Page A"));
		}

		[Fact]
		public void HistoryOpensWithItsMenuSpoken_AndKeysOpenAnEntry()
		{
			p.Open("b.html", "Page B");
			Form b = p.Open("a.html", "Page A");
			// The log's current length is used as an offset, so only lines written after this
			// point are searched.
			long start = new FileInfo(ProntoDevice.DeviceLog.Path).Length;
			p.ClickMenu(b, "View", "History", "Order Visited Today");
			Assert.NotNull(WebFeedHistoryFixture.Wait(() => DeviceAppsTests.LogSince(start).Contains("SPEECH History Menu") ? "" : null));
			// No menu key: into the list, up to its last entry (the page visited last), chosen.
			int before = p.Served("/a.html");
			File.AppendAllText(Environment.GetEnvironmentVariable("PRONTO_KEYS") ?? "/Temp/keys.txt", "joystick right\njoystick up\njoystick center\n");
			p.WaitLoaded(b, "/a.html", before, "Page A");
		}

		[Fact]
		public void SubscribeToPageFeedListItemsAndOpenOne()
		{
			// Page A advertises /feed.xml through its link rel="alternate", which is what Current
			// Page Feeds lists.
			Form b = p.Open("a.html", "Page A");
			p.ClickMenu(b, "Tools", "Web Feeds", "Current Page Feeds");
			Form live = p.Form("WebFeedLiveViewer");
			Assert.NotNull(live);
			Assert.Equal("Test feed", p.Text(live, "WebFeedsList"));
			p.Press(live, "SubscribeButton");
			Assert.NotNull(p.Message("Subscribed to Test feed"));
			p.Press(live, "CloseButton");

			p.ClickMenu(b, "Tools", "Web Feeds", "View Subscriptions");
			Form subs = p.Form("WebFeedDBViewer");
			Assert.NotNull(subs);
			// The counts read as unread/total, as the Atom test bears out: two entries, both read,
			// one deleted, gives (0/1).
			Assert.Contains("Test feed (2/2)", p.ListItems(subs, "WebFeedsList"));
			p.SelectFeed(subs, "Test feed");
			p.Press(subs, "ViewButton");
			Form item = p.Form("WebFeedItemViewer");
			Assert.NotNull(item);
			Assert.Equal("Item one", p.Text(item, "TitleTextBox"));
			// The description's markup tags do not appear in the text box.
			Assert.Equal("First item", p.Text(item, "DescTextBox"));
			p.Press(item, "NextButton");
			Assert.Equal("Item two", p.Text(item, "TitleTextBox"));

			int before = p.Served("/item2.html");
			// More opens the current item's link in browser b, so /item2.html must be requested
			// again.
			p.Press(item, "MoreButton");
			p.WaitLoaded(b, "/item2.html", before, "Item two page");
		}

		[Fact]
		public void AddFeedByUrlRefreshAndDeleteItem()
		{
			Form b = p.Open("b.html", "Page B");
			p.ClickMenu(b, "Tools", "Web Feeds", "Add Subscription");
			Form add = p.Form("WebFeedAdd");
			Assert.NotNull(add);
			p.Ui(() => add.Controls["FeedUrlTextBox"].Text = p.Site + "atom.xml");
			p.Press(add, "OkButton");
			Assert.NotNull(p.Message("Subscribed to Atom feed"));

			p.ClickMenu(b, "Tools", "Web Feeds", "View Subscriptions");
			Form subs = p.Form("WebFeedDBViewer");
			Assert.Contains("Atom feed (1/1)", p.ListItems(subs, "WebFeedsList"));
			// The refresh runs on the background thread and brings the feed's new entry.
			p.AtomEntries = 2;
			p.Press(subs, "RefreshButton");
			Assert.NotNull(WebFeedHistoryFixture.Wait(() => p.ListItems(subs, "WebFeedsList").Contains("Atom feed (2/2)") ? "" : null));

			p.SelectFeed(subs, "Atom feed");
			p.Press(subs, "ViewButton");
			Form item = p.Form("WebFeedItemViewer");
			// Newest first, so Entry 2 is shown before Entry 1.
			Assert.Equal("Entry 2", p.Text(item, "TitleTextBox"));
			p.Press(item, "DeleteButton");
			// After a delete the viewer moves on to the next item.
			Assert.Equal("Entry 1", p.Text(item, "TitleTextBox"));
			p.Press(item, "BackButton");
			// Both were read, one is deleted; a refresh does not bring the deleted one back.
			p.Press(subs, "RefreshButton");
			// Nothing visible marks the end of this refresh, so the test waits a fixed two
			// seconds.
			Thread.Sleep(2000);
			// Entry 2 is still in the feed, but the refresh does not add it back: 0 unread, 1
			// left.
			Assert.Contains("Atom feed (0/1)", p.ListItems(subs, "WebFeedsList"));
		}

		[Fact]
		public void FeedItemWithCharacterReferences_ShowsTheirCharacters()
		{
			Form b = p.Open("b.html", "Page B");
			p.ClickMenu(b, "Tools", "Web Feeds", "Add Subscription");
			Form add = p.Form("WebFeedAdd");
			p.Ui(() => add.Controls["FeedUrlTextBox"].Text = p.Site + "refs.xml");
			p.Press(add, "OkButton");
			Assert.NotNull(p.Message("Subscribed to Refs feed"));

			p.ClickMenu(b, "Tools", "Web Feeds", "View Subscriptions");
			Form subs = p.Form("WebFeedDBViewer");
			p.SelectFeed(subs, "Refs feed");
			p.Press(subs, "ViewButton");
			// An item viewer left open by an earlier test may still be visible, so the wait is for
			// one whose title is Cafe.
			Form item = WebFeedHistoryFixture.Wait(() => p.Ui(() => Application.OpenForms.Cast<Form>()
				.FirstOrDefault(f => f.GetType().Name == "WebFeedItemViewer" && f.Visible && f.Controls["TitleTextBox"].Text == "Cafe")));
			Assert.NotNull(item);
			// A hexadecimal reference, and a decimal one that ends the text without its semicolon.
			Assert.Equal("Caf\u00E9 number A", p.Text(item, "DescTextBox"));
			p.Press(item, "BackButton");
		}
	}
}
