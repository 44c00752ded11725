// Stand-in for the PTO1: driver's braille display mode (the note-taker acting as a braille display
// for a host on USB or one of four Bluetooth channels): status (connected channels, current channel),
// start on a channel (reported a moment later), stop, focus channel, the Bluetooth device map (channel <-> host address) and the
// keys sent to the host (written to the log). Hosts connecting and disconnecting, and the STOP+keys
// custom shortcut, come from script lines (see DeviceEvents): each change reaches ProntoLib as a
// driver event (EVID_BRL_EMU).
using System;
using System.Collections.Generic;

namespace ProntoDevice
{
    public static class BrailleDisplayModeDriver
    {
        // Channels (a bit each) and event ids as ProntoLib's BrailleDisplayMode has them.
        public const int None = 0, USB = 1, BT1 = 2, BT2 = 4, BT3 = 8, BT4 = 16;
        const int EVID_BRL_EMU = 14;
        const int STARTED = 0, STOPPED = 1, CH_CONNECTED = 2, CH_DISCONNECTED = 3, CH_CHANGED = 4, CUSTOM_SHORTCUT = 5;

        static readonly object sync = new object();
        static int connected, current;
        static readonly Dictionary<int, long> map = new Dictionary<int, long>();        // BT channel -> host address
        static readonly Dictionary<int, long> connectedHosts = new Dictionary<int, long>(); // channel -> address of the host connected there

        static void Raise(int evid, int channel, long extra)
        {
            var b = new byte[8 + 16];
            BitConverter.GetBytes(evid).CopyTo(b, 0);
            BitConverter.GetBytes(channel).CopyTo(b, 8);
            BitConverter.GetBytes(extra).CopyTo(b, 16);
            Pto1Driver.RaiseEvent(EVID_BRL_EMU, b);
        }

        public static string ChannelName(int ch)
        {
            switch (ch) { case USB: return "USB"; case BT1: return "BT1"; case BT2: return "BT2"; case BT3: return "BT3"; case BT4: return "BT4"; }
            return "none";
        }

        /// <summary>BRLDISP_MODE_STATUS: connected channels, current channel.</summary>
        internal static byte[] Status()
        {
            lock (sync)
            {
                var b = new byte[8];
                BitConverter.GetBytes(connected).CopyTo(b, 0);
                BitConverter.GetBytes(current).CopyTo(b, 4);
                return b;
            }
        }

        /// <summary>BRLDISP_MODE_SETUP: three protocols, then the channel to start on (offset 12).</summary>
        internal static bool Start(byte[] setup)
        {
            if (setup.Length < 16) return false;
            int ch = BitConverter.ToInt32(setup, 12);
            if (ch != USB && ch != BT1 && ch != BT2 && ch != BT3 && ch != BT4) return false;
            lock (sync) { if (current != None) return false; current = ch; }
            // The driver reports STARTED from its own thread once the host link is up, after the caller has gone on.
            System.Threading.ThreadPool.QueueUserWorkItem(delegate
            {
                System.Threading.Thread.Sleep(300);
                lock (sync) { if (current != ch) return; }
                DeviceLog.Write("INFO", "braille display mode started on " + ChannelName(ch));
                Raise(STARTED, ch, 0);
            });
            return true;
        }

        internal static bool Stop()
        {
            lock (sync) { if (current == None) return true; current = None; }
            DeviceLog.Write("INFO", "braille display mode stopped");
            Raise(STOPPED, None, 0);
            return true;
        }

        internal static bool SetFocusChannel(byte[] input)
        {
            if (input.Length < 4) return false;
            int ch = BitConverter.ToInt32(input, 0);
            lock (sync)
            {
                if (current == None || ch == current || (connected & ch) == 0 || (ch & (ch - 1)) != 0) return true;
                current = ch;
            }
            Raise(CH_CHANGED, ch, 0);
            return true;
        }

        /// <summary>Keys for the host: delivered while a host is connected on the current channel.</summary>
        internal static bool SendKeys(byte[] input)
        {
            lock (sync) { if (current == None || (connected & current) == 0) return false; }
            DeviceLog.Write("INFO", "braille display mode keys to " + ChannelName(current) + ": " + BitConverter.ToString(input));
            return true;
        }

        /// <summary>BRLDISP_MODE_DEV_MAP request (in the output buffer): a channel gives its address, or
        /// channel None with an address gives the address's channel.</summary>
        internal static byte[] GetDeviceMap(byte[] req)
        {
            var r = new byte[16];
            Array.Copy(req, r, Math.Min(req.Length, 16));
            int ch = BitConverter.ToInt32(r, 0);
            long addr = BitConverter.ToInt64(r, 8);
            lock (sync)
            {
                if (ch != None)
                {
                    long a;
                    BitConverter.GetBytes(map.TryGetValue(ch, out a) ? a : 0L).CopyTo(r, 8);
                }
                else
                {
                    foreach (var kv in map) if (kv.Value == addr && addr != 0) ch = kv.Key;
                    BitConverter.GetBytes(ch).CopyTo(r, 0);
                }
            }
            return r;
        }

        /// <summary>Maps an address to a Bluetooth channel (address 0 unassigns the channel). The address
        /// leaves its old channel; with swap, the device that held the new channel takes the old one.</summary>
        internal static bool SetDeviceMap(byte[] input)
        {
            if (input.Length < 16) return false;
            int ch = BitConverter.ToInt32(input, 0);
            bool swap = BitConverter.ToInt32(input, 4) != 0;
            long addr = BitConverter.ToInt64(input, 8);
            if (ch != BT1 && ch != BT2 && ch != BT3 && ch != BT4) return addr == 0; // unassigning a channel that holds nothing
            lock (sync)
            {
                long previous;
                map.TryGetValue(ch, out previous);
                int old = None;
                foreach (var kv in map) if (addr != 0 && kv.Value == addr) old = kv.Key;
                if (old != None) map.Remove(old);
                if (swap && old != None && previous != 0) map[old] = previous;
                if (addr == 0) map.Remove(ch); else map[ch] = addr;
            }
            return true;
        }

        /// <summary>A host connects: on USB (address 0), or over Bluetooth on the channel its address is
        /// mapped to (a new address gets the first free channel).</summary>
        public static bool Connect(bool usb, long address)
        {
            int ch = None;
            lock (sync)
            {
                if (usb) ch = USB;
                else
                {
                    foreach (var kv in map) if (kv.Value == address) ch = kv.Key;
                    if (ch == None)
                        foreach (int c in new[] { BT1, BT2, BT3, BT4 })
                            if (!map.ContainsKey(c)) { ch = c; map[c] = address; break; }
                }
                if (ch == None || (connected & ch) != 0) return false;
                connected |= ch;
                connectedHosts[ch] = address;
            }
            Raise(CH_CONNECTED, ch, address);
            return true;
        }

        /// <summary>A host disconnects (USB, or the Bluetooth host with that address); a mode running on its channel stops.</summary>
        public static bool Disconnect(bool usb, long address)
        {
            int ch = None;
            bool stop = false;
            lock (sync)
            {
                foreach (var kv in connectedHosts)
                    if (usb ? kv.Key == USB : (kv.Key != USB && kv.Value == address)) ch = kv.Key;
                if (ch == None) return false;
                connected &= ~ch;
                connectedHosts.Remove(ch);
                if (current == ch) { current = None; stop = true; }
            }
            Raise(CH_DISCONNECTED, ch, address);
            if (stop) Raise(STOPPED, None, 0);
            return true;
        }

        /// <summary>STOP plus braille keys while the mode runs (BrailleKeys layout: B1..B8 = bits 0..7).</summary>
        public static bool CustomShortcut(int brailleKeys)
        {
            lock (sync) { if (current == None) return false; }
            Raise(CUSTOM_SHORTCUT, brailleKeys, 0);
            return true;
        }
    }
}
