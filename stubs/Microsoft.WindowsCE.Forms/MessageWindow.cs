// Stand-in for Microsoft.WindowsCE.Forms (.NET Compact Framework): MessageWindow and Message.
// A MessageWindow gets a handle from a process-wide table; SendMessage/PostMessage deliver a Message
// to the window's WndProc on the thread that created it (its synchronization context), or to a
// Windows Forms control's WndProc when the handle belongs to a control. Handles of neither kind
// belong to the native coredll stand-in (libcoredll.so, e.g. its speech server window): messages to
// them are handed to it, and it hands messages for these windows back through the bridge it is given.
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;

namespace Microsoft.WindowsCE.Forms
{
    public struct Message
    {
        public IntPtr HWnd;
        public int Msg;
        public IntPtr WParam;
        public IntPtr LParam;
        public IntPtr Result;

        public static Message Create(IntPtr hWnd, int msg, IntPtr wparam, IntPtr lparam)
        {
            return new Message { HWnd = hWnd, Msg = msg, WParam = wparam, LParam = lparam, Result = IntPtr.Zero };
        }

        public override string ToString()
        {
            return string.Format("msg=0x{0:x} hwnd=0x{1:x} wparam=0x{2:x} lparam=0x{3:x}", Msg, HWnd.ToInt64(), WParam.ToInt64(), LParam.ToInt64());
        }
    }

    public class MessageWindow : IDisposable
    {
        static readonly Dictionary<IntPtr, MessageWindow> windows = new Dictionary<IntPtr, MessageWindow>();
        static long nextHandle = 0x7E000000;

        readonly SynchronizationContext context;
        readonly Thread owner = Thread.CurrentThread;

        delegate IntPtr FindCallback(IntPtr caption);
        delegate int IsWindowCallback(IntPtr hwnd);
        delegate IntPtr DeliverCallback(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, int post);
        [DllImport("coredll")] static extern void coredll_set_bridge(FindCallback find, IsWindowCallback isWindow, DeliverCallback deliver);
        [DllImport("coredll")] static extern IntPtr coredll_deliver(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, int post, out int handled);
        static readonly FindCallback findCallback = c => FindWindow(Marshal.PtrToStringAnsi(c));
        static readonly IsWindowCallback isWindowCallback = h => Lookup(h) != null || System.Windows.Forms.Control.FromHandle(h) != null || CrossProcess.IsWindow(h) ? 1 : 0;
        static readonly DeliverCallback deliverCallback = (h, msg, w, l, post) =>
        {
            Message m = Message.Create(h, msg, w, l);
            if (post != 0) { Deliver(ref m, false, false); return IntPtr.Zero; }
            Deliver(ref m, true, false);
            return m.Result;
        };
        delegate IntPtr ForegroundCallback();
        delegate int TextCallback(IntPtr hwnd, IntPtr buffer, int length);
        [DllImport("coredll")] static extern void coredll_set_bridge2(ForegroundCallback foreground, TextCallback text);
        static readonly ForegroundCallback foregroundCallback = () =>
        {
            System.Windows.Forms.Form f = System.Windows.Forms.Form.ActiveForm;
            return f != null ? f.Handle : IntPtr.Zero;
        };
        static readonly TextCallback textCallback = (h, buffer, length) =>
        {
            MessageWindow w = Lookup(h);
            System.Windows.Forms.Control c = w == null ? System.Windows.Forms.Control.FromHandle(h) : null;
            string text = w != null ? w.Text : c != null ? c.Text : null;
            if (text == null || length <= 0) return 0;
            byte[] b = System.Text.Encoding.UTF8.GetBytes(text);
            int n = Math.Min(b.Length, length - 1);
            Marshal.Copy(b, 0, buffer, n);
            Marshal.WriteByte(buffer, n, 0);
            return n;
        };
        delegate IntPtr CaptureCallback();
        [DllImport("coredll")] static extern void coredll_set_bridge3(CaptureCallback capture);
        // GetCapture: the control that holds the mouse capture (Control.Capture), as Mono's XplatUI.GrabInfo tells it.
        static readonly CaptureCallback captureCallback = () =>
        {
            MethodInfo grabInfo = typeof(System.Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.XplatUI")?.GetMethod("GrabInfo", BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public);
            object[] args = new object[3];
            grabInfo?.Invoke(null, args);
            return args[0] is IntPtr h ? h : IntPtr.Zero;
        };
        static bool nativeBridge;

        static MessageWindow()
        {
            try
            {
                coredll_set_bridge(findCallback, isWindowCallback, deliverCallback);
                coredll_set_bridge2(foregroundCallback, textCallback);
                coredll_set_bridge3(captureCallback);
                nativeBridge = true;
                // Native threads (a playing audio server) must not call back while the runtime shuts down.
                EventHandler detach = (sender, e) => { coredll_set_bridge(null, null, null); coredll_set_bridge2(null, null); coredll_set_bridge3(null); };
                AppDomain.CurrentDomain.ProcessExit += detach;
                AppDomain.CurrentDomain.DomainUnload += detach;
            }
            catch (DllNotFoundException) { }
            catch (EntryPointNotFoundException) { }
        }
        IntPtr hwnd;

        [ThreadStatic] static SynchronizationContext threadContext;

        public MessageWindow()
        {
            context = SynchronizationContext.Current ?? ThreadContext();
            hwnd = CrossProcess.Claim(() => new IntPtr(Interlocked.Increment(ref nextHandle)));
            lock (windows) windows[hwnd] = this;
        }

        /// <summary>
        /// Like a window, a message window belongs to the thread that made it: messages posted to it are
        /// handled when that thread runs its message loop. Where no Windows Forms context can be made
        /// (no display), they are handled on the thread pool.
        /// </summary>
        static SynchronizationContext ThreadContext()
        {
            if (threadContext == null)
            {
                try { threadContext = new System.Windows.Forms.WindowsFormsSynchronizationContext(); }
                catch (Exception) { return null; }
            }
            return threadContext;
        }

        public IntPtr Hwnd { get { return hwnd; } }

        public string Text { get; set; }

        protected virtual void WndProc(ref Message m) { }

        /// <summary>Finds a message window by its text (FindWindow with a null class).</summary>
        public static IntPtr FindWindow(string text)
        {
            lock (windows)
                foreach (var w in windows.Values)
                    if (w.Text == text) return w.hwnd;
            return IntPtr.Zero;
        }

        static MessageWindow Lookup(IntPtr h)
        {
            lock (windows) { MessageWindow w; return windows.TryGetValue(h, out w) ? w : null; }
        }

        void Deliver(ref Message m, bool wait)
        {
            if (hwnd == IntPtr.Zero) return;
            // A window whose thread has ended has no message loop left: its messages go to the pool. A post from the
            // window's own thread is queued to its own loop, as on Windows.
            if (context == null || !owner.IsAlive || (wait && context == SynchronizationContext.Current))
            {
                if (wait) { WndProc(ref m); return; }
                Message copy = m;
                ThreadPool.QueueUserWorkItem(_ => { if (hwnd != IntPtr.Zero) WndProc(ref copy); });
                return;
            }
            Message box = m;
            if (wait)
            {
                context.Send(_ => WndProc(ref box), null);
                m.Result = box.Result;
            }
            else
                context.Post(_ => { if (hwnd != IntPtr.Zero) WndProc(ref box); }, null);
        }

        static bool DeliverToControl(ref Message m, bool wait)
        {
            System.Windows.Forms.Control c = System.Windows.Forms.Control.FromHandle(m.HWnd);
            if (c == null) return false;
            var wm = System.Windows.Forms.Message.Create(m.HWnd, m.Msg, m.WParam, m.LParam);
            MethodInfo wndProc = c.GetType().GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null,
                new[] { typeof(System.Windows.Forms.Message).MakeByRefType() }, null);
            object[] args = { wm };
            Action call = () => wndProc.Invoke(c, args);
            // A Windows CE button (or check box) is pressed by a space character as by the space key.
            if (m.Msg == 0x102 && m.WParam == (IntPtr)' ' && c is System.Windows.Forms.ButtonBase)
                call = () => { foreach (int k in new[] { 0x100, 0x101 }) wndProc.Invoke(c, args = new object[] { System.Windows.Forms.Message.Create(wm.HWnd, k, (IntPtr)0x20, IntPtr.Zero) }); };
            if (!c.InvokeRequired) call();
            else if (wait) c.Invoke(call);
            else { c.BeginInvoke(call); return true; }
            m.Result = ((System.Windows.Forms.Message)args[0]).Result;
            return true;
        }

        public static void SendMessage(ref Message m) { Deliver(ref m, true, true); }

        public static void PostMessage(ref Message m) { Deliver(ref m, false, true); }

        internal static void Deliver(ref Message m, bool wait, bool toNative)
        {
            MessageWindow w = Lookup(m.HWnd);
            if (w != null) w.Deliver(ref m, wait);
            else if (!DeliverToControl(ref m, wait) && !(toNative && CrossProcess.Deliver(ref m, wait)) && toNative && nativeBridge)
            {
                int handled;
                m.Result = coredll_deliver(m.HWnd, m.Msg, m.WParam, m.LParam, wait ? 0 : 1, out handled);
            }
        }

        public void Dispose()
        {
            lock (windows) windows.Remove(hwnd);
            CrossProcess.Release(hwnd);
            hwnd = IntPtr.Zero;
            GC.SuppressFinalize(this);
        }

        ~MessageWindow()
        {
            lock (windows) windows.Remove(hwnd);
            CrossProcess.Release(hwnd);
        }
    }
}
