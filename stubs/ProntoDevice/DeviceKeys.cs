// Stand-in for the note-taker's keys (braille keys dots 1-8, the two space keys, S1-S4 and Rec,
// display keys D1-D6, cursor routing keys, joystick). They come from two places and reach ProntoLib as
// the PTO1: driver's key events:
//  - a text input a script writes: path $PRONTO_KEYS, default /Temp/keys.txt (a file that is appended to;
//    lines already in it when the program starts are skipped); one key chord per line, see Parse;
//  - the PC keyboard while a window of the program has the focus, see PcKeys.
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace ProntoDevice
{
    public static class DeviceKeys
    {
        /// <summary>One chord: all keys pressed together.</summary>
        public sealed class Chord
        {
            public int Braille;   // raw braille key bits: bit n-1 = dot n, 0x100 = left space, 0x200 = space
            public int Display;   // D1..D6 = bits 0..5
            public int Routing;   // cursor routing key (cell 1..), 0 = none
            public int System;    // S1 = 1, S2 = 2, S3 = 4, S4 = 8, Rec = 16
            public int Joystick;  // up = 1, left = 2, down = 4, right = 8, center = 16
            public int Times = 1;
            public int HoldMs = 80;
            public bool IsEmpty { get { return Braille == 0 && Display == 0 && Routing == 0 && System == 0 && Joystick == 0; } }
        }

        static int braille, display, routing, system, joystick;
        static readonly object sync = new object();
        static Thread reader;

        public static string ScriptPath
        {
            get
            {
                string p = Environment.GetEnvironmentVariable("PRONTO_KEYS");
                return string.IsNullOrEmpty(p) ? "/Temp/keys.txt" : p;
            }
        }

        internal static void Start()
        {
            lock (sync)
            {
                if (reader != null) return;
                reader = new Thread(ReadScript) { IsBackground = true, Name = "device keys script" };
                reader.Start();
                PcKeys.Install();
            }
        }

        /// <summary>
        /// Parses one line: words separated by spaces or '+', case-insensitive.
        ///   dots 1 2 5 (or dot 1, d125 is not used: D is a display key) ... braille keys
        ///   space, lspace ... the space key and the left space key
        ///   S1 S2 S3 S4, rec ... system keys
        ///   D1 .. D6 ... display keys;  routing N (or cr N) ... cursor routing key over cell N
        ///   joystick up|down|left|right|center (the word joystick may be left out; push = center)
        ///   xN ... press the chord N times;  long, verylong, hold MS ... how long it is held
        /// Returns Nothing for an empty or unknown line; "wait MS" lines are handled by the reader.
        /// </summary>
        public static Chord Parse(string line)
        {
            var c = new Chord();
            string[] words = line.Trim().ToLowerInvariant().Replace('+', ' ').Split(new[] { ' ', '\t', ',' }, StringSplitOptions.RemoveEmptyEntries);
            bool dots = false;
            for (int i = 0; i < words.Length; i++)
            {
                string w = words[i];
                int n;
                if (w == "dots" || w == "dot") { dots = true; continue; }
                if (dots && int.TryParse(w, out n) && n >= 1 && n <= 8) { c.Braille |= 1 << (n - 1); continue; }
                dots = false;
                switch (w)
                {
                    case "space": c.Braille |= 0x200; continue;
                    case "lspace": c.Braille |= 0x100; continue;
                    case "rec": c.System |= 16; continue;
                    case "joystick": continue;
                    case "up": c.Joystick |= 1; continue;
                    case "left": c.Joystick |= 2; continue;
                    case "down": c.Joystick |= 4; continue;
                    case "right": c.Joystick |= 8; continue;
                    case "center": case "push": c.Joystick |= 16; continue;
                    case "long": c.HoldMs = 700; continue;
                    case "verylong": c.HoldMs = 1500; continue;
                    case "hold":
                    case "routing":
                    case "cr":
                        if (i + 1 < words.Length && int.TryParse(words[i + 1], out n) && n > 0)
                        {
                            if (w == "hold") c.HoldMs = n; else c.Routing = n;
                            i++;
                            continue;
                        }
                        return null;
                }
                if (w.Length == 2 && w[0] == 's' && w[1] >= '1' && w[1] <= '4') { c.System |= 1 << (w[1] - '1'); continue; }
                if (w.Length == 2 && w[0] == 'd' && w[1] >= '1' && w[1] <= '6') { c.Display |= 1 << (w[1] - '1'); continue; }
                if (w.Length > 1 && w[0] == 'x' && int.TryParse(w.Substring(1), out n) && n > 0) { c.Times = n; continue; }
                return null;
            }
            return c.IsEmpty ? null : c;
        }

        /// <summary>Presses and releases a chord as the hardware would: a key event when keys go down, one when they go up.</summary>
        public static void Press(Chord c)
        {
            for (int t = 0; t < c.Times; t++)
            {
                if (t > 0) Thread.Sleep(60);
                Set(c.Braille, c.Display, c.Routing, c.System, c.Joystick);
                Thread.Sleep(c.HoldMs);
                Set(0, 0, 0, 0, 0);
            }
        }

        /// <summary>Sets the state of all keys and sends an event for each group that changed.</summary>
        public static void Set(int brl, int disp, int route, int sys, int joy)
        {
            lock (sync)
            {
                if (brl != braille || disp != display || route != routing)
                {
                    braille = brl; display = disp; routing = route;
                    byte k1 = (byte)((disp & 0x3F) | ((brl >> 2) & 0xC0));
                    Pto1Driver.RaiseEvent(Pto1Driver.EVID_BRAILLE_KEYS, new byte[] { (byte)(brl & 0xFF), k1, (byte)route, 0 });
                }
                if (sys != system)
                {
                    system = sys;
                    Pto1Driver.RaiseEvent(Pto1Driver.EVID_SYSTEM_KEYS, BitConverter.GetBytes(sys));
                }
                if (joy != joystick)
                {
                    joystick = joy;
                    Pto1Driver.RaiseEvent(Pto1Driver.EVID_JOYSTICK, BitConverter.GetBytes(joy));
                }
            }
        }

        /// <summary>Key state as getKeys returns it: braille low, braille high/display, routing, 0, system keys, joystick.</summary>
        internal static byte[] State()
        {
            lock (sync)
            {
                var b = new byte[20];
                b[0] = (byte)(braille & 0xFF);
                b[1] = (byte)((display & 0x3F) | ((braille >> 2) & 0xC0));
                b[2] = (byte)routing;
                b[4] = (byte)system;
                b[5] = (byte)joystick;
                return b;
            }
        }

        /// <summary>Runs one script line: a chord, "wait MS", or a comment (#).</summary>
        public static void RunLine(string line)
        {
            string l = line.Trim();
            if (l.Length == 0 || l.StartsWith("#")) return;
            int ms;
            string[] w = l.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 2 && w[0].ToLowerInvariant() == "wait" && int.TryParse(w[1], out ms)) { Thread.Sleep(ms); return; }
            if (DeviceEvents.Run(l)) return;
            Chord c = Parse(l);
            if (c == null) { DeviceLog.Write("KEY", "? " + l); return; }
            DeviceLog.Write("KEY", l);
            Press(c);
        }

        /// <summary>Follows the script input: lines appended after the program started are run in order.</summary>
        static void ReadScript()
        {
            string path = ScriptPath;
            long pos = -1;
            while (true)
            {
                try
                {
                    if (!File.Exists(path)) { pos = 0; Thread.Sleep(100); continue; }
                    using (var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
                    {
                        if (pos < 0 || fs.Length < pos) pos = pos < 0 ? fs.Length : 0;
                        if (fs.Length > pos)
                        {
                            fs.Position = pos;
                            var r = new StreamReader(fs);
                            string text = r.ReadToEnd();
                            int end = text.LastIndexOf('\n');
                            if (end >= 0)
                            {
                                pos += System.Text.Encoding.UTF8.GetByteCount(text.Substring(0, end + 1));
                                foreach (string line in text.Substring(0, end).Split('\n')) RunLine(line);
                            }
                        }
                    }
                }
                catch (IOException) { }
                catch (UnauthorizedAccessException) { }
                Thread.Sleep(50);
            }
        }
    }
}
