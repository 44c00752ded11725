/*
 * Holds one feed channel's metadata behind read-only properties. One of two constructors sets the
 * metadata, and afterwards only SetLiveDate changes anything. The first constructor makes a
 * channel not yet stored, with the invalid id and no live date; the second rebuilds a channel from
 * stored values. MilliSecsTilExpired tells how long until the channel's time-to-live runs out.
 */
using System;

namespace ZendaVan
{
	public class WebFeedChannel
	{
		//------------------------------Variables------------------------------//
		private int _Id;
		private string _FeedUrl;
		private string _Title;
		private string _Link;
		private string _Desc;
		private int _Ttl;
		private DateTime _PubDate;
		private int _SkipHrs;
		private int _SkipDays;
		private DateTime _LastDL;
		private DateTime _LiveDate;

		//------------------------------Properties------------------------------//
		public int Id
		{
			get {return (_Id);}
		}
		public string FeedUrl
		{
			get {return (_FeedUrl);}
		}
		public string Title
		{
			get {return (_Title);}
		}
		public string Link
		{
			get {return (_Link);}
		}
		public string Desc
		{
			get {return (_Desc);}
		}
		public int Ttl
		{
			get {return (_Ttl);}
		}
		public DateTime PubDate
		{
			get {return (_PubDate);}
		}
		public int SkipHrs
		{
			get {return (_SkipHrs);}
		}
		public int SkipDays
		{
			get {return (_SkipDays);}
		}
		public DateTime LastDL
		{
			get {return (_LastDL);}
		}
		public DateTime LiveDate
		{
			get {return (_LiveDate);}
		}

		//------------------------Constructors and Destructors------------------------//
		/// <summary>
		/// new channel - constructor
		/// </summary>
		public WebFeedChannel(string url, string title, string link, string desc, int ttl, DateTime pubDate, int sh, int sd, DateTime lastDL)
		{
			_Id = WebFeedDB.InvalidChannelId;
			// MaxValue as the starting live date means any earlier date passed to SetLiveDate
			// replaces it.
			_LiveDate = DateTime.MaxValue;
			Set (url, title, link, desc, ttl, pubDate, sh, sd, lastDL);
		}
		/// <summary>
		/// load from db - constructor
		/// </summary>
		public WebFeedChannel(int id, string url, string title, string link, string desc, int ttl, DateTime pubDate, int sh, int sd, DateTime lastDL, DateTime liveDate)
		{
			_Id = id;
			_LiveDate = liveDate;
			Set (url, title, link, desc, ttl, pubDate, sh, sd, lastDL);
		}
		private void Set (string url, string title, string link, string desc, int ttl, DateTime pubDate, int sh, int sd, DateTime lastDL)
		{
			_FeedUrl = url;
			_Title = title;
			_Link = link;
			_Desc = desc;
			_Ttl = ttl;
			_PubDate = pubDate;
			_SkipHrs = sh;
			_SkipDays = sd;
			_LastDL = lastDL;
		}
		public void SetLiveDate (DateTime liveDate)
		{
			// Only moves the date earlier, so the live date is the earliest one ever given.
			if (liveDate < _LiveDate)
			{
				_LiveDate = liveDate;
			}
		}
		public static int DefaultTtl
		{
			get {return (60);} // one hour
		}
		/// <summary>
		/// Adds Ttl minutes to LastDL and subtracts the current UTC time, so LastDL is treated as
		/// UTC: LastDL 10:00, Ttl 60 and now 10:45 give 900000, and a negative result means the
		/// channel has already expired.
		/// </summary>
		public double MilliSecsTilExpired ()
		{
			DateTime dt = _LastDL.AddMinutes (_Ttl);
			DateTime utcNow = DateTime.Now.ToUniversalTime();
			TimeSpan ts = dt - utcNow;
			return (ts.TotalMilliseconds);
		}
	} // public class webFeedChannel
} // namespace ZendaVan
