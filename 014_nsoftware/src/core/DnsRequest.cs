/*
 * Holds one pending lookup's query text, lookup kind and identifying request number.
 */
namespace nsoftware.core {
internal class DnsRequest {
	public int kind;
	public string query;

	public int requestId;

	public DnsRequest(string query, int kind, int requestId) {
		this.query = query;
		this.kind = kind;
		this.requestId = requestId;
	}

}
}
