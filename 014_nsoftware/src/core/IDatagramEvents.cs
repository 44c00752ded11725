/*
 * Two Fire callbacks: one carries bytes with an address and port, the other a code and
 * description.
 */
namespace nsoftware.core {
	internal interface IDatagramEvents {
		void Fire(byte[] data, nsoftware.core.j2cs.ipw61s address, int port) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
	}
}
