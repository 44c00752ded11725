/*
 * Holds one feed entry together with its channel, and orders entries newest first when sorted.
 */
using System;

namespace ZendaVan
{
	public class WebFeedItem : IComparable
	{
		//------------------------------Variables------------------------------//
		public WebFeedChannel _Channel;
		private string _Title;
		private string _Link;
		private string _Desc;
		private string _Enc;
		private string _Guid;
		private DateTime _PubDate;
		//------------------------------Properties------------------------------//
		public WebFeedChannel Channel
		{
			get {return (_Channel);}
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
		public string Enc
		{
			get {return (_Enc);}
		}
		public string Guid
		{
			get {return (_Guid);}
		}
		public DateTime PubDate
		{
			get {return (_PubDate);}
		}
		//------------------------Constructors And Destructors------------------------//
		public WebFeedItem(WebFeedChannel channel, string title, string link, string desc, string enc, string guid, DateTime pubDate)
		{
			_Channel = channel;
			_Title = title;
			_Link = link;
			_Desc = desc;
			_Enc = enc;
			_Guid = guid;
			_PubDate = pubDate;
		}
		/// <summary>
		/// Compares the other item's date to this one's, which reverses the usual order: if this
		/// item is newer the result is negative, so it sorts first. Equal dates fall back to
		/// ascending title order. An argument that is not a WebFeedItem compares as equal.
		/// </summary>
		public int CompareTo(object item)
		{
			int result = 0;
			WebFeedItem wfItem = item as WebFeedItem;
			if (wfItem != null)
			{
				result = wfItem.PubDate.CompareTo(this.PubDate);
				if (result == 0)
				{
					result = this.Title.CompareTo(wfItem.Title);
				}
			}
			return (result);
		}
	}
}
