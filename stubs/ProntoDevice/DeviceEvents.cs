// Stand-in for the outside happenings around the device's radios and card slot that a script raises:
// lines in the key script ($PRONTO_KEYS, see DeviceKeys) that start with "bt", "bdm", "card" or "ac":
//   bt pair-request <address>     a device in range asks to pair (address: 12 hex digits, from BtDevices.txt)
//   bdm connect usb               a host connects to the braille display mode on USB
//   bdm connect <address>         a Bluetooth host connects (on the channel mapped to it, else the first free one)
//   bdm disconnect usb|<address>  that host disconnects
//   bdm shortcut <dots>|none      STOP plus braille keys while the mode runs, e.g. "bdm shortcut 3" (list devices)
//   card insert|remove            the storage card is put in or taken out (see StorageCard)
//   ac on|off                     the charger is plugged in or pulled out (see Pto1Driver's Battery)
using System;
using System.Globalization;

namespace ProntoDevice
{
    public static class DeviceEvents
    {
        /// <summary>Runs a "bt"/"bdm"/"card"/"ac" line; false when the line is none of these (then it is a key chord).</summary>
        public static bool Run(string line)
        {
            string[] w = line.Trim().ToLowerInvariant().Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length < 2 || (w[0] != "bt" && w[0] != "bdm" && w[0] != "card" && w[0] != "ac")) return false;
            bool ok = false;
            long addr = 0;
            bool usb = w.Length > 2 && w[2] == "usb";
            bool hasAddr = w.Length > 2 && long.TryParse(w[2], NumberStyles.HexNumber, null, out addr);
            switch (w[0] + " " + w[1])
            {
                case "bt pair-request": ok = hasAddr && Btdrt.PairingRequest(addr); break;
                case "bdm connect": ok = (usb || hasAddr) && BrailleDisplayModeDriver.Connect(usb, addr); break;
                case "bdm disconnect": ok = (usb || hasAddr) && BrailleDisplayModeDriver.Disconnect(usb, addr); break;
                case "card insert": ok = StorageCard.Change(true); break;
                case "card remove": ok = StorageCard.Change(false); break;
                case "ac on": ok = Pto1Driver.SetACPower(true); break;
                case "ac off": ok = Pto1Driver.SetACPower(false); break;
                case "bdm shortcut":
                    int keys = 0, n;
                    for (int i = 2; i < w.Length; i++) if (int.TryParse(w[i], out n) && n >= 1 && n <= 8) keys |= 1 << (n - 1);
                    ok = BrailleDisplayModeDriver.CustomShortcut(keys);
                    break;
            }
            DeviceLog.Write("INFO", (ok ? "" : "? ") + line.Trim());
            return true;
        }
    }
}
