/*
 * Lists feeds handed in through SetFeeds, by title and without counts, using each array index as
 * the list id. Opening a feed loads it on first use. Subscribe stores the selected feed in the
 * WebFeedDB and notifies the WebFeedCatcher.
 */
using System.Windows.Forms;
using Pronto;
using Pronto.StandardDialogs;

namespace ZendaVan
{
	public class WebFeedLiveViewer : WebFeedViewer
	{
        private WebFeed[] Feeds;
        private WebFeedDB DB;
        private WebFeedCatcher Catcher;

        public WebFeedLiveViewer(WebFeedDB db, WebFeedCatcher catcher, WebBrowser_Strings strings) : base(strings)
		{
            DB = db;
            Catcher = catcher;
            // Passing null leaves this viewer without a per-item delete action.
            SetDeleteItemMethod(null);
        }

        public void SetFeeds(WebFeed[] feeds)
        {
            Feeds = feeds;
            ItemViewer.Hide();
        }

        /// <summary>
        /// There is no All entry here, so sel equals the matching index directly, and -1 is passed
        /// in place of the unread and total counts.
        /// </summary>
        protected override void PopulateList(ListItem selItem)
        {
            int sel = 0;
            if (Feeds != null)
            {
                for (int i = 0; i < Feeds.Length; i++)
                {
                    WebFeed feed = Feeds[i];
                    AddToList(feed.Title, -1, -1, i);
                    if (selItem != null && selItem.Id == i)
                        sel = i;
                }
                SetListIndex(sel);
            }
        }

        protected override WebFeedView GetView(int id)
        {
            if (id < 0 || id >= Feeds.Length)
                return null;
            WebFeed feed = Feeds[id];
            // Load runs only while IsLoaded is false, but SortItems runs on every call.
            if (!feed.IsLoaded)
                feed.Load();
            feed.SortItems();
            return feed;
        }

        protected override bool Unsubscribe(ListItem selItem)
        {
            return false;
        }

        protected override bool Subscribe(ListItem selItem)
        {
            bool subbed = false;
            // A null DB or selection, or an id outside Feeds, leaves subbed false, and the Catcher
            // is told only when DB.Add returns true.
            if (DB != null && selItem != null && selItem.Id >= 0 && selItem.Id < Feeds.Length)
            {
                subbed = DB.Add(Feeds[selItem.Id], true);
            }
            if (subbed)
                Catcher.SubscriptionAdded();
            return subbed;
        }

        protected override bool HasSubsciptions()
        {
            return false;
        }

        protected override bool CanSubscribe()
        {
            return true;
        }

        protected override void DoReset()
        {
            // With Feeds cleared, PopulateList adds nothing until SetFeeds supplies a new array.
            Feeds = null;
        }

        protected override bool DeleteItems(ListItem selItem)
        {
            return false;
        }
    }
}
