/*
 * Static helpers that take one header line apart: b returns the text before the colon and a the
 * text after it. Lines that k matches to " " or "\t" are handled separately by both.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class ipw61br
	{
        private static int MAX_BUFFER_SIZE = 500;

		static internal ipw61s b(ipw61s iHeaderData)
		{
			int lColonPosition;
			ipw61s rval;

			if(iHeaderData.s() == 0 || iHeaderData.k(" ") || iHeaderData.k("\t"))
			{
				rval = ipw61s.e("");
			}
			else
			{
				lColonPosition = iHeaderData.x(':');

				if(lColonPosition == -1)
				{
					// With no ':' the end position s() is used, so d covers the whole line.
					lColonPosition = iHeaderData.s();
				}

				rval = ipw61s.e(iHeaderData.d(0, lColonPosition));
			}
			return rval;
		}

		static internal ipw61s a(ipw61s iHeaderData)
		{
			int lColonPosition;
			ipw61s rval;

			if(iHeaderData.k(" ") || iHeaderData.k("\t"))
			{
				rval = ipw61s.e(iHeaderData.o(1));
			}
			else 
			{
				// ": " is tried first so that the space after the colon is skipped. The bare ':'
				// case applies only without it, and a line with no colon gives an empty value.
				lColonPosition = iHeaderData.j(": ");
            
				if(lColonPosition != -1)
				{
					rval = ipw61s.e(iHeaderData.o(lColonPosition + 2));
				}
				else
				{
					lColonPosition = iHeaderData.x(':');
                
					rval = ipw61s.e((lColonPosition == -1)?"": iHeaderData.o(lColonPosition + 1));
				}
			}
			return rval;
        
		}
	}
}
