/*
 * SMPP message priorities, rising from 0 (low) to 3 (urgent).
 */
namespace nsoftware.BribeNex {
	public enum SmppMessagePriorities {
		smppMessagePriorityLow = 0,
		smppMessagePriorityNormal = 1,
		smppMessagePriorityHigh = 2,
		smppMessagePriorityUrgent = 3
	}
}
