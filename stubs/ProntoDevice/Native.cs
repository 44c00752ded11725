// Hands named events, the time zone, low memory and posted messages on to the native stand-in for
// coredll (stubs/coredll, libcoredll.so), which the program's own coredll declarations reach too.
// Without it these fail softly.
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
        [DllImport("coredll", EntryPoint = "LocalAlloc")] static extern IntPtr LocalAllocN(int flags, int bytes);
        [DllImport("coredll", EntryPoint = "LocalFree")] static extern IntPtr LocalFreeN(IntPtr mem);
        [DllImport("coredll")] static extern IntPtr coredll_deliver(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, int post, IntPtr handled);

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

        /// <summary>Memory in the low 2 GB (the program keeps some pointers in 32-bit integers); zero without the library.</summary>
        internal static IntPtr LocalAlloc(int bytes)
        {
            try { return LocalAllocN(0, bytes); }
            catch (DllNotFoundException) { return IntPtr.Zero; }
            catch (EntryPointNotFoundException) { return IntPtr.Zero; }
        }

        internal static void LocalFree(IntPtr mem)
        {
            try { LocalFreeN(mem); }
            catch (DllNotFoundException) { }
            catch (EntryPointNotFoundException) { }
        }

        /// <summary>Posts a message to a window (a message window of the program, through the library's bridge).</summary>
        internal static void Post(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            try { coredll_deliver(hwnd, msg, wParam, lParam, 1, IntPtr.Zero); }
            catch (DllNotFoundException) { }
            catch (EntryPointNotFoundException) { }
        }
    }
}
