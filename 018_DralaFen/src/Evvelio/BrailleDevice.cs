/*
 * Represents a Braille display reached through a BluetoothSocket that it owns. Connect sets
 * Connected only when the socket connects, Receive forwards to the socket and hands back the
 * socket's buffer, and Disconnect closes the socket. DotsToCache turns each dot byte into a
 * character from the Unicode Braille Patterns block, and BrailleDisplay returns those characters
 * as a string.
 */
using System;
using System.Windows.Forms;
using System.Text;
namespace DralaFen.Evvelio
{
    class BrailleDevice :  IDisposable
    {
        public String SerialNo { get; set; }
        public String Name { get; set; }
        private int BrailleCacheLength = 0;
        public ulong Address { get; set; }
        private BluetoothSocket BTSocket;
        public int NumberOfCells { get; set; }
        public bool Connected { get; set; }
        private StringBuilder BrailleDisplayCache = new StringBuilder();
        public String BrailleDisplay
        {
           get
            {
                return BrailleDisplayCache.ToString();
            }
        }

        public BrailleDevice(string Name, ulong Address)
        {
           
            this.Name = Name;
            this.Address = Address;
            BrailleDisplayCache = new StringBuilder();
            BrailleCacheLength = 0;
            BTSocket = new BluetoothSocket();
            Connected = false;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        ~BrailleDevice()
        {
            Dispose(false);
        }
        protected virtual void Dispose(bool Disposing)
        {
            // The socket is disposed only on an explicit Dispose, because the finalizer path must
            // not touch other managed objects.
            if (Disposing)
            {
               
                BrailleDisplayCache = null;
                BTSocket.Dispose();
            }
        }

        public bool Connect()
        {
            if (BTSocket.Connect(this.Address)) 
            {
                Connected = true;
                return true;
            }

            return false;
        }

        public int Receive(ref byte[] data, ref int count)
        {
            // The caller's count goes to the native read and is replaced by the count that read
            // returns.
            count = BTSocket.Receive(ref count);
            // This hands back the socket's own buffer, not a copy, so the next Receive clears and
            // overwrites what the caller holds.
            data = BTSocket.ReceivedData;
            return count;
        }

        public void Disconnect()
        {
            Connected = false;
            BTSocket.Close();
           
        }

        public void DotsToCache(ref byte[] Dots)
        {
            // Setting Length to zero empties the cache, so it holds only the newest dots.
            BrailleDisplayCache.Length = 0;   
            for (int i=0; i<Dots.Length; i++)
            {
                // Adding 0x2800 maps each byte onto the Braille Patterns block, where bit 0 stands
                // for dot 1, bit 1 for dot 2, and so on; for example, 0x05 becomes U+2805, the
                // cell with dots 1 and 3.
                BrailleDisplayCache.Append((char)(Dots[i]+0x2800));
            }
            
            BrailleCacheLength = Dots.Length;
        }
      }
    }
