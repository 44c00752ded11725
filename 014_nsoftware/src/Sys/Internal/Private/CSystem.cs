using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Private {
    /// <summary>
    /// Native memory and error helpers of the platform layer (LocalAlloc, LocalFree, GetLastError,
    /// FormatMessage on the device). Memory goes through the runtime's Marshal class; the last
    /// error is coredll's, where the native calls (the ICMP functions) leave it.
    /// </summary>
    internal static class CSystem {
        [DllImport("coredll.dll", EntryPoint = "GetLastError")]
        private static extern int CoreGetLastError();

        internal static IntPtr AllocHLocal(int size) {
            return Marshal.AllocHGlobal(size);
        }

        internal static void FreeHLocal(ref IntPtr block) {
            if (block != IntPtr.Zero) {
                Marshal.FreeHGlobal(block);
                block = IntPtr.Zero;
            }
        }

        internal static int GetLastError() {
            return CoreGetLastError();
        }

        internal static byte[] PtrToByteArray(IntPtr source, int length) {
            byte[] result = new byte[length];
            if (length > 0) Marshal.Copy(source, result, 0, length);
            return result;
        }

        internal static string FormatMessage(int code) {
            return new System.ComponentModel.Win32Exception(code).Message;
        }
    }

    /// <summary>A failed platform call, with its error code.</summary>
    internal class CSystemException : Exception {
        internal readonly int Code;

        internal CSystemException(int code) : base(CSystem.FormatMessage(code)) {
            Code = code;
        }
    }
}
