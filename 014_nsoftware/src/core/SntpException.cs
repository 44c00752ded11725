using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Exception encapsulation for the SNTP class.
	/// </summary>
	internal class SntpException : ipw61bn
	{
		internal SntpException(int code, ipw61s message) : base(code, message)
		{
		}

	} /* End of SntpException */
}
