/*
 * Shows stored web feed subscriptions from a WebFeedDBView in the shared WebFeedViewer list, as an
 * All entry followed by one entry per channel with unread and total counts. Opening an entry
 * re-points the one database view at that channel. Deletes and unsubscribes go to the database by
 * channel id, and subscribing is refused.
 */
using System.Windows.Forms;
using Pronto;
using Pronto.StandardDialogs;

namespace ZendaVan
{
	public class WebFeedDBViewer : WebFeedViewer
	{
        WebFeedDBView DB;
		public WebFeedDBViewer(WebFeedDBView db, WebBrowser_Strings strings, DoRefresh refreshFunc) : base(strings)
		{
            DB = db;
            RefreshRequest = refreshFunc;
            SetDeleteItemMethod(new WebFeedItemViewer.ActionFunc(DB.DeleteItem));
		}

        /// <summary>
        /// All sits at index 0, so channels[i] lands at list index i+1: if selItem matches
        /// channels[2], sel becomes 3. With no match All is selected, and a null channel array
        /// leaves the list unfilled with no index set.
        /// </summary>
        protected override void PopulateList(ListItem selItem)
        {
            int sel = 0;
            WebFeedChannel[] channels = DB.GetAllChannels();
            if (channels != null)
            {
                int unread = DB.UnreadCount(WebFeedDB.AllChannels);
                int count = DB.ItemCount(WebFeedDB.AllChannels);
                AddToList(Strings.WebFeedAll, unread, count, WebFeedDB.AllChannels);

                for (int i = 0; i < channels.Length; i++)
                {
                    WebFeedChannel channel = channels[i];
                    unread = DB.UnreadCount(channel.Id);
                    count = DB.ItemCount(channel.Id);
                    AddToList(channel.Title, unread, count, channel.Id);
                    if (selItem != null && selItem.Id == channel.Id)
                        sel = i+1;
                }
                SetListIndex(sel);
            }
        }

        /// <summary>
        /// Every id returns the same DB object after SetChannelView, so an earlier returned view
        /// follows whichever channel was set last.
        /// </summary>
        protected override WebFeedView GetView(int id)
        {
            DB.SetChannelView(id);
            return DB;
        }

        protected override bool Unsubscribe(ListItem selItem)
        {
            return DB.Unsubscribe(selItem.Id);
        }

        protected override bool Subscribe(ListItem selItem)
        {
            return false;
        }

        protected override bool HasSubsciptions()
        {
            return true;
        }

        protected override bool CanSubscribe()
        {
            return false;
        }

        protected override void DoReset()
        {
            //nothing to do
        }

        protected override bool DeleteItems(ListItem selItem)
        {
            return DB.DeleteItems(selItem.Id);
        }
    }
}
