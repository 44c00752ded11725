/*
 * Supplies default messages for the error codes the TFTP client throws. The text is built on first
 * read when no message was given, and codes not listed here are passed to the base class.
 */
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core {
internal class ipw61dv : ipw61bn {
	internal ipw61dv(int code) : base(code,(ipw61s)null) {
	}

	internal ipw61dv(int code, ipw61s message) : base(code,message) {
	}

	public override ipw61s da()
	 {
		if (om==null) {
			switch (ol) {
				case 122 : 
					om=ipw61s.e("Packet too large.");
					break;
				case 123 : 
					om=ipw61s.e("Wrong response from server.");
					break;
				case 124 : 
					om=ipw61s.e("Server error.");
					break;
				case 125 : 
					om=ipw61s.e("Invalid server response.");
					break;
				// Open failures are thrown as 8127. After the first call here, the stored code
				// reads back as 127.
				case 8127 : 
					om=ipw61s.e("Cannot open local file.");
					ol=127;
					break;
				case 128 : 
					om=ipw61s.e("Cannot write to local file.");
					break;
				case 129 : 
					om=ipw61s.e("Cannot read from local file.");
					break;
				case 126 : 
					om=ipw61s.e("A valid local file must be provided for put operations.");
					break;
				case 130 : 
					om=ipw61s.e("Busy performing current action.");
					break;
				default : 
					base.da();
					break;
			}
		}

		return om;
	}

}

}
