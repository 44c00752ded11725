/*
 * An ipw61bn error type that fills in its message on demand for codes 5001 and 5002 and leaves
 * other codes to the base class.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61eg : ipw61bn
	{
		internal ipw61eg(int ie1):
			base(ie1, null)
		{
			
		}
		
		public override ipw61s da()
		{
			// The text is built only while om is null and is then cached.
			if(om == null)
			{
				switch(ol) 
				{
					case 5001:
					{
						om = ipw61s.e("Address (All addresses) is (are) in use in this moment.");
                        break;
					}
					case 5002:
					{
						om = ipw61s.e("Busy performing other action.");
                        break;
					}
					default:
					{
						base.da();
						break;
					}
				}
			}
        
			return om;
		}
	}
}
