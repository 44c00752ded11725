using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Exception raised when a component is busy.
	/// </summary>
	internal class BusyException : ipw61bn
	{
		internal BusyException(int code) : base(code, (ipw61s)null)
		{
		}

		override public ipw61s da()
		{
			ipw61s message;
			if (this.om == null)
			{
				int code = this.ol;
				switch (code)
				{
					case 530 : 
						this.om = ipw61s.e(@"Busy performing current action.");
						break;

					default : 
						base.da();
						break;
				}
			}
			message = this.om;
			return message;
		}

	} /* End of BusyException */
}
