using System;
using System.ComponentModel;
using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	/**
	 * <p>Represents the <B>ip_option_information</B> structure from the Platform SDK. 
	 * This structure contains IP options in the response to an echo request.</p>
	 **/
	[EditorBrowsable(EditorBrowsableState.Never)]
	public struct ip_option_information{
		/// <summary>
		/// On a 32-bit platform the four bytes fill one word, so OptionsData follows at offset 4
		/// with no padding.
		/// </summary>
		public byte Ttl;
		public byte Tos;
		public byte Flags;
		public byte OptionsSize;
		public IntPtr OptionsData;
	};
}
