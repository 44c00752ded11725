/*
 * Two Fire callbacks: a code with a name, value and count, or a code with a description.
 */
namespace nsoftware.core {
	internal interface IResponseEvents {
		void Fire(int code, nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, int count) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
	}
}
