/*
 * Callback contract for results reported as named values or text, and one overload also passes the
 * object that raised the event as source, typed only as object.
 */
namespace nsoftware.core {
	internal interface IResultEvents {
		void Fire(int code, int count, nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value) ;
		void Fire(object source, nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, nsoftware.core.j2cs.ipw61s type, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value) ;
		void Fire(nsoftware.core.j2cs.ipw61s text) ;
	}
}
