/*
 * Operation event data extended with a URL and an expiry string.
 */
namespace Evvelio.Net.Storage {
	public class OperationUrlEventArgs : OperationEventArgs {
		public string Url { get; set; }
		public string ExpiryDate { get; set; }
	}
}
