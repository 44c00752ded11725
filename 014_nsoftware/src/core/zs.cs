/*
 * Decodes one incoming SNMP v1, v2c or v3 datagram into the fields of ipw61a, checks it, and hands
 * it to the owning ipw61dg for dispatch and any reply. After r() resets the state for a new
 * packet, j() runs i(), p(), e(), h(), f(), l() and n() in turn, then m() calls the owner's
 * handlers and builds a reply. i() reads the outer message, the v3 security parameters and the
 * decrypted scoped PDU, and e() reads the PDU and its varbinds. Failures are recorded in @as and u
 * and do not escape j(). ipw61dz forwards the handler calls to an ipw61aq component, using
 * one-element arrays to carry changed values back, while ipw61ds and ipw61an map error codes to
 * messages.
 */
using System;
using System.Windows.Forms;

using nsoftware;
using nsoftware.core.j2cs;

namespace nsoftware.core {
// snmp protocol internals
class ipw61a {
	internal j2cs.ipw61s            zb;   // remote host
	internal int                    zc;   // remote port
	internal ipw61dg                s;
	internal byte[]                 t;    // raw packet
	/// <summary>
	/// The value 0 means the packet passed. l() sets 1 for an unknown or mismatched engine id and 2
	/// for a time outside the window, and j() sets 3 when processing failed; m() switches on it.
	/// </summary>
	internal int                    u;    // security check result
	/// <summary>
	/// v is the outer message wrapped around t, w is the PDU inside it and x is its varbind list;
	/// e() and o() read w and x only after i() has set w.
	/// </summary>
	internal ipw61d9                v;
	internal ipw61d9                w;
	internal ipw61d9                x;
	internal int                    y;    // request id
	/// <summary>
	/// This holds the context tag 160 to 168 read by e(), and h(), l(), n() and m() all branch on
	/// it.
	/// </summary>
	internal int                    aj;   // pdu type
	internal int                    ak;   // snmp version
	/// <summary>
	/// The helper receives the engine id and credentials in i(). c() passes the encrypted scoped
	/// PDU to its k(), and n() checks the signature with its j().
	/// </summary>
	internal ipw61el                ap;
	/// <summary>
	/// This holds the scoped PDU that c() sets, either read directly or decrypted.
	/// </summary>
	internal ipw61d9                ar;
	/// <summary>
	/// This holds the first error kept by b(). If it is still non-null at the end of m(), it is
	/// passed to the owner's bd().
	/// </summary>
	internal ipw61bn                @as;

	internal int zd = 0;                  // msgID
	internal int ze = 0;                  // msgMaxSize
	internal int zf = 0;                  // msgSecurityModel
	internal int zg = 0;                  // msgFlags
	internal byte[] zh = emptyBytes;      // msgAuthoritativeEngineID
	/// <summary>
	/// For example, boots 2 and time 100 give 2 * 2^32 + 100; be() and bf() split the value back
	/// into its two halves.
	/// </summary>
	internal long zi = 0L;                // engine boots (high part) and engine time (low part)
	internal byte[] zj = emptyBytes;      // msgUserName
	/// <summary>
	/// This is the text form of zj, set in i() and passed to the owner's handlers.
	/// </summary>
	internal j2cs.ipw61s zk = emptyString;
	internal byte[] zl = emptyBytes;      // msgAuthenticationParameters
	internal byte[] zm = emptyBytes;      // msgPrivacyParameters
	internal byte[] zn = emptyBytes;      // contextEngineID
	/// <summary>
	/// n() replaces it with ap.mu after a verified signature, and m() copies it into the reply.
	/// </summary>
	internal int zo = 1;
	/// <summary>
	/// The owner's a8() may replace zp in i(). n() requires a non-empty zp for signed packets, and
	/// c() requires a non-empty zq for encrypted ones.
	/// </summary>
	internal byte[] zp = emptyBytes;
	internal byte[] zq = emptyBytes;

	/// <summary>
	/// These stay -1 unless e() reads a Response or Report. Request handlers may overwrite them,
	/// and m() puts them in the reply.
	/// </summary>
	internal int z = -1;                  // error status
	internal int aa = -1;                 // error index
	internal j2cs.ipw61s            ab = j2cs.ipw61s.e("");   // community
	internal j2cs.ipw61s            ac = j2cs.ipw61s.e("");   // enterprise
	internal j2cs.ipw61s            ad = j2cs.ipw61s.e("");   // agent address
	internal int ae = 0;                  // generic trap
	internal int af = 0;                  // specific trap
	internal int ag = 0;                  // timestamp
	internal int ah = 0;                  // non-repeaters
	internal int ai = 0;                  // max-repetitions

	internal int al = 0;                  // varbind count
	/// <summary>
	/// am, an and ao are parallel arrays holding the OID, the value type tag and the value bytes of
	/// varbind i, for i below al; o() stops at 256 entries to match their size.
	/// </summary>
	internal j2cs.ipw61s[] am = new j2cs.ipw61s[256];
	internal int[]  an  = new int[256];
	internal byte[][]                 ao = new byte[256][];
	/// <summary>
	/// This is the security level passed to handlers: 0 unless n() verifies a signature, then 1, or
	/// 3 when the privacy flag is also set.
	/// </summary>
	internal int                    aq = 0;
	/// <summary>
	/// p() sets this and f() reads it; it keeps its previous value whenever p() does no check.
	/// </summary>
	internal bool senderMatches = true;   // sender is the target of the outstanding request
        
	internal ipw61a(ipw61dg owner) {
		s = owner;
		ap = new ipw61bi();
		ap.mx = owner;
	}

	/// <summary>
	/// These are shared empty defaults; r() resets fields to them, and FindValue returns emptyBytes
	/// when no OID matches.
	/// </summary>
	static byte[]                 emptyBytes = {};
	static j2cs.ipw61s            emptyString = j2cs.ipw61s.e("");

	/// <summary>
	/// Starts a new packet by storing the bytes and sender and putting the fields back to their
	/// defaults. Fresh varbind arrays are needed because m() hands the old ones to the owner, and
	/// reusing them would overwrite that data. v only wraps the bytes; nothing is decoded until
	/// i().
	/// </summary>
	internal void r(byte[] packet, j2cs.ipw61s remoteHost, int remotePort) {
		t = packet;
		zb = remoteHost;
		zc = remotePort;
		zd = 0;
		ze = 0;
		zf = 0;
		zg = 0;
		zh = emptyBytes;
		zi = 0L;
		zj = emptyBytes;
		zk = emptyString;
		zl = emptyBytes;
		zm = emptyBytes;
		zn = emptyBytes;
		zo = 1;
		zp = emptyBytes;
		zq = emptyBytes;
		u = 0;
		v = new ipw61d9(packet);
		w = null;
		x = null;
		y = 0;
		z = -1;
		aa = -1;
		ab = j2cs.ipw61s.e("");
		ac = j2cs.ipw61s.e("");
		ad = j2cs.ipw61s.e("");
		ae = 0;
		af = 0;
		ag = 0;
		ah = 0;
		ai = 0;
		aj = 0;
		ak = 0;
		al = 0;
		am = new j2cs.ipw61s[256];
		an = new int[256];
		ao = new byte[256][];
		aq = 0;
		ar = null;
		@as = null;
	}
	/// <summary>
	/// Maps the wire version number to 1, 2 or 3 for v1, v2c and v3. For example, ak 1 gives 2, and
	/// any other value gives 0.
	/// </summary>
	public int k() {
		int result;
		switch(ak) {
			case 0:
				result = 1;
				break;
			case 1:
				result = 2;
				break;
			case 3:
				result = 3;
				break;
			default:
				result = 0;
				break;
		}
		return result;
	}
	/// <summary>
	/// Builds the trap OID as a string. For v1, when ac passes g() against the generic-trap prefix,
	/// the result is ac, '.' and ae + 1, so ae 2 ends in '.3'. Any other enterprise gets ac, '.',
	/// ae, '.' and af, so ae 6 and af 1 end in '.6.1'.
	/// </summary>
	public j2cs.ipw61s d() {
		j2cs.ipw61s result;
		if(ak == 0) {
			if(ac.g("1.3.6.1.6.3.1.1.5")) {
				result = j2cs.ipw61s.e(j2cs.ipw61s.c(j2cs.ipw61s.l(ac, j2cs.ipw61s.e("."))) + (ae+1));
			}
			else {
				result = j2cs.ipw61s.e(
					j2cs.ipw61s.c(j2cs.ipw61s.l(ac, j2cs.ipw61s.e("."))) +
					ae +
					"." +
					af);
			}
		}
		else {
			// v2 traps carry the trap OID as the snmpTrapOID.0 varbind; when it is absent,
			// FindValue returns empty bytes.
			byte[] value = FindValue(j2cs.ipw61s.e("1.3.6.1.6.3.1.1.4.1.0"));
			result = ipw61b2.h(value);
		}
		return result;
	}
	/// <summary>
	/// For v1 the result comes from ag; otherwise the sysUpTime.0 varbind value is passed to a1
	/// with its full length, which is 0 when that varbind is missing.
	/// </summary>
	public int g() {
		int result;
		if(ak == 0) {
			result = ag;
		}
		else {
			byte[] value = FindValue(j2cs.ipw61s.e("1.3.6.1.2.1.1.3.0"));
			result = ipw61b2.a1(value, 0, value.Length);
		}
		return result;
	}
	/// <summary>
	/// Scans the first al varbinds in order, so the first matching OID wins and any later
	/// duplicates are ignored.
	/// </summary>
	private byte[] FindValue(j2cs.ipw61s oid) {
		for (int index = 0; index<al; index++) {
			if(am[index].g(j2cs.ipw61s.c(oid))) {
				return ao[index];
			}
		}
		return emptyBytes;
	}
	/// <summary>
	/// Decodes the outer message into w, the PDU. For v3 it also reads the header, the security
	/// parameters and the scoped PDU, which goes through c() for decryption.
	/// </summary>
	internal void i() {
		try {
			v.t();
		}
		catch(BerException error) {
			// A decoder code of 447 is turned into 317, with the size from s.fm() in the text; all
			// other decode errors are rethrown.
			if(error.ol == 447) { // buffer too small
				throw new ipw61an(317, j2cs.ipw61s.e("Buffer size (" + s.fm() + ") might be too small."));
			}
			throw error;
		}
		// Element 0 of the outer sequence is the version; v1 and v2c then carry the community at 1
		// and the PDU at 2.
		ak = v.am(0); // version
		switch(ak) {
			case 0:  // SNMPv1
			case 1:  // SNMPv2c
				ab = ipw61b2.f(v.aq(1));
				w = v.ar(2);
				break;
			case 3: // SNMPv3
				ipw61d9 header = v.ar(1);
				zd = header.am(0);
				ze = header.am(1);
				// Only the first byte of msgFlags is kept. Bit 1 marks authentication, bit 2
				// privacy and bit 4 reportable, as read by l(), n(), m() and j().
				zg = header.aq(2)[0];
				zf = header.am(3);
				// Only security model 3 is accepted; any other model stops parsing with 316.
				if(zf != 3) {
					throw new ipw61an(316, j2cs.ipw61s.e("Security model used in incoming packed is not supported."));
				}

				// The security parameters arrive as an octet string that holds their own encoding,
				// so they are decoded on their own.
				ipw61d9 securityParameters = new ipw61d9(v.aq(2));
				securityParameters.t();
				zh = securityParameters.aq(0); // engineid
				// The mask stops an int time whose top bit is set from sign-extending into the
				// boots half; for example, a time of -1 becomes 4294967295.
				zi = ((long)securityParameters.am(1)<<32) + (securityParameters.am(2)&0x00000000FFffFFff);
				zj = securityParameters.aq(3);
				zk = ipw61b2.h(zj);
				zl = securityParameters.aq(4);
				zm = securityParameters.aq(5);

				// When a user name is present, the owner's a8() may replace zp before ap receives
				// the credentials. Both steps must come before c(), which decrypts through ap.
				if(zj.Length > 0) {
					s.a8(this);
					ap.e(zh, zo, zp, zq);
				}

				// c() sets ar; its element 0 is the context engine id and element 2 is the PDU.
				c();
				zn = ar.aq(0); // context engine id
				byte[] contextName = ar.aq(1);
				w = ar.ar(2); // pdu
				break;
			case 2: // SNMPv2p
			// Version 2 and any unknown version end parsing with 305.
			default:
				throw new ipw61an(305,j2cs.ipw61s.e("Unsupported SNMP version ("+ak+")."));
		}
	}
	/// <summary>
	/// Reads the PDU type from w's tag and the fields that type carries, then decodes the varbinds;
	/// i() must have set w first.
	/// </summary>
	internal void e() {
		aj = w.w(); // pdu type
		switch(aj) {
			case 162: // Response
			case 168: // Report
				// Response and Report carry the request id, error status and error index, followed
				// by the varbinds at index 3.
				z = w.am(1);
				aa = w.am(2);
				y = w.am(0);
				x = w.ar(3);
				break;
			case 160: // GetRequest
			case 161: // GetNextRequest
			case 163: // SetRequest
			case 166: // InformRequest
				y = w.am(0);
				x = w.ar(3);
				break;
			// In a GetBulkRequest the two error slots hold non-repeaters and max-repetitions
			// instead.
			case 165: // GetBulkRequest
				y = w.am(0);
				ah = w.am(1);
				ai = w.am(2);
				x = w.ar(3);
				break;
			case 164: // Trap (v1)
			case 167: // SNMPv2-Trap
				// A v1 Trap has no request id, so y is set to -1. Its varbinds sit at index 5,
				// after the enterprise, agent address, generic trap, specific trap and timestamp.
				if(ak == 0) { // SNMPv1
					y = -1;
					ac = w.ak(0);
					ad = w.ag(1);
					ae = w.am(2);
					af = w.am(3);
					ag = w.am(4);
					x = w.ar(5);
				}
				else {
					y = w.am(0);
					x = w.ar(3);
				}
				break;
			default:
				throw new ipw61an(306, j2cs.ipw61s.e("Unknown PDU type."));
		}
		o(x);
	}
	/// <summary>
	/// Fills am, an and ao from the list. The loop ends at the first index where the decoder
	/// reports 447, or after 256 entries, so al ends as the count of at most 256.
	/// </summary>
	internal void o(ipw61d9 varbinds) {
		al = 0;
		for( ; al < 256; al++) {
			ipw61d9 varbind;
			try {
				varbind = varbinds.ar(al);
			}
			catch (ipw61bn error) {
				if(error.b() == 447) { // end of the varbind list
					break;
				}
				throw error;
			}
			am[al] = varbind.ak(0); // OID
			int type = varbind.af(1); // value type
			an[al] = type;
			// Values are stored as bytes. Tags 128 to 130 become error text, numbers become
			// decimal text through ToBytes, OIDs and addresses become their text form, null
			// becomes empty bytes, and any other type keeps its raw content.
			switch(type) {
				case 128: // noSuchObject
					ao[al] = ipw61b2.s(j2cs.ipw61s.e("Error: noSuchObject"));
					break; 
				case 129: // noSuchInstance
					ao[al] = ipw61b2.s(j2cs.ipw61s.e("Error: noSuchInstance"));
					break; 
				case 130: // endOfMibView
					ao[al] = ipw61b2.s(j2cs.ipw61s.e("Error: endOfMibView"));
					break; 
				case 2: // integer
					ao[al] = ToBytes(varbind.am(1));
					break;
				case 4: // octet string
					ao[al] = varbind.aq(1);
					break;
				case 6: // oid
					ao[al] = ipw61b2.t(varbind.ak(1));
					break;
				case 65: // counter
				case 66: // gauge
				case 67: // timeticks
				case 71: // unsigned integer
					ao[al] = ToBytes(varbind.ap(1));
					break;
				case 70: // counter64
					ao[al] = ToBytes(varbind.ao(1));
					break;
				// If the address cannot be converted to text, the error becomes 303.
				case 64: // ipaddress
					try {
						ao[al] = ipw61b2.t(varbind.ag(1));
					}
					catch(System.Exception) {
						throw new ipw61an(303);
					}
					break;
				case 5: // null
					ao[al] = emptyBytes;
					break;
				case 3: // bit string
				case 68: // opaque
				case 69: // nsap address
				default:
					ao[al] = varbind.aq(1);
					break;
			}
		}
	}
	/// <summary>
	/// Turns a number into its decimal text, so every numeric type shares one format; for example,
	/// timeticks 12345 becomes the bytes of "12345".
	/// </summary>
	private static byte[] ToBytes(long value) {
		byte[] result = ipw61b2.t(j2cs.ipw61s.e(value.ToString()));
		return result;
	}
	/// <summary>
	/// Chooses the scoped PDU. When privacy parameters are present it must be decrypted, which
	/// needs zq; otherwise element 3 is read directly. A decode failure after decryption gives 313,
	/// and a missing privacy password gives 314.
	/// </summary>
	void c() {
		int errorCode = 0;
		if(zm.Length != 0) {
			if (zq.Length != 0) {
				ar = new ipw61d9(ap.k(v.aq(3), zm));
				try {
					ar.t();
				}
				catch (ipw61bn) {
					errorCode = 313; // decryption error
				}
			}
			else {
				errorCode = 314; // no decryption password
			}
		}
		else {
			ar = v.ar(3);
		}
		if(errorCode != 0) {
			throw new ipw61bn(errorCode);
		}
	}
	internal void h() {
		// s.am holds the role. Role 0 accepts every PDU, 1 accepts only what a manager receives,
		// and 2 accepts only requests plus Report; any other value rejects everything with 319.
		if (s.am == 0){ // no role restriction
		}
		else if (s.am == 1) { // manager
			switch(aj) {
				case 162: // Response
				case 164: // Trap (v1)
				case 166: // InformRequest
				case 167: // SNMPv2-Trap
				case 168: // Report
					break;
				default:
					throw new ipw61an(319, j2cs.ipw61s.e("Operation not permited in curent role."));
			}
		}
		else if (s.am == 2) { // agent
			switch(aj) {
				case 160: // GetRequest
				case 161: // GetNextRequest
				case 163: // SetRequest
				case 165: // GetBulkRequest
				case 168: // Report
					break;
				default:
					throw new ipw61an(319, j2cs.ipw61s.e("Operation not permited in curent role."));
			}
		}
		else {
			throw new ipw61an(319, j2cs.ipw61s.e("Operation not permited in curent role."));
		}
	}
	/// <summary>
	/// Checks v3 packets against the known engine id and time window and records the outcome in u
	/// without throwing.
	/// </summary>
	internal void l() {
		if(ak != 3) { // Not v3
			return;
		}
		long rtime = 0;
		byte[] false_key = emptyBytes;
		// Responses, Reports and traps are checked against s.ys with the offset s.aj, and requests
		// against s.yt with the offset s.ak.
		switch(aj) {
			case 162: // Response
			case 168: // Report
				false_key = s.ys;
				rtime = s.aj;
				break;
			case 164: // Trap (v1)
			case 167: // SNMPv2-Trap
				false_key = s.ys;
				rtime = s.aj;
				break;
			default:
				false_key = s.yt;
				rtime = s.ak;
				break;
		}
		// An empty or different engine id sets u = 1 and skips the time check; n() and m() then
		// treat the packet as discovery.
		if( (zh.Length == 0) || !ipw61j.i(false_key, zh)) { // engineids don't match
			u = 1;
			return;
		}
		if( (zg & 0x01) != 0 ) { // authenticated message
			// lt is local seconds plus the stored offset. zi must lie within s.al of it in either
			// direction, and zi 0 always fails. For example, with lt 5000 and s.al 150, zi 5100
			// passes while 5200 gives u = 2.
			long lt = ipw61v.a() / 1000 + rtime;  // local time
			if( (zi + s.al < lt ) || ( lt + s.al < zi ) || (zi == 0)) { // outside the time window
				u = 2;
				return;
			}
			else {
				// This compares references, so only the s.ys branch refreshes s.aj, unless s.yt is
				// the same array. A zero offset is stored as 1.
				if (false_key == s.ys) {
					s.aj = lt - (ipw61v.a()/1000);
					if (s.aj == 0) s.aj++;
				}
			}
		}
	}
	/// <summary>
	/// Checks only while s.an is set or s.ab is non-zero, comparing the sender with s.e8() and
	/// s.e9(). For v3 the user name is checked when both names are non-empty, and the engine id
	/// when s.ys is non-empty.
	/// </summary>
	internal void p(j2cs.ipw61s host, int port) {
		if(s.an||s.ab!=0) {
			bool matches = host.g(s.e8()) && port == s.e9();
			if(ak == 3) {
				matches &= zj.Length == 0 || s.yx.Length == 0 || ipw61j.i(zj, s.yx);
				matches &= s.ys.Length == 0 || ipw61j.i(zh, s.ys);
			}
			senderMatches = matches;
		}
	}
	internal void f() {
		// Only responses and reports, not traps, are matched against the outstanding request while
		// s.ab is non-zero. They must come from the request's target, and for v3 the message id
		// must match as well.
		if(s.ab != 0 && aj != 167 && aj != 164) { // and not trap
			if(!senderMatches) { // sender doesn't match
				throw new ipw61an(320);
			}
			if(ak == 3 && zd != s.ad) { // message ids don't match
				throw new ipw61an(320);
			}

			if(y != s.ac) { // request ids don't match
				throw new ipw61an(320);
			}
			// Setting s.ae on a matched reply makes j() pass any later failure to s.n(); s.e0() is
			// then called.
			s.ae = true;
			s.e0();
		}
	}
	/// <summary>
	/// Checks v3 authentication against the local credentials. The flag and the password must
	/// agree, and a signed packet needs a signature and a user name. After that, the signature must
	/// verify.
	/// </summary>
	internal void n() {
		if(ak != 3) {
			return;
		}
		bool authFlag = (zg & 1) != 0;
		if (authFlag == false && zp.Length > 0) {
			throw new ipw61an(321, j2cs.ipw61s.e("An authenticated message was expected, but the received message is not signed."));
		}
		if (authFlag && zp.Length == 0) {
			throw new ipw61an(309, j2cs.ipw61s.e("User authentication failed (incoming packet claims to be signed but local user credentials do not provide an authentication password)."));
		}
		if (authFlag && zl.Length == 0) {
			throw new ipw61an(310, j2cs.ipw61s.e("User authentication failed (incoming packet claims to be signed but it is missing the signature)."));
		}
		if (authFlag && zj.Length == 0) {
			// A signed Report or GetRequest with no user name and an unknown engine id (u = 1)
			// passes here so that m() can handle discovery.
			if (u == 1 && (aj == 168 || aj == 160)) { // engineid discovery
				return;
			}
			throw new ipw61an(308, j2cs.ipw61s.e("User authentication failed (signature of incoming packet could not be verified with the local user credentials)."));
		}
		else if (authFlag) {
			// The signature is computed over the message with that field zeroed. So 12 bytes of t
			// at the offset found from t and zl are overwritten from ipw61cq.a in place before
			// ap.j checks t against zl.
			int signatureOffset = new ipw61j().r(t).u(zl);
			ipw61v.b(ipw61cq.a, 0, t, signatureOffset, 12);
			if(!ap.j(t, zl)){ // check signature
				throw new ipw61an(308, j2cs.ipw61s.e("User authentication failed (signature of incoming packet could not be verified with the local user credentials)."));
			}
			zo = ap.mu;

			// Level 1 means authenticated; the privacy flag adds 2, giving 3.
			aq = 1;
			if( (zg & 2) != 0) {
				aq |= 2;
			}
		}
	}
	/// <summary>
	/// Acts on u. Engine-id problems, time problems and failures each get their own handlers, while
	/// u = 0 dispatches by PDU type. A non-zero replyType at the end builds a reply: 4 for a
	/// handled request, 10 for engine or time reports and 11 for failure reports.
	/// </summary>
	internal void m() { // callback
		int replyType = 0;
		switch(u) {
			// Only a GetRequest is offered to the owner's bd(), with the reportable flag as the
			// default reply choice; any other PDU is reported through c8() and dropped.
			case 3: // processing failed and a report was requested
				if(aj == 160) {
					bool[] sendReport = {((zg & 4) != 0)};
					s.bd(this, sendReport);
					// Clearing @as after the handler stops the bd() call at the end of m() from
					// running a second time.
					b(null);
					if(sendReport[0]) {
						replyType = 11;
					}
				}
				else {
					s.c8(320, j2cs.ipw61s.e("Malformed packet. Ignored."));
					return;
				}
				break;
			case 1: // unknown engineid
				if(aj == 160) {
					bool[] sendReport = {((zg & 4) != 0)};
					s.be(this, sendReport);
					b(null);
					if(sendReport[0]) {
						replyType = 10;
					}
				}
				else if(aj == 168){ // engineid discovery response
					// A discovery Report is accepted by default only when s.ab is 8. If it is
					// accepted, its engine id becomes s.ys.
					bool[] accept = {s.ab == 8};
					s.h(this, accept);
					b(null);
					if(accept[0]) {
						s.ys = zh;
					}
				}
				else {
					s.c8(320, j2cs.ipw61s.e("Invalid or unknown EngineId in packet. Packet ignored."));
					return;
				}
				break;
			case 2: // not in time window
				if(aj == 160) {
					bool[] sendReport = {((zg & 4) != 0)};
					s.bf(this, sendReport);
					b(null);
					if(sendReport[0]) {
						replyType = 10;
					}
				}
				else if(aj == 168) { // engine time synchronization response
					bool[] accept = {s.ab == 9};
					s.g(this, accept);
					b(null);
					if(accept[0]) {
						// An accepted time sync stores the offset from local seconds to zi, so zi
						// 9000 at local second 8000 gives 1000; as in l(), 0 is stored as 1.
						s.aj = zi - ipw61v.a()/1000;
						if(s.aj == 0) s.aj++;
					}
				}
				else {
					s.c8(320, j2cs.ipw61s.e("Invalid packet timing paramters. Packet ignored."));
					return;
				}
				break;
			default:
				// With u = 0, the varbinds and errors are handed to the owner before the handler
				// for the PDU type runs; the request handlers choose replyType 4.
				s.af = al;
				s.ag = am;
				s.ah = an;
				s.ai = ao;
				s.d = aa;
				s.e = z;
				switch(aj) { 
					case 160: // GetRequest
						s.ba(this);
						replyType = 4;
						break;
					case 161: // GetNextRequest
						s.bb(this);
						replyType = 4;
						break;
					case 162: // Response
						s.j(this);
						break;
					case 166: // InformRequest
						s.i(this);
						break;
					case 163: // SetRequest
						s.bc(this);
						replyType = 4;
						break;
					case 165: // GetBulkRequest
						s.a9(this);
						replyType = 4;
						break;
					case 164: // Trap (v1)
					case 167: // SNMPv2-Trap
						s.k(this);
						break;
					case 168: // Report
						s.jw(this);
						break;
					default:
						z = -1;
						break;
				}
				break;
		}
		// Any error still held in @as is passed to bd().
		if(@as != null) {
			s.bd(this, new bool[1]);
		}
		// Hands the reply values to the owner. These are k(), the message and request ids, the
		// user name, zo, zp and zq, and the sender's host and port unless s.an is set. Error
		// status and index follow as the handlers left them, then replyType goes through dc().
		// Errors raised here are passed to c8().
		if(replyType != 0) {
			try {
				s.dk(k());
				s.c2(zd);
				s.c5(y);
				s.d0(zj);
				s.c7(zo);
				s.d1(zp);
				s.d3(zq);
				if(!s.an) {
					s.t(zb);
					s.dn(zc);
				}
				s.da(z);
				s.c4(aa);
				s.dc(replyType);
			}
			catch(ipw61bn error) {
				s.c8(error.b(), error.da());
			}
		}
	}

	/// <summary>
	/// The steps run in dependency order: p() needs zj and zh from i(), f() needs y from e() and
	/// senderMatches from p(), and n() needs u from l(). Any ipw61bn stops the chain and is
	/// recorded by b(), and m() still runs afterwards.
	/// </summary>
	internal void j() {
		try {
			i();
			p(zb, zc);
			e();
			h();
			f();
			l();
			n();
		}
		catch(ipw61bn error) {
			// An error raised after f() accepted the reply (s.ae) is also passed to s.n().
			if( (s.ab != 0) && (s.ae)) {
				s.n(error);
			}
			b(error);
			// Bit 4 of msgFlags is the reportable flag. A failure becomes u = 3 when it is set, or
			// when no engine or time result is pending, so the packet is not dispatched.
			if( (zg & 4) != 0 || u == 0) {
				u = 3;
			}
		}
		m();
	}
	/// <summary>
	/// Keeps the first error, which a later error does not replace, while null clears it. For
	/// example, b(e1) then b(e2) leaves e1, and b(null) then clears it.
	/// </summary>
	internal void b(ipw61bn error) {
		if(@as == null || error == null) {
			@as = error;
		}
	}
}
/// <summary>
/// These are shared zero-filled buffers; a supplies the 12 bytes written over the signature in n(),
/// so its content must stay zero.
/// </summary>
internal class ipw61cq {
	internal static byte[] a = new byte[12];
	internal static byte[] b = new byte[8];
}

/// <summary>
/// When no text was given, the message is filled from the code on the first call to da(); codes not
/// listed here fall through to base.da().
/// </summary>
internal class ipw61ds : ipw61bn {
	internal ipw61ds(int code, j2cs.ipw61s message) : base(code, message) {}
	internal ipw61ds(int code) : base(code, (j2cs.ipw61s)null) {}
	public override j2cs.ipw61s da() {
		if (om == null) {
			switch (ol) {
				case 104:
					om = j2cs.ipw61s.e("Control is already Active.");
					break;
				case 106:
					om = j2cs.ipw61s.e("Cannot change the LocalPort while control is Active.");
					break;
				case 107:
					om = j2cs.ipw61s.e("Cannot change the LocalHost while control is Active.");
					break;
				case 109:
					om = j2cs.ipw61s.e("Control must be Active for this operation.");
					break;
				case 112:
					om = j2cs.ipw61s.e("Cannot change the MaxPacketSize while control is Active.");
					break;
				case 113:
					om = j2cs.ipw61s.e("Cannot change ShareLocalPort option while the control is Active.");
					break;
				case 114:
					om = j2cs.ipw61s.e("Cannot change the RemoteHost when control is Active.");
					break;
				case 115:
					om = j2cs.ipw61s.e("You cannot change the RemotePort when control is Active.");
					break;
				case 117:
					om = j2cs.ipw61s.e("Cannot change the property while control is Active.");
					break;
				case 118:
					om = j2cs.ipw61s.e("Message can't be longer than MaxMessageSize.");
					break;
				case 119:
					om = j2cs.ipw61s.e("Message too short.");
					break;
				case 1118:
					om = j2cs.ipw61s.e("Invalid local host.");
					break;
				case 127:
					om = j2cs.ipw61s.e("Destination unreachable.");
					break;
				case 159:
					om = j2cs.ipw61s.e("Invalid hop index.");
					break;
				default:
					base.da();
					break;
			}
		}
		j2cs.ipw61s message = om;
		return message;
	}
}

/// <summary>
/// Adds SNMP codes on top of ipw61ds; any code not listed here goes to ipw61ds.da() and then to its
/// base.
/// </summary>
internal class ipw61an : ipw61ds {
	internal ipw61an(int code, j2cs.ipw61s message) : base(code, message) {}
	internal ipw61an(int code) : base(code, (j2cs.ipw61s)null) {}
	public override j2cs.ipw61s da() {
		if (om == null) {
			switch (ol) {
				case 301:
					om = j2cs.ipw61s.e("Bad Object Index.");
					break;
				case 302:
					om = j2cs.ipw61s.e("Value exceeds maximum number of objects allowed.");
					break;
				case 303:
					om = j2cs.ipw61s.e("The value must be an IP address in dotted format.");
					break;
				case 305:
					om = j2cs.ipw61s.e("Unsupported SNMP version.");
					break;
				case 306:
					om = j2cs.ipw61s.e("Unknown PDU type.");
					break;
				case 320:
					om = j2cs.ipw61s.e("Bad packet.");
					break;
				case 307:
					om = j2cs.ipw61s.e("Busy performing current action.");
					break;
				case 308:
					om = j2cs.ipw61s.e("User authentication failed (signature of incoming packet could not be verified with the local user credentials).");
					break;
				case 309:
					om = j2cs.ipw61s.e("User authentication failed (incoming packet claims to be signed but local user credentials do not provide an authentication password).");
					break;
				case 310:
					om = j2cs.ipw61s.e("User authentication failed (incoming packet claims to be signed but it is missing the signature).");
					break;
				case 319:
					om = j2cs.ipw61s.e("Operation not permited in curent role.");
					break;
				case 311:
					om = j2cs.ipw61s.e("RemoteEngineTime must be known in order to complete the requested operation. Perform a discover first.");
					break;
				case 312:
					om = j2cs.ipw61s.e("Timeout must be positive for the requested operation.");
					break;
				case 313:	
					om = j2cs.ipw61s.e("Decryption of incoming packet failed (local user credentials are not the right ones or the packet is malformed).");
					break;
				case 314:
					om = j2cs.ipw61s.e("Decryption of incoming packet failed (incoming packet is encrypted but local user credentials do not provide an encryption password).");
					break;
				case 316:
					om = j2cs.ipw61s.e("Security model used in incoming packed is not supported.");
					break;
				case 321:
					om = j2cs.ipw61s.e("An authenticated message was expected, but the received message is not signed.");
					break;
				default:
					base.da();
					break;
			}
		}
		j2cs.ipw61s message = om;
		return message;
	}
}

	/// <summary>
	/// Bridges the callbacks that ipw61a makes on its owner to an ipw61aq component, and every
	/// callback does nothing when there is no such component. am = 2 puts it in the agent role that
	/// h() checks.
	/// </summary>
	internal class ipw61dz : ipw61dg {
		private ipw61aq component;
		public ipw61dz(Object owner, Object context) : base(owner, context) {
			if (owner is ipw61aq) component = (ipw61aq) owner;
			am = 2;
			ce(false);
		}
		/// <summary>
		/// Handles four Trap settings and passes all others to the base. When setting.b() is false
		/// the value is stored and ipw61bp.d is returned; otherwise the current value is appended
		/// to ipw61bp.d.
		/// </summary>
		protected internal override j2cs.ipw61s c9(ipw61en setting) {
			j2cs.ipw61s result;
			if (setting.a(j2cs.ipw61s.e("TrapPort"))) {
				if (!setting.b()) { yr = setting.c(); result = ipw61bp.d; }
				else result = j2cs.ipw61s.e(j2cs.ipw61s.c(ipw61bp.d) + yr);
			}
			else if (setting.a(j2cs.ipw61s.e("TrapAgentAddress"))) {
				if (!setting.b()) { v(setting.g()); result = ipw61bp.d; }
				else result = j2cs.ipw61s.l(ipw61bp.d, ed());
			}
			else if (setting.a(j2cs.ipw61s.e("TrapCommunity"))) {
				if (!setting.b()) { p(setting.g()); result = ipw61bp.d; }
				else result = j2cs.ipw61s.l(ipw61bp.d, ej());
			}
			else if (setting.a(j2cs.ipw61s.e("TrapEnterprise"))) {
				if (!setting.b()) { o(setting.g()); result = ipw61bp.d; }
				else result = j2cs.ipw61s.l(ipw61bp.d, ey());
			}
			else
				result = base.c9(setting);
			return result;
		}
		public override void a7(byte[] data, int length, j2cs.ipw61s host, int port) {
			if (component != null)
				component.bo(data, length, host, port);
		}
		/// <summary>
		/// i() calls this before the security helper is set up. The component may replace the
		/// password, which is converted back into packet.zp.
		/// </summary>
		public override void a8(ipw61a packet) {
			if (component != null) {
				j2cs.ipw61s[] password = {ipw61b2.h(packet.zp)};
				component.bo(1, packet.zk, password);
				packet.zp = ipw61b2.t(password[0]);
			}	
		}
		public override void a9(ipw61a packet) {
			if (component != null) {
				// The one-element arrays act as out parameters. The component may change the error
				// index and status, which are copied back so that m() puts them in the reply.
				int[] errorIndex = {packet.aa};
				int[] errorStatus = {packet.z};
				// The description is taken from the status as it was before the handler runs.
				j2cs.ipw61s errorDescription = ipw61dg.c0(packet.z);
				component.bo(packet.y, packet.k(), packet.ab, packet.zk, packet.aq, packet.zb, packet.zc, packet.ah, packet.ai, errorIndex, errorStatus, errorDescription);
				packet.aa = errorIndex[0];
				packet.z = errorStatus[0];
			}
		}
		public override void ba(ipw61a packet) {
			if (component != null) {
				int[] errorIndex = {packet.aa};
				int[] errorStatus = {packet.z};
				j2cs.ipw61s errorDescription = ipw61dg.c0(packet.z);
				component.bp(packet.y, packet.k(), packet.ab, packet.zk, packet.aq, packet.zb, packet.zc, errorIndex, errorStatus, errorDescription);
				packet.aa = errorIndex[0];
				packet.z = errorStatus[0];
			}
		}
		public override void bb(ipw61a packet) {
			if (component != null) {
				int[] errorIndex = {packet.aa};
				int[] errorStatus = {packet.z};
				j2cs.ipw61s errorDescription = ipw61dg.c0(packet.z);
				component.bo(packet.y, packet.k(), packet.ab, packet.zk, packet.aq, packet.zb, packet.zc, errorIndex, errorStatus, errorDescription);
				packet.aa = errorIndex[0];
				packet.z = errorStatus[0];
			}
		}
		public override void bc(ipw61a packet) {
			if (component != null) {
				int[] errorIndex = {packet.aa};
				int[] errorStatus = {packet.z};
				j2cs.ipw61s errorDescription = ipw61dg.c0(packet.z);
				component.bq(packet.y, packet.k(), packet.ab, packet.zk, packet.aq, packet.zb, packet.zc, errorIndex, errorStatus, errorDescription);
				packet.aa = errorIndex[0];
				packet.z = errorStatus[0];
			}
		}
		/// <summary>
		/// Reports receive the error values directly, and nothing is copied back.
		/// </summary>
		public override void jw(ipw61a packet) {
			if (component != null)
				component.bo(packet.y, packet.k(), packet.ab, packet.zk, packet.aq, packet.zb, packet.zc, packet.aa, packet.z, ipw61dg.c0(packet.z));
		}
		public override void c8(int code, j2cs.ipw61s message) {
			if (component != null)
				component.bo(code, message);
		}
		/// <summary>
		/// This reads packet.@as, and m() calls it only while an error is recorded there.
		/// </summary>
		public override void bd(ipw61a packet, bool[] sendReport) {
			if (component != null)
				component.bo(packet.t, packet.zb, packet.zc, packet.@as.b(), packet.@as.da(), sendReport);
		}
		/// <summary>
		/// Splits zi back into boots and time, so 2 * 2^32 + 100 gives 2 and 100.
		/// </summary>
		public override void be(ipw61a packet, bool[] sendReport) {
			if (component != null)
				component.bo(packet.zh, (int)(packet.zi>>32), (int)(packet.zi&0x00000000FFffFFff), packet.zk, packet.aq, packet.zb, packet.zc, sendReport);
		}
		public override void bf(ipw61a packet, bool[] sendReport) {
			if (component != null)
				component.bo(packet.zh, (int)(packet.zi>>32), (int)(packet.zi&0x00000000FFffFFff), packet.zk, packet.aq, packet.zb, packet.zc, sendReport);
		}
	}
}
