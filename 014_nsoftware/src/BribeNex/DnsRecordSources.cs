/*
 * The three sections of a DNS response, numbered from zero.
 */
namespace nsoftware.BribeNex {
	public enum DnsRecordSources {
		rsAnswerSection = 0,
		rsNameServerSection = 1,
		rsAdditionalRecordsSection = 2
	}
}
