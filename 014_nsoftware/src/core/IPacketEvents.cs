/*
 * Callback contract with Fire overloads for named status, code and description, and a code paired
 * with raw bytes, plus one Notify.
 */
namespace nsoftware.core {
	internal interface IPacketEvents {
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, byte[] data) ;
	}
}
