/*
 * Holds the timing, pending-error and interrupt state for the socket classes built on it, and
 * supplies the wait step their blocking loops call again and again. A blocking loop calls e6 to
 * restart the timeout and clear any earlier error, then calls x or hc until its condition holds. x
 * throws whatever error has been recorded, whether by n, by cy or by an async callback. dw
 * restarts a non-absolute timeout on each unit of activity. c9 maps the named settings
 * AbsoluteTimeout, UseMasterThread, Interrupt and GuiAvailable onto these fields.
 */
using nsoftware.core.j2cs;
using System;
using System.Threading;
using System.Windows.Forms;

namespace nsoftware.core
{
    internal class ipw61b6 : ipw61bp, ipw61es
    {
        protected internal int timeout;

        protected internal bool absoluteTimeout;

        /// <summary>
        /// Zero means no clock is running: az sets it to 0 when timeout is 0, and hc then waits a
        /// fixed 100 instead of working out what remains.
        /// </summary>
        protected internal long timeoutStart;

        protected internal Thread masterThread;
        private bool guiAvailable;
        /// <summary>
        /// n keeps only the first error. x throws it before and after each wait until e6 or n(null)
        /// clears it.
        /// </summary>
        protected internal ipw61bn pendingError = null;
        protected internal ipw61b7 backgroundTask = null;
        private ipw61o threadStack = new ipw61o();
        private bool useMasterThread = true;

        // The subclasses use these short names for the fields above.
        protected internal new ipw61bn a { get { return pendingError; } set { pendingError = value; } }
        protected internal new int c { get { return timeout; } set { timeout = value; } }
        protected internal new long e { get { return timeoutStart; } set { timeoutStart = value; } }
        protected internal new Thread f { get { return masterThread; } set { masterThread = value; } }

        internal ipw61b6(object javaThis)
            : base(javaThis)
        {
            // guiAvailable starts true. An ipw61bn thrown by af, which a subclass may override, is
            // swallowed so construction still completes.
            try
            {
                af(true);

            }
            catch (ipw61bn)
            {
            }
        }

        internal void cr(bool val)
        {
            useMasterThread = val;
        }

        internal bool hf()
        {
            return useMasterThread;
        }

        /// <summary>
        /// The current masterThread goes to threadStack and is replaced only when useMasterThread
        /// is true; with it false, both stay unchanged.
        /// </summary>
        internal void hj(Thread val)
        {
            if (useMasterThread)
            {
                threadStack.q(masterThread);
                masterThread = val;
            }
        }

        /// <summary>
        /// Does not check useMasterThread. With threadStack empty (g() is 0), masterThread becomes
        /// null.
        /// </summary>
        internal void f8()
        {
            if (threadStack.g() > 0)
            {
                masterThread = (Thread)(threadStack.b(threadStack.g() - 1));
                threadStack.a(threadStack.g() - 1);
            }
            else
            {
                masterThread = null;
            }
        }

        /// <summary>
        /// For each recognised name, returns the current value when attrib.b() is true; otherwise
        /// it applies the value from attrib and returns ipw61bp.d. Interrupt carries no value and
        /// always calls cy. Other names go to the base class.
        /// </summary>
        protected internal override ipw61s c9(ipw61en attrib)
        {
            if (attrib.a((ipw61s.e("AbsoluteTimeout"))))
            {
                if (attrib.b())
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + he());
                cq(attrib.e());
                return ipw61bp.d;
            }
            else if (attrib.a((ipw61s.e("UseMasterThread"))))
            {
                if (attrib.b())
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + hf());
                cr(attrib.e());
                return ipw61bp.d;
            }
            else if (attrib.a((ipw61s.e("Interrupt"))))
            {
                cy();
                return ipw61bp.d;
            }
            else if (attrib.a((ipw61s.e("GuiAvailable"))))
            {
                if (attrib.b())
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + hb());
                af(attrib.e());
                return ipw61bp.d;
            }
            return base.c9(attrib);
        }

        public virtual void cq(bool val)
        {
            absoluteTimeout = val;
        }

        public virtual bool he()
        {
            return absoluteTimeout;
        }

        public virtual void a2(int val)
        {
            ipw61g.d(s);
            try
            {
                timeout = val;
                ipw61g.b(s);
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        public virtual int ab()
        {
            return timeout;
        }

        /// <summary>
        /// Marks the start of a blocking operation: restarts the timeout clock and forgets any
        /// earlier error, so x does not throw it at once.
        /// </summary>
        internal void e6()
        {
            ipw61g.d(s);
            try
            {
                az();
                pendingError = null;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal virtual void az()
        {
            // Example: timeout 0 gives timeoutStart 0, meaning no limit; timeout 30 records the
            // current ipw61v.a() reading.
            timeoutStart = (timeout == 0) ? 0 : ipw61v.a();
        }

        internal virtual void cy()
        {
            ipw61g.d(s);
            try
            {
                // Error 301 goes through n, so it does not replace an error already pending. The
                // next x call throws whichever error is held.
                n(new ipw61bn(301));
                ipw61g.b(s);
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// The enabled argument is ignored; every call interrupts.
        /// </summary>
        internal override void ae(bool enabled)
        {
            cy();
        }

        internal void n(ipw61bn e)
        {
            // A null argument always clears. A non-null one is stored only when nothing is
            // pending, so the first error wins.
            if (((object)e == null) || ((object)pendingError == null))
            {
                pendingError = e;
            }
        }

        internal ipw61bn hd()
        {
            return pendingError;
        }

        public override void af(bool val)
        {
            ipw61g.d(s);
            try
            {
                guiAvailable = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        public bool hb()
        {
            return guiAvailable;
        }

        public void dw(int i)
        {
            // The argument is unused. With AbsoluteTimeout off and a clock running, each call
            // restarts the clock, so the limit measures time since the last activity; with
            // AbsoluteTimeout on, it counts from e6.
            if ((!absoluteTimeout) && (timeoutStart != 0))
            {
                az();
            }
        }

        public void ha()
        {
            ipw61g.d(s);
            try
            {
                x(50);
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal void hc()
        {
            // Example: timeoutStart 5000, timeout 10 and ipw61v.a() at 12000 give msec = 5000 +
            // 10000 - 12000 = 3000. Past the deadline msec turns negative and x throws
            // ipw61bn(201).
            int msec = (timeoutStart == 0) ? 100 : (int)(timeoutStart + (timeout * 1000) - ipw61v.a());
            x(msec);
        }

        internal virtual void x(int msec)
        {
            if (msec < 0) throw new ipw61bn(201);
            if ((object)pendingError != null)
            {
                throw pendingError;
            }
            // Application.DoEvents processes queued Windows Forms messages, so a UI thread stays
            // responsive while it waits here.
            if (guiAvailable)
            {
                Application.DoEvents();
            }
            if (msec > 0)
            {
                try
                {
                    // Each call waits at most 20, so x(100) returns after one step of 20, and
                    // callers loop and recheck their condition. Errors from the wait are
                    // swallowed.
                    ipw61g.a(s, ((msec > 20) ? 20 : msec));
                }
                catch (Exception)
                {
                }
            }
            // Checked again so that an error recorded during the wait surfaces at once.
            if ((object)pendingError != null)
            {
                throw pendingError;
            }
            return;
        }
    }
}
