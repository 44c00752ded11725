/*
 * Callback contract for a port: data arrives as bytes with an end-of-line flag, while status
 * travels as code and description through Fire, Notify or Report.
 */
namespace nsoftware.core {
	internal interface IPortEvents {
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(byte[] data, bool endOfLine) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Report(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire() ;
	}
}
