/*
 * Tests whether a byte equals 0x1B, the ASCII escape code.
 */
using System;

namespace DralaFen
{
    public static class UtilExtensions
    {
        public static Boolean IsEsc(this Byte b)
        {
            return b == 0x1B;
        }
    }
}
