using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61v : ipw61bn
	{
		internal ipw61v(ipw61s op, byte[] data)
			: base(ipw61s.l(op, ipw61b2.g(data)))
		{
		}

		internal ipw61v(int code, ipw61s description)
			: base(code, description)
		{
		}

		internal ipw61v(int code)
			: base(code, (ipw61s)null)
		{
		}

		public override ipw61s da()
		{
			if (Object.ReferenceEquals(om, null))
			{
				if (ol == 476)
				{
					//  Special Case -- 476 is unspecified, but we want to provide a better description
					om = ipw61s.e("Server did not return a locktokens value.");
				}
				else
				{
					//  Otherwise, let the default handle things
					base.da();
				}
			}
			ipw61s retvalue;
			retvalue = om;
			return retvalue;
		}
	}
}
