/*
 * Builds and sends SNMP messages for numbered actions, keeping the variable-binding list, trap
 * fields and v3 security state between calls. Each public action method calls dc, which goes to
 * performAction; that rejects a new action while ab is nonzero and then calls sendRequest.
 * sendRequest picks the port and encodes the message. Versions 0 and 1 get a community and PDU;
 * version 3 gets a header, security parameters and a scoped PDU, optionally encrypted and
 * digested. The message goes to dy, and the call may wait in hc() until ae is set. The remote
 * engine id and time (ys, aj) stay between calls until t() clears them on a host change; data
 * passed to c7 is handed to aq.
 */
using nsoftware.core;

namespace nsoftware.core
{
  internal class ipw61dg : ipw61r
  {
    /// <summary>
    /// Shared binding list that buildPdu sends for actions 8 and 9 instead of buildVarBindList;
    /// built once by the static constructor.
    /// </summary>
    private static ipw61d9 emptyBindings;
    /// <summary>
    /// Static, so every instance draws the 8 salt bytes for each encrypted message from this one
    /// generator.
    /// </summary>
    private static readonly System.Security.Cryptography.RandomNumberGenerator saltSource = new System.Security.Cryptography.RNGCryptoServiceProvider();
    /// <summary>
    /// Used to key, encrypt and digest v3 messages; c7(int) replaces it with a fresh ipw61bi whose
    /// mx points back here.
    /// </summary>
    private ipw61el security;
    internal bool ae;
    internal ipw61a aq;

    static ipw61dg()
    {
      emptyBindings = new ipw61d9();
      try
      {
        // An ipw61bn thrown while preparing the shared list is ignored, so type initialisation
        // still succeeds.
        emptyBindings.u();
      }
      catch (ipw61bn)
      {
      }
    }

    /// <summary>
    /// Added to ipw61v.a()/10 by ee(); the constructor's c1(0) replaces this starting value.
    /// </summary>
    private long upTimeOffset = 1000L;
    /// <summary>
    /// Sent by buildCommunity in version 0 and 1 messages; p() turns null into ipw61bp.d.
    /// </summary>
    private nsoftware.core.j2cs.ipw61s community = nsoftware.core.j2cs.ipw61s.e("public");
    /// <summary>
    /// Action 4's PDU carries e and then d after the request id; eh() also names e through c0.
    /// </summary>
    internal int d = 0;
    internal int e = 0;
    /// <summary>
    /// messageId goes into the v3 header and requestId into the PDU; performAction advances both
    /// after each send that returns without throwing.
    /// </summary>
    private int messageId = 1;
    private int requestId = 1;
    /// <summary>
    /// Agent address, enterprise and the three trap numbers are used only by the version-0 layout
    /// of action 5; hn fills them and action 0 resets them.
    /// </summary>
    private nsoftware.core.j2cs.ipw61s agentAddress = nsoftware.core.j2cs.ipw61s.e("");
    private nsoftware.core.j2cs.ipw61s enterprise = nsoftware.core.j2cs.ipw61s.e("");
    private int genericTrap = 0;
    private int specificTrap = 0;
    private int trapTimeStamp = 0;
    /// <summary>
    /// Written after the id in action 6 PDUs; hl sets both, and c9(int) turns negative repetition
    /// counts into 0.
    /// </summary>
    private int nonRepeaters = 0;
    private int maxRepetitions = 0;
    /// <summary>
    /// Wire value of the version field, 0, 1 or 3. dk converts from 1, 2, 3 and es converts back,
    /// so dk(2) stores 1 and es() then returns 2.
    /// </summary>
    private int version = 0;
    /// <summary>
    /// Passed to dn by hn before each trap send; 162 unless changed.
    /// </summary>
    public int yr = 162;
    /// <summary>
    /// ys is the remote engine id (set by d2 and bu, cleared by t and by discovery), yt the local
    /// one (d4, bv); yu is the id buildSecurityParameters chose for the current message, and yv and
    /// yw feed the scoped PDU's context fields.
    /// </summary>
    internal byte[] ys = ipw61bp.b;
    internal byte[] yt = ipw61bp.b;
    internal byte[] yu = ipw61bp.b;
    internal byte[] yv = ipw61bp.b;
    internal byte[] yw = ipw61bp.b;
    internal byte[] yx = ipw61bp.b;
    /// <summary>
    /// yx carries the user (q, d0), yy the value jv passes as authPassword (w, u, d1) and x the
    /// value set by d3; a non-empty yy or x turns on flag bit 1 or 2 in buildMsgFlags.
    /// </summary>
    internal byte[] yy = ipw61bp.b;
    internal byte[] x = ipw61bp.b;
    /// <summary>
    /// Passed to security.e together with the keys; set by c7(int), which the constructor calls
    /// with 1.
    /// </summary>
    internal int y = 1;
    /// <summary>
    /// When true, buildMsgFlags sets bit 4; actions 10 and 11 clear that bit again.
    /// </summary>
    internal bool z = true;
    /// <summary>
    /// Number of the action in progress, 0 when idle; sendRequest sets it and resets it in finally.
    /// </summary>
    internal int ab = 0;
    /// <summary>
    /// ac and ad record the request and message ids of the action in progress.
    /// </summary>
    internal int ac = 0;
    internal int ad = 0;
    /// <summary>
    /// Count of bindings in use. ag, ah and ai are parallel arrays of OID, type and value, and
    /// array index 0 holds binding 1.
    /// </summary>
    internal int af = 0;
    internal nsoftware.core.j2cs.ipw61s[] ag = new nsoftware.core.j2cs.ipw61s[256];
    internal int[] ah = new int[256];
    internal byte[][] ai = new byte[256][];
    /// <summary>
    /// Offset that gives a 64-bit value when added to ipw61v.a()/1000. Its high half is used as
    /// boots and its low half as time, and 0 means unknown. ak plays the same role for the local
    /// engine.
    /// </summary>
    internal long aj = 0L;
    internal long ak = 0L;
    /// <summary>
    /// Read and written through the TimeWindow setting via e2 and c6; 150 by default.
    /// </summary>
    internal int al = 150;
    /// <summary>
    /// Role checked by checkRole: 0 allows every action, 1 and 2 allow fixed subsets, and any other
    /// value rejects every action that reaches the check.
    /// </summary>
    internal int am = 0;
    internal bool an = false;
    internal System.Random ao = new System.Random();
    /// <summary>
    /// ForceLocalPort setting; when false, a failing cg(true) is retried once after dq(0).
    /// </summary>
    internal bool ap = true;

    public ipw61dg(object owner, object parameter) : base(owner, parameter)
    {
      // After c1(0), ee() counts up from 0 starting at construction.
      c1(0);
      version = 3;
      c7(1);
      // 2^32 makes the local value start with high half 1 (boots) and low half equal to
      // ipw61v.a()/1000.
      ak = 4294967296L;
      aq = new ipw61a(this);
    }

    /// <summary>
    /// Handles three named settings and defers all others to base. Where setting.b() is false, a
    /// value taken from setting is applied and ipw61bp.d is returned. Otherwise the text of
    /// ipw61bp.d followed by the current value is returned; SendGetResponse returns ipw61bp.d in
    /// both branches.
    /// </summary>
    protected internal override nsoftware.core.j2cs.ipw61s c9(ipw61en setting)
    {
      nsoftware.core.j2cs.ipw61s result;
      if (setting.a(nsoftware.core.j2cs.ipw61s.e("TimeWindow")))
      {
        if (!(setting.b()))
        {
          c6(ipw61b2.u(setting.g()));
          result = ipw61bp.d;
        }
        else
        {
          result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + e2());
        }
      }
      else if (setting.a(nsoftware.core.j2cs.ipw61s.e("ForceLocalPort")))
      {
        if (!(setting.b()))
        {
          cf(setting.e());
          result = ipw61bp.d;
        }
        else
        {
          result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + ep());
        }
      }
      else if (setting.a(nsoftware.core.j2cs.ipw61s.e("SendGetResponse")))
      {
        if (!(setting.b()))
        {
          // Sends action 4 through r to the host:port text taken from setting.
          r(setting.g());
          result = ipw61bp.d;
        }
        else
        {
          result = ipw61bp.d;
        }
      }
      else
      {
        result = base.c9(setting);
      }
      return result;
    }

    /// <summary>
    /// Action 0 sends nothing: performAction empties the bindings, zeroes the status and trap
    /// fields and, if an action is running, signals it through n.
    /// </summary>
    public void eq()
    {
      this.dc(0);
    }

    /// <summary>
    /// Stores the two action-6 counts and then sends; c9 here is the int overload.
    /// </summary>
    public void hl(int nonRepeatersValue, int maxRepetitionsValue)
    {
      this.c3(nonRepeatersValue);
      this.c9(maxRepetitionsValue);
      this.dc(6);
    }

    /// <summary>
    /// ek, ec, ex and e4 each run one numbered action through dc; checkRole limits which of them
    /// run under roles 1 and 2.
    /// </summary>
    public void ek()
    {
      this.dc(2);
    }

    public void ec()
    {
      this.dc(1);
    }

    public void ex()
    {
      this.dc(7);
    }

    public void e4()
    {
      this.dc(3);
    }

    /// <summary>
    /// Sends a v3 trap with the given user and auth value. The inner finally blanks both whether or
    /// not hn throws, and the version stays 3 afterwards. The call on base.s in the outer finally
    /// closes the bracket opened at the start.
    /// </summary>
    public void jv(nsoftware.core.j2cs.ipw61s host, nsoftware.core.j2cs.ipw61s trapOid, nsoftware.core.j2cs.ipw61s user, nsoftware.core.j2cs.ipw61s authPassword)
    {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try
      {
        this.dk(3);
        this.q(user);
        this.u(authPassword);
        try
        {
          this.hn(host, trapOid);
        }
        finally
        {
          this.q(nsoftware.core.j2cs.ipw61s.e(""));
          this.u(nsoftware.core.j2cs.ipw61s.e(""));
        }
      }
      finally
      {
        nsoftware.core.j2cs.ipw61g.c(base.s);
      }
    }

    public void hn(nsoftware.core.j2cs.ipw61s host, nsoftware.core.j2cs.ipw61s trapOid)
    {
      // Symbolic trap names become their OIDs; any other text passes through unchanged.
      if (trapOid.i("coldStart"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.1");
      }
      else if (trapOid.i("warmStart"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.2");
      }
      else if (trapOid.i("linkDown"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.3");
      }
      else if (trapOid.i("linkUp"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.4");
      }
      else if (trapOid.i("authenticationFailure"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.5");
      }
      else if (trapOid.i("egpNeighborLoss"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.6");
      }
      else if (trapOid.i("enterpriseSpecific"))
      {
        trapOid = nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5.7");
      }
      // es() is 1 only for stored version 0, the one case that uses the separate trap fields.
      if (this.es() == 1)
      {
        // For the standard prefix, enterprise becomes the prefix and genericTrap the following arc
        // minus one: linkUp, mapped above to an OID ending 5.4, gives genericTrap 3 and
        // specificTrap 0.
        if (trapOid.k("1.3.6.1.6.3.1.1.5"))
        {
          this.o(nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.5"));
          int start = "1.3.6.1.6.3.1.1.5".Length + 1;
          int end = trapOid.b('.', start);
          nsoftware.core.j2cs.ipw61s number = nsoftware.core.j2cs.ipw61s.e(end == -1 ? trapOid.o(start) : trapOid.d(start, end));
          this.db(int.Parse(nsoftware.core.j2cs.ipw61s.c(number)) - 1);
          this.df(0);
        }
        else
        {
          // Otherwise trapOid is read as generic.specific: "6.42" gives 6 and 42, and "3" gives 3
          // and 0.
          int dot = trapOid.j(".");
          this.db(int.Parse(dot >= 0 ? trapOid.d(0, dot) : nsoftware.core.j2cs.ipw61s.c(trapOid)));
          this.df(dot >= 0 ? int.Parse(trapOid.o(dot + 1)) : 0);
        }

        // c8(int) stores the current ee() as the trap timestamp.
        this.c8(this.ee());
      }
      else
      {
        // Other versions need binding 1 to carry the uptime OID and binding 2 the trap OID.
        int count = this.e3();
        if (!(count >= 2 && this.dh(1).g("1.3.6.1.2.1.1.3.0") && this.dh(2).g("1.3.6.1.6.3.1.1.4.1.0")))
        {
          // If those two bindings are not already in place, the list grows by two and dj throws
          // beyond 256. Entries are copied up two slots starting from the end, so none is
          // overwritten: with 3 entries, slot 2 moves to 4, 1 to 3 and 0 to 2. A second hn call
          // finds both OIDs in place and does not shift again.
          this.dj(count + 2);
          for (int index = count - 1; index >= 0; --index)
          {
            ag[index + 2] = ag[index];
            ah[index + 2] = ah[index];
            ai[index + 2] = ai[index];
          }
        }

        // Binding 1 gets type 67 and ee(), binding 2 type 6 and the trap OID, overwriting the two
        // freed slots.
        this.hm(1, 67);
        this.h8(1, nsoftware.core.j2cs.ipw61s.e("1.3.6.1.2.1.1.3.0"));
        this.h5(1, ipw61b2.t(nsoftware.core.j2cs.ipw61s.e("" + this.ee())));
        this.hm(2, 6);
        this.h8(2, nsoftware.core.j2cs.ipw61s.e("1.3.6.1.6.3.1.1.4.1.0"));
        this.h5(2, ipw61b2.t(trapOid));
      }

      // t clears the remote engine state only if the host differs from the current one.
      this.t(host);
      this.dn(yr);
      this.dc(5);
    }

    /// <summary>
    /// Returns the value of the first binding, counting from 1, whose OID matches oid. Throws
    /// ipw61an 301 when none matches, which includes an empty list.
    /// </summary>
    public nsoftware.core.j2cs.ipw61s s(nsoftware.core.j2cs.ipw61s oid)
    {
      for (int index = 1; index <= this.e3(); ++index)
      {
        if (this.dh(index).g(nsoftware.core.j2cs.ipw61s.c(oid)))
        {
          return ipw61b2.h(this.dd(index));
        }
      }

      throw new ipw61an(301);
    }

    /// <summary>
    /// With a non-empty yy, action 9 runs, and sendRequest runs discovery first while ys is empty;
    /// otherwise plain discovery (action 8) runs.
    /// </summary>
    public void e1()
    {
      this.dc(yy.Length > 0 ? 9 : 8);
    }

    public void eo()
    {
      this.dc(0);
    }

    /// <summary>
    /// Refuses to start while an action runs (307) and requires a colon (ipw61bn 202). The text
    /// before the colon sets the host and the text after it the port, so "agent:1162" sends action
    /// 4 to port 1162. A non-numeric port makes int.Parse throw before dc is reached.
    /// </summary>
    public void r(nsoftware.core.j2cs.ipw61s hostAndPort)
    {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try
      {
        if (this.et() != 0)
        {
          throw new ipw61an(307);
        }

        int colon = hostAndPort.x(':');
        if (colon == -1)
        {
          throw new ipw61bn(202);
        }

        this.t(nsoftware.core.j2cs.ipw61s.e(hostAndPort.d(0, colon).Trim()));
        this.dn(int.Parse(hostAndPort.o(colon + 1).Trim()));
        this.dc(4);
      }
      finally
      {
        nsoftware.core.j2cs.ipw61g.c(base.s);
      }
    }

    public void c6(int value)
    {
      al = value;
    }

    public int e2()
    {
      int result = al;
      return result;
    }

    public void cf(bool value)
    {
      ap = value;
    }

    public bool ep()
    {
      bool result = ap;
      return result;
    }

    /// <summary>
    /// A failure from base.cg is rethrown when deactivating or when ap is true. Otherwise dq(0)
    /// runs and base.cg(true) is tried once more, and a second failure propagates.
    /// </summary>
    public void cg(bool value)
    {
      try
      {
        base.cg(value);
      }
      catch (ipw61bn error)
      {
        if (!(value) || ap)
        {
          throw error;
        }

        this.dq(0);
        base.cg(true);
      }
    }

    /// <summary>
    /// Maps stored wire values 0, 1 and 3 to 1, 2 and 3; any other stored value gives 0.
    /// </summary>
    public int es()
    {
      int result;
      switch (version)
      {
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
    /// Inverse of es; any value other than 1, 2 or 3 throws ipw61bn and leaves version unchanged.
    /// </summary>
    public void dk(int value)
    {
      switch (value)
      {
        case 1:
          version = 0;
          break;
        case 2:
          version = 1;
          break;
        case 3:
          version = 3;
          break;
        default:
          throw new ipw61bn(nsoftware.core.j2cs.ipw61s.e("Bad SNMP version value."));
      }
    }

    /// <summary>
    /// Replaces the high half of the remote value, keeps the low half and stores the new offset.
    /// With boots 2 and time 100 current, de(5) makes the value 5·2^32 + 100. Passing 0 while aj is
    /// 0 returns early, so the value stays unknown.
    /// </summary>
    public void de(int value)
    {
      if (aj == 0L && value == 0)
      {
        return;
      }

      long time = aj + nsoftware.core.j2cs.ipw61v.a() / 1000L;
      time = ((long)value << 32) + (time & 4294967295L);
      aj = time - nsoftware.core.j2cs.ipw61v.a() / 1000L;
    }

    /// <summary>
    /// High half of the remote value, or 0 while it is unknown.
    /// </summary>
    public int el()
    {
      long time;
      int result;
      if (aj == 0L)
      {
        result = 0;
      }
      else
      {
        time = aj + nsoftware.core.j2cs.ipw61v.a() / 1000L;
        result = (int)(time >> 32);
      }

      return result;
    }

    /// <summary>
    /// Keeps the high half and replaces the low half with value; as with de, 0 on an unknown value
    /// leaves it unknown.
    /// </summary>
    public void dg(int value)
    {
      if (aj == 0L && value == 0)
      {
        return;
      }

      long time = aj + nsoftware.core.j2cs.ipw61v.a() / 1000L;
      time = (time & -4294967296L) + value;
      aj = time - nsoftware.core.j2cs.ipw61v.a() / 1000L;
    }

    public int e5()
    {
      long time;
      int result;
      if (aj == 0L)
      {
        result = 0;
      }
      else
      {
        time = aj + nsoftware.core.j2cs.ipw61v.a() / 1000L;
        result = (int)(time & 4294967295L);
      }

      return result;
    }

    public void c9(int value)
    {
      maxRepetitions = value > 0 ? value : 0;
    }

    public void c3(int value)
    {
      nonRepeaters = value;
    }

    public void p(nsoftware.core.j2cs.ipw61s value)
    {
      community = value != null ? value : ipw61bp.d;
    }

    public nsoftware.core.j2cs.ipw61s ej()
    {
      nsoftware.core.j2cs.ipw61s result = community;
      return result;
    }

    public void c4(int value)
    {
      d = value;
    }

    public int ef()
    {
      int result = d;
      return result;
    }

    public void da(int value)
    {
      e = value;
    }

    public int em()
    {
      int result = e;
      return result;
    }

    /// <summary>
    /// Names the stored status e through c0.
    /// </summary>
    public nsoftware.core.j2cs.ipw61s eh()
    {
      nsoftware.core.j2cs.ipw61s result = c0(e);
      return result;
    }

    /// <summary>
    /// Maps codes 0 to 18 to names; any other code, negative included, gives "&lt;unknown
    /// error&gt;".
    /// </summary>
    public static nsoftware.core.j2cs.ipw61s c0(int errorStatus)
    {
      nsoftware.core.j2cs.ipw61s result;
      switch (errorStatus)
      {
        case 0:
          result = nsoftware.core.j2cs.ipw61s.e("noError");
          break;
        case 1:
          result = nsoftware.core.j2cs.ipw61s.e("tooBig");
          break;
        case 2:
          result = nsoftware.core.j2cs.ipw61s.e("noSuchName");
          break;
        case 3:
          result = nsoftware.core.j2cs.ipw61s.e("badValue");
          break;
        case 4:
          result = nsoftware.core.j2cs.ipw61s.e("readOnly");
          break;
        case 5:
          result = nsoftware.core.j2cs.ipw61s.e("genError");
          break;
        case 6:
          result = nsoftware.core.j2cs.ipw61s.e("noAccess");
          break;
        case 7:
          result = nsoftware.core.j2cs.ipw61s.e("wrongType");
          break;
        case 8:
          result = nsoftware.core.j2cs.ipw61s.e("wrongLength");
          break;
        case 9:
          result = nsoftware.core.j2cs.ipw61s.e("wrongEncoding");
          break;
        case 10:
          result = nsoftware.core.j2cs.ipw61s.e("wrongValue");
          break;
        case 11:
          result = nsoftware.core.j2cs.ipw61s.e("noCreation");
          break;
        case 12:
          result = nsoftware.core.j2cs.ipw61s.e("inconsistentValue");
          break;
        case 13:
          result = nsoftware.core.j2cs.ipw61s.e("resourceUnavailable");
          break;
        case 14:
          result = nsoftware.core.j2cs.ipw61s.e("commitFailed");
          break;
        case 15:
          result = nsoftware.core.j2cs.ipw61s.e("undoFailed");
          break;
        case 16:
          result = nsoftware.core.j2cs.ipw61s.e("authorizationError");
          break;
        case 17:
          result = nsoftware.core.j2cs.ipw61s.e("notWritable");
          break;
        case 18:
          result = nsoftware.core.j2cs.ipw61s.e("inconsistentName");
          break;
        default:
          result = nsoftware.core.j2cs.ipw61s.e("<unknown error>");
          break;
      }

      return result;
    }

    public int ew()
    {
      int result = requestId;
      return result;
    }

    public void c2(int value)
    {
      messageId = value;
    }

    public void c5(int value)
    {
      requestId = value;
    }

    public nsoftware.core.j2cs.ipw61s ed()
    {
      nsoftware.core.j2cs.ipw61s result = agentAddress;
      return result;
    }

    public void v(nsoftware.core.j2cs.ipw61s value)
    {
      agentAddress = value != null ? value : ipw61bp.d;
    }

    public nsoftware.core.j2cs.ipw61s ey()
    {
      nsoftware.core.j2cs.ipw61s result = enterprise;
      return result;
    }

    public void o(nsoftware.core.j2cs.ipw61s value)
    {
      enterprise = value != null ? value : ipw61bp.d;
    }

    public void db(int value)
    {
      genericTrap = value;
    }

    public void df(int value)
    {
      specificTrap = value;
    }

    public void c8(int value)
    {
      trapTimeStamp = value;
    }

    /// <summary>
    /// Value from fm(), written as the second field of the v3 header.
    /// </summary>
    public int ez()
    {
      int result = fm();
      return result;
    }

    public void d2(byte[] value)
    {
      ys = ipw61b2.j(value);
    }

    public void bu(byte[] value, int offset, int length)
    {
      ys = ipw61b2.a2(value, offset, length);
    }

    public byte[] er()
    {
      byte[] result = ys;
      return result;
    }

    internal void d0(byte[] value)
    {
      yx = ipw61b2.j(value);
    }

    /// <summary>
    /// Stores the user as bytes in yx, which buildSecurityParameters sends in the user field.
    /// </summary>
    public void q(nsoftware.core.j2cs.ipw61s value)
    {
      yx = ipw61b2.w(value);
    }

    public nsoftware.core.j2cs.ipw61s eu()
    {
      nsoftware.core.j2cs.ipw61s result = ipw61b2.h(yx);
      return result;
    }

    internal void d1(byte[] value)
    {
      yy = ipw61b2.j(value);
    }

    public void w(nsoftware.core.j2cs.ipw61s value)
    {
      yy = ipw61b2.w(value);
    }

    public nsoftware.core.j2cs.ipw61s ev()
    {
      nsoftware.core.j2cs.ipw61s result = ipw61b2.h(yy);
      return result;
    }

    internal void d3(byte[] value)
    {
      x = ipw61b2.j(value);
    }

    /// <summary>
    /// Returns the same text as ev; u below likewise only forwards to w.
    /// </summary>
    public nsoftware.core.j2cs.ipw61s ei()
    {
      nsoftware.core.j2cs.ipw61s result = this.ev();
      return result;
    }

    public void u(nsoftware.core.j2cs.ipw61s value)
    {
      this.w(value);
    }

    /// <summary>
    /// Setters accept 1-based indexes from 1 to af and throw ipw61an 301 otherwise; the getters dh,
    /// di and dd return defaults instead.
    /// </summary>
    private void checkObjectIndex(int index)
    {
      if (index > af || index < 1)
      {
        throw new ipw61an(301, nsoftware.core.j2cs.ipw61s.e("Bad Object Index."));
      }
    }

    public void d4(byte[] value)
    {
      yt = ipw61b2.j(value);
    }

    public void bv(byte[] value, int offset, int length)
    {
      yt = ipw61b2.a2(value, offset, length);
    }

    public byte[] eg()
    {
      byte[] result = yt;
      return result;
    }

    public void ce(bool value)
    {
      z = value;
    }

    /// <summary>
    /// Sets the offset so that ee() returns value now and then grows with ipw61v.a()/10.
    /// </summary>
    public void c1(int value)
    {
      upTimeOffset = value - nsoftware.core.j2cs.ipw61v.a() / 10L;
    }

    public int ee()
    {
      int result = (int)(upTimeOffset + nsoftware.core.j2cs.ipw61v.a() / 10L);
      return result;
    }

    /// <summary>
    /// Resizes the list to count, at most 256, the size of the arrays. Growing gives each new slot
    /// an empty OID, type 4 and an empty value. Shrinking only lowers af, and later growth resets
    /// those slots again because the loop starts at the old af.
    /// </summary>
    public void dj(int count)
    {
      if (count > 256)
      {
        throw new ipw61an(302, nsoftware.core.j2cs.ipw61s.e("Value exceeds maximum number of objects allowed."));
      }

      for (int index = af; index < count; ++index)
      {
        ag[index] = ipw61bp.d;
        ah[index] = 4;
        ai[index] = ipw61bp.b;
      }

      af = count;
    }

    public int e3()
    {
      int result = af;
      return result;
    }

    public void h8(int index, nsoftware.core.j2cs.ipw61s oid)
    {
      this.checkObjectIndex(index);
      ag[index - 1] = oid != null ? oid : ipw61bp.d;
    }

    public nsoftware.core.j2cs.ipw61s dh(int index)
    {
      nsoftware.core.j2cs.ipw61s result = index > 0 && index <= af ? ag[index - 1] : ipw61bp.d;
      return result;
    }

    public void hm(int index, int type)
    {
      this.checkObjectIndex(index);
      ah[index - 1] = type;
    }

    public int di(int index)
    {
      int result = index > 0 && index <= af ? ah[index - 1] : 0;
      return result;
    }

    /// <summary>
    /// Allocates a new array of value's length and fills it through ipw61v.b, so the slot never
    /// holds the caller's array itself; null stores ipw61bp.b.
    /// </summary>
    public void h5(int index, byte[] value)
    {
      this.checkObjectIndex(index);
      if (value == null)
      {
        ai[index - 1] = ipw61bp.b;
      }
      else
      {
        ai[index - 1] = new byte[value.Length];
        nsoftware.core.j2cs.ipw61v.b(value, 0, ai[index - 1], 0, value.Length);
      }
    }

    public byte[] dd(int index)
    {
      byte[] result = index > 0 && index <= af ? ai[index - 1] : ipw61bp.b;
      return result;
    }

    /// <summary>
    /// Keeping the same host returns early and keeps ys and aj. A different host clears both, so
    /// authenticated actions 1, 2, 3, 6 and 7 throw 311 until aj is set again.
    /// </summary>
    public void t(nsoftware.core.j2cs.ipw61s host)
    {
      if (ipw61b2.x(host).g(fi()))
      {
        return;
      }

      base.t(host);
      ys = ipw61bp.b;
      aj = 0L;
    }

    /// <summary>
    /// Each call replaces the security object, so anything held by the previous one is dropped.
    /// </summary>
    public void c7(int value)
    {
      y = value;
      security = new ipw61bi();
      security.mx = this;
    }

    public int en()
    {
      int result = y;
      return result;
    }

    private ipw61d9 buildCommunity()
    {
      ipw61d9 result = new ipw61d9();
      result.ax(ipw61b2.t(community));
      result.@as(4);
      return result;
    }

    /// <summary>
    /// With yy and x both set and z true, the flags are 1|2|4 = 7; with none of them set, they are
    /// 0.
    /// </summary>
    private byte buildMsgFlags()
    {
      byte flags = 0;
      if (yy.Length > 0)
      {
        flags |= 1;
      }

      if (x.Length > 0)
      {
        flags |= 2;
      }

      if (z)
      {
        flags |= 4;
      }

      return flags;
    }

    /// <summary>
    /// Encodes id, ez(), a single flags byte and the constant 3.
    /// </summary>
    private ipw61d9 buildHeader(int id, int flags)
    {
      ipw61d9 header = new ipw61d9();
      header.aj(id);
      header.aj(ez());
      byte[] flagBytes = new byte[1];
      flagBytes[0] = (byte)flags;
      header.aw(flagBytes);
      header.aj(3);
      header.u();
      return header;
    }

    /// <summary>
    /// Chooses the engine id and boots/time for the action and leaves the id in yu, which
    /// buildScopedPdu reads, so this must run first. Actions 1, 2, 3, 6 and 7 use the remote id and
    /// need aj known when authenticating. Action 9 uses the remote id with zeros; 4, 5, 10 and 11
    /// use the local id and time; other actions send an empty id and zeros.
    /// </summary>
    private ipw61d9 buildSecurityParameters()
    {
      int boots = 0;
      int time = 0;
      yu = ipw61bp.b;
      long engineTime = 0L;
      switch (ab)
      {
        case 1:
        case 2:
        case 3:
        case 6:
        case 7:
          yu = ys;
          if (yy.Length > 0)
          {
            if (aj == 0L)
            {
              throw new ipw61an(311, nsoftware.core.j2cs.ipw61s.e("RemoteEngineTime must be known in order to complete the requested operation. Perform a discover first."));
            }

            engineTime = aj + nsoftware.core.j2cs.ipw61v.a() / 1000L;
          }

          break;
        case 9:
          yu = ys;
          break;
        case 4:
        case 5:
        case 10:
        case 11:
          yu = yt;
          engineTime = ak + nsoftware.core.j2cs.ipw61v.a() / 1000L;
          break;
      }

      // Example: an engine value of 2^32 + 500 splits into boots 1 and time 500.
      boots = (int)(engineTime >> 32);
      time = (int)(engineTime & 4294967295L);
      // Placeholders reserve room for the digest and salt that sendRequest writes into the
      // finished packet.
      byte[] authParameters = yy.Length > 0 ? ipw61cq.a : ipw61bp.b;
      byte[] privParameters = x.Length > 0 ? ipw61cq.b : ipw61bp.b;
      ipw61d9 result = encodeSecurityParameters(yu, boots, time, yx, authParameters, privParameters);
      return result;
    }

    /// <summary>
    /// The six fields form one sequence, which is then wrapped in a block tagged 4.
    /// </summary>
    private static ipw61d9 encodeSecurityParameters(byte[] engineId, int boots, int time, byte[] user, byte[] authParameters, byte[] privParameters)
    {
      ipw61d9 sequence = new ipw61d9();
      sequence.aw(engineId);
      sequence.aj(boots);
      sequence.aj(time);
      sequence.aw(user);
      sequence.aw(authParameters);
      sequence.aw(privParameters);
      sequence.u();
      ipw61d9 result = new ipw61d9();
      result.az(sequence);
      result.@as(4);
      return result;
    }

    /// <summary>
    /// First writes the integers after the request id according to ab: zeros by default, e and d
    /// for action 4, the repetition counts for 6, or the version-0 trap layout for 5. It then sets
    /// the outer tag from ab and appends the bindings.
    /// </summary>
    private ipw61d9 buildPdu(int id)
    {
      ipw61d9 pdu = new ipw61d9();
      int tag = 0;
      switch (ab)
      {
        case 1:
        case 2:
        case 3:
        case 7:
        case 8:
        case 9:
        case 10:
        case 11:
          pdu.aj(id);
          pdu.aj(0);
          pdu.aj(0);
          break;
        case 4:
          pdu.aj(id);
          pdu.aj(e);
          pdu.aj(d);
          break;
        case 5:
          // A version-0 trap needs an agent address; if none is set, the instance is activated and
          // the result of e7() is used and kept for later traps.
          if (version == 0)
          {
            pdu.c(enterprise);
            if (agentAddress.s() == 0)
            {
              if (!(c2()))
              {
                cg(true);
              }

              agentAddress = nsoftware.core.j2cs.ipw61s.e(e7());
            }

            pdu.z(agentAddress, 64);
            pdu.aj(genericTrap);
            pdu.aj(specificTrap);
            pdu.e(trapTimeStamp, 67);
          }
          else
          {
            pdu.aj(id);
            pdu.aj(0);
            pdu.aj(0);
          }

          break;
        case 6:
          pdu.aj(id);
          pdu.aj(nonRepeaters);
          pdu.aj(maxRepetitions);
          break;
      }

      // Actions 1, 8 and 9 share tag 160, and action 5 switches between 164 and 167 by version;
      // any ab not listed leaves the tag 0.
      switch (ab)
      {
        case 1:
        case 8:
        case 9:
          tag = 160;
          break;
        case 2:
          tag = 161;
          break;
        case 3:
          tag = 163;
          break;
        case 4:
          tag = 162;
          break;
        case 5:
          tag = version == 0 ? 164 : 167;
          break;
        case 6:
          tag = 165;
          break;
        case 7:
          tag = 166;
          break;
        case 10:
        case 11:
          tag = 168;
          break;
      }

      pdu.@as(tag);
      // Discovery actions 8 and 9 carry the shared empty list instead of the stored bindings.
      pdu.az(ab == 8 || ab == 9 ? emptyBindings : buildVarBindList());
      return pdu;
    }

    /// <summary>
    /// When yv is non-empty it replaces yu as the context engine id; yu comes from the latest
    /// buildSecurityParameters call.
    /// </summary>
    private ipw61d9 buildScopedPdu(int id)
    {
      ipw61d9 scopedPdu = new ipw61d9();
      byte[] contextEngineId = yv.Length > 0 ? yv : yu;
      scopedPdu.aw(contextEngineId);
      scopedPdu.aw(yw);
      scopedPdu.az(buildPdu(id));
      scopedPdu.u();
      return scopedPdu;
    }

    /// <summary>
    /// Same layout for discovery, but with an empty context name in place of yw.
    /// </summary>
    private ipw61d9 buildDiscoveryScopedPdu(int id)
    {
      ipw61d9 scopedPdu = new ipw61d9();
      scopedPdu.aw(yv.Length > 0 ? yv : yu);
      scopedPdu.aw(ipw61bp.b);
      scopedPdu.az(buildPdu(id));
      scopedPdu.u();
      return scopedPdu;
    }

    /// <summary>
    /// Example: in role 2, action 1 throws 319 and action 5 passes; in role 1, actions 4 and 5
    /// throw.
    /// </summary>
    private void checkRole(int action)
    {
      if (am == 0)
      {
        return;
      }

      if (am == 1)
      {
        switch (action)
        {
          case 1:
          case 2:
          case 3:
          case 6:
          case 7:
          case 8:
          case 9:
          case 10:
          case 11:
            return;
        }
      }
      else if (am == 2)
      {
        switch (action)
        {
          case 4:
          case 5:
          case 10:
          case 11:
            return;
        }
      }

      throw new ipw61an(319, nsoftware.core.j2cs.ipw61s.e("Operation not permited in curent role."));
    }

    /// <summary>
    /// Sets or clears the bits of flag: setFlag(7, 2, false) returns 5.
    /// </summary>
    private byte setFlag(byte flags, int flag, bool on)
    {
      byte result = on ? (byte)(flags | flag) : (byte)(flags & ~flag);
      return result;
    }

    public void dc(int action)
    {
      performAction(action);
    }

    public int et()
    {
      int result = ab;
      return result;
    }

    /// <summary>
    /// Action 0 resets state and returns without sending; otherwise a busy instance throws 307,
    /// then e6() runs, the request is sent and both ids advance. An exception from sendRequest
    /// skips the increments, so a retry reuses the same ids. The call on base.s in finally runs on
    /// every exit.
    /// </summary>
    private void performAction(int action)
    {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try
      {
        if (action == 0)
        {
          dj(0);
          d = e = 0;
          agentAddress = nsoftware.core.j2cs.ipw61s.e("");
          enterprise = nsoftware.core.j2cs.ipw61s.e("");
          genericTrap = specificTrap = 0;
          trapTimeStamp = 0;
          if (ab != 0)
          {
            n(new ipw61bn(301, nsoftware.core.j2cs.ipw61s.e("Interrupted.")));
          }

          return;
        }

        if (ab != 0)
        {
          throw new ipw61an(307, nsoftware.core.j2cs.ipw61s.e("Busy performing current action."));
        }

        e6();
        sendRequest(action);
        requestId++;
        messageId++;
      }
      finally
      {
        nsoftware.core.j2cs.ipw61g.c(base.s);
      }
    }

    private void sendRequest(int action)
    {
      // An authenticated action 9 with no remote engine id runs discovery first; that requires
      // ipw61b6's c to be nonzero, otherwise 312 is thrown.
      if (action == 9 && yy.Length > 0 && ys.Length == 0)
      {
        if (((ipw61b6)this).c == 0)
        {
          throw new ipw61an(312, nsoftware.core.j2cs.ipw61s.e("Timeout must be positive for the requested operation."));
        }

        sendRequest(8);
      }

      // The role is checked only after any nested discovery, and finally sets ab back to 0 once
      // this send ends.
      checkRole(action);
      ab = action;
      ac = requestId;
      ad = messageId;
      ae = false;
      // With e9() at 0, dn gets 162 for traps and 161 otherwise, the usual SNMP ports; finally
      // then calls dn(0) and ignores an ipw61bn from that reset.
      bool defaultPort = e9() == 0;
      try
      {
        if (defaultPort)
        {
          dn(action == 5 ? 162 : 161);
        }

        if (!(c2()))
        {
          cg(true);
        }

        ipw61d9 message = new ipw61d9();
        message.aj(version);
        byte[] packet;
        byte[] salt;
        byte[] digest;
        byte flags;
        ipw61d9 scopedPdu;
        byte[] encrypted;
        ipw61j reader;
        int offset;
        switch (version)
        {
          // Versions 0 and 1 send the community and the PDU; stored values other than 0, 1 and 3
          // return without sending.
          case 0:
          case 1:
            message.az(buildCommunity());
            message.az(buildPdu(requestId));
            message.u();
            packet = message.l();
            break;
          case 3:
            salt = null;
            digest = null;
            // Discovery clears ys and aj and sends flags 4 with empty security parameters and an
            // empty context name, with neither encryption nor digest.
            if (action == 8)
            {
              ys = ipw61bp.b;
              aj = 0L;
              message.az(buildHeader(messageId, 4));
              message.az(encodeSecurityParameters(ipw61bp.b, 0, 0, ipw61bp.b, ipw61bp.b, ipw61bp.b));
              message.az(buildDiscoveryScopedPdu(requestId));
              message.u();
              packet = message.l();
            }
            else
            {
              // Starting from buildMsgFlags, action 9 also forgets aj and drops bit 2; 11 clears
              // bits 4, 1 and 2; 10 clears bit 4.
              flags = buildMsgFlags();
              switch (action)
              {
                case 9:
                  aj = 0L;
                  flags = setFlag(flags, 2, false);
                  break;
                case 11:
                  flags = setFlag(flags, 4, false);
                  flags = setFlag(flags, 1, false);
                  flags = setFlag(flags, 2, false);
                  break;
                case 10:
                  flags = setFlag(flags, 4, false);
                  break;
              }

              message.az(buildHeader(messageId, flags));
              message.az(buildSecurityParameters());
              scopedPdu = buildScopedPdu(requestId);
              // Encryption needs bit 2 and never runs for action 9. The scoped PDU bytes are
              // encrypted with a new 8-byte salt and replaced by a block tagged 4 holding the
              // result.
              if ((flags & 2) != 0 && action != 9)
              {
                security.e(yu, y, yy, x);
                salt = new byte[8];
                saltSource.GetBytes(salt);
                encrypted = security.i(scopedPdu.l(), salt);
                scopedPdu = new ipw61d9();
                scopedPdu.ax(encrypted);
                scopedPdu.@as(4);
              }

              message.az(scopedPdu);
              message.u();
              packet = message.l();
              // The digest covers the whole packet, so it comes last. The salt goes 14 bytes past
              // the placeholder, skipping its 12 bytes plus the tag and length of the next field.
              // The 12-byte digest then overwrites the placeholder.
              if ((flags & 1) != 0)
              {
                reader = new ipw61j().t(packet);
                offset = reader.u(ipw61cq.a);
                if (salt != null)
                {
                  nsoftware.core.j2cs.ipw61v.b(salt, 0, packet, offset + 14, 8);
                }

                security.e(yu, y, yy, x);
                digest = security.h(packet);
                nsoftware.core.j2cs.ipw61v.b(digest, 0, packet, offset, 12);
              }
            }

            break;
          case 2:
          default:
            return;
        }

        // a7 receives each built packet with direction 2 before dy gets it.
        a7(packet, 2, nsoftware.core.j2cs.ipw61s.e(fi()), e9());
        dy(packet);
        // When base.e is nonzero, the call keeps calling hc() until ae turns true; ae was cleared
        // above for this action.
        if (base.e != 0L)
        {
          while (!ae)
          {
            hc();
          }
        }
      }
      finally
      {
        // Runs on every exit, so the instance returns to idle even when encoding or sending
        // throws.
        ab = 0;
        if (defaultPort)
        {
          try
          {
            dn(0);
          }
          catch (ipw61bn)
          {
          }
        }
      }
    }

    /// <summary>
    /// Ignored while base.a is set; otherwise a7 receives the data with direction 1, and aq then
    /// takes it through r and j.
    /// </summary>
    public override void c7(byte[] data, nsoftware.core.j2cs.ipw61s host, int port)
    {
      if (base.a != null)
      {
        return;
      }

      a7(data, 1, host, port);
      aq.r(data, host, port);
      aq.j();
    }

    /// <summary>
    /// Numeric binding values are kept as text in bytes and parsed through ipw61b2.f and
    /// long.Parse; a FormatException is rethrown wrapped in ipw61bn.
    /// </summary>
    private static long parseLong(byte[] value)
    {
      try
      {
        return long.Parse(nsoftware.core.j2cs.ipw61s.c(ipw61b2.f(value)));
      }
      catch (System.FormatException error)
      {
        throw new ipw61bn(error);
      }
    }

    /// <summary>
    /// Encodes each of the af bindings in index order according to its type. Types 128 to 130 emit
    /// only the two bytes type and 0. Types 2, 65, 66, 67 and 71 parse text and cast it to int, so
    /// 4294967295 becomes -1 with the same 32 bits. Type 70 keeps the full long, 5 writes no value,
    /// and unknown types pass the raw bytes to aa.
    /// </summary>
    private ipw61d9 buildVarBindList()
    {
      ipw61d9 list = new ipw61d9();
      for (int index = 0; index < af; index++)
      {
        ipw61d9 binding = new ipw61d9();
        binding.c(ag[index]);
        int type = ah[index];
        byte[] value = ai[index];
        switch (type)
        {
          case 128:
          case 129:
          case 130:
            binding.ax(new byte[] { (byte)type, 0 });
            break;
          case 2:
            binding.e((int)parseLong(value), type);
            break;
          case 4:
            binding.ab(value, type);
            break;
          case 6:
            binding.y(ipw61b2.f(value), type);
            break;
          case 65:
          case 66:
          case 67:
          case 71:
            binding.d((int)parseLong(value), type);
            break;
          case 70:
            binding.a(parseLong(value), type);
            break;
          case 64:
            binding.z(ipw61b2.f(value), type);
            break;
          case 5:
            binding.ah(type);
            break;
          default:
            binding.aa(value, type);
            break;
        }

        binding.u();
        list.ax(binding.l());
      }

      list.u();
      return list;
    }

    internal void e0()
    {
      nsoftware.core.j2cs.ipw61g.b(base.s);
    }

    /// <summary>
    /// Empty virtual hooks; a7 is called by sendRequest with direction 2 and by c7 with direction
    /// 1.
    /// </summary>
    public virtual void a7(byte[] data, int direction, nsoftware.core.j2cs.ipw61s host, int port)
    {
    }

    public virtual void i(ipw61a packet)
    {
    }

    public virtual void a9(ipw61a packet)
    {
    }

    public virtual void bb(ipw61a packet)
    {
    }

    public virtual void ba(ipw61a packet)
    {
    }

    public virtual void j(ipw61a packet)
    {
    }

    public virtual void bc(ipw61a packet)
    {
    }

    public virtual void k(ipw61a packet)
    {
    }

    public override void c8(int code, nsoftware.core.j2cs.ipw61s description)
    {
    }

    public virtual void jw(ipw61a packet)
    {
    }

    public virtual void a8(ipw61a packet)
    {
    }

    public virtual void bd(ipw61a packet, bool[] flags)
    {
    }

    public virtual void be(ipw61a packet, bool[] flags)
    {
    }

    public virtual void h(ipw61a packet, bool[] flags)
    {
    }

    public virtual void bf(ipw61a packet, bool[] flags)
    {
    }

    public virtual void g(ipw61a packet, bool[] flags)
    {
    }

    public virtual void jy(nsoftware.core.j2cs.ipw61s oid, int type, nsoftware.core.j2cs.ipw61s[] values)
    {
    }
  }
}
