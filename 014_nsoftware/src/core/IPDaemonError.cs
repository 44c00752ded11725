/*
 * Supplies IPDaemon message text for an ipw61bn built from a code. da() fills om from a switch on
 * ol only while om is null, so later calls reuse it. Values other than the five listed go to
 * base.da(), and whatever om then holds is returned.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core {
	internal class IPDaemonError : ipw61bn{
		internal IPDaemonError(int code) : base(code, (ipw61s)null) {
		}
		public override ipw61s da() {
			if (om == null) {switch (ol){
			case 126:
				om = ipw61s.e("Invalid connectionID.");  
				break;
			case 105:
				om = ipw61s.e("IPDaemon is already listening.");  
				break;
			case 106:
				om = ipw61s.e("Cannot change LocalPort when IPDaemon is listening.");  
				break;
			case 107:
				om = ipw61s.e("Cannot change LocalHost when IPDaemon is listening.");  
				break;
			case 108:
				om = ipw61s.e("Cannot change property when IPDaemon is listening.");  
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
