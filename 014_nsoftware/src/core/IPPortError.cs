/*
 * Gives connection-level errors a readable default message, such as changing the remote or local
 * endpoint mid-connection or acting in the wrong connected state. The code ol and message om are
 * fields inherited from ipw61bn. da() resolves the message lazily and caches it in om so later
 * calls skip the switch. Subclasses such as HttpError check their own codes before falling back
 * here.
 */
using System;

using nsoftware.core;

namespace nsoftware.core {
	internal class IPPortError : ipw61bn {
		internal IPPortError(int code, nsoftware.core.j2cs.ipw61s message) : base(code, message) {}
		/// <summary>
		/// Passing a null message leaves the text to da(), which picks it from the code on first
		/// request.
		/// </summary>
		internal IPPortError(int code) : base(code, (nsoftware.core.j2cs.ipw61s) null) {}
		override public nsoftware.core.j2cs.ipw61s da() {
			nsoftware.core.j2cs.ipw61s result;
			// A message supplied at construction is returned unchanged, because the table only
			// fills a missing one.
			if (om == null) {
				switch (ol) {
				case 100:
					om = nsoftware.core.j2cs.ipw61s.e("Cannot change the RemotePort at this time. A connection is in progress.");
				break;
				case 101:
					om = nsoftware.core.j2cs.ipw61s.e("Cannot change the RemoteHost at this time. A connection is in progress.");
				break;
				case 102:
					om = nsoftware.core.j2cs.ipw61s.e("The RemoteHost address is invalid.");
				break;
				case 104:
					om = nsoftware.core.j2cs.ipw61s.e("Already connected. If you want to reconnect, close the current connection first.");
				break;
				case 1105:
					om = nsoftware.core.j2cs.ipw61s.e("Already connecting. If you want to reconnect, close the current connection first.");
				break;
				case 106:
					om = nsoftware.core.j2cs.ipw61s.e("Cannot change the LocalPort at this time. A connection is in progress.");
				break;
				case 112:
					om = nsoftware.core.j2cs.ipw61s.e("Cannot change MaxLineLength at this time. A connection is in progress.");
				break;
				case 116:
					om = nsoftware.core.j2cs.ipw61s.e("RemotePort cannot be zero. Please specify a valid service port number.");
				break;
				case 135:
					om = nsoftware.core.j2cs.ipw61s.e("Operation would block.");
				break;
				case 211:
					om = nsoftware.core.j2cs.ipw61s.e("Action impossible in control's present state.");
				break;
				case 212:
					om = nsoftware.core.j2cs.ipw61s.e("Action impossible while connected.");
				break;
				case 1117:
					om = nsoftware.core.j2cs.ipw61s.e("Action impossible while not connected.");
				break;
				case 1119:
					om = nsoftware.core.j2cs.ipw61s.e("Cannot change the LocalHost at this time. A connection is in progress.");
				break;
				case 1120:
					om = nsoftware.core.j2cs.ipw61s.e("Connection dropped by remote host.");
				break;
				case 32000:
					om = nsoftware.core.j2cs.ipw61s.e("Connection closed.");
				break;
				default:
					// Codes not listed here go to ipw61bn, and its return value is dropped, so om
					// is returned whether or not that call set it.
					base.da();
				break;}
			}
			result = om;
			return result;
		}
	}
}
