/*
 * Supplies IMAP message text for ipw61bn values. One constructor passes a description to the base
 * and the other passes null. da() fills om from a switch on ol only while om is null. Unlisted
 * values go to base.da(), and om is returned as it then stands.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {

	internal class ImapError : ipw61bn{
		internal ImapError(int code, ipw61s description): base(code, description){
		}
		internal ImapError(int code) : base(code, (ipw61s)null) {
		}
		public override ipw61s da() {
			if (om == null) {switch (ol){
			case 311:
				om = ipw61s.e("Imap protocol error.");  
				break;
			case 312:
				om = ipw61s.e("Busy performing current action.");  
				break;
			case 313:
				om = ipw61s.e("Invalid Action code");  
				break;
			case 314:
				om = ipw61s.e("Please select a mailbox first.");  
				break;
			case 317:
				om = ipw61s.e("Unknown content encoding.");  
				break;
			default:
				base.da();break;
			}
			}
			ipw61s returnv__ = om;
			return returnv__;
		}
	}

}
