/*
 * Gives ByteBuffer's members short names: every method passes its arguments unchanged to a single
 * base member, and the ones that change the buffer return this, so calls chain, as in new
 * ipw61j().a(b).v(data). The three static members work only on the arrays passed in.
 */
namespace nsoftware.core {
    /// <summary>
    /// The growable byte buffer, under the short name the library calls it by. Every member hands
    /// on to ByteBuffer (core/ByteBuffer.cs), the same class under its readable name.
    /// </summary>
    internal class ipw61j : ByteBuffer {
        /// <summary>
        /// Returning this rather than a new buffer means a chain keeps writing into one instance.
        /// </summary>
        internal ipw61j a(byte value) { Append(value); return this; }
        internal ipw61j v(byte[] data) { Append(data); return this; }
        internal ipw61j e(byte[] data, int start, int end) { Append(data, start, end); return this; }
        internal ipw61j t(byte[] data) { WrapOrAppend(data); return this; }
        internal ipw61j r(byte[] data) { Wrap(data); return this; }
        internal ipw61j f(byte[] data, int length) { Wrap(data, length); return this; }
        internal ipw61j k(byte[] find, byte[] replacement) { Replace(find, replacement); return this; }
        /// <summary>
        /// y returns void, so a chain ends here.
        /// </summary>
        internal void y() { Reset(); }
        internal byte[] ab() { return ToArray(); }
        internal byte[] aa() { return GetBuffer(); }
        internal int x() { return Count(); }
        internal j2cs.ipw61s z() { return ToText(); }
        internal byte[] d(int start, int end) { return Slice(start, end); }
        /// <summary>
        /// o is d without an end, using the one-argument Slice overload.
        /// </summary>
        internal byte[] o(int start) { return Slice(start); }
        internal int s(byte[] pattern) { return LastIndexOf(pattern); }
        internal int u(byte[] pattern) { return IndexOf(pattern); }
        internal static bool i(byte[] left, byte[] right) { return AreEqual(left, right); }
        internal static int j(byte[] data, byte[] pattern) { return IndexOf(data, pattern); }
        internal static int q(byte[] data, byte[] pattern, int start, int end) { return IndexOf(data, pattern, start, end); }
    }
}
