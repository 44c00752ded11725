/*
 * Runs an XMPP client session over the connection members of its base class. It opens the XML
 * stream, authenticates through legacy jabber:iq:auth or SASL, binds a resource, fetches the
 * roster and publishes presence. It also supports in-band registration. Outgoing stanzas are built
 * as XML text and written by send. Incoming bytes enter at cz and are fed to streamParser; at
 * takes each incoming element's XML, loads it into the shared stanza reader, dispatches on the
 * root name, and clears awaitingResponse so that sendAndWait's hc() loop can return. Results go
 * out through the owner's ipw61e9 event methods.
 */
using System;
using nsoftware.core.j2cs;
#pragma warning disable 1591

namespace nsoftware.core {
	internal class ipw61eh : ipw61a9, ipw61c7 {
		/// <summary>
		/// Built with a null handler. send passes every outgoing XML string through it and resets
		/// it afterwards, so an exception from it stops the write before anything reaches d5.
		/// </summary>
		private ipw61cp outputChecker;
		/// <summary>
		/// Built with this object as its handler. cz feeds decoded incoming data to it, and v reads
		/// the stream header's id and version attributes from it.
		/// </summary>
		private ipw61cp streamParser;
		/// <summary>
		/// Shared reader for the latest incoming element, reloaded by every at call. All parse and
		/// handle methods read from it, and the paths they pass to stanza.x depend on the position
		/// that earlier calls left behind.
		/// </summary>
		private ipw61d4 stanza;
		/// <summary>
		/// Built with this object as its handler and used only by ao when parseHtml is set. The cb,
		/// cg, ch, cf and ci to cl callbacks below write into htmlBuffer and plainTextBuffer.
		/// </summary>
		private ipw61d4 htmlParser;
		private static ipw61s nsStreams;
		private static ipw61s nsTls;
		private static ipw61s nsSasl;
		private static ipw61s nsBind;
		private static ipw61s nsSession;
		private static ipw61s nsEtherxStreams;
		private static ipw61s nsAuth;
		private static ipw61s nsRegister;
		private static ipw61s nsRoster;
		private static ipw61s nsData;
		/// <summary>
		/// fg sets streamOpen. e0, e2 and dd clear it. streamStarted is set by v and cleared by ak,
		/// e2, dd and resetSession.
		/// </summary>
		private bool streamOpen = false;
		private bool streamStarted = false;
		private int streamVersion = 0;
		/// <summary>
		/// These three flags are set only by parseFeatures. et reads them to decide whether to run
		/// SASL, bind and session.
		/// </summary>
		private bool bindOffered = false;
		private bool sessionOffered = false;
		private bool mechanismOffered = false;
		/// <summary>
		/// Holds the user, domain and resource parts. jt rebuilds it as a whole, and ff, er and fj
		/// read from it.
		/// </summary>
		private ipw61by jid = new ipw61by(ipw61bp.d, ipw61bp.d, ipw61bp.d);
		/// <summary>
		/// These three domain overrides are stored as ipw61bp.d when given null. eq, ez and ep fall
		/// back through them in a fixed order.
		/// </summary>
		private ipw61s userDomain = ipw61bp.d;
		private ipw61s serverDomain = ipw61bp.d;
		private ipw61s authDomain = ipw61bp.d;
		private ipw61s password = ipw61bp.d;
		/// <summary>
		/// Set from the stream header in v and mixed with the password in computeDigest. The digest
		/// therefore depends on the current stream.
		/// </summary>
		private ipw61s streamId = ipw61bp.d;
		/// <summary>
		/// Index into authMechanismNames and saslMechanisms: 0 Plaintext, 1 SASL/PLAIN, 2
		/// SASL/DIGEST-MD5.
		/// </summary>
		private int authMechanism = 0;
		private static ipw61s[] presenceShows;
		private static ipw61s[] presenceStatuses;
		/// <summary>
		/// Index into presenceShows and presenceStatuses. sendPresence leaves out the show element
		/// when the value is 255.
		/// </summary>
		private int presence = 0;
		private bool presenceSent = false;
		/// <summary>
		/// The static constructor runs before this initializer, so status starts as
		/// presenceStatuses[0], "Offline.".
		/// </summary>
		private ipw61s status = presenceStatuses[0];
		private static ipw61s[] authMechanismNames;
		private static ipw61s[] saslMechanisms;
		internal static ipw61s[] ace;
		/// <summary>
		/// Parallel arrays. The public accessors use 1-based indexes and read slot index-1.
		/// </summary>
		private ipw61s[] registrationNames = new ipw61s[0];
		private ipw61s[] registrationValues = new ipw61s[0];
		/// <summary>
		/// Replaced as a whole by a roster result. A roster set patches it in place through
		/// updateBuddy.
		/// </summary>
		private ipw61ba[] buddies = new ipw61ba[0];
		/// <summary>
		/// Extra XML appended after the body of an outgoing message. handleMessage also fills it
		/// temporarily with the unrecognized children of an incoming message.
		/// </summary>
		private j2cs.ipw61r messageOtherData = new j2cs.ipw61r();
		private ipw61s messageThread = ipw61bp.d;
		private ipw61s messageSubject = ipw61bp.d;
		private ipw61s messageText = ipw61bp.d;
		private ipw61s messageHtml = ipw61bp.d;
		private bool parseHtml = false;
		/// <summary>
		/// Both buffers stay null until ao first runs with parseHtml set. appendString and
		/// appendChar ignore a null buffer.
		/// </summary>
		private j2cs.ipw61r plainTextBuffer;
		private j2cs.ipw61r htmlBuffer;
		private static ipw61s[] messageTypes;
		private bool inPreformatted = false;
		private int messageType = 0;
		/// <summary>
		/// idCounter is reset in resetSession. lastId always holds the id most recently produced by
		/// nextId.
		/// </summary>
		private int idCounter = 0;
		private ipw61s lastId = ipw61bp.d;
		/// <summary>
		/// Raw XML of the latest incoming element. send resets it to ipw61bp.d, so after a wait it
		/// reflects only what arrived after the request was sent.
		/// </summary>
		private ipw61s lastStanza = ipw61bp.d;
		private bool featuresReceived = false;
		/// <summary>
		/// expectResponse sets these three fields. at clears awaitingResponse when the expected
		/// element, or a matching reply, arrives.
		/// </summary>
		private bool awaitingResponse = false;
		private ipw61s expectedElement = ipw61bp.d;
		private ipw61s expectedNamespace = ipw61bp.d;
		private bool ignoreSubscriptionRequests = false;
		private bool secureConnection = false;
		/// <summary>
		/// Stays null when the owner is not an ipw61e9. Every event method below then does nothing.
		/// </summary>
		private ipw61e9 eventSink = null;
		
		public ipw61eh(object owner, object context) : base(owner, context) {
			if (owner is ipw61e9) {
				eventSink = (ipw61e9) owner;
			}
			
			secureConnection = owner is ipw61bs;
			base.q.aa(ipw61s.e("utf-8"));
			base.q.ad(ipw61s.e("utf-8"));
			// The parsers must exist before resetSession runs, because it calls a6, ch and ci on
			// them.
			outputChecker = new ipw61cp(null, context);
			streamParser = new ipw61cp(this, context);
			stanza = new ipw61d4(null, context);
			htmlParser = new ipw61d4(this, context);
			
			// Applies the default resource, flags and server through the public setters. Any
			// ipw61bn thrown here is ignored.
			try {
				resetSession();
				ai(ipw61s.e("IP*Works! XMPP Agent"));
				cm(true);
				a2(20);
				au(ipw61s.e("jabber.com"));
			} catch(ipw61bn) {}
		}
		
		public int eo() {
			int count = registrationNames.Length;
			return count;
		}
		
		/// <summary>
		/// Returns without change only when size is below the current count; otherwise it grows
		/// both arrays by exactly one slot and copies the old entries. Callers pass eo()+1, so each
		/// call adds one slot. For example, a count of 2 with c4(3) gives 3 slots. The new slot is
		/// null until ib and ic fill it.
		/// </summary>
		public void c4(int size) {
			if (size < registrationNames.Length) {
				return;
			}
			
			ipw61s[] oldNames = registrationNames;
			registrationNames = new ipw61s[oldNames.Length+1];
			ipw61s[] oldValues = registrationValues;
			registrationValues = new ipw61s[oldValues.Length+1];
			
			for (int index = 0; index < oldNames.Length; ++index) {
				registrationNames[index] = oldNames[index];
				registrationValues[index] = oldValues[index];
			}
			
		}
		
		/// <summary>
		/// Indexes are 1-based. Any index greater than the current count throws ipw61ez(607).
		/// </summary>
		private void checkRegistrationIndex(int index) {
			if (index > registrationNames.Length) {
				throw new ipw61ez(607);
			}
			
		}
		
		/// <summary>
		/// A slot that is still null, as c4 leaves new slots, is reported as ipw61bp.d.
		/// </summary>
		public ipw61s cx(int index) {
			checkRegistrationIndex(index);
			ipw61s name = (registrationNames[index-1] == null) ? ipw61bp.d : registrationNames[--index];
			return name;
		}
		
		public void ib(int index, ipw61s name) {
			checkRegistrationIndex(index);
			registrationNames[--index] = name;
		}
		
		public ipw61s c5(int index) {
			checkRegistrationIndex(index);
			ipw61s value = (registrationValues[index-1] == null) ? ipw61bp.d : registrationValues[--index];
			return value;
		}
		
		public void ic(int index, ipw61s value) {
			checkRegistrationIndex(index);
			registrationValues[--index] = value;
		}
		
		/// <summary>
		/// Builds the authentication id. It starts from the user part and appends "@" plus ep()
		/// when ep() has s() &gt; 0 and domain.g does not hold against e4(). saslPlain uses the
		/// result.
		/// </summary>
		public ipw61s ey() {
			ipw61s authId = ff();
			ipw61s domain = ep();
			
			if (domain.s() > 0 && !domain.g(ipw61s.c(e4()))) {
				authId = ipw61s.l(authId, ipw61s.l(ipw61s.e("@"), domain));
			}
			
			ipw61s result = authId;
			return result;
		}
		
		public ipw61s ff() {
			ipw61s user = jid.user;
			return user;
		}
		
		/// <summary>
		/// Refused with ipw61ez(604) while f5() holds. eq() and er() are evaluated before jt clears
		/// jid, so the current domain and resource carry over.
		/// </summary>
		public void ah(ipw61s user) {
			if (f5()) {
				throw new ipw61ez(604);
			}
			
			jt(user, eq(), er());
		}
		
		/// <summary>
		/// Chooses userDomain, then jid.domain, then ez(), taking the first with s() &gt; 0. af
		/// uses this to qualify every outgoing user address.
		/// </summary>
		public ipw61s eq() {
			ipw61s domain;
			
			if (userDomain.s() > 0) {
				domain = userDomain;
			} else if (jid.domain.s() > 0) {
				domain = jid.domain;
			} else {
				domain = ez();
			}
			
			return domain;
		}
		
		public void ar(ipw61s value) {
			userDomain = value != null ? value : ipw61bp.d;
		}
		
		/// <summary>
		/// Chooses serverDomain, then jid.domain, then e4(), taking the first with s() &gt; 0. The
		/// result is used as the stream's to attribute and the to attribute of registration iqs.
		/// </summary>
		public ipw61s ez() {
			ipw61s domain;
			
			if (serverDomain.s() > 0) {
				domain = serverDomain;
			} else if (jid.domain.s() > 0) {
				domain = jid.domain;
			} else {
				domain = e4();
			}
			
			return domain;
		}
		
		public void am(ipw61s value) {
			serverDomain = value != null ? value : ipw61bp.d;
		}
		
		/// <summary>
		/// Chooses authDomain when it has s() &gt; 0, and otherwise follows the whole eq() chain.
		/// </summary>
		public ipw61s ep() {
			ipw61s domain;
			
			if (authDomain.s() > 0) {
				domain = authDomain;
			} else {
				domain = eq();
			}
			
			return domain;
		}
		
		public void ad(ipw61s value) {
			authDomain = value != null ? value : ipw61bp.d;
		}
		
		public ipw61s fa() {
			ipw61s result = password;
			return result;
		}
		
		public void @as(ipw61s value) {
			password = value;
		}
		
		public ipw61s er() {
			ipw61s resource = jid.resource;
			return resource;
		}
		
		public void ai(ipw61s resource) {
			if (f5()) {
				throw new ipw61ez(605);
			}
			
			jt(ff(), eq(), resource);
		}
		
		/// <summary>
		/// Pairs the given user with eq() through the two-argument ipw61by constructor and returns
		/// its jid.
		/// </summary>
		public ipw61s af(ipw61s user) {
			ipw61s fullJid = new ipw61by(user, eq()).jid;
			return fullJid;
		}
		
		public ipw61s fj() {
			ipw61s fullJid = jid.jid;
			return fullJid;
		}
		
		/// <summary>
		/// jid is cleared first so that no part from the previous value survives the parse.
		/// </summary>
		public void jt(ipw61s user, ipw61s domain, ipw61s resource) {
			jid.clear();
			jid.parse(user, domain, resource);
		}
		
		public int fh() {
			int result = presence;
			return result;
		}
		
		/// <summary>
		/// Also resets the status text to the default for that presence. A value outside 0 to 4
		/// fails on the presenceStatuses array.
		/// </summary>
		public void c0(int value) {
			h9(value, presenceStatuses[value]);
		}
		
		/// <summary>
		/// When going online, it sends a bare presence and then h9 sends the full show/status
		/// presence. When going offline, it sends the unavailable presence only if a presence was
		/// sent before. presenceSent records the last call.
		/// </summary>
		public void ce(bool online) {
			if (online) {
				send(ipw61s.e("<presence/>"));
				h9(presence, status);
			} else if (presenceSent) {
				send(ipw61s.e("<presence type='unavailable'/>"));
			}
			
			presenceSent = online;
		}
		
		public ipw61s fi() {
			ipw61s result = status;
			return result;
		}
		
		public void ac(ipw61s value) {
			h9(presence, value);
		}
		
		public int eu() {
			int result = authMechanism;
			return result;
		}
		
		/// <summary>
		/// Values of 3 or more throw ipw61ez(202) and leave authMechanism unchanged.
		/// </summary>
		public void cz(int value) {
			if (value >= 3) {
				throw new ipw61ez(202, ipw61s.e("AuthMechanism must be a value between 0 and 2."));
			}
			
			authMechanism = value;
		}
		
		public ipw61s e4() {
			ipw61s server = f6();
			return server;
		}
		
		public void au(ipw61s value) {
			bq(value);
		}
		
		public int es() {
			int port = f7();
			return port;
		}
		
		public void c6(int value) {
			dv(value);
		}
		
		public ipw61s e1() {
			ipw61s result = messageOtherData.g();
			return result;
		}
		
		/// <summary>
		/// Setters that touch outgoing message fields bracket the change with ipw61g.d and ipw61g.c
		/// on base.s. The ipw61g.c call sits in finally, so it also runs when the body throws.
		/// </summary>
		public void ap(ipw61s value) {
			ipw61g.d(base.s);
			
			try {
				messageOtherData.d(0);
				messageOtherData.i(ipw61s.c((value == null) ? ipw61bp.d : value));
			} finally {
				ipw61g.c(base.s);
			}
		}
		
		public ipw61s ew() {
			ipw61s result = messageThread;
			return result;
		}
		
		public void aq(ipw61s value) {
			ipw61g.d(base.s);
			
			try {
				messageThread = value;
			} finally {
				ipw61g.c(base.s);
			}
		}
		
		public ipw61s en() {
			ipw61s result = messageSubject;
			return result;
		}
		
		public void z(ipw61s value) {
			ipw61g.d(base.s);
			
			try {
				messageSubject = value;
			} finally {
				ipw61g.c(base.s);
			}
		}
		
		public int fd() {
			int result = messageType;
			return result;
		}
		
		public void cy(int value) {
			ipw61g.d(base.s);
			
			try {
				messageType = value;
			} finally {
				ipw61g.c(base.s);
			}
		}
		
		public ipw61s fb() {
			ipw61s result = messageText;
			return result;
		}
		
		public void y(ipw61s value) {
			messageText = value;
		}
		
		public ipw61s e5() {
			ipw61s result = messageHtml;
			return result;
		}
		
		/// <summary>
		/// With parseHtml set, it parses value through htmlParser into fresh buffers and overwrites
		/// both messageHtml and messageText with the results. Otherwise only messageHtml changes.
		/// </summary>
		public void ao(ipw61s value) {
			if (parseHtml) {
				htmlBuffer = new j2cs.ipw61r();
				plainTextBuffer = new j2cs.ipw61r();
				htmlParser.u(value);
				messageHtml = htmlBuffer.g();
				messageText = plainTextBuffer.g();
			} else {
				messageHtml = value;
			}
			
		}
		
		public ipw61s ex() {
			ipw61s result = lastStanza;
			return result;
		}
		
		public int e8() {
			int count = buddies.Length;
			return count;
		}
		
		/// <summary>
		/// Buddy indexes are 1-based. Any index greater than the buddy count throws ipw61ez(607).
		/// </summary>
		private void checkBuddyIndex(int index) {
			if (index > buddies.Length) {
				throw new ipw61ez(607);
			}
			
		}
		
		public ipw61s c2(int index) {
			checkBuddyIndex(index);
			ipw61s buddyJid = buddies[--index].id;
			return buddyJid;
		}
		
		public ipw61s c3(int index) {
			checkBuddyIndex(index);
			ipw61s groups = buddies[--index].group;
			return groups;
		}
		
		/// <summary>
		/// Resends the buddy with its existing id and name. ju merges in the groups the buddy
		/// already has before the roster set is sent.
		/// </summary>
		public void h8(int index, ipw61s groups) {
			checkBuddyIndex(index);
			ju(buddies[index - 1].id, buddies[index - 1].name, groups);
		}
		
		public ipw61s c7(int index) {
			checkBuddyIndex(index);
			ipw61s name = buddies[--index].name;
			return name;
		}
		
		public int cw(int index) {
			checkBuddyIndex(index);
			int subscription = buddies[--index].subscription;
			return subscription;
		}
		
		/// <summary>
		/// Handles named configuration settings. In each branch, a read (setting.b() holds) returns
		/// the current value, while a write stores setting.g() or setting.e() and falls through to
		/// return ipw61bp.d. Names not listed here go to base.c9.
		/// </summary>
		protected internal override ipw61s c9(ipw61en setting) {
			if (setting.a(ipw61s.e("MessageXML"))) {
				if (setting.b()) {
					return ex();
				}
			} else if (setting.a(ipw61s.e("Domain")) || setting.a(ipw61s.e("UserDomain"))) {
				if (setting.b()) {
					return eq();
				}
				
				ar(setting.g());
			} else if (setting.a(ipw61s.e("ServerDomain"))) {
				if (setting.b()) {
					return ez();
				}
				
				am(setting.g());
			} else if (setting.a(ipw61s.e("AuthDomain"))) {
				if (setting.b()) {
					return ep();
				}
				
				ad(setting.g());
			} else if (setting.a(ipw61s.e("BuddyRealName"))) {
				// Read-only setting. The index from setting.h() goes to c7, which returns the
				// buddy's name field.
				if (!setting.b()) {
					throw new ipw61bn(202);
				}
				
				return c7(setting.h());
			} else if (setting.a(ipw61s.e("IgnoreSubscriptionRequests"))) {
				if (setting.b()) {
					return ipw61s.e(ipw61s.c(ipw61bp.d) + ignoreSubscriptionRequests);
				}
				
				ignoreSubscriptionRequests = setting.e();
			} else if (setting.a(ipw61s.e("AuthMechanism"))) {
				if (setting.b()) {
					return authMechanismNames[eu()];
				}
				
				// A write is matched against the three authMechanismNames. For example,
				// "SASL/PLAIN", at index 1, calls cz(1). A value that matches none of them throws
				// ipw61bn(202).
				ipw61s value = setting.g();
				
				for (int mechanism = 0; mechanism < 3; ++mechanism) {
					if (value.i(ipw61s.c(authMechanismNames[mechanism]))) {
						cz(mechanism);
						return ipw61bp.d;
					}
				}
				
				throw new ipw61bn(202, ipw61s.e("Invalid AuthMechanism value."));
			} else if (setting.a(ipw61s.e("ParseHTML"))) {
				if (setting.b()) {
					return ipw61s.e(ipw61s.c(ipw61bp.d) + parseHtml);
				}
				
				parseHtml = setting.e();
			} else {
				return base.c9(setting);
			}
			
			return ipw61bp.d;
		}
		
		/// <summary>
		/// jid.domain is blanked before ah, so eq() then resolves to userDomain or the ez() chain
		/// rather than a previous domain. e2 runs in the outer finally only when hd() is non-null
		/// after et.
		/// </summary>
		public void hp(ipw61s user, ipw61s pass) {
			jid.domain = ipw61s.e("");
			ah(user);
			@as(pass);
			az();
			
			try {
				ipw61g.d(base.s);
				
				try {
					et();
				} finally {
					ipw61g.c(base.s);
				}
			} finally {
				if (hd() != null) {
					e2();
				}
			}
			
		}
		
		/// <summary>
		/// Resets the parsers and every per-stream flag. It must run before each new stream header,
		/// including the one after SASL success, so that fg waits for a fresh header and feature
		/// list.
		/// </summary>
		private void resetSession() {
			streamParser.a6();
			streamParser.ch(false);
			streamParser.ci(true);
			outputChecker.a6();
			outputChecker.ch(false);
			outputChecker.ci(true);
			stanza.a6();
			stanza.ch(true);
			streamId = ipw61bp.d;
			streamVersion = 0;
			bindOffered = false;
			sessionOffered = false;
			mechanismOffered = false;
			featuresReceived = false;
			idCounter = 0;
			lastId = ipw61bp.d;
			lastStanza = ipw61bp.d;
			awaitingResponse = false;
			streamOpen = false;
			streamStarted = false;
		}
		
		/// <summary>
		/// Login sequence. It connects with i1 to e4() and es(), then fg opens the stream and waits
		/// for features. Next come authentication, then bind and session if offered, then the
		/// roster request, and finally available presence. f8() runs in finally on success or
		/// failure.
		/// </summary>
		public void et() {
			try {
				resetSession();
				e6();
				ia(2, ipw61s.e("Connecting to server."));
				i1(e4(), es());
				ia(2, ipw61s.e("Opening XML streams."));
				fg();
				
				// Plaintext always uses the jabber:iq:auth exchange in fe. SASL runs only when
				// parseFeatures found the configured mechanism; if it did not, no authentication
				// step runs.
				if (authMechanism == 0) {
					fe();
				} else if (mechanismOffered) {
					saslAuthenticate();
				}
				
				if (bindOffered) {
					ia(2, ipw61s.e("Binding resource."));
					e7();
				}
				
				if (sessionOffered) {
					ia(2, ipw61s.e("Initiating IM session."));
					ev();
				}
				
				e3();
				ia(2, ipw61s.e("Setting status to 'available'."));
				ce(true);
				ia(2, ipw61s.e("Login complete."));
			} finally {
				f8();
			}
		}
		
		/// <summary>
		/// The shutdown steps run only while streamOpen and f5() both hold. They send unavailable
		/// presence and the closing stream tag, call base.e2, and then pump hc() until f5() no
		/// longer holds. The stream flags are cleared in every case.
		/// </summary>
		public void e2() {
			if (streamOpen && f5()) {
				ipw61g.d(base.s);
				
				try {
					az();
					ce(false);
					e0();
					base.e2();
					
					while (f5()) {
						hc();
					}
				} finally {
					ipw61g.c(base.s);
				}
			}
			
			streamOpen = streamStarted = false;
		}
		
		public void fg() {
			ipw61s header = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<?xml version='1.0'?><stream:stream to='"), ez()), ipw61s.e("'")), ipw61s.e(" xmlns='jabber:client'")), ipw61s.e(" xmlns:stream='")), nsEtherxStreams), ipw61s.e("'")), ipw61s.e(" version='1.0'>"));
			send(header);
			streamOpen = true;
			ipw61g.d(base.s);
			
			try {
				// The first loop waits for v to set streamStarted. The second waits for
				// featuresReceived, which parseFeatures sets, or which v sets directly for a
				// stream that is not version 1.0.
				while (!streamStarted) {
					hc();
				}
				
				while (!featuresReceived) {
					hc();
				}
			} finally {
				ipw61g.c(base.s);
			}
		}
		
		/// <summary>
		/// Calls ci(false) on both parsers before sending the closing tag. The closing tag is sent
		/// only while f5() and streamOpen hold.
		/// </summary>
		public void e0() {
			outputChecker.ci(false);
			streamParser.ci(false);
			
			if (f5() && streamOpen) {
				send(ipw61s.e("</stream:stream>"));
			}
			
			streamOpen = false;
		}
		
		/// <summary>
		/// Queries registration fields. It is refused while f5() holds. The arrays are emptied
		/// before the query, so the reply, which handleIq routes to parseRegistrationFields,
		/// repopulates them. e2 runs in finally.
		/// </summary>
		public void ag(ipw61s server) {
			if (f5()) {
				ipw61s message = ipw61s.e("Cannot query a server while already connected: please disconnect and try again.");
				throw new ipw61bn(600, message);
			}
			
			try {
				i1(server, es());
				fg();
				registrationNames = new ipw61s[0];
				registrationValues = new ipw61s[0];
				// The iq's to attribute comes from ez(), not from the server argument, which is
				// used only for i1.
				ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq type='get' to='"), ez()), ipw61s.e("' id='")), nextId()), ipw61s.e("'>")), ipw61s.e("<query xmlns='")), nsRegister), ipw61s.e("'/>")), ipw61s.e("</iq>"));
				sendRequest(request);
			} finally {
				e2();
			}
			
		}
		
		/// <summary>
		/// Reads the registration query children in order. It skips instructions and any x element
		/// in the jabber:x:data namespace, and appends every other child's stanza.e4() and
		/// stanza.en() as a new name/value pair. Any ipw61bn raised while reading becomes
		/// ipw61ez(606).
		/// </summary>
		private void parseRegistrationFields() {
			try {
				stanza.x(ipw61s.e("/iq/query"));
				int count = stanza.ej();
				
				for (int field = 1; field <= count; ++field) {
					stanza.x(ipw61s.e("/iq/query/[" + field + "]"));
					
					// For example, children username, instructions and password yield two pairs,
					// username and password.
					if (isElement(ipw61s.e("instructions")) || isQualifiedElement(ipw61s.e("x"), nsData)) {
						continue;
					}
					
					c4(eo() + 1);
					ib(eo(), stanza.e4());
					ic(eo(), stanza.en());
				}
			} catch (ipw61bn) {
				throw new ipw61ez(606);
			}
			
		}
		
		/// <summary>
		/// Overwrites the value of the first pair whose name matches through name.i. Otherwise it
		/// appends a new pair at the end.
		/// </summary>
		public void hq(ipw61s name, ipw61s value) {
			for (int index = 1; index <= eo(); ++index) {
				if (name.i(ipw61s.c(cx(index)))) {
					ic(index, value);
					return;
				}
			}
			
			c4(eo() + 1);
			ib(eo(), name);
			ic(eo(), value);
		}
		
		/// <summary>
		/// Submits the registration pairs on a fresh session. It is refused while f5() holds, and
		/// e2 and f8 always run afterwards.
		/// </summary>
		public void w(ipw61s server) {
			if (f5()) {
				ipw61s message = ipw61s.e("Cannot register while connected: please disconnect and try again.");
				throw new ipw61bn(600, message);
			}
			
			try {
				resetSession();
				e6();
				i1(server, es());
				fg();
				j2cs.ipw61r fields = new j2cs.ipw61r();
				
				for (int index = 1; index <= eo(); ++index) {
					ipw61s name = cx(index);
					ipw61s value = c5(index);
					
					// Pairs whose value has s() of zero are left out. Values go through xmlEncode;
					// names are inserted as given.
					if (value.s() > 0) {
						fields.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), name), ipw61s.e(">")), xmlEncode(value)), ipw61s.e("</")), name), ipw61s.e(">"))));
					}
				}
				
				ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq type='set' to='"), ez()), ipw61s.e("' id='")), nextId()), ipw61s.e("'>")), ipw61s.e("<query xmlns='jabber:iq:register'>")), fields.g()), ipw61s.e("</query>")), ipw61s.e("</iq>"));
				sendRequest(request);
			} finally {
				e2();
				f8();
			}
		}
		
		/// <summary>
		/// Sends a registration remove request. It logs in through et first when f5() does not
		/// hold, and disconnects afterwards if still connected.
		/// </summary>
		public void fc() {
			if (!f5()) {
				et();
			}
			
			ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq type='set' to='"), ez()), ipw61s.e("' id='")), nextId()), ipw61s.e("'>")), ipw61s.e("<query xmlns='jabber:iq:register'>")), ipw61s.e("<remove/>")), ipw61s.e("</query>")), ipw61s.e("</iq>"));
			sendRequest(request);
			
			if (f5()) {
				e2();
			}
			
		}
		
		/// <summary>
		/// Two-step jabber:iq:auth exchange. It first asks for the required fields with the
		/// username, then answers with an iq set built from the fields the reply listed, in the
		/// server's order.
		/// </summary>
		public void fe() {
			ipw61s query = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq type='get' id='"), nextId()), ipw61s.e("'>")), ipw61s.e("<query xmlns='")), nsAuth), ipw61s.e("'>")), ipw61s.e("<username>")), xmlEncode(ff())), ipw61s.e("</username>")), ipw61s.e("</query>")), ipw61s.e("</iq>"));
			sendRequest(query);
			stanza.x(ipw61s.e("/iq/query/"));
			int count = stanza.ej();
			j2cs.ipw61r request = new j2cs.ipw61r();
			request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<iq type='set' id='"), nextId()), ipw61s.e("'>"))));
			request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<query xmlns='"), nsAuth), ipw61s.e("'>"))));
			// Checked once before the loop. When a digest field is offered, the password is never
			// sent in clear.
			bool digestSupported = stanza.q(ipw61s.e("digest"));
			
			for (int field = 1; field <= count; ++field) {
				stanza.x(ipw61s.e("[" + field + "]"));
				
				if (isElement(ipw61s.e("resource")) && er().s() > 0) {
					request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<resource>"), xmlEncode(er())), ipw61s.e("</resource>"))));
				} else if (isElement(ipw61s.e("username"))) {
					request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<username>"), xmlEncode(ff())), ipw61s.e("</username>"))));
				} else if (isElement(ipw61s.e("digest"))) {
					request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<digest>"), computeDigest()), ipw61s.e("</digest>"))));
				} else if (isElement(ipw61s.e("password")) && authMechanism == 0) {
					// With digestSupported false, the xml-encoded password is added. With it true,
					// the password field is skipped, because the digest branch covers it.
					if (!digestSupported) {
						request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<password>"), xmlEncode(fa())), ipw61s.e("</password>"))));
					}
				} else if (stanza.en().s() > 0) {
					ipw61s name = stanza.e4();
					request.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), name), ipw61s.e(">")), stanza.en()), ipw61s.e("</")), name), ipw61s.e(">"))));
				}
				
				stanza.x(ipw61s.e(".."));
			}
			
			request.i("</query>");
			request.i("</iq>");
			sendRequest(request.g());
		}
		
		/// <summary>
		/// Resource binding. The resource element is included only when er() has s() &gt; 0;
		/// otherwise an empty bind element is sent. handleIq stores the jid the server assigns.
		/// </summary>
		public void e7() {
			ipw61s open = ipw61s.l(ipw61s.l(ipw61s.e("<iq type='set' id='"), nextId()), ipw61s.e("'>"));
			ipw61s bind = ipw61bp.d;
			ipw61s resource = er();
			
			if (resource.s() > 0) {
				bind = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(""), nsBind), ipw61s.e("'>")), ipw61s.e("<resource>")), xmlEncode(resource)), ipw61s.e("</resource>")), ipw61s.e("</bind>"));
			} else {
				bind = ipw61s.l(ipw61s.l(ipw61s.e(""), nsBind), ipw61s.e("'/>"));
			}
			
			ipw61s close = ipw61s.e("</iq>");
			sendRequest(ipw61s.l(ipw61s.l(open, bind), close));
		}
		
		public void ev() {
			ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq type='set' id ='"), nextId()), ipw61s.e("'>")), ipw61s.e("<session xmlns='")), nsSession), ipw61s.e("'/>")), ipw61s.e("</iq>"));
			sendRequest(request);
		}
		
		/// <summary>
		/// The reply reaches parseRoster with type result, which replaces the whole buddy list.
		/// </summary>
		public void e3() {
			ia(2, ipw61s.e("Retrieving roster (buddy list)."));
			
			ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq id='"), nextId()), ipw61s.e("' type='get'>")), ipw61s.e("<query xmlns='")), nsRoster), ipw61s.e("'/>")), ipw61s.e("</iq>"));
			sendRequest(request);
		}
		
		/// <summary>
		/// Builds the outgoing message from the stored thread, subject, text, HTML and extra data,
		/// then clears those fields so each message starts empty. If f5() did not hold on entry, it
		/// logs in with hp using the stored user and password, sends, reads one more item with
		/// hc(), and disconnects.
		/// </summary>
		public void ae(ipw61s recipient) {
			ipw61g.d(base.s);

			try {
				// Captured before any login attempt, because hp changes what f5() reports.
				bool temporaryConnection = !f5();
				ipw61s to = ipw61s.l(ipw61s.l(ipw61s.e(" to='"), xmlEncode(af(recipient))), ipw61s.e("'"));
				ipw61s from = ipw61s.l(ipw61s.l(ipw61s.e(" from='"), xmlEncode(fj())), ipw61s.e("'"));
				ipw61s type = ipw61s.l(ipw61s.l(ipw61s.e(" type='"), messageTypes[messageType]), ipw61s.e("'"));
				ipw61s thread = ipw61s.e("");
				ipw61s subject = ipw61s.e("");
				ipw61s body = ipw61s.e("");
				
				if (messageThread.s() > 0) {
					thread = ipw61s.l(ipw61s.l(ipw61s.e("<thread>"), xmlEncode(messageThread)), ipw61s.e("</thread>"));
				}
				
				if (messageSubject.s() > 0) {
					subject = ipw61s.l(ipw61s.l(ipw61s.e("<subject>"), xmlEncode(messageSubject)), ipw61s.e("</subject>"));
				}
				
				if (messageText.s() > 0) {
					body = ipw61s.l(ipw61s.l(ipw61s.e("<body>"), xmlEncode(messageText)), ipw61s.e("</body>"));
				}
				
				if (messageHtml.s() > 0) {
					// When only HTML is set, an empty body element precedes it. For example, text
					// "hi" and HTML h give "<body>hi</body>h".
					if (body.s() == 0) {
						body = ipw61s.e("<body/>");
					}
					
					body = ipw61s.l(body, messageHtml);
				}
				
				ipw61s message = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<message"), to), from), type), ipw61s.e(">")), thread), subject), body), messageOtherData.g()), ipw61s.e("</message>"));
				// Cleared after the message string is built but before sending, so a failed send
				// still empties the fields.
				messageText = (messageHtml = (messageSubject = (messageThread = ipw61s.e(""))));
				messageOtherData.d(0);
				
				if (temporaryConnection) {
					hp(ff(), fa());
				}
				
				send(message);
				
				if (temporaryConnection) {
					hc();
					e2();
				}
			} finally {
				ipw61g.c(base.s);
			}
		}
		
		public void an(ipw61s xml) {
			send(xml);
		}
		
		/// <summary>
		/// Accepts a subscription by sending subscribed, then a directed presence to the same
		/// address.
		/// </summary>
		public void ab(ipw61s user) {
			user = xmlEncode(af(user));
			send(ipw61s.l(ipw61s.l(ipw61s.e("<presence to='"), user), ipw61s.e("' type='subscribed'/>")));
			send(ipw61s.l(ipw61s.l(ipw61s.e("<presence to='"), user), ipw61s.e("'/>")));
		}
		
		public void al(ipw61s user) {
			send(ipw61s.l(ipw61s.l(ipw61s.e("<presence to='"), xmlEncode(af(user))), ipw61s.e("' type='unsubscribed'/>")));
		}
		
		public void aa(ipw61s user) {
			send(ipw61s.l(ipw61s.l(ipw61s.e("<presence to='"), xmlEncode(af(user))), ipw61s.e("' type='subscribe'/>")));
		}
		
		public void x(ipw61s user) {
			send(ipw61s.l(ipw61s.l(ipw61s.e("<presence to='"), xmlEncode(af(user))), ipw61s.e("' type='unsubscribe'/>")));
		}
		
		/// <summary>
		/// Each piece that ipw61a yields from groups, using ',' as the separator, becomes one group
		/// element. For example, "Friends,Work" gives two group elements. The name attribute is
		/// added only when name has s() &gt; 0.
		/// </summary>
		private void sendRosterItem(ipw61s user, ipw61s name, ipw61s groups) {
			j2cs.ipw61r groupElements = new j2cs.ipw61r();
			
			if (groups.s() > 0) {
				j2cs.ipw61a tokens = new j2cs.ipw61a(groups, ipw61s.e(","));
				
				while (tokens.g()) {
					groupElements.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<group>"), xmlEncode(tokens.e())), ipw61s.e("</group>"))));
				}
			}
			
			ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq from='"), xmlEncode(fj())), ipw61s.e("' type='set' id='")), nextId()), ipw61s.e("'>")), ipw61s.e("<query xmlns='jabber:iq:roster'>")), ipw61s.e("<item jid='")), xmlEncode(af(user))), ipw61s.e("'")), (name.s() > 0) ? ipw61s.l(ipw61s.l(ipw61s.e(" name='"), xmlEncode(name)), ipw61s.e("'")) : ipw61bp.d), ipw61s.e(">")), groupElements.g()), ipw61s.e("</item>")), ipw61s.e("</query>")), ipw61s.e("</iq>"));
			sendRequest(request);
		}
		
		/// <summary>
		/// Adds groups to a buddy. Groups the buddy already has and that groups.j does not find are
		/// appended with commas, so the roster set keeps them.
		/// </summary>
		public void ju(ipw61s user, ipw61s name, ipw61s groups) {
			ipw61ba buddy = null;
			int index;
			
			for (index = 0; index < buddies.Length; ++index) {
				buddy = buddies[index];
				
				if (buddy.Equals(user)) {
					break;
				}
			}
			
			// index < buddies.Length separates a real match from the loop ending with buddy still
			// set to the last element.
			if (buddy != null && index < buddies.Length) {
				j2cs.ipw61a tokens = new j2cs.ipw61a(buddy.group, ipw61s.e(","));
				ipw61s group;
				
				while (tokens.g()) {
					group = tokens.e();
					
					if (groups.j(ipw61s.c(group)) < 0) {
						groups = ipw61s.l(groups, ipw61s.l(ipw61s.e(","), group));
					}
				}
			}
			
			sendRosterItem(user, name, groups);
		}
		
		/// <summary>
		/// Removes groups or the whole buddy. If user matches no buddy, nothing is sent.
		/// </summary>
		public void js(ipw61s user, ipw61s name, ipw61s groups) {
			ipw61ba buddy = null;
			int index;
			
			for (index = 0; index < buddies.Length; ++index) {
				buddy = buddies[index];
				
				if (buddy.Equals(user)) {
					break;
				}
			}
			
			// When the loop ends without a break, index equals the length and the call returns.
			if (buddy == null || index == buddies.Length) {
				return;
			}
			
			if (groups.s() > 0) {
				j2cs.ipw61r remaining = new j2cs.ipw61r();
				j2cs.ipw61a tokens = new j2cs.ipw61a(buddy.group, ipw61s.e(","));
				ipw61s group;
				
				while (tokens.g()) {
					group = tokens.e();
					
					if (groups.j(ipw61s.c(group)) == -1) {
						// A comma follows a kept group only when tokens.g() reports more pieces.
						// For example, removing "B" from "A,B,C" sends "A,C".
						remaining.i(ipw61s.c(ipw61s.l(group, ipw61s.e(tokens.g() ? "," : ""))));
					}
				}
				
				sendRosterItem(user, name, remaining.g());
			} else {
				ipw61s request = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq from ='"), xmlEncode(fj())), ipw61s.e("' type='set' id='")), nextId()), ipw61s.e("'>")), ipw61s.e("<query xmlns='jabber:iq:roster'>")), ipw61s.e("<item jid='")), xmlEncode(af(user))), ipw61s.e("' subscription='remove'/>")), ipw61s.e("</query>")), ipw61s.e("</iq>"));
				sendRequest(request);
			}
			
		}
		
		/// <summary>
		/// Always stores the values. The presence is sent only while f5() holds, and otherwise goes
		/// out at the next login through ce(true).
		/// </summary>
		public void h9(int value, ipw61s statusText) {
			presence = value;
			status = statusText;
			
			if (f5()) {
				sendPresence();
			}
			
		}
		
		public void u(ipw61s user) {
			send(ipw61s.l(ipw61s.l(ipw61s.e("<presence type='probe' to='"), xmlEncode(af(user))), ipw61s.e("'/>")));
		}
		
		/// <summary>
		/// A non-empty element or namespace makes at wait for that specific element. With both left
		/// as ipw61bp.d, isResponseReceived decides instead.
		/// </summary>
		private void expectResponse(ipw61s element, ipw61s ns) {
			expectedElement = element;
			expectedNamespace = ns;
			awaitingResponse = true;
		}
		
		/// <summary>
		/// An iq counts only when its id matches lastId. Any other root that is neither presence
		/// nor message also ends the wait, so unrelated presence or message traffic keeps
		/// sendAndWait looping.
		/// </summary>
		private bool isResponseReceived() {
			stanza.x(ipw61s.e("/"));
			bool received;
			
			if (isElement(ipw61s.e("iq"))) {
				received = lastId.i(ipw61s.c(stanza.t(ipw61s.e("id"))));
			} else {
				received = !isElement(ipw61s.e("presence")) && !isElement(ipw61s.e("message"));
			}
			
			return received;
		}
		
		/// <summary>
		/// An iq of type error is turned into an exception by throwStanzaError. Other roots pass.
		/// </summary>
		private void checkIqResult() {
			stanza.x(ipw61s.e("/"));
			
			if (isElement(ipw61s.e("iq"))) {
				ipw61s type = stanza.t(ipw61s.e("type"));
				
				if (type.i("error")) {
					throwStanzaError();
				}
			}
		}
		
		/// <summary>
		/// Each request gets a new id derived from the incremented counter through ipw61b2.p, ak(8,
		/// ...) and h. It is also saved in lastId so that isResponseReceived can match the reply.
		/// The counter restarts at each resetSession.
		/// </summary>
		private ipw61s nextId() {
			byte[] counter = ipw61b2.p(++idCounter);
			ipw61s id = lastId = ipw61b2.h(ipw61b2.ak(8, counter));
			return id;
		}
		
		private void sendAndWait(ipw61s xml, ipw61s element, ipw61s ns) {
			// The expectation is recorded before sending, so at can end the wait for any reply
			// that hc() delivers.
			expectResponse(element, ns);
			send(xml);
			
			while (awaitingResponse && f5()) {
				hc();
			}
			
			// A stream error yields ipw61ez(600). The message comes from the str:text child when
			// present, and otherwise from stanza.e4() of the first child.
			if (isElement(ipw61s.e("stream:error"))) {
				ipw61s message = ipw61s.e("");
				
				if (stanza.q(ipw61s.e("str:text"))) {
					stanza.x(ipw61s.e("str:text"));
					message = stanza.en();
				} else {
					stanza.x(ipw61s.e("[1]"));
					message = stanza.e4();
				}
				
				throw new ipw61ez(600, message);
			}
			
			// lastStanza has s() of zero when nothing arrived after the send, in which case the iq
			// check is skipped.
			if (lastStanza.s() > 0) {
				checkIqResult();
			}
			
			if (!f5()) {
				throw new ipw61ez(600, ipw61s.e("Server disconnected."));
			}
		}
		
		private void sendRequest(ipw61s xml) {
			sendAndWait(xml, ipw61bp.d, ipw61bp.d);
		}
		
		/// <summary>
		/// Every outgoing stanza passes through here. It calls n(null), then the outputChecker
		/// pass, then the log event, then clears lastStanza, then writes through d5.
		/// </summary>
		private void send(ipw61s xml) {
			n(null);
			
			try {
				outputChecker.u(xml);
			} finally {
				outputChecker.a6();
			}
			
			// The logged copy masks the first password element and the first SASL PLAIN auth
			// payload.
			ia(0, ipw61s.e(maskSecret(maskSecret(ipw61s.c(xml), "<password>", "</password>"), "mechanism='PLAIN'>", "</auth>")));
			lastStanza = ipw61bp.d;
			d5(base.q.z(xml));
		}
		
		/// <summary>
		/// Replaces the text between the first start marker and the next end marker with eight
		/// asterisks. For example, "&lt;password&gt;abc&lt;/password&gt;" becomes
		/// "&lt;password&gt;********&lt;/password&gt;". Null or a missing marker returns the text
		/// unchanged.
		/// </summary>
		private static string maskSecret(string text, string start, string end) {
			if (text == null) {
				return text;
			}
			
			int from = text.IndexOf(start);
			
			if (from < 0) {
				return text;
			}
			
			from += start.Length;
			int to = text.IndexOf(end, from);
			
			if (to < 0) {
				return text;
			}
			
			return text.Substring(0, from) + "********" + text.Substring(to);
		}
		
		/// <summary>
		/// Presence 2 with status "Away." produces
		/// "&lt;presence&gt;&lt;show&gt;away&lt;/show&gt;&lt;status&gt;Away.&lt;/status&gt;&lt;/presence&gt;".
		/// </summary>
		private void sendPresence() {
			send(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<presence>"), (presence != 255) ? ipw61s.l(ipw61s.l(ipw61s.e("<show>"), presenceShows[presence]), ipw61s.e("</show>")) : ipw61s.e("")), ipw61s.e("<status>")), xmlEncode(status)), ipw61s.e("</status>")), ipw61s.e("</presence>")));
		}
		
		/// <summary>
		/// Reads the code attribute and text of the error child; the code defaults to 600 and the
		/// text is taken from a text child when present. A reading failure becomes ipw61ez(606).
		/// Otherwise it throws ipw61ez(600) with "code: text", for example "404: Not found", or the
		/// code alone when the text has s() of zero.
		/// </summary>
		private void throwStanzaError() {
			int code = 600;
			ipw61s text = ipw61s.e("Unspecified error from server.");
			
			try {
				stanza.x(ipw61s.e("error"));
				ipw61s codeText = stanza.t(ipw61s.e("code"));
				
				if (codeText.s() > 0) {
					code = int.Parse(ipw61s.c(codeText));
				}
				
				if (stanza.q(ipw61s.e("text"))) {
					stanza.x(ipw61s.e("text"));
				}
				
				text = stanza.en();
			} catch (ipw61bn exc) {
				throw new ipw61ez(606, exc.da());
			}
			
			throw new ipw61ez(600, ipw61s.e(code + ipw61s.c((text.s() > 0) ? ipw61s.l(ipw61s.e(": "), text) : ipw61bp.d)));
		}
		
		private void parseFeatures() {
			// Features are read only on a version 1.0 stream. featuresReceived is set in every
			// case, which releases the wait in fg.
			if (streamVersion >= 1) {
				for (int feature = 1; feature <= stanza.ej(); ++feature) {
					stanza.x(ipw61s.e("[" + feature + "]"));
					
					if (isQualifiedElement(ipw61s.e("mechanisms"), nsSasl)) {
						// saslMechanisms[0] is ipw61bp.d, and the search runs only when wanted.s()
						// is positive.
						ipw61s wanted = saslMechanisms[authMechanism];
						
						if (wanted.s() > 0) {
							// The loop condition stops at the first offered mechanism whose
							// stanza.en() matches wanted.
							for (int item = 1; item <= stanza.ej() && !mechanismOffered; ++item) {
								stanza.x(ipw61s.e("[" + item + "]"));
								
								if (stanza.en().g(ipw61s.c(wanted))) {
									mechanismOffered = true;
								}
								
								stanza.x(ipw61s.e(".."));
							}
						}
					} else if (isQualifiedElement(ipw61s.e("bind"), nsBind)) {
						bindOffered = true;
					} else if (isQualifiedElement(ipw61s.e("session"), nsSession)) {
						sessionOffered = true;
					} else if (isQualifiedElement(ipw61s.e(""), nsTls) && stanza.q(ipw61s.e("required")) && !secureConnection) {
						throw new ipw61ez(600, ipw61s.e("TLS required."));
					}
					
					stanza.x(ipw61s.e(".."));
				}
			}
			
			featuresReceived = true;
		}
		
		private bool isElement(ipw61s name) {
			bool matches = isQualifiedElement(name, ipw61bp.d);
			return matches;
		}
		
		/// <summary>
		/// With a namespace given, the element must have stanza.ew() &gt; 0 and stanza.cy(1)
		/// matching ns. The stanza.e4() value is then compared with name.
		/// </summary>
		private bool isQualifiedElement(ipw61s name, ipw61s ns) {
			if (ns.s() > 0) {
				if (stanza.ew() <= 0 || !stanza.cy(1).g(ipw61s.c(ns))) {
					return false;
				}
			}
			
			bool matches = stanza.e4().g(ipw61s.c(name));
			return matches;
		}
		
		/// <summary>
		/// The payload is NUL, the auth id, NUL, then the password, passed through ipw61b2.at(1,
		/// ...). The wait ends only on an element named success in the SASL namespace, or when f5()
		/// stops holding.
		/// </summary>
		private void saslPlain() {
			ipw61s authId = ey();
			sendAndWait(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(""), nsSasl), ipw61s.e("' mechanism='")), saslMechanisms[authMechanism]), ipw61s.e("'>")), ipw61b2.at(1, ipw61s.l(ipw61s.e("\0" + ipw61s.c(authId) + "\0"), password))), ipw61s.e("</auth>")), ipw61s.e("success"), nsSasl);
		}
		
		/// <summary>
		/// Sends the auth element naming the mechanism and waits for any reply. If the reply is a
		/// SASL challenge, it sends a response element built from open, response and close.
		/// </summary>
		private void saslDigestMd5() {
			sendRequest(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(""), nsSasl), ipw61s.e("' mechanism='")), saslMechanisms[authMechanism]), ipw61s.e("'/>")));
			ipw61s open = ipw61s.l(ipw61s.l(ipw61s.e("<response xmlns='"), nsSasl), ipw61s.e("'>"));
			ipw61s close = ipw61s.e("</response>");
			ipw61s challenge;
			ipw61s response = ipw61bp.d;
			
			if (isQualifiedElement(ipw61s.e("challenge"), nsSasl)) {
				challenge = ipw61b2.au(1, stanza.en());
				sendRequest(ipw61s.l(ipw61s.l(open, response), close));
			}
			
		}
		
		/// <summary>
		/// After the mechanism exchange, stanza still holds the server's last reply. That reply
		/// decides whether the stream is reopened or the session is closed.
		/// </summary>
		private void saslAuthenticate() {
			ia(2, ipw61s.l(ipw61s.l(ipw61s.e("Authenticating using SASL/"), saslMechanisms[authMechanism]), ipw61s.e(".")));
			
			switch (authMechanism) {
				case 1: {
					saslPlain();
					break;
				}
				
				case 2: {
					saslDigestMd5();
					break;
				}
				
			}
			
			if (isQualifiedElement(ipw61s.e("success"), nsSasl)) {
				ia(2, ipw61s.e("SASL negotiation succeeded. Reopening XML streams."));
				// The reset clears streamStarted and featuresReceived. fg therefore waits for the
				// new stream header and feature list that follow SASL success.
				resetSession();
				fg();
				
				while (!featuresReceived) {
					hc();
				}
			} else {
				bool failed = isQualifiedElement(ipw61s.e("failure"), nsSasl);
				
				// Errors while disconnecting are ignored so that the SASL error below is the one
				// reported.
				try {
					e2();
				} catch (ipw61bn) {}
				
				if (failed) {
					throw new ipw61ez(600, ipw61s.e("SASL authentication failed."));
				} else {
					throw new ipw61ez(600, ipw61s.e("Invalid server response during SASL negotiation."));
				}
			}
		}
		
		/// <summary>
		/// Incoming presence. An error type throws. A subscribe type raises a request event and
		/// answers it. Anything else is reported through lc with an availability index and a status
		/// text.
		/// </summary>
		private void handlePresence() {
			ipw61s from = stanza.t(ipw61s.e("from"));
			ipw61s type = stanza.t(ipw61s.e("type"));
			
			if (type.i("error")) {
				throwStanzaError();
				return;
			}
			
			if (type.i("subscribe")) {
				// Single-slot array the event handler can set. It starts false, so a request is
				// declined when no handler sets accept[0].
				bool[] accept = new bool[1];
				lf(from, accept);
				
				// The event is still raised, but no subscribed or unsubscribed reply is sent.
				if (ignoreSubscriptionRequests) {
					return;
				}
				
				if (accept[0]) {
					ab(from);
				} else {
					al(from);
				}
			} else {
				// unavailable maps to 0 and every other type to 1. A show child then overrides
				// this with its presenceShows index.
				int availability = type.i("unavailable") ? 0 : 1;
				ipw61s statusText = ipw61bp.d;
				int count = stanza.ej();
				
				for (int child = 1; child <= count; ++child) {
					stanza.x(ipw61s.e("[" + child + "]"));
					
					if (stanza.e4().i("show")) {
						for (int show = 0; show < presenceShows.Length; ++show) {
							if (presenceShows[show].i(ipw61s.c(stanza.en()))) {
								availability = show;
								
								// A status child seen earlier is kept. Otherwise the show's
								// default text is used. For example, show "away" alone gives 2 and
								// "Away.".
								if (statusText.s() == 0) {
									statusText = presenceStatuses[show];
								}
							}
						}
					} else if (stanza.e4().i("status")) {
						statusText = stanza.en();
					}
					
					stanza.x(ipw61s.e(".."));
				}
				
				if (statusText.s() == 0) {
					statusText = presenceStatuses[availability];
				}
				
				lc(from, availability, statusText);
			}
		}
		
		/// <summary>
		/// Parsing an incoming message reuses the thread, subject, type and extra-data fields.
		/// Their outgoing values are saved here and restored after the jr event, so during the
		/// event the getters return the incoming message's values.
		/// </summary>
		private void handleMessage() {
			ipw61s savedOtherData = e1();
			ipw61s savedSubject = en();
			ipw61s savedThread = ew();
			int savedType = fd();
			ipw61s from = stanza.t(ipw61s.e("from"));
			ipw61s type = stanza.t(ipw61s.e("type"));
			// The type defaults to 0 ("normal"). The last entry of messageTypes that matches the
			// type attribute wins.
			messageType = 0;
			
			for (int index = 0; index < messageTypes.Length; ++index) {
				if (type.i(ipw61s.c(messageTypes[index]))) {
					messageType = index;
				}
			}
			
			ipw61s body = ipw61s.e("");
			ipw61s html = ipw61s.e("");
			messageSubject = (messageThread = ipw61s.e(""));
			messageOtherData.d(0);
			int count = stanza.ej();
			
			for (int child = 1; child <= count; ++child) {
				stanza.x(ipw61s.e("/message/[" + child + "]"));
				ipw61s element = stanza.e4();
				
				if (element.i("body")) {
					body = stanza.en();
				} else if (element.i("thread")) {
					messageThread = stanza.en();
				} else if (element.i("html")) {
					ipw61s openTag = ipw61s.l(ipw61s.e("<"), element);
					ipw61s closeTag = ipw61s.l(ipw61s.l(ipw61s.e("</"), element), ipw61s.e(">"));
					// The HTML is cut from the raw text rather than rebuilt. It runs from the
					// position lastStanza.j gives for the opening tag to the end of the closing
					// tag lastStanza.n finds after it.
					int start = lastStanza.j(ipw61s.c(openTag));
					int end = lastStanza.n(ipw61s.c(closeTag), start) + closeTag.s();
					html = ipw61s.e(lastStanza.d(start, end));
				} else if (element.i("subject")) {
					messageSubject = stanza.en();
				} else {
					// Unrecognized children are rebuilt by serializeElement and collected in
					// messageOtherData.
					messageOtherData.i(ipw61s.c(serializeElement(ipw61s.e("/message/[" + child + "]"))));
				}
			}
			
			jr(from, body, html);
			ap(savedOtherData);
			z(savedSubject);
			aq(savedThread);
			cy(savedType);
		}
		
		private void handleIq() {
			// The raw iq goes to the aj event before any processing, including for error iqs.
			aj(lastStanza);
			ipw61s id = stanza.t(ipw61s.e("id"));
			ipw61s type = stanza.t(ipw61s.e("type"));
			
			if (type.i("error")) {
				throwStanzaError();
			}
			
			try {
				if (stanza.ej() > 0) {
					stanza.x(ipw61s.e("[1]"));
					
					if (isElement(ipw61s.e("query")) && stanza.ew() > 0) {
						if (stanza.cy(1).g(ipw61s.c(nsRoster))) {
							parseRoster(type);
						} else if (stanza.cy(1).g(ipw61s.c(nsRegister))) {
							parseRegistrationFields();
						}
					} else if (isQualifiedElement(ipw61s.e("bind"), nsBind)) {
						stanza.x(ipw61s.e("jid"));
						// Stores the server-assigned bind value through jt, with ipw61bp.d for the
						// domain and resource arguments.
						jt(stanza.en(), ipw61bp.d, ipw61bp.d);
					}
				}
			} catch(Exception) {
				if (type.i("set") && id.s() > 0) {
					send(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq from='"), xmlEncode(fj())), ipw61s.e("' to='")), ez()), ipw61s.e("' id='")), xmlEncode(id)), ipw61s.e("' type='error'/>")));
				}
				
				return;
			}
			
			// A successfully handled set iq with an id is acknowledged with a result iq from fj()
			// to ez().
			if (type.i("set") && id.s() > 0) {
				send(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<iq from='"), xmlEncode(fj())), ipw61s.e("' to='")), ez()), ipw61s.e("' id='")), xmlEncode(id)), ipw61s.e("' type='result'/>")));
			}
			
		}
		
		/// <summary>
		/// A result replaces the list with one entry per item. A set merges each item through
		/// updateBuddy. e9 fires after either.
		/// </summary>
		private void parseRoster(ipw61s type) {
			int count = stanza.ej();
			
			if (type.i("result")) {
				buddies = new ipw61ba[count];
			}
			
			for (int item = 1; item <= count; ++item) {
				ipw61ba buddy = parseRosterItem(item);
				
				if (type.i("result")) {
					buddies[item-1] = buddy;
				} else if (type.i("set")) {
					updateBuddy(buddy);
				}
			}
			
			e9();
		}

		/// <summary>
		/// Every child must be an item, and every item child must be a group, or ipw61ez(606) is
		/// thrown.
		/// </summary>
		private ipw61ba parseRosterItem(int item) {
			ipw61ba buddy = new ipw61ba();
			stanza.x(ipw61s.e("[" + item + "]"));
			
			if (!isElement(ipw61s.e("item"))) {
				throw new ipw61ez(606);
			}
			
			buddy.id = stanza.t(ipw61s.e("jid"));
			buddy.name = stanza.t(ipw61s.e("name"));
			// The ask attribute is stored in realName.
			buddy.realName = stanza.t(ipw61s.e("ask"));
			ipw61s subscription = stanza.t(ipw61s.e("subscription"));
			
			// The subscription maps to an ace index: none 0, to 1, from 2, both 3, remove 4. An
			// unmatched value leaves the ipw61ba default.
			for (int index = 0; index < ace.Length; ++index) {
				if (subscription.i(ipw61s.c(ace[index]))) {
					buddy.subscription = index;
				}
			}
			
			int count = stanza.ej();
			
			for (int group = 1; group <= count; ++group) {
				stanza.x(ipw61s.e("[" + group + "]"));
				
				if (!isElement(ipw61s.e("group"))) {
					throw new ipw61ez(606);
				}
				
				// A comma precedes every group after the first. For example, groups A then B
				// append "A,B".
				buddy.group = ipw61s.l(buddy.group, ipw61s.l(ipw61s.e((group > 1) ? "," : ""), stanza.en()));
				stanza.x(ipw61s.e(".."));
			}
			
			stanza.x(ipw61s.e(".."));
			ipw61ba result = buddy;
			return result;
		}
		
		/// <summary>
		/// Applies one roster push. Any subscription other than 4 ("remove") replaces the matching
		/// buddy or appends it to an array grown by one, then raises c1 with the 1-based index. A
		/// remove with no matching buddy is ignored.
		/// </summary>
		private void updateBuddy(ipw61ba buddy) {
			int index = 0;
			
			for (index = 0; index < buddies.Length; ++index) {
				if (buddies[index].Equals(buddy)) {
					break;
				}
			}
			
			if (buddy.subscription != 4) {
				if (index == buddies.Length) {
					ipw61ba[] grown = new ipw61ba[index + 1];
					ipw61v.b(buddies, 0, grown, 0, index);
					buddies = grown;
				}
				
				buddies[index] = buddy;
				c1(index + 1);
				return;
			}
			
			if (index == buddies.Length) {
				return;
			}
			
			// The removed entry is stored and announced before the array is compacted, so a c1
			// handler can still read it at that index.
			buddies[index] = buddy;
			c1(index + 1);
			ipw61ba[] shrunk = new ipw61ba[buddies.Length - 1];
			ipw61v.b(buddies, 0, shrunk, 0, index);
			ipw61v.b(buddies, index + 1, shrunk, index, buddies.Length - index - 1);
			buddies = shrunk;
		}
		
		/// <summary>
		/// Rebuilds the element at path as XML from stanza: the name, a namespace attribute, the
		/// attributes, then recursively each child followed by the element's text. For example, an
		/// element with no children and no text becomes "&lt;name/&gt;".
		/// </summary>
		private ipw61s serializeElement(ipw61s path) {
			j2cs.ipw61r attributes = new j2cs.ipw61r();
			j2cs.ipw61r children = new j2cs.ipw61r();
			stanza.x(path);
			ipw61s name = stanza.e4();
			ipw61s text = stanza.en();
			ipw61s ns = stanza.ey();
			
			if (ns.s() > 0) {
				ns = ipw61s.l(ipw61s.l(ipw61s.e(""), ns), ipw61s.e("'"));
			}
			
			for (int attribute = 1; attribute <= stanza.et(); ++attribute) {
				attributes.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(" "), stanza.cv(attribute)), ipw61s.e("='")), stanza.cw(attribute)), ipw61s.e("'"))));
			}
			
			int count = stanza.ej();
			
			for (int child = 1; child <= count; ++child) {
				children.i(ipw61s.c(serializeElement(ipw61s.e(ipw61s.c(ipw61s.l(path, ipw61s.e("/["))) + child + "]"))));
			}
			
			ipw61s content = ipw61s.l(children.g(), text);
			ipw61s openTag = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), name), ns), attributes.g()), ipw61s.e((content.s() > 0) ? ">" : "/>"));
			ipw61s closeTag = (content.s() > 0) ? ipw61s.l(ipw61s.l(ipw61s.e("</"), name), ipw61s.e(">")) : ipw61bp.d;
			// The recursive calls pass child paths to stanza.x. Passing path again puts this
			// element back in place before the method returns to its caller.
			stanza.x(path);
			ipw61s result = ipw61s.l(ipw61s.l(openTag, content), closeTag);
			return result;
		}
		
		/// <summary>
		/// The legacy auth digest is computed from streamId followed by the password, through
		/// ipw61b2.t, ak(7), ak(8) and h.
		/// </summary>
		private ipw61s computeDigest() {
			byte[] data = ipw61b2.t(ipw61s.l(streamId, password));
			data = ipw61b2.ak(7, data);
			data = ipw61b2.ak(8, data);
			ipw61s digest = ipw61b2.h(data);
			return digest;
		}
		
		public override void cz(byte[] data, bool last) {
			try {
				streamParser.u(base.q.l(data));
			} catch(ipw61bn exc) {
				// n(exc) is called only when hd() is null, so the first stored error is kept.
				if (hd() == null) {
					n(exc);
				}
			}
			
		}
		
		/// <summary>
		/// Handles the stream header. It records the stream id, and version "1.0" enables feature
		/// parsing. For any other version, featuresReceived is set at once, because parseFeatures
		/// reads features only on a 1.0 stream. Setting streamStarted ends fg's first wait.
		/// </summary>
		public void v(ipw61s header) {
			ia(1, header);
			
			try {
				streamId = streamParser.t(ipw61s.e("id"));
				ipw61s version = streamParser.t(ipw61s.e("version"));
				
				if (version.g("1.0")) {
					streamVersion = 1;
				} else {
					featuresReceived = true;
				}
				
				streamStarted = true;
			} catch(ipw61bn) {}
		}
		
		/// <summary>
		/// Handles the end of the stream. It clears streamStarted and disconnects if f5() holds. An
		/// error from the disconnect is stored in base.a only when none is stored yet.
		/// </summary>
		public void ak(ipw61s footer) {
			ia(1, footer);
			streamStarted = false;
			
			try {
				if (f5()) {
					e2();
				}
			} catch(ipw61bn exc) {
				if (base.a == null) {
					base.a = exc;
				}
			}
			
		}
		
		/// <summary>
		/// Loads each incoming element and dispatches on its root name. Exceptions, including those
		/// thrown by the handlers, are passed to n instead of propagating.
		/// </summary>
		public void at(ipw61s xml) {
			try {
				// Stored before dispatch, because handleMessage cuts HTML from it and handleIq
				// passes it to aj.
				lastStanza = xml;
				ia(1, xml);
				stanza.a6();
				stanza.u(xml);
				stanza.x(ipw61s.e("/"));
				ipw61s name = stanza.e4();
				ipw61s qualifiedName = stanza.e3();
				ipw61s ns = stanza.ey();
				
				// When stanza.ey() has s() of zero, the first value from stanza.cy is used as the
				// namespace to match.
				if (ns.s() == 0 && stanza.ew() > 0) {
					ns = stanza.cy(1);
				}
				
				if (name.i("stream:error")) {
					ipw61s message = ipw61s.e("Protocol error.");
					
					if (ns.i(ipw61s.c(nsStreams))) {
						stanza.x(ipw61s.e("/stream:error/[1]"));
						message = ipw61s.l(ipw61s.l(ipw61s.e("Server-defined error: "), stanza.e4()), ipw61s.e("."));
					}
					
					throw new ipw61ez(600, message);
				}
				
				if (name.i("stream:features")) {
					parseFeatures();
				} else if (name.i("presence")) {
					handlePresence();
				} else if (name.i("message")) {
					handleMessage();
				} else if (name.i("iq")) {
					handleIq();
				} else if (qualifiedName.i("stream:stream")) {
					throw new ipw61ez(606);
				}
				
				// With an expected element, the wait ends only when both the namespace and the
				// name match. Otherwise isResponseReceived decides.
				if (awaitingResponse) {
					if (expectedElement.s() > 0 || expectedNamespace.s() > 0) {
						if (expectedNamespace.i(ipw61s.c(ns))) {
							awaitingResponse = !expectedElement.i(ipw61s.c(name));
						}
					} else {
						awaitingResponse = !isResponseReceived();
					}
				}
			} catch(ipw61bn exc) {
				n(exc);
			}
			
		}
		
		/// <summary>
		/// Each event method forwards to the matching eventSink overload and swallows any exception
		/// the handler throws, so handler errors never interrupt parsing or sending.
		/// </summary>
		public void c1(int index) {
			if (eventSink != null) {
				try {
					eventSink.bd(index);
				} catch (Exception) {}
			}
		}
		
		public override void db(ipw61s host, int port, ipw61s description, ipw61s extra) {
			if (eventSink != null) {
				try {
					eventSink.bd(host, port, description);
				} catch (Exception) {}
			}
		}
		
		public override void dc(int code, ipw61s description) {
			if (eventSink != null) {
				try {
					eventSink.bd(code, description);
				} catch (Exception) {}
			}
		}
		
		public override void dd(int code, ipw61s description) {
			if (eventSink != null) {
				try {
					eventSink.be(code, description);
				} catch (Exception) {}
			}
			
			// The stream flags are cleared after the event, so a later e2 skips the closing steps.
			streamOpen = streamStarted = false;
		}
		
		public void ca(int code, ipw61s description) {
			if (eventSink != null) {
				try {
					eventSink.bf(code, description);
				} catch (Exception) {}
			}
		}
		
		/// <summary>
		/// The sender address is split into user, domain and resource by ipw61by before the event
		/// is raised.
		/// </summary>
		public void jr(ipw61s from, ipw61s body, ipw61s html) {
			if (eventSink != null) {
				try {
					ipw61by sender = new ipw61by(from);
					eventSink.bd(sender.user, sender.domain, sender.resource, body, html);
				} catch (Exception) {}
			}
		}
		
		public void ia(int logType, ipw61s text) {
			if (eventSink != null) {
				try {
					eventSink.bg(logType, text);
				} catch (Exception) {}
			}
		}
		
		public void aj(ipw61s xml) {
			if (eventSink != null) {
				try {
					eventSink.bd(xml);
				} catch (Exception) {}
			}
		}
		
		public void e9() {
			if (eventSink != null) {
				try {
					eventSink.bd();
				} catch (Exception) {}
			}
		}
		
		public void lc(ipw61s from, int availability, ipw61s statusText) {
			if (eventSink != null) {
				try {
					ipw61by sender = new ipw61by(from);
					eventSink.bd(sender.user, sender.domain, sender.resource, availability, statusText);
				} catch (Exception) {}
			}
		}
		
		/// <summary>
		/// The handler's decision comes back through accept[0].
		/// </summary>
		public void lf(ipw61s from, bool[] accept) {
			if (eventSink != null) {
				try {
					ipw61by sender = new ipw61by(from);
					eventSink.bd(sender.user, sender.domain, accept);
				} catch (Exception) {}
			}
		}
		
		/// <summary>
		/// Escapes the five XML markup characters and copies every other character. For example,
		/// "a&lt;b &amp; 'c'" becomes "a&amp;lt;b &amp;amp; &amp;apos;c&amp;apos;".
		/// </summary>
		private ipw61s xmlEncode(ipw61s text) {
			j2cs.ipw61r encoded = new j2cs.ipw61r();
			char current;
			
			for (int index = 0; index < text.s(); ++index) {
				current = text.p(index);
				
				// Each escape case uses continue, which skips the plain append after the switch.
				// The '=' case breaks, so '=' is appended unchanged.
				switch (current) {
					case '<': {
						encoded.i("&lt;");
						continue;
					}
					
					case '=': {
						break;
					}
					
					case '>': {
						encoded.i("&gt;");
						continue;
					}
					
					case '\'': {
						encoded.i("&apos;");
						continue;
					}
					
					case '"': {
						encoded.i("&quot;");
						continue;
					}
					
					case '&': {
						encoded.i("&amp;");
						continue;
					}
					
				}
				
				encoded.a(current);
			}
			
			ipw61s result = encoded.g();
			return result;
		}
		
		/// <summary>
		/// These helpers ignore a null buffer, so the callbacks add nothing before ao has created
		/// the buffers.
		/// </summary>
		private static void appendString(j2cs.ipw61r buffer, ipw61s text) {
			if (buffer != null) {
				buffer.i(ipw61s.c(text));
			}
		}
		
		private static void appendChar(j2cs.ipw61r buffer, char value) {
			if (buffer != null) {
				buffer.a(value);
			}
		}
		
		/// <summary>
		/// Copies text into both buffers. It collapses whitespace runs to one space in the plain
		/// text outside PRE, and turns the marker characters from cf back into text. For example,
		/// "a  b" outside PRE gives "a b" as plain text but keeps both spaces in the HTML.
		/// </summary>
		public void cb(byte[] text) {
			bool lastWasSpace = false;
			
			if (messageText.s() > 0) {
				char last = messageText.p(messageText.s() - 1);
				
				if (last == ' ' || last == '\n') {
					lastWasSpace = true;
				}
			}
			
			// The collapsing state is seeded from the last character of messageText.
			for (int index = 0; index < text.Length; ++index) {
				// Each byte becomes one char by a plain cast.
				char current = (char) text[index];
				
				switch (current) {
					case '\t': 
					case '\n': 
					case '\r': 
					case ' ': {
						appendChar(htmlBuffer, current);
						
						if (inPreformatted) {
							appendChar(plainTextBuffer, current);
						} else {
							// Outside PRE, a whitespace character that follows another is dropped
							// from the plain text only.
							if (lastWasSpace) {
								continue;
							}
							
							appendChar(plainTextBuffer, ' ');
						}
						
						lastWasSpace = true;
						continue;
					}
					
					// Markers 1 to 5 stand for the entities lt, gt, amp, nbsp and quot, as mapped
					// by cf. The literal character goes to the plain text, and the HTML gets the
					// escaped form.
					case '\x0001': {
						appendChar(plainTextBuffer, '<');
						lastWasSpace = false;
						appendString(htmlBuffer, ipw61s.e("&lt;"));
						continue;
					}
					
					case '\x0002': {
						appendChar(plainTextBuffer, '>');
						lastWasSpace = false;
						appendString(htmlBuffer, ipw61s.e("&gt;"));
						continue;
					}
					
					case '\x0003': {
						appendChar(plainTextBuffer, '&');
						lastWasSpace = false;
						appendString(htmlBuffer, ipw61s.e("&amp;"));
						continue;
					}
					
					case '\x0004': {
						appendChar(plainTextBuffer, ' ');
						lastWasSpace = true;
						appendString(htmlBuffer, ipw61s.e(""));
						continue;
					}
					
					case '\x0005': {
						appendChar(plainTextBuffer, '"');
						lastWasSpace = false;
						appendString(htmlBuffer, ipw61s.e("&quot;"));
						continue;
					}
					
					default: {
						appendChar(plainTextBuffer, current);
						lastWasSpace = false;
						appendChar(htmlBuffer, current);
						break;
					}
					
				}
			}
			
		}
		
		public void cc(ipw61s name, ipw61s value) {}
		
		public void cd(ipw61s name) {}
		
		/// <summary>
		/// Adds a separating space to the plain text unless messageText ends in a space or newline.
		/// The text itself goes only to the HTML buffer.
		/// </summary>
		public void ce(ipw61s text) {
			if (messageText.s() > 0) {
				char last = messageText.p(messageText.s() - 1);
				
				if (last != ' ' && last != '\n') {
					appendChar(plainTextBuffer, ' ');
				}
			}
			
			appendString(htmlBuffer, text);
		}
		
		/// <summary>
		/// Writes one marker character for each recognized entity into replacement[0]. Other
		/// entities leave the array untouched. cb and cg translate the markers back.
		/// </summary>
		public void cf(ipw61s entity, ipw61s[] replacement) {
			if (entity.i("lt")) {
				replacement[0] = ipw61s.e("\u0001");
			} else if (entity.i("gt")) {
				replacement[0] = ipw61s.e("\u0002");
			} else if (entity.i("amp")) {
				replacement[0] = ipw61s.e("\u0003");
			} else if (entity.i("nbsp")) {
				replacement[0] = ipw61s.e("\u0004");
			} else if (entity.i("quot")) {
				replacement[0] = ipw61s.e("\u0005");
			}
		}
		
		/// <summary>
		/// Rebuilds a start tag in the HTML buffer. PRE switches on whitespace preservation. P adds
		/// a blank line to the plain text, and the block tags listed add one line break.
		/// </summary>
		public void cg(ipw61s ns, ipw61s qualifiedName, ipw61s name, bool empty) {
			appendString(htmlBuffer, ipw61s.l(ipw61s.e("<"), name));
			
			if (name.i("PRE")) {
				inPreformatted = true;
			}
			
			ipw61s attributeName;
			ipw61s attributeValue;
			
			// Attribute values are wrapped in double quotes, with markers re-escaped. An attribute
			// whose value has s() of zero is written as a bare name.
			for (int attribute = 1; attribute <= htmlParser.et(); ++attribute) {
				attributeName = htmlParser.cv(attribute);
				attributeValue = htmlParser.cw(attribute);
				appendString(htmlBuffer, ipw61s.l(ipw61s.e(" "), attributeName));
				
				if (attributeValue.s() > 0) {
					appendString(htmlBuffer, ipw61s.e("=\""));
					char[] chars = ipw61s.c(attributeValue).ToCharArray();
					
					for (int index = 0; index < chars.Length; ++index) {
						switch (chars[index]) {
							case '\x0001': {
								appendString(htmlBuffer, ipw61s.e("&lt;"));
								continue;
							}
							
							case '\x0002': {
								appendString(htmlBuffer, ipw61s.e("&gt;"));
								continue;
							}
							
							case '\x0003': {
								appendString(htmlBuffer, ipw61s.e("&amp;"));
								continue;
							}
							
							case '\x0004': {
								appendString(htmlBuffer, ipw61s.e(""));
								continue;
							}
							
							case '\x0005': {
								appendString(htmlBuffer, ipw61s.e("&quot;"));
								continue;
							}
							
						}
						
						appendChar(htmlBuffer, chars[index]);
					}
					
					appendString(htmlBuffer, ipw61s.e("\""));
				}
			}
			
			appendString(htmlBuffer, ipw61s.e(">"));
			
			if (name.i("P")) {
				appendString(plainTextBuffer, ipw61s.e("\r\n\r\n"));
			} else if (name.i("BR") || name.i("LI") || name.i("DT") || name.i("DD") || name.i("UL") || name.i("H1") || name.i("H2") || name.i("H3") || name.i("H4") || name.i("H5") || name.i("H6") || name.i("H7") || name.i("H8") || name.i("H9") || name.i("DIV")) {
				appendString(plainTextBuffer, ipw61s.e("\r\n"));
			}
			
		}
		
		/// <summary>
		/// Closing PRE turns whitespace collapsing back on. The plain text gets nothing for end
		/// tags.
		/// </summary>
		public void ch(ipw61s ns, ipw61s qualifiedName, ipw61s name, bool empty) {
			if (name.i("PRE")) {
				inPreformatted = false;
			}
			
			appendString(htmlBuffer, ipw61s.l(ipw61s.l(ipw61s.e("</"), name), ipw61s.e(">")));
		}
		
		/// <summary>
		/// Re-emits a processing instruction into the HTML buffer only. cj, ck and cl do the same
		/// for comments, bracketed sections and declarations, so none of them change the plain
		/// text.
		/// </summary>
		public void ci(ipw61s text) {
			appendString(htmlBuffer, ipw61s.l(ipw61s.l(ipw61s.e("<?"), text), ipw61s.e(">")));
		}
		
		public void cj(ipw61s text) {
			appendString(htmlBuffer, ipw61s.l(ipw61s.l(ipw61s.e("<!--"), text), ipw61s.e("-->")));
		}
		
		public void ck(ipw61s section, ipw61s text) {
			appendString(htmlBuffer, ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<![ "), section), ipw61s.e(" [")), text), ipw61s.e("]]>")));
		}
		
		public void cl(ipw61s text) {
			appendString(htmlBuffer, ipw61s.l(ipw61s.l(ipw61s.e("<!"), text), ipw61s.e(">")));
		}
		
		/// <summary>
		/// The index order of these tables is relied on elsewhere. authMechanism indexes the two
		/// mechanism tables, presence indexes the show and status tables, updateBuddy tests ace
		/// index 4, and messageType indexes messageTypes.
		/// </summary>
		static ipw61eh() {
			nsStreams = ipw61s.e("urn:ietf:params:xml:ns:xmpp-streams");
			nsTls = ipw61s.e("urn:ietf:params:xml:ns:xmpp-tls");
			nsSasl = ipw61s.e("urn:ietf:params:xml:ns:xmpp-sasl");
			nsBind = ipw61s.e("urn:ietf:params:xml:ns:xmpp-bind");
			nsSession = ipw61s.e("urn:ietf:params:xml:ns:xmpp-session");
			nsEtherxStreams = ipw61s.e("http://etherx.jabber.org/streams");
			nsAuth = ipw61s.e("jabber:iq:auth");
			nsRegister = ipw61s.e("jabber:iq:register");
			nsRoster = ipw61s.e("jabber:iq:roster");
			nsData = ipw61s.e("jabber:x:data");
			presenceShows = new ipw61s[] {ipw61s.e("offline"), ipw61s.e("chat"), ipw61s.e("away"), ipw61s.e("xa"), ipw61s.e("dnd")};
			presenceStatuses = new ipw61s[] {ipw61s.e("Offline."), ipw61s.e("Available for Chat."), ipw61s.e("Away."), ipw61s.e("Extended Away."), ipw61s.e("Do Not Disturb.")};
			authMechanismNames = new ipw61s[] {ipw61s.e("Plaintext"), ipw61s.e("SASL/PLAIN"), ipw61s.e("SASL/DIGEST-MD5")};
			saslMechanisms = new ipw61s[] {ipw61bp.d, ipw61s.e("PLAIN"), ipw61s.e("DIGEST-MD5")};
			ace = new ipw61s[] {ipw61s.e("none"), ipw61s.e("to"), ipw61s.e("from"), ipw61s.e("both"), ipw61s.e("remove")};
			messageTypes = new ipw61s[] {ipw61s.e("normal"), ipw61s.e("chat"), ipw61s.e("groupchat"), ipw61s.e("headline"), ipw61s.e("error")};
		}
	}
}

#pragma warning restore 1591
