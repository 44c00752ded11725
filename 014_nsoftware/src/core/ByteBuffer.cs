/*
 * Resizable byte store with an explicit count that can adopt an existing array, append, delete
 * ranges, replace every occurrence of a pattern and search forwards or backwards. All edits work
 * in place on one backing array, whose capacity beyond count is not content, and growth reserves a
 * quarter extra. Mutating methods return the same instance so calls can be chained. ToArray and
 * Slice copy out counted bytes while GetBuffer exposes the backing array itself, and the static
 * search and comparison helpers serve the instance versions too.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
class ByteBuffer
{
    public ByteBuffer()
    {
    }

    /// <summary>
    /// Stores the value ToEncodedText passes on; it stays null until this is called.
    /// </summary>
    internal ByteBuffer SetEncoding(ipw61s encoding)
    {
        this.encoding = encoding;
        ByteBuffer result = this;
        return result;
    }

    /// <summary>
    /// A backing array of any size other than 256 is swapped for a fresh 256-byte one; a 256-byte
    /// array is kept with its old bytes left in place.
    /// </summary>
    internal void Reset()
    {
        this.count = 0;
        if (this.buffer.Length != 256)
        {
            this.buffer = new byte[256];
        }
    }

    /// <summary>
    /// Adopts the caller's array rather than a copy, so in-place edits change the caller's array
    /// until a growth moves the content; length must not exceed data.Length.
    /// </summary>
    internal ByteBuffer Wrap(byte[] data, int length)
    {
        this.buffer = data;
        this.count = length;
        ByteBuffer result = this;
        return result;
    }

    internal ByteBuffer Wrap(byte[] data)
    {
        ByteBuffer result = Wrap(data, data.Length);
        return result;
    }

    internal ByteBuffer WrapOrAppend(byte[] data)
    {
        // An empty buffer adopts data directly; otherwise data is added after the existing bytes.
        ByteBuffer target = this.count == 0 ?
			Wrap(data)
			: Append(data);
		ByteBuffer result = target;
        return result;
    }

    internal ByteBuffer Append(byte[] data)
    {
        ByteBuffer result = Append(data, 0, data.Length);
        return result;
    }

    /// <summary>
    /// end is exclusive, so start 2 and end 5 append three bytes; a null array changes nothing.
    /// </summary>
    internal ByteBuffer Append(byte[] data, int start, int end)
    {
        if (data != null)
        {
            int length = end - start;
            EnsureCapacity(length);
            ipw61v.b(data, start, this.buffer, this.count, length);
            this.count += length;
        }
        ByteBuffer result = this;
        return result;
    }

    internal ByteBuffer Append(byte value)
    {
        EnsureCapacity(1);
        byte[] target = this.buffer;
        ByteBuffer result;
        int index;
        this.count = (index = this.count) + 1;
        target[index] = value;
        result = this;
        return result;
    }

    internal ByteBuffer Remove(int start, int end)
    {
        // Invalid or empty ranges are ignored without an error.
        if (0 <= start && start < end && end <= this.count)
        {
            // Shifts the tail left over the removed bytes: with count 10, Remove(2, 5) moves bytes
            // 5 to 9 to positions 2 to 6 and leaves count 7.
            ipw61v.b(this.buffer, end, this.buffer, start, this.count - end);
            this.count -= end - start;
        }
        ByteBuffer result = this;
        return result;
    }

    internal ByteBuffer RemoveFrom(int start)
    {
        ByteBuffer result = Remove(start, this.count);
        return result;
    }

    internal ByteBuffer Replace(byte[] find, byte[] replacement, int start)
    {
        // A start at or beyond count does nothing; an empty find never matches, so the loop ends
        // at once.
        if (0 <= start && start < this.count)
        {
            while (true)
            {
                int found = IndexOf(find, start);
                if (found == -1)
                {
                    break;
                }
                int tailStart = found + find.Length;
                int newTailStart = found + replacement.Length;
                // growth is negative for a shorter replacement; EnsureCapacity then leaves the
                // array alone and only the count shrinks.
                int growth = newTailStart - tailStart;
                EnsureCapacity(growth);
                // The tail moves before the replacement is written so no unread byte is
                // overwritten: for a b X c d with find X and replacement Y Y, c d moves from 3 to
                // 4, Y Y lands at 2 and count becomes 6.
                ipw61v.b(this.buffer, tailStart, this.buffer, newTailStart, this.count - tailStart);
                ipw61v.b(replacement, 0, this.buffer, found, replacement.Length);
                // Searching resumes after the inserted bytes, so a replacement that contains find
                // is not matched again.
                start = found + replacement.Length;
                this.count += growth;
            }
        }
        ByteBuffer result = this;
        return result;
    }

    internal ByteBuffer Replace(byte[] find, byte[] replacement)
    {
        ByteBuffer result = Replace(find, replacement, 0);
        return result;
    }

    private void EnsureCapacity(int extra)
    {
        int needed = this.count + extra;
        if (this.buffer.Length < needed)
        {
            // Adds a quarter of the needed size as headroom: count 250 and extra 10 give needed
            // 260 and a 325-byte array.
            byte[] grown = new byte[needed + needed / 4];
            ipw61v.b(this.buffer, 0, grown, 0, this.count);
            this.buffer = grown;
            // When set, a full garbage collection is forced after each growth.
            if (collectAfterGrow)
            {
                System.GC.Collect();
            }
        }
    }

    internal static int IndexOf(byte[] data, byte[] pattern, int start, int end)
    {
        // last is one past the highest index where a match still fits before end: end 10 and a
        // three-byte pattern give last 8, so candidates run up to 7, covering bytes 7 to 9.
        int last = end - pattern.Length + 1;
        if (pattern.Length == 0 || last < 0)
        {
            int notFound = -1;
            return notFound;
        }
        byte first = pattern[0];
        for (int i = start; i < last; i++)
        {
            if (data[i] == first)
            {
                int k;
                for (k = 1; k < pattern.Length; k++)
                {
                    if (data[i + k] != pattern[k])
                    {
                        break;
                    }
                }
                // k reaches the pattern length only if no byte differed.
                if (k == pattern.Length)
                {
                    int found = i;
                    return found;
                }
            }
        }
        int none = -1;
        return none;
    }

    internal static int IndexOf(byte[] data, byte[] pattern)
    {
        int result = IndexOf(data, pattern, 0, data.Length);
        return result;
    }

    internal int IndexOf(byte[] pattern, int start)
    {
        int result = IndexOf(this.buffer, pattern, start, this.count);
        return result;
    }

    internal int IndexOf(byte[] pattern)
    {
        int result = IndexOf(this.buffer, pattern, 0, this.count);
        return result;
    }

    internal static int LastIndexOf(byte[] data, byte[] pattern, int start, int stop)
    {
        // start arrives as the highest index a match may reach and moves back so the whole pattern
        // fits: start 9 with a three-byte pattern begins the scan at 7.
        start -= pattern.Length - 1;
        if (pattern.Length == 0 || start < 0)
        {
            int notFound = -1;
            return notFound;
        }
        byte first = pattern[0];
        // stop is exclusive; the instance overload passes -1 so index 0 is still checked.
        for (int i = start; i > stop; i--)
        {
            if (data[i] == first)
            {
                int k;
                for (k = 1; k < pattern.Length; k++)
                {
                    if (data[i + k] != pattern[k])
                    {
                        break;
                    }
                }
                if (k == pattern.Length)
                {
                    int found = i;
                    return found;
                }
            }
        }
        int none = -1;
        return none;
    }

    internal int LastIndexOf(byte[] pattern)
    {
        int result = LastIndexOf(this.buffer, pattern, this.count - 1, -1);
        return result;
    }

    internal byte ByteAt(int index)
    {
        byte result = this.buffer[index];
        return result;
    }

    /// <summary>
    /// Copies only the counted bytes, never spare capacity.
    /// </summary>
    internal byte[] ToArray()
    {
        byte[] copy = new byte[this.count];
        ipw61v.b(this.buffer, 0, copy, 0, this.count);
        byte[] result = copy;
        return result;
    }

    internal byte[] Slice(int start, int end)
    {
        byte[] copy = new byte[end - start];
        ipw61v.b(this.buffer, start, copy, 0, end - start);
        byte[] result = copy;
        return result;
    }

    internal byte[] Slice(int start)
    {
        byte[] result = Slice(start, this.count);
        return result;
    }

    internal int Count()
    {
        int result = this.count;
        return result;
    }

    /// <summary>
    /// The backing array may be longer than Count(); bytes past the count are not content.
    /// </summary>
    internal byte[] GetBuffer()
    {
        byte[] result = this.buffer;
        return result;
    }

    internal static bool AreEqual(byte[] left, byte[] right)
    {
        // Two null arrays also compare unequal, since any null yields false.
        if (left == null || right == null || left.Length != right.Length)
        {
            bool different = false;
            return different;
        }
        for (int i = 0; i < left.Length; i++)
        {
            if (left[i] != right[i])
            {
                bool mismatch = false;
                return mismatch;
            }
        }
        bool equal = true;
        return equal;
    }

    public ipw61s ToText()
    {
        ipw61s result = ipw61b2.ay(this.buffer, 0, this.count);
        return result;
    }

    public ipw61s ToEncodedText()
    {
        ipw61s result = ipw61b2.aj(this.buffer, 0, this.count, this.encoding);
        return result;
    }

    /// <summary>
    /// Capacity starts at 256 bytes with count 0.
    /// </summary>
    private byte[] buffer = new byte[256];
    private bool collectAfterGrow = false;
    private int count;
    private ipw61s encoding;
}
}
