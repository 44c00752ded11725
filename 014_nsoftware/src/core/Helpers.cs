/*
 * Converts MIME header and body text between strings and bytes according to a per-instance
 * conversion mode, and supplies static helpers for byte copies, integer packing, hex text and
 * calls to NetCode. SetConversionMode fills in the text charset, the MIME charset and the list of
 * charsets that headers may be encoded in. EncodeHeader walks a header character by character and
 * groups characters into runs by the charset SelectCharset picks. It hands each run to
 * AppendEncodedWords, which writes either plain folded words or B-labelled encoded words, both
 * through AppendFolded. DecodeHeader reverses this and also converts ISO-2022-JP escape runs.
 * Until SetConversionMode runs, the header charset list is empty and every header character is
 * treated as plain text.
 */
namespace nsoftware.core
{
using System;
using System.IO;
using System.Text;
using j2cs;

/// <summary>
/// Static fields are shared by all instances; DefaultEncoding and DefaultTextEncoding are writable,
/// and a change to either is seen by every instance that reads them afterwards.
/// </summary>
internal class Helpers
{

   // Empty byte array
   internal static byte[] EmptyBytes = new byte[0];

   // Empty String
   internal static JString EmptyString = JString.Create("");

   // Return-Line-Feed array
   internal static byte[] CrLfBytes = new byte[]{13, 10};

   // Return-Line-Feed string
   internal static JString CrLf = JString.Create("\r\n");

   // Space-Only array
   internal static byte[] SpaceBytes = new byte[]{32};

   // Tab-Only array
   internal static byte[] TabBytes = new byte[]{9};

   // Character Encodings
   internal static JString UsAscii = JString.Create("US-ASCII");
   internal static JString Utf8 = JString.Create("UTF8");
   internal static JString Latin1 = JString.Create("ISO-8859-1");
   /// <summary>
   /// Iso2022Jp is the non-plain charset that SelectCharset can choose, that mode 1 uses for
   /// encoded text, and that DecodeHeader applies to escape runs.
   /// </summary>
   internal static JString Iso2022Jp = JString.Create("ISO-2022-JP");
   internal static JString Sjis = JString.Create("SJIS");

   // Default text encoding
   internal static JString DefaultEncoding = EmptyString;

   // Text encoding used for decoded text in Japanese mode
   internal static JString DefaultTextEncoding = EmptyString;

   // Certificate PEM delimiters
   internal static byte[] CertificateBegin = Helpers.ToAsciiBytes(JString.Create("-----BEGIN CERTIFICATE-----"));
   internal static byte[] CertificateEnd = Helpers.ToAsciiBytes(JString.Create("-----END CERTIFICATE-----"));

   // Default mime text encodings
   private static JVector defaultMimeCharsets = new JVector();

   // MIME encodings to support for encoded headers
   private JVector mimeCharsets = new JVector();

   /// <summary>
   /// Passing true picks the mode from Encoding.Default's code page: code page 932 selects mode 1,
   /// anything else mode 0. Passing false leaves mode 0 with null charsets and an empty header
   /// charset list, because the field initializers declared below still run before this body.
   /// </summary>
   public Helpers(bool initialize) {
           if (initialize) {
                   if (System.Text.Encoding.Default.CodePage == 932)
                           this.SetConversionMode(1);
                   else
                           this.SetConversionMode(0);
           }
   }

   // Text conversion mode
   private int mode = 0;

   // Text encoding for decoded text
   private JString textCharset;

   // Text encoding for encoded MIME text
   private JString mimeCharset;

   /// <summary>
   /// Any value outside 0..1 falls back to 0, so SetConversionMode(5) and SetConversionMode(-1)
   /// both give mode 0. Every call rebuilds the header charset list and overwrites both charsets,
   /// discarding values set through SetCharsets, SetTextCharset, SetMimeCharset or
   /// SetCharsetFromContentType.
   /// </summary>
   internal void SetConversionMode(int newMode) {

           // Set new text conversion mode
           this.mode = (newMode < 0 || newMode >= 2) ? 0 : newMode;

           // Reset mime text mapping table
           this.mimeCharsets = new JVector();

           // Set new default text encoding mode and mime decoder mapping table
           switch (this.mode)
           {
                   // With null charsets, DecodeText and EncodeText use Encoding.Default and
                   // SetCharsetFromContentType returns at once. The list holds no Iso2022Jp, so
                   // EncodeHeader folds headers without encoding them.
                   case 0:
                           // Raw Text
                           mimeCharset = textCharset = null;
                           this.mimeCharsets.Add(DefaultEncoding);
                           this.mimeCharsets.Add(UsAscii);
                           break;

                   // Listing Iso2022Jp lets SelectCharset choose it for characters above 0x7F, so
                   // EncodeHeader writes those characters as encoded words, and EncodeText
                   // produces ISO-2022-JP bytes.
                   case 1:
                           // Japanese MIME
                           mimeCharset = Iso2022Jp;
                           textCharset = DefaultTextEncoding;
                           this.mimeCharsets.Add(DefaultEncoding);
                           this.mimeCharsets.Add(UsAscii);
                           this.mimeCharsets.Add(Iso2022Jp);
                           break;
           }
   }

   internal int GetConversionMode() {

           int current = this.mode;

           return(current);
   }

   /// <summary>
   /// Restores the charsets and header charset list that belong to the current mode, undoing any
   /// later charset changes.
   /// </summary>
   internal void ResetConversionMode() {
           this.SetConversionMode(this.mode);
   }
   /// <summary>
   /// Joins the two charsets as text/mime, naming the MIME charset only when it is set and differs
   /// from the text charset. Text SJIS with mime ISO-2022-JP gives "SJIS/ISO-2022-JP", while both
   /// set to SJIS gives "SJIS".
   /// </summary>
   internal JString GetCharsets() {

           JString charsets = (textCharset == null ? EmptyString : textCharset);

           if (mimeCharset != null && mimeCharset.Length() > 0 && !charsets.EqualsString(JString.ToNative(mimeCharset)))
           {
                   if (charsets.Length() > 0)
                   charsets = JString.Concat(charsets, JString.Create("/"));
                   charsets = JString.Concat(charsets, mimeCharset);
           }
           return(charsets);
   }
   /// <summary>
   /// Inverse of GetCharsets: "SJIS/ISO-2022-JP" sets text SJIS and mime ISO-2022-JP, a value with
   /// no slash sets both to that value, and null sets both to EmptyString. Only the first slash
   /// splits the value.
   /// </summary>
   internal void SetCharsets(JString charsets) {
           int separator;

           if (charsets == null) charsets = EmptyString;
           separator = charsets.IndexOf("/");
           textCharset = (separator == -1 ? charsets : JString.Create(charsets.Substring(0, separator)));
           mimeCharset = (separator == -1 ? charsets : JString.Create(charsets.Substring(separator + 1)));
   }
   internal JString GetTextCharset() {

           JString charset = (textCharset == null ? EmptyString : textCharset);

           return(charset);
   }
   /// <summary>
   /// Stores null as given; a null text charset makes DecodeText fall back to Encoding.Default and
   /// turns SetCharsetFromContentType into a no-op.
   /// </summary>
   internal void SetTextCharset(JString charset) {
           textCharset = charset;
   }
   /// <summary>
   /// Maps null to EmptyString, unlike SetTextCharset. Neither setter touches the header charset
   /// list, which only SetConversionMode changes.
   /// </summary>
   internal void SetMimeCharset(JString charset) {
           mimeCharset = (charset == null ? EmptyString : charset);
   }
   internal JString GetMimeCharset() {

           JString charset = (mimeCharset == null ? EmptyString : mimeCharset);

           return(charset);
   }

   /// <summary>
   /// The 0xff80 mask is nonzero for any character above 0x7F, so 'A' (0x41) prefers
   /// DefaultEncoding and 'é' (0xE9) prefers Iso2022Jp. The preference is kept only if the given
   /// list contains it; otherwise DefaultEncoding is returned.
   /// </summary>
   private static JString SelectCharset(char ch, JVector charsets) {
           JString preferred = ((ch & 0xff80) != 0 ? Iso2022Jp : DefaultEncoding);

           JString selected = (charsets.Contains(preferred) ? preferred : DefaultEncoding);

           return(selected);
   }

   /// <summary>
   /// Uses the static list filled by the static constructor, which lacks Iso2022Jp. SelectCharset
   /// therefore falls back to DefaultEncoding for each character, and the header is folded without
   /// encoded words whatever this instance's mode is.
   /// </summary>
   internal JString EncodeHeaderDefault(JString value, int maxLineLength) {

           JString encoded = EncodeHeader(value, maxLineLength, defaultMimeCharsets);

           return(encoded);
   }

   /// <summary>
   /// Uses the list set up by SetConversionMode, so the result depends on the current mode.
   /// </summary>
   internal JString EncodeHeader(JString value, int maxLineLength) {

           JString encoded = EncodeHeader(value, maxLineLength, this.mimeCharsets);

           return(encoded);
   }

   /// <summary>
   /// Appends data and returns the new length of the current line; past maxLineLength it folds at
   /// the last space or tab. For example, with lineLength 7 for "abc def" and maxLineLength 10,
   /// appending " ghij" gives 12. A CRLF then goes in before the space at index 7, yielding "abc
   /// def\r\n ghij" and a returned length of 5.
   /// </summary>
   private static int AppendFolded(ByteBuffer output, byte[] data, int lineLength, int maxLineLength) {

           output.Append(data);
           lineLength += data.Length;
           if (lineLength > maxLineLength)
           {
                   int foldAt = System.Math.Max(output.LastIndexOf(SpaceBytes), output.LastIndexOf(TabBytes));
                   // A last space or tab that lies no later than the last CRLF means the current
                   // line has no whitespace to fold at. The over-long length is returned, so the
                   // next append tries again.
                   if (foldAt <= output.LastIndexOf(CrLfBytes)) return(lineLength);
                   // Walks back over spaces and tabs before the fold point. Reaching CR or LF
                   // means only whitespace precedes it on this line, and folding there would leave
                   // a line of nothing but whitespace, so the line is left as it is.
                   for (int i = foldAt - 1; i > 0; --i)
                   {
                           byte current = output.ByteAt(i);
                           if (current == 10 || current == 13) {
                                   return(lineLength);
                           }
                           switch (current)
                           {
                                   case 9:
                                   case 32:
                                           continue;
                           }
                           break;
                   }
                   // The CRLF goes before the whitespace, so the space or tab starts the
                   // continuation line, and the new line length is just the length of the moved
                   // tail.
                   byte[] tail = output.Tail(foldAt);
                   output.Truncate(foldAt).Append(CrLfBytes).Append(tail);
                   lineLength = tail.Length;
           }
           return(lineLength);
   }

   /// <summary>
   /// Writes one run of header text to output. A run in DefaultEncoding is split into words and
   /// folded as plain text. Any other run is cut into chunks, each written as =?charset?B?...?=
   /// using NetCode format 1 and placed on its own line.
   /// </summary>
   private static void AppendEncodedWords(ByteBuffer output, JString text, JString charset, JString previousCharset, int maxLineLength) {

           // When there is no CRLF yet, LastIndexOf gives -1 and this sum gives 1, which is reset
           // to 0 so the line length counts the whole output.
           int lineStart = output.LastIndexOf(CrLfBytes) + 2;
           if (lineStart == 1) lineStart = 0;
           int lineLength = output.Length() - lineStart;
           // Each word starts with the whitespace character that ended the previous one, so
           // AppendFolded can only fold in front of whitespace. ToAsciiBytes uses the .NET ASCII
           // encoding, which turns any non-ASCII character in such a run into '?'.
           if (charset.EqualsString(JString.ToNative(DefaultEncoding)))
           {
                   JStringBuilder word = new JStringBuilder();
                   for (int i = 0; i < text.Length(); ++i)
                   {
                           char ch = text.CharAt(i);
                           if (ch == '\x20' || ch == '\x9' || ch == '\r' || ch == '\n')
                           {
                                   lineLength = Helpers.AppendFolded(output, Helpers.ToAsciiBytes(word.ToJString()), lineLength, maxLineLength);
                                   word = new JStringBuilder(ch + JString.ToNative(EmptyString));
                           } else
                           {
                                   word.Append(ch);
                           }
                   }
                   // The last word goes out with no whitespace after it, and its line length is
                   // not needed once this method returns.
                   Helpers.AppendFolded(output, Helpers.ToAsciiBytes(word.ToJString()), lineLength, maxLineLength);
                   return;
           }
           ByteBuffer encodedWord = new ByteBuffer();
           NetCode encoder = new NetCode(null, new Object());
           encoder.SetFormat(1);
           encoder.SetLineWrap(false);
           int position = 0;
           // After a plain run, a leading space or tab is written as plain text. It separates the
           // encoded word from the text before it and can serve as a fold point.
           if (previousCharset.EqualsString(JString.ToNative(DefaultEncoding)))
           {
                   char first = text.CharAt(0);
                   if (first == ' ' || first == '\t')
                   {
                           position = 1;
                           lineLength = Helpers.AppendFolded(output, new byte[] {(byte) first}, lineLength, maxLineLength);
                   }
           } else
           {
                   // After an encoded run, the word buffer starts with a space so that adjacent
                   // encoded words stay separated by whitespace.
                   encodedWord.Reset(SpaceBytes);
           }
           // For charset ISO-2022-JP the prefix is "=?ISO-2022-JP?B?", 16 bytes; with the 2-byte
           // suffix the overhead is 18.
           byte[] prefix = Helpers.ToAsciiBytes(JString.Concat(JString.Concat(JString.Create("=?"), charset), JString.Create("?B?")));
           byte[] suffix = Helpers.ToAsciiBytes(JString.Create("?="));
           int overhead = prefix.Length + suffix.Length;
           // From here on maxLineLength is a reduced budget, and it is also what AppendFolded
           // receives. A limit of 76 with an 18-byte overhead becomes (76 - 4 - 18) * 3 / 4 = 40.
           maxLineLength = (maxLineLength - 4 - overhead) * 3 / 4;
           while (position < text.Length())
           {
                   try
                   {
                           int available = maxLineLength - lineLength;
                           // With under 16 units left on this line, the room is measured from the
                           // last space or tab instead, which is where AppendFolded could break
                           // the line.
                           if (available < 16)
                           {
                                   int foldAt = System.Math.Max(output.LastIndexOf(SpaceBytes), output.LastIndexOf(TabBytes));
                                   available = maxLineLength - (output.Length() - foldAt);
                           }
                           // If there is still too little room, the chunk is sized for nearly a
                           // whole line.
                           if (available < 16) {
                                   available = maxLineLength - 1;
                           }
                           // Sets the chunk length in characters. With 40 available, 40 * 3 / 4 /
                           // 2 = 15, less 2 when the text continues, so each encoded word holds 13
                           // characters. The last chunk takes whatever remains.
                           int end = position + available * 3 / 4 / 2;
                           if (end > text.Length()) {
                                   end = text.Length();
                           } else {
                                   end -= 2;
                           }
                           // Each chunk is converted to bytes in the run's charset and encoded
                           // separately, so every encoded word is complete in itself.
                           encoder.SetDecodedData(GetBytes(text.Substring(position, end), JString.ToNative(charset)));
                           encoder.Encode();
                           byte[] encoded = encoder.GetEncodedData();
                           encodedWord.Append(prefix, 0, prefix.Length);
                           encodedWord.Append(encoded, 0, encoded.Length);
                           encodedWord.Append(suffix, 0, suffix.Length);
                           // Every chunk but the last ends with CRLF, and the next one begins with
                           // the space restored by Reset, so each continuation line starts with
                           // whitespace.
                           if (end < text.Length()) {
                                   encodedWord.Append(CrLfBytes, 0, CrLfBytes.Length);
                           }
                           lineLength = Helpers.AppendFolded(output, encodedWord.ToArray(), lineLength, maxLineLength);
                           position = end;
                           encodedWord.Reset(SpaceBytes);
                   }
                   catch (Exception)
                   {
                           throw;
                   }
           }
   }
   /// <summary>
   /// Builds the header by gathering characters into a pending run that shares one charset. The run
   /// is flushed through AppendEncodedWords whenever the charset changes, a quote appears, or the
   /// text ends. For "Re: " followed by a non-ASCII character in mode 1, "Re:" is flushed as plain
   /// text. The space and the character then form an Iso2022Jp run whose leading space is written
   /// plainly, giving "Re: =?ISO-2022-JP?B?...?=".
   /// </summary>
   private JString EncodeHeader(JString value, int maxLineLength, JVector charsets) {

           ByteBuffer output = new ByteBuffer();
           JString pending = EmptyString;
           JString word = EmptyString;
           // word holds the current word with its leading whitespace, and wordCharset the charset
           // seen within it. charset is the charset of the pending run. previousCharset belongs to
           // the run flushed last, and AppendEncodedWords uses it to decide on separating
           // whitespace.
           JString wordCharset = DefaultEncoding;
           JString charset = DefaultEncoding;
           JString previousCharset = DefaultEncoding;
           int i = 0;
           for (i = 0; i < value.Length(); ++i)
           {
                   char ch = value.CharAt(i);
                   // Line breaks in the value become spaces, so any existing fold is rebuilt by
                   // AppendFolded rather than copied.
                   if (ch == '\r' || ch == '\n') {
                           ch = ' ';
                   }
                   // Whitespace closes the word into pending and opens a new one. The run's
                   // charset is kept, so ASCII words after an encoded word join the same encoded
                   // run until a quote or the end of the text.
                   if (ch == ' ' || ch == '\t')
                   {
                           pending = JString.Concat(pending, word);
                           word = JString.Create(ch + JString.ToNative(EmptyString));
                           wordCharset = DefaultEncoding;
                   } else
                   if (ch == '"')
                   {
                           // An unescaped quote flushes the run and is written as plain text on
                           // its own. All charset state then returns to DefaultEncoding, so quote
                           // marks never end up inside an encoded word. A quote after a backslash
                           // just joins the word.
                           if (!word.ToString().EndsWith("\\"))
                           {
                                   pending = JString.Concat(pending, word);
                                   Helpers.AppendEncodedWords(output, JString.Create(pending.ToString()), charset, previousCharset, maxLineLength);
                                   pending = EmptyString;
                                   Helpers.AppendEncodedWords(output, JString.Create("\""), DefaultEncoding, charset, maxLineLength);
                                   JString reset = (DefaultEncoding);
                                   previousCharset = (reset);
                                   charset = (reset);
                                   wordCharset = (reset);
                                   word = (EmptyString);
                           } else
                           {
                                   word = JString.Create(JString.ToNative(word) + ch);
                           }
                   } else
                   {
                           // When a character needs a non-plain charset other than the run's, the
                           // pending text is flushed in the old charset. The current word,
                           // including any ASCII characters already in it, then moves into the new
                           // run. A character that needs only DefaultEncoding never ends a
                           // non-plain run.
                           JString selected = Helpers.SelectCharset(ch, charsets);
                           if (!selected.EqualsString(JString.ToNative(wordCharset)))
                           {
                                   if (selected.EqualsString(JString.ToNative(charset)))
                                   {
                                           wordCharset = selected;
                                   } else
                                   if (!selected.EqualsString(JString.ToNative(DefaultEncoding)))
                                   {
                                           Helpers.AppendEncodedWords(output, JString.Create(pending.ToString()), charset, previousCharset, maxLineLength);
                                           pending = EmptyString;
                                           previousCharset = charset;
                                           wordCharset = charset = selected;
                                   }
                           }
                           word = JString.Create(JString.ToNative(word) + ch);
                   }
           }
           // The final word joins pending and the last run is written.
           pending = JString.Concat(pending, word);
           Helpers.AppendEncodedWords(output, JString.Create(pending.ToString()), charset, previousCharset, maxLineLength);
           JString result = Helpers.ToAsciiString(output.ToArray());
           return(result);
   }
   /// <summary>
   /// In mode 0 the header comes back unchanged. Otherwise a first pass decodes encoded words of
   /// the form =?charset?encoding?text?=, and a second pass converts ISO-2022-JP escape runs in the
   /// result.
   /// </summary>
   internal JString DecodeHeader(JString value) {
           JString decoded;
           JString result;
           int position;
           int last;
           if (this.mode == 0)
           {
                   return(value);
           }
           decoded = EmptyString;
           position = 0;
           while (true)
           {
                   // Text before each encoded word is copied as is; position then points at the
                   // word's closing ?=.
                   int start = value.IndexOf("=?", position);
                   if (start == -1)
                   {
                           break;
                   }
                   start += 2;
                   int end = value.IndexOf("?=", start);
                   if (end == -1) {
                           break;
                   }
                   decoded = JString.Concat(decoded, JString.Create(value.Substring(position, start - 2)));
                   position = end;
                   int charsetEnd = value.IndexOf("?", start);
                   // A ? that turns out to be the start of the closing ?= means the charset or
                   // encoding part is missing, and decoding stops there.
                   if (charsetEnd == position) {
                           break;
                   }
                   JString charset = JString.Create(value.Substring(start, charsetEnd));
                   ++charsetEnd;
                   int encodingEnd = value.IndexOf("?", charsetEnd);
                   if (encodingEnd == position) {
                           break;
                   }
                   JString encoding = JString.Create(value.Substring(charsetEnd, encodingEnd));
                   ++encodingEnd;
                   JString text = JString.Create(value.Substring(encodingEnd, position));
                   try
                   {
                           NetCode decoder = new NetCode(null, new Object());
                           decoder.SetEncodedData(Helpers.ToAsciiBytes(text));
                           // Encoding B, in either case, selects NetCode format 1, and anything
                           // else selects format 2. A word that fails to decode, including one
                           // with an unknown charset, is left out of the result.
                           decoder.SetFormat(encoding.EqualsIgnoreCase("b") ? 1 : 2);
                           decoder.SetMode(3);
                           decoded = JString.Concat(decoded, Helpers.GetString(decoder.GetDecodedData(), charset));
                   }
                   catch (Exception)
                   {
                   }
                   // Skips ?= and one following space, so a single space between two adjacent
                   // encoded words does not appear in the output.
                   position += 2;
                   if (value.IndexOf("\x20", position) == position) {
                           ++position;
                   }
           }
           // Whatever follows the last handled word, or the rest of the text after a break, is
           // copied unchanged.
           decoded = JString.Concat(decoded, JString.Create(value.Substring(position)));
           result = EmptyString;
           last = 0;
           while (true)
           {
                   // Finds runs that open with ESC $ @ (searched first) or ESC $ B and close with
                   // ESC ( B or ESC ( J. Each run, closing sequence included, is decoded through
                   // ASCII bytes as ISO-2022-JP, and the text between runs is copied. A run with
                   // no closing sequence stops the scan.
                   int start = decoded.IndexOf("\u001B$@", last);
                   if (start == -1) {
                           start = decoded.IndexOf("\u001B$B", last);
                   }
                   if (start == -1) {
                           break;
                   }
                   int end = decoded.IndexOf("\u001B(B", start);
                   if (end == -1)
                   {
                           end = decoded.IndexOf("\u001B(J", start);
                   }
                   if (end == -1) {
                           break;
                   }
                   end += 3;
                   result = JString.Concat(result, JString.Create(decoded.Substring(last, start)));
                   last = end;
                   try
                   {
                           // A run that fails to decode is dropped, because last has already moved
                           // past it.
                           result = JString.Concat(result, Helpers.GetString(Helpers.ToAsciiBytes(JString.Create(decoded.Substring(start, end))), Iso2022Jp));
                   }
                   catch (Exception)
                   {
                   }
           }
           if (last < decoded.Length()) result = JString.Concat(result, JString.Create(decoded.Substring(last)));
           return(result);
   }

   /// <summary>
   /// Decodes the bytes with the text charset when one is set, and with Encoding.Default otherwise.
   /// </summary>
   internal JString DecodeText(byte[] data, int offset, int count) {

           JString text = (textCharset != null && textCharset.Length() > 0 ? GetString(data, offset, count, textCharset) : Helpers.ToDefaultString(data));

           return(text);
   }
   internal JString DecodeText(byte[] data) {

           JString text = (textCharset != null && textCharset.Length() > 0 ? GetString(data, textCharset) : Helpers.ToDefaultString(data));

           return(text);
   }
   /// <summary>
   /// Uses the MIME charset when one is set, otherwise Encoding.Default. An unknown charset name
   /// surfaces as BribeNexException from GetBytes.
   /// </summary>
   internal byte[] EncodeText(JString text) {

           byte[] data = (mimeCharset != null && mimeCharset.Length() > 0 ? GetBytes(JString.ToNative(text), JString.ToNative(mimeCharset)) : ToDefaultBytes(text));

           return(data);
   }

   /// <summary>
   /// Acts only when a text charset is set, which excludes mode 0. "charset" is matched
   /// case-insensitively, and the text after it and "=", up to the next semicolon, is trimmed and
   /// unquoted. For text/plain; charset="iso-8859-1"; format=flowed this gives iso-8859-1, which
   /// replaces the text charset.
   /// </summary>
   internal void SetCharsetFromContentType(JString contentType) {

           if (textCharset == null)
           {
                   return;
           }
           int index = contentType.ToLower().IndexOf("charset");
           if (index == -1) return;
           index = contentType.IndexOf("=", index);
           if (index == -1) return;
           ++index;
           int end = contentType.IndexOf(";", index);
           textCharset = JString.Create(end == -1 ? contentType.Substring(index) : contentType.Substring(index, end));
           textCharset = textCharset.Trim();
           if (textCharset.StartsWith("\""))
           {
                   textCharset = JString.Create(textCharset.Substring(1));
           }
           if (textCharset.EndsWith("\""))
           {
                   textCharset = JString.Create(textCharset.Substring(0, textCharset.Length() - 1));
           }
   }

   /// <summary>
   /// Applies SMTP-style dot-stuffing: a leading dot and every dot after a line feed is doubled, so
   /// "a\n.b" becomes "a\n..b". Matching on "\n." alone covers lines that end in CRLF as well as
   /// bare LF.
   /// </summary>
   internal static ByteBuffer DotStuff(ByteBuffer data) {

           int start = 0;
           int found = 0;
           byte[] dot = ToAsciiBytes(JString.Create("."));
           byte[] lineDot = ToAsciiBytes(JString.Create("\n."));

           ByteBuffer output = new ByteBuffer();

           if (data.IndexOf(dot) == 0)
           {
                   output.Append(dot).Append(dot);
                   start = 1;
           }
           // start moves past the matched line feed and dot, which have already been written along
           // with the extra dot.
           while ((found = data.IndexOf(lineDot, start)) > 0)
           {
                   output.Append(data.Slice(start, found)).Append(lineDot).Append(dot);
                   start = found + 2;
           }
           ByteBuffer result = output.Append(data.Slice(start, data.Length()));
           return(result);
   }

   /// <summary>
   /// Lets callers use EmptyString or EmptyBytes in place of null.
   /// </summary>
   internal static JString NotNull(JString value) {

           JString result = (value == null ? EmptyString : value);
           return(result);
   }
   internal static byte[] NotNull(byte[] value) {

           byte[] result = (value == null ? EmptyBytes : value);
           return(result);
   }
   /// <summary>
   /// Null gives the shared EmptyBytes array rather than a new one.
   /// </summary>
   internal static byte[] Copy(byte[] value) {

           byte[] result = (value == null ? EmptyBytes : Helpers.Copy(value, 0, value.Length));
           return(result);
   }
   /// <summary>
   /// Clamps offset and count to the array. For a 5-byte array, offset 3 with count 10 copies 2
   /// bytes, and offset 7 copies none. A negative count copies nothing, and null returns
   /// EmptyBytes.
   /// </summary>
   internal static byte[] Copy(byte[] value, int offset, int count) {

           byte[] result;
           if (value == null) return EmptyBytes;
           if (offset < 0) offset = 0;
           else if (offset > value.Length) offset = value.Length;
           if (count < 0) count = 0;
           if (offset + count > value.Length) count = value.Length - offset;
           result = new byte[count];
           System.Array.Copy(value, offset, result, 0, count);
           return(result);
   }

   /// <summary>
   /// Null gives EmptyBytes; anything else is converted with Encoding.Default.
   /// </summary>
   internal static byte[] ToBytesOrEmpty(JString value) {

           byte[] result = (value == null ? EmptyBytes : ToDefaultBytes(value));
           return(result);
   }
   /// <summary>
   /// Strips every trailing CR and LF and adds one CRLF, so "abc\n\r\n" becomes "abc\r\n". Null,
   /// empty or all-CR/LF input gives EmptyString.
   /// </summary>
   internal static JString WithSingleCrLf(JString value) {
           if (value == null || value.Length() == 0)
           {
                   return EmptyString;
           }
           for (int i = value.Length() - 1; i >= 0; --i)
           {
                   if (value.CharAt(i) != '\r' && value.CharAt(i) != '\n')
                   {
                           return(JString.Concat(JString.Create(value.Substring(0, i + 1)), CrLf));
                   }
           }
           return EmptyString;
   }

   /// <summary>
   /// The text goes through Encoding.Default on the way in and on the way out of Decode.
   /// </summary>
   internal static JString DecodeToString(int format, JString value) {

           JString result = Helpers.ToDefaultString(Helpers.Decode(format, ToDefaultBytes(value)));
           return(result);
   }
   internal static byte[] Decode(int format, byte[] data) {
           byte[] result = Helpers.Decode(format, data, 0, data.Length);

           return(result);
   }
   /// <summary>
   /// A BribeNexException from decoding yields EmptyBytes; any other exception propagates.
   /// </summary>
   internal static byte[] Decode(int format, byte[] data, int offset, int count) {
           NetCode decoder = new NetCode(null, new Object());
           decoder.SetEncodedData(data, offset, count);
           decoder.SetFormat(format);
           try
           {
                   decoder.Decode();
           }
           catch (BribeNexException)
           {
                   return EmptyBytes;
           }

           return decoder.GetDecodedData();

   }

   internal static JString EncodeToString(int format, JString value) {

           JString result = Helpers.ToDefaultString(Helpers.Encode(format, ToDefaultBytes(value)));
           return(result);
   }
   internal static byte[] Encode(int format, byte[] data) {

           byte[] result = Helpers.Encode(format, data, 0, data.Length);

           return(result);
   }
   /// <summary>
   /// As with Decode, a BribeNexException yields EmptyBytes and other exceptions propagate;
   /// EncodeToString wraps this with Encoding.Default on both sides.
   /// </summary>
   internal static byte[] Encode(int format, byte[] data, int offset, int count) {
           NetCode encoder = new NetCode(null, new Object());
           encoder.SetDecodedData(data, offset, count);
           encoder.SetFormat(format);
           try
           {
                   encoder.Encode();
           }
           catch (BribeNexException)
           {
                   return EmptyBytes;
           }

           return encoder.GetEncodedData();

   }

   /// <summary>
   /// Packs count bytes into an int: little-endian {0x34, 0x12} and big-endian {0x12, 0x34} both
   /// give 0x1234.
   /// </summary>
   internal static int ReadInt(byte[] data, int offset, int count, bool littleEndian) {
           int value = 0;
           if (littleEndian)
           {
                   for (int i = 0; i < count; i++, offset++)
                   {
                           value |= (data[offset] & 255) << (8 * i);
                   }
           } else
           {
                   while (count-- > 0)
                   {
                           value = value << 8 | (data[offset++] & 255);
                   }
           }
           return(value);
   }

   internal static int ReadIntBigEndian(byte[] data, int offset, int count) {
           int value = Helpers.ReadInt(data, offset, count, false);
           return(value);
   }

   /// <summary>
   /// Accumulates in a ulong before the final cast, so {0x01, 0x02} gives 258.
   /// </summary>
   internal static long ReadLongBigEndian(byte[] data, int offset, int count) {

           ulong value = 0;
           while (count-- > 0)
           {
                   value = value << 8 | ((uint) (data[offset++] & 255));
           }
           long result = (long) value;

           return(result);
   }

   /// <summary>
   /// Any parse failure or negative value ends in BribeNexException(202), and the inner exception
   /// is discarded.
   /// </summary>
   internal static int ParseNonNegative(JString value) {
           try
           {
                   int result = int.Parse(JString.ToNative(value));
                   if (result >= 0) {
                           return(result);
                   }
           }
           catch (Exception)
           {
           }
           throw new BribeNexException(202);
   }

   /// <summary>
   /// The loop drops high bytes that are zero, keeping at least one, then writes the kept bytes
   /// least significant first. 0x1234 gives {0x34, 0x12}, 0 gives {0x00}, and any negative value
   /// keeps all 4 bytes.
   /// </summary>
   internal static byte[] ToMinimalBytes(int value) {
           int length = 4;
           for (uint mask = unchecked((uint) 0xff000000); length > 1 && (unchecked((long) mask) & value) == 0; --length, mask >>= 8) {}
           byte[] result = new byte[length];
           int i = 0;
           while (i < length)
           {
                   result[i++] = (byte) value;
                   value >>= 8;
           }
           return(result);
   }

   /// <summary>
   /// Writes the low length bytes most significant first, with length capped at 4, so
   /// ToBytes(0x1234, 3) gives {0x00, 0x12, 0x34}.
   /// </summary>
   internal static byte[] ToBytes(int value, int length) {
           if (length > 4)
                   length = 4;
           byte[] result = new byte[length];
           int i = 0;
           while (i < length)
           {
                   result[length - (i++) - 1] = (byte) (value & 0xff);
                   value >>= 8;
           }
           return(result);
   }

   /// <summary>
   /// Reads big-endian like ReadIntBigEndian, but count is capped at 4 and at the end of data. For
   /// {1, 2, 3}, offset 1 with count 5 reads 2 bytes and returns 0x0203.
   /// </summary>
   internal static int ReadIntClamped(byte[] data, int offset, int count) {
           if (count > 4) count = 4;
           if ((offset + count) > data.Length) count = data.Length - offset;
           int value = 0;
           for (int i = offset; i < offset + count; i++)
           {
                   value = (value << 8) | (data[i] & 0xff);
           }
           return value;
   }

   /// <summary>
   /// Produces two lowercase hex digits: 10 gives "0a" and 255 gives "ff". Longer hex keeps its
   /// first two digits, so -1, formatted as "ffffffff", gives "ff".
   /// </summary>
   internal static JString ToHexByte(int value) {
           try
           {
                   JString hex = JString.Create(Helpers.ToHex(value).ToLower());
                   return(hex.Length() > 2 ? JString.Create(hex.Substring(0, 2)) : hex.Length() < 2 ? JString.Concat(JString.Create("0"), hex) : hex);

           }
           catch (Exception)
           {
                   throw new BribeNexException(202);
           }
   }

   /// <summary>
   /// Produces space-separated pairs, such as "0a ff" for {0x0A, 0xFF}, with no trailing space;
   /// null gives EmptyString.
   /// </summary>
   internal static JString ToHexString(byte[] data) {
           if (data == null) return EmptyString;
           JStringBuilder builder = new JStringBuilder();
           for (int i = 0; i < data.Length; ++i)
           {
                   builder.Append(JString.ToNative(Helpers.ToHexByte(data[i])));
                   if (i < data.Length - 1) builder.Append("\x20");
           }
           return builder.ToJString();

   }

   /// <summary>
   /// Takes an end index instead of a length, so ("abcdef", 1, 4) gives "bcd".
   /// </summary>
   public static string Substring(string value, int start, int end)
   {
           string result = value.Substring(start, end - start);
           return result;
   }

   /// <summary>
   /// Any failure, including an unknown charset name or a bad range, is wrapped in
   /// BribeNexException.
   /// </summary>
   internal static JString GetString(byte[] data, int offset, int count, JString charset) {
           try
           {
                   return(JString.Create(System.Text.Encoding.GetEncoding(JString.ToNative(charset)).GetString(data, offset, count)));

           } catch(Exception error)
           {
                   throw new BribeNexException(error);
           }
   }
   internal static JString GetString(byte[] data, JString charset) {
           try
           {
                   // A null or empty charset falls back to ASCII. Unknown charsets surface as
                   // BribeNexException.
                   System.Text.Encoding encoding = (charset == null || charset.Length() == 0 ? System.Text.Encoding.ASCII : System.Text.Encoding.GetEncoding(JString.ToNative(charset)));
                   return(JString.Create(encoding.GetString(data, 0, data.Length)));

           } catch(Exception error)
           {
                   throw new BribeNexException(error);
           }
   }
   /// <summary>
   /// Encoding.Default depends on the runtime and the system, so these results can differ between
   /// machines.
   /// </summary>
   internal static JString ToDefaultString(byte[] data) {

           JString result = new JString(System.Text.Encoding.Default.GetString(data, 0, data.Length));
           return(result);
   }
   internal static JString ToDefaultString(byte[] data, int offset, int count) {
           JString result = new JString(System.Text.Encoding.Default.GetString(data, offset, count));
           return(result);
   }
   /// <summary>
   /// The .NET ASCII encoding turns bytes above 0x7F into '?'.
   /// </summary>
   internal static JString ToAsciiString(byte[] data) {
           JString result = new JString(System.Text.Encoding.ASCII.GetString(data, 0, data.Length));
           return result;
   }
   internal static JString ToAsciiString(byte[] data, int offset, int count) {
           JString result = new JString(System.Text.Encoding.ASCII.GetString(data, offset, count));
           return(result);
   }
   internal static JString ToUtf8String(byte[] data) {

           JString result = Helpers.ToUtf8String(data, 0, data.Length);
           return result;

   }
   internal static JString ToUtf8String(byte[] data, int offset, int count) {
           JString result = new JString(System.Text.Encoding.UTF8.GetString(data, offset, count));
           return(result);
   }
   /// <summary>
   /// Takes plain strings, and any failure from GetEncoding or GetBytes is wrapped in
   /// BribeNexException.
   /// </summary>
   internal static byte[] GetBytes(string text, string charset) {
           try
           {
                   return(System.Text.Encoding.GetEncoding(charset).GetBytes(text));
           } catch(Exception error)
           {
                   throw new BribeNexException(error);
           }
   }
   internal static byte[] ToDefaultBytes(JString value) {
           byte[] result = System.Text.Encoding.Default.GetBytes(JString.ToNative(value));
           return(result);
   }
   internal static byte[] ToAsciiBytes(JString value) {
           byte[] result = System.Text.Encoding.ASCII.GetBytes(JString.ToNative(value));
           return(result);
   }
   internal static byte[] ToUtf8Bytes(JString value) {
           byte[] result = System.Text.Encoding.UTF8.GetBytes(JString.ToNative(value));
           return(result);
   }
   /// <summary>
   /// Produces uppercase hex without padding: 255 gives "FF" and 10 gives "A".
   /// </summary>
   internal static JString ToHex(int value) {

           JString result = JString.Create((value).ToString("X"));
           return(result);
   }
   /// <summary>
   /// Accepts hex digits only, with no 0x prefix, so "1F" gives 31. Parse errors are not caught
   /// here.
   /// </summary>
   internal static long ParseHex(string value) {

           long result = long.Parse(value, System.Globalization.NumberStyles.HexNumber);
           return(result);
   }


           /// <summary>
           /// Runs after the static field initializers, so DefaultEncoding already holds its value
           /// when it and UsAscii go into the default header charset list.
           /// </summary>
           static Helpers() {
                defaultMimeCharsets.Add(DefaultEncoding);
                defaultMimeCharsets.Add(UsAscii);
   }

}

}
