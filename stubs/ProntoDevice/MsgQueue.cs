// Stand-in for Windows CE point-to-point message queues (CreateMsgQueue, ReadMsgQueue, WriteMsgQueue,
// CloseMsgQueue in coredll): the PTO1: driver writes its device events into the queue a reader registered.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;

namespace ProntoDevice
{
    public sealed class MsgQueue
    {
        readonly Queue<byte[]> messages = new Queue<byte[]>();
        readonly int maxMessage;
        readonly int maxMessages;
        bool closed;

        internal MsgQueue(int maxMessage, int maxMessages)
        {
            this.maxMessage = maxMessage > 0 ? maxMessage : 256;
            this.maxMessages = maxMessages > 0 ? maxMessages : int.MaxValue;
        }

        internal bool Write(byte[] data)
        {
            lock (messages)
            {
                if (closed || data.Length > maxMessage || messages.Count >= maxMessages) return false;
                messages.Enqueue(data);
                Monitor.PulseAll(messages);
                return true;
            }
        }

        /// <summary>Waits up to timeout ms (-1: forever) for a message; false when the queue is closed or the wait times out.</summary>
        internal bool Read(IntPtr buffer, int size, out int read, int timeout)
        {
            read = 0;
            lock (messages)
            {
                DateTime end = timeout < 0 ? DateTime.MaxValue : DateTime.UtcNow.AddMilliseconds(timeout);
                while (messages.Count == 0 && !closed)
                {
                    if (timeout < 0) Monitor.Wait(messages);
                    else
                    {
                        TimeSpan left = end - DateTime.UtcNow;
                        if (left <= TimeSpan.Zero || !Monitor.Wait(messages, left)) return false;
                    }
                }
                if (closed) return false;
                byte[] m = messages.Dequeue();
                read = Math.Min(m.Length, size);
                Marshal.Copy(m, 0, buffer, read);
                return true;
            }
        }

        internal void Close()
        {
            lock (messages) { closed = true; Monitor.PulseAll(messages); }
        }
    }
}
