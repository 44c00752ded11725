/*
 * SMPP recipient kinds; zero, the default, is a single normal recipient.
 */
namespace nsoftware.BribeNex {
	public enum SmppRecipientTypes {
		smppRecipientTypeNormal = 0,
		smppRecipientTypeList = 1
	}
}
