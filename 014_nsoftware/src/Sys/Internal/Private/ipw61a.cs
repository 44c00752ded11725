using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	/**
	 * <p>Convenience structure for the <B>u_char</B> data type.</p>
	 * <p>Represents a 16-byte string.</p>
	 **/
	internal struct ipw61a{
		/// <summary>
		/// Eight 16-bit fields give 16 bytes, and their declared order sets the marshaled layout.
		/// </summary>
		internal ushort a;
		internal ushort b; 
		internal ushort c; 
		internal ushort d;
		internal ushort e;
		internal ushort f;
		internal ushort g;
		internal ushort h;
	}
}
