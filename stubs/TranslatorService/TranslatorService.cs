// Stand-in for the translator SOAP web service that 012_QuaneRexTranslator's proxy
// (EVVELIOTranslator.API, namespace http://pronto.evvelio.com/) calls: answers GetProviders,
// TranslateTo and TranslateFromTo (document/literal, wrapped) over plain HTTP on 127.0.0.1.
// It translates word by word from the small word list below; a word it doesn't know stays as it is,
// and TranslateTo takes the language whose words the text holds most as the source.
// Point the program at it with the environment setting
//   PRONTO_TRANSLATOR_URL=http://127.0.0.1:<port>/ProntoTranslator/API
// Usage: TranslatorService.exe <port>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Linq;

namespace TranslatorService
{
    public class TranslatorServer : IDisposable
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Api = "http://pronto.evvelio.com/";

        // One row per meaning, one column per language.
        private static readonly string[] Languages = { "en", "de", "fr", "es", "it", "sv" };
        /// <summary>
        /// This is the whole vocabulary: twelve meanings in six languages. Each word is replaced on
        /// its own, with no grammar, inflection or change of word order, which a real translator
        /// handles.
        /// </summary>
        private static readonly string[][] Words =
        {
            new[] { "dog", "Hund", "chien", "perro", "cane", "hund" },
            new[] { "cat", "Katze", "chat", "gato", "gatto", "katt" },
            new[] { "house", "Haus", "maison", "casa", "casa", "hus" },
            new[] { "water", "Wasser", "eau", "agua", "acqua", "vatten" },
            new[] { "book", "Buch", "livre", "libro", "libro", "bok" },
            new[] { "day", "Tag", "jour", "día", "giorno", "dag" },
            new[] { "good", "gut", "bon", "bueno", "buono", "bra" },
            new[] { "hello", "hallo", "bonjour", "hola", "ciao", "hej" },
            new[] { "and", "und", "et", "y", "e", "och" },
            new[] { "the", "der", "le", "el", "il", "den" },
            new[] { "is", "ist", "est", "es", "è", "är" },
            new[] { "yes", "ja", "oui", "sí", "sì", "ja" },
        };

        private readonly HttpListener listener = new HttpListener();

        public static int Main(string[] args)
        {
            int port;
            if (args.Length != 1 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: TranslatorService.exe <port>");
                return 2;
            }
            using (var server = new TranslatorServer(port))
            {
                Console.WriteLine("Translator stand-in on " + server.Url);
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }

        /// <summary>Starts listening on http://127.0.0.1:port/ and answers on a thread of its own.</summary>
        public TranslatorServer(int port)
        {
            Url = "http://127.0.0.1:" + port + "/ProntoTranslator/API";
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/ProntoTranslator/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        /// <summary>The address to give the proxy.</summary>
        public string Url { get; private set; }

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
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        private void Answer(HttpListenerContext context)
        {
            int status = 200;
            XElement result;
            try
            {
                XDocument request;
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    request = XDocument.Parse(reader.ReadToEnd());
                XElement call = request.Root.Element(Soap + "Body").Elements().First();
                Func<string, string> arg = name => (string)call.Element(Api + name) ?? "";
                object value;
                switch (call.Name.LocalName)
                {
                    case "GetProviders":
                        // A single provider, named "word list", offering the six languages above.
                        value = new XElement(Api + "return",
                            Languages.Select(l => new XElement(Api + "languages", l)),
                            new XElement(Api + "name", "word list"));
                        break;
                    case "TranslateTo":
                        // TranslateTo guesses the source language by counting known words. For
                        // "Hund und Katze" German counts 3 and Swedish 1 ("hund"), so German wins.
                        // Text with no known word ties at 0 and gets "en", the first column.
                        value = Translate(arg("text"), DetectLanguage(arg("text")), arg("toLang"));
                        break;
                    case "TranslateFromTo":
                        value = Translate(arg("text"), arg("fromLang"), arg("toLang"));
                        break;
                    default:
                        throw new ArgumentException("unknown operation " + call.Name.LocalName);
                }
                result = new XElement(Api + call.Name.LocalName + "Response",
                    value as XElement ?? new XElement(Api + "return", value));
            }
            catch (Exception ex)
            {
                status = 500;
                result = new XElement(Soap + "Fault",
                    new XElement("faultcode", "soap:Client"), new XElement("faultstring", ex.Message));
            }
            var envelope = new XDocument(new XElement(Soap + "Envelope",
                new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", result)));
            byte[] body = Encoding.UTF8.GetBytes(envelope.Declaration + envelope.ToString(SaveOptions.DisableFormatting));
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

        private static int Column(string language)
        {
            int i = Array.FindIndex(Languages, l => string.Equals(l, language, StringComparison.OrdinalIgnoreCase));
            if (i < 0) throw new ArgumentException("language not supported: " + language);
            return i;
        }

        /// <summary>The language with the most words of the text in the list (the first one on a tie).</summary>
        private static string DetectLanguage(string text)
        {
            var words = Regex.Matches(text, @"\w+").Cast<Match>().Select(m => m.Value).ToList();
            return Languages.OrderByDescending(l => words.Count(w => Words.Any(row =>
                string.Equals(row[Column(l)], w, StringComparison.OrdinalIgnoreCase)))).First();
        }

        /// <summary>Word by word; the first letter keeps its case where the source word was capitalised.</summary>
        private static string Translate(string text, string from, string to)
        {
            int f = Column(from), t = Column(to);
            return Regex.Replace(text, @"\w+", m =>
            {
                string[] row = Words.FirstOrDefault(r => string.Equals(r[f], m.Value, StringComparison.OrdinalIgnoreCase));
                if (row == null) return m.Value;
                string word = row[t];
                // Case follows the source only where the word was capitalised against the list.
                // "Hund" to English gives "dog" because it equals the German entry, while "Cat" to
                // French gives "Chat".
                return char.IsUpper(m.Value[0]) && m.Value != row[f] ? char.ToUpper(word[0]) + word.Substring(1) : word;
            });
        }
    }
}
