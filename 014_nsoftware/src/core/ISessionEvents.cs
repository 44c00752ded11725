/*
 * Callback contract for a session that mixes status codes, named values, a location with a
 * writable accept array, certificate details and counted byte data across Fire, Notify and Report.
 */
namespace nsoftware.core {
	internal interface ISessionEvents {
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value) ;
		void Fire(nsoftware.core.j2cs.ipw61s location, bool[] accept) ;
		/// <summary>
		/// accept is a by-value bool here, so of the two, only the location overload above can
		/// return a decision through its array.
		/// </summary>
		void Fire(nsoftware.core.j2cs.ipw61s certificate, nsoftware.core.j2cs.ipw61s subject, nsoftware.core.j2cs.ipw61s issuer, nsoftware.core.j2cs.ipw61s status, nsoftware.core.j2cs.ipw61s details, bool accept) ;
		void Notify(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Report(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code) ;
		void Fire(int code, long count, byte[] data) ;
		void Notify(int code) ;
	}
}
