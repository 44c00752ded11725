/*
 * Forwards every event callback that the base handler receives to the owner given at construction,
 * with one call per override and the arguments passed through unchanged. No callback does any work
 * of its own, so what each event does depends entirely on the owner's methods.
 */
using nsoftware.core.j2cs;
namespace nsoftware.core {
	internal class ipw61cs : ipw61d4 {
		/// <summary>
		/// Receives every forwarded callback; it is set once in the constructor and never
		/// reassigned.
		/// </summary>
		private ipw61a2 target;
		internal ipw61cs(ipw61dl parent, object context, ipw61a2 owner) : base (null, context) {
			// A null owner would make each callback throw on first use.
			target = owner;
		}

		public override void StoreData(ipw61s data) {
			target.w(data);
		}

		public override void NewLine(ipw61s line, ipw61s terminator) {
			target.ho(line, terminator);
		}

		public override void StoreDataFile(ipw61s fileName) {
			target.ad(fileName);
		}

		public override void Connected(ipw61s status) {
			target.aa(status);
		}

		/// <summary>
		/// Hands over both the text and the byte form of the incoming data in one call.
		/// </summary>
		public override void DataIn(ipw61s text, j2cs.ipw61r bytes) {
			target.ke(text, bytes);
		}

		public override void LogData(ipw61s source, ipw61s message, ipw61s detail, bool outgoing) {
			target.kd(source, message, detail, outgoing);
		}

		public override void LogLine(ipw61s source, ipw61s message, ipw61s detail, bool outgoing) {
			target.kc(source, message, detail, outgoing);
		}

		public override void Redirect(ipw61s location) {
			target.z(location);
		}

		public override void ConnectionStatus(ipw61s status) {
			target.ac(status);
		}

		public override void NewFile(ipw61s fileName, ipw61s description) {
			target.hn(fileName, description);
		}

		public override void Disconnected(ipw61s status) {
			target.u(status);
		}
	}
}
