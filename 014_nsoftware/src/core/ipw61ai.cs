/*
 * Adds message text for a set of error codes on top of ipw61bn. The text is built once into om,
 * and codes not listed here are left to the base class.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	// for internal exceptions
	internal class ipw61ai : ipw61bn
	{
		internal ipw61ai(int ie1, ipw61s ie2):
			base(ie1, ie2)
		{

		}

		internal ipw61ai(int ie):
			base(ie, null)
		{

		}

		public override ipw61s da()
		{
			ipw61s rval;

			// Runs only while om is null. Any text and code change therefore happen on the first
			// da() call, and later calls return the cached om.
			if(om == null)
			{
				switch(ol) 
				{
					case 310: 
					{
						om = ipw61s.e("Cannot write to local file.");
                    
						break;
					}
					case 309: 
					{
						om = ipw61s.e("A valid local file is required for this operation.");
                    
						break;
					}
					case 9306: 
					{
						om = ipw61s.e("A valid local file is required for this operation.");
						// The code is rewritten as well: an error made with 9306 reports 306 once
						// da() has run, and 9307 likewise becomes 307.
						ol = 306;
                    
						break;
					}
					case 9307: 
					{
						om = ipw61s.e("A valid remote file is required for this operation.");
						ol = 307;
                    
						break;
					}
					case 305: 
					{
						om = ipw61s.e("Busy performing current action.");
                    
						break;
					}
					case 344: 
					{
						om = ipw61s.e("Cannot read from local file.");
                    
						break;
					}
                    
					default:
					{
						// The base result is discarded; whatever om holds afterwards is returned.
						base.da();
                    
						break;
					}
				}
			}
        
			rval = om;
			return rval;
		}
	}
}
