// Stand-in for the note-taker's keyboard on the PC keyboard, and for the Windows CE low-level keyboard
// hook (WH_KEYBOARD_LL) through which ProntoLib sees the keys of an attached PC keyboard.
// While a window of the program has the focus:
//   F D S J K L A ;   braille keys dots 1 2 3 4 5 6 7 8 (held together they make a chord)
//   Space, V          space key, left space key
//   F1 F2 F3 F4       S1 S2 S3 S4;  F11: Rec
//   F5 .. F10         display keys D1 .. D6
//   arrows, Enter     joystick up/down/left/right, center
//   Ctrl+1 .. Ctrl+0  cursor routing key over cell 1 .. 10
//   F12               switches the letter keys above between braille keys and plain typing
// Every other key goes to the keyboard hook (and on to the window) as a key of a PC keyboard.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ProntoDevice
{
    public delegate int HookProc(int nCode, IntPtr wParam, IntPtr lParam);

    public sealed class PcKeys : IMessageFilter
    {
        const int WM_KEYDOWN = 0x100, WM_KEYUP = 0x101, WM_SYSKEYDOWN = 0x104, WM_SYSKEYUP = 0x105;
        static PcKeys instance;
        static readonly List<HookProc> hooks = new List<HookProc>();
        static bool brailleLetters = true;
        int braille, display, routing, system, joystick;

        internal static void Install()
        {
            if (instance != null) return;
            instance = new PcKeys();
            Application.AddMessageFilter(instance);
        }

        internal static IntPtr AddHook(HookProc proc)
        {
            lock (hooks) hooks.Add(proc);
            Install();
            return new IntPtr(0x4B00 + hooks.Count);
        }

        internal static bool RemoveHook(IntPtr h)
        {
            lock (hooks)
            {
                int i = h.ToInt32() - 0x4B01;
                if (i < 0 || i >= hooks.Count || hooks[i] == null) return false;
                hooks[i] = null;
                return true;
            }
        }

        static int Dot(Keys k)
        {
            switch (k)
            {
                case Keys.F: return 0x01;
                case Keys.D: return 0x02;
                case Keys.S: return 0x04;
                case Keys.J: return 0x08;
                case Keys.K: return 0x10;
                case Keys.L: return 0x20;
                case Keys.A: return 0x40;
                case Keys.OemSemicolon: return 0x80;
                case Keys.Space: return 0x200;
                case Keys.V: return 0x100;
            }
            return 0;
        }

        public bool PreFilterMessage(ref Message m)
        {
            if (m.Msg != WM_KEYDOWN && m.Msg != WM_KEYUP && m.Msg != WM_SYSKEYDOWN && m.Msg != WM_SYSKEYUP) return false;
            bool down = m.Msg == WM_KEYDOWN || m.Msg == WM_SYSKEYDOWN;
            Keys k = (Keys)(m.WParam.ToInt64() & 0xFFFF);
            bool ctrl = (Control.ModifierKeys & Keys.Control) != 0;
            int bit;
            if (k == Keys.F12) { if (down) brailleLetters = !brailleLetters; return true; }
            if (k >= Keys.F1 && k <= Keys.F4) system = Flip(system, 1 << (k - Keys.F1), down);
            else if (k == Keys.F11) system = Flip(system, 16, down);
            else if (k >= Keys.F5 && k <= Keys.F10) display = Flip(display, 1 << (k - Keys.F5), down);
            else if (k == Keys.Up) joystick = Flip(joystick, 1, down);
            else if (k == Keys.Left) joystick = Flip(joystick, 2, down);
            else if (k == Keys.Down) joystick = Flip(joystick, 4, down);
            else if (k == Keys.Right) joystick = Flip(joystick, 8, down);
            else if (k == Keys.Enter) joystick = Flip(joystick, 16, down);
            else if (k >= Keys.D0 && k <= Keys.D9 && (ctrl ? down : !down && routing != 0)) routing = down ? (k == Keys.D0 ? 10 : k - Keys.D0) : 0;
            else if (brailleLetters && !ctrl && (bit = Dot(k)) != 0) braille = Flip(braille, bit, down);
            else return CallHooks(m.Msg, (int)k);
            DeviceKeys.Set(braille, display, routing, system, joystick);
            return true;
        }

        static int Flip(int state, int bit, bool down) { return down ? state | bit : state & ~bit; }

        /// <summary>Passes a key to the low-level keyboard hooks (KBDLLHOOKSTRUCT); true when one of them eats it.</summary>
        static bool CallHooks(int msg, int vk)
        {
            HookProc[] list;
            lock (hooks) list = hooks.ToArray();
            if (list.Length == 0) return false;
            IntPtr info = Marshal.AllocHGlobal(24);
            try
            {
                Marshal.WriteInt32(info, 0, vk);
                Marshal.WriteInt32(info, 4, 0);
                Marshal.WriteInt32(info, 8, msg == WM_KEYUP || msg == WM_SYSKEYUP ? 0x80 : 0);
                Marshal.WriteInt32(info, 12, Environment.TickCount);
                Marshal.WriteInt64(info, 16, 0);
                foreach (var h in list)
                    if (h != null && h(0, new IntPtr(msg), info) != 0) return true;
                return false;
            }
            finally { Marshal.FreeHGlobal(info); }
        }
    }
}
