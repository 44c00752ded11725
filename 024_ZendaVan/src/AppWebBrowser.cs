/*
 * Loader.load creates a WebBrowser only when localization editing is enabled or a WebBrowser.xml
 * localization file exists.
 */
using System.Windows.Forms;

namespace ZendaVan
{
    public class AppWebBrowser
    {
        public AppWebBrowser()
        {
        }
	}

	public class Loader
		{
		public void load()
			{
			if( Pronto.Config.EditLocalize || System.IO.File.Exists( Pronto.Strings.Pathes.Localize( -1 ) + "\\WebBrowser.xml" ) )
				new WebBrowser();
			}
		}
}
