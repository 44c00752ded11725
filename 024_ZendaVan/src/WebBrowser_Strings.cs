/*
 * Gathers the user-facing messages, dialog titles and option lists for the web browser and its web
 * feed views as public string fields with English defaults. Many messages carry capitalised tokens
 * between underscores, such as _TEXT_, _TITLE_ or _PROGRESS_, as part of their text. The fields
 * after SERVICE_STRINGS_START are word labels for page element kinds (the Atom fields), some with
 * a shorter Display counterpart. The fields are neither readonly nor static, so each instance
 * holds its own set and any of them can be reassigned after construction.
 */
using System;
using System.IO;
using Pronto;
using static Pronto.Strings;
using Pronto.StandardDialogs;

namespace ZendaVan
{
	public class WebBrowser_Strings
	{
        public string NoPageLoadedMsg = "No page loaded";
        public string NoMSHTMLDll = "Could not find MSHTML.dll, please install a new image";
        public string FailedToStartWebService = "Failed to start Web Browser Service";
        public string DownloadingMsg = "Downloading:";
        public string DownloadCompleteMsg = "Download complete";
        public string FileDownloadTitle = "Save Download As";
        public string AddFavoriteTitle = "Add New Favorite";
        /// <summary>
        /// Both messages hold the same _TEXT_ token, leading in one and trailing in the other, so a
        /// reworded version can move the token but only the exact spelling _TEXT_ stays that token.
        /// </summary>
        public string FoundMsg = "found _TEXT_";
        public string NotFoundMsg = "_TEXT_ not found";
        public string SaveTargetFailedMsg = "Save target failed, move to a link and try again";
        public string SaveSucceededMsg = "saved";
        public string SaveFailedMsg = "save failed";
        public string SelectFileTitle = "Select File";
        public string Frame = "Frame";
        public string NavigatingMsg = "navigating";
        public string InvalidAccessKey = "access key not found";
        /// <summary>
        /// The doubled backslash is a C# escape, so the value is one backslash followed by
        /// Favorites, not a full path on its own.
        /// </summary>
        public string FavoritesFolder = "\\Favorites";
        public string DeleteHistoryQu = "Delete web browser history?";
        public string HistoryDeletedMsg = "History deleted";
        public string NoHistoryMsg = "Selected history not available";
        public string NoFavoritesMsg = "No favorites available";
        public string WindowClosedMsg = "Window closed";
        public string NoInfoMsg = "No extra information available at this cursor position";
        public string FileDoesNotExistMsg = "File does not exist";
        public string DownloadFailed = "Failed to download file";
        public string DownloadFailedCreateFileMsg = "Failed to create file for download";
        public string DownloadFailedWriteFileMsg = "Download failed, check you have enough storage space";
        public string CouldNotOpenFileMsg = "Could not open file";
        public string TempFilesDeletedMsg = "Temporary Internet files have been deleted";
        public string TempFilesDeleteFailedMsg = "Failed to delete Temporary Internet files";
        /// <summary>
        /// Four choices packed into one comma-separated string, so the number and order of entries
        /// are carried by the commas alone.
        /// </summary>
        public string DisplayFormattingOptions = "off, Braille and speech, Braille only, speech only";
        public string NewWindowHasOpenedMsg = "New window has opened";
        public string ProblemLoadingPageMsg = "Problem loading web page, press OK to retry";
        public string MsgboxLoopQuMsg = "This web site appears to be repeating message boxes, do you wish to ignore these?";
        /// <summary>
        /// Uses __TITLE__ with two underscores on each side, which is a different string from the
        /// _TITLE_ token used in the web feed messages.
        /// </summary>
        public string ShowWebBrowserMsg = "__TITLE__";
        public string NoFindTextMsg = "type some text to find";
        public string AtTopOfDocMsg = "beginning of web page";
        public string AtEndOfDocMsg = "end of web page";
        public string MainWndFocusMsg = "Web Browser";
        public string NotInTableMsg = "The cursor is not in a table";
        public string NotInCellMsg = "The cursor is not in a table cell";
        public string NotInRowMsg = "The cursor is not in a table row";
        /// <summary>
        /// TableMsg gives only row and column counts, while TableWithCaptionMsg puts _CAPTION_
        /// where the word Table stands. The cell variants below differ only in which of _ROW_,
        /// _COL_ and _COLHEAD_ come before _TXT_.
        /// </summary>
        public string TableMsg = "Table.  Rows: _ROWS_, Columns: _COLS_";
        public string TableWithCaptionMsg = "_CAPTION_.  Rows: _ROWS_, Columns: _COLS_";
        public string TableCellRowMsg = "Row _ROW_.  _TXT_";
        public string TableCellColMsg = "Column _COL_.  _TXT_";
        public string TableCellRowColMsg = "Row _ROW_, column _COL_.  _TXT_";
        public string TableCellColHeadMsg = "_COLHEAD_.  _TXT_";
        public string TableCellRowColHeadMsg = "Row _ROW_, _COLHEAD_.  _TXT_";
        /// <summary>
        /// Same text as TableCellRowMsg but a separate field, so either can be reworded without
        /// changing the other.
        /// </summary>
        public string TableRowMsg = "Row _ROW_.  _TXT_";
        public string AudioStreamingFailed = "Failed to start audio stream";
        public string NoAudioStreamMsg = "No audio stream playing, failed to save as favorite";
        public string WebFeedTitle = "_TITLE_";
        /// <summary>
        /// Three title forms for one feed: bare title, title with unread and total counts, and
        /// title with the total only. With _UNREAD_ as 3 and _COUNT_ as 10, this form ends in
        /// (3/10), while the next one ends in (10).
        /// </summary>
        public string WebFeedTitleAndUnreadCount = "_TITLE_ (_UNREAD_/_COUNT_)";
        public string WebFeedTitleAndCount = "_TITLE_ (_COUNT_)";
        public string WebFeedAll = "All";
        public string WebFeedUnsubribedFailed = "Failed to unsubscribed from _TITLE_";
        public string WebFeedNoItems = "This web feed currently has no items";
        public string WebFeedSubscribed = "Subscribed to _TITLE_.  Warning: This subscription will always automatically download web feed items whenever you have an internet connection";
        public string WebFeedSubscribedFailed = "Failed to subscribe to _TITLE_";
        public string WebFeedAddFailed = "Failed to subscribe to _URL_, check you have entered a valid web feed address and you are connected to the internet";
        public string WebFeedNoneOnThisPage = "No web feeds found on this web page";
        public string WebFeedDeleteItems = "Delete all items from _TITLE_?";
        /// <summary>
        /// The plain delete prompt names only the feed, while this variant also names the _UNREAD_
        /// count.
        /// </summary>
        public string WebFeedDeleteItemsAndUnread = "Delete all items from _TITLE_, including _UNREAD_ unread?";
        public string WebFeedsDocLoadedMsg = "_TITLE_.  Web feeds are available";
        public string WebFeedUnsubscribeQu = "Unsubscribe from _TITLE_ and delete all of its items?";
        public string WebErrorDNSErrorTitle = "The page cannot be displayed";
        public string WebErrorDNSErrorMsg = "The page you are looking for is currently unavailable. The Web site might be experiencing technical difficulties, or you may need to adjust your browser settings. Cannot find server or DNS Error"; 
        public string WebErrorRepostTitle = "Warning, the page has expired";
        public string WebErrorRepostMsg = "The page you requested was created using information you submitted in a form. This page is no longer available. As a security precaution, the information is not automatically resubmitted for you. To resubmit and view this Web page, press Refresh";
        public string WebErrorNavCanclTitle = "Action canceled";
        public string WebErrorNavCanclMsg = "Cannot link to the Web page you requested. The page might be temporarily unavailable. Try again later, or press Refresh";
        public string WebErrorOffCanclTitle = "Web page unavailable offline";
        public string WebErrorOffCanclMsg = "Cannot display this page when you are not connected to the Internet";
        /// <summary>
        /// The start message has no percentage. The progress and manager-item forms add _PROGRESS_
        /// followed by a literal percent sign, and DownloadSpkProgressMsg is only the number and
        /// the sign.
        /// </summary>
        public string DownloadStartMsg = "Downloading _FILE_...";
        public string DownloadProgressMsg = "Downloading _FILE_ _PROGRESS_%";
        public string DownloadManagerItem = "_FILE_ _PROGRESS_%";
        public string DownloadNoConnection = "Failed to resume download, check your internet connection";
        public string DownloadSpkProgressMsg = "_PROGRESS_%";
        public string FileExistMsg = "File already exists, replace?";
        public string SearchingMsg = "searching for _TEXT_, please wait...";
        /// <summary>
        /// The three choices appear in the same order as the 0, 1 and 2 values noted beside
        /// PlayAudio in WebBrowser_Settings, so position 2 corresponds to ask me.
        /// </summary>
        public string PlayAudioOptions = "yes,no,ask me";
        public string PlayAudioFileDLMsg = "Play audio now?";

        /// <summary>
        /// Together with SERVICE_STRINGS_END, this marker field encloses the element label fields
        /// by position.
        /// </summary>
        public string SERVICE_STRINGS_START = "";
        /// <summary>
        /// Some atoms, such as marker:, link:, image: and select:, end in a colon, while others
        /// such as button or paragraph do not.
        /// </summary>
        public string AnchorIntraLinkAtom = "marker:";
        public string AnchorInterLinkAtom = "link:";
        public string AnchorIntraLinkEndAtom = "link end";
        public string AnchorIntraLinkReadStr = "link";
        public string ImageAtom = "image:";
        public string ImageHasMap = "navigation map";
        public string ButtonAtom = "button";
        public string ParagraphAtom = "paragraph";
        public string ParagraphEndAtom = "paragraph end";
        public string ParagraphDisplay = "";
        public string ParagraphEndDisplay = "";
        public string LineBreakAtom = "line break";
        public string LineBreakDisplay = "";
        public string TextBoxAtom = "text box";
        public string TextBoxEndAtom = "text box end";
        public string TextBoxReadStr = "text box";
        /// <summary>
        /// The text box markers are an opening and a closing square bracket.
        /// </summary>
        public string TextBoxDisplay = "[";
        public string TextBoxEndDisplay = "]";
        public string SelectAtom = "select:";
        public string SelectEndAtom = "select end";
        public string RadioCheckedAtom = "button checked";
        public string RadioUncheckedAtom = "button unchecked";
        /// <summary>
        /// Radio and checkbox markers share one pattern: BTN or CHK, followed by (c) when checked
        /// and ( ) when unchecked.
        /// </summary>
        public string RadioCheckedDisplay = "BTN (c)";
        public string RadioUncheckedDisplay = "BTN ( )";
        public string CheckboxCheckedAtom = "checkbox checked";
        public string CheckboxUncheckedAtom = "checkbox unchecked";
        public string CheckboxCheckedDisplay = "CHK (c)";
        public string CheckboxUncheckedDisplay = "CHK ( )";
        public string FileInputAtom = "browse...";
        public string HeadingAtom = "heading";
        public string HeadingEndAtom = "heading end";
        public string HeadingDisplay = "";
        public string HeadingEndDisplay = "";

        //Do not translate strings below here
        public string SERVICE_STRINGS_END = "";
        //Add new non-translatable strings after this comment
    }
}
