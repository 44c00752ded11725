/*
 * Shows a read-only spreadsheet cell viewer whose data comes from a separate service process,
 * started as ssconvert.exe in viewer mode, over an IPC control that exchanges XML strings.
 * ShowViewer finds or starts the service window and connects the queues; on a fresh connection it
 * also sends culture info and the comment-notification flag. Open, cell, find, save and comment
 * requests go out as XML elements. Replies come back through OnRxedMsg, which dispatches on the
 * root element name. SSData holds the current sheet, row and column, which the menu handlers move
 * before they ask for cells; replies are shown by SetCell in the Cell box and in FormReader's
 * speech and braille labels. The busy beep and keep-awake timer start with a request and stop when
 * its reply arrives.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using System.Xml;

using Pronto;
using Pronto.StandardDialogs;
using StandardDialogs = Pronto.StandardDialogs;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// Summary description for SSViewer.
	/// </summary>
	public class SSViewer : System.Windows.Forms.Form
	{
		/// <summary>
		/// The service sends each cell's type as an integer that is cast straight to this enum, so
		/// the member order must match: 0 String, 1 Number, 2 Boolean, 3 Error.
		/// </summary>
		enum DataType
		{
			String,
			Number,
			Boolean,
			Error
		}

		/// <summary>
		/// One entry per cell of a multi-cell reply: the cell's row and column and the text
		/// position where its value ends (plus half a column separator). OnCells fills the list and
		/// FormReader_ON_EndOfKeyProcessing reads it.
		/// </summary>
		class CellIdx
		{
			public int R, C, Idx;
			public CellIdx(int r, int c, int idx) { R = r; C = c; Idx = idx; }
		}

		/// <summary>
		/// FindWindow returns a zero handle when no window has the given title; ShowViewer compares
		/// against that to tell whether the service is running.
		/// </summary>
		class Win32Api
		{
			[DllImport("coredll.dll", EntryPoint = "FindWindow", SetLastError = true)]
			public static extern IntPtr FindWindow(string ClassName, string WindowName);
		}

		/// <summary>
		/// Placeholder in localized messages that DisplayFilenameMessage replaces with the bare
		/// file name.
		/// </summary>
		private const string fileParameter = "_FILE_";

		// These tags are used in content and label properties to customise how the agent 
		// reads out the contents and labels of spreadsheet cells, so that:
		// * format changes (from cell to cell w/o shift moves) are spoken and brailled; and
		// * values start at the very start of the available display area, so that reading
		//   long strings with Back and Forw buttons is consistent without having to hunt
		//   for the text on each line.
		private const string CellHead = "_[_";
		/// <summary>
		/// FormReader_ON_BrailleOut keeps only the text between the first CellHead and the first
		/// CellTail; a label whose tail is missing or comes before the head's end becomes empty.
		/// </summary>
		private const string CellTail = "_]_";

		Pronto.AppManager AppManager = null;
		Pronto.FormReader FormReader = null;

		/// <summary>
		/// True only between a successful Connect in ShowViewer and the Disconnect in ShowViewer
		/// (after a service restart) or in Exit.
		/// </summary>
		bool IPCConnected = false;
		/// <summary>
		/// One-shot flag: the next speech output FormReader raises is blanked and the flag cleared.
		/// It is set before cell requests, on find replies and on save; ShowCell clears it just
		/// before presenting the new cell, so the cell itself is still spoken.
		/// </summary>
		bool SuppressActivateMsg = false;

		FileHistoryDB FileHistory;
		Spreadsheet SSData;
		public KeepAwake KeepAwakeTimer = null;

		StandardDialogs.OpenFileDlg OpenFile = null;
		StandardDialogs.SaveAsDlg SaveAs = null;

		Find FindDlg = null;
		Password PasswordDlg = null;
		GotoCell GotoCellDlg = null;
		GotoSheet GotoSheetDlg = null;
		Settings SettingsDlg;
		Info InfoDlg;

		/// <summary>
		/// Cleared by GetCells and SetStatus and appended by OnCells in text order, so for one
		/// reply the Idx values rise from entry to entry.
		/// </summary>
		ArrayList CellIdxList;

		/// <summary>
		/// LastLabel, LastLabelBrl, LastText and LastHasComment copy what SetCell last showed, so
		/// RecallLastCell can restore it after a save status message has replaced it.
		/// </summary>
		string LastLabel = "";
		string LastLabelBrl = "";
		string LastText = "";
		bool LastHasComment = false;

		public SSViewer_Strings Strings;
		public SSViewer_Settings Settings;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItemMenu;
		private IPCControl.IPC SSViewerIPC;
		private System.Windows.Forms.Label CellLabel;
		private Pronto.Controls.TextBox Cell;
		private System.Windows.Forms.MenuItem menuItemFile;
		private System.Windows.Forms.MenuItem menuItemFileOpen;
		private System.Windows.Forms.MenuItem menuItemFileSaveTxt;
		private System.Windows.Forms.MenuItem menuItemFileInfo;
		private System.Windows.Forms.MenuItem menuItemFileExit;
		private System.Windows.Forms.MenuItem menuItemGoto;
		private System.Windows.Forms.MenuItem menuItemNextCell;
		private System.Windows.Forms.MenuItem menuItemPrevCell;
		private System.Windows.Forms.MenuItem menuItemThisCell;
		private System.Windows.Forms.MenuItem menuItemDownCell;
		private System.Windows.Forms.MenuItem menuItemUpCell;
		private System.Windows.Forms.MenuItem menuItemGotoCell;
		private System.Windows.Forms.MenuItem menuItemGotoCellRef;
		private System.Windows.Forms.MenuItem menuItemGotoSheet;
		private System.Windows.Forms.MenuItem menuItemNextSheet;
		private System.Windows.Forms.MenuItem menuItemPrevSheet;
		private System.Windows.Forms.MenuItem menuItemTools;
		private System.Windows.Forms.MenuItem menuItemColHdr;
		private System.Windows.Forms.MenuItem menuItemRowHdr;
		private System.Windows.Forms.MenuItem menuItemClearHdrs;
		private System.Windows.Forms.MenuItem menuItemGotoRow;
		private System.Windows.Forms.MenuItem menuItemNextRow;
		private System.Windows.Forms.MenuItem menuItemPrevRow;
		private System.Windows.Forms.MenuItem menuItemThisRow;
		private System.Windows.Forms.MenuItem menuItemFirstRow;
		private System.Windows.Forms.MenuItem menuItemLastRow;
		private System.Windows.Forms.MenuItem menuItemGotoCol;
		private System.Windows.Forms.MenuItem menuItemNextCol;
		private System.Windows.Forms.MenuItem menuItemPrevCol;
		private System.Windows.Forms.MenuItem menuItemThisCol;
		private System.Windows.Forms.MenuItem menuItemFirstCol;
		private System.Windows.Forms.MenuItem menuItemLastCol;
		private System.Windows.Forms.MenuItem menuItemFind;
		private System.Windows.Forms.MenuItem menuItemFindNew;
		private System.Windows.Forms.MenuItem menuItemFindRepeat;
		private System.Windows.Forms.MenuItem menuItemGotoSheetByName;
		private System.Windows.Forms.MenuItem menuItemGetComment;
		private System.Windows.Forms.MenuItem menuItemSettings;

		/// <summary>
		/// InitializeComponent must run before FormReader localizes the controls. ReadUserData then
		/// loads saved settings over the defaults, and the event handlers are attached only after
		/// localization.
		/// </summary>
		public SSViewer()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			Strings = new SSViewer_Strings();
			// SettingsSavedNotification runs whenever Settings.Save completes and resends the
			// comment-notification flag to the service.
			this.Settings = new SSViewer_Settings(new SSViewer_Settings.NotifyOwner(SettingsSavedNotification));

			FileHistory = new FileHistoryDB();
			SSData = new Spreadsheet();

			AppManager = new AppManager(this);
			AppManager.AddMenuItem("Spreadsheet Viewer", AppManager.MenuSection.main, 1000);

			FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.LocalizeStrings(Strings, "SSViewer.xml", "");
			FormReader.ReadUserData(Settings, "SSViewer.xml", "");


			AppManager.On_MenuItemClick += new AppManager.On_MenuItemClickEventHandler(AppManager_On_MenuItemClick);
			AppManager.On_FileOffered += new AppManager.On_FileOfferedEventHandler(AppManager_On_FileOffered);
			FormReader.ON_SpeechOut += new FormReader.ON_SpeechOutEventHandler(FormReader_ON_SpeechOut);
			FormReader.ON_BrailleOut += new FormReader.ON_BrailleOutEventHandler(FormReader_ON_BrailleOut);
			FormReader.ON_EndOfKeyProcessing += new FormReader.ON_EndOfKeyProcessingEventHandler(FormReader_ON_EndOfKeyProcessing);


			OpenFile = new StandardDialogs.OpenFileDlg();
			OpenFile.done += new StandardDialogs.OpenFileDlg.doneEventHandler(OpenFile_done);
			// The filter lists the same four extensions that AppManager_On_FileOffered accepts.
			OpenFile.FileFilter.FileSearchPattern = "*.xls,*.xlsx,*.xlsm,*.pxl";

			SaveAs = new StandardDialogs.SaveAsDlg();
			SaveAs.done += new StandardDialogs.SaveAsDlg.doneEventHandler(SaveAs_done);
			SaveAs.OverwritePrompt_SaveButton = true;
			SaveAs.DefaultExt = "txt";

			// One password dialog is built here and reused for every NeedPassword reply.
			PasswordDlg = new Password(Strings.PWRequiredMsg);
			PasswordDlg.OnOk += new EventHandler(PasswordDlg_OnOk);
			PasswordDlg.OnCancel += new EventHandler(PasswordDlg_OnCancel);

			CellIdxList = new ArrayList();

			KeepAwakeTimer = new KeepAwake(AppManager);
		}


		/// <summary>
		/// After each key press, the first CellIdx whose end index is at or past the caret becomes
		/// the current cell. Example: ColSep " | " gives half-length 1; cells "a" and "bb" produce
		/// the text "a | bb" with Idx 2 and 7. A caret at 2 selects column 0 and a caret at 3
		/// selects column 1. With an empty list the position is left unchanged.
		/// </summary>
		private void FormReader_ON_EndOfKeyProcessing()
		{
			int position = Cell.SelectionStart;
			if (null != SSData)
			{
				foreach (CellIdx ci in CellIdxList)
				{
					if (position <= ci.Idx)
					{
						SSData.Row = ci.R;
						SSData.Col = ci.C;
						break;
					}
				}
			}
		}

		/// <summary>
		/// Strips the positioning tags from braille labels. Example: "_[_A1:_]_" gives start 3 and
		/// end 6, so the label becomes "A1:".
		/// </summary>
		private void FormReader_ON_BrailleOut(FormReader.clsControl C, ref string content, ref string label)
		{
			if (!String.IsNullOrEmpty(label))
			{
				int start = label.IndexOf(CellHead) + CellHead.Length;
				int end = label.IndexOf(CellTail);
				if ((0 <= start) && (start < end))
				{
					// Remove optional tags used for positioning content in sensible part of display.
					label = label.Substring(start, end - start);
				}
				else
				{
					label = "";
				}
			}
		}

		/// <summary>
		/// When SuppressActivateMsg is set, this speech output is silenced by blanking both strings
		/// and the flag is reset. Otherwise any label that contains the content placeholder is
		/// replaced by a fixed template with the content placeholder before the label placeholder.
		/// </summary>
		private void FormReader_ON_SpeechOut(FormReader.clsControl C, ref string content, ref string label, ref ParserControl ContentSpeechControl)
		{
			if (SuppressActivateMsg)
			{
				SuppressActivateMsg = false;
				label = "";
				content = "";
				return;
			}

			if (-1 < label.IndexOf("_CONTENT_"))
			{
				label = "_CONTENT_ _LABEL_";
			}
		}

		/// <summary>
		/// The menu entry registered in the constructor reopens the viewer and, if no file is
		/// loaded yet, the open-file dialog.
		/// </summary>
		private void AppManager_On_MenuItemClick(MenuItem mi)
		{
			ShowViewer(true);
		}

		/// <summary>
		/// Claims only the four spreadsheet extensions. ShowViewer runs first, because a fresh
		/// connection calls SSData.Reset; Set then records the file name after that reset, so it
		/// survives for the history lookup in OnOpenedSS and for the password retry.
		/// </summary>
		private void AppManager_On_FileOffered(String SelectedFile, ArrayList MarkedFiles, ref bool consumed)
		{
			// making sure we want to display this file
			string extension = Path.GetExtension(SelectedFile).ToLower();
			if (extension == ".xls" || extension == ".xlsx" || extension == ".xlsm" || extension == ".pxl")
			{
				consumed = true;
				ShowViewer(false);
				SSData.Set(SelectedFile);
				SendOpenCmd(SelectedFile, null);  // first try to open without password
			}
		}

		/// <summary>
		/// Looks for the service window by title. If it is absent, launches ssconvert.exe from this
		/// assembly's directory and polls for the window. Connects the IPC queues if needed; on the
		/// first connection it also sends culture info, clears SSData and sends the comment flag.
		/// Finally it shows and announces the form, opening the file dialog when called from the
		/// menu with no file loaded.
		/// </summary>
		public void ShowViewer(bool openedFromMenu)
		{
			IntPtr noHandle = new IntPtr(0);
			IntPtr appHandle = Win32Api.FindWindow(null, "SS Viewer Service");
			if (noHandle == appHandle)
			{
				System.Diagnostics.Process proc = null;
				try
				{
					string location = Path.GetDirectoryName(Assembly.GetExecutingAssembly().ManifestModule.FullyQualifiedName);
					proc = new System.Diagnostics.Process();
					proc.StartInfo.FileName = Path.Combine(location, "ssconvert.exe");
					proc.StartInfo.Arguments = "<ss mode=\"viewer\" />";
					proc.Start();
					// Disposing the Process object only releases this side's handle; the started
					// service keeps running.
					proc.Dispose();
				}
				catch (Exception)
				{
					if (null != proc)
						proc.Dispose();
					MsgBox.Show(Strings.FailedToStart, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					return;
				}

				// Wait for service to start.
				int giveUp = 40;
				// Polls at most 40 times with a 50 ms sleep, about 2 seconds in all, before giving
				// up.
				while (giveUp-- > 0)
				{
					appHandle = Win32Api.FindWindow(null, "SS Viewer Service");
					if (appHandle != noHandle)
						break;
					System.Threading.Thread.Sleep(50);
				}

				// A newly started service cannot use the old connection, so any existing one is
				// dropped and reconnected below.
				if (IPCConnected)
				{
					SSViewerIPC.Disconnect();
					IPCConnected = false;
				}
			}

			if (appHandle != noHandle)
			{
				if (!IPCConnected)
				{
					// Replies on the receive queue are delivered to OnRxedMsg.
					if (SSViewerIPC.Connect("SS_VIEWER_RX_Q", "SS_VIEWER_TX_Q", appHandle, OnRxedMsg))
					{
						IPCConnected = true;

						// Culture info goes out right after connecting, before any open or cell
						// request.
						SendCultureInfo();
						// This clears the file name, so after a fresh connection the menu path
						// sees no file and shows the open dialog.
						SSData.Reset();

						SendCheckForComments();
						this.Show();

						if (openedFromMenu)
						{
							if (SSData.Filename.Length == 0)
							{
								SpeakSSViewer();
								OpenFile.Show();
							}
							else
							{
								SpeakSSViewer();
								DisplayFilenameMessage(Strings.OnShowMsg, SSData.Filename);
							}
						}
						else
						{
							SpeakSSViewer();
						}
					}
					else
					{
						MsgBox.Show(Strings.FailedToStartService, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
						return;
					}
				}
				else
				{
					// Already connected: only the comment flag is resent, and the existing form is
					// brought to the front.
					SendCheckForComments();
					this.Show();
					this.BringToFront();

					if (openedFromMenu)
					{
						if (SSData.Filename.Length == 0)
						{
							SpeakSSViewer();
							OpenFile.Show();
						}
						else
						{
							SpeakSSViewer();
							DisplayFilenameMessage(Strings.OnShowMsg, SSData.Filename);
						}
					}
					else
					{
						SpeakSSViewer();
					}
				}
			}
			else
			{
				MsgBox.Show(Strings.ProblemStarting, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
			}

			// It's possible that a find is happening while we are waiting for keypress to save a file, etc.
			if (null != FindDlg)
			{
				// A search still running is shown again rather than left hidden behind the viewer.
				if (FindDlg.IsSearching())
				{
					FindDlg.Show();
				}
			}
		}

		public void SettingsSavedNotification()
		{
			SendCheckForComments();
		}

		private void SendCheckForComments()
		{
			// The flag is sent as bool.ToString text, so "True" or "False".
			IPCSend("check_for_notes", Settings.CellCommentNotification.ToString());
		}

		/// <summary>
		/// Lower-cases a .NET date pattern and wraps each '.' and ',' in double quotes. Example:
		/// "dd.MM.yyyy" becomes dd"."mm"."yyyy.
		/// </summary>
		private string GetExcelDateFmt(string dateStr)
		{
			string str = dateStr;
			str = str.ToLower();
			str = str.Replace(".", "\".\"");
			str = str.Replace(",", "\",\"");
			return str;
		}

		/// <summary>
		/// Sends one culture_info element with the locale id, the short and long date patterns and
		/// the localized texts for booleans and error values.
		/// </summary>
		private void SendCultureInfo()
		{
			XmlDocument doc = new XmlDocument();

			XmlElement node = doc.CreateElement("culture_info");
			AddToNode(doc, node, "langid", Pronto.Strings.MyCultureInfo.LCID.ToString());
			AddToNode(doc, node, "fmt_date", GetExcelDateFmt(Pronto.Strings.MyCultureInfo.DateTimeFormat.ShortDatePattern));
			AddToNode(doc, node, "fmt_long_date", GetExcelDateFmt(Pronto.Strings.MyCultureInfo.DateTimeFormat.LongDatePattern));
			AddToNode(doc, node, "bool_true", Strings.BooleanTRUEValue);
			AddToNode(doc, node, "bool_false", Strings.BooleanFALSEValue);
			AddToNode(doc, node, "err_null", Strings.ErrorNULLValue);
			AddToNode(doc, node, "err_divby0", Strings.ErrorDIVBY0Value);
			AddToNode(doc, node, "err_value", Strings.ErrorVALUEValue);
			AddToNode(doc, node, "err_ref", Strings.ErrorREFValue);
			AddToNode(doc, node, "err_name", Strings.ErrorNAMEValue);
			AddToNode(doc, node, "err_num", Strings.ErrorNUMValue);
			AddToNode(doc, node, "err_na", Strings.ErrorNAValue);
			AddToNode(doc, node, "err_unknown", Strings.ErrorUnknownValue);

			SSViewerIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// Null or empty data still produces an empty element, so every tag appears in the message.
		/// </summary>
		private void AddToNode(XmlDocument xml, XmlElement parent, string tag, string data)
		{
			XmlElement element = xml.CreateElement(tag);
			if (!String.IsNullOrEmpty(data))
			{
				XmlText text = xml.CreateTextNode(data);
				element.AppendChild(text);
			}
			parent.AppendChild(element);
		}

		/// <summary>
		/// The file name goes in as text, and a password attribute is added only when the password
		/// is non-empty. SetStatus replaces the cell with the wait message and clears CellIdxList.
		/// The busy beep and keep-awake stay on until the open_result reply stops them.
		/// </summary>
		private void SendOpenCmd(string filename, string password)
		{
			XmlDocument doc = new XmlDocument();
			XmlElement node = doc.CreateElement("open");
			if ((filename != null) && (filename.Length > 0))
			{
				XmlText text = doc.CreateTextNode(filename);
				node.AppendChild(text);
			}
			if ((password != null) && (password.Length > 0))
			{
				node.SetAttribute("password", password);
			}

			SetStatus(Strings.PleaseWaitMsg);
			KeepAwakeTimer.On(); // stop the device from falling asleep while we are opening a file, for instance
			BeepStart();
			SSViewerIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// The search start is the current sheet, row and column, and the flags are sent as
		/// "true"/"false". Keep-awake is turned off again by the found or not_found reply, or by
		/// SendFindCancel.
		/// </summary>
		public void SendFind(string str, bool searchFwd, bool matchCase, bool withinSheet, bool byRows)
		{
			XmlDocument doc = new XmlDocument();
			XmlElement node = doc.CreateElement("find");

			if (null != SSData)
			{
				node.SetAttribute("s", SSData.Sheet.Idx.ToString());
				node.SetAttribute("r", SSData.Row.ToString());
				node.SetAttribute("c", SSData.Col.ToString());
			}
			node.SetAttribute("search_forward", searchFwd ? "true" : "false");
			node.SetAttribute("match_case", matchCase ? "true" : "false");
			node.SetAttribute("within_sheet", withinSheet ? "true" : "false");
			node.SetAttribute("by_rows", byRows ? "true" : "false");

			XmlText text = doc.CreateTextNode(str);
			node.AppendChild(text);

			SSViewerIPC.Send(node.OuterXml);
			KeepAwakeTimer.On(); // stop the device from falling asleep while we are opening a file, for instance
		}

		public void SendFindCancel()
		{
			KeepAwakeTimer.Off();
			SSViewerIPC.Send("<find_cancel />");
		}

		/// <summary>
		/// On any result other than Open, the form is hidden only when no file name came back and
		/// no file is loaded, so the viewer does not stay up empty.
		/// </summary>
		void OpenFile_done(StandardDialogs.OpenFileDlg.enButton result, String fullname)    // this also handles the situation when the FileBrowser dialog closes without returning a file
		{
			if (result == StandardDialogs.OpenFileDlg.enButton.BtOpen)
			{
				SSData.Set(fullname);
				SendOpenCmd(fullname, null);  // first try to open without password
			}
			else
			{
				if (("" == fullname) && String.IsNullOrEmpty(SSData.Filename))
				{
					this.Hide();
				}
			}
		}

		/// <summary>
		/// Shows nothing for a null or empty name; otherwise puts only the file-name part of the
		/// path into the message.
		/// </summary>
		private void DisplayFilenameMessage(string s, string fn)
		{
			if ((null == fn) || (fn.Length == 0))
			{
				return;
			}

			string filename = Pronto.Strings.Pathes.filename(fn);
			string msg = s.Replace(fileParameter, filename);

			StandardDialogs.MsgBox.ShowMessage(msg, StandardDialogs.MsgBox.enMessageType.hint);
		}

		/// <summary>
		/// Callback for error boxes raised while starting or opening; closing the box hides the
		/// viewer.
		/// </summary>
		private void msg_done(DialogResult result)
		{
			this.Hide();
		}

		public void SpeakSSViewer()
		{
			Audio.SpeakerSystem.speak(Strings.MainWndFocusMsg, null, false);
		}

		void BeepStart()
		{
			Audio.BusyBeep_Start(System.Threading.ThreadPriority.Highest, "progress.wav", false);
		}

		void BeepStop()
		{
			Audio.BusyBeep_Stop(false);
		}

		void ErrorBeep()
		{
			Audio.beep(Audio.enBeep.err, false);
		}

		/// <summary>
		/// Parses each reply and dispatches on the first child's name; unknown names are ignored.
		/// Whitespace is preserved so cell values keep their leading and trailing spaces. Any
		/// exception from parsing or handling is caught and dropped, so a bad reply simply has no
		/// effect.
		/// </summary>
		void OnRxedMsg(string str)
		{
			if (null != str)
			{
				XmlDocument doc = new XmlDocument();
				doc.PreserveWhitespace = true;
				try
				{
					doc.LoadXml(str);
					XmlNode node = doc.FirstChild;
					if (null != node)
					{
						switch (node.Name)
						{
							// Opening has finished, so the busy beep and keep-awake both stop
							// before the result is handled.
							case "open_result":
								BeepStop();
								KeepAwakeTimer.Off(); // allow the device to fall asleep since loading a big file may have taken 30sec and that would be annoying
								OnOpenedSS(node);
								break;
							case "cell":
								BeepStop();
								OnCell(node);
								break;
							case "cells":
								BeepStop();
								OnCells(node);
								break;
							// An empty note element produces the no-comment warning instead of an
							// empty hint.
							case "note":
								BeepStop();
								if (String.IsNullOrEmpty(node.InnerText))
								{
									StandardDialogs.MsgBox.ShowMessage(Strings.NoCommentMsg, StandardDialogs.MsgBox.enMessageType.warning);
									break;
								}
								StandardDialogs.MsgBox.ShowMessage(node.InnerText, StandardDialogs.MsgBox.enMessageType.hint);
								break;
							// RecallLastCell puts back the cell display that SaveAs_done replaced
							// with the save-wait status.
							case "save_succeeded":
								BeepStop();
								KeepAwakeTimer.Off();
								StandardDialogs.MsgBox.ShowMessage(Strings.SaveSucceededMsg, StandardDialogs.MsgBox.enMessageType.hint);
								RecallLastCell();
								break;
							case "save_failed":
								BeepStop();
								KeepAwakeTimer.Off();
								StandardDialogs.MsgBox.ShowMessage(Strings.SaveFailedMsg, StandardDialogs.MsgBox.enMessageType.warning);
								RecallLastCell();
								break;
							// Hides the find dialog, silences the next speech output, reports the
							// hit and moves SSData to the reported position. No cell request is
							// sent from here.
							case "found":
								KeepAwakeTimer.Off(); // at this point the find operation has completed (thread exit on other side), so we can let the device fall asleep
								if (null != FindDlg)
								{
									SuppressActivateMsg = true;
									FindDlg.Hide();
									string foundMsg = Strings.FoundMsg.Replace("_TEXT_", FindDlg.GetText());
									StandardDialogs.MsgBox.ShowMessage(foundMsg, StandardDialogs.MsgBox.enMessageType.hint);
								}
								UpdatePosition((XmlElement)node);
								break;
							case "not_found":
								KeepAwakeTimer.Off(); // at this point the find operation has completed (thread exit on other side), so we can let the device fall asleep
								if (null != FindDlg)
								{
									SuppressActivateMsg = true;
									FindDlg.Hide();
									string notFoundMsg = Strings.NotFoundMsg.Replace("_TEXT_", FindDlg.GetText());
									StandardDialogs.MsgBox.ShowMessage(notFoundMsg, StandardDialogs.MsgBox.enMessageType.warning);
								}
								break;
						}
					}
				}
				catch (Exception e)
				{
					e.ToString();
				}
			}
		}

		/// <summary>
		/// SheetCount is set before the history and sheet loops, which address sheets by index.
		/// Saved header rows and columns are restored per sheet from FileHistory. Each sheet child
		/// then supplies its name (inner text) and bounds; a sheet whose attributes fail to convert
		/// is skipped. Only "Ok" fetches a cell. Every other result resets SSData, clears the
		/// status and shows a message.
		/// </summary>
		void OnOpenedSS(XmlNode node)
		{
			XmlElement attr = (XmlElement)node;

			SSData.SheetCount = Convert.ToInt32(attr.GetAttribute("sheets"));
			string result = attr.GetAttribute("result");

			if (SSData.SheetCount > 0)
			{
				DataSet ds = FileHistory.GetRecords(SSData.Filename, true);
				if (null != ds)
				{
					DataTableReader reader = ds.CreateDataReader();
					if (null != reader)
					{
						while (reader.Read())
						{
							int s = Convert.ToInt32(reader[FileHistoryDB.FieldSheetIdx].ToString());
							int c = Convert.ToInt32(reader[FileHistoryDB.FieldColTtl].ToString());
							int r = Convert.ToInt32(reader[FileHistoryDB.FieldRowTtl].ToString());

							SSData.SetSheetHdrs(s, c, r);
						}
						reader.Close();
					}
					ds.Dispose();
				}

				node = node.FirstChild;
				while (null != node)
				{
					if (node.Name == "sheet")
					{
						attr = (XmlElement)node;
						try
						{
							int idx = Convert.ToInt32(attr.GetAttribute("idx"));
							int rMic = Convert.ToInt32(attr.GetAttribute("r_mic"));
							int rMac = Convert.ToInt32(attr.GetAttribute("r_mac"));
							int cMic = Convert.ToInt32(attr.GetAttribute("c_mic"));
							int cMac = Convert.ToInt32(attr.GetAttribute("c_mac"));

							SSData.SetSheetData(node.InnerText, idx, rMic, rMac, cMic, cMac);
						}
						catch (Exception)
						{
						}
					}
					node = node.NextSibling;
				}
			}

			switch (result)
			{
				case "Ok":
					// Both header arguments are -1, so the first request carries no rt or ct
					// attributes.
					GetCell(SSData.Sheet, -1, -1);
					FormReader.ShowActiveControl(FormReader.enPresentationType.ValueChanged, true, true, false);
					break;
				case "OutOfMemory":
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.OutOfMemory, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
				case "WriteError":
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.WriteError, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
				case "LoadError":
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.LoadError, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
				case "UnsupportedContent":
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.UnsupportedContent, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
				case "TempFileFail":
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.TempFileFail, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
				case "NeedPassword":
					// The file name is copied into the dialog before Reset wipes it from SSData.
					PasswordDlg.Filename = SSData.Filename;
					SSData.Reset();
					SetStatus("");
					PasswordDlg.Show();
					break;
				case "BadPassword":
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.BadPassword, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
				default:
					SSData.Reset();
					SetStatus("");
					StandardDialogs.MsgBox.Show(Strings.UnknownResult, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(this.msg_done));
					break;
			}
		}

		void PasswordDlg_OnOk(object sender, EventArgs e)
		{
			// OnOpenedSS's Reset cleared the name; the retry opens the same file again.
			SSData.Set(PasswordDlg.Filename);
			// Retries the same file, this time sending the typed password as an attribute.
			SendOpenCmd(PasswordDlg.Filename, PasswordDlg.GetPassword());
		}

		/// <summary>
		/// Cancelling the password prompt shuts the service down and hides the viewer, like File
		/// Exit.
		/// </summary>
		void PasswordDlg_OnCancel(object sender, EventArgs e)
		{
			Exit();
		}

		/// <summary>
		/// Reads a cell element's children into the out values; unknown children are ignored. The
		/// defaults are an empty value, String type, row and column 0, no comment and null titles.
		/// A conversion failure stops the walk, so fields parsed before it keep their values and
		/// later ones keep the defaults. The note flag is true only when the text is exactly
		/// "true".
		/// </summary>
		void GetCell(XmlNode n, out string val, out DataType dt, out int r, out int c, out bool hasComment, out string rt, out string ct)
		{
			n = n.FirstChild;
			val = "";
			dt = DataType.String;
			r = 0;
			c = 0;
			hasComment = false;
			rt = null;
			ct = null;
			try
			{
				while (null != n)
				{
					switch (n.Name)
					{
						case "val":
							val = n.InnerText;
							break;
						case "type":
							dt = (DataType)Convert.ToInt32(n.InnerText);
							break;
						case "r":
							r = Convert.ToInt32(n.InnerText);
							break;
						case "c":
							c = Convert.ToInt32(n.InnerText);
							break;
						case "rt":
							rt = n.InnerText;
							break;
						case "ct":
							ct = n.InnerText;
							break;
						case "note":
							hasComment = n.InnerText == "true";
							break;
					}
					n = n.NextSibling;
				}
			}
			catch (Exception) { }
		}

		/// <summary>
		/// Announces the sheet name when the hit is on another sheet, and switches sheets only if
		/// SetSheet accepts the index. A conversion failure is caught, which can leave the sheet
		/// switched but the row or column unchanged.
		/// </summary>
		void UpdatePosition(XmlElement node)
		{
			if (null != node)
			{
				try
				{
					int s = Convert.ToInt32(node.GetAttribute("s"));
					if (SSData.Sheet.Idx != s)
					{
						Audio.SpeakerContent.speak(SSData.SheetName(s), null, false);
					}
					if (SSData.SetSheet(s))
					{
						SSData.Row = Convert.ToInt32(node.GetAttribute("r"));
						SSData.Col = Convert.ToInt32(node.GetAttribute("c"));
					}
				}
				catch (Exception) { }
			}
		}

	    /// <summary>
	    /// Shows one cell, with the rt and ct texts appended in brackets when present. Example: val
	    /// "42", rt "Total", ct "March" gives "42 [Total] [March]".
	    /// </summary>
	    void OnCell(XmlNode n)
		{
			string val;
			DataType dt;
			int r, c;
			bool hasComment;
			string rt, ct;

			GetCell(n, out val, out dt, out r, out c, out hasComment, out rt, out ct);

			StringBuilder sb = new StringBuilder();
			sb.Append(val);
			if (!String.IsNullOrEmpty(rt))
			{
				sb.Append(" [");
				sb.Append(rt);
				sb.Append("]");
			}
			if (!String.IsNullOrEmpty(ct))
			{
				sb.Append(" [");
				sb.Append(ct);
				sb.Append("]");
			}

			SetCell(r, c, sb.ToString(), hasComment);
			ShowCell();
		}

		/// <summary>
		/// Joins a row or column of cells into one text: RowSep goes between cells on different
		/// rows and ColSep between different columns on the same row. After each value a CellIdx is
		/// recorded at the current length plus half the separator length (integer division). The
		/// label runs from the first cell's reference to the last one's.
		/// </summary>
		void OnCells(XmlNode n)
		{
			StringBuilder sb = new StringBuilder();
			int prevRow = -1;
			int prevCol = -1;
			string val;
			DataType dt;
			int r = 0;
			int c = 0;
			bool hasComment;
			string rt, ct;
			int targetRow = -1;
			int targetCol = -1;
			int colSepLength = Strings.ColSep.Length / 2;
			n = n.FirstChild;
			while (null != n)
			{
				GetCell(n, out val, out dt, out r, out c, out hasComment, out rt, out ct);
				if (targetRow < 0)
			{
					targetRow = r;
				}
				if (targetCol < 0)
				{
					targetCol = c;
				}
				if (prevRow >= 0)
				{
					if (prevRow != r)
					{
						sb.Append(Strings.RowSep);
					}
					else if (prevCol >= 0 && prevCol != c)
					{
						sb.Append(Strings.ColSep);
					}
				}

				sb.Append(val);

				CellIdxList.Add(new CellIdx(r, c, sb.Length + colSepLength));

				prevRow = r;
				prevCol = c;

				n = n.NextSibling;
			}

			SetCell(targetRow, targetCol, r, c, sb.ToString());
			ShowCell();
		}

		/// <summary>
		/// The form and then the Cell box take focus, so FormReader presents Cell. The suppress
		/// flag is cleared first so this presentation is spoken.
		/// </summary>
		void ShowCell()
		{
			Focus();
			Cell.Focus();
			SuppressActivateMsg = false;
			FormReader.ShowActiveControl(FormReader.enPresentationType.ValueChanged, true, true, false);
		}

		void SetCell(int r, int c, string val, bool hasComment)
		{
			string locRow;
			string brlRow;
			GetCellLabel(r, c, out locRow, out brlRow);

			SetCell(locRow, brlRow, val, hasComment);
		}

		/// <summary>
		/// Range label, e.g. row 0 columns 0 to 2 gives braille "A1:C1" and speech "A 1:C 1".
		/// </summary>
		void SetCell(int r, int c, int r2, int c2, string val)
		{
			string locRow;
			string brlRow;
			GetCellLabel(r, c, out locRow, out brlRow);

			string locRow2;
			string brlRow2;
			GetCellLabel(r2, c2, out locRow2, out brlRow2);

			SetCell(locRow + ":" + locRow2, brlRow + ":" + brlRow2, val, false);
		}

		/// <summary>
		/// The braille label is the localized format with _CELL_ replaced, wrapped in CellHead and
		/// CellTail. The speech label is the plain spoken reference, or the comment template when
		/// the cell has a comment. Every call records what it shows for RecallLastCell.
		/// </summary>
		void SetCell(string label, string labelBrl, string text, bool hasComment)
		{
			string lineFmt = hasComment ? Strings.CellLabelWithComment : Strings.CellLabel;
			// Add symbols used by screen reader to adjust content display position.
			FormReader.clsLocData ld = FormReader[Cell];
			ld.braille = CellHead + lineFmt.Replace("_CELL_", labelBrl) + CellTail;
			if (hasComment)
			{
				ld.speech = Strings.CellHasComment.Replace("_LABEL_", label);
			}
			else
			{
				ld.speech = label;
			}

			Cell.Text = text;
			CellLabel.Text = labelBrl;

			LastLabel = label;
			LastLabelBrl = labelBrl;
			LastText = text;
			LastHasComment = hasComment;
		}

		void RecallLastCell()
		{
			SetCell(LastLabel, LastLabelBrl, LastText, LastHasComment);
		}

		/// <summary>
		/// Shows a status text in place of a cell. It clears CellIdxList and both labels, so the
		/// status is not read with a cell reference.
		/// </summary>
		void SetStatus(string status)
		{
			CellIdxList.Clear();
			FormReader.clsLocData ld = FormReader[Cell];
			ld.braille = "";
			ld.speech = "";
			Cell.Text = status;
			CellLabel.Text = "";
		}

		/// <summary>
		/// Turns zero-based indexes into a letter-and-number reference, with column letters in
		/// bijective base 26. Example: c=27 becomes 28; (27)%26=1 gives 'B' and c=1; (0)%26=0 gives
		/// 'A' and c=0. So r=4 gives braille "AB5" and speech "A B 5".
		/// </summary>
		void GetCellLabel(int r, int c, out string spk, out string brl)
		{
			StringBuilder sbSpk = new StringBuilder();
			StringBuilder sbBrl = new StringBuilder();

			++c;
			while (c > 0)
			{
				int base26 = (c - 1) % 26;
				char[] digit = {(char)('A'+base26)};
				sbBrl.Insert(0, digit);
				sbSpk.Insert(0, digit[0].ToString() + " ");
				c = (c - 1) / 26;
			}
			sbBrl.Append(r + 1);
			sbSpk.Append(r + 1);

			brl = sbBrl.ToString();
			spk = sbSpk.ToString();
		}

		/// <summary>
		/// Does nothing when there is no current sheet. Otherwise it requests that sheet's single
		/// current cell and silences the next speech output.
		/// </summary>
		void GetCell(Spreadsheet.SheetData sd, int rTtl, int cTtl)
		{
			if (null != sd)
			{
				SuppressActivateMsg = true;
				GetCells(sd.Idx, sd.Row, sd.Col, sd.Row, sd.Col, rTtl, cTtl);
			}
		}

		/// <summary>
		/// Negative bounds are raised to 0; for example, an empty sheet with CMac 0 yields c2 = -1,
		/// which becomes 0.
		/// </summary>
		void GetRow(int s, int r, int c, int c2)
		{
			if (r < 0)
			{
				r = 0;
			}
			if (c < 0)
			{
				c = 0;
			}
			if (c2 < 0)
			{
				c2 = 0;
			}
			SuppressActivateMsg = true;
			GetCells(s, r, c, r, c2, -1, -1);
		}

		void GetCol(int s, int c, int r, int r2)
		{
			if (c < 0)
			{
				c = 0;
			}
			if (r < 0)
			{
				r = 0;
			}
			if (r2 < 0)
			{
				r2 = 0;
			}
			SuppressActivateMsg = true;
			GetCells(s, r, c, r2, c, -1, -1);
		}

		/// <summary>
		/// Clears CellIdxList so positions from an earlier multi-cell reply are not applied to the
		/// next text. Header attributes are sent only when non-negative. The busy beep runs until a
		/// cell or cells reply stops it.
		/// </summary>
		void GetCells(int s, int r, int c, int r2, int c2, int rTtl, int cTtl)
		{
			CellIdxList.Clear();

			XmlDocument doc = new XmlDocument();
			XmlElement node = doc.CreateElement("get_cells");
			node.SetAttribute("s", s.ToString());
			node.SetAttribute("r", r.ToString());
			node.SetAttribute("c", c.ToString());
			node.SetAttribute("r2", r2.ToString());
			node.SetAttribute("c2", c2.ToString());
			if (rTtl >= 0)
			{
				node.SetAttribute("rt", rTtl.ToString());
			}
			if (cTtl >= 0)
			{
				node.SetAttribute("ct", cTtl.ToString());
			}
			BeepStart();
			SSViewerIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// The reply comes back as a note element handled in OnRxedMsg.
		/// </summary>
		void GetCellComment(int s, int r, int c)
		{
			XmlDocument doc = new XmlDocument();
			XmlElement node = doc.CreateElement("get_note");
			node.SetAttribute("s", s.ToString());
			node.SetAttribute("r", r.ToString());
			node.SetAttribute("c", c.ToString());
			BeepStart();
			SSViewerIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// Sends a bare element named by tag; null or empty data leaves it with no text.
		/// </summary>
		void IPCSend(string tag, string data)
		{
			XmlDocument doc = new XmlDocument();

			XmlElement node = doc.CreateElement(tag);
			if ((data != null) && (data.Length > 0))
			{
				XmlText text = doc.CreateTextNode(data);
				node.AppendChild(text);
			}
			SSViewerIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// The column is raised with no upper limit here; only moving left and up checks for zero.
		/// </summary>
		private void menuItemNextCell_Click(object sender, System.EventArgs e)
		{
			SSData.Col += 1;
			GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
		}

		/// <summary>
		/// Moving left from column 0 only beeps and sends no request.
		/// </summary>
		private void menuItemPrevCell_Click(object sender, System.EventArgs e)
		{
			if (SSData.Col > 0)
			{
				SSData.Col -= 1;
				GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
			}
			else
			{
				ErrorBeep();
			}
		}

		private void menuItemThisCell_Click(object sender, System.EventArgs e)
		{
			GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
		}

		private void menuItemDownCell_Click(object sender, System.EventArgs e)
		{
			SSData.Row += 1;
			GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
		}

		private void menuItemUpCell_Click(object sender, System.EventArgs e)
		{
			if (SSData.Row > 0)
			{
				SSData.Row -= 1;
				GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
			}
			else
			{
				ErrorBeep();
			}
		}

		private void menuItemFileOpen_Click(object sender, System.EventArgs e)
		{
			OpenFile.Show();
		}

		/// <summary>
		/// At the last sheet NextSheet returns false and only an error beep follows. Otherwise the
		/// sheet name, when present, is spoken before the cell request.
		/// </summary>
		private void menuItemNextSheet_Click(object sender, System.EventArgs e)
		{
			if (SSData.NextSheet())
			{
				if (!String.IsNullOrEmpty(SSData.Name))
				{
					Audio.SpeakerContent.speak(SSData.Name, null, false);
				}
				GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
			}
			else
			{
				ErrorBeep();
			}
		}

		private void menuItemPrevSheet_Click(object sender, System.EventArgs e)
		{
			if (SSData.PrevSheet())
			{
				if (!String.IsNullOrEmpty(SSData.Name))
				{
					Audio.SpeakerContent.speak(SSData.Name, null, false);
				}
				GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
			}
			else
			{
				ErrorBeep();
			}
		}

		/// <summary>
		/// The dialog is created on first use and kept, so its OkOk handler is attached only once.
		/// </summary>
		private void menuItemGotoCellRef_Click(object sender, System.EventArgs e)
		{
			if (null == GotoCellDlg)
			{
				GotoCellDlg = new GotoCell();
				GotoCellDlg.OnOk += new EventHandler(GotoCellDlg_OnOk);
			}
			GotoCellDlg.Show();
		}

		/// <summary>
		/// Writes row and column directly on the current SheetData and then requests that cell; an
		/// unparseable reference only beeps.
		/// </summary>
		private void GotoCellDlg_OnOk(object sender, EventArgs e)
		{
			if (null != GotoCellDlg)
			{
				int r;
				int c;
				if (GotoCellDlg.GetCell(out r, out c))
				{
					SSData.Sheet.Row = r;
					SSData.Sheet.Col = c;
					GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
				}
				else
				{
					ErrorBeep();
				}
			}
		}

		private void menuItemFileExit_Click(object sender, System.EventArgs e)
		{
			Exit();
		}

		/// <summary>
		/// "exit" is sent while the queues are still connected, then the connection is dropped. The
		/// form is hidden and SSData reset, so the next show starts with no file.
		/// </summary>
		void Exit()
		{
			IPCSend("exit", null);
			if (IPCConnected)
			{
				SSViewerIPC.Disconnect();
				IPCConnected = false;
			}
			this.Hide();
			SSData.Reset();
			SetStatus("");
		}

        /// <summary>
        /// Makes the current row the column-title row for this sheet and stores it per file and
        /// sheet in FileHistory. Example: at row 0, ColTtl becomes 0 and later cell requests carry
        /// ct="0". No cell is fetched here.
        /// </summary>
        private void menuItemColHdr_Click(object sender, System.EventArgs e)
		{
			SSData.ColTtl = SSData.Row;
			FileHistory.Update(SSData.Filename, SSData.Sheet.Idx, SSData.ColTtl, SSData.RowTtl);
		}

        /// <summary>
        /// Same as the column header, but stores the current column as the sheet's row-title
        /// column.
        /// </summary>
        private void menuItemRowHdr_Click(object sender, System.EventArgs e)
		{
			SSData.RowTtl = SSData.Col;
			FileHistory.Update(SSData.Filename, SSData.Sheet.Idx, SSData.ColTtl, SSData.RowTtl);
		}

        /// <summary>
        /// Both headers become -1 and are saved, then the cell is fetched again; -1 omits the
        /// header attributes, so titles disappear.
        /// </summary>
        private void menuItemClearHdrs_Click(object sender, System.EventArgs e)
		{
			SSData.ColTtl = -1;
			SSData.RowTtl = -1;
			FileHistory.Update(SSData.Filename, SSData.Sheet.Idx, SSData.ColTtl, SSData.RowTtl);
			GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
		}

		/// <summary>
		/// Moves down one row, puts the cursor at the first used column and requests columns CMic
		/// to CMac-1, since CMac is exclusive. Example: CMic 0 and CMac 5 request columns 0 to 4.
		/// </summary>
		private void menuItemNextRow_Click(object sender, System.EventArgs e)
		{
			SSData.Row += 1;
			SSData.Col = SSData.CMic;
			GetRow(SSData.Sheet.Idx, SSData.Row, SSData.CMic, SSData.CMac - 1);
		}

		private void menuItemPrevRow_Click(object sender, System.EventArgs e)
		{
			if (SSData.Row > 0)
			{
				SSData.Row -= 1;
				SSData.Col = SSData.CMic;
				GetRow(SSData.Sheet.Idx, SSData.Row, SSData.CMic, SSData.CMac - 1);
			}
			else
			{
				ErrorBeep();
			}
		}

		private void menuItemThisRow_Click(object sender, System.EventArgs e)
		{
			GetRow(SSData.Sheet.Idx, SSData.Row, SSData.CMic, SSData.CMac - 1);
		}

		private void menuItemFirstRow_Click(object sender, System.EventArgs e)
		{
			SSData.Row = SSData.RMic;
			SSData.Col = SSData.CMic;
			GetRow(SSData.Sheet.Idx, SSData.Row, SSData.CMic, SSData.CMac - 1);
		}

		/// <summary>
		/// RMac is exclusive, so RMac-1 is the last used row.
		/// </summary>
		private void menuItemLastRow_Click(object sender, System.EventArgs e)
		{
			SSData.Row = SSData.RMac - 1;
			SSData.Col = SSData.CMic;
			GetRow(SSData.Sheet.Idx, SSData.Row, SSData.CMic, SSData.CMac - 1);
		}

		/// <summary>
		/// The Info dialog is created once with the sheet-name label text and refreshed from SSData
		/// on each open.
		/// </summary>
		private void menuItemFileInfo_Click(object sender, System.EventArgs e)
		{
			if (null == SSData)
			{
				StandardDialogs.MsgBox.Show(Strings.NoInfoMsg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
			}
			else
			{
				if (null == InfoDlg)
				{
					InfoDlg = new Info(Strings.SheetNameStr);
				}
				InfoDlg.SetInfo(SSData);
				InfoDlg.Show();
			}
		}

		/// <summary>
		/// The save dialog opens in the loaded file's directory, suggesting its base name; with no
		/// file loaded it only beeps.
		/// </summary>
		private void menuItemFileSaveTxt_Click(object sender, System.EventArgs e)
		{
			if (!String.IsNullOrEmpty(SSData.Filename))
			{
				SaveAs.Directory = Path.GetDirectoryName(SSData.Filename);
				SaveAs.Show(Path.GetFileNameWithoutExtension(SSData.Filename));
			}
			else
			{
				ErrorBeep();
			}
		}

		void SaveAs_done(StandardDialogs.SaveAsDlg.enButton result, String fullname)
		{
			if (result == StandardDialogs.SaveAsDlg.enButton.BtSave)
			{
				// Speech is silenced, and the cell area shows the wait status until save_succeeded
				// or save_failed brings the last cell back.
				SuppressActivateMsg = true;
				SetStatus(Strings.SaveWaitMsg);
				KeepAwakeTimer.On(); // stop the device from falling asleep while we are opening a file, for instance
				BeepStart();
				// Removes ? : * " < > | from the chosen path. The directory separators stay, so the
				// directory is kept.
				SendSave(Regex.Replace(fullname, @"[?:*""<>|]", ""));
			}
		}

		/// <summary>
		/// The cell separator is the localized SaveTxtCellSep string, and the target path goes in
		/// as text.
		/// </summary>
		void SendSave(string filename)
		{
			XmlDocument doc = new XmlDocument();
			XmlElement node = doc.CreateElement("save");
			node.SetAttribute("cell_sep", Strings.SaveTxtCellSep);
			if ((filename != null) && (filename.Length > 0))
			{
				XmlText text = doc.CreateTextNode(filename);
				node.AppendChild(text);
			}
			SSViewerIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// Moves right one column, puts the cursor at the first used row and requests rows RMic to
		/// RMac-1.
		/// </summary>
		private void menuItemNextCol_Click(object sender, System.EventArgs e)
		{
			SSData.Col += 1;
			SSData.Row = SSData.RMic;
			GetCol(SSData.Sheet.Idx, SSData.Col, SSData.RMic, SSData.RMac - 1);
		}

		private void menuItemPrevCol_Click(object sender, System.EventArgs e)
		{
			if (SSData.Col > 0)
			{
				SSData.Col -= 1;
				SSData.Row = SSData.RMic;
				GetCol(SSData.Sheet.Idx, SSData.Col, SSData.RMic, SSData.RMac - 1);
			}
			else
			{
				ErrorBeep();
			}
		}

		private void menuItemThisCol_Click(object sender, System.EventArgs e)
		{
			GetCol(SSData.Sheet.Idx, SSData.Col, SSData.RMic, SSData.RMac - 1);
		}

		private void menuItemFirstCol_Click(object sender, System.EventArgs e)
		{
			SSData.Col = SSData.CMic;
			SSData.Row = SSData.RMic;
			GetCol(SSData.Sheet.Idx, SSData.Col, SSData.RMic, SSData.RMac - 1);
		}

		private void menuItemLastCol_Click(object sender, System.EventArgs e)
		{
			SSData.Col = SSData.CMac - 1;
			SSData.Row = SSData.RMic;
			GetCol(SSData.Sheet.Idx, SSData.Col, SSData.RMic, SSData.RMac - 1);
		}

		/// <summary>
		/// One Find dialog is created and kept, so Repeat Search works with the same dialog as New
		/// Search.
		/// </summary>
		private void menuItemFindNew_Click(object sender, System.EventArgs e)
		{
			if (null == FindDlg)
			{
				FindDlg = new Find(this);
			}
			FindDlg.New();
		}

		private void menuItemFindRepeat_Click(object sender, System.EventArgs e)
		{
			if (null == FindDlg)
			{
				FindDlg = new Find(this);
			}
			FindDlg.Repeat();
		}

		/// <summary>
		/// The sheet list is reloaded from SSData each time, so it matches the currently open file.
		/// </summary>
		private void menuItemGotoSheetByName_Click(object sender, System.EventArgs e)
		{
			if (null == GotoSheetDlg)
			{
				GotoSheetDlg = new GotoSheet();
				GotoSheetDlg.OnOk += new EventHandler(GotoSheetDlg_OnOk);
			}
			GotoSheetDlg.AddSheets(SSData);
			GotoSheetDlg.Show();
		}

		private void GotoSheetDlg_OnOk(object sender, EventArgs e)
		{
			if (null != GotoSheetDlg)
			{
				int s = 0;
				if (GotoSheetDlg.GetSheet(out s))
				{
					SSData.SetSheet(s);
					GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
				}
				else
				{
					ErrorBeep();
				}
			}
		}

		void menuItemGetComment_Click(object sender, EventArgs e)
		{
			GetCellComment(SSData.Sheet.Idx, SSData.Row, SSData.Col);
		}

		void menuItemSettings_Click(object sender, EventArgs e)
		{
			if (null == SettingsDlg)
			{
				SettingsDlg = new Settings();
				SettingsDlg.OnOk += new EventHandler(SettingsDlg_OnOk);
			}
			SettingsDlg.ShowCellCommentNotify = Settings.CellCommentNotification;
			SettingsDlg.Show();
		}

		/// <summary>
		/// Acts only when the value changed. Save triggers SettingsSavedNotification, which resends
		/// the flag, and the current cell is then fetched again so its label reflects the new
		/// setting.
		/// </summary>
		void SettingsDlg_OnOk(object sender, EventArgs e)
		{
			if (SettingsDlg.ShowCellCommentNotify != Settings.CellCommentNotification)
			{
				Settings.CellCommentNotification = SettingsDlg.ShowCellCommentNotify;
				Settings.Save();
				GetCell(SSData.Sheet, SSData.RowTtl, SSData.ColTtl);
			}
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only managed designer components are disposed, and only when called with disposing
			// true.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItemMenu = new System.Windows.Forms.MenuItem();
			this.menuItemFile = new System.Windows.Forms.MenuItem();
			this.menuItemFileOpen = new System.Windows.Forms.MenuItem();
			this.menuItemFileSaveTxt = new System.Windows.Forms.MenuItem();
			this.menuItemFileInfo = new System.Windows.Forms.MenuItem();
			this.menuItemFileExit = new System.Windows.Forms.MenuItem();
			this.menuItemGoto = new System.Windows.Forms.MenuItem();
			this.menuItemGotoCell = new System.Windows.Forms.MenuItem();
			this.menuItemNextCell = new System.Windows.Forms.MenuItem();
			this.menuItemPrevCell = new System.Windows.Forms.MenuItem();
			this.menuItemThisCell = new System.Windows.Forms.MenuItem();
			this.menuItemDownCell = new System.Windows.Forms.MenuItem();
			this.menuItemUpCell = new System.Windows.Forms.MenuItem();
			this.menuItemGotoCellRef = new System.Windows.Forms.MenuItem();
			this.menuItemGotoRow = new System.Windows.Forms.MenuItem();
			this.menuItemNextRow = new System.Windows.Forms.MenuItem();
			this.menuItemPrevRow = new System.Windows.Forms.MenuItem();
			this.menuItemThisRow = new System.Windows.Forms.MenuItem();
			this.menuItemFirstRow = new System.Windows.Forms.MenuItem();
			this.menuItemLastRow = new System.Windows.Forms.MenuItem();
			this.menuItemGotoCol = new System.Windows.Forms.MenuItem();
			this.menuItemNextCol = new System.Windows.Forms.MenuItem();
			this.menuItemPrevCol = new System.Windows.Forms.MenuItem();
			this.menuItemThisCol = new System.Windows.Forms.MenuItem();
			this.menuItemFirstCol = new System.Windows.Forms.MenuItem();
			this.menuItemLastCol = new System.Windows.Forms.MenuItem();
			this.menuItemGotoSheet = new System.Windows.Forms.MenuItem();
			this.menuItemNextSheet = new System.Windows.Forms.MenuItem();
			this.menuItemPrevSheet = new System.Windows.Forms.MenuItem();
			this.menuItemGotoSheetByName = new System.Windows.Forms.MenuItem();
			this.menuItemFind = new System.Windows.Forms.MenuItem();
			this.menuItemFindNew = new System.Windows.Forms.MenuItem();
			this.menuItemFindRepeat = new System.Windows.Forms.MenuItem();
			this.menuItemTools = new System.Windows.Forms.MenuItem();
			this.menuItemColHdr = new System.Windows.Forms.MenuItem();
			this.menuItemRowHdr = new System.Windows.Forms.MenuItem();
			this.menuItemClearHdrs = new System.Windows.Forms.MenuItem();
			this.menuItemGetComment = new System.Windows.Forms.MenuItem();
			this.SSViewerIPC = new IPCControl.IPC();
			this.CellLabel = new System.Windows.Forms.Label();
			this.Cell = new Pronto.Controls.TextBox();
			this.menuItemSettings = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItemMenu);
			// 
			// menuItemMenu
			// 
			this.menuItemMenu.MenuItems.Add(this.menuItemFile);
			this.menuItemMenu.MenuItems.Add(this.menuItemGoto);
			this.menuItemMenu.MenuItems.Add(this.menuItemFind);
			this.menuItemMenu.MenuItems.Add(this.menuItemTools);
			this.menuItemMenu.Text = "Menu";
			// 
			// menuItemFile
			// 
			this.menuItemFile.MenuItems.Add(this.menuItemFileOpen);
			this.menuItemFile.MenuItems.Add(this.menuItemFileSaveTxt);
			this.menuItemFile.MenuItems.Add(this.menuItemFileInfo);
			this.menuItemFile.MenuItems.Add(this.menuItemFileExit);
			this.menuItemFile.Text = "File";
			// 
			// menuItemFileOpen
			// 
			this.menuItemFileOpen.Text = "Open";
			this.menuItemFileOpen.Click += new System.EventHandler(this.menuItemFileOpen_Click);
			// 
			// menuItemFileSaveTxt
			// 
			this.menuItemFileSaveTxt.Text = "Save As Text File";
			this.menuItemFileSaveTxt.Click += new System.EventHandler(this.menuItemFileSaveTxt_Click);
			// 
			// menuItemFileInfo
			// 
			this.menuItemFileInfo.Text = "Information";
			this.menuItemFileInfo.Click += new System.EventHandler(this.menuItemFileInfo_Click);
			// 
			// menuItemFileExit
			// 
			this.menuItemFileExit.Text = "Exit";
			this.menuItemFileExit.Click += new System.EventHandler(this.menuItemFileExit_Click);
			// 
			// menuItemGoto
			// 
			this.menuItemGoto.MenuItems.Add(this.menuItemGotoCell);
			this.menuItemGoto.MenuItems.Add(this.menuItemGotoRow);
			this.menuItemGoto.MenuItems.Add(this.menuItemGotoCol);
			this.menuItemGoto.MenuItems.Add(this.menuItemGotoSheet);
			this.menuItemGoto.Text = "Go To";
			// 
			// menuItemGotoCell
			// 
			this.menuItemGotoCell.MenuItems.Add(this.menuItemNextCell);
			this.menuItemGotoCell.MenuItems.Add(this.menuItemPrevCell);
			this.menuItemGotoCell.MenuItems.Add(this.menuItemThisCell);
			this.menuItemGotoCell.MenuItems.Add(this.menuItemDownCell);
			this.menuItemGotoCell.MenuItems.Add(this.menuItemUpCell);
			this.menuItemGotoCell.MenuItems.Add(this.menuItemGotoCellRef);
			this.menuItemGotoCell.Text = "Cell";
			// 
			// menuItemNextCell
			// 
			this.menuItemNextCell.Text = "Next Cell";
			this.menuItemNextCell.Click += new System.EventHandler(this.menuItemNextCell_Click);
			// 
			// menuItemPrevCell
			// 
			this.menuItemPrevCell.Text = "Previous Cell";
			this.menuItemPrevCell.Click += new System.EventHandler(this.menuItemPrevCell_Click);
			// 
			// menuItemThisCell
			// 
			this.menuItemThisCell.Text = "Read Current Cell";
			this.menuItemThisCell.Click += new System.EventHandler(this.menuItemThisCell_Click);
			// 
			// menuItemDownCell
			// 
			this.menuItemDownCell.Text = "Down Column";
			this.menuItemDownCell.Click += new System.EventHandler(this.menuItemDownCell_Click);
			// 
			// menuItemUpCell
			// 
			this.menuItemUpCell.Text = "Up Column";
			this.menuItemUpCell.Click += new System.EventHandler(this.menuItemUpCell_Click);
			// 
			// menuItemGotoCellRef
			// 
			this.menuItemGotoCellRef.Text = "Go To Cell By Reference";
			this.menuItemGotoCellRef.Click += new System.EventHandler(this.menuItemGotoCellRef_Click);
			// 
			// menuItemGotoRow
			// 
			this.menuItemGotoRow.MenuItems.Add(this.menuItemNextRow);
			this.menuItemGotoRow.MenuItems.Add(this.menuItemPrevRow);
			this.menuItemGotoRow.MenuItems.Add(this.menuItemThisRow);
			this.menuItemGotoRow.MenuItems.Add(this.menuItemFirstRow);
			this.menuItemGotoRow.MenuItems.Add(this.menuItemLastRow);
			this.menuItemGotoRow.Text = "Row";
			// 
			// menuItemNextRow
			// 
			this.menuItemNextRow.Text = "Next Row";
			this.menuItemNextRow.Click += new System.EventHandler(this.menuItemNextRow_Click);
			// 
			// menuItemPrevRow
			// 
			this.menuItemPrevRow.Text = "Previous Row";
			this.menuItemPrevRow.Click += new System.EventHandler(this.menuItemPrevRow_Click);
			// 
			// menuItemThisRow
			// 
			this.menuItemThisRow.Text = "Read Current Row";
			this.menuItemThisRow.Click += new System.EventHandler(this.menuItemThisRow_Click);
			// 
			// menuItemFirstRow
			// 
			this.menuItemFirstRow.Text = "First Row";
			this.menuItemFirstRow.Click += new System.EventHandler(this.menuItemFirstRow_Click);
			// 
			// menuItemLastRow
			// 
			this.menuItemLastRow.Text = "Last Row";
			this.menuItemLastRow.Click += new System.EventHandler(this.menuItemLastRow_Click);
			// 
			// menuItemGotoCol
			// 
			this.menuItemGotoCol.MenuItems.Add(this.menuItemNextCol);
			this.menuItemGotoCol.MenuItems.Add(this.menuItemPrevCol);
			this.menuItemGotoCol.MenuItems.Add(this.menuItemThisCol);
			this.menuItemGotoCol.MenuItems.Add(this.menuItemFirstCol);
			this.menuItemGotoCol.MenuItems.Add(this.menuItemLastCol);
			this.menuItemGotoCol.Text = "Column";
			// 
			// menuItemNextCol
			// 
			this.menuItemNextCol.Text = "Next Column";
			this.menuItemNextCol.Click += new System.EventHandler(this.menuItemNextCol_Click);
			// 
			// menuItemPrevCol
			// 
			this.menuItemPrevCol.Text = "Previous Column";
			this.menuItemPrevCol.Click += new System.EventHandler(this.menuItemPrevCol_Click);
			// 
			// menuItemThisCol
			// 
			this.menuItemThisCol.Text = "Read Current Column";
			this.menuItemThisCol.Click += new System.EventHandler(this.menuItemThisCol_Click);
			// 
			// menuItemFirstCol
			// 
			this.menuItemFirstCol.Text = "First Column";
			this.menuItemFirstCol.Click += new System.EventHandler(this.menuItemFirstCol_Click);
			// 
			// menuItemLastCol
			// 
			this.menuItemLastCol.Text = "Last Column";
			this.menuItemLastCol.Click += new System.EventHandler(this.menuItemLastCol_Click);
			// 
			// menuItemGotoSheet
			// 
			this.menuItemGotoSheet.MenuItems.Add(this.menuItemNextSheet);
			this.menuItemGotoSheet.MenuItems.Add(this.menuItemPrevSheet);
			this.menuItemGotoSheet.MenuItems.Add(this.menuItemGotoSheetByName);
			this.menuItemGotoSheet.Text = "Sheet";
			// 
			// menuItemNextSheet
			// 
			this.menuItemNextSheet.Text = "Next Sheet";
			this.menuItemNextSheet.Click += new System.EventHandler(this.menuItemNextSheet_Click);
			// 
			// menuItemPrevSheet
			// 
			this.menuItemPrevSheet.Text = "Previous Sheet";
			this.menuItemPrevSheet.Click += new System.EventHandler(this.menuItemPrevSheet_Click);
			// 
			// menuItemGotoSheetByName
			// 
			this.menuItemGotoSheetByName.Text = "Go To Sheet By Name";
			this.menuItemGotoSheetByName.Click += new System.EventHandler(this.menuItemGotoSheetByName_Click);
			// 
			// menuItemFind
			// 
			this.menuItemFind.MenuItems.Add(this.menuItemFindNew);
			this.menuItemFind.MenuItems.Add(this.menuItemFindRepeat);
			this.menuItemFind.Text = "Search";
			// 
			// menuItemFindNew
			// 
			this.menuItemFindNew.Text = "New Search";
			this.menuItemFindNew.Click += new System.EventHandler(this.menuItemFindNew_Click);
			// 
			// menuItemFindRepeat
			// 
			this.menuItemFindRepeat.Text = "Repeat Search";
			this.menuItemFindRepeat.Click += new System.EventHandler(this.menuItemFindRepeat_Click);
			// 
			// menuItemTools
			// 
			this.menuItemTools.MenuItems.Add(this.menuItemColHdr);
			this.menuItemTools.MenuItems.Add(this.menuItemRowHdr);
			this.menuItemTools.MenuItems.Add(this.menuItemClearHdrs);
			this.menuItemTools.MenuItems.Add(this.menuItemGetComment);
			this.menuItemTools.MenuItems.Add(this.menuItemSettings);
			this.menuItemTools.Text = "Tools";
			// 
			// menuItemColHdr
			// 
			this.menuItemColHdr.Text = "Set Current Row As Column Header";
			this.menuItemColHdr.Click += new System.EventHandler(this.menuItemColHdr_Click);
			// 
			// menuItemRowHdr
			// 
			this.menuItemRowHdr.Text = "Set Current Column As Row Header";
			this.menuItemRowHdr.Click += new System.EventHandler(this.menuItemRowHdr_Click);
			// 
			// menuItemClearHdrs
			// 
			this.menuItemClearHdrs.Text = "Clear Current Sheet Headers";
			this.menuItemClearHdrs.Click += new System.EventHandler(this.menuItemClearHdrs_Click);
			// 
			// menuItemGetComment
			// 
			this.menuItemGetComment.Text = "Read Current Cell Comment";
			this.menuItemGetComment.Click += new System.EventHandler(this.menuItemGetComment_Click);
			// 
			// SSViewerIPC
			// 
			this.SSViewerIPC.Enabled = false;
			this.SSViewerIPC.Location = new System.Drawing.Point(3, 156);
			this.SSViewerIPC.Name = "SSViewerIPC";
			this.SSViewerIPC.Size = new System.Drawing.Size(312, 16);
			this.SSViewerIPC.TabIndex = 0;
			this.SSViewerIPC.TabStop = false;
			this.SSViewerIPC.Visible = false;
			// 
			// CellLabel
			// 
			this.CellLabel.Location = new System.Drawing.Point(3, 66);
			this.CellLabel.Name = "CellLabel";
			this.CellLabel.Size = new System.Drawing.Size(42, 20);
			this.CellLabel.Text = "A1:";
			// 
			// Cell
			// 
			this.Cell.Location = new System.Drawing.Point(51, 66);
			this.Cell.Name = "Cell";
			this.Cell.ReadOnly = true;
			this.Cell.Size = new System.Drawing.Size(264, 23);
			this.Cell.TabIndex = 2;
			this.Cell.UseReadingVoiceForContent = true;
			// 
			// menuItemSettings
			// 
			this.menuItemSettings.Text = "Settings";
			this.menuItemSettings.Click += new System.EventHandler(this.menuItemSettings_Click);
			// 
			// SSViewer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(318, 175);
			this.ControlBox = false;
			this.Controls.Add(this.Cell);
			this.Controls.Add(this.CellLabel);
			this.Controls.Add(this.SSViewerIPC);
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.MinimizeBox = false;
			this.Name = "SSViewer";
			this.Text = "SSViewer";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
