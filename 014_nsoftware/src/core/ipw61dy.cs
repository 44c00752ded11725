/*
 * Wraps an IPv4 UDP socket. Settings are kept in fields and pushed onto the socket when c5 creates
 * it, or read back when a socket was adopted through f. c5 binds, optionally connects, applies
 * options and starts the receive loop: fd posts one BeginReceiveFrom, and OnReceive hands each
 * datagram to the c7 hook before calling fd again. c6 closes the socket, and a callback whose
 * state is no longer udpSocket stops without re-arming. Host names resolve through
 * Dns.BeginResolve while the caller polls x(100), and request ids let stale replies be ignored.
 */
using nsoftware.core.j2cs;
using System;
using System.Net;
using System.Net.Sockets;

namespace nsoftware.core
{
    internal class ipw61dy : ipw61b6
    {
        /// <summary>
        /// Built once in the constructor and reused for every resolve and receive.
        /// </summary>
        private AsyncCallback localResolveCallback;
        private AsyncCallback remoteResolveCallback;
        private AsyncCallback receiveCallback;
        /// <summary>
        /// Incremented on every remote host change. Callbacks carrying an older id are ignored, so a slow
        /// DNS reply cannot overwrite a newer address.
        /// </summary>
        private int dnsRequestId;
        /// <summary>
        /// Incremented on every local host change, with the same purpose as dnsRequestId.
        /// </summary>
        private int localDnsRequestId;

        protected IPAddress localAddress;

        protected EndPoint localEndPoint;

        protected IPAddress remoteAddress;

        protected EndPoint remoteEndPoint;

        /// <summary>
        /// Sender of the latest datagram. c5 resets it to null, and e8 falls back to remoteHost
        /// while it is null.
        /// </summary>
        protected EndPoint receiveEndPoint;

        /// <summary>
        /// The byte count each receive may fill. c5 reallocates message to this size, so the two
        /// agree once a socket is open.
        /// </summary>
        private int maxPacketSize = 4096;
        private byte[] message = new byte[4096];
        private String remoteHost = "";
        private int remotePort = 0;
        private String localHost = "";
        private int localPort = 0;
        private bool connected = false;
        private int inBufferSize = 2048;
        private int outBufferSize = 2048;
        private bool acceptData = true;
        private bool useConnection = false;
        private bool dontRoute = false;
        /// <summary>
        /// 0 until set. ao turns 0 or a negative value into 255 in this field without touching the
        /// socket.
        /// </summary>
        protected int timeToLive = 0;
        private int qosFlags = 0;
        private bool shareLocalPort = false;

        protected Socket udpSocket = null;

        internal ipw61dy(object javaThis)
            : base(javaThis)
        {
            localResolveCallback = new AsyncCallback(b);
            remoteResolveCallback = new AsyncCallback(c);
            receiveCallback = new AsyncCallback(OnReceive);
        }

        /// <summary>
        /// AbsoluteTimeout is matched here first, so the base branch for it is not reached from
        /// this class. SocketHandle passes attrib.d() to f. Unmatched names fall through to
        /// ipw61b6.c9.
        /// </summary>
        protected internal override ipw61s c9(ipw61en attrib)
        {
            if (attrib.a((ipw61s.e("QOSFlags"))))
            {
                if (!attrib.b())
                {
                    dp(attrib.c());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + fa());
                }

            }
            else if (attrib.a((ipw61s.e("ShareLocalPort"))))
            {
                if (!attrib.b())
                {
                    ch(attrib.e());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + fj());
                }

            }
            else if (attrib.a((ipw61s.e("UseConnection"))))
            {
                if (!attrib.b())
                {
                    cj(attrib.e());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + fh());
                }

            }
            else if (attrib.a((ipw61s.e("MaxPacketSize"))))
            {
                if (!attrib.b())
                {
                    dl(attrib.c());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + ff());
                }

            }
            else if (attrib.a((ipw61s.e("InBufferSize"))))
            {
                if (!attrib.b())
                {
                    dm(attrib.c());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + fm());
                }

            }
            else if (attrib.a((ipw61s.e("OutBufferSize"))))
            {
                if (!attrib.b())
                {
                    @do(attrib.c());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + fg());
                }

            }
            else if (attrib.a((ipw61s.e("AbsoluteTimeout"))))
            {
                if (!attrib.b())
                {
                    cq(attrib.e());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + he());
                }

            }
            else if (attrib.a((ipw61s.e("SocketHandle"))))
            {
                if (!attrib.b())
                {
                    f(attrib.d());
                    return ipw61bp.d;
                }
                else
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + fb());
                }

            }
            else if (attrib.a((ipw61s.e("TimeToLive"))))
            {
                if (attrib.b())
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + an());
                ao(attrib.c());
                return ipw61bp.d;
            }
            return base.c9(attrib);
        }

        /// <summary>
        /// Closes the current socket only if connected, then adopts the given object; a non-Socket
        /// object throws InvalidCastException. connected stays false, so c5 must run next, and it
        /// then reads both endpoints from the adopted socket instead of binding.
        /// </summary>
        internal void f(Object socketHandle)
        {
            ipw61g.d(s);
            try
            {
                if (connected)
                {
                    c6();
                }
                udpSocket = (Socket)socketHandle;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal Object fb()
        {
            return udpSocket;
        }

        internal void d5(byte[] data)
        {
            dy(data);
        }

        /// <summary>
        /// Prefers the live socket's value. With no socket, or if the read fails, the cached field
        /// is returned.
        /// </summary>
        internal virtual int an()
        {
            if (udpSocket != null)
            {
                try
                {
                    timeToLive = (int)(udpSocket.GetSocketOption(SocketOptionLevel.IP, SocketOptionName.IpTimeToLive));
                }
                catch (Exception e)
                {
                }
            }
            return timeToLive;
        }

        internal virtual void ao(int val)
        {
            // Example: ao(64) stores 64 and applies it; ao(0) stores 255 but skips the socket. am
            // calls ao(timeToLive) on each new socket, so the default 0 becomes 255 in the field
            // while the socket keeps its system value.
            timeToLive = (val > 0) ? val : 255;
            if ((udpSocket != null) && (val != 0))
            {
                try
                {
                    udpSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.IpTimeToLive, val);
                }
                catch (Exception e)
                {
                    throw new ipw61ds(700, ipw61s.e("Could not set TimeToLive [" + e.ToString()
                        + "]."));
                }
            }
        }

        /// <summary>
        /// Refreshes the stored type-of-service value from the live socket when one exists,
        /// swallowing read errors.
        /// </summary>
        internal int fa()
        {
            if (udpSocket != null)
            {
                try
                {
                    qosFlags = (int)(udpSocket.GetSocketOption(SocketOptionLevel.IP, SocketOptionName.TypeOfService));
                }
                catch (Exception e)
                {
                }
            }
            return qosFlags;
        }

        internal void dp(int val)
        {
            // The field is set before the socket call, so a failed set still keeps the new value,
            // and am applies it again to the next socket.
            qosFlags = val;
            if (udpSocket != null)
            {
                try
                {
                    udpSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.TypeOfService, val);
                }
                catch (Exception e)
                {
                    throw new ipw61ds(700, ipw61s.e("Could not set QOSFlags [" + e.ToString()
                        + "]."));
                }
            }
        }

        /// <summary>
        /// Records error 301 through the base class, then closes the socket, which also stops any
        /// pending OnReceive.
        /// </summary>
        internal override void cy()
        {
            ipw61g.d(s);
            try
            {
                base.cy();
                c6();
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// true opens the socket and fails with ipw61ds(104) if it is already open; false closes it
        /// and does nothing when not open.
        /// </summary>
        internal void cg(bool val)
        {
            ipw61g.d(s);
            try
            {
                if (val)
                {
                    if (c2())
                        throw new ipw61ds(104);
                    c5();
                }
                else
                {
                    if (c2())
                        c6();
                }
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal virtual bool c2()
        {
            ipw61g.d(s);
            try
            {
                return connected;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// c5 calls this only when no socket was adopted through f; it is virtual, so a subclass
        /// can create a different socket.
        /// </summary>
        protected virtual void c3()
        {
            udpSocket = new Socket(AddressFamily.InterNetwork,
                SocketType.Dgram, ProtocolType.Udp);
        }

        /// <summary>
        /// Each option is applied in its own try, so one failure does not stop the rest; dontRoute
        /// is applied only when true. Enabling Broadcast sits outside any try, so its failure
        /// reaches c5, which closes the socket and rethrows.
        /// </summary>
        protected virtual void am()
        {
            try
            {
                dm(inBufferSize);
            }
            catch (Exception)
            {
            }
            try
            {
                @do(outBufferSize);
            }
            catch (Exception)
            {
            }
            try
            {
                if (dontRoute)
                    ci(dontRoute);
            }
            catch (Exception)
            {
            }
            try
            {
                dp(qosFlags);
            }
            catch (Exception)
            {
            }
            try
            {
                ao(timeToLive);
            }
            catch (Exception)
            {
            }
            udpSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, 1);
        }

        /// <summary>
        /// Trace with no local host set: e7 returns c1()'s empty string, b2 clears localAddress and
        /// returns, so the socket binds to IPAddress.Any on localPort; port 0 lets the system
        /// choose. Both results stay cached until b2 or dq clears them.
        /// </summary>
        protected void fk()
        {
            if (localAddress == null)
                b2(e7());
            if (localEndPoint == null)
                localEndPoint = new IPEndPoint((localAddress == null) ? IPAddress.Any : localAddress, localPort);
        }

        /// <summary>
        /// Builds and caches the destination. A missing address or a port of 0 throws ipw61cr(102).
        /// t and dn clear the cache, so a changed address or port takes effect.
        /// </summary>
        protected virtual void c4()
        {
            if (remoteEndPoint == null)
            {
                if (remoteAddress == null)
                    throw new ipw61cr(102);
                if (remotePort == 0)
                    throw new ipw61cr(102);
                remoteEndPoint = new IPEndPoint(remoteAddress, remotePort);
            }
        }

        protected virtual void c5()
        {
            try
            {
                // The new-socket path creates, binds and optionally connects. The else path takes
                // both endpoints from a socket adopted through f and skips am.
                if (udpSocket == null)
                {
                    c3();
                    // ReuseAddress has to be set before Bind for the local port to be shared.
                    if (shareLocalPort)
                        udpSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                    fk();
                    udpSocket.Bind(localEndPoint);
                    // Connecting fixes the remote end at creation, which is why cj, t and dn
                    // refuse changes while such a socket exists.
                    if (useConnection)
                    {
                        c4();
                        udpSocket.Connect(remoteEndPoint);
                    }
                    am();
                }
                else
                {
                    localEndPoint = udpSocket.LocalEndPoint;
                    remoteEndPoint = udpSocket.RemoteEndPoint;
                }
                udpSocket.Blocking = true;
                receiveEndPoint = null;
                // Resized here because dl refuses to change maxPacketSize while a socket exists.
                message = new byte[maxPacketSize];
                // The first receive is posted before connected is set. Any failure in this block
                // closes the socket through c6 and is rethrown wrapped in ipw61bn.
                fd();
                connected = true;
            }
            catch (Exception e)
            {
                c6();
                throw new ipw61bn(e);
            }
        }

        /// <summary>
        /// Shutdown and Close each swallow their own errors, so cleanup always reaches the end. A
        /// null udpSocket makes OnReceive's state check fail, ending the receive loop. connected is
        /// cleared only when a socket existed.
        /// </summary>
        protected virtual void c6()
        {
            if (udpSocket != null)
            {
                try
                {
                    udpSocket.Shutdown(SocketShutdown.Both);
                }
                catch (Exception e)
                {
                }
                try
                {
                    udpSocket.Close();
                }
                catch (Exception e)
                {
                }
                udpSocket = null;
                connected = false;
            }
        }

        /// <summary>
        /// Fixed once a socket exists (ipw61ds(117)), because c5 connects only when it creates the
        /// socket.
        /// </summary>
        internal void cj(bool val)
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                    throw new ipw61ds(117);
                useConnection = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal bool fh()
        {
            return useConnection;
        }

        /// <summary>
        /// Fixed once a socket exists (ipw61ds(112)), because the receive buffer is sized in c5.
        /// </summary>
        internal void dl(int val)
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                    throw new ipw61ds(112);
                maxPacketSize = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal int ff()
        {
            return maxPacketSize;
        }

        internal void bw(byte[] data, int offset, int length)
        {
            // Null data or a zero length returns silently, before the ipw61g.d(s) call.
            if ((data == null) || (length == 0)) return;
            ipw61g.d(s);
            try
            {
                if (udpSocket == null)
                    throw new ipw61ds(109);
                // Every send goes to remoteEndPoint through SendTo, built by c4 if needed. Any
                // failure, c4's included, is wrapped in a new ipw61bn. dw then restarts a
                // non-absolute timeout.
                try
                {
                    c4();
                    udpSocket.SendTo(data, offset, length, SocketFlags.None, remoteEndPoint);
                    dw(length);
                }
                catch (Exception e)
                {
                    throw new ipw61bn(e);
                }
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal void dy(byte[] data)
        {
            if ((data == null) || (data.Length == 0)) return;
            bw(data, 0, data.Length);
        }

        /// <summary>
        /// The socket option is set first, so after a failed set the ipw61ds(700) leaves the stored
        /// dontRoute unchanged.
        /// </summary>
        internal void ci(bool val)
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                {
                    try
                    {
                        udpSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontRoute, val);
                    }
                    catch (Exception e)
                    {
                        throw new ipw61ds(700, ipw61s.e("Could not set DontRoute [" + e.ToString()
                            + "]."));
                    }
                }
                dontRoute = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Refreshes the stored flag from the live socket, treating any nonzero option value as
        /// true.
        /// </summary>
        internal bool fe()
        {
            if (udpSocket != null)
            {
                try
                {
                    dontRoute = ((int)udpSocket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontRoute)) != 0;
                }
                catch (Exception e)
                {
                }
            }
            return dontRoute;
        }

        public bool fj()
        {
            return shareLocalPort;
        }

        /// <summary>
        /// Not checked against an open socket. Only c5 reads it when creating a socket, so a change
        /// applies from the next one.
        /// </summary>
        public void ch(bool val)
        {
            shareLocalPort = val;
        }

        /// <summary>
        /// Example: dm(1024) stores 1024 but leaves the socket alone; dm(65536) sets ReceiveBuffer
        /// to 65536. A failed set throws ipw61ds(700) before the field changes.
        /// </summary>
        internal void dm(int val)
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                {
                    try
                    {
                        if (val > 2048)
                            udpSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, val);
                    }
                    catch (Exception e)
                    {
                        throw new ipw61ds(700, ipw61s.e("Could not set InBufferSize [" + e.ToString()
                            + "]."));
                    }
                }
                inBufferSize = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal int fm()
        {
            return inBufferSize;
        }

        /// <summary>
        /// Same rule as dm, applied to SendBuffer.
        /// </summary>
        internal void @do(int val)
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                {
                    try
                    {
                        if (val > 2048)
                            udpSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, val);
                    }
                    catch (Exception e)
                    {
                        throw new ipw61ds(700, ipw61s.e("Could not set OutBufferSize [" + e.ToString()
                            + "]."));
                    }
                }
                outBufferSize = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal int fg()
        {
            return outBufferSize;
        }

        /// <summary>
        /// Refused with ipw61ds(107) while connected. Bumping localDnsRequestId first makes earlier
        /// replies stale. null counts as empty, and empty leaves localAddress null so fk binds to
        /// any address. A literal address is parsed directly; anything else resolves asynchronously
        /// while the loop polls x(100). The loop ends when b fills localAddress or when x throws
        /// the error b recorded.
        /// </summary>
        internal void b2(String val)
        {
            ipw61g.d(s);
            try
            {
                if (connected)
                    throw new ipw61ds(107);
                localDnsRequestId++;
                localAddress = null;
                localEndPoint = null;
                localHost = ((val != null) ? val : "");
                if (localHost.Length == 0)
                    return;
                try
                {
                    localAddress = IPAddress.Parse(localHost);
                    return;
                }
                catch (FormatException)
                {
                }
                // Clears any old pendingError so it is not thrown at once, and restarts the
                // timeout clock.
                e6();
                Dns.BeginResolve(localHost, localResolveCallback, localDnsRequestId);
                while (localAddress == null)
                {
                    x(100);
                }
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Ignores replies whose state is not the current id; the boxed int is compared by value.
        /// Takes the first resolved address and replaces localHost with its text. A failure becomes
        /// pendingError, which the polling loop in b2 throws.
        /// </summary>
        internal void b(IAsyncResult result)
        {
            ipw61g.d(s);
            try
            {
                if (!localDnsRequestId.Equals(result.AsyncState))
                    return;
                try
                {
                    localAddress = Dns.EndResolve(result).AddressList[0];
                    localHost = localAddress.ToString();
                }
                catch (Exception e)
                {
                    pendingError = new ipw61bn(e);
                }
                ipw61g.b(s);
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Order of preference: the resolved localAddress text, then localHost, then c1().
        /// </summary>
        internal virtual String e7()
        {
            ipw61g.d(s);
            try
            {
                if (localAddress != null)
                    return localAddress.ToString();
                if (localHost.Length > 0)
                    return localHost;
                return c1();
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Default used when no local host is set. The empty string here makes fk bind to
        /// IPAddress.Any.
        /// </summary>
        protected virtual String c1()
        {
            String s = "";
            return s;
        }

        /// <summary>
        /// Throws ipw61cr(106) once a socket exists. Clearing localEndPoint makes fk rebuild it
        /// with the new port.
        /// </summary>
        internal void dq(int val)
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                    throw new ipw61cr(106);
                localEndPoint = null;
                localPort = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// With a socket open, this returns the bound port, such as the system-chosen one when
        /// localPort was 0.
        /// </summary>
        internal int fc()
        {
            ipw61g.d(s);
            try
            {
                if (udpSocket != null)
                    return ((IPEndPoint)udpSocket.LocalEndPoint).Port;
                return localPort;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Refused with ipw61cr(101) only while a connected-mode socket exists; otherwise the next
        /// send uses the new address. Unlike b2, it clears pendingError without restarting the
        /// timeout clock.
        /// </summary>
        public virtual void t(ipw61s remote_addr)
        {
            ipw61g.d(s);
            try
            {
                if ((udpSocket != null) && (useConnection))
                    throw new ipw61cr(101);
                dnsRequestId++;
                remoteAddress = null;
                remoteEndPoint = null;
                remoteHost = ipw61s.c(((remote_addr != null) ? remote_addr : ipw61bp.d));
                if (remoteHost.Length == 0)
                    return;
                try
                {
                    remoteAddress = IPAddress.Parse(remoteHost);
                    return;
                }
                catch (FormatException)
                {
                }
                pendingError = null;
                Dns.BeginResolve(remoteHost, remoteResolveCallback, dnsRequestId);
                // Ends when c fills remoteAddress or when x throws the error c recorded. If that
                // error is set just after an x call, t returns with remoteAddress still null.
                while ((remoteAddress == null) && (pendingError == null))
                {
                    x(100);
                }
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Mirrors b for the remote side. After success remoteHost holds the address text, so fi
        /// returns that rather than the name passed to t.
        /// </summary>
        internal void c(IAsyncResult result)
        {
            ipw61g.d(s);
            try
            {
                if (!dnsRequestId.Equals(result.AsyncState))
                    return;
                try
                {
                    remoteAddress = Dns.EndResolve(result).AddressList[0];
                    remoteHost = remoteAddress.ToString();
                }
                catch (Exception e)
                {
                    pendingError = new ipw61bn(e);
                }
                ipw61g.b(s);
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal String fi()
        {
            String s = remoteHost;
            return s;
        }

        /// <summary>
        /// Sender address of the most recent datagram, or remoteHost before any datagram has
        /// arrived since c5.
        /// </summary>
        public String e8()
        {
            String getter = (receiveEndPoint != null) ? ((IPEndPoint)receiveEndPoint).Address.ToString() : remoteHost;
            return getter;
        }

        /// <summary>
        /// Refused with ipw61cr(101) while a connected-mode socket exists. Clearing remoteEndPoint
        /// makes c4 rebuild it with the new port.
        /// </summary>
        internal void dn(int val)
        {
            ipw61g.d(s);
            try
            {
                if ((udpSocket != null) && (useConnection))
                    throw new ipw61cr(101);
                remoteEndPoint = null;
                remotePort = val;
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal int e9()
        {
            return remotePort;
        }

        /// <summary>
        /// While this is false, OnReceive holds a received datagram in a loop of waits of 100 and
        /// posts no further receive.
        /// </summary>
        internal void ck(bool val)
        {
            ipw61g.d(s);
            try
            {
                acceptData = val;
                ipw61g.b(s);
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        internal bool fl()
        {
            return acceptData;
        }

        /// <summary>
        /// Posts a single receive of up to maxPacketSize bytes into message, with the socket itself
        /// as state so OnReceive can spot a stale callback. A failed post is reported to c8 as a
        /// code and message from a wrapping ipw61bn, then retried until it succeeds or udpSocket
        /// becomes null.
        /// </summary>
        internal void fd()
        {
            bool rd = false;
            while ((udpSocket != null) && (!rd))
            {
                try
                {
                    EndPoint rep = new IPEndPoint(IPAddress.Any, 0);
                    udpSocket.BeginReceiveFrom(message, 0, maxPacketSize, SocketFlags.None,
                      ref rep, receiveCallback, udpSocket);
                    rd = true;
                }
                catch (Exception e)
                {
                    ipw61bn exc = new ipw61bn(e);
                    c8(exc.b(), exc.da());
                }
            }
        }

        private void OnReceive(IAsyncResult ar)
        {
            ipw61g.d(s);
            try
            {
                // A callback from a socket that was closed or replaced stops here without
                // re-arming, which ends that loop.
                if (ar.AsyncState != udpSocket)
                    return;
                try
                {
                    EndPoint from = new IPEndPoint(IPAddress.Any, 0);
                    int length = udpSocket.EndReceiveFrom(ar, ref from);
                    receiveEndPoint = from;
                    // Rechecks the socket after each wait, so a close ends the hold without
                    // delivering.
                    while (!acceptData)
                    {
                        ipw61g.a(s, 100);
                        if (ar.AsyncState != udpSocket)
                            return;
                    }
                    // Copies exactly the received bytes, for example 512 of a 4096-byte buffer,
                    // because the next receive reuses message.
                    byte[] buffer2 = new byte[length];
                    Array.Copy(message, 0, buffer2, 0, length);
                    dw(length);
                    c7(buffer2, ipw61s.e(((IPEndPoint)receiveEndPoint).Address.ToString()),
                      ((IPEndPoint)receiveEndPoint).Port);
                    // c7 may close or replace the socket; in that case no new receive is posted.
                    if (ar.AsyncState != udpSocket)
                        return;
                }
                catch (Exception e)
                {
                }
                // Errors from receiving or from c7 are swallowed, and the next receive is posted
                // anyway.
                fd();
            }
            finally
            {
                ipw61g.c(s);
            }
        }

        /// <summary>
        /// Empty hook called once per datagram with its own copy of the bytes and the sender's
        /// address and port; derived classes override it.
        /// </summary>
        public virtual void c7(byte[] datagram, ipw61s from_addr, int from_port)
        {
        }

        /// <summary>
        /// Empty hook for the receive-post failures fd reports.
        /// </summary>
        public virtual void c8(int error_code, ipw61s message)
        {
        }
    }
}
