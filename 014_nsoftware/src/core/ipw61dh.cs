/*
 * Acts as a socket that talks to no network. Records from an ipw61ak whose a field is 1 are served
 * to reads, and every other record becomes expected outgoing lines. LoadNextRecord advances only
 * once the current incoming record is used up, the expected lines are matched and no timer runs,
 * which keeps reads in step with the conversation. bp matches sent lines against expected ones,
 * carrying partial lines across calls, and starts a 100 ms timer while the sent text is shorter
 * than expected. Reads wait in pendingReads until ProcessPendingReads can fill them, after a send
 * or when the timer stops.
 */
using System;
using System.Collections;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace nsoftware.core
{
    // Socket stand-in that replays recorded traffic: incoming records answer reads,
    // outgoing lines are compared with the expected lines of the recording.
    internal class ipw61dh : ipw61ax
    {
        /// <summary>
        /// Set by bl and cleared by bt or bs.
        /// </summary>
        private bool connected;
        /// <summary>
        /// Next entry of records to examine; recordPosition counts the bytes of currentRecord
        /// already handed to reads.
        /// </summary>
        private int recordIndex;
        private ArrayList records;
        private int recordPosition;
        private ipw61de currentRecord;
        private Timer timer;
        /// <summary>
        /// Lowercase line starts whose remaining text may differ, provided the sent and the
        /// expected line both start with the same prefix.
        /// </summary>
        private string[] ignoredPrefixes = new string[] { " ", "--boundary", "message-id: ", "authorization: ", "date: ",
            "content-type: ", "content-length: ", "helo", "ehlo" };
        /// <summary>
        /// When false, any mismatched complete line is accepted; when true, a mismatch throws
        /// unless an ignored prefix covers it.
        /// </summary>
        private bool strict = false;
        /// <summary>
        /// Latched to true the first time a blank line is seen on the sent side, or on the expected
        /// side for the next field.
        /// </summary>
        private bool sentBlankLine = false;
        private bool expectedBlankLine = false;
        private bool optionValue = true;
        private ArrayList expectedLines = new ArrayList();
        /// <summary>
        /// Leftovers carried between bp calls: a sent line not yet ending in a line feed, and the
        /// expected text it is compared with.
        /// </summary>
        private byte[] partialSent = new byte[0];
        private byte[] partialExpected = new byte[0];
        /// <summary>
        /// Reads, and requests from bq, that could not complete yet; they are retried by
        /// ProcessPendingReads.
        /// </summary>
        private Queue pendingReads = new Queue(1);
        /// <summary>
        /// Counts ticks of the current timer up to 30, which is about three seconds at 100 ms.
        /// </summary>
        private int timerTicks = 0;
        /// <summary>
        /// Guards timer and timerTicks between the timer thread and bp.
        /// </summary>
        private readonly object timerLock = new object();

        internal ipw61dh(ipw61ak source, bool strict) : base((object)null)
        {
            records = source.a();
            this.strict = strict;
            // Preloads the expected lines and the first incoming record so that an initial read
            // can be answered.
            LoadNextRecord();
        }

        public override void bk(EndPoint remoteEndPoint)
        {
        }

        // Completes a connect at once.
        public override IAsyncResult bl(EndPoint remoteEndPoint, AsyncCallback callback, object state)
        {
            ipw61a6 result = new ipw61a6(state);
            // Sets both b and c before the callback runs synchronously on the caller's thread.
            result.b = result.c = true;
            connected = true;
            callback(result);
            return result;
        }

        public override void bm(IAsyncResult asyncResult)
        {
        }

        // Whether the socket is connected.
        public override bool bw()
        {
            return connected;
        }

        // Splits a byte range into lines, each keeping its line feed.
        private ArrayList SplitLines(byte[] data, int start, int end)
        {
            ArrayList lines = new ArrayList();
            for (int index = start; index < end; index++)
            {
                // The last byte of the range closes a final line even without a line feed, so
                // "ab\ncd" gives "ab\n" and "cd"; an empty range gives no lines.
                if (data[index] == 10 || index + 1 == end)
                {
                    byte[] line = new byte[index + 1 - start];
                    Array.Copy(data, start, line, 0, line.Length);
                    start = index + 1;
                    lines.Add(line);
                }
            }
            return lines;
        }

        // Joins two byte arrays.
        private byte[] Concat(byte[] first, byte[] second)
        {
            byte[] result;
            // When first is empty, the second array itself is returned rather than a copy.
            if (first.Length != 0)
            {
                result = new byte[first.Length + second.Length];
                Array.Copy(first, 0, result, 0, first.Length);
                Array.Copy(second, 0, result, first.Length, second.Length);
            }
            else
            {
                result = second;
            }
            return result;
        }

        // Returns true if the two arrays are equal.
        private bool BytesEqual(byte[] first, byte[] second)
        {
            int index = CommonPrefixLength(first, second);
            return index == first.Length && index == second.Length;
        }

        // Indicates whether data ends with suffix.
        private bool EndsWith(byte[] suffix, byte[] data)
        {
            // An empty suffix matches any data; data shorter than the suffix never matches.
            int offset = data.Length - suffix.Length;
            if (offset < 0)
            {
                return false;
            }
            for (int index = suffix.Length - 1; index >= 0; index--)
            {
                if (suffix[index] != data[offset + index])
                {
                    return false;
                }
            }
            return true;
        }

        // Returns the length of the common leading part of the two arrays.
        private int CommonPrefixLength(byte[] first, byte[] second)
        {
            int index = 0;
            for (; index < first.Length && index < second.Length; index++)
            {
                if (first[index] != second[index])
                {
                    break;
                }
            }
            return index;
        }

        // Determines if a line holds nothing but a line feed, optionally after a carriage return.
        private bool IsBlankLine(byte[] data)
        {
            bool result;
            // data must be non-empty; only exactly LF or CR LF counts as blank.
            if (data[data.Length - 1] != 10)
            {
                result = false;
            }
            else if (data.Length == 1 || data.Length == 2 && data[0] == 13)
            {
                result = true;
            }
            else
            {
                result = false;
            }
            return result;
        }

        private string ToAscii(byte[] data)
        {
            // Bytes above 127 decode as '?' under Encoding.ASCII.
            return Encoding.ASCII.GetString(data, 0, data.Length);
        }

        // Moves on to the next recorded data to receive, collecting the expected outgoing lines on the way.
        private bool LoadNextRecord()
        {
            // Refuses to advance, returning false, while the recording is exhausted, the current
            // incoming record has unread bytes, expected lines are pending, or a timer waits for
            // more sent data.
            if (recordIndex == records.Count)
            {
                return false;
            }
            if (currentRecord != null && recordPosition != currentRecord.b.Length)
            {
                return false;
            }
            if (expectedLines.Count != 0)
            {
                return false;
            }
            if (timer != null)
            {
                return false;
            }
            while (recordIndex != records.Count)
            {
                ipw61de record = (ipw61de)records[recordIndex];
                // An incoming record stops the scan. It becomes current only if no outgoing lines
                // were gathered before it; otherwise it stays at recordIndex for a later call,
                // after those lines are matched.
                if (record.a == 1)
                {
                    if (expectedLines.Count == 0)
                    {
                        recordPosition = 0;
                        currentRecord = record;
                        recordIndex++;
                    }
                    break;
                }
                expectedLines.AddRange(SplitLines(record.b, 0, record.b.Length));
                recordIndex++;
            }
            // True means the scan ran, not that an incoming record was loaded.
            return true;
        }

        // Copies recorded incoming data into a read request; returns whether the request can complete.
        private bool FillRead(ipw61a6 request)
        {
            // A zero-size request copies nothing.
            if (request.position != request.end)
            {
                if (currentRecord == null || recordPosition == currentRecord.b.Length)
                {
                    LoadNextRecord();
                }
                if (currentRecord != null && recordPosition != currentRecord.b.Length)
                {
                    // Copies as much as both the request window and the record's remainder allow;
                    // e.g. 10 free bytes against 4 left copies 4, so a read never spans two
                    // records.
                    int count = Math.Min(request.end - request.position, currentRecord.b.Length - recordPosition);
                    Array.Copy(currentRecord.b, recordPosition, request.buffer, request.position, count);
                    recordPosition += count;
                    request.position += count;
                }
            }
            // Completes when some bytes arrived, or when nothing more can arrive because no timer
            // and no expected lines wait; the latter lets a read finish empty at the recording's
            // end.
            return timer == null && expectedLines.Count == 0 || request.position != request.start;
        }

        // Starts a read; completes it at once when data is available, otherwise queues it.
        public override IAsyncResult bn(byte[] buffer, int offset, int size, SocketFlags flags, AsyncCallback callback, object state)
        {
            ipw61a6 request = new ipw61a6(callback, state, buffer, offset, size);
            if (FillRead(request))
            {
                // Queued reads get one retry before this read's callback runs synchronously.
                ProcessPendingReads();
                request.b = request.c = true;
                callback(request);
            }
            else
            {
                pendingReads.Enqueue(request);
            }
            return request;
        }

        // Returns the number of bytes read.
        public override int bo(IAsyncResult asyncResult)
        {
            ipw61a6 request = (ipw61a6)asyncResult;
            return request.position - request.start;
        }

        private void OnTimer(object state)
        {
            bool ended = false;
            lock (timerLock)
            {
                // A tick that arrives after the timer was disposed does nothing.
                if (timer == null)
                {
                    return;
                }
                timerTicks++;
                // Stops after 30 ticks, or as soon as the sent partial line is at least as long as
                // the expected one, and then lets waiting reads proceed.
                if (timerTicks == 30 || partialSent.Length >= partialExpected.Length)
                {
                    timer.Dispose();
                    timer = null;
                    timerTicks = 0;
                    ended = true;
                }
            }
            // Retried outside the lock: a completed read calls back into the owner, which takes
            // its own lock, while a send holds that lock and takes this one.
            if (ended)
            {
                ProcessPendingReads();
            }
        }

        // Retries the queued reads once each.
        private void ProcessPendingReads()
        {
            // The loop is bounded by the starting count, so requests requeued during this pass are
            // not retried again in it; order stays first in, first out.
            for (int count = pendingReads.Count; count > 0; count--)
            {
                if (pendingReads.Count == 0)
                {
                    break;
                }
                ipw61a6 request = (ipw61a6)pendingReads.Dequeue();
                // A zero-size request completes without copying.
                if (request.end == request.start || FillRead(request))
                {
                    request.c = true;
                    request.callback(request);
                }
                else
                {
                    pendingReads.Enqueue(request);
                }
            }
        }

        // Sends data, comparing it line by line with the expected outgoing lines.
        public override int bp(byte[] buffer, int offset, int size, SocketFlags flags)
        {
            int start = offset;
            int end = offset + size;
            // The buffer is cut into lines once; offset advances only by whole lines consumed, so
            // the return value counts the bytes accepted.
            ArrayList lines = SplitLines(buffer, offset, end);
            while (offset != end)
            {
                // When no expected text is queued and no partial expected line awaits completion,
                // the next outgoing record is pulled; if none exists, the rest of the buffer is
                // not accepted.
                if (expectedLines.Count == 0 && !EndsWith(new byte[] { 10 }, partialExpected))
                {
                    LoadNextRecord();
                    if (expectedLines.Count == 0 && partialExpected.Length == 0)
                    {
                        break;
                    }
                }
                // Builds one complete sent line, starting from any leftover of an earlier call;
                // the expected side is assembled the same way below.
                byte[] sent = partialSent;
                partialSent = new byte[0];
                while (!EndsWith(new byte[] { 10 }, sent) && lines.Count != 0)
                {
                    byte[] line = (byte[])lines[0];
                    sent = Concat(sent, line);
                    offset += line.Length;
                    lines.RemoveAt(0);
                }
                byte[] expected = partialExpected;
                partialExpected = new byte[0];
                while (!EndsWith(new byte[] { 10 }, expected) && expectedLines.Count != 0)
                {
                    expected = Concat(expected, (byte[])expectedLines[0]);
                    expectedLines.RemoveAt(0);
                }
                if (!sentBlankLine)
                {
                    sentBlankLine = IsBlankLine(sent);
                }
                if (!expectedBlankLine)
                {
                    expectedBlankLine = IsBlankLine(expected);
                }
                if (BytesEqual(sent, expected))
                {
                    continue;
                }
                // Both sides hold complete but different lines. For example, "Date: Mon" against
                // "date: Tue" share the prefix "date: " and pass; any other difference passes only
                // when strict is false.
                if (sent[sent.Length - 1] == 10 && expected[expected.Length - 1] == 10)
                {
                    string sentText = ToAscii(sent).ToLower();
                    string expectedText = ToAscii(expected).ToLower();
                    foreach (string prefix in ignoredPrefixes)
                    {
                        if (sentText.StartsWith(prefix) && expectedText.StartsWith(prefix))
                        {
                            sentText = null;
                            break;
                        }
                    }
                    if (sentText == null || !strict)
                    {
                        continue;
                    }
                    throw new Exception("Daddy said this line <" + ToAscii(sent) + "> is not ok. Instead, it should have been <" + ToAscii(expected) + ">.");
                }
                // At least one side is still incomplete, so both are kept for the next call; if
                // the sent line is complete, the rest of the buffer is left unaccepted.
                partialSent = sent;
                partialExpected = expected;
                if (sent[sent.Length - 1] == 10)
                {
                    break;
                }
            }
            // A running timer gets an immediate tick, which may stop it once the sent text has
            // caught up. Otherwise a timer starts when the sent partial line is shorter than the
            // expected one. Monitor locks are reentrant, so OnTimer can take timerLock here.
            lock (timerLock)
            {
                if (timer != null)
                {
                    OnTimer(null);
                }
                else if (partialSent.Length < partialExpected.Length)
                {
                    timer = new Timer(new TimerCallback(OnTimer), null, 100, 100);
                }
                ProcessPendingReads();
            }
            // Bytes of whole lines consumed, which may be fewer than size.
            return offset - start;
        }

        public override bool bu()
        {
            return optionValue;
        }

        public override void bv(bool value)
        {
            optionValue = value;
        }

        public override object bx(SocketOptionLevel optionLevel, SocketOptionName optionName)
        {
            return null;
        }

        public override EndPoint by()
        {
            return null;
        }

        public override bool bz(int microSeconds, SelectMode mode)
        {
            // Polling always reports ready.
            return true;
        }

        public override void b0(SocketOptionLevel optionLevel, SocketOptionName optionName, int optionValue)
        {
        }

        public override void b1(SocketOptionLevel optionLevel, SocketOptionName optionName, object optionValue)
        {
        }

        public override IAsyncResult bq(byte[] buffer, int offset, int size, SocketFlags flags, AsyncCallback callback, object state)
        {
            ipw61a6 request = new ipw61a6(callback, state, buffer, offset, size);
            // Completes at once unless a timer is running; in that case it waits in pendingReads
            // alongside the reads.
            if (timer == null)
            {
                request.b = request.c = true;
                callback(request);
            }
            else
            {
                pendingReads.Enqueue(request);
            }
            return request;
        }

        public override void br(IAsyncResult asyncResult)
        {
        }

        public override void bt()
        {
            // Closing and shutdown only clear connected.
            connected = false;
        }

        public override void bs(SocketShutdown how)
        {
            connected = false;
        }
    }
}
