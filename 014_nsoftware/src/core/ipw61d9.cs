/*
 * Reads and writes BER tag-length-value elements. For decoding, a byte array is walked with index
 * and limit. f reads a one-byte tag and a length, and readers such as h, p and n then consume the
 * value. al skips forward to a numbered sibling and caches the last spot reached in markIndex and
 * markCount, so a later seek to the same or a higher position resumes from there. v opens a child
 * decoder over an element's contents, and x later copies the child's index back to the parent. For
 * encoding, the parameterless constructor creates output; the writer methods append headers and
 * values to it, and l returns them, wrapped in typeTag when that is nonzero.
 */
using System.IO;
using System.Text;

namespace nsoftware.core
{
    // Decodes and encodes tag-length-value (BER) data.
    internal class ipw61d9
    {
        private byte[] data;
        /// <summary>
        /// Exclusive end of the readable bytes; a child made by v narrows it to its element's end,
        /// while data still refers to the whole array.
        /// </summary>
        private int limit;
        private j2cs.ipw61e output;
        private int index = 0;
        /// <summary>
        /// Cache for al: markIndex is where element number markCount starts, so forward seeks need
        /// not rescan from the beginning.
        /// </summary>
        private int markIndex = 0;
        private int markCount = 0;
        private int tag = 0;
        private int length = 0;
        /// <summary>
        /// Set by g when the length byte just read was 0x80.
        /// </summary>
        private bool indefinite = false;
        /// <summary>
        /// Copied from the creating decoder's indefinite flag, which v has just set from the
        /// element being opened, so it tells whether this decoder's own contents are
        /// indefinite-length.
        /// </summary>
        private bool parentIndefinite = false;
        /// <summary>
        /// True when the last tag and length bytes were both zero, ignoring bit 0x20.
        /// </summary>
        private bool endOfContents = false;
        /// <summary>
        /// For a decoder, the tag of the element it was built from; for an encoder, the wrapper tag
        /// that l and az write around the output.
        /// </summary>
        private int typeTag = 0;
        private ipw61d9 parent = null;

        internal ipw61d9(byte[] data, int typeTag, ipw61d9 parent)
        {
            this.data = data;
            this.typeTag = typeTag;
            // parent must be non-null; its indefinite flag is copied once, so later changes in the
            // parent are not seen.
            parentIndefinite = parent.indefinite;
            limit = data.Length;
            this.parent = parent;
        }

        internal ipw61d9(byte[] data, int typeTag)
        {
            this.data = data;
            this.typeTag = typeTag;
            limit = data.Length;
        }

        internal ipw61d9(byte[] data)
        {
            this.data = data;
            limit = data.Length;
        }

        /// <summary>
        /// Encoder instance: only output is set, and data stays null.
        /// </summary>
        internal ipw61d9()
        {
            output = new j2cs.ipw61e();
        }

        internal int w()
        {
            return typeTag;
        }

        internal int s()
        {
            return tag;
        }

        // Appends more bytes to the data being decoded.
        internal void av(byte[] more)
        {
            // Null counts as an empty append.
            if (more == null)
            {
                more = new byte[0];
            }
            byte[] previous = data;
            limit += more.Length;
            // The existing bytes are copied first and the new ones after them; index is kept, so
            // decoding continues where it stopped.
            data = new byte[limit];
            j2cs.ipw61v.b(previous, 0, data, 0, previous.Length);
            j2cs.ipw61v.b(more, 0, data, previous.Length, more.Length);
        }

        /// <summary>
        /// The opposite of j: true once this level has no further element.
        /// </summary>
        internal bool o()
        {
            return !j();
        }

        // Determines if another element follows, leaving the position unchanged.
        internal bool j()
        {
            // f moves index and overwrites length and tag, so they are saved here and restored
            // below, whichever branch runs.
            int savedIndex = index;
            int savedLength = length;
            int savedTag = tag;
            bool hasMore;
            try
            {
                f();
                if (endOfContents)
                {
                    hasMore = false;
                }
                else if (parentIndefinite)
                {
                    // Inside indefinite contents only the end-of-contents marker ends the list, so
                    // any other header means more.
                    hasMore = true;
                }
                else
                {
                    // A definite element counts as present when its last value byte lies inside
                    // data; e.g. index 2 after the header, length 3 and data.Length 5 gives 4 < 5.
                    hasMore = index + length - 1 < data.Length;
                }
            }
            catch (ipw61bn ex)
            {
                // Code 447 means a read ran past limit, so no further header exists; any other
                // error propagates.
                if (ex.b() == 447)
                {
                    hasMore = false;
                }
                else
                {
                    throw;
                }
            }
            index = savedIndex;
            length = savedLength;
            tag = savedTag;
            return hasMore;
        }

        // Drops the bytes already decoded.
        internal void k()
        {
            // Keeps only the bytes from index up to limit; with limit 10 and index 4, limit
            // becomes 6 and index 0.
            limit -= index;
            byte[] previous = data;
            data = new byte[limit];
            j2cs.ipw61v.b(previous, index, data, 0, limit);
            index = 0;
        }

        // Replaces the data by the value of the next element.
        internal void t()
        {
            f();
            // Fails with 447 when the declared length runs past the buffer, so a partial element
            // is not copied.
            if (index + length > data.Length)
            {
                throw new BerException(447);
            }
            byte[] value = new byte[length];
            j2cs.ipw61v.b(data, index, value, 0, length);
            data = value;
            limit = length;
            // The marks are cleared because positions now count from the start of the new value.
            index = markIndex = markCount = 0;
        }

        // Formats an object identifier in dotted form.
        internal static j2cs.ipw61s au(int[] parts)
        {
            StringBuilder text = new StringBuilder();
            int count = parts.Length;
            for (int i = 0; i < count; i++)
            {
                // Masking with 0xFFFFFFFF widens to long, so a part stored as a negative int
                // prints as its unsigned value; e.g. -1 prints as 4294967295.
                text.Append(parts[i] & 0xFFFFFFFFL);
                if (i < count - 1)
                {
                    text.Append('.');
                }
            }
            return j2cs.ipw61s.e(text.ToString());
        }

        internal ipw61d9 i()
        {
            // Returns the next element's value bytes as a new decoder tagged with that element's
            // tag, or null when j finds nothing more.
            return j() ? new ipw61d9(p(), tag) : null;
        }

        internal ipw61d9 ar(int position)
        {
            // Decoder over the value of the element at the given position, tagged with its tag.
            return new ipw61d9(aq(position), tag);
        }

        internal int am(int position)
        {
            // Seeks to the element at position and decodes it as a signed int.
            al(position);
            return h();
        }

        // Decodes a signed 32-bit integer.
        internal int h()
        {
            f();
            int first = r();
            // Allows up to four value bytes, or five when the first is a zero pad; 00 FF FF FF FF
            // passes and yields the bit pattern 0xFFFFFFFF.
            if (length > 5 || length == 5 && first != 0)
            {
                throw new BerException(446);
            }
            // Starting at -1 when the first byte's top bit is set sign-extends the value: the
            // single byte FF yields -1, while 7F yields 127.
            int value = (first & 128) != 0 ? -1 : 0;
            for (int i = 0; i < length; i++)
            {
                value = value << 8 | m();
            }
            return value;
        }

        // Decodes an unsigned 32-bit integer.
        internal long ap(int position)
        {
            al(position);
            f();
            int first = r();
            if (length > 5 || length == 5 && first != 0)
            {
                throw new BerException(446);
            }
            int value = (first & 128) != 0 ? -1 : 0;
            for (int i = 0; i < length; i++)
            {
                value = value << 8 | m();
            }
            // Same byte loop as h, after which the int's bits are read as unsigned, so 00 FF FF FF
            // FF returns 4294967295.
            return value & 0xFFFFFFFFL;
        }

        // Decodes a 64-bit integer.
        internal long ao(int position)
        {
            al(position);
            f();
            int first = r();
            // Allows eight value bytes, or nine with a leading zero pad; starting from all ones
            // for a negative first byte sign-extends shorter encodings to 64 bits.
            if (length > 9 || length == 9 && first != 0)
            {
                throw new BerException(446);
            }
            ulong value = (first & 128) != 0 ? ulong.MaxValue : 0UL;
            for (int i = 0; i < length; i++)
            {
                // The uint cast keeps m's 0-255 result non-negative before the OR.
                value = value << 8 | (uint)m();
            }
            return (long)value;
        }

        internal byte[] aq(int position)
        {
            // Seeks to the element at position and returns its value bytes through p.
            al(position);
            return p();
        }

        // Opens a decoder on the contents of the next element.
        internal ipw61d9 v()
        {
            f();
            // The child shares data and starts right after this element's header; this decoder's
            // index is not moved here, because x copies the child's end position back.
            ipw61d9 child = new ipw61d9(data, tag, this);
            child.index = index;
            // For an indefinite element the child keeps the whole array's limit and relies on the
            // end-of-contents marker instead.
            if (!indefinite)
            {
                child.limit = index + length;
            }
            return child;
        }

        // Finishes a child decoder and hands its position back to the parent.
        internal void x()
        {
            // A child can only be finished once every element inside it has been read; otherwise
            // it fails with 446.
            if (!o())
            {
                throw new BerException(446);
            }
            if (parentIndefinite)
            {
                // Steps past the two zero bytes of the end-of-contents marker, which j detects but
                // leaves unconsumed.
                index += 2;
            }
            if (parent != null)
            {
                parent.index = index;
            }
        }

        // Decodes an octet string.
        internal byte[] p()
        {
            f();
            byte[] result;
            if (!indefinite)
            {
                // Definite length: copies exactly length bytes and moves index past them.
                if (index + length > data.Length)
                {
                    throw new BerException(447);
                }
                result = new byte[length];
                j2cs.ipw61v.b(data, index, result, 0, length);
                index += length;
            }
            else
            {
                if ((tag | 32) == 0)
                {
                    throw new BerException(446);
                }
                // Indefinite form: steps back over the two header bytes so that v rereads them and
                // opens a child over the segments. Each segment is decoded recursively with p and
                // appended in order until end-of-contents.
                index -= 2;
                ipw61d9 child = v();
                ipw61j collected = new ipw61j();
                while (!child.o())
                {
                    collected.v(child.p());
                }
                child.x();
                result = collected.ab();
            }
            return result;
        }

        // Decodes an IP address in dotted form.
        internal j2cs.ipw61s ag(int position)
        {
            byte[] octets = aq(position);
            // Only a four-byte value is accepted; each byte is masked to 0-255, so bytes 0A 00 00
            // 01 become 10.0.0.1.
            if (octets.Length != 4)
            {
                throw new BerException(446);
            }
            return j2cs.ipw61s.e((octets[0] & 255) + "." + (octets[1] & 255) + "." + (octets[2] & 255) + "." + (octets[3] & 255));
        }

        internal int[] an(int position)
        {
            // Seeks to position and decodes an object identifier.
            al(position);
            return n();
        }

        // Decodes an object identifier.
        internal int[] n()
        {
            int value;
            // Slot 0 is left free: the first encoded subidentifier lands in slot 1 and is split
            // into the first two arcs at the end.
            int count = 1;
            int[] parts = new int[255];
            f();
            if (length == 0)
            {
                throw new BerException(446);
            }
            int remaining = length;
            int current;
            while (remaining > 0)
            {
                value = 0;
                do
                {
                    current = m();
                    // Rejects a subidentifier that would overflow 32 bits: once any of the top
                    // seven bits are set, another 7-bit shift would lose them.
                    if ((value & 0xFE000000L) != 0L)
                    {
                        throw new BerException(446);
                    }
                    value = (value << 7) + (current & 127);
                    remaining--;
                } while ((current & 128) != 0);
                // At most 254 subidentifiers fit, which gives 255 parts once the first is split.
                if (count == 255)
                {
                    throw new BerException(446, j2cs.ipw61s.e("MaxObjID value (" + 255 + ") has been reached."));
                }
                parts[count++] = value;
            }
            int[] result = new int[count];
            j2cs.ipw61v.b(parts, 0, result, 0, count);
            // The first subidentifier packs two arcs as 40*a+b; e.g. 43 becomes arcs 1 and 3.
            value = result[1];
            result[0] = value / 40;
            result[1] = value % 40;
            return result;
        }

        internal j2cs.ipw61s ak(int position)
        {
            // Dotted text of the object identifier at the given position.
            return au(an(position));
        }

        internal int af(int position)
        {
            // Seeks to position and returns that element's tag byte without consuming it, since al
            // leaves index at the header.
            al(position);
            return r();
        }

        // Reads the tag and the length of the next element.
        internal void f()
        {
            tag = m();
            // All five low bits set marks a multi-byte tag, which is rejected with 305, so every
            // tag read here is one byte.
            if ((tag & 31) == 31)
            {
                throw new BerException(305);
            }
            g();
        }

        // Reads a definite or indefinite length.
        internal void g()
        {
            int first = m();
            // Both bytes zero, ignoring the constructed bit 0x20, form the end-of-contents marker;
            // length and indefinite keep their previous values.
            endOfContents = (tag & -33) == 0 && (first & -33) == 0;
            if (endOfContents)
            {
            }
            else if ((first & 128) > 0)
            {
                // Long form: the low seven bits count the length bytes. Zero means indefinite, and
                // more than four would not fit an int; e.g. 82 01 00 gives length 256.
                first = first & 127;
                indefinite = first == 0;
                if (!indefinite)
                {
                    if (first > 4)
                    {
                        throw new BerException(446);
                    }
                    length = 0;
                    for (int i = 0; i < first; i++)
                    {
                        length = length << 8 | m();
                    }
                }
            }
            else
            {
                // Short form: a single byte below 128 is the length itself.
                indefinite = false;
                length = first;
            }
        }

        // Returns the next byte without moving on.
        internal int r()
        {
            if (index < limit)
            {
                return data[index] & 255;
            }
            // A read at or past limit throws 447, which j treats as the end of the data.
            throw new BerException(447);
        }

        // Returns the next byte and moves on.
        internal int m()
        {
            if (index < limit)
            {
                return data[index++] & 255;
            }
            throw new BerException(447);
        }

        // Moves to the element at the given position.
        internal void al(int position)
        {
            if (position < markCount)
            {
                // Seeking backwards drops the cache and rescans from index 0.
                markCount = markIndex = 0;
            }
            index = markIndex;
            while (markCount < position)
            {
                // Each step skips one whole element: f reads its header, then index jumps over its
                // value.
                f();
                index += length;
                markCount++;
            }
            // Leaves index at the target element's header for the next read; positions count from
            // 0, so al(2) skips elements 0 and 1.
            markIndex = index;
        }

        // Parses a dotted object identifier.
        internal static int[] b(j2cs.ipw61s text)
        {
            int[] parts = new int[255];
            int count = 0;
            int start = 0;
            int end = 0;
            int textLength = text.s();
            while (end < textLength)
            {
                start = end;
                // Any run of non-digits acts as a separator, so "1.3.6" and "1 3 6" both give
                // [1,3,6]; a minus sign is dropped as well.
                while (start < textLength && !char.IsDigit(text.p(start)))
                {
                    start++;
                }
                end = start;
                while (end < textLength && char.IsDigit(text.p(end)))
                {
                    end++;
                }
                if (start != end)
                {
                    // Parsed as long and then cast, so 4294967295 is stored as -1, which au prints
                    // back as 4294967295.
                    parts[count++] = (int)long.Parse(text.d(start, end));
                }
            }
            int[] result = new int[count];
            j2cs.ipw61v.b(parts, 0, result, 0, count);
            return result;
        }

        internal void @as(int value)
        {
            // Sets the wrapper tag used by l and az.
            typeTag = value;
        }

        internal void ax(byte[] value)
        {
            // Appends pre-encoded bytes with no header; an IOException is rethrown wrapped in
            // ipw61bn.
            try
            {
                output.l(value);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
        }

        internal void aw(byte[] value)
        {
            // Writes the bytes under tag 4.
            ab(value, 4);
        }

        internal void aj(int value)
        {
            // Writes a signed integer under tag 2.
            e(value, 2);
        }

        internal void ay(bool value, int valueTag)
        {
            // True becomes -1, which e encodes as the single byte FF.
            e(value ? -1 : 0, valueTag);
        }

        internal void ad(bool value)
        {
            e(value ? -1 : 0, 1);
        }

        internal void ai(int value)
        {
            // Writes an unsigned integer under tag 10.
            d(value, 10);
        }

        internal void aa(byte[] value, int valueTag)
        {
            ab(value, valueTag);
        }

        internal void y(j2cs.ipw61s value, int valueTag)
        {
            EncodeObjectIdentifier(b(value), 6);
        }

        internal void c(j2cs.ipw61s value)
        {
            EncodeObjectIdentifier(b(value), 6);
        }

        internal void u()
        {
            // Wrapper tag 48 (0x30).
            typeTag = 48;
        }

        internal void q()
        {
            // Wrapper tag 49 (0x31).
            typeTag = 49;
        }

        // Encodes a signed integer in as few bytes as possible.
        internal void e(int value, int valueTag)
        {
            // Drops a leading byte while the top nine bits are all zero or all one, because the
            // next byte's top bit then carries the sign. For example, 127 gives 7F, 128 gives 00
            // 80, and -1 gives FF.
            long mask = 0xFF800000L;
            int count = 4;
            while (((value & mask) == 0L || (value & mask) == mask) && count > 1)
            {
                count--;
                value <<= 8;
            }
            try
            {
                WriteHeader(output, valueTag, count);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
            for (; count > 0; count--)
            {
                // Writes the top byte each time and shifts the next one into place.
                output.c((byte)((uint)value >> 24));
                value <<= 8;
            }
        }

        // Encodes an unsigned integer in as few bytes as possible.
        internal void d(int value, int valueTag)
        {
            bool pad = false;
            int count = 4;
            // A value whose top bit is set needs a leading 00 so it is not read back as negative;
            // e.g. 0x80000000 encodes as 00 80 00 00 00.
            if (((uint)value >> 24 & 128) != 0)
            {
                pad = true;
                count++;
            }
            long mask = 0xFF800000L;
            // Leading zero bytes are trimmed while the remaining top bit stays clear; e.g. 200
            // becomes 00 C8.
            while ((value & mask) == 0L && count > 1)
            {
                count--;
                value <<= 8;
            }
            try
            {
                WriteHeader(output, valueTag, count);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
            if (pad)
            {
                output.c(0);
                count--;
            }
            for (; count > 0; count--)
            {
                output.c((byte)((uint)value >> 24));
                value <<= 8;
            }
        }

        // Encodes a 64-bit unsigned integer.
        internal void a(long value, int valueTag)
        {
            bool pad = false;
            int count = 8;
            uint low = (uint)value;
            uint high = (uint)((ulong)value >> 32);
            uint mask = 0xFF000000u;
            // All eight bytes are always written, plus a leading 00 when the top bit is set, so 1
            // encodes as 00 00 00 00 00 00 00 01.
            if (((high & mask) >> 24 & 128u) > 0u)
            {
                pad = true;
                count++;
            }
            try
            {
                WriteHeader(output, valueTag, count);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
            if (pad)
            {
                output.c(0);
                count--;
            }
            for (; count > 0; count--)
            {
                output.c((byte)((high & mask) >> 24));
                // high and low act as one 64-bit register shifted left a byte at a time, with
                // low's top byte moving into high.
                high = high << 8 | (low & mask) >> 24;
                low <<= 8;
            }
        }

        // Encodes an octet string.
        internal void ab(byte[] value, int valueTag)
        {
            // Null fails with 445; an empty array writes a header with length 0.
            if (value == null)
            {
                throw new BerException(445);
            }
            try
            {
                WriteHeader(output, valueTag, value.Length);
                output.l(value);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
        }

        internal void z(j2cs.ipw61s value, int valueTag)
        {
            try
            {
                // Converts the text to bytes through j2cs.ipw61h and writes them as an octet
                // string; a j2cs.ipw61b failure becomes 445.
                ab(j2cs.ipw61h.d(j2cs.ipw61h.b(value)), valueTag);
            }
            catch (j2cs.ipw61b)
            {
                throw new BerException(445);
            }
        }

        // Encodes an empty value.
        internal void ah(int valueTag)
        {
            try
            {
                WriteHeader(output, valueTag, 0);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
        }

        // Encodes an object identifier.
        private void EncodeObjectIdentifier(int[] parts, int valueTag)
        {
            int count = parts.Length;
            int i = 0;
            uint value, mask, probe;
            int shift, probeShift;
            j2cs.ipw61e encoded = new j2cs.ipw61e();
            // With fewer than two arcs, only a single 0 byte is written for the combined first
            // pair.
            if (count < 2)
            {
                encoded.c(0);
                i++;
            }
            else
            {
                // The first two arcs share one byte; e.g. 1.3 becomes 43.
                encoded.c(40 * parts[0] + parts[1]);
                i += 2;
            }
            while (i < count)
            {
                value = (uint)parts[i++];
                // Values below 127 fit in one byte with the continuation bit clear.
                if (value < 127u)
                {
                    encoded.m(value);
                }
                else
                {
                    mask = 127u;
                    shift = 0;
                    probe = 127u;
                    probeShift = 0;
                    // Finds the highest 7-bit group that holds a set bit, and mask and shift then
                    // select that group. For 300, group 1 holds the value 2, so the output is 82
                    // 2C.
                    while (probe != 0u)
                    {
                        if ((value & probe) != 0u)
                        {
                            mask = probe;
                            shift = probeShift;
                        }
                        probe <<= 7;
                        probeShift += 7;
                    }
                    while (mask != 127u)
                    {
                        // Shifting the truncated top group 0xF0000000 right by 7 leaves only four
                        // bits; this restores the full group at bits 21-27.
                        if (mask == 0x01E00000u)
                        {
                            mask = 0x0FE00000u;
                        }
                        encoded.m((value & mask) >> shift | 128u);
                        mask >>= 7;
                        shift -= 7;
                    }
                    // The last group is written with the continuation bit clear.
                    encoded.m(value & mask);
                }
            }
            byte[] bytes = encoded.d();
            try
            {
                // The content is built first because the header needs its byte count.
                WriteHeader(output, valueTag, bytes.Length);
                output.l(bytes);
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
        }

        // Appends the output of another encoder, wrapped in its type tag.
        internal void az(ipw61d9 other)
        {
            try
            {
                // A zero typeTag appends the other encoder's bytes bare, with no header; otherwise
                // other.output.e() supplies the header's length.
                if (other.typeTag != 0)
                {
                    WriteHeader(output, other.typeTag, (int)other.output.e());
                }
                output.l(other.output.d());
            }
            catch (IOException ex)
            {
                throw new ipw61bn(ex);
            }
        }

        private static void WriteHeader(j2cs.ipw61q stream, int valueTag, int valueLength)
        {
            stream.c(valueTag);
            WriteLength(stream, valueLength);
        }

        private static void WriteLength(j2cs.ipw61q stream, int valueLength)
        {
            if (valueLength < 128)
            {
                // Short form for lengths below 128.
                stream.c(valueLength);
            }
            else
            {
                int byteCount = 0;
                // byteCount becomes the index of the highest nonzero byte plus one; e.g. 300 needs
                // two bytes and is written 82 01 2C.
                for (int i = 0; i < 4; i++)
                {
                    if (valueLength >> 8 * i != 0)
                    {
                        byteCount = i + 1;
                    }
                }
                stream.c(byteCount | 128);
                for (int i = byteCount; i > 0; i--)
                {
                    stream.m((uint)(valueLength >> 8 * i - 8 & 255));
                }
            }
        }

        // Returns the encoded bytes.
        internal byte[] l()
        {
            byte[] result;
            // A nonzero typeTag wraps the content in a header carrying its length; e.g. typeTag 48
            // over 3 bytes gives 30 03 followed by those bytes. Otherwise the raw content is
            // returned.
            if (typeTag != 0)
            {
                j2cs.ipw61e wrapper = new j2cs.ipw61e();
                try
                {
                    WriteHeader(wrapper, typeTag, (int)output.e());
                    wrapper.l(output.d());
                    result = wrapper.d();
                }
                catch (IOException ex)
                {
                    throw new ipw61bn(ex);
                }
            }
            else
            {
                result = output.d();
            }
            return result;
        }
    }
}
