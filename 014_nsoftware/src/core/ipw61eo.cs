/*
 * Implements a client for a binary short-message protocol over the connection managed by the base
 * class. Setters collect credentials, addressing and delivery options, and the send methods write
 * them into PDU bodies. h5 frames each request with a 16-byte header (length, command, status,
 * sequence), sends it, and pumps hc() until cz(), the receive callback, has assembled a reply
 * whose sequence number matches. ej binds after connecting. SendMessageBytes and dz bind first and
 * disconnect afterwards when not already bound, and replies with a non-zero status are stored as
 * errors carrying a text from GetStatusDescription.
 */
namespace nsoftware.core {
	using System;
	using System.Reflection;
	using System.Runtime.CompilerServices;
	using nsoftware.core.j2cs;

	internal class ipw61eo : ipw61a9 {

		// Constants:
		private static int[] bindCommandIds;

		/// <summary>
		/// Indexed by messageType (initially 0) in GetEsmClass.
		/// </summary>
		private static int[] messageTypes = {0,4,32};

		// Variables:
		private ipw61s systemId = ipw61bp.d;

		private ipw61s password = ipw61bp.d;

		private int bindMode = 0;

		private bool bound = false;

		private int serviceType = 0;

		/// <summary>
		/// Index 0 is the empty value, so the default serviceType of 0 writes an empty service
		/// type. c2 accepts indexes 0 to 7.
		/// </summary>
		private static ipw61s[] serviceTypes = new ipw61s[]{ipw61bp.d,ipw61s.e("CMT"),ipw61s.e("CPT"),ipw61s.e("VMN"),ipw61s.e("VMA"),ipw61s.e("WAP"),ipw61s.e("USSD"),ipw61s.e("CBS")};

		private ipw61s systemType = ipw61bp.d;

		private int sourceTon = 0;

		private int destinationTon = 0;

		private int sourceNpi = 1;

		private int destinationNpi = 1;

		private int recipientCount = 0;

		/// <summary>
		/// Parallel to recipientTypes. Only the first recipientCount slots are written into a PDU.
		/// </summary>
		private ipw61s[] recipients = new ipw61s[255];

		/// <summary>
		/// Per-slot type: 0 is written with destination TON/NPI and the address, 1 with the address
		/// only.
		/// </summary>
		private int[] recipientTypes = new int[255];

		private int messagingMode = 0;

		private int messageType = 0;

		private int extraFlags = 0;

		private int gsmFeatures = 0;

		private int mcReceipt = 0;

		private int smeAcknowledgement = 0;

		private bool intermediateNotification = false;

		private ipw61s validityPeriod = ipw61bp.d;

		private ipw61s scheduleDeliveryTime = ipw61bp.d;

		private ipw61s senderAddress = ipw61bp.d;

		private int priority = 1;

		private int protocolId = 0;

		private int dataCoding = 0;

		private ipw61s messageId = ipw61bp.d;

		/// <summary>
		/// Replaced by a fresh writer at the start of every PDU build.
		/// </summary>
		private ipw61d6 pduWriter = null;

		/// <summary>
		/// Four zero bytes copied into the status field of every outgoing header.
		/// </summary>
		private static byte[] zeroStatus = new byte[4];

		/// <summary>
		/// Last complete PDU assembled by cz, header included. h5 returns it as the reply.
		/// </summary>
		private byte[] packet = ipw61bp.b;
		/// <summary>
		/// Collects the first 16 bytes of an incoming PDU until its length is known.
		/// </summary>
		private byte[] header = new byte[16];
		/// <summary>
		/// Bytes of the current incoming PDU received so far, header included.
		/// </summary>
		private int received = 0;
		private int commandId = 0;
		private int commandStatus = 0;
		private int sequenceNumber = 0;
		/// <summary>
		/// 0 while reading the header, 1 while reading the body, 2 once the PDU is complete.
		/// </summary>
		private int readState = 0;
		/// <summary>
		/// Sequence number of the most recent request sent by h5. Replies are matched against it.
		/// </summary>
		private int lastSequence = 0;
		/// <summary>
		/// True while h5 waits. cz also checks it, so the two loops hand off the matched reply.
		/// </summary>
		private bool waitingForResponse = false;

		/// <summary>
		/// Set only when the owner is an ipw61eq. Otherwise all notifications are dropped.
		/// </summary>
		private ipw61eq listener = null;

		static ipw61eo() {
			int[] ids = new int[3];
			// Fills the three bind command ids from a static data field. ej picks one by bindMode.
			RuntimeHelpers.InitializeArray(ids, typeof(global::ipw61a).GetField("ao", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance).FieldHandle);
			bindCommandIds = ids;
		}

		public ipw61eo(object owner, object settings) : base(owner, settings) {
			try {
				// ipw61bn failures during default setup are ignored, so construction still
				// succeeds.
				InitDefaults();
			}
			catch (ipw61bn) {
			}
			if (owner is ipw61eq) {
				listener = (ipw61eq)owner;
			}
		}

		// Public Methods:

		public void r(ipw61s value) {
			// The system id cannot change while f5() reports a bound connection. The password and
			// bind mode setters follow the same rule.
			if(f5()) {
				throw new ipw61ez(621);
			}
			systemId = value;
		}

		public ipw61s e3() {
			ipw61s result = systemId;
			return result;
		}

		public void v(ipw61s value) {
			if(f5()) {
				throw new ipw61ez(622);
			}
			password = value;
		}

		public ipw61s ez() {
			ipw61s result = password;
			return result;
		}

		public void t(ipw61s value) {
			bq(value);
		}

		public ipw61s eq() {
			ipw61s result = f6();
			return result;
		}

		public void c8(int value) {
			dv(value);
		}

		public int er() {
			int result = f7();
			return result;
		}

		public void cx(int value) {
			if(f5()) {
				throw new ipw61ez(623);
			}
			// The range 0..2 matches the three entries of bindCommandIds.
			if(value < 0 || value > 2) {
				throw new ipw61ez(625);
			}
			bindMode = value;
		}

		public int ek() {
			int result = bindMode;
			return result;
		}

		public bool f5() {
			// True only when connected and bound. The e1 and e2 loops use base.f5() for the plain
			// connection state.
			bool result = (base.f5() && bound);
			return result;
		}

		public void c7(int value) {
			// Capped at 3 because GetRegisteredDelivery masks the value into two bits.
			if(value < 0 || value > 3) {
				ipw61s message = ipw61s.e("MC receipt must be between 0 and " + 3);
				throw new ipw61ez(624, message);
			}
			mcReceipt = value;
		}

		public int ei() {
			int result = mcReceipt;
			return result;
		}

		public void cy(int value) {
			if(value < 0 || value > 3) {
				ipw61s message = ipw61s.e("SME acknowledgement receipt must be between 0 and " + 3);
				throw new ipw61ez(624, message);
			}
			smeAcknowledgement = value;
		}

		public int ef() {
			int result = smeAcknowledgement;
			return result;
		}

		public void ce(bool value) {
			intermediateNotification = value;
		}

		public bool em() {
			bool result = intermediateNotification;
			return result;
		}

		public void x(ipw61s value) {
			validityPeriod = value;
		}

		public ipw61s et() {
			ipw61s result = validityPeriod;
			return result;
		}

		public void w(ipw61s value) {
			scheduleDeliveryTime = value;
		}

		public ipw61s ew() {
			ipw61s result = scheduleDeliveryTime;
			return result;
		}

		public void c1(int value) {
			if(value < 0 || value > 3) {
				ipw61s message = ipw61s.e("Message Priority must be between 0 and " + 3);
				throw new ipw61ez(624, message);
			}
			priority = value;
		}

		public int ey() {
			int result = priority;
			return result;
		}

		public ipw61s ed() {
			ipw61s result = messageId;
			return result;
		}

		public void c2(int value) {
			// serviceTypes has 8 entries, so 0..7 are accepted and the message reads "between 0
			// and 7".
			if(value < 0 || value >= serviceTypes.Length) {
				ipw61s message = ipw61s.e("service type must be between 0 and " + (serviceTypes.Length - 1));
				throw new ipw61ez(624, message);
			}
			serviceType = value;
		}

		public int eg() {
			int result = serviceType;
			return result;
		}

		public void p(ipw61s value) {
			// Rejects a system type whose s() length exceeds 12.
			if(value.s() > 12) {
				ipw61s message = ipw61s.e("system type cannot be longer than 12 bytes");
				throw new ipw61ez(624, message);
			}
			systemType = value;
		}

		public ipw61s es() {
			ipw61s result = systemType;
			return result;
		}

		public void cw(int value) {
			// Only the count changes. Slots inside the new range keep whatever address and type
			// they held before.
			if(value < 0 || value > 255) {
				ipw61s message = ipw61s.e("recipient count must be between 0 and " + 255);
				throw new ipw61ez(624, message);
			}
			recipientCount = value;
		}

		public int eo() {
			int result = recipientCount;
			return result;
		}

		private void CheckRecipientIndex(int index) {
			// An index equal to recipientCount is accepted, so h8 can fill the slot just past the
			// last one before incrementing the count.
			if(index < 0 || index > recipientCount) {
				throw new ipw61ez(626);
			}
		}

		public void h9(int index, ipw61s address) {
			CheckRecipientIndex(index);
			recipients[index] = address;
		}

		public ipw61s c5(int index) {
			CheckRecipientIndex(index);
			ipw61s result = recipients[index];
			return result;
		}

		public void hk(int index, int type) {
			CheckRecipientIndex(index);
			if(type != 0 && type != 1) {
				ipw61s message = ipw61s.e("recipient type can only be 0 or 1");
				throw new ipw61ez(624, message);
			}
			recipientTypes[index] = type;
		}

		public int cv(int index) {
			CheckRecipientIndex(index);
			int result = recipientTypes[index];
			return result;
		}

		public void o(ipw61s address) {
			// An empty address clears the list. Otherwise it becomes one direct recipient of type
			// 0, which makes SendMessageBytes use the single-recipient command 4.
			if(address.s() == 0) {
				recipientCount = 0;
			}
			else {
				recipientCount = 1;
				recipients[0] = address;
				recipientTypes[0] = 0;
			}
		}

		public ipw61s eh() {
			// Returns empty unless there is exactly one recipient.
			ipw61s result = (recipientCount == 1 ? recipients[0] : ipw61bp.d);
			return result;
		}

		public ipw61s ee() {
			ipw61s result;
			// A sender of "localhost" (as matched by i()) is replaced with the base class value
			// from gq().
			if (senderAddress.i("localhost")) {
				result = gq();
			}
			else {
				result = senderAddress;
			}
			return result;
		}

		public void q(ipw61s value) {
			// Null is stored as the empty value.
			senderAddress = (value != null ? value : ipw61bp.d);
		}

		public int ec() {
			int result = sourceTon;
			return result;
		}

		public void cz(int value) {
			sourceTon = value;
		}

		public int en() {
			int result = sourceNpi;
			return result;
		}

		public void c6(int value) {
			sourceNpi = value;
		}

		public int ex() {
			int result = destinationTon;
			return result;
		}

		public void c4(int value) {
			destinationTon = value;
		}

		public int e0() {
			int result = destinationNpi;
			return result;
		}

		public void c3(int value) {
			destinationNpi = value;
		}

		public int ev() {
			int result = dataCoding;
			return result;
		}

		public void c0(int value) {
			dataCoding = value;
		}

		public int eu() {
			int result = protocolId;
			return result;
		}

		public void c9(int value) {
			protocolId = value;
		}

		protected internal override ipw61s c9(ipw61en setting) {
			// For each known name, a read (setting.b() true) returns the current value as text. A
			// write calls the matching setter and returns empty. Unknown names fall through to the
			// base class.
			if(setting.a(ipw61s.e("SourceTON"))) {
				if(setting.b()) {
					// Concatenating the empty value with an int yields its decimal text, e.g. a
					// sourceTon of 1 gives "1".
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), ec()));
				}
				cz(setting.c());
			}
			else if(setting.a(ipw61s.e("SourceNPI"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), en()));
				}
				c6(setting.c());
			}
			else if(setting.a(ipw61s.e("DestinationTON"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), ex()));
				}
				c4(setting.c());
			}
			else if(setting.a(ipw61s.e("DestinationNPI"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), e0()));
				}
				c3(setting.c());
			}
			else if(setting.a(ipw61s.e("SenderAddress"))) {
				if(setting.b()) {
					return ee();
				}
				q(setting.g());
			}
			else if(setting.a(ipw61s.e("ProtocolId"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), eu()));
				}
				c9(setting.c());
			}
			else if(setting.a(ipw61s.e("DataCoding"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), ev()));
				}
				c0(setting.c());
			}
			else if(setting.a(ipw61s.e("HexString"))) {
				if(setting.b()) {
					return ipw61bp.d;
				}
				// Writing HexString sends its value, converted by ipw61b2.al(8, …), as a message
				// body and returns the message id. Reading it returns empty.
				return SendMessageBytes(ipw61b2.al(8, setting.d().u()));
			}
			else if(setting.a(ipw61s.e("MCReceipt"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), ei()));
				}
				c7(setting.c());
			}
			else if(setting.a(ipw61s.e("SMEAcknowledgement"))) {
				if(setting.b()) {
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), ef()));
				}
				cy(setting.c());
			}
			else if(setting.a(ipw61s.e("IntermediateNotification"))) {
				if(setting.b()) {
					// A bool concatenates as "True" or "False".
					return ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), em()));
				}
				ce(setting.e());
			}
			else {
				return base.c9(setting);
			}
			return ipw61bp.d;
		}

		public void h8(int type, ipw61s address) {
			// Checked first because only slots 0 to 254 exist.
			if (recipientCount >= 255)
			{
				ipw61s message = ipw61s.e("already at max recipient count");
				throw new ipw61ez(624, message);
			}
			// The address is stored before the type is validated, so an invalid type throws with
			// the address already written. The count is only incremented after both calls succeed.
			h9(recipientCount, address);
			hk(recipientCount, type);
			recipientCount++;
		}

		public void hn(ipw61s user, ipw61s secret) {
			// r and v throw when already bound, so hn fails before sending a second bind.
			r(user);
			v(secret);
			ej();
		}

		public void e1() {
			// Paired with ipw61g.c in finally so the pair stays balanced when connecting throws.
			ipw61g.d(base.s);
			try
			{
				// Clears any stored error before connecting.
				ResetState();
				// Connects to the host and port from eq/er (port 2775 by default) and pumps hc()
				// until the base reports a connection.
				i1(eq(), er());
				while (!base.f5())
				{
					hc();
				}
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public void ej() {
			ipw61g.d(base.s);
			try
			{
				if (!base.f5())
				{
					// Binding connects first if needed.
					e1();
				}
				pduWriter = new ipw61d6();
				// Body order: system id, password, system type, the bind command id chosen by
				// bindMode as one byte, source TON, source NPI, then a zero byte.
				pduWriter.a(systemId);
				pduWriter.a(password);
				pduWriter.a(systemType);
				pduWriter.b(bindCommandIds[bindMode], 1);
				pduWriter.b(sourceTon, 1);
				pduWriter.b(sourceNpi, 1);
				pduWriter.b(0, 1);
				h5(2, pduWriter.l());
				// Set only after h5 returns without throwing. f5() therefore turns true only after
				// a successful reply.
				bound = true;
				// dc notifies only while bound, which is why bound is set first.
				dc(0, ipw61s.e("OK."));
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public void ep() {
			pduWriter = new ipw61d6();
			// bound is cleared after the reply. h5 does not treat a server disconnect during
			// command 6 as an error.
			h5(6, ipw61d6.yk);
			bound = false;
		}

		public void e2() {
			ipw61g.d(base.s);
			try
			{
				try
				{
					// Sends the unbind only when bound. The finally block closes the connection
					// even if the unbind fails.
					if (bound)
					{
						ep();
					}
				}
				finally
				{
					base.e2();
					// Pumps hc() until the base reports the connection closed.
					while (base.f5())
					{
						hc();
					}
				}
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public void el() {
			ipw61g.d(base.s);
			try
			{
				// Sends a header-only PDU with command 21 and waits for its reply.
				h5(21, ipw61bp.b);
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public byte[] h5(int command, byte[] body) {
			// Example: a 20-byte body gives a 36-byte PDU whose first four bytes hold 36.
			byte[] pdu = new byte[body.Length + 16];
			// Incremented before being written, so the reply loop matches this exact request.
			lastSequence += 1;
			ipw61d6.f(pdu.Length, pdu, 0, 4);
			ipw61d6.f(command, pdu, 4, 4);
			ipw61v.b(zeroStatus, 0, pdu, 8, 4);
			ipw61d6.f(lastSequence, pdu, 12, 4);
			ipw61v.b(body, 0, pdu, 16, body.Length);
			// Set before sending so that cz, when the reply arrives, sees a waiter.
			waitingForResponse = true;
			ResetState();
			d5(pdu);
			// Direction 0 marks an outgoing PDU for the listener. cz reports incoming PDUs with 1.
			h6(0, pdu);
			try
			{
				ipw61g.d(base.s);
				try
				{
					// Ends on a matching sequence number or on disconnect.
					while (waitingForResponse && base.f5())
					{
						hc();
						waitingForResponse = (sequenceNumber != lastSequence);
						ipw61g.b(base.s);
					}
					// Losing the connection while waiting is an error except after command 6,
					// where the server is expected to close.
					if (!base.f5() && command != 6)
					{
						throw new ipw61ez(620, ipw61s.e("Server disconnected."));
					}
				}
				finally
				{
					ipw61g.c(base.s);
				}
			}
			finally
			{
				// Cleared even on failure so that cz does not keep spinning on a stale wait.
				waitingForResponse = false;
			}
			// Returns the last assembled PDU, which is the matched reply once the loop has ended
			// on a sequence match.
			return packet;
		}

		public ipw61s s(ipw61s text) {
			// The text is sent as its u() bytes.
			ipw61s result = SendMessageBytes(text.u());
			return result;
		}

		private ipw61s SendMessageBytes(byte[] body) {
			ipw61s message;
			// Bodies over 255 bytes are rejected before any network activity.
			if (body.Length > 255)
			{
				message = ipw61s.e("message body cannot be longer than " + 255);
				throw new ipw61ez(627, message);
			}
			// When not bound, this call binds here and e2 disconnects in finally. A one-off send
			// therefore leaves the connection closed.
			bool connectHere = !f5();
			try
			{
				if (connectHere)
				{
					ej();
				}
				pduWriter = new ipw61d6();
				pduWriter.a(serviceTypes[serviceType]);
				pduWriter.b(sourceTon, 1);
				pduWriter.b(sourceNpi, 1);
				pduWriter.a(ee());
				int command;
				int index;
				// One recipient of type 0 uses command 4 with destination TON, NPI and address.
				// Any other case, including zero recipients, uses command 33 with a count byte and
				// one entry per recipient. Example: types 0 then 1 give 2, then 1,TON,NPI,address,
				// then 2,address.
				if (recipientCount == 1 && recipientTypes[0] == 0)
				{
					command = 4;
					pduWriter.b(destinationTon, 1);
					pduWriter.b(destinationNpi, 1);
					pduWriter.a(recipients[0]);
				}
				else
				{
					command = 33;
					pduWriter.b(recipientCount, 1);
					for (index = 0; index < recipientCount; index++)
					{
						if (recipientTypes[index] == 0)
						{
							pduWriter.b(1, 1);
							pduWriter.b(destinationTon, 1);
							pduWriter.b(destinationNpi, 1);
							pduWriter.a(recipients[index]);
						}
						else
						{
							pduWriter.b(2, 1);
							pduWriter.a(recipients[index]);
						}
					}
				}
				// The remaining fields follow in a fixed order. The two zero bytes are fixed
				// values.
				pduWriter.b(GetEsmClass(), 1);
				pduWriter.b(eu(), 1);
				pduWriter.b(priority, 1);
				pduWriter.a(scheduleDeliveryTime);
				pduWriter.a(validityPeriod);
				pduWriter.b(GetRegisteredDelivery(), 1);
				pduWriter.b(0, 1);
				pduWriter.b(dataCoding, 1);
				pduWriter.b(0, 1);
				pduWriter.i(body);
				byte[] response = h5(command, pduWriter.l());
				ipw61d6 reader = new ipw61d6(response);
				// The reply body starts with the message id.
				messageId = reader.j();
				if (command == 33)
				{
					// For command 33 the reply lists failed recipients as TON, NPI, address and a
					// 4-byte status. Each is reported through de, and the send still returns the
					// id.
					int failedCount = reader.h(1);
					int ton;
					int npi;
					ipw61s address;
					int status;
					for (int failed = 0; failed < failedCount; failed++)
					{
						ton = reader.h(1);
						npi = reader.h(1);
						address = reader.j();
						status = reader.h(4);
						ipw61ez error = new ipw61ez(620, ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("Failed to send message to \""), address), ipw61s.e("\": ")), GetStatusDescription(status)), ipw61s.e(".")));
						de(error);
					}
				}
				return messageId;
			}
			finally
			{
				if (connectHere)
				{
					e2();
				}
			}
		}

		public ipw61s dz(byte[] data) {
			ipw61s message;
			// Limit is 65535 bytes.
			if (data.Length > 65535)
			{
				message = ipw61s.e("data body cannot be longer than " + 65535);
				throw new ipw61ez(627, message);
			}
			bool connectHere = !f5();
			// Unlike SendMessageBytes, this method brackets its own work with ipw61g.d/c.
			ipw61g.d(base.s);
			try
			{
				try
				{
					if (connectHere)
					{
						ej();
					}
					pduWriter = new ipw61d6();
					pduWriter.a(serviceTypes[serviceType]);
					pduWriter.b(sourceTon, 1);
					pduWriter.b(sourceNpi, 1);
					pduWriter.a(ee());
					pduWriter.b(destinationTon, 1);
					pduWriter.b(destinationNpi, 1);
					// Always uses recipients[0] with the destination TON/NPI, whatever
					// recipientCount or the recipient types hold.
					pduWriter.a(recipients[0]);
					pduWriter.b(GetEsmClass(), 1);
					pduWriter.b(GetRegisteredDelivery(), 1);
					pduWriter.b(2, 1);
					// After a fixed byte 2, the data goes through pduWriter.e with the value 1060
					// instead of as an inline body.
					pduWriter.e(1060, data);
					byte[] response = h5(259, pduWriter.l());
					ipw61d6 reader = new ipw61d6(response);
					messageId = reader.j();
					return messageId;
				}
				finally
				{
					if (connectHere)
					{
						e2();
					}
				}
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public ipw61s u(ipw61s id) {
			ipw61g.d(base.s);
			try
			{
				// Body: message id, source TON, source NPI and sender. The reply is read as id,
				// final date, a state byte and an error byte.
				pduWriter = new ipw61d6();
				pduWriter.a(id);
				pduWriter.b(sourceTon, 1);
				pduWriter.b(sourceNpi, 1);
				pduWriter.a(ee());
				byte[] response = h5(3, pduWriter.l());
				ipw61d6 reader = new ipw61d6(response);
				id = reader.j();
				ipw61s finalDate = reader.j();
				int state = reader.h(1);
				int error = reader.h(1);
				// A non-empty final date is returned as is. Otherwise the result is "state:error",
				// e.g. state 2 and error 0 give "2:0".
				if (finalDate.s() > 0)
				{
					return finalDate;
				}
				return ipw61s.e(state + ":" + error);
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public void y(ipw61s id) {
			ipw61g.d(base.s);
			try
			{
				pduWriter = new ipw61d6();
				// Body: service type, message id, source fields and the recipients[0] destination.
				// The reply contents are ignored.
				pduWriter.a(serviceTypes[serviceType]);
				pduWriter.a(id);
				pduWriter.b(sourceTon, 1);
				pduWriter.b(sourceNpi, 1);
				pduWriter.a(ee());
				pduWriter.b(destinationTon, 1);
				pduWriter.b(destinationNpi, 1);
				pduWriter.a(recipients[0]);
				h5(8, pduWriter.l());
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public void ho(ipw61s id, ipw61s text) {
			// The limit applies to text.s(), while the body written is text.u().
			if (text.s() > 255)
			{
				ipw61s message = ipw61s.e("message body cannot be longer than " + 255);
				throw new ipw61ez(627, message);
			}
			ipw61g.d(base.s);
			try
			{
				pduWriter = new ipw61d6();
				pduWriter.a(id);
				pduWriter.b(sourceTon, 1);
				pduWriter.b(sourceNpi, 1);
				pduWriter.a(ee());
				// Two empty fields are written between the sender and the delivery flags.
				pduWriter.a(ipw61bp.d);
				pduWriter.a(ipw61bp.d);
				pduWriter.b(GetRegisteredDelivery(), 1);
				pduWriter.b(0, 1);
				pduWriter.i(text.u());
				h5(7, pduWriter.l());
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		private void InitDefaults() {
			// Defaults: empty d7 bytes, a2(10), empty host and port 2775.
			d7(ipw61bp.b);
			a2(10);
			t(ipw61bp.d);
			c8(2775);
		}

		private void ResetState() {
			// Clears the stored error through n(null) and calls az() before every connect and
			// request.
			n(null);
			az();
		}

		public override void cz(byte[] data, bool last) {
			int offset = 0;
			int remaining = data.Length;
			// A chunk may end mid-header or mid-body, or hold several PDUs, so the loop runs until
			// every byte is consumed.
			while (remaining > 0)
			{
				int count = 0;
				if (readState == 0 && remaining > 0)
				{
					// Example: a 10-byte chunk fills 10 header bytes and the method returns. A
					// following 30-byte chunk completes the header with 6 bytes, reads a length
					// of, say, 36, copies 20 body bytes and completes the PDU. The last 4 bytes
					// start the next header.
					count = Math.Min(header.Length - received, remaining);
					ipw61v.b(data, offset, header, received, count);
					received += count;
					offset += count;
					remaining -= count;
					if (received == header.Length)
					{
						int length = ipw61d6.c(header, 0, 4);
						// A length below 16 is rejected and the state is reset, so the next bytes
						// start a fresh header.
						if (length < header.Length)
						{
							readState = 0;
							received = 0;
							throw new ipw61ez(620, ipw61s.e("Invalid PDU length."));
						}
						// The header is copied into the new packet so that the returned PDU holds
						// all its bytes.
						packet = new byte[length];
						ipw61v.b(header, 0, packet, 0, received);
						readState = 1;
					}
				}
				if (readState == 1 && remaining > 0)
				{
					count = Math.Min(packet.Length - received, remaining);
					ipw61v.b(data, offset, packet, received, count);
					received += count;
					offset += count;
					remaining -= count;
				}
				// Also completes a header-only PDU of length 16 as soon as its header is in.
				if (received == packet.Length)
				{
					readState = 2;
				}
				if (readState == 2)
				{
					commandId = ipw61d6.c(packet, 4, 4);
					commandStatus = ipw61d6.c(packet, 8, 4);
					sequenceNumber = ipw61d6.c(packet, 12, 4);
					h6(1, packet);
					// A non-zero status is stored through n with its description. sequenceNumber
					// is already updated, so h5's loop still sees the match.
					if (commandStatus != 0)
					{
						ipw61s description = GetStatusDescription(commandStatus);
						n(new ipw61ez(620, description));
					}
					else
					{
						// Spins until h5's loop sees the match and clears waitingForResponse. A
						// failure stops the spin and is stored through n, wrapped in ipw61bn when
						// needed.
						while (sequenceNumber == lastSequence && waitingForResponse)
						{
							try
							{
								ipw61g.a(base.s, 20);
								ipw61g.b(base.s);
							}
							catch (Exception ex)
							{
								waitingForResponse = false;
								n(ex is ipw61bn ? (ipw61bn)ex : new ipw61bn(ex));
							}
						}
					}
					// Resets for the next PDU. packet keeps its contents for h5 to return.
					readState = 0;
					received = 0;
				}
			}
		}

		public override void db(ipw61s host, int port, ipw61s address, ipw61s text) {
			if (listener != null)
			{
				// Forwards connection details to the listener when one exists.
				listener.ba(host, port, address);
			}
		}

		public override void dc(int code, ipw61s description) {
			// Status is reported only while bound.
			if (listener != null && bound)
			{
				listener.ba(code, description);
			}
		}

		public override void dd(int code, ipw61s description) {
			if (listener != null && ((ipw61b6)this).f != null)
			{
				listener.bb(code, description);
			}
			// bound is cleared whether or not a listener is notified.
			bound = false;
		}

		public void h6(int direction, byte[] pdu) {
			if (listener != null)
			{
				// Direction 0 is outgoing (h5) and 1 is incoming (cz).
				listener.ba(direction, pdu);
			}
		}

		private int GetEsmClass() {
			// Shifts bind tighter than &, so extraFlags and gsmFeatures are shifted by 4 and 6
			// before combining. With the default zero fields the result is 0.
			int result = messagingMode & messageTypes[messageType] & extraFlags << 4 & gsmFeatures << 6;
			return result;
		}

		private byte GetRegisteredDelivery() {
			// Bits 0–1 hold mcReceipt, bits 2–3 smeAcknowledgement and bit 4
			// intermediateNotification. Example: 1, 2 and true give 1 | 8 | 16 = 25.
			byte flags = ((byte)(mcReceipt & 3));
			flags |= ((byte)((smeAcknowledgement & 3) << 2));
			flags |= ((byte)((intermediateNotification ? 1 : 0) << 4));
			byte result = flags;
			return result;
		}

		private ipw61s GetStatusDescription(int status) {
			ipw61s description;
			// Codes not listed map to the default text.
			switch (status)
			{
				case 0: description = ipw61s.e("no error"); break;
				case 1: description = ipw61s.e("message length is invalid"); break;
				case 2: description = ipw61s.e("command length is invalid"); break;
				case 3: description = ipw61s.e("command id is invalid"); break;
				case 4: description = ipw61s.e("invalid bind status"); break;
				case 5: description = ipw61s.e("already bound"); break;
				case 6: description = ipw61s.e("invalid priority value"); break;
				case 7: description = ipw61s.e("invalid registered delivery value"); break;
				case 8: description = ipw61s.e("MC error (system unavailable)"); break;
				case 10: description = ipw61s.e("invalid source address"); break;
				case 11: description = ipw61s.e("invalid desination address"); break;
				case 12: description = ipw61s.e("invalid message id"); break;
				case 13: description = ipw61s.e("bind operation failed"); break;
				case 14: description = ipw61s.e("invalid password"); break;
				case 15: description = ipw61s.e("invalid user id"); break;
				case 17: description = ipw61s.e("cancel operation failed"); break;
				case 18: description = ipw61s.e("replace operation failed"); break;
				case 19: description = ipw61s.e("message queue full"); break;
				case 21: description = ipw61s.e("invalid service type"); break;
				case 51: description = ipw61s.e("invalid number of recipients"); break;
				case 52: description = ipw61s.e("invalid distribution list name"); break;
				case 64: description = ipw61s.e("invalid recipient type"); break;
				case 66: description = ipw61s.e("submit with replace option invalid"); break;
				case 67: description = ipw61s.e("invalid esm class"); break;
				case 68: description = ipw61s.e("cannot submit to distribution list"); break;
				case 69: description = ipw61s.e("submit operation failed"); break;
				case 72: description = ipw61s.e("invalid source TON (Type Of Number)"); break;
				case 73: description = ipw61s.e("invalid source NPI (Numbering Plan Indicator)"); break;
				case 80: description = ipw61s.e("invalid destination TON (Type Of Number)"); break;
				case 81: description = ipw61s.e("invalid destination NPI (Numbering Plan Indicator)"); break;
				case 83: description = ipw61s.e("invalid system type"); break;
				case 84: description = ipw61s.e("invalid replace if present value"); break;
				case 85: description = ipw61s.e("invalid number of messages"); break;
				case 88: description = ipw61s.e("message throttled (exceeded message limit)"); break;
				case 97: description = ipw61s.e("invalid scheduled delivery value"); break;
				case 98: description = ipw61s.e("invalid expiration date"); break;
				case 99: description = ipw61s.e("invalid message id"); break;
				case 100: description = ipw61s.e("receiver temporary application error (retry message)"); break;
				case 101: description = ipw61s.e("receiver permanent application error (do not retry message)"); break;
				case 102: description = ipw61s.e("receiver reject errpr (message rejected)"); break;
				case 103: description = ipw61s.e("query operation failed"); break;
				case 192: description = ipw61s.e("error in TLV options"); break;
				case 193: description = ipw61s.e("TLV not allowed for this PDU"); break;
				case 194: description = ipw61s.e("invalid TLV length"); break;
				case 195: description = ipw61s.e("missing an expected TLV"); break;
				case 196: description = ipw61s.e("invalid TLV value"); break;
				case 254: description = ipw61s.e("delivery failure"); break;
				case 255: description = ipw61s.e("unknown error"); break;
				case 256: description = ipw61s.e("unauthorized use of service type"); break;
				case 257: description = ipw61s.e("operation prohibited due to use"); break;
				case 258: description = ipw61s.e("service type unavailable"); break;
				case 259: description = ipw61s.e("service type denied due to use"); break;
				case 260: description = ipw61s.e("invalid data coding scheme"); break;
				case 261: description = ipw61s.e("invalid source address sub unit"); break;
				case 262: description = ipw61s.e("invalid desination address sub unit"); break;
				case 263: description = ipw61s.e("invalid broadcast frequency interval"); break;
				case 264: description = ipw61s.e("invalid broadcast alias name"); break;
				case 265: description = ipw61s.e("invalid broadcast area format"); break;
				case 266: description = ipw61s.e("invalid number of broadcast areas"); break;
				case 267: description = ipw61s.e("invalid broadcast content type"); break;
				case 268: description = ipw61s.e("invalid broadcast message class"); break;
				case 269: description = ipw61s.e("broadcast operation failed"); break;
				case 270: description = ipw61s.e("query broadcast operation failed"); break;
				case 271: description = ipw61s.e("cancel broadcast operation failed"); break;
				default: description = ipw61s.e("no error description available"); break;
			}
			return description;
		}

	}

}
