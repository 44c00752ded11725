// Stand-in for WebBrowserService.exe, the web browser service of 024_ZendaVan (WebBrowser.cs). Started by the
// browser, it shows itself as the window "Web Browser Service" and speaks the browser's XML messages over the
// queues WEB_BROWSER_SERVICE_RX_Q / WEB_BROWSER_SERVICE_TX_Q (ServiceQueues.cs). Pages are fetched with
// System.Net and parsed by AngleSharp; nothing is rendered to pixels. A page is held as lines of text (block
// elements start a line; links, headings, form controls and frames are items with their offsets in it); the
// cursor is an offset in the joined text, and each move sends the line to the braille display (display,
// cursor) and the unit to speech. A key the browser's control forwards (<key code="13"/>, Enter) activates
// the item at the cursor: follows a link, opens the text field editor (textbox) or the select list (select),
// toggles a check box or radio button, submits a form, asks for an upload file (get_file). A URL that does
// not answer shows IE's error page address (res://shdoclc.dll/dnserror.htm), which the browser replaces with
// its own message (replace_html). Other content is downloaded into the download folder (downloading,
// dl_progress, downloaded; pause, resume with a range request, cancel).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;
using AngleSharp.Dom;
using AngleSharp.Html.Dom;
using AngleSharp.Html.Parser;

namespace WebBrowserService
{
	enum Kind { Heading, Link, Control, Frame, Image, Table, Cell }

	/// <summary>A part of the page at Start..End of its text. Cells know their table, row and column; a table its size
	/// and caption. Base: the address of the document the element is in (a frame's own).</summary>
	class Item
	{
		public Kind Kind; public int Start, End; public IElement El; public string Speak, Base;
		public Item Table; public int Row, Col, Rows, Cols; public string Caption = "";
	}

	class Page
	{
		public string Url = "", Title = "", Source = "";
		public IHtmlDocument Doc;
		public Dictionary<IElement, Tuple<IHtmlDocument, string>> Frames = new Dictionary<IElement, Tuple<IHtmlDocument, string>>();
		public string Text = "";
		public List<int> LineStarts = new List<int>(), ParaStarts = new List<int>();
		public List<Item> Items = new List<Item>();
		public int Pos;
	}

	class Window
	{
		public int Id;
		public List<Page> History = new List<Page>();
		public int Index = -1;
		public Page Page { get { return Index >= 0 ? History[Index] : null; } }
	}

	static class Program
	{
		static readonly Dictionary<string, string> strings = new Dictionary<string, string>();
		static readonly List<Window> windows = new List<Window>();
		static Window win;
		static int nextId = 1, markStart = -1, markEnd = -1;
		static string downloadPath = @"\Flashdisk\Downloads";
		static bool linksOnNewLine, loadImages = true;
		static IElement editing;
		static readonly CookieContainer cookies = new CookieContainer();
		static readonly object sendLock = new object();
		static Download download;

		static void Main(string[] args)
		{
			ServicePointManager.ServerCertificateValidationCallback = (s, c, ch, e) => true;
			ServiceQueues.Run("Web Browser Service", "WEB_BROWSER_SERVICE_RX_Q", "WEB_BROWSER_SERVICE_TX_Q", Handle);
		}

		static string S(string name, string fallback) { string s; return strings.TryGetValue(name, out s) ? s : fallback; }

		static string El(string name, string content, params string[] attrs)
		{
			XmlDocument d = new XmlDocument();
			XmlElement e = d.CreateElement(name);
			for (int i = 0; i + 1 < attrs.Length; i += 2) e.SetAttribute(attrs[i], attrs[i + 1]);
			if (!string.IsNullOrEmpty(content)) e.AppendChild(d.CreateTextNode(content));
			return e.OuterXml;
		}

		static void SendRaw(string xml) { lock (sendLock) ServiceQueues.Send(xml); }
		static void Send(string name, string content = null, params string[] attrs) { SendRaw(El(name, content, attrs)); }

		static Page P { get { return win != null ? win.Page : null; } }

		static bool Handle(string msg)
		{
			XmlDocument d = new XmlDocument();
			d.XmlResolver = null;
			d.PreserveWhitespace = true;
			d.LoadXml(msg);
			XmlElement e = d.DocumentElement;
			string t = e.InnerText;
			switch (e.Name)
			{
				case "strings":
					// The first message of a browser that has just connected: its window list starts empty.
					windows.Clear(); win = null;
					foreach (XmlNode n in e.ChildNodes) if (n is XmlElement) strings[n.Name] = n.InnerText;
					break;
				case "download_path": downloadPath = t; break;
				case "links_on_newline": linksOnNewLine = t == "True"; Rerender(); break;
				case "load_images": loadImages = t == "True"; Rerender(); break;
				// Formatting settings are accepted and dropped; the page text never carries any
				// formatting.
				case "formatting": break;
				case "navigate": Navigate(t, false); break;
				case "new_window": Navigate(t, true); break;
				case "change_window": win = windows.FirstOrDefault(w => w.Id.ToString() == t) ?? win; Show(null); break;
				case "close_window":
					windows.RemoveAll(w => w.Id.ToString() == t);
					if (win != null && win.Id.ToString() == t) win = windows.LastOrDefault();
					break;
				case "go_back": GoHistory(-1); break;
				case "go_forward": GoHistory(1); break;
				case "refresh": if (P != null) Load(P.Url, "GET", null, false, true); break;
				case "replace_html": ReplaceHtml(e); break;
				case "exit": return false;
				case "next_char": Move(P != null && P.Pos + 1 < P.Text.Length ? P.Pos + 1 : -1, "character"); break;
				case "prev_char": Move(P != null ? P.Pos - 1 : -1, "character", true); break;
				case "current_char": Move(P != null ? P.Pos : -1, "character"); break;
				case "next_word": Move(Next(WordStarts()), "word"); break;
				case "prev_word": Move(Prev(WordStarts()), "word", true); break;
				case "current_word": case "current_ctrl": Move(Prev(WordStarts(), true), "word"); break;
				case "next_line": Move(Next(Lines()), "line"); break;
				case "prev_line": Move(Prev(Lines()), "line", true); break;
				case "current_line": Move(Prev(Lines(), true), "line"); break;
				case "next_sentence": Move(Next(SentenceStarts()), "sentence"); break;
				case "prev_sentence": Move(Prev(SentenceStarts()), "sentence", true); break;
				case "current_sentence": Move(Prev(SentenceStarts(), true), "sentence"); break;
				case "next_paragraph": Move(Next(Paras()), "paragraph"); break;
				case "prev_paragraph": Move(Prev(Paras()), "paragraph", true); break;
				case "current_paragraph": Move(Prev(Paras(), true), "paragraph"); break;
				case "next_text_block": Move(Next(TextBlocks(t)), "line"); break;
				case "prev_text_block": Move(Prev(TextBlocks(t)), "line", true); break;
				case "goto_top": if (P != null) { P.Pos = 0; Show("line"); } break;
				case "goto_end": if (P != null) { P.Pos = P.LineStarts.LastOrDefault(); Show("line"); } break;
				case "next_heading": MoveItem(true, i => i.Kind == Kind.Heading); break;
				case "prev_heading": MoveItem(false, i => i.Kind == Kind.Heading); break;
				case "next_link": MoveItem(true, i => i.Kind == Kind.Link); break;
				case "prev_link": MoveItem(false, i => i.Kind == Kind.Link); break;
				case "next_control": MoveItem(true, i => i.Kind == Kind.Control); break;
				case "prev_control": MoveItem(false, i => i.Kind == Kind.Control); break;
				case "next_textbox": MoveItem(true, IsTextBox); break;
				case "prev_textbox": MoveItem(false, IsTextBox); break;
				case "next_action_element": MoveItem(true, i => i.Kind == Kind.Link || i.Kind == Kind.Control); break;
				case "prev_action_element": MoveItem(false, i => i.Kind == Kind.Link || i.Kind == Kind.Control); break;
				case "next_table": MoveItem(true, i => i.Kind == Kind.Table); break;
				case "prev_table": MoveItem(false, i => i.Kind == Kind.Table); break;
				case "next_frame": case "prev_frame":
					Item fr = NextItem(e.Name == "next_frame", i => i.Kind == Kind.Frame);
					if (fr == null) Send("move_failed"); else { P.Pos = fr.Start; Send("frame", fr.Speak); Show("line"); }
					break;
				case "current_table": case "next_cell": case "prev_cell": case "current_cell": case "up_cell": case "down_cell":
				case "next_row": case "prev_row": case "current_row": Table(e.Name); break;
				case "key": if (e.GetAttribute("code") == "13") Activate(); break;
				case "set_textbox": SetTextBox(t, e.GetAttribute("cursor")); break;
				case "set_select": SetSelect(e); break;
				// Only the chosen file's path is kept, in data-file; no file content is read here.
				case "got_file": if (editing != null && t.Length > 0) editing.SetAttribute("data-file", t); Rerender(); Show("line"); break;
				// This code never sends a message box request, so its result is ignored.
				case "msgbox_result": break;
				case "get_summary": Summary(); break;
				case "get_info": Info(); break;
				case "find": Find(t, e.GetAttribute("search_forward") != "false", e.GetAttribute("match_case") == "true"); break;
				case "find_cancel": break;
				case "mark_block":
					if (P == null) break;
					if (markStart < 0 || markEnd >= 0) { markStart = P.Pos; markEnd = -1; Send("block_hilite_char"); }
					else { markEnd = P.Pos; Send("block_hilite", Marked()); }
					break;
				case "mark_all": if (P != null) { markStart = 0; markEnd = Math.Max(0, P.Text.Length - 1); Send("block_hilite_marked"); } break;
				case "unmark_block": markStart = markEnd = -1; Send("block_cleared"); break;
				case "copy":
					if (P == null || markStart < 0 || markEnd < 0) Send("copy_no_data");
					else { Send("copy_start"); Send("copy_data", Marked()); }
					break;
				case "paste": Paste(t); break;
				case "read_start":
					if (P != null) Send("read", P.Text.Substring(Math.Min(P.Pos, P.Text.Length)).Replace('\n', ' '));
					Send("read_end");
					break;
				// Reading is sent in one piece at read_start, so there is nothing to stop.
				case "read_stop": break;
				case "save": Save(t); break;
				case "save_target":
					Item l = ItemAt(P, i => i.Kind == Kind.Link);
					if (l == null) Send("save_target_failed"); else StartDownload(Resolve(l.El.GetAttribute("href"), l.Base), null, 0);
					break;
				case "get_dl_progress": if (download != null) download.Progress(); break;
				case "dl_pause": if (download != null) download.Stop(false); break;
				case "dl_cancel": if (download != null) download.Stop(true); break;
				case "dl_resume": Resume(e); break;
				// Answers that temporary files were deleted without deleting any; pages are kept
				// only in memory.
				case "temp_files_delete": Send("temp_files_deleted"); break;
				// Clears nothing: each window's History stays as it is.
				case "history_delete": break;
				default: break;
			}
			return true;
		}

		// ---- loading ----

		static void Navigate(string url, bool newWindow)
		{
			url = url.Trim();
			if (url.Length == 0) return;
			if (url.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase)) { Send("mailto", url); return; }
			if (Regex.IsMatch(url, @"^(mms|mmsu|mmst|rtsp):", RegexOptions.IgnoreCase)) { Send("stream_audio", url); return; }
			if (!Regex.IsMatch(url, @"^[a-zA-Z][a-zA-Z0-9+.-]+:") && !url.StartsWith("\\") && !url.StartsWith("/")) url = "http://" + url;
			Load(url, "GET", null, newWindow);
		}

		static Window NewWindow()
		{
			Window w = new Window { Id = nextId++ };
			windows.Add(w);
			// has_media is always False here, so no page is ever reported as holding media.
			Send("on_new_window", null, "id", w.Id.ToString(), "has_media", "False");
			return w;
		}

		/// <summary>Fetches url (GET, or POST with a form body) and shows it; anything but a page is downloaded.</summary>
		static void Load(string url, string method, string body, bool newWindow, bool replace = false)
		{
			if (newWindow || win == null) win = NewWindow();
			Send("navigating");
			Page page = new Page { Url = url };
			try
			{
				string local = LocalFile(url);
				if (local != null)
				{
					page.Url = url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? url : "file://" + url;
					page.Source = File.ReadAllText(local);
					if (!Regex.IsMatch(local, @"\.html?$", RegexOptions.IgnoreCase)) page.Source = "<pre>" + WebUtility.HtmlEncode(page.Source) + "</pre>";
				}
				else
				{
					HttpWebRequest rq = Request(url);
					rq.Method = method;
					if (body != null)
					{
						rq.ContentType = "application/x-www-form-urlencoded";
						byte[] b = Encoding.UTF8.GetBytes(body);
						using (Stream s = rq.GetRequestStream()) s.Write(b, 0, b.Length);
					}
					HttpWebResponse rs;
					try { rs = (HttpWebResponse)rq.GetResponse(); }
					catch (WebException we) when (we.Response != null) { rs = (HttpWebResponse)we.Response; }
					using (rs)
					{
						string type = (rs.ContentType ?? "").ToLowerInvariant();
						if (!type.Contains("html") && !type.StartsWith("text/plain") && type.Length > 0)
						{
							rs.Close();
							// Playlists go to the browser's stream player, everything else is downloaded.
							if (Regex.IsMatch(type, "mpegurl|scpls|x-ms-asf|x-ms-wax") || Regex.IsMatch(rs.ResponseUri.AbsolutePath, @"\.(pls|m3u|asx|wax)$", RegexOptions.IgnoreCase))
							{
								Send("stream_audio", rs.ResponseUri.AbsoluteUri);
								return;
							}
							Send("on_doc_complete", null, "id", win.Id.ToString());
							StartDownload(rs.ResponseUri.AbsoluteUri, null, 0);
							return;
						}
						page.Url = rs.ResponseUri.AbsoluteUri;
						Encoding enc = Encoding.UTF8;
						try { if (!string.IsNullOrEmpty(rs.CharacterSet)) enc = Encoding.GetEncoding(rs.CharacterSet); } catch (ArgumentException) { }
						using (StreamReader r = new StreamReader(rs.GetResponseStream(), enc)) page.Source = r.ReadToEnd();
						if (type.StartsWith("text/plain")) page.Source = "<pre>" + WebUtility.HtmlEncode(page.Source) + "</pre>";
					}
				}
			}
			catch (Exception ex)
			{
				// Any failure here gives the same error page address: a missing local file, a
				// malformed address or a timeout. HTTP error statuses do not reach this point,
				// since their response is shown as the page.
				Console.Error.WriteLine(ex.Message);
				// IE's page for an address that does not answer; the browser puts its own message in its place.
				page = new Page { Url = "res://shdoclc.dll/dnserror.htm#" + url, Source = "" };
			}
			Render(page);
			Push(page, replace);
			DocComplete();
		}

		static HttpWebRequest Request(string url)
		{
			HttpWebRequest rq = (HttpWebRequest)WebRequest.Create(url);
			rq.CookieContainer = cookies;
			rq.AllowAutoRedirect = true;
			rq.Timeout = 30000;
			// A fixed user agent of a mobile Internet Explorer is sent with every request, so
			// servers answer as they would to that browser.
			rq.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows CE)";
			return rq;
		}

		/// <summary>The local file of a device path or file: URL ("\Flashdisk\a.htm" -> /Flashdisk/a.htm); null for other URLs.</summary>
		static string LocalFile(string url)
		{
			if (url.StartsWith("file:", StringComparison.OrdinalIgnoreCase))
				url = Uri.UnescapeDataString(Regex.Replace(url, "^file:/*", "/", RegexOptions.IgnoreCase));
			else if (!url.StartsWith("\\") && !url.StartsWith("/")) return null;
			string p = ServiceQueues.LocalPath(url);
			return p.StartsWith("//") ? p.Substring(1) : p;
		}

		static void Push(Page page, bool replace)
		{
			if (replace && win.Index >= 0) { win.History[win.Index] = page; return; }
			if (win.Index < win.History.Count - 1) win.History.RemoveRange(win.Index + 1, win.History.Count - win.Index - 1);
			win.History.Add(page);
			win.Index = win.History.Count - 1;
			markStart = markEnd = -1;
		}

		static void GoHistory(int step)
		{
			if (win == null || win.Index + step < 0 || win.Index + step >= win.History.Count) { Send("move_failed"); return; }
			win.Index += step;
			markStart = markEnd = -1;
			DocComplete();
		}

		/// <summary>Tells the browser the page is there (title, url, domain, its feeds), then shows the cursor's line.</summary>
		static void DocComplete()
		{
			Page p = P;
			XmlDocument d = new XmlDocument();
			XmlElement e = d.CreateElement("on_doc_complete");
			e.SetAttribute("id", win.Id.ToString());
			e.SetAttribute("has_media", "False");
			Action<string, string> add = (n, v) => { XmlElement c = d.CreateElement(n); c.AppendChild(d.CreateTextNode(v ?? "")); e.AppendChild(c); };
			add("title", p.Title);
			add("url", p.Url);
			Uri u;
			add("domain", Uri.TryCreate(p.Url, UriKind.Absolute, out u) && !u.IsFile ? u.Host : "");
			if (p.Doc != null)
			{
				var feeds = p.Doc.QuerySelectorAll("link[rel~=alternate][href]").Where(l => Regex.IsMatch(l.GetAttribute("type") ?? "", "rss|atom", RegexOptions.IgnoreCase)).ToList();
				if (feeds.Count > 0)
				{
					XmlElement fs = d.CreateElement("feeds");
					foreach (IElement l in feeds)
					{
						XmlElement f = d.CreateElement("feed");
						f.SetAttribute("href", l.GetAttribute("href"));
						f.AppendChild(d.CreateTextNode(l.GetAttribute("title") ?? p.Title));
						fs.AppendChild(f);
					}
					e.AppendChild(fs);
				}
			}
			SendRaw(e.OuterXml);
			Show(null);
		}

		static void ReplaceHtml(XmlElement e)
		{
			if (win == null || P == null) return;
			XmlElement title = e["title"], body = e["body"];
			Page p = new Page { Url = P.Url, Source = "<html><head><title>" + WebUtility.HtmlEncode(title != null ? title.InnerText : "") + "</title></head><body><p>" + WebUtility.HtmlEncode(body != null ? body.InnerText : "") + "</p></body></html>" };
			Render(p);
			win.History[win.Index] = p;
			Show("line");
		}

		// ---- the page as text ----

		static readonly HashSet<string> blocks = new HashSet<string> { "p", "div", "ul", "ol", "li", "dl", "dt", "dd", "pre", "blockquote", "form", "fieldset", "legend",
			"table", "tr", "caption", "address", "section", "article", "header", "footer", "nav", "aside", "main", "hr", "center", "figure", "figcaption", "label" };
		static readonly HashSet<string> paras = new HashSet<string> { "p", "li", "pre", "blockquote", "form", "table", "dt", "dd", "section", "article" };

		class Builder
		{
			public StringBuilder Sb = new StringBuilder();
			public int LineStart;
			public Page Page;
			public bool Pre;
			public string Base;
			public Stack<Item> Tables = new Stack<Item>();
			public void NewLine(bool para = false)
			{
				while (Sb.Length > LineStart && Sb[Sb.Length - 1] == ' ') Sb.Length--;
				if (Sb.Length > LineStart) { Sb.Append('\n'); LineStart = Sb.Length; }
				if (para || Page.ParaStarts.Count == 0) { if (!Page.ParaStarts.Contains(LineStart)) Page.ParaStarts.Add(LineStart); }
			}
			public void Text(string s)
			{
				if (!Pre) { Append(Regex.Replace(s, @"\s+", " ")); return; }
				string[] parts = s.Replace("\r", "").Split('\n');
				for (int i = 0; i < parts.Length; i++)
				{
					if (i > 0) { Sb.Append('\n'); LineStart = Sb.Length; }
					Sb.Append(parts[i]);
				}
			}
			void Append(string x)
			{
				if (Sb.Length == LineStart || Sb[Sb.Length - 1] == ' ') x = x.TrimStart(' ');
				Sb.Append(x);
			}
		}

		static void Render(Page page)
		{
			int pos = page.Pos;
			page.Items.Clear(); page.ParaStarts.Clear(); page.LineStarts.Clear();
			if (page.Doc == null) page.Doc = new HtmlParser().ParseDocument(page.Source ?? "");
			page.Title = (page.Doc.Title ?? "").Trim();
			Builder b = new Builder { Page = page, Base = page.Url };
			b.NewLine(true);
			if (page.Doc.Body != null) Walk(page.Doc.Body, b);
			b.NewLine();
			if (b.Sb.Length > 0 && b.Sb[b.Sb.Length - 1] == '\n') b.Sb.Length--;
			page.Text = b.Sb.ToString();
			page.LineStarts.Add(0);
			for (int i = 0; i < page.Text.Length; i++) if (page.Text[i] == '\n') page.LineStarts.Add(i + 1);
			page.Pos = Math.Max(0, Math.Min(pos, page.Text.Length));
		}

		static void Walk(INode n, Builder b)
		{
			foreach (INode c in n.ChildNodes)
			{
				if (c.NodeType == NodeType.Text) { b.Text(c.TextContent); continue; }
				IElement e = c as IElement;
				if (e == null) continue;
				string tag = e.LocalName;
				switch (tag)
				{
					// Scripts are skipped and never run, and style sheets are not applied, so
					// pages built by script show little or nothing.
					case "script": case "style": case "head": case "noscript": case "template": continue;
					case "br": b.NewLine(); continue;
					case "h1": case "h2": case "h3": case "h4": case "h5": case "h6":
					{
						b.NewLine(true);
						Item it = Add(b, Kind.Heading, e);
						Walk(e, b);
						Close(b, it, S("HeadingAtom", "heading") + " " + tag.Substring(1) + ", ");
						b.NewLine(true);
						continue;
					}
					case "a":
						if (!e.HasAttribute("href")) break;
					{
						if (linksOnNewLine) b.NewLine();
						Item it = Add(b, Kind.Link, e);
						Walk(e, b);
						if (b.Sb.Length == it.Start) b.Text(e.GetAttribute("href"));
						Close(b, it, S("AnchorInterLinkAtom", "link:") + " ");
						if (linksOnNewLine) b.NewLine();
						continue;
					}
					case "img":
						if (loadImages && !string.IsNullOrEmpty(e.GetAttribute("alt")))
						{
							Item it = Add(b, Kind.Image, e);
							b.Text(e.GetAttribute("alt") + " ");
							Close(b, it, S("ImageAtom", "image:") + " ");
						}
						continue;
					case "frame": case "iframe":
					{
						b.NewLine(true);
						Item it = Add(b, Kind.Frame, e);
						Close(b, it, e.GetAttribute("title") ?? e.GetAttribute("name") ?? e.GetAttribute("src") ?? "");
						// The frame's own document, fetched once, is read in its place.
						Tuple<IHtmlDocument, string> f;
						if (!b.Page.Frames.TryGetValue(e, out f) && e.HasAttribute("src")) b.Page.Frames[e] = f = FetchFrame(Resolve(e.GetAttribute("src"), b.Base));
						if (f != null && f.Item1.Body != null)
						{
							string outer = b.Base;
							b.Base = f.Item2;
							Walk(f.Item1.Body, b);
							b.Base = outer;
						}
						it.End = Math.Max(it.Start + 1, b.Sb.Length);
						b.NewLine(true);
						continue;
					}
					case "input": case "textarea": case "select": case "button":
						Control(e, b);
						continue;
					case "td": case "th":
						if (b.Sb.Length > b.LineStart) b.Text(" ");
						if (b.Tables.Count == 0) break;
					{
						Item t = b.Tables.Peek();
						Item cell = Add(b, Kind.Cell, e);
						cell.Table = t; cell.Row = Math.Max(0, t.Rows - 1); cell.Col = b.Page.Items.Count(i => i.Kind == Kind.Cell && i.Table == t && i.Row == cell.Row) - 1;
						t.Cols = Math.Max(t.Cols, cell.Col + 1);
						Walk(e, b);
						Close(b, cell, "");
						continue;
					}
					case "tr":
						if (b.Tables.Count > 0) b.Tables.Peek().Rows++;
						break;
					case "caption":
						if (b.Tables.Count > 0) b.Tables.Peek().Caption = Regex.Replace(e.TextContent, @"\s+", " ").Trim();
						break;
				}
				bool block = blocks.Contains(tag);
				if (tag == "pre") b.Pre = true;
				Item table = null;
				if (block) b.NewLine(paras.Contains(tag));
				if (tag == "table") b.Tables.Push(table = Add(b, Kind.Table, e));
				Walk(e, b);
				if (table != null) { b.Tables.Pop(); Close(b, table, "table, "); }
				if (tag == "pre") b.Pre = false;
				if (block) b.NewLine(paras.Contains(tag));
			}
		}

		static Item Add(Builder b, Kind k, IElement e)
		{
			Item it = new Item { Kind = k, Start = b.Sb.Length, El = e, Base = b.Base };
			b.Page.Items.Add(it);
			return it;
		}

		static void Close(Builder b, Item it, string prefix)
		{
			it.End = Math.Max(it.Start + 1, b.Sb.Length);
			it.Speak = prefix + b.Sb.ToString(it.Start, b.Sb.Length - it.Start).Replace('\n', ' ').Trim();
		}

		static bool IsTextBox(Item i) { return i.Kind == Kind.Control && TextType(i.El); }

		static bool TextType(IElement e)
		{
			if (e.LocalName == "textarea") return true;
			if (e.LocalName != "input") return false;
			string t = (e.GetAttribute("type") ?? "text").ToLowerInvariant();
			return t == "text" || t == "password" || t == "email" || t == "search" || t == "url" || t == "tel" || t == "number";
		}

		static string Label(IElement e)
		{
			string id = e.Id;
			IElement l = !string.IsNullOrEmpty(id) ? e.Owner.QuerySelectorAll("label").FirstOrDefault(x => x.GetAttribute("for") == id) : null;
			if (l == null) l = e.Closest("label");
			string s = l != null ? l.TextContent : e.GetAttribute("title") ?? e.GetAttribute("placeholder") ?? e.GetAttribute("name") ?? "";
			return Regex.Replace(s, @"\s+", " ").Trim();
		}

		static void Control(IElement e, Builder b)
		{
			string type = (e.GetAttribute("type") ?? "").ToLowerInvariant();
			if (type == "hidden") return;
			string show, speak;
			if (TextType(e))
			{
				string v = e is IHtmlTextAreaElement ? ((IHtmlTextAreaElement)e).Value : ((IHtmlInputElement)e).Value ?? "";
				if (type == "password") v = new string('*', v.Length);
				show = S("TextBoxDisplay", "[") + v + S("TextBoxEndDisplay", "]");
				speak = S("TextBoxAtom", "text box") + " " + Label(e) + " " + v;
			}
			else if (type == "checkbox" || type == "radio")
			{
				bool on = ((IHtmlInputElement)e).IsChecked;
				string k = type == "checkbox" ? "Checkbox" : "Radio";
				show = S(k + (on ? "Checked" : "Unchecked") + "Display", on ? "(c)" : "( )");
				speak = S(k + (on ? "Checked" : "Unchecked") + "Atom", "") + " " + Label(e);
			}
			else if (type == "file")
			{
				show = "[" + (e.GetAttribute("data-file") ?? "") + "] " + S("FileInputAtom", "browse...");
				speak = S("FileInputAtom", "browse...") + " " + Label(e);
			}
			else if (e is IHtmlSelectElement)
			{
				var sel = Selected((IHtmlSelectElement)e).Select(o => o.Text.Trim());
				show = S("SelectAtom", "select:") + " " + string.Join(", ", sel);
				speak = show + " " + Label(e);
			}
			else
			{
				string v = e.LocalName == "button" ? e.TextContent.Trim() : e.GetAttribute("value") ?? (type == "reset" ? "Reset" : "Submit");
				show = "[" + v + "]";
				speak = S("ButtonAtom", "button") + " " + v;
			}
			if (b.Sb.Length > b.LineStart && b.Sb[b.Sb.Length - 1] != ' ') b.Sb.Append(' ');
			Item it = Add(b, Kind.Control, e);
			b.Sb.Append(show).Append(' ');
			it.End = b.Sb.Length - 1;
			it.Speak = speak.Trim();
		}

		/// <summary>The chosen options; a single list with none marked shows its first.</summary>
		static IEnumerable<IHtmlOptionElement> Selected(IHtmlSelectElement s)
		{
			var on = s.Options.Where(o => o.IsSelected).ToList();
			if (on.Count == 0 && !s.IsMultiple && s.Options.Length > 0) on.Add(s.Options[0]);
			return on;
		}

		static void Rerender() { foreach (Window w in windows) foreach (Page p in w.History) if (p.Doc != null) Render(p); }

		// ---- moving ----

		static IEnumerable<int> Lines() { return P != null ? P.LineStarts : Enumerable.Empty<int>(); }
		static IEnumerable<int> Paras() { return P != null ? P.ParaStarts : Enumerable.Empty<int>(); }
		static IEnumerable<int> WordStarts() { return P != null ? Regex.Matches(P.Text, @"\S+").Cast<Match>().Select(m => m.Index) : Enumerable.Empty<int>(); }
		static IEnumerable<int> SentenceStarts()
		{
			if (P == null) return Enumerable.Empty<int>();
			return Paras().Concat(Regex.Matches(P.Text, @"[.!?]+[)""']*\s+(?=\S)").Cast<Match>().Select(m => m.Index + m.Length)).Distinct().OrderBy(i => i);
		}
		static IEnumerable<int> TextBlocks(string min)
		{
			int n; if (!int.TryParse(min, out n)) n = 0;
			return Lines().Where(s => LineText(s).Length >= n);
		}

		static int Next(IEnumerable<int> starts) { if (P == null) return -1; foreach (int s in starts.OrderBy(i => i)) if (s > P.Pos) return s; return -1; }
		static int Prev(IEnumerable<int> starts, bool orHere = false)
		{
			if (P == null) return -1;
			int found = -1;
			foreach (int s in starts.OrderBy(i => i)) { if (s < P.Pos || (orHere && s == P.Pos)) found = s; else break; }
			return found;
		}

		static void Move(int to, string unit, bool back = false)
		{
			if (P == null) { Send("move_failed"); return; }
			if (to < 0 || to > P.Text.Length) { Send(back ? "at_top" : "at_end"); return; }
			P.Pos = to;
			Show(unit);
		}

		static Item NextItem(bool forward, Func<Item, bool> which)
		{
			if (P == null) return null;
			var list = P.Items.Where(which);
			return forward ? list.Where(i => i.Start > P.Pos).OrderBy(i => i.Start).FirstOrDefault()
			               : list.Where(i => i.Start < P.Pos).OrderBy(i => i.Start).LastOrDefault();
		}

		static void MoveItem(bool forward, Func<Item, bool> which)
		{
			Item it = NextItem(forward, which);
			if (it == null) { Send("move_failed"); return; }
			P.Pos = it.Start;
			Show(null);
			SendRaw("<speak><def>" + System.Security.SecurityElement.Escape(it.Speak) + "</def></speak>");
		}

		static Item ItemAt(Page p, Func<Item, bool> which)
		{
			if (p == null) return null;
			return p.Items.Where(which).Where(i => i.Start <= p.Pos && p.Pos < Math.Max(i.End, i.Start + 1)).OrderByDescending(i => i.Start).FirstOrDefault();
		}

		static string LineText(int start)
		{
			int end = P.Text.IndexOf('\n', start);
			return P.Text.Substring(start, (end < 0 ? P.Text.Length : end) - start);
		}

		/// <summary>Sends the cursor's line to the display and the unit at the cursor to speech (none for null).</summary>
		static void Show(string unit)
		{
			if (P == null) return;
			int ls = Prev(Lines(), true);
			if (ls < 0) ls = 0;
			Send("display", LineText(ls));
			Send("cursor", null, "pos", (P.Pos - ls).ToString());
			if (unit == null) return;
			string u = Unit(unit, ls);
			switch (unit)
			{
				case "character": Send("character", u); break;
				case "word": Send("word", u); break;
				default: SendRaw("<speak><def>" + System.Security.SecurityElement.Escape(u) + "</def></speak>"); break;
			}
		}

		static string Unit(string unit, int ls)
		{
			string text = P.Text;
			int pos = P.Pos;
			if (pos >= text.Length) return "";
			switch (unit)
			{
				case "character": return text[pos] == '\n' ? " " : text[pos].ToString();
				case "word": Match m = Regex.Match(text.Substring(pos), @"^\S+"); return m.Success ? m.Value : "";
				case "sentence": return Upto(Next(SentenceStarts()));
				case "paragraph": return Upto(Next(Paras()));
				default: return LineText(ls);
			}
		}

		static string Upto(int end) { if (end < 0) end = P.Text.Length; return P.Text.Substring(P.Pos, end - P.Pos).Replace('\n', ' ').Trim(); }

		static string Marked()
		{
			int a = Math.Min(markStart, markEnd), b = Math.Max(markStart, markEnd);
			a = Math.Min(a, P.Text.Length);
			return P.Text.Substring(a, Math.Min(b + 1, P.Text.Length) - a);
		}

		static void Find(string what, bool forward, bool matchCase)
		{
			var cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			int at = -1;
			if (P != null && what.Length > 0)
				at = forward ? (P.Pos + 1 < P.Text.Length ? P.Text.IndexOf(what, P.Pos + 1, cmp) : -1)
				             : (P.Pos > 0 ? P.Text.LastIndexOf(what, P.Pos - 1, cmp) : -1);
			if (at < 0) { Send("not_found"); return; }
			P.Pos = at;
			Send("found");
			Show("line");
		}

		/// <summary>Table reading: the table's size, rows and cells (row and column numbers from 0, as the browser expects).</summary>
		static void Table(string what)
		{
			Item cell = ItemAt(P, i => i.Kind == Kind.Cell);
			Item t = cell != null ? cell.Table : ItemAt(P, i => i.Kind == Kind.Table);
			if (t == null) { Send("not_in_table"); return; }
			if (what == "current_table") { Send("table", t.Caption, "rows", t.Rows.ToString(), "cols", t.Cols.ToString()); return; }
			var cells = P.Items.Where(i => i.Kind == Kind.Cell && i.Table == t).OrderBy(i => i.Row).ThenBy(i => i.Col).ToList();
			if (what.EndsWith("_row"))
			{
				if (cell == null) { Send("not_in_row"); return; }
				int r = what == "next_row" ? cell.Row + 1 : what == "prev_row" ? cell.Row - 1 : cell.Row;
				Item first = cells.FirstOrDefault(c => c.Row == r);
				if (first == null) { Send("move_failed"); return; }
				P.Pos = first.Start;
				Show(null);
				XmlDocument d = new XmlDocument();
				XmlElement row = d.CreateElement("row");
				row.SetAttribute("row", r.ToString());
				XmlElement txt = d.CreateElement("txt");
				txt.AppendChild(d.CreateTextNode(string.Join(" ", cells.Where(c => c.Row == r).Select(c => c.Speak))));
				row.AppendChild(txt);
				SendRaw(row.OuterXml);
				return;
			}
			if (cell == null) { Send("not_in_cell"); return; }
			int at = cells.IndexOf(cell);
			Item to = what == "next_cell" ? cells.ElementAtOrDefault(at + 1) : what == "prev_cell" ? (at > 0 ? cells[at - 1] : null)
				: what == "down_cell" ? cells.FirstOrDefault(c => c.Row == cell.Row + 1 && c.Col == cell.Col)
				: what == "up_cell" ? cells.FirstOrDefault(c => c.Row == cell.Row - 1 && c.Col == cell.Col) : cell;
			if (to == null) { Send("move_failed"); return; }
			P.Pos = to.Start;
			Show(null);
			XmlDocument doc = new XmlDocument();
			XmlElement x = doc.CreateElement("cell");
			x.SetAttribute("row", to.Row.ToString());
			x.SetAttribute("col", to.Col.ToString());
			x.SetAttribute("say_row", (to == cell || to.Row != cell.Row) ? "true" : "false");
			x.SetAttribute("say_col", (to == cell || to.Col != cell.Col) ? "true" : "false");
			XmlElement tx = doc.CreateElement("txt");
			tx.AppendChild(doc.CreateTextNode(to.Speak));
			x.AppendChild(tx);
			Item head = cells.FirstOrDefault(c => c.Row == 0 && c.Col == to.Col && c.El.LocalName == "th");
			if (head != null && head != to)
			{
				XmlElement h = doc.CreateElement("col_head");
				h.AppendChild(doc.CreateTextNode(head.Speak));
				x.AppendChild(h);
			}
			SendRaw(x.OuterXml);
		}

		// ---- forms and links ----

		static string Resolve(string href, string baseUrl = null)
		{
			Uri b, r;
			if (baseUrl == null && P != null) baseUrl = P.Url;
			if (baseUrl != null && Uri.TryCreate(baseUrl, UriKind.Absolute, out b) && Uri.TryCreate(b, href ?? "", out r)) return r.IsFile ? r.LocalPath : r.AbsoluteUri;
			return href ?? "";
		}

		/// <summary>A frame's document and its address; an empty one when it can't be had.</summary>
		static Tuple<IHtmlDocument, string> FetchFrame(string url)
		{
			string html = "", at = url;
			try
			{
				string local = LocalFile(url);
				if (local != null) html = File.ReadAllText(local);
				else
					using (HttpWebResponse rs = (HttpWebResponse)Request(url).GetResponse())
					using (StreamReader r = new StreamReader(rs.GetResponseStream()))
					{
						at = rs.ResponseUri.AbsoluteUri;
						if ((rs.ContentType ?? "").Contains("html")) html = r.ReadToEnd();
					}
			}
			catch (Exception) { }
			return Tuple.Create(new HtmlParser().ParseDocument(html), at);
		}

		/// <summary>Enter on the item at the cursor.</summary>
		static void Activate()
		{
			Item it = ItemAt(P, i => i.Kind == Kind.Link || i.Kind == Kind.Control);
			if (it == null) { Send("move_failed"); return; }
			IElement e = it.El;
			if (it.Kind == Kind.Link)
			{
				string href = e.GetAttribute("href");
				if (href.StartsWith("#"))
				{
					IElement anchor = P.Doc.GetElementById(href.Substring(1)) ?? P.Doc.QuerySelector("a[name='" + href.Substring(1).Replace("'", "") + "']");
					if (anchor == null) { Send("move_failed"); return; }
					// An in-page anchor is found by searching the page text for the anchor's own
					// text and taking its first occurrence, where a browser goes to the element
					// itself. An identical earlier passage therefore wins, and an empty anchor
					// gives IndexOf's 0, the top of the page.
					P.Pos = P.Text.IndexOf(anchor.TextContent.Trim(), StringComparison.Ordinal) is int at && at >= 0 ? at : P.Pos;
					Show("line");
					return;
				}
				if (href.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase)) { Send("mailto", href); return; }
				Navigate(Resolve(href, it.Base), e.GetAttribute("target") == "_blank");
				return;
			}
			editing = e;
			string type = (e.GetAttribute("type") ?? "").ToLowerInvariant();
			if (TextType(e))
			{
				string v = e is IHtmlTextAreaElement ? ((IHtmlTextAreaElement)e).Value : ((IHtmlInputElement)e).Value ?? "";
				XmlDocument d = new XmlDocument();
				XmlElement x = d.CreateElement("textbox");
				if (e.LocalName == "textarea") x.SetAttribute("multiline", "true");
				if (type == "password") x.SetAttribute("password", "true");
				x.SetAttribute("cursor", v.Length.ToString());
				XmlElement l = d.CreateElement("label"); l.AppendChild(d.CreateTextNode(Label(e))); x.AppendChild(l);
				XmlElement t = d.CreateElement("text"); t.AppendChild(d.CreateTextNode(v)); x.AppendChild(t);
				SendRaw(x.OuterXml);
			}
			else if (e is IHtmlSelectElement)
			{
				IHtmlSelectElement s = (IHtmlSelectElement)e;
				XmlDocument d = new XmlDocument();
				XmlElement x = d.CreateElement("select");
				if (s.IsMultiple) x.SetAttribute("multi", "true");
				XmlElement l = d.CreateElement("label"); l.AppendChild(d.CreateTextNode(Label(e))); x.AppendChild(l);
				foreach (var o in s.Options)
				{
					XmlElement oe = d.CreateElement("option");
					if (Selected(s).Contains(o)) oe.SetAttribute("selected", "true");
					oe.AppendChild(d.CreateTextNode(o.Text.Trim()));
					x.AppendChild(oe);
				}
				SendRaw(x.OuterXml);
			}
			else if (type == "checkbox" || type == "radio")
			{
				IHtmlInputElement i = (IHtmlInputElement)e;
				if (type == "radio")
				{
					IHtmlFormElement f = i.Form;
					foreach (var other in P.Doc.QuerySelectorAll("input[type=radio]").OfType<IHtmlInputElement>())
						if (other.Name == i.Name && other.Form == f) other.IsChecked = false;
					i.IsChecked = true;
				}
				else i.IsChecked = !i.IsChecked;
				Refresh(it.Start);
			}
			else if (type == "file") Send("get_file");
			else if (type == "reset") { if (e is IHtmlInputElement && ((IHtmlInputElement)e).Form != null) ((IHtmlInputElement)e).Form.Reset(); Refresh(it.Start); }
			else Submit(e, it.Base);
		}

		static void Refresh(int pos)
		{
			Render(P);
			P.Pos = Math.Min(pos, P.Text.Length);
			Show("word");
		}

		static void SetTextBox(string text, string cursor)
		{
			if (editing == null || P == null) return;
			if (editing is IHtmlTextAreaElement) ((IHtmlTextAreaElement)editing).Value = text;
			else if (editing is IHtmlInputElement) ((IHtmlInputElement)editing).Value = text;
			Item it = P.Items.FirstOrDefault(i => i.El == editing);
			Refresh(it != null ? it.Start : P.Pos);
		}

		static void SetSelect(XmlElement e)
		{
			IHtmlSelectElement s = editing as IHtmlSelectElement;
			if (s == null || P == null) return;
			var chosen = new HashSet<int>(e.GetElementsByTagName("item").Cast<XmlNode>().Select(n => { int i; return int.TryParse(n.InnerText, out i) ? i : -1; }));
			for (int i = 0; i < s.Options.Length; i++) s.Options[i].IsSelected = chosen.Contains(i);
			Item it = P.Items.FirstOrDefault(x => x.El == editing);
			Refresh(it != null ? it.Start : P.Pos);
		}

		static void Paste(string text)
		{
			Item it = ItemAt(P, IsTextBox);
			if (it == null) { Send("move_failed"); return; }
			editing = it.El;
			string v = editing is IHtmlTextAreaElement ? ((IHtmlTextAreaElement)editing).Value : ((IHtmlInputElement)editing).Value ?? "";
			SetTextBox(v + text, null);
			Send("block_inserted");
		}

		/// <summary>Sends the form of the submit control: its fields as application/x-www-form-urlencoded, by GET or POST.</summary>
		static void Submit(IElement submitter, string baseUrl)
		{
			IHtmlFormElement form = (submitter as IHtmlInputElement)?.Form ?? (submitter as IHtmlButtonElement)?.Form ?? submitter.Closest("form") as IHtmlFormElement;
			if (form == null) { Send("move_failed"); return; }
			var fields = new List<KeyValuePair<string, string>>();
			foreach (IElement f in form.Elements)
			{
				string name = f.GetAttribute("name");
				if (string.IsNullOrEmpty(name) || f.HasAttribute("disabled")) continue;
				string type = (f.GetAttribute("type") ?? "").ToLowerInvariant();
				if (f is IHtmlSelectElement) { foreach (var o in Selected((IHtmlSelectElement)f)) fields.Add(new KeyValuePair<string, string>(name, o.Value)); continue; }
				if (f is IHtmlTextAreaElement) { fields.Add(new KeyValuePair<string, string>(name, ((IHtmlTextAreaElement)f).Value)); continue; }
				if (f is IHtmlButtonElement || type == "submit" || type == "image" || type == "button" || type == "reset")
				{
					if (f == submitter) fields.Add(new KeyValuePair<string, string>(name, f.GetAttribute("value") ?? ""));
					continue;
				}
				IHtmlInputElement i = f as IHtmlInputElement;
				if (i == null) continue;
				if ((type == "checkbox" || type == "radio") && !i.IsChecked) continue;
				// A file field sends just the file's name as plain form data: "\Flashdisk\a.txt"
				// gives "a.txt". A browser would send the file's content in a multipart body.
				if (type == "file") { string fn = i.GetAttribute("data-file"); fields.Add(new KeyValuePair<string, string>(name, fn != null ? Path.GetFileName(fn.Replace('\\', '/')) : "")); continue; }
				fields.Add(new KeyValuePair<string, string>(name, type == "checkbox" || type == "radio" ? i.GetAttribute("value") ?? "on" : i.Value ?? ""));
			}
			// Fields are always joined as URL-encoded pairs, with spaces as '+'. The form's
			// enctype and accept-charset are not looked at, as a browser would.
			string body = string.Join("&", fields.Select(kv => Uri.EscapeDataString(kv.Key) + "=" + Uri.EscapeDataString(kv.Value).Replace("%20", "+")));
			string action = Resolve(string.IsNullOrEmpty(form.GetAttribute("action")) ? baseUrl : form.GetAttribute("action"), baseUrl);
			bool post = string.Equals(form.GetAttribute("method"), "post", StringComparison.OrdinalIgnoreCase);
			if (post) Load(action, "POST", body, false);
			else Load(Regex.Replace(action, @"\?.*$", "") + "?" + body, "GET", null, false);
		}

		// ---- information ----

		static void Summary()
		{
			if (P == null) { Send("no_info"); return; }
			XmlDocument d = new XmlDocument();
			XmlElement e = d.CreateElement("summary");
			Action<string, string> add = (n, v) => { XmlElement c = d.CreateElement(n); c.AppendChild(d.CreateTextNode(v)); e.AppendChild(c); };
			add("title", P.Title);
			add("url", P.Url);
			add("frames", P.Items.Count(i => i.Kind == Kind.Frame).ToString());
			add("links", P.Items.Count(i => i.Kind == Kind.Link).ToString());
			add("character_count", P.Text.Replace("\n", "").Length.ToString());
			// Counts every img of the document, including those shown as nothing because they have
			// no alt text or images are off.
			add("images", (P.Doc != null ? P.Doc.Images.Length : 0).ToString());
			add("controls", P.Items.Count(i => i.Kind == Kind.Control).ToString());
			add("tables", P.Items.Count(i => i.Kind == Kind.Table).ToString());
			add("feeds", (P.Doc != null ? P.Doc.QuerySelectorAll("link[rel~=alternate][href]").Count(l => Regex.IsMatch(l.GetAttribute("type") ?? "", "rss|atom", RegexOptions.IgnoreCase)) : 0).ToString());
			var keys = P.Doc != null ? P.Doc.QuerySelectorAll("[accesskey]").ToList() : new List<IElement>();
			if (keys.Count > 0)
			{
				XmlElement ak = d.CreateElement("access_keys");
				foreach (IElement k in keys)
				{
					XmlElement a = d.CreateElement("access_key");
					a.SetAttribute("key", k.GetAttribute("accesskey"));
					a.AppendChild(d.CreateTextNode(k.TextContent.Trim()));
					ak.AppendChild(a);
				}
				e.AppendChild(ak);
			}
			SendRaw(e.OuterXml);
		}

		static void Info()
		{
			Item it = ItemAt(P, i => i.Kind == Kind.Link || i.Kind == Kind.Image);
			if (it == null) { Send("no_info"); return; }
			XmlDocument d = new XmlDocument();
			bool link = it.Kind == Kind.Link;
			XmlElement e = d.CreateElement(link ? "link_info" : "image_info");
			Action<string, string> add = (n, v) => { XmlElement c = d.CreateElement(n); c.AppendChild(d.CreateTextNode(v ?? "")); e.AppendChild(c); };
			if (link)
			{
				add("text", it.El.TextContent.Trim());
				add("url", Resolve(it.El.GetAttribute("href"), it.Base));
			}
			else
			{
				add("text", it.El.GetAttribute("alt"));
				string src = Resolve(it.El.GetAttribute("src"), it.Base);
				add("filename", src.Split('/').Last());
				if (it.El.HasAttribute("longdesc")) add("description_url", Resolve(it.El.GetAttribute("longdesc"), it.Base));
			}
			SendRaw(e.OuterXml);
		}

		static void Save(string name)
		{
			try
			{
				if (P == null) throw new InvalidOperationException("no page");
				File.WriteAllText(ServiceQueues.LocalPath(name), P.Source, new UTF8Encoding(false));
				Send("save_succeeded");
			}
			catch (Exception) { Send("save_failed"); }
		}

		// ---- downloads ----

		static void StartDownload(string url, string deviceFile, long from)
		{
			if (download != null && download.Running) { Send("download_failed"); return; }
			download = new Download { Url = url, DeviceFile = deviceFile, From = from };
			download.Start();
		}

		static void Resume(XmlElement e)
		{
			XmlElement u = e["url"], f = e["fn"];
			if (u == null) return;
			string dev = f != null && f.InnerText.Length > 0 ? f.InnerText : null;
			long have = 0;
			try { if (dev != null && File.Exists(ServiceQueues.LocalPath(dev))) have = new FileInfo(ServiceQueues.LocalPath(dev)).Length; } catch (Exception) { }
			StartDownload(u.InnerText, dev, have);
		}

		class Download
		{
			public string Url, DeviceFile;
			public long From, Done, Length = -1;
			public volatile bool Running;
			volatile bool stop, cancel;

			public void Start()
			{
				Running = true;
				new Thread(Run) { IsBackground = true }.Start();
			}

			public void Stop(bool cancelIt) { cancel = cancelIt; stop = true; }

			public void Progress()
			{
				double pc = Length > 0 ? 100.0 * Done / Length : (Running ? 0 : 100);
				SendRaw("<dl_progress><percent>" + pc.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) + "</percent><allow_cancel>true</allow_cancel><fn>"
					+ System.Security.SecurityElement.Escape(DeviceFile) + "</fn><url>" + System.Security.SecurityElement.Escape(Url) + "</url></dl_progress>");
			}

			void Run()
			{
				string local = null;
				try
				{
					HttpWebRequest rq = Request(Url);
					if (From > 0) rq.AddRange(From);
					using (HttpWebResponse rs = (HttpWebResponse)rq.GetResponse())
					{
						if (DeviceFile == null)
						{
							string name = null;
							string cd = rs.Headers["Content-Disposition"];
							Match m = cd != null ? Regex.Match(cd, "filename=\"?([^\";]+)\"?") : Match.Empty;
							if (m.Success) name = m.Groups[1].Value;
							if (string.IsNullOrEmpty(name)) name = Uri.UnescapeDataString(rs.ResponseUri.Segments.Last());
							if (string.IsNullOrEmpty(name) || name == "/") name = "download";
							name = Regex.Replace(name, "[\\\\/?:*\"<>|]", "_");
							DeviceFile = downloadPath.TrimEnd('\\') + "\\" + name;
						}
						local = ServiceQueues.LocalPath(DeviceFile);
						Directory.CreateDirectory(Path.GetDirectoryName(local));
						bool append = From > 0 && rs.StatusCode == HttpStatusCode.PartialContent;
						Done = append ? From : 0;
						Length = rs.ContentLength >= 0 ? rs.ContentLength + Done : -1;
						Send("downloading", Path.GetFileName(local));
						Progress();
						using (Stream i = rs.GetResponseStream())
						using (FileStream o = new FileStream(local, append ? FileMode.Append : FileMode.Create))
						{
							byte[] buf = new byte[16384];
							int n;
							while (!stop && (n = i.Read(buf, 0, buf.Length)) > 0) { o.Write(buf, 0, n); Done += n; }
						}
					}
					Running = false;
					if (cancel) { File.Delete(local); Send("download_cancelled"); }
					else if (!stop) { Progress(); Send("downloaded", DeviceFile); }
				}
				catch (WebException we) when (we.Response == null && local == null) { Running = false; Send("dl_no_connection"); }
				catch (IOException) { Running = false; Send(local == null ? "download_failed_create_file" : "download_failed_write_file"); }
				catch (UnauthorizedAccessException) { Running = false; Send("download_failed_create_file"); }
				catch (Exception ex) { Console.Error.WriteLine(ex); Running = false; Send("download_failed"); }
			}
		}
	}
}
