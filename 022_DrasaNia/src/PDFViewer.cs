/*
 * Runs a front-end form that drives a separate converter process, "pdfconvert.exe" started in
 * viewer mode, through the IPC control PDFViewerIPC. User actions become small XML elements that
 * are either sent with PDFViewerIPC.Send or written into the control's Text property. Replies from
 * the service arrive in OnRxedMsg, which dispatches on the name of the root element. ShowViewer
 * has to find or start the service and connect before any sent command can reach it. Filename,
 * PageCount, CopyProtected, HasBookmarks and IPCConnected hold the current document and connection
 * state. KeepAwakeTimer and the busy beep are switched on when a long operation starts and off
 * when its reply arrives.
 */
namespace DrasaNia
{
	using System;
	using System.Collections;
	using System.Diagnostics;
	using System.Drawing;
	using System.IO;
	using System.Runtime.InteropServices;
	using System.Text;
	using System.Threading;
	using System.Windows.Forms;
	using System.Xml;
	using IPCControl;
	using Pronto;
	using Pronto.StandardDialogs;

	public class PDFViewer : System.Windows.Forms.Form
	{
		/// <summary>
		/// Placeholder in localized messages; DisplayFilenameMessage swaps it for the opened file's
		/// name.
		/// </summary>
		const string fileParameter = "__FILE__";

		/// <summary>
		/// Full path of the current PDF. Empty means no document, which makes ShowViewer open the
		/// file dialog and lets OpenFile_done hide the form on cancel; Exit clears it again.
		/// </summary>
		string Filename = "";
		Pronto.AppManager AppManager;
		Pronto.FormReader FormReader;
		public PDFViewer_Strings Strings;
		public PDFViewer_Settings SettingsStore;
		/// <summary>
		/// True only after Connect succeeded. ShowViewer drops it when it had to start a new
		/// service, because any older connection then points at a window that no longer exists.
		/// </summary>
		bool IPCConnected;
		Pronto.StandardDialogs.OpenFileDlg OpenFile;
		Pronto.StandardDialogs.SaveAsDlg SaveAs;
		Find FindDlg;
		Password PasswordDlg;
		Bookmarks BookmarksDlg;
		GotoPage GotoPageDlg;
		Settings SettingsDlg;
		/// <summary>
		/// Starts true so the first activation speaks nothing. It is set before dialogs and message
		/// boxes so that focus returning to the form does not repeat the focus announcement, and
		/// PDFViewer_Activated clears it after every activation.
		/// </summary>
		public bool SuppressActivateMsg = true;
		/// <summary>
		/// Page count from the last open_result. It is 0 until an open succeeds and is reset to 0
		/// by every SendOpenCmd, so GotoPageDlg_OnOk rejects every number while no document is
		/// loaded.
		/// </summary>
		int PageCount;
		/// <summary>
		/// Set only by OnOpenedPDF for the result code "OkAndHasCopyProtect"; shown by the
		/// Information menu item.
		/// </summary>
		bool CopyProtected;
		bool HasBookmarks;
		public KeepAwake KeepAwakeTimer;

		private System.ComponentModel.IContainer components;
		private IPCControl.IPC PDFViewerIPC;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItemMenu;
		private System.Windows.Forms.MenuItem menuItemFile;
		private System.Windows.Forms.MenuItem menuItemFileOpen;
		private System.Windows.Forms.MenuItem menuItemGoto;
		private System.Windows.Forms.MenuItem menuItemGotoSentence;
		private System.Windows.Forms.MenuItem menuItemGotoParagraph;
		private System.Windows.Forms.MenuItem menuItemNextSentence;
		private System.Windows.Forms.MenuItem menuItemPrevSentence;
		private System.Windows.Forms.MenuItem menuItemNextParagraph;
		private System.Windows.Forms.MenuItem menuItemPrevParagraph;
		private System.Windows.Forms.MenuItem menuItemGotoPage;
		private System.Windows.Forms.MenuItem menuItemNextPage;
		private System.Windows.Forms.MenuItem menuItemPrevPage;
		private System.Windows.Forms.MenuItem menuItemGotoBookmarks;
		private System.Windows.Forms.MenuItem menuItemSave;
		private System.Windows.Forms.MenuItem menuItemFind;
		private System.Windows.Forms.MenuItem menuItemFindNew;
		private System.Windows.Forms.MenuItem menuItemFindRepeat;
		private System.Windows.Forms.MenuItem menuItemGotoPageNumber;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.MenuItem menuItemFileInfo;
		private System.Windows.Forms.MenuItem menuItemTools;
		private System.Windows.Forms.MenuItem menuItemToolsStartReading;
		private System.Windows.Forms.MenuItem menuItemToolsStopReading;
		private System.Windows.Forms.MenuItem menuItemEdit;
		private System.Windows.Forms.MenuItem menuItemEditMarkBlock;
		private System.Windows.Forms.MenuItem menuItemEditCopy;
		private System.Windows.Forms.MenuItem menuItemEditMarkAll;
		private System.Windows.Forms.MenuItem menuItemGotoDoc;
		private System.Windows.Forms.MenuItem menuItemGotoDocTop;
		private System.Windows.Forms.MenuItem menuItemGotoDocEnd;
		private System.Windows.Forms.MenuItem menuItemGotoLink;
		private System.Windows.Forms.MenuItem menuItemNextLink;
		private System.Windows.Forms.MenuItem menuItemPrevLink;
		private System.Windows.Forms.MenuItem menuItemCurSentence;
		private System.Windows.Forms.MenuItem menuItemGotoChar;
		private System.Windows.Forms.MenuItem menuItemNextChar;
		private System.Windows.Forms.MenuItem menuItemPrevChar;
		private System.Windows.Forms.MenuItem menuItemCurChar;
		private System.Windows.Forms.MenuItem menuItemGotoWord;
		private System.Windows.Forms.MenuItem menuItemNextWord;
		private System.Windows.Forms.MenuItem menuItemPrevWord;
		private System.Windows.Forms.MenuItem menuItemCurWord;
		private System.Windows.Forms.MenuItem menuItemCurParagraph;
		private System.Windows.Forms.MenuItem menuItemQueryPos;
		private System.Windows.Forms.MenuItem menuItemGotoLine;
		private System.Windows.Forms.MenuItem menuItemNextLine;
		private System.Windows.Forms.MenuItem menuItemPrevLine;
		private System.Windows.Forms.MenuItem menuItemCurLine;
		private System.Windows.Forms.MenuItem menuItemGotoBookmark;
		private System.Windows.Forms.MenuItem menuItemNextBookmark;
		private System.Windows.Forms.MenuItem menuItemPrevBookmark;
		private System.Windows.Forms.MenuItem menuItemEditUnmark;
		private System.Windows.Forms.MenuItem menuItemToolsSettings;

		public PDFViewer()
		{
			//
			// 必須：此呼叫為 Windows Form 設計工具所必須
			//
			InitializeComponent();
			// Losing focus stops speech reading, and regaining it may announce the viewer.
			Deactivate += new EventHandler( this.PDFViewer_Deactivate );
			Activated += new EventHandler( this.PDFViewer_Activated );

			Strings = new PDFViewer_Strings();
			SettingsStore = new PDFViewer_Settings();
			AppManager = new Pronto.AppManager( this );
			// Adds the app's entry to the shared menu; a click on it reaches
			// AppManager_On_MenuItemClick.
			AppManager.AddMenuItem( "PDF Viewer", Pronto.AppManager.MenuSection.main, 1000 );
			FormReader = new Pronto.FormReader( this, false );
			// Control texts, the Strings fields and the user settings in SettingsStore are all
			// read from the same PDFViewer.xml.
			FormReader.LocalizeControls( @"PDFViewer.xml", null );
			FormReader.LocalizeStrings( Strings, @"PDFViewer.xml", "" );
			Pronto.FormReader.ReadUserData( SettingsStore, @"PDFViewer.xml", "" );
			AppManager.On_MenuItemClick += new Pronto.AppManager.On_MenuItemClickEventHandler( AppManager_On_MenuItemClick );
			AppManager.On_FileOffered += new Pronto.AppManager.On_FileOfferedEventHandler( AppManager_On_FileOffered );
			FormReader.ON_MenuOpened += new Pronto.FormReader.ON_MenuOpenedEventHandler( FormReader_ON_MenuOpened );
			FormReader.ON_MenuClosed += new Pronto.FormReader.ON_MenuClosedEventHandler( FormReader_ON_MenuClosed );

			OpenFile = new Pronto.StandardDialogs.OpenFileDlg();
			OpenFile.done += new Pronto.StandardDialogs.OpenFileDlg.doneEventHandler( OpenFile_done );
			// The open dialog lists only PDF files.
			OpenFile.FileFilter.FileSearchPattern = "*.pdf";

			PasswordDlg = new Password( this );
			PasswordDlg.OnOk += new EventHandler( PasswordDlg_OnOk );

			GotoPageDlg = new GotoPage( this );
			GotoPageDlg.OnOk += new EventHandler( GotoPageDlg_OnOk );

			SettingsDlg = new Settings( this );
			SettingsDlg.OnOk += new EventHandler( SettingsDlg_OnOk );

			SaveAs = new Pronto.StandardDialogs.SaveAsDlg();
			SaveAs.done += new Pronto.StandardDialogs.SaveAsDlg.doneEventHandler( SaveAs_done );
			SaveAs.OverwritePrompt_SaveButton = true;
			// The save dialog suggests a .txt name and prompts before overwriting, matching the
			// "Save As Text File" command.
			SaveAs.DefaultExt = "txt";

			KeepAwakeTimer = new KeepAwake( AppManager );
		}

		private void FormReader_ON_MenuOpened()
		{
			// Stops reading as soon as a menu opens so the menu's own speech is not talked over.
			StopReading();
		}

		private void FormReader_ON_MenuClosed( bool manually )
		{
			// Only a menu closed by the user re-announces the main window; a menu closed by a
			// command stays silent.
			if ( manually )
			{
				SpeakMainWndFocusMsg();
			}
		}

		private void PDFViewer_Deactivate( object sender, EventArgs e )
		{
			StopReading();
		}

		private void PDFViewer_Activated( object sender, EventArgs e )
		{
			if ( !SuppressActivateMsg )
			{
				SpeakMainWndFocusMsg();
			}
			SuppressActivateMsg = false;
		}

		// called when a user clicks on a file of my supported types
		private void AppManager_On_FileOffered( string SelectedFile, ArrayList MarkedFiles, ref bool consumed )
		{
			// The extension is lowered before comparing, so "REPORT.PDF" is taken as well.
			string ext = Pronto.Strings.Pathes.get_ext( SelectedFile ).ToLower();
			if ( ext == "pdf" )
			{
				// Setting consumed tells AppManager this app handled the file, so it is not
				// offered elsewhere.
				consumed = true;
				Filename = SelectedFile;
				if ( IPCConnected )
				{
					// Clears the old document's text only while a connection exists; SendOpenCmd
					// clears the display again anyway.
					SetDisplay( "" );
				}
				// Passing false keeps ShowViewer from prompting or announcing, since Filename is
				// already set and the open_new command follows at once.
				ShowViewer( false );
				SendOpenCmd( SelectedFile, "", true );
			}
		}

		// called when a user clicks on my app's menu item
		private void AppManager_On_MenuItemClick( MenuItem mi )
		{
			ShowViewer( true );
		}

		/// <summary>
		/// Finds the service window by title and, if it is absent, starts the converter and waits
		/// for it. It then connects if needed and shows the form. With no document it opens the
		/// file dialog; when called from the menu it announces the current file.
		/// </summary>
		public void ShowViewer( bool openedFromMenu )
		{
			SuppressActivateMsg = true;

			IntPtr ptrNull = new IntPtr( 0 );
			// FindWindow matches the window title only; a zero handle means no service window
			// exists.
			IntPtr mainWndHandle = Win32Api.FindWindow( null, "PDF Viewer Service" );
			if ( mainWndHandle == ptrNull )
			{
				// service is not started, start it
				Process p = null;

				try
				{
					// The converter executable is expected in the same directory as this assembly.
					string path = System.IO.Path.GetDirectoryName( System.Reflection.Assembly.GetExecutingAssembly().ManifestModule.FullyQualifiedName );
					p = new Process();
					p.StartInfo.FileName = Path.Combine( path, "pdfconvert.exe" );
					p.StartInfo.Arguments = "<pdf mode=\"viewer\" />";
					p.Start();
					// Disposing the Process object only releases the local handle; the started
					// process keeps running.
					p.Dispose();
				}
				catch ( Exception )
				{
					if ( p != null )
					{
						p.Dispose();
					}
					// msg_done hides the form once the user closes the error box.
					MsgBox.Show( Strings.FailedToStart, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone( msg_done ) );
					return;
				}

				// wait for it to start
				for ( int t = 0; t < 40; t++ )
				{
					mainWndHandle = Win32Api.FindWindow( null, "PDF Viewer Service" );
					if ( mainWndHandle != ptrNull )
					{
						break;
					}
					Thread.Sleep(50);
				}

				// reset connection
				if ( IPCConnected )
				{
					// A freshly started service cannot be using the old queues, so the old
					// connection is closed and rebuilt below.
					PDFViewerIPC.Disconnect();
					IPCConnected = false;
				}
			}

			// service is started, create and send
			if ( mainWndHandle != ptrNull )
			{
				if ( !IPCConnected )
				{
					// Connects the receive and transmit queues to the service window and routes
					// incoming messages to OnRxedMsg. If this fails, IPCConnected stays false and
					// the next ShowViewer tries again.
					IPCConnected = PDFViewerIPC.Connect( "PDF_VIEWER_RX_Q", "PDF_VIEWER_TX_Q", mainWndHandle, new IPC.RxedMsg( OnRxedMsg ) );
				}

				// show viewer
				Show();
				BringToFront();

				// if no file was opened show open file dialog
				if ( Filename.Length == 0 )
				{
					SpeakPDFViewer();
					OpenFile.Show();
				}
				else if ( openedFromMenu )			// user wants to know what's opened
				{
					SpeakPDFViewer();
					DisplayFilenameMessage( Strings.OnShowMsg, Filename );
				}
			}
			else
			{
				MsgBox.Show( Strings.ProblemStarting, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone( msg_done ) );
			}

			if ( FindDlg != null )
			{
				// A search still running in the service gets its dialog back when the viewer is
				// shown again.
				if ( FindDlg.IsSearching() )
				{
					FindDlg.Show();
				}
			}
		}

		private void DisplayFilenameMessage( string s, string fn )
		{
			// A null or empty name shows nothing, so callers such as OnWhereAmI stay silent when
			// no file is open.
			if ( fn == null || fn.Length == 0 )
			{
				return;
			}

			string str = fn;
			str = Pronto.Strings.Pathes.filename( str );

			// Only the file name, without its directory, replaces __FILE__.
			string msg = s.Replace( fileParameter, str );
			MsgBox.ShowMessage( msg, MsgBox.enMessageType.hint );

			if ( Config.UI_Style == Config.enUI_Style.conversational )
			{
				// In conversational style the service is also asked to speak the current word
				// after the file name.
				menuItemCurWord_Click( null, null );
			}
		}

		private void msg_done( DialogResult result )
		{
			// Shared completion for error boxes: the viewer hides after the user confirms a start
			// failure or a failed open.
			Hide();
		}

		private void PasswordDlg_OnOk( object sender, EventArgs e )
		{
			// send password
			SendOpenCmd( Filename, PasswordDlg.GetPassword(), false );
		}

		private void SettingsDlg_OnOk( object sender, EventArgs e )
		{
			string text;
			// Newspaper and TopDown map to their own keywords, and any other mode sends "default".
			switch ( SettingsDlg.ReadingOrder )
			{
				case Settings.ReadingOrderMode.Newspaper:
					text = "newspaper";
					break;

				case Settings.ReadingOrderMode.TopDown:
					text = "topdown";
					break;

				default:
					text = "default";
					break;
			}

			IPCSend( "reading_order", text );
		}

		private void GotoPageDlg_OnOk( object sender, EventArgs e )
		{
			int pageNum = GotoPageDlg.GetPageNum();
			// Valid input is 1..PageCount. With PageCount 12, an entry of 12 calls Goto(11, 0, 0),
			// because the service counts pages from 0. An entry of 13 shows InvalidPageMsg with
			// _X_ replaced by "12" and then reopens the dialog.
			if ( pageNum < 1 || pageNum > PageCount )
			{
				string s = Strings.InvalidPageMsg.Replace( "_X_", PageCount.ToString() );
				MsgBox.Show( s, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone( gotopage_failed_done ) );
			}
			else
			{
				Goto( pageNum - 1, 0, 0 );
			}
		}

		private void gotopage_failed_done( DialogResult result )
		{
			GotoPageDlg.Show();
		}

		/// <summary>
		/// Sends a position request; page is zero-based and x and y are written with
		/// double.ToString.
		/// </summary>
		public void Goto( int page, double x, double y  )
		{
			XmlDocument doc = new XmlDocument();
			XmlElement n = doc.CreateElement( "goto" );
			n.SetAttribute( "page", page.ToString() );
			n.SetAttribute( "x", x.ToString() );
			n.SetAttribute( "y", y.ToString() );
			PDFViewerIPC.Send( n.OuterXml );
		}

		public void SendFind( string str, bool searchFwd, bool matchCase )
		{
			XmlDocument doc = new XmlDocument();
			XmlElement n = doc.CreateElement( "find" );
			n.SetAttribute( "search_forward", searchFwd ? "true" : "false" );
			n.SetAttribute( "match_case", matchCase ? "true" : "false" );
			// The search text goes in as a text node, so XML special characters in it are escaped
			// on serialization.
			XmlText txt = doc.CreateTextNode( str );
			n.AppendChild( txt );
			PDFViewerIPC.Send( n.OuterXml );
			// Keep-awake stays on until found, not_found or SendFindCancel turns it off.
			KeepAwakeTimer.On();
		}

		public void SendFindCancel()
		{
			KeepAwakeTimer.Off();
			PDFViewerIPC.Send( "<find_cancel />" );
		}

		/// <summary>
		/// Resets per-document state before sending. The local reading order goes back to Default
		/// without any message to the service, the cached bookmarks dialog is discarded, the
		/// display is cleared and PageCount is set to 0. The open_result reply later stops the beep
		/// and the keep-awake timer.
		/// </summary>
		private void SendOpenCmd( string filename, string password, bool openInNewDoc )
		{
			if ( SettingsDlg != null )
			{
				SettingsDlg.ReadingOrder = Settings.ReadingOrderMode.Default;
			}

			if ( BookmarksDlg != null )
			{
				BookmarksDlg.Dispose();
				BookmarksDlg = null;
			}

			SetDisplay( "" );
			PageCount = 0;
			XmlDocument doc = new XmlDocument();
			// A file offered by AppManager sends <open_new>path</open_new>, a file picked in the
			// dialog sends <open>path</open>, and a password retry adds a password attribute to
			// open.
			XmlElement n = doc.CreateElement( openInNewDoc ? "open_new" : "open" );
			if ( filename != null && filename.Length > 0 )
			{
				XmlText txt = doc.CreateTextNode( filename );
				n.AppendChild( txt );
			}

			if ( password != null && password.Length > 0 )
			{
				n.SetAttribute( "password", password );
			}
			KeepAwakeTimer.On();
			BeepStart();
			PDFViewerIPC.Send( n.OuterXml );
		}

		private void OpenFile_done( OpenFileDlg.enButton result, string fullname )
		{
			// On cancel, the form hides only if no document was open; cancelling over an open
			// document leaves it shown.
			if ( result == OpenFileDlg.enButton.BtOpen )
			{
				Filename = fullname;
				SendOpenCmd( Filename, null, false );
				// Suppresses the focus announcement when the dialog closes and the form is
				// activated again.
				SuppressActivateMsg = true;
			}
			else if ( Filename == "" )
			{
				Hide();
			}
		}

		// events from PDSFConvertor
		private enum PDFConvertState
		{
			PDFConvert_Unknown,
			PDFConvert_Complete,
			PDFConvert_OutOfMemory,
			PDFConvert_WriteError,
			PDFConvert_LoadError,
			PDFConvert_UnsupportedContent,
			PDFConvert_NeedPassword,
			PDFConvert_BadPassword,
			PDFConvert_CompleteHasCopyProtect,
		};

		/// <summary>
		/// Parses one reply, looks only at the document's first child, and acts on its element
		/// name; unknown names are ignored. PreserveWhitespace keeps newlines and tabs in display
		/// text so that ReplaceFormatting can decide about them. Any exception during parsing or
		/// handling is caught, so a bad message is dropped without feedback.
		/// </summary>
		private void OnRxedMsg( string str )
		{
			if ( str != null )
			{
				XmlElement n = null;
				XmlDocument d = new XmlDocument();
				d.PreserveWhitespace = true;
				try
				{
					d.LoadXml( str );
					XmlNode node = d.FirstChild;
					if ( node != null )
					{
						switch ( node.Name )
						{
							case "display":
					{
						// Display text and the cursor and reading events below are written into
						// the IPC control's Text, not sent, so the control itself presents them.
						string formattedStr = node.OuterXml;

						// we want to remove formating (i.e., newlines and tabs) from display
						// so that when debugging it's easier to read, but we don't want to
						// strip formatting when it's sent to the service b/c that's where
						// the formatting is needed to print text correctly.  The pdf service
						// will show whether it needs to strip formatting based on a service
						// setting - SettingsStore.ShowFormatting
						if ( !SettingsStore.ShowFormatting )
						{
							// Only with ShowFormatting off are CR, LF and tab flattened to spaces.
							formattedStr = ReplaceFormatting( formattedStr );
						}

						( ( Control )PDFViewerIPC ).Text = formattedStr;
					}
					break;

							// These event elements are passed to the control unchanged.
							case "cursor":
							case "deleted":
							case "speak":
							case "read":
							case "read_end":
							case "word":
							case "character":
							case "block_inserted":
							case "block_hilite":
							case "block_hilite_char":
							case "block_cleared":
							case "block_hilite_unmarked":
							case "block_hilite_marked":
					( ( Control )PDFViewerIPC ).Text = node.OuterXml;
					break;

							case "open_result":
					{
						BeepStop();
						KeepAwakeTimer.Off();
						n = ( XmlElement )node;
						// GetAttribute returns "" when "pages" is missing (a failed open); the count
						// then stays 0.
						string pages = n.GetAttribute( "pages" );
						PageCount = pages.Length > 0 ? Convert.ToInt32( pages ) : 0;
						string s = n.GetAttribute( "has_bkmks" );
						// Only the exact value "true" sets HasBookmarks; "True", "1" or a missing
						// attribute leave it false.
						HasBookmarks = !String.IsNullOrEmpty( s ) && s == "true";
						// The element's text is the result code, such as "Ok" or "NeedPassword".
						OnOpenedPDF( node.InnerText );
					}
					break;


							case "show_opened":
					DisplayFilenameMessage( Strings.OnShowMsg, Filename );
					break;

							case "bookmarks":
					BeepStop();
					if ( BookmarksDlg != null )
					{
						BookmarksDlg.Dispose();
						BookmarksDlg = null;
					}
					// The dialog built here is kept and reused by the bookmarks menu item until
					// the next open discards it.
					BookmarksDlg = new Bookmarks( this, node );
					BookmarksDlg.Show();
					break;

							case "no_bookmarks":
					BeepStop();
					// The busy beep tells the user that the document has no bookmarks.
					Pronto.Audio.beep( Pronto.Audio.enBeep.busy, false );
					break;

							case "found":
					KeepAwakeTimer.Off();
					// With no Find dialog, the reply only stops the keep-awake timer and shows no
					// message.
					if ( FindDlg != null )
					{
						SuppressActivateMsg = true;
						FindDlg.Hide();
						// _TEXT_ in the message becomes the search text taken from the Find
						// dialog.
						string s = Strings.FoundMsg.Replace( "_TEXT_", FindDlg.GetText() );
						MsgBox.ShowMessage( s, MsgBox.enMessageType.hint );
					}
					break;

							case "not_found":
					KeepAwakeTimer.Off();
					if ( FindDlg != null )
					{
						SuppressActivateMsg = true;
						FindDlg.Hide();
						string s = Strings.NotFoundMsg.Replace( "_TEXT_", FindDlg.GetText() );
						MsgBox.ShowMessage( s, MsgBox.enMessageType.error );
					}
					break;

							case "copy_protected":
					BeepStop();
					MsgBox.ShowMessage( Strings.CopyProtectedMsg, MsgBox.enMessageType.error );
					break;

							case "save_succeeded":
					BeepStop();
					KeepAwakeTimer.Off();
					MsgBox.ShowMessage( Strings.SaveSucceededMsg, MsgBox.enMessageType.reply );
					break;

							case "save_failed":
					BeepStop();
					KeepAwakeTimer.Off();
					MsgBox.ShowMessage( Strings.SaveFailedMsg, MsgBox.enMessageType.error );
					break;

							case "uri":
					OnURI( node.InnerText );
					break;

							case "at_top":
					MsgBox.ShowMessage( Strings.AtTopOfDocMsg, MsgBox.enMessageType.hint );
					break;

							case "at_end":
					MsgBox.ShowMessage( Strings.AtEndOfDocMsg, MsgBox.enMessageType.hint );
					break;

							case "move_failed":
					Pronto.Audio.beep( Pronto.Audio.enBeep.busy, false );
					break;

							case "link_done":
							case "bkmk_done":
					BeepStop();
					break;

							case "copy_start":
					BeepStart();
					break;

							case "copy_data":
					BeepStop();
					// The copied text goes to the clipboard as CF_TEXT. The control is then told
					// with an empty block_copied element; that element needs no parent for its
					// OuterXml.
					Pronto.Tools.Clipboard.SetData( Pronto.Tools.Clipboard.ClipboardFormats.CF_TEXT, node.InnerText );
					{
						XmlDocument d2 = new XmlDocument();
						XmlElement n2 = d2.CreateElement( "block_copied" );
						( ( Control )PDFViewerIPC ).Text = n2.OuterXml;
					}
					break;

							case "copy_no_data":
					BeepStop();
					MsgBox.ShowMessage( Pronto.Strings.RichtextboxControl.Sp_NothingMarked, MsgBox.enMessageType.error );
					break;

							case "query_cursor_result":
					// The service's reply to query_cursor, carrying page, line and col attributes.
					OnGotCursorPosition( node );
					break;

							case "where_am_i":
					// The service asks for the full status announcement.
					OnWhereAmI();
					break;

							case "say_page":
					// The page number text arrives zero-based and is converted in OnSayPage.
					OnSayPage( node.InnerText );
					break;

							case "error":
					Pronto.Audio.beep( Pronto.Audio.enBeep.busy, false );
					break;

						}
					}
				}
				catch ( Exception e )
				{
					e.ToString();
				}
			}
		}

		/// <summary>
		/// Replaces each CR, LF and tab with one space, so the length stays the same: "a\r\nb"
		/// becomes "a  b" with two spaces.
		/// </summary>
		private string ReplaceFormatting( string str )
		{
			StringBuilder sb = new StringBuilder( str );
			for ( int i = 0; i < sb.Length; i++ )
			{
				if ( sb[ i ] == '\r' || sb[ i ] == '\n' || sb[ i ] == '\t' )
				{
					sb[ i ] = ' ';
				}
			}
			return sb.ToString();
		}

		private void BeepStart()
		{
			// Starts the looping progress sound; the reply that ends each operation calls
			// BeepStop.
			Pronto.Audio.BusyBeep_Start( ThreadPriority.Highest, "progress.wav", false );
		}

		private void BeepStop()
		{
			Pronto.Audio.BusyBeep_Stop( false );
		}

		public void SpeakMainWndFocusMsg()
		{
			// Conversational style asks the service for the current word instead of speaking the
			// fixed focus message.
			if ( Config.UI_Style == Config.enUI_Style.conversational )
			{
				menuItemCurWord_Click( null, null );
			}
			else
			{
				SpeakPDFViewer();
			}
		}

		public void SpeakPDFViewer()
		{
			Pronto.Audio.SpeakerSystem.speak( Strings.MainWndFocusMsg, null, false );
		}

		private void OnOpenedPDF( string result )
		{
			// Cleared first so a later successful open without protection does not keep the old
			// flag.
			CopyProtected = false;

			switch ( result )
			{
				case "OkAndHasCopyProtect":
					CopyProtected = true;
					break;

				case "Ok":
					break;

				default:
				{
					string msg;
					switch ( result )
					{
						case "OutOfMemory":
							msg = Strings.OutOfMemory;
							break;

						case "WriteError":
							msg = Strings.WriteError;
							break;

						case "LoadError":
							msg = Strings.LoadError;
							break;

						case "UnsupportedContent":
							msg = Strings.UnsupportedContent;
							break;

						case "NeedPassword":
							// A password request opens the password dialog with no error box and
							// without hiding, and its OK sends the open again.
							PasswordDlg.Show();
							return;

						case "BadPassword":
							msg = Strings.BadPassword;
							break;

						default:
							msg = Strings.UnknownResult;
							break;
					}

					// Every other failure, including unrecognised codes through UnknownResult,
					// shows an error whose confirmation hides the form.
					MsgBox.Show( msg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone( msg_done ) );
				}
				break;
			}
		}

		private void OnURI( string uri )
		{
			// create a temp file so we can use AppManager to launch it
			string filename = Pronto.Strings.Pathes.User + "\\_pdfviewer.url";
			// The same fixed file in the user directory is overwritten for every link.
			UrlFile url = new UrlFile( filename );
			// If the URL cannot be written, nothing is offered and no message appears.
			if ( url.PutUrl( uri ) )
			{
				bool fileConsumed = false;
				Pronto.AppManager.OfferFile( filename, null, ref fileConsumed );
				// No app took the file, so the user is told that the link could not be opened,
				// with _X_ replaced by the URI.
				if ( fileConsumed == false )
				{
					string msg = Strings.FailedToOpenURIMsg.Replace( "_X_", uri );
					MsgBox.Show( msg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null );
				}
			}
		}

		private void OnGotCursorPosition( XmlNode n )
		{
			XmlElement el = ( XmlElement )n;
			if ( el != null )
			{
				// GetAttribute returns an empty string for a missing attribute, so a missing value
				// leaves its placeholder empty in the spoken text.
				string page = el.GetAttribute( "page" );
				string line = el.GetAttribute( "line" );
				string col = el.GetAttribute( "col" );

				string ret = Strings.CursorPositionMsg.Replace( "__PAGE__", page );
				ret	= ret.Replace( "__LINE__", line );
				ret = ret.Replace( "__COL__", col );

				MsgBox.ShowMessage( ret, MsgBox.enMessageType.reply );
			}
		}

		private void OnWhereAmI()
		{
			SpeakPDFViewer();		// speak "PDF Viewer."
			DisplayFilenameMessage( Strings.OnShowMsg, Filename );		// speak "PDF file opened _FILE_"
			// Both requests are only sent; their answers arrive later in OnRxedMsg as
			// query_cursor_result and line events.
			menuItemQueryPos_Click( null, null );
			menuItemCurLine_Click( null, null );
		}

		private void OnSayPage( string pageNumStr )
		{
			try
			{
				// The service counts from 0, so "2" is spoken as page 3; text that is not a number
				// is ignored by the catch.
				int pageNum = Convert.ToInt32( pageNumStr ) + 1;
				string msg = Strings.PageNumberMsg.Replace( "__X__", pageNum.ToString() );
				MsgBox.ShowMessage( msg, MsgBox.enMessageType.hint );
			}
			catch ( Exception )
			{
			}
		}

		/// <summary>
		/// Writes a display element into the control's Text; passing "" clears what it shows.
		/// </summary>
		private void SetDisplay( string text )
		{
			XmlDocument doc = new XmlDocument();
			XmlElement n = doc.CreateElement( "display" );
			XmlText txt = doc.CreateTextNode( text );
			n.AppendChild( txt );
			( ( Control )PDFViewerIPC ).Text = n.OuterXml;
		}

		/// <summary>
		/// Builds one element named by tag, with data as escaped text only when it is non-empty.
		/// IPCSend("next_page", null) sends "&lt;next_page /&gt;", while IPCSend("reading_order",
		/// "topdown") sends "&lt;reading_order&gt;topdown&lt;/reading_order&gt;".
		/// </summary>
		private void IPCSend( string tag, string data )
		{
			XmlDocument doc = new XmlDocument();
			XmlElement n = doc.CreateElement( tag );
			if ( data != null && data.Length > 0 )
			{
				XmlText txt = doc.CreateTextNode( data );
				n.AppendChild( txt );
			}
			PDFViewerIPC.Send( n.OuterXml );
		}

		//=========================================================================================================================
		//
		//	menu handlers
		//
		//=========================================================================================================================

		private void menuItemFileOpen_Click( object sender, EventArgs e )
		{
			OpenFile.Show();
		}

		private void menuItemNextSentence_Click( object sender, EventArgs e )
		{
			IPCSend( "next_sentence", null );
		}

		private void menuItemPrevSentence_Click( object sender, EventArgs e )
		{
			IPCSend( "prev_sentence", null );
		}

		private void menuItemNextParagraph_Click( object sender, EventArgs e )
		{
			IPCSend( "next_paragraph", null );
		}

		private void menuItemPrevParagraph_Click( object sender, EventArgs e )
		{
			IPCSend( "prev_paragraph", null );
		}

		private void menuItemNextPage_Click( object sender, EventArgs e )
		{
			IPCSend( "next_page", null );
		}

		private void menuItemPrevPage_Click( object sender, EventArgs e )
		{
			IPCSend( "prev_page", null );
		}

		private void menuItemGotoBookmarks_Click( object sender, EventArgs e )
		{
			// The first request fetches bookmarks from the service with the beep running; later
			// calls reuse the dialog built from the reply.
			if ( BookmarksDlg == null )
			{
				BeepStart();
				IPCSend( "get_bookmarks", null );
			}
			else
			{
				BookmarksDlg.Show();
			}
		}

		private void menuItemSave_Click( object sender, EventArgs e )
		{
			// The save dialog starts in the PDF's directory with its base name.
			SaveAs.Directory = Path.GetDirectoryName( Filename );
			SaveAs.Show( Path.GetFileNameWithoutExtension( Filename ) );
		}

		private void SaveAs_done( SaveAsDlg.enButton result, string fullname )
		{
			SuppressActivateMsg = true;
			if ( result == SaveAsDlg.enButton.BtSave )
			{
				KeepAwakeTimer.On();
				BeepStart();
				// Removes ? : * " < > | and keeps the directory separators, e.g. "\My Documents\a?b.txt"
				// becomes "\My Documents\ab.txt".
				IPCSend( "save", System.Text.RegularExpressions.Regex.Replace( fullname, @"[?:*""<>|]", "" ) );
			}
		}

		private void menuItemFindNew_Click( object sender, EventArgs e )
		{
			// The Find dialog is created on first use and kept, so a repeated search reuses its
			// stored text.
			if ( FindDlg == null )
			{
				FindDlg = new Find( this );
			}
			FindDlg.New();
		}

		private void menuItemFindRepeat_Click( object sender, EventArgs e )
		{
			if ( FindDlg == null )
			{
				FindDlg = new Find( this );
			}
			FindDlg.Repeat();
		}

		private void menuItemGotoPageNumber_Click( object sender, EventArgs e )
		{
			GotoPageDlg.Show();
		}

		private void menuItemExit_Click( object sender, EventArgs e )
		{
			// Clearing Filename first makes the next ShowViewer prompt for a file. The exit
			// command goes out before the connection is closed, and the display is cleared after
			// hiding.
			Filename = "";
			IPCSend( "exit", null );
			if ( IPCConnected )
			{
				PDFViewerIPC.Disconnect();
				IPCConnected = false;
			}
			Hide();
			SetDisplay( "" );
		}

		private void menuItemFileInfo_Click( object sender, EventArgs e )
		{
			// Absent features pass empty strings, so the info dialog gets no text for them.
			string copyStr = CopyProtected ? Strings.CopyProtectedMsg : "";
			string bookmarkStr = HasBookmarks ? Strings.HasBookmarksMsg : "";

			// This FileInfo takes the name, page count and the two feature messages.
			FileInfo info = new FileInfo( Filename, PageCount, copyStr, bookmarkStr );
			info.Show();
		}

		private void menuItemToolsStartReading_Click( object sender, EventArgs e )
		{
			( ( Control )PDFViewerIPC ).Text = "<read_start />";
		}

		private void menuItemToolsStopReading_Click( object sender, EventArgs e )
		{
			StopReading();
		}

		private void StopReading()
		{
			( ( Control )PDFViewerIPC ).Text = "<read_stop />";
		}

		private void menuItemEditMarkBlock_Click( object sender, EventArgs e )
		{
			IPCSend( "mark_block", null );
		}

		private void menuItemEditCopy_Click( object sender, EventArgs e )
		{
			IPCSend( "copy", null );
		}

		private void menuItemEditMarkAll_Click( object sender, EventArgs e )
		{
			IPCSend( "mark_all", null );
		}

		private void menuItemGotoDocTop_Click( object sender, EventArgs e )
		{
			IPCSend( "goto_top", null );
		}

		private void menuItemGotoDocEnd_Click( object sender, EventArgs e )
		{
			IPCSend( "goto_end", null );
		}

		private void menuItemNextLink_Click( object sender, EventArgs e )
		{
			// The beep runs until the service answers with link_done, or with move_failed or
			// error.
			BeepStart();
			IPCSend( "next_link", null );
		}

		private void menuItemPrevLink_Click( object sender, EventArgs e )
		{
			BeepStart();
			IPCSend( "prev_link", null );
		}

		private void menuItemNextChar_Click( object sender, EventArgs e )
		{
			IPCSend( "next_char", null );
		}

		private void menuItemPrevChar_Click( object sender, EventArgs e )
		{
			IPCSend( "prev_char", null );
		}

		private void menuItemCurChar_Click( object sender, EventArgs e )
		{
			IPCSend( "current_char", null );
		}

		private void menuItemNextWord_Click( object sender, EventArgs e )
		{
			IPCSend( "next_word", null );
		}

		private void menuItemPrevWord_Click( object sender, EventArgs e )
		{
			IPCSend( "prev_word", null );
		}

		private void menuItemCurWord_Click( object sender, EventArgs e )
		{
			IPCSend( "current_word", null );
		}

		private void menuItemCurSentence_Click( object sender, EventArgs e )
		{
			IPCSend( "current_sentence", null );
		}

		private void menuItemCurParagraph_Click( object sender, EventArgs e )
		{
			IPCSend( "current_paragraph", null );
		}

		private void menuItemQueryPos_Click( object sender, EventArgs e )
		{
			IPCSend( "query_cursor", null );
		}

		private void menuItemNextLine_Click( object sender, EventArgs e )
		{
			IPCSend( "next_line", null );
		}

		private void menuItemPrevLine_Click( object sender, EventArgs e )
		{
			IPCSend( "prev_line", null );
		}

		private void menuItemCurLine_Click( object sender, EventArgs e )
		{
			IPCSend( "current_line", null );
		}

		private void menuItemNextBookmark_Click( object sender, EventArgs e )
		{
			// The beep runs until bkmk_done arrives.
			BeepStart();
			IPCSend( "next_bookmark", null );
		}

		private void menuItemPrevBookmark_Click( object sender, EventArgs e )
		{
			BeepStart();
			IPCSend( "prev_bookmark", null );
		}

		private void menuItemEditUnmark_Click( object sender, EventArgs e )
		{
			IPCSend( "unmark_block", null );
		}

		//******************************************************************************************
		//
		//	Win32 API
		//
		//******************************************************************************************

		private class Win32Api
		{
			/// <summary>
			/// Imported from coredll.dll; a null class name lets FindWindow match on the window
			/// title alone.
			/// </summary>
			[DllImport( "coredll.dll", SetLastError = true )]
			public static extern IntPtr FindWindow( string ClassName, string WindowName );
		}

		private void menuItemToolsSettings_Click( object sender, EventArgs e )
		{
			SettingsDlg.Show();
		}

		protected override void Dispose( bool disposing )
		{
			// Only the designer container is disposed here; the dialogs and timer created in the
			// constructor are not.
			if ( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Builds a single top-level "Menu" item holding File, Edit, Go to, Search and Tools, and
		/// wires each leaf item to its Click handler. PDFViewerIPC is the form's only control. The
		/// English texts here are defaults; the constructor runs LocalizeControls after this.
		/// </summary>
		private void InitializeComponent()
		{
			this.PDFViewerIPC = new IPCControl.IPC();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItemMenu = new System.Windows.Forms.MenuItem();
			this.menuItemFile = new System.Windows.Forms.MenuItem();
			this.menuItemFileOpen = new System.Windows.Forms.MenuItem();
			this.menuItemSave = new System.Windows.Forms.MenuItem();
			this.menuItemFileInfo = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.menuItemEdit = new System.Windows.Forms.MenuItem();
			this.menuItemEditMarkBlock = new System.Windows.Forms.MenuItem();
			this.menuItemEditCopy = new System.Windows.Forms.MenuItem();
			this.menuItemEditMarkAll = new System.Windows.Forms.MenuItem();
			this.menuItemEditUnmark = new System.Windows.Forms.MenuItem();
			this.menuItemGoto = new System.Windows.Forms.MenuItem();
			this.menuItemGotoChar = new System.Windows.Forms.MenuItem();
			this.menuItemNextChar = new System.Windows.Forms.MenuItem();
			this.menuItemPrevChar = new System.Windows.Forms.MenuItem();
			this.menuItemCurChar = new System.Windows.Forms.MenuItem();
			this.menuItemGotoWord = new System.Windows.Forms.MenuItem();
			this.menuItemNextWord = new System.Windows.Forms.MenuItem();
			this.menuItemPrevWord = new System.Windows.Forms.MenuItem();
			this.menuItemCurWord = new System.Windows.Forms.MenuItem();
			this.menuItemGotoLine = new System.Windows.Forms.MenuItem();
			this.menuItemNextLine = new System.Windows.Forms.MenuItem();
			this.menuItemPrevLine = new System.Windows.Forms.MenuItem();
			this.menuItemCurLine = new System.Windows.Forms.MenuItem();
			this.menuItemGotoSentence = new System.Windows.Forms.MenuItem();
			this.menuItemNextSentence = new System.Windows.Forms.MenuItem();
			this.menuItemPrevSentence = new System.Windows.Forms.MenuItem();
			this.menuItemCurSentence = new System.Windows.Forms.MenuItem();
			this.menuItemGotoParagraph = new System.Windows.Forms.MenuItem();
			this.menuItemNextParagraph = new System.Windows.Forms.MenuItem();
			this.menuItemPrevParagraph = new System.Windows.Forms.MenuItem();
			this.menuItemCurParagraph = new System.Windows.Forms.MenuItem();
			this.menuItemGotoPage = new System.Windows.Forms.MenuItem();
			this.menuItemNextPage = new System.Windows.Forms.MenuItem();
			this.menuItemPrevPage = new System.Windows.Forms.MenuItem();
			this.menuItemGotoPageNumber = new System.Windows.Forms.MenuItem();
			this.menuItemGotoLink = new System.Windows.Forms.MenuItem();
			this.menuItemNextLink = new System.Windows.Forms.MenuItem();
			this.menuItemPrevLink = new System.Windows.Forms.MenuItem();
			this.menuItemGotoBookmark = new System.Windows.Forms.MenuItem();
			this.menuItemNextBookmark = new System.Windows.Forms.MenuItem();
			this.menuItemPrevBookmark = new System.Windows.Forms.MenuItem();
			this.menuItemGotoBookmarks = new System.Windows.Forms.MenuItem();
			this.menuItemGotoDoc = new System.Windows.Forms.MenuItem();
			this.menuItemGotoDocTop = new System.Windows.Forms.MenuItem();
			this.menuItemGotoDocEnd = new System.Windows.Forms.MenuItem();
			this.menuItemFind = new System.Windows.Forms.MenuItem();
			this.menuItemFindNew = new System.Windows.Forms.MenuItem();
			this.menuItemFindRepeat = new System.Windows.Forms.MenuItem();
			this.menuItemTools = new System.Windows.Forms.MenuItem();
			this.menuItemQueryPos = new System.Windows.Forms.MenuItem();
			this.menuItemToolsStartReading = new System.Windows.Forms.MenuItem();
			this.menuItemToolsStopReading = new System.Windows.Forms.MenuItem();
			this.menuItemToolsSettings = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			//
			// PDFViewerIPC
			//
			this.PDFViewerIPC.Location = new System.Drawing.Point( 3, 46 );
			this.PDFViewerIPC.Name = "PDFViewerIPC";
			this.PDFViewerIPC.Size = new System.Drawing.Size( 314, 128 );
			this.PDFViewerIPC.TabIndex = 0;
			//
			// mainMenu1
			//
			this.mainMenu1.MenuItems.Add( this.menuItemMenu );
			//
			// menuItemMenu
			//
			this.menuItemMenu.MenuItems.Add( this.menuItemFile );
			this.menuItemMenu.MenuItems.Add( this.menuItemEdit );
			this.menuItemMenu.MenuItems.Add( this.menuItemGoto );
			this.menuItemMenu.MenuItems.Add( this.menuItemFind );
			this.menuItemMenu.MenuItems.Add( this.menuItemTools );
			this.menuItemMenu.Text = "Menu";
			//
			// menuItemFile
			//
			this.menuItemFile.MenuItems.Add( this.menuItemFileOpen );
			this.menuItemFile.MenuItems.Add( this.menuItemSave );
			this.menuItemFile.MenuItems.Add( this.menuItemFileInfo );
			this.menuItemFile.MenuItems.Add( this.menuItemExit );
			this.menuItemFile.Text = "File";
			this.menuItemFileOpen.Text = "Open";
			this.menuItemFileOpen.Click += new System.EventHandler( this.menuItemFileOpen_Click );
			this.menuItemSave.Text = "Save As Text File";
			this.menuItemSave.Click += new System.EventHandler( this.menuItemSave_Click );
			this.menuItemFileInfo.Text = "Information";
			this.menuItemFileInfo.Click += new System.EventHandler( this.menuItemFileInfo_Click );
			this.menuItemExit.Text = "Exit";
			this.menuItemExit.Click += new System.EventHandler( this.menuItemExit_Click );
			//
			// menuItemEdit
			//
			this.menuItemEdit.MenuItems.Add( this.menuItemEditMarkBlock );
			this.menuItemEdit.MenuItems.Add( this.menuItemEditCopy );
			this.menuItemEdit.MenuItems.Add( this.menuItemEditMarkAll );
			this.menuItemEdit.MenuItems.Add( this.menuItemEditUnmark );
			this.menuItemEdit.Text = "Edit";
			this.menuItemEditMarkBlock.Text = "Mark Block Start/End";
			this.menuItemEditMarkBlock.Click += new System.EventHandler( this.menuItemEditMarkBlock_Click );
			this.menuItemEditCopy.Text = "Copy";
			this.menuItemEditCopy.Click += new System.EventHandler( this.menuItemEditCopy_Click );
			this.menuItemEditMarkAll.Text = "Mark All";
			this.menuItemEditMarkAll.Click += new System.EventHandler( this.menuItemEditMarkAll_Click );
			this.menuItemEditUnmark.Text = "Unmark Block";
			this.menuItemEditUnmark.Click += new System.EventHandler( this.menuItemEditUnmark_Click );
			//
			// menuItemGoto
			//
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoChar );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoWord );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoLine );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoSentence );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoParagraph );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoPage );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoLink );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoBookmark );
			this.menuItemGoto.MenuItems.Add( this.menuItemGotoDoc );
			this.menuItemGoto.Text = "Go to";
			//
			// menuItemGotoChar
			//
			this.menuItemGotoChar.MenuItems.Add( this.menuItemNextChar );
			this.menuItemGotoChar.MenuItems.Add( this.menuItemPrevChar );
			this.menuItemGotoChar.MenuItems.Add( this.menuItemCurChar );
			this.menuItemGotoChar.Text = "Character";
			this.menuItemNextChar.Text = "Next Character";
			this.menuItemNextChar.Click += new System.EventHandler( this.menuItemNextChar_Click );
			this.menuItemPrevChar.Text = "Previous Character";
			this.menuItemPrevChar.Click += new System.EventHandler( this.menuItemPrevChar_Click );
			this.menuItemCurChar.Text = "Read Current Character";
			this.menuItemCurChar.Click += new System.EventHandler( this.menuItemCurChar_Click );
			//
			// menuItemGotoWord
			//
			this.menuItemGotoWord.MenuItems.Add( this.menuItemNextWord );
			this.menuItemGotoWord.MenuItems.Add( this.menuItemPrevWord );
			this.menuItemGotoWord.MenuItems.Add( this.menuItemCurWord );
			this.menuItemGotoWord.Text = "Word";
			this.menuItemNextWord.Text = "Next Word";
			this.menuItemNextWord.Click += new System.EventHandler( this.menuItemNextWord_Click );
			this.menuItemPrevWord.Text = "Previous Word";
			this.menuItemPrevWord.Click += new System.EventHandler( this.menuItemPrevWord_Click );
			this.menuItemCurWord.Text = "Read Current Word";
			this.menuItemCurWord.Click += new System.EventHandler( this.menuItemCurWord_Click );
			//
			// menuItemGotoLine
			//
			this.menuItemGotoLine.MenuItems.Add( this.menuItemNextLine );
			this.menuItemGotoLine.MenuItems.Add( this.menuItemPrevLine );
			this.menuItemGotoLine.MenuItems.Add( this.menuItemCurLine );
			this.menuItemGotoLine.Text = "Line";
			this.menuItemNextLine.Text = "Next Line";
			this.menuItemNextLine.Click += new System.EventHandler( this.menuItemNextLine_Click );
			this.menuItemPrevLine.Text = "Previous Line";
			this.menuItemPrevLine.Click += new System.EventHandler( this.menuItemPrevLine_Click );
			this.menuItemCurLine.Text = "Read Current Line";
			this.menuItemCurLine.Click += new System.EventHandler( this.menuItemCurLine_Click );
			//
			// menuItemGotoSentence
			//
			this.menuItemGotoSentence.MenuItems.Add( this.menuItemNextSentence );
			this.menuItemGotoSentence.MenuItems.Add( this.menuItemPrevSentence );
			this.menuItemGotoSentence.MenuItems.Add( this.menuItemCurSentence );
			this.menuItemGotoSentence.Text = "Sentence";
			this.menuItemNextSentence.Text = "Next Sentence";
			this.menuItemNextSentence.Click += new System.EventHandler( this.menuItemNextSentence_Click );
			this.menuItemPrevSentence.Text = "Previous Sentence";
			this.menuItemPrevSentence.Click += new System.EventHandler( this.menuItemPrevSentence_Click );
			this.menuItemCurSentence.Text = "Read Current Sentence";
			this.menuItemCurSentence.Click += new System.EventHandler( this.menuItemCurSentence_Click );
			//
			// menuItemGotoParagraph
			//
			this.menuItemGotoParagraph.MenuItems.Add( this.menuItemNextParagraph );
			this.menuItemGotoParagraph.MenuItems.Add( this.menuItemPrevParagraph );
			this.menuItemGotoParagraph.MenuItems.Add( this.menuItemCurParagraph );
			this.menuItemGotoParagraph.Text = "Paragraph";
			this.menuItemNextParagraph.Text = "Next Paragraph";
			this.menuItemNextParagraph.Click += new System.EventHandler( this.menuItemNextParagraph_Click );
			this.menuItemPrevParagraph.Text = "Previous Paragraph";
			this.menuItemPrevParagraph.Click += new System.EventHandler( this.menuItemPrevParagraph_Click );
			this.menuItemCurParagraph.Text = "Read Current Paragraph";
			this.menuItemCurParagraph.Click += new System.EventHandler( this.menuItemCurParagraph_Click );
			//
			// menuItemGotoPage
			//
			this.menuItemGotoPage.MenuItems.Add( this.menuItemNextPage );
			this.menuItemGotoPage.MenuItems.Add( this.menuItemPrevPage );
			this.menuItemGotoPage.MenuItems.Add( this.menuItemGotoPageNumber );
			this.menuItemGotoPage.Text = "Page";
			this.menuItemNextPage.Text = "Next Page";
			this.menuItemNextPage.Click += new System.EventHandler( this.menuItemNextPage_Click );
			this.menuItemPrevPage.Text = "Previous Page";
			this.menuItemPrevPage.Click += new System.EventHandler( this.menuItemPrevPage_Click );
			this.menuItemGotoPageNumber.Text = "Goto Page Number";
			this.menuItemGotoPageNumber.Click += new System.EventHandler( this.menuItemGotoPageNumber_Click );
			//
			// menuItemGotoLink
			//
			this.menuItemGotoLink.MenuItems.Add( this.menuItemNextLink );
			this.menuItemGotoLink.MenuItems.Add( this.menuItemPrevLink );
			this.menuItemGotoLink.Text = "Link";
			this.menuItemNextLink.Text = "Next Link";
			this.menuItemNextLink.Click += new System.EventHandler( this.menuItemNextLink_Click );
			this.menuItemPrevLink.Text = "Previous Link";
			this.menuItemPrevLink.Click += new System.EventHandler( this.menuItemPrevLink_Click );
			//
			// menuItemGotoBookmark
			//
			this.menuItemGotoBookmark.MenuItems.Add( this.menuItemNextBookmark );
			this.menuItemGotoBookmark.MenuItems.Add( this.menuItemPrevBookmark );
			this.menuItemGotoBookmark.MenuItems.Add( this.menuItemGotoBookmarks );
			this.menuItemGotoBookmark.Text = "Bookmark";
			this.menuItemNextBookmark.Text = "Next Bookmark";
			this.menuItemNextBookmark.Click += new System.EventHandler( this.menuItemNextBookmark_Click );
			this.menuItemPrevBookmark.Text = "Previous Bookmark";
			this.menuItemPrevBookmark.Click += new System.EventHandler( this.menuItemPrevBookmark_Click );
			this.menuItemGotoBookmarks.Text = "List of Bookmarks";
			this.menuItemGotoBookmarks.Click += new System.EventHandler( this.menuItemGotoBookmarks_Click );
			//
			// menuItemGotoDoc
			//
			this.menuItemGotoDoc.MenuItems.Add( this.menuItemGotoDocTop );
			this.menuItemGotoDoc.MenuItems.Add( this.menuItemGotoDocEnd );
			this.menuItemGotoDoc.Text = "Document";
			this.menuItemGotoDocTop.Text = "Top of Document";
			this.menuItemGotoDocTop.Click += new System.EventHandler( this.menuItemGotoDocTop_Click );
			this.menuItemGotoDocEnd.Text = "End of Document";
			this.menuItemGotoDocEnd.Click += new System.EventHandler( this.menuItemGotoDocEnd_Click );
			//
			// menuItemFind
			//
			this.menuItemFind.MenuItems.Add( this.menuItemFindNew );
			this.menuItemFind.MenuItems.Add( this.menuItemFindRepeat );
			this.menuItemFind.Text = "Search";
			this.menuItemFindNew.Text = "New Search";
			this.menuItemFindNew.Click += new System.EventHandler( this.menuItemFindNew_Click );
			this.menuItemFindRepeat.Text = "Repeat Search";
			this.menuItemFindRepeat.Click += new System.EventHandler( this.menuItemFindRepeat_Click );
			//
			// menuItemTools
			//
			this.menuItemTools.MenuItems.Add( this.menuItemQueryPos );
			this.menuItemTools.MenuItems.Add( this.menuItemToolsStartReading );
			this.menuItemTools.MenuItems.Add( this.menuItemToolsStopReading );
			this.menuItemTools.MenuItems.Add( this.menuItemToolsSettings );
			this.menuItemTools.Text = "Tools";
			this.menuItemQueryPos.Text = "Query Cursor Position";
			this.menuItemQueryPos.Click += new System.EventHandler( this.menuItemQueryPos_Click );
			this.menuItemToolsStartReading.Text = "Start Reading";
			this.menuItemToolsStartReading.Click += new System.EventHandler( this.menuItemToolsStartReading_Click );
			this.menuItemToolsStopReading.Text = "Stop Reading";
			this.menuItemToolsStopReading.Click += new System.EventHandler( this.menuItemToolsStopReading_Click );
			this.menuItemToolsSettings.Text = "Settings";
			this.menuItemToolsSettings.Click += new System.EventHandler( this.menuItemToolsSettings_Click );
			//
			// PDFViewer
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF( 96F, 96F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size( 318, 175 );
			this.ControlBox = false;
			this.Controls.Add( this.PDFViewerIPC );
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.MinimizeBox = false;
			this.Name = "PDFViewer";
			this.Text = "PDF Viewer";
			this.ResumeLayout( false );
		}
	}
}
