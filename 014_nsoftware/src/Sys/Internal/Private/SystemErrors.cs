/*
 * Names five Win32 error codes by their standard numeric values, with ERROR_SUCCESS = 0 meaning
 * success.
 */
using System.ComponentModel;
using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum SystemErrors {
		ERROR_SUCCESS 				= 0,
		ERROR_GEN_FAILURE			= 31,
		ERROR_BUFFER_OVERFLOW 		= 111,
		ERROR_INSUFFICIENT_BUFFER 	= 122,
		ERROR_MOD_NOT_FOUND 		= 126
	}
}
