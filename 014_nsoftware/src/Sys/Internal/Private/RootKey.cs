/*
 * Gives the four predefined registry root keys their fixed Windows handle values.
 */
using nsoftware.Sys.Internal.Private.SecureStringUtils;

namespace nsoftware.Sys.Internal.Private {
	public enum RootKey:uint {
		HKEY_CLASSES_ROOT = 0x80000000,
		HKEY_CURRENT_USER = 0x80000001,
		HKEY_LOCAL_MACHINE = 0x80000002,
		HKEY_USERS = 0x80000003
	}
}
