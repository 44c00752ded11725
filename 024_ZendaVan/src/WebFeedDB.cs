/*
 * Stores subscribed feeds and their items through the Database base class, whose Select and Exec
 * take positional parameters @p0, @p1 and so on. Add is the write path: it matches a channel by
 * FeedUrl and skips items whose Guid the channel already has. The counting, deleting and
 * unsubscribing methods take a channel id, where AllChannels (0) means every channel through
 * ChannelFilter. Public methods first check IsOpen and turn any exception into false, null or 0,
 * or into nothing for DoMaintenance.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace ZendaVan
{
    /// <summary>
    /// Subscribed web feeds and their items, kept in webfeeds.sdf under the user folder. A channel is
    /// known by its feed address and an item by its guid within the channel; refreshing a feed adds
    /// only the items not stored yet, so deleted items stay marked instead of coming back.
    /// </summary>
    public class WebFeedDB : Database
    {
        /// <summary>
        /// -1 can never match a row, because identity ids start at 1.
        /// </summary>
        public static int InvalidChannelId = -1;
        /// <summary>
        /// 0 is no real id for the same reason, which lets it stand for every channel in
        /// ChannelFilter.
        /// </summary>
        public static int AllChannels = 0;

        // Deleted items are kept this many days (so a refresh does not bring them back), then purged.
        const int KeepDeletedDays = 30;

        public WebFeedDB()
            : base(Pronto.Strings.Pathes.User + @"\webfeeds.sdf")
        { }

        /// <summary>
        /// Items.ChannelId holds a Channels.Id, but nothing in the schema ties them, so Unsubscribe
        /// deletes from both tables itself.
        /// </summary>
        protected override string GetCreateTableSQL()
        {
            return "CREATE TABLE Channels (Id int IDENTITY(1,1), FeedUrl nvarchar(510), Title nvarchar(510), Link nvarchar(510), " +
                   "Description ntext, Ttl int, PubDate datetime, SkipHours int, SkipDays int, LastDL datetime, LiveDate datetime);" +
                   "CREATE TABLE Items (Id int IDENTITY(1,1), ChannelId int, Guid nvarchar(510), Title nvarchar(510), Link nvarchar(510), " +
                   "Description ntext, Enclosure nvarchar(510), PubDate datetime, IsRead bit, IsDeleted bit, Added datetime)";
        }

        protected override string GetCreateIndexSQL()
        {
            // Backs the per-channel lookups in Add, Count and the deletions.
            return "CREATE INDEX ItemChannelIndex ON Items (ChannelId)";
        }

        /// <summary>The condition picking the rows of the channel given as @p0, or every row for AllChannels.</summary>
        static string ChannelFilter(string column)
        {
            // For channel 5 this gives "(@p0 = 0 OR ChannelId = @p0)", which keeps only rows of
            // channel 5. With 0, the first test is true for every row.
            return "(@p0 = " + AllChannels + " OR " + column + " = @p0)";
        }

        int FindChannel(string feedUrl)
        {
            DataTable t = Select("SELECT Id FROM Channels WHERE FeedUrl = @p0", feedUrl);
            // If a FeedUrl were stored twice, only the first returned row's id is used.
            return t.Rows.Count > 0 ? Convert.ToInt32(t.Rows[0][0]) : InvalidChannelId;
        }

        /// <summary>
        /// Stores the feed's channel and its new items. Subscribing adds the channel when it is not
        /// stored yet and succeeds; a refresh (subscribe false) only updates a stored channel and
        /// reports whether any item was new.
        /// </summary>
        public bool Add(WebFeed feed, bool subscribe)
        {
            // Load runs before anything is written, so a feed that fails to load leaves the
            // database unchanged.
            if (!IsOpen() || feed == null || !feed.Load() || feed.Channel == null)
                return false;
            try
            {
                WebFeedChannel ch = feed.Channel;
                int id = FindChannel(ch.FeedUrl);
                if (id == InvalidChannelId)
                {
                    // A refresh of a feed that is not stored, for example after Unsubscribe,
                    // writes nothing and fails.
                    if (!subscribe)
                        return false;
                    Exec("INSERT INTO Channels (FeedUrl, Title, Link, Description, Ttl, PubDate, SkipHours, SkipDays, LastDL, LiveDate) " +
                         "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                         ch.FeedUrl, ch.Title, ch.Link, ch.Desc, ch.Ttl, ch.PubDate, ch.SkipHrs, ch.SkipDays, ch.LastDL, ch.LiveDate);
                    // The identity value is read back by FeedUrl, so the items below get the new
                    // channel's id.
                    id = FindChannel(ch.FeedUrl);
                }
                else
                {
                    // FeedUrl is left as stored, since it is the key FindChannel matches on.
                    Exec("UPDATE Channels SET Title = @p1, Link = @p2, Description = @p3, Ttl = @p4, PubDate = @p5, SkipHours = @p6, " +
                         "SkipDays = @p7, LastDL = @p8, LiveDate = @p9 WHERE Id = @p0",
                         id, ch.Title, ch.Link, ch.Desc, ch.Ttl, ch.PubDate, ch.SkipHrs, ch.SkipDays, ch.LastDL, ch.LiveDate);
                }

                int added = 0;
                for (WebFeedItem item = feed.FirstItem(); item != null; item = feed.NextItem())
                {
                    // The check includes deleted rows, which keeps a deleted item out after a
                    // refresh. It is per channel, so one guid can be stored under two channels.
                    if (Select("SELECT Id FROM Items WHERE ChannelId = @p0 AND Guid = @p1", id, item.Guid).Rows.Count > 0)
                        continue;
                    // Added is stamped in UTC, matching the UTC cutoff in DoMaintenance.
                    Exec("INSERT INTO Items (ChannelId, Guid, Title, Link, Description, Enclosure, PubDate, IsRead, IsDeleted, Added) " +
                         "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 0, 0, @p7)",
                         id, item.Guid, item.Title, item.Link, item.Desc, item.Enc, item.PubDate, DateTime.Now.ToUniversalTime());
                    added++;
                }
                // A refresh whose 10 items are all stored already returns false. A subscribe
                // returns true even for a feed with no items.
                return subscribe || added > 0;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public WebFeedChannel[] GetAllChannels()
        {
            if (!IsOpen())
                return null;
            try
            {
                List<WebFeedChannel> list = new List<WebFeedChannel>();
                // No channels gives an empty array. Null comes only from a closed database or an
                // error.
                foreach (DataRow r in Select("SELECT * FROM Channels ORDER BY Title").Rows)
                    list.Add(ChannelOf(r));
                return list.ToArray();
            }
            catch (Exception)
            {
                return null;
            }
        }

        protected static WebFeedChannel ChannelOf(DataRow r)
        {
            // Ttl, SkipHours and SkipDays must be non-null in the row, as Convert.ToInt32 throws
            // on DBNull. Text and date columns go through the helpers below instead.
            return new WebFeedChannel(Convert.ToInt32(r["Id"]), Text(r["FeedUrl"]), Text(r["Title"]), Text(r["Link"]),
                Text(r["Description"]), Convert.ToInt32(r["Ttl"]), Date(r["PubDate"]), Convert.ToInt32(r["SkipHours"]),
                Convert.ToInt32(r["SkipDays"]), Date(r["LastDL"]), Date(r["LiveDate"]));
        }

        protected static string Text(object v)
        {
            return v == DBNull.Value ? null : v.ToString();
        }

        protected static DateTime Date(object v)
        {
            // A missing date comes back as DateTime.MinValue, which callers cannot tell from a
            // stored MinValue.
            return v == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(v);
        }

        int Count(int channelId, string condition)
        {
            if (!IsOpen())
                return 0;
            try
            {
                // Deleted items are never counted. For example, UnreadCount(0) counts unread,
                // undeleted items across all channels.
                DataTable t = Select("SELECT COUNT(*) FROM Items WHERE IsDeleted = 0 AND " + condition + " AND " + ChannelFilter("ChannelId"), channelId);
                return Convert.ToInt32(t.Rows[0][0]);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        public int UnreadCount(int channelId)
        {
            return Count(channelId, "IsRead = 0");
        }

        public int ItemCount(int channelId)
        {
            return Count(channelId, "1 = 1");
        }

        /// <summary>Purges items deleted long ago.</summary>
        public void DoMaintenance()
        {
            if (!IsOpen())
                return;
            try
            {
                // Judged by Added, not by when the item was deleted, so an item added 40 days ago
                // and deleted today goes at the next run. Once purged, its guid is unknown again,
                // and a later refresh adds it back if the feed still lists it.
                Exec("DELETE FROM Items WHERE IsDeleted = 1 AND Added < @p0", DateTime.Now.ToUniversalTime().AddDays(-KeepDeletedDays));
            }
            catch (Exception) { }
        }

        public virtual bool DeleteItem(string guid)
        {
            if (!IsOpen())
                return false;
            try
            {
                // Matches by guid alone, so the same guid under several channels is marked deleted
                // in all of them. Returns false when no row matched.
                return Exec("UPDATE Items SET IsDeleted = 1 WHERE Guid = @p0", guid) > 0;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public bool DeleteItems(int channelId)
        {
            if (!IsOpen())
                return false;
            try
            {
                // With AllChannels every item is marked. Returns true even when no row changed.
                Exec("UPDATE Items SET IsDeleted = 1 WHERE " + ChannelFilter("ChannelId"), channelId);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public bool Unsubscribe(int channelId)
        {
            if (!IsOpen())
                return false;
            try
            {
                // Items are removed first, then the channel. With AllChannels both tables are
                // emptied. Unlike DeleteItems this removes rows outright, so subscribing again
                // brings every item back as new.
                Exec("DELETE FROM Items WHERE " + ChannelFilter("ChannelId"), channelId);
                Exec("DELETE FROM Channels WHERE " + ChannelFilter("Id"), channelId);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
