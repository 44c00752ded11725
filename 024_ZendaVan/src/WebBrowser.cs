/*
 * Fronts a separate Web Browser Service process for a speech-driven device UI. The form finds or
 * starts that process by its window title, connects a pair of IPC queues, and exchanges small XML
 * elements with it. Menu clicks, dialog results and settings become elements sent with
 * BrowserIPC.Send, while elements meant for the form's own control are assigned to
 * BrowserIPC.Text. Replies arrive in OnRxedMsg, which dispatches on the root element name to
 * handlers for page loads, windows, downloads, tables, message boxes and files. ShowBrowser must
 * connect before anything is sent, and it pushes the strings and settings first.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

using IPCControl;
using System.Xml;
using Pronto;
using static Pronto.Strings;
using Pronto.StandardDialogs;
using Pronto.Tools;

namespace ZendaVan
{
	/// <summary>
	/// The form is hidden on Exit rather than closed, so its fields, dialogs and the history
	/// database stay alive between uses and ShowBrowser can reconnect later.
	/// </summary>
	public class WebBrowser : System.Windows.Forms.Form
	{
		/// <summary>
		/// Holds the single P/Invoke into coredll.dll. ShowBrowser and RequestRestart use it to
		/// learn whether the service is running by looking up a window titled "Web Browser
		/// Service".
		/// </summary>
		private class Win32Api
		{
			[DllImport("coredll.dll", EntryPoint="FindWindow",SetLastError=true)]
			public static extern IntPtr FindWindow(string ClassName, string WindowName);
		}

		/// <summary>
		/// A home page equal to this marker makes Navigate return without sending anything, and
		/// makes ShowBrowser open the Open dialog instead of navigating.
		/// </summary>
		public const string BlankHomePage = "(blank)";

		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Serves as the visible control and as the IPC channel. Send goes to the service, and
		/// assigning Text hands an XML command to the control itself.
		/// </summary>
		private IPCControl.IPC BrowserIPC;
		
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItemFind;
		private System.Windows.Forms.MenuItem menuItemFindNew;
		private System.Windows.Forms.MenuItem menuItemFindRepeat;
		private System.Windows.Forms.MenuItem menuItemGoTo;
		private System.Windows.Forms.MenuItem menuItemGoToBack;
		private System.Windows.Forms.MenuItem menuItemGoToFwd;
		private System.Windows.Forms.MenuItem menuItemNextActEle;
		private System.Windows.Forms.MenuItem menuItemPrevActEle;
		private System.Windows.Forms.MenuItem menuItemSave;
		private System.Windows.Forms.MenuItem menuItemSavePage;
		private System.Windows.Forms.MenuItem menuItemSaveTarget;
		private System.Windows.Forms.MenuItem menuItemNextLink;
		private System.Windows.Forms.MenuItem menuItemPrevLink;
		private System.Windows.Forms.MenuItem menuItemGotoLinkOrControl;
		private System.Windows.Forms.MenuItem menuItemGotoLink;
		private System.Windows.Forms.MenuItem menuItemGotoPage;
		private System.Windows.Forms.MenuItem menuItemGotoControl;
		private System.Windows.Forms.MenuItem menuItemNextControl;
		private System.Windows.Forms.MenuItem menuItemPrevControl;
		private System.Windows.Forms.MenuItem menuItemGotoFrame;
		private System.Windows.Forms.MenuItem menuItemNextFrame;
		private System.Windows.Forms.MenuItem menuItemPrevFrame;
		private System.Windows.Forms.MenuItem menuItemSummary;
		private System.Windows.Forms.MenuItem menuItemView;
		private System.Windows.Forms.MenuItem menuItemRefresh;
		private System.Windows.Forms.MenuItem menuItemGotoTextBlock;
		private System.Windows.Forms.MenuItem menuItemNextText;
		private System.Windows.Forms.MenuItem menuItemPrevText;
		private System.Windows.Forms.MenuItem menuItemHomePage;
		private System.Windows.Forms.MenuItem menuItemSettings;
		private System.Windows.Forms.MenuItem menuItemWindows;
		private System.Windows.Forms.MenuItem menuItemFile;
		private System.Windows.Forms.MenuItem menuItemOpen;
		private System.Windows.Forms.MenuItem menuItemGotoTextBox;
		private System.Windows.Forms.MenuItem menuItemNextTextBox;
		private System.Windows.Forms.MenuItem menuItemPrevTextBox;
		private System.Windows.Forms.MenuItem menuItemGotoSentence;
		private System.Windows.Forms.MenuItem menuItemNextSentence;
		private System.Windows.Forms.MenuItem menuItemPrevSentence;
		private System.Windows.Forms.MenuItem menuItemHistory;
		private System.Windows.Forms.MenuItem menuItemHistoryToday;
		private System.Windows.Forms.MenuItem menuItemHistoryBySite;
		private System.Windows.Forms.MenuItem menuItemHistoryMostVisited;
		private System.Windows.Forms.MenuItem menuItemHistoryTodayOrder;
		private System.Windows.Forms.MenuItem menuItemHistoryByDate;
		private System.Windows.Forms.MenuItem menuItemHistoryMonday;
		private System.Windows.Forms.MenuItem menuItemHistorySaturday;
		private System.Windows.Forms.MenuItem menuItemHistoryFriday;
		private System.Windows.Forms.MenuItem menuItemHistoryThursday;
		private System.Windows.Forms.MenuItem menuItemHistoryWednesday;
		private System.Windows.Forms.MenuItem menuItemHistoryTuesday;
		private System.Windows.Forms.MenuItem menuItemHistoryLastWeek;
		private System.Windows.Forms.MenuItem menuItemHistory2WeeksAgo;
		private System.Windows.Forms.MenuItem menuItemHistory3WeeksAgo;
		private System.Windows.Forms.MenuItem menuItemFavorites;
		private System.Windows.Forms.MenuItem menuItemFavoritesAdd;
		private System.Windows.Forms.MenuItem menuItemFavoritesView;
		private System.Windows.Forms.MenuItem menuItemFavoritesOrganize;
		private System.Windows.Forms.MenuItem menuItemHistoryDelete;
		private System.Windows.Forms.MenuItem menuItemViewInfo;
		private System.Windows.Forms.MenuItem menuItemGotoHeading;
		private System.Windows.Forms.MenuItem menuItemNextHeading;
		private System.Windows.Forms.MenuItem menuItemPrevHeading;
		private System.Windows.Forms.MenuItem menuItemGotoParagraph;
		private System.Windows.Forms.MenuItem menuItemNextParagraph;
		private System.Windows.Forms.MenuItem menuItemPrevParagraph;
		private System.Windows.Forms.MenuItem menuItemEdit;
		private System.Windows.Forms.MenuItem menuItemEditMarkBlock;
		private System.Windows.Forms.MenuItem menuItemEditCopy;
		private System.Windows.Forms.MenuItem menuItemEditPaste;
		private System.Windows.Forms.MenuItem menuItemEditMarkAll;
		private System.Windows.Forms.MenuItem menuItemGotoPageTop;
		private System.Windows.Forms.MenuItem menuItemGotoPageEnd;
		private System.Windows.Forms.MenuItem menuItemTools;
		private System.Windows.Forms.MenuItem menuItemStartReading;
		private System.Windows.Forms.MenuItem menuItemStopReading;
		private System.Windows.Forms.MenuItem menuItemTempFilesDelete;
		private System.Windows.Forms.MenuItem menuItemOpenUrl;
		private System.Windows.Forms.MenuItem menuItemOpenFile;
		private System.Windows.Forms.MenuItem menuItemSetHomePage;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.MenuItem menuItemCurSentence;
		private System.Windows.Forms.MenuItem menuItemCurParagraph;
		private System.Windows.Forms.MenuItem menuItemGotoChar;
		private System.Windows.Forms.MenuItem menuItemNextChar;
		private System.Windows.Forms.MenuItem menuItemPrevChar;
		private System.Windows.Forms.MenuItem menuItemCurChar;
		private System.Windows.Forms.MenuItem menuItemGotoWord;
		private System.Windows.Forms.MenuItem menuItemNextWord;
		private System.Windows.Forms.MenuItem menuItemPrevWord;
		private System.Windows.Forms.MenuItem menuItemCurWord;
		private System.Windows.Forms.MenuItem menuItemEditUnmark;
		private System.Windows.Forms.MenuItem menuItemGotoTable;
		private System.Windows.Forms.MenuItem menuItemNextTable;
		private System.Windows.Forms.MenuItem menuItemPrevTable;
		private System.Windows.Forms.MenuItem menuItemCurTable;
		private System.Windows.Forms.MenuItem menuItemNextCell;
		private System.Windows.Forms.MenuItem menuItemPrevCell;
		private System.Windows.Forms.MenuItem menuItemCurCell;
		private System.Windows.Forms.MenuItem menuItemDownCell;
		private System.Windows.Forms.MenuItem menuItemUpCell;
		private System.Windows.Forms.MenuItem menuItemNextRow;
		private System.Windows.Forms.MenuItem menuItemPrevRow;
		private System.Windows.Forms.MenuItem menuItemCurRow;
		private System.Windows.Forms.MenuItem menuItemAudio;
		private System.Windows.Forms.MenuItem menuItemAudioResumePause;
		private System.Windows.Forms.MenuItem menuItemAudioStop;
		private System.Windows.Forms.MenuItem menuItemGotoLine;
		private System.Windows.Forms.MenuItem menuItemNextLine;
		private System.Windows.Forms.MenuItem menuItemPrevLine;
		private System.Windows.Forms.MenuItem menuItemCurLine;
		private System.Windows.Forms.MenuItem menuItemAudioSave;
		private System.Windows.Forms.MenuItem menuItemFeeds;
		private System.Windows.Forms.MenuItem menuItemFeedsViewSubs;
		private System.Windows.Forms.MenuItem menuItemFeedsLivePage;
		private System.Windows.Forms.MenuItem menuItemFeedsAdd;
		private System.Windows.Forms.MenuItem menuItemDLManager;

		/// <summary>
		/// Registers this form's entry in the shell menu and delivers file offers.
		/// AppManager_On_MenuItemClick and AppManager_On_FileOffered are its two event sinks.
		/// </summary>
		private AppManager AppManager;
		private Pronto.FormReader FormReader;

		/// <summary>
		/// Set only after Connect succeeds. It is cleared when a freshly started service needs a
		/// new connection and on Exit, and ShowBrowser reads it to choose between connecting and
		/// merely showing the form.
		/// </summary>
		private bool IPCConnected = false;
		/// <summary>
		/// Filled by RequestRestart and navigated to by request_restart_handler once the user
		/// dismisses the problem message.
		/// </summary>
		private string RestartUrl = "";

		/// <summary>
		/// SendStrings sends the string fields that lie between the SERVICE_STRINGS_START and
		/// SERVICE_STRINGS_END marker fields to the service, so the order of fields in that class
		/// matters.
		/// </summary>
		public WebBrowser_Strings Strings;			// Fields are accessed by IPC
		/// <summary>
		/// Filled from WebBrowser.xml in the constructor. Its save callback,
		/// SettingsSavedNotification, resends the settings to the service.
		/// </summary>
		private WebBrowser_Settings Settings;

		/// <summary>
		/// These dialogs are created in the constructor and reused. Summary, info, settings,
		/// history and favorites dialogs are instead disposed and rebuilt on each use, and find,
		/// download and feed dialogs are created lazily on first use.
		/// </summary>
		private Windows WindowsDlg;
		private Open OpenDlg;
		private Favorites FavDlg;
		private Find FindDlg;
		private History HistoryDlg;
		private ImageInfo ImageInfoDlg;
		private LinkInfo LinkInfoDlg;
		private Settings SettingsDlg;
		private Summary SummaryDlg;
		private DLProgress DLProgressDlg;
		private DLManager DLManagerDlg;
		/// <summary>
		/// Public so other dialogs, such as LinkInfo, can read the same database. OnDocComplete
		/// records each page with a non-empty url into it.
		/// </summary>
		public HistoryDB History;
		private Streaming StreamPlayer;
		private Pronto.StandardDialogs.SaveAsDlg DownloadSaveAs;
		private Pronto.StandardDialogs.SaveAsDlg FavoritesSaveAs;
		private Pronto.StandardDialogs.SaveAsDlg SaveAs;
		private Pronto.StandardDialogs.OpenFileDlg SelectFile;
		private Pronto.StandardDialogs.OpenFileDlg OpenFile;

		/// <summary>
		/// Holds the finished download's path between OnDownloadComplete and DownloadSaveAs_done.
		/// The file is then moved to the chosen name or deleted.
		/// </summary>
		private string DownloadSourceFile;
		/// <summary>
		/// Set from on_doc_complete or from the selected window entry, and cleared by Navigate.
		/// Title, url and feeds always change together.
		/// </summary>
		private string CurrentWebPageTitle;
		private string CurrentWebPageUrl;
		/// <summary>
		/// Holds the raw outer XML of the page's feeds element, not a url. GetPageWebFeeds parses
		/// it later.
		/// </summary>
		private string CurrentWebPageFeeds;
		/// <summary>
		/// Added to the form's Controls in the constructor. The feed viewers and the add dialog
		/// share this one instance.
		/// </summary>
		private WebFeedCatcher FeedCatcher;
		private WebFeedDBView FeedDB;
		private WebFeedViewer FeedViewer;
		private WebFeedLiveViewer FeedLiveViewer;
		private WebFeedAdd FeedAdd;
		/// <summary>
		/// Carries the url from FavSave to FavoritesSaveAs_done, because the save dialog reports
		/// only the chosen file name.
		/// </summary>
		private string FavSaveUrl;

		/// <summary>
		/// Turned on when the current window reports has_media equal to "True" and turned off
		/// otherwise, on navigation and on Exit.
		/// </summary>
		private Pronto.Audio.ExternalSound HasMedia;

		/// <summary>
		/// Tracked through the Activated and Deactivate events. OnDocComplete checks it before
		/// activating the form.
		/// </summary>
		private bool IsActive;
		/// <summary>
		/// Name of the last element handled by OnRxedMsg. It lets a run of "navigating" messages be
		/// announced only once.
		/// </summary>
		private string lastCmd = "";
		/// <summary>
		/// A one-shot flag: code about to cause an activation sets it so the generic focus message
		/// is not spoken, and WebBrowser_Activated clears it on every activation.
		/// </summary>
		public bool SuppressActivateMsg = true;


		/// <summary>
		/// Disposes only the designer's components container before the base form.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Builds a single "Menu" root holding File, Edit, Go To, Search, View, Favorites and
		/// Tools, and wires each leaf's Click to its handler. The constructor later passes the form
		/// to FormReader.LocalizeControls.
		/// </summary>
		private void InitializeComponent()
		{
			this.BrowserIPC = new IPCControl.IPC();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItemFile = new System.Windows.Forms.MenuItem();
			this.menuItemOpen = new System.Windows.Forms.MenuItem();
			this.menuItemOpenUrl = new System.Windows.Forms.MenuItem();
			this.menuItemOpenFile = new System.Windows.Forms.MenuItem();
			this.menuItemSave = new System.Windows.Forms.MenuItem();
			this.menuItemSavePage = new System.Windows.Forms.MenuItem();
			this.menuItemSaveTarget = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.menuItemEdit = new System.Windows.Forms.MenuItem();
			this.menuItemEditMarkBlock = new System.Windows.Forms.MenuItem();
			this.menuItemEditCopy = new System.Windows.Forms.MenuItem();
			this.menuItemEditPaste = new System.Windows.Forms.MenuItem();
			this.menuItemEditMarkAll = new System.Windows.Forms.MenuItem();
			this.menuItemEditUnmark = new System.Windows.Forms.MenuItem();
			this.menuItemGoTo = new System.Windows.Forms.MenuItem();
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
			this.menuItemGoToBack = new System.Windows.Forms.MenuItem();
			this.menuItemGoToFwd = new System.Windows.Forms.MenuItem();
			this.menuItemHomePage = new System.Windows.Forms.MenuItem();
			this.menuItemGotoPageTop = new System.Windows.Forms.MenuItem();
			this.menuItemGotoPageEnd = new System.Windows.Forms.MenuItem();
			this.menuItemGotoTextBox = new System.Windows.Forms.MenuItem();
			this.menuItemNextTextBox = new System.Windows.Forms.MenuItem();
			this.menuItemPrevTextBox = new System.Windows.Forms.MenuItem();
			this.menuItemGotoControl = new System.Windows.Forms.MenuItem();
			this.menuItemNextControl = new System.Windows.Forms.MenuItem();
			this.menuItemPrevControl = new System.Windows.Forms.MenuItem();
			this.menuItemGotoLink = new System.Windows.Forms.MenuItem();
			this.menuItemNextLink = new System.Windows.Forms.MenuItem();
			this.menuItemPrevLink = new System.Windows.Forms.MenuItem();
			this.menuItemGotoLinkOrControl = new System.Windows.Forms.MenuItem();
			this.menuItemNextActEle = new System.Windows.Forms.MenuItem();
			this.menuItemPrevActEle = new System.Windows.Forms.MenuItem();
			this.menuItemGotoHeading = new System.Windows.Forms.MenuItem();
			this.menuItemNextHeading = new System.Windows.Forms.MenuItem();
			this.menuItemPrevHeading = new System.Windows.Forms.MenuItem();
			this.menuItemGotoTextBlock = new System.Windows.Forms.MenuItem();
			this.menuItemNextText = new System.Windows.Forms.MenuItem();
			this.menuItemPrevText = new System.Windows.Forms.MenuItem();
			this.menuItemGotoTable = new System.Windows.Forms.MenuItem();
			this.menuItemNextCell = new System.Windows.Forms.MenuItem();
			this.menuItemPrevCell = new System.Windows.Forms.MenuItem();
			this.menuItemCurCell = new System.Windows.Forms.MenuItem();
			this.menuItemDownCell = new System.Windows.Forms.MenuItem();
			this.menuItemUpCell = new System.Windows.Forms.MenuItem();
			this.menuItemNextRow = new System.Windows.Forms.MenuItem();
			this.menuItemPrevRow = new System.Windows.Forms.MenuItem();
			this.menuItemCurRow = new System.Windows.Forms.MenuItem();
			this.menuItemNextTable = new System.Windows.Forms.MenuItem();
			this.menuItemPrevTable = new System.Windows.Forms.MenuItem();
			this.menuItemCurTable = new System.Windows.Forms.MenuItem();
			this.menuItemGotoFrame = new System.Windows.Forms.MenuItem();
			this.menuItemNextFrame = new System.Windows.Forms.MenuItem();
			this.menuItemPrevFrame = new System.Windows.Forms.MenuItem();
			this.menuItemFind = new System.Windows.Forms.MenuItem();
			this.menuItemFindNew = new System.Windows.Forms.MenuItem();
			this.menuItemFindRepeat = new System.Windows.Forms.MenuItem();
			this.menuItemView = new System.Windows.Forms.MenuItem();
			this.menuItemSummary = new System.Windows.Forms.MenuItem();
			this.menuItemRefresh = new System.Windows.Forms.MenuItem();
			this.menuItemHistory = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryByDate = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryToday = new System.Windows.Forms.MenuItem();
			this.menuItemHistorySaturday = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryFriday = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryThursday = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryWednesday = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryTuesday = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryMonday = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryLastWeek = new System.Windows.Forms.MenuItem();
			this.menuItemHistory2WeeksAgo = new System.Windows.Forms.MenuItem();
			this.menuItemHistory3WeeksAgo = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryBySite = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryMostVisited = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryTodayOrder = new System.Windows.Forms.MenuItem();
			this.menuItemHistoryDelete = new System.Windows.Forms.MenuItem();
			this.menuItemWindows = new System.Windows.Forms.MenuItem();
			this.menuItemSettings = new System.Windows.Forms.MenuItem();
			this.menuItemViewInfo = new System.Windows.Forms.MenuItem();
			this.menuItemFavorites = new System.Windows.Forms.MenuItem();
			this.menuItemFavoritesAdd = new System.Windows.Forms.MenuItem();
			this.menuItemFavoritesView = new System.Windows.Forms.MenuItem();
			this.menuItemFavoritesOrganize = new System.Windows.Forms.MenuItem();
			this.menuItemTools = new System.Windows.Forms.MenuItem();
			this.menuItemSetHomePage = new System.Windows.Forms.MenuItem();
			this.menuItemStartReading = new System.Windows.Forms.MenuItem();
			this.menuItemStopReading = new System.Windows.Forms.MenuItem();
			this.menuItemTempFilesDelete = new System.Windows.Forms.MenuItem();
			this.menuItemAudio = new System.Windows.Forms.MenuItem();
			this.menuItemAudioResumePause = new System.Windows.Forms.MenuItem();
			this.menuItemAudioStop = new System.Windows.Forms.MenuItem();
			this.menuItemAudioSave = new System.Windows.Forms.MenuItem();
			this.menuItemFeeds = new System.Windows.Forms.MenuItem();
			this.menuItemFeedsViewSubs = new System.Windows.Forms.MenuItem();
			this.menuItemFeedsLivePage = new System.Windows.Forms.MenuItem();
			this.menuItemFeedsAdd = new System.Windows.Forms.MenuItem();
			this.menuItemDLManager = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			// 
			// BrowserIPC
			// 
			this.BrowserIPC.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange;
			this.BrowserIPC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.BrowserIPC.Location = new System.Drawing.Point(3, 32);
			this.BrowserIPC.Name = "BrowserIPC";
			this.BrowserIPC.Size = new System.Drawing.Size(312, 140);
			this.BrowserIPC.TabIndex = 2;
			//
			// mainMenu1
			//
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			//
			// menuItem1
			//
			this.menuItem1.MenuItems.Add(this.menuItemFile);
			this.menuItem1.MenuItems.Add(this.menuItemEdit);
			this.menuItem1.MenuItems.Add(this.menuItemGoTo);
			this.menuItem1.MenuItems.Add(this.menuItemFind);
			this.menuItem1.MenuItems.Add(this.menuItemView);
			this.menuItem1.MenuItems.Add(this.menuItemFavorites);
			this.menuItem1.MenuItems.Add(this.menuItemTools);
			this.menuItem1.Text = "Menu";
			//
			// menuItemFile
			//
			this.menuItemFile.MenuItems.Add(this.menuItemOpen);
			this.menuItemFile.MenuItems.Add(this.menuItemSave);
			this.menuItemFile.MenuItems.Add(this.menuItemExit);
			this.menuItemFile.Text = "File";
			//
			// menuItemOpen
			//
			this.menuItemOpen.MenuItems.Add(this.menuItemOpenUrl);
			this.menuItemOpen.MenuItems.Add(this.menuItemOpenFile);
			this.menuItemOpen.Text = "Open";
			//
			// menuItemOpenUrl
			//
			this.menuItemOpenUrl.Text = "Open URL";
			this.menuItemOpenUrl.Click += new System.EventHandler(this.menuItemOpenUrl_Click);
			//
			// menuItemOpenFile
			//
			this.menuItemOpenFile.Text = "Open File";
			this.menuItemOpenFile.Click += new System.EventHandler(this.menuItemOpenFile_Click);
			//
			// menuItemSave
			//
			this.menuItemSave.MenuItems.Add(this.menuItemSavePage);
			this.menuItemSave.MenuItems.Add(this.menuItemSaveTarget);
			this.menuItemSave.Text = "Save";
			//
			// menuItemSavePage
			//
			this.menuItemSavePage.Text = "Save Current Page";
			this.menuItemSavePage.Click += new System.EventHandler(this.menuItemSavePage_Click);
			//
			// menuItemSaveTarget
			//
			this.menuItemSaveTarget.Text = "Save Link Target As";
			this.menuItemSaveTarget.Click += new System.EventHandler(this.menuItemSaveTarget_Click);
			//
			// menuItemExit
			//
			this.menuItemExit.Text = "Exit";
			this.menuItemExit.Click += new System.EventHandler(this.menuItemExit_Click);
			//
			// menuItemEdit
			//
			this.menuItemEdit.MenuItems.Add(this.menuItemEditMarkBlock);
			this.menuItemEdit.MenuItems.Add(this.menuItemEditCopy);
			this.menuItemEdit.MenuItems.Add(this.menuItemEditPaste);
			this.menuItemEdit.MenuItems.Add(this.menuItemEditMarkAll);
			this.menuItemEdit.MenuItems.Add(this.menuItemEditUnmark);
			this.menuItemEdit.Text = "Edit";
			//
			// menuItemEditMarkBlock
			//
			this.menuItemEditMarkBlock.Text = "Mark Block Start/End";
			this.menuItemEditMarkBlock.Click += new System.EventHandler(this.menuItemEditMarkBlock_Click);
			//
			// menuItemEditCopy
			//
			this.menuItemEditCopy.Text = "Copy";
			this.menuItemEditCopy.Click += new System.EventHandler(this.menuItemEditCopy_Click);
			//
			// menuItemEditPaste
			//
			this.menuItemEditPaste.Text = "Paste";
			this.menuItemEditPaste.Click += new System.EventHandler(this.menuItemEditPaste_Click);
			//
			// menuItemEditMarkAll
			//
			this.menuItemEditMarkAll.Text = "Mark All";
			this.menuItemEditMarkAll.Click += new System.EventHandler(this.menuItemEditMarkAll_Click);
			//
			// menuItemEditUnmark
			//
			this.menuItemEditUnmark.Text = "Unmark Block";
			this.menuItemEditUnmark.Click += new System.EventHandler(this.menuItemEditUnmark_Click);
			//
			// menuItemGoTo
			//
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoChar);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoWord);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoLine);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoSentence);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoParagraph);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoPage);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoTextBox);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoControl);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoLink);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoLinkOrControl);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoHeading);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoTextBlock);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoTable);
			this.menuItemGoTo.MenuItems.Add(this.menuItemGotoFrame);
			this.menuItemGoTo.Text = "Go To";
			//
			// menuItemGotoChar
			//
			this.menuItemGotoChar.MenuItems.Add(this.menuItemNextChar);
			this.menuItemGotoChar.MenuItems.Add(this.menuItemPrevChar);
			this.menuItemGotoChar.MenuItems.Add(this.menuItemCurChar);
			this.menuItemGotoChar.Text = "Character";
			//
			// menuItemNextChar
			//
			this.menuItemNextChar.Text = "Next Character";
			this.menuItemNextChar.Click += new System.EventHandler(this.menuItemNextChar_Click);
			//
			// menuItemPrevChar
			//
			this.menuItemPrevChar.Text = "Previous Character";
			this.menuItemPrevChar.Click += new System.EventHandler(this.menuItemPrevChar_Click);
			//
			// menuItemCurChar
			//
			this.menuItemCurChar.Text = "Read Current Character";
			this.menuItemCurChar.Click += new System.EventHandler(this.menuItemCurChar_Click);
			//
			// menuItemGotoWord
			//
			this.menuItemGotoWord.MenuItems.Add(this.menuItemNextWord);
			this.menuItemGotoWord.MenuItems.Add(this.menuItemPrevWord);
			this.menuItemGotoWord.MenuItems.Add(this.menuItemCurWord);
			this.menuItemGotoWord.Text = "Word";
			//
			// menuItemNextWord
			//
			this.menuItemNextWord.Text = "Next Word";
			this.menuItemNextWord.Click += new System.EventHandler(this.menuItemNextWord_Click);
			//
			// menuItemPrevWord
			//
			this.menuItemPrevWord.Text = "Previous Word";
			this.menuItemPrevWord.Click += new System.EventHandler(this.menuItemPrevWord_Click);
			//
			// menuItemCurWord
			//
			this.menuItemCurWord.Text = "Read Current Word";
			this.menuItemCurWord.Click += new System.EventHandler(this.menuItemCurWord_Click);
			//
			// menuItemGotoLine
			//
			this.menuItemGotoLine.MenuItems.Add(this.menuItemNextLine);
			this.menuItemGotoLine.MenuItems.Add(this.menuItemPrevLine);
			this.menuItemGotoLine.MenuItems.Add(this.menuItemCurLine);
			this.menuItemGotoLine.Text = "Line";
			//
			// menuItemNextLine
			//
			this.menuItemNextLine.Text = "Next Line";
			this.menuItemNextLine.Click += new System.EventHandler(this.menuItemNextLine_Click);
			//
			// menuItemPrevLine
			//
			this.menuItemPrevLine.Text = "Previous Line";
			this.menuItemPrevLine.Click += new System.EventHandler(this.menuItemPrevLine_Click);
			//
			// menuItemCurLine
			//
			this.menuItemCurLine.Text = "Read Current Line";
			this.menuItemCurLine.Click += new System.EventHandler(this.menuItemCurLine_Click);
			//
			// menuItemGotoSentence
			//
			this.menuItemGotoSentence.MenuItems.Add(this.menuItemNextSentence);
			this.menuItemGotoSentence.MenuItems.Add(this.menuItemPrevSentence);
			this.menuItemGotoSentence.MenuItems.Add(this.menuItemCurSentence);
			this.menuItemGotoSentence.Text = "Sentence";
			//
			// menuItemNextSentence
			//
			this.menuItemNextSentence.Text = "Next Sentence";
			this.menuItemNextSentence.Click += new System.EventHandler(this.menuItemNextSentence_Click);
			//
			// menuItemPrevSentence
			//
			this.menuItemPrevSentence.Text = "Previous Sentence";
			this.menuItemPrevSentence.Click += new System.EventHandler(this.menuItemPrevSentence_Click);
			//
			// menuItemCurSentence
			//
			this.menuItemCurSentence.Text = "Read Current Sentence";
			this.menuItemCurSentence.Click += new System.EventHandler(this.menuItemCurSentence_Click);
			//
			// menuItemGotoParagraph
			//
			this.menuItemGotoParagraph.MenuItems.Add(this.menuItemNextParagraph);
			this.menuItemGotoParagraph.MenuItems.Add(this.menuItemPrevParagraph);
			this.menuItemGotoParagraph.MenuItems.Add(this.menuItemCurParagraph);
			this.menuItemGotoParagraph.Text = "Paragraph";
			//
			// menuItemNextParagraph
			//
			this.menuItemNextParagraph.Text = "Next Paragraph";
			this.menuItemNextParagraph.Click += new System.EventHandler(this.menuItemNextParagraph_Click);
			//
			// menuItemPrevParagraph
			//
			this.menuItemPrevParagraph.Text = "Previous Paragraph";
			this.menuItemPrevParagraph.Click += new System.EventHandler(this.menuItemPrevParagraph_Click);
			//
			// menuItemCurParagraph
			//
			this.menuItemCurParagraph.Text = "Read Current Paragraph";
			this.menuItemCurParagraph.Click += new System.EventHandler(this.menuItemCurParagraph_Click);
			//
			// menuItemGotoPage
			//
			this.menuItemGotoPage.MenuItems.Add(this.menuItemGoToBack);
			this.menuItemGotoPage.MenuItems.Add(this.menuItemGoToFwd);
			this.menuItemGotoPage.MenuItems.Add(this.menuItemHomePage);
			this.menuItemGotoPage.MenuItems.Add(this.menuItemGotoPageTop);
			this.menuItemGotoPage.MenuItems.Add(this.menuItemGotoPageEnd);
			this.menuItemGotoPage.Text = "Page";
			//
			// menuItemGoToBack
			//
			this.menuItemGoToBack.Text = "Back a Page";
			this.menuItemGoToBack.Click += new System.EventHandler(this.menuItemGoToBack_Click);
			//
			// menuItemGoToFwd
			//
			this.menuItemGoToFwd.Text = "Forward a Page";
			this.menuItemGoToFwd.Click += new System.EventHandler(this.menuItemGoToFwd_Click);
			//
			// menuItemHomePage
			//
			this.menuItemHomePage.Text = "Home Page";
			this.menuItemHomePage.Click += new System.EventHandler(this.menuItemHomePage_Click);
			//
			// menuItemGotoPageTop
			//
			this.menuItemGotoPageTop.Text = "Top of Page";
			this.menuItemGotoPageTop.Click += new System.EventHandler(this.menuItemGotoPageTop_Click);
			//
			// menuItemGotoPageEnd
			//
			this.menuItemGotoPageEnd.Text = "End of Page";
			this.menuItemGotoPageEnd.Click += new System.EventHandler(this.menuItemGotoPageEnd_Click);
			//
			// menuItemGotoTextBox
			//
			this.menuItemGotoTextBox.MenuItems.Add(this.menuItemNextTextBox);
			this.menuItemGotoTextBox.MenuItems.Add(this.menuItemPrevTextBox);
			this.menuItemGotoTextBox.Text = "Text Box";
			//
			// menuItemNextTextBox
			//
			this.menuItemNextTextBox.Text = "Next Text Box";
			this.menuItemNextTextBox.Click += new System.EventHandler(this.menuItemNextEditBox_Click);
			//
			// menuItemPrevTextBox
			//
			this.menuItemPrevTextBox.Text = "Previous Text Box";
			this.menuItemPrevTextBox.Click += new System.EventHandler(this.menuItemPrevEditBox_Click);
			//
			// menuItemGotoControl
			//
			this.menuItemGotoControl.MenuItems.Add(this.menuItemNextControl);
			this.menuItemGotoControl.MenuItems.Add(this.menuItemPrevControl);
			this.menuItemGotoControl.Text = "Control";
			//
			// menuItemNextControl
			//
			this.menuItemNextControl.Text = "Next Control";
			this.menuItemNextControl.Click += new System.EventHandler(this.menuItemNextControl_Click);
			//
			// menuItemPrevControl
			//
			this.menuItemPrevControl.Text = "Previous Control";
			this.menuItemPrevControl.Click += new System.EventHandler(this.menuItemPrevControl_Click);
			//
			// menuItemGotoLink
			//
			this.menuItemGotoLink.MenuItems.Add(this.menuItemNextLink);
			this.menuItemGotoLink.MenuItems.Add(this.menuItemPrevLink);
			this.menuItemGotoLink.Text = "Link";
			//
			// menuItemNextLink
			//
			this.menuItemNextLink.Text = "Next Link";
			this.menuItemNextLink.Click += new System.EventHandler(this.menuItemNextLink_Click);
			//
			// menuItemPrevLink
			//
			this.menuItemPrevLink.Text = "Previous Link";
			this.menuItemPrevLink.Click += new System.EventHandler(this.menuItemPrevLink_Click);
			//
			// menuItemGotoLinkOrControl
			//
			this.menuItemGotoLinkOrControl.MenuItems.Add(this.menuItemNextActEle);
			this.menuItemGotoLinkOrControl.MenuItems.Add(this.menuItemPrevActEle);
			this.menuItemGotoLinkOrControl.Text = "Link or Control";
			//
			// menuItemNextActEle
			//
			this.menuItemNextActEle.Text = "Next Link or Control";
			this.menuItemNextActEle.Click += new System.EventHandler(this.menuItemNextActEle_Click);
			//
			// menuItemPrevActEle
			//
			this.menuItemPrevActEle.Text = "Previous Link or Control";
			this.menuItemPrevActEle.Click += new System.EventHandler(this.menuItemPrevActEle_Click);
			//
			// menuItemGotoHeading
			//
			this.menuItemGotoHeading.MenuItems.Add(this.menuItemNextHeading);
			this.menuItemGotoHeading.MenuItems.Add(this.menuItemPrevHeading);
			this.menuItemGotoHeading.Text = "Heading";
			//
			// menuItemNextHeading
			//
			this.menuItemNextHeading.Text = "Next Heading";
			this.menuItemNextHeading.Click += new System.EventHandler(this.menuItemNextHeading_Click);
			//
			// menuItemPrevHeading
			//
			this.menuItemPrevHeading.Text = "Previous Heading";
			this.menuItemPrevHeading.Click += new System.EventHandler(this.menuItemPrevHeading_Click);
			//
			// menuItemGotoTextBlock
			//
			this.menuItemGotoTextBlock.MenuItems.Add(this.menuItemNextText);
			this.menuItemGotoTextBlock.MenuItems.Add(this.menuItemPrevText);
			this.menuItemGotoTextBlock.Text = "Text Block";
			//
			// menuItemNextText
			//
			this.menuItemNextText.Text = "Next Text Block";
			this.menuItemNextText.Click += new System.EventHandler(this.menuItemNextText_Click);
			//
			// menuItemPrevText
			//
			this.menuItemPrevText.Text = "Previous Text Block";
			this.menuItemPrevText.Click += new System.EventHandler(this.menuItemPrevText_Click);
			//
			// menuItemGotoTable
			//
			this.menuItemGotoTable.MenuItems.Add(this.menuItemNextCell);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemPrevCell);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemCurCell);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemDownCell);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemUpCell);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemNextRow);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemPrevRow);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemCurRow);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemNextTable);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemPrevTable);
			this.menuItemGotoTable.MenuItems.Add(this.menuItemCurTable);
			this.menuItemGotoTable.Text = "Table";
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
			// menuItemCurCell
			//
			this.menuItemCurCell.Text = "Read Current Cell";
			this.menuItemCurCell.Click += new System.EventHandler(this.menuItemCurCell_Click);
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
			// menuItemCurRow
			//
			this.menuItemCurRow.Text = "Read Current Row";
			this.menuItemCurRow.Click += new System.EventHandler(this.menuItemCurRow_Click);
			//
			// menuItemNextTable
			//
			this.menuItemNextTable.Text = "Next Table";
			this.menuItemNextTable.Click += new System.EventHandler(this.menuItemNextTable_Click);
			//
			// menuItemPrevTable
			//
			this.menuItemPrevTable.Text = "Previous Table";
			this.menuItemPrevTable.Click += new System.EventHandler(this.menuItemPrevTable_Click);
			//
			// menuItemCurTable
			//
			this.menuItemCurTable.Text = "Current Table Details";
			this.menuItemCurTable.Click += new System.EventHandler(this.menuItemCurTable_Click);
			//
			// menuItemGotoFrame
			//
			this.menuItemGotoFrame.MenuItems.Add(this.menuItemNextFrame);
			this.menuItemGotoFrame.MenuItems.Add(this.menuItemPrevFrame);
			this.menuItemGotoFrame.Text = "Frame";
			//
			// menuItemNextFrame
			//
			this.menuItemNextFrame.Text = "Next Frame";
			this.menuItemNextFrame.Click += new System.EventHandler(this.menuItemNextFrame_Click);
			//
			// menuItemPrevFrame
			//
			this.menuItemPrevFrame.Text = "Previous Frame";
			this.menuItemPrevFrame.Click += new System.EventHandler(this.menuItemPrevFrame_Click);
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
			// menuItemView
			//
			this.menuItemView.MenuItems.Add(this.menuItemSummary);
			this.menuItemView.MenuItems.Add(this.menuItemRefresh);
			this.menuItemView.MenuItems.Add(this.menuItemHistory);
			this.menuItemView.MenuItems.Add(this.menuItemWindows);
			this.menuItemView.MenuItems.Add(this.menuItemDLManager);
			this.menuItemView.MenuItems.Add(this.menuItemSettings);
			this.menuItemView.MenuItems.Add(this.menuItemViewInfo);
			this.menuItemView.Text = "View";
			//
			// menuItemSummary
			//
			this.menuItemSummary.Text = "Page Summary";
			this.menuItemSummary.Click += new System.EventHandler(this.menuItemSummary_Click);
			//
			// menuItemRefresh
			//
			this.menuItemRefresh.Text = "Refresh";
			this.menuItemRefresh.Click += new System.EventHandler(this.menuItemRefresh_Click);
			//
			// menuItemHistory
			//
			this.menuItemHistory.MenuItems.Add(this.menuItemHistoryByDate);
			this.menuItemHistory.MenuItems.Add(this.menuItemHistoryBySite);
			this.menuItemHistory.MenuItems.Add(this.menuItemHistoryMostVisited);
			this.menuItemHistory.MenuItems.Add(this.menuItemHistoryTodayOrder);
			this.menuItemHistory.MenuItems.Add(this.menuItemHistoryDelete);
			this.menuItemHistory.Text = "History";
			//
			// menuItemHistoryByDate
			//
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryToday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistorySaturday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryFriday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryThursday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryWednesday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryTuesday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryMonday);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistoryLastWeek);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistory2WeeksAgo);
			this.menuItemHistoryByDate.MenuItems.Add(this.menuItemHistory3WeeksAgo);
			this.menuItemHistoryByDate.Text = "By Date";
			//
			// menuItemHistoryToday
			//
			this.menuItemHistoryToday.Text = "Today";
			this.menuItemHistoryToday.Click += new System.EventHandler(this.menuItemHistoryToday_Click);
			//
			// menuItemHistorySaturday
			//
			this.menuItemHistorySaturday.Text = "Saturday";
			this.menuItemHistorySaturday.Click += new System.EventHandler(this.menuItemHistorySaturday_Click);
			//
			// menuItemHistoryFriday
			//
			this.menuItemHistoryFriday.Text = "Friday";
			this.menuItemHistoryFriday.Click += new System.EventHandler(this.menuItemHistoryFriday_Click);
			//
			// menuItemHistoryThursday
			//
			this.menuItemHistoryThursday.Text = "Thursday";
			this.menuItemHistoryThursday.Click += new System.EventHandler(this.menuItemHistoryThursday_Click);
			//
			// menuItemHistoryWednesday
			//
			this.menuItemHistoryWednesday.Text = "Wednesday";
			this.menuItemHistoryWednesday.Click += new System.EventHandler(this.menuItemHistoryWednesday_Click);
			//
			// menuItemHistoryTuesday
			//
			this.menuItemHistoryTuesday.Text = "Tuesday";
			this.menuItemHistoryTuesday.Click += new System.EventHandler(this.menuItemHistoryTuesday_Click);
			//
			// menuItemHistoryMonday
			//
			this.menuItemHistoryMonday.Text = "Monday";
			this.menuItemHistoryMonday.Click += new System.EventHandler(this.menuItemHistoryMonday_Click);
			//
			// menuItemHistoryLastWeek
			//
			this.menuItemHistoryLastWeek.Text = "Last Week";
			this.menuItemHistoryLastWeek.Click += new System.EventHandler(this.menuItemHistoryLastWeek_Click);
			//
			// menuItemHistory2WeeksAgo
			//
			this.menuItemHistory2WeeksAgo.Text = "2 Weeks Ago";
			this.menuItemHistory2WeeksAgo.Click += new System.EventHandler(this.menuItemHistory2WeeksAgo_Click);
			//
			// menuItemHistory3WeeksAgo
			//
			this.menuItemHistory3WeeksAgo.Text = "3 Weeks Ago";
			this.menuItemHistory3WeeksAgo.Click += new System.EventHandler(this.menuItemHistory3WeeksAgo_Click);
			//
			// menuItemHistoryBySite
			//
			this.menuItemHistoryBySite.Text = "By Site";
			this.menuItemHistoryBySite.Click += new System.EventHandler(this.menuItemHistoryBySite_Click);
			//
			// menuItemHistoryMostVisited
			//
			this.menuItemHistoryMostVisited.Text = "Most Visited";
			this.menuItemHistoryMostVisited.Click += new System.EventHandler(this.menuItemHistoryMostVisited_Click);
			//
			// menuItemHistoryTodayOrder
			//
			this.menuItemHistoryTodayOrder.Text = "Order Visited Today";
			this.menuItemHistoryTodayOrder.Click += new System.EventHandler(this.menuItemHistoryTodayOrder_Click);
			//
			// menuItemHistoryDelete
			//
			this.menuItemHistoryDelete.Text = "Delete History";
			this.menuItemHistoryDelete.Click += new System.EventHandler(this.menuItemHistoryDelete_Click);
			//
			// menuItemWindows
			//
			this.menuItemWindows.Text = "Windows";
			this.menuItemWindows.Click += new System.EventHandler(this.menuItemWindows_Click);
			//
			// menuItemSettings
			//
			this.menuItemSettings.Text = "Settings";
			this.menuItemSettings.Click += new System.EventHandler(this.menuItemSettings_Click);
			//
			// menuItemViewInfo
			//
			this.menuItemViewInfo.Text = "Link or Image Information";
			this.menuItemViewInfo.Click += new System.EventHandler(this.menuItemViewInfo_Click);
			//
			// menuItemFavorites
			//
			this.menuItemFavorites.MenuItems.Add(this.menuItemFavoritesAdd);
			this.menuItemFavorites.MenuItems.Add(this.menuItemFavoritesView);
			this.menuItemFavorites.MenuItems.Add(this.menuItemFavoritesOrganize);
			this.menuItemFavorites.Text = "Favorites";
			//
			// menuItemFavoritesAdd
			//
			this.menuItemFavoritesAdd.Text = "Add New Favorite";
			this.menuItemFavoritesAdd.Click += new System.EventHandler(this.menuItemFavoritesAdd_Click);
			//
			// menuItemFavoritesView
			//
			this.menuItemFavoritesView.Text = "View Favorites";
			this.menuItemFavoritesView.Click += new System.EventHandler(this.menuItemFavoritesView_Click);
			//
			// menuItemFavoritesOrganize
			//
			this.menuItemFavoritesOrganize.Text = "Organize Favorites";
			this.menuItemFavoritesOrganize.Click += new System.EventHandler(this.menuItemFavoritesOrganize_Click);
			//
			// menuItemTools
			//
			this.menuItemTools.MenuItems.Add(this.menuItemSetHomePage);
			this.menuItemTools.MenuItems.Add(this.menuItemStartReading);
			this.menuItemTools.MenuItems.Add(this.menuItemStopReading);
			this.menuItemTools.MenuItems.Add(this.menuItemTempFilesDelete);
			this.menuItemTools.MenuItems.Add(this.menuItemAudio);
			this.menuItemTools.MenuItems.Add(this.menuItemFeeds);
			this.menuItemTools.Text = "Tools";
			//
			// menuItemSetHomePage
			//
			this.menuItemSetHomePage.Text = "Set Current Page as Home Page";
			this.menuItemSetHomePage.Click += new System.EventHandler(this.menuItemSetHomePage_Click);
			//
			// menuItemStartReading
			//
			this.menuItemStartReading.Text = "Start Reading";
			this.menuItemStartReading.Click += new System.EventHandler(this.menuItemStartReading_Click);
			//
			// menuItemStopReading
			//
			this.menuItemStopReading.Text = "Stop Reading";
			this.menuItemStopReading.Click += new System.EventHandler(this.menuItemStopReading_Click);
			//
			// menuItemTempFilesDelete
			//
			this.menuItemTempFilesDelete.Text = "Delete Temporary Internet Files";
			this.menuItemTempFilesDelete.Click += new System.EventHandler(this.menuItemTempFilesDelete_Click);
			//
			// menuItemAudio
			//
			this.menuItemAudio.MenuItems.Add(this.menuItemAudioResumePause);
			this.menuItemAudio.MenuItems.Add(this.menuItemAudioStop);
			this.menuItemAudio.MenuItems.Add(this.menuItemAudioSave);
			this.menuItemAudio.Text = "Audio Streaming";
			//
			// menuItemAudioResumePause
			//
			this.menuItemAudioResumePause.Text = "Pause/Resume";
			this.menuItemAudioResumePause.Click += new System.EventHandler(this.menuItemAudioResumePause_Click);
			//
			// menuItemAudioStop
			//
			this.menuItemAudioStop.Text = "Stop";
			this.menuItemAudioStop.Click += new System.EventHandler(this.menuItemAudioStop_Click);
			//
			// menuItemAudioSave
			//
			this.menuItemAudioSave.Text = "Save As Favorite";
			this.menuItemAudioSave.Click += new System.EventHandler(this.menuItemAudioSave_Click);
			//
			// menuItemFeeds
			//
			this.menuItemFeeds.MenuItems.Add(this.menuItemFeedsViewSubs);
			this.menuItemFeeds.MenuItems.Add(this.menuItemFeedsLivePage);
			this.menuItemFeeds.MenuItems.Add(this.menuItemFeedsAdd);
			this.menuItemFeeds.Text = "Web Feeds";
			//
			// menuItemFeedsViewSubs
			//
			this.menuItemFeedsViewSubs.Text = "View Subscriptions";
			this.menuItemFeedsViewSubs.Click += new System.EventHandler(this.menuItemFeedsViewSubs_Click);
			//
			// menuItemFeedsLivePage
			//
			this.menuItemFeedsLivePage.Text = "Current Page Feeds";
			this.menuItemFeedsLivePage.Click += new System.EventHandler(this.menuItemFeedsLivePage_Click);
			//
			// menuItemFeedsAdd
			//
			this.menuItemFeedsAdd.Text = "Add Subscription";
			this.menuItemFeedsAdd.Click += new System.EventHandler(this.menuItemFeedsAdd_Click);
			//
			// menuItemDLManager
			//
			this.menuItemDLManager.Text = "Download Manager";
			this.menuItemDLManager.Click += new System.EventHandler(this.menuItemDLManager_Click);
			//
			// WebBrowser
			//
			this.AutoScaleDimensions = new SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new Size(318, 175);
			this.ControlBox = false;
			this.Controls.Add(this.BrowserIPC);
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.MinimizeBox = false;
			this.Name = "WebBrowser";
			this.Text = "WebBrowser";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The order here matters. The designer objects must exist before events and dialogs
		/// reference them, Strings and Settings must exist before the dialogs that read them, and
		/// FormReader loads the localized text and user settings before the event sinks go live.
		/// </summary>
		public WebBrowser()
		{
			InitializeComponent();

			// Losing focus stops any reading in progress. Gaining focus may speak the focus
			// message, depending on SuppressActivateMsg.
			this.Deactivate += new System.EventHandler(this.WebBrowser_Deactivate);
			this.Activated += new System.EventHandler(this.WebBrowser_Activated);

			History = new HistoryDB();

			StreamPlayer = new Streaming(this);

			Strings = new WebBrowser_Strings();
			// The delegate makes every settings save push the new values to the service through
			// SettingsSavedNotification.
			Settings = new WebBrowser_Settings(new WebBrowser_Settings.NotifyOwner(SettingsSavedNotification));
			WindowsDlg = new Windows(this);
			OpenDlg = new Open(this);

			// Starts in the off state until a page or window reports media.
			HasMedia = new Pronto.Audio.ExternalSound(Pronto.Audio.enPriority.NORMAL);

			DownloadSaveAs = new Pronto.StandardDialogs.SaveAsDlg();
			DownloadSaveAs.done += new SaveAsDlg.doneEventHandler(DownloadSaveAs_done);
			DownloadSaveAs.Text = Strings.FileDownloadTitle;

			FavoritesSaveAs = new Pronto.StandardDialogs.SaveAsDlg();
			FavoritesSaveAs.done += new SaveAsDlg.doneEventHandler(FavoritesSaveAs_done);
			FavoritesSaveAs.Text = Strings.AddFavoriteTitle;
			// FavoritesSaveAs_done also appends ".url" itself when the chosen name lacks it.
			FavoritesSaveAs.DefaultExt = "url";

			SaveAs = new Pronto.StandardDialogs.SaveAsDlg();
			SaveAs.done += new SaveAsDlg.doneEventHandler(SaveAs_done);
			SaveAs.DefaultExt = "htm";
			// Page saves start in the storage card directory. Download saves instead start in the
			// download's own directory, set per file in OnDownloadComplete.
			SaveAs.Directory = Pathes.StorageCard;

			SelectFile = new Pronto.StandardDialogs.OpenFileDlg();
			SelectFile.done += new OpenFileDlg.doneEventHandler(SelectFile_done);
			SelectFile.Text = Strings.SelectFileTitle;

			OpenFile = new Pronto.StandardDialogs.OpenFileDlg();
			OpenFile.done += new OpenFileDlg.doneEventHandler(OpenFile_done);
			// Offers web pages, text and playlist types. OpenFile_done sends pls, m3u and asx to
			// the stream player and everything else to Navigate.
			OpenFile.FileFilter.FileSearchPattern = "*.htm,*.html,*.txt,*.asx,*.m3u,*.pls";

			AppManager = new AppManager(this);
			// Adds a "Web Browser" entry to the main section of the shell menu. Choosing it
			// reaches AppManager_On_MenuItemClick and opens the browser with openedFromMenu true.
			AppManager.AddMenuItem("Web Browser", AppManager.MenuSection.main, 1000);

			// The same WebBrowser.xml feeds control texts, then the Strings fields, then the user
			// Settings, in that order.
			FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("WebBrowser.xml", null);
			FormReader.LocalizeStrings(Strings, "WebBrowser.xml", "");
			FormReader.ReadUserData(Settings, "WebBrowser.xml", "");
			// The certificate option is applied once here and again after every save in
			// SettingsSavedNotification.
			Pronto.OSUI.CertificateMsg.IgnoreCertErrors = Settings.IgnoreCertErrors;

			AppManager.On_MenuItemClick += new AppManager.On_MenuItemClickEventHandler(AppManager_On_MenuItemClick);
			AppManager.On_FileOffered += new AppManager.On_FileOfferedEventHandler(AppManager_On_FileOffered);

			// Opening a menu stops reading and refreshes which weekday history items are enabled.
			// Closing a menu by hand re-announces the main window.
			FormReader.ON_MenuOpened += new FormReader.ON_MenuOpenedEventHandler(FormReader_ON_MenuOpened);
			FormReader.ON_MenuClosed += new FormReader.ON_MenuClosedEventHandler(FormReader_ON_MenuClosed);

			// Tells the IPC control that the form carries its own controls.
			BrowserIPC.SetHasControls(true);

			// The feed catcher lives as a child control of this form.
			FeedCatcher = new WebFeedCatcher();
			this.Controls.Add(FeedCatcher);

        }
		/// <summary>
		/// Only a menu closed by the user re-speaks the focus message. A menu closed by choosing an
		/// item stays silent so the item's own speech is heard.
		/// </summary>
		private void FormReader_ON_MenuClosed(bool manually)
		{
			if (manually)
			{
				SpeakMainWndFocusMsg();
			}
		}

		/// <summary>
		/// The focus message is skipped while SuppressActivateMsg is set, and the flag is cleared
		/// either way, so a suppression covers exactly one activation.
		/// </summary>
		private void WebBrowser_Activated(object sender, System.EventArgs e)
		{
			IsActive = true;
			if (!SuppressActivateMsg)
			{
				SpeakMainWndFocusMsg();
			}
			SuppressActivateMsg = false;
		}

		/// <summary>
		/// Stops reading so the service does not keep speaking page text once another window has
		/// focus.
		/// </summary>
		private void WebBrowser_Deactivate(object sender, System.EventArgs e)
		{
			IsActive = false;
			StopReading();
		}

		/// <summary>
		/// In screenreader style, asks the service to speak the current word instead of a fixed
		/// message. Otherwise it speaks the localized main window message.
		/// </summary>
		public void SpeakMainWndFocusMsg()
		{
			if (Config.UI_Style == Config.enUI_Style.screenreader)
			{
				menuItemCurWord_Click(null, null);
			}
			else
			{
				SpeakWebBrowser();
			}
		}

		/// <summary>
		/// Speaks directly through the device speaker system, not through the service.
		/// </summary>
		public void SpeakWebBrowser()
		{
			Pronto.Audio.SpeakerSystem.speak(Strings.MainWndFocusMsg, null, false);
		}

		/// <summary>
		/// Stops reading, then enables only the weekday history items for days already passed in
		/// the current week. The Today item is never touched.
		/// </summary>
		private void FormReader_ON_MenuOpened()
		{
			StopReading();

			menuItemHistoryMonday.Enabled = false;
            menuItemHistoryTuesday.Enabled = false;
            menuItemHistoryWednesday.Enabled = false;
            menuItemHistoryThursday.Enabled = false;
            menuItemHistoryFriday.Enabled = false;
            menuItemHistorySaturday.Enabled = false;
			// The cases fall through with goto case. On Wednesday, Wednesday, Tuesday and Monday
			// are enabled while Thursday to Saturday stay disabled. Monday enables only Monday,
			// and Sunday matches no case, so all six stay disabled.
			DayOfWeek Today = System.DateTime.Now.DayOfWeek;
            switch (Today)
            {
				case DayOfWeek.Saturday:
					menuItemHistorySaturday.Enabled = true;
					goto case DayOfWeek.Friday;
				case DayOfWeek.Friday:
					menuItemHistoryFriday.Enabled = true;
					goto case DayOfWeek.Thursday;
                case DayOfWeek.Thursday:
					menuItemHistoryThursday.Enabled = true;
					goto case DayOfWeek.Wednesday;
                case DayOfWeek.Wednesday:
					menuItemHistoryWednesday.Enabled = true;
					goto case DayOfWeek.Tuesday;
                case DayOfWeek.Tuesday:
					menuItemHistoryTuesday.Enabled = true;
					goto case DayOfWeek.Monday;
                case DayOfWeek.Monday:
					menuItemHistoryMonday.Enabled = true;
					break;
			}
		}

		/// <summary>
		/// A shell menu click always opens the browser as if from the menu, which speaks and goes
		/// home or opens the Open dialog on first connect.
		/// </summary>
		private void AppManager_On_MenuItemClick(MenuItem mi)
		{
			ShowBrowser(true);
		}

		/// <summary>
		/// Guards against a call before the constructor has created AppManager.
		/// </summary>
		public void ResetAutoPowerOff()
		{
			if (AppManager != null)
			{
				AppManager.AutoPowerOff_ResetCounter();
			}
		}

		/// <summary>
		/// Brings up the browser. It checks for the HTML engine DLL, starts the service process if
		/// its window is absent, connects IPC if needed, pushes strings and settings, then shows
		/// the form. Progress and find dialogs still in use are shown again.
		/// </summary>
		private void ShowBrowser(bool openedFromMenu)
		{
			// Set first so the activation caused by Show below does not speak the generic focus
			// message. This method decides what is spoken itself.
			SuppressActivateMsg = true;

			// Without this DLL the method shows a message and returns before touching IPC, so
			// IPCConnected stays unchanged.
			if (!File.Exists(@"\windows\mshtml.dll"))
			{
				MsgBox.Show(Strings.NoMSHTMLDll, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
				return;
			}

			// 1. Try to display the web browser service's DLG
			IntPtr hWnd = new System.IntPtr(0);
			// A zero handle means no service window exists, which leads to starting the process.
			IntPtr wndhandle = Win32Api.FindWindow(null,"Web Browser Service");

			if (wndhandle == hWnd)
			{
				// Window ids belong to a service instance, so the window list is emptied before a
				// new instance starts.
				WindowsDlg.BrowsersListBox.Items.Clear();

				// 2. if no web broser exists, start it
				Process p = null;
				try
				{
					string path = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().ManifestModule.FullyQualifiedName);
					// Starts WebBrowserService.exe from this assembly's directory with no
					// arguments. Only the Process handle is disposed. The started process keeps
					// running.
					p = Process.Start(Path.Combine(path, "WebBrowserService.exe"), "");
					p.Dispose();

					// Polls up to 40 times with 50 ms sleeps, so about 2 seconds, for the service
					// window to appear. If it never does, wndhandle stays zero and Connect below
					// is tried with it.
					for (int i=0; i<40; i++)
					{
						wndhandle = Win32Api.FindWindow(null,"Web Browser Service");
						if (wndhandle != hWnd)
						{
							break;
						}
						System.Threading.Thread.Sleep(50);
					}

					// A newly started service cannot reuse an old connection, so the flag is
					// cleared to force the connect branch below.
					if (IPCConnected == true)
					{
						BrowserIPC.Disconnect();
						IPCConnected = false;
					}

				}
				catch (Exception)
				{
					// Start failures are swallowed after releasing the handle. Control still falls
					// through to the connect attempt, whose failure shows the message.
					if (p != null)
					{
						p.Dispose();
					}
				}
			}

			// 3. if necessary open IPC
			if (IPCConnected == false)
			{
				// Connects the named receive and transmit queues to the service window and
				// registers OnRxedMsg for replies. The strings go out before any settings or
				// commands.
				if (BrowserIPC.Connect("WEB_BROWSER_SERVICE_RX_Q", "WEB_BROWSER_SERVICE_TX_Q", wndhandle, new IPC.RxedMsg(OnRxedMsg)) == true)
				{
					IPCConnected = true;
					SendStrings();
				}
				else
				{
					MsgBox.Show(Strings.FailedToStartWebService, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
					return;
				}

				// These four settings are sent on every new connection, and again from
				// SettingsSavedNotification after each save.
				SendDefaultDownloadPath();
				SendFormatting();
				SendShowLinksOnNewLine();
				SendLoadImages();

				Show();

				// Only a menu-driven first open picks a start page. A HomePage of "" or "(blank)"
				// shows the Open dialog, and any other value is navigated to.
				if (openedFromMenu)
				{
					if ((Settings.HomePage.Length > 0) && (Settings.HomePage != BlankHomePage))
					{
						SpeakWebBrowser();
						GotoHomePage();
					}
					else
					{
						SpeakWebBrowser();
						OpenDlg.Show();
					}
				}
			}
			else
			{
				// When already connected, the form is shown and raised. From the menu it speaks
				// the focus message and the current title, with no navigation.
				Show();
				BringToFront();

				if (openedFromMenu)
				{
					SpeakWebBrowser();
					SpeakCurrentTitle();
				}
			}

			// These dialogs may have been hidden along with the form, so any download or search
			// still running brings its dialog back.
			if ((DLProgressDlg != null) && DLProgressDlg.IsDownloading)
			{
				DLProgressDlg.Show();
			}

			if ((FindDlg != null) && FindDlg.IsSearching())
			{
				FindDlg.Show();
			}

		}

		/// <summary>
		/// Remembers the url, waits up to 20 × 50 ms, so about 1 second, for the service window to
		/// go away, then asks the user to acknowledge. The handler restarts through ShowBrowser.
		/// </summary>
		private void RequestRestart(string url)
		{
			RestartUrl = url;

			IntPtr hWnd = new System.IntPtr(0);
			for (int i=0; Win32Api.FindWindow(null,"Web Browser Service") != hWnd && i<20; i++)
			{
				System.Threading.Thread.Sleep(50);
			}
			
			MsgBox.Show(Strings.ProblemLoadingPageMsg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(request_restart_handler));
		}

		/// <summary>
		/// Ignores which button was pressed. ShowBrowser(false) starts a new service if its window
		/// is gone, and the stored url is then loaded in the current window.
		/// </summary>
		private void request_restart_handler(DialogResult result)
		{
			ShowBrowser(false);
			Navigate(RestartUrl, false);
		}
		
		/// <summary>
		/// Uses the url when the title is empty, and says nothing when both are empty. The
		/// "__TITLE__" placeholder in the template takes the chosen text.
		/// </summary>
		public void SpeakCurrentTitle()
		{
			string TitleToSpeak = string.IsNullOrEmpty(CurrentWebPageTitle) ? CurrentWebPageUrl : CurrentWebPageTitle;

			if (!string.IsNullOrEmpty(TitleToSpeak))
			{
				string msg = Strings.ShowWebBrowserMsg.Replace("__TITLE__", TitleToSpeak);
				Speak(msg, false);
			}
		}

		/// <summary>
		/// Claims http and https links, htm and html files, .url shortcuts, and pls or asx
		/// playlists. An m3u is claimed only when its stream url qualifies. Anything else leaves
		/// consumed false for other handlers.
		/// </summary>
		private void AppManager_On_FileOffered(string SelectedFile, ArrayList MarkedFiles, ref bool consumed)
		{
			string ext = Pathes.get_ext(SelectedFile).ToLower();
			// Captured before ShowBrowser, which sets IPCConnected. A browser opened by this offer
			// navigates its existing window, while an already open browser gets a new window.
			bool browserAlreadyOpen = IPCConnected;

			if ((SelectedFile.ToLower().StartsWith("http://")) || (SelectedFile.ToLower().StartsWith("https://")))
			{
				consumed = true;
				ShowBrowser(false);
				this.Navigate(SelectedFile, browserAlreadyOpen);
			}
			else if ((ext == "html") || (ext == "htm"))
			{
				consumed = true;
				ShowBrowser(false);
				this.Navigate(SelectedFile, browserAlreadyOpen);
			}
			else if (ext == "url")
			{
				consumed = true;
				// Reads the target url out of the shortcut file and navigates to it like a link.
				UrlFile uf = new UrlFile(SelectedFile);
				string url = uf.GetUrl();
				ShowBrowser(false);
				this.Navigate(url, browserAlreadyOpen);
			}
			else if ((ext == "pls") || (ext == "asx"))
			{
				consumed = true;
				OnStreamAudio(SelectedFile);
			}
			else if (ext == "m3u")
			{
				string title;
				string playlist = Streaming.ReadPlaylist(SelectedFile);
				string url = Streaming.GetUrlFromM3U(playlist, out title);
				if ((url != null) && (url.StartsWith("http://")))
				{
					consumed = true;
					OnStreamAudio(SelectedFile);
				}
			}
		}

		/// <summary>
		/// An empty url is ignored without touching state. Otherwise the page state and media
		/// indicator are cleared first, so even the "(blank)" marker, which sends nothing, leaves
		/// an empty current page.
		/// </summary>
		public void Navigate(string url, bool openInNewWindow)
		{
			if (url.Length > 0)
			{
				CurrentWebPageTitle = "";
				CurrentWebPageUrl = "";
				CurrentWebPageFeeds = "";

				HasMedia.TurnOff();

				if (url == BlankHomePage)
				{
					return;
				}
				else if (!openInNewWindow)
				{
					IPCSend("navigate", url);
				}
				else
				{
					IPCSend("new_window", url);
				}
			}

		}

		/// <summary>
		/// Parses each reply into its own XmlDocument with the resolver disabled and whitespace
		/// kept, so spoken text arrives as sent. The whole dispatch is inside one try, so a parse
		/// error or a throwing handler ends handling silently and lastCmd keeps its old value.
		/// </summary>
		private void OnRxedMsg(string str)
		{
			// Incoming XML is kept in a DOM, all other vars point to elements contained in the DOM

			if (str != null)
			{
				XmlElement myXml = null;
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.XmlResolver = null;
				xmlDoc.PreserveWhitespace = true;

				try
				{
					xmlDoc.LoadXml(str);
				
					XmlNode node = xmlDoc.FirstChild;

					if (node != null)
					{
						string str_buf = "";
						// Any reply other than reading progress interrupts reading before it is
						// handled.
						if ((node.Name != "read") && (node.Name != "read_end"))
						{
							StopReading();
						}

						switch (node.Name)
						{
							// Commands to self
							case "display":
							// These are display and speech commands for the on-form control. The
							// element is handed over unchanged as outer XML.
							case "cursor":
							case "deleted":
							case "speak":
							case "read":
							case "read_end":
							case "word":
							case "character":
							case "block_inserted" :
							case "block_hilite" :
							case "block_hilite_char":
							case "block_cleared" :
							case "block_hilite_unmarked" :
							case "block_hilite_marked" :
								BrowserIPC.Text = node.OuterXml;
								break;

								// service Requests
							case "on_doc_complete" :
								// Page-load handling also updates history, the window list, the
								// display and focus. See OnDocComplete.
								OnDocComplete(node);
								break;

							case "on_new_window" :
								OnNewWindow(node);
								break;

							case "downloading" :
								OnDownloading(node.InnerText);
								break;

							case "dl_progress" :
								OnDLProgress(node);
								break;

							// SetDlManager must run before DLManagerDlg is used, because the
							// manager is created lazily and could still be null here.
							case "downloaded" :
								SetDlManager();
								DLManagerDlg.OnComplete();
								OnDownloaded(node.InnerText);
								break;

							case "get_file" :
								OnGetFile(node.InnerText);
								break;

							// Handled only when a search was started through FindDlg. The flag
							// stops the focus message when hiding the dialog reactivates the form,
							// and "_TEXT_" is replaced by the search text.
							case "found" :
								if (FindDlg != null)
								{
									SuppressActivateMsg = true;
									FindDlg.Hide();
									str_buf = Strings.FoundMsg.Replace("_TEXT_", FindDlg.GetText());
									MsgBox.ShowMessage(str_buf, MsgBox.enMessageType.hint);
								}
								break;

							case "not_found" :
								if (FindDlg != null)
								{
									SuppressActivateMsg = true;
									FindDlg.Hide();
									str_buf = Strings.NotFoundMsg.Replace("_TEXT_", FindDlg.GetText());
									MsgBox.ShowMessage(str_buf, MsgBox.enMessageType.error);
								}
								break;
								
							case "msgbox" :
								myXml = (XmlElement) node;
								// Passes the text with the caption and type attributes.
								// GetAttribute yields "" for a missing attribute.
								OnMsgBox(node.InnerText, myXml.GetAttribute("caption"), myXml.GetAttribute("type"));
								break;

							case "msgbox_loop_qu" :
								OnMsgBoxLoopQu();
								break;

							case "mailto" :
								OnMailto(node.InnerText);
								break;

							case "textbox" :
								// Each request builds a new dialog from the element's outer XML.
								TextBox tbox = new TextBox(this, node.OuterXml);
								tbox.Show();
								break;

							case "select" :
								SelectionList slist = new SelectionList(this, node.OuterXml);
								slist.Show();
								break;

							case "save_target_failed" :
								MsgBox.ShowMessage(Strings.SaveTargetFailedMsg, MsgBox.enMessageType.error);
								break;

							case "save_succeeded" :
								MsgBox.ShowMessage(Strings.SaveSucceededMsg, MsgBox.enMessageType.reply);
								break;

							case "save_failed" :
								MsgBox.ShowMessage(Strings.SaveFailedMsg, MsgBox.enMessageType.error);
								break;

							case "frame" :
								MsgBox.ShowMessage(Strings.Frame + " " + node.InnerText, MsgBox.enMessageType.hint);
								break;

							case "invalid_access_key" :
								MsgBox.ShowMessage(Strings.InvalidAccessKey, MsgBox.enMessageType.hint);
								break;

							// A run of consecutive "navigating" replies shows and speaks the
							// message only for the first one, in the system voice.
							case "navigating" :
								if (lastCmd != "navigating")
								{
									SetDisplay(Strings.NavigatingMsg);
									Speak(Strings.NavigatingMsg, true);
								}
								break;

							// Information Requests
							case "summary" :
								OnSummary(node.OuterXml);
								break;

							case "no_info":
								MsgBox.ShowMessage(Strings.NoInfoMsg, MsgBox.enMessageType.hint);
								break;

							case "link_info":
								OnLinkInfo(node.OuterXml);
								break;

							case "image_info":
								OnImageInfo(node.OuterXml);
								break;

							// Errors
							case "download_cancelled":
								if (DLProgressDlg != null)
								{
									DLProgressDlg.Hide();
								}
								break;

							case "download_failed" :
								if (DLProgressDlg != null)
								{
									DLProgressDlg.Hide();
								}
								MsgBox.ShowMessage(Strings.DownloadFailed, MsgBox.enMessageType.error);
								break;

							case "download_failed_create_file" :
								if (DLProgressDlg != null)
								{
									DLProgressDlg.Hide();
								}
								MsgBox.ShowMessage(Strings.DownloadFailedCreateFileMsg, MsgBox.enMessageType.error);
								break;

							case "download_failed_write_file" :
								// A write failure pauses the entry in the download manager without
								// showing it, hides the progress dialog, then reports the error.
								SetDlManager();
								DLManagerDlg.OnPause(false);
								if (DLProgressDlg != null)
								{
									DLProgressDlg.Hide();
								}
								MsgBox.ShowMessage(Strings.DownloadFailedWriteFileMsg, MsgBox.enMessageType.error);
								break;

							case "dl_no_connection" :
								if (DLProgressDlg != null)
								{
									DLProgressDlg.Hide();
								}
								// After the user presses OK, DLNoConnCallback opens the download
								// manager.
								MsgBox.Show(Strings.DownloadNoConnection, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, new MsgBox.MsgBoxDone(DLNoConnCallback));
								break;

							case "move_failed":
								Pronto.Audio.beep(Pronto.Audio.enBeep.err, false);
								break;
						
							case "at_top" :
								MsgBox.ShowMessage(Strings.AtTopOfDocMsg, MsgBox.enMessageType.hint);
								break;

							case "at_end" :
								MsgBox.ShowMessage(Strings.AtEndOfDocMsg, MsgBox.enMessageType.hint);
								break;

							case "copy_start" :
								// Starts a busy beep that copy_data or copy_no_data stops.
								BeepStart();
								break;

							case "copy_data" :
								BeepStop();
								// The copied text goes on the clipboard as CF_TEXT. The control is
								// then told with an empty block_copied element built in the same
								// document.
								Pronto.Tools.Clipboard.SetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_TEXT, node.InnerText);
								XmlElement copied = xmlDoc.CreateElement("block_copied");
								BrowserIPC.Text = copied.OuterXml;
								break;

							case "copy_no_data" :
								BeepStop();
								MsgBox.ShowMessage(Pronto.Strings.RichtextboxControl.Sp_NothingMarked, MsgBox.enMessageType.error);
								break;

							case "offer_file" :
								OnOfferFile(node.InnerText);
								break;

							case "stream_audio" :
								OnStreamAudio(node.InnerText);
								break;

							case "temp_files_deleted" :
								MsgBox.ShowMessage(Strings.TempFilesDeletedMsg, MsgBox.enMessageType.reply);
								break;

							case "temp_files_delete_failed" :
								MsgBox.ShowMessage(Strings.TempFilesDeleteFailedMsg, MsgBox.enMessageType.error);
								break;

							case "request_restart":
								// Uses the document's InnerText, which here is the text of the
								// single root element, as the url to reload.
								RequestRestart(xmlDoc.InnerText);
								break;

							// Where am I?
							case "where_am_i":
								OnWhereAmI();
								break;

							//Table feature
							case "not_in_table":
								MsgBox.ShowMessage(Strings.NotInTableMsg, MsgBox.enMessageType.hint);
								break;

							case "not_in_cell":
								MsgBox.ShowMessage(Strings.NotInCellMsg, MsgBox.enMessageType.hint);
								break;

							case "not_in_row":
								MsgBox.ShowMessage(Strings.NotInRowMsg, MsgBox.enMessageType.hint);
								break;

							case "table":
								OnTable(node);
								break;

							case "row":
								OnRow(node);
								break;

							case "cell":
								OnCell(node);
								break;

							default :
								break;

						}
						// Recorded only after the handler returned without throwing.
						lastCmd = node.Name;
					}
				}
				catch (Exception)
				{
				}

			}
		}

		/// <summary>
		/// Starts the busy beep with progress.wav at the highest thread priority. Static, so other
		/// classes can call it.
		/// </summary>
		public static void BeepStart()
		{
			Pronto.Audio.BusyBeep_Start(System.Threading.ThreadPriority.Highest, "progress.wav", false);
		}

		public static void BeepStop()
		{
			Pronto.Audio.BusyBeep_Stop(false);
		}

		/// <summary>
		/// Reads the title, url, domain and feeds children, records history, swaps in a friendly
		/// page for known error urls, then speaks, updates the window entry and display, and gives
		/// focus to the control.
		/// </summary>
		private void OnDocComplete(XmlNode node)
		{
			string title = "";
			string url = "";
			string domain = "";
			string feeds = "";

			XmlElement myXml = (XmlElement) node;
			node = node.FirstChild;
			while (node != null)
			{
				switch (node.Name)
				{
					case "title":
						title = node.InnerText;
						break;
					
					case "url":
						url = node.InnerText;
						break;
					
					case "domain":
						domain = node.InnerText;
						break;
					
					case "feeds":
						feeds = node.OuterXml;
						break;
					
					default :
						break;
				}
				node = node.NextSibling;
			}

			// Pages with an empty url are not recorded in history.
			if (url.Length > 0)
			{
				History.OnWebPageLoaded(title, url, domain);
			}

			// From here on the url stands in for a missing title in speech, the display and the
			// window list.
			if (title.Length == 0)
			{
				title = url;
			}

			// May rewrite title to a localized error title. The result also blocks the same-page
			// shortcut below.
			bool WasWebError = CheckAndHandleWebErrors(ref title, url);

			// When the form was not active, Activate will cause an activation, so the generic
			// focus message is suppressed and only the page speech below is heard.
			if (IsActive != true)
			{
				SuppressActivateMsg = true;
			}

			this.Activate();
			if (BrowserIPC.Focused == true)
			{
				// Note : If url is same, but anchor is different, then no message is genreated, so play the focus msg, unless it's an error
				string urlNoAnchor = url;
				string currentUrlNoAnchor = CurrentWebPageUrl;
				char[] a = { '#' };
				urlNoAnchor = urlNoAnchor.Split(a)[0];
				currentUrlNoAnchor = currentUrlNoAnchor.Split(a)[0];

				if ((url.Length > 0) && (urlNoAnchor == currentUrlNoAnchor) && !WasWebError && (url.IndexOf('#') >= 0))
				{
					IPCSend("current_word", null);
				}
				else
				{
					// Pages that list feeds use a template whose "_TITLE_" placeholder takes the
					// title.
					string msg = string.IsNullOrEmpty(feeds) ? title : Strings.WebFeedsDocLoadedMsg.Replace("_TITLE_", title);
					Speak(msg, false);
				}
			}

			// Must run after the comparison above, because it overwrites CurrentWebPageUrl with
			// the new url.
			UpdateWindow(title, url, myXml.GetAttribute("id"), myXml.GetAttribute("has_media"), feeds);
			SetDisplay(title);
			BrowserIPC.Focus();
		}

		/// <summary>
		/// Adds a placeholder entry with empty title and url under the service's id, later filled
		/// by UpdateWindow when that window's page completes. The hint is spoken only when other
		/// windows already exist.
		/// </summary>
		private void OnNewWindow(XmlNode node)
		{
			if (WindowsDlg.BrowsersListBox.Items.Count > 0)
			{
				MsgBox.ShowMessage(Strings.NewWindowHasOpenedMsg, MsgBox.enMessageType.hint);
			}

			XmlElement myXml = (XmlElement) node;
			string hasMediaStr = myXml.GetAttribute("has_media");
			// Only the exact text "True" counts. For example, "true" or "1" gives false.
			bool hasMedia = (string.IsNullOrEmpty(hasMediaStr)) ? false : hasMediaStr=="True";
			BrowserItem bl = new BrowserItem("", "", myXml.GetAttribute("id"), hasMedia, "");
			WindowsDlg.BrowsersListBox.Items.Add(bl);
		}

		private bool CheckAndHandleWebErrors(ref string title, string url)
		{
			if (url.StartsWith("res://") == false)
			{
				return false;
			}

			string WebErrorMsg="";

			if (url.IndexOf(@"shdoclc.dll/dnserror.htm") > 0)
			{
				title = Strings.WebErrorDNSErrorTitle;
				WebErrorMsg = Strings.WebErrorDNSErrorMsg;
			}
			else if (url.IndexOf(@"shdoclc.dll/navcancl.htm") > 0)
			{
				title = Strings.WebErrorNavCanclTitle;
				WebErrorMsg = Strings.WebErrorNavCanclMsg;
			}
			else if (url.IndexOf(@"shdoclc.dll/offcancl.htm") > 0)
			{
				title = Strings.WebErrorOffCanclTitle;
				WebErrorMsg = Strings.WebErrorOffCanclMsg;
			}
			else if (url.IndexOf(@"mshtml.dll/repost.htm") > 0)
			{
				title = Strings.WebErrorRepostTitle;
				WebErrorMsg = Strings.WebErrorRepostMsg;
			}
			else
			{
				return false;
			}

			// A localized message that is empty sends nothing, but the method still reports an
			// error page.
			if (WebErrorMsg.Length > 0)
			{
				XmlDocument xmlDoc = new XmlDocument();
				XmlElement replace_html = xmlDoc.CreateElement("replace_html");
				XmlElement title_ = xmlDoc.CreateElement("title");
				XmlElement body_ = xmlDoc.CreateElement("body");
				XmlText xmlText = xmlDoc.CreateTextNode(title);
				title_.AppendChild(xmlText);
				xmlText = xmlDoc.CreateTextNode(WebErrorMsg);
				body_.AppendChild(xmlText);

				replace_html.AppendChild(title_);
				replace_html.AppendChild(body_);
				BrowserIPC.Send(replace_html.OuterXml);
			}

			return true;
		}


		/// <summary>
		/// Builds a label element whose text is escaped by XmlText and hands it to the control.
		/// </summary>
		public void SetIPCSpeechLabel(string label)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlElement xmlElement = xmlDoc.CreateElement("label");
			XmlText xmlText = xmlDoc.CreateTextNode(label);
			xmlElement.AppendChild(xmlText);
			BrowserIPC.Text = xmlElement.OuterXml;
		}

		/// <summary>
		/// Wraps the text in a "sys" or "def" voice child inside a speak element and gives it to
		/// the control, not to the service.
		/// </summary>
		private void Speak(string str, bool systemVoice)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlElement speak = xmlDoc.CreateElement("speak");
			XmlElement voice = xmlDoc.CreateElement(systemVoice ? "sys" : "def");
			XmlText xmlText = xmlDoc.CreateTextNode(str);
			voice.AppendChild(xmlText);
			speak.AppendChild(voice);
			BrowserIPC.Text = speak.OuterXml;
		}

		/// <summary>
		/// Only one summary dialog exists at a time: the previous one is disposed before a new one
		/// is built from the reply XML. The link and image info handlers below follow the same
		/// pattern.
		/// </summary>
		private void OnSummary(string summaryXml)
		{
			if (SummaryDlg != null)
			{
				SummaryDlg.Dispose();
				SummaryDlg = null;
			}
			SummaryDlg = new Summary(summaryXml);
			SummaryDlg.Show();
		}

		private void OnLinkInfo(string infoXml)
		{
			if (LinkInfoDlg != null)
			{
				LinkInfoDlg.Dispose();
				LinkInfoDlg = null;
			}
			// The link dialog receives this form and the history database along with the reply
			// XML.
			LinkInfoDlg = new LinkInfo(this, infoXml, this.History);
			LinkInfoDlg.Show();
		}

		private void OnImageInfo(string infoXml)
		{
			if (ImageInfoDlg != null)
			{
				ImageInfoDlg.Dispose();
				ImageInfoDlg = null;
			}
			// The image dialog receives the current page url along with the reply XML.
			ImageInfoDlg = new ImageInfo(this, infoXml, CurrentWebPageUrl);
			ImageInfoDlg.Show();
		}

		/// <summary>
		/// The progress dialog is built and its five request events wired only once. Later
		/// downloads reuse it with a new file name.
		/// </summary>
		private void OnDownloading(string file)
		{
			if (DLProgressDlg == null)
			{
				DLProgressDlg = new DLProgress(Strings.DownloadStartMsg, Strings.DownloadProgressMsg, Strings.DownloadSpkProgressMsg);
				DLProgressDlg.OnRequestProgress += new DLProgress.RequestFunc(DLProgressDlg_OnRequestProgress);
				DLProgressDlg.OnRequestCancel += new DLProgress.RequestFunc(DLProgressDlg_OnRequestCancel);
				DLProgressDlg.OnRequestPause += new DLProgress.RequestFunc(DLProgressDlg_OnRequestPause);
				DLProgressDlg.OnRequestPauseNoShow += new DLProgress.RequestFunc(DLProgressDlg_OnRequestPauseNoShow);
				DLProgressDlg.OnRequestResume += new DLProgress.RequestFunc(DLProgressDlg_OnRequestResume);
			}

			SetDlManager();
			DLManagerDlg.OnStart();

			DLProgressDlg.SetFilename(file);
			DLProgressDlg.Show();
		}

		/// <summary>
		/// Walks the children for percent, allow_cancel, fn and url. An unparsable percent stays
		/// 0.0, and allow_cancel is true only for "true" in any case.
		/// </summary>
		private void OnDLProgress(XmlNode node)
		{
			bool allow_cancel = false;
			double percent = 0.0;

			string fn = "";
			string url = "";

			node = node.FirstChild;
			while (node != null)
			{
				switch (node.Name)
				{
					case "percent":
						try
						{
							percent = Convert.ToDouble(node.InnerText);
						}
						catch (Exception) { }
						break;

					case "allow_cancel":
						allow_cancel = node.InnerText.ToLower() == "true";
						break;
				
					case "fn":
						fn = node.InnerText;
						break;

					case "url":
						url = node.InnerText;
						break;
				
					default :
						break;
				}
				node = node.NextSibling;
			}
			
			// A negative percent skips the progress dialog but is still passed to the manager. For
			// example, "-1" with a url updates only the manager entry.
			if (percent >= 0.0)
			{
				if (DLProgressDlg != null)
				{
					DLProgressDlg.Update(percent, allow_cancel);
				}
			}

			SetDlManager();
			// Entries in the download manager are keyed by url, so progress without a url is not
			// recorded there.
			if (!string.IsNullOrEmpty(url))
			{
				DLManagerDlg.Update(url, fn, percent);
			}
		}

		/// <summary>
		/// Creates the download manager on first use and wires its resume callback. Call it before
		/// any use of DLManagerDlg.
		/// </summary>
		private void SetDlManager()
		{
			if (DLManagerDlg == null)
			{
				DLManagerDlg = new DLManager(Strings.DownloadManagerItem);
				DLManagerDlg.OnResume += new DLManager.ResumeFunc(DLManagerDlg_OnResume);
			}
		}

        private void DLManagerDlg_OnResume(string url, string fn)
        {
			ResumeDownload(url, fn);
		}

		/// <summary>
		/// Sends dl_resume with url and fn children, both escaped as text. FeedDownload uses the
		/// same message to start a new download into a chosen file.
		/// </summary>
		private void ResumeDownload(string url, string fn)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlElement resume = xmlDoc.CreateElement("dl_resume");
			XmlElement urlElem = xmlDoc.CreateElement("url");
			XmlElement fneElem = xmlDoc.CreateElement("fn");
			XmlText xmlText = xmlDoc.CreateTextNode(url);
			urlElem.AppendChild(xmlText);
			xmlText = xmlDoc.CreateTextNode(fn);
			fneElem.AppendChild(xmlText);

			resume.AppendChild(urlElem);
			resume.AppendChild(fneElem);
			BrowserIPC.Send(resume.OuterXml);
		
		}

		/// <summary>
		/// Hides progress, reports completion, then asks where to keep the file.
		/// </summary>
		private void OnDownloaded(string file)
		{
			if (DLProgressDlg != null)
			{
				DLProgressDlg.Hide();
			}

			MsgBox.ShowMessage(Strings.DownloadCompleteMsg, MsgBox.enMessageType.hint);
			OnDownloadComplete(file);
		}

		private void DLProgressDlg_OnRequestProgress()
		{
			IPCSend("get_dl_progress", null);
		}

		/// <summary>
		/// Both pause requests send the same dl_pause. They differ only in the argument given to
		/// the manager's OnPause, true here and false in the no-show variant.
		/// </summary>
		private void DLProgressDlg_OnRequestPause()
		{
			IPCSend("dl_pause", null);
			SetDlManager();
			DLManagerDlg.OnPause(true);
		}

		private void DLProgressDlg_OnRequestPauseNoShow()
		{
			IPCSend("dl_pause", null);
			SetDlManager();
			DLManagerDlg.OnPause(false);
		}

		/// <summary>
		/// Sends the cancel to the service, then marks the entry cancelled in the download manager.
		/// </summary>
		private void DLProgressDlg_OnRequestCancel()
		{
			IPCSend("dl_cancel", null);
			DLManagerDlg.OnCancel();
		}

		/// <summary>
		/// Sends nothing to the service itself and leaves resuming the current download to the
		/// manager.
		/// </summary>
		private void DLProgressDlg_OnRequestResume()
		{
			SetDlManager();
			DLManagerDlg.OnResumeCurrent();
		}

		/// <summary>
		/// Ignores the result and always opens the download manager.
		/// </summary>
		private void DLNoConnCallback(DialogResult result)
		{
			SetDlManager();
			DLManagerDlg.Show();
		}

		/// <summary>
		/// Builds a table summary from the rows and cols attributes and an optional caption text.
		/// For rows="8" cols="3" with no caption, TableMsg gets "_ROWS_" = 8 and "_COLS_" = 3. A
		/// non-numeric or missing count is swallowed and no message is shown.
		/// </summary>
		private void OnTable(XmlNode table)
		{
			//<table rows="8" cols="3"/>
			XmlElement tableEl = (XmlElement) table;

			if (tableEl != null)
			{
				try
				{
					int rows = Convert.ToInt32(tableEl.GetAttribute("rows"));
					int cols = Convert.ToInt32(tableEl.GetAttribute("cols"));
					string caption = table.InnerText;
					string msg;
					if (caption.Length == 0)
					{
						msg = Strings.TableMsg;
					}
					else
					{
						msg = Strings.TableWithCaptionMsg;
						msg = msg.Replace("_CAPTION_", caption);
					}
					msg = msg.Replace("_ROWS_", rows.ToString());
					msg = msg.Replace("_COLS_", cols.ToString());
					ShowInfoMessage(msg);
				}
				catch (Exception)
				{
				}

			}
		}

		/// <summary>
		/// The service's row index is zero-based, so one is added before speaking. row="0" becomes
		/// "1", and a bad value leaves 0. The text comes from the txt child.
		/// </summary>
		private void OnRow(XmlNode row)
		{
			XmlElement xmlCell = (XmlElement) row;
			if (xmlCell != null)
			{
				int rowNum = 0;
				string txt = null;

				try
				{
					rowNum = Convert.ToInt32(xmlCell.GetAttribute("row")) + 1;
				}
				catch (Exception) { }

				XmlNode child = row.FirstChild;
				while (child != null)
				{
					switch (child.Name)
					{
						case "txt":
							txt = child.InnerText;
							break;
					}
					child = child.NextSibling;
				}

				string msg = Strings.TableRowMsg;
				msg = msg.Replace("_ROW_", rowNum.ToString());
				msg = msg.Replace("_TXT_", txt);
				ShowInfoMessage(msg);

			}
		}

		/// <summary>
		/// Reads the zero-based row and col, adding one to each, then the say_row and say_col
		/// flags, the cell text and an optional column heading. These choose a template whose
		/// placeholders are filled afterwards.
		/// </summary>
		private void OnCell(XmlNode cell)
		{
			XmlElement xmlCell = (XmlElement) cell;
			if (xmlCell != null)
			{
				int rowNum = 0;
				int colNum = 0;
				bool sayRow = false;
				bool sayCol = false;
				string txt = null;
				string headingTxt = null;

				try
				{
					rowNum = Convert.ToInt32(xmlCell.GetAttribute("row")) + 1;
					colNum = Convert.ToInt32(xmlCell.GetAttribute("col")) + 1;
				}
				catch (Exception) { }
				try
				{
					sayRow = xmlCell.GetAttribute("say_row").ToLower() == "true";
				}
				catch (Exception) { }
				try
				{
					sayCol = xmlCell.GetAttribute("say_col").ToLower() == "true";
				}
				catch (Exception) { }


				XmlNode child = cell.FirstChild;
				while (child != null)
				{
					switch (child.Name)
					{
						case "txt":
							txt = child.InnerText;
							break;

						case "col_head":
							headingTxt = child.InnerText;
							break;
					}
					child = child.NextSibling;
				}

				string msg;
				// For example, say_col true, say_row false and a col_head child pick
				// TableCellColHeadMsg. say_row alone picks TableCellRowMsg. With neither flag the
				// raw cell text is the message.
				if (sayCol)
				{
					if (sayRow)
					{
						if (string.IsNullOrEmpty(headingTxt))
						{
							msg = Strings.TableCellRowColMsg;
						}
						else
						{
							msg = Strings.TableCellRowColHeadMsg;
						}
					}
					else
					{
						if (string.IsNullOrEmpty(headingTxt))
						{
							msg = Strings.TableCellColMsg;
						}
						else
						{
							msg = Strings.TableCellColHeadMsg;
						}
					}
				}
				else if (sayRow)
				{
					msg = Strings.TableCellRowMsg;
				}
				else
				{
					msg = txt;
				}

				msg = msg.Replace("_ROW_", rowNum.ToString());
				msg = msg.Replace("_COL_", colNum.ToString());
				msg = msg.Replace("_TXT_", txt);
				msg = msg.Replace("_COLHEAD_", headingTxt);
				ShowInfoMessage(msg);
			}
		}

			/// <summary>
			/// Screenreader style uses the reply message type, and other styles use hint.
			/// </summary>
			private void ShowInfoMessage(string s)
		{
			if (Config.UI_Style == Config.enUI_Style.screenreader)
			{
				MsgBox.ShowMessage(s, MsgBox.enMessageType.reply);
			}
			else
			{
				MsgBox.ShowMessage(s, MsgBox.enMessageType.hint);
			}
		}

		private void OnMsgBox(string text, string caption, string type)
		{
			// The service's caption and text are joined as "caption: text".
			string str = caption + ": " + text;
			// The service sends MessageBox style flags as a decimal string. The low nibble selects
			// the button set and bits 8 to 11 select the default button. For example, 0x104 (260)
			// gives YesNo with iDefaultButton 1, which is BtNo. A type string that is not a
			// number throws, and OnRxedMsg swallows that, so no box is shown.
			uint iType = (Convert.ToUInt32(type)) & 0x0F;
			uint iDefaultButton = (Convert.ToUInt32(type) & 0xF00) >> 8;

			MsgBox.enButtons buttons;
			MsgBox.enDefaultBt defBt;
			switch (iType)
			{
				case 0:
					buttons = MsgBox.enButtons.OK;
					defBt = MsgBox.enDefaultBt.BtOK;
					break;

				case 1:
					buttons = MsgBox.enButtons.OKCancel;
					defBt = (iDefaultButton == 0) ? MsgBox.enDefaultBt.BtOK : MsgBox.enDefaultBt.BtCancel;
					break;

				case 3:
					buttons = MsgBox.enButtons.YesNoCancel;
					switch (iDefaultButton)
					{
						case 0:
							defBt = MsgBox.enDefaultBt.BtYes;
							break;

						case 1:
							defBt = MsgBox.enDefaultBt.BtNo;
							break;

						case 2:
							defBt = MsgBox.enDefaultBt.BtCancel;
							break;

						default:
							defBt = MsgBox.enDefaultBt.BtYes;
							break;
					}
					break;

				case 4:
					buttons = MsgBox.enButtons.YesNo;
					switch (iDefaultButton)
					{
						case 0:
							defBt = MsgBox.enDefaultBt.BtYes;
							break;

						case 1:
							defBt = MsgBox.enDefaultBt.BtNo;
							break;

						default:
							defBt = MsgBox.enDefaultBt.BtYes;
							break;
					}
					break;

				// Type 5 and any unknown low nibble fall back to OK/Cancel with Cancel as the
				// default. For example, type "1" gives OK/Cancel with OK default, and "257", or
				// 0x101, gives Cancel default.
				case 5:
				default:
					buttons = MsgBox.enButtons.OKCancel;
					defBt = MsgBox.enDefaultBt.BtCancel;
					break;
			}
			MsgBox.Show(str, buttons, defBt, new MsgBox.MsgBoxDone(msgbox_done));
		}

		/// <summary>
		/// Sends the DialogResult as its integer value. Both service-requested boxes answer through
		/// here.
		/// </summary>
		private void msgbox_done(DialogResult result)
		{
			IPCSend("msgbox_result", Convert.ToInt32(result).ToString());
		}

		/// <summary>
		/// A fixed Yes/No question whose answer goes back to the service as msgbox_result.
		/// </summary>
		private void OnMsgBoxLoopQu()
		{
			MsgBox.enButtons buttons = MsgBox.enButtons.YesNo;
			MsgBox.enDefaultBt defBt = MsgBox.enDefaultBt.BtYes;
			MsgBox.Show(Strings.MsgboxLoopQuMsg, buttons, defBt, new MsgBox.MsgBoxDone(msgbox_done));
		}

		/// <summary>
		/// Hands the mailto text to the device email client.
		/// </summary>
		private void OnMailto(string mailto)
		{
			Pronto.Applications.EmailClient.Mailto(mailto);
		}

		/// <summary>
		/// Marks the downloaded file hidden and system until the user chooses to keep it. The Save
		/// As dialog then opens in the file's own directory with its name as the default.
		/// </summary>
		private void OnDownloadComplete(string filename)
		{
			FileInfo fi = new FileInfo(filename);
            fi.Attributes = fi.Attributes | (FileAttributes.Hidden | FileAttributes.System);
			fi = null;
			DownloadSourceFile = filename;
			DownloadSaveAs.Directory = Path.GetDirectoryName(filename);
			DownloadSaveAs.Show(Path.GetFileName(filename));

		}

		/// <summary>
		/// Offers the remembered audio file to the system only when the user answered Yes.
		/// </summary>
		private void play_audio_done(DialogResult result)
		{
			if (result == DialogResult.Yes)
			{
				bool consumed = false;
				Pronto.AppManager.OfferFile(LastAudioDLFile, null, ref consumed);
			}
		}

		/// <summary>
		/// On Save, moves the file when the chosen path differs, clears the hidden and system
		/// attributes, and may play audio per the PlayAudio setting. Any other button deletes the
		/// downloaded file.
		/// </summary>
		private void DownloadSaveAs_done(SaveAsDlg.enButton result, string fullname)
		{
			if (result == SaveAsDlg.enButton.BtSave)
			{
				if (DownloadSourceFile != fullname)
					System.IO.File.Move(DownloadSourceFile, fullname);

				FileInfo fi = new FileInfo(fullname);
				fi.Attributes = fi.Attributes &~ (FileAttributes.Hidden | FileAttributes.System);
				fi = null;

				if (IsAudioFile(fullname))
				{
					// Only Yes and AskMe act. Any other setting value keeps the file without
					// playing it.
					switch ((Settings.PlayAudioAfterDL) this.Settings.PlayAudio)
					{
						case ZendaVan.Settings.PlayAudioAfterDL.Yes:
							bool consumed = false;
							Pronto.AppManager.OfferFile(fullname, null, ref consumed);
							break;

						case ZendaVan.Settings.PlayAudioAfterDL.AskMe:
							// Stored in a static field because the message box callback receives
							// only the result.
							LastAudioDLFile = fullname;
							MsgBox.enButtons buttons = MsgBox.enButtons.YesNo;
							MsgBox.enDefaultBt defBt = MsgBox.enDefaultBt.BtYes;
							string msg = Strings.PlayAudioFileDLMsg.Replace("_FILE_", Path.GetFileName(fullname));
							MsgBox.Show(msg, buttons, defBt, new MsgBox.MsgBoxDone(play_audio_done));
							break;
					}
				}
			}
			else
			{
				System.IO.File.Delete(DownloadSourceFile);
			}
		}

		/// <summary>
		/// The extension is compared in lower case, so "a.MP3" counts. Only mp3, wav and wma are
		/// audio.
		/// </summary>
		private bool IsAudioFile(string filename)
		{
			switch (Path.GetExtension(filename).ToLower())
			{
				case ".mp3":
				case ".wav":
				case ".wma":
					return true;

				default:
					return false;
			}
		}

		/// <summary>
		/// The service asks for a local file, for example for an upload field. A non-empty name
		/// presets the dialog's directory, and the answer returns through SelectFile_done.
		/// </summary>
		private void OnGetFile(string filename)
		{
			if (filename.Length > 0)
			{
				SelectFile.Directory = Path.GetDirectoryName(filename);
			}
			SelectFile.Show();
		}

		/// <summary>
		/// A cancelled dialog reports an empty name, which IPCSend turns into an empty got_file
		/// element.
		/// </summary>
		private void SelectFile_done(OpenFileDlg.enButton result, string fullname)
		{
			if (result != OpenFileDlg.enButton.BtOpen)
			{
				fullname = "";
			}
			IPCSend("got_file", fullname);
		}

		private static string LastAudioDLFile;

		/// <summary>
		/// Tries the stream player first without forcing, then offers the file to the system. An
		/// unclaimed file shows a message, and exceptions are shown as errors.
		/// </summary>
		private void OnOfferFile(string file)
		{
			if (string.IsNullOrEmpty(file)) return;

			if (StreamPlayer != null)
			{
				if (StreamPlayer.StreamAudioFile(file, false))
					return;
			}
			
			try
			{
				bool consumed=false;
				AppManager.OfferFile(file, null, ref consumed);
				if (!consumed)
				{
					MsgBox.Show(Strings.CouldNotOpenFileMsg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
				}
			}
			catch (System.Exception ex)
			{
				MsgBox.ShowMessage(ex.Message, MsgBox.enMessageType.error);
			}
		}

		/// <summary>
		/// Streams the file or url with forcing set, with no fallback to other handlers.
		/// </summary>
		private void OnStreamAudio(string file)
		{
			if (string.IsNullOrEmpty(file)) return;

			if (StreamPlayer != null)
			{
				StreamPlayer.StreamAudioFile(file, true);
			}
		}

		private void OnWhereAmI()
		{
			SpeakWebBrowser();

			SpeakCurrentTitle();
		}

		/// <summary>
		/// Builds one element named by tag, with data as escaped text. Null or empty data yields an
		/// empty element such as &lt;go_back /&gt;. The tag must be a valid XML name, or
		/// CreateElement throws.
		/// </summary>
		private void IPCSend(string tag, string data)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlElement elem = xmlDoc.CreateElement(tag);
			if ((data != null) && (data.Length > 0))
			{
				XmlText xmlText = xmlDoc.CreateTextNode(data);
				elem.AppendChild(xmlText);
			}
			BrowserIPC.Send(elem.OuterXml);
		}

		/// <summary>
		/// Walks the public fields of Strings in the order GetFields returns them. Only string
		/// fields after the start marker and before the end marker are sent, each as an element
		/// named after the field, and the markers themselves are not sent.
		/// </summary>
		private void SendStrings()
		{
			System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
			System.Xml.XmlElement strings = xmlDoc.CreateElement("strings");
			System.Reflection.FieldInfo [] fields = Strings.GetType().GetFields();
			bool started = false;
			foreach (FieldInfo fi in fields)
			{
				if (fi.FieldType.Name == "String")
				{
					if (fi.Name == "SERVICE_STRINGS_START")
					{
						started = true;
					}
					else if (fi.Name == "SERVICE_STRINGS_END")
					{
						break;
					}
					else if (started)
					{
						string str = (string) fi.GetValue(Strings);
						System.Xml.XmlElement elem = xmlDoc.CreateElement(fi.Name);
						XmlText xmlText = xmlDoc.CreateTextNode(str);
						elem.AppendChild(xmlText);
						strings.AppendChild(elem);
					}
				}
			}
			BrowserIPC.Send(strings.OuterXml);
		}

		/// <summary>
		/// Gives the control a display element holding the text, escaped by XmlText.
		/// </summary>
		private void SetDisplay(string text)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlElement elem = xmlDoc.CreateElement("display");
			XmlText xmlText = xmlDoc.CreateTextNode(text);
			elem.AppendChild(xmlText);

			BrowserIPC.Text = elem.OuterXml;
		}

		/// <summary>
		/// The search text is the element's text. Direction and case are attributes written as
		/// "true" or "false".
		/// </summary>
		public void SendFind(string str, bool searchFwd, bool matchCase)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlElement elem = xmlDoc.CreateElement("find");
			elem.SetAttribute("search_forward", searchFwd ? "true" : "false");
			elem.SetAttribute("match_case", matchCase ? "true" : "false");
			XmlText xmlText = xmlDoc.CreateTextNode(str);
			elem.AppendChild(xmlText);

			BrowserIPC.Send(elem.OuterXml);
		}

		public void SendFindCancel()
		{
			BrowserIPC.Send(@"<find_cancel />");
		}

		/// <summary>
		/// Sends an element built elsewhere without changes.
		/// </summary>
		public void SendCtrlData(XmlElement node)
		{
			BrowserIPC.Send(node.OuterXml);
		}

		/// <summary>
		/// Makes the given page current. It sets the title, url and feeds state and the media
		/// indicator, then appends a new list entry and selects it.
		/// </summary>
		private void OnNewWindow(string title, string url, string id, string hasMediaStr, string feeds)
		{
			bool hasMedia = (string.IsNullOrEmpty(hasMediaStr)) ? false : hasMediaStr=="True";
			CurrentWebPageTitle = title;
			CurrentWebPageUrl = url;
			CurrentWebPageFeeds = feeds;
			if (hasMedia)
			{
				HasMedia.TurnOn();
			}
			else
			{
				HasMedia.TurnOff();
			}

			BrowserItem bl = new BrowserItem(title, url, id, hasMedia, feeds);
			int index = WindowsDlg.BrowsersListBox.Items.Add(bl);
			WindowsDlg.BrowsersListBox.SelectedIndex = index;								// Results in a select event
		}

		/// <summary>
		/// Removes the first entry with a matching id and then appends a fresh one, so an updated
		/// window moves to the end of the list and becomes selected. The break is needed because
		/// the list changes during the foreach.
		/// </summary>
		private void UpdateWindow(string title, string url, string id, string hasMedia, string feeds)
		{
			foreach (BrowserItem bi in WindowsDlg.BrowsersListBox.Items)
			{
				if (bi.Id == id)
				{
					bi.Title = title;
					WindowsDlg.BrowsersListBox.Items.Remove(bi);
					break;
				}
			}
			OnNewWindow(title, url, id, hasMedia, feeds);
		}

		/// <summary>
		/// Tells the service to switch to the selected window's id, then copies that entry's title,
		/// url, feeds and media state into the current page fields.
		/// </summary>
		public void BrowsersListBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			BrowserItem bl = (BrowserItem) WindowsDlg.BrowsersListBox.SelectedItem;
			if (bl != null)
			{
				System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
				System.Xml.XmlElement elem = xmlDoc.CreateElement("change_window");
				XmlText xmlText = xmlDoc.CreateTextNode(bl.Id);
				elem.AppendChild(xmlText);

				BrowserIPC.Send(elem.OuterXml);
				CurrentWebPageTitle = bl.Title;
				CurrentWebPageUrl = bl.Url;
				CurrentWebPageFeeds = bl.Feeds;
				if (bl.HasMedia)
				{
					HasMedia.TurnOn();
				}
				else
				{
					HasMedia.TurnOff();
				}
			}
		}

		/// <summary>
		/// Sends close_window for the selected id, removes the entry and selects a neighbour. With
		/// three entries and the last removed, index 2 ≥ 2 remaining, so index 1 is selected.
		/// Removing the only entry sets the index to -1.
		/// </summary>
		public void CloseCurrentWindow()
		{
			BrowserItem bl = (BrowserItem) WindowsDlg.BrowsersListBox.SelectedItem;
			if (bl != null)
			{
				XmlDocument xmlDoc = new XmlDocument();
				XmlElement elem = xmlDoc.CreateElement("close_window");
				XmlText xmlText = xmlDoc.CreateTextNode(bl.Id);
				elem.AppendChild(xmlText);

				BrowserIPC.Send(elem.OuterXml);

				int removeIndex = WindowsDlg.BrowsersListBox.SelectedIndex;
				WindowsDlg.BrowsersListBox.Items.Remove(bl);
				int itemsRemaining = WindowsDlg.BrowsersListBox.Items.Count;
				WindowsDlg.BrowsersListBox.SelectedIndex = (removeIndex >= itemsRemaining) ? itemsRemaining - 1 : removeIndex;
				
				MsgBox.ShowMessage(Strings.WindowClosedMsg, MsgBox.enMessageType.hint);
				WindowsDlg.BrowsersListBox.Focus();
			}
		}

		/// <summary>
		/// One entry per service window in the Windows dialog. The list box shows ToString, so
		/// entries added by on_new_window show an empty title until their page completes.
		/// </summary>
		private class BrowserItem
		{
			public string Title;
			public string Url;
			public string Id;
			public bool HasMedia;
			public string Feeds;

			public BrowserItem(string title, string url, string id, bool hasMedia, string feeds)
			{
				Title   = title;
				Url     = url;
				Id      = id;
				HasMedia = hasMedia;
				Feeds	= feeds;
			}

			public override string ToString()
			{
				return Title;
			}

		}

		/// <summary>
		/// Both search commands share one lazily created Find dialog, so Repeat can use the last
		/// search.
		/// </summary>
		private void menuItemFindNew_Click(object sender, System.EventArgs e)
		{
			if (FindDlg == null)
			{
				FindDlg = new Find(this);
			}
			FindDlg.New();
		}

		private void menuItemFindRepeat_Click(object sender, System.EventArgs e)
		{
			if (FindDlg == null)
			{
				FindDlg = new Find(this);
			}
			FindDlg.Repeat();
		}

		private void menuItemGoToBack_Click(object sender, System.EventArgs e)
		{
			IPCSend("go_back", null);
		}

		private void menuItemGoToFwd_Click(object sender, System.EventArgs e)
		{
			IPCSend("go_forward", null);
		}

		private void menuItemNextActEle_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_action_element", null);
		}

		private void menuItemPrevActEle_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_action_element", null);
		}

		private void menuItemSavePage_Click(object sender, System.EventArgs e)
		{
			// The suggested name is the title without control characters or any of \ / ? : * " < >
			// |. A null title passes null.
			SaveAs.Show(CurrentWebPageTitle == null ? null : System.Text.RegularExpressions.Regex.Replace(CurrentWebPageTitle, "[\\x00-\\x1f\\\\/?:*\"<>|]", ""));
		}

		private void SaveAs_done(SaveAsDlg.enButton result, string fullname)
		{
			if (result == SaveAsDlg.enButton.BtSave)
			{
				SuppressActivateMsg = true;
				// Strips ? : / * " < > | from the whole path but keeps backslashes. For example,
				// "\Dir\a?b.htm" becomes "\Dir\ab.htm", so a drive-style colon would also be
				// removed.
				IPCSend("save", System.Text.RegularExpressions.Regex.Replace(fullname, "[?:/*\"<>|]", ""));
			}
		}

		private void menuItemSaveTarget_Click(object sender, System.EventArgs e)
		{
			IPCSend("save_target", null);
		}

		private void menuItemNextLink_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_link", null);
		}

		private void menuItemPrevLink_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_link", null);
		}

		private void menuItemNextControl_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_control", null);
		}

		private void menuItemPrevControl_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_control", null);
		}

		private void menuItemNextFrame_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_frame", null);
		}

		private void menuItemPrevFrame_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_frame", null);
		}

		private void menuItemSummary_Click(object sender, System.EventArgs e)
		{
			IPCSend("get_summary", null);
		}

		private void menuItemRefresh_Click(object sender, System.EventArgs e)
		{
			IPCSend("refresh", null);
		}

		private void menuItemNextText_Click(object sender, System.EventArgs e)
		{
			// The minimum text block setting is sent with the request as decimal text.
			IPCSend("next_text_block", Settings.TextBlockMinimum.ToString());
		}

		private void menuItemPrevText_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_text_block", Settings.TextBlockMinimum.ToString());
		}

		private void menuItemHomePage_Click(object sender, System.EventArgs e)
		{
			GotoHomePage();
		}

		private void GotoHomePage()
		{
			Navigate(Settings.HomePage, false);
		}

		/// <summary>
		/// A fresh settings dialog is built each time over the shared Settings and Strings objects.
		/// </summary>
		private void menuItemSettings_Click(object sender, System.EventArgs e)
		{
			if (SettingsDlg != null)
			{
				SettingsDlg.Dispose();
				SettingsDlg = null;
			}
			SettingsDlg = new Settings(Settings, Strings);
			SettingsDlg.Show();
		}

		/// <summary>
		/// Tries to create the download directory first and ignores any failure, then sends the
		/// path anyway.
		/// </summary>
		private void SendDefaultDownloadPath()
		{
			try
			{
				DirectoryInfo di = Directory.CreateDirectory(Settings.DefaultDownloadPath);
			}
			catch (Exception) {}
			IPCSend("download_path", Settings.DefaultDownloadPath);
		}

		private void SendFormatting()
		{
			IPCSend("formatting", Settings.DisplayFormatting.ToString());
		}

		private void SendShowLinksOnNewLine()
		{
			IPCSend("links_on_newline", Settings.ShowLinksOnNewLine.ToString());
		}

		private void SendLoadImages()
		{
			IPCSend("load_images", Settings.LoadImages.ToString());
		}

		/// <summary>
		/// Resends the four service-side settings and reapplies the certificate option. The strings
		/// are not resent.
		/// </summary>
		public void SettingsSavedNotification()
		{
			SendDefaultDownloadPath();
			SendFormatting();
			SendShowLinksOnNewLine();
			SendLoadImages();
			Pronto.OSUI.CertificateMsg.IgnoreCertErrors = Settings.IgnoreCertErrors;
		}

		private void menuItemWindows_Click(object sender, System.EventArgs e)
		{
			WindowsDlg.Show();
		}

		private void menuItemOpenUrl_Click(object sender, System.EventArgs e)
		{
			OpenDlg.Show();
		}

		private void menuItemOpenFile_Click(object sender, System.EventArgs e)
		{
			OpenFile.Show();
		}

		/// <summary>
		/// The activation caused by closing the dialog stays silent. Playlists stream, and other
		/// files load in the current window.
		/// </summary>
		private void OpenFile_done(OpenFileDlg.enButton result, string fullname)
		{
			if (result == OpenFileDlg.enButton.BtOpen)
			{
				SuppressActivateMsg = true;

				string ext = Pathes.get_ext(fullname).ToLower();

				if ((ext == "pls") || (ext == "m3u") || (ext == "asx"))
				{
					OnStreamAudio(fullname);
				}
				else
				{
					Navigate(fullname, false);
				}
			}
		}

		private void menuItemNextEditBox_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_textbox", null);
		}

		private void menuItemPrevEditBox_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_textbox", null);
		}

		private void menuItemNextSentence_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_sentence", null);
		}

		private void menuItemPrevSentence_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_sentence", null);
		}

		/// <summary>
		/// Shows the records only when the set has rows. The reader is used just to test for rows
		/// and is closed. A shown set goes to a rebuilt History dialog and is not disposed here,
		/// while an empty set is disposed, and null or empty results show the no-history message.
		/// </summary>
		private void ShowHistory(System.Data.DataSet historyDataRecords, bool displayDomain)
		{
            if (historyDataRecords != null)
			{
				System.Data.DataTableReader reader = historyDataRecords.CreateDataReader();
				if (reader != null)
				{
					bool hasRows = reader.HasRows;
					reader.Close();
					if (hasRows == true)
					{
						History.DoMaintenance();
						if (HistoryDlg != null)
						{
							HistoryDlg.Dispose();
							HistoryDlg = null;
						}
						HistoryDlg = new History(this, historyDataRecords, displayDomain);
						HistoryDlg.Show();
						return;											// NOTE : History display must be disposed if a link is clicked
					}
				}
				historyDataRecords.Dispose();
			}
			MsgBox.Show(Strings.NoHistoryMsg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
		}

		/// <summary>
		/// Joins the user path and the localized folder name by plain concatenation, so any
		/// separator must come from one of them.
		/// </summary>
		private string FavoritesPath()
		{
			return Pathes.User + Strings.FavoritesFolder;
		}

		private void menuItemHistoryToday_Click(object sender, System.EventArgs e)
		{
			ShowHistory(History.GetTodayRecords(), true);
		}

		private void menuItemHistoryBySite_Click(object sender, System.EventArgs e)
		{
			ShowHistory(History.GetBySiteRecords(), true);
		}

		private void menuItemHistoryMostVisited_Click(object sender, System.EventArgs e)
		{
			ShowHistory(History.GetMostVisitedRecords(), false);
		}

		private void menuItemHistoryTodayOrder_Click(object sender, System.EventArgs e)
		{
			ShowHistory(History.GetTodayInOrderRecords(), false);
		}

		private void menuItemHistoryMonday_Click(object sender, EventArgs e)
		{
			ShowHistory(History.GetDayOfWeekRecords(DayOfWeek.Monday), true);
		}

		private void menuItemHistoryTuesday_Click(object sender, EventArgs e)
		{
			ShowHistory(History.GetDayOfWeekRecords(DayOfWeek.Tuesday), true);
		}

		private void menuItemHistoryWednesday_Click(object sender, EventArgs e)
		{
			ShowHistory(History.GetDayOfWeekRecords(DayOfWeek.Wednesday), true);
		}

		private void menuItemHistoryThursday_Click(object sender, EventArgs e)
		{
			ShowHistory(History.GetDayOfWeekRecords(DayOfWeek.Thursday), true);
		}

		private void menuItemHistoryFriday_Click(object sender, EventArgs e)
		{
			ShowHistory(History.GetDayOfWeekRecords(DayOfWeek.Friday), true);
		}

		private void menuItemHistorySaturday_Click(object sender, EventArgs e)
		{
			ShowHistory(History.GetDayOfWeekRecords(DayOfWeek.Saturday), true);
		}

		private void menuItemHistoryLastWeek_Click(object sender, System.EventArgs e)
		{
			// The argument counts weeks back: 1 for last week, up to 3 weeks ago.
			ShowHistory(History.GetWeekOfRecords(1), true);
		}

		private void menuItemHistory2WeeksAgo_Click(object sender, System.EventArgs e)
		{
			ShowHistory(History.GetWeekOfRecords(2), true);
		}

		private void menuItemHistory3WeeksAgo_Click(object sender, System.EventArgs e)
		{
			ShowHistory(History.GetWeekOfRecords(3), true);
		}

		private void menuItemFavoritesAdd_Click(object sender, System.EventArgs e)
		{
			FavSave(CurrentWebPageTitle, CurrentWebPageUrl);
		}

		/// <summary>
		/// Ensures the favorites folder exists, remembers the url for the done callback, and
		/// suggests the title as the file name. When the title equals the url, as for an untitled
		/// page, no name is suggested.
		/// </summary>
		private void FavSave(string title, string url)
		{
			Directory.CreateDirectory(FavoritesPath());
			FavoritesSaveAs.Directory = FavoritesPath();
			FavSaveUrl = url;
			if (title != url)
			{
				FavoritesSaveAs.Show(title);
			}
			else
			{
				FavoritesSaveAs.Show();
			}
		}

		/// <summary>
		/// Nothing is written unless Save was pressed and a url is pending. The ".url" check is
		/// case-sensitive, so "News.URL" becomes "News.URL.url".
		/// </summary>
		private void FavoritesSaveAs_done(SaveAsDlg.enButton result, string fullname)
		{
			if (result != SaveAsDlg.enButton.BtSave || string.IsNullOrEmpty(FavSaveUrl)) return;

			if (fullname.EndsWith(".url") == false)
			{
				fullname += ".url";
			}
			UrlFile uf = new UrlFile(fullname);
			uf.PutUrl(FavSaveUrl);
		}

		/// <summary>
		/// The dialog is rebuilt each time. When the folder holds no favorites it is disposed at
		/// once and a message is shown.
		/// </summary>
		private void menuItemFavoritesView_Click(object sender, System.EventArgs e)
		{
			if (FavDlg != null)
			{
				FavDlg.Dispose();
				FavDlg = null;
			}

			Directory.CreateDirectory(FavoritesPath());
			FavDlg = new Favorites(this, FavoritesPath());
			if (FavDlg.HasFavorites())
			{
				FavDlg.Show();
			}
			else
			{
				FavDlg.Dispose();
				FavDlg = null;
				MsgBox.Show(Strings.NoFavoritesMsg, MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK, null);
			}
		}

		/// <summary>
		/// Opens the favorites folder in the device file manager, creating it first if needed.
		/// </summary>
		private void menuItemFavoritesOrganize_Click(object sender, System.EventArgs e)
		{
			Directory.CreateDirectory(FavoritesPath());
			Pronto.Applications.FileManager.Show(FavoritesPath());
		}

		private void menuItemHistoryDelete_Click(object sender, System.EventArgs e)
		{
			MsgBox.Show(Strings.DeleteHistoryQu, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, new MsgBox.MsgBoxDone(menuItemHistoryDelete_done));
		}

		/// <summary>
		/// Deletes the local history database, asks the service to clear its history too, then
		/// confirms to the user.
		/// </summary>
		private void menuItemHistoryDelete_done(DialogResult result)
		{
			if (result == DialogResult.Yes)
			{
				History.DeleteDatabase();
				IPCSend("history_delete", null);
				MsgBox.ShowMessage(Strings.HistoryDeletedMsg, MsgBox.enMessageType.reply);
			}
		}

		private void menuItemViewInfo_Click(object sender, System.EventArgs e)
		{
			IPCSend("get_info", null);
		}

		private void menuItemNextHeading_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_heading", null);
		}

		private void menuItemPrevHeading_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_heading", null);
		}

		private void menuItemNextParagraph_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_paragraph", null);
		}

		private void menuItemPrevParagraph_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_paragraph", null);
		}

		private void menuItemEditMarkBlock_Click(object sender, System.EventArgs e)
		{
			IPCSend("mark_block", null);
		}

		private void menuItemEditCopy_Click(object sender, System.EventArgs e)
		{
			IPCSend("copy", null);
		}

		/// <summary>
		/// A non-string clipboard value becomes null through the as cast, which sends an empty
		/// paste element. Clipboard exceptions are ignored.
		/// </summary>
		private void menuItemEditPaste_Click(object sender, System.EventArgs e)
		{
			try
			{
				string str = Pronto.Tools.Clipboard.GetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_TEXT) as string;
				IPCSend("paste", str);
			}
			catch (Exception)
			{
			}
		}

		private void menuItemEditMarkAll_Click(object sender, System.EventArgs e)
		{
			IPCSend("mark_all", null);
		}

		private void menuItemGotoPageTop_Click(object sender, System.EventArgs e)
		{
			IPCSend("goto_top", null);
		}

		private void menuItemGotoPageEnd_Click(object sender, System.EventArgs e)
		{
			IPCSend("goto_end", null);
		}

		/// <summary>
		/// Reading is started and stopped through the control, not the service.
		/// </summary>
		private void menuItemStartReading_Click(object sender, System.EventArgs e)
		{
			BrowserIPC.Text = @"<read_start />";
		}

		private void menuItemStopReading_Click(object sender, System.EventArgs e)
		{
			StopReading();
		}

		/// <summary>
		/// Called on deactivation, on menu opening and before most replies, as well as from the
		/// menu.
		/// </summary>
		private void StopReading()
		{
			BrowserIPC.Text = @"<read_stop />";
		}

		private void menuItemTempFilesDelete_Click(object sender, System.EventArgs e)
		{
			IPCSend("temp_files_delete", null);
		}

		/// <summary>
		/// Stores the current url only when there is one, then saves the settings.
		/// </summary>
		private void menuItemSetHomePage_Click(object sender, System.EventArgs e)
		{
			if (!string.IsNullOrEmpty(CurrentWebPageUrl))
			{
				Settings.HomePage = CurrentWebPageUrl;
				Settings.Save();
			}
		}

		/// <summary>
		/// Sends exit before disconnecting so the message can still reach the service. It then
		/// turns off media, resets the feed viewers, closes the feed database and hides the form,
		/// which stays alive for a later ShowBrowser.
		/// </summary>
		private void menuItemExit_Click(object sender, System.EventArgs e)
		{
			IPCSend("exit", null);
			if (IPCConnected)
			{
				BrowserIPC.Disconnect();
				IPCConnected = false;
			}
			HasMedia.TurnOff();
			if (FeedLiveViewer != null)
			{
				FeedLiveViewer.Reset();
			}
			if (FeedViewer != null)
			{
				FeedViewer.Reset();
			}
			if (FeedDB != null)
			{
				FeedDB.Close();
			}
			Hide();
		}

		private void menuItemNextChar_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_char", null);
		}

		private void menuItemPrevChar_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_char", null);
		}

		private void menuItemCurChar_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_char", null);
		}

		private void menuItemNextWord_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_word", null);
		}

		private void menuItemPrevWord_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_word", null);
		}

		private void menuItemCurWord_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_word", null);
		}

		private void menuItemCurSentence_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_sentence", null);
		}

		private void menuItemCurParagraph_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_paragraph", null);
		}

		private void menuItemEditUnmark_Click(object sender, System.EventArgs e)
		{
			IPCSend("unmark_block", null);
		}

		private void menuItemNextTable_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_table", null);
		}

		private void menuItemPrevTable_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_table", null);
		}

		private void menuItemCurTable_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_table", null);
		}

		private void menuItemNextCell_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_cell", null);
		}

		private void menuItemPrevCell_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_cell", null);
		}

		private void menuItemCurCell_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_cell", null);
		}

		private void menuItemDownCell_Click(object sender, System.EventArgs e)
		{
			IPCSend("down_cell", null);
		}

		private void menuItemUpCell_Click(object sender, System.EventArgs e)
		{
			IPCSend("up_cell", null);
		}

		private void menuItemNextRow_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_row", null);
		}

		private void menuItemPrevRow_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_row", null);
		}

		private void menuItemCurRow_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_row", null);
		}

		private void menuItemAudioResumePause_Click(object sender, System.EventArgs e)
		{
			if (StreamPlayer != null)
			{
				// Pause/resume and stop act only on the stream player, with nothing sent to the
				// service.
				StreamPlayer.ResumePause();
			}

		}

		private void menuItemAudioStop_Click(object sender, System.EventArgs e)
		{
			if (StreamPlayer != null)
			{
				StreamPlayer.Stop();
			}
		}

		private void menuItemNextLine_Click(object sender, System.EventArgs e)
		{
			IPCSend("next_line", null);
		}

		private void menuItemPrevLine_Click(object sender, System.EventArgs e)
		{
			IPCSend("prev_line", null);
		}

		private void menuItemCurLine_Click(object sender, System.EventArgs e)
		{
			IPCSend("current_line", null);
		}

		private void menuItemAudioSave_Click(object sender, System.EventArgs e)
		{
			// Saves the playing stream as a favorite with its title and url. With no stream url,
			// an error message is shown instead.
			if ((StreamPlayer != null) && (!string.IsNullOrEmpty(StreamPlayer.URL)))
			{
				FavSave(StreamPlayer.Title, StreamPlayer.URL);
			}
			else
			{
				MsgBox.ShowMessage(Strings.NoAudioStreamMsg, MsgBox.enMessageType.error);
			}

		}

		/// <summary>
		/// Creates the feed database view on first use and opens it if it is not open. Every feed
		/// menu handler calls this first.
		/// </summary>
		private void SetupFeeds()
		{
			if (FeedDB == null)
			{
				FeedDB = new WebFeedDBView();
			}
			if (!FeedDB.IsOpen())
			{
				FeedDB.Open();
			}
		}

		/// <summary>
		/// The feed callbacks return true after starting the action, whatever the outcome.
		/// </summary>
		private bool FeedNavigate(string url)
		{
			Navigate(url, false);
			return true;
		}

		private bool FeedListen(string url)
		{
			OnStreamAudio(url);
			return true;
		}

		private string GetFNFromUrl(string url)
		{
			return Path.Combine(Settings.DefaultDownloadPath, Path.GetFileName(url));
		}

		/// <summary>
		/// Starts the feed item's download through the same dl_resume message used for resuming.
		/// </summary>
		private bool FeedDownload(string url)
		{
			string fn = GetFNFromUrl(url);
			ResumeDownload(url, fn);
			return true;
		}	
	
		/// <summary>
		/// Parses the stored feeds XML, steps into the feeds element, and builds one WebFeed per
		/// feed child, with its href made absolute against the current page url. It returns null
		/// when no feeds were stored or none were found, and a parse error keeps whatever was
		/// collected so far.
		/// </summary>
		private WebFeed[] GetPageWebFeeds()
		{
			if (string.IsNullOrEmpty(CurrentWebPageFeeds)) return null;

			ArrayList list = new ArrayList();
			XmlElement feedEl = null;

			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.XmlResolver = null;
			xmlDoc.PreserveWhitespace = true;
			try
			{
				xmlDoc.LoadXml(CurrentWebPageFeeds);

				XmlNode node = xmlDoc.FirstChild;
				while (node != null)
				{
					switch (node.Name)
					{
						case "feeds":
							// Stepping to the first child and continuing moves the walk from the
							// feeds wrapper into its children without also taking NextSibling.
							node = node.FirstChild;
							continue;

						case "feed":
							feedEl = (XmlElement) node;
							string url = feedEl.GetAttribute("href");
							if (url != null)
							{
								string fullUrl = WebFeed.GetFullUrl(CurrentWebPageUrl, url.Trim());
								list.Add(new FeedItem(node.InnerText, fullUrl));
							}
							break;
					}
					node = node.NextSibling;
				}
			}
			catch (System.Exception)
			{
			}

			WebFeed[] feeds = null;
			if (list.Count > 0)
			{
				feeds = new WebFeed[list.Count];
				for (int i=0; i<list.Count; i++)
				{
					FeedItem item = (FeedItem) list[i];
					feeds[i] = new WebFeed(item.Title, item.Url);
				}
			}

			list.Clear();

			return feeds;
		}
		
		/// <summary>
		/// A temporary pair of title and absolute url gathered while parsing, later copied into
		/// WebFeed objects.
		/// </summary>
		private class FeedItem
		{
			private string _Title;
			private string _Url;

			public string Title
			{
				get { return _Title; }
			}

			public string Url
			{
				get { return _Url; }
			}

			public FeedItem(string title, string url)
			{
				_Title = title;
				_Url = url;
			}

		}

		private void menuItemFeedsViewSubs_Click(object sender, System.EventArgs e)
		{
			SetupFeeds();
			if (FeedViewer == null)
			{
				// The subscription viewer is built once. Its refresh delegate points at the shared
				// feed catcher, and catcher updates refresh its list.
				FeedViewer = new WebFeedDBViewer(FeedDB, Strings, new WebFeedViewer.DoRefresh(FeedCatcher.RefreshFeeds));
				FeedViewer.SetNavListenDLMethods(new WebFeedItemViewer.ActionFunc(FeedNavigate), new WebFeedItemViewer.ActionFunc(FeedListen), new WebFeedItemViewer.ActionFunc(FeedDownload), new WebFeedItemViewer.RetStrFunc(GetFNFromUrl), Strings.FileExistMsg);
				FeedCatcher.OnUpdated += new WebFeedCatcher.VoidFunc(FeedViewer.UpdateList);
			}
			FeedViewer.Show();
		}

		private void menuItemFeedsLivePage_Click(object sender, System.EventArgs e)
		{
			// Uses the feeds of the current page. With none, a warning is shown and no feed
			// objects are created.
			WebFeed[] feeds = GetPageWebFeeds();
			if (feeds == null)
			{
				string msg = Strings.WebFeedNoneOnThisPage;
				MsgBox.ShowMessage(msg, MsgBox.enMessageType.warning);
			}
			else
			{
				SetupFeeds();
				if (FeedLiveViewer == null)
				{
					// The live viewer is built once and gets the current page's feeds on every
					// open.
					FeedLiveViewer = new WebFeedLiveViewer(FeedDB, FeedCatcher, Strings);
					FeedLiveViewer.SetNavListenDLMethods(new WebFeedItemViewer.ActionFunc(FeedNavigate), new WebFeedItemViewer.ActionFunc(FeedListen), new WebFeedItemViewer.ActionFunc(FeedDownload), new WebFeedItemViewer.RetStrFunc(GetFNFromUrl), Strings.FileExistMsg);
				}
				FeedLiveViewer.SetFeeds(feeds);
				FeedLiveViewer.Show();
			}
		}

		private void menuItemFeedsAdd_Click(object sender, System.EventArgs e)
		{
			SetupFeeds();
			if (FeedAdd == null)
			{
				// The add dialog is created on first use and shares the feed database and catcher.
				FeedAdd = new WebFeedAdd(FeedDB, FeedCatcher, Strings);
			}
			FeedAdd.Show();
		}

		private void menuItemDLManager_Click(object sender, System.EventArgs e)
		{
			// The download manager may not exist yet, so it is created on demand before being
			// shown.
			SetDlManager();
			DLManagerDlg.Show();
		}

	}
}
