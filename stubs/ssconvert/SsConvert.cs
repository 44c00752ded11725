// Stand-in for ssconvert.exe, the spreadsheet service of 023_QuaneRexSSViewer (SSViewer.cs). Started as
// ssconvert.exe <ss mode="viewer" />, it shows itself as the window "SS Viewer Service" and speaks the
// viewer's XML messages over the queues SS_VIEWER_RX_Q / SS_VIEWER_TX_Q (ServiceQueues.cs): open (with
// password), get_cells (cell values with row/column titles), get_note, find, save as text, exit.
// Reading .xls/.xlsx/.xlsm is ExcelDataReader's; cell comments are read from the .xlsx parts, or from an
// .xls's note records (XlsNotes.cs).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml;
using ExcelDataReader;

namespace SsConvert
{
	class Sheet
	{
		public string Name;
		public List<object[]> Rows = new List<object[]>();
		public Dictionary<string, string> Notes = new Dictionary<string, string>();
		public int RMic, RMac, CMic, CMac;
	}

	static class Program
	{
		static List<Sheet> sheets = new List<Sheet>();
		static bool checkNotes;
		static Dictionary<string, string> culture = new Dictionary<string, string>();

		static void Main(string[] args)
		{
			ServiceQueues.Run("SS Viewer Service", "SS_VIEWER_RX_Q", "SS_VIEWER_TX_Q", Handle);
		}

		static bool Handle(string msg)
		{
			XmlDocument d = new XmlDocument();
			d.PreserveWhitespace = true;
			d.LoadXml(msg);
			XmlElement e = d.DocumentElement;
			switch (e.Name)
			{
				case "culture_info":
					foreach (XmlNode n in e.ChildNodes) culture[n.Name] = n.InnerText;
					break;
				case "check_for_notes": checkNotes = e.InnerText.Equals("true", StringComparison.OrdinalIgnoreCase); break;
				case "open": Open(ServiceQueues.LocalPath(e.InnerText), e.GetAttribute("password")); break;
				case "get_cells": GetCells(e); break;
				case "get_note":
					ServiceQueues.Send(El(d, "note", Note(Int(e, "s"), Int(e, "r"), Int(e, "c"))).OuterXml);
					break;
				case "find": Find(e); break;
				case "find_cancel": break;
				case "save": Save(ServiceQueues.LocalPath(e.InnerText), e.GetAttribute("cell_sep")); break;
				case "exit": return false;
			}
			return true;
		}

		static int Int(XmlElement e, string a) { int i; return int.TryParse(e.GetAttribute(a), out i) ? i : -1; }

		static XmlElement El(XmlDocument d, string name, string text)
		{
			XmlElement e = d.CreateElement(name);
			if (!string.IsNullOrEmpty(text)) e.AppendChild(d.CreateTextNode(text));
			return e;
		}

		static void Open(string file, string password)
		{
			sheets.Clear();
			string result = "Ok";
			try
			{
				var config = new ExcelReaderConfiguration();
				if (!string.IsNullOrEmpty(password)) config.Password = password;
				using (var stream = File.Open(file, FileMode.Open, FileAccess.Read, FileShare.Read))
				using (var reader = ExcelReaderFactory.CreateReader(stream, config))
				{
					do
					{
						Sheet s = new Sheet { Name = reader.Name };
						while (reader.Read())
						{
							object[] row = new object[reader.FieldCount];
							for (int c = 0; c < row.Length; c++) row[c] = reader.GetValue(c);
							s.Rows.Add(row);
						}
						sheets.Add(s);
					} while (reader.NextResult());
				}
				ReadNotes(file);
			}
			catch (ExcelDataReader.Exceptions.InvalidPasswordException) { result = string.IsNullOrEmpty(password) ? "NeedPassword" : "BadPassword"; }
			catch (OutOfMemoryException) { result = "OutOfMemory"; }
			catch (Exception ex) { Console.Error.WriteLine(ex); result = "LoadError"; }
			if (result != "Ok") sheets.Clear();

			XmlDocument d = new XmlDocument();
			XmlElement r = d.CreateElement("open_result");
			r.SetAttribute("sheets", sheets.Count.ToString());
			r.SetAttribute("result", result);
			for (int i = 0; i < sheets.Count; i++)
			{
				Sheet s = sheets[i];
				Bounds(s);
				XmlElement x = El(d, "sheet", s.Name);
				x.SetAttribute("idx", i.ToString());
				x.SetAttribute("r_mic", s.RMic.ToString());
				x.SetAttribute("r_mac", s.RMac.ToString());
				x.SetAttribute("c_mic", s.CMic.ToString());
				x.SetAttribute("c_mac", s.CMac.ToString());
				r.AppendChild(x);
			}
			ServiceQueues.Send(r.OuterXml);
		}

		/// <summary>The used range: first row/column holding a value, and one past the last.</summary>
		static void Bounds(Sheet s)
		{
			s.RMic = s.CMic = int.MaxValue; s.RMac = s.CMac = 0;
			for (int r = 0; r < s.Rows.Count; r++)
				for (int c = 0; c < s.Rows[r].Length; c++)
					if (Text(s.Rows[r][c]) != "")
					{
						s.RMic = Math.Min(s.RMic, r); s.RMac = Math.Max(s.RMac, r + 1);
						s.CMic = Math.Min(s.CMic, c); s.CMac = Math.Max(s.CMac, c + 1);
					}
			if (s.RMac == 0) s.RMic = s.CMic = 0;
		}

		/// <summary>Comments of an .xlsx: workbook sheet order -> sheet part -> its comments part; of an .xls: XlsNotes.</summary>
		static void ReadNotes(string file)
		{
			try
			{
				using (ZipArchive zip = ZipFile.OpenRead(file))
				{
					var wb = Load(zip, "xl/workbook.xml");
					var wbRels = Rels(zip, "xl/_rels/workbook.xml.rels", "xl/");
					int i = 0;
					foreach (XmlElement sh in wb.GetElementsByTagName("sheet"))
					{
						string part;
						string id = sh.GetAttribute("id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships");
						if (i >= sheets.Count || !wbRels.TryGetValue(id, out part)) { i++; continue; }
						string dir = part.Substring(0, part.LastIndexOf('/') + 1);
						string rels = dir + "_rels/" + part.Substring(dir.Length) + ".rels";
						foreach (var kv in Rels(zip, rels, dir))
						{
							if (!kv.Value.Contains("comments")) continue;
							var comments = Load(zip, kv.Value);
							if (comments == null) continue;
							foreach (XmlElement c in comments.GetElementsByTagName("comment"))
								sheets[i].Notes[c.GetAttribute("ref")] = c.InnerText;
						}
						i++;
					}
				}
			}
			catch (InvalidDataException)	// not a zip package: an .xls keeps its comments in note records
			{
				var xls = XlsNotes.Read(file);
				for (int i = 0; i < xls.Count && i < sheets.Count; i++)
					foreach (var kv in xls[i]) sheets[i].Notes[kv.Key] = kv.Value;
			}
		}

		static XmlDocument Load(ZipArchive zip, string name)
		{
			ZipArchiveEntry entry = zip.GetEntry(name);
			if (entry == null) return null;
			XmlDocument d = new XmlDocument();
			using (Stream s = entry.Open()) d.Load(s);
			return d;
		}

		static Dictionary<string, string> Rels(ZipArchive zip, string name, string dir)
		{
			var map = new Dictionary<string, string>();
			XmlDocument d = Load(zip, name);
			if (d != null)
				foreach (XmlElement r in d.GetElementsByTagName("Relationship"))
				{
					string target = r.GetAttribute("Target");
					target = target.StartsWith("/") ? target.Substring(1) : Normalize(dir + target);
					map[r.GetAttribute("Id")] = target;
				}
			return map;
		}

		static string Normalize(string path)
		{
			var parts = new List<string>();
			foreach (string p in path.Split('/'))
				if (p == "..") { if (parts.Count > 0) parts.RemoveAt(parts.Count - 1); }
				else if (p != "." && p != "") parts.Add(p);
			return string.Join("/", parts);
		}

		static object Value(int s, int r, int c)
		{
			if (s < 0 || s >= sheets.Count || r < 0 || c < 0) return null;
			var rows = sheets[s].Rows;
			return r < rows.Count && c < rows[r].Length ? rows[r][c] : null;
		}

		static string Note(int s, int r, int c)
		{
			string n;
			return s >= 0 && s < sheets.Count && sheets[s].Notes.TryGetValue(CellRef(r, c), out n) ? n : "";
		}

		static string CellRef(int r, int c)
		{
			string letters = "";
			for (c++; c > 0; c = (c - 1) / 26) letters = (char)('A' + (c - 1) % 26) + letters;
			return letters + (r + 1);
		}

		static string Culture(string key, string fallback)
		{
			string v;
			return culture.TryGetValue(key, out v) && v.Length > 0 ? v : fallback;
		}

		/// <summary>0 string, 1 number, 2 boolean, 3 error (SSViewer's DataType).</summary>
		static int Type(object v)
		{
			if (v is bool) return 2;
			if (v is double || v is int || v is DateTime) return 1;
			if (v is string && ((string)v).StartsWith("#") && ((string)v).Length > 1 && ErrorKey((string)v) != null) return 3;
			return 0;
		}

		static string ErrorKey(string v)
		{
			switch (v)
			{
				case "#NULL!": return "err_null";
				case "#DIV/0!": return "err_divby0";
				case "#VALUE!": return "err_value";
				case "#REF!": return "err_ref";
				case "#NAME?": return "err_name";
				case "#NUM!": return "err_num";
				case "#N/A": return "err_na";
			}
			return null;
		}

		/// <summary>A cell's text with the viewer's words for booleans and errors and its date format.</summary>
		static string Text(object v)
		{
			if (v == null || v is DBNull) return "";
			if (v is bool) return (bool)v ? Culture("bool_true", "TRUE") : Culture("bool_false", "FALSE");
			if (v is DateTime)
			{
				string fmt = Culture("fmt_date", "yyyy-MM-dd").Replace("\"", "").Replace("mm", "MM");
				try { return ((DateTime)v).ToString(fmt, CultureInfo.InvariantCulture); } catch (FormatException) { return ((DateTime)v).ToShortDateString(); }
			}
			if (v is double) return ((double)v).ToString(CultureInfo.InvariantCulture);
			string s = Convert.ToString(v, CultureInfo.InvariantCulture);
			string key = ErrorKey(s);
			return key != null ? Culture(key, s) : s;
		}

		static XmlElement Cell(XmlDocument d, int s, int r, int c, int rt, int ct)
		{
			object v = Value(s, r, c);
			XmlElement cell = d.CreateElement("cell");
			cell.AppendChild(El(d, "val", Text(v)));
			cell.AppendChild(El(d, "type", Type(v).ToString()));
			cell.AppendChild(El(d, "r", r.ToString()));
			cell.AppendChild(El(d, "c", c.ToString()));
			// rt: the column holding the row titles; ct: the row holding the column titles.
			if (rt >= 0 && rt != c) cell.AppendChild(El(d, "rt", Text(Value(s, r, rt))));
			if (ct >= 0 && ct != r) cell.AppendChild(El(d, "ct", Text(Value(s, ct, c))));
			if (checkNotes && Note(s, r, c).Length > 0) cell.AppendChild(El(d, "note", "true"));
			return cell;
		}

		static void GetCells(XmlElement e)
		{
			int s = Int(e, "s"), r = Int(e, "r"), c = Int(e, "c"), r2 = Int(e, "r2"), c2 = Int(e, "c2");
			int rt = Int(e, "rt"), ct = Int(e, "ct");
			XmlDocument d = new XmlDocument();
			if (r == r2 && c == c2)
			{
				ServiceQueues.Send(Cell(d, s, r, c, rt, ct).OuterXml);
				return;
			}
			XmlElement cells = d.CreateElement("cells");
			for (int row = Math.Min(r, r2); row <= Math.Max(r, r2); row++)
				for (int col = Math.Min(c, c2); col <= Math.Max(c, c2); col++)
					cells.AppendChild(Cell(d, s, row, col, rt, ct));
			ServiceQueues.Send(cells.OuterXml);
		}

		/// <summary>Searches from the cell after (or before) the current one, by rows or columns, in the sheet or the whole workbook.</summary>
		static void Find(XmlElement e)
		{
			string what = e.InnerText;
			bool forward = e.GetAttribute("search_forward") != "false", matchCase = e.GetAttribute("match_case") == "true";
			bool withinSheet = e.GetAttribute("within_sheet") == "true", byRows = e.GetAttribute("by_rows") != "false";
			int s0 = Math.Max(0, Int(e, "s")), r0 = Int(e, "r"), c0 = Int(e, "c");
			var cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			var order = new List<int[]>();
			for (int s = 0; s < sheets.Count; s++)
			{
				if (withinSheet && s != s0) continue;
				Sheet sh = sheets[s];
				for (int a = 0; a < (byRows ? sh.RMac : sh.CMac); a++)
					for (int b = 0; b < (byRows ? sh.CMac : sh.RMac); b++)
						order.Add(byRows ? new[] { s, a, b } : new[] { s, b, a });
			}
			int start = order.FindIndex(p => p[0] == s0 && p[1] == r0 && p[2] == c0);
			int n = order.Count;
			for (int k = 1; k <= n && what.Length > 0; k++)
			{
				int i = start < 0 ? (forward ? k - 1 : n - k) : ((start + (forward ? k : -k)) % n + n) % n;
				int[] p = order[i];
				if (Text(Value(p[0], p[1], p[2])).IndexOf(what, cmp) >= 0)
				{
					ServiceQueues.Send(string.Format("<found s=\"{0}\" r=\"{1}\" c=\"{2}\" />", p[0], p[1], p[2]));
					return;
				}
			}
			ServiceQueues.Send("<not_found />");
		}

		static void Save(string file, string sep)
		{
			try
			{
				if (sheets.Count == 0) throw new InvalidOperationException("no workbook");
				StringBuilder sb = new StringBuilder();
				for (int s = 0; s < sheets.Count; s++)
				{
					if (s > 0) sb.Append("\r\n");
					Sheet sh = sheets[s];
					for (int r = sh.RMic; r < sh.RMac; r++)
					{
						for (int c = sh.CMic; c < sh.CMac; c++)
						{
							if (c > sh.CMic) sb.Append(sep);
							sb.Append(Text(Value(s, r, c)));
						}
						sb.Append("\r\n");
					}
				}
				File.WriteAllText(file, sb.ToString(), new UTF8Encoding(false));
				ServiceQueues.Send("<save_succeeded />");
			}
			catch (Exception) { ServiceQueues.Send("<save_failed />"); }
		}
	}
}
