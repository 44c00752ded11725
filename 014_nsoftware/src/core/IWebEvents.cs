/*
 * Callback contract with the same members as ITransferEvents apart from Fire(int code), covering
 * named values, a location with an accept array, certificate details, a count with data and status
 * codes.
 */
namespace nsoftware.core {
	internal interface IWebEvents {
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value) ;
		void Fire(nsoftware.core.j2cs.ipw61s location, bool[] accept) ;
		void Fire(nsoftware.core.j2cs.ipw61s certificate, nsoftware.core.j2cs.ipw61s subject, nsoftware.core.j2cs.ipw61s issuer, nsoftware.core.j2cs.ipw61s status, nsoftware.core.j2cs.ipw61s details, bool accept) ;
		void Fire(long count, byte[] data) ;
		void Fire() ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify() ;
		void Report(int code, nsoftware.core.j2cs.ipw61s description) ;
	}
}
