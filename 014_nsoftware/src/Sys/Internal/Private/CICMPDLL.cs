/*
 * Declares the Windows IP helper functions used to ping: IcmpCreateFile opens a handle,
 * IcmpSendEcho sends echo requests with it, and IcmpCloseHandle releases it.
 */
using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Private
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public sealed class CICMPDLL
    {
        /// <summary>
        /// SetLastError lets a caller read Marshal.GetLastWin32Error when this returns an invalid
        /// handle.
        /// </summary>
        [DllImport("iphlpapi", SetLastError=true)]
        public static extern IntPtr IcmpCreateFile();

        [DllImport("iphlpapi")]
        public static extern bool IcmpCloseHandle(IntPtr handle);

        /// <summary>
        /// The reply buffer is unmanaged memory of replySize bytes that the call fills, and the
        /// result is the number of replies received.
        /// </summary>
        [DllImport("iphlpapi")]
        public static extern int IcmpSendEcho(
            IntPtr handle, 
            uint destAddress, 
            byte[] requestData,
            short requestSize, 
            ref ip_option_information options,
            IntPtr replyBuffer, 
            int replySize, 
            int timeout);
    }
}
