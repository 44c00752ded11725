using System.ComponentModel;
using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	/**
	 * <p>Convenience enumeration encapsulating the field size constants used in the RAS API (<B>Remote Access Service</B>).</p>
	 * <p>The members in the enumeration represent the byte-length of the various RAS structures.</p>
	 **/
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum RasFieldSizeConstants {
		/// <summary>
		/// Values must equal the native limits; changing one shifts every later field of any
		/// structure sized from them.
		/// </summary>
		RAS_MaxDeviceType = 16,
		RAS_MaxPhoneNumber = 128,
		RAS_MaxIpAddress = 15,
		RAS_MaxIpxAddress = 21,
		/// <summary>
		/// Native arrays hold one more element for the terminating null, e.g. 20 + 1 = 21.
		/// </summary>
		RAS_MaxEntryName = 20,		// Max RAS Entry Name (Connectoid Name)
		RAS_MaxDeviceName = 32,
		RAS_MaxCallbackNumber = 48,
		RAS_MaxAreaCode = 10,
		RAS_MaxPadType = 32,
		RAS_MaxPath = 260,
		RAS_MaxX25Address = 200,
		RAS_MaxFacilities = 200,
		RAS_MaxUserData = 200,
		RAS_MaxReplyMessage = 1024,
		RAS_MaxDnsSuffix = 256,		// Max IP-Suffix Length	(i.e. @example.org)
		UNLEN = 256,				// Max user username
		PWLEN = 256,				// Max user password
		DNLEN = 15 					// Max domain
	}
}
