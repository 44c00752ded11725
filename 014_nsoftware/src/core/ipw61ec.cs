/*
 * Copies bytes read through the ipw61k base into the caller's array, writing one extra '.' before
 * any '.' that directly follows a '\n' byte. Unread input stays in fBuffer between calls, and
 * fLastCharIsCRLF carries the last copied byte's state across calls.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61ec : ipw61k
	{
		private static byte kDot = (byte)'.';
		/// <summary>
		/// Despite the name, this holds only the '\n' byte.
		/// </summary>
		private static byte kCRLF = (byte)'\n';

		private byte[] fBuffer;
		private int fBufferInPos;
		private int fBufferContentLength;
		private bool fLastCharIsCRLF;

        
		public override int b9(byte[] dt, int st, int to)
		{
        
			int lBufferReadLength = 0;
        
			// A new buffer of size to is made only when fewer than to bytes are held. The leftover
			// bytes move to its start and the rest is filled from the base read. A -1 from that
			// read is passed on only when nothing is held.
			if(to > fBufferContentLength)
			{
            
				byte[] lNewBufferRead;
				lNewBufferRead = fBuffer;
            
				fBuffer = new byte[to];
            
				ipw61v.b(lNewBufferRead, fBufferInPos, fBuffer, 0, fBufferContentLength);
            
				int lNewReadResult;
				lNewReadResult = base.b9(fBuffer, fBufferContentLength, to - fBufferContentLength);
            
				if(lNewReadResult == -1)
				{
					if(fBufferContentLength == 0)
					{
						return -1;
					}
				}
				else
				{
					fBufferContentLength += lNewReadResult;
				}
            
				fBufferInPos = 0;
			}
        
			int lCountIn = 0;
        
        
			int lBufferEnd = fBufferInPos + fBufferContentLength;
			while(lCountIn < to && fBufferInPos < lBufferEnd) 
			{
				// The dot is written without advancing, so the next pass writes it again: "a\n.b"
				// comes out as "a\n..b". If to is reached between the two writes, the flag is
				// already cleared and the dot is written once more on the next call.
				if(fBuffer[fBufferInPos] == kDot && fLastCharIsCRLF)
				{
					dt[lCountIn++] = kDot;
					fLastCharIsCRLF = false;
				}
				else
				{
					fLastCharIsCRLF = fBuffer[fBufferInPos] == kCRLF;
					dt[lCountIn++] = fBuffer[fBufferInPos++];
				}
			}
        
			// The output count can exceed the input consumed because of the inserted dots.
			fBufferContentLength = lBufferEnd - fBufferInPos;
        
			lBufferReadLength = lCountIn;
        
			return lBufferReadLength;

		}


	}
}
