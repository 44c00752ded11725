/*
 * Two Fire callbacks: one with code, count, bytes, length and description, and a shorter
 * code-and-description form.
 */
namespace nsoftware.core {
	internal interface IEchoEvents {
		void Fire(int code, int count, byte[] data, int length, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
	}
}
