// Stand-in for the note-taker's PTO1: device driver as ProntoLib reaches it through DeviceIoControl:
// device information, EEPROM (erased, 0xFF; nothing writes it), power lines, braille display output
// (written to the device log as Unicode braille plus the text), key state, the event queues that
// registered readers get device events through (keys from DeviceKeys), the battery (with its gauge's
// calibration and capacity learning, see Battery) and braille display mode.
// Settings the driver keeps (dot pressure, masks, names ...) read back what was last written.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace ProntoDevice
{
    public static class Pto1Driver
    {
        // Event ids of the driver's events (DRV_EVENT_ID).
        public const int EVID_KEYBOARD = 2, EVID_BRAILLE_KEYS = 3, EVID_SYSTEM_KEYS = 4, EVID_JOYSTICK = 5, EVID_AMBIENT_DATA = 6, EVID_COMPASS_DATA = 7, EVID_INPUT_CHANGED = 18;

        /// <summary>Hardware type reported in the device information: 0x50 is the 40-cell model.</summary>
        public const int HwType = 0x50;
        public const int Cells = 40;

        static readonly List<MsgQueue> readers = new List<MsgQueue>();
        static readonly Dictionary<int, byte[]> registers = new Dictionary<int, byte[]>();
        static readonly byte[] eeprom = NewFilled(8192, 0xFF);
        static string lastBraille;

        static byte[] NewFilled(int n, byte v) { var b = new byte[n]; for (int i = 0; i < n; i++) b[i] = v; return b; }

        internal static void Opened()
        {
            DeviceKeys.Start();
        }

        /// <summary>Sends one driver event (header: id, time stamp; then the payload) to every registered reader.</summary>
        public static void RaiseEvent(int id, byte[] payload)
        {
            byte[] msg = new byte[8 + payload.Length];
            BitConverter.GetBytes(id).CopyTo(msg, 0);
            BitConverter.GetBytes(Environment.TickCount).CopyTo(msg, 4);
            payload.CopyTo(msg, 8);
            MsgQueue[] list;
            lock (readers) list = readers.ToArray();
            foreach (var q in list) q.Write(msg);
        }

        static byte[] Read(IntPtr p, int n)
        {
            var b = new byte[Math.Max(n, 0)];
            if (p != IntPtr.Zero && n > 0) Marshal.Copy(p, b, 0, n);
            return b;
        }

        static bool Out(IntPtr p, int size, byte[] data)
        {
            if (p == IntPtr.Zero) return false;
            var b = new byte[size];
            Array.Copy(data, b, Math.Min(size, data.Length));
            Marshal.Copy(b, 0, p, size);
            return true;
        }

        static byte[] Register(int code, byte[] initial)
        {
            byte[] v;
            return registers.TryGetValue(code, out v) ? v : initial;
        }

        internal static bool Control(int code, IntPtr inBuf, int inSize, IntPtr outBuf, int outSize)
        {
            lock (registers)
            {
                byte[] input = Read(inBuf, inSize);
                switch (code)
                {
                    case Ioctl.registerIO:
                        {
                            var q = Handles.Get<MsgQueue>(Marshal.ReadIntPtr(inBuf));
                            if (q == null) return false;
                            lock (readers) readers.Add(q);
                            return true;
                        }
                    case Ioctl.unregisterIO:
                        lock (readers) readers.Clear();
                        return true;
                    case Ioctl.getDeviceInfo:
                        return Out(outBuf, outSize, DeviceInfo());
                    case Ioctl.getEEPROMData:
                        return Out(outBuf, outSize, eeprom);
                    case Ioctl.writeInputAsync:
                    case Ioctl.writeInputSync:
                        ShowBraille(input);
                        return true;
                    case Ioctl.getKeys:
                        return Out(outBuf, outSize, DeviceKeys.State());
                    case Ioctl.ShutDown: DeviceLog.Write("POWER", "shut down"); return true;
                    case Ioctl.ResetNormal: DeviceLog.Write("POWER", "restart"); return true;
                    case Ioctl.ResetRecovery: DeviceLog.Write("POWER", "restart (recovery)"); return true;
                    case Ioctl.Suspend: DeviceLog.Write("POWER", "suspend"); return true;
                    case Ioctl.getBatteryParameters:
                        return Out(outBuf, outSize, Battery.Parameters());
                    case Ioctl.getBatteryCalibration:
                        return Out(outBuf, outSize, Battery.Calibration());
                    case Ioctl.setBatteryCalibrationProcess:
                        Battery.ToggleCalibration(input.Length >= 4 && BitConverter.ToInt32(input, 0) != 0);
                        return true;
                    case Ioctl.setBatteryLearningProcess:
                        Battery.ToggleLearning(input.Length >= 4 && BitConverter.ToInt32(input, 0) != 0);
                        return true;
                    case Ioctl.SetVolFromPot:
                        return Out(outBuf, outSize, BitConverter.GetBytes(1));
                    // The ambient sensor and compass of this device sit in a still room: zero calibration words,
                    // raw readings that give 20.0 C and 1013 hPa, and the same compass reading every time.
                    case Ioctl.getAmbientCalibrationParameters:
                        return Out(outBuf, outSize, new byte[8]);
                    case Ioctl.requestAmbientSensorData:
                        RaiseEvent(EVID_AMBIENT_DATA, new byte[] { 0x95, 0x5B, 0x00, 0x4F }); // pressure 23445, temperature 20224
                        return true;
                    case Ioctl.requestCompass:
                        RaiseEvent(EVID_COMPASS_DATA, new byte[] { 0, 0, 100, 0 }); // cy 0, cx 100
                        return true;
                    // Braille display mode, Bluetooth and WLAN power: their stand-ins (BrailleDisplayModeDriver, Btdrt, Wlan).
                    case Ioctl.brailleDisplaySendKeys: return BrailleDisplayModeDriver.SendKeys(input);
                    case Ioctl.brailleDisplayStartup: return BrailleDisplayModeDriver.Start(input);
                    case Ioctl.brailleDisplayShutdown: return BrailleDisplayModeDriver.Stop();
                    case Ioctl.brailleDisplayGetStatus: return Out(outBuf, outSize, BrailleDisplayModeDriver.Status());
                    case Ioctl.brailleDisplaySetFocusChannel: return BrailleDisplayModeDriver.SetFocusChannel(input);
                    case Ioctl.brailleDisplaySetDeviceMap: return BrailleDisplayModeDriver.SetDeviceMap(input);
                    case Ioctl.brailleDisplayGetDeviceMap: return Out(outBuf, outSize, BrailleDisplayModeDriver.GetDeviceMap(Read(outBuf, outSize))); // the request comes in the output buffer
                    case Ioctl.setBluetoothPower: registers[code] = input; Btdrt.SetPower(input.Length >= 4 && BitConverter.ToInt32(input, 0) != 0); return true;
                    case Ioctl.setWLanpower: registers[code] = input; Wlan.SetPower(input.Length >= 4 && BitConverter.ToInt32(input, 0) != 0); return true;
                    case Ioctl.getBrailleCalibrationData:
                        return Out(outBuf, outSize, Register(Ioctl.setBrailleCalibrationData, new byte[] { 6, 0, 0, 0, 100, 200 }));
                    case Ioctl.getKbdMode:
                        return Out(outBuf, outSize, Register(Ioctl.setKbdMode, BitConverter.GetBytes(1)));
                    case Ioctl.getBrailleUserDotPressure:
                    case Ioctl.getBrailleProductionDotPressure:
                        // Until set: half way between the calibrated limits (100 and 200).
                        return Out(outBuf, outSize, Register(code == Ioctl.getBrailleUserDotPressure ? Ioctl.setBrailleUserDotPressure : Ioctl.setBrailleProductionDotPressure, BitConverter.GetBytes(150)));
                }
                // The remaining controls are settings: a set stores the bytes, its get returns them (zeros before any set).
                string name = NameOf(code);
                if (name == null) return false;
                if (name.StartsWith("set") || name.StartsWith("brailleDisplay"))
                {
                    registers[code] = input;
                    return true;
                }
                if (name.StartsWith("get"))
                {
                    int set = CodeOf("s" + name.Substring(1));
                    return Out(outBuf, outSize, Register(set, new byte[outSize]));
                }
                return false;
            }
        }

        /// <summary>The charger is plugged in (true) or pulled out; see Battery.</summary>
        public static bool SetACPower(bool on)
        {
            lock (registers) Battery.SetAC(on);
            return true;
        }

        /// <summary>
        /// The battery and its gauge. It starts on its charger and full (4.1 V), the voltage reference
        /// calibrated, the gauge (BQ) not yet calibrated and no capacity learnt. The processes run at a
        /// quick pace, worked out from the time whenever the driver is asked:
        ///  - calibration (setBatteryCalibrationProcess, start): runs CalibrationMs, then the gauge is
        ///    calibrated; stop while it runs aborts it, stop otherwise clears the calibration;
        ///  - learning (setBatteryLearningProcess, start): step 1 discharges the battery down to 3 %,
        ///    only off the charger; step 2 charges it to full, only on the charger; then the learning is
        ///    complete. Stop while it runs aborts it, stop otherwise clears the result.
        /// Off the charger outside learning the charge stays; on it, it charges up. Charge moves
        /// PercentPerSecond. The charger: SetACPower (the key script's "ac on"/"ac off").
        /// </summary>
        static class Battery
        {
            const int CalibrationMs = 3000;
            const double PercentPerSecond = 20, DischargedPercent = 3;
            static bool ac = true, calibrated, calibrating, learning, discharging, learnt, discharged;
            static double charge = 100;
            static int calibrationEnd, last = Environment.TickCount;

            static void Advance()
            {
                int now = Environment.TickCount;
                double step = (now - last) / 1000.0 * PercentPerSecond;
                last = now;
                if (calibrating && now - calibrationEnd >= 0) { calibrating = false; calibrated = true; }
                if (discharging && !ac)
                {
                    charge = Math.Max(DischargedPercent, charge - step);
                    if (charge <= DischargedPercent) { discharging = false; discharged = true; DeviceLog.Write("POWER", "battery discharged (learning step 1 done)"); }
                }
                else if (ac && !discharging && charge < 100)
                {
                    charge = Math.Min(100, charge + step);
                    if (charge >= 100 && learning) { learning = false; learnt = true; DeviceLog.Write("POWER", "battery charged (learning done)"); }
                }
            }

            internal static void SetAC(bool on)
            {
                Advance();
                ac = on;
                DeviceLog.Write("POWER", on ? "charger plugged in" : "charger pulled out");
            }

            /// <summary>BATTERY_PARAMS: voltage (mV), current (mA), capacity, charge, AC, charging, empty, padding.</summary>
            internal static byte[] Parameters()
            {
                Advance();
                var b = new byte[12];
                int percent = (int)Math.Round(charge);
                bool charging = ac && !discharging && charge < 100;
                BitConverter.GetBytes((short)(3400 + 7 * percent)).CopyTo(b, 0);
                BitConverter.GetBytes((short)(charging ? 500 : discharging && !ac ? -500 : 0)).CopyTo(b, 2);
                BitConverter.GetBytes((short)100).CopyTo(b, 4);
                BitConverter.GetBytes((short)percent).CopyTo(b, 6);
                b[8] = (byte)(ac ? 1 : 0);
                b[9] = (byte)(charging ? 1 : 0);
                return b;
            }

            /// <summary>BATTERY_CALIBRATION_PARAMS: full, voltage reference calibrated, gauge calibrated,
            /// gauge calibration running, learning running, learning complete, discharge running, discharge complete.</summary>
            internal static byte[] Calibration()
            {
                Advance();
                return new[] { charge >= 100, true, calibrated, calibrating, learning, learnt, discharging, discharged }.Select(f => (byte)(f ? 1 : 0)).ToArray();
            }

            internal static void ToggleCalibration(bool start)
            {
                Advance();
                if (start) { if (!calibrating) { calibrating = true; calibrationEnd = Environment.TickCount + CalibrationMs; } }
                else if (calibrating) calibrating = false;
                else calibrated = false;
                DeviceLog.Write("POWER", "gauge calibration " + (start ? "started" : "stopped"));
            }

            internal static void ToggleLearning(bool start)
            {
                Advance();
                if (start) { learning = discharging = true; learnt = discharged = false; }
                else if (learning || discharging) learning = discharging = false;
                else learnt = discharged = false;
                DeviceLog.Write("POWER", "battery learning " + (start ? "started" : "stopped"));
            }
        }

        static string NameOf(int code)
        {
            foreach (var f in typeof(Ioctl).GetFields())
                if ((int)f.GetRawConstantValue() == code) return f.Name;
            return null;
        }

        static int CodeOf(string name)
        {
            var f = typeof(Ioctl).GetField(name);
            return f == null ? -1 : (int)f.GetRawConstantValue();
        }

        static byte[] DeviceInfo()
        {
            var b = new byte[92];
            BitConverter.GetBytes(0x01000000).CopyTo(b, 0);   // driver 1.0.0.0
            BitConverter.GetBytes((ushort)0x0100).CopyTo(b, 4); // boot loader 1.0
            BitConverter.GetBytes(HwType).CopyTo(b, 16);
            BitConverter.GetBytes(1).CopyTo(b, 28);            // peripheral controller: ATMEL
            BitConverter.GetBytes(0x01000000).CopyTo(b, 32);  // firmware 1.0.0.0
            CpuId().CopyTo(b, 36);
            Array.Copy(Register(Ioctl.setPCBSerialNumber, new byte[12]), 4, b, 60, 8);
            Array.Copy(Register(Ioctl.setDeviceSerialNumber, new byte[12]), 4, b, 68, 8);
            return b;
        }

        /// <summary>The CPU id: the first 8 bytes of the MD5 of this machine's id (zeros where it has none).</summary>
        static byte[] CpuId()
        {
            try
            {
                string id = System.IO.File.ReadAllText("/etc/machine-id").Trim();
                using (var md5 = System.Security.Cryptography.MD5.Create())
                {
                    var h = md5.ComputeHash(Encoding.ASCII.GetBytes(id));
                    var r = new byte[8];
                    Array.Copy(h, r, 8);
                    return r;
                }
            }
            catch (Exception) { return new byte[8]; }
        }

        /// <summary>BRAILLE_DATA: 40 dot bytes (bit 0 = dot 1 ... bit 7 = dot 8), then 40 bytes of text as the runtime marshals ANSI (UTF-8 under Mono).</summary>
        static void ShowBraille(byte[] data)
        {
            if (data.Length < Cells) return;
            var sb = new StringBuilder(Cells);
            for (int i = 0; i < Cells; i++) sb.Append((char)(0x2800 + data[i]));
            string cells = sb.ToString().TrimEnd('\u2800');
            string text = data.Length > Cells ? Encoding.UTF8.GetString(data, Cells, data.Length - Cells).Split('\0')[0] : "";
            // The cursor blinks with dots 7 and 8; a line is written when anything else changes.
            var key = new StringBuilder();
            for (int i = 0; i < Cells; i++) key.Append((char)(data[i] & 0x3F));
            string k = key.ToString() + "|" + text;
            if (k == lastBraille) return;
            lastBraille = k;
            DeviceLog.Write("BRAILLE", cells + (text.Length > 0 ? " |" + text + "|" : ""));
        }
    }
}
