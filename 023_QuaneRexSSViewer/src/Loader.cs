/*
 * Creates an SSViewer only when localize editing is on or SSViewer.xml exists.
 */
using Pronto;

namespace QuaneRexSSViewer
{
	public class Loader
	{
		public void load()
        {
			if (Config.EditLocalize || System.IO.File.Exists(Strings.Pathes.Localize(-1) + @"\SSViewer.xml"))
				new SSViewer();
		}
	}
}
