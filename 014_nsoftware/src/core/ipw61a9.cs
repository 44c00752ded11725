/*
 * Builds a TCP client on top of the connection object r. It can reach its target directly or
 * through an HTTP CONNECT, SOCKS4, SOCKS4a or SOCKS5 proxy, and it forwards connect, status, data,
 * error and disconnect notices to an optional owner sink. Setters take the ipw61g.d/ipw61g.c pair
 * on base.s, and most refuse changes unless connectionState is 0 (idle) or 3 (closing). ch and iz
 * start or stop a connection. m handles the socket connect result and sends the handshake chosen
 * by firewallType, iu passes proxy replies to the matching parser, and completeConnection applies
 * the line settings and marks the link connected through a0. Connect and disconnect results and,
 * optionally, status notices raised on a thread other than base.f are queued in eventDispatcher,
 * and the raising thread waits in gn.
 */
namespace nsoftware.core
{
    using nsoftware.core.j2cs;
    using System;
    using System.Net.Sockets;
    using System.Threading;

    internal class ipw61a9 : ipw61b6
    {
        /// <summary>
        /// Protocol token placed after the target in the CONNECT request line; set once in the
        /// static constructor.
        /// </summary>
        private static nsoftware.core.j2cs.ipw61s httpVersion;

        /// <summary>
        /// Lifecycle value read throughout: 1 while connecting (set in iz), 2 once connected (set
        /// by a0 on success), 3 while disconnecting (set in iz), 0 when idle or after a failure or
        /// close.
        /// </summary>
        private int connectionState;
        /// <summary>
        /// SOCKS5 handshake position that selects the branch in processSocks5Reply: 1 after the
        /// greeting, 2 after credentials, 3 while a command reply header is expected, 4 while the
        /// address and port tail of that reply is expected, 0 after a rejection.
        /// </summary>
        private int socks5Step;
        /// <summary>
        /// 1 when iz was asked to wait for the state change, 2 otherwise. On a handshake failure, m
        /// and iu reset connectionState to 0 only in mode 1.
        /// </summary>
        private int waitMode;
        /// <summary>
        /// Caller's wish to receive data. It is pushed to r only while connected, and
        /// completeConnection reapplies it at the end of the handshake.
        /// </summary>
        private bool acceptData;
        /// <summary>
        /// End-of-line bytes stored here at any time and pushed to r when connected or when
        /// completeConnection runs.
        /// </summary>
        private byte[] eol;
        private int maxLineLength;
        private bool lineMode;
        private int remotePort;
        private nsoftware.core.j2cs.ipw61s remoteHost;
        /// <summary>
        /// Port from the first SOCKS5 BIND reply. gr prefers it over r's own value while connected
        /// and nonzero.
        /// </summary>
        private int boundPort;
        private nsoftware.core.j2cs.ipw61s boundHost;
        /// <summary>
        /// Partial text of the address in a SOCKS5 reply. It is only set when firewallListener is
        /// on. A null value tells processSocks5ReplyAddress that no address needs decoding.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s replyAddress;
        protected internal ipw61cl r;
        /// <summary>
        /// Proxy kind: 0 direct, 1 HTTP CONNECT, 2 SOCKS4, 3 SOCKS5, 4 SOCKS4a, as dispatched in m
        /// and iu.
        /// </summary>
        private int firewallType;
        private int firewallPort;
        private nsoftware.core.j2cs.ipw61s firewallHost;
        private nsoftware.core.j2cs.ipw61s firewallUser;
        private nsoftware.core.j2cs.ipw61s firewallPassword;
        /// <summary>
        /// Encoded "user:password" pair sent in the CONNECT request. updateProxyAuthorization
        /// rebuilds it whenever the user or the password changes.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s proxyAuthorization;
        /// <summary>
        /// Extra bytes written after the CONNECT request line and before the closing ipw61bp.k.
        /// </summary>
        private byte[] connectHeaders;
        /// <summary>
        /// Collects pieces of the proxy's status line that arrive before the line is complete.
        /// </summary>
        private ipw61j responseBuffer;
        /// <summary>
        /// First complete line of the HTTP proxy reply, without a trailing 13 byte. Null until it
        /// arrives, so processHttpResponse can tell the status line from the header lines that
        /// follow it.
        /// </summary>
        private byte[] statusLine;
        /// <summary>
        /// When set, the SOCKS5 handshake sends BIND instead of CONNECT and decodes the bound and
        /// peer addresses from the replies.
        /// </summary>
        private bool firewallListener;
        /// <summary>
        /// Holds connect, disconnect and status events raised off the base.f thread until
        /// callDirect delivers them on that thread.
        /// </summary>
        private PendingEvent eventDispatcher;
        private bool synchronizeEvents;
        private bool fireStatusFromMainThread;
        /// <summary>
        /// Result slot for the blocking read g5. iu fills it with the first data block that arrives
        /// while the slot is null.
        /// </summary>
        internal nsoftware.core.j2cs.ipw61s af;

        private static byte addressTypeIPv4;
        private static byte addressTypeDomain;
        private static nsoftware.core.j2cs.ipw61s[] socks5Replies;
        private static nsoftware.core.j2cs.ipw61s[] socks4Replies;

        /// <summary>
        /// Receives all outward events. It stays null unless the owner passed to the constructor
        /// implements ipw61du, and then every event method does nothing.
        /// </summary>
        private ipw61du eventSink;

        public ipw61a9(object owner, object context)
            : this(owner, (Socket)null, context)
        {
        }

        /// <summary>
        /// Sets every field to its default before creating eventDispatcher and the
        /// ForwardingConnection, because both receive this instance.
        /// </summary>
        public ipw61a9(object owner, Socket socket, object context)
            : base(context)
        {
            this.connectionState = 0;
            this.socks5Step = 0;
            this.waitMode = 1;
            this.acceptData = true;
            this.eol = ipw61bp.b;
            this.maxLineLength = 2048;
            this.lineMode = false;
            this.remotePort = 0;
            this.remoteHost = ipw61bp.d;
            this.boundPort = 0;
            this.boundHost = ipw61bp.d;
            this.replyAddress = null;
            this.firewallType = 0;
            this.firewallPort = 0;
            this.firewallHost = ipw61bp.d;
            this.firewallUser = ipw61bp.d;
            this.firewallPassword = ipw61bp.d;
            this.proxyAuthorization = ipw61bp.d;
            this.connectHeaders = ipw61bp.b;
            this.responseBuffer = new ipw61j();
            this.statusLine = null;
            this.firewallListener = false;
            this.synchronizeEvents = false;
            this.fireStatusFromMainThread = false;
            this.af = ipw61bp.d;
            this.eventSink = null;
            if (owner is ipw61du)
                this.eventSink = (ipw61du)owner;

            this.eventDispatcher = new PendingEvent(this);
            this.r = new ForwardingConnection(this, socket, context);
        }

        /// <summary>
        /// Handles named configuration options. For each known name, option.b() picks between
        /// returning the current value (ipw61bp.d joined with the value) and applying option's
        /// value through the matching setter. Setters and write-only options return ipw61bp.d, and
        /// unknown names go to base.c9.
        /// </summary>
        protected internal override nsoftware.core.j2cs.ipw61s c9(ipw61en option)
        {
            nsoftware.core.j2cs.ipw61s result;

            if (option.a(nsoftware.core.j2cs.ipw61s.e("LocalHost")))
            {
                if (option.b())
                {
                    result = this.gq();
                    return result;
                }
                this.bo(option.d());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("LocalPort")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.gr());
                    return result;
                }
                this.du(option.c());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("FirewallListener")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.gu());
                    return result;
                }
                this.ck(option.e());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("TcpNoDelay")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.g0());
                    return result;
                }
                this.cn(option.e());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("InBufferSize")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.gs());
                    return result;
                }
                this.bh(option.c());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("OutBufferSize")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.g1());
                    return result;
                }
                this.bi(option.c());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("MaxLineLength")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.g2());
                    return result;
                }
                this.ds(option.c());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("SocketHandle")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.gt());
                    return result;
                }
                this.f(option.d());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("SynchronizeEvents")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.gw());
                    return result;
                }
                this.cp(option.e());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("hf13FireConnectionStatusFromMainThread")))
            {
                if (option.b())
                {
                    // This flag has no setter method, so the option reads and writes the field
                    // itself.
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.fireStatusFromMainThread);
                    return result;
                }
                this.fireStatusFromMainThread = option.e();
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("HF12FireFromMasterThread")))
            {
                if (option.b())
                {
                    result = ipw61bp.d;
                    return result;
                }
                this.cr(option.e());
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("MustUseThreadPool")))
            {
                if (option.b())
                {
                    result = ipw61bp.d;
                    return result;
                }
                this.r.ao = option.e();
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("SocketTraceParams")))
            {
                if (option.b())
                {
                    result = ipw61bp.d;
                    return result;
                }
                this.setSocketTraceParams(nsoftware.core.j2cs.ipw61s.c(option.g()));
            }
            else if (option.a(nsoftware.core.j2cs.ipw61s.e("Blocking")))
            {
                if (option.b())
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.r.ep());
                    return result;
                }
                this.r.ci(option.e());
            }
            else
            {
                result = base.c9(option);
                return result;
            }

            return ipw61bp.d;
        }

        /// <summary>
        /// Passes the flag straight to r.ci with no lock or state check, unlike the Blocking option
        /// path, which calls the same r.ci.
        /// </summary>
        internal void co(bool value)
        {
            this.r.ci(value);
        }

        /// <summary>
        /// After the base step, delivers queued events right away when there is no base.f thread to
        /// deliver them later.
        /// </summary>
        internal new void f8()
        {
            base.f8();
            if (base.f == null)
                this.eventDispatcher.callDirect();
        }

        /// <summary>
        /// The finally block runs on every exit, including a throw from base.x. On the base.f
        /// thread it calls r.el, flushes queued events, and rethrows any error stored in base.a, so
        /// that error reaches the caller on that thread.
        /// </summary>
        internal override void x(int value)
        {
            try
            {
                base.x(value);
            }
            finally
            {
                if (Thread.CurrentThread == base.f)
                {
                    this.r.el();
                    this.eventDispatcher.callDirect();
                    if (base.a != null)
                        throw base.a;
                }
            }
        }

        public bool g7()
        {
            bool result = this.lineMode;
            return result;
        }

        /// <summary>
        /// Stores line mode and applies it to r only while connected. Otherwise completeConnection
        /// applies it at the end of the handshake.
        /// </summary>
        public void cl(bool value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.lineMode = value;
                if (this.connectionState == 2)
                    this.r.cg(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Allowed only while idle or disconnecting (state 0 or 3). At any other time it throws
        /// error 211.
        /// </summary>
        public void ck(bool value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.firewallListener = value;
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public bool gu()
        {
            bool result = this.firewallListener;
            return result;
        }

        private void setSocketTraceParams(string value)
        {
            this.r.b2(value);
        }

        /// <summary>
        /// Hands an existing socket handle to r. Only allowed when fully idle (state 0), not while
        /// disconnecting.
        /// </summary>
        public void f(object handle)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState != 0)
                    throw new ipw61cr(211);
                this.r.g(handle);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Returns r's handle only while connected, and null in every other state.
        /// </summary>
        public object gt()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                return this.connectionState == 2 ? this.r.ef() : null;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Sets the host and then the port before starting, because ch reads both through iz.
        /// Either setter throws if a connection is already active.
        /// </summary>
        public void i1(nsoftware.core.j2cs.ipw61s host, int port)
        {
            this.bq(host);
            this.dv(port);
            this.ch(true);
        }

        public void e2()
        {
            this.ch(false);
        }

        /// <summary>
        /// Blocking read of the next data block. It clears af, turns data acceptance on, and
        /// repeats hc until iu stores a block in af. If the link drops first, it throws the error
        /// in base.a or, when none is stored, error 32000. iu then turns acceptance off again, so
        /// only one block is consumed per call.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s g5()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);

            try
            {
                if (this.connectionState != 2)
                    throw new ipw61cr(1117);

                this.e6();
                this.af = null;

                try
                {
                    this.cj(true);
                    while (this.af == null)
                    {
                        if (!this.f5())
                            throw base.a == null ? new ipw61cr(32000) : base.a;
                        this.hc();
                    }
                }
                finally
                {
                    // With synchronized events, releases what e6 set up, even when the wait
                    // throws.
                    if (this.synchronizeEvents)
                        this.f8();
                }

                return this.af;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public void d0(byte[] data)
        {
            this.d5(data);
        }

        /// <summary>
        /// Appends ipw61bp.g to the text, converts it through base.q.z, and sends it with d5.
        /// </summary>
        public void bp(nsoftware.core.j2cs.ipw61s text)
        {
            this.d5(base.q.z(nsoftware.core.j2cs.ipw61s.l(text, ipw61bp.g)));
        }

        public nsoftware.core.j2cs.ipw61s gz()
        {
            nsoftware.core.j2cs.ipw61s result = this.firewallHost;
            return result;
        }

        public void br(nsoftware.core.j2cs.ipw61s host)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.firewallHost = host != null ? host : ipw61bp.d;
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int g3()
        {
            int result = this.firewallPort;
            return result;
        }

        public void dr(int port)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.firewallPort = port;
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int g9()
        {
            int result = this.firewallType;
            return result;
        }

        /// <summary>
        /// Also picks a default proxy port when none is set: dt(1) with port 0 gives 80, and dt(3)
        /// with port 0 gives 1080. A port that is already nonzero stays as it is.
        /// </summary>
        public void dt(int type)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                {
                    this.firewallType = type;
                    if (this.firewallPort == 0)
                        this.firewallPort = type == 1 ? 80 : 1080;
                }
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// When both the user and the password are empty, the header value is reset to ipw61bp.d.
        /// Otherwise "user:password" goes through an ipw61c3 encoder, and its output becomes the
        /// value sent after "Proxy-authorization: basic".
        /// </summary>
        private void updateProxyAuthorization()
        {
            if (this.firewallUser.s() == 0 && this.firewallPassword.s() == 0)
            {
                this.proxyAuthorization = ipw61bp.d;
            }
            else
            {
                ipw61c3 encoder = new ipw61c3(null, new object());
                encoder.k = 1;
                encoder.dy(ipw61b2.t(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(this.firewallUser, nsoftware.core.j2cs.ipw61s.e(":")), this.firewallPassword)));
                try
                {
                    // An ipw61bn thrown by cx is ignored, and ed() is read anyway.
                    encoder.cx(4);
                }
                catch (ipw61bn)
                {
                }
                this.proxyAuthorization = ipw61b2.g(encoder.ed());
            }
        }

        public nsoftware.core.j2cs.ipw61s gp()
        {
            nsoftware.core.j2cs.ipw61s result = this.firewallUser;
            return result;
        }

        public void bm(nsoftware.core.j2cs.ipw61s user)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                {
                    this.firewallUser = user != null ? user : ipw61bp.d;
                    this.updateProxyAuthorization();
                }
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public nsoftware.core.j2cs.ipw61s g6()
        {
            nsoftware.core.j2cs.ipw61s result = this.firewallPassword;
            return result;
        }

        public void bn(nsoftware.core.j2cs.ipw61s password)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                {
                    this.firewallPassword = password != null ? password : ipw61bp.d;
                    this.updateProxyAuthorization();
                }
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public byte[] g4()
        {
            byte[] result = this.connectHeaders;
            return result;
        }

        /// <summary>
        /// Copies length bytes starting at offset, so later changes to the caller's array do not
        /// alter the headers. Null resets the headers to ipw61bp.b.
        /// </summary>
        public void bx(byte[] data, int offset, int length)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                {
                    if (data == null)
                        this.connectHeaders = ipw61bp.b;
                    else
                    {
                        this.connectHeaders = new byte[length];
                        nsoftware.core.j2cs.ipw61v.b(data, offset, this.connectHeaders, 0, length);
                    }
                }
                else
                    throw new ipw61cr(211);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Wrapper that sends a null array through as a zero-length reset.
        /// </summary>
        public void d6(byte[] data)
        {
            this.bx(data, 0, data == null ? 0 : data.Length);
        }

        public void bo(nsoftware.core.j2cs.ipw61s host)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                // The host passes through ipw61b2.x before r stores it. Outside states 0 and 3 it
                // throws error 1119.
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.r.b0(nsoftware.core.j2cs.ipw61s.c(ipw61b2.x(host)));
                else
                    throw new ipw61cr(1119);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public nsoftware.core.j2cs.ipw61s gq()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                // While connected, a host learned from a SOCKS5 BIND reply takes priority over the
                // host r reports.
                return this.connectionState == 2 && this.boundHost.s() > 0 ? this.boundHost : this.r.ec();
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Local port changes are refused with error 106 once a connection is in progress or up.
        /// </summary>
        public void du(int port)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.r.cx(port);
                else
                    throw new ipw61cr(106);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int gr()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                // Same priority as gq: a nonzero SOCKS5 bound port while connected, otherwise r's
                // port.
                return this.connectionState == 2 && this.boundPort != 0 ? this.boundPort : this.r.eq();
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public void bq(nsoftware.core.j2cs.ipw61s host)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.remoteHost = ipw61b2.x(host);
                else
                    throw new ipw61cr(101);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public nsoftware.core.j2cs.ipw61s f6()
        {
            nsoftware.core.j2cs.ipw61s result = this.remoteHost;
            return result;
        }

        public void dv(int port)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState == 0 || this.connectionState == 3)
                    this.remotePort = port;
                else
                    throw new ipw61cr(100);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int f7()
        {
            int result = this.remotePort;
            return result;
        }

        /// <summary>
        /// Adds thread registration through hj for synchronized events on top of the base step. ch,
        /// bw and g5 call it before blocking work and pair it with f8 afterwards.
        /// </summary>
        internal new void e6()
        {
            base.e6();
            if (this.synchronizeEvents)
                this.hj(Thread.CurrentThread);
        }

        protected internal void cp(bool value)
        {
            this.synchronizeEvents = value;
        }

        protected internal bool gw()
        {
            bool result = this.synchronizeEvents;
            return result;
        }

        /// <summary>
        /// Starts or stops the connection. When a timeout is set (base.c &gt; 0) and base.e is
        /// still 0, it calls e6 first, and the finally block later resets base.e to 0. A connect
        /// while connecting throws 1105, and while connected throws 104. iz waits for completion
        /// only when the timeout is nonzero.
        /// </summary>
        public void ch(bool connect)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                bool startTimer = base.c > 0 && base.e == 0L;

                if (connect)
                {
                    if (this.connectionState == 1)
                        throw new ipw61cr(1105);

                    if (this.connectionState == 2)
                        throw new ipw61cr(104);

                    if (startTimer)
                        this.e6();
                }

                try
                {
                    // A timeout of 0 gives wait=false, so iz returns right after starting r
                    // instead of looping on hc.
                    this.iz(connect, base.c != 0);
                }
                finally
                {
                    if (startTimer)
                    {
                        base.e = 0L;
                        if (this.synchronizeEvents)
                            this.f8();
                    }
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Core start and stop routine. A connect aims r at the proxy when firewallType is nonzero
        /// and at the remote host otherwise, then sets state 1 and clears the stored error with
        /// n(null). A disconnect from state 0 just closes r. Any other disconnect sets state 3
        /// first. When waiting, it repeats hc until connectionState differs from the value recorded
        /// before r.iz. Any failure sets state 0 before rethrowing, and a failure during the wait
        /// also closes r.
        /// </summary>
        internal void iz(bool connect, bool wait)
        {
            if (connect)
            {
                if (this.firewallType != 0)
                {
                    this.r.b1(nsoftware.core.j2cs.ipw61s.c(this.firewallHost));
                    this.r.cw(this.firewallPort);
                }
                else
                {
                    this.r.b1(nsoftware.core.j2cs.ipw61s.c(this.remoteHost));
                    this.r.cw(this.remotePort);
                }

                this.connectionState = 1;
                this.n(null);
                this.r.cj(true);
            }
            else if (this.connectionState == 0)
            {
                this.r.iz(false, false);
                return;
            }
            else
            {
                this.connectionState = 3;
                if (this.acceptData)
                    this.r.el();
            }

            this.waitMode = wait ? 1 : 2;
            // The loop below ends on any change from this value. For example, connecting starts at
            // 1 and ends when a0 sets 2 or 0.
            int initialState = this.connectionState;

            try
            {
                this.r.iz(connect, wait);
            }
            catch (ipw61bn error)
            {
                this.connectionState = 0;
                throw error;
            }

            // Mode 2 (no wait) returns at once, leaving the result to the later callbacks.
            if (this.waitMode != 1)
                return;

            while (initialState == this.connectionState)
            {
                try
                {
                    this.hc();
                }
                catch (ipw61bn error)
                {
                    this.connectionState = 0;
                    this.r.iz(false, false);
                    throw error;
                }
            }
        }

        public bool f5()
        {
            bool result = this.connectionState == 2;
            return result;
        }

        /// <summary>
        /// Stores the flag and, while connected, applies it to r at once.
        /// </summary>
        public void cj(bool value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.acceptData = value;
                if (this.connectionState == 2)
                    this.r.cj(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public bool go()
        {
            bool result = this.acceptData;
            return result;
        }

        /// <summary>
        /// Stores the value after it passes through ipw61b2.j, so changes to the caller's array do
        /// not alter it.
        /// </summary>
        public void d7(byte[] value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.eol = ipw61b2.j(value);
                if (this.connectionState == 2)
                    this.r.d0(this.eol);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Turns data acceptance off, applies the end-of-line bytes, the maximum line length and
        /// the line mode, then restores the earlier acceptance setting. This order keeps data from
        /// being delivered while only some of the three settings have changed.
        /// </summary>
        public void iq(byte[] eolValue, int lineLength, bool mode)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                bool previousAcceptData = this.go();
                this.cj(false);
                this.d7(eolValue);
                this.ds(lineLength);
                this.cl(mode);
                this.cj(previousAcceptData);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public void bz(byte[] data, int offset, int length)
        {
            this.d7(ipw61b2.a2(data, offset, length));
        }

        public byte[] gv()
        {
            byte[] result = this.eol;
            return result;
        }

        /// <summary>
        /// Null or empty input is ignored without taking the lock or checking the state.
        /// </summary>
        public void d5(byte[] data)
        {
            if (data == null || data.Length == 0)
                return;
            this.bw(data, 0, data.Length);
        }

        /// <summary>
        /// Zero-length or null data returns before the state check, so it never raises 1117 even
        /// when not connected. Nonempty data requires state 2. The timer setup and reset around
        /// r.bu follow the same pattern as ch.
        /// </summary>
        public void bw(byte[] data, int offset, int length)
        {
            if (data == null || length == 0)
                return;

            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.connectionState != 2)
                    throw new ipw61cr(1117);

                bool startTimer = base.c > 0 && base.e == 0L;
                if (startTimer)
                    this.e6();

                try
                {
                    this.r.bu(data, offset, length);
                }
                finally
                {
                    if (startTimer)
                    {
                        base.e = 0L;
                        if (this.synchronizeEvents)
                            this.f8();
                    }
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        internal void by(byte[] data, int flags, int chunkSize)
        {
            this.iy(data, 0, data.Length, flags, chunkSize);
        }

        /// <summary>
        /// Sends in chunks of at most chunkSize bytes and checks the connected state before each
        /// one. For example, 150000 bytes with chunkSize 65536 go out as 65536, 65536 and 18928.
        /// </summary>
        internal void iy(byte[] data, int offset, int length, int flags, int chunkSize)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                while (length > 0)
                {
                    if (this.connectionState != 2)
                        throw new ipw61cr(1117);
                    int count = length > chunkSize ? chunkSize : length;
                    this.r.ip(data, offset, count, flags);
                    offset = offset + count;
                    length = length - count;
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        internal void ix(byte[] data, int flags)
        {
            this.iy(data, 0, data.Length, flags, 65536);
        }

        internal void io(byte[] data, int offset, int length, int flags)
        {
            this.iy(data, offset, length, flags, 65536);
        }

        /// <summary>
        /// Reports 0 whenever not connected, without asking r.
        /// </summary>
        public int gx()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                return this.connectionState == 2 ? this.r.ej() : 0;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Stores the limit and applies it to r only while connected.
        /// </summary>
        public void ds(int value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.maxLineLength = value;
                if (this.connectionState == 2)
                    this.r.cu(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int g2()
        {
            int result = this.maxLineLength;
            return result;
        }

        public void cm(bool value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.r.cf(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public bool gy()
        {
            bool result = this.r.er();
            return result;
        }

        public void cn(bool value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.r.ch(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public bool g0()
        {
            bool result = this.r.em();
            return result;
        }

        public void ci(bool value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.r.ce(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public bool f4()
        {
            bool result = this.r.ee();
            return result;
        }

        public virtual void bh(int size)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.r.ct(size);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int gs()
        {
            int result = this.r.ed();
            return result;
        }

        public virtual void bi(int size)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.r.cv(size);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public int g1()
        {
            int result = this.r.en();
            return result;
        }

        /// <summary>
        /// Sets the timeout that ch and bw test (base.c) and then calls ipw61g.b on base.s while
        /// still holding the pair.
        /// </summary>
        public override void a2(int timeout)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                base.c = timeout;
                nsoftware.core.j2cs.ipw61g.b(base.s);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        public override int ab()
        {
            int result = base.c;
            return result;
        }

        /// <summary>
        /// Writes "CONNECT host:port HTTP/1.0" followed by ipw61bp.g. The Proxy-authorization line
        /// is added only when proxyAuthorization is nonempty. Then come any connectHeaders and
        /// finally ipw61bp.k. Example: host "a.b" and port 443 give the request line "CONNECT
        /// a.b:443 HTTP/1.0".
        /// </summary>
        private void sendHttpConnect()
        {
            nsoftware.core.j2cs.ipw61s request = nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("CONNECT "), this.remoteHost), nsoftware.core.j2cs.ipw61s.e(":"))) + this.remotePort + " "), ipw61a9.httpVersion), ipw61bp.g), this.proxyAuthorization.s() > 0 ? nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Proxy-authorization: basic "), this.proxyAuthorization), ipw61bp.g) : ipw61bp.d);
            this.r.dz(ipw61b2.t(nsoftware.core.j2cs.ipw61s.e(request.ToString())));
            if (this.connectHeaders.Length > 0)
                this.r.dz(this.connectHeaders);
            this.r.dz(ipw61bp.k);
        }

        /// <summary>
        /// Parses the proxy reply one line at a time. Incomplete pieces collect in responseBuffer
        /// until a complete piece closes the status line, and a trailing 13 byte is dropped. Later
        /// lines are skipped until a complete empty line, or one starting with 13, marks the end of
        /// the headers. Only then is the status code judged.
        /// </summary>
        private void processHttpResponse(byte[] line, bool complete)
        {
            if (this.statusLine == null)
            {
                if (complete)
                {
                    int length = line.Length;
                    if (line[line.Length - 1] == 13)
                    {
                        length--;
                        this.statusLine = this.responseBuffer.e(line, 0, length).ab();
                    }
                    else
                        this.statusLine = this.responseBuffer.x() == 0 ? line : this.responseBuffer.t(line).ab();
                }
                else
                    this.responseBuffer.t(line);
            }
            else if (complete && (line.Length == 0 || line[0] == 13))
            {
                try
                {
                    // Byte 9 is the first digit of the status code in "HTTP/1.x NNN"; 50 is '2'.
                    // Any other class fails the connection with error 118.
                    if (this.statusLine[9] == 50)
                    {
                        this.completeConnection();
                    }
                    else
                    {
                        throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error. "), ipw61b2.i(this.statusLine)), nsoftware.core.j2cs.ipw61s.e(".")));
                    }
                }
                catch (Exception)
                {
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error. "), ipw61b2.i(this.statusLine)), nsoftware.core.j2cs.ipw61s.e(".")));
                }
            }
        }

        /// <summary>
        /// Builds a SOCKS4 connect request: version 4, command 1, the port in big-endian order, the
        /// 4 IPv4 bytes, the user id and a closing zero byte, for user.Length + 9 bytes in all.
        /// Port 8080 gives bytes 31, 144. A host that is not dotted IPv4 is first resolved with
        /// Dns.GetHostByName, the first address is kept in remoteHost, and a failed lookup throws
        /// error 118.
        /// </summary>
        private void sendSocks4Request()
        {
            byte[] address = this.encodeAddress(this.remoteHost);
            if (address[0] != ipw61a9.addressTypeIPv4)
            {
                try
                {
                    this.remoteHost = nsoftware.core.j2cs.ipw61s.e(System.Net.Dns.GetHostByName(nsoftware.core.j2cs.ipw61s.c(this.remoteHost)).AddressList[0].ToString());
                    address = this.encodeAddress(this.remoteHost);
                }
                catch (Exception)
                {
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.e("Firewall error. Only resolved ip addresses are accepted."));
                }
            }
            byte[] user = ipw61b2.t(this.firewallUser);
            byte[] request = new byte[user.Length + 9];
            request[0] = 4;
            request[1] = 1;
            request[2] = (byte)(this.remotePort >> 8);
            request[3] = (byte)(this.remotePort & 255);
            // Skips byte 0 of the encoded address, which holds the address type, and copies the 4
            // IPv4 bytes.
            nsoftware.core.j2cs.ipw61v.b(address, 1, request, 4, 4);
            nsoftware.core.j2cs.ipw61v.b(user, 0, request, 8, user.Length);
            request[request.Length - 1] = 0;
            this.r.dz(request);
        }

        /// <summary>
        /// SOCKS4 reply code 90 grants the request. Codes 91 to 93 index socks4Replies at code
        /// minus 90. Any other code falls into the catch and is reported as "&lt;not known&gt;".
        /// </summary>
        private void processSocks4Reply(byte[] reply, bool complete)
        {
            if (reply[1] == 90)
            {
                this.completeConnection();
            }
            else
            {
                nsoftware.core.j2cs.ipw61s message;
                try
                {
                    message = nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(reply[1] + ": "), ipw61a9.socks4Replies[reply[1] - 90]);
                }
                catch (Exception)
                {
                    message = nsoftware.core.j2cs.ipw61s.e(reply[1] + ": <not known>");
                }
                throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error. "), message), nsoftware.core.j2cs.ipw61s.e(".")));
            }
        }

        private void sendSocks4aRequest()
        {
            try
            {
                this.sendSocks4Request();
            }
            catch (ipw61bn error)
            {
                if (error.b() != 118)
                    throw error;

                byte[] user = ipw61b2.t(this.firewallUser);
                byte[] address = this.encodeAddress(this.remoteHost);
                int addressLength = address.Length;
                // The size is 8 header bytes, the user id, its zero, the host name (the encoded
                // address minus its 2 type and length bytes) and a final zero.
                byte[] request = new byte[8 + user.Length + 1 + (addressLength - 2) + 1];
                request[0] = 4;
                request[1] = 1;
                request[2] = (byte)(this.remotePort >> 8);
                request[3] = (byte)(this.remotePort & 255);
                request[4] = 0;
                request[5] = 0;
                request[6] = 0;
                request[7] = 1;
                nsoftware.core.j2cs.ipw61v.b(user, 0, request, 8, user.Length);
                request[8 + user.Length] = 0;
                nsoftware.core.j2cs.ipw61v.b(address, 2, request, 9 + user.Length, addressLength - 2);
                request[request.Length - 1] = 0;
                this.r.dz(request);
            }
        }

        /// <summary>
        /// SOCKS5 greeting: version 5, two methods offered, 0 (no authentication) and 2 (username
        /// and password). processSocks5Reply step 1 reads the method the server chooses.
        /// </summary>
        private void sendSocks5Greeting()
        {
            this.r.dz(new byte[4]
            {
                5,
                2,
                0,
                2
            });
        }

        /// <summary>
        /// SOCKS5 username and password request: sub-version 1, then a length byte and the bytes
        /// for the user, then the same for the password. Each length is cast to a byte.
        /// </summary>
        private void sendSocks5Credentials()
        {
            byte[] user = ipw61b2.t(this.firewallUser);
            byte[] password = ipw61b2.t(this.firewallPassword);
            byte[] request = new byte[3 + user.Length + password.Length];
            request[0] = 1;
            request[1] = (byte)user.Length;
            nsoftware.core.j2cs.ipw61v.b(user, 0, request, 2, user.Length);
            request[2 + user.Length] = (byte)password.Length;
            nsoftware.core.j2cs.ipw61v.b(password, 0, request, 3 + user.Length, password.Length);
            this.r.dz(request);
        }

        private byte[] encodeAddress(nsoftware.core.j2cs.ipw61s host)
        {
            nsoftware.core.j2cs.ipw61a tokens = new nsoftware.core.j2cs.ipw61a(host, nsoftware.core.j2cs.ipw61s.e("."));
            byte[] address = new byte[5];
            address[0] = ipw61a9.addressTypeIPv4;
            int index = 1;
            while (tokens.g())
            {
                try
                {
                    if (index > 4)
                    {
                        // Index 6 is the marker that sends the code below to the domain form.
                        index = 6;
                        break;
                    }
                    address[index++] = (byte)int.Parse(nsoftware.core.j2cs.ipw61s.c(tokens.e()));
                }
                catch (FormatException)
                {
                    index = 6;
                }
            }
            if (index == 1 || index == 6)
            {
                // The size is cast to a byte to fill the one-byte length field, and the array is
                // sized from that byte.
                byte length = (byte)host.s();
                address = new byte[length + 2];
                address[0] = ipw61a9.addressTypeDomain;
                address[1] = length;
                nsoftware.core.j2cs.ipw61v.b(ipw61b2.t(host), 0, address, 2, length);
            }
            return address;
        }

        /// <summary>
        /// Passes 5 to r.cu before the command. That matches the first five bytes of a SOCKS5
        /// reply: version, reply code, reserved, address type and the first address byte, which
        /// processSocks5ReplyHeader uses. In listener mode it clears the bound and remote endpoints
        /// so that both BIND replies can fill them in.
        /// </summary>
        private void sendSocks5Command()
        {
            this.replyAddress = null;
            this.r.cu(5);
            if (this.firewallListener)
            {
                this.boundHost = ipw61bp.d;
                this.boundPort = 0;
                this.remoteHost = ipw61bp.d;
                this.remotePort = 0;
                this.sendSocks5Bind();
            }
            else
                this.sendSocks5Connect();
        }

        /// <summary>
        /// SOCKS5 CONNECT: version 5, command 1, reserved 0, the encoded address, then the port in
        /// big-endian order. The total is the address size plus 5.
        /// </summary>
        private void sendSocks5Connect()
        {
            byte[] address = this.encodeAddress(this.remoteHost);
            int length = address.Length;
            byte[] request = new byte[length + 5];
            request[0] = 5;
            request[1] = 1;
            request[2] = 0;
            nsoftware.core.j2cs.ipw61v.b(address, 0, request, 3, length);
            request[3 + length] = (byte)(this.remotePort >> 8);
            request[4 + length] = (byte)(this.remotePort & 255);
            this.r.dz(request);
        }

        /// <summary>
        /// SOCKS5 BIND request: command 2 with the address encoded from ipw61bp.d and port 0.
        /// </summary>
        private void sendSocks5Bind()
        {
            byte[] address = this.encodeAddress(ipw61bp.d);
            int length = address.Length;
            byte[] request = new byte[length + 5];
            request[0] = 5;
            request[1] = 2;
            request[2] = 0;
            nsoftware.core.j2cs.ipw61v.b(address, 0, request, 3, length);
            request[3 + length] = 0;
            request[4 + length] = 0;
            this.r.dz(request);
        }

        /// <summary>
        /// Works out how many bytes of the reply are still to read, from the address type and the
        /// first address byte already received. Type 1 (IPv4) needs 3 more octets plus 2 port
        /// bytes, so 5. Type 3 (name) needs the name's remaining bytes plus 2, where firstByte is
        /// the length. Type 4 (IPv6) needs 15 plus 2, so 17. It sets step 4 so the rest goes to
        /// processSocks5ReplyAddress.
        /// </summary>
        private void processSocks5ReplyHeader(byte addressType, byte firstByte)
        {
            nsoftware.core.j2cs.ipw61s address;
            int remaining;
            switch (addressType)
            {
                case 1:
                    address = nsoftware.core.j2cs.ipw61s.e((firstByte & 255) + ".");
                    remaining = 5;
                    break;
                case 3:
                    address = ipw61bp.d;
                    remaining = (byte)(firstByte + 2);
                    break;
                case 4:
                    address = nsoftware.core.j2cs.ipw61s.l(ipw61b2.o(firstByte), nsoftware.core.j2cs.ipw61s.e(":"));
                    remaining = 17;
                    break;
                default:
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error. "), ipw61b2.i(this.statusLine)), nsoftware.core.j2cs.ipw61s.e(".")));
            }
            // The address text is kept only in listener mode. A plain CONNECT does not decode it.
            if (this.firewallListener)
                this.replyAddress = address;
            this.socks5Step = 4;
            this.r.cu(remaining);
        }

        private void processSocks5ReplyAddress(byte[] data)
        {
            if (this.replyAddress == null)
            {
                this.completeConnection();
            }
            else
            {
                int port;
                try
                {
                    int index;
                    // The IPv4 prefix is the only form ending in "." and the name form starts
                    // empty, so these two tests tell the three address types apart.
                    if (this.replyAddress.f("."))
                    {
                        index = 3;
                        this.replyAddress = nsoftware.core.j2cs.ipw61s.l(this.replyAddress, nsoftware.core.j2cs.ipw61s.e(data[0] + "." + data[1] + "." + data[2]));
                    }
                    else if (this.replyAddress.s() == 0)
                    {
                        index = data.Length - 2;
                        this.replyAddress = ipw61b2.ax(data, 0, index);
                    }
                    else
                    {
                        for (index = 0; index < 15; ++index)
                        {
                            this.replyAddress = nsoftware.core.j2cs.ipw61s.l(this.replyAddress, ipw61b2.o(data[index]));
                            if (index < 14)
                                this.replyAddress = nsoftware.core.j2cs.ipw61s.l(this.replyAddress, nsoftware.core.j2cs.ipw61s.e(":"));
                        }
                    }
                    port = (data[index] & 255) << 8 | data[index + 1] & 255;
                }
                catch (Exception)
                {
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error. "), ipw61b2.i(this.statusLine)), nsoftware.core.j2cs.ipw61s.e(".")));
                }
                // The first BIND reply carries the proxy's bound endpoint, and the handshake
                // returns to step 3 for the second reply. The second reply names the peer that
                // connected, which becomes remoteHost and remotePort before the connection
                // completes.
                if (this.boundHost.s() == 0)
                {
                    this.boundHost = this.replyAddress;
                    this.boundPort = port;
                    this.socks5Step = 3;
                }
                else
                {
                    this.remoteHost = this.replyAddress;
                    this.remotePort = port;
                    this.completeConnection();
                }
                this.replyAddress = null;
            }
        }

        /// <summary>
        /// Drives the SOCKS5 handshake from socks5Step. Step 1 reads the chosen method (2 sends
        /// credentials, 0 skips to the command, anything else fails). Step 2 needs status 0 from
        /// the credential exchange. Step 3 checks the command reply code and hands the address
        /// header on. Step 4 reads the address tail.
        /// </summary>
        private void processSocks5Reply(byte[] reply, bool complete)
        {
            switch (this.socks5Step)
            {
                case 1:
                    if (reply[1] == 2)
                    {
                        this.socks5Step = 2;
                        this.sendSocks5Credentials();
                        break;
                    }
                    if (reply[1] == 0)
                    {
                        this.socks5Step = 3;
                        this.sendSocks5Command();
                        break;
                    }
                    if (reply[1] == 255)
                    {
                        this.socks5Step = 0;
                        throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.e("Firewall error. Authentication method not accepted by server."));
                    }
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.e("Firewall error. Authentication method not accepted by server."));
                case 2:
                    if (reply[1] == 0)
                    {
                        this.socks5Step = 3;
                        this.sendSocks5Command();
                        break;
                    }
                    this.socks5Step = 0;
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error. User "), this.firewallUser), nsoftware.core.j2cs.ipw61s.e(" not accepted.")));
                case 3:
                    if (reply[1] == 0)
                    {
                        this.processSocks5ReplyHeader(reply[3], reply[4]);
                        break;
                    }
                    nsoftware.core.j2cs.ipw61s message;
                    try
                    {
                        // Reply codes 1 to 8 index socks5Replies. A code of 9 or more lands in the
                        // catch and reads "Unassigned".
                        message = nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(reply[1] + ": "), ipw61a9.socks5Replies[reply[1]]);
                    }
                    catch (Exception)
                    {
                        message = nsoftware.core.j2cs.ipw61s.e(reply[1] + ": Unassigned");
                    }
                    this.socks5Step = 0;
                    throw new ipw61cr(118, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Firewall error."), message), nsoftware.core.j2cs.ipw61s.e(".")));
                case 4:
                    this.processSocks5ReplyAddress(reply);
                    break;
            }
        }

        /// <summary>
        /// Handles the outcome of the socket connect. On an error it raises a status notice, stores
        /// the error with n, and reports failure through a0 using base.a. On success it raises a
        /// firewall status notice when a proxy is set, then either completes the connection at once
        /// or starts the handshake for firewallType. Any handshake error is stored, state 0 is set
        /// in wait mode, and r is closed, with close errors ignored.
        /// </summary>
        internal void m(ipw61bn error)
        {
            if (error != null)
            {
                this.i2(nsoftware.core.j2cs.ipw61s.e("Connection status"), error);
                this.n(error);
                this.a0(base.a);
            }
            else
            {
                if (this.firewallType != 0)
                    this.i2(nsoftware.core.j2cs.ipw61s.e("Firewall connection status"), null);

                try
                {
                    switch (this.firewallType)
                    {
                        case 0:
                            this.completeConnection();
                            break;
                        case 1:
                            // Passes ipw61bp.j to r.d0, the call d7 uses for end-of-line bytes,
                            // and resets the reply parser state before the CONNECT request goes
                            // out.
                            this.r.d0(ipw61bp.j);
                            this.responseBuffer.y();
                            this.statusLine = null;
                            this.sendHttpConnect();
                            break;
                        case 2:
                            // A SOCKS4 reply is 8 bytes, and a SOCKS5 method reply is 2.
                            this.r.cu(8);
                            this.sendSocks4Request();
                            break;
                        case 3:
                            this.socks5Step = 1;
                            this.r.cu(2);
                            this.sendSocks5Greeting();
                            break;
                        case 4:
                            this.r.cu(8);
                            this.sendSocks4aRequest();
                            break;
                    }
                }
                catch (ipw61bn failure)
                {
                    this.n(failure);
                    if (this.waitMode == 1)
                        this.connectionState = 0;
                    try
                    {
                        this.r.iz(false, false);
                    }
                    catch (ipw61bn)
                    {
                        // ignore
                    }
                }
            }
        }

        /// <summary>
        /// Handles each block of incoming bytes. Blocks are ignored once base.a holds an error.
        /// While connected, the first block after g5 cleared af goes to af and acceptance is
        /// switched off, and every other block raises cz. Before the connected state, blocks are
        /// proxy replies routed by firewallType. A parser failure stores the error and closes r,
        /// and in wait mode it also sets state 0.
        /// </summary>
        internal void iu(byte[] data, bool complete)
        {
            if (base.a != null)
                return;

            if (this.connectionState == 2)
            {
                if (this.af == null)
                {
                    this.af = base.q.l(data);
                    this.cj(false);
                }
                else
                    this.cz(data, complete);
                return;
            }

            try
            {
                switch (this.firewallType)
                {
                    case 0:
                        // Direct connections can receive data before completeConnection has set
                        // state 2. The loop waits on base.s in 100 ms slices and then handles the
                        // block again once connected. It gives up if r's socket changes or a
                        // disconnect begins.
                        object previousSocket = this.r.eb();
                        while (previousSocket == (object)this.r.eb() && this.connectionState != 3)
                        {
                            nsoftware.core.j2cs.ipw61g.a(base.s, 100);
                            if (this.connectionState == 2)
                            {
                                this.iu(data, complete);
                                break;
                            }
                        }
                        break;
                    case 1:
                        this.processHttpResponse(data, complete);
                        break;
                    case 2:
                    case 4:
                        this.processSocks4Reply(data, complete);
                        break;
                    case 3:
                        this.processSocks5Reply(data, complete);
                        break;
                }
            }
            catch (ipw61bn failure)
            {
                this.n(failure);
                if (this.waitMode == 1)
                    this.connectionState = 0;
                try
                {
                    this.r.iz(false, false);
                }
                catch (ipw61bn)
                {
                    // ignore
                }
            }
        }

        /// <summary>
        /// Handles a close reported by r. Any error is stored first. A close while connecting ends
        /// the connect attempt through a0, using base.a or a new ipw61bn when none is stored. A
        /// close after connecting raises the disconnect through k. In state 0 nothing is raised.
        /// </summary>
        internal void l(ipw61bn error)
        {
            if (error != null)
                this.n(error);

            if (this.connectionState == 1)
            {
                this.a0(base.a == null ? new ipw61bn() : base.a);
            }
            else
            {
                if (this.connectionState == 0)
                    return;
                this.k(base.a);
            }
        }

        /// <summary>
        /// Errors are forwarded to de only while connected, and are dropped during the handshake.
        /// </summary>
        internal void j(ipw61bn error)
        {
            if (this.connectionState != 2)
                return;
            this.de(error);
        }

        internal void g8()
        {
            if (this.connectionState != 2)
                return;
            this.a3();
        }

        /// <summary>
        /// Final step for every path. It pauses reading on r, applies the end-of-line bytes, the
        /// maximum length and the line mode, marks the link connected through a0(null), then
        /// restores the caller's acceptance setting. The pause lets the settings take effect before
        /// the first data is delivered. A failure is stored, reported through a0, and r is closed.
        /// </summary>
        private void completeConnection()
        {
            this.i2(nsoftware.core.j2cs.ipw61s.e("Plain connection status"), null);
            try
            {
                this.r.cj(false);
                this.r.iq(this.eol, this.maxLineLength, this.r.ea());
                this.r.cg(this.lineMode);
                this.a0(null);
                this.r.cj(this.acceptData);
            }
            catch (ipw61bn failure)
            {
                this.n(failure);
                this.a0(failure);
                try
                {
                    this.r.iz(false, false);
                }
                catch (ipw61bn)
                {
                    // ignore
                }
            }
        }

        /// <summary>
        /// Makes the raising thread wait, in 100 ms slices on base.s, until eventDispatcher reports
        /// ready or an error is stored in base.a.
        /// </summary>
        internal void gn()
        {
            nsoftware.core.j2cs.ipw61g.b(base.s);
            while (base.a == null && !this.eventDispatcher.ready())
                nsoftware.core.j2cs.ipw61g.a(base.s, 100);
        }

        /// <summary>
        /// Runs the base step, then forces a non-waiting disconnect and ignores any error it
        /// throws.
        /// </summary>
        internal override void cy()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                base.cy();
                try
                {
                    this.iz(false, false);
                }
                catch (ipw61bn)
                {
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }

        internal override void ae(bool value)
        {
            base.ae(value);
        }

        /// <summary>
        /// Status notices queue for the base.f thread only when fireStatusFromMainThread is on and
        /// the caller is another thread. Otherwise they fire at once, with code 0 and "OK" when
        /// there is no error.
        /// </summary>
        public void i2(nsoftware.core.j2cs.ipw61s status, ipw61bn error)
        {
            if (this.fireStatusFromMainThread && base.f != null && Thread.CurrentThread != base.f)
            {
                this.eventDispatcher.setEvent(status, error);
                this.gn();
            }
            else if (error == null)
            {
                this.db(status, 0, nsoftware.core.j2cs.ipw61s.e("OK"), ipw61bp.d);
            }
            else
            {
                this.db(status, error.b(), error.da(), ipw61bp.d);
            }
        }

        /// <summary>
        /// Called off the base.f thread, it queues the result and waits in gn. On that thread, or
        /// when there is no base.f, it sets state 2 on success or 0 on failure before raising the
        /// connect event, so the handlers already see the new state.
        /// </summary>
        public virtual void a0(ipw61bn error)
        {
            if (base.f != null && Thread.CurrentThread != base.f)
            {
                this.eventDispatcher.setEvent(error);
                this.gn();
            }
            else
            {
                this.connectionState = error == null ? 2 : 0;
                if (error != null)
                {
                    this.dc(error.b(), error.da());
                }
                else
                {
                    this.dc(0, nsoftware.core.j2cs.ipw61s.e("OK"));
                }
            }
        }

        /// <summary>
        /// Same queueing rule as a0. It always sets state 0 before raising the disconnect event,
        /// with code 0 and "OK" when there is no error.
        /// </summary>
        public virtual void k(ipw61bn error)
        {
            if (base.f != null && Thread.CurrentThread != base.f)
            {
                this.eventDispatcher.setExceptionEvent(error);
                this.gn();
            }
            else
            {
                this.connectionState = 0;
                if (error != null)
                {
                    this.dd(error.b(), error.da());
                }
                else
                {
                    this.dd(0, nsoftware.core.j2cs.ipw61s.e("OK"));
                }
            }
        }

        public virtual void dc(int code, nsoftware.core.j2cs.ipw61s description)
        {
            if (this.eventSink != null)
                this.eventSink.b9(code, description);
        }

        /// <summary>
        /// The extra argument is not passed to the sink.
        /// </summary>
        public virtual void db(nsoftware.core.j2cs.ipw61s status, int code, nsoftware.core.j2cs.ipw61s description, nsoftware.core.j2cs.ipw61s extra)
        {
            if (this.eventSink != null)
                this.eventSink.b9(status, code, description);
        }

        public virtual void cz(byte[] data, bool complete)
        {
            if (this.eventSink != null)
                this.eventSink.b9(data, complete);
        }

        public virtual void ac(int code, byte[] data)
        {
        }

        public virtual void de(ipw61bn error)
        {
            if (this.eventSink != null)
                this.eventSink.cb(error.b(), error.da());
        }

        public virtual void a3()
        {
            if (this.eventSink != null)
                this.eventSink.b9();
        }

        public virtual void dd(int code, nsoftware.core.j2cs.ipw61s description)
        {
            if (this.eventSink != null)
                this.eventSink.ca(code, description);
        }

        /// <summary>
        /// socks5Replies is indexed by the SOCKS5 reply code 0 to 8. socks4Replies is indexed by
        /// the SOCKS4 code minus 90. Entry 0 of each is never read, because the success codes do
        /// not reach the lookup.
        /// </summary>
        static ipw61a9()
        {
            ipw61a9.addressTypeIPv4 = 1;
            ipw61a9.addressTypeDomain = 3;
            ipw61a9.httpVersion = nsoftware.core.j2cs.ipw61s.e("HTTP/1.0");
            ipw61a9.socks5Replies = new nsoftware.core.j2cs.ipw61s[9]
            {
                ipw61bp.d,
                nsoftware.core.j2cs.ipw61s.e("General SOCKS server failure."),
                nsoftware.core.j2cs.ipw61s.e("Connection not allowed by ruleset."),
                nsoftware.core.j2cs.ipw61s.e("Network unreachable."),
                nsoftware.core.j2cs.ipw61s.e("Host unreachable."),
                nsoftware.core.j2cs.ipw61s.e("Connection refused."),
                nsoftware.core.j2cs.ipw61s.e("TTL expired."),
                nsoftware.core.j2cs.ipw61s.e("Command not supported."),
                nsoftware.core.j2cs.ipw61s.e("Address type not supported.")
            };
            ipw61a9.socks4Replies = new nsoftware.core.j2cs.ipw61s[4]
            {
                ipw61bp.d,
                nsoftware.core.j2cs.ipw61s.e("Request rejected or failed."),
                nsoftware.core.j2cs.ipw61s.e("Request rejected because SOCKS server cannot connect to identd on the client."),
                nsoftware.core.j2cs.ipw61s.e("Request rejected because the client program and identd report different user-ids.")
            };
        }
    }
}
