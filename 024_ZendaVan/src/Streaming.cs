/*
 * Turns a link to an audio stream or playlist into a playable URL and plays it with an XAUDIO or a
 * DIRECTSHOW player. StreamAudioFile picks the technology from the URL scheme or extension and
 * reads .pls, .m3u, .asx and .wax playlists from disk or over HTTP. A per-host override file can
 * change that choice before the work is handed to Play. Play switches the active Player and stops
 * the previous one. It records the page URL, title and audio URL that the URL and Title properties
 * and the error handlers read.
 */
using System;
using System.IO;
using System.Collections.Generic;

using static Pronto.Audio;
using System.Windows.Forms;
using System.Net;
using System.Xml;

namespace ZendaVan
{
    class Streaming
    {
        const string fileHdr = "file://";

        /// <summary>
        /// MP3Player holds the XAUDIO player, WMPlayer the DIRECTSHOW one, and Player whichever one
        /// Play last selected; Stop and ResumePause act only on Player.
        /// </summary>
        MP3Player MP3Player;
        MP3Player WMPlayer;
        MP3Player Player;
        WebBrowser WB;
        string CurrentURL = null;
        string CurrentTitle = null;
        string CurrentAudioUrl = null;
        Dictionary<string, MP3Player.MP3Technology> _streamOverrides = null;
        /// <summary>
        /// URLs already followed while resolving one nested ASX chain; the two-argument
        /// GetUrlFromASX clears it.
        /// </summary>
        List<string> _asxVisited = new List<string>();

        public Streaming(WebBrowser wb)
        {
            WB = wb;
        }

        public string URL
        {
            get { return CurrentURL; }
        }
        public string Title
        {
            get { return CurrentTitle; }
        }

        /// <summary>
        /// Returns true only when a playable URL was found and Play accepted it;
        /// definitelyAudioStream lets a plain http: link with no recognised extension be streamed
        /// with DIRECTSHOW.
        /// </summary>
        public bool StreamAudioFile(string file, bool definitelyAudioStream)
        {
            string playUrl = null;
            MP3Player.MP3Technology playerType = MP3Player.MP3Technology.XAUDIO;
            string playTitle = null;

            // Streaming protocols go straight to DIRECTSHOW without looking at an extension.
            if (file.StartsWith("mms:") || file.StartsWith("mmsu:") || file.StartsWith("mmst:") || file.StartsWith("rtsp:"))
            {
                playUrl = file;
                playerType = MP3Player.MP3Technology.DIRECTSHOW;
            }
            else
            {
                string ext = Path.GetExtension(file).ToLower();
                string playlist = null;

                if (ext == ".pls" || ext == ".m3u" || ext == ".asx" || ext == ".wax")
                {
                    if (file.StartsWith(fileHdr))
                    {
                        playlist = ReadPlaylist(file.Substring(fileHdr.Length));
                    }
                    else if (file.StartsWith("\\"))
                    {
                        playlist = ReadPlaylist(file.Substring(1));
                    }
                    else
                    {
                        playlist = DownloadPlaylist(file, false);
                    }
                }

                // A playlist that could not be read is null, and each parser turns that into a
                // null URL; extensions not listed here leave playUrl null.
                switch (ext)
                {
                    case ".pls": 
                        playUrl = GetUrlFromPLS(playlist, out playTitle); 
                        break;
                    case ".m3u": 
                        playUrl = GetUrlFromM3U(playlist, out playTitle); 
                        break;
                    case ".asx":   
                    case ".wax":    
                        playUrl = GetUrlFromASX(playlist, out playTitle);
                        playerType = MP3Player.MP3Technology.DIRECTSHOW;
                        break;
                    // A direct .mp3 link keeps the default XAUDIO technology.
                    case ".mp3": 
                        playUrl = file; 
                        break;
                }
            }

            // Fallback for http: links that nothing above resolved; without definitelyAudioStream
            // the call ends up returning false.
            if (playUrl == null && file.StartsWith("http:"))
            {
                if (definitelyAudioStream)
                {
                    playUrl = file;
                    playerType = MP3Player.MP3Technology.DIRECTSHOW;
                }
            }

            if (!string.IsNullOrEmpty(playUrl))
            {
                MP3Player.MP3Technology overrideType;
                // The override is looked up by the host of the resolved audio URL, not of the
                // original link.
                if (OverrideStreamPlayerType(playUrl, out overrideType))
                    playerType = overrideType;

                if (Play(playUrl, playerType, file, playTitle))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Selects or creates the player for playerType, stops the previously active player if it
        /// is a different instance, stores the current URLs and title, and starts playback; returns
        /// false only when no player exists for the type.
        /// </summary>
        public bool Play(string audioUrl, MP3Player.MP3Technology playerType, string webUrl, string title)
        {
            MP3Player oldPlayer = Player;
            Player = null;

            // A new XAUDIO player is created on every XAUDIO call, while the DIRECTSHOW player is
            // created once and reused.
            if (playerType == MP3Player.MP3Technology.XAUDIO)
            {
                MP3Player = new MP3Player(playerType, enPriority.NORMAL);
                MP3Player.OnTimecode += Player_OnTimecode;
                MP3Player.OnPlayerError += MP3Player_OnPlayerError;
            }

            // WMPLayer
            if ((WMPlayer == null) && playerType == MP3Player.MP3Technology.DIRECTSHOW)
            {
                WMPlayer = new MP3Player(playerType, enPriority.NORMAL);
                WMPlayer.OnTimecode += Player_OnTimecode;
                WMPlayer.OnPlayerError += WMPlayer_OnPlayerError;
            }

            // pick player
            switch (playerType)
            {
                case MP3Player.MP3Technology.DIRECTSHOW:
                    Player = WMPlayer;
                    break;
                // Any technology other than DIRECTSHOW uses MP3Player, which is null until an
                // XAUDIO play has happened, and then Play returns false.
                default:
                    Player = MP3Player;
                    break;
            }
            // exit if no player defined
            if (Player == null)
                return false;

            // stop other audio plaing (in the background)
            if ((oldPlayer != null) && (oldPlayer != Player))
            {
                // A DIRECTSHOW-to-DIRECTSHOW switch keeps the same instance and just plays the new
                // URL, while each XAUDIO call brings a new instance, so the old one is stopped.
                oldPlayer.stop();
            }

            if (string.IsNullOrEmpty(title))
            {
                try
                {
                    // Path.GetFileName throws on characters that are invalid in paths, and then
                    // the title stays as it was passed.
                    title = Path.GetFileName(webUrl);
                }
                catch (Exception)
                { }
            }

            // These three values feed the URL and Title properties and the error handlers, which
            // replay or clear them.
            CurrentURL = webUrl;
            CurrentTitle = title;
            CurrentAudioUrl = audioUrl;

            // set source and play
            Player.play(audioUrl, false);

            return true;
        }

        void WMPlayer_OnPlayerError(MP3Player.enMP3PlayerError err)
        {
            if (CurrentAudioUrl.StartsWith("http://"))
            {
                Play(CurrentAudioUrl, MP3Player.MP3Technology.XAUDIO, CurrentURL, CurrentTitle);
            }
            else
            {
                ShowPlayError();
                WMPlayer.stop();
            }
        }
        void MP3Player_OnPlayerError(MP3Player.enMP3PlayerError err)
        {
            ShowPlayError();
            MP3Player.stop();
        }

        void ShowPlayError()
        {
            CurrentURL = null;
            CurrentTitle = null;
            CurrentAudioUrl = null;
            
            if (WB != null)
            {
                Pronto.StandardDialogs.MsgBox.ShowMessage(WB.Strings.AudioStreamingFailed, Pronto.StandardDialogs.MsgBox.enMessageType.error);
            }
        }

        /// <summary>
        /// Each timecode report resets the browser's auto power-off, so ongoing playback counts as
        /// activity.
        /// </summary>
        void Player_OnTimecode(int ElapsedSeconds, int TotalSeconds)
        {
            WB.ResetAutoPowerOff();
        }

        /// <summary>
        /// Pauses while playing, else resumes.
        /// </summary>
        public void ResumePause()
        {
            if (Player != null)
            {
                if (Player.status() == MP3Player.enMP3Status.playing)
                {
                    Player.pause();
                }
                else
                {
                    Player.resume();
                }
            }
        }

        /// <summary>
        /// Clears the current state only when a player exists; with none, nothing changes.
        /// </summary>
        public void Stop()
        {
            if (Player != null)
            {
                CurrentURL = null;
                CurrentTitle = null;
                CurrentAudioUrl = null;

                Player.stop();
            }
        }

        /// <summary>
        /// Returns the first non-empty line that is not a # comment; a title from #EXTINF is only
        /// seen when it comes before that line.
        /// </summary>
        public static string GetUrlFromM3U(string filedata, out string title)
        {
            title = null;
            if (string.IsNullOrEmpty(filedata)) return null;

            string url = null;
            StringReader reader = new StringReader(filedata);	
			
            while (reader.Peek() != -1)
            {
                string redirect = reader.ReadLine();
                if (redirect == null) break;

                if (redirect.Length > 0)
                {
                    if (redirect[0] == '#')
                    {
                        if (redirect.StartsWith("#EXTINF:"))
                        {
                            //eg  #EXTINF:24, title
                            const char delimiter = ':';
                            const char delimiter2 = ',';
                            char[] delimiters = new char[2];
                            delimiters[0] = delimiter;
                            delimiters[1] = delimiter2;
                            // For the line #EXTINF:24, title the parts are "#EXTINF", "24" and "
                            // title", so the title keeps its leading space, and a title that
                            // itself contains a comma or colon is cut at it.
                            string[] lineParts = redirect.Split(delimiters);
                            if (lineParts.Length >= 3)
                            {
                                title = lineParts[2];
                            }
                        }
                    }
                    else
                    {
                        url = redirect;
                        break;
                    }
                }
            }

            reader.Close();

            return url;
        }

        /// <summary>
        /// Reads every line, so the last File1= and Title1= entries win; only the first entry
        /// (index 1) of the playlist is considered.
        /// </summary>
        string GetUrlFromPLS(string filedata, out string title)
        {
            title = null;
            if (string.IsNullOrEmpty(filedata)) return null;

            string url = null;
            StringReader reader = new StringReader(filedata);

            while (reader.Peek() != -1)
            {
                string line = reader.ReadLine();
                if (line == null) break;

                if (line.Length != 0)
                {
                    if (line.StartsWith("File1="))
                    {
                        url = line.Substring("File1=".Length);
                    }
                    else if (line.StartsWith("Title1="))
                    {
                        title = line.Substring("Title1=".Length);
                    }
                }
            }

            reader.Close();

            return url;
        }

        /// <summary>
        /// Entry point for a top-level ASX: clears the visited list so each resolution starts
        /// fresh, then parses with no previous URL.
        /// </summary>
        string GetUrlFromASX(string filedata, out string title)
        {
            _asxVisited.Clear();
            return GetUrlFromASX(filedata, out title, null);
        }

        /// <summary>
        /// Parses filedata as XML, falls back to a line scan if that fails, then follows a ref that
        /// looks like another playlist by downloading and parsing it again.
        /// </summary>
        string GetUrlFromASX(string filedata, out string title, string lastUrl)
        {
            title = null;
            if (string.IsNullOrEmpty(filedata)) return null;

            string url = null;
            XmlElement element = null;
            try
            {
                XmlDocument xml = new XmlDocument();
                xml.XmlResolver = null;
                xml.LoadXml(filedata);

                // FirstChild may be the XML declaration, whose name matches no case, so the walk
                // moves on to its sibling, the root element.
                XmlNode node = xml.FirstChild;

                while (node != null)
                {
                    switch (node.Name.ToLower())
                    {
                        // Container elements are entered; continue skips the sibling step below.
                        case "asx":
                        case "entry":
    						node = node.FirstChild;
							continue;

                        case "title":
                            if (string.IsNullOrEmpty(title))
                            {
                                title = node.InnerText;
                            }
							break;

                        case "ref":
                            element = (XmlElement)node;
                            break;
                    }

                    // Only the first ref with a non-empty href sets url (the lowercase attribute
                    // is tried before the uppercase one), and later refs are visited but ignored.
                    if (element != null && string.IsNullOrEmpty(url))
                    {
                        url = element.GetAttribute("href");
                        if (string.IsNullOrEmpty(url))
                        {
                            url = element.GetAttribute("HREF");
                        }
                    }

                    // After the last child the walk climbs only one level, to the parent's next
                    // sibling.
                    if (node.NextSibling != null)
                        node = node.NextSibling;
                    else
                        if (node.ParentNode != null)
                            node = node.ParentNode.NextSibling;
                        else
                            node = null;
                }
            
            }
            catch(Exception)
            {
                StringReader reader = new StringReader(filedata);

                while (reader.Peek() != -1)
                {
                    string line = reader.ReadLine();
                    if (line == null) break;

                    if (line.Length != 0)
                    {
                        if (line.StartsWith("Ref1="))
                        {
                            url = line.Substring("Ref1=".Length);
                            break;
                        }
                        if (line.StartsWith("http://"))
                        {
                            url = line;
                            break;
                        }
                        if (line.StartsWith("mms://"))
                        {
                            url = line;
                            break;
                        }
                    }
                }

                reader.Close();
            }

            // several files contains "mms://..?mswmext=.asf"
            // found them by checking url starts with http but while playing it's a "Content-Type: video/x-ms-asf"
            // maybe not mms:// is not playable
            if (!string.IsNullOrEmpty(url))
            {
                // A ref that is neither mms nor ".asf" is downloaded and parsed again as ASX.
                // lastUrl stops a ref that points to itself; refs already followed are not followed again.
                if ((string.IsNullOrEmpty(lastUrl) || lastUrl != url) && !_asxVisited.Contains(url))
                {
                    if (!url.StartsWith("mms://"))
                    {
                        // Only the part before any query string is checked: list.asp?id=3 has
                        // extension .asp, so it is downloaded and parsed as ASX, while
                        // stream.asf?x=1 is returned as it is.
                        string[] split = url.Split('?');
                        if (split.Length > 0)
                        {
                            string ext = Path.GetExtension(split[0]);
                            if (string.IsNullOrEmpty(ext) || ext.ToLower() != ".asf")  //if not .asf load as xml
                            {
                                _asxVisited.Add(url);
                                // If the nested parse finds no URL, the ref itself is returned;
                                // the nested call also sets title from the nested document.
                                string data2 = DownloadPlaylist(url, true);
                                string url2 = GetUrlFromASX(data2, out title, url);
                                if (!string.IsNullOrEmpty(url2))
                                    url = url2;
                            }
                        }
                    }
                }
            }

            return url;
        }

        /// <summary>
        /// Returns null if the file cannot be opened or read.
        /// </summary>
        public static string ReadPlaylist(string filename)
        {
            string playlist = null;

            try
            {
                StreamReader sr = new StreamReader(filename);
                playlist = sr.ReadToEnd();
                sr.Close();
            }
            catch (Exception)
            {
            }

            return playlist;
        }

        /// <summary>
        /// Returns the response body as text, or null on any failure; the response is closed in
        /// finally.
        /// </summary>
        string DownloadPlaylist(string file, bool checkContentLength)
        {
            string playlist = null;
                
            HttpWebResponse response = null;
            HttpWebRequest request = null;

            try
            {
                long contentLength = 0;

                // HEAD is undefined for .asx's
                if (checkContentLength)
                {
                    // A HEAD request reads Content-Length first; an error response still supplies
                    // its length, and a failure with no response leaves 0, which still allows the
                    // GET.
                    request = (HttpWebRequest)WebRequest.Create(file);
                    request.Credentials = CredentialCache.DefaultCredentials;
                    request.Method = "HEAD";
                    try
                    {
                        response = (HttpWebResponse)request.GetResponse();
                        contentLength = response.ContentLength;
                        response.Close();
                        response = null;
                    }
                    catch (WebException we)
                    {
                        if (we.Response != null)
                        {
                            contentLength = we.Response.ContentLength;
                        }
                    }
                }

                // ContentLength is -1 when the server sends none, so with checkContentLength a
                // body of unknown length is never read; without it the GET always runs.
                if (!checkContentLength || contentLength >= 0)
                {
                    request = (HttpWebRequest)WebRequest.Create(file);
                    request.Credentials = CredentialCache.DefaultCredentials;
                    response = (HttpWebResponse)request.GetResponse();
                    contentLength = response.ContentLength;
                    if (!checkContentLength || contentLength >= 0)
                    {
                        Stream stream = response.GetResponseStream();
                        StreamReader read = new StreamReader(stream);
                        playlist = read.ReadToEnd();
                        read.Close();
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (response != null)
                {
                    response.Close();
                }
            }

            return playlist;
        }

        /// <summary>
        /// Loads StreamPlayerType.txt once per instance, then looks up the URL's host and, on a
        /// match, returns true with that technology.
        /// </summary>
        bool OverrideStreamPlayerType(string audioUrl, out MP3Player.MP3Technology playerType)
        {
            playerType = MP3Player.MP3Technology.XAUDIO;

            if (_streamOverrides == null)
            {
                _streamOverrides = new Dictionary<string, MP3Player.MP3Technology>();
                try
                {
                    // file format:  "%ip% %NpAudio_or_WMP%"
                    using (StreamReader reader = new StreamReader(Path.Combine(Pronto.Strings.Pathes.Local, "StreamPlayerType.txt")))
                    {
                        string line;
                        // Reading stops at end of file or at the first empty line, and lines that
                        // do not have exactly one space are skipped; a bad technology name throws
                        // and ends the load, but entries read before it stay, and the file is not
                        // read again because the dictionary already exists.
                        while (!string.IsNullOrEmpty(line = reader.ReadLine()))
                        {
                            string[] split = line.Split(' ');
                            if (split.Length == 2)
                            {
                                // Names match MP3Technology members without regard to case, so the
                                // line "somehost directshow" maps host somehost to DIRECTSHOW.
                                MP3Player.MP3Technology pt = (MP3Player.MP3Technology) Enum.Parse(typeof(MP3Player.MP3Technology), split[1], true);
                                _streamOverrides[split[0]] = pt;
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }
            }

            try
            {
                // A relative or malformed URL throws here and yields false.
                Uri uri = new Uri(audioUrl);
                string host = uri.Host;

                if (_streamOverrides.TryGetValue(host, out playerType))
                {
                    return true;
                }
            }
            catch (Exception)
            {
            }

            return false;
        }
}
}
