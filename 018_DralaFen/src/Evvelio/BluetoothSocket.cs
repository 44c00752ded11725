/*
 * Wraps a native Bluetooth socket handle from BluetoothHelper.dll, together with one receive
 * buffer of fixed size that the socket reuses. The constructor creates the handle and allocates
 * the buffer, Connect and Receive pass the handle to the native calls, and Close or Dispose
 * release it. Each Receive clears the shared buffer before reading, so ReceivedData holds only the
 * latest read.
 */
using System;
using System.Runtime.InteropServices;

namespace DralaFen.Evvelio
{
    public class BluetoothSocket : IDisposable
    {
        private IntPtr BTSock;
        public bool Connected = false;
        public byte[] ReceivedData;

        [DllImport("BluetoothHelper.dll")]
        static extern IntPtr CreateBTSocket();

        [DllImport("BluetoothHelper.dll")]
        static extern bool BTConnect(IntPtr Sock, ulong RemoteAddress);
      
        [DllImport("BluetoothHelper.dll")]
        static extern int BTReceive(IntPtr Sock, [MarshalAs(UnmanagedType.LPArray)] [In,Out] byte [] data, [In, Out] ref int count);
      
        [DllImport("BluetoothHelper.dll")]
        static extern void BTClose(IntPtr Sock);
        
        public BluetoothSocket()
        {
            BTSock = CreateBTSocket();
            ReceivedData = new byte[Constants.MAX_RECEIVED_BUFFER_LENGTH];
        }

        public bool Connect(ulong RemoteAddress)
        {

            return BTConnect(BTSock, RemoteAddress);

        }

        public int Receive(ref int ReceivedCount)
        {
            // Clearing first means every byte past the number just read is zero rather than left
            // over from an earlier read.
            for (int i=0;i< Constants.MAX_RECEIVED_BUFFER_LENGTH; i++)
            {
                ReceivedData[i] = 0;
            }
            // The native return value is returned and also overwrites ReceivedCount, replacing
            // anything the native call wrote through the ref parameter.
            return ReceivedCount= BTReceive(BTSock, ReceivedData,ref ReceivedCount);
        }

        public void Close()
        {
            Connected = false;
            BTClose(BTSock);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);

        }
        ~BluetoothSocket()
        {
            Dispose(false);
        }
        protected virtual void Dispose(bool disposing)
        {
            // The handle is closed only while it is nonzero and is zeroed at once, so a later
            // Dispose or the finalizer does not close it a second time.
            if (BTSock != IntPtr.Zero)
            {
                Close();
                BTSock = IntPtr.Zero;
            }
            if (disposing)
            {
                ReceivedData = null;
                BTSock = IntPtr.Zero;

            }
        }
    }
}
