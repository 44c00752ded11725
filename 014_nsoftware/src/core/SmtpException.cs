/*
 * Exception built from a numeric code alone; its da override, while om is null, sets om to a fixed
 * text for ol values 161, 162, 164, 165 or 166, calls the base da for any other value, then
 * returns om.
 */
using nsoftware.core.j2cs;
namespace nsoftware.core
{
	internal class SmtpException : nsoftware.core.ipw61bn
	{
		internal SmtpException(int code) : base(code, (nsoftware.core.j2cs.ipw61s)null)
		{
		}

		public override nsoftware.core.j2cs.ipw61s da()
		{
			if (this.om == null)
			{
				switch (this.ol)
				{
					case 161:
						this.om = nsoftware.core.j2cs.ipw61s.e("SMTP protocol error.");
						break;
					case 164:
						this.om = nsoftware.core.j2cs.ipw61s.e("Please specify a sender (From).");
						break;
					case 165:
						this.om = nsoftware.core.j2cs.ipw61s.e("Please specify a recepient (To).");
						break;
					case 166:
						this.om = nsoftware.core.j2cs.ipw61s.e("Busy performing current action.");
						break;
					case 162:
						this.om = nsoftware.core.j2cs.ipw61s.e("Error communicating with server.");
						break;
					default:
						base.da();
						break;
				}
			}
			nsoftware.core.j2cs.ipw61s message = this.om;
			return message;
		}
	}
}
