/*
 * Runs an IMAP client session on top of the line-based connection in its base class. Each public
 * operation stores its inputs in fields and calls cu with a numeric action code, and RunAction
 * turns that code into one or more tagged commands sent through SendCommand. SendCommand reads
 * reply lines up to the one carrying its tag and routes untagged lines, by actionMode and
 * currentAction, to parsers that fill the message, mailbox and body-structure fields and raise
 * events on the owning ipw61ci. The bj override joins "{n}" literal blocks into one reply string
 * so each parser sees a whole response. One action runs at a time, guarded by currentAction, and
 * when f5() is false RunAction first runs the connect-and-login action.
 */
namespace nsoftware.core {
using System;
using nsoftware.core.j2cs;
internal class ipw61z : ipw61bw {
  protected internal static byte[] a = ipw61b2.s(ipw61s.e("0 OK"));

  protected internal static byte[] b = ipw61b2.s(ipw61s.l(ipw61s.e(""),ipw61bp.g));

  /// <summary>
  /// Last untagged line seen during a SEARCH (action 9); RunSimpleSearch and the per-match fetch
  /// loop both split it into tokens.
  /// </summary>
  private ipw61s searchResponse;

  private ipw61s aclUser = ipw61s.e("");

  private ipw61s aclRights = ipw61s.e("");

  /// <summary>
  /// Action code now running, 0 when idle; RunAction refuses a new action while it is non-zero, and
  /// SendCommand uses it to pick the parser for untagged lines.
  /// </summary>
  private int currentAction = 0;

  /// <summary>
  /// Sub-mode inside an action: 29 while action 9 fetches the messages a search found (body
  /// structure is not parsed then), 30 while SortMessageSet waits for its SORT reply; set to 0 when
  /// each action starts and ends.
  /// </summary>
  private int actionMode = 0;

  private ipw61s rawCommand = ipw61s.e("");

  /// <summary>
  /// 1-based first and last positions for a partial body fetch in actions 21 and 22; 0 means unset.
  /// </summary>
  private int rangeStart;

  private int rangeEnd;

  private ipw61s mailbox = ipw61s.e("Inbox");

  private ipw61s mailboxFlags = ipw61s.e("");

  private ipw61o toList = new ipw61o();

  private ipw61o ccList = new ipw61o();

  private ipw61o bccList = new ipw61o();

  private ipw61s bodyParameters = ipw61s.e("");

  private ipw61s contentType = ipw61s.e("");

  private int messageCount = 0;

  private ipw61s messageDate = ipw61s.e("");

  private ipw61s internalDate = ipw61s.e("");

  private ipw61s messageFlags = ipw61s.e("");

  private ipw61s messageFrom = ipw61s.e("");

  private ipw61s messageHeaders = ipw61s.e("");

  private ipw61s messageNumber = ipw61s.e("");

  private ipw61s inReplyTo = ipw61s.e("");

  private ipw61s messageId = ipw61s.e("");

  private ipw61s replyTo = ipw61s.e("");

  private ipw61s messageSender = ipw61s.e("");

  private ipw61s messageSet = ipw61s.e("");

  private int messageSize = 0;

  private ipw61s messageSubject = ipw61s.e("");

  private ipw61s messageText = ipw61s.e("");

  private ipw61s newMailboxName = ipw61s.e("");

  private ipw61s partId = ipw61s.e("");

  private ipw61s password = ipw61s.e("");

  private int recentCount = 0;

  private ipw61s searchCriteria = ipw61s.e("");

  private ipw61s sortCriteria = ipw61s.e("");

  private bool useUids = false;

  private bool peekMode = false;

  private ipw61s user = ipw61s.e("");

  /// <summary>
  /// Null means parts are not decoded automatically; otherwise holds the transfer encoding jn
  /// recorded for the part named by partId, used by ParseTextResponse.
  /// </summary>
  private ipw61s partEncoding = null;

  /// <summary>
  /// Set once SELECT or EXAMINE returns, cleared on a new connection; eu throws while it is false.
  /// </summary>
  private bool mailboxSelected = false;

  /// <summary>
  /// Tag source: SendCommand increments it before use, so the first command after construction is
  /// tagged from 1.
  /// </summary>
  private int tagCounter;

  private bool connectionFlag;

  /// <summary>
  /// True only while RunSimpleSearch runs, making action 9 stop after SEARCH instead of fetching
  /// each match.
  /// </summary>
  private bool simpleSearch = false;

  /// <summary>
  /// When true, fetches also request UID and the parsers put the UID into messageNumber.
  /// </summary>
  private bool retrieveUid = false;

  /// <summary>
  /// Null while UIDVALIDITY is not tracked; otherwise holds the value captured from the OK line of
  /// the last SELECT.
  /// </summary>
  private ipw61s uidValidity = null;

  internal static ipw61s e = ipw61s.e("(");

  internal static ipw61s f = ipw61s.e(")");

  private ipw61bn lastError = null;

  /// <summary>
  /// Owner cast to ipw61ci when it is one; each event method at the end forwards to it and does
  /// nothing while it is null.
  /// </summary>
  internal ipw61ci az = null;

  /// <summary>
  /// Calls d7 with ipw61bp.k and bh, ds, dv with 20000, 20000 and 143; an ipw61bn from those calls
  /// is ignored so construction still completes.
  /// </summary>
  public ipw61z(object owner,object context) : base(owner,context) {
    if (owner is ipw61ci) 
      az = (ipw61ci)owner;
    this.d7(ipw61bp.k);
    try {
      this.bh(20000);
      this.ds(20000);
      this.dv(143);
    } catch(ipw61bn) {
    }
    base.j = true;
  }

  /// <summary>
  /// Passes value to the base, then also calls q.aa with null for 0 or ipw61b2.ws for 1; any other
  /// value leaves q untouched.
  /// </summary>
  public override void c(int value) {
    base.c(value);
    if (value == 0) {
      this.q.aa(null);
    } else  
    if (value == 1) {
      this.q.aa(ipw61b2.ws);
    }
  }

  /// <summary>
  /// Handles four named settings and hands every other one to the base. When setting.b() is false
  /// the value from setting.e() is stored and ipw61bp.d returned; otherwise the current value is
  /// returned appended to ipw61bp.d. Reading PrivateSimpleSearch runs a search and returns the
  /// matching numbers, while writing it stores nothing.
  /// </summary>
  protected internal override ipw61s c9(ipw61en setting) {
    ipw61s result;
    if (setting.a(ipw61s.e("AutoDecodeParts"))) {
      if (!setting.b()) {
        this.ce(setting.e());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + this.ev());
      }
    } else  
    if (setting.a(ipw61s.e("PrivateRetreiveUID"))) {
      if (!setting.b()) {
        this.retrieveUid = setting.e();
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + this.retrieveUid);
      }
    } else  
    if (setting.a(ipw61s.e("PrivateUIDValidity"))) {
      if (!setting.b()) {
        // True stores ipw61s.e(""), which turns on UIDVALIDITY capture for later SELECTs; false
        // stores ipw61s.e(null).
        this.uidValidity = ipw61s.e(setting.e() ? "" : null);
        result = ipw61bp.d;
      } else {
        result = ipw61s.l(ipw61bp.d,this.uidValidity);
      }
    } else  
    if (setting.a(ipw61s.e("PrivateSimpleSearch"))) {
      if (!setting.b()) {
        result = ipw61bp.d;
      } else {
        result = this.RunSimpleSearch();
      }
    } else {
      result = base.c9(setting);
    };
    return result;
  }

  /// <summary>
  /// Each public operation from here on stores its arguments in fields and then runs one action
  /// code through cu; the switch in RunAction shows the command each code sends.
  /// </summary>
  public void ei() {
    this.cu(10);
  }

  public void fv() {
    this.cu(12);
  }

  public void gd() {
    this.cu(14);
  }

  public void f9() {
    this.cu(2);
  }

  public void eo() {
    this.cu(11);
  }

  public void fj() {
    this.cu(6);
  }

  public void f0() {
    this.cu(7);
  }

  public void fc() {
    this.cu(27);
  }

  /// <summary>
  /// Sends DELETEACL for the current mailbox and this user.
  /// </summary>
  public void af(ipw61s userName) {
    this.aclUser = userName;
    this.cu(32);
  }

  public void fr() {
    this.cu(31);
  }

  /// <summary>
  /// Sends SETACL for the current mailbox, with user and rights joined by one space.
  /// </summary>
  public void ho(ipw61s userName,ipw61s rights) {
    this.aclUser = userName;
    this.aclRights = rights;
    this.cu(33);
  }

  /// <summary>
  /// Runs SEARCH without the per-match FETCH and returns the text after the second space of the
  /// untagged reply, or ipw61bp.d when the reply has fewer than two spaces. Example: "* SEARCH 3 8
  /// 12" gives "3 8 12". simpleSearch is cleared in finally, so a failed search does not stop later
  /// searches from fetching.
  /// </summary>
  private ipw61s RunSimpleSearch() {
    this.simpleSearch = true;
    try {
      this.el();
      int position = this.searchResponse.j(" ");
      if (position == -1) 
        return (ipw61bp.d);
      position = this.searchResponse.n(" ",position + 1);
      if (position == -1) 
        return (ipw61bp.d);
      return (ipw61s.e(this.searchResponse.o(position + 1)));
    }
    finally {
      this.simpleSearch = false;
    }
  }

  public void e2() {
    this.cu(3);
  }

  public void ga() {
    this.cu(5);
  }

  public void ff() {
    this.cu(13);
  }

  public void e1() {
    this.cu(20);
  }

  public void em() {
    this.cu(19);
  }

  /// <summary>
  /// With auto-decoding on, a structure FETCH (action 19) runs first so jn can record the encoding
  /// of the part named by partId, and action 22 then fetches that part for ParseTextResponse to
  /// decode. partEncoding is reset before that so an encoding left from an earlier part is not
  /// reused.
  /// </summary>
  public void fq() {
    if (this.partEncoding != null) {
      this.partEncoding = ipw61bp.d;
      this.cu(19);
    }
    this.cu(22);
  }

  public void eq() {
    this.cu(21);
  }

  public void f1() {
    this.cu(0);
  }

  public void et() {
    this.cu(15);
  }

  public void fi() {
    this.cu(16);
  }

  public ipw61s ak(ipw61s value) {
    ipw61s result = ipw61a7.a(value);
    return (result);
  }

  public void e3() {
    this.cu(26);
  }

  public void fh() {
    this.cu(1);
  }

  public void ai(ipw61s newName) {
    this.newMailboxName = newName;
    this.cu(8);
  }

  public void e7() {
    this.cu(23);
  }

  public void el() {
    this.cu(9);
  }

  public void fs() {
    this.cu(4);
  }

  public void aa(ipw61s flags) {
    this.messageFlags = flags;
    this.cu(24);
  }

  public void e5() {
    this.cu(17);
  }

  public void ew() {
    this.cu(25);
  }

  public void fd() {
    this.cu(18);
  }

  public bool e9() {
    bool result = (this.peekMode);
    return result;
  }

  public void cf(bool value) {
    this.peekMode = value;
  }

  public void cx(int value) {
    this.rangeStart = value;
  }

  public int e4() {
    int result = (this.rangeStart);
    return result;
  }

  public void cw(int value) {
    this.rangeEnd = value;
  }

  public int es() {
    int result = (this.rangeEnd);
    return result;
  }

  /// <summary>
  /// Sends command as a raw line through action 28; null becomes ipw61bp.d. No parser is tied to
  /// action 28, so its untagged replies are only traced through h9.
  /// </summary>
  public void y(ipw61s command) {
    this.rawCommand = command != null ? command : ipw61bp.d;
    this.cu(28);
  }

  public ipw61s fm() {
    ipw61s result = (this.mailbox);
    return result;
  }

  public void al(ipw61s value) {
    this.mailbox = value != null ? value : ipw61bp.d;
  }

  public ipw61s fu() {
    ipw61s result = (this.mailboxFlags);
    return result;
  }

  public int gc() {
    int result = this.f7();
    return result;
  }

  public void cz(int value) {
    this.dv(value);
  }

  public ipw61s fy() {
    ipw61s result = this.f6();
    return result;
  }

  public void z(ipw61s value) {
    this.bq(value);
  }

  /// <summary>
  /// Returns the Bcc entry at index from the last parsed envelope; an index out of range, or any
  /// other exception, gives an empty value. cv and cy below do the same for Cc and To.
  /// </summary>
  public ipw61s c0(int index) {
    try {
      return ((ipw61s)this.bccList.b(index));
    } catch(Exception) {
      return (ipw61s.e(""));
    }
  }

  public ipw61s cv(int index) {
    try {
      return ((ipw61s)this.ccList.b(index));
    } catch(Exception) {
      return (ipw61s.e(""));
    }
  }

  public ipw61s fl() {
    ipw61s result = (this.bodyParameters);
    return result;
  }

  public ipw61s fz() {
    ipw61s result = (this.contentType);
    return result;
  }

  public int ej() {
    int result = (this.messageCount);
    return result;
  }

  public ipw61s fx() {
    ipw61s result = (this.messageDate);
    return result;
  }

  public ipw61s fw() {
    ipw61s result = (this.internalDate);
    return result;
  }

  public ipw61s fa() {
    ipw61s result = (this.messageFlags);
    return result;
  }

  public void ae(ipw61s value) {
    this.messageFlags = value != null ? value : ipw61bp.d;
  }

  public ipw61s ez() {
    ipw61s result = (this.messageFrom);
    return result;
  }

  public ipw61s f3() {
    ipw61s result = (this.messageHeaders);
    return result;
  }

  public void x(ipw61s value) {
    this.messageHeaders = ipw61b2.v(value);
  }

  public ipw61s ey() {
    ipw61s result = (this.messageNumber);
    return result;
  }

  public ipw61s en() {
    ipw61s result = (this.inReplyTo);
    return result;
  }

  public ipw61s ex() {
    ipw61s result = (this.messageId);
    return result;
  }

  public ipw61s fg() {
    ipw61s result = (this.replyTo);
    return result;
  }

  public ipw61s fn() {
    ipw61s result = (this.messageSender);
    return result;
  }

  public ipw61s ek() {
    ipw61s result = (this.messageSet);
    return result;
  }

  public void ab(ipw61s value) {
    this.messageSet = value != null ? value : ipw61bp.d;
  }

  public int ft() {
    int result = (this.messageSize);
    return result;
  }

  public ipw61s fb() {
    ipw61s result = (this.messageSubject);
    return result;
  }

  public ipw61s ep() {
    ipw61s result = (this.messageText);
    return result;
  }

  public void ac(ipw61s value) {
    this.messageText = value != null ? value : ipw61bp.d;
  }

  public ipw61s cy(int index) {
    try {
      return ((ipw61s)this.toList.b(index));
    } catch(Exception) {
      return (ipw61s.e(""));
    }
  }

  /// <summary>
  /// True makes partEncoding non-null, which turns on automatic part decoding; false sets it to
  /// null.
  /// </summary>
  public void ce(bool value) {
    this.partEncoding = value ? ipw61bp.d : null;
  }

  public bool ev() {
    bool result = (!(this.partEncoding == null));
    return result;
  }

  public ipw61s e8() {
    ipw61s result = (this.partId);
    return result;
  }

  public void aj(ipw61s value) {
    this.partId = value != null ? value : ipw61bp.d;
  }

  public ipw61s er() {
    ipw61s result = (this.password);
    return result;
  }

  public void ag(ipw61s value) {
    this.password = value != null ? value : ipw61bp.d;
  }

  public int e0() {
    int result = (this.recentCount);
    return result;
  }

  public ipw61s fk() {
    ipw61s result = (this.searchCriteria);
    return result;
  }

  public void am(ipw61s value) {
    this.searchCriteria = value != null ? value : ipw61bp.d;
  }

  public ipw61s fp() {
    ipw61s result = (this.sortCriteria);
    return result;
  }

  public void ah(ipw61s value) {
    this.sortCriteria = value != null ? value : ipw61bp.d;
  }

  public bool fo() {
    bool result = (this.useUids);
    return result;
  }

  public void cg(bool value) {
    this.useUids = value;
  }

  public ipw61s fe() {
    ipw61s result = (this.user);
    return result;
  }

  /// <summary>
  /// Wraps a user name that has a space after its first character in double quotes, adding only the
  /// quote missing at either end, so LOGIN sends it as one argument. Example: my user becomes "my
  /// user".
  /// </summary>
  public void ad(ipw61s value) {
    if (value.x(' ') > 0) {
      if (!value.k("\"")) {
        value = ipw61s.l(ipw61s.e("\""),value);
      }
      if (!value.f("\"")) {
        value = ipw61s.l(value,ipw61s.e("\""));
      }
    }
    this.user = value != null ? value : ipw61bp.d;
  }

  /// <summary>
  /// Reads one reply line and, while it ends with "}", takes the number after the last "{" as the
  /// byte count of a literal that follows. It calls ds with that count and d7 with ipw61bp.b, reads
  /// the literal, restores ipw61bp.k and the earlier g2 value, then reads the rest of the line,
  /// joining the pieces with ipw61bp.g into base.f. Example: "* 4 FETCH (BODY[] {120}" reads 120
  /// bytes, then the remaining line such as ")".
  /// </summary>
  internal override void bj() {
    base.bj();
    if (!base.f.f("}")) 
      return;
    j2cs.ipw61r response = new j2cs.ipw61r(ipw61s.c(base.f));
    while(base.f.f("}")) {
      response.i(ipw61s.c(ipw61bp.g));
      int literalLength = ipw61z.w(ipw61s.e(base.f.d(base.f.w('{') + 1,base.f.s() - 1)));
      int previousLength = this.g2();
      this.ds(literalLength);
      this.d7(ipw61bp.b);
      base.bj();
      response.i(ipw61s.c(base.f));
      this.d7(ipw61bp.k);
      this.ds(previousLength);
      base.bj();
      response.i(ipw61s.c(base.f));
    }
    base.f = response.g();
  }

  /// <summary>
  /// Parses decimal text; text that is not a number gives 0, while a number beyond Int32 range
  /// throws OverflowException, which is not caught here.
  /// </summary>
  internal static int w(ipw61s text) {
    try {
      return (Int32.Parse(ipw61s.c(text)));
    } catch(FormatException) {
      return (0);
    }
  }

  /// <summary>
  /// Walks alternating name and value tokens and returns the value paired with NAME, or an empty
  /// value when none matches. Example: CHARSET us-ascii NAME a.txt returns a.txt.
  /// </summary>
  private ipw61s GetNameParameter(ipw61s parameters) {
    ipw61dd tokens = new ipw61dd(parameters);
    while(tokens.e()) {
      ipw61s name = tokens.d();
      ipw61s value = tokens.d();
      if (name.i("NAME")) {
        return (value);
      }
    }
    return (ipw61s.e(""));
  }

  /// <summary>
  /// Handles untagged replies to SELECT, EXAMINE and NOOP: after skipping "*" it reads two tokens.
  /// "* FLAGS (...)" sets mailboxFlags, "* 23 EXISTS" sets messageCount to 23, "* 5 RECENT" sets
  /// recentCount, and an OK line is searched for UIDVALIDITY only while tracking is on.
  /// </summary>
  private void ParseMailboxResponse() {
    ipw61dd tokens;
    ipw61s first;
    ipw61s second;
    tokens = new ipw61dd(base.f);
    tokens.d();
    first = tokens.d();
    second = tokens.d();
    if (first.i("FLAGS")) {
      this.mailboxFlags = second;
    } else  
    if (second.i("EXISTS")) {
      this.messageCount = ipw61z.w(first);
    } else  
    if (second.i("RECENT")) {
      this.recentCount = ipw61z.w(first);
    } else  
    if (this.uidValidity != null && first.i("OK")) {
      // Takes the text after "uidvalidity" in base.f.t() up to the next "]" in base.f, trimmed;
      // when either marker is missing it returns without changing the field.
      int start = base.f.t().IndexOf("uidvalidity");
      if (start == -1) 
        return;
      start = start + "uidvalidity".Length;
      int end = base.f.n("]",start);
      if (end == -1) 
        return;
      this.uidValidity = ipw61s.e(base.f.d(start,end).Trim());
    }
  }

  /// <summary>
  /// LIST and LSUB lines read as * LIST (flags) delimiter name; the two leading tokens are skipped
  /// and the rest go to js. Count lines are consumed first so they are not reported as mailboxes.
  /// </summary>
  private void ParseListResponse() {
    if (this.ParseCountResponse()) 
      return;
    ipw61dd tokens;
    ipw61s flags;
    ipw61s delimiter;
    ipw61s name;
    tokens = new ipw61dd(base.f);
    tokens.d();
    tokens.d();
    flags = tokens.d();
    delimiter = tokens.d();
    name = tokens.d();
    this.js(name,delimiter,flags);
  }

  /// <summary>
  /// Turns one envelope address (name, route, mailbox, host) into name &lt;mailbox@host&gt;. A NIL
  /// name is left out with its trailing space, the route token is skipped, and the name passes
  /// through q.ab first.
  /// </summary>
  private ipw61s FormatAddress(ipw61s address) {
    ipw61dd tokens = new ipw61dd(address,true);
    j2cs.ipw61r text = new j2cs.ipw61r();
    ipw61s personalName = tokens.d();
    if (!personalName.i("NIL")) {
      text.i(ipw61s.c(ipw61s.l((this.q).ab(personalName),ipw61s.e(" "))));
    }
    tokens.d();
    text.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"),tokens.d()),ipw61s.e("@")),tokens.d()),ipw61s.e(">"))));
    ipw61s result = (text.g());
    return (result);
  }

  /// <summary>
  /// Joins every address of an envelope list with ", "; NIL or () gives an empty value. The loop
  /// ends at the first zero-length token.
  /// </summary>
  private ipw61s FormatAddressList(ipw61s addresses) {
    if (addresses.i("NIL") || addresses.g("()")) {
      return (ipw61s.e(""));
    }
    ipw61dd tokens;
    ipw61s address;
    j2cs.ipw61r text;
    tokens = new ipw61dd(addresses,true);
    address = tokens.b(false);
    text = new j2cs.ipw61r(ipw61s.c(this.FormatAddress(address)));
    while((address = tokens.b(false)).s() > 0) {
      text.i(", ").i(ipw61s.c((this.FormatAddress(address))));
    }
    return (text.g());
  }

  /// <summary>
  /// Same walk as FormatAddressList, but keeps each formatted address as its own list entry; used
  /// for To, Cc and Bcc.
  /// </summary>
  private ipw61o ParseAddressList(ipw61s addresses) {
    ipw61o list = new ipw61o();
    if (addresses.i("NIL") || addresses.g("()")) {
      return (list);
    }
    ipw61dd tokens;
    ipw61s address;
    tokens = new ipw61dd(addresses,true);
    address = tokens.b(false);
    list.q((this.FormatAddress(address)));
    while((address = tokens.b(false)).s() > 0) {
      list.q((this.FormatAddress(address)));
    }
    return (list);
  }

  /// <summary>
  /// Reads envelope fields in IMAP order: date, subject, from, sender, reply-to, to, cc, bcc,
  /// in-reply-to, message-id. NIL in a single-value field becomes empty, and the subject is checked
  /// for NIL after q.ab.
  /// </summary>
  private void ParseEnvelope(ipw61s envelope) {
    ipw61dd tokens = new ipw61dd(envelope,true);
    this.messageDate = tokens.d();
    if (this.messageDate.g("NIL")) {
      this.messageDate = ipw61s.e("");
    }
    this.messageSubject = (this.q).ab(tokens.d());
    if (this.messageSubject.g("NIL")) {
      this.messageSubject = ipw61s.e("");
    }
    this.messageFrom = this.FormatAddressList(tokens.b(false));
    this.messageSender = this.FormatAddressList(tokens.b(false));
    this.replyTo = this.FormatAddressList(tokens.b(false));
    this.toList = this.ParseAddressList(tokens.b(false));
    this.ccList = this.ParseAddressList(tokens.b(false));
    this.bccList = this.ParseAddressList(tokens.b(false));
    this.inReplyTo = tokens.d();
    if (this.inReplyTo.g("NIL")) {
      this.inReplyTo = ipw61s.e("");
    }
    this.messageId = tokens.d();
    if (this.messageId.g("NIL")) {
      this.messageId = ipw61s.e("");
    }
  }

  /// <summary>
  /// Consumes "* n EXISTS" and "* n RECENT" lines, which can arrive during any command. It updates
  /// the counts and returns true so the caller skips its own parse.
  /// </summary>
  private bool ParseCountResponse() {
    ipw61dd tokens;
    ipw61s first;
    ipw61s second;
    tokens = new ipw61dd(base.f);
    tokens.d();
    first = tokens.d();
    second = tokens.d();
    if (second.i("EXISTS")) {
      this.messageCount = ipw61z.w(first);
      return (true);
    } else  
    if (second.i("RECENT")) {
      this.recentCount = ipw61z.w(first);
      return (true);
    } else {
      return (false);
    };
  }

  /// <summary>
  /// A structure that opens with a nested list is multipart: contentType becomes multipart/ plus
  /// the subtype built from tokens.c() through ipw61dd.f, and the parenthesized parts are numbered
  /// 1, 2, ... for ParseBodyPart. Otherwise it is a single part: type/subtype, parameters, three
  /// skipped fields (id, description, encoding) and the size, which replaces messageSize.
  /// </summary>
  private void ParseBodyStructure(ipw61s structure) {
    ipw61dd tokens = new ipw61dd(structure,true);
    ipw61s part = tokens.b(false);
    if (part.k(ipw61s.c(ipw61z.e))) {
      j2cs.ipw61r subtypeText = new j2cs.ipw61r();
      ipw61dd.f(tokens.c(),0,subtypeText);
      ipw61s subtype = subtypeText.g();
      this.contentType = ipw61s.l(ipw61s.e("multipart/"),subtype);
      int partNumber = 1;
      while(part.k(ipw61s.c(ipw61z.e))) {
        this.ParseBodyPart(part,ipw61s.e("" + partNumber++),subtype);
        part = tokens.b(false);
      }
    } else {
      this.contentType = ipw61s.l(ipw61s.l(part,ipw61s.e("/")),tokens.d());
      this.bodyParameters = tokens.d();
      tokens.d();
      tokens.d();
      tokens.d();
      this.messageSize = ipw61z.w(tokens.d());
    }
  }

  /// <summary>
  /// Reports one body part, recursing through nested multiparts. A child path is the parent path, a
  /// dot and a 1-based index, so the second child of part 3 is 3.2; an empty parent path gives just
  /// the index.
  /// </summary>
  private void ParseBodyPart(ipw61s structure,ipw61s partPath,ipw61s multipartType) {
    ipw61dd tokens = new ipw61dd(structure,true);
    ipw61s part = tokens.b(false);
    if (part.k(ipw61s.c(ipw61z.e))) {
      ipw61s subtype = tokens.c();
      int index = 1;
      while(part.k(ipw61s.c(ipw61z.e))) {
        ipw61s prefix = partPath.s() != 0 ? ipw61s.l(partPath,ipw61s.e(".")) : partPath;
        this.ParseBodyPart(part,ipw61s.e("" + ipw61s.c(prefix) + index++),subtype);
        part = tokens.b(false);
      }
    } else {
      // Single-part fields in order: type, subtype, parameters, id, description, encoding, size.
      ipw61s type = ipw61s.e("" + part.t() + '/' + tokens.d().t());
      ipw61s parameters = tokens.d();
      tokens.d();
      tokens.d();
      ipw61s encoding = tokens.d();
      int size = ipw61z.w(tokens.d());
      // An attached message is reported first; then its envelope token is skipped and its own
      // structure parsed. A single-part inner body (second character not "(") gets path plus ".1",
      // as in 2.1 for part 2, while a multipart keeps the path because its children add their own
      // index.
      if (type.i("message/rfc822")) {
        this.jm(partPath,size,type,ipw61s.e(""),encoding,parameters,multipartType);
        tokens.d();
        ipw61s nested = tokens.b(false);
        if (nested.s() == 0) 
          return;
        ipw61s nestedPath;
        if (nested.s() > 1 && nested.p(1) != ipw61z.e.p(0)) {
          nestedPath = ipw61s.l(partPath,ipw61s.e(".1"));
        } else {
          nestedPath = partPath;
        }
        this.ParseBodyPart(nested,nestedPath,ipw61s.e(""));
      } else {
        ipw61s parameterList = ipw61s.e("");
        try {
          // Strips the outer parentheses from the parameter list; a list too short to strip leaves
          // parameterList empty.
          parameterList = ipw61s.e((parameters).d(1,(parameters).s() - 1));
        } catch(Exception) {
        }
        ipw61s name = (this.GetNameParameter(parameterList));
        this.jn(partPath,size,type,name,encoding,parameters,multipartType);
      }
    }
  }

  /// <summary>
  /// Clears every per-message field first, so a message whose reply lacks an item does not show the
  /// previous message's value.
  /// </summary>
  private void ParseFetchResponse() {
    this.messageSubject = ipw61s.e("");
    this.contentType = ipw61s.e("");
    this.bodyParameters = ipw61s.e("");
    this.messageNumber = this.inReplyTo = ipw61s.e("");
    this.messageId = ipw61s.e("");
    this.messageFlags = ipw61s.e("");
    this.messageFrom = ipw61s.e("");
    this.messageSender = ipw61s.e("");
    this.replyTo = ipw61s.e("");
    this.messageDate = ipw61s.e("");
    this.internalDate = ipw61s.e("");
    this.messageText = ipw61s.e("");
    this.messageHeaders = ipw61s.e("");
    this.messageSize = 0;
    this.ccList = new ipw61o();
    this.bccList = new ipw61o();
    this.toList = new ipw61o();
    if (this.ParseCountResponse()) 
      return;
    ipw61dd tokens;
    ipw61s item;
    // Reply shape * n FETCH (item value ...): n becomes messageNumber and the parenthesized list
    // is walked as item/value pairs.
    tokens = new ipw61dd(base.f);
    tokens.d();
    this.messageNumber = tokens.d();
    tokens.d();
    tokens = new ipw61dd(tokens.b(false),true);
    while((item = tokens.d()).s() > 0) {
      ipw61s value = tokens.b(false);
      // With UIDs in use or requested, the UID item replaces the sequence number in messageNumber.
      if (this.useUids || this.retrieveUid) {
        if (item.i("UID")) {
          this.messageNumber = value;
          continue;
        }
      }
      if (item.i("FLAGS")) {
        this.messageFlags = value.g("NIL") ? ipw61bp.d : value;
      } else  
      if (item.i("INTERNALDATE")) {
        this.internalDate = value.g("NIL") ? ipw61bp.d : value;
      } else  
      if (item.i("RFC822.SIZE")) {
        this.messageSize = ipw61z.w(value);
      } else  
      if (item.i("ENVELOPE")) {
        this.ParseEnvelope(value);
      } else  
      if (item.i("BODY") || item.i("BODYSTRUCTURE")) {
        // Structure is not parsed for fetches made by a search (mode 29), so only the summary
        // reaches jo.
        if (this.actionMode != 29) {
          this.ParseBodyStructure(value);
        }
      };
    };
    this.jo(this.messageNumber,this.messageSubject,this.messageDate,this.messageFrom,this.messageFlags,this.messageSize);
  }

  /// <summary>
  /// Handles header fetches: the UID item sets messageNumber when retrieveUid is on, and the BODY
  /// or RFC822 item becomes messageHeaders through ipw61b2.v.
  /// </summary>
  private void ParseHeaderResponse() {
    if (this.ParseCountResponse()) 
      return;
    ipw61dd tokens;
    ipw61s item;
    tokens = new ipw61dd(base.f);
    tokens.d();
    tokens.d();
    tokens.d();
    tokens = new ipw61dd(tokens.b(false),true);
    while((item = ipw61s.e(tokens.d().v())).s() > 0) {
      ipw61s value = tokens.b(false);
      if (this.retrieveUid && item.g("UID")) {
        this.messageNumber = value;
      } else  
      if (item.k("BODY") || item.k("RFC822")) {
        this.messageHeaders = ipw61b2.v(value);
      }
    }
  }

  /// <summary>
  /// Handles text and part fetches. The BODY or RFC822 value, with ipw61bp.g appended, becomes
  /// bytes through q.z; those are decoded when partEncoding names quoted-printable or base64,
  /// written through jf when base.g is non-empty, then stored in messageText and reported through
  /// ge, h8 and f2.
  /// </summary>
  private void ParseTextResponse() {
    if (this.ParseCountResponse()) 
      return;
    ipw61dd tokens;
    tokens = new ipw61dd(base.f);
    tokens.d();
    tokens.d();
    tokens.d();
    tokens = new ipw61dd(tokens.b(false),true);
    ipw61s item;
    byte[] data = ipw61bp.b;
    while((item = ipw61s.e(tokens.d().v())).s() > 0) {
      ipw61s value = tokens.b(false);
      if (this.retrieveUid && item.g("UID")) {
        this.messageNumber = value;
      } else  
      if (item.k("BODY") || item.k("RFC822")) {
        data = (this.q).z(ipw61s.l(value,ipw61bp.g));
      }
    }
    this.messageText = ipw61bp.d;
    this.ge();
    try {
      // No decoding happens while auto-decoding is off or the recorded encoding is empty; 7bit,
      // 8bit and binary pass unchanged, and any other name raises error 317.
      if (this.partEncoding != null && this.partEncoding.s() != 0) {
        if (this.partEncoding.i("quoted-printable")) {
          data = ipw61b2.al(2,data);
        } else  
        if (this.partEncoding.i("base64")) {
          data = ipw61b2.al(1,data);
        } else  
        if (!this.partEncoding.i("7bit") && !this.partEncoding.i("8bit") && !this.partEncoding.i("binary")) {
          throw new ipw61cw(317,ipw61s.l(ipw61s.l(ipw61s.e("Unknown content encoding. ["),this.partEncoding),ipw61s.e("].")));
        }
      }
    } catch(ipw61bn error) {
      this.de(error);
      ((ipw61b6)this).a = error;
      return;
    }
    if (base.g.s() > 0) {
      try {
        this.jb(0L);
        this.jf(data,ipw61bp.b);
      } catch(ipw61bn writeError) {
        this.n(writeError);
        this.de(writeError);
      }
    }
    this.messageText = (this.q).l(data);
    this.h8((this.messageText).s(),this.messageText);
    this.f2();
    this.gl();
  }

  /// <summary>
  /// Handles * ACL mailbox id rights id rights ...: each id and rights pair raises jr with the
  /// mailbox name.
  /// </summary>
  private void ParseAclResponse() {
    if (this.ParseCountResponse()) 
      return;
    ipw61dd tokens;
    ipw61s mailboxName;
    ipw61s identifier;
    ipw61s rights;
    tokens = new ipw61dd(base.f);
    tokens.d();
    tokens.d();
    mailboxName = tokens.d();
    identifier = ipw61s.e("");
    rights = ipw61s.e("");
    while(tokens.e()) {
      identifier = tokens.d();
      rights = tokens.d();
      this.jr(mailboxName,identifier,rights);
    }
  }

  /// <summary>
  /// Sends one tagged command and reads replies until the line for its tag. Null arguments are left
  /// out, zero-length ones are sent as "", and a literal is announced as {length} and sent after
  /// the line. The tagged reply must carry OK after the tag, or error 311 is thrown with the
  /// server's line.
  /// </summary>
  private void SendCommand(ipw61s command,ipw61s argument1,ipw61s argument2,ipw61s literal) {
    j2cs.ipw61r line;
    ipw61s tag;
    line = new j2cs.ipw61r();
    tag = ipw61b2.n(this.tagCounter = this.tagCounter + 1);
    line.i(ipw61s.c(tag)).a(' ');
    line.i(ipw61s.c(command));
    if (argument1 != null) {
      line.i(" ").i(ipw61s.c(argument1.s() > 0 ? argument1 : ipw61s.e("\"\"")));
    }
    if (argument2 != null) {
      line.i(" ").i(ipw61s.c(argument2.s() > 0 ? argument2 : ipw61s.e("\"\"")));
    }
    if (literal != null) {
      line.i(" {").j(literal.s()).i("}");
    }
    ipw61s trailLine = line.g();
    // The traced copy of a LOGIN line shows the user but puts asterisks in place of the password;
    // the line sent is unchanged.
    if (command.g("LOGIN") && argument1 != null && argument2 != null) {
      trailLine = ipw61s.e(ipw61s.c(tag) + " LOGIN " + ipw61s.c(argument1) + " ********");
    }
    this.h9(0,trailLine);
    this.ht(line.g(),ipw61bp.g);
    // Sends the announced literal: base.f is traced, then the literal is traced, written through
    // bk and followed by d4(ipw61bp.k).
    if (literal != null) {
      this.h9(1,base.f);
      this.h9(0,literal);
      this.bk(literal);
      this.d4(ipw61bp.k);
    }
    // Each pass inspects base.f and only then reads the next line with bj, so the first line
    // inspected is whatever base.f holds after the sends above.
    while(true) {
      this.h9(1,base.f);
      // Untagged lines go to the parser chosen by actionMode, then currentAction; actions with no
      // parser here, such as CREATE or raw commands, only trace them.
      if (base.f.k("*")) {
        // During SortMessageSet the numbers in the reply become messageSet with commas: "* SORT 5
        // 2 7" gives 5,2,7. This test comes before the action tests, so the outer action's parser
        // never sees sort replies.
        if (this.actionMode == 30) {
          this.ab(ipw61s.e(base.f.k("* SORT ") ? base.f.o(7).Replace(' ',',') : ""));
        } else  
        if (this.currentAction == 1) {
          this.ParseMailboxResponse();
        } else  
        if (this.currentAction == 4) {
          this.ParseMailboxResponse();
        } else  
        if (this.currentAction == 5) {
          this.ParseMailboxResponse();
        } else  
        if (this.currentAction == 9) {
          // Inside a search, mode 29 means the line answers one of the per-match FETCH commands;
          // otherwise it is the SEARCH result kept for splitting.
          if (this.actionMode == 29) {
            this.ParseFetchResponse();
          } else {
            this.searchResponse = base.f;
          }
        } else  
        if (this.currentAction == 15 || this.currentAction == 16) {
          this.ParseListResponse();
        } else  
        if (this.currentAction == 19) {
          this.ParseFetchResponse();
        } else  
        if (this.currentAction == 20) {
          this.ParseHeaderResponse();
        } else  
        if (this.currentAction == 21 || this.currentAction == 22) {
          this.ParseTextResponse();
        } else  
        if (this.currentAction == 31) {
          this.ParseAclResponse();
        };
      } else  
      if (base.f.k("+")) {
        // A continuation line ends the loop only during login (action 2), so the CRAM-MD5 code can
        // answer the challenge; for other actions reading goes on.
        if (this.currentAction == 2) 
          break;
      } else  
      if (base.f.k(ipw61s.c(tag))) {
        if (!base.f.k(ipw61s.c(ipw61s.l(tag,ipw61s.e(" OK "))))) 
          throw new ipw61cw(311,ipw61s.l(ipw61s.l(ipw61s.e("IMAP protocol error. "),base.f),ipw61s.e(".")));
        break;
      };
      this.bj();
    }
  }

  private void SendCommand(ipw61s command) {
    this.SendCommand(command,null,null,null);
  }

  private void SendCommand(ipw61s command,ipw61s argument) {
    this.SendCommand(command,argument,null,null);
  }

  private void SendCommand(ipw61s command,ipw61s argument1,ipw61s argument2) {
    this.SendCommand(command,argument1,argument2,null);
  }

  /// <summary>
  /// Throws error 314 unless a mailbox has been selected or examined.
  /// </summary>
  internal void eu() {
    if (!this.mailboxSelected) 
      throw new ipw61cw(314);
  }

  /// <summary>
  /// Applies sortCriteria first, which replaces messageSet with the sorted numbers, then requires a
  /// non-empty messageSet (error 315).
  /// </summary>
  private void CheckMessageSet() {
    if (this.sortCriteria.s() > 0) {
      this.SortMessageSet();
    }
    if (this.messageSet.s() == 0) 
      throw new ipw61cw(315,ipw61s.e("MessageSet cannot be empty for this Action."));
  }

  /// <summary>
  /// Example: \Seen becomes (\Seen); a value already starting with "(" is returned as is.
  /// </summary>
  private ipw61s Parenthesize(ipw61s value) {
    if (value.k(ipw61s.c(ipw61z.e))) {
      return (value);
    }
    return (ipw61s.l(ipw61s.l(ipw61z.e,value),ipw61z.f));
  }

  /// <summary>
  /// True when no action is running.
  /// </summary>
  public bool gb() {
    return (this.currentAction == 0);
  }

  public void cu(int action) {
    this.RunAction(action);
  }

  /// <summary>
  /// Runs one action code; code 0 only calls cy. Other codes are checked and claimed between
  /// ipw61g.d(this.s) and ipw61g.c(this.s): error 312 if an action is already running, then e6,
  /// then a login (code 2) when f5() is false, except for codes 2 and 3. The command work runs
  /// outside that pair, and the finally block resets the state and throws any stored error.
  /// </summary>
  private void RunAction(int action) {
    if (action == 0) {
      this.cy();
      return;
    }
    ipw61g.d(this.s);
    try {
      if (this.currentAction != 0) 
        throw new ipw61cw(312);
      this.e6();
      // The nested RunAction(2) runs while currentAction is still 0, so its own claim succeeds and
      // its finally clears the state before this action is set.
      if (!this.f5() && action != 2 && action != 3) {
        this.RunAction(2);
      }
      this.currentAction = action;
      this.actionMode = 0;
    }
    finally {
      ipw61g.c(this.s);
    }
    try {
      ipw61dd tokens;
      ipw61s number = ipw61s.e("");
      ipw61s literal;
      ipw61s challenge;
      ipw61s reply;
      ipw61s items;
      ipw61s fetchCommand;
      try {
        switch(action) {
          case 1:
          this.SendCommand(ipw61s.e("NOOP"));
          break;

          case 2:
          // A new connection clears connectionFlag and mailboxSelected, connects through gm and
          // reads the server greeting with bj before logging in.
          if (!this.f5()) {
            this.h9(2,ipw61s.e("Connecting to IMAP server."));
            this.connectionFlag = false;
            this.mailboxSelected = false;
            this.gm();
            this.bj();
            this.h9(1,base.f);
          }
          // base.k picks the login method: 0 sends LOGIN with user and password, 1 runs CRAM-MD5;
          // other values send nothing.
          switch(base.k) {
            case 0:
            this.SendCommand(ipw61s.e("LOGIN"),this.user,this.password);
            break;

            case 1:
            this.SendCommand(ipw61s.e("AUTHENTICATE CRAM-MD5"));
            // SendCommand stopped at the + line; the text after its first space goes through
            // ipw61b2.t and, with user and password, into jh to form the reply. The reply carries
            // no tag, so the next line is checked against the last tag number directly.
            challenge = ipw61s.e(base.f.o(base.f.j(" ") + 1));
            reply = new ipw61s(this.jh(ipw61b2.t(challenge),this.user,this.password));
            this.h9(0,reply);
            this.ht(reply,ipw61bp.g);
            this.h9(1,base.f);
            if (!base.f.k("" + this.tagCounter + " OK ")) 
              throw new ipw61cw(311,ipw61s.l(ipw61s.l(ipw61s.e("IMAP protocol error. "),base.f),ipw61s.e(".")));
            break;

          } // switch
          break;

          case 3:
          if (this.f5()) {
            this.SendCommand(ipw61s.e("LOGOUT"));
            this.h9(2,ipw61s.e("Forcing disconnection from IMAP server."));
            this.ch(false);
          }
          break;

          case 4:
          this.mailboxFlags = ipw61s.e("");
          this.recentCount = this.messageCount = 0;
          // A tracked UIDVALIDITY is reset before SELECT so a mailbox without one does not keep
          // the previous mailbox's value.
          if (this.uidValidity != null) {
            this.uidValidity = ipw61bp.d;
          }
          this.SendCommand(ipw61s.e("SELECT"),ipw61dd.a(this.mailbox));
          this.mailboxSelected = true;
          break;

          case 5:
          this.mailboxFlags = ipw61s.e("");
          this.recentCount = this.messageCount = 0;
          this.SendCommand(ipw61s.e("EXAMINE"),ipw61dd.a(this.mailbox));
          this.mailboxSelected = true;
          break;

          case 6:
          this.SendCommand(ipw61s.e("CREATE"),ipw61dd.a(this.mailbox));
          break;

          case 7:
          this.SendCommand(ipw61s.e("DELETE"),ipw61dd.a(this.mailbox));
          break;

          case 8:
          this.SendCommand(ipw61s.e("RENAME"),ipw61dd.a(this.mailbox),ipw61dd.a(this.newMailboxName));
          break;

          case 9:
          this.eu();
          this.searchResponse = ipw61s.e("");
          this.SendCommand(ipw61s.e(this.useUids ? "UID SEARCH" : "SEARCH"),this.searchCriteria);
          if (this.simpleSearch) 
            break;
          // The search line is split after its first two tokens (* and SEARCH), and each number
          // gets its own FETCH FULL in mode 29. Example: "* SEARCH 4 9" sends FETCH 4 FULL, then
          // FETCH 9 FULL, each raising jo through ParseFetchResponse.
          tokens = new ipw61dd(this.searchResponse);
          tokens.d();
          tokens.d();
          this.actionMode = 29;
          fetchCommand = ipw61s.e(this.useUids ? "UID FETCH" : "FETCH");
          while((number = tokens.d()).s() > 0) {
            this.SendCommand(fetchCommand,number,ipw61s.e("FULL"));
          }
          break;

          case 10:
          this.eu();
          // The APPEND literal is the headers, ipw61bp.g and the text, or the text alone when
          // there are no headers; flags are sent parenthesized, or left out when empty.
          literal = ipw61s.l(this.messageHeaders.s() > 0 ? ipw61s.l(this.messageHeaders,ipw61bp.g) : ipw61bp.d,this.messageText);
          this.SendCommand(ipw61s.e("APPEND"),ipw61dd.a(this.mailbox),(this.messageFlags).s() > 0 ? this.Parenthesize(this.messageFlags) : null,literal);
          break;

          case 11:
          this.eu();
          this.CheckMessageSet();
          this.SendCommand(ipw61s.e(this.useUids ? "UID COPY" : "COPY"),this.messageSet,ipw61dd.a(this.mailbox));
          break;

          // Copies to mailbox, then marks the originals \Deleted; they remain in the source until
          // an EXPUNGE (action 13).
          case 26:
          this.eu();
          this.CheckMessageSet();
          this.SendCommand(ipw61s.e(this.useUids ? "UID COPY" : "COPY"),this.messageSet,ipw61dd.a(this.mailbox));
          this.SendCommand(ipw61s.e(this.useUids ? "UID STORE" : "STORE"),this.messageSet,ipw61s.e("+FLAGS (\\Deleted)"));
          break;

          case 27:
          this.eu();
          this.CheckMessageSet();
          this.SendCommand(ipw61s.e(this.useUids ? "UID STORE" : "STORE"),this.messageSet,ipw61s.e("+FLAGS (\\Deleted)"));
          break;

          case 12:
          this.eu();
          this.SendCommand(ipw61s.e("CHECK"));
          break;

          case 13:
          this.eu();
          this.SendCommand(ipw61s.e("EXPUNGE"));
          break;

          case 14:
          this.eu();
          this.SendCommand(ipw61s.e("CLOSE"));
          break;

          case 15:
          this.SendCommand(ipw61s.e("LIST \"\""),ipw61dd.a(this.mailbox));
          break;

          case 16:
          this.SendCommand(ipw61s.e("LSUB \"\""),ipw61dd.a(this.mailbox));
          break;

          case 17:
          this.SendCommand(ipw61s.e("SUBSCRIBE"),ipw61dd.a(this.mailbox));
          break;

          case 18:
          this.SendCommand(ipw61s.e("UNSUBSCRIBE"),ipw61dd.a(this.mailbox));
          break;

          case 19:
          this.eu();
          this.CheckMessageSet();
          // With retrieveUid the items are listed out so UID can be added; otherwise the FULL
          // macro is used.
          items = ipw61s.e(this.retrieveUid ? "(FLAGS INTERNALDATE RFC822.SIZE ENVELOPE BODY UID)" : "FULL");
          this.SendCommand(ipw61s.e(this.useUids ? "UID FETCH" : "FETCH"),this.messageSet,items);
          break;

          case 20:
          this.eu();
          this.CheckMessageSet();
          items = ipw61s.e(this.peekMode ? "BODY.PEEK[HEADER]" : "RFC822.HEADER");
          if (this.retrieveUid) {
            items = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("("),items),ipw61s.e(" UID")),ipw61s.e(")"));
          }
          this.SendCommand(ipw61s.e(this.useUids ? "UID FETCH" : "FETCH"),this.messageSet,items);
          break;

          case 21:
          this.eu();
          this.CheckMessageSet();
          // A range always uses BODY.PEEK[], whatever peekMode says. The suffix is <offset.count>,
          // with a 0-based offset from the 1-based rangeStart and a count of rangeEnd - rangeStart
          // + 1, or 0 when rangeEnd is 0. Example: 1 and 100 give <0.100>; 11 and 20 give <10.10>.
          if (this.rangeStart > 0 || this.rangeEnd > 0) {
            items = ipw61s.e("BODY.PEEK[]<" + (this.rangeStart == 0 ? 0 : (this.rangeStart - 1)) + "." + (this.rangeEnd > 0 ? ((this.rangeEnd - this.rangeStart) + 1) : 0) + ">");
          } else {
            items = ipw61s.e(this.peekMode ? "BODY.PEEK[TEXT]" : "RFC822.TEXT");
          }
          if (this.retrieveUid) {
            items = ipw61s.l(ipw61s.l(ipw61s.e("("),items),ipw61s.e(" UID)"));
          }
          this.SendCommand(ipw61s.e(this.useUids ? "UID FETCH" : "FETCH"),this.messageSet,items);
          break;

          case 22:
          this.eu();
          // Needs a partId and a rangeEnd not below rangeStart. Unlike the other fetches,
          // CheckMessageSet is not called, so sortCriteria is not applied here.
          if (this.partId.s() == 0 || this.rangeEnd < this.rangeStart) 
            throw new ipw61cw(315,ipw61s.e("A valid PartId is required for this Action."));
          // Example: partId 1.2 with peekMode gives BODY.PEEK[1.2]; the range suffix follows the
          // same formula as action 21.
          items = ipw61s.l(ipw61s.l(ipw61s.e("BODY" + (this.peekMode ? ".PEEK" : "") + "["),this.partId),ipw61s.e("]"));
          if (this.rangeStart > 0 || this.rangeEnd > 0) {
            items = ipw61s.l(items,ipw61s.e("<" + (this.rangeStart == 0 ? 0 : (this.rangeStart - 1)) + "." + (this.rangeEnd > 0 ? ((this.rangeEnd - this.rangeStart) + 1) : 0) + ">"));
          }
          this.SendCommand(ipw61s.e(this.useUids ? "UID FETCH" : "FETCH"),this.messageSet,items);
          break;

          case 23:
          this.eu();
          this.CheckMessageSet();
          // Actions 23, 24 and 25 replace, add and remove the flags in messageFlags, using FLAGS,
          // +FLAGS and -FLAGS.
          this.SendCommand(ipw61s.e(this.useUids ? "UID STORE" : "STORE"),this.messageSet,ipw61s.l(ipw61s.e("FLAGS "),this.Parenthesize(this.messageFlags)));
          break;

          case 24:
          this.eu();
          this.CheckMessageSet();
          this.SendCommand(ipw61s.e(this.useUids ? "UID STORE" : "STORE"),this.messageSet,ipw61s.l(ipw61s.e("+FLAGS "),this.Parenthesize(this.messageFlags)));
          break;

          case 25:
          this.eu();
          this.CheckMessageSet();
          this.SendCommand(ipw61s.e(this.useUids ? "UID STORE" : "STORE"),this.messageSet,ipw61s.l(ipw61s.e("-FLAGS "),this.Parenthesize(this.messageFlags)));
          break;

          case 31:
          this.SendCommand(ipw61s.e("GETACL"),ipw61dd.a(this.mailbox));
          break;

          case 32:
          this.SendCommand(ipw61s.e("DELETEACL"),ipw61dd.a(this.mailbox),(this.aclUser));
          break;

          case 33:
          this.SendCommand(ipw61s.e("SETACL"),ipw61dd.a(this.mailbox),ipw61s.l(ipw61s.l((this.aclUser),ipw61s.e(" ")),this.aclRights));
          break;

          case 28:
          this.SendCommand(this.rawCommand);
          break;

        } // switch
      } catch(ipw61bn error) {
        // Protocol and I/O errors go to n; whether the action then fails is decided by the stored
        // error checked in finally.
        this.n(error);
      }
    }
    finally {
      ipw61g.d(this.s);
      try {
        this.currentAction = 0;
        this.f8();
        this.actionMode = 0;
        // A stored error is thrown only after currentAction and actionMode are reset and f8 has
        // run, so the next action can start; for code 201, iz(false,false) is called first and its
        // own errors are dropped.
        if (((ipw61b6)this).a != null) {
          if (((ipw61b6)this).a.b() == 201) {
            try {
              this.iz(false,false);
            } catch(ipw61bn) {
            }
          }
          throw ((ipw61b6)this).a;
        }
      }
      finally {
        ipw61g.c(this.s);
      }
    }
  }

  /// <summary>
  /// Issues SORT in mode 30 so SendCommand writes the result into messageSet. The criteria get
  /// parentheses if missing, the charset is hi() or UTF-8, and the search keys are messageSet, else
  /// searchCriteria, else ALL. Example: criteria DATE with nothing else set sends SORT (DATE) UTF-8
  /// ALL.
  /// </summary>
  private void SortMessageSet() {
    if (this.sortCriteria.s() > 0) {
      this.eu();
      this.searchResponse = ipw61s.e("");
      ipw61s criteria = ipw61s.l(ipw61s.l(ipw61s.e((this.fp()).k("(") ? "" : "("),this.sortCriteria),ipw61s.e((this.fp()).f(")") ? "" : ")"));
      ipw61s charset = this.hi().s() > 0 ? this.hi() : ipw61s.e("UTF-8");
      ipw61s searchKeys = this.ek().s() > 0 ? this.messageSet : this.fk().s() > 0 ? this.fk() : ipw61s.e("ALL");
      this.actionMode = 30;
      this.SendCommand(ipw61s.e(this.useUids ? "UID SORT" : "SORT"),ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(criteria,ipw61s.e(" ")),charset),ipw61s.e(" ")),searchKeys));
      this.actionMode = 0;
    }
  }

  /// <summary>
  /// Records encoding as partEncoding when this part's path equals partId and auto-decoding is on,
  /// for the part fetch that fq runs next; then reports the part through jm.
  /// </summary>
  public void jn(ipw61s partPath,int size,ipw61s type,ipw61s name,ipw61s encoding,ipw61s parameters,ipw61s multipartType) {
    if (this.partId.g(ipw61s.c(partPath)) && this.partEncoding != null) {
      this.partEncoding = encoding;
    }
    this.jm(partPath,size,type,name,encoding,parameters,multipartType);
  }

  /// <summary>
  /// Forwards value1, number and value2 to the owner; value3 is not passed on.
  /// </summary>
  public override void db(ipw61s value1,int number,ipw61s value2,ipw61s value3) {
    if (this.az != null) {
      this.az.ci(value1,number,value2);
    }
  }

  /// <summary>
  /// Trace hook; the calls in this class pass 0 for lines sent, 1 for lines received and 2 for
  /// status notes.
  /// </summary>
  public virtual void h9(int direction,ipw61s text) {
    if (this.az != null) {
      this.az.cj(direction,text);
    }
  }

  public void jr(ipw61s mailboxName,ipw61s identifier,ipw61s rights) {
    if (this.az != null) {
      this.az.ci(mailboxName,identifier,rights);
    }
  }

  public virtual void js(ipw61s name,ipw61s delimiter,ipw61s flags) {
    if (this.az != null) {
      this.az.cj(name,delimiter,flags);
    }
  }

  public virtual void jo(ipw61s number,ipw61s subject,ipw61s date,ipw61s from,ipw61s flags,int size) {
    if (this.az != null) {
      this.az.ci(number,subject,date,from,flags,size);
    }
  }

  public virtual void jm(ipw61s partPath,int size,ipw61s type,ipw61s name,ipw61s encoding,ipw61s parameters,ipw61s multipartType) {
    if (this.az != null) {
      this.az.ci(partPath,size,type,name,encoding,parameters,multipartType);
    }
  }

  public virtual void ge() {
    if (this.az != null) {
      this.az.cj();
    }
  }

  /// <summary>
  /// Reports the decoded text and its length, widened to long.
  /// </summary>
  public virtual void h8(int length,ipw61s text) {
    if (this.az != null) {
      this.az.ci((long)length,text);
    }
  }

  public virtual void f2() {
    if (this.az != null) {
      this.az.ci();
    }
  }

  /// <summary>
  /// Reports the error's b() code and da() text to the owner.
  /// </summary>
  public override void de(ipw61bn error) {
    if (this.az != null) {
      this.az.ci(error.b(),error.da());
    }
  }
}
}
