/*
 * Builds XMPP and SMPP message text for ipw61bn values from a switch on ol, with its own fallback
 * text for unlisted values instead of a base lookup. c0() rewrites om in every case, adds
 * additional in parentheses when it is non-empty, and then adds a final period. da() runs c0()
 * only while om is null, so the text is built once.
 */
#pragma warning disable CS0219
#pragma warning disable CS0162
#pragma warning disable CS1591
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {

	internal class MessagingError:ipw61bn{
		/// <summary>
		/// Extra detail shown in parentheses after the message. The null check in c0() treats a
		/// null value like empty text.
		/// </summary>
		private ipw61s additional;
		public MessagingError(int code) : this(code,ipw61s.e("")){
		}
		public MessagingError(int code, ipw61s additional) : base(code, (ipw61s)null) {
			this.additional = additional;
		}
		public override void c0() {
			switch (ol){
			case 600:
				om = ipw61s.e("XMPP protocol error");  
				break;
			case 601:
				om = ipw61s.e("Cannot complete connection");  
				break;
			case 602:
				om = ipw61s.e("Cannot complete authorization");  
				break;
			case 603:
				om = ipw61s.e("Cannot encrypt password");  
				break;
			case 604:
				om = ipw61s.e("Cannot change user during a connection");  
				break;
			case 605:
				om = ipw61s.e("Cannot change resource during a connection");  
				break;
			case 606:
				om = ipw61s.e("XML data is invalid");  
				break;
			case 607:
				om = ipw61s.e("Array index out of bounds");  
				break;
			case 620:
				om = ipw61s.e("SMPP server error");  
				break;
			case 621:
				om = ipw61s.e("You cannot change UserId while connected");  
				break;
			case 622:
				om = ipw61s.e("You cannot change Password while connected");  
				break;
			case 623:
				om = ipw61s.e("You cannot change SMPPVersion while connected");  
				break;
			case 624:
				om = ipw61s.e("Field value out of range");  
				break;
			case 625:
				om = ipw61s.e("Unsupported SMPP Version");  
				break;
			case 626:
				om = ipw61s.e("Recipient index out of bounds");  
				break;
			case 627:
				om = ipw61s.e("Message parameter too long");  
				break;
			default:
				om = ipw61s.e("General unspecified error");  
				break;
			}
			// For example, code 604 with additional text x ends as "Cannot change user during a
			// connection (x)."; without additional text, the period follows the message directly.
			if (additional != null && additional.s() > 0) {
            om = ipw61s.l(om, ipw61s.l(ipw61s.l(ipw61s.e(" ("), additional), ipw61s.e(")")));
			}
			om = ipw61s.l(om, ipw61s.e("."));
		}
		public override ipw61s da() {
			if (om == null) {{
				c0();
			}
			}
			ipw61s returnv__ = om;
			return returnv__;
		}
	}
}
