// Stand-in for doc2txt.exe, which the Editor starts to open Word files (015 clsRichEdit_SR.read_file):
//   doc2txt.exe <doc2txt><open>FILE</open><save>TEXTFILE</save></doc2txt>
// (names XML-escaped). It writes the document's text as UTF-16 with a byte order mark, one paragraph a
// line and a form feed at each page break, and exits 0; 3 when the file is not a Word 2007+ document
// (binary .doc, which the served package does not read); 4 on any other error. The docx work is
// DocumentFormat.OpenXml's.
using System;
using System.IO;
using System.Text;
using System.Xml.Linq;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Doc2Txt
{
    static class Program
    {
        static int Main(string[] args)
        {
            // Started as \Pronto\doc2txt.exe, the runtime does not find the packages beside it by that
            // name; they are loaded from the same folder by its Linux name.
            AppDomain.CurrentDomain.AssemblyResolve += (o, e) =>
            {
                var loc = typeof(Program).Assembly.Location;     // e.g. /work/dir/\Pronto\doc2txt.exe
                int k = loc.IndexOf("/\\");
                if (k >= 0) loc = loc.Substring(k + 1);
                var dir = Path.GetDirectoryName(DevicePath(loc));
                var dll = Path.Combine(dir, new System.Reflection.AssemblyName(e.Name).Name + ".dll");
                return File.Exists(dll) ? System.Reflection.Assembly.LoadFrom(dll) : null;
            };
            return Run(args);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static int Run(string[] args)
        {
            string open, save;
            try
            {
                var cmd = XElement.Parse(string.Join(" ", args));
                open = DevicePath((string)cmd.Element("open"));
                save = DevicePath((string)cmd.Element("save"));
            }
            catch (Exception) { return 4; }
            try
            {
                using (var doc = WordprocessingDocument.Open(open, false))
                {
                    var text = new StringBuilder();
                    var body = doc.MainDocumentPart?.Document?.Body;
                    if (body != null)
                        foreach (var p in body.Descendants<W.Paragraph>())
                        {
                            foreach (var e in p.Descendants())
                            {
                                if (e is W.Text t) text.Append(t.Text);
                                else if (e is W.TabChar) text.Append('\t');
                                else if (e is W.Break br) text.Append(br.Type?.Value == W.BreakValues.Page ? "\f" : "\r\n");
                            }
                            text.Append("\r\n");
                        }
                    File.WriteAllText(save, text.ToString(), Encoding.Unicode);
                }
                return 0;
            }
            catch (FileFormatException) { return 3; }
            catch (OpenXmlPackageException) { return 3; }
            catch (InvalidDataException) { return 3; }
            catch (Exception) { return 4; }
        }

        // The device's paths (\Flashdisk\a.docx) are this machine's /Flashdisk/a.docx.
        static string DevicePath(string p) => Path.DirectorySeparatorChar == '/' ? p.Replace('\\', '/') : p;
    }
}
