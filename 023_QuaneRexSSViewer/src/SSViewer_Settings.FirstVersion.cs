using System.Xml;
using System.Windows.Forms;
using Pronto;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// SSViewer Application Settings
	/// </summary> 
	public class SSViewer_Settings
	{
		#region Private / Internal fields and accessors

    /// <summary>
    /// Invoked only after Save has written the settings successfully.
    /// </summary>
    public delegate void NotifyOwner();        // a delegate for registering the client that will receive settings

		NotifyOwner SettingsOwner;

		bool _cellCommentNotification;

		#endregion

		#region Public Accessors
		/// <summary>
		/// Cell Comment Notification
		/// True to notify on arrival at a cell with a comment.</summary>
		public bool CellCommentNotification
		{
			get	{ return _cellCommentNotification; }
			set	{ _cellCommentNotification = value; }
		}
		#endregion

		#region Construction/Destruction
		/// <summary>
		/// Constructor for SSViewer Application Settings
		/// </summary>
		/// <param name="owner"> A reference to the object to notify when the settings are saved </param>
		public SSViewer_Settings(NotifyOwner owner)
		{
			SettingsOwner = owner;
			SetDefaults();
		}
		#endregion

		#region Public methods
		/// <summary>
		/// SetDefaults - sets all settings back to the default (factory) values 
		/// </summary>
		public void SetDefaults()
		{
			// Comment notification is on by default.
			_cellCommentNotification = true;
		}
		/// <summary>
		/// Save settings for next time
		/// </summary>
		/// <returns>true if successful</returns>
		public bool Save()
		{
			// Stores the flag as "1" or "0" in SSViewer.xml. The owner is notified only when the
			// write succeeds.
			XmlDocument doc = new XmlDocument();
			XmlNode root, node;
			root = doc.CreateElement("Settings");
			doc.AppendChild(root);

			node = doc.CreateElement("CellCommentNotification");
			node.InnerText = _cellCommentNotification ? "1" : "0";
			root.AppendChild(node);

			if (FormReader.SaveUserData(doc, "SSViewer.xml", ""))
			{
				if (null != SettingsOwner)
				{
          SettingsOwner();
				}
				return true;
			}

			return false;
		}
		#endregion
	}
}
