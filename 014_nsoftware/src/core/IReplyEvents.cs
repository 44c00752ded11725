/*
 * Two Fire callbacks: code, count and description, or just code and description.
 */
namespace nsoftware.core {
	internal interface IReplyEvents {
		void Fire(int code, int count, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
	}
}
