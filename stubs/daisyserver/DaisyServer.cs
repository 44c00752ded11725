// Stand-in for daisyserver.exe, the DAISY talking-book server of the DAISY reader (006_QuaneRexDaisyPlayer,
// Player/Player.vb), which starts it as \pronto\daisy\daisyserver.exe <reader window> "<user folder>\" "<shelf>".
// - Its window (a MessageWindow, reached across processes by the stand-in's own plumbing) is titled after the
//   shelf and published as a file named after that title ('/' as '_') in $CORE_WINDOWS_DIR (default
//   /tmp/coredll-windows), holding "<pid> <hwnd>", so the coredll stand-in's FindWindow("Dialog", shelf) finds it.
// - It takes the reader's UM_* messages and VR_CMD_* commands and answers with PM_BOOKLIST_START/BOOK/END,
//   PM_TTS_MSG (a message key of the reader's DaisyStrings, or plain text such as a title or a number)
//   and PM_PLAYER_PLAYING (PM_SET_AUDIO answers a keyboard on/off command the reader never sends).
//   Answers go out from one thread, in order, never while a message of the reader is being handled, so
//   the reader's SendMessage calls never wait on each other.
// - Books are the DAISY 2.02 books under the shelf: every folder with an ncc.html (read with HtmlAgilityPack;
//   title from dc:title or <title>). The reading position is one of the ncc's headings (h1-h6) or page numbers
//   (span.page-*). There is no audio: playing walks the headings and pages at a pace the speed sets, speaking each.
// - Bookmarks are kept per book in <user folder>DaisyBookmarks\<book folder>.txt, one "number position" a line.
// - It ends on WM_CLOSE, or when the reader's window is gone.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using HtmlAgilityPack;
using Microsoft.WindowsCE.Forms;

namespace DaisyServer
{
	/// <summary>A heading (Level 1-6) or a page number (Level 0) of the ncc.</summary>
	class Item { public int Level; public string Text; }

	class Book { public string Title, Folder; public List<Item> Items = new List<Item>(); }

	/// <summary>Runs every message where it arrives: the server keeps its state under one lock.</summary>
	class InlineContext : SynchronizationContext
	{
		public override void Send(SendOrPostCallback d, object state) { d(state); }
		public override void Post(SendOrPostCallback d, object state) { d(state); }
	}

	class ServerWindow : MessageWindow
	{
		protected override void WndProc(ref Message m) { m.Result = new IntPtr(Program.Handle(m.Msg, m.WParam, m.LParam)); }
	}

	static class Program
	{
		const int WM_CLOSE = 0x10, WM_COPYDATA = 0x4A;
		const int UM_SEND_CMD = 0x8064, UM_SENDME_BOOKS = 0x8067, UM_CLOSE_BOOK = 0x8068, UM_OPEN_BOOK_AT = 0x8069,
			UM_PLAY_TITLE_AT = 0x806A, UM_CARD_CHANGED = 0x806B, UM_SPEED_GET = 0x806C, UM_SPEED_SET = 0x806D, UM_FIND_IN_BOOK = 0x806E;
		const int PM_BOOKLIST_START = 0x80C8, PM_BOOKLIST_BOOK = 0x80C9, PM_BOOKLIST_END = 0x80CA, PM_TTS_MSG = 0x80CB,
			PM_PLAYER_PLAYING = 0x80CD, PM_TTS_STOP = 0x80CE;
		const int CANCEL = 2, CONFIRM = 3, DIGIT_0 = 10, DIGIT_9 = 19, BM_GOTO = 21, BM_INSERT = 22, BM_REMOVE = 24, BM_REMOVE_ALL = 25,
			BM_PREV = 37, BM_NEXT = 38, LIST_BOOK = 60, WHERE_AM_I = 80, INFO = 81, REW_START = 100, REW_STOP = 101, PLAY_STOP = 102,
			PLAY = 103, STOP = 104, FF_START = 105, FF_STOP = 106, STOP_PB_AND_MSG = 107, RESUME_PB_AND_MSG = 108, SPEED_UP = 130,
			SPEED_DOWN = 131, PAGE = 200, BOOK_BEGIN = 201, BOOK_END = 202, ELEMENT_UP = 203, ELEMENT_DOWN = 204, NEXT_ELEMENT = 205,
			PREVIOUS_ELEMENT = 206;
		// UM_SPEED_GET's lParam (the reader's SpeedParam) and the speed range
		const int SPD_MIN = 0, SPD_MAX = 1, SPD_NORM = 2, SPEED_MIN = -5, SPEED_NORMAL = 0, SPEED_MAX = 10;
		const int FAST_STEP_MS = 400;

		static readonly object sync = new object();
		static readonly BlockingCollection<Action> outbox = new BlockingCollection<Action>();
		static readonly ManualResetEvent quit = new ManualResetEvent(false);
		static IntPtr client;
		static ServerWindow window;
		static Timer timer;
		static string userFolder, shelf;
		static List<Book> books = new List<Book>();
		static Book book;
		static Dictionary<int, int> marks = new Dictionary<int, int>();
		static int pos, level = 1, speed = SPEED_NORMAL, pending;
		static string digits = "";
		/// <summary>0 still, 1 playing, 2 fast forward, -2 rewind.</summary>
		static int motion;
		static bool playAfterFast;

		static void Main(string[] args)
		{
			if (args.Length < 3) return;
			client = new IntPtr(long.Parse(args[0]));
			userFolder = Local(args[1]);
			shelf = Local(args[2]);
			SynchronizationContext.SetSynchronizationContext(new InlineContext());
			window = new ServerWindow { Text = args[2] };
			timer = new Timer(_ => { lock (sync) Step(); });
			Scan();
			new Thread(() => { foreach (Action a in outbox.GetConsumingEnumerable()) a(); }) { IsBackground = true, Name = "to reader" }.Start();
			string dir = Environment.GetEnvironmentVariable("CORE_WINDOWS_DIR");
			if (string.IsNullOrEmpty(dir)) dir = "/tmp/coredll-windows";
			Directory.CreateDirectory(dir);
			// The title holds backslashes, which file names here keep but MONO_IOMAP would turn into folders: the
			// file is written under a plain name and renamed by libc.
			string published = dir + "/" + args[2].Replace('/', '_'), written = Path.Combine(dir, "daisyserver." + Process.GetCurrentProcess().Id);
			File.WriteAllText(written, Process.GetCurrentProcess().Id + " " + window.Hwnd.ToInt64() + "\n");
			rename(written, published);
			while (!quit.WaitOne(1000) && ReaderAlive()) { }
			unlink(published);
			window.Dispose();
			Environment.Exit(0);
		}

		[DllImport("libc")] static extern int rename(string from, string to);
		[DllImport("libc")] static extern int unlink(string path);

		/// <summary>"\Storage Card\Daisy" -> "/Storage Card/Daisy" (the device's root is this machine's root).</summary>
		static string Local(string devicePath) { return Path.DirectorySeparatorChar == '/' ? devicePath.Replace('\\', '/') : devicePath; }

		/// <summary>The reader's window is claimed by a running process (the MessageWindow stand-in's claim file).</summary>
		static bool ReaderAlive()
		{
			try
			{
				string claim = File.ReadAllText(Path.Combine(Path.GetTempPath(), "pronto-hwnd", client.ToInt64().ToString()));
				return Directory.Exists("/proc/" + int.Parse(claim.Split(' ')[0]));
			}
			catch (Exception) { return false; }
		}

		// ---------- to the reader ----------
		static void Post(int msg, int lParam = 0)
		{
			outbox.Add(() => { Message m = Message.Create(client, msg, window.Hwnd, new IntPtr(lParam)); MessageWindow.PostMessage(ref m); });
		}

		static void CopyData(int kind, byte[] data)
		{
			outbox.Add(() =>
			{
				IntPtr block = Marshal.AllocHGlobal(Math.Max(data.Length, 1)), cds = Marshal.AllocHGlobal(8 + IntPtr.Size);
				Marshal.Copy(data, 0, block, data.Length);
				Marshal.WriteInt32(cds, 0, kind);
				Marshal.WriteInt32(cds, 4, data.Length);
				Marshal.WriteIntPtr(cds, 8, block);
				Message m = Message.Create(client, WM_COPYDATA, window.Hwnd, cds);
				MessageWindow.SendMessage(ref m);
				Marshal.FreeHGlobal(cds);
				Marshal.FreeHGlobal(block);
			});
		}

		/// <summary>Each text is one PM_TTS_MSG: a message key the reader translates, or text it speaks as it is.</summary>
		static void Say(params object[] texts)
		{
			foreach (object t in texts) CopyData(PM_TTS_MSG, Encoding.Unicode.GetBytes(t + "\0"));
		}

		static void SayItem(int i)
		{
			Item it = book.Items[i];
			if (it.Level > 0) Say(it.Text); else Say("msg_page", it.Text);
		}

		// ---------- from the reader ----------
		public static long Handle(int msg, IntPtr wParam, IntPtr lParam)
		{
			lock (sync)
			{
				int l = (int)lParam.ToInt64();
				switch (msg)
				{
					case WM_CLOSE: Halt(false); quit.Set(); break;
					case UM_SEND_CMD: Command(wParam.ToInt32()); break;
					case UM_SENDME_BOOKS: SendBooks(); break;
					case UM_CLOSE_BOOK:
						if (book == null) { Say("msg_no_book"); break; }
						Halt(false);
						book = null;
						Say("msg_close_book");
						break;
					case UM_OPEN_BOOK_AT: Open(l); break;
					case UM_PLAY_TITLE_AT: if (l >= 0 && l < books.Count) Say(books[l].Title); break;
					case UM_CARD_CHANGED:
						if (l != 0) { Say("msg_media_inserted"); break; }
						Halt(false);
						book = null;
						books.Clear();
						Say("msg_media_removed");
						break;
					case UM_SPEED_GET: return l == SPD_MIN ? SPEED_MIN : l == SPD_MAX ? SPEED_MAX : l == SPD_NORM ? SPEED_NORMAL : speed;
					case UM_SPEED_SET: SetSpeed(l); break;
					case WM_COPYDATA:
						// FindData: nDirection (0 back, 1 forward), bTitlesOnly, szText (1024 bytes, ANSI)
						if (lParam == IntPtr.Zero || Marshal.ReadInt32(lParam, 0) != UM_FIND_IN_BOOK) break;
						IntPtr fd = Marshal.ReadIntPtr(lParam, 8);
						return Find(Marshal.ReadInt32(fd, 0) != 0, Marshal.ReadInt32(fd, 4) != 0, Marshal.PtrToStringAnsi(fd + 8)) ? 1 : 0;
				}
				return 0;
			}
		}

		static void Command(int cmd)
		{
			if (cmd >= DIGIT_0 && cmd <= DIGIT_9)
			{
				if (pending != 0) digits += (char)('0' + cmd - DIGIT_0);
				return;
			}
			if (pending != 0)
			{
				int what = pending;
				string number = digits;
				pending = 0;
				digits = "";
				if (cmd == CONFIRM || cmd == PLAY || (what == BM_REMOVE_ALL && cmd == PLAY_STOP))
				{
					Complete(what, number);
					if (cmd == PLAY) Play();
					return;
				}
				if (cmd == CANCEL || what == BM_REMOVE_ALL) Say("msg_canceled");
			}
			if (cmd == CANCEL || cmd == CONFIRM) return;
			if (cmd == LIST_BOOK)
			{
				Scan();
				if (books.Count == 0) Say("msg_no_book_on_media");
				else Say(books.Count, books.Count == 1 ? "msg_book_on_media" : "msg_books_on_media");
				return;
			}
			if (cmd == SPEED_UP || cmd == SPEED_DOWN) { SetSpeed(speed + (cmd == SPEED_UP ? 1 : -1)); return; }
			if (book == null)
			{
				if (cmd != STOP && cmd != STOP_PB_AND_MSG && cmd != FF_STOP && cmd != REW_STOP) Say("msg_no_book");
				return;
			}
			switch (cmd)
			{
				case PLAY_STOP: if (motion == 1) Halt(true); else Play(); break;
				case PLAY:
				case RESUME_PB_AND_MSG: if (motion != 1) Play(); break;
				case STOP: Halt(true); break;
				case STOP_PB_AND_MSG: if (motion != 0) { Halt(false); Post(PM_TTS_STOP); } break;
				case FF_START: Fast(2); break;
				case REW_START: Fast(-2); break;
				case FF_STOP:
				case REW_STOP: EndFast(); break;
				case NEXT_ELEMENT: Move(1); break;
				case PREVIOUS_ELEMENT: Move(-1); break;
				case ELEMENT_UP: ChangeLevel(-1); break;
				case ELEMENT_DOWN: ChangeLevel(1); break;
				case BOOK_BEGIN: pos = 0; Say("msg_book_begin"); Restart(); break;
				case BOOK_END: pos = book.Items.Count - 1; Say("msg_end_of_book"); Restart(); break;
				case PAGE: pending = cmd; Say("msg_goto_page"); break;
				case BM_GOTO: pending = cmd; Say("msg_goto_bookmark"); break;
				case BM_INSERT: pending = cmd; Say("msg_insert_bookmark"); break;
				case BM_REMOVE: pending = cmd; Say("msg_remove_bookmark"); break;
				case BM_REMOVE_ALL: pending = cmd; Say("msg_delete_all_bookmarks_confirm"); break;
				case BM_NEXT:
				case BM_PREV: NextMark(cmd == BM_NEXT); break;
				case WHERE_AM_I: WhereAmI(); break;
				case INFO:
					int headings = book.Items.Count(i => i.Level > 0), pages = book.Items.Count - headings;
					Say("msg_daisy2_book", book.Title, headings, "msg_headings", pages, "msg_pages", marks.Count, marks.Count == 1 ? "msg_bookmark_in_book" : "msg_bookmarks_in_book");
					break;
			}
		}

		/// <summary>The end of a command that waited for a number (go to page, bookmarks).</summary>
		static void Complete(int what, string number)
		{
			int n;
			bool given = int.TryParse(number, out n);
			if (what == BM_REMOVE_ALL)
			{
				marks.Clear();
				SaveMarks();
				Say("msg_all_bookmarks_removed");
				return;
			}
			if (what == PAGE && !book.Items.Any(i => i.Level == 0)) { Say("msg_no_page_in_book"); return; }
			if (what == BM_INSERT)
			{
				if (!given) for (n = 1; marks.ContainsKey(n); n++) { }
				marks[n] = pos;
				SaveMarks();
				Say("msg_bookmark", n, "msg_inserted");
				return;
			}
			if (!given) { Say("msg_invalid_entry"); return; }
			int at;
			if (what == PAGE)
			{
				at = book.Items.FindIndex(i => i.Level == 0 && string.Equals(i.Text, number, StringComparison.OrdinalIgnoreCase));
				if (at < 0) { Say("msg_page", number, "msg_does_not_exist"); return; }
				pos = at;
				SayItem(pos);
				Restart();
			}
			else if (!marks.TryGetValue(n, out at)) Say("msg_bookmark", n, "msg_does_not_exist");
			else if (what == BM_REMOVE)
			{
				marks.Remove(n);
				SaveMarks();
				Say("msg_bookmark", n, "msg_removed");
			}
			else
			{
				pos = Math.Min(at, book.Items.Count - 1);
				Say("msg_bookmark", n);
				SayItem(pos);
				Restart();
			}
		}

		// ---------- books ----------
		static void Scan()
		{
			books = new List<Book>();
			if (!Directory.Exists(shelf)) return;
			IEnumerable<string> nccs = Directory.EnumerateFiles(shelf, "*", SearchOption.AllDirectories)
				.Where(f => string.Equals(Path.GetFileName(f), "ncc.html", StringComparison.OrdinalIgnoreCase))
				.OrderBy(f => f, StringComparer.Ordinal);
			foreach (string ncc in nccs)
			{
				try { books.Add(Read(ncc)); }
				catch (Exception e) { Console.Error.WriteLine(ncc + ": " + e.Message); }
			}
		}

		static string Clean(string html) { return Regex.Replace(HtmlEntity.DeEntitize(html ?? ""), @"\s+", " ").Trim(); }

		static Book Read(string ncc)
		{
			var doc = new HtmlDocument();
			doc.Load(ncc, Encoding.UTF8);
			var b = new Book { Folder = Path.GetDirectoryName(ncc) };
			HtmlNode meta = doc.DocumentNode.Descendants("meta").FirstOrDefault(m => string.Equals(m.GetAttributeValue("name", ""), "dc:title", StringComparison.OrdinalIgnoreCase));
			HtmlNode title = doc.DocumentNode.Descendants("title").FirstOrDefault();
			b.Title = Clean(meta != null ? meta.GetAttributeValue("content", "") : title != null ? title.InnerText : "");
			foreach (HtmlNode e in doc.DocumentNode.Descendants())
			{
				if (Regex.IsMatch(e.Name, "^h[1-6]$")) b.Items.Add(new Item { Level = e.Name[1] - '0', Text = Clean(e.InnerText) });
				else if (e.Name == "span" && e.GetClasses().Any(c => c.StartsWith("page-"))) b.Items.Add(new Item { Level = 0, Text = Clean(e.InnerText) });
			}
			if (b.Title.Length == 0) b.Title = b.Items.Where(i => i.Level > 0).Select(i => i.Text).FirstOrDefault() ?? Path.GetFileName(b.Folder);
			if (b.Items.Count == 0) b.Items.Add(new Item { Level = 1, Text = b.Title });
			return b;
		}

		/// <summary>PM_BOOKLIST_BOOK carries the reader's Book record: an Int32 id and 256 UTF-16 characters of title.</summary>
		static void SendBooks()
		{
			Post(PM_BOOKLIST_START);
			for (int i = 0; i < books.Count; i++)
			{
				byte[] rec = new byte[4 + 512];
				BitConverter.GetBytes(i).CopyTo(rec, 0);
				string t = books[i].Title.Length > 255 ? books[i].Title.Substring(0, 255) : books[i].Title;
				Encoding.Unicode.GetBytes(t).CopyTo(rec, 4);
				CopyData(PM_BOOKLIST_BOOK, rec);
			}
			Post(PM_BOOKLIST_END);
		}

		static void Open(int id)
		{
			if (id < 0 || id >= books.Count) { Say("msg_book_doesnt_exist"); return; }
			Halt(false);
			Say("msg_loading_book");
			book = books[id];
			pos = 0;
			level = 1;
			pending = 0;
			LoadMarks();
			Say(book.Title);
		}

		// ---------- bookmarks ----------
		static string MarksFile() { return Path.Combine(userFolder, "DaisyBookmarks", Path.GetFileName(book.Folder) + ".txt"); }

		static void LoadMarks()
		{
			marks = new Dictionary<int, int>();
			if (!File.Exists(MarksFile())) return;
			foreach (string line in File.ReadAllLines(MarksFile()))
			{
				string[] f = line.Split(' ');
				int n, at;
				if (f.Length == 2 && int.TryParse(f[0], out n) && int.TryParse(f[1], out at)) marks[n] = at;
			}
		}

		static void SaveMarks()
		{
			Directory.CreateDirectory(Path.GetDirectoryName(MarksFile()));
			File.WriteAllLines(MarksFile(), marks.OrderBy(m => m.Key).Select(m => m.Key + " " + m.Value));
		}

		static void NextMark(bool forward)
		{
			if (marks.Count == 0) { Say(0, "msg_bookmarks_in_book"); return; }
			var order = marks.OrderBy(m => m.Value).ThenBy(m => m.Key);
			var next = forward ? order.Where(m => m.Value > pos).Select(m => (KeyValuePair<int, int>?)m).FirstOrDefault()
				: order.Where(m => m.Value < pos).Select(m => (KeyValuePair<int, int>?)m).LastOrDefault();
			if (next == null) { Say("msg_not_found"); return; }
			pos = Math.Min(next.Value.Value, book.Items.Count - 1);
			Say("msg_bookmark", next.Value.Key);
			SayItem(pos);
			Restart();
		}

		// ---------- moving ----------
		/// <summary>The navigation levels of the book: its heading depths, then pages where it has any (0).</summary>
		static List<int> Levels()
		{
			var levels = Enumerable.Range(1, Math.Max(1, book.Items.Max(i => i.Level))).ToList();
			if (book.Items.Any(i => i.Level == 0)) levels.Add(0);
			return levels;
		}

		static void ChangeLevel(int step)
		{
			List<int> levels = Levels();
			int at = Math.Max(0, levels.IndexOf(level));
			level = levels[(at + step + levels.Count) % levels.Count];
			if (level == 0) Say("msg_page"); else Say("msg_level", level);
		}

		/// <summary>To the next or previous heading of the current level or above, or page at page level.</summary>
		static void Move(int step)
		{
			Func<Item, bool> fits = i => level == 0 ? i.Level == 0 : i.Level >= 1 && i.Level <= level;
			int at = pos + step;
			while (at >= 0 && at < book.Items.Count && !fits(book.Items[at])) at += step;
			if (at < 0) { Say("msg_book_begin"); return; }
			if (at >= book.Items.Count) { Say("msg_end_of_book"); return; }
			pos = at;
			SayItem(pos);
			Restart();
		}

		static void WhereAmI()
		{
			int heading = book.Items.FindLastIndex(pos, i => i.Level > 0), page = book.Items.FindLastIndex(pos, i => i.Level == 0);
			if (heading >= 0) Say(book.Items[heading].Text);
			if (page >= 0) Say("msg_page", book.Items[page].Text);
		}

		static bool Find(bool forward, bool titlesOnly, string text)
		{
			if (book == null) { Say("msg_no_book"); return false; }
			int step = forward ? 1 : -1;
			for (int at = pos + step; at >= 0 && at < book.Items.Count; at += step)
			{
				Item it = book.Items[at];
				if ((it.Level > 0 || !titlesOnly) && it.Text.IndexOf(text.Trim(), StringComparison.OrdinalIgnoreCase) >= 0)
				{
					pos = at;
					Say("msg_found");
					SayItem(pos);
					Restart();
					return true;
				}
			}
			Say("msg_not_found");
			return false;
		}

		static void SetSpeed(int value)
		{
			speed = Math.Max(SPEED_MIN, Math.Min(SPEED_MAX, value));
			if (speed == SPEED_NORMAL) Say("msg_normal_speed"); else Say("msg_speed", speed);
			Restart();
		}

		// ---------- playing ----------
		/// <summary>Time per heading or page while playing: 1.5 s at normal speed, halved every 5 steps faster.</summary>
		static int Pace() { return (int)(1500 * Math.Pow(2, -speed / 5.0)); }

		static void Restart() { if (motion == 1) timer.Change(Pace(), Pace()); }

		static void Play()
		{
			if (motion == 0) Post(PM_PLAYER_PLAYING, 1);
			motion = 1;
			Say("msg_play");
			SayItem(pos);
			Restart();
		}

		static void Halt(bool say)
		{
			if (motion != 0) Post(PM_PLAYER_PLAYING, 0);
			motion = 0;
			timer.Change(Timeout.Infinite, Timeout.Infinite);
			if (say) Say("msg_stop");
		}

		static void Fast(int direction)
		{
			if (motion == 0) Post(PM_PLAYER_PLAYING, 1);
			if (motion == 1 || motion == 0) playAfterFast = motion == 1;
			motion = direction;
			timer.Change(FAST_STEP_MS, FAST_STEP_MS);
		}

		static void EndFast()
		{
			if (motion != 2 && motion != -2) return;
			if (playAfterFast) { motion = 1; SayItem(pos); Restart(); }
			else { Halt(false); SayItem(pos); }
		}

		static void Step()
		{
			if (book == null || motion == 0) return;
			int next = pos + (motion < 0 ? -1 : 1);
			if (next < 0 || next >= book.Items.Count)
			{
				Halt(false);
				Say(next < 0 ? "msg_book_begin" : "msg_end_of_book");
				return;
			}
			pos = next;
			if (motion == 1) SayItem(pos);
		}
	}
}
