/*
 * Loads one channel's undeleted items, or every channel's when given AllChannels, into three lists
 * that share one index, and keeps a cursor into them. Each navigation method finds an undeleted
 * index with Find and passes it to Show, which moves the cursor and sets that item's IsRead in the
 * database. SetChannelView must run first; until then the lists are empty and every item call
 * returns null. DeleteItem only flags entries in the loaded lists, so a deleted item is skipped
 * without reloading.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace ZendaVan
{
    /// <summary>
    /// The feed database seen as a WebFeedView: SetChannelView picks a channel (or AllChannels) and
    /// the view steps through its items, newest first, marking each item read as it is shown.
    /// Deleted items are skipped.
    /// </summary>
    public class WebFeedDBView : WebFeedDB, WebFeedView
    {
        private List<WebFeedItem> Items = new List<WebFeedItem>();
        private List<int> ItemIds = new List<int>();
        /// <summary>
        /// Shares its index with Items and ItemIds; true hides an item deleted after loading
        /// without shifting indices, so Cur stays valid.
        /// </summary>
        private List<bool> Deleted = new List<bool>();
        /// <summary>
        /// Index of the item last shown; reset to 0 on each load, even when no items load.
        /// </summary>
        private int Cur;

        public void SetChannelView(int channelId)
        {
            Items.Clear();
            ItemIds.Clear();
            Deleted.Clear();
            Cur = 0;
            if (!IsOpen())
                return;
            try
            {
                // Channels are keyed by Id so each item row can find its channel; an item whose
                // channel row is missing gets a null channel from TryGetValue.
                Dictionary<int, WebFeedChannel> channels = new Dictionary<int, WebFeedChannel>();
                foreach (DataRow r in Select("SELECT * FROM Channels WHERE (@p0 = " + AllChannels + " OR Id = @p0)", channelId).Rows)
                {
                    WebFeedChannel ch = ChannelOf(r);
                    channels[ch.Id] = ch;
                }
                foreach (DataRow r in Select("SELECT * FROM Items WHERE IsDeleted = 0 AND (@p0 = " + AllChannels +
                                             " OR ChannelId = @p0) ORDER BY PubDate DESC, Title", channelId).Rows)
                {
                    WebFeedChannel ch;
                    channels.TryGetValue(Convert.ToInt32(r["ChannelId"]), out ch);
                    Items.Add(new WebFeedItem(ch, Text(r["Title"]), Text(r["Link"]), Text(r["Description"]),
                                              Text(r["Enclosure"]), Text(r["Guid"]), Date(r["PubDate"])));
                    ItemIds.Add(Convert.ToInt32(r["Id"]));
                    Deleted.Add(false);
                }
            }
            catch (Exception) { }
        }

        /// <summary>The item at index i, marked read; null when there is none.</summary>
        private WebFeedItem Show(int i)
        {
            // Also rejects the -1 that Find gives when nothing is left, so stepping past either
            // end returns null and leaves Cur where it was.
            if (i < 0 || i >= Items.Count || Deleted[i])
                return null;
            Cur = i;
            try
            {
                // A failed update is swallowed and the item is still returned, unmarked.
                Exec("UPDATE Items SET IsRead = 1 WHERE Id = @p0", ItemIds[i]);
            }
            catch (Exception) { }
            return Items[i];
        }

        private int Find(int from, int step)
        {
            // Walks from the given index in the direction of step (1 or -1) to the first undeleted
            // entry; e.g. with Deleted = [false, true, false] and Cur = 0, Find(1, 1) skips index
            // 1 and returns 2.
            for (int i = from; i >= 0 && i < Items.Count; i += step)
                if (!Deleted[i])
                    return i;
            return -1;
        }

        public WebFeedItem FirstItem()
        {
            return Show(Find(0, 1));
        }

        public WebFeedItem GetItem()
        {
            // Marks the current item read again; gives null if it was deleted since it was shown.
            return Show(Cur);
        }

        public WebFeedItem NextItem()
        {
            return Show(Find(Cur + 1, 1));
        }

        public WebFeedItem PrevItem()
        {
            return Show(Find(Cur - 1, -1));
        }

        public bool HasNext()
        {
            return Find(Cur + 1, 1) >= 0;
        }

        public bool HasPrev()
        {
            return Find(Cur - 1, -1) >= 0;
        }

        public bool IsReadOnly()
        {
            return false;
        }

        public override bool DeleteItem(string guid)
        {
            // Every loaded item with that Guid is flagged, so duplicates are all hidden; the flags
            // are set whatever the base call returns.
            for (int i = 0; i < Items.Count; i++)
                if (Items[i].Guid == guid)
                    Deleted[i] = true;
            return base.DeleteItem(guid);
        }
    }
}
