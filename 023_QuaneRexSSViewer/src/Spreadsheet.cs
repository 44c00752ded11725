/*
 * Keeps the sheets of one loaded file in a list indexed by sheet number, plus a CurrentSheet
 * index. Row, Col, bounds and header properties forward to the current SheetData and return 0, or
 * do nothing, when there is no sheet. Set records the file name and empties or creates the list.
 * The SheetCount setter then appends one SheetData per sheet, and SetSheetData and SetSheetHdrs
 * fill only indexes already in the list. Reset clears the name and list but keeps the list object.
 */
using System.Text;

namespace QuaneRexSSViewer
{
	public class Spreadsheet
	{
		#region Spreadsheet
		private string _Filename = "";
		private int CurrentSheet;
		private System.Collections.ArrayList Sheets;

		public void Reset()
		{
			_Filename = "";
			CurrentSheet = 0;

			if (Sheets != null)
				Sheets.Clear();
		}

		public void Set(string filename)
		{
			_Filename = filename;
			if (Sheets != null)
				Sheets.Clear();
			else
				Sheets = new System.Collections.ArrayList();
			CurrentSheet = 0;
		}

		public string Filename { get { return _Filename; } }
		#endregion

		#region Sheets
		public int SheetCount 
		{ 
			get 
			{ 
				if (Sheets == null) return 0; 
				return Sheets.Count; 
			}
			// Appends value new entries, numbered from 0, to whatever is already in the list;
			// example: 3 on an empty list gives sheets 0, 1 and 2. The list must exist, so Set has
			// to run first.
			set 
			{ 
				for (int i = 0; i < value; i++)
					Sheets.Add(new SheetData(i));
			}
		}

		public void SetSheetData(string name, int idx, int rMic, int rMac, int cMic, int cMac)
		{
			if (Sheets != null && idx < Sheets.Count && idx >= 0)
			{
				SheetData sheet = (SheetData)Sheets[idx];
				if (sheet != null)
				{
					sheet.Name = name;
					sheet.RMic = rMic;
					sheet.RMac = rMac;
					sheet.CMic = cMic;
					sheet.CMac = cMac;
				}
			}
		}

		public void SetSheetHdrs(int idx, int colTtl, int rowTtl)
		{
			if (Sheets != null && idx < Sheets.Count && idx >= 0)
			{
				SheetData sheet = (SheetData)Sheets[idx];
				if (sheet != null)
				{
					sheet.ColTtl = colTtl;
					sheet.RowTtl = rowTtl;
				}
			}
		}

		/// <summary>
		/// Example: with 3 sheets, CurrentSheet 2 fails the test 2 &lt; 2 and stays put; from 1 it
		/// moves to 2.
		/// </summary>
		public bool NextSheet()
		{
			if (CurrentSheet < SheetCount - 1)
			{
				CurrentSheet++;
				return true;
			}
			return false;
		}

		public bool PrevSheet()
		{
			if (CurrentSheet > 0)
			{
				CurrentSheet--;
				return true;
			}
			return false;
		}

		public SheetData Sheet
		{
			get 
			{ 
				SheetData sheet = null;
				// Null when the list is missing or empty, or when CurrentSheet is out of range;
				// the forwarding properties below rely on that check.
				if (SheetCount > 0 &&
					CurrentSheet >= 0 &&
					CurrentSheet < SheetCount)
				{
					sheet = (SheetData)Sheets[CurrentSheet];
				}
				return sheet; 
			}
		}

		public class SheetData
		{
			public string Name;
			public int Idx;
			public int Row;
			public int Col;
			public int RMic, RMac;
			public int CMic, CMac;
			/// <summary>
			/// -1 means no header row or column is set for this sheet.
			/// </summary>
			public int RowTtl = -1;
			public int ColTtl = -1;

			public SheetData (int idx)
			{
				Idx = idx;
			}

			/// <summary>
			/// Gives the used range as cell references, with the exclusive ends reduced by one.
			/// Example: RMic 0, CMic 0, RMac 10, CMac 3 gives "A1:C10"; a single used cell gives
			/// just "A1".
			/// </summary>
			public string Dimensions
			{
				get 
				{ 
					StringBuilder sb = new StringBuilder();
					sb.Append(GetCellRef(RMic, CMic));
					if (RMac - 1 > RMic || CMac - 1 > CMic)
					{
						sb.Append(":");
						sb.Append(GetCellRef(RMac - 1, CMac - 1));
					}
					return sb.ToString();
				}
			}
		}

		public bool SetSheet(int idx)
		{
			if (idx < SheetCount && idx >= 0)
			{
				CurrentSheet = idx;
				return true;
			}
			return false;
		}

		public string Name
		{
			get 
			{
				if (Sheet == null) return null; 
				return Sheet.Name; 
			}
		}

		public string SheetName(int idx)
		{
			if (idx < 0 || idx >= SheetCount) return "";
			SheetData sheet = (SheetData)Sheets[idx];
			return sheet.Name;
		}
		#endregion

		#region Sheet
		public int Col
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.Col; 
			}
			set 
			{
				if (Sheet != null) 
					Sheet.Col = value; 
			}
		}
		public int CMic
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.CMic; 
			}
		}
		public int CMac
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.CMac; 
			}
		}

		public int Row
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.Row; 
			}
			set 
			{
				if (Sheet != null) 
					Sheet.Row = value; 
			}
		}
		public int RMic
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.RMic; 
			}
		}
		public int RMac
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.RMac; 
			}
		}

		public int ColTtl
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.ColTtl; 
			}
			set 
			{
				if (Sheet != null)
					Sheet.ColTtl = value; 
			}
		}
		public int RowTtl
		{
			get 
			{
				if (Sheet == null) return 0; 
				return Sheet.RowTtl; 
			}
			set 
			{
				if (Sheet != null)
					Sheet.RowTtl = value; 
			}
		}
		#endregion

		/// <summary>
		/// Zero-based row and column to a reference using bijective base-26 column letters.
		/// Example: c=26 becomes 27; (26)%26=0 gives 'A' and c=1; (0)%26=0 gives 'A' and c=0. With
		/// r=0 the result is "AA1".
		/// </summary>
		public static string GetCellRef(int r, int c)
		{
			StringBuilder sb = new StringBuilder();
			char[] ch = new char[1];

			c++;
			for(;c > 0; c = (c - 1) / 26)  // column letter conversion
			{
				int rem = (c - 1) % 26;
				ch[0] = (char)('A'+rem);
				sb.Insert(0, ch);
			}

			// row number conversion
			sb.Append(r+1);
			return sb.ToString();
		}
	}
}
