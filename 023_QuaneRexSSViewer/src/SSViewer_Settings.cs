/*
 * Holds the one stored option, CellCommentNotification; Save writes this object to SSViewer.xml
 * through FormReader and then calls the owner's callback.
 */
using Pronto;

namespace QuaneRexSSViewer 
{
	public class SSViewer_Settings
	{
		public delegate void NotifyOwner();
		private NotifyOwner NotifyFunc;

		// Declare settings
		public bool CellCommentNotification = false;

		public SSViewer_Settings(NotifyOwner notifyFunc)
		{
			NotifyFunc = notifyFunc;
		}

		public void Save()
		{
			// Write settings
			FormReader.WriteUserData(this, "SSViewer.xml", "");

			// Notify owner 
			NotifyFunc();
		}
	}
}
