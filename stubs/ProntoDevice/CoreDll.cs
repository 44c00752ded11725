// Stand-in for the Windows CE calls ProntoLib makes through coredll (and aygshell for shell
// notifications): device files (PTO1: driver, WAV1: audio codec), message queues, sound playing,
// the clock and time zone, power, named events and timed notifications, the low-level keyboard hook.
// Named events live in the native stand-in libcoredll.so (stubs/coredll), shared with the code's own
// coredll declarations; the calls below hand them on to it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace ProntoDevice
{
    /// <summary>
    /// Answers ProntoLib's coredll and aygshell calls in process: Handles maps handles to the PTO1
    /// driver, codec register sets and message queues. The clock is this machine's clock plus an
    /// offset. Named events go to Native and keyboard hooks go to PcKeys.
    /// </summary>
    public class CoreDll : Btdrt
    {
        protected CoreDll() { }

        static readonly IntPtr Invalid = new IntPtr(-1);
        sealed class Pto1 { }
        sealed class Codec { public readonly Dictionary<int, short> Registers = new Dictionary<int, short>(); public short this[int r] { get { short v; return Registers.TryGetValue(r, out v) ? v : (short)0; } set { Registers[r] = value; } } }
        static readonly object pto1 = new Pto1();
        static IntPtr pto1Handle = IntPtr.Zero;

        // ---- device files ----
        public static IntPtr CreateFile(string name, int access, int share, IntPtr security, int disposition, int flags, IntPtr template)
        {
            string n = (name ?? "").Trim().ToUpperInvariant();
            // Every open of PTO1: returns the same handle, unlike Windows CE, which gives each
            // CreateFile its own handle.
            if (n == "PTO1:")
            {
                lock (pto1)
                {
                    if (pto1Handle == IntPtr.Zero) pto1Handle = Handles.Add(pto1);
                }
                Pto1Driver.Opened();
                return pto1Handle;
            }
            if (n == "WAV1:") return Handles.Add(new Codec());
            // Any other name fails, where Windows CE would open or create that file.
            return Invalid;
        }

        /// <summary>
        /// The byte count is never written to bytesReturned, unlike Windows CE.
        /// </summary>
        public static bool DeviceIoControl(IntPtr handle, int code, IntPtr inBuf, int inSize, IntPtr outBuf, int outSize, IntPtr bytesReturned, IntPtr overlapped)
        {
            if (Handles.Get<Pto1>(handle) != null)
                return Pto1Driver.Control(code, inBuf, inSize, outBuf, outSize);
            Codec c = Handles.Get<Codec>(handle);
            if (c == null) return false;
            lock (c)
            {
                switch (code)
                {
                    case 0x1D0010: case 0x1D0020: return true;              // lock, unlock
                    case 0x1D0040:                                          // read register
                        Marshal.WriteInt16(outBuf, c[Marshal.ReadInt16(inBuf)]);
                        return true;
                    case 0x1D0080:                                          // write register
                        c[Marshal.ReadInt16(inBuf)] = Marshal.ReadInt16(inBuf, 2);
                        return true;
                    case 0x1D0100:                                          // modify register: clear mask, then set bits
                        {
                            int r = Marshal.ReadInt16(inBuf);
                            short clear = Marshal.ReadInt16(inBuf, 2);
                            short bits = inSize >= 6 ? Marshal.ReadInt16(inBuf, 4) : (short)0;
                            c[r] = (short)((c[r] & ~clear) | bits);
                            return true;
                        }
                }
                return false;
            }
        }

        public static bool CloseHandle(IntPtr handle)
        {
            if (Handles.Get<Pto1>(handle) != null) return true; // the driver stays open for the process
            object o = Handles.Remove(handle);
            if (o is MsgQueue) { ((MsgQueue)o).Close(); return true; }
            if (o != null) return true;
            return Native.Close(handle);
        }

        // ---- message queues ----
        /// <summary>options: MSGQUEUEOPTIONS (dwSize, dwFlags, dwMaxMessages, cbMaxMessage, bReadAccess).</summary>
        public static IntPtr CreateMsgQueue<T>(string name, ref T options) where T : struct
        {
            // The name is ignored, so two calls with one name make two separate queues, unlike
            // Windows CE, which shares a named queue.
            IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(T)));
            try
            {
                Marshal.StructureToPtr(options, p, false);
                return Handles.Add(new MsgQueue(Marshal.ReadInt32(p, 12), Marshal.ReadInt32(p, 8)));
            }
            finally { Marshal.FreeHGlobal(p); }
        }

        public static bool ReadMsgQueue(IntPtr queue, IntPtr buffer, int size, ref int bytesRead, int timeout, ref int flags)
        {
            MsgQueue q = Handles.Get<MsgQueue>(queue);
            flags = 0;
            int read = 0;
            bool ok = q != null && q.Read(buffer, size, out read, timeout);
            bytesRead = read;
            return ok;
        }

        public static bool WriteMsgQueue(IntPtr queue, IntPtr buffer, int size, int timeout, int flags)
        {
            MsgQueue q = Handles.Get<MsgQueue>(queue);
            if (q == null) return false;
            byte[] b = new byte[size];
            Marshal.Copy(buffer, b, 0, size);
            return q.Write(b);
        }

        public static bool CloseMsgQueue(IntPtr queue)
        {
            MsgQueue q = Handles.Remove(queue) as MsgQueue;
            if (q == null) return false;
            q.Close();
            return true;
        }

        // ---- shell change notifications: the storage card's insert and remove (StorageCard) ----
        public static int SHChangeNotifyRegister<T>(IntPtr hwnd, ref T entry) where T : struct { StorageCard.Register(hwnd, entry); return 1; }
        public static bool SHChangeNotifyDeregister(IntPtr hwnd) { StorageCard.Deregister(hwnd); return true; }
        public static void SHChangeNotifyFree(IntPtr notify) { StorageCard.Free(notify); }

        // ---- sound ----
        static readonly object soundSync = new object();
        static int soundGeneration;

        /// <summary>Plays a WAV file: nothing is heard; the call lasts as long as the sound (unless async) and is logged.</summary>
        public static bool PlaySound(string file, IntPtr module, int flags)
        {
            int gen;
            lock (soundSync) { gen = ++soundGeneration; Monitor.PulseAll(soundSync); }
            if (string.IsNullOrEmpty(file)) return true;
            DeviceLog.Write("SOUND", file);
            if ((flags & 1) != 0 || (flags & 8) != 0) return true; // async or loop: returns at once
            int ms = WavMilliseconds(file);
            if (ms < 0) return false;
            DateTime end = DateTime.UtcNow.AddMilliseconds(ms);
            lock (soundSync)
                while (gen == soundGeneration && DateTime.UtcNow < end)
                    Monitor.Wait(soundSync, end - DateTime.UtcNow);
            return true;
        }

        /// <summary>
        /// Plays nothing from the given sound. It only ends a synchronous sound that is still
        /// waiting.
        /// </summary>
        public static bool PlaySound(IntPtr sound, IntPtr module, int flags)
        {
            lock (soundSync) { soundGeneration++; Monitor.PulseAll(soundSync); }
            return true;
        }

        static int WavMilliseconds(string file)
        {
            try
            {
                string path = file.Replace('\\', '/');
                if (!File.Exists(path)) return -1;
                using (var r = new BinaryReader(File.OpenRead(path)))
                {
                    if (new string(r.ReadChars(4)) != "RIFF") return 0;
                    r.ReadInt32(); r.ReadChars(4);
                    int byteRate = 0;
                    while (r.BaseStream.Position + 8 <= r.BaseStream.Length)
                    {
                        string id = new string(r.ReadChars(4));
                        int len = r.ReadInt32();
                        if (id == "fmt ") { r.ReadInt32(); r.ReadInt32(); byteRate = r.ReadInt32(); r.BaseStream.Position += len - 12; }
                        else if (id == "data") return byteRate > 0 ? (int)(len * 1000L / byteRate) : 0;
                        else r.BaseStream.Position += len;
                    }
                }
            }
            catch (Exception) { }
            return 0;
        }

        // ---- wave output volume (low word left, high word right; nothing is heard) ----
        static int waveVolume = unchecked((int)0xFFFFFFFF);
        public static int waveOutGetVolume(IntPtr device, ref int volume) { volume = waveVolume; return 0; }
        public static int waveOutSetVolume(IntPtr device, int volume) { waveVolume = volume; return 0; }

        // ---- debug output ----
        public static void NKDbgPrintfW(string text) { Console.Error.Write(text); }

        // ---- clock: this machine's clock, moved by what the program sets ----
        static TimeSpan clockOffset = TimeSpan.Zero;

        static DateTime Utc() { return DateTime.UtcNow + clockOffset; }

        /// <summary>Minutes to add to local time to get UTC: from the time zone the program set, else this machine's.</summary>
        static int BiasMinutes()
        {
            byte[] tzi = new byte[172];
            if (Native.GetTimeZone(tzi) && tzi.Length >= 88)
                return BitConverter.ToInt32(tzi, 0) + BitConverter.ToInt32(tzi, 84);
            return -(int)TimeZoneInfo.Local.GetUtcOffset(Utc()).TotalMinutes;
        }

        static DateTime Local() { return Utc().AddMinutes(-BiasMinutes()); }

        static void WriteTime<T>(ref T st, DateTime d) where T : struct
        {
            short[] v = { (short)d.Year, (short)d.Month, (short)d.DayOfWeek, (short)d.Day, (short)d.Hour, (short)d.Minute, (short)d.Second, (short)d.Millisecond };
            IntPtr p = Marshal.AllocHGlobal(16);
            try { Marshal.Copy(v, 0, p, 8); st = (T)Marshal.PtrToStructure(p, typeof(T)); }
            finally { Marshal.FreeHGlobal(p); }
        }

        static DateTime ReadTime<T>(T st) where T : struct
        {
            short[] v = new short[8];
            IntPtr p = Marshal.AllocHGlobal(Math.Max(16, Marshal.SizeOf(typeof(T))));
            try { Marshal.StructureToPtr(st, p, false); Marshal.Copy(p, v, 0, 8); }
            finally { Marshal.FreeHGlobal(p); }
            if (v[0] < 1 || v[1] < 1 || v[3] < 1) return DateTime.MinValue;
            return new DateTime(v[0], v[1], v[3], v[4], v[5], v[6], v[7]);
        }

        public static void GetLocalTime<T>(ref T st) where T : struct { WriteTime(ref st, Local()); }
        public static void GetSystemTime<T>(ref T st) where T : struct { WriteTime(ref st, Utc()); }

        public static bool SetLocalTime<T>(ref T st) where T : struct
        {
            DateTime d = ReadTime(st);
            if (d == DateTime.MinValue) return false;
            clockOffset += d - Local();
            return true;
        }

        public static bool SetSystemTime<T>(ref T st) where T : struct
        {
            DateTime d = ReadTime(st);
            if (d == DateTime.MinValue) return false;
            clockOffset += d - Utc();
            return true;
        }

        /// <summary>
        /// Fills a TIME_ZONE_INFORMATION (172 bytes): the zone the program set, else this machine's as
        /// one of the system's listed zones (the same zone, else the first with its offsets this year).
        /// </summary>
        public static int GetTimeZoneInformation(byte[] tzi)
        {
            if (Native.GetTimeZone(tzi)) return 1;
            TimeZoneInfo z = TimeZoneInfo.Local;
            int year = Utc().Year;
            DateTime jan = new DateTime(year, 1, 1), jul = new DateTime(year, 7, 1);
            var zones = TimeZoneInfo.GetSystemTimeZones();
            z = zones.FirstOrDefault(t => t.Id == z.Id)
                ?? zones.FirstOrDefault(t => t.BaseUtcOffset == z.BaseUtcOffset
                    && t.GetUtcOffset(jan) == z.GetUtcOffset(jan) && t.GetUtcOffset(jul) == z.GetUtcOffset(jul)) ?? z;
            // Only the bias and the two names are filled. The change dates and the daylight bias
            // stay zero, and 1 is returned even during daylight time, unlike Windows.
            Array.Clear(tzi, 0, tzi.Length);
            BitConverter.GetBytes(-(int)z.BaseUtcOffset.TotalMinutes).CopyTo(tzi, 0);
            byte[] name = System.Text.Encoding.Unicode.GetBytes(z.StandardName ?? z.Id);
            Array.Copy(name, 0, tzi, 4, Math.Min(62, name.Length));
            byte[] dname = System.Text.Encoding.Unicode.GetBytes(z.DaylightName ?? z.Id);
            Array.Copy(dname, 0, tzi, 88, Math.Min(62, dname.Length));
            return 1;
        }

        // ---- power ----
        static readonly Dictionary<string, int> devicePower = new Dictionary<string, int>();

        /// <summary>
        /// Does nothing, unlike Windows CE, which changes the power state.
        /// </summary>
        public static int SetSystemPowerState(object state, int stateFlags, int options) { return 0; }

        public static int GetDevicePower<T>(string device, int flags, ref T state) where T : struct
        {
            int v;
            lock (devicePower) if (!devicePower.TryGetValue(device ?? "", out v)) v = 0; // D0: full on
            state = (T)Enum.ToObject(typeof(T), v);
            return 0;
        }

        public static int SetDevicePower(string device, int flags, int state)
        {
            lock (devicePower) devicePower[device ?? ""] = state;
            return 0;
        }

        // ---- named events and timed notifications ----
        public static IntPtr OpenEvent(int access, bool inherit, string name) { return Native.OpenEvent(access, inherit, name); }

        static Timer alarmTimer;

        /// <summary>At the given local time, signals the named event "\\.\Notifications\NamedEvents\&lt;name&gt;"; a time before 1601 cancels.</summary>
        public static bool CeRunAppAtTime<T>(string app, ref T time) where T : struct
        {
            const string prefix = @"\\.\Notifications\NamedEvents\";
            // Only named-event notifications are handled. Any other string fails instead of
            // starting that program.
            if (app == null || !app.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) return false;
            string name = app.Substring(prefix.Length);
            DateTime at = ReadTime(time);
            lock (prefix)
            {
                // One alarm is kept for all names, so a new call also cancels an alarm set for
                // another event.
                if (alarmTimer != null) { alarmTimer.Dispose(); alarmTimer = null; }
                if (at.Year < 1601) return true;
                TimeSpan due = at - Local();
                if (due < TimeSpan.Zero) due = TimeSpan.Zero;
                // A Timer waits at most 0xFFFFFFFE ms (49 days); a later alarm wakes early, and the caller re-arms it.
                if (due.TotalMilliseconds > 0xFFFFFFFE) due = TimeSpan.FromMilliseconds(0xFFFFFFFE);
                alarmTimer = new Timer(_ => Native.SignalNamed(name), null, due, Timeout.InfiniteTimeSpan);
            }
            return true;
        }

        // ---- keyboard ----
        public static IntPtr SetWindowsHookEx(int idHook, HookProc proc, IntPtr module, int threadId)
        {
            const int WH_KEYBOARD_LL = 20;
            return idHook == WH_KEYBOARD_LL && proc != null ? PcKeys.AddHook(proc) : IntPtr.Zero;
        }

        public static bool UnhookWindowsHookEx(IntPtr hook) { return PcKeys.RemoveHook(hook); }

        /// <summary>
        /// Returns 0 without passing the event on to the next hook.
        /// </summary>
        public static int CallNextHookEx(IntPtr hook, int code, IntPtr wParam, IntPtr lParam) { return 0; }

        /// <summary>
        /// Only Shift, Ctrl, Alt and Caps Lock are reported. Every other key reads as up, unlike
        /// Windows.
        /// </summary>
        public static short GetKeyState(int vk)
        {
            System.Windows.Forms.Keys m = System.Windows.Forms.Control.ModifierKeys;
            bool down = (vk == 0x10 && (m & System.Windows.Forms.Keys.Shift) != 0)
                     || (vk == 0x11 && (m & System.Windows.Forms.Keys.Control) != 0)
                     || (vk == 0x12 && (m & System.Windows.Forms.Keys.Alt) != 0);
            bool toggled = vk == 0x14 && System.Windows.Forms.Control.IsKeyLocked(System.Windows.Forms.Keys.CapsLock);
            return (short)((down ? 0x8000 : 0) | (toggled ? 1 : 0));
        }

        /// <summary>MAPVK_VK_TO_CHAR (2) on a US layout: the unshifted character of a key, 0 for none.</summary>
        public static int MapVirtualKey(int code, int mapType)
        {
            // Other map types give 0, while Windows also maps between key codes and scan codes.
            if (mapType != 2) return 0;
            if (code >= 0x41 && code <= 0x5A) return code;            // letters: upper case
            if (code >= 0x30 && code <= 0x39) return code;            // digits
            if (code >= 0x60 && code <= 0x69) return '0' + code - 0x60; // numeric pad
            switch (code)
            {
                case 0x08: return 8; case 0x09: return 9; case 0x0D: return 13; case 0x1B: return 27; case 0x20: return 32;
                case 0xBA: return ';'; case 0xBB: return '='; case 0xBC: return ','; case 0xBD: return '-'; case 0xBE: return '.';
                case 0xBF: return '/'; case 0xC0: return '`'; case 0xDB: return '['; case 0xDC: return '\\'; case 0xDD: return ']'; case 0xDE: return '\'';
                case 0x6A: return '*'; case 0x6B: return '+'; case 0x6D: return '-'; case 0x6E: return '.'; case 0x6F: return '/';
            }
            return 0;
        }
    }
}
