/*
 * Holds the web browser's user options as public fields with defaults. Save writes the whole
 * object to WebBrowser.xml through FormReader, then invokes the owner's callback.
 */
using Pronto;
using static Pronto.Strings;
using Pronto.StandardDialogs;

namespace ZendaVan
{
	public class WebBrowser_Settings
	{
        public delegate void NotifyOwner();

        public string HomePage = "www.vendor.example";
        public int DisplayFormatting;
        public bool ShowLinksOnNewLine;
        public int TextBlockMinimum = 25;
        public bool LoadImages;
        public bool IgnoreCertErrors;
        public int PlayAudio = 2; //0 - yes, 1 - no, 2 - ask me
        private NotifyOwner NotifyFunc;

        public WebBrowser_Settings(NotifyOwner notifyFunc)
        {
            NotifyFunc = notifyFunc;
        }

        /// <summary>
        /// The callback runs only after WriteUserData returns, so it must be non-null, and a write
        /// that throws skips it.
        /// </summary>
        public void Save()
        {
            FormReader.WriteUserData(this, "WebBrowser.xml", "");
            NotifyFunc();
        }

        public string DefaultDownloadPath
        {
            get { return System.IO.Path.Combine(Pathes.Flashdisk, "Downloads"); }
        }
    }
}
