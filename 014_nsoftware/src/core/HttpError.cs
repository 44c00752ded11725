/*
 * Maps HTTP error codes to default message text on top of IPPortError's connection codes, and da()
 * fills the cached om from the code ol only when no message was given, passing any unlisted code
 * to the base class.
 */
using System;

using nsoftware.core;

namespace nsoftware.core {
	internal class HttpError : IPPortError {
		internal HttpError(int code, nsoftware.core.j2cs.ipw61s message) : base(code, message) {}
		internal HttpError(int code) : base(code, (nsoftware.core.j2cs.ipw61s) null) {}
		override public nsoftware.core.j2cs.ipw61s da() {
			if (om == null) {
				switch (ol) {
				case 151:
					om = nsoftware.core.j2cs.ipw61s.e("HTTP protocol error.");
				break;
				case 152:
					om = nsoftware.core.j2cs.ipw61s.e("No server specified in URL.");
				break;
				case 153:
					om = nsoftware.core.j2cs.ipw61s.e("Specified URLScheme is invalid.");
				break;
				case 143:
					om = nsoftware.core.j2cs.ipw61s.e("Busy performing other action.");
				break;
				case 155:
					om = nsoftware.core.j2cs.ipw61s.e("Range operation is not supported by server. Set range to empty to retrieve the entire page.");
				break;
				case 156:
					om = nsoftware.core.j2cs.ipw61s.e("Invalid cookie index.");
				break;
				default:
					// Only the base call's effect on om matters here, since its return value is
					// dropped and om is read below; IPPortError sets om for the codes in its own
					// table.
					base.da();
				break;}
			}
			nsoftware.core.j2cs.ipw61s result = om;
			return result;
		}
	}
}
