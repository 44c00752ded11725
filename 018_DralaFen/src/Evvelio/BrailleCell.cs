/*
 * Holds one braille cell as a form button paired with a dots byte.
 */
using System;
using System.Windows.Forms;

namespace DralaFen.Evvelio
{
    public struct BrailleCell
    {
        public Button DisplayButton;
        public Byte Dots;
    }
}
