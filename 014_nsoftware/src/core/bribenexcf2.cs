/*
 * Builds and parses mail header values and resolves a domain's mail servers. DateField turns the
 * '*' placeholder into the current local time and parses date strings from a fixed list of formats
 * into one output form. MessageIdField builds an identifier from a hash, time and counter seed and
 * adds the domain taken from an address. Hmac and HmacMd5 compute keyed MD5 digests over a 64-byte
 * block. MxResolver writes a DNS MX query, sends it, reads the reply packet, picks the
 * lowest-preference exchange and reports each record to its owner.
 */
using System;
using System.Globalization;
using nsoftware.core.j2cs;

namespace nsoftware.core {

  internal class DateField {
    /// <summary>
    /// Starts empty, but the constructor sets it to the '*' placeholder at once.
    /// </summary>
    private ipw61s value = ipw61s.e("");

    public DateField() {
      this.SetValue(ipw61s.e("*"));
    }

    public void SetValue(ipw61s newValue) {
      this.value = newValue;
    }

    /// <summary>
    /// A value that passes the '*' check is rebuilt once from itself and the current time; later
    /// calls return the stored result without reformatting.
    /// </summary>
    public ipw61s GetValue() {
      if (this.value.g("*")) {
        this.value = ipw61s.l(this.value, DateField.FormatNow(ipw61s.e("ddd, d MMM yyyy HH:mm:ss zzz")));
      }

      ipw61s result = this.value;
      return result;
    }

    /// <summary>
    /// Uses en-US names whatever the machine culture is, then drops the last colon so an offset
    /// such as "+05:00" from "zzz" becomes "+0500". With a format that has no zone, that colon is
    /// the one before the seconds.
    /// </summary>
    public static ipw61s FormatNow(ipw61s format) {
      string text = DateTime.Now.ToString(ipw61s.c(format), DateField.FormatInfo);
      int colon = text.LastIndexOf(":");
      if (colon > 0) {
        text = text.Substring(0, colon) + text.Substring(colon + 1);
      }

      ipw61s result = ipw61s.e(text);
      return result;
    }

    /// <summary>
    /// Tries each pattern in InputFormats under en-US rules, allowing extra whitespace. Any parse
    /// failure, including a null string, becomes error 202 instead of the original exception.
    /// </summary>
    internal static ipw61s Normalize(ipw61s dateString) {
      try {
        DateTime parsed = DateTime.ParseExact(ipw61s.c(dateString), DateField.InputFormats, DateField.FormatInfo,
                                              DateTimeStyles.AllowWhiteSpaces);
        // No format provider is passed here, so the '/' and ':' separators in the output follow
        // the current culture.
        return ipw61s.e(parsed.ToString(ipw61s.c(DateField.OutputFormat)));
      } catch (Exception ) {
        ;
      }

      throw new ipw61bn(202, ipw61s.e("DateString is in an incorrect format."));
    }

    public static ipw61s OutputFormat = ipw61s.e("MM/dd/yyyy HH:mm:ss");

    /// <summary>
    /// The standard specifiers at the end ("R", "s", "U", "u", "G", "g", "F", "f") accept RFC 1123,
    /// sortable, universal and en-US general or full forms.
    /// </summary>
    public static string[] InputFormats = new string[] {
      "ddd, d MMM yy HH:mm:ss zzz", "ddd, d MMM yyyy HH:mm:ss zzz", "d MMM yy HH:mm:ss zzz", "d MMM yyyy HH:mm:ss zzz",
      "ddd, d MMM yy HH:mm:ss zz", "ddd, d MMM yyyy HH:mm:ss zz", "ddd, d MMM yy HH:mm:ss zzz",
      "ddd, d MMM yyyy HH:mm:ss zzz", "ddd, d MMM yy HH:mm:ss z", "ddd, d MMM yyyy HH:mm:ss z",
      "ddd, dd MMM yyyy HH:mm:ss 'GMT'", "dddd, MMMM dd, yyyy h:mm:ss tt", "dddd, MMMM dd yyyy h:mm tt", "R", "s", "U",
      "u", "G", "g", "F", "f"
    };

    private static DateTimeFormatInfo FormatInfo = new CultureInfo("en-US", false).DateTimeFormat;
  }
}
namespace nsoftware.core {

  internal class MessageIdField {
    public MessageIdField() {
      this.SetValue(ipw61s.e("*"));
    }

    public void SetValue(ipw61s newValue) {
      this.value = newValue;
    }

    /// <summary>
    /// The identifier part is made only while the value passes the '*' check. Later calls only add
    /// a domain if the value has none.
    /// </summary>
    public ipw61s Generate(ipw61s address) {
      ipw61s hash;
      long seed;
      if (this.value.g("*")) {
        // The seed mixes this object's hash code, a time value and the shared counter, so two
        // fields created at once still differ.
        hash = ipw61s.e("" + GetHashCode());
        long now = ipw61v.a();
        // The counter is static and shared by every instance. Its increment here has no
        // synchronisation.
        long count = MessageIdField.counter++;
        seed = now + count;
        this.value = ipw61s.l(ipw61s.e("*"), ipw61b2.at(8, ipw61b2.at(6, ipw61s.e(ipw61s.
                                                                                      c(hash) + seed))));
      }

      int open;
      if (address.j("<") >= 0) {
        open = address.j("<");
        int close = address.n(">", open + 1);
        address = ipw61s.e((close > open ? address.d(open + 1, close) :
                            address.o(open + 1)));
      }

      if (this.value.j("@") < 0) {
        // "user@host" adds "@host". A bare "host" becomes "@host". The domain is added only if the
        // value does not already contain it.
        if (address.j("@") > 0) {
          address = ipw61s.e(address.o(address.j("@")));
        } else {
          address = ipw61s.l(ipw61s.e("@"), address);
        }

        if (this.value.j(ipw61s.c(address)) < 0) {
          this.value = ipw61s.l(this.value, address);
        }
      }

      ipw61s result = this.value;
      return result;
    }

    private ipw61s value;

    private static long counter = 0;
  }
}
namespace nsoftware.core {

  internal class TaggedFlag {
    internal TaggedFlag(int tag) {
      this.tag = tag;
    }

    internal int tag;

    internal bool flag = false;
  }
}
namespace nsoftware.core {

  /// <summary>
  /// Standard HMAC: H((K xor 0x5C) || H((K xor 0x36) || data)), with a 64-byte block.
  /// </summary>
  internal class Hmac {
    /// <summary>
    /// key must hold at least 64 bytes, as PadKey produces. A shorter array makes the loops throw
    /// IndexOutOfRangeException.
    /// </summary>
    internal static byte[] Compute(HashFunction hash, byte[] key, byte[] data) {
      byte[] innerPad = new byte[64];
      for (int i = 0; i < 64; i++) {
        innerPad[i] = (byte)(key[i] ^ 54);
      }

      byte[] outerPad = new byte[64];
      for (int i = 0; i < 64; i++) {
        outerPad[i] = (byte)(key[i] ^ 92);
      }

      byte[] innerInput = new byte[64 + data.Length];
      nsoftware.core.j2cs.ipw61v.b(innerPad, 0, innerInput, 0, 64);
      nsoftware.core.j2cs.ipw61v.b(data, 0, innerInput, 64, data.Length);
      byte[] innerDigest = hash.ComputeHash(innerInput);
      byte[] outerInput = new byte[64 + innerDigest.Length];
      nsoftware.core.j2cs.ipw61v.b(outerPad, 0, outerInput, 0, 64);
      nsoftware.core.j2cs.ipw61v.b(innerDigest, 0, outerInput, 64, innerDigest.Length);
      byte[] result = hash.ComputeHash(outerInput);
      return result;
    }

    /// <summary>
    /// Keys longer than the block are first hashed (16 bytes for MD5). Shorter keys are copied as
    /// they are. Both are right-padded with zeros to 64 bytes.
    /// </summary>
    internal static byte[] PadKey(HashFunction hash, byte[] key) {
      byte[] padded = new byte[64];
      if (key.Length > 64) {
        byte[] digest = hash.ComputeHash(key);
        nsoftware.core.j2cs.ipw61v.b(digest, 0, padded, 0, digest.Length);
      } else {
        nsoftware.core.j2cs.ipw61v.b(key, 0, padded, 0, key.Length);
      }

      byte[] result = padded;
      return result;
    }
  }
}
namespace nsoftware.core {

  internal class HmacMd5 : Hmac {
    /// <summary>
    /// A failure to create the hash is rethrown wrapped in ipw61bn. The key is padded once here and
    /// reused by every Sign call.
    /// </summary>
    internal HmacMd5(byte[] key) {
      try {
        this.hash = HashFunction.Create("MD5");
      } catch (Exception ex) {
        throw new ipw61bn(ex);
      }

      this.key = Hmac.PadKey(this.hash, key);
    }

    internal byte[] key;

    internal HashFunction hash;

    public byte[] Sign(byte[] data) {
      byte[] result = Hmac.Compute(this.hash, this.key, data);
      return result;
    }
  }
}
namespace nsoftware.core {

  internal class MxResolver : ipw61r {
    private ipw61s mailServer = ipw61s.e("");

    private ipw61s domain = ipw61s.e("");

    protected internal int queryId = 1;

    private int pendingId = 0;

    private ipw61s status = ipw61s.e("");

    private ipw61c4 owner = null;

    /// <summary>
    /// Owner callbacks happen only when host is an ipw61c4. Otherwise replies are parsed but not
    /// forwarded. Port 53 is the DNS port, and a failure to set it is ignored.
    /// </summary>
    public MxResolver(object host, object state) : base(host, state) {
      if (host is ipw61c4) {
        this.owner = (ipw61c4)host;
      }

      try {
        this.SetPort(53);
      } catch (ipw61bn ) {
        ;
      }
    }

    public void Resolve(ipw61s name) {
      this.Lookup(name);
    }

    public void Reset() {
      this.Lookup(null);
    }

    public int GetPort() {
      int port = this.e9();
      return port;
    }

    public void SetPort(int port) {
      this.dn(port);
    }

    public ipw61s GetServer() {
      ipw61s server = ipw61s.e(this.fi());
      return server;
    }

    public void SetServer(ipw61s server) {
      this.t(server);
    }

    public ipw61s GetDomain() {
      ipw61s result = this.domain;
      return result;
    }

    public bool IsIdle() {
      bool idle = this.pendingId == 0;
      return idle;
    }

    public ipw61s GetMailServer() {
      ipw61s result = this.mailServer;
      return result;
    }

    public int GetQueryId() {
      ipw61g.d(this.s);
      try {
        return this.queryId;
      } finally {
        ipw61g.c(this.s);
      }
    }

    public void SetQueryId(int id) {
      ipw61g.d(this.s);
      try {
        // Keeps ids within 15 bits. For example, 40000 & 32767 gives 7232. Zero or negative input
        // becomes 1.
        this.queryId = id > 0 ? id & 32767 : 1;
      } finally {
        ipw61g.c(this.s);
      }
    }

    public ipw61s GetStatus() {
      ipw61s result = this.status;
      return result;
    }

    /// <summary>
    /// Decodes a DNS name into name, following compression pointers. It returns the offset just
    /// past the name in the original position. For labels 2 "mx", 7 "example", 0 starting at 12,
    /// the result is 24.
    /// </summary>
    private int ReadName(byte[] packet, int offset, nsoftware.core.j2cs.ipw61r name) {
      int next;
      if (offset >= packet.Length) {
        next = packet.Length;
      } else {
        int resume = 0;
        int jumps = 0;
        while (offset < packet.Length && packet[offset] != 0) {
          if ((packet[offset] & 192) > 0) {
            // A pointer needs two bytes. The jump limit of half the packet length stops pointer
            // loops from running forever.
            if (offset + 1 >= packet.Length || ++jumps > packet.Length / 2) {
              offset = packet.Length;
              break;
            }

            if (resume == 0) {
              // Only the first pointer sets the return position: two bytes after that pointer, not
              // where the followed data ends.
              resume = offset + 2;
            }

            // The top two bits mark a pointer. For example, bytes C0 0C give offset 12.
            offset = ipw61b2.a1(packet, offset, 2) & 16383;
          } else {
            int labelLength = packet[offset];
            // A label that runs past the packet end stops decoding, and the name gathered so far
            // is kept.
            if (offset + 1 + labelLength > packet.Length) {
              offset = packet.Length;
              break;
            }

            if (name.f() > 0) {
              name.a('.');
            }

            name.i(ipw61s.c(ipw61b2.ax(packet, offset + 1, labelLength)));
            offset += labelLength + 1;
          }
        }

        if (resume > 0) {
          next = resume;
        } else {
          next = offset < packet.Length ? offset + 1 : packet.Length;
        }
      }

      return next;
    }

    /// <summary>
    /// Handles one reply. The id comes from bytes 0–1 and the response code from the low four bits
    /// of byte 3. Packets shorter than the 12-byte header are ignored without any event.
    /// </summary>
    public override void c7(byte[] packet, ipw61s source, int port) {
      nsoftware.core.j2cs.ipw61r queryName = new nsoftware.core.j2cs.ipw61r();
      if (packet.Length < 12) {
        return;
      }

      int id = ipw61b2.a1(packet, 0, 2);
      int rcode = packet[3] & 15;
      int offset = 12;
      bool flag = false;
      if (rcode != 0) {
        switch (rcode) {
          case 1:
            this.status = ipw61s.e("Format error");
            break;
          case 2:
            this.status = ipw61s.e("Server failure");
            break;
          case 3:
            this.status = ipw61s.e("Name error");
            break;
          case 4:
            this.status = ipw61s.e("Not implemented");
            break;
          case 5:
            this.status = ipw61s.e("Refused");
            break;
          default:
            this.status = ipw61s.e("Unknown Error");
            break;
        }

        this.ReadName(packet, offset, queryName);
        this.FireResponse(id, queryName.g(), ipw61s.e(""), 0, 0, rcode, this.status, flag);
      } else {
        int questionCount = ipw61b2.a1(packet, 4, 2);
        int answerCount = ipw61b2.a1(packet, 6, 2);
        if (answerCount == 0) {
          this.status = ipw61s.e("No mail servers were found.");
          // The question section was not read in this branch, so queryName is still empty here.
          // Code 100 marks "no mail servers".
          this.FireResponse(id, queryName.g(), ipw61s.e(""), 0, 0, 100, this.status, flag);
        } else {
          for (int i = 0; i < questionCount; i++) {
            // Each question is a name followed by 2 bytes of type and 2 bytes of class.
            offset = this.ReadName(packet, offset, queryName) + 4;
          }

          ipw61s best = ipw61s.e("");
          int bestPreference = 65535;
          int found = 0;
          for (int i = 0; i < answerCount; i++) {
            nsoftware.core.j2cs.ipw61r recordName = new nsoftware.core.j2cs.ipw61r();
            offset = this.ReadName(packet, offset, recordName);
            if (offset + 10 > packet.Length) {
              break;
            }

            int type = ipw61b2.a1(packet, offset, 2);
            offset += 2;
            int recordClass = ipw61b2.a1(packet, offset, 2);
            offset += 2;
            int ttl = ipw61b2.a1(packet, offset, 4);
            offset += 4;
            int dataLength = ipw61b2.a1(packet, offset, 2);
            offset += 2;
            // Only type 15 (MX) in class 1 (IN) is used. Its data is a 2-byte preference followed
            // by the exchange name. Every MX record fires an event, but only a strictly lower
            // preference replaces best, so on a tie the first record wins.
            if (type == 15 && recordClass == 1 && offset + 2 <= packet.Length) {
              int preference = ipw61b2.a1(packet, offset, 2);
              nsoftware.core.j2cs.ipw61r exchange = new nsoftware.core.j2cs.ipw61r();
              this.ReadName(packet, offset + 2, exchange);
              if (preference < bestPreference) {
                bestPreference = preference;
                best = exchange.g();
              }

              this.FireResponse(id, queryName.g(), exchange.g(), preference, ttl, rcode, ipw61s.e("OK"), flag);
              found++;
            }

            // Moves by the declared data length, not by what ReadName used, so the next record
            // starts at the correct place even after compression.
            offset += dataLength;
          }

          this.mailServer = best;
          this.status = ipw61s.e("OK");
          if (found == 0) {
            this.status = ipw61s.e("No mail servers were found.");
            this.FireResponse(id, queryName.g(), ipw61s.e(""), 0, 0, 100, this.status, flag);
          }
        }
      }
    }

    /// <summary>
    /// A null or empty name clears the results and the pending state and returns. A lookup while
    /// another is pending throws 530.
    /// </summary>
    public void Lookup(ipw61s name) {
      ipw61g.d(this.s);
      try {
        if (name == null || name.s() == 0) {
          this.mailServer = ipw61s.e("");
          this.status = ipw61s.e("");
          this.pendingId = 0;
          try {
            this.cg(false);
          } catch (ipw61bn ) {
            ;
          }

          return;
        }

        if (this.pendingId != 0) {
          throw new ipw61eu(530);
        }

        // pendingId is set only when c is positive. Otherwise it stays 0, the wait loop below is
        // skipped, and the method returns right after sending.
        if (((ipw61b6)this).c > 0) {
          this.pendingId = this.queryId;
        }
      } finally {
        ipw61g.c(this.s);
      }

      this.mailServer = ipw61s.e("");
      this.status = ipw61s.e("");
      this.domain = name;
      byte[] nameBytes = ipw61b2.t(name);
      // The name starts after the last '@' it finds, so both an email address and a bare domain
      // can be passed.
      int start = name.w('@') + 1;
      int labelLength;
      int dot;
      byte[] query = new byte[13 + name.s() - start + 5];
      int pos = 0;
      // The header uses the id recorded in pendingId above, then flags 01 00 (recursion desired)
      // and a question count of 1.
      query[pos++] = (byte)(this.queryId >> 8);
      query[pos++] = (byte)(this.queryId & 255);
      query[pos++] = 1;
      query[pos++] = 0;
      query[pos++] = 0;
      query[pos++] = 1;
      query[pos++] = 0;
      query[pos++] = 0;
      query[pos++] = 0;
      query[pos++] = 0;
      query[pos++] = 0;
      query[pos++] = 0;
      do {
        dot = name.b('.', start);
        if (dot == -1) {
          labelLength = name.s() - start;
        } else {
          labelLength = dot - start;
        }

        query[pos++] = (byte)labelLength;
        nsoftware.core.j2cs.ipw61v.b(nameBytes, start, query, pos, labelLength);
        pos += labelLength;
        start = dot + 1;
      } while (dot != -1);

      query[pos++] = 0;
      query[pos++] = 0;
      query[pos++] = 15;
      query[pos++] = 0;
      query[pos++] = 1;
      // The id advances only after being written into the packet. It wraps within 15 bits and
      // skips 0, since 0 means "nothing pending".
      this.queryId++;
      this.queryId &= 32767;
      if (this.queryId == 0) {
        this.queryId++;
      }

      try {
        long started = ipw61v.a();
        if (!this.c2()) {
          this.cg(true);
        }

        this.dy(query);
        ipw61g.d(this.s);
        try {
          while (this.c2() && this.pendingId != 0) {
            // The deadline is measured from before the send. c is scaled by 1000 and compared
            // against the time elapsed, and running out throws error 201.
            int remaining = (int)(started + ((ipw61b6)this).c * 1000 - ipw61v.a());
            if (remaining <= 0) {
              throw new ipw61bn(201, ipw61s.e("Timed out."));
            }

            this.x(remaining);
          }
        } finally {
          ipw61g.c(this.s);
        }
      } finally {
        ipw61g.d(this.s);
        try {
          // Runs on success, timeout or error, so a failed lookup never leaves the resolver busy.
          this.pendingId = 0;
        } finally {
          ipw61g.c(this.s);
        }
      }
    }

    public virtual void FireResponse(int id, ipw61s queryDomain, ipw61s server, int preference, int ttl, int statusCode,
                                     ipw61s description, bool flag) {
      // Only a reply whose id matches the pending query ends the wait. Replies with other ids are
      // still forwarded to the owner.
      if (id == this.pendingId) {
        this.pendingId = 0;
        ipw61g.b(this.s);
      }

      if (this.owner != null) {
        this.owner.bz(id, queryDomain, server, preference, ttl, statusCode, description, flag);
      }
    }

    /// <summary>
    /// Any such report clears the pending id, so a waiting Lookup leaves its loop at the next
    /// check.
    /// </summary>
    public override void c8(int code, ipw61s description) {
      this.pendingId = 0;
      if (this.owner != null) {
        this.owner.bz(code, description);
      }
    }
  }
}
