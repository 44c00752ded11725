/*
 * Exception for MIME errors whose text is chosen lazily. The da override fills in a message only
 * when none is stored. It maps codes 280 to 284 and 286 to fixed texts and defers every other code
 * to the base class.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Exception encapsulation for the MIME class.
	/// </summary>
	internal class MimeException : ipw61bn
	{
		internal MimeException(int code) : base(code, (ipw61s)null)
		{
		}

		override public ipw61s da()
		{
			// The text is built once, and later calls return the stored message.
			if (this.om == null)
			{
				switch (this.ol)
				{
					case 280 : 
						this.om = ipw61s.e(@"Invalid PartIdx index.");
						break;

					case 281 : 
						this.om = ipw61s.e(@"Unknown MIME type.");
						break;

					case 282 : 
						this.om = ipw61s.e(@"No MIME-boundary found.");
						break;

					case 283 : 
						this.om = ipw61s.e(@"No file given.");
						break;

					case 284 : 
						this.om = ipw61s.e(@"Busy performing current action.");
						break;

					case 286 : 
						this.om = ipw61s.e(@"Can't read from Message file.");
						break;

					default : 
						base.da();
						break;
				}
			}
			ipw61s message = this.om;
			return message;
		}

	} /* End of MimeException */
}
