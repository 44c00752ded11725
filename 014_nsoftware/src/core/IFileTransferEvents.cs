/*
 * Callback contract for listings and transfers: one Fire overload reports an entry with name,
 * directory flag, size and time, and the others carry a byte count with data or status codes.
 */
namespace nsoftware.core {
	internal interface IFileTransferEvents {
		void Fire(nsoftware.core.j2cs.ipw61s entry, nsoftware.core.j2cs.ipw61s name, bool isDirectory, long size, nsoftware.core.j2cs.ipw61s time) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire() ;
		void Fire(long count, byte[] data) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify() ;
	}
}
