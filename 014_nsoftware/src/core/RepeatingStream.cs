/*
 * Presents a byte array as a read-only, non-seekable stream that replays the array from its start
 * each time it runs out, until 1048576 bytes have been read in total. Position counts the bytes
 * read so far, and writes, seeks and length changes have no effect.
 */
using System;
using System.IO;

namespace nsoftware.core
{
class RepeatingStream : Stream
{
    internal RepeatingStream(byte[] data)
    {
        this.data = data;
        this.remaining = data.Length;
        // The total number of bytes the stream will ever return; Length reports the same cap.
        this.budget = 1048576;
    }

    public override bool CanRead
    {
        get 
        {
            bool canRead = true;
            return canRead;
        }
    }

    public override bool CanWrite
    {
        get 
        {
            bool canWrite = false;
            return canWrite;
        }
    }

    public override bool CanSeek
    {
        get 
        {
            bool canSeek = false;
            return canSeek;
        }
    }

    public override void Flush()
    {
    }

    public override long Seek(long position, System.IO.SeekOrigin so)
    {
        long result = 0;
        return result;
    }

    public override long Length
    {
        get 
        {
            long length = 1048576;
            return length;
        }
    }

    public override void SetLength(long length)
    {
    }

    public override long Position
    {
        get 
        {
            long position = 1048576 - budget;
            return position;
        }

        set 
        {
        }
    }

    public override void Write(byte[] buffer, int offset, int count)
    {
    }

    public override int Read(byte[] buffer, int offset, int count)
    {
        // A single read never crosses the end of the array or the budget: with 3 bytes of data and
        // count 5, it returns 3 and the next read starts over at the first byte.
        int toCopy = count;
        if (toCopy > remaining)
        {
            toCopy = remaining;
        }
        if (toCopy > budget)
        {
            toCopy = budget;
        }
        Array.Copy((System.Array)(data), data.Length - remaining, (System.Array)(buffer), offset, toCopy);
        remaining -= toCopy;
        // Once budget reaches 0, every later read returns 0, which ends the stream for callers; an
        // empty array also gives 0 on every read.
        budget -= toCopy;
        if (remaining == 0)
        {
            remaining = data.Length;
        }
        int result = toCopy;
        return result;
    }

    private byte[] data;
    private int remaining;
    private int budget;
}
}
