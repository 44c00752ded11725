// Stand-in for the device's WLAN power line as the card sees it: the PTO1: driver's setWLanpower hands
// the new level on to the WLAN card stand-in (stubs/WlanConfig, libWlanConfig.so), which then reports
// PoweredOn or PoweredOff to ProntoLib's WLAN.Card.
using System;
using System.Runtime.InteropServices;

namespace ProntoDevice
{
    internal static class Wlan
    {
        [DllImport("WlanConfig", EntryPoint = "SetPower")] static extern void CardPower(int on);

        internal static void SetPower(bool on)
        {
            DeviceLog.Write("INFO", "WLAN " + (on ? "on" : "off"));
            try { CardPower(on ? 1 : 0); }
            catch (DllNotFoundException) { }
            catch (EntryPointNotFoundException) { }
        }
    }
}
