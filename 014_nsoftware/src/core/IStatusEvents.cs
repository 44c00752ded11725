/*
 * Callback contract whose members are mostly bare-code or code-and-description forms spread over
 * five verbs, Fire, Notify, Report, Signal and Raise, plus byte-array forms of Fire and Notify and
 * an argument-less Fire.
 */
namespace nsoftware.core {
	internal interface IStatusEvents {
		void Fire(int code) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(byte[] data) ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify(int code) ;
		void Report(int code) ;
		void Report(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire() ;
		void Notify(byte[] data) ;
		void Signal(int code) ;
		void Raise(int code) ;
	}
}
