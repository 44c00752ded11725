/*
 * Carries one pending socket request: its callback and the caller's buffer window, where position
 * moves from start toward the exclusive end as bytes are copied.
 */
using System;

namespace nsoftware.core
{
    // Async result of a simulated socket operation, holding the caller's buffer window.
    internal class ipw61a6 : ipw61ev
    {
        internal AsyncCallback callback;
        internal byte[] buffer;
        internal int start;
        internal int position;
        internal int end;

        internal ipw61a6(object state) : base(state)
        {
        }

        internal ipw61a6(AsyncCallback callback, object state, byte[] buffer, int offset, int size) : base(state)
        {
            this.callback = callback;
            this.buffer = buffer;
            // position minus start counts the bytes transferred so far.
            start = position = offset;
            end = offset + size;
        }
    }
}
