/*
 * Keeps sheet layout and cursor for one loaded file in a Hashtable keyed by sheet index, plus a
 * current sheet. The flat Row, Col, bounds and header properties read and write through that
 * current sheet. Set starts a file with an empty table and a blank current sheet, and SetSheetHdrs
 * and SetSheetData create table entries on first use. SetSheet, NextSheet and PrevSheet switch
 * only to indexes present in the table. Reset clears everything and leaves no current sheet, so
 * the getters return -1 or 0 and the setters do nothing.
 */
using System.Collections;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// Summary description for Spreadsheet.
	/// </summary>
	public class Spreadsheet
	{
		#region Members
		string _filename;
		int _sheetCount;
		public int SheetCount { get { return _sheetCount; } set { _sheetCount = value; } }
		public string Filename { get { return _filename; } }

		public class SheetData
		{
			public string Name;
			public int Idx;
			public int ColTtl;
			public int RowTtl;
			public int RMic;    // inclusive
			public int RMac;    // exclusive
			public int CMic;    // inclusive
			public int CMac;    // exclusive
			public int Row;
			public int Col;
		}

		/// <summary>
		/// Null after Reset. After Set it is a blank object that is not in the table, so changes
		/// made to it are lost once SetSheet selects a table entry.
		/// </summary>
		SheetData CurSheetData;

		public SheetData Sheet
		{
			get
			{
				return CurSheetData;
			}
		}

		public string Name
		{
			get
			{
				if (null == CurSheetData)
				{
					return "";
				}
				return CurSheetData.Name;
			}
		}

		public int ColTtl
		{
			get
			{
				if (null == CurSheetData)
				{
					return -1;
				}
				return CurSheetData.ColTtl;
			}
			set
			{
				if (null != CurSheetData)
				{
					CurSheetData.ColTtl = value;
				}
			}
		}

		public int RowTtl
		{
			get
			{
				if (null == CurSheetData)
				{
					return -1;
				}
				return CurSheetData.RowTtl;
			}
			set
			{
				if (null != CurSheetData)
				{
					CurSheetData.RowTtl = value;
				}
			}
		}

		public int RMic
		{
			get
			{
				if (null == CurSheetData)
				{
					return 0;
				}
				return CurSheetData.RMic;
			}
		}

		public int RMac
		{
			get
			{
				if (null == CurSheetData)
				{
					return 0;
				}
				return CurSheetData.RMac;
			}
		}

		public int CMic
		{
			get
			{
				if (null == CurSheetData)
				{
					return 0;
				}
				return CurSheetData.CMic;
			}
		}

		public int CMac
		{
			get
			{
				if (null == CurSheetData)
				{
					return 0;
				}
				return CurSheetData.CMac;
			}
		}

		public int Row
		{
			get
			{
				if (null == CurSheetData)
				{
					return -1;
				}
				return CurSheetData.Row;
			}
			set
			{
				if (null != CurSheetData)
				{
					CurSheetData.Row = value;
				}
			}
		}

		public int Col
		{
			get
			{
				if (null == CurSheetData)
				{
					return -1;
				}
				return CurSheetData.Col;
			}
			set
			{
				if (null != CurSheetData)
				{
					CurSheetData.Col = value;
				}
			}
		}

		Hashtable Sheets;
		#endregion

		#region Constructor
		public Spreadsheet()
		{
			Sheets = new Hashtable();
		}
		#endregion

		#region Methods

		public void Set(string filename)
		{
			Sheets.Clear();

			_filename = filename;
			_sheetCount = 0;
			CurSheetData = new SheetData();
		}

		/// <summary>
		/// Creates the entry if missing; such an entry has a null Name and zero bounds until
		/// SetSheetData fills it.
		/// </summary>
		public void SetSheetHdrs(int sheetIdx, int ctl, int rtl)
		{
			SheetData s;
			if (Sheets.ContainsKey(sheetIdx))
			{
				s = (SheetData)Sheets[sheetIdx];
			}
			else
			{
				s = new SheetData();
				Sheets.Add(sheetIdx, s);
			}
			s.ColTtl = ctl;
			s.RowTtl = rtl;
		}

		/// <summary>
		/// A new entry starts with both headers at -1 (none), while an existing entry keeps headers
		/// already set by SetSheetHdrs. The method returns true in every case.
		/// </summary>
		public bool SetSheetData(string sheetName, int sheetIdx, int rMic, int rMac, int cMic, int cMac)
		{
			SheetData s;
			if (Sheets.ContainsKey(sheetIdx))
			{
				s = (SheetData)Sheets[sheetIdx];
			}
			else
			{
				s = new SheetData();
				s.ColTtl = -1;
				s.RowTtl = -1;
				Sheets.Add(sheetIdx, s);
			}
			s.Name = sheetName;
			s.RMic = rMic;
			s.RMac = rMac;
			s.CMic = cMic;
			s.CMac = cMac;
			s.Idx = sheetIdx;

			return true;
		}

		public string SheetName(int idx)
		{
			if (Sheets.ContainsKey(idx))
			{
				SheetData s = (SheetData)Sheets[idx];
				return s.Name;
			}
			return "";
		}

		public SheetData GetSheet(int idx)
		{
			if (Sheets.ContainsKey(idx))
				return (SheetData)Sheets[idx];
			return null;
		}

		public bool SetSheet(int idx)
		{
			if (Sheets.ContainsKey(idx))
			{
				CurSheetData = (SheetData)Sheets[idx];
				return true;
			}
			return false;
		}

		/// <summary>
		/// Limited by _sheetCount and by the table. Example: with a count of 3 at Idx 2 it returns
		/// false; at Idx 1 it moves to 2 only if entry 2 exists.
		/// </summary>
		public bool NextSheet()
		{
			if ((null == CurSheetData) || ((CurSheetData.Idx + 1) >= _sheetCount))
			{
				return false;
			}

			return SetSheet(CurSheetData.Idx + 1);
		}


		public bool PrevSheet()
		{
			if ((null == CurSheetData) || (CurSheetData.Idx <= 0))
			{
				return false;
			}

			return SetSheet(CurSheetData.Idx - 1);
		}


		public void Reset()
		{
      Sheets.Clear();

			_filename = "";
			_sheetCount = 0;
			CurSheetData = null;
		}

		#endregion
	}
}
