/*
 * Builds a SOAP request envelope from a method name, method URI, namespace list and parameter
 * lists, sends it through the inherited HTTP machinery, and parses the response back into the same
 * parameter lists. The public wrappers map to numbered actions that DoAction runs. DoAction
 * rejects a call that overlaps a running action, runs the steps for the chosen action and then
 * clears the busy marker. Action 1 chains ev (build), the send step and es (parse); actions 3, 4
 * and 5 run those steps one at a time, and action 2 resets the body, parser and parameters.
 * Transfer callbacks from the base class are passed to an optional event sink taken from the host.
 */
namespace nsoftware.core {
using System;
using System.Windows.Forms;

using nsoftware.core.j2cs;

internal class ipw61aw : ipw61am {
  /// <summary>
  /// These defaults fill namespace slot 0 at construction, and ev falls back to them when the
  /// namespace lists are empty.
  /// </summary>
  private static ipw61s defaultEnvelopePrefix = ipw61s.e("SOAP-ENV");
  private static ipw61s defaultEnvelopeUri = ipw61s.e("http://schemas.xmlsoap.org/soap/envelope/");
  private static ipw61s defaultEncodingStyle = ipw61s.e("http://schemas.xmlsoap.org/soap/encoding/");

  private ipw61d4 xml;
  private ipw61cd eventSink;
  /// <summary>
  /// Nonzero while DoAction runs an action; a second call in that window fails with code 168.
  /// </summary>
  private int activeAction = 0;
  private int option = 0;
  /// <summary>
  /// Parallel lists that c1 keeps at equal length. Index 0 holds the envelope prefix and URI, and
  /// later entries become extra attributes on the Envelope element.
  /// </summary>
  private ipw61o namespacePrefixes = new ipw61o();
  private ipw61o namespaceUris = new ipw61o();
  private ipw61s encodingStyle = defaultEncodingStyle;
  private ipw61s soapHeader = ipw61s.e("");
  private ipw61s methodName = ipw61s.e("");
  private ipw61s methodUri = ipw61s.e("");
  private ipw61s soapAction = ipw61s.e("");
  /// <summary>
  /// Parallel parameter lists. Before a request, slot 0 is a placeholder that ev skips, and entries
  /// start at 1. After es parses a response, slot 0 holds the first child of the response method
  /// element, which en reads.
  /// </summary>
  private ipw61o paramNames = new ipw61o();
  private ipw61o paramValues = new ipw61o();
  private ipw61o paramAttributes = new ipw61o();
  /// <summary>
  /// Prefix written on the method element; it is changed through the MethodNamespacePrefix setting,
  /// and an empty value drops the prefix.
  /// </summary>
  private ipw61s methodNamespacePrefix = ipw61s.e("m");

  /// <summary>
  /// c5(0) leaves each parameter list with only the reserved slot 0, and an error while configuring
  /// the parser is ignored. The namespace lists start with the default envelope entry so that ev
  /// has a prefix at index 0.
  /// </summary>
  public ipw61aw(Object host, Object context): base(host, context) {
    if (host is ipw61cd) {
      eventSink = (ipw61cd)host;
    }
    dm(0);
    a1(ipw61s.e("text/xml"));
    xml = new ipw61d4(null, context);
    try {
      xml.ci(true);
      xml.ch(true);
      c5(0);
    }
    catch (ipw61bn) {
    }
    namespacePrefixes.q(defaultEnvelopePrefix);
    namespaceUris.q(defaultEnvelopeUri);
  }

  /// <summary>
  /// Handles MethodNamespacePrefix here and passes the two prefix-tolerance settings to the XML
  /// parser; all other settings go to the base class. When setting.b() is false the prefix is
  /// replaced by setting.g(); otherwise the current prefix is returned.
  /// </summary>
  protected internal override ipw61s c9(ipw61en setting) {
    ipw61s result;
    if (setting.a(ipw61s.e("IgnoreBadAttributePrefixes")) || setting.a(ipw61s.e("IgnoreBadElementPrefixes"))) {
      result = xml.c9(setting);
    }
    else if (setting.a(ipw61s.e("MethodNamespacePrefix"))) {
      if (!setting.b()) {
        methodNamespacePrefix = setting.g();
        result = ipw61bp.d;
      }
      else {
        result = methodNamespacePrefix;
      }
    }
    else {
      result = base.c9(setting);
    }
    return result;
  }

  /// <summary>
  /// Each wrapper runs one numbered action: em builds (3), e0 parses (5), ei runs action 0, ex
  /// resets (2), er sends (4) and eg builds, sends and parses (1).
  /// </summary>
  public void em() {
    c2(3);
  }

  public void e0() {
    c2(5);
  }

  public void ei() {
    c2(0);
  }

  public void ex() {
    c2(2);
  }

  public void er() {
    c2(4);
  }

  public void eg() {
    c2(1);
  }

  /// <summary>
  /// Searches parameters 1 through eb() by exact name and returns the value of the first match.
  /// Slot 0 is never searched, and no match raises code 174.
  /// </summary>
  public ipw61s r(ipw61s name) {
    for (int index = 1; index <= eb(); index++) {
      if (cw(index).g(ipw61s.c(name))) {
        return cz(index);
      }
    }
    throw new ipw61d0(174);
  }

  /// <summary>
  /// Appends a namespace: both lists grow by one, then the new last entry is written through the
  /// 1-based setters.
  /// </summary>
  public void hn(ipw61s prefix, ipw61s uri) {
    c1(ec() + 1);
    ia(ec(), prefix);
    h9(ec(), uri);
  }

  /// <summary>
  /// Appends a parameter after the current last index. With eb() at 2, index 3 is used and c5(3)
  /// grows the lists to four slots.
  /// </summary>
  public void ho(ipw61s name, ipw61s value) {
    int index = eb() + 1;
    c5(index);
    this.h8(index, name);
    ib(index, value);
  }

  public ipw61s eo() {
    ipw61s result = soapAction;
    return result;
  }

  public void u(ipw61s value) {
    soapAction = value != null ? value : ipw61bp.d;
  }

  public ipw61s ea() {
    ipw61s result = methodName;
    return result;
  }

  /// <summary>
  /// Changing the name or the URI rebuilds soapAction as URI + "#" + name, overwriting any value
  /// set through u; for example, URI urn:calc and name Add give urn:calc#Add.
  /// </summary>
  public void t(ipw61s value) {
    methodName = value != null ? value : ipw61bp.d;
    soapAction = ipw61s.l(ipw61s.l(methodUri, ipw61s.e("#")), methodName);
  }

  public ipw61s ef() {
    ipw61s result = methodUri;
    return result;
  }

  public void p(ipw61s value) {
    methodUri = value != null ? value : ipw61bp.d;
    soapAction = ipw61s.l(ipw61s.l(methodUri, ipw61s.e("#")), methodName);
  }

  /// <summary>
  /// The namespace accessors take 1-based indexes and decrement them before this check, so valid
  /// external indexes run from 1 to ec().
  /// </summary>
  private void CheckNamespaceIndex(int index) {
    if (index < 0 || index >= namespaceUris.g()) {
      throw new ipw61d0(170);
    }
  }

  public int ec() {
    int result = namespaceUris.g();
    return result;
  }

  /// <summary>
  /// A negative count becomes zero, and both lists are resized together so they stay the same
  /// length.
  /// </summary>
  public void c1(int count) {
    if (count < 0) {
      count = 0;
    }
    namespacePrefixes.c(count);
    namespaceUris.c(count);
  }

  public ipw61s c3(int index) {
    index--;
    CheckNamespaceIndex(index);
    ipw61s result = (ipw61s)namespacePrefixes.b(index);
    return result;
  }

  public void ia(int index, ipw61s value) {
    index--;
    CheckNamespaceIndex(index);
    namespacePrefixes.j(value, index);
  }

  public ipw61s cy(int index) {
    index--;
    CheckNamespaceIndex(index);
    ipw61s result = (ipw61s)namespaceUris.b(index);
    return result;
  }

  public void h9(int index, ipw61s value) {
    index--;
    CheckNamespaceIndex(index);
    namespaceUris.j(value, index);
  }

  /// <summary>
  /// Counts parameters without slot 0, so a fresh object that holds only the placeholder reports
  /// zero.
  /// </summary>
  public int eb() {
    int result = paramNames.g() - 1;
    return result;
  }

  /// <summary>
  /// count is raised by one for the reserved slot 0, so c5(2) gives three slots, 0 to 2. A count of
  /// -1 leaves the lists with no slots at all.
  /// </summary>
  public void c5(int count) {
    count++;
    if (count < 0) {
      count = 0;
    }
    paramNames.c(count);
    paramValues.c(count);
    paramAttributes.c(count);
  }

  /// <summary>
  /// The parameter accessors use raw indexes, so slot 0 is reachable and the valid range is 0
  /// through eb().
  /// </summary>
  private void CheckParamIndex(int index) {
    if (index < 0 || index >= paramNames.g()) {
      throw new ipw61d0(170);
    }
  }

  public ipw61s c7(int index) {
    CheckParamIndex(index);
    ipw61s result = (ipw61s)paramAttributes.b(index);
    return result;
  }

  public void ic(int index, ipw61s value) {
    CheckParamIndex(index);
    paramAttributes.j(value, index);
  }

  public ipw61s cw(int index) {
    CheckParamIndex(index);
    ipw61s result = (ipw61s)paramNames.b(index);
    return result;
  }

  public void h8(int index, ipw61s value) {
    CheckParamIndex(index);
    paramNames.j(value, index);
  }

  public ipw61s cz(int index) {
    CheckParamIndex(index);
    ipw61s result = (ipw61s)paramValues.b(index);
    return result;
  }

  public void ib(int index, ipw61s value) {
    CheckParamIndex(index);
    paramValues.j(value, index);
  }

  /// <summary>
  /// Returns slot 0, which after es holds the first response element. If the slot is missing or
  /// access fails, it returns empty text.
  /// </summary>
  public ipw61s en() {
    try {
      return cz(0);
    }
    catch (ipw61bn) {
      return ipw61s.e("");
    }
  }

  public ipw61s ee() {
    ipw61s result = encodingStyle;
    return result;
  }

  public void q(ipw61s value) {
    encodingStyle = value != null ? value : ipw61bp.d;
  }

  public ipw61s ej() {
    ipw61s result = soapHeader;
    return result;
  }

  public void o(ipw61s value) {
    soapHeader = value != null ? value : ipw61bp.d;
  }

  /// <summary>
  /// Returns the stored body bytes when there are any and otherwise falls back to e5(). es and the
  /// error path in DoAction feed this text to the parser.
  /// </summary>
  public ipw61s ed() {
    byte[] data = fq();
    ipw61s result = ipw61b2.f(data.Length != 0 ? data : e5());
    return result;
  }

  /// <summary>
  /// Runs the reset action first, so parameters and parser state are cleared before the body is
  /// replaced. A null value stores an empty body.
  /// </summary>
  public void v(ipw61s value) {
    ex();
    dz(value != null ? ipw61b2.r(value) : ipw61bp.b);
  }

  public int eq() {
    int result = option;
    return result;
  }

  public void c6(int value) {
    option = value;
  }

  /// <summary>
  /// The getters below pass through to the XML parser and reflect whatever element es or s last
  /// navigated to.
  /// </summary>
  public int ep() {
    int result = xml.et();
    return result;
  }

  public ipw61s c8(int index) {
    ipw61s result = xml.cv(index);
    return result;
  }

  public ipw61s cx(int index) {
    ipw61s result = xml.c0(index);
    return result;
  }

  public ipw61s c4(int index) {
    ipw61s result = xml.cz(index);
    return result;
  }

  public ipw61s c0(int index) {
    ipw61s result = xml.cw(index);
    return result;
  }

  public int el() {
    int result = xml.ej();
    return result;
  }

  public ipw61s d8() {
    ipw61s result = xml.e4();
    return result;
  }

  public ipw61s ew() {
    ipw61s result = xml.ey();
    return result;
  }

  public ipw61s d9() {
    ipw61s result = xml.eo();
    return result;
  }

  public ipw61s ek() {
    ipw61s result = xml.em();
    return result;
  }

  public void s(ipw61s path) {
    xml.x(path);
  }

  public ipw61s eh() {
    ipw61s result = xml.e3();
    return result;
  }

  public ipw61s eu() {
    ipw61s result = xml.en();
    return result;
  }

  public void c2(int action) {
    DoAction(action);
  }

  /// <summary>
  /// Action 0 calls cy() directly and skips the busy check. Every other action is marked busy first
  /// and then runs its steps, and the busy marker is cleared in the outer finally whether the steps
  /// succeed or fail.
  /// </summary>
  private void DoAction(int action) {
    if (action == 0) {
      cy();
    }
    else {
      // The check and the setting of activeAction sit inside the same ipw61g.d/ipw61g.c bracket on
      // base.s that also guards the cleanup below.
      ipw61g.d(base.s);
      try {
        if (activeAction != 0) {
          throw new ipw61d0(168);
        }
        e6();
        activeAction = action;
      }
      finally {
        ipw61g.c(base.s);
      }
      try {
        try {
          switch (action) {
            // Full call: build the envelope, add the SOAPAction header, run base action 2, clear
            // the body with dz(null), then parse the reply.
            case 1: 
              ev();
              af(ipw61s.l(ipw61s.e("SOAPAction: "), soapAction));
              base.c2(2);
              dz(null);
              es();
              break;
              
            // Reset: empty body, cleared parser, parameter lists back to the single slot 0, base
            // action 4, and text/xml passed to a1 again as in the constructor.
            case 2: 
              dz(ipw61bp.b);
              xml.a6();
              c5(0);
              base.c2(4);
              a1(ipw61s.e("text/xml"));
              break;
              
            case 3: 
              ev();
              break;
              
            // Send only: uses the body that is already stored, for example one built by action 3
            // or set through v.
            case 4: 
              af(ipw61s.l(ipw61s.e("SOAPAction: "), soapAction));
              base.c2(2);
              dz(null);
              break;
              
            case 5: 
              es();
              break;
              
          }
        }
        catch (ipw61bn error) {
          // On failure the error is passed to n, the body is cleared, and the parser is reloaded
          // from ed() so that the fault getters can read the parsed text.
          n(error);
          dz(null);
          xml.a6();
          xml.u(ed());
          xml.eu();
        }
      }
      finally {
        ipw61g.d(base.s);
        try {
          try {
            // A recorded error is rethrown after cleanup. For code 201, iz(false, false) runs
            // first and its own errors are ignored. activeAction is reset and f8 is called even
            // when the rethrow happens.
            if (this.a != null) {
              if (this.a.b() == 201) {
                try {
                  iz(false, false);
                } catch (ipw61bn) {
                }
              }
              throw this.a;
            }
          } finally {
            activeAction = 0;
            f8();
          }
        } finally {
          ipw61g.c(base.s);
        }
      }
    }
  }

  /// <summary>
  /// Checks the name first (code 171) and then the URI (code 172). The envelope prefix and URI come
  /// from namespace slot 0, or from the defaults if c1(0) emptied the lists.
  /// </summary>
  internal void ev() {
    if (methodName.s() == 0) {
      throw new ipw61d0(171);
    }
    if (methodUri.s() == 0) {
      throw new ipw61d0(172);
    }
    ipw61s envPrefix = namespacePrefixes.g() == 0 ? defaultEnvelopePrefix : (ipw61s)namespacePrefixes.b(0);
    ipw61s envUri = namespaceUris.g() == 0 ? defaultEnvelopeUri : (ipw61s)namespaceUris.b(0);
    j2cs.ipw61r sb = new j2cs.ipw61r();
    sb.i("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
    sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), envPrefix), ipw61s.e(":Envelope xmlns:")), envPrefix), ipw61s.e("=\"")), envUri), ipw61s.e("\""))));
    if (encodingStyle.s() > 0) {
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(" "), envPrefix), ipw61s.e(":encodingStyle=\"")), encodingStyle), ipw61s.e("\""))));
    }
    // Namespace entries after slot 0 are added as attributes of the Envelope start tag.
    for (int nsIndex = 1; nsIndex < namespaceUris.g(); nsIndex++) {
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e(""), (ipw61s)namespacePrefixes.b(nsIndex)), ipw61s.e("=\"")), (ipw61s)namespaceUris.b(nsIndex)), ipw61s.e("\""))));
    }
    sb.i(">");
    // The Header element is written only when the header is non-empty, and its text is inserted as
    // given.
    if (soapHeader.s() > 0) {
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), envPrefix), ipw61s.e(":Header>")), soapHeader), ipw61s.e("</")), envPrefix), ipw61s.e(":Header>"))));
    }
    sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), envPrefix), ipw61s.e(":Body>")), ipw61s.e("<"))));
    // The method element opens the Body. An empty methodNamespacePrefix drops the prefix, and the
    // closing tag below follows the same choice.
    if (methodNamespacePrefix.s() > 0) {
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(methodNamespacePrefix, ipw61s.e(":")), methodName), ipw61s.e("")), methodNamespacePrefix), ipw61s.e("=\""))));
    }
    else {
      sb.i(ipw61s.c(ipw61s.l(methodName, ipw61s.e(""))));
    }
    sb.i(ipw61s.c(ipw61s.l(methodUri, ipw61s.e("\">"))));
    // Parameters from slot 1 onward become child elements. A null name or value becomes empty,
    // non-empty attributes get a leading space, and values are written without escaping.
    for (int paramIndex = 1; paramIndex < paramNames.g(); paramIndex++) {
      ipw61s name = (ipw61s)paramNames.b(paramIndex);
      if (name == null) {
        name = ipw61s.e("");
      }
      ipw61s value = (ipw61s)paramValues.b(paramIndex);
      if (value == null) {
        value = ipw61s.e("");
      }
      ipw61s attributes = (ipw61s)paramAttributes.b(paramIndex);
      attributes = attributes != null ? attributes.s() != 0 ? ipw61s.l(ipw61s.e(" "), attributes) : ipw61bp.d : ipw61bp.d;
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"), name), attributes), ipw61s.e(">")), value)));
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("</"), name), ipw61s.e(">"))));
    }
    if (methodNamespacePrefix.s() > 0) {
      sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("</"), methodNamespacePrefix), ipw61s.e(":"))));
    }
    else {
      sb.i("</");
    }
    sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(methodName, ipw61s.e(">")), ipw61s.e("</")), envPrefix), ipw61s.e(":Body>"))));
    sb.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("</"), envPrefix), ipw61s.e(":Envelope>"))));
    // The finished text is converted by ipw61b2.r and stored as the body.
    dz(ipw61b2.r(sb.g()));
  }

  /// <summary>
  /// Loads the text from ed() into the parser. A /Envelope/Body/Fault element raises code 173
  /// before the lists are touched, so the fault getters can still read it.
  /// </summary>
  internal void es() {
    xml.a6();
    xml.u(ed());
    xml.eu();
    Boolean hasFault = false;
    try {
      xml.x(ipw61s.e("/Envelope/Body/Fault"));
      hasFault = true;
    }
    catch (ipw61bn) {
    }
    if (hasFault) {
      throw new ipw61d0(173);
    }
    // The lists are emptied without a reserved slot, so the children of the first Body element
    // fill indexes from 0 upward. For example, three children give eb() of 2, and en() returns the
    // first child.
    paramNames.c(0);
    paramValues.c(0);
    paramAttributes.c(0);
    xml.x(ipw61s.e("/Envelope/Body/[1]"));
    for (int count = xml.ej(), index = 1; index <= count; index++) {
      xml.x(ipw61s.e("/Envelope/Body/[1]/[" + index + "]"));
      int attrCount = xml.et();
      j2cs.ipw61r attributes = new j2cs.ipw61r();
      // Attributes are rebuilt as name="value" pairs joined by single spaces, for example a="1"
      // b="2".
      for (int attrIndex = 0; attrIndex < attrCount; attrIndex++) {
        if (attrIndex != 0) {
          attributes.a(' ');
        }
        attributes.i(ipw61s.c(xml.cv(attrIndex))).i("=\"").i(ipw61s.c(xml.cw(attrIndex))).i("\"");
      }
      paramNames.q(xml.e4());
      paramValues.q(xml.en());
      paramAttributes.q(attributes.g());
    }
  }

  /// <summary>
  /// The fault getters return empty text when the parser cannot find the path, for example when the
  /// response holds no fault.
  /// </summary>
  public ipw61s et() {
    try {
      xml.x(ipw61s.e("/Envelope/Body/Fault/faultcode"));
      return xml.en();
    }
    catch (ipw61bn) {
      return ipw61s.e("");
    }
  }

  public ipw61s ez() {
    try {
      xml.x(ipw61s.e(""));
      return xml.en();
    }
    catch (ipw61bn) {
      return ipw61s.e("");
    }
  }

  public ipw61s ey() {
    try {
      xml.x(ipw61s.e("/Envelope/Body/Fault/faultactor"));
      return xml.en();
    }
    catch (ipw61bn) {
      return ipw61s.e("");
    }
  }

  /// <summary>
  /// The callbacks below pass base-class events to the event sink and do nothing when the host did
  /// not supply one.
  /// </summary>
  public override void dc(int statusCode, ipw61s description) {
    if (eventSink != null) {
      eventSink.aw(statusCode, description);
    }
  }

  public override void db(ipw61s httpVersion, int statusCode, ipw61s description, ipw61s reserved) {
    if (eventSink != null) {
      eventSink.aw(httpVersion, statusCode, description);
    }
  }

  public override void cw(ipw61s httpVersion, int statusCode, ipw61s description) {
    if (eventSink != null) {
      eventSink.ax(httpVersion, statusCode, description);
    }
  }

  public override void cu(ipw61s location, Boolean[] accept) {
    if (eventSink != null) {
      eventSink.aw(location, accept);
    }
  }

  /// <summary>
  /// The base handler always runs, and the event is passed on only when this.f is also set.
  /// </summary>
  public override void dd(int statusCode, ipw61s description) {
    base.dd(statusCode, description);
    if (eventSink != null && this.f != null) {
      eventSink.ax(statusCode, description);
    }
  }

  public override void de(ipw61bn error) {
    if (eventSink != null) {
      eventSink.ay(error.b(), error.da());
    }
  }

  public override void ct(ipw61s field, ipw61s value) {
    if (eventSink != null) {
      eventSink.aw(field, value);
    }
  }

  public override void cv(ipw61s name, ipw61s value, ipw61s expires, ipw61s domain, ipw61s path, Boolean secure) {
    if (eventSink != null) {
      eventSink.aw(name, value, expires, domain, path, secure);
    }
  }

  /// <summary>
  /// Only direction 1 is passed on, and only while no error is recorded in this.a; cr and cs follow
  /// the same rule.
  /// </summary>
  public override void cq(int direction) {
    if (direction == 1 && eventSink != null && this.a == null) {
      eventSink.ax();
    }
  }

  public override void cr(int direction, long bytesTransferred, byte[] text) {
    if (direction == 1 && eventSink != null && this.a == null) {
      eventSink.aw(bytesTransferred);
    }
  }

  public override void cs(int direction) {
    if (direction == 1 && eventSink != null && this.a == null) {
      eventSink.aw();
    }
  }
}
}
