/*
 * Exception for out-of-range index errors whose text is chosen lazily. The da override builds a
 * message only when none is stored. It uses fixed texts for codes 158, 159, 169 and 301 and leaves
 * all other codes to the base class.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Exception encapsulation for out-of-range index errors.
	/// </summary>
	internal class IndexException : ipw61bn
	{
		internal IndexException(int code, ipw61s message) : base(code, message)
		{
		}
		
		internal IndexException(int code) : base(code, (ipw61s)null)
		{
		}

		override public ipw61s da()
		{
			// The text is built once, and later calls return the stored message.
			if (this.om == null)
			{
				switch (this.ol)
				{
					case 158 : 
						this.om = ipw61s.e(@"Invalid file index (out of range).");
						break;

					case 159 : 
						this.om = ipw61s.e(@"Invalid form variable index (out of range).");
						break;

					case 301 : 
						this.om = ipw61s.e(@"Invalid object index (out of range).");
						break;

					case 169 : 
						this.om = ipw61s.e(@"Invalid param index (out of range).");
						break;

					default : 
						base.da();
						break;
				}
			}
			ipw61s message = this.om;
			return message;
		}

	} /* End of IndexException */
}
