/*
 * Reads and writes a URL in a shortcut-style text file whose name is cleaned when the object is
 * built. GetUrl returns the text after the first line starting with "URL=", or null if there is
 * none or reading fails. PutUrl writes a section header and the URL line, and returns false if
 * writing fails.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;

namespace ZendaVan {

    class UrlFile {
        const string UrlMark = "URL=";
        const string InetShortcut = "[InternetShortcut]";
        string Filename;

        public UrlFile(string filename) {
            // Strips ? : / * " < > |, so "my:page?.url" becomes "mypage.url"; backslashes are
            // kept.
            Filename = Regex.Replace(filename, "[?:/*\"<>|]", "");
        }

        public string GetUrl() {
            string result = null;

            // A missing or unreadable file yields null, the same as a file with no URL line.
            try {
                StreamReader reader = new StreamReader(Filename);
                string line;

                while ((line = reader.ReadLine()) != null) {
                    // The match is case-sensitive and must start the line, so "url=x" or " URL=x"
                    // is skipped.
                    if (line.StartsWith(UrlMark)) {
                        result = line.Substring(UrlMark.Length);
                        break;
                    }
                }
                reader.Close();
            }
            catch (Exception) {
                result = null; // Failure if exception
            }

            return result;
        }

        public bool PutUrl(string url) {
            try {
                // The file is overwritten, and the URL line ends without a newline.
                StreamWriter writer = new StreamWriter(Filename);

                writer.WriteLine(InetShortcut);
                writer.Write(UrlMark);
                writer.Write(url);
                writer.Close();
            }
            catch (Exception) {
                return false;
            }

            return true;
        }
    }
}
