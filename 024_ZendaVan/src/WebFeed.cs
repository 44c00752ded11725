/*
 * Downloads an RSS or Atom feed over HTTP, parses it into one channel plus a list of items, and
 * lets callers step through those items with a shared cursor. Load normalises the URL and fetches
 * the body through the nested downloader, which decodes it with the charset from the response
 * header. It then hands the first top-level element named rss or feed to ParseRss or ParseAtom.
 * The parsers create the channel when the first item or entry appears, so channel fields placed
 * after it are lost. They add each item to the list and pass its date to the channel through
 * SetLiveDate. FirstItem, GetItem, NextItem, PrevItem, HasNext and HasPrev all read or move the
 * single index _ViewItem.
 */
using System;
using System.Windows.Forms;
using System.Data;

using System.IO;


namespace ZendaVan
{
    public class WebFeed : WebFeedView
    {
        /// <summary>
        /// Stays null until a parse creates it; the parsers only create it when it is still null,
        /// so one instance never replaces its channel.
        /// </summary>
        private WebFeedChannel _Channel;
        private System.Collections.ArrayList _Items;
        /// <summary>
        /// Cursor into _Items, starting at 0; NextItem can push it to _Items.Count, one past the
        /// last item, where GetItem returns null.
        /// </summary>
        private int _ViewItem;
        private string _Title;
        private string _Url;

        /// <summary>
        /// Set only from a parse result; once true, both Load overloads return true at once without
        /// downloading again.
        /// </summary>
        private bool _IsLoaded;
        /// <summary>
        /// Date given to a channel or item whose date element is missing or fails to parse; set in
        /// the static constructor.
        /// </summary>
        private static System.DateTime DefaultDateTime;

        public WebFeed()
        {
            _Items = new System.Collections.ArrayList();
        }

        public WebFeed(string title, string url)
        {
            _Title = title;
            // StandardiseUrl calls Trim on the argument, so a null url throws a
            // NullReferenceException here.
            _Url = StandardiseUrl(url);
            _Items = new System.Collections.ArrayList();
        }

        ~WebFeed()
        {
            _Items.Clear();
        }

        public WebFeedChannel Channel
        {
            get { return _Channel; }
        }

        public string Title
        {
            get
            {
                // Falls back to the constructor's title only until a channel exists; after that
                // the channel's title wins, even when the feed had no title element.
                string t = _Title;
                if (_Channel != null)
                {
                    t = _Channel.Title;
                }
                return t;
            }
        }

        public bool IsLoaded
        {
            get { return _IsLoaded; }
        }

        public bool IsReadOnly()
        {
            return true;
        }

        public WebFeedItem FirstItem()
        {
            // On an empty list the cursor is left unchanged rather than reset.
            if (_Items.Count <= 0)
            {
                return null;
            }
            _ViewItem = 0;
            return (WebFeedItem)_Items[_ViewItem];
        }

        public WebFeedItem GetItem()
        {
            if (_ViewItem >= _Items.Count)
            {
                return null;
            }
            return (WebFeedItem)_Items[_ViewItem];
        }

        public WebFeedItem NextItem()
        {
            // From the last item (index Count-1) the cursor moves to Count and null is returned.
            // Example with 3 items: 2 becomes 3, GetItem gives null, and a following PrevItem
            // returns item 2 again.
            if (_ViewItem >= _Items.Count)
            {
                return null;
            }
            _ViewItem++;
            return GetItem();
        }

        public WebFeedItem PrevItem()
        {
            // At the first item this returns null without moving the cursor.
            if (_ViewItem == 0)
            {
                return null;
            }
            _ViewItem--;
            return GetItem();
        }

        public bool HasNext()
        {
            // With an empty list Count-1 is -1, so this is false; it is true only when a real item
            // follows the cursor.
            return (_ViewItem < _Items.Count - 1);
        }

        public bool HasPrev()
        {
            return (_ViewItem > 0);
        }

        public void SortItems()
        {
            // ArrayList.Sort uses the default comparer, so each WebFeedItem must implement
            // IComparable or this throws. The cursor is not adjusted, so after sorting it may
            // point at a different item.
            _Items.Sort();
        }

        // ****************************************
        // Static

        private static System.Collections.Generic.List<string> _httpHdr;

        /// <summary>
        /// Fetches one URL and keeps its decoded body; Load creates a new instance for each
        /// download.
        /// </summary>
        private class WebFeedDownloader
        {
            /// <summary>
            /// Shared by all instances once read; if the registry read gives null, the lookup is
            /// tried again on the next call.
            /// </summary>
            private static string UserAgent;

            private string FeedXml;

            public string Xml
            {
                get { return FeedXml; }
            }

            public bool Get(string url)
            {
                bool success = true;
                // Cleared first so that a failed call never leaves a previous body behind.
                FeedXml = null;

                System.Net.HttpWebResponse response = null;
                System.IO.StreamReader stream = null;
                try
                {
                    System.Net.HttpWebRequest request;
                    request = (System.Net.HttpWebRequest) System.Net.WebRequest.Create(url);
                    // Sends the current Windows user's default credentials with the request.
                    request.Credentials = System.Net.CredentialCache.DefaultCredentials;
                    request.UserAgent = GetUserAgent();

                    response = (System.Net.HttpWebResponse) request.GetResponse();
                    System.IO.Stream receiveStream = response.GetResponseStream();

                    System.Text.RegularExpressions.Regex re;
                    System.Text.RegularExpressions.Match ma;
                    System.Text.Encoding encoding = System.Text.Encoding.UTF8;
                    // Takes the charset from the Content-Type header; when it is missing UTF-8 is
                    // used, and when it names an unknown encoding the system default is used instead.
                    re = new System.Text.RegularExpressions.Regex(".*charset=([^ ;]+)");
                    ma = re.Match(response.ContentType);
                    // Example: a Content-Type of "text/xml; charset=ISO-8859-1" gives group 1
                    // "ISO-8859-1". A null ContentType makes Match throw, which the outer catch
                    // turns into failure.
                    if (ma.Success && ma.Groups.Count > 1)
                    {
                        try
                        {
                            encoding = System.Text.Encoding.GetEncoding(ma.Groups[1].Value);
                        }
                        catch (System.Exception)
                        {
                            encoding = System.Text.Encoding.Default;
                        }
                    }

                    stream = new System.IO.StreamReader(receiveStream, encoding);
                    FeedXml = stream.ReadToEnd();
                }
                catch (System.Exception)
                {
                    // Network errors, HTTP error statuses (GetResponse throws WebException for
                    // them) and read failures all end here as false.
                    success = false;
                }
                finally
                {
                    // Closing the reader also closes the response stream; the response is closed
                    // on its own as well, in case the reader was never created.
                    if (stream  != null) stream.Close();
                    if (response != null) response.Close();
                }

                // An empty body counts as failure even when the request itself succeeded.
                return success && !String.IsNullOrEmpty(FeedXml);
            }

            private static string GetUserAgent()
            {
                if (UserAgent == null)
                {
                    // http://msdn.microsoft.com/en-us/library/ms537503(v=vs.85).aspx
                    try
                    {
                        const string key = @"HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Internet Settings";
                        // Read once per process from the Internet Settings key; any error in the
                        // read is swallowed and the value stays null.
                        UserAgent = (string) Microsoft.Win32.Registry.GetValue(key, "User Agent", null);
                    }
                    catch (Exception) { }
                }

                return UserAgent;
            }
        }

        static WebFeed()
        {
            DefaultDateTime = new DateTime(2000, 1, 1);

            _httpHdr = new System.Collections.Generic.List<string>();
            _httpHdr.Add("http://");
            _httpHdr.Add("https://");
        }

        public bool Load()
        {
            if (_IsLoaded)
            {
                return true;
            }

            // The parameterless overload needs a URL given earlier, through the constructor or a
            // previous Load(url).
            if (String.IsNullOrEmpty(_Url))
            {
                return false;
            }

            return Load(_Url);
        }

        public bool Load(string url)
        {
            if (_IsLoaded)
            {
                return true;
            }

            // The stored URL is replaced even if the download or parse that follows fails.
            _Url = StandardiseUrl(url);

            WebFeedDownloader feedDownloader = new WebFeedDownloader();
            if (feedDownloader.Get(_Url))
            {
                System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
                // With no resolver, LoadXml does not fetch external DTDs or entities named in the
                // feed.
                xmlDoc.XmlResolver = null;
                try
                {
                    xmlDoc.LoadXml(feedDownloader.Xml);
                    // Only top-level nodes are checked; the XML declaration and comments match no
                    // case and are passed over. The first rss or feed element decides the result.
                    for (System.Xml.XmlNode node = xmlDoc.FirstChild; node != null; node = node.NextSibling)
                    {
                        switch (node.Name)
                        {
                            case "rss":
                                _IsLoaded = ParseRss(_Url, node.FirstChild);
                                return _IsLoaded;

                            case "feed":
                                _IsLoaded = ParseAtom(_Url, node.FirstChild);
                                return _IsLoaded;

                        }
                    }
                }
                catch (System.Exception) { }
            }
            // Reached on a failed download, malformed XML (its exception is swallowed above), or a
            // document with no rss or feed root.
            return false;
        }

        private string StandardiseUrl(string url)
        {
            char[] trimChars = { '/' };

            url = url.Trim();
            url = url.TrimEnd(trimChars);

            foreach (string hdr in _httpHdr)
            {
                if (url.StartsWith(hdr))
                {
                    return url;
                }
            }
            
            return _httpHdr[0] + url;
        }

        public static string GetFullUrl(string baseUrl, string href)
        {
            string fullUrl;

            foreach (string hdr in _httpHdr)
            {
                if (href.StartsWith(hdr))
                {
                    return href;
                }
            }

            System.Text.RegularExpressions.Regex rx = new System.Text.RegularExpressions.Regex(@"(.+:\/\/.+)\/.*");
            System.Text.RegularExpressions.Match ma = rx.Match(baseUrl);
            if (ma.Success && ma.Groups.Count > 1)
            {
                fullUrl = ma.Groups[1].Value;
            }
            else
            {
                fullUrl = baseUrl;
            }

            fullUrl = fullUrl + "/" + href.TrimStart('/');
            return fullUrl;
        }

        private bool ParseRss(string url, System.Xml.XmlNode n)
        {
            for (; n != null; n = n.NextSibling)
            {
                if (n.Name == "channel")
                {
                    // Only the first channel element is parsed; without one the result is false
                    // and no channel is created.
                    return ParseRssChannel(url, n.FirstChild);
                }
            }
            return false;
        }

        private bool ParseRssChannel(string url, System.Xml.XmlNode n)
        {
            string title = null;
            string link = null;
            string desc = null;
            int ttl = WebFeedChannel.DefaultTtl;
            DateTime liveDate = DefaultDateTime;
            int numItems = 0;
            int maxItems = 0;
            // Records the parse time in UTC; numItems and maxItems above are passed to the channel
            // as 0.
            DateTime createDate = DateTime.Now.ToUniversalTime();

            for (; n != null; n = n.NextSibling)
            {
                // Each element has its own try, so a bad value skips only that element. Example: a
                // ttl of "abc" throws FormatException and ttl keeps DefaultTtl.
                try
                {
                    switch (n.Name)
                    {
                        case "title": title    = n.InnerText.Trim();             break;
                        case "link":  link     = n.InnerText.Trim();             break;
                        case "description": desc = n.InnerText.Trim();             break;
                        case "ttl":   ttl      = Convert.ToInt32(n.InnerText);   break;
                        case "pubDate":
                                      liveDate = Convert.ToDateTime(n.InnerText).ToUniversalTime();
                                      break;
                        case "item":
                            // Built from whatever channel fields came before the first item; a
                            // title or link that appears later is ignored.
                            if (_Channel == null)
                            {
                                _Channel = new WebFeedChannel(url, title, link, desc, ttl, liveDate, numItems, maxItems, createDate);
                            }

                            ParseRssItem(n.FirstChild);
                            break;
                    }
                }
                catch (System.Exception) { }
            }

            // A feed with no items still gets a channel here.
            if (_Channel == null)
            {
                _Channel = new WebFeedChannel(url, title, link, desc, ttl, liveDate, numItems, maxItems, createDate);
            }

            return true;
        }

        private void ParseRssItem(System.Xml.XmlNode n)
        {
            string title = null;
            string link = null;
            string desc = null;
            string enclosure = null;
            string guid = null;
            string itunes = null;
            DateTime liveDate = DefaultDateTime;

            for (; n != null; n = n.NextSibling)
            {
                try
                {
                    switch (n.Name)
                    {
                        case "title": title      = n.InnerText.Trim();   break;
                        case "link":  link       = n.InnerText.Trim();   break;
                        case "description": desc = n.InnerText.Trim();   break;
                        case "enclosure":
                            // XmlElement.GetAttribute returns an empty string when url is absent,
                            // so a bare enclosure element gives "".
                            enclosure = ((System.Xml.XmlElement)(n)).GetAttribute("url").Trim();
                            break;
                        // Unlike the other text fields, the guid is kept untrimmed.
                        case "guid": guid        = n.InnerText;          break;
                        case "pubDate":
                                     liveDate = Convert.ToDateTime(n.InnerText).ToUniversalTime();
                                     break;
                        // XmlNode.Name includes the prefix, so this matches only feeds that bind
                        // that namespace to exactly "itunes".
                        case "itunes:summary": itunes = n.InnerText.Trim(); break;
                    }
                }
                catch (System.Exception) { }
            }

            if (String.IsNullOrEmpty(desc))
            {
                // This is for podcasts that use the more complete itunes/summary
                desc = itunes;
            }

            if (!String.IsNullOrEmpty(desc))
            {
                // HTML is converted to text only when there is a description.
                desc = Html.GetText(desc);
            }

            if (String.IsNullOrEmpty(guid))
            {
                // Items without a guid use their link as their identity; both can end up null.
                guid = link;
            }

            _Channel.SetLiveDate(liveDate);
            // The per-element try blocks never abort the item, so one is added even if every field
            // failed and stayed null.
            _Items.Add(new WebFeedItem(_Channel, title, link, desc, enclosure, guid, liveDate));
        }

        private bool ParseAtom(string url, System.Xml.XmlNode n)
        {
            string title = null;
            string link = null;
            string desc = null;
            int ttl = WebFeedChannel.DefaultTtl;
            DateTime liveDate = DefaultDateTime;
            int numItems = 0;
            int maxItems = 0;
            DateTime createDate = DateTime.Now.ToUniversalTime();

            for (; n != null; n = n.NextSibling)
            {
                try
                {
                    switch (n.Name)
                    {
                        case "title": title = n.InnerText.Trim(); break;
                        case "subtitle": desc = n.InnerText.Trim(); break;
                        case "updated":
                            liveDate = Convert.ToDateTime(n.InnerText).ToUniversalTime();
                            break;
                        case "link":
                            // Only rel="alternate" sets the channel link; a link without rel gives
                            // "" from GetAttribute and is skipped. A later alternate link
                            // overwrites an earlier one.
                            if (GetAttribute(n, "rel") != "alternate")
                            {
                                break;
                            }
                            link = GetAttribute(n, "href");
                            break;
                        case "entry":
                            if (_Channel == null)
                            {
                                _Channel = new WebFeedChannel(url, title, link, desc, ttl, liveDate, numItems, maxItems, createDate);
                            }

                            ParseAtomItem(n.FirstChild);
                            break;
                    }
                }
                catch (System.Exception) { }
            }

            if (_Channel == null)
            {
                _Channel = new WebFeedChannel(url, title, link, desc, ttl, liveDate, numItems, maxItems, createDate);
            }

            return true;
        }

        private void ParseAtomItem(System.Xml.XmlNode n)
        {
            string title = null;
            string link = null;
            string desc = null;
            string enclosure = null;
            string guid = null;
            DateTime liveDate = DefaultDateTime;

            for (; n != null; n = n.NextSibling)
            {
                try
                {
                    switch (n.Name)
                    {
                        case "title": title = n.InnerText.Trim(); break;
                        case "content":
                            desc = n.InnerText.Trim();
                            break;
                        case "id": guid = n.InnerText; break;
                        case "updated":
                            liveDate = Convert.ToDateTime(n.InnerText).ToUniversalTime();
                            break;
                        case "link":
                            string href = GetAttribute(n, "href");
                            // A link with no rel attribute gives "" and matches neither case, so
                            // it sets neither link nor enclosure.
                            switch (GetAttribute(n, "rel"))
                            {
                                case "alternate":
                                    link = href;
                                    break;
                                case "enclosure":
                                    enclosure = href;
                                    break;
                            }
                            break;
                    }
                }
                catch (System.Exception) { }
            }

            // Unlike the RSS path, Html.GetText is called here even when no content element was
            // found and desc is still null.
            desc = Html.GetText(desc);

            if (String.IsNullOrEmpty(guid))
            {
                guid = link;
            }

            _Channel.SetLiveDate(liveDate);
            _Items.Add(new WebFeedItem(_Channel, title, link, desc, enclosure, guid, liveDate));
        }

        /// <summary>
        /// Returns null only for nodes that are not elements, such as text or comments. For
        /// elements, XmlElement.GetAttribute returns "" when the attribute is missing, and the
        /// result is trimmed.
        /// </summary>
        private string GetAttribute(System.Xml.XmlNode n, string attr)
        {
            string a = null;
            System.Xml.XmlElement e = n as System.Xml.XmlElement;

            if (e != null)
            {
                a = e.GetAttribute(attr);
                if (a != null) { a = a.Trim(); }
            }

            return a;
        }
    }
}
