// Stand-in for the device's storage card slot and the shell's change notifications about it
// (aygshell's SHChangeNotifyRegister/Free). A script line "card insert" or "card remove" (see
// DeviceEvents) raises both signals the device gives for "\Storage Card": the PTO1: driver event
// EVID_EXTERNAL_CARD and, to every window registered for shell notifications, WM_FILECHANGEINFO
// with a FILECHANGENOTIFY (wEventId 0x8 inserted, 0x4 removed; dwItem1 the path without its leading
// backslash). The folder /Storage Card stays on disk: the card starts in when it exists.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace ProntoDevice
{
    public static class StorageCard
    {
        const int EVID_EXTERNAL_CARD = 15, WM_FILECHANGEINFO = 0x8101, SHCNE_DELETE = 0x4, SHCNE_MKDIR = 0x8;
        const string Name = "Storage Card";

        static readonly Dictionary<IntPtr, int> windows = new Dictionary<IntPtr, int>(); // window -> event mask
        static bool inserted = Directory.Exists("/" + Name);

        /// <summary>entry: SHCHANGENOTIFYENTRY (dwEventMask first).</summary>
        internal static void Register<T>(IntPtr hwnd, T entry) where T : struct
        {
            IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(T)));
            try
            {
                Marshal.StructureToPtr(entry, p, false);
                lock (windows) windows[hwnd] = Marshal.ReadInt32(p);
                Marshal.DestroyStructure(p, typeof(T));
            }
            finally { Marshal.FreeHGlobal(p); }
        }

        internal static void Deregister(IntPtr hwnd) { lock (windows) windows.Remove(hwnd); }

        /// <summary>Puts the card in or takes it out; false when it already is so.</summary>
        public static bool Change(bool insert)
        {
            lock (windows)
            {
                if (insert == inserted) return false;
                inserted = insert;
                Pto1Driver.RaiseEvent(EVID_EXTERNAL_CARD, BitConverter.GetBytes(insert ? 1 : 0));
                int id = insert ? SHCNE_MKDIR : SHCNE_DELETE;
                foreach (var w in windows)
                {
                    IntPtr n = (w.Value & id) != 0 ? Notification(id) : IntPtr.Zero;
                    if (n != IntPtr.Zero) Native.Post(w.Key, WM_FILECHANGEINFO, new IntPtr(id), n);
                }
                return true;
            }
        }

        /// <summary>FILECHANGENOTIFY (dwRefCount, FILECHANGEINFO of 40 bytes) with the path after it, in low
        /// memory (the program reads dwItem1 as a 32-bit pointer); the receiver frees it with SHChangeNotifyFree.</summary>
        static IntPtr Notification(int id)
        {
            byte[] path = System.Text.Encoding.Unicode.GetBytes(Name + "\0");
            IntPtr p = Native.LocalAlloc(44 + path.Length);
            if (p == IntPtr.Zero) return p;
            Marshal.WriteInt32(p, 0, 1);                         // dwRefCount
            Marshal.WriteInt32(p, 4, 40);                        // cbSize
            Marshal.WriteInt32(p, 8, id);                        // wEventId
            Marshal.WriteInt32(p, 12, 1);                        // uFlags: SHCNF_PATH
            Marshal.WriteInt32(p, 16, (int)p.ToInt64() + 44);    // dwItem1
            Marshal.WriteInt32(p, 24, 0x10);                     // dwAttributes: a directory
            Marshal.Copy(path, 0, p + 44, path.Length);
            return p;
        }

        internal static void Free(IntPtr notify) { Native.LocalFree(notify); }
    }
}
