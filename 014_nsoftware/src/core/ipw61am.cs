/*
 * Implements an HTTP client on top of ipw61bw. Setters fill URL, proxy, header, cookie and
 * credential fields, and c2 or dg runs one action: 1 sends GET, 2 POST, 5 PUT and 3 HEAD, unless
 * httpMethod names another method; 4 resets fields and 0 calls cy. dg builds the request text with
 * bh, hands it and any body to the base class, then o() waits while cz receives each piece of the
 * response and moves the field d from status line to headers, body and done. After the exchange dg
 * looks at the stored error and may call itself again to follow a Location header or to retry with
 * Basic or Digest credentials. Events go to owner when the constructor's component is an ipw61t.
 */
using System;
using nsoftware.core.j2cs;
namespace  nsoftware.core {
/// <summary>
/// Runs one request at a time: currentAction is nonzero while an action runs, and dg rejects a
/// second action with error 143.
/// </summary>
internal class ipw61am : ipw61bw {
    /// <summary>
    /// Response parse stage that cz switches on: 0 waits for the status line, 1 reads header lines,
    /// 2 reads the body and 3 means finished. o() loops until it reaches 3, or 2 when the action is
    /// HEAD.
    /// </summary>
    protected internal int d;
    /// <summary>
    /// Where body bytes go: 1 appends them to transferredData, 2 passes them to jf after jb(0)
    /// succeeded, 0 drops them. cz picks the value when the headers end, and e6 resets it to 0.
    /// </summary>
    protected internal int f;
    private int currentAction = 0;
    /// <summary>
    /// 0 means no length header seen yet, 1 a Content-Length body, 2 a Transfer-Encoding body read
    /// as hex-sized chunks, 3 trailer lines after a chunk of size 0.
    /// </summary>
    private int bodyMode;
    /// <summary>
    /// Bytes still expected in the Content-Length body or in the current chunk. fu() reports
    /// completion when this is 0.
    /// </summary>
    private int remaining;
    /// <summary>
    /// Running count of body bytes, sent with each cr(1, ...) progress event and compared with
    /// maxTransferredData.
    /// </summary>
    private long received;
    /// <summary>
    /// With HTTP 1.1, false makes bh add "Connection: close".
    /// </summary>
    private bool keepAlive = false;
    private ipw61s url;
    private ipw61s urlScheme;
    private ipw61s urlServer;
    private ipw61s urlPath;
    /// <summary>
    /// Defaults to b ("1.1"). bh adds Range and Connection headers only while this equals b.
    /// </summary>
    private ipw61s httpVersion = ipw61am.b;
    private ipw61s userAgent = ipw61s.e("Vendor BribeNex HTTP/S Component - www.vendor.example");
    /// <summary>
    /// The digest fields hold values read from the last WWW-Authenticate challenge by
    /// ParseChallenge. ClearDigestState empties them when a redirect changes the server.
    /// </summary>
    private ipw61s digestRealm;
    private ipw61s digestQop;
    private ipw61s digestNonce;
    private ipw61s digestOpaque;
    /// <summary>
    /// Incremented each time BuildDigestAuthorization runs and reset to 0 by a challenge that
    /// carries qop, so the first header after such a challenge carries count 1.
    /// </summary>
    private int nonceCount = 0;
    private int urlPort;
    /// <summary>
    /// c9 stores 1 for ProxySSL true and 2 for false; 0 is only the starting value.
    /// </summary>
    private int proxySsl = 0;
    /// <summary>
    /// When not empty, Connect targets this host and bh writes an absolute request target with the
    /// URL scheme and server.
    /// </summary>
    private ipw61s proxyServer = ipw61s.e("");
    private int proxyPort = 80;
    /// <summary>
    /// When empty, dg picks the method from the action number.
    /// </summary>
    private ipw61s httpMethod = ipw61s.e("");
    /// <summary>
    /// The three flags record which URL parts appeared in the last text given, so ApplyUrl rebuilds
    /// url with only those parts even though urlPort and urlPath always get values.
    /// </summary>
    private bool urlHasPort;
    private bool urlHasScheme;
    private bool urlHasPath;
    /// <summary>
    /// Request body. Its length plus the attached file length gives Content-Length.
    /// </summary>
    private byte[] postData;
    private ipw61s range;
    private ipw61s contentType;
    /// <summary>
    /// Method of the request last built by bh, reused by ComputeDigestResponse for the digest's
    /// second hash.
    /// </summary>
    private ipw61s requestMethod = ipw61s.e("");
    private ipw61s user;
    private ipw61s password;
    private ipw61s authorization;
    /// <summary>
    /// Set by be when a non-empty value is given. While true, UpdateAuthorization,
    /// ClearDigestState, dn and the redirect path leave authorization as given.
    /// </summary>
    private bool authorizationSet;
    private ipw61s accept;
    private ipw61s fromHeader;
    private ipw61s ifModifiedSince;
    private ipw61s referer;
    private ipw61s pragma;
    /// <summary>
    /// Appended to the request as given. When it begins with the prefix checked against "host:", bh
    /// leaves out its own Host line.
    /// </summary>
    private ipw61s otherHeaders;
    private ipw61s statusLine;
    /// <summary>
    /// 0 never follows Location. 2 follows it only when it is relative or its scheme matches the
    /// current one, as CheckStatus enforces. Any other nonzero value follows all.
    /// </summary>
    private int followRedirects = 0;
    /// <summary>
    /// Cap on the bytes kept in transferredData when f is 1. dm maps values below 1 to 0, which
    /// means no cap.
    /// </summary>
    private int maxTransferredData = 65536;
    /// <summary>
    /// Bytes of the last request built by bh, kept after sending.
    /// </summary>
    protected internal byte[] sk = null;
    /// <summary>
    /// cookieNames and cookieValues are parallel lists: entry i of each forms one pair, and every
    /// method that adds or resizes touches both.
    /// </summary>
    private ipw61o cookieNames = new ipw61o();
    private ipw61o cookieValues = new ipw61o();
    private ipw61s proxyUser;
    private ipw61s proxyPassword;
    private ipw61s proxyAuthorization;
    private ipw61j responseHeaders = new ipw61j();
    private ipw61j transferredData = new ipw61j();
    /// <summary>
    /// While not empty, cz and o suppress header, transfer and progress events, since that response
    /// is being replaced by the redirect target.
    /// </summary>
    private ipw61s redirectLocation = ipw61s.e("");
    /// <summary>
    /// 0 builds Basic credentials and 1 builds Digest credentials once a nonce is known. Other
    /// values leave authorization unchanged.
    /// </summary>
    private int authScheme = 0;
    /// <summary>
    /// retryAuth flips on each 401 or 403, so a second failure cancels the pending retry.
    /// allowAuthRetry is false only during dg's last fallback attempt. authChallenged marks that a
    /// challenge arrived, which keeps authorization across a redirect.
    /// </summary>
    private bool retryAuth = false;
    private bool allowAuthRetry = true;
    private bool authChallenged = false;
    /// <summary>
    /// True when the component is an ipw61bs. Connect accepts https URLs only then.
    /// </summary>
    protected internal bool sz = false;
    internal static ipw61s a = ipw61s.e("1.0");
    internal static ipw61s b = ipw61s.e("1.1");
    private ipw61t owner = null;
    private ipw61s digestAlgorithm;
    /// <summary>
    /// A digestCnonce for which k("*") holds is kept across challenges and cleanups, and it is sent
    /// as digestCnonce.o(1).
    /// </summary>
    private ipw61s digestCnonce;
    /// <summary>
    /// Line-mode flag passed to iq whenever reading returns to line mode.
    /// </summary>
    private bool singleLineMode;
    /// <summary>
    /// Lowercase hex digits used by ToHex.
    /// </summary>
    private static readonly char[] HexDigits = { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9', 'a', 'b', 'c', 'd', 'e', 'f' };
    /// <summary>
    /// Stores owner only when the component is an ipw61t, so every event forwarder checks it for
    /// null. The three 65536 buffer calls run inside a try whose ipw61bn is ignored. ResetFields
    /// then gives the URL, header and credential fields their starting values.
    /// </summary>
    public ipw61am(object component, object context) : base(component, context) {
        this.ce(true);
        if (component is ipw61t) {
            this.owner = (ipw61t) component;
        }
        this.sz = component is ipw61bs;
        try {
            ((ipw61a9) this).bi(65536);
            ((ipw61a9) this).bh(65536);
            this.ds(65536);
        }
        catch (ipw61bn ) {
        }
        this.ResetFields();
    }
    /// <summary>
    /// Stores the flag, then under the ipw61g.d / ipw61g.c pair on base.s, the lock used
    /// throughout, calls cy when value is false and f5() holds.
    /// </summary>
    public void ci(bool value) {
        this.keepAlive = value;
        ipw61g.d(base.s);
        try {
            if (!value && this.f5()) {
                this.cy();
            }
        }
        finally {
            ipw61g.c(base.s);
        }
    }
    public bool f4() {
        return this.keepAlive;
    }
    /// <summary>
    /// A null value is stored as ipw61bp.d, as in most string setters here.
    /// </summary>
    public void bi(ipw61s value) {
        this.range = value != null ? value : (ipw61bp.d);
    }
    public ipw61s fi() {
        return this.range;
    }
    public int fm() {
        return this.proxySsl;
    }
    public void dh(int value) {
        this.proxySsl = value;
    }
    /// <summary>
    /// bf, bg, bj and ae each load the URL through ax and then start action 1, 3, 2 or 5. ei and e4
    /// start actions 0 and 4 without touching the URL.
    /// </summary>
    public void bf(ipw61s value) {
        this.ax(value);
        this.c2(1);
    }
    public void bg(ipw61s value) {
        this.ax(value);
        this.c2(3);
    }
    public void ei() {
        this.c2(0);
    }
    public void bj(ipw61s value) {
        this.ax(value);
        this.c2(2);
    }
    public void ae(ipw61s value) {
        this.ax(value);
        this.c2(5);
    }
    public void e4() {
        this.c2(4);
    }
    /// <summary>
    /// Appends to both lists together so a name and its value keep the same index.
    /// </summary>
    public void hs(ipw61s name, ipw61s value) {
        this.cookieNames.q(name);
        this.cookieValues.q(value);
    }
    /// <summary>
    /// Does nothing to the target when f5() holds. Otherwise the proxy wins when proxyServer is
    /// set. An http URL uses its own server and port, and an https URL does so only when sz is
    /// true. Any other scheme raises 153, and an empty server raises 152 before any of this.
    /// </summary>
    private void Connect() {
        if (!this.f5()) {
            if (this.urlServer.s() == 0) {
                throw new ipw61bh(152);
            }
            if (this.proxyServer.s() > 0) {
                this.bq(this.proxyServer);
                this.dv(this.proxyPort);
            }
            else if (this.urlScheme.i("http")) {
                this.bq(this.urlServer);
                this.dv(this.urlPort);
            }
            else if (this.urlScheme.i("https") && this.sz) {
                this.bq(this.urlServer);
                this.dv(this.urlPort);
            }
            else {
                throw new ipw61bh(153);
            }
            this.gm();
        }
        ipw61g.d(base.s);
        try {
            // o() waits while base.f is null, so clearing it makes the next wait end only on a
            // status line that arrives after this request.
            base.f = null;
            this.cj(true);
        }
        finally {
            ipw61g.c(base.s);
        }
    }
    /// <summary>
    /// Builds the whole request head. Each line ends with ipw61bp.g and one more terminator closes
    /// the head. With no proxy, server host, port 8080 and path /a, it starts with the request line
    /// for /a and a Host line "host:8080". On port 80 the ":80" suffix is omitted in both places.
    /// </summary>
    public byte[] bh(ipw61s method) {
        this.requestMethod = method;
        j2cs.ipw61r request = new j2cs.ipw61r((ipw61s.c(ipw61s.l(method, ipw61s.e(" ")))));
        // The comparison is with 80 alone, whatever the scheme, so a URL on 443 still gets ":443"
        // in the Host line and the proxy target.
        bool defaultPort = this.urlPort == 80;
        if (this.proxyServer.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(this.urlScheme, ipw61s.e("://")), this.urlServer))));
            if (!defaultPort) {
                request.i((":" + this.urlPort));
            }
        }
        // Only a Host header at the very start of otherHeaders is detected. One later in the block
        // leaves the generated Host line in place as well.
        ipw61s headerStart = ipw61s.e(this.otherHeaders.s() > 4 ? this.otherHeaders.d(0, 5) : "");
        bool hasHost = headerStart.i("host:");
        request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(this.urlPath, ipw61s.e(" HTTP/")), this.httpVersion), ipw61bp.g))));
        if (!hasHost) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("Host: "), this.urlServer), ipw61s.e(defaultPort ? "" : ":" + this.urlPort)), ipw61bp.g))));
        }
        // Each optional header is written only when its field is not empty, in this fixed order.
        if (this.authorization.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Authorization: "), this.authorization), ipw61bp.g))));
        }
        if (this.proxyAuthorization.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Proxy-Authorization: "), this.proxyAuthorization), ipw61bp.g))));
        }
        if (this.accept.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Accept: "), this.accept), ipw61bp.g))));
        }
        if (this.fromHeader.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("From: "), this.fromHeader), ipw61bp.g))));
        }
        if (this.userAgent.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("User-Agent: "), this.userAgent), ipw61bp.g))));
        }
        if (this.ifModifiedSince.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("If-Modified-Since: "), this.ifModifiedSince), ipw61bp.g))));
        }
        if (this.referer.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Referer: "), this.referer), ipw61bp.g))));
        }
        if (this.pragma.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Pragma: "), this.pragma), ipw61bp.g))));
        }
        if (this.httpVersion.g(ipw61s.c(ipw61am.b))) {
            if (this.range.s() > 0) {
                request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Range: bytes="), this.range), ipw61bp.g))));
            }
            if (!this.keepAlive) {
                request.i((ipw61s.c(ipw61s.l(ipw61s.e("Connection: close"), ipw61bp.g))));
            }
        }
        // Cookies go on one line as name=value pairs joined by "; ", in list order.
        if (this.e9() > 0) {
            request.i("Cookie: ")
              .j(this.cookieNames.b(0))
              .i("=")
              .j(this.cookieValues.b(0));
            int count = this.e9();
            for (int index = 1; index < count; index++) {
                request.i("; ")
                  .j(this.cookieNames.b(index))
                  .i("=")
                  .j(this.cookieValues.b(index));
            }
            request.i((ipw61s.c(ipw61bp.g)));
        }
        long contentLength = this.postData.Length + this.GetAttachedFileLength();
        if (contentLength > 0 && this.contentType.s() > 0) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Content-Type: "), this.contentType), ipw61bp.g))));
        }
        // A POST (action 2) always carries Content-Length, even "Content-Length: 0". GET, HEAD and
        // an empty PUT carry none.
        if (contentLength > 0 || this.currentAction == 2) {
            request.i((ipw61s.c(ipw61s.l(ipw61s.e("Content-Length: " + contentLength), ipw61bp.g))));
        }
        if (this.otherHeaders.s() > 0) {
            request.i((ipw61s.c(this.otherHeaders)));
        }
        request.i((ipw61s.c(ipw61bp.g)));
        byte[] bytes = request.g().u();
        return bytes;
    }
    /// <summary>
    /// o() sits in finally, so the response is still awaited when d3 throws.
    /// </summary>
    private void SendRequest(ipw61s method) {
        this.Connect();
        this.sk = this.bh(method);
        try {
            this.d3(this.sk);
        }
        finally {
            this.o();
        }
    }
    /// <summary>
    /// Same as SendRequest, plus the body. postData is sent first, then the file named by base.h
    /// through jc. The cq(0) and cs(0) calls around the upload are skipped while a redirect is
    /// being followed.
    /// </summary>
    private void SendRequestWithBody(ipw61s method) {
        this.Connect();
        this.sk = this.bh(method);
        try {
            this.d3(this.sk);
            if (this.postData.Length + this.GetAttachedFileLength() > 0) {
                this.op = 0;
                if (this.redirectLocation.s() == 0) {
                    this.cq(0);
                }
                if (this.postData.Length > 0) {
                    this.ix(this.postData, 2);
                }
                if (base.h.s() > 0) {
                    this.jc(ipw61bw.c, 2);
                }
                if (this.redirectLocation.s() == 0) {
                    this.cs(0);
                }
            }
        }
        finally {
            this.o();
        }
    }
    /// <summary>
    /// Calls tokens.e() twice and returns the second result, which callers compare with codes such
    /// as 206 and 304 and pass to int.Parse. A null line or any exception from the tokenizer leads
    /// to error 151, with the line quoted in the message when there is one.
    /// </summary>
    protected internal ipw61s a0(ipw61s line) {
        nsoftware.core.j2cs.ipw61a tokens = new nsoftware.core.j2cs.ipw61a(line);
        try {
            tokens.e();
            return tokens.e();
        }
        catch (Exception ) {
        }
        ipw61s message = line != null ? ipw61s.l(ipw61s.l(ipw61s.e("Http protocol error. Cannot parse status line \""), line), ipw61s.e("\".")) : ipw61s.e("Http protocol error. Cannot parse status line.");
        throw new ipw61bh(151, message);
    }
    /// <summary>
    /// Returns the text that follows the code and one separator character. Unlike a0 it returns
    /// ipw61bp.d on any failure instead of throwing.
    /// </summary>
    protected internal ipw61s a7(ipw61s line) {
        nsoftware.core.j2cs.ipw61a tokens = new nsoftware.core.j2cs.ipw61a(line);
        try {
            tokens.e();
            ipw61s code = tokens.e();
            return (ipw61s.e(line.o(line.j(ipw61s.c(code)) + code.s() + 1)));
        }
        catch (Exception ) {
        }
        return ipw61bp.d;
    }
    /// <summary>
    /// A status line that a0 cannot parse counts as not successful instead of raising.
    /// </summary>
    protected internal bool fr() {
        try {
            return (this.a0(this.statusLine).k("2"));
        }
        catch (ipw61bn ) {
        }
        return false;
    }
    protected internal bool fu() {
        return this.remaining == 0;
    }
    /// <summary>
    /// Under the lock, calls bj while base.f is null or its code passes k("1"), so interim
    /// responses are skipped. It then calls hc until cz sets d to 3, or to 2 for HEAD, which has no
    /// body. gl runs even when CheckStatus throws. The closing cs(1) is reached only on success,
    /// and only when body bytes arrived and no redirect is pending.
    /// </summary>
    protected internal virtual void o() {
        try {
            ipw61g.d(base.s);
            try {
                while (base.f == null || this.a0(base.f).k("1")) {
                    this.bj();
                }
                for (; ; ) {
                    if (this.d == 3) {
                        break;
                    }
                    if (this.d == 2 && this.currentAction == 3) {
                        break;
                    }
                    this.hc();
                }
            }
            finally {
                ipw61g.c(base.s);
            }
            this.CheckStatus();
        }
        finally {
            this.gl();
        }
        if (this.received != 0 && this.redirectLocation.s() == 0) {
            this.cs(1);
        }
    }
    /// <summary>
    /// Raises 155 when a Range was requested and the status is not 206. For any status failing
    /// k("2") it raises 151 with the part of statusLine after x(' '). Before that it may drop
    /// redirectLocation so dg will not follow it.
    /// </summary>
    private void CheckStatus() {
        ipw61s status = this.a0(this.statusLine);
        if (this.range.s() > 0 && !status.g("206")) {
            throw new ipw61bh(155);
        }
        if (!status.k("2")) {
            // Location is discarded when a GET or HEAD got 304 or 305, when followRedirects is 0,
            // or when followRedirects is 2 and the location is absolute but fails k(urlScheme +
            // ":").
            if (((this.currentAction == 1 || this.currentAction == 3) && (status.g("304") || status.g("305"))) || (this.followRedirects == 0 || (this.followRedirects == 2 && this.redirectLocation.j("://") != -1 && !this.redirectLocation.k(ipw61s.c(ipw61s.l(this.urlScheme, ipw61s.e(":"))))))) {
                this.redirectLocation = ipw61s.e("");
            }
            // Flipping rather than setting means dg's first retry runs with retryAuth true. A
            // second 401 or 403 during that retry turns it false and stops further retries.
            if (status.g("401") || status.g("403")) {
                this.retryAuth = !this.retryAuth;
            }
            ipw61s message = ipw61s.e("HTTP protocol error. " + this.statusLine.o(this.statusLine.x(' ') + 1) + ".");
            throw new ipw61bh(151, message);
        }
    }
    /// <summary>
    /// 0 when base.h is empty. Otherwise the value of l() on a j2cs.ipw61t made from that text.
    /// </summary>
    private long GetAttachedFileLength() {
        long length;
        if (base.h.s() == 0) {
            length = 0;
        }
        else {
            length = (new nsoftware.core.j2cs.ipw61t(ipw61s.c(base.h))).l();
        }
        return length;
    }
    /// <summary>
    /// Radix 10 uses int.Parse and other radixes use Convert.ToInt32, so with radix 16 "1f4" gives
    /// 500. Negative results are rejected: "-5" in base 10, or "ffffffff" in base 16, which Convert
    /// reads as -1. Any parse exception leads to error 151 with the text in the message.
    /// </summary>
    private int ParseNonNegative(ipw61s text, int radix) {
        try {
            int value = radix != 10 ? Convert.ToInt32(ipw61s.c(text), radix) : int.Parse(ipw61s.c(text));
            if (value >= 0) {
                return value;
            }
        }
        catch (Exception ) {
        }
        throw new ipw61bh(151, (ipw61s.l(ipw61s.l(ipw61s.e("HTTP protocol error. Value "), text), ipw61s.e(" not valid."))));
    }
    /// <summary>
    /// Extracts a name=value parameter from a challenge header. quotes becomes 1 after an opening
    /// quote and drops by one at each later quote. A comma ends the value only while quotes is 0,
    /// so commas inside a quoted value are kept. A missing parameter returns ipw61bp.d.
    /// </summary>
    internal static ipw61s hn(ipw61s header, ipw61s name) {
        int start = 0;
        int end = -1;
        int quotes = 0;
        start = header.j((ipw61s.c(ipw61s.l(name, ipw61s.e("=")))));
        if (start == -1) {
            return ipw61bp.d;
        }
        start += name.s() + 1;
        if (header.p(start) == '\"') {
            // Sets quotes to 1 and moves start past the opening quote in one step.
            start += ++quotes;
        }
        for (int index = start; end == -1 && index < header.s(); index++) {
            switch (header.p(index)) {
            case  ',': {
                if (quotes == 0) {
                    end = index;
                }
                // For a quoted value ending in a quote and then a comma, end moves back one so the
                // closing quote is left out. For "abc", with the opening quote at 6, start is 7,
                // the comma is at 11 and end becomes 10.
                if (end > 0 && header.p(end - 1) == '\"') {
                    end--;
                }
                break;
            }
            case  '\"': {
                --quotes;
                break;
            }
            }
        }
        // No ending comma was found, so the value runs to the end of the header, less a final
        // quote character if there is one.
        if (end == -1) {
            end = header.p(header.s() - 1) == '\"' ? header.s() - 1 : header.s();
        }
        return (ipw61s.e(header.d(start, end)));
    }
    /// <summary>
    /// Returns false only for an empty challenge, leaving earlier digest state untouched. Otherwise
    /// it replaces realm, nonce, opaque, qop and algorithm, with algorithm "MD5" when none is
    /// given, so a new challenge never mixes with the old one.
    /// </summary>
    private bool ParseChallenge(ipw61s challenge) {
        if (challenge.s() == 0) {
            return false;
        }
        this.digestQop = ipw61am.hn(challenge, ipw61s.e("qop"));
        this.digestAlgorithm = ipw61am.hn(challenge, ipw61s.e("algorithm"));
        if (this.digestAlgorithm.s() == 0) {
            this.digestAlgorithm = ipw61s.e("MD5");
        }
        this.digestRealm = ipw61am.hn(challenge, ipw61s.e("realm"));
        this.digestNonce = ipw61am.hn(challenge, ipw61s.e("nonce"));
        this.digestOpaque = ipw61am.hn(challenge, ipw61s.e("opaque"));
        // qop is reduced to "auth" when the offered list contains that text, or else to empty. A
        // new cnonce is made only when qop remains and the current cnonce is not one marked with
        // "*".
        if (this.digestQop.s() > 0) {
            if (this.digestQop.j("auth") >= 0) {
                this.digestQop = ipw61s.e("auth");
            }
            else if (this.digestQop.j("auth-int") >= 0) {
                this.digestQop = ipw61s.e("auth");
            }
            else {
                this.digestQop = ipw61s.e("");
            }
            if (this.digestQop.s() > 0 && !this.digestCnonce.k("*")) {
                // The cnonce seed joins the challenge fields with the result of ipw61v.a(), and
                // HashHex then hashes it with algorithm 6.
                this.digestCnonce = ipw61s.e((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(this.digestQop, this.digestAlgorithm), this.digestRealm), this.digestNonce), this.digestOpaque))) + ipw61v.a());
                this.digestCnonce = ipw61am.HashHex(6, this.digestCnonce);
            }
            this.nonceCount = 0;
        }
        return true;
    }
    /// <summary>
    /// Called with each received piece of the response. data is a status line, header line,
    /// chunk-size line or body bytes, depending on d and bodyMode. Every path that sets d to 3 also
    /// calls ipw61g.b(base.s), the state o() waits on.
    /// </summary>
    public override void cz(byte[] data, bool lineMode) {
        switch (this.d) {
        case  0: {
            // The status line goes through base.cz first, and the parsed line is then read back
            // from base.f into statusLine.
            base.cz(data, lineMode);
            this.d = 1;
            this.statusLine = base.f;
            this.responseHeaders.y();
            try {
                // Reports version, numeric code and reason text through cw. A status line that
                // cannot be parsed is passed to n and reported through de, but parsing goes on to
                // the headers.
                this.cw(this.fd(), int.Parse(ipw61s.c(this.a0(this.statusLine))), this.a7(this.statusLine));
            }
            catch (Exception ) {
                ipw61s message = this.statusLine != null ? (ipw61s.l(ipw61s.l(ipw61s.e("Http protocol error. Cannot parse status line \""), this.statusLine), ipw61s.e("\".")))  : (ipw61s.e("Http protocol error. Cannot parse status line."));
                this.n(new ipw61bn(151, message));
                this.de(((ipw61b6) this).a);
            }
            this.cj(true);
            break;
        }
        case  1: {
            if (data.Length > 0) {
                // Each raw header line is kept in responseHeaders, followed by ipw61bp.k, for
                // f3().
                this.responseHeaders.t(data)
                    .v(ipw61bp.k);
                ipw61s header = ipw61b2.g(data);
                ipw61s name = ipw61br.b(header);
                ipw61s value = ipw61br.a(header);
                if (this.redirectLocation.s() == 0) {
                    this.ct(name, value);
                }
                // Header names are compared after t(), and only the prefix test k() is applied, so
                // a longer name that starts with one of these also matches.
                name = ipw61s.e(name.t());
                if (name.k("location") && this.followRedirects != 0) {
                    try {
                        // Location is kept only when following is enabled and the status passes
                        // k("3"). A status that cannot be parsed is ignored here.
                        if (this.a0(this.statusLine).k("3")) {
                            this.redirectLocation = value;
                        }
                    }
                    catch (ipw61bn ) {
                    }
                }
                else if (name.k("www-authenticate")) {
                    this.authChallenged = true;
                    if (this.ParseChallenge(value)) {
                        this.UpdateAuthorization();
                    }
                }
                else if (name.k("content-length") && this.bodyMode == 0) {
                    try {
                        this.remaining = this.ParseNonNegative(value, 10);
                        this.bodyMode = 1;
                    }
                    catch (ipw61bn ex) {
                        // A bad length is reported through de and the connection is closed through
                        // ch(false), with errors from the close ignored.
                        this.de(ex);
                        try {
                            this.ch(false);
                        }
                        catch (ipw61bn ) {
                        }
                    }
                }
                else if (name.k("transfer-encoding")) {
                    this.bodyMode = 2;
                }
                else if (name.k("set-cookie")) {
                    // The first ';' token is split at its first '=' into name and value. Later
                    // tokens fill expires, domain, path and the secure flag, and unknown
                    // attributes are skipped.
                    nsoftware.core.j2cs.ipw61a tokens = new nsoftware.core.j2cs.ipw61a(value, ipw61s.e(";"));
                    ipw61s expires = ipw61s.e("");
                    ipw61s domain = ipw61s.e("");
                    ipw61s path = ipw61s.e("");
                    bool secure = false;
                    ipw61s cookieName = ipw61s.e("");
                    ipw61s cookieValue = ipw61s.e("");
                    try {
                        ipw61s pair = tokens.e()
                                      .r();
                        int separator = pair.j("=");
                        cookieName = ipw61s.e(pair.d(0, separator));
                        cookieValue = ipw61s.e(pair.o(separator + 1));
                        // This loop has no exit test. It ends when tokens.e() throws after the
                        // last token, and the catch swallows that, so cv reports the cookie with
                        // whatever was parsed.
                        for (; ; ) {
                            pair = tokens.e()
                                  .r();
                            separator = pair.j("=");
                            ipw61s attribute = separator >= 0 ? ipw61s.e(pair.d(0, separator)) : pair;
                            ipw61s attributeValue = separator >= 0 ? ipw61s.e(pair.o(separator + 1)) : ipw61s.e("");
                            if (attribute.i("expires")) {
                                expires = attributeValue;
                            }
                            else if (attribute.i("domain")) {
                                domain = attributeValue;
                            }
                            else if (attribute.i("path")) {
                                path = attributeValue;
                            }
                            else if (attribute.i("secure")) {
                                secure = true;
                            }
                        }
                    }
                    catch (Exception ) {
                    }
                    this.cv(cookieName, cookieValue, expires, domain, path, secure);
                }
            }
            else {
                try {
                    // A blank line after an interim status returns to stage 0, with bodyMode
                    // cleared, so the next status line is parsed afresh.
                    if (base.f == null || this.a0(base.f).k("1")) {
                        this.d = 0;
                        this.bodyMode = 0;
                        break;
                    }
                }
                catch (ipw61bn ex) {
                    this.de(ex);
                }
                // With "Content-Length: 0" the response is complete at the blank line, and no body
                // read is scheduled.
                if (this.bodyMode == 1 && this.remaining == 0) {
                    this.d = 3;
                    ipw61g.b(base.s);
                    break;
                }
                this.d = 2;
                if (this.redirectLocation.s() == 0) {
                    // A non-empty base.g selects the jb(0) and jf path. If jb fails, f stays 0 and
                    // the body is read but not stored.
                    if (base.g.s() > 0) {
                        try {
                            this.jb(0);
                            this.f = 2;
                        }
                        catch (ipw61bn ex) {
                            this.n(ex);
                            this.de(ex);
                        }
                    }
                    else {
                        this.f = 1;
                    }
                    this.cq(1);
                }
                if (this.bodyMode != 2) {
                    // A Content-Length body asks for at most what remains, and a body with no
                    // length header asks for g2(). With 100 bytes remaining and g2() at 65536 the
                    // read size is 100.
                    int size = this.bodyMode == 1 && this.remaining < this.g2() ? this.remaining : this.g2();
                    this.iq(ipw61bp.b, size, false);
                }
            }
            break;
        }
        case  2: {
            // In chunked mode, each non-empty line is a hex chunk size. An empty line, such as the
            // one after chunk data, is skipped.
            if (this.bodyMode == 2 && lineMode) {
                if (data.Length > 0) {
                    try {
                        this.remaining = this.ParseNonNegative(ipw61b2.g(data)
                                               .r(), 16);
                        // Size 0 ends the data and moves to trailer lines. Other sizes schedule a
                        // raw read of at most 65536 bytes.
                        if (this.remaining == 0) {
                            this.bodyMode = 3;
                        }
                        else {
                            this.iq(ipw61bp.b, Math.Min(this.remaining, 65536), false);
                        }
                    }
                    catch (ipw61bn ex) {
                        this.de(ex);
                        try {
                            this.ch(false);
                        }
                        catch (ipw61bn ) {
                        }
                    }
                }
                break;
            }
            // Trailer lines are stored and reported like headers. The blank line after them
            // finishes the response.
            if (this.bodyMode == 3) {
                if (data.Length > 0) {
                    this.responseHeaders.t(data)
                        .v(ipw61bp.k);
                    ipw61s header = ipw61b2.g(data);
                    ipw61s name = ipw61br.b(header);
                    ipw61s value = ipw61br.a(header);
                    if (this.redirectLocation.s() == 0) {
                        this.ct(name, value);
                    }
                }
                else {
                    this.d = 3;
                    ipw61g.b(base.s);
                }
                break;
            }
            // The payload is counted against remaining before the redirect check, so the end of
            // the body is detected even for a response whose bytes are not delivered.
            this.remaining -= data.Length;
            if (this.redirectLocation.s() == 0) {
                this.received += data.Length;
                this.cr(1, this.received, data);
                if (this.f == 1) {
                    if (this.maxTransferredData == 0 || this.received <= this.maxTransferredData) {
                        this.transferredData.t(data);
                    }
                    else {
                        // Keeps only the part that fits under the cap. With a cap of 65536, 65000
                        // bytes already counted and a 1000-byte piece, received becomes 66000 and
                        // 536 bytes are appended.
                        int count = (int) (this.maxTransferredData - (this.received - data.Length));
                        if (count > 0) {
                            this.transferredData.e(data, 0, count);
                        }
                    }
                }
                else if (this.f == 2) {
                    try {
                        this.jf(data, ipw61bp.b);
                    }
                    catch (ipw61bn ex) {
                        // After a failure in jf, f becomes 0, so later pieces are dropped instead
                        // of failing again.
                        this.f = 0;
                        this.n(ex);
                        this.de(ex);
                    }
                }
            }
            switch (this.bodyMode) {
            case  2: {
                // A finished chunk switches back to line mode for the next size line. A short
                // remainder shrinks the next read through ds so it does not run past the chunk.
                if (this.remaining == 0) {
                    this.iq(ipw61bp.k, this.g2(), this.singleLineMode);
                }
                else if (this.remaining < this.g2()) {
                    this.ds(this.remaining);
                }
                break;
            }
            case  1: {
                // The last Content-Length byte ends the response. Until then, reads shrink to the
                // remaining count.
                if (this.remaining == 0) {
                    this.d = 3;
                    ipw61g.b(base.s);
                }
                else if (this.remaining < this.g2()) {
                    this.ds(this.remaining);
                }
                break;
            }
            }
            break;
        }
        }
    }
    protected internal virtual void n() {
        this.ResetFields();
    }
    /// <summary>
    /// Restores the defaults used by action 4 and the constructor: port 80, empty body, empty URL,
    /// header, digest and proxy-credential fields, and the file names base.h and base.g. dl(0)
    /// handles the cookie lists. userAgent, proxyServer, proxyPort, proxySsl, httpVersion,
    /// keepAlive, followRedirects, maxTransferredData and authScheme keep their values.
    /// </summary>
    private void ResetFields() {
        this.urlPort = 80;
        this.postData = ipw61bp.b;
        this.url = this.urlScheme = this.urlServer = this.urlPath = this.contentType = this.accept = this.fromHeader = this.ifModifiedSince = this.referer = this.pragma = this.otherHeaders = this.statusLine = base.h = base.g = this.httpMethod = this.proxyUser = this.proxyPassword = this.proxyAuthorization = this.redirectLocation = this.range = this.digestQop = this.digestAlgorithm = this.digestRealm = this.digestNonce = this.digestOpaque = this.digestCnonce = ipw61s.e("");
        this.user = this.password = this.authorization = ipw61bp.d;
        this.authorizationSet = false;
        try {
            this.dl(0);
        }
        catch (ipw61bn ) {
        }
    }
    /// <summary>
    /// Resets per-response reading state: line mode with 65536 and all counters zero. dg calls it
    /// under the lock just before it claims currentAction.
    /// </summary>
    internal void e6() {
        base.e6();
        this.iq(ipw61bp.k, 65536, this.singleLineMode);
        this.remaining = 0;
        this.received = 0;
        this.bodyMode = 0;
        this.f = 0;
    }
    public bool e3() {
        return this.currentAction == 0;
    }
    public void c2(int action) {
        this.dg(action);
    }
    /// <summary>
    /// Runs the action and returns only when it has finished, possibly calling itself again for a
    /// redirect or an authentication retry. The stored error on ((ipw61b6) this).a decides what
    /// happens after the exchange, and it is thrown at the end.
    /// </summary>
    protected internal void dg(int action) {
        if (action == 0) {
            this.cy();
        }
        else {
            ipw61g.d(base.s);
            try {
                // The check and the assignment of currentAction share one lock section, so of two
                // callers only one starts and the other gets 143.
                if (this.currentAction != 0) {
                    throw new ipw61bh(143);
                }
                this.e6();
                this.currentAction = action;
            }
            finally {
                ipw61g.c(base.s);
            }
            // Response state from the previous action is cleared before sending, so headers, data
            // and challenge flags describe only this exchange.
            this.statusLine = ipw61s.e("");
            this.redirectLocation = ipw61s.e("");
            this.d = 0;
            this.responseHeaders.y();
            this.transferredData.y();
            this.authChallenged = false;
            try {
                try {
                    switch (action) {
                    case  1: {
                        this.SendRequest(this.httpMethod.s() > 0 ? this.httpMethod : ipw61s.e("GET"));
                        break;
                    }
                    case  2: {
                        this.SendRequestWithBody(this.httpMethod.s() > 0 ? this.httpMethod : ipw61s.e("POST"));
                        break;
                    }
                    case  5: {
                        this.SendRequestWithBody(this.httpMethod.s() > 0 ? this.httpMethod : ipw61s.e("PUT"));
                        break;
                    }
                    case  3: {
                        this.SendRequest(this.httpMethod.s() > 0 ? this.httpMethod : ipw61s.e("HEAD"));
                        break;
                    }
                    case  4: {
                        this.n();
                        break;
                    }
                    }
                }
                catch (ipw61bn ex) {
                    // Errors from sending or reading are passed to n(ex) instead of leaving dg, so
                    // the finally block can inspect them before anything is thrown.
                    this.n(ex);
                }
            }
            finally {
                this.gl();
                ipw61g.d(base.s);
                try {
                    // currentAction is reset before any redirect or retry, so the nested dg calls
                    // below pass the 143 check.
                    this.currentAction = 0;
                    if (action != 4) {
                        // A successful status with a fully read body clears any stored error.
                        if (this.fr() && this.fu()) {
                            ((ipw61b6) this).a = null;
                        }
                        try {
                            if (((ipw61b6) this).a != null) {
                                switch (((ipw61b6) this).a.b()) {
                                case  151: case  32000: {
                                    if (this.redirectLocation.s() > 0) {
                                        // Leaving a redirect drops the computed authorization
                                        // unless a challenge arrived in this exchange or the value
                                        // was set explicitly through be.
                                        if (!this.authChallenged && !this.authorizationSet) {
                                            this.authorization = ipw61s.e("");
                                        }
                                        // cu lets the owner cancel the redirect by setting the
                                        // single flag in this array to false.
                                        bool[] followRedirect = { true };
                                        this.cu(this.redirectLocation, followRedirect);
                                        if (followRedirect[0]) {
                                            this.n(null);
                                            ipw61s previousServer = this.fv();
                                            // previousUrl joins scheme, "://", server, ":", port
                                            // and path from the getters. The same text is built
                                            // after the Location is applied, and an unchanged
                                            // result raises 151 and closes, so a redirect to the
                                            // same URL does not repeat.
                                            ipw61s previousUrl = ipw61s.l(ipw61s.e(((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(this.f1(), ipw61s.e("://")), this.fv()), ipw61s.e(":")))) + this.fs())), this.fp());
                                            if (this.redirectLocation.j("://") != -1) {
                                                this.ax(this.redirectLocation);
                                            }
                                            else {
                                                // A Location starting with "/" replaces the path. A
                                                // relative one is joined to the part of urlPath up
                                                // to the position h("/") returns, plus one.
                                                ipw61s path = this.redirectLocation.k("/") ? this.redirectLocation : ipw61s.l(ipw61s.e((this.urlPath.d(0, this.urlPath.h("/") + 1))), this.redirectLocation);
                                                this.at(path);
                                            }
                                            if (previousUrl.g((ipw61s.c(ipw61s.l(ipw61s.e(((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(this.f1(), ipw61s.e("://")), this.fv()), ipw61s.e(":")))) + this.fs())), this.fp()))))) {
                                                this.n(new ipw61bh(151));
                                                this.ch(false);
                                            }
                                            else {
                                                // Moving to another server closes the current
                                                // connection before the nested request reconnects.
                                                if (!previousServer.g((ipw61s.c(this.fv())))) {
                                                    this.ch(false);
                                                }
                                                try {
                                                    this.retryAuth = false;
                                                    this.allowAuthRetry = true;
                                                    // If the redirected request fails with any code but
                                                    // 301, the connection is reset through iz(false,
                                                    // true) and the action runs once more.
                                                    this.dg(action);
                                                }
                                                catch (ipw61bn ex) {
                                                    if (ex.b() != 301) {
                                                        this.n(null);
                                                        this.iz(false, true);
                                                        this.retryAuth = false;
                                                        this.allowAuthRetry = true;
                                                        this.dg(action);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    // Retries when a 401 or 403 has set retryAuth and credentials
                                    // exist. If that fails with any code but 301, one last attempt
                                    // runs with allowAuthRetry false, so the chain of retries
                                    // always ends.
                                    if (this.allowAuthRetry && this.retryAuth && this.authorization.s() > 0) {
                                        this.n(null);
                                        try {
                                            this.dg(action);
                                        }
                                        catch (ipw61bn ex) {
                                            if (this.allowAuthRetry && ex.b() != 301) {
                                                this.n(null);
                                                this.iz(false, true);
                                                this.retryAuth = false;
                                                this.allowAuthRetry = false;
                                                try {
                                                    this.dg(action);
                                                }
                                                finally {
                                                    this.allowAuthRetry = true;
                                                }
                                            }
                                        }
                                    }
                                    break;
                                }
                                case  201: {
                                    // Error 201 closes the connection through ch(false).
                                    this.ch(false);
                                    break;
                                }
                                }
                            }
                        }
                        finally {
                            // Redirect and retry state is cleared whatever happened, so the next
                            // action starts fresh.
                            this.redirectLocation = ipw61bp.d;
                            this.retryAuth = false;
                            this.f8();
                        }
                    }
                    // Rethrows the stored error after all redirects and retries, for action 4 as
                    // well.
                    if (((ipw61b6) this).a != null) {
                        throw ((ipw61b6) this).a;
                    }
                }
                finally {
                    ipw61g.c(base.s);
                }
            }
        }
    }
    public ipw61s fe() {
        return this.url;
    }
    /// <summary>
    /// Stores the URL text and sets the part flags from it. A scheme is present when "://" occurs.
    /// A port is present when a ':' follows the scheme before the first '/', or when there is no
    /// '/'. A path is present when a '/' follows. With the text "host", all three flags are false.
    /// </summary>
    public void ax(ipw61s value) {
        this.url = ipw61b2.x(value);
        ipw61s text = (ipw61s.e(this.url.t()
                                 .Trim()));
        int start = text.j("://");
        this.urlHasScheme = !(start == -1);
        start = start == -1 ? 0 : start + 3;
        int colon = text.n((":"), start);
        int slash = text.n("/", start);
        this.urlHasPort = (colon != -1 && (slash == -1 || colon < slash));
        this.urlHasPath = !(slash == -1);
        this.ParseUrl();
    }
    private void ParseUrl() {
        this.ApplyUrl(new ipw61be(this.url));
    }
    /// <summary>
    /// Makes sure the path satisfies k("/") before rebuilding url from the separate fields.
    /// </summary>
    private void RebuildUrl() {
        if (!this.urlPath.k("/")) {
            this.urlPath = ipw61s.l(ipw61s.e("/"), this.urlPath);
        }
        this.ApplyUrl(new ipw61be(this.urlScheme, this.urlServer, this.urlPort, this.urlPath));
    }
    /// <summary>
    /// Applies parsed URL parts to the fields and rebuilds url from the part flags. It also resets
    /// the connection through iz when one exists and server, scheme or port changed. It ends with
    /// UpdateAuthorization so a Digest header follows the new path.
    /// </summary>
    private void ApplyUrl(ipw61be parts) {
        // This compares object references, not text, and clears digest state only while following
        // a redirect.
        if ((object) this.urlServer != (object) parts.b && this.redirectLocation.s() > 0) {
            this.ClearDigestState();
        }
        if (this.f5()) {
            if (!this.urlServer.g(ipw61s.c(parts.b)) || !this.urlScheme.g(ipw61s.c(parts.a)) || this.urlPort != parts.c) {
                try {
                    ipw61g.d(base.s);
                    try {
                        this.iz(false, true);
                    }
                    finally {
                        ipw61g.c(base.s);
                    }
                }
                catch (ipw61bn ) {
                }
            }
        }
        this.urlScheme = parts.a;
        this.urlServer = parts.b;
        try {
            // A port of -1 means none was given, so 80 is used. urlPort is then read back from
            // f7() rather than taken from parts.
            this.dv(parts.c != -1 ? parts.c : 80);
        }
        catch (ipw61bn ) {
        }
        this.urlPort = this.f7();
        this.urlPath = parts.d;
        // An empty path becomes "/", so the request line always has a target.
        if (this.urlPath.s() == 0) {
            this.urlPath = ipw61s.e("/");
        }
        j2cs.ipw61r builder = new j2cs.ipw61r();
        if (this.urlHasScheme) {
            builder.i((ipw61s.c(this.urlScheme)))
              .i("://");
        }
        builder.i((ipw61s.c(this.urlServer)));
        if (this.urlHasPort) {
            builder.a(':')
              .j((object) this.urlPort);
        }
        if (this.urlHasPath) {
            builder.i((ipw61s.c(this.urlPath)));
        }
        this.url = builder.g();
        this.UpdateAuthorization();
    }
    public ipw61s f1() {
        return this.urlScheme;
    }
    public void bb(ipw61s value) {
        this.urlScheme = ipw61b2.x((value));
        this.urlHasScheme = (this.urlScheme.s() > 0);
        this.RebuildUrl();
    }
    public ipw61s fv() {
        return this.urlServer;
    }
    public void bd(ipw61s value) {
        this.urlServer = value != null ? value : (ipw61bp.d);
        this.RebuildUrl();
    }
    public int fs() {
        return this.urlPort;
    }
    /// <summary>
    /// Setting a port forces urlHasPort, so the rebuilt url always shows it.
    /// </summary>
    public void df(int value) {
        this.urlPort = value;
        this.urlHasPort = true;
        this.RebuildUrl();
    }
    public ipw61s fp() {
        return this.urlPath;
    }
    public void at(ipw61s value) {
        this.urlPath = ipw61b2.x((value));
        this.urlHasPath = (this.urlPath.s() > 0);
        this.RebuildUrl();
    }
    public ipw61s ff() {
        return this.proxyUser;
    }
    /// <summary>
    /// a3 and aw rebuild proxyAuthorization as Basic from proxy user and password, which replaces
    /// any value set through a4. They then pass the new text to bm or bn.
    /// </summary>
    public void a3(ipw61s value) {
        this.proxyUser = ipw61b2.x((value));
        this.UpdateProxyAuthorization();
        this.bm(this.proxyUser);
    }
    public ipw61s fc() {
        return this.proxyPassword;
    }
    public void aw(ipw61s value) {
        this.proxyPassword = ipw61b2.x((value));
        this.UpdateProxyAuthorization();
        this.bn(this.proxyPassword);
    }
    public ipw61s fb() {
        return this.proxyAuthorization;
    }
    public void a4(ipw61s value) {
        this.proxyAuthorization = value == null ? (ipw61bp.d) : value;
    }
    public ipw61s fw() {
        return this.proxyServer;
    }
    public void a2(ipw61s value) {
        this.proxyServer = value != null ? value : (ipw61bp.d);
    }
    public int fk() {
        return this.proxyPort;
    }
    public void @do(int value) {
        this.proxyPort = value;
    }
    public byte[] e5() {
        return this.postData;
    }
    public void dz(byte[] value) {
        this.postData = ipw61b2.j((value));
    }
    public void bu(byte[] value, int offset, int length) {
        this.postData = ipw61b2.a2(value, offset, length);
    }
    public ipw61s fz() {
        return this.contentType;
    }
    public void a1(ipw61s value) {
        this.contentType = value != null ? value : (ipw61bp.d);
    }
    /// <summary>
    /// Recomputes before returning. Under Digest each call builds a new header and advances
    /// nonceCount.
    /// </summary>
    public ipw61s e7() {
        this.UpdateAuthorization();
        return this.authorization;
    }
    /// <summary>
    /// Clears the challenge values. A "*" cnonce and an explicit authorization survive.
    /// </summary>
    private void ClearDigestState() {
        this.digestRealm = this.digestQop = this.digestNonce = this.digestOpaque = this.digestAlgorithm = ipw61bp.d;
        if (!this.digestCnonce.k("*")) {
            this.digestCnonce = ipw61bp.d;
        }
        if (!this.authorizationSet) {
            this.authorization = ipw61bp.d;
        }
    }
    /// <summary>
    /// Does nothing for an explicit authorization. Empty user and password clear it. Basic encodes
    /// user, ipw61bp.h and password through ipw61b2.at(1, ...). Digest waits for a nonce and keeps
    /// the old value until one arrives.
    /// </summary>
    private void UpdateAuthorization() {
        if (this.authorizationSet) {
            return;
        }
        if (this.user.s() == 0 && this.password.s() == 0) {
            this.authorization = ipw61bp.d;
        }
        else {
            switch (this.authScheme) {
            case  0: {
                this.authorization = ipw61s.l(ipw61s.e("Basic "), ipw61b2.at(1, ipw61s.l(ipw61s.l(this.user, ipw61bp.h), this.password)));
                break;
            }
            case  1: {
                if (this.digestNonce.s() > 0) {
                    this.authorization = this.BuildDigestAuthorization();
                }
                break;
            }
            }
        }
    }
    private void UpdateProxyAuthorization() {
        this.proxyAuthorization = this.proxyUser.s() == 0 && this.proxyPassword.s() == 0 ? ipw61bp.d : ipw61s.l(ipw61s.e("Basic "), ipw61b2.at(1, ipw61s.l(ipw61s.l(this.proxyUser, ipw61bp.h), this.proxyPassword)));
    }
    /// <summary>
    /// Builds the Digest header from username, realm, qop when present, algorithm, uri from the
    /// current path, nonce, nc, cnonce, response and opaque when present. Each call advances
    /// nonceCount first.
    /// </summary>
    private ipw61s BuildDigestAuthorization() {
        j2cs.ipw61r header = new j2cs.ipw61r((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Digest username=\""), this.f0()), ipw61s.e("\"")))));
        header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", realm=\""), this.digestRealm), ipw61s.e("\"")))));
        if (this.digestQop.s() > 0) {
            header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", qop=\""), this.digestQop), ipw61s.e("\"")))));
        }
        header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", algorithm=\""), this.digestAlgorithm), ipw61s.e("\"")))));
        header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", uri=\""), this.fp()), ipw61s.e("\"")))));
        header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", nonce=\""), this.digestNonce), ipw61s.e("\"")))));
        byte[] count = ipw61am.ToHex(ipw61b2.c(++this.nonceCount, 4));
        header.i((ipw61s.c(ipw61s.l(ipw61s.e(", nc="), ipw61b2.h(count)))));
        // A cnonce marked with "*" is sent, and hashed, as digestCnonce.o(1).
        ipw61s cnonce = this.digestCnonce.k("*") ? ipw61s.e((this.digestCnonce.o(1)))  : this.digestCnonce;
        header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", cnonce=\""), cnonce), ipw61s.e("\"")))));
        header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", response=\""), this.ComputeDigestResponse(cnonce)), ipw61s.e("\"")))));
        if (this.digestOpaque.s() > 0) {
            header.i((ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e(", opaque=\""), this.digestOpaque), ipw61s.e("\"")))));
        }
        return header.g();
    }
    /// <summary>
    /// Follows the HTTP Digest scheme. The first hash covers user, realm and password, rehashed
    /// with nonce and cnonce when the algorithm equals "MD5-sess". The second covers method and
    /// path, plus a hash of postData for "auth-int". The response hashes the first hash with nonce,
    /// then count, cnonce and qop when qop is set, then the second hash.
    /// </summary>
    private ipw61s ComputeDigestResponse(ipw61s cnonce) {
        int algorithm = -1;
        ipw61s credentials = ipw61bp.d;
        // Algorithm 6 is used when the name passes k("MD5"). Otherwise algorithm stays -1 and
        // credentials stay ipw61bp.d.
        if (this.digestAlgorithm.k("MD5")) {
            algorithm = 6;
            credentials = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(this.f0(), ipw61bp.h), this.digestRealm), ipw61bp.h), this.fh());
            if (this.digestAlgorithm.g("MD5-sess")) {
                credentials = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61am.HashHex(algorithm, credentials), ipw61bp.h), this.digestNonce), ipw61bp.h), cnonce);
            }
        }
        ipw61s target = ipw61s.l(ipw61s.l(this.requestMethod, ipw61bp.h), this.fp());
        if (this.digestQop.i("auth-int")) {
            target = ipw61s.l(target, ipw61s.l(ipw61bp.h, ipw61am.HashHex(algorithm, ipw61b2.h(this.e5()))));
        }
        ipw61s data = ipw61s.l(this.digestNonce, ipw61bp.h);
        if (this.digestQop.s() > 0) {
            // The count is rebuilt from nonceCount, which the caller already incremented, so the
            // hashed nc matches the one in the header.
            ipw61s count = ipw61b2.h(ipw61am.ToHex(ipw61b2.c(this.nonceCount, 4)));
            data = ipw61s.l(data, ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(count, ipw61bp.h), cnonce), ipw61bp.h), this.digestQop), ipw61bp.h));
        }
        data = ipw61s.l(data, ipw61am.HashHex(algorithm, target));
        data = ipw61am.KeyedDigest(algorithm, ipw61am.HashHex(algorithm, credentials), data);
        return data;
    }
    private static ipw61s HashHex(int algorithm, ipw61s text) {
        byte[] bytes = ipw61b2.t(text);
        bytes = ipw61b2.ak(algorithm, bytes);
        bytes = ipw61am.ToHex(bytes);
        return ipw61b2.h(bytes);
    }
    /// <summary>
    /// Joins the secret, ipw61bp.h and the data, then hashes the whole string with HashHex.
    /// </summary>
    private static ipw61s KeyedDigest(int algorithm, ipw61s secret, ipw61s data) {
        return ipw61am.HashHex(algorithm, ipw61s.l(ipw61s.l(secret, ipw61bp.h), data));
    }
    /// <summary>
    /// Writes two lowercase hex digits per byte, high nibble first, so the output is twice the
    /// input length: 0x3C becomes '3' then 'c'.
    /// </summary>
    private static byte[] ToHex(byte[] data) {
        byte[] hex = new byte[data.Length * 2];
        for (int index = 0; index < data.Length; index++) {
            hex[index * 2] = (byte) ipw61am.HexDigits[data[index] >> 4 & 15];
            hex[index * 2 + 1] = (byte) ipw61am.HexDigits[data[index] & 15];
        }
        return hex;
    }
    public ipw61s f0() {
        return this.user;
    }
    public void a8(ipw61s value) {
        this.user = value != null ? value : (ipw61bp.d);
        this.UpdateAuthorization();
    }
    public ipw61s fh() {
        return this.password;
    }
    public void ba(ipw61s value) {
        this.password = ipw61b2.x((value));
        this.UpdateAuthorization();
    }
    /// <summary>
    /// A non-empty value pins authorization against every automatic update, and an empty one
    /// returns control to UpdateAuthorization.
    /// </summary>
    public void be(ipw61s value) {
        this.authorization = ipw61b2.x(value);
        this.authorizationSet = !(this.authorization.s() == 0);
    }
    public int fo() {
        return this.authScheme;
    }
    /// <summary>
    /// Changing the scheme drops the computed header so the next update builds one of the new kind.
    /// </summary>
    public void dn(int value) {
        this.authScheme = value;
        if (!this.authorizationSet) {
            this.authorization = ipw61bp.d;
        }
    }
    public ipw61s fy() {
        return this.accept;
    }
    public void az(ipw61s value) {
        this.accept = value != null ? value : (ipw61bp.d);
    }
    public ipw61s ft() {
        return this.fromHeader;
    }
    public void av(ipw61s value) {
        this.fromHeader = value != null ? value : (ipw61bp.d);
    }
    public ipw61s fn() {
        return this.userAgent;
    }
    public void a6(ipw61s value) {
        this.userAgent = value != null ? value : (ipw61bp.d);
    }
    public ipw61s e8() {
        return this.ifModifiedSince;
    }
    public void ay(ipw61s value) {
        this.ifModifiedSince = value != null ? value : (ipw61bp.d);
    }
    public ipw61s fj() {
        return this.referer;
    }
    public void bc(ipw61s value) {
        this.referer = value != null ? value : (ipw61bp.d);
    }
    public ipw61s f2() {
        return this.pragma;
    }
    public void a9(ipw61s value) {
        this.pragma = value != null ? value : (ipw61bp.d);
    }
    public ipw61s e1() {
        return this.otherHeaders;
    }
    public void af(ipw61s value) {
        this.otherHeaders = ipw61bw.o(value);
    }
    public ipw61s fa() {
        return this.statusLine;
    }
    public ipw61s fd() {
        return this.httpVersion;
    }
    public void a5(ipw61s value) {
        this.httpVersion = value != null ? value : (ipw61bp.d);
    }
    public int fl() {
        return this.followRedirects;
    }
    public void de(int value) {
        this.followRedirects = value;
    }
    public int fg() {
        return this.maxTransferredData;
    }
    /// <summary>
    /// Values below 1 become 0, which lifts the cap.
    /// </summary>
    public void dm(int value) {
        this.maxTransferredData = value > 0 ? value : 0;
    }
    public int e9() {
        return this.cookieNames.g();
    }
    /// <summary>
    /// Resizes both lists to the same count, with negative input treated as 0.
    /// </summary>
    public void dl(int value) {
        int count = value > 0 ? value : 0;
        this.cookieNames.c(count);
        this.cookieValues.c(count);
    }
    /// <summary>
    /// Valid zero-based indexes run from 0 to one less than the cookie count. Anything outside
    /// raises 156.
    /// </summary>
    internal void di(int index) {
        if (index < 0 || index >= this.cookieNames.g()) {
            throw new ipw61bh(156);
        }
    }
    /// <summary>
    /// The cookie accessors take 1-based indexes and decrement before checking, so dk(1) reads
    /// entry 0 and dk(0) raises 156.
    /// </summary>
    public ipw61s dk(int index) {
        this.di(--index);
        return ipw61s.e((this.cookieNames.b(index)
                                      .ToString()));
    }
    public void im(int index, ipw61s value) {
        this.di(--index);
        this.cookieNames.j(value, index);
    }
    public ipw61s dj(int index) {
        this.di(--index);
        return ipw61s.e((this.cookieValues.b(index)
                                      .ToString()));
    }
    public void il(int index, ipw61s value) {
        this.di(--index);
        this.cookieValues.j(value, index);
    }
    public ipw61s fx() {
        return this.httpMethod;
    }
    public void au(ipw61s value) {
        this.httpMethod = ipw61b2.x(value);
    }
    public byte[] fq() {
        return this.transferredData.ab();
    }
    public ipw61s f3() {
        return this.responseHeaders.z();
    }
    public void ce(bool value) {
        this.singleLineMode = value;
    }
    /// <summary>
    /// Handles named settings. When setting.b() holds it returns the current value as text.
    /// Otherwise it applies the value through the matching setter and returns ipw61bp.d. Names not
    /// matched here go to base.c9.
    /// </summary>
    protected internal override ipw61s c9(ipw61en setting) {
        if (setting.a(ipw61s.e("HttpVersion"))) {
            if (!setting.b()) {
                this.a5(setting.g());
                return ipw61bp.d;
            }
            else {
                return this.fd();
            }
        }
        else if (setting.a(ipw61s.e("UserAgent"))) {
            if (!setting.b()) {
                this.a6(setting.g());
                return ipw61bp.d;
            }
            else {
                return this.fn();
            }
        }
        else if (setting.a(ipw61s.e("MaxTransferredData"))) {
            if (!setting.b()) {
                this.dm(setting.c());
                return ipw61bp.d;
            }
            else {
                return ipw61s.e(ipw61s.c(ipw61bp.d) + this.fg());
            }
        }
        else if (setting.a(ipw61s.e("KeepAlive"))) {
            if (!setting.b()) {
                this.ci(setting.e());
                return ipw61bp.d;
            }
            else {
                return ipw61s.e(ipw61s.c(ipw61bp.d) + this.f4());
            }
        }
        else if (setting.a(ipw61s.e("SingleLineMode"))) {
            if (!setting.b()) {
                this.ce(setting.e());
                return ipw61bp.d;
            }
            else {
                return ipw61s.e(ipw61s.c(ipw61bp.d) + this.g7());
            }
        }
        else if (setting.a(ipw61s.e("ProxyAuthorization"))) {
            if (!setting.b()) {
                this.a4(setting.g());
                return ipw61bp.d;
            }
            else {
                return this.fb();
            }
        }
        else if (setting.a(ipw61s.e("ProxyPassword"))) {
            if (!setting.b()) {
                this.aw(setting.g());
                return ipw61bp.d;
            }
            else {
                return this.fc();
            }
        }
        else if (setting.a(ipw61s.e("ProxyUser"))) {
            if (!setting.b()) {
                this.a3(setting.g());
                return ipw61bp.d;
            }
            else {
                return this.ff();
            }
        }
        else if (setting.a(ipw61s.e("ProxyServer"))) {
            if (!setting.b()) {
                this.a2(setting.g());
                return ipw61bp.d;
            }
            else {
                return this.fw();
            }
        }
        else if (setting.a(ipw61s.e("ProxyPort"))) {
            if (!setting.b()) {
                this.@do(setting.c());
                return ipw61bp.d;
            }
            else {
                return ipw61s.e(ipw61s.c(ipw61bp.d) + this.fk());
            }
        }
        else if (setting.a(ipw61s.e("ProxySSL"))) {
            if (!setting.b()) {
                // True is stored as 1 and false as 2. Reading reports whether fm() equals 1.
                this.dh(setting.e() ? 1 : 2);
                return ipw61bp.d;
            }
            else {
                return ipw61s.e(ipw61s.c(ipw61bp.d) + (this.fm() == 1));
            }
        }
        else if (setting.a(ipw61s.e("IfModifiedSince"))) {
            if (setting.b()) {
                return this.e8();
            }
            else {
                // IfModifiedSince and LocalFile read the new value with setting.d(), not
                // setting.g().
                this.ay(setting.d());
                return ipw61bp.d;
            }
        }
        else if (setting.a(ipw61s.e("LocalFile"))) {
            if (setting.b()) {
                return this.l();
            }
            else {
                this.m(setting.d());
                return ipw61bp.d;
            }
        }
        else {
            return base.c9(setting);
        }
    }
    /// <summary>
    /// The forwarders from here on do nothing without an owner. ct, cq, cr, cs and cv also stay
    /// silent while an error is stored on ((ipw61b6) this).a. dc, db, dd, cw and de forward
    /// regardless.
    /// </summary>
    public override void dc(int code, ipw61s message) {
        if (this.owner != null) {
            this.owner.cr(code, message);
        }
    }
    public override void db(ipw61s host, int port, ipw61s address, ipw61s extra) {
        if (this.owner != null) {
            this.owner.cr(host, port, address);
        }
    }
    /// <summary>
    /// Ends parsing: d becomes 3 and ipw61g.b(base.s) runs, which lets o() leave its loop. The
    /// owner is told only when ((ipw61b6) this).f is not null.
    /// </summary>
    public override void dd(int code, ipw61s message) {
        this.d = 3;
        if (this.owner != null && ((ipw61b6) this).f != null) {
            this.owner.cs(code, message);
        }
        ipw61g.b(base.s);
    }
    public virtual void cu(ipw61s location, bool[] accept) {
        if (this.owner != null) {
            this.owner.cr(location, accept);
        }
    }
    public virtual void ct(ipw61s name, ipw61s value) {
        if (this.owner != null && ((ipw61b6) this).a == null) {
            this.owner.cr(name, value);
        }
    }
    public virtual void cq(int direction) {
        if (this.owner != null && ((ipw61b6) this).a == null) {
            this.owner.cs(direction);
        }
    }
    public virtual void cw(ipw61s version, int statusCode, ipw61s description) {
        if (this.owner != null) {
            this.owner.cs(version, statusCode, description);
        }
    }
    /// <summary>
    /// Progress reported by the base class is passed on as direction 0, beside the direction 1 used
    /// for body bytes in cz.
    /// </summary>
    public override void cx(long bytesTransferred, byte[] data) {
        this.cr(0, bytesTransferred, data);
    }
    public virtual void cr(int direction, long bytesTransferred, byte[] data) {
        if (this.owner != null && ((ipw61b6) this).a == null) {
            this.owner.cr(direction, bytesTransferred, data);
        }
    }
    public virtual void cs(int direction) {
        if (this.owner != null && ((ipw61b6) this).a == null) {
            this.owner.cr(direction);
        }
    }
    public override void de(ipw61bn error) {
        if (this.owner != null) {
            this.owner.ct(error.b(), error.da());
        }
    }
    public virtual void cv(ipw61s name, ipw61s value, ipw61s expires, ipw61s domain, ipw61s path, bool secure) {
        if (this.owner != null && ((ipw61b6) this).a == null) {
            this.owner.cr(name, value, expires, domain, path, secure);
        }
    }
}
}
