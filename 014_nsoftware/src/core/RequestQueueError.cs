/*
 * Supplies text for two request-queue values of ol and caches it in om. Other values go to
 * base.da(), and om is returned.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core{
	internal class RequestQueueError : ipw61bn{
		internal RequestQueueError(int code) : base(code, (ipw61s)null) {
		}
		public override ipw61s da() {
			if (om == null) {switch (ol){
			case 131:
				om = ipw61s.e("Request queue is full.");  
				break;
			case 132:
				om = ipw61s.e("Request queue must be empty for this operation.");  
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
