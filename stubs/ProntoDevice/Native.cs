// Hands named events and the time zone on to the native stand-in for coredll (stubs/coredll,
// libcoredll.so), which the program's own coredll declarations reach too. Without it these fail softly.
using System;
using System.Runtime.InteropServices;

namespace ProntoDevice
{
    internal static class Native
    {
        [DllImport("coredll", EntryPoint = "OpenEventA")] static extern IntPtr OpenEventA(int access, int inherit, string name);
        [DllImport("coredll", EntryPoint = "EventModify")] static extern int EventModify(IntPtr h, int func);
        [DllImport("coredll", EntryPoint = "CloseHandle")] static extern int CloseHandleN(IntPtr h);
        [DllImport("coredll", EntryPoint = "GetStoredTimeZoneInformation")] static extern int GetStoredTzi(byte[] tzi);

        internal static IntPtr OpenEvent(int access, bool inherit, string name)
        {
            try { return OpenEventA(access, inherit ? 1 : 0, name); }
            catch (DllNotFoundException) { return IntPtr.Zero; }
            catch (EntryPointNotFoundException) { return IntPtr.Zero; }
        }

        internal static bool Close(IntPtr h)
        {
            try { return CloseHandleN(h) != 0; }
            catch (DllNotFoundException) { return false; }
            catch (EntryPointNotFoundException) { return false; }
        }

        internal static void SignalNamed(string name)
        {
            IntPtr h = OpenEvent(0, false, name);
            if (h == IntPtr.Zero) return;
            EventModify(h, 3);
            Close(h);
        }

        internal static bool GetTimeZone(byte[] tzi)
        {
            try { return GetStoredTzi(tzi) != 0; }
            catch (DllNotFoundException) { return false; }
            catch (EntryPointNotFoundException) { return false; }
        }
    }
}
