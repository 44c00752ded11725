/*
 * Holds the viewer's user-facing text as public string fields with English defaults: startup
 * failures, error messages, spreadsheet cell texts and status lines. They are writable instance
 * fields, not constants, so any holder of an instance can replace them. Several contain
 * underscore-wrapped tokens such as _FILE_ or _TEXT_ that mark where variable text belongs.
 */
namespace QuaneRexSSViewer
{
	public class SSViewer_Strings
	{
		public string FailedToStart				= "Failed to start SSConvert.exe";
		public string ProblemStarting			= "Problem starting SSConvert.exe";
		public string FailedToStartService		= "Failed to start Spreadsheet service";
		public string OnShowMsg					= "_FILE_ open";
		public string MainWndFocusMsg			= "Spreadsheet Viewer";

		// messages
		public string OutOfMemory				= "Error: Out of memory";
		public string WriteError				= "Error: Failed to write to file";
		public string LoadError					= "Error: Could not load this file";
		public string UnsupportedContent		= "Error: This file contains unsupported content";
		public string NeedPassword				= "Error: Failed to open, the file is password protected";
		public string BadPassword				= "Error: Password is incorrect";
		public string TempFileFail				= "Error: Could not create or write temporary file";
		public string UnknownResult				= "Unknown result";

		// cell values
		public string BooleanTRUEValue			= "TRUE";
		public string BooleanFALSEValue			= "FALSE";
		/// <summary>
		/// These seven error texts are the standard spreadsheet error codes. ErrorUnknownValue
		/// below is not one of them.
		/// </summary>
		public string ErrorNULLValue			= "#NULL!";
		public string ErrorDIVBY0Value			= "#DIV/0!";
		public string ErrorVALUEValue			= "#VALUE!";
		public string ErrorREFValue				= "#REF!";
		public string ErrorNAMEValue			= "#NAME?";
		public string ErrorNUMValue				= "#NUM!";
		public string ErrorNAValue				= "#N/A";
		public string ErrorUnknownValue			= "#UNKNOWN!";

		// Viewer messages
		public string PleaseWaitMsg				= "Loading file, please wait...";
		public string NoInfoMsg					= "No information is available, please open a file";
		public string CellLabel					= "_CELL_: ";
		public string CellLabelWithComment		= "* _CELL_: ";
		public string SaveWaitMsg				= "Saving, please wait...";
		public string SaveSucceededMsg			= "saved";
		public string SaveFailedMsg				= "save failed";
		/// <summary>
		/// This is a bare comma, unlike the space-padded ColSep and RowSep below.
		/// </summary>
		public string SaveTxtCellSep			= ",";
		public string ColSep					= " | ";
		public string RowSep					= " _ ";
		public string SearchingMsg				= "searching for _TEXT_, please wait...";
		public string FoundMsg					= "found _TEXT_";
		public string NotFoundMsg				= "_TEXT_ not found";
		/// <summary>
		/// Each list packs two choices into one comma-separated string, so splitting it on the
		/// comma gives worksheet and workbook.
		/// </summary>
		public string SearchWithinList			= "worksheet,workbook";
		public string SearchByList				= "rows,columns";
		/// <summary>
		/// With _NAME_ set to Sales and _NUM_ set to 2, this reads "Sales (2)".
		/// </summary>
		public string SheetNameStr				= "_NAME_ (_NUM_)";
		public string PWRequiredMsg				= "A password is required";
		public string CellHasComment			= "_LABEL_. Cell has comment";
		public string NoCommentMsg				= "No comment";	
	}
}
