// Managed half of the DocreaderWCE.dll stand-in (native/docreaderwce.c): the presentation reader behind
// DocReaderGetAsXml(file, password), which 015 DocReader.vb turns into one page of text per slide.
// It answers the reader's XML:
//   <ppt><slide id="N"><txt type="T" left=".." top=".." right=".." bottom="..">text</txt>...</slide>
//        <notes id="N"><txt type="T">text</txt>...</notes>...</ppt>
// or <ppt><error>message</error></ppt>. Types follow the placeholder kinds DocReader sorts by (0 title,
// 1 body, 6 centred title, others as numbered); positions are the shapes' offsets and extents in EMU/1000.
// pptx/ppsx are read with DocumentFormat.OpenXml; binary ppt/pps (not read by the served package) give an
// error naming the reason. A password-protected pptx (ECMA-376 agile encryption in an OLE compound file) gives
// NEEDS_PASSWORD while no password is given, BAD_PASSWORD for a wrong one, and is decrypted with the right one.
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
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
                    byte[] plain = null;
                    string error = null;
                    if (IsCompoundFile(file))
                    {
                        error = !HasStream(file, "EncryptionInfo") ? "unsupported format"
                            : string.IsNullOrEmpty(password) ? "NEEDS_PASSWORD"
                            : (plain = Decrypt(file, password)) == null ? "BAD_PASSWORD" : null;
                        if (error != null) w.WriteElementString("error", error);
                    }
                    if (error == null)
                    {
                        using (var doc = plain != null ? PresentationDocument.Open(new MemoryStream(plain), false) : PresentationDocument.Open(file, false))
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

        // ECMA-376 agile encryption ([MS-OFFCRYPTO] 2.3.4.10-13): the password's hash, spun spinCount times, gives the
        // keys that decrypt the verifier (a wrong password gives null) and the package key; the package is decrypted in
        // 4096-byte segments, each with the IV hash(keyData salt + segment number).
        static byte[] Decrypt(string file, string password)
        {
            var f = File.ReadAllBytes(file);
            byte[] info = CompoundStream(f, "EncryptionInfo"), pkg = CompoundStream(f, "EncryptedPackage");
            if (info == null || pkg == null || BitConverter.ToUInt16(info, 0) != 4 || BitConverter.ToUInt16(info, 2) != 4)
                throw new NotSupportedException("only agile encryption is supported");
            var x = new XmlDocument();
            x.LoadXml(Encoding.UTF8.GetString(info, 8, info.Length - 8));
            var kd = (XmlElement)x.GetElementsByTagName("keyData")[0];
            var ek = (XmlElement)x.GetElementsByTagName("encryptedKey", "http://schemas.microsoft.com/office/2006/keyEncryptor/password")[0];
            Func<XmlElement, string, byte[]> b64 = (e, a) => Convert.FromBase64String(e.GetAttribute(a));
            Func<XmlElement, string, int> num = (e, a) => int.Parse(e.GetAttribute(a));
            var hp = HashAlgorithm.Create(ek.GetAttribute("hashAlgorithm"));
            var salt = b64(ek, "saltValue");
            var h = hp.ComputeHash(salt.Concat(Encoding.Unicode.GetBytes(password)).ToArray());
            for (int i = 0; i < num(ek, "spinCount"); i++) h = hp.ComputeHash(BitConverter.GetBytes(i).Concat(h).ToArray());
            int keyBytes = num(ek, "keyBits") / 8;
            Func<ulong, byte[]> key = block => hp.ComputeHash(h.Concat(BitConverter.GetBytes(block).Reverse()).ToArray())
                .Concat(Enumerable.Repeat((byte)0x36, keyBytes)).Take(keyBytes).ToArray();
            var input = AesDecrypt(key(0xfea7d2763b4b9e79), salt, b64(ek, "encryptedVerifierHashInput"));
            var expected = hp.ComputeHash(input.Take(num(ek, "saltSize")).ToArray());
            var verifier = AesDecrypt(key(0xd7aa0f6d3061344e), salt, b64(ek, "encryptedVerifierHashValue"));
            if (!verifier.Take(expected.Length).SequenceEqual(expected)) return null;
            var secret = AesDecrypt(key(0x146e0be7abacd0d6), salt, b64(ek, "encryptedKeyValue")).Take(num(kd, "keyBits") / 8).ToArray();
            var hd = HashAlgorithm.Create(kd.GetAttribute("hashAlgorithm"));
            var plain = new MemoryStream();
            for (int i = 0, o = 8; o < pkg.Length; i++, o += 4096)
            {
                var iv = hd.ComputeHash(b64(kd, "saltValue").Concat(BitConverter.GetBytes(i)).ToArray()).Take(num(kd, "blockSize")).ToArray();
                var seg = AesDecrypt(secret, iv, pkg.Skip(o).Take(Math.Min(4096, pkg.Length - o) & ~15).ToArray());
                plain.Write(seg, 0, seg.Length);
            }
            return plain.ToArray().Take((int)BitConverter.ToInt64(pkg, 0)).ToArray();
        }

        static byte[] AesDecrypt(byte[] key, byte[] iv, byte[] data)
        {
            using (var aes = Aes.Create())
            {
                aes.Mode = CipherMode.CBC;
                aes.Padding = PaddingMode.None;
                using (var d = aes.CreateDecryptor(key, iv)) return d.TransformFinalBlock(data, 0, data.Length);
            }
        }

        // A stream of an OLE compound file ([MS-CFB]): the FAT (its sectors listed in the header and the DIFAT chain),
        // the directory, and for streams under the cutoff the mini FAT and the mini stream.
        static byte[] CompoundStream(byte[] f, string name)
        {
            int ss = 1 << BitConverter.ToUInt16(f, 0x1E), ms = 1 << BitConverter.ToUInt16(f, 0x20);
            Func<uint, int> at = s => (int)((s + 1) * ss);
            var fatSectors = Enumerable.Range(0, 109).Select(i => BitConverter.ToUInt32(f, 0x4C + 4 * i)).ToList();
            for (uint d = BitConverter.ToUInt32(f, 0x44); d < 0xFFFFFFFA; d = BitConverter.ToUInt32(f, at(d) + ss - 4))
                fatSectors.AddRange(Enumerable.Range(0, ss / 4 - 1).Select(i => BitConverter.ToUInt32(f, at(d) + 4 * i)));
            var fat = fatSectors.Where(s => s < 0xFFFFFFFA).SelectMany(s => Enumerable.Range(0, ss / 4).Select(i => BitConverter.ToUInt32(f, at(s) + 4 * i))).ToList();
            Func<uint, byte[]> chain = start =>
            {
                var m = new MemoryStream();
                for (uint s = start; s < 0xFFFFFFFA; s = fat[(int)s]) m.Write(f, at(s), Math.Min(ss, f.Length - at(s)));
                return m.ToArray();
            };
            var dir = chain(BitConverter.ToUInt32(f, 0x30));
            for (int e = 0; e + 128 <= dir.Length; e += 128)
            {
                int len = BitConverter.ToUInt16(dir, e + 0x40);
                if (dir[e + 0x42] != 2 || len < 2 || Encoding.Unicode.GetString(dir, e, len - 2) != name) continue;
                uint start = BitConverter.ToUInt32(dir, e + 0x74), size = BitConverter.ToUInt32(dir, e + 0x78);
                if (size >= BitConverter.ToUInt32(f, 0x38)) return chain(start).Take((int)size).ToArray();
                byte[] minifat = chain(BitConverter.ToUInt32(f, 0x3C)), mini = chain(BitConverter.ToUInt32(dir, 0x74));
                var m = new MemoryStream();
                for (uint s = start; s < 0xFFFFFFFA; s = BitConverter.ToUInt32(minifat, (int)s * 4)) m.Write(mini, (int)s * ms, ms);
                return m.ToArray().Take((int)size).ToArray();
            }
            return null;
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
