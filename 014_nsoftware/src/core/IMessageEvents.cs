/*
 * Callback contract spread over four verbs, Notify, Report, Signal and Fire, that share a
 * code-and-description shape, plus Fire forms for named values, plain text, a bare code or no
 * arguments.
 */
namespace nsoftware.core {
	internal interface IMessageEvents {
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Report(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Signal(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		/// <summary>
		/// This overload and the next both take five arguments and differ only in the fourth, an
		/// ipw61s type here and an int code below, and that parameter alone decides which one a
		/// call binds to.
		/// </summary>
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s address, nsoftware.core.j2cs.ipw61s value, nsoftware.core.j2cs.ipw61s type, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s address, nsoftware.core.j2cs.ipw61s value, int code, nsoftware.core.j2cs.ipw61s description) ;
		/// <summary>
		/// accept is an array, so the implementation can hand a decision back to the caller through
		/// its elements.
		/// </summary>
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, bool[] accept) ;
		void Fire(nsoftware.core.j2cs.ipw61s text) ;
		void Fire() ;
		void Fire(int code) ;
	}
}
