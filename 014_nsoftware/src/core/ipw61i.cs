/*
 * Builds and parses MIME multipart messages. Part state is kept in parallel arrays indexed by part
 * number. The extra row at index maxParts holds the whole message's header text, data and fields.
 * Every operation goes through Run. Decoding (1 from a file path, 2 from bytes) scans the source
 * once with h4, recording each part's header fields, byte offset and length; part bodies are
 * decoded later, on request, by DecodePart. Encoding (3 to a file, 4 to bytes) rebuilds the
 * headers and streams each part through the shared codec in WriteMessage, and operation 5 clears
 * everything. Field setters regenerate a row's header text through BuildHeaders, so editing a
 * field replaces any raw header text stored in that row before.
 */
using System;
using System.Collections;
namespace nsoftware.core {
    /// <summary>
    /// Relies on two base members: base.q, which is passed to ReadToEnd and whose ar method wraps
    /// header lines at 70, and base.s, which is used around the busy check in Run and handed to
    /// each ProgressInputStream.
    /// </summary>
    internal class ipw61i : ipw61b6 {
        /// <summary>
        /// When true, WriteMessage writes the message row's header text before the first delimiter.
        /// It is set through the IncludeHeaders setting and is false by default.
        /// </summary>
        private bool includeHeaders;
        /// <summary>
        /// Cursor into headerText, shared by NextHeaderName and ReadHeaderValue. c7 resets it to
        /// zero before parsing each header block.
        /// </summary>
        private int headerPos;
        /// <summary>
        /// Header block being parsed. Run seeds it from the message row before a decode, so message
        /// headers that are already present are used as they are and are not read from the source.
        /// h4 then sets it for each part before calling c7.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s headerText;
        private nsoftware.core.j2cs.ipw61s headerName;
        private nsoftware.core.j2cs.ipw61s headerValue;
        /// <summary>
        /// Message-row data captured at the start of a decode. For operation 1, ipw61b2.h turns it
        /// into the path that is opened; for operation 2 it is the message bytes themselves.
        /// DecodePart reopens it later to read one part's byte range.
        /// </summary>
        private byte[] sourceData;
        /// <summary>
        /// Sum of all part sizes plus one. WritePart divides by it to give each part its share of
        /// the 0 to 100 progress range.
        /// </summary>
        private long totalSize;
        /// <summary>
        /// Progress value reached so far while writing. Each WritePart advances it by that part's
        /// share.
        /// </summary>
        private int progressPos;
        /// <summary>
        /// Shared ipw61c3 instance. DecodePart and WritePart set its g input and h output for one
        /// part and clear both in their finally blocks; ed also uses it to derive generated
        /// boundaries. Because of this sharing, only one of these calls can use it at a time.
        /// </summary>
        private ipw61c3 codec = new ipw61c3(null, new object());
        /// <summary>
        /// Nonzero while Run is executing an operation. A second Run started during that time
        /// throws ipw61db(284) instead of sharing the part arrays.
        /// </summary>
        private int busyOperation = 0;
        /// <summary>
        /// Code of the last operation Run executed, recorded even when it failed. The getters
        /// decode part bodies lazily only when this is 1 or 2.
        /// </summary>
        private int lastOperation = 0;
        /// <summary>
        /// Boundary text without the leading dashes. It is empty until it is parsed from headers,
        /// set through u, or generated by ed.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s boundary = nsoftware.core.j2cs.ipw61s.e("");
        private nsoftware.core.j2cs.ipw61s boundaryPrefix = nsoftware.core.j2cs.ipw61s.e("boundary");
        /// <summary>
        /// Number of parts in use. Valid part indices are 0 to partCount minus 1.
        /// </summary>
        private int partCount = 0;
        /// <summary>
        /// Index of the message row, and the limit on parts. The arrays below hold maxParts plus
        /// one rows, so with the default 100 the rows are 0 to 99 for parts and 100 for the
        /// message.
        /// </summary>
        private int maxParts = 100;
        private long[] partOffsets = new long[101];
        private long[] partLengths = new long[101];
        private byte[][] partData = new byte[101][];
        /// <summary>
        /// Ten columns per row: 0 raw header text, 1 content type, 2 content-type parameters, 3
        /// Content-Id, 4 disposition, 5 disposition parameters, 6 transfer encoding, 7 file name, 8
        /// name, 9 file path on disk.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s[][] partFields = CreateFieldTable(101, 10);
        /// <summary>
        /// The position in this array is the encoding number used by hl, dg, c6 and the switches in
        /// DecodePart and WritePart. Numbers 1 and 2 get coded by the codec; every other number is
        /// copied unchanged. Reordering the array changes how parts are coded.
        /// </summary>
        private static nsoftware.core.j2cs.ipw61s[] encodings = new nsoftware.core.j2cs.ipw61s[] { nsoftware.core.j2cs.ipw61s.e("7bit"),
            nsoftware.core.j2cs.ipw61s.e("quoted-printable"),
            nsoftware.core.j2cs.ipw61s.e("base64"),
            nsoftware.core.j2cs.ipw61s.e("8bit"),
            nsoftware.core.j2cs.ipw61s.e("binary")};
        /// <summary>
        /// Set once per process from ipw61v.a(). ed increments it for each boundary it generates,
        /// so successive boundaries start from different seeds.
        /// </summary>
        private static int boundarySeed = (int)nsoftware.core.j2cs.ipw61v.a();
        /// <summary>
        /// Maps a file extension to a pair of content type and transfer encoding. ia uses it when a
        /// file path is attached to a part whose encoding and content type are both unset.
        /// </summary>
        private static System.Collections.Hashtable extensionTypes = CreateExtensionTypes();
        /// <summary>
        /// Selects the Content-Type layout in BuildHeaders. When false, the parameters go on a
        /// folded continuation line and the header is wrapped at 70; when true, they are joined
        /// with "; " on one unwrapped line.
        /// </summary>
        private bool singleLineContentType = false;
        /// <summary>
        /// When true, the first delimiter WriteMessage writes is preceded by ipw61bp.g, like every
        /// later delimiter. When false, the message starts directly with "--" and the boundary.
        /// </summary>
        private bool boundaryLineBreak = true;
        /// <summary>
        /// Passed to ipw61t.c whenever DecodePart decodes a part to a file. It is set through q or
        /// the TempFilePath setting.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s tempFilePath = ipw61bp.d;
        /// <summary>
        /// Receives progress through dj. It stays null when the constructor is given an owner that
        /// is not an ipw61ay.
        /// </summary>
        private ipw61ay owner = null;
        /// <summary>
        /// Takes the owner only if it is an ipw61ay, then clears every row through eb so all ten
        /// columns start out as text objects rather than null.
        /// </summary>
        public ipw61i(Object owner, Object state) : base(state) {
            if (owner is ipw61ay) {
                this.owner = (ipw61ay)(owner);
            }
            this.eb();
        }
        /// <summary>
        /// Builds the shared extension table once, for the static field. Each value is a
        /// two-element array whose first element is the content type and whose second is one of the
        /// encodings entries.
        /// </summary>
        private static Hashtable CreateExtensionTypes() {
            Hashtable table = new Hashtable();
            nsoftware.core.j2cs.ipw61s htmlType = nsoftware.core.j2cs.ipw61s.e("plain/html");
            nsoftware.core.j2cs.ipw61s textType = nsoftware.core.j2cs.ipw61s.e("plain/text");
            nsoftware.core.j2cs.ipw61s jpgType = nsoftware.core.j2cs.ipw61s.e("image/jpg");
            nsoftware.core.j2cs.ipw61s gifType = nsoftware.core.j2cs.ipw61s.e("image/gif");
            nsoftware.core.j2cs.ipw61s bmpType = nsoftware.core.j2cs.ipw61s.e("image/bmp");
            nsoftware.core.j2cs.ipw61s streamType = nsoftware.core.j2cs.ipw61s.e("application/stream");
            nsoftware.core.j2cs.ipw61s[] htmEntry = new nsoftware.core.j2cs.ipw61s[] { htmlType, encodings[1] };
            nsoftware.core.j2cs.ipw61s[] txtEntry = new nsoftware.core.j2cs.ipw61s[] { textType, encodings[1] };
            nsoftware.core.j2cs.ipw61s[] jpgEntry = new nsoftware.core.j2cs.ipw61s[] { jpgType, encodings[2] };
            nsoftware.core.j2cs.ipw61s[] gifEntry = new nsoftware.core.j2cs.ipw61s[] { gifType, encodings[1] };
            nsoftware.core.j2cs.ipw61s[] bmpEntry = new nsoftware.core.j2cs.ipw61s[] { bmpType, encodings[1] };
            nsoftware.core.j2cs.ipw61s[] exeEntry = new nsoftware.core.j2cs.ipw61s[] { streamType, encodings[2] };
            // Keys are lower case, and the default Hashtable comparer is case-sensitive. An
            // extension such as "TXT" therefore finds no entry, and ia keeps
            // application/octet-stream with encoding 2.
            table.Add("htm", htmEntry);
            table.Add("txt", txtEntry);
            table.Add("jpg", jpgEntry);
            table.Add("gif", gifEntry);
            table.Add("bmp", bmpEntry);
            table.Add("exe", exeEntry);
            Hashtable result = table;
            return result;
        }
        /// <summary>
        /// Allocates a jagged array of rows by columns. Its cells start as null; dc later fills
        /// them with empty text.
        /// </summary>
        private static nsoftware.core.j2cs.ipw61s[][] CreateFieldTable(int rows,
          int columns) {
            nsoftware.core.j2cs.ipw61s[][] table = new nsoftware.core.j2cs.ipw61s[
              rows][];
            for (int row = 0; row < rows; row++) {
                table[row] = new nsoftware.core.j2cs.ipw61s[columns];
            }
            nsoftware.core.j2cs.ipw61s[][] result = table;
            return result;
        }
        /// <summary>
        /// Gets or applies the settings TempFilePath, MaxParts, IncludeHeaders and
        /// SpaceAroundBoundary by name. When setting.b() is false the value from the setting is
        /// applied and ipw61bp.d is returned; otherwise the current value is returned as text. Any
        /// name not listed falls through to the base class.
        /// </summary>
        protected internal override nsoftware.core.j2cs.ipw61s c9(
          ipw61en setting) {
            nsoftware.core.j2cs.ipw61s result;
            if (setting.a(nsoftware.core.j2cs.ipw61s.e("TempFilePath"))) {
                if (!setting.b()) {
                    try {
                        // Failures while applying a value are rethrown wrapped in ipw61bn, so
                        // callers of the settings see a single exception type.
                        this.q(setting.d());
                        result = ipw61bp.d;
                    } catch (Exception ex) {
                        throw new ipw61bn(ex);
                    }
                } else {
                    result = this.em();
                }
            }
            else if (setting.a(nsoftware.core.j2cs.ipw61s.e("MaxParts"))) {
                if (!setting.b()) {
                    try {
                        // Applying MaxParts goes through c3, which reallocates every array and
                        // clears every part and the message row.
                        this.c3(setting.c());
                        result = ipw61bp.d;
                    } catch (Exception ex) {
                        throw new ipw61bn(ex);
                    }
                } else {
                    // The integer is turned into text by concatenating it with ipw61bp.d.
                    result = nsoftware.core.j2cs.ipw61s.e(string.Concat(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d), this.en()));
                }
            } else if (setting.a(nsoftware.core.j2cs.ipw61s.e("IncludeHeaders"))) {
                if (!setting.b()) {
                    this.includeHeaders = setting.e();
                    result = ipw61bp.d;
                } else {
                    result = nsoftware.core.j2cs.ipw61s.e(string.Concat(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d), this.includeHeaders));
                }
            } else if (setting.a(nsoftware.core.j2cs.ipw61s.e("SpaceAroundBoundary"))) {
                // Accepted for both get and set. Nothing in this class reads or stores it.
                result = ipw61bp.d;
            }
            else {
                // Names not recognised here are resolved by ipw61b6.
                result = base.c9(setting);
            }
            return result;
        }
        /// <summary>
        /// Resizes storage to count plus one rows, so the message row moves to index count. For
        /// example, a count of 5 gives arrays of length 6, with rows 0 to 4 for parts and row 5 for
        /// the message. Everything stored before is discarded by eb.
        /// </summary>
        internal void c3(int count) {
            this.maxParts = count;
            this.partOffsets = new long[count + 1];
            this.partLengths = new long[count + 1];
            this.partData = new byte[count + 1][];
            this.partFields = CreateFieldTable(count + 1, 10);
            this.eb();
        }
        internal int en() {
            int result = this.maxParts;
            return result;
        }
        /// <summary>
        /// Resets one row: all ten columns become empty text, the data becomes ipw61bp.b, and the
        /// offset and length become zero. Setting column 6 again after the loop leaves the same
        /// empty value.
        /// </summary>
        internal void dc(int index) {
            for (int column = 0; column < 10; column++) {
                this.partFields[index][column] = nsoftware.core.j2cs.ipw61s.e("");
            }
            this.partData[index] = ipw61bp.b;
            this.partOffsets[index] = this.partLengths[index] = 0L;
            this.partFields[index][6] = nsoftware.core.j2cs.ipw61s.e("");
        }
        /// <summary>
        /// Clears the boundary and every row from 0 through maxParts, including the message row. It
        /// does not change partCount.
        /// </summary>
        internal void eb() {
            this.boundary = ipw61bp.d;
            for (int index = 0; index <= this.maxParts; index++) {
                this.dc(index);
            }
            this.partFields[this.maxParts][6] = nsoftware.core.j2cs.ipw61s.e("");
        }
        /// <summary>
        /// Runs operation 1: parse a message read from the file whose path is held in the message
        /// row's data.
        /// </summary>
        public void el() {
            this.dd(1);
        }
        /// <summary>
        /// Runs operation 2: parse a message held as bytes in the message row's data.
        /// </summary>
        public void ek() {
            this.dd(2);
        }
        /// <summary>
        /// Runs operation 3: write the message to the file whose path is held in the message row's
        /// data.
        /// </summary>
        public void ep() {
            this.dd(3);
        }
        /// <summary>
        /// Runs operation 4: write the message into memory and store the bytes as the message row's
        /// data.
        /// </summary>
        public void ec() {
            this.dd(4);
        }
        /// <summary>
        /// Runs operation 5, which only clears every row through eb, while still holding the busy
        /// guard in Run.
        /// </summary>
        public void ej() {
            this.dd(5);
        }
        /// <summary>
        /// Stores the temporary-file path after passing it through ipw61b2.x.
        /// </summary>
        public void q(nsoftware.core.j2cs.ipw61s path) {
            this.tempFilePath = ipw61b2.x(path);
        }
        public nsoftware.core.j2cs.ipw61s em() {
            nsoftware.core.j2cs.ipw61s result = this.tempFilePath;
            return result;
        }
        public nsoftware.core.j2cs.ipw61s ef() {
            nsoftware.core.j2cs.ipw61s result = this.boundary;
            return result;
        }
        /// <summary>
        /// Sets the boundary directly. A null value becomes ipw61bp.d, which lets ed or the next
        /// parse supply a new one.
        /// </summary>
        public void u(nsoftware.core.j2cs.ipw61s value) {
            this.boundary = value != null ? value : ipw61bp.d;
        }
        /// <summary>
        /// Returns the message row's content type (column 1).
        /// </summary>
        public nsoftware.core.j2cs.ipw61s eh() {
            nsoftware.core.j2cs.ipw61s result = this.partFields[this.maxParts][1];
            return result;
        }
        /// <summary>
        /// Sets the message content type and regenerates the message header text, which discards
        /// any raw text set through s.
        /// </summary>
        public void t(nsoftware.core.j2cs.ipw61s value) {
            this.partFields[this.maxParts][1] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(this.maxParts);
        }
        public nsoftware.core.j2cs.ipw61s eo() {
            nsoftware.core.j2cs.ipw61s result = this.partFields[this.maxParts][2];
            return result;
        }
        /// <summary>
        /// Sets the message's content-type parameters. BuildHeaders then adopts a boundary="..."
        /// value found in them as the current boundary.
        /// </summary>
        public void r(nsoftware.core.j2cs.ipw61s value) {
            this.partFields[this.maxParts][2] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(this.maxParts);
        }
        /// <summary>
        /// Returns the message row's data. After a decode (last operation 1 or 2) the message body
        /// is decoded again on every call, and any ipw61bn raised while decoding yields ipw61bp.b
        /// instead of an exception.
        /// </summary>
        public byte[] ee() {
            byte[] result;
            if ((this.lastOperation != 2 && this.lastOperation != 1)) {
                result = this.partData[this.maxParts];
            }
            else {
                try {
                    this.DecodePart(this.maxParts, false);
                    result = this.partData[this.maxParts];
                } catch (ipw61bn) {
                    result = ipw61bp.b;
                }
            }
            return result;
        }
        /// <summary>
        /// Copies length bytes starting at offset into a new array, so later changes to the
        /// caller's buffer do not alter the stored message data.
        /// </summary>
        public void bu(byte[] buffer, int offset, int length) {
            byte[] copy = new byte[length];
            nsoftware.core.j2cs.ipw61v.b(buffer, offset, copy, 0, length);
            this.dy(copy);
        }
        /// <summary>
        /// Stores the array reference itself as the message data. Null becomes ipw61bp.b so later
        /// reads never see null.
        /// </summary>
        public void dy(byte[] data) {
            this.partData[this.maxParts] = data != null ? data : ipw61bp.b;
        }
        public nsoftware.core.j2cs.ipw61s ei() {
            nsoftware.core.j2cs.ipw61s result = this.partFields[this.maxParts][0];
            return result;
        }
        /// <summary>
        /// Stores raw message headers after NormalizeHeaders. No rebuild happens here, and
        /// WriteMessage calls BuildHeaders on the message row first, so this text is replaced
        /// before it is written.
        /// </summary>
        public void s(nsoftware.core.j2cs.ipw61s value) {
            this.partFields[this.maxParts][0] = value != null ? NormalizeHeaders(value) : ipw61bp.d;
        }
        /// <summary>
        /// Only indices 0 to partCount minus 1 count as parts. The message row at maxParts is never
        /// valid here, which keeps the part getters and setters off it.
        /// </summary>
        private bool IsValidPart(int index) {
            bool valid = ((index >= 0) && (index < this.partCount));
            return valid;
        }
        /// <summary>
        /// Used by every part setter, so writing outside the current part range throws
        /// ipw61db(280), while the getters return empty values instead.
        /// </summary>
        private void CheckPart(int index) {
            if (!this.IsValidPart(index)) {
                throw new ipw61db(280);
            }
        }
        /// <summary>
        /// Content-Id of a part (column 3), or ipw61bp.d for an index outside the part range.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s dh(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][3] : ipw61bp.d;
            return result;
        }
        /// <summary>
        /// Sets a part's Content-Id and regenerates that part's header text.
        /// </summary>
        public void ib(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][3] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(index);
        }
        /// <summary>
        /// Content type of a part (column 1), or ipw61bp.d for an index outside the part range.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s c8(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][1] : ipw61bp.d;
            return result;
        }
        public void ic(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][1] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(index);
        }
        /// <summary>
        /// Content-type parameters of a part (column 2). For parsed parts, the name parameter is
        /// also copied into column 8.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s db(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][2] : ipw61bp.d;
            return result;
        }
        public void ie(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][2] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(index);
        }
        /// <summary>
        /// Disposition value of a part (column 4), without its parameters.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s da(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][4] : ipw61bp.d;
            return result;
        }
        public void h8(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][4] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(index);
        }
        /// <summary>
        /// Disposition parameters of a part (column 5). This overload takes an index, unlike the
        /// settings method c9 above.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s c9(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][5] : ipw61bp.d;
            return result;
        }
        /// <summary>
        /// Replacing the parameters here does not update columns 7 or 8; only parsing does that.
        /// </summary>
        public void id(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][5] = value != null ? value : ipw61bp.d;
            this.BuildHeaders(index);
        }
        /// <summary>
        /// Looks up an encoding name in the encodings array with ipw61s.i. For example, "base64"
        /// gives 2, and an unrecognised or empty name gives 0, so it is copied unchanged.
        /// </summary>
        private static int EncodingIndex(nsoftware.core.j2cs.ipw61s name) {
            int index;
            for (index = 0; index < 5; index++) {
                if (encodings[index].i(nsoftware.core.j2cs.ipw61s.c(name))) {
                    int found = index;
                    return found;
                }
            }
            int fallback = 0;
            return fallback;
        }
        /// <summary>
        /// Returns -1 for an index outside the part range. Otherwise it returns the number of the
        /// part's encoding, which decides the codec path in DecodePart, WritePart and c6.
        /// </summary>
        public int dg(int index) {
            int result = this.IsValidPart(index) ? EncodingIndex(this.partFields[index][6]) : (-(1));
            return result;
        }
        /// <summary>
        /// Numbers outside 0 to 4 are clamped to 0. For example, 7 stores "7bit". The stored name
        /// is taken from encodings, so parsing it back gives the same number.
        /// </summary>
        public void hl(int index, int encoding) {
            this.CheckPart(index);
            if (encoding < 0 || encoding > 4) {
                encoding = 0;
            }
            this.partFields[index][6] = encodings[encoding];
            this.BuildHeaders(index);
        }
        /// <summary>
        /// Decodes one part's byte range from the decode source, either into memory (partData) or
        /// into a new temporary file whose path goes into column 9. The source is reopened on each
        /// call from sourceData, using the form recorded by lastOperation. Callers only invoke it
        /// after operation 1 or 2.
        /// </summary>
        private void DecodePart(int index, bool toFile) {
            nsoftware.core.j2cs.ipw61q input = null;
            try {
                switch (this.lastOperation) {
                    case 1: {
                        try {
                            // Operation 1 reopens the source file from the path held in
                            // sourceData.
                            input = new nsoftware.core.j2cs.ipw61l(nsoftware.core.j2cs.ipw61s.c(ipw61b2.h(this.sourceData)));
                        } catch (System.IO.FileNotFoundException) {
                            throw new ipw61e5(303, nsoftware.core.j2cs.ipw61s.l(
                                nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Could not open file \""), ipw61b2.h(this.partData[this.maxParts])),
                                nsoftware.core.j2cs.ipw61s.e("\".")));
                        }
                        break;
                    }
                    case 2: {
                        input = new nsoftware.core.j2cs.ipw61c(this.sourceData);
                        break;
                    }
                    default: {
                        break;
                    }
                }
                // LimitedInputStream limits reading to this part's byte range of the source.
                this.codec.g = new LimitedInputStream(input, this.partOffsets[index], this.partLengths[index]);
                // Stays null unless toFile is set; it is read back after decoding to obtain the
                // file's path.
                nsoftware.core.j2cs.ipw61t tempFile = null;
                if (toFile) {
                    try {
                        tempFile = nsoftware.core.j2cs.ipw61t.c(nsoftware.core.j2cs.ipw61s.c(this.tempFilePath));
                        this.codec.h = new nsoftware.core.j2cs.ipw61u(tempFile);
                    } catch (System.IO.IOException) {
                        throw new ipw61e5(306, nsoftware.core.j2cs.ipw61s.e("Could not create temporary file."));
                    }
                } else {
                    this.codec.h = new nsoftware.core.j2cs.ipw61e();
                }
                try {
                    // The encoding recorded while parsing decides the decoder. Number 1 uses
                    // codec.ek and number 2 uses codec.ey, while anything else is copied raw in
                    // 20000-byte chunks until the read returns zero or less.
                    switch (this.dg(index)) {
                        case 1: {
                            this.codec.ek();
                            break;
                        }
                        case 2: {
                            this.codec.ey();
                            break;
                        }
                        default: {
                            int count;
                            byte[] buffer = new byte[20000];
                            while ((count = this.codec.g.a(buffer)) > 0) {
                                this.codec.h.j(buffer, 0, count);
                            }
                            break;
                        }
                    }
                } catch (System.IO.IOException) {
                    throw new ipw61e5(304, nsoftware.core.j2cs.ipw61s.e("Could not write to file."));
                }
                // A file result is remembered in column 9, so df returns the same file on later
                // calls without decoding again.
                if (toFile) {
                    this.partFields[index][9] = nsoftware.core.j2cs.ipw61s.e(tempFile.h());
                }
                else {
                    this.partData[index] = ((nsoftware.core.j2cs.ipw61e)(this.codec.h)).d();
                }
            } finally {
                if (this.codec.g != null) {
                    try {
                        this.codec.g.w();
                    } catch (System.IO.IOException) {
                    }
                }
                if (this.codec.h != null) {
                    try {
                        this.codec.h.w();
                    } catch (System.IO.IOException) {
                    }
                }
                this.codec.g = null;
                this.codec.h = null;
            }
        }
        /// <summary>
        /// Returns a part's file path. If none is stored and the last operation was a decode, the
        /// part is decoded into a temporary file first; otherwise the result is empty text.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s df(int index) {
            nsoftware.core.j2cs.ipw61s fileName;
            nsoftware.core.j2cs.ipw61s result;
            if (!this.IsValidPart(index)) {
                result = nsoftware.core.j2cs.ipw61s.e("");
            }
            else {
                fileName = this.partFields[index][9];
                if (fileName.s() > 0) {
                    result = fileName;
                }
                else {
                    if ((this.lastOperation != 2 && this.lastOperation != 1)) {
                        result = nsoftware.core.j2cs.ipw61s.e("");
                    }
                    else {
                        this.DecodePart(index, true);
                        result = this.partFields[index][9];
                    }
                }
            }
            return result;
        }
        /// <summary>
        /// Attaches a file path to a part. When both the encoding and the content type are unset,
        /// it fills in defaults derived from the file: for example, "report.txt" gets plain/text
        /// with quoted-printable from the extension table, while an unknown extension keeps
        /// application/octet-stream and encoding 2. It then sets name, attachment disposition and
        /// filename.
        /// </summary>
        public void ia(int index, nsoftware.core.j2cs.ipw61s path) {
            this.CheckPart(index);
            this.partFields[index][9] = path != null ? path : ipw61bp.d;
            if (this.partFields[index][6].s() == 0 && this.partFields[index][1].s() == 0) {
                nsoftware.core.j2cs.ipw61s fileName = new nsoftware.core.j2cs.ipw61t(nsoftware.core.j2cs.ipw61s.c(path)).f();
                // hl and ic each rebuild the header text. The table lookup below then overwrites
                // columns 1 and 6 directly, and the later setters rebuild again with those values.
                this.hl(index, 2);
                this.ic(index, nsoftware.core.j2cs.ipw61s.e("application/octet-stream"));
                try {
                    // The extension is the text after the last '.'. Any exception during the
                    // lookup is swallowed, leaving the octet-stream defaults.
                    string extension = fileName.o(fileName.w('.') + 1);
                    nsoftware.core.j2cs.ipw61s[] entry;
                    if ((entry = (nsoftware.core.j2cs.ipw61s[])extensionTypes[extension]) != null) {
                        this.partFields[index][1] = entry[0];
                        this.partFields[index][6] = entry[1];
                    }
                } catch (Exception) {
                }
                // The order matters: @if sets the name and the content-type parameters, and ig
                // then builds the disposition parameters from both the name and the file name.
                this.@if(index, fileName);
                this.h8(index, nsoftware.core.j2cs.ipw61s.e("attachment"));
                this.ig(index, fileName);
            }
        }
        /// <summary>
        /// Returns a part's data. After a decode it runs DecodePart into memory on every call; for
        /// an index outside the part range it returns ipw61bp.b.
        /// </summary>
        public byte[] dk(int index) {
            byte[] result;
            if (!this.IsValidPart(index)) {
                result = ipw61bp.b;
            }
            else {
                if ((this.lastOperation != 2 && this.lastOperation != 1)) {
                    result = this.partData[index];
                }
                else {
                    this.DecodePart(index, false);
                    result = this.partData[index];
                }
            }
            return result;
        }
        /// <summary>
        /// Stores part data. When both the encoding and the content type are unset, it picks them
        /// by scanning the bytes from the end.
        /// </summary>
        public void h5(int index, byte[] data) {
            this.CheckPart(index);
            this.partData[index] = data != null ? data : ipw61bp.b;
            if (this.partFields[index][6].s() == 0 && this.partFields[index][1].s() == 0) {
                bool highBit = false;
                // The first byte below a space that is not CR, LF or tab ends the scan, choosing
                // encoding 2 and application/octet-stream. For example, a zero byte anywhere gives
                // that result.
                for (int pos = this.partData[index].Length - 1; pos >= 0; pos--) {
                    char ch = (char)this.partData[index][pos];
                    if (ch < ' ' && ch != '\r' && ch != '\n' && ch != '\t') {
                        this.partFields[index][6] = encodings[2];
                        this.partFields[index][1] = nsoftware.core.j2cs.ipw61s.e(
                            "application/octet-stream");
                        return;
                    }
                    highBit = ((ch > '~') ? true : highBit);
                }
                // With no such control byte the type is text/plain, and the encoding depends on
                // whether any byte above '~' was seen: yes gives encodings[1], no gives
                // encodings[2].
                this.partFields[index][6] = (highBit) ? encodings[1] : encodings[2];
                this.partFields[index][1] = nsoftware.core.j2cs.ipw61s.e("text/plain");
            }
        }
        /// <summary>
        /// File name of a part (column 7), as parsed from the disposition parameters or set through
        /// ig.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s c4(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][7] : ipw61bp.d;
            return result;
        }
        /// <summary>
        /// Sets a part's file name and rebuilds the disposition parameters from the name and the
        /// file name before regenerating the headers.
        /// </summary>
        public void ig(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][7] = value != null ? value : ipw61bp.d;
            this.UpdateDispositionParams(index);
            this.BuildHeaders(index);
        }
        public nsoftware.core.j2cs.ipw61s di(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][8] : ipw61bp.d;
            return result;
        }
        /// <summary>
        /// Sets a part's name. Only the content-type parameters are rebuilt here; the disposition
        /// parameters pick up the name the next time ig is called.
        /// </summary>
        public void @if(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][8] = value != null ? value : ipw61bp.d;
            this.UpdateContentTypeParams(index);
            this.BuildHeaders(index);
        }
        public nsoftware.core.j2cs.ipw61s c5(int index) {
            nsoftware.core.j2cs.ipw61s result = this.IsValidPart(index) ? this.partFields[index][0] : ipw61bp.d;
            return result;
        }
        /// <summary>
        /// Makes header text end with a doubled ipw61bp.g and drops everything after the first such
        /// pair, keeping the pair's first ipw61bp.g plus two more characters. Empty input gives
        /// ipw61bp.d. The padding depends on whether the input already ends with ipw61bp.e.
        /// </summary>
        private static nsoftware.core.j2cs.ipw61s NormalizeHeaders(nsoftware.core.j2cs.ipw61s headers) {
            nsoftware.core.j2cs.ipw61s padded;
            int end;
            nsoftware.core.j2cs.ipw61s result;
            if (headers.s() == 0) {
                result = ipw61bp.d;
            }
            else {
                padded = headers.f(nsoftware.core.j2cs.ipw61s.c(ipw61bp.e))
                    ? nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(headers, ipw61bp.f), ipw61bp.g)
                    : nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(headers, ipw61bp.g), ipw61bp.g);
                end = padded.j(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(
                    ipw61bp.g, ipw61bp.g)));
                result = nsoftware.core.j2cs.ipw61s.e(padded.d(0, end + 2));
            }
            return result;
        }
        /// <summary>
        /// Sets a part's raw header text after normalising it. Like s, it is overwritten by the
        /// next BuildHeaders call for that part.
        /// </summary>
        public void h9(int index, nsoftware.core.j2cs.ipw61s value) {
            this.CheckPart(index);
            this.partFields[index][0] = value != null ? NormalizeHeaders(value) : ipw61bp.d;
        }
        /// <summary>
        /// Size of a part. After a decode, an encoding-2 part is estimated at three quarters of its
        /// encoded length, so 4000 bytes give 3000, while other parts report their raw length.
        /// Otherwise it is the stored data length, or the file's size when column 9 holds a path,
        /// with 0 if the file cannot be read.
        /// </summary>
        public int c6(int index) {
            nsoftware.core.j2cs.ipw61s fileName;
            int result;
            if (!this.IsValidPart(index)) {
                result = 0;
            }
            else {
                if (this.lastOperation == 1 || this.lastOperation == 2) {
                    switch (this.dg(index)) {
                        case 2: {
                            // The multiplication is done in long before the division and the cast
                            // to int, so large lengths do not overflow midway.
                            result = (int)(this.partLengths[index] * 3L / 4L);
                            break;
                        }
                        default: {
                            result = (int)this.partLengths[index];
                            break;
                        }
                    }
                }
                else {
                    fileName = this.partFields[index][9];
                    if (fileName.s() == 0) {
                        result = this.partData[index].Length;
                    }
                    else {
                        try {
                            result = (int)new nsoftware.core.j2cs.ipw61t(nsoftware.core.j2cs.ipw61s.c(fileName)).l();
                        } catch (Exception) {
                            result = 0;
                        }
                    }
                }
            }
            return result;
        }
        /// <summary>
        /// Number of parts in use.
        /// </summary>
        public int eg() {
            int result = this.partCount;
            return result;
        }
        /// <summary>
        /// Sets the part count. Values from 0 up to maxParts minus 1 are accepted; anything else
        /// throws ipw61db(280). A count of zero rebuilds the message headers, so their default type
        /// changes from multipart/mixed to text/plain.
        /// </summary>
        public void de(int count) {
            if (count >= 0 && count < this.maxParts) {
                this.partCount = count;
            }
            else {
                throw new ipw61db(280);
            }
            if (count == 0 || this.partCount == 0) {
                this.BuildHeaders(this.maxParts);
            }
        }
        /// <summary>
        /// Reads the next header name: the text from headerPos up to the next ':'. It advances
        /// headerPos just past the colon. It returns false at the end of the text or when no colon
        /// remains.
        /// </summary>
        private bool NextHeaderName() {
            int colon;
            bool result;
            if (this.headerPos == this.headerText.s()) {
                result = false;
            }
            else {
                colon = this.headerText.b(':', this.headerPos);
                if (colon == -(1)) {
                    result = false;
                }
                else {
                    this.headerName = nsoftware.core.j2cs.ipw61s.e(this.headerText.d(this.headerPos, colon));
                    this.headerPos = colon + 1;
                    result = true;
                }
            }
            return result;
        }
        /// <summary>
        /// Reads one header value starting at headerPos and joins folded continuation lines with a
        /// single space. A line ending is followed by another line only when the next character is
        /// a space or tab; for such lines the cursor skips the line end and that one blank. It
        /// leaves headerPos at the start of the next header.
        /// </summary>
        private void ReadHeaderValue() {
            int lineEnd;
            int length = this.headerText.s();
            nsoftware.core.j2cs.ipw61r value = new nsoftware.core.j2cs.ipw61r();
            while (true) {
                lineEnd = this.headerText.n(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g), this.headerPos);
                value.i(headerText.d(this.headerPos, lineEnd));
                // Reaching the end of the text exactly after this line ends the value.
                if (lineEnd + 2 == length) {
                    break;
                }
                {
                    char next = this.headerText.p(lineEnd + 2);
                    if (next != ' ' && next != '\t') {
                        break;
                    }
                }
                this.headerPos = lineEnd + 3;
                value.a(' ');
            }
            this.headerPos = lineEnd + 2;
            this.headerValue = value.g().r();
        }
        private static bool IsBlank(char ch) {
            bool result = (ch == ' ' || ch == '\t');
            return result;
        }
        /// <summary>
        /// Finds "name" in the parameter text and returns its value, or null when the name or the
        /// '=' after it is missing. A quoted value ends at the next '"' that is not preceded by a
        /// backslash. An unquoted value ends at ';', space, tab or the end of the text.
        /// </summary>
        private static nsoftware.core.j2cs.ipw61s GetParameter(nsoftware.core.j2cs.ipw61s text, nsoftware.core.j2cs.ipw61s name) {
            int pos = text.j(nsoftware.core.j2cs.ipw61s.c(name));
            if (pos == -(1)) {
                // If the first search misses, it is retried on text.t() with String.IndexOf.
                pos = text.t().IndexOf(nsoftware.core.j2cs.ipw61s.c(name));
            }
            nsoftware.core.j2cs.ipw61s result;
            if (pos == -(1)) {
                result = null;
            }
            else {
                pos = pos + name.s();
                bool hasEquals = text.p(pos) == '=';
                if (hasEquals) {
                    pos++;
                }
                // Blanks between the name and the '=' are skipped, and an '=' found among them
                // still counts.
                while (pos < text.s() && IsBlank(text.p(pos))) {
                    pos++;
                    if (!hasEquals && text.p(pos) == '=') {
                        hasEquals = true;
                        pos++;
                    }
                }
                if (!hasEquals) {
                    result = null;
                }
                else {
                    try {
                        // For example, name="a.txt"; x=1 returns a.txt.
                        if (text.p(pos) == '"') {
                            int end = pos + 1;
                            while ((end = text.b('"', end)) != -(1)) {
                                if (text.p(end - 1) != '\\') {
                                    return nsoftware.core.j2cs.ipw61s.e(text.d(pos + 1, end));
                                }
                                end++;
                            }
                            // A quoted value with no closing quote throws ipw61db(289).
                            throw new ipw61db(289);
                        }
                        {
                            // A backslash skips the character after it, so an escaped ';' or blank
                            // does not end the value.
                            int end = pos;
                            for ( ; end < text.s(); end++) {
                                char ch = text.p(end);
                                if (ch == ';' || ch == ' ' || ch == '\t') {
                                    return nsoftware.core.j2cs.ipw61s.e(text.d(pos, end));
                                }
                                if (ch == '\\') {
                                    end++;
                                }
                            }
                            result = nsoftware.core.j2cs.ipw61s.e(text.o(pos));
                        }
                    } catch (Exception) {
                        throw new ipw61db(289);
                    }
                }
            }
            return result;
        }
        /// <summary>
        /// Only one parameter is extracted per row: boundary for the message row and name (into
        /// column 8) for parts. The boundary is only replaced when one is found.
        /// </summary>
        private void ParseContentTypeParams(int index) {
            nsoftware.core.j2cs.ipw61s value;
            nsoftware.core.j2cs.ipw61s parameters = this.partFields[index][2];
            if (index == this.maxParts) {
                value = GetParameter(parameters, nsoftware.core.j2cs.ipw61s.e("boundary"));
                if (value != null) {
                    this.boundary = value;
                }
            }
            else {
                value = GetParameter(parameters, nsoftware.core.j2cs.ipw61s.e("name"));
                if (value != null) {
                    this.partFields[index][8] = value;
                }
            }
        }
        /// <summary>
        /// Splits Content-Type at the first ';' into the type (column 1) and the trimmed parameter
        /// text (column 2). A value with no ';' leaves column 2 as it was.
        /// </summary>
        private void ParseContentType(int index) {
            int semicolon = this.headerValue.x(';');
            if (semicolon == -(1)) {
                this.partFields[index][1] = this.headerValue;
            }
            else {
                this.partFields[index][1] = nsoftware.core.j2cs.ipw61s.e(this.headerValue.d(0, semicolon));
                nsoftware.core.j2cs.ipw61s parameters = nsoftware.core.j2cs.ipw61s.e(this.headerValue.o(semicolon + 1).Trim());
                this.partFields[index][2] = parameters;
                this.ParseContentTypeParams(index);
            }
        }
        /// <summary>
        /// The message row ignores disposition parameters. For parts, name goes to column 8 and
        /// filename to column 7.
        /// </summary>
        private void ParseDispositionParams(int index) {
            nsoftware.core.j2cs.ipw61s value;
            nsoftware.core.j2cs.ipw61s parameters = this.partFields[index][5];
            if (index != this.maxParts) {
                value = GetParameter(parameters, nsoftware.core.j2cs.ipw61s.e("name"));
                if (value != null) {
                    this.partFields[index][8] = value;
                }
                value = GetParameter(parameters, nsoftware.core.j2cs.ipw61s.e("filename"));
                if (value != null) {
                    this.partFields[index][7] = value;
                }
            }
        }
        /// <summary>
        /// Splits Content-Disposition at the first ';' into the disposition (column 4) and the
        /// trimmed parameters (column 5).
        /// </summary>
        private void ParseDisposition(int index) {
            int semicolon = this.headerValue.x(';');
            if (semicolon == -(1)) {
                this.partFields[index][4] = this.headerValue;
            }
            else {
                this.partFields[index][4] = nsoftware.core.j2cs.ipw61s.e(this.headerValue.d(0, semicolon));
                nsoftware.core.j2cs.ipw61s parameters = nsoftware.core.j2cs.ipw61s.e(this.headerValue.o(semicolon + 1).Trim());
                this.partFields[index][5] = parameters;
                this.ParseDispositionParams(index);
            }
        }
        /// <summary>
        /// Parses headerText into a row: the raw text goes into column 0, and each recognised
        /// header fills its fields. Unrecognised headers stay only in the raw text. When a header
        /// repeats, the last one wins.
        /// </summary>
        internal void c7(int index) {
            this.headerPos = 0;
            this.partFields[index][0] = this.headerText;
            while (this.NextHeaderName()) {
                this.ReadHeaderValue();
                if (this.headerName.i("MIME-Version")) {
                    // Only the message row checks MIME-Version; any value other than 1.0 throws
                    // ipw61db(281).
                    if (index == this.maxParts && !this.headerValue.k("1.0")) {
                        throw new ipw61db(281);
                    }
                }
                else {
                    if (this.headerName.i("Content-Id")) {
                        this.partFields[index][3] = this.headerValue;
                    }
                    else {
                        if (this.headerName.i("Content-Type")) {
                            this.ParseContentType(index);
                        }
                        else {
                            if (this.headerName.i("Content-Disposition")) {
                                this.ParseDisposition(index);
                            }
                            else {
                                if (this.headerName.i("Content-Transfer-Encoding")) {
                                    this.partFields[index][6] = this.headerValue;
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Scans the whole source once. The message headers come first, and then either the single
        /// body or every part between delimiters. Only offsets, lengths and header fields are
        /// recorded; the bodies are decoded later by DecodePart. Progress from the scan covers the
        /// full 0 to 100 range.
        /// </summary>
        internal void h4(nsoftware.core.j2cs.ipw61q input, long length) {
            ProgressInputStream progressInput = new ProgressInputStream(input, length, 0, 100, this, base.s);
            BoundaryInputStream reader = new BoundaryInputStream(progressInput, ipw61bp.l);
            if (this.headerText.s() == 0) {
                this.headerText = nsoftware.core.j2cs.ipw61s.l(reader.ReadToEnd(base.q), ipw61bp.g);
            }
            this.partFields[this.maxParts][0] = this.headerText;
            this.c7(this.maxParts);
            // Body offsets are byte positions in the source, read from reader.GetBytesConsumed() after the
            // headers, so DecodePart can later seek back into the same source.
            this.partOffsets[this.maxParts] = reader.GetBytesConsumed();
            // With no boundary the message has one part, row 0. Its headers are the message
            // headers and its range is the rest of the source.
            if (this.boundary.s() == 0) {
                this.partLengths[this.maxParts] = length - this.partOffsets[this.maxParts];
                this.partCount = 1;
                this.headerText = this.partFields[this.maxParts][0];
                this.c7(0);
                this.partOffsets[0] = this.partOffsets[this.maxParts];
                this.partLengths[0] = this.partLengths[this.maxParts];
            }
            else {
                // Reading up to the first "--boundary" consumes the preamble.
                reader.SetBoundary(ipw61b2.s(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("--"), this.boundary)));
                reader.ReadToEnd(base.q);
                // The message row's range is the bytes between the headers and the first
                // delimiter, minus the boundary length and two more bytes.
                this.partLengths[this.maxParts] = reader.GetBytesConsumed() - this.partOffsets[this.maxParts] - (this.boundary.s() + 2);
                nsoftware.core.j2cs.ipw61s delimiter = nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("--"), this.boundary);
                int delimiterLength = delimiter.s() + 2;
                // At most maxParts parts are read. For each part, the text after a delimiter is
                // read up to ipw61bp.l; text starting with "--" marks the closing delimiter and
                // ends the loop.
                for (this.partCount = 0; this.partCount < this.maxParts; this.partCount++) {
                    reader.SetBoundary(ipw61bp.l);
                    nsoftware.core.j2cs.ipw61s line = reader.ReadToEnd(base.q);
                    if (line.k("--")) {
                        break;
                    }
                    // Text following ipw61bp.g after the delimiter loses its first two characters
                    // and becomes the header block; any other text leaves the part with empty
                    // headers.
                    this.headerText = line.k(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g))
                        ? nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(line.o(2)), ipw61bp.g)
                        : ipw61bp.d;
                    this.c7(this.partCount);
                    this.partOffsets[this.partCount] = reader.GetBytesConsumed();
                    reader.SetBoundary(ipw61b2.s(delimiter));
                    // A part with no delimiter after its body throws ipw61db(282).
                    if (!reader.SkipToBoundary()) {
                        throw new ipw61db(282);
                    }
                    // The part's length stops before the delimiter and two more bytes, which are
                    // subtracted through delimiterLength.
                    this.partLengths[this.partCount] = reader.GetBytesConsumed() - this.partOffsets[this.partCount] - delimiterLength;
                }
            }
        }
        /// <summary>
        /// Generates a boundary only when none is set. The value is "boundary" followed by text
        /// that ipw61b2.g derives from the codec output for bytes made from the incrementing seed.
        /// ipw61bn errors from cy or cx are ignored.
        /// </summary>
        internal void ed() {
            if (this.boundary.s() == 0) {
                byte[] seed = ipw61b2.p(boundarySeed++);
                this.codec.dy(seed);
                try {
                    this.codec.cy(1);
                    this.codec.cx(4);
                } catch (ipw61bn) {
                }
                this.boundary = nsoftware.core.j2cs.ipw61s.l(boundaryPrefix, ipw61b2.g(this.codec.ed()));
            }
        }
        /// <summary>
        /// Content-type parameters become name="..." when the part has a name, and become empty
        /// otherwise, replacing any other parameters.
        /// </summary>
        private void UpdateContentTypeParams(int index) {
            nsoftware.core.j2cs.ipw61s name = this.partFields[index][8];
            this.partFields[index][2] = name.s() > 0
                ? nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("name=\""), name), nsoftware.core.j2cs.ipw61s.e("\""))
                : ipw61bp.d;
        }
        /// <summary>
        /// Disposition parameters become name="..." and/or ; filename="...", rebuilt from columns 8
        /// and 7. With only a file name set, the text starts with "; filename=".
        /// </summary>
        private void UpdateDispositionParams(int index) {
            nsoftware.core.j2cs.ipw61s name = this.partFields[index][8];
            nsoftware.core.j2cs.ipw61s fileName = this.partFields[index][7];
            nsoftware.core.j2cs.ipw61r builder = new nsoftware.core.j2cs.ipw61r();
            if (name.s() > 0) {
                builder.i(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("name=\""), name), nsoftware.core.j2cs.ipw61s.e("\""))));
            }
            if (fileName.s() > 0) {
                builder.i(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(
                    nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("; filename=\""), fileName),
                    nsoftware.core.j2cs.ipw61s.e("\""))));
            }
            this.partFields[index][5] = builder.g();
        }
        /// <summary>
        /// Regenerates a row's header text in column 0 from its fields, in this order: MIME-Version
        /// (message row only), Content-Id, Content-Type, Content-Disposition and
        /// Content-Transfer-Encoding.
        /// </summary>
        private void BuildHeaders(int index) {
            nsoftware.core.j2cs.ipw61r builder = new nsoftware.core.j2cs.ipw61r();
            if (index == this.maxParts) {
                builder.i(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("MIME-Version: 1.0"), ipw61bp.g)));
            }
            nsoftware.core.j2cs.ipw61s contentId = this.partFields[index][3];
            if (contentId.s() > 0) {
                builder.i(nsoftware.core.j2cs.ipw61s.c(
                    base.q.ar(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Content-Id: "), contentId), 70))).i(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g));
            }
            nsoftware.core.j2cs.ipw61s contentType = this.partFields[index][1];
            if (contentType.s() == 0) {
                // Without an explicit type, the message row is multipart/mixed when it has parts;
                // every other case falls back to text/plain.
                contentType = nsoftware.core.j2cs.ipw61s.e(index == this.maxParts && this.partCount > 0 ? "multipart/mixed" : "text/plain");
            }
            nsoftware.core.j2cs.ipw61s parameters = this.partFields[index][2];
            if (parameters.s() == 0 && index != this.maxParts) {
                // Parts with no parameters get a charset parameter. For the message row, a quoted
                // boundary in the parameters becomes the current boundary.
                parameters = nsoftware.core.j2cs.ipw61s.e("charset=\"iso-8859-1\"");
            }
            else {
                if (index == this.maxParts && parameters.j("boundary=\"") >= 0) {
                    int start = parameters.j("boundary=\"") + "boundary=\"".Length;
                    int end = parameters.n("\"", start);
                    this.boundary = nsoftware.core.j2cs.ipw61s.e(parameters.d(start, end));
                }
            }
            // A message row whose parameters lack "boundary" gets one appended, generated by ed if
            // necessary, so the header and the delimiters WriteMessage writes use the same value.
            if (index == this.maxParts && parameters.j("boundary") == -(1)) {
                this.ed();
                if (parameters.s() > 0) {
                    parameters = nsoftware.core.j2cs.ipw61s.l(parameters, nsoftware.core.j2cs.ipw61s.e(";\r\n\t"));
                }
                parameters = nsoftware.core.j2cs.ipw61s.l(parameters,
                    nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("boundary=\""), this.boundary),
                        nsoftware.core.j2cs.ipw61s.e("\"")));
            }
            if (!this.singleLineContentType) {
                builder.i(nsoftware.core.j2cs.ipw61s.c(
                    base.q.ar(
                        nsoftware.core.j2cs.ipw61s.l(
                            nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Content-Type: "), contentType), nsoftware.core.j2cs.ipw61s.e(";\r\n\t")),
                            parameters), 70)));
            }
            else {
                builder.i(nsoftware.core.j2cs.ipw61s.c(
                    nsoftware.core.j2cs.ipw61s.l(
                        nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Content-Type: "), contentType), nsoftware.core.j2cs.ipw61s.e("; ")),
                    parameters)));
            }
            builder.i(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g));
            nsoftware.core.j2cs.ipw61s disposition = this.partFields[index][4];
            if (disposition.s() > 0) {
                nsoftware.core.j2cs.ipw61s dispositionParams = this.partFields[index][5];
                if (dispositionParams.s() > 0) {
                    disposition = nsoftware.core.j2cs.ipw61s
                        .l(nsoftware.core.j2cs.ipw61s.l(disposition, nsoftware.core.j2cs.ipw61s.e("; ")), dispositionParams);
                }
                builder.i(nsoftware.core.j2cs.ipw61s.c(
                    base.q.ar(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Content-Disposition: "), disposition), 70)));
                builder.i(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g));
            }
            nsoftware.core.j2cs.ipw61s encoding = this.partFields[index][6];
            if (encoding.s() > 0) {
                builder.i(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(
                    nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Content-Transfer-Encoding: "), encoding), ipw61bp.g)));
            }
            // This overwrites any raw header text set through s or h9 for the row.
            this.partFields[index][0] = builder.g();
        }
        /// <summary>
        /// Streams one part's body into output through the codec. The body comes from the file in
        /// column 9 if one is set, otherwise from the stored data. The caller owns output and
        /// closes it, so only the input is closed here.
        /// </summary>
        private void WritePart(nsoftware.core.j2cs.ipw61q output, int index) {
            this.codec.h = output;
            try {
                nsoftware.core.j2cs.ipw61q input;
                if (this.partFields[index][9].s() > 0) {
                    try {
                        input = new nsoftware.core.j2cs.ipw61l(nsoftware.core.j2cs.ipw61s.c(this.partFields[index][
                          9]));
                    } catch (System.IO.FileNotFoundException) {
                        throw new ipw61e5(303, nsoftware.core.j2cs.ipw61s.l(
                            nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Could not open file \""), this.partFields[
                            index][9]),
                            nsoftware.core.j2cs.ipw61s.e("\".")));
                    }
                }
                else {
                    input = new nsoftware.core.j2cs.ipw61c(this.partData[index]);
                }
                // Worked share: with a part size of 500 and totalSize 1001, share is 500 times 100
                // divided by 1001, which is 49. Progress then runs from progressPos to progressPos
                // plus 49.
                int size = this.c6(index);
                int share = (int)(size * 100L / this.totalSize);
                this.codec.g = new ProgressInputStream(input, size, this.progressPos, this.progressPos + share, this, (base.s));
                this.progressPos += share;
                try {
                    switch (this.dg(index)) {
                        case 1: {
                            this.codec.e2();
                            break;
                        }
                        case 2: {
                            this.codec.ex();
                            break;
                        }
                        default: {
                            int count;
                            byte[] buffer = new byte[20000];
                            while ((count = this.codec.g.a(buffer)) > 0) {
                                this.codec.h.j(buffer, 0, count);
                            }
                            break;
                        }
                    }
                } catch (System.IO.IOException) {
                    throw new ipw61e5(304, nsoftware.core.j2cs.ipw61s.e("Could not write to file."));
                }
            } finally {
                if (this.codec.g != null) {
                    try {
                        this.codec.g.w();
                    } catch (System.IO.IOException) {
                    }
                }
                // Clearing the codec streams means a later DecodePart or ed cannot touch this
                // part's streams.
                this.codec.g = null;
                this.codec.h = null;
            }
        }
        /// <summary>
        /// Sets boundaryLineBreak, which only affects how the first delimiter is written.
        /// </summary>
        internal void ce(bool value) {
            this.boundaryLineBreak = value;
        }
        /// <summary>
        /// Writes the full message: optional headers, then for each part a separator, its header
        /// text, another separator, its body and a delimiter, then the closing "--". With no parts,
        /// only the headers (if enabled) are written and the message row's data is not written.
        /// </summary>
        private void WriteMessage(nsoftware.core.j2cs.ipw61q output) {
            this.BuildHeaders(this.maxParts);
            try {
                if (this.includeHeaders) {
                    output.l(ipw61b2.s(this.ei()));
                }
                if (this.partCount > 0) {
                    byte[] delimiter = ipw61b2.s(nsoftware.core.j2cs.ipw61s.l(
                        nsoftware.core.j2cs.ipw61s.l(ipw61bp.g, nsoftware.core.j2cs.ipw61s.e("--")), this.boundary));
                    output.l(this.boundaryLineBreak ? delimiter : ipw61b2.s(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("--"), this.boundary)));
                    this.progressPos = 0;
                    // totalSize starts at 1 so the division in WritePart never divides by zero,
                    // even when every part is empty.
                    this.totalSize = 1L;
                    for (int part = 0; part < this.partCount; part++) {
                        this.totalSize += this.c6(part);
                    }
                    for (int part = 0; part < this.partCount; part++) {
                        output.l(ipw61bp.k);
                        output.l(ipw61b2.s(this.partFields[part][0]));
                        output.l(ipw61bp.k);
                        this.WritePart(output, part);
                        // The delimiter after each body doubles as the opening delimiter of the
                        // next part; the last one is completed into the closing delimiter by the
                        // "--" written after the loop.
                        output.l(delimiter);
                    }
                    output.l(ipw61b2.s(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("--"), ipw61bp.g)));
                }
            } catch (System.IO.IOException) {
                throw new ipw61e5(304, nsoftware.core.j2cs.ipw61s.e("Could not write to file."));
            }
        }
        /// <summary>
        /// Public entry point for an operation number; all work, including the busy check, happens
        /// in Run.
        /// </summary>
        public void dd(int operation) {
            this.Run(operation);
        }
        /// <summary>
        /// Executes one operation under a busy flag that is checked and set between ipw61g.d and
        /// ipw61g.c on base.s. The streams it opens are closed in finally with close errors
        /// ignored. IOException is reported as ipw61e5(303).
        /// </summary>
        private void Run(int operation) {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try {
                if (this.busyOperation != 0) {
                    throw new ipw61db(284);
                }
                this.busyOperation = operation;
            } finally {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
            nsoftware.core.j2cs.ipw61q input = null;
            nsoftware.core.j2cs.ipw61q output = null;
            try {
                nsoftware.core.j2cs.ipw61s path;
                int op;
                switch ((op = operation)) {
                    case 1: {
                        this.sourceData = this.partData[this.maxParts];
                        this.headerText = this.partFields[this.maxParts][0];
                        path = ipw61b2.h(this.sourceData);
                        input = new nsoftware.core.j2cs.ipw61l(nsoftware.core.j2cs.ipw61s.c(path));
                        this.eb();
                        // eb cleared the message row, so its data is put back. Later reads through
                        // ee and DecodePart still find the source there.
                        this.partData[this.maxParts] = this.sourceData;
                        this.h4(input,
                          new nsoftware.core.j2cs.ipw61t(nsoftware.core.j2cs.ipw61s.c(path)).l());
                        break;
                    }
                    case 2: {
                        this.sourceData = this.partData[this.maxParts];
                        this.headerText = this.partFields[this.maxParts][0];
                        input = new nsoftware.core.j2cs.ipw61c(this.partData[this.maxParts]);
                        this.eb();
                        this.partData[this.maxParts] = this.sourceData;
                        this.h4(input, this.sourceData.Length);
                        break;
                    }
                    case 3: {
                        // The output path comes from the message row's data, converted by
                        // ipw61b2.h.
                        output = new nsoftware.core.j2cs.ipw61u(
                          nsoftware.core.j2cs.ipw61s.c(ipw61b2.h(this.partData[this.maxParts])));
                        this.WriteMessage(output);
                        break;
                    }
                    case 4: {
                        output = new nsoftware.core.j2cs.ipw61e();
                        this.WriteMessage(output);
                        // The encoded bytes replace the message row's data.
                        this.partData[this.maxParts] =
                            ((nsoftware.core.j2cs.ipw61e)(output)).d();
                        break;
                    }
                    case 5: {
                        this.eb();
                        break;
                    }
                    default: {
                        break;
                    }
                }
            } catch (System.IO.IOException) {
                throw new ipw61e5(303, nsoftware.core.j2cs.ipw61s.e("Could not open file."));
            } finally {
                if (input != null) {
                    try {
                        input.w();
                    } catch (System.IO.IOException) {
                    }
                }
                if (output != null) {
                    try {
                        output.w();
                    } catch (System.IO.IOException) {
                    }
                }
                input = null;
                output = null;
                // Set even when the operation failed, so the lazy decoding in ee, dk and df
                // follows the last attempted operation. Clearing busyOperation here allows the
                // next Run.
                this.lastOperation = operation;
                this.busyOperation = 0;
            }
        }
        /// <summary>
        /// Forwards a progress value to the owner, if one was given; otherwise nothing happens.
        /// </summary>
        public virtual void dj(int progress) {
            if (this.owner != null) {
                this.owner.bm(progress);
            }
        }
    }
}
