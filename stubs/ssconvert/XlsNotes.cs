// Part of the ssconvert.exe stand-in: the cell comments (notes) of a binary .xls workbook, which
// ExcelDataReader does not expose. The workbook stream is taken from the compound file, and each
// worksheet's NOTE records are joined to the text of their comment objects (OBJ of type note, TXO and
// its CONTINUE records) as BIFF8 stores them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SsConvert
{
	static class XlsNotes
	{
		/// <summary>One map per worksheet, in workbook order: cell reference ("B2") -> comment text. Empty for a
		/// file that is no compound file, holds no workbook stream or is encrypted.</summary>
		public static List<Dictionary<string, string>> Read(string file)
		{
			var result = new List<Dictionary<string, string>>();
			byte[] wb = WorkbookStream(File.ReadAllBytes(file));
			if (wb == null) return result;
			var sheetStarts = new List<int>();
			for (int p = 0; p + 4 <= wb.Length; )
			{
				int type = U16(wb, p), len = U16(wb, p + 2);
				if (type == 0x002F) return result;	// FILEPASS: the records are encrypted
				if (type == 0x0085 && wb[p + 9] == 0) sheetStarts.Add(I32(wb, p + 4));	// BOUNDSHEET of a worksheet
				p += 4 + len;
				if (type == 0x000A) break;	// EOF of the globals
			}
			foreach (int start in sheetStarts) result.Add(SheetNotes(wb, start));
			return result;
		}

		static Dictionary<string, string> SheetNotes(byte[] wb, int p)
		{
			var notes = new Dictionary<string, string>();
			var texts = new Dictionary<int, string>();
			int noteObj = -1, textObj = -1, chars = 0;
			StringBuilder text = null;
			while (p >= 0 && p + 4 <= wb.Length)
			{
				int type = U16(wb, p), len = U16(wb, p + 2), d = p + 4;
				p = d + len;
				if (type == 0x000A) break;	// EOF
				if (type == 0x005D && len >= 8 && U16(wb, d) == 0x15)	// OBJ, first sub-record ftCmo: ot, id
					noteObj = U16(wb, d + 4) == 0x19 ? U16(wb, d + 6) : -1;
				else if (type == 0x01B6 && len >= 12 && noteObj >= 0)	// TXO: the text follows in CONTINUE records
				{
					textObj = noteObj; chars = U16(wb, d + 10); text = new StringBuilder();
					if (chars == 0) texts[textObj] = "";
				}
				else if (type == 0x003C && text != null && text.Length < chars && len > 0)
				{
					bool wide = (wb[d] & 1) != 0;
					int n = Math.Min(chars - text.Length, (len - 1) / (wide ? 2 : 1));
					text.Append(wide ? Encoding.Unicode.GetString(wb, d + 1, n * 2) : Encoding.GetEncoding(1252).GetString(wb, d + 1, n));
					if (text.Length >= chars) { texts[textObj] = text.ToString(); text = null; }
				}
				else if (type == 0x001C && len >= 8)	// NOTE: row, column, flags, object id
				{
					string t;
					if (texts.TryGetValue(U16(wb, d + 6), out t)) notes[ColName(U16(wb, d + 2)) + (U16(wb, d) + 1)] = t;
				}
			}
			return notes;
		}

		static string ColName(int c)
		{
			string s = "";
			for (c++; c > 0; c = (c - 1) / 26) s = (char)('A' + (c - 1) % 26) + s;
			return s;
		}

		/// <summary>The stream "Workbook" (or "Book") of a compound file, or null.</summary>
		static byte[] WorkbookStream(byte[] f)
		{
			if (f.Length < 512 || I32(f, 0) != unchecked((int)0xE011CFD0)) return null;
			int ss = 1 << U16(f, 0x1E), ms = 1 << U16(f, 0x20), cutoff = I32(f, 0x38);
			var fatSectors = new List<int>();
			for (int i = 0; i < 109; i++) fatSectors.Add(I32(f, 0x4C + 4 * i));
			for (int s = I32(f, 0x44), n = I32(f, 0x48); n > 0 && s >= 0; n--)
			{
				for (int i = 0; i < ss / 4 - 1; i++) fatSectors.Add(I32(f, (s + 1) * ss + 4 * i));
				s = I32(f, (s + 1) * ss + ss - 4);
			}
			var fat = new List<int>();
			foreach (int s in fatSectors.GetRange(0, Math.Min(fatSectors.Count, I32(f, 0x2C))))
				for (int i = 0; i < ss / 4; i++) fat.Add(I32(f, (s + 1) * ss + 4 * i));
			byte[] dir = Chain(f, fat, I32(f, 0x30), ss, int.MaxValue);
			byte[] mini = null, miniFat = null;
			for (int e = 0; e + 128 <= dir.Length; e += 128)
			{
				int nameLen = U16(dir, e + 0x40), kind = dir[e + 0x42], start = I32(dir, e + 0x74), size = I32(dir, e + 0x78);
				string name = nameLen >= 2 ? Encoding.Unicode.GetString(dir, e, nameLen - 2) : "";
				if (kind == 5) { mini = Chain(f, fat, start, ss, size); miniFat = Chain(f, fat, I32(f, 0x3C), ss, int.MaxValue); }
				if (kind != 2 || (name != "Workbook" && name != "Book")) continue;
				if (size >= cutoff) return Chain(f, fat, start, ss, size);
				var mfat = new List<int>();
				for (int i = 0; miniFat != null && i + 4 <= miniFat.Length; i += 4) mfat.Add(I32(miniFat, i));
				return mini == null ? null : Chain(mini, mfat, start, ms, size, false);
			}
			return null;
		}

		/// <summary>Follows a sector chain; sector n is at (n + 1) * size in the file, or n * size in the mini stream.</summary>
		static byte[] Chain(byte[] f, List<int> fat, int s, int size, int length, bool header = true)
		{
			var o = new MemoryStream();
			for (int guard = 0; s >= 0 && s < fat.Count && o.Length < length && guard <= fat.Count; guard++)
			{
				int at = (header ? s + 1 : s) * size;
				if (at + size > f.Length) break;
				o.Write(f, at, size);
				s = fat[s];
			}
			byte[] b = o.ToArray();
			if (b.Length > length) Array.Resize(ref b, length);
			return b;
		}

		static int U16(byte[] b, int i) { return i + 2 <= b.Length ? b[i] | b[i + 1] << 8 : 0; }
		static int I32(byte[] b, int i) { return i + 4 <= b.Length ? BitConverter.ToInt32(b, i) : -1; }
	}
}
