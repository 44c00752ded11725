// Stand-in for pdfconvert.exe, the PDF viewer service of 022_DrasaNia (PDFViewer.cs). Started as
// pdfconvert.exe <pdf mode="viewer" />, it shows itself as the window "PDF Viewer Service" and speaks the
// viewer's XML messages over the queues PDF_VIEWER_RX_Q / PDF_VIEWER_TX_Q (ServiceQueues.cs). The PDF
// work (text, pages, links, bookmarks, passwords, reading order) is PdfPig's. The document is held as
// lines of text; the cursor is an offset in their joined text, and each move sends the line to the
// braille display (display, cursor) and the unit to speech (speak, word, character). The Return key on a
// link sends the viewer its address (uri).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.DocumentLayoutAnalysis.PageSegmenter;
using UglyToad.PdfPig.DocumentLayoutAnalysis.ReadingOrderDetector;
using UglyToad.PdfPig.Exceptions;
using UglyToad.PdfPig.Outline;

namespace PdfConvert
{
	class Line { public int Page; public int Start; public string Text; public bool ParaStart; public double Y; }
	class Link { public int Page; public int Start; public int End; public string Uri; }
	class Mark { public int Page; public int Level; public double X, Y; public string Title; public int Start; }

	static class Program
	{
		static string file, password, order = "default";
		static List<Line> lines = new List<Line>();
		static List<Link> links = new List<Link>();
		static List<Mark> marks = new List<Mark>();
		static string text = "";
		static int pageCount, pos, markStart = -1, markEnd = -1;

		static void Main(string[] args)
		{
			ServiceQueues.Run("PDF Viewer Service", "PDF_VIEWER_RX_Q", "PDF_VIEWER_TX_Q", Handle);
		}

		static string El(string name, string content, params string[] attrs)
		{
			XmlDocument d = new XmlDocument();
			XmlElement e = d.CreateElement(name);
			for (int i = 0; i + 1 < attrs.Length; i += 2) e.SetAttribute(attrs[i], attrs[i + 1]);
			if (!string.IsNullOrEmpty(content)) e.AppendChild(d.CreateTextNode(content));
			return e.OuterXml;
		}

		static void Send(string name, string content = null, params string[] attrs) { ServiceQueues.Send(El(name, content, attrs)); }

		static bool Handle(string msg)
		{
			XmlDocument d = new XmlDocument();
			d.PreserveWhitespace = true;
			d.LoadXml(msg);
			XmlElement e = d.DocumentElement;
			string t = e.InnerText;
			switch (e.Name)
			{
				case "open":
				case "open_new": Open(t, e.GetAttribute("password")); break;
				case "exit": return false;
				case "reading_order": order = t; if (file != null) { int page = LineAt(pos).Page; Load(); pos = PageStart(page); Show(null); } break;
				case "next_char": Move(pos + 1 <= text.Length - 1 ? pos + 1 : -1, "character"); break;
				case "prev_char": Move(pos - 1, "character"); break;
				case "current_char": Move(pos, "character"); break;
				case "next_word": Move(Next(WordStarts()), "word"); break;
				case "prev_word": Move(Prev(WordStarts()), "word"); break;
				case "current_word": Move(Prev(WordStarts(), true), "word"); break;
				case "next_line": Move(Next(lines.Select(l => l.Start)), "line"); break;
				case "prev_line": Move(Prev(lines.Select(l => l.Start)), "line"); break;
				case "current_line": Move(LineAt(pos).Start, "line"); break;
				case "next_sentence": Move(Next(SentenceStarts()), "sentence"); break;
				case "prev_sentence": Move(Prev(SentenceStarts()), "sentence"); break;
				case "current_sentence": Move(Prev(SentenceStarts(), true), "sentence"); break;
				case "next_paragraph": Move(Next(ParaStarts()), "paragraph"); break;
				case "prev_paragraph": Move(Prev(ParaStarts()), "paragraph"); break;
				case "current_paragraph": Move(Prev(ParaStarts(), true), "paragraph"); break;
				case "next_page": MovePage(LineAt(pos).Page + 1); break;
				case "prev_page": MovePage(LineAt(pos).Page - 1); break;
				case "goto": Goto(Int(e.GetAttribute("page")), Dbl(e.GetAttribute("y"))); break;
				case "goto_top": pos = 0; Show("line"); break;
				case "goto_end": pos = lines.Count > 0 ? lines[lines.Count - 1].Start : 0; Show("line"); break;
				case "next_link": Move(Next(links.Select(l => l.Start)), "line", false); Send("link_done"); break;
				case "prev_link": Move(Prev(links.Select(l => l.Start)), "line", false); Send("link_done"); break;
				case "next_bookmark": Move(Next(marks.Select(m => m.Start)), "line", false); Send("bkmk_done"); break;
				case "prev_bookmark": Move(Prev(marks.Select(m => m.Start)), "line", false); Send("bkmk_done"); break;
				case "get_bookmarks": SendBookmarks(); break;
				case "query_cursor":
					Line q = LineAt(pos);
					int inPage = lines.Count(l => l.Page == q.Page && l.Start <= q.Start);
					Send("query_cursor_result", null, "page", (q.Page + 1).ToString(), "line", inPage.ToString(), "col", (pos - q.Start + 1).ToString());
					break;
				case "find": Find(t, e.GetAttribute("search_forward") != "false", e.GetAttribute("match_case") == "true"); break;
				case "find_cancel": break;
				case "save": Save(ServiceQueues.LocalPath(t)); break;
				case "mark_block":
					if (markStart < 0 || markEnd >= 0) { markStart = pos; markEnd = -1; Send("block_hilite_char"); }
					else { markEnd = pos; Send("block_hilite", Marked()); }
					break;
				case "mark_all": markStart = 0; markEnd = Math.Max(0, text.Length - 1); Send("block_hilite_marked"); break;
				case "unmark_block": markStart = markEnd = -1; Send("block_cleared"); break;
				case "copy":
					if (markStart < 0 || markEnd < 0) Send("copy_no_data");
					else { Send("copy_start"); Send("copy_data", Marked()); }
					break;
				case "read_start":
					Send("read", text.Substring(Math.Min(pos, text.Length)));
					Send("read_end");
					break;
				case "read_stop": break;
				case "key":	// the Return key (joystick centre) on a link: its address goes to the viewer, which opens it
					Link at = Int(e.GetAttribute("code")) == 13 ? links.FirstOrDefault(l => l.Uri != null && pos >= l.Start && pos <= l.End) : null;
					if (at != null) Send("uri", at.Uri);
					break;
				default: Send("error"); break;
			}
			return true;
		}

		static int Int(string s) { int i; return int.TryParse(s, out i) ? i : 0; }
		static double Dbl(string s) { double x; return double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out x) ? x : 0; }

		static void Open(string name, string pw)
		{
			file = null;
			lines.Clear(); links.Clear(); marks.Clear(); text = ""; pos = 0; markStart = markEnd = -1;
			string result = "Ok";
			try
			{
				file = ServiceQueues.LocalPath(name);
				password = pw;
				Load();
			}
			catch (PdfDocumentEncryptedException) { result = string.IsNullOrEmpty(pw) ? "NeedPassword" : "BadPassword"; }
			catch (OutOfMemoryException) { result = "OutOfMemory"; }
			catch (Exception e) { Console.Error.WriteLine(e.Message); result = "LoadError"; }
			if (result != "Ok")
			{
				file = null;
				Send("open_result", result);
				return;
			}
			Send("open_result", result, "pages", pageCount.ToString(), "has_bkmks", marks.Count > 0 ? "true" : "false");
			Send("show_opened");
			Show(null);
		}

		/// <summary>Reads the file into lines in the chosen reading order, with its links and bookmarks.</summary>
		static void Load()
		{
			var options = new ParsingOptions();
			if (!string.IsNullOrEmpty(password)) options.Password = password;
			lines.Clear(); links.Clear(); marks.Clear();
			StringBuilder sb = new StringBuilder();
			using (PdfDocument doc = PdfDocument.Open(file, options))
			{
				pageCount = doc.NumberOfPages;
				for (int p = 1; p <= pageCount; p++)
				{
					Page page = doc.GetPage(p);
					int first = lines.Count;
					foreach (var l in PageLines(page))
					{
						l.Page = p - 1;
						l.Start = sb.Length;
						lines.Add(l);
						sb.Append(l.Text).Append('\n');
					}
					if (lines.Count == first)
					{
						lines.Add(new Line { Page = p - 1, Start = sb.Length, Text = "", ParaStart = true });
						sb.Append('\n');
					}
					lines[first].ParaStart = true;
					foreach (var h in page.GetHyperlinks())
					{
						Line at = lines.Skip(first).FirstOrDefault(l => !string.IsNullOrEmpty(h.Text) && l.Text.Contains(h.Text)) ?? lines[first];
						int s = at.Start + Math.Max(0, at.Text.IndexOf(h.Text ?? "", StringComparison.Ordinal));
						links.Add(new Link { Page = p - 1, Start = s, End = s + (h.Text ?? "").Length, Uri = h.Uri });
					}
				}
				text = sb.ToString();
				Bookmarks bookmarks;
				if (doc.TryGetBookmarks(out bookmarks))
					foreach (BookmarkNode n in bookmarks.GetNodes())
					{
						var dn = n as DocumentBookmarkNode;
						int page = dn != null ? dn.PageNumber - 1 : -1;
						double x = 0, y = 0;
						if (dn != null && dn.Destination != null && dn.Destination.Coordinates != null)
						{
							x = dn.Destination.Coordinates.Left ?? 0;
							y = dn.Destination.Coordinates.Top ?? 0;
						}
						marks.Add(new Mark { Page = page, Level = n.Level, X = x, Y = y, Title = n.Title, Start = page >= 0 ? LineAtY(page, y).Start : 0 });
					}
			}
		}

		/// <summary>Lines of one page: default = content order, newspaper = columns/blocks, topdown = by height then left to right.</summary>
		static IEnumerable<Line> PageLines(Page page)
		{
			var words = page.GetWords().Where(w => !string.IsNullOrWhiteSpace(w.Text)).ToList();
			if (order == "newspaper")
			{
				var blocks = UnsupervisedReadingOrderDetector.Instance.Get(RecursiveXYCut.Instance.GetBlocks(words));
				foreach (var b in blocks)
				{
					bool first = true;
					foreach (var tl in b.TextLines)
					{
						yield return new Line { Text = tl.Text, ParaStart = first, Y = tl.BoundingBox.Bottom };
						first = false;
					}
				}
				yield break;
			}
			if (order == "topdown")
				words = words.OrderByDescending(w => Math.Round(w.BoundingBox.Bottom)).ThenBy(w => w.BoundingBox.Left).ToList();
			StringBuilder sb = new StringBuilder();
			Word prev = null;
			double y = 0, gapBefore = 0;
			foreach (Word w in words)
			{
				bool newLine = prev != null && (Math.Abs(w.BoundingBox.Bottom - prev.BoundingBox.Bottom) > prev.BoundingBox.Height / 2 || w.BoundingBox.Left < prev.BoundingBox.Left);
				if (newLine)
				{
					yield return new Line { Text = sb.ToString(), Y = y, ParaStart = gapBefore > 1.8 * Math.Max(1, prev.BoundingBox.Height) };
					gapBefore = prev.BoundingBox.Bottom - w.BoundingBox.Bottom;
					sb.Clear();
				}
				if (sb.Length > 0) sb.Append(' ');
				sb.Append(w.Text);
				y = w.BoundingBox.Bottom;
				prev = w;
			}
			if (sb.Length > 0) yield return new Line { Text = sb.ToString(), Y = y, ParaStart = gapBefore > 1.8 * Math.Max(1, prev.BoundingBox.Height) };
		}

		static Line LineAt(int p)
		{
			Line at = lines.Count > 0 ? lines[0] : new Line { Text = "" };
			foreach (Line l in lines) { if (l.Start > p) break; at = l; }
			return at;
		}

		static int PageStart(int page) { Line l = lines.FirstOrDefault(x => x.Page == page); return l != null ? l.Start : -1; }

		/// <summary>The first line of the page at or below the height y (0: the page's first line).</summary>
		static Line LineAtY(int page, double y)
		{
			var onPage = lines.Where(l => l.Page == page).ToList();
			if (onPage.Count == 0) return LineAt(0);
			return y > 0 ? onPage.FirstOrDefault(l => l.Y <= y) ?? onPage[0] : onPage[0];
		}

		static IEnumerable<int> WordStarts() { return Regex.Matches(text, @"\S+").Cast<Match>().Select(m => m.Index); }
		static IEnumerable<int> ParaStarts() { return lines.Where(l => l.ParaStart).Select(l => l.Start); }
		static IEnumerable<int> SentenceStarts()
		{
			return ParaStarts().Concat(Regex.Matches(text, @"[.!?]+[)""']*\s+(?=\S)").Cast<Match>().Select(m => m.Index + m.Length)).Distinct().OrderBy(i => i);
		}

		static int Next(IEnumerable<int> starts) { foreach (int s in starts.OrderBy(i => i)) if (s > pos) return s; return -1; }
		static int Prev(IEnumerable<int> starts, bool orHere = false)
		{
			int found = -1;
			foreach (int s in starts.OrderBy(i => i)) { if (s < pos || (orHere && s == pos)) found = s; else break; }
			return found;
		}

		static void Move(int to, string unit, bool edgeMessage = true)
		{
			if (file == null || to < 0 || to > text.Length) { Send(edgeMessage ? (to < 0 && unit != "character" ? "at_end" : "move_failed") : "move_failed"); return; }
			pos = to;
			Show(unit);
		}

		static void MovePage(int page)
		{
			int s = PageStart(page);
			if (file == null || s < 0) { Send(page < 0 ? "at_top" : "at_end"); return; }
			pos = s;
			Send("say_page", page.ToString());
			Show("line");
		}

		static void Goto(int page, double y)
		{
			if (file == null || PageStart(page) < 0) { Send("move_failed"); return; }
			pos = LineAtY(page, y).Start;
			Send("say_page", page.ToString());
			Show("line");
		}

		/// <summary>Sends the cursor's line to the display and the unit at the cursor to speech.</summary>
		static void Show(string unit)
		{
			Line l = LineAt(pos);
			Send("display", l.Text);
			Send("cursor", null, "pos", (pos - l.Start).ToString());
			string u = Unit(unit);
			switch (unit)
			{
				case "character": Send("character", u); break;
				case "word": Send("word", u); break;
				case null: break;
				default: ServiceQueues.Send("<speak><def>" + System.Security.SecurityElement.Escape(u) + "</def></speak>"); break;
			}
		}

		static string Unit(string unit)
		{
			if (pos >= text.Length) return "";
			Line l = LineAt(pos);
			switch (unit)
			{
				case "character": return text[pos] == '\n' ? " " : text[pos].ToString();
				case "word": Match m = Regex.Match(text.Substring(pos), @"^\S+"); return m.Success ? m.Value : "";
				case "sentence": return Upto(Next(SentenceStarts()));
				case "paragraph": return Upto(Next(ParaStarts()));
				default: return l.Text;
			}
		}

		static string Upto(int end) { if (end < 0) end = text.Length; return text.Substring(pos, end - pos).Replace('\n', ' ').Trim(); }

		static string Marked()
		{
			int a = Math.Min(markStart, markEnd), b = Math.Max(markStart, markEnd);
			return text.Substring(a, Math.Min(b + 1, text.Length) - a);
		}

		static void SendBookmarks()
		{
			if (marks.Count == 0) { Send("no_bookmarks"); return; }
			XmlDocument d = new XmlDocument();
			XmlElement root = d.CreateElement("bookmarks");
			var inv = System.Globalization.CultureInfo.InvariantCulture;
			foreach (Mark m in marks)
			{
				XmlElement b = d.CreateElement("bookmark");
				b.SetAttribute("level", m.Level.ToString());
				b.SetAttribute("page", m.Page.ToString());
				b.SetAttribute("x", m.X.ToString(inv));
				b.SetAttribute("y", m.Y.ToString(inv));
				b.AppendChild(d.CreateTextNode(m.Title ?? ""));
				root.AppendChild(b);
			}
			ServiceQueues.Send(root.OuterXml);
		}

		static void Find(string what, bool forward, bool matchCase)
		{
			var cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			int at = -1;
			if (file != null && what.Length > 0)
				at = forward ? (pos + 1 < text.Length ? text.IndexOf(what, pos + 1, cmp) : -1)
				             : (pos > 0 ? text.LastIndexOf(what, pos - 1, cmp) : -1);
			if (at < 0) { Send("not_found"); return; }
			pos = at;
			Send("found");
			Show("line");
		}

		static void Save(string name)
		{
			try
			{
				StringBuilder sb = new StringBuilder();
				for (int i = 0; i < lines.Count; i++)
				{
					if (i > 0 && lines[i].Page != lines[i - 1].Page) sb.Append("\r\n");
					sb.Append(lines[i].Text).Append("\r\n");
				}
				if (file == null) throw new InvalidOperationException("no document");
				File.WriteAllText(name, sb.ToString(), new UTF8Encoding(false));
				Send("save_succeeded");
			}
			catch (Exception) { Send("save_failed"); }
		}
	}
}
