// Stand-in for the Windows CE handle table of the kernel objects ProntoLib opens through coredll
// (device files such as PTO1: and WAV1:, message queues).
using System;
using System.Collections.Generic;
using System.Threading;

namespace ProntoDevice
{
    internal static class Handles
    {
        static readonly Dictionary<long, object> table = new Dictionary<long, object>();
        static long next = 0x5000;

        internal static IntPtr Add(object o)
        {
            lock (table)
            {
                long h = Interlocked.Increment(ref next);
                table[h] = o;
                return new IntPtr(h);
            }
        }

        internal static T Get<T>(IntPtr h) where T : class
        {
            lock (table) { object o; return table.TryGetValue(h.ToInt64(), out o) ? o as T : null; }
        }

        internal static object Remove(IntPtr h)
        {
            lock (table)
            {
                object o;
                if (!table.TryGetValue(h.ToInt64(), out o)) return null;
                table.Remove(h.ToInt64());
                return o;
            }
        }
    }
}
