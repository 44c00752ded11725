// Stand-in for Windows' delivery of window messages between processes (e.g. MailAgent.exe posting to
// the mail client's MessageWindow in Notetaker.exe). Each process that makes a MessageWindow listens on
// a TCP port of 127.0.0.1; every message window claims its handle machine-wide as a file
// /tmp/pronto-hwnd/<handle> holding "<pid> <port>". A message for a handle that is no window of this
// process is written to the owner's port and delivered there to the window's WndProc on its own
// thread, in the order sent; SendMessage waits for the result. WM_COPYDATA carries its data block
// along (as Windows does), and the receiver hands the window a COPYDATASTRUCT in its own memory.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Threading;

namespace Microsoft.WindowsCE.Forms
{
    internal static class CrossProcess
    {
        const int WM_COPYDATA = 0x4A;
        static readonly string folder = Path.Combine(Path.GetTempPath(), "pronto-hwnd");
        static readonly int pid = System.Diagnostics.Process.GetCurrentProcess().Id;
        static readonly object sync = new object();
        static TcpListener listener;
        static int port;
        static readonly Dictionary<int, Connection> connections = new Dictionary<int, Connection>();

        class Connection
        {
            public TcpClient Client;
            public BinaryReader Reader;
            public BinaryWriter Writer;
        }

        static void Listen()
        {
            lock (sync)
            {
                if (listener != null) return;
                Directory.CreateDirectory(folder);
                listener = new TcpListener(IPAddress.Loopback, 0);
                listener.Start();
                port = ((IPEndPoint)listener.LocalEndpoint).Port;
                new Thread(Accept) { IsBackground = true, Name = "MessageWindow cross-process" }.Start();
            }
        }

        static bool Alive(int p)
        {
            return Directory.Exists("/proc/" + p);
        }

        /// <summary>The owner (pid, port) of a handle claimed by another process that still runs, or null.</summary>
        static int[] Owner(IntPtr hwnd)
        {
            string file = Path.Combine(folder, hwnd.ToInt64().ToString());
            if (!File.Exists(file)) return null; // no claim: the usual answer, polled often, without an exception
            try
            {
                string[] f = File.ReadAllText(file).Split(new[] { ' ', '\n' }, StringSplitOptions.RemoveEmptyEntries);
                int p = int.Parse(f[0]);
                if (f.Length < 2 || !Alive(p)) return null;
                return new[] { p, int.Parse(f[1]) };
            }
            catch (Exception e) when (e is IOException || e is FormatException || e is UnauthorizedAccessException || e is IndexOutOfRangeException)
            {
                return null;
            }
        }

        /// <summary>Claims a handle no running process holds, taking the candidates next() gives.</summary>
        public static IntPtr Claim(Func<IntPtr> next)
        {
            try { Listen(); }
            catch (Exception e) when (e is IOException || e is SocketException || e is UnauthorizedAccessException) { return next(); }
            while (true)
            {
                IntPtr h = next();
                string file = Path.Combine(folder, h.ToInt64().ToString());
                try
                {
                    using (var s = new FileStream(file, FileMode.CreateNew, FileAccess.Write))
                    using (var w = new StreamWriter(s)) w.Write(pid + " " + port + "\n");
                    return h;
                }
                catch (IOException)
                {
                    int[] owner = Owner(h);
                    if (owner == null || owner[0] == pid)
                    {
                        // left behind by a process that has ended: take it over
                        try { File.WriteAllText(file, pid + " " + port + "\n"); return h; }
                        catch (IOException) { }
                    }
                }
                catch (UnauthorizedAccessException) { return h; }
            }
        }

        public static void Release(IntPtr hwnd)
        {
            if (hwnd == IntPtr.Zero) return;
            string file = Path.Combine(folder, hwnd.ToInt64().ToString());
            try
            {
                int[] owner = Owner(hwnd);
                if (owner != null && owner[0] == pid) File.Delete(file);
            }
            catch (IOException) { }
        }

        /// <summary>True when a running process holds the handle as a message window.</summary>
        public static bool IsWindow(IntPtr hwnd) { return Owner(hwnd) != null; }

        /// <summary>Hands a message for a window of another process to that process. False when no running process owns the handle.</summary>
        public static bool Deliver(ref Message m, bool wait)
        {
            int[] owner = Owner(m.HWnd);
            if (owner == null || owner[0] == pid) return false;
            byte[] payload = new byte[0];
            if (m.Msg == WM_COPYDATA && m.LParam != IntPtr.Zero)
            {
                int dwData = Marshal.ReadInt32(m.LParam, 0);
                int cbData = Marshal.ReadInt32(m.LParam, 4);
                IntPtr lpData = Marshal.ReadIntPtr(m.LParam, 8);
                payload = new byte[4 + Math.Max(cbData, 0)];
                BitConverter.GetBytes(dwData).CopyTo(payload, 0);
                if (cbData > 0 && lpData != IntPtr.Zero) Marshal.Copy(lpData, payload, 4, cbData);
            }
            for (int attempt = 0; attempt < 2; attempt++)
            {
                Connection c = Connect(owner[1]);
                if (c == null) return false;
                try
                {
                    lock (c)
                    {
                        c.Writer.Write(m.Msg);
                        c.Writer.Write(m.HWnd.ToInt64());
                        c.Writer.Write(m.WParam.ToInt64());
                        c.Writer.Write(m.LParam.ToInt64());
                        c.Writer.Write((byte)(wait ? 0 : 1));
                        c.Writer.Write(payload.Length);
                        c.Writer.Write(payload);
                        c.Writer.Flush();
                        if (wait) m.Result = new IntPtr(c.Reader.ReadInt64());
                    }
                    return true;
                }
                catch (IOException)
                {
                    Drop(owner[1], c);
                }
                catch (ObjectDisposedException)
                {
                    Drop(owner[1], c);
                }
            }
            return true;
        }

        static Connection Connect(int toPort)
        {
            lock (connections)
            {
                Connection c;
                if (connections.TryGetValue(toPort, out c)) return c;
                try
                {
                    var client = new TcpClient();
                    client.NoDelay = true;
                    client.Connect(IPAddress.Loopback, toPort);
                    NetworkStream s = client.GetStream();
                    c = new Connection { Client = client, Reader = new BinaryReader(s), Writer = new BinaryWriter(s) };
                    connections[toPort] = c;
                    return c;
                }
                catch (SocketException) { return null; }
            }
        }

        static void Drop(int toPort, Connection c)
        {
            lock (connections)
            {
                Connection k;
                if (connections.TryGetValue(toPort, out k) && k == c) connections.Remove(toPort);
            }
            try { c.Client.Close(); } catch (Exception) { }
        }

        static void Accept()
        {
            while (true)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (SocketException) { continue; }
                catch (ObjectDisposedException) { return; }
                new Thread(() => Serve(client)) { IsBackground = true, Name = "MessageWindow cross-process connection" }.Start();
            }
        }

        static void Serve(TcpClient client)
        {
            using (client)
            {
                NetworkStream s = client.GetStream();
                var r = new BinaryReader(s);
                var w = new BinaryWriter(s);
                try
                {
                    while (true)
                    {
                        int msg = r.ReadInt32();
                        IntPtr hwnd = new IntPtr(r.ReadInt64());
                        IntPtr wParam = new IntPtr(r.ReadInt64());
                        IntPtr lParam = new IntPtr(r.ReadInt64());
                        bool senderWaits = r.ReadByte() == 0;
                        byte[] payload = r.ReadBytes(r.ReadInt32());
                        Message m = Message.Create(hwnd, msg, wParam, lParam);
                        IntPtr data = IntPtr.Zero, cds = IntPtr.Zero;
                        bool wait = senderWaits;
                        if (msg == WM_COPYDATA && payload.Length >= 4)
                        {
                            // the window gets a COPYDATASTRUCT {dwData, cbData, lpData} in this process's memory,
                            // valid while it handles the message
                            int cb = payload.Length - 4;
                            data = Marshal.AllocHGlobal(Math.Max(cb, 1));
                            Marshal.Copy(payload, 4, data, cb);
                            cds = Marshal.AllocHGlobal(8 + IntPtr.Size);
                            Marshal.WriteInt32(cds, 0, BitConverter.ToInt32(payload, 0));
                            Marshal.WriteInt32(cds, 4, cb);
                            Marshal.WriteIntPtr(cds, 8, data);
                            m.LParam = cds;
                            wait = true;
                        }
                        try { MessageWindow.Deliver(ref m, wait, false); }
                        catch (Exception) { m.Result = IntPtr.Zero; }
                        finally
                        {
                            if (cds != IntPtr.Zero) { Marshal.FreeHGlobal(cds); Marshal.FreeHGlobal(data); }
                        }
                        if (senderWaits) { w.Write(m.Result.ToInt64()); w.Flush(); }
                    }
                }
                catch (IOException) { }
                catch (ObjectDisposedException) { }
            }
        }
    }
}
