// Stand-in for btdrt.dll, the Windows CE Bluetooth stack calls ProntoLib makes, and for the device's
// Bluetooth module behind the PTO1: driver's power line. Powering the module on (setBluetoothPower)
// brings the stack up after a moment (BTE_STACK_UP); powering it off takes it down (BTE_STACK_DOWN).
// While the stack is down every call fails with ERROR_SERVICE_NOT_ACTIVE.
// The devices in range are those listed in the stand-in's configuration file (BtDevices.txt beside
// the program in \Pronto, or $PRONTO_BT_DEVICES), one a line:
//     <address, 12 hex digits> <class of device> <PIN> <name ...> [port=<TCP port>]
// (port= is read by the BluetoothHelper stand-in only: the simulated braille device of that address).
// Pairing with the device's PIN gives a link key (BTE_KEY_NOTIFY); any other PIN fails. An incoming
// pairing request is raised by a script line "bt pair-request <address>" (see DeviceEvents).
// Stack events reach ProntoLib as PTO1: driver events (EVID_BT).
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace ProntoDevice
{
    public class Btdrt
    {
        protected Btdrt() { }
        const int ERROR_SUCCESS = 0, ERROR_ACCESS_DENIED = 5, ERROR_NOT_FOUND = 1168, ERROR_SERVICE_NOT_ACTIVE = 1062;
        const int EVID_BT = 13;
        const int BTE_KEY_NOTIFY = 200, BTE_KEY_REVOKED = 201, BTE_STACK_UP = 400, BTE_STACK_DOWN = 401, BTE_AUTHENTICATION_REQUEST = 999;

        /// <summary>This device's own Bluetooth address.</summary>
        public const long LocalAddress = 0x00A0960B1E01;

        public sealed class Device { public long Address; public int Cod; public string Pin; public string Name; }

        static readonly object sync = new object();
        static bool up;
        static int cod = 0x1F00, scanMask = 3;
        static readonly Dictionary<long, byte[]> pins = new Dictionary<long, byte[]>();
        static readonly Dictionary<long, byte[]> linkKeys = new Dictionary<long, byte[]>();
        static readonly HashSet<long> pairRequests = new HashSet<long>();
        static readonly Random random = new Random();

        public static string DevicesPath
        {
            get
            {
                string p = Environment.GetEnvironmentVariable("PRONTO_BT_DEVICES");
                if (!string.IsNullOrEmpty(p)) return p;
                return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BtDevices.txt");
            }
        }

        /// <summary>The devices in range, read from the configuration file each time (it may change while the program runs).</summary>
        public static List<Device> Devices()
        {
            var list = new List<Device>();
            try
            {
                foreach (string raw in File.ReadAllLines(DevicesPath))
                {
                    string line = raw.Trim();
                    if (line.Length == 0 || line.StartsWith("#")) continue;
                    string[] w = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries);
                    if (w.Length < 4) continue;
                    long a; int c;
                    if (!long.TryParse(w[0], System.Globalization.NumberStyles.HexNumber, null, out a) || !int.TryParse(w[1], out c)) continue;
                    string name = w[3];
                    int port = name.IndexOf(" port=", StringComparison.Ordinal);
                    if (port >= 0) name = name.Substring(0, port).Trim();
                    list.Add(new Device { Address = a, Cod = c, Pin = w[2], Name = name });
                }
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
            return list;
        }

        static Device Find(long address)
        {
            foreach (var d in Devices()) if (d.Address == address) return d;
            return null;
        }

        /// <summary>The module's power line (PTO1: setBluetoothPower): the stack comes up or goes down shortly after.</summary>
        internal static void SetPower(bool on)
        {
            ThreadPool.QueueUserWorkItem(delegate
            {
                Thread.Sleep(300);
                lock (sync)
                {
                    if (up == on) return;
                    up = on;
                    if (!on) pairRequests.Clear();
                }
                DeviceLog.Write("INFO", "Bluetooth " + (on ? "on" : "off"));
                RaiseBt(on ? BTE_STACK_UP : BTE_STACK_DOWN, 0, 0);
            });
        }

        /// <summary>An incoming pairing request from a device in range (script: "bt pair-request ADDRESS").</summary>
        public static bool PairingRequest(long address)
        {
            lock (sync)
            {
                if (!up || Find(address) == null) return false;
                pairRequests.Add(address);
            }
            RaiseBt(BTE_AUTHENTICATION_REQUEST, 0, address);
            return true;
        }

        /// <summary>EVID_BT payload: event id, padding, then the event union (the address at offset 0 for an
        /// authentication request, at offset 8 after dwSize for link key events).</summary>
        static void RaiseBt(int eventId, int addrOffset, long address)
        {
            var b = new byte[8 + 48];
            BitConverter.GetBytes(eventId).CopyTo(b, 0);
            if (address != 0)
            {
                if (addrOffset > 0) BitConverter.GetBytes(32).CopyTo(b, 8);
                BitConverter.GetBytes(address).CopyTo(b, 8 + addrOffset);
            }
            Pto1Driver.RaiseEvent(EVID_BT, b);
        }

        /// <summary>A new link key for a paired device, announced as the stack does (BTE_KEY_NOTIFY); given
        /// a moment to arrive before the pairing call returns.</summary>
        static void NewLinkKey(long address)
        {
            var key = new byte[16];
            lock (random) random.NextBytes(key);
            lock (sync) linkKeys[address] = key;
            RaiseBt(BTE_KEY_NOTIFY, 8, address);
            Thread.Sleep(150);
        }

        static bool PinMatches(Device d, byte[] pin)
        {
            return d != null && pin != null && Encoding.ASCII.GetString(pin) == d.Pin;
        }

        public static int BthReadLocalAddr(ref long address)
        {
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; }
            address = LocalAddress;
            return ERROR_SUCCESS;
        }

        public static int BthRevokeLinkKey(ref long address)
        {
            bool had;
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; had = linkKeys.Remove(address); }
            if (had) RaiseBt(BTE_KEY_REVOKED, 8, address);
            return ERROR_SUCCESS;
        }

        public static int BthRevokePIN(ref long address)
        {
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; pins.Remove(address); return ERROR_SUCCESS; }
        }

        public static int BthRemoteNameQuery(ref long address, int cch, ref int required, StringBuilder name)
        {
            required = 0;
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; }
            Device d = Find(address);
            if (d == null) return ERROR_NOT_FOUND;
            string n = d.Name.Length >= cch ? d.Name.Substring(0, Math.Max(cch - 1, 0)) : d.Name;
            name.Length = 0;
            name.Append(n);
            required = n.Length + 1;
            return ERROR_SUCCESS;
        }

        public static int BthGetLinkKey(ref long address, byte[] key)
        {
            lock (sync)
            {
                if (!up) return ERROR_SERVICE_NOT_ACTIVE;
                byte[] k;
                if (!linkKeys.TryGetValue(address, out k)) return ERROR_NOT_FOUND;
                Array.Copy(k, key, Math.Min(k.Length, key.Length));
                return ERROR_SUCCESS;
            }
        }

        public static int BthSetLinkKey(ref long address, byte[] key)
        {
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; linkKeys[address] = (byte[])key.Clone(); return ERROR_SUCCESS; }
        }

        public static int BthSetPIN(ref long address, int length, byte[] pin)
        {
            lock (sync)
            {
                if (!up) return ERROR_SERVICE_NOT_ACTIVE;
                var p = new byte[Math.Min(length, pin.Length)];
                Array.Copy(pin, p, p.Length);
                pins[address] = p;
                return ERROR_SUCCESS;
            }
        }

        public static int BthAnswerPairRequest(ref long address, int length, byte[] pin)
        {
            Device d;
            lock (sync)
            {
                if (!up) return ERROR_SERVICE_NOT_ACTIVE;
                if (!pairRequests.Remove(address)) return ERROR_NOT_FOUND;
                d = Find(address);
            }
            var p = new byte[Math.Min(length, pin.Length)];
            Array.Copy(pin, p, p.Length);
            if (!PinMatches(d, p)) return ERROR_ACCESS_DENIED;
            NewLinkKey(address);
            return ERROR_SUCCESS;
        }

        public static int BthRefusePINRequest(ref long address)
        {
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; pairRequests.Remove(address); return ERROR_SUCCESS; }
        }

        /// <summary>The inquiry: takes a moment, then fills the buffer with one BTHINQUIRYRESULT (address,
        /// class of device, clock offset, page scan modes) per device in range.</summary>
        public static int BthPerformInquiry(int lap, int length, int responses, int bufferCount, ref int found, IntPtr buffer)
        {
            found = 0;
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; }
            Thread.Sleep(500);
            const int size = 24;
            foreach (var d in Devices())
            {
                if (found >= bufferCount) break;
                var r = new byte[size];
                BitConverter.GetBytes(d.Address).CopyTo(r, 0);
                BitConverter.GetBytes(d.Cod).CopyTo(r, 8);
                Marshal.Copy(r, 0, new IntPtr(buffer.ToInt64() + found * size), size);
                found++;
            }
            return ERROR_SUCCESS;
        }

        public static int BthCancelInquiry() { lock (sync) return up ? ERROR_SUCCESS : ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthReadScanEnableMask(ref byte mask) { lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; mask = (byte)scanMask; return ERROR_SUCCESS; } }
        public static int BthWriteScanEnableMask(byte mask) { lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; scanMask = mask; return ERROR_SUCCESS; } }
        public static int BthReadCOD(ref int value) { lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; value = cod; return ERROR_SUCCESS; } }
        public static int BthWriteCOD(int value) { lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; cod = value; return ERROR_SUCCESS; } }

        public static int BthCreateACLConnection(ref long address, ref short handle)
        {
            lock (sync) { if (!up) return ERROR_SERVICE_NOT_ACTIVE; }
            if (Find(address) == null) return ERROR_NOT_FOUND; // out of range: the page times out
            handle = (short)(address & 0x7FFF);
            return ERROR_SUCCESS;
        }

        /// <summary>Authenticates with the PIN set for the address: the device's own PIN gives a link key, any other fails.</summary>
        public static int BthAuthenticate(ref long address)
        {
            byte[] pin;
            lock (sync)
            {
                if (!up) return ERROR_SERVICE_NOT_ACTIVE;
                pins.TryGetValue(address, out pin);
            }
            if (!PinMatches(Find(address), pin)) return ERROR_ACCESS_DENIED;
            NewLinkKey(address);
            return ERROR_SUCCESS;
        }

        public static int BthCloseConnection(short handle) { lock (sync) return up ? ERROR_SUCCESS : ERROR_SERVICE_NOT_ACTIVE; }
    }
}
