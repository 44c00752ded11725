/*
 * Turns a numeric error code into a message about news posting and server failures. On its first
 * call, da fills om from the code in ol, covering 181 to 187, and later calls return the stored
 * message.
 */
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;
using System.Windows.Forms;

namespace nsoftware.core {
	internal class NewsArticleException : ipw61bn {
		internal NewsArticleException(int A_0) : base(A_0, (ipw61s) null) {
		}

		internal NewsArticleException(int A_0, ipw61s A_1) : base(A_0, A_1) {
		}

		public override ipw61s da() {
			// A message already in om is kept, so the switch runs only while om is null.
			if (om == null) {
				switch (ol) {
					case 181:
						om = ipw61s.e("NNTP protocol error.");
						break;
					case 182:
						om = ipw61s.e("Error communicating with server.");
						break;
					case 183:
						om = ipw61s.e("Please specify a valid NewsServer");
						break;
					case 184:
						om = ipw61s.e("Please specify a sender (From).");
						break;
					case 185:
						om = ipw61s.e("Please specify a subject (Subject).");
						break;
					case 186:
						om = ipw61s.e("Please specify at least a newsgroup to post to (CurrentGroup or Newsgroups).");
						break;
					case 187:
						om = ipw61s.e("Busy performing current action.");
						break;
					default:
						// Codes outside 181–187 go to the base implementation, but om is still
						// what gets returned.
						base.da();
						break;
				}
			}
			ipw61s d = om;
			return d;
		}
	}
}
