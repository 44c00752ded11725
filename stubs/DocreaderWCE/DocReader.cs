// Managed half of the DocreaderWCE.dll stand-in (native/docreaderwce.c): the presentation reader behind
// DocReaderGetAsXml(file, password), which 015 DocReader.vb turns into one page of text per slide.
// It answers the reader's XML:
//   <ppt><slide id="N"><txt type="T" left=".." top=".." right=".." bottom="..">text</txt>...</slide>
//        <notes id="N"><txt type="T">text</txt>...</notes>...</ppt>
// or <ppt><error>message</error></ppt>. Types follow the placeholder kinds DocReader sorts by (0 title,
// 1 body, 6 centred title, others as numbered); positions are the shapes' offsets and extents in EMU/1000.
// pptx/ppsx are read with DocumentFormat.OpenXml; binary ppt/pps (not read by the served package) and
// encrypted files give an error naming the reason (NEEDS_PASSWORD while no password is given; the stand-in
// does not decrypt).
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using DocumentFormat.OpenXml.Packaging;
using P = DocumentFormat.OpenXml.Presentation;
using D = DocumentFormat.OpenXml.Drawing;

namespace DocreaderStandIn
{
    public static class Exports
    {
        delegate IntPtr GetAsXmlFn([MarshalAs(UnmanagedType.LPStr)] string file, [MarshalAs(UnmanagedType.LPStr)] string password);
        static GetAsXmlFn keep;

        /// <summary>Called once by the native shim: writes the entry point into its table.</summary>
        public static void Register(IntPtr table)
        {
            keep = GetAsXml;
            Marshal.WriteIntPtr(table, Marshal.GetFunctionPointerForDelegate(keep));
        }

        static IntPtr GetAsXml(string file, string password) => Marshal.StringToBSTR(Read(file, password));

        public static string Read(string file, string password)
        {
            var sb = new StringBuilder();
            using (var w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                w.WriteStartElement("ppt");
                try
                {
                    // The device's paths (\Flashdisk\a.pptx) are this machine's /Flashdisk/a.pptx; the
                    // reader gets names XML-escaped.
                    file = System.Net.WebUtility.HtmlDecode(file ?? "");
                    if (Path.DirectorySeparatorChar == '/') file = file.Replace('\\', '/');
                    if (IsCompoundFile(file))
                    {
                        w.WriteElementString("error", !HasStream(file, "EncryptionInfo") ? "unsupported format"
                            : string.IsNullOrEmpty(password) ? "NEEDS_PASSWORD" : "encrypted presentations are not supported");
                    }
                    else
                    {
                        using (var doc = PresentationDocument.Open(file, false))
                        {
                            var pres = doc.PresentationPart;
                            int n = 0;
                            foreach (var id in pres.Presentation.SlideIdList?.Elements<P.SlideId>() ?? Enumerable.Empty<P.SlideId>())
                            {
                                n++;
                                var slide = (SlidePart)pres.GetPartById(id.RelationshipId);
                                w.WriteStartElement("slide");
                                w.WriteAttributeString("id", n.ToString());
                                WriteShapes(w, slide.Slide.Descendants<P.Shape>(), true);
                                w.WriteEndElement();
                                if (slide.NotesSlidePart != null)
                                {
                                    w.WriteStartElement("notes");
                                    w.WriteAttributeString("id", n.ToString());
                                    WriteShapes(w, slide.NotesSlidePart.NotesSlide.Descendants<P.Shape>(), false);
                                    w.WriteEndElement();
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    w.WriteElementString("error", ex.Message);
                }
                w.WriteEndElement();
            }
            return sb.ToString();
        }

        static void WriteShapes(XmlWriter w, System.Collections.Generic.IEnumerable<P.Shape> shapes, bool positions)
        {
            foreach (var sh in shapes)
            {
                var body = sh.TextBody;
                if (body == null) continue;
                var text = string.Join("\r\n", body.Elements<D.Paragraph>().Select(p => string.Concat(p.Descendants<D.Text>().Select(t => t.Text))));
                w.WriteStartElement("txt");
                w.WriteAttributeString("type", TypeOf(sh).ToString());
                var off = sh.ShapeProperties?.Transform2D?.Offset;
                var ext = sh.ShapeProperties?.Transform2D?.Extents;
                if (positions && off != null && ext != null)
                {
                    long l = off.X / 1000, t = off.Y / 1000;
                    w.WriteAttributeString("left", l.ToString());
                    w.WriteAttributeString("top", t.ToString());
                    w.WriteAttributeString("right", (l + ext.Cx / 1000).ToString());
                    w.WriteAttributeString("bottom", (t + ext.Cy / 1000).ToString());
                }
                w.WriteString(text);
                w.WriteEndElement();
            }
        }

        static int TypeOf(P.Shape sh)
        {
            var ph = sh.NonVisualShapeProperties?.ApplicationNonVisualDrawingProperties?.PlaceholderShape;
            if (ph == null) return 4;
            var t = ph.Type?.Value;
            if (t == null || t == P.PlaceholderValues.Body) return 1;
            if (t == P.PlaceholderValues.Title) return 0;
            if (t == P.PlaceholderValues.CenteredTitle) return 6;
            if (t == P.PlaceholderValues.SubTitle) return 5;
            return 4;
        }

        // An OLE compound file (binary ppt, or an encrypted pptx) starts with D0 CF 11 E0 A1 B1 1A E1.
        static bool IsCompoundFile(string file)
        {
            var sig = new byte[] { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 };
            var head = new byte[8];
            using (var f = File.OpenRead(file))
                if (f.Read(head, 0, 8) < 8) return false;
            return head.SequenceEqual(sig);
        }

        // The compound file's directory holds stream names in UTF-16.
        static bool HasStream(string file, string name)
        {
            var bytes = File.ReadAllBytes(file);
            var pattern = Encoding.Unicode.GetBytes(name);
            for (int i = 0; i + pattern.Length <= bytes.Length; i++)
            {
                int j = 0;
                while (j < pattern.Length && bytes[i + j] == pattern[j]) j++;
                if (j == pattern.Length) return true;
            }
            return false;
        }
    }
}
