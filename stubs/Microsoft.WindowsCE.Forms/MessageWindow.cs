// Stand-in for Microsoft.WindowsCE.Forms (.NET Compact Framework): MessageWindow and Message.
// A MessageWindow gets a handle from a process-wide table; SendMessage/PostMessage deliver a Message
// to the window's WndProc on the thread that created it (its synchronization context), or to a
// Windows Forms control's WndProc when the handle belongs to a control.
using System;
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
        IntPtr hwnd;

        public MessageWindow()
        {
            context = SynchronizationContext.Current;
            hwnd = new IntPtr(Interlocked.Increment(ref nextHandle));
            lock (windows) windows[hwnd] = this;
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
            if (context == null || context == SynchronizationContext.Current)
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
            if (!c.InvokeRequired) call();
            else if (wait) c.Invoke(call);
            else { c.BeginInvoke(call); return true; }
            m.Result = ((System.Windows.Forms.Message)args[0]).Result;
            return true;
        }

        public static void SendMessage(ref Message m)
        {
            MessageWindow w = Lookup(m.HWnd);
            if (w != null) w.Deliver(ref m, true);
            else DeliverToControl(ref m, true);
        }

        public static void PostMessage(ref Message m)
        {
            MessageWindow w = Lookup(m.HWnd);
            if (w != null) w.Deliver(ref m, false);
            else DeliverToControl(ref m, false);
        }

        public void Dispose()
        {
            lock (windows) windows.Remove(hwnd);
            hwnd = IntPtr.Zero;
            GC.SuppressFinalize(this);
        }

        ~MessageWindow()
        {
            lock (windows) windows.Remove(hwnd);
        }
    }
}
