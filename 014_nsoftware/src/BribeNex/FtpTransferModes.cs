/*
 * FTP transfer modes; an unset field holds zero, tmDefault.
 */
namespace nsoftware.BribeNex {
	public enum FtpTransferModes {
		tmDefault = 0,
		tmASCII = 1,
		tmBinary = 2
	}
}
