// Stand-in for the internet radio's station directory, the SOAP web service that
// 008_QuaneRexIRadio's proxy (RadioDirectory.RadioService, namespace http://radio.evvelio.com/) calls,
// and for the radio stations it lists: answers GetGenres and GetStationsWithNameByBitrateAndGenre
// (document/literal, wrapped) from the small station list below, over plain HTTP on 127.0.0.1, and
// serves each station's stream (endless silent MPEG audio frames) under /InternetRadio/stream/<n>.
// Point the program at it with the environment setting
//   PRONTO_RADIO_DIRECTORY_URL=http://127.0.0.1:<port>/InternetRadio/RadioService
// Usage: RadioDirectory.exe <port>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace RadioDirectory
{
    public class RadioDirectoryServer : IDisposable
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Api = "http://radio.evvelio.com/";

        // name, genre, bitrate (kbit/s)
        private static readonly string[][] Stations =
        {
            new[] { "Blue Note Radio", "Jazz", "128" },
            new[] { "Smooth Jazz Lounge", "Jazz", "64" },
            new[] { "Classic Hall", "Classical", "128" },
            new[] { "Baroque Hours", "Classical", "256" },
            new[] { "Rock Garage", "Rock", "128" },
            new[] { "Morning News", "News", "32" },
            new[] { "City Talk", "News", "64" },
            new[] { "Folk Corner", "Folk", "96" },
        };

        // One MPEG-1 layer III frame header at 128 kbit/s, 44.1 kHz, stereo; the rest of the frame is silence.
        private static readonly byte[] Frame = MakeFrame();

        private readonly HttpListener listener = new HttpListener();
        private readonly string root;

        public static int Main(string[] args)
        {
            int port;
            if (args.Length != 1 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: RadioDirectory.exe <port>");
                return 2;
            }
            using (var server = new RadioDirectoryServer(port))
            {
                Console.WriteLine("Radio directory stand-in on " + server.Url);
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }

        /// <summary>Starts listening on http://127.0.0.1:port/InternetRadio/ and answers on threads of its own.</summary>
        public RadioDirectoryServer(int port)
        {
            root = "http://127.0.0.1:" + port + "/InternetRadio/";
            Url = root + "RadioService";
            listener.Prefixes.Add(root);
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        /// <summary>The address to give the proxy.</summary>
        public string Url { get; private set; }

        /// <summary>The stream address of station n (0-based) of the list.</summary>
        public string StreamUrl(int n) { return root + "stream/" + n; }

        public void Dispose()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                new Thread(() => Answer(context)) { IsBackground = true }.Start();
            }
        }

        private void Answer(HttpListenerContext context)
        {
            string path = context.Request.Url.AbsolutePath;
            if (path.StartsWith("/InternetRadio/stream/"))
            {
                Stream(context, path.Substring("/InternetRadio/stream/".Length));
                return;
            }
            int status = 200;
            XElement result;
            try
            {
                XDocument request;
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    request = XDocument.Parse(reader.ReadToEnd());
                XElement call = request.Root.Element(Soap + "Body").Elements().First();
                Func<string, string> arg = name => (string)call.Element(name) ?? "";
                IEnumerable<XElement> value;
                switch (call.Name.LocalName)
                {
                    case "GetGenres":
                        // Genres are only those of the eight listed stations, in list order: Jazz,
                        // Classical, Rock, News, Folk.
                        value = Stations.Select(s => s[1]).Distinct().Select(g => new XElement("return", g));
                        break;
                    case "GetStationsWithNameByBitrateAndGenre":
                        int bitrate = int.Parse("0" + arg("bitrate").Trim()), start = int.Parse("0" + arg("startRow").Trim()), rows = int.Parse("0" + arg("rows").Trim());
                        value = Stations.Select((s, i) => new { s, i })
                            .Where(x => x.s[0].IndexOf(arg("name"), StringComparison.OrdinalIgnoreCase) >= 0
                                && (arg("genre") == "" || string.Equals(x.s[1], arg("genre"), StringComparison.OrdinalIgnoreCase))
                                && (bitrate == 0 || x.s[2] == bitrate.ToString()))
                            .Skip(start).Take(rows)
                            .Select(x => new XElement("return",
                                new XElement("bitrate", x.s[2]), new XElement("encoding", "audio/mpeg"),
                                new XElement("genre", x.s[1]), new XElement("name", x.s[0]),
                                new XElement("providerID", new XElement("id", 1), new XElement("name", "stand-in")),
                                new XElement("url", StreamUrl(x.i))));
                        break;
                    default:
                        throw new ArgumentException("unknown operation " + call.Name.LocalName);
                }
                result = new XElement(Api + call.Name.LocalName + "Response", value);
            }
            catch (Exception ex)
            {
                status = 500;
                result = new XElement(Soap + "Fault",
                    new XElement("faultcode", "soap:Client"), new XElement("faultstring", ex.Message));
            }
            var envelope = new XDocument(new XElement(Soap + "Envelope",
                new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", result)));
            byte[] body = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting));
            try
            {
                context.Response.StatusCode = status;
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.ContentLength64 = body.Length;
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
            catch (Exception) { }
        }

        /// <summary>A station's stream: audio frames at about their real rate until the listener goes.</summary>
        private void Stream(HttpListenerContext context, string id)
        {
            int n;
            try
            {
                if (!int.TryParse(id, out n) || n < 0 || n >= Stations.Length)
                {
                    context.Response.StatusCode = 404;
                    context.Response.Close();
                    return;
                }
                // Whatever station is asked for, the stream is the same silent frame repeated,
                // with no stream metadata, where a real station sends its programme.
                context.Response.ContentType = "audio/mpeg";
                context.Response.SendChunked = true;
                Stream output = context.Response.OutputStream;
                while (listener.IsListening)
                {
                    for (int i = 0; i < 38; i++) output.Write(Frame, 0, Frame.Length); // about one second
                    output.Flush();
                    Thread.Sleep(1000);
                }
            }
            catch (Exception) { }
            try { context.Response.Abort(); } catch (Exception) { }
        }

        private static byte[] MakeFrame()
        {
            var f = new byte[417]; // 144 * 128000 / 44100
            f[0] = 0xFF; f[1] = 0xFB; f[2] = 0x90; f[3] = 0x00;
            return f;
        }
    }
}
