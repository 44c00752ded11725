/*
 * Maps the SNPP error codes 321 to 324 to fixed message texts, used only when no message was given
 * at construction.
 */
namespace nsoftware.core {
	using nsoftware.core.j2cs;

	// SNPPException error messages
	internal class ipw61bo : ipw61bn
	{
		internal ipw61bo(int code) : base (code, (ipw61s) null)
		{
		}

		internal ipw61bo(int code, ipw61s message) : base (code, message)
		{
		}

		public override ipw61s da()
		{
			// Filled lazily. Other codes are left to base.da(), whose return value is ignored, so
			// the result is whatever om holds afterwards.
			if (this.om == null)
			{
				switch (this.ol)
				{
					case 321:
						this.om = ipw61s.e("SNPP protocol error.");
						break;

					case 324:
						this.om = ipw61s.e("Please specify a pagerId.");
						break;

					case 323:
						this.om = ipw61s.e("Busy performing current action.");
						break;

					case 322:
						this.om = ipw61s.e("Error communicating with server.");
						break;

					default:
						base.da();
						break;
				}
			}

			ipw61s message = this.om;
			return message;
		}
	}
}
