/*
 * Manages one TCP connection for an owner component: it resolves remote and local host names,
 * opens or adopts a socket, receives into a circular buffer, splits incoming bytes into lines,
 * terminator-delimited records or fixed-size chunks, and writes outgoing data, handling a socket
 * that cannot take more yet. The host and port setters throw once a socket exists, while the
 * option setters store the value and also push it to a live socket. iz drives connect and
 * disconnect through eh. b completes the connect, es posts each receive, e takes its result, and
 * el drains the buffer and re-arms the next receive. Asynchronous callbacks compare their state
 * object with the current socket or resolve token, so completions from a closed socket or an
 * earlier lookup are dropped. Results reach subclasses through virtual hooks (@as, at, au, av, aw,
 * ax) that do nothing by default.
 */
namespace nsoftware.core {
  using System;
  using System.Net;
  using System.Net.Sockets;
  using System.Runtime.CompilerServices;
  using System.Threading;

  internal class ipw61cl : ipw61bp
  {
    /// <summary>
    /// When non-null, eh passes each new socket through oa.a, and b1 falls back to a loopback
    /// address instead of rethrowing a failed wait; b2 creates and disposes it.
    /// </summary>
    internal ipw61ed oa = null;
    /// <summary>
    /// 0 while a caller waits for the connect (iz with wait) or is inside ip, 1 otherwise; ek, j,
    /// WaitWritable and a branch on it, so it must be set before the operation starts.
    /// </summary>
    private int callMode = 0;
    private ipw61ax socket = null;
    private String remoteHost = "";
    /// <summary>
    /// Socket handed to the constructor; eh reuses it on every connect instead of creating a new
    /// one whenever it is non-null.
    /// </summary>
    private object initialSocket = null;
    private int remotePort = 0;
    /// <summary>
    /// A fresh object is created on each b1 call; d ignores any completion whose state is not this
    /// exact object, so a lookup started for an earlier host cannot overwrite the address.
    /// </summary>
    private object remoteResolveToken = null;
    private IPAddress remoteAddress = null;
    private String localHost = "";
    private object localResolveToken = null;
    private int localPort = 0;
    private IPAddress localAddress = null;
    private int receiveBufferSize = 2048;
    private int sendBufferSize = 2048;
    private bool splitLines = false;
    /// <summary>
    /// When non-empty, el cuts incoming data at each occurrence, and eo holds back partial data
    /// shorter than maxChunkSize.
    /// </summary>
    private byte[] eol = ipw61bp.b;
    /// <summary>
    /// Largest chunk delivered without a terminator; the constructor and es keep the receive buffer
    /// at maxChunkSize + 1 bytes.
    /// </summary>
    private int maxChunkSize = 2048;
    /// <summary>
    /// 10 or 13 after ExtractLine ends a line, -1 otherwise; el uses it to drop the second byte of
    /// a CR LF or LF CR pair.
    /// </summary>
    private int lastBreakChar = -1;
    private bool acceptData = true;
    private bool linger = true;
    private bool noDelay = false;
    private bool keepAlive = false;
    private bool blocking = true;
    /// <summary>
    /// Ring buffer: readPos is the start of undelivered data, writePos is where the next receive
    /// writes, and scanPos is how far searching has got; readPos == writePos means empty, so one
    /// slot is always left free (see eg).
    /// </summary>
    private byte[] buffer = null;
    private int readPos = 0;
    private int scanPos = 0;
    private int writePos = 0;
    /// <summary>
    /// Count sent by the latest bu call, written in the finally of io or ip so it reflects partial
    /// progress even when sending throws.
    /// </summary>
    private int bytesSent = 0;
    /// <summary>
    /// Permission for es to post one receive; it is set after the connect and after each completed
    /// receive and cleared by es, so a second el call cannot post an overlapping receive.
    /// </summary>
    internal bool ac = false;
    /// <summary>
    /// Goes false when a send could not finish; bu polls before writing, and WaitWritable or a set
    /// it back once the socket reports writable.
    /// </summary>
    private bool canSend = true;
    /// <summary>
    /// Set by b from socket.bw() when the connect completes; ei also requires socket to be
    /// non-null.
    /// </summary>
    private bool connected = false;
    internal bool af = false;
    /// <summary>
    /// These delegates are built once in the constructor, so each async call reuses the same
    /// instance.
    /// </summary>
    private AsyncCallback remoteResolvedCallback;
    private AsyncCallback localResolvedCallback;
    private AsyncCallback connectCallback;
    private AsyncCallback receiveCallback;
    private AsyncCallback sendReadyCallback;
    private WaitCallback waitWritableCallback;
    private WaitCallback connectWorkCallback;
    private ipw61b6 owner = null;
    internal bool ao = false;

    /// <summary>
    /// The buffer starts at 2049 bytes (maxChunkSize 2048 + 1); the extra byte lets a ring holding
    /// maxChunkSize bytes still differ from an empty one.
    /// </summary>
    internal ipw61cl(ipw61b6 ownerComponent, Socket existingSocket, object context) : base(context) {
      owner = ownerComponent;
      initialSocket = existingSocket;
      buffer = new byte[maxChunkSize + 1];
      remoteResolvedCallback = new AsyncCallback(this.d);
      localResolvedCallback = new AsyncCallback(this.c);
      connectCallback = new AsyncCallback(this.b);
      receiveCallback = new AsyncCallback(this.e);
      sendReadyCallback = new AsyncCallback(this.a);
      waitWritableCallback = new WaitCallback(this.WaitWritable);
      connectWorkCallback = new WaitCallback(this.h);
    }

    /// <summary>
    /// A raw Socket is wrapped in ipw61ax and an ipw61ax is used as is; any other object, including
    /// null, leaves the current socket unchanged.
    /// </summary>
    internal void g(Object sock) {
      if (sock is Socket) {
        socket = new ipw61ax(sock);
      } else if (sock is ipw61ax) {
        socket = (ipw61ax) sock;
      }
    }

    /// <summary>
    /// Returns the wrapped m_sock, or null when there is no socket.
    /// </summary>
    internal Object ef() {
      Object result = socket != null ? socket.m_sock : null;
      return result;
    }

    internal ipw61ax eb() {
      ipw61ax result = socket;
      return result;
    }

    internal void b1(String host) {
      {
        // The try/finally makes sure the matching ipw61g.c call on base.s runs on every exit,
        // including the early returns and the thrown ipw61cr.
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (socket == null) {
            // Replacing the token first means that d ignores any lookup still pending from an
            // earlier call.
            remoteResolveToken = new Object();
            remoteAddress = null;
            remoteHost = (host == null) ? "" : host;
            // An empty or null host leaves remoteAddress null, and eh then refuses to connect with
            // ipw61cr(102).
            if (remoteHost.Length == 0) return;
            try {
              // A literal IP address is used directly; only a FormatException falls through to the
              // DNS lookup.
              remoteAddress = IPAddress.Parse(remoteHost);
              return;
            }
            catch(System.FormatException e) { 

            }

            owner.e6();
            // d receives the token as AsyncState and sets either remoteAddress or owner.a, and
            // either one ends the wait loops below.
            Dns.BeginResolve(remoteHost, remoteResolvedCallback, remoteResolveToken);
            try {
              // owner.c chooses how the loop waits: owner.hc() when it is greater than zero,
              // otherwise owner.x(100).
              if (owner.c > 0) {
                while (remoteAddress == null && owner.a == null)
                  owner.hc();
              } else {
                while (remoteAddress == null && owner.a == null)
                  owner.x(100);
              }
            } catch(ipw61bn ee) {
              if (oa == null) throw ee;
              remoteResolveToken = null;
              remoteAddress = IPAddress.Parse("127.0.0.1");
              owner.e6();
            }

          } else           throw new ipw61cr(101);
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// DNS completion for b1; it runs on a callback thread, separate from the caller waiting in b1.
    /// </summary>
    internal void d(IAsyncResult ar) {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        if (ar.AsyncState != remoteResolveToken) return;
        try {
          // Only the first entry of AddressList is used; an empty list throws
          // IndexOutOfRangeException, which ends up in owner.a like any other lookup error.
          remoteAddress = Dns.EndResolve(ar).AddressList[0];
        }
        catch(Exception e) {
          owner.a = new ipw61bn((System.Exception)e);
        }

        // Reached on success and failure alike, after remoteAddress or owner.a has already been
        // set.
        nsoftware.core.j2cs.ipw61g.b(base.s);
        remoteResolveToken = null;
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// Used for the endpoint in eh; it can change only before a socket exists, otherwise
    /// ipw61cr(100) is thrown.
    /// </summary>
    internal void cw(int port) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (socket == null) {
            remotePort = port;
          } else 
            throw new ipw61cr(100);
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Returns the bound endpoint's address when socket.bw() is true, otherwise the configured
    /// local host, otherwise the machine's host name. If reading the endpoint throws, it falls
    /// through to Dns.GetHostName, not to localHost.
    /// </summary>
    internal nsoftware.core.j2cs.ipw61s ec() {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              return nsoftware.core.j2cs.ipw61s.e(((IPEndPoint) socket.by()).Address.ToString());
            }
            catch(Exception e) { 

            }

          } else if (localHost.Length > 0) {
            return nsoftware.core.j2cs.ipw61s.e(localHost);
          }

          return nsoftware.core.j2cs.ipw61s.e(Dns.GetHostName());
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Follows the same scheme as b1 for the local address, but always waits with owner.hc(), has
    /// no fallback, and throws ipw61cr(1119) once a socket exists; eh binds to the result before
    /// connecting.
    /// </summary>
    internal void b0(String host) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (socket == null) {
            localAddress = null;
            localResolveToken = new Object();
            localHost = (host == null) ? "" : host;
            if (localHost.Length == 0) return;
            try {
              localAddress = IPAddress.Parse(localHost);
              return;
            }
            catch(System.FormatException e) { 

            }

            owner.e6();
            Dns.BeginResolve(localHost, localResolvedCallback, localResolveToken);
            while (localAddress == null && owner.a == null)
              owner.hc();
          } else 
            throw new ipw61cr(1119);
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Completion for b0's lookup, with the same stale-token check and first-address rule as d.
    /// </summary>
    internal void c(IAsyncResult ar) {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        if (ar.AsyncState != localResolveToken) return;
        try {
          localAddress = Dns.EndResolve(ar).AddressList[0];
        }
        catch(Exception e) {
          owner.a = new ipw61bn((System.Exception)e);
        }

        nsoftware.core.j2cs.ipw61g.b(base.s);
        localResolveToken = null;
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// Returns the socket endpoint's port when socket.bw() is true, rethrowing failures as ipw61bn;
    /// otherwise returns localPort, which is 0 unless cx set it.
    /// </summary>
    internal int eq() {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              return ((IPEndPoint) socket.by()).Port;
            }
            catch(Exception e) {
              throw new ipw61bn((System.Exception)e);
            }
          }
          return localPort;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// With localPort 0 and no local address, eh does not bind at all.
    /// </summary>
    internal void cx(int port) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (socket == null) {
            localPort = port;
          } else 
            throw new ipw61cr(106);
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// el is called so data already buffered is split again under the new limit; only es grows the
    /// buffer, before the next receive, and it never shrinks.
    /// </summary>
    protected internal void cu(int size) {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        maxChunkSize = size;
        el();
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// The value is always stored, but it reaches the socket only when it is larger than 2048, and
    /// socket errors are ignored; kq applies the same threshold to new sockets.
    /// </summary>
    protected internal void ct(int size) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              if (size > 2048)
                socket.b0(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, size);

            }            catch {}

          }
          receiveBufferSize = size;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    protected internal int ed() {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        return receiveBufferSize;
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// Works the same way as ct, for the send buffer.
    /// </summary>
    protected internal void cv(int size) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              if (size > 2048)
                socket.b0(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, size);

            }            catch {}

          }
          sendBufferSize = size;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    protected internal int en() {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        return sendBufferSize;
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// Calling d0 with the current terminator runs el again, so buffered data is split by lines as
    /// soon as line mode turns on.
    /// </summary>
    internal void cg(bool value) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          splitLines = value;
          d0(eol);
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Changing the terminator runs el on the buffered data; e calls this with ipw61bp.b when the
    /// connection ends.
    /// </summary>
    protected internal void d0(byte[] terminator) {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        eol = terminator;
        el();
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// Sets the three fields directly, with no ipw61g bracket and no el call, so buffered data is
    /// not processed again until the next receive or setter.
    /// </summary>
    internal void iq(byte[] terminator, int size, bool accept) {
      {
        eol = terminator;
        maxChunkSize = size;
        acceptData = accept;
      }
    }

    /// <summary>
    /// true applies LingerOption(true, 100) and false applies LingerOption(true, 0), both with
    /// lingering enabled; the stored flag also decides whether CloseSocket calls
    /// bs(SocketShutdown.Both).
    /// </summary>
    internal void cf(bool value) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              socket.b1(SocketOptionLevel.Socket, SocketOptionName.Linger, new LingerOption(true, value ? 100 : 0));
            }            catch {}

          }
          linger = value;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    internal bool er() {
      bool result = linger;
      return result;
    }

    /// <summary>
    /// The flag is stored even when the socket rejects it, and kq uses it when it creates the next
    /// socket.
    /// </summary>
    internal void ce(bool value) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              socket.b0(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, value ? 1 : 0);
            }            catch {}

          }
          keepAlive = value;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    internal bool ee() {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        return keepAlive;
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    internal void ch(bool value) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if ((socket != null) && socket.bw()) {
            try {
              socket.b1(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, value);
            }            catch {}

          }
          noDelay = value;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    internal bool em() {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          return noDelay;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    internal bool ea() {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          return acceptData;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Turning acceptData back on calls el, which resumes delivering buffered data and posts a
    /// receive; while it is false, el's loop exits before reaching es.
    /// </summary>
    internal void cj(bool value) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          acceptData = value;
          el();
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// An empty string disposes oa and clears the reference.
    /// </summary>
    internal void b2(String settings) {
      {
        // settings must not be null, because Length is read on every path; a non-empty string
        // while oa already exists keeps the existing instance.
        if (oa == null) {
          if (settings.Length != 0)
            oa = new ipw61ed(settings);

        } else if (settings.Length == 0) {
          oa.Dispose();
          oa = null;
        }
      }
    }

    /// <summary>
    /// Turns false as soon as CloseSocket nulls socket, even though connected keeps its old value.
    /// </summary>
    internal bool ei() {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        return (socket != null) && connected;
      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// When connecting with wait, it loops on owner.hc() until ei() is true and throws 1120 if
    /// socket becomes null meanwhile (b's failure path closes it). Any ipw61bn closes the socket
    /// before rethrowing. Disconnecting closes and calls at(null), and does nothing when there is
    /// no socket.
    /// </summary>
    internal void iz(bool connect, bool wait) {
      {
        if (connect) {
          callMode = wait ? 0 : 1;
          try {
            eh();
            if (callMode == 0)
              while (!ei()) {
                if (socket == null) throw new ipw61bn(1120, nsoftware.core.j2cs.ipw61s.e("Connection could not get established."));
                owner.hc();
              }

          }          catch(ipw61bn e) {
            CloseSocket();
            throw e;
          }

        } else if (socket != null) {
          CloseSocket();
          at(null);
        }
      }
    }

    /// <summary>
    /// Resets owner.a, the ring indices and connected, then picks the socket: initialSocket
    /// (wrapped if needed) or a new IPv4 TCP socket set up by kq. A socket whose bw() is already
    /// true goes straight to b through ipw61ev; otherwise it binds and calls bl with
    /// connectCallback.
    /// </summary>
    internal void eh() {
      owner.a = null;
      readPos = scanPos = writePos = 0;
      connected = false;
      if (initialSocket is ipw61ax)
        socket = (ipw61ax) initialSocket;
      else if (initialSocket != null)
        socket = new ipw61ax(initialSocket);
      else {
        socket = new ipw61ax((object) new Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp), true);
        kq(socket, false);
      }

      // oa.a may return a different wrapper; every later call and every AsyncState comparison uses
      // the returned one.
      if (oa != null)
        socket = oa.a(socket);

      IAsyncResult ar;
      EndPoint ep;
      // No connect is issued here; b runs inline when af is set, otherwise on the thread pool
      // through h.
      if (socket.bw()) {
        ar = new ipw61ev(socket, true, true);
        if (af)
          b(ar);
        else
          ThreadPool.QueueUserWorkItem(connectWorkCallback, ar);
      } else {
        // b1 must have set the address beforehand; the port is used as stored, including 0.
        if (remoteAddress == null) throw new ipw61cr(102);
        try {
          // A local address binds with localPort; a port alone binds IPAddress.Any with that port;
          // with neither, no bind happens.
          if (localAddress != null)
            socket.bk(new System.Net.IPEndPoint(localAddress, localPort));
          else if (localPort != 0)
            socket.bk(new System.Net.IPEndPoint(System.Net.IPAddress.Any, localPort));

          ep = new System.Net.IPEndPoint(remoteAddress, remotePort);
          // The socket is passed as the state so b can discard the completion if the socket has
          // been replaced or closed.
          socket.bl(ep, connectCallback, (System.Object) socket);
        }        catch(Exception e) {
          // Clearing socket makes ei false, and the CloseSocket call in iz's catch then returns at
          // once.
          socket = null;
          throw new ipw61bn((System.Exception)e);
        }

      }
    }

    /// <summary>
    /// b applies the stored value again after each connect completes.
    /// </summary>
    internal void ci(bool value) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          blocking = value;
          if (socket != null)
            socket.bv(value);

        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    internal bool ep() {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          return (socket != null) ? socket.bu() : blocking;
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Thread-pool adapter that lets eh run b off the calling thread.
    /// </summary>
    internal void h(Object state) {
      b((IAsyncResult) state);
    }

    /// <summary>
    /// Drops stale completions and calls bm only when the result did not complete synchronously; a
    /// failure there closes the socket and reports through j. On success it sets ac so es may post
    /// the first receive, notifies through ek, and starts delivery with el; otherwise it reports
    /// j(700). The outer catch swallows exceptions from the hooks.
    /// </summary>
    internal void b(IAsyncResult ar) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (ar.AsyncState != socket) return;
          try {
            if (!ar.CompletedSynchronously) {
              try {
                socket.bm(ar);
              }              catch(Exception e) {
                CloseSocket();
                j(new ipw61bn((System.Exception)e));
                return;
              }

            }
            connected = socket.bw();
            socket.bv(blocking);
            if (socket.bw()) {
              ac = true;
              ek();
              // ek's hooks may close or replace the socket, so receiving starts only if the socket
              // that connected is still current.
              if (ar.AsyncState != socket) return;
              el();
            } else {
              j(new ipw61bn(700));
            }
          }          catch {}

        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Moves pos forward by step with wrapping and returns the new index only if at least needed
    /// bytes lie between it and writePos, otherwise -1. Example, 2049-byte buffer: pos 2048 with
    /// step 1 gives 0, and writePos 5 leaves 5 bytes, enough for needed 2.
    /// </summary>
    private int NextIndex(int pos, int step, int needed) {
      int next = hk(pos, step);
      int result = hk(writePos, -next) >= needed ? next : -1;
      return result;
    }

    /// <summary>
    /// Copies count bytes from readPos into target starting at index 0, splitting the copy when the
    /// data wraps past the end. Example, length 2049, readPos 2040, count 20: 9 bytes from
    /// 2040..2048, then 11 from 0. The caller must keep count within the buffered bytes.
    /// </summary>
    internal void iw(byte[] target, int count) {
      if (writePos > readPos)
        Array.Copy(buffer, readPos, target, 0, count);
      else if (readPos + count <= buffer.Length)
        Array.Copy(buffer, readPos, target, 0, count);
      else {
        Array.Copy(buffer, readPos, target, 0, buffer.Length - readPos);
        int rest = count - (buffer.Length - readPos);
        Array.Copy(buffer, 0, target, buffer.Length - readPos, rest);
      }

    }

    /// <summary>
    /// Adds offset and wraps once by the buffer length, so hk(writePos, -readPos) is the number of
    /// buffered bytes. Example, length 2049, readPos 2000, writePos 100: -1900 + 2049 = 149.
    /// Offsets must stay within one buffer length for a single wrap to be enough.
    /// </summary>
    internal int hk(int pos, int offset) {
      int index = pos + offset;
      if (index < 0)
        index += buffer.Length;
      else if (index >= buffer.Length)
        index -= buffer.Length;

      int result = index;
      return result;
    }

    /// <summary>
    /// Scans for the terminator from scanPos, first at scanPos itself and then one byte at a time,
    /// while termLength bytes remain before writePos. On a match it returns the bytes from readPos
    /// up to the terminator, without it, and leaves scanPos after the terminator. Otherwise it
    /// returns null with scanPos at the last start it checked, so the next call resumes there.
    /// </summary>
    private byte[] ExtractToTerminator(byte[] terminator) {
      int next = scanPos;
      int step = 0;
      int termLength = terminator.Length;
      byte[] found = null;
      int pos;
      int matched;
      int length;
      for(; (next = NextIndex(scanPos, step, termLength)) != -1; step = 1) {
        scanPos = next;
        pos = scanPos;
        for(matched = 0; matched < termLength && buffer[pos] == terminator[matched]; pos = hk(pos, 1), matched++) ;
        if (matched == termLength) {
          // The span from readPos to just past the terminator, minus the terminator's length; for
          // example, readPos 0, "AB" and a 2-byte terminator ending at pos 4 give length 2.
          length = hk(pos, -readPos) - termLength;
          found = new byte[length];
          iw(found, length);
          scanPos = pos;
          break;
        }
      }

      byte[] result = found;
      return result;
    }

    /// <summary>
    /// Stops at the first byte 10 or 13, returns the bytes before it, leaves scanPos after it and
    /// records the break byte; returns null when no break is buffered.
    /// </summary>
    private byte[] ExtractLine() {
      int next = scanPos;
      int step = 0;
      byte[] line = null;
      byte ch;
      int length;
      for(; (next = NextIndex(scanPos, step, 1)) != -1; step = 1) {
        scanPos = next;
        ch = buffer[scanPos];
        if (ch == 10 || ch == 13) {
          scanPos = hk(scanPos, 1);
          // The -1 drops the break byte itself: with readPos 0, "hi" and 13 at index 2, scanPos
          // becomes 3 and length 2.
          length = hk(scanPos, -readPos) - 1;
          line = new byte[length];
          iw(line, length);
          lastBreakChar = ch;
          break;
        }
      }

      byte[] result = line;
      return result;
    }

    /// <summary>
    /// Returns exactly maxChunkSize bytes when that many are buffered, all buffered bytes when no
    /// terminator is set, and otherwise null to wait for more. It sets scanPos to the end of what
    /// it returned, and the caller moves readPos.
    /// </summary>
    internal byte[] eo() {
      byte[] data;
      int length;
      byte[] result;
      if (hk(writePos, -readPos) >= maxChunkSize) {
        data = new byte[maxChunkSize];
        iw(data, maxChunkSize);
        scanPos = hk(readPos, maxChunkSize);
        result = data;
      } else if (eol.Length == 0) {
        length = hk(writePos, -readPos);
        data = new byte[length];
        iw(data, length);
        scanPos = writePos;
        result = data;
      } else {
        result = null;
      }

      return result;
    }

    /// <summary>
    /// Extracts chunks in priority order (line, terminator record, then eo), moves readPos to
    /// scanPos, and passes the length to owner.dw and the chunk to au, with terminated true for
    /// lines and records and false for eo chunks. When nothing more can be extracted, it calls es
    /// to post the next receive.
    /// </summary>
    internal void el() {
      {
        byte[] chunk;
        if (!ei()) return;
        object current = socket;
        // When owner.f is set, only that thread delivers; any other thread calls ipw61g.b on
        // base.s and returns without touching the buffer.
        if (owner.f != null && Thread.CurrentThread != owner.f) {
          nsoftware.core.j2cs.ipw61g.b(base.s);
          return;
        }

        // au handlers may close or replace the socket or clear acceptData, so the loop checks both
        // on every pass.
        while (current == socket && acceptData) {
          if (readPos != writePos) {
            if (lastBreakChar != -1) {
              // lastBreakChar is 10 or 13, so the sum is 23 only for 13 followed by 10 or 10
              // followed by 13; that byte is skipped so a CR LF pair gives one line, not an extra
              // empty one. If the next byte has not arrived, readPos == writePos ends the loop
              // with lastBreakChar still set, and the check runs after the next receive.
              if ((lastBreakChar + buffer[scanPos]) == 23) {
                scanPos = NextIndex(scanPos, 1, 0);
                readPos = scanPos;
              }
              // Cleared even when the next byte is not the partner, so that byte is processed
              // normally on the next pass.
              lastBreakChar = -1;
              continue;
            }
            if (splitLines) {
              chunk = ExtractLine();
              if (chunk != null) {
                readPos = scanPos;
                owner.dw(chunk.Length);
                au(chunk, true);
                continue;
              }
            }
            // Also reached in line mode when no line break is buffered.
            if (eol.Length != 0) {
              chunk = ExtractToTerminator(eol);
              if (chunk != null) {
                readPos = scanPos;
                owner.dw(chunk.Length);
                au(chunk, true);
                continue;
              }
            }
            chunk = eo();
            if (chunk != null) {
              readPos = scanPos;
              owner.dw(chunk.Length);
              au(chunk, false);
              continue;
            }
          }
          if (ei())
            es();

          break;
        }
      }
    }

    /// <summary>
    /// Contiguous free bytes from writePos, which is the most one receive may write without
    /// wrapping; one byte stays free so a full ring is not taken for empty. With 2049 bytes:
    /// readPos 0 and writePos 0 give 2048; readPos 10 and writePos 5 give 4; readPos 10 and
    /// writePos 2000 give 49.
    /// </summary>
    internal int eg() {
      int free;
      if (writePos >= readPos) {
        free = buffer.Length - writePos;
        if (readPos == 0)
          free--;

      } else
        free = readPos - writePos - 1;

      int result = free;
      return result;
    }

    /// <summary>
    /// Posts one receive when ac allows it, first growing the buffer to maxChunkSize + 1 if cu
    /// raised the limit, and unwrapping the data so it is contiguous in the new array.
    /// </summary>
    internal void es() {
      {
        if (!ac) return;
        ac = false;
        if (buffer.Length < maxChunkSize + 1) {
          byte[] grown = new byte[maxChunkSize + 1];
          // Data that does not wrap keeps its offsets, so the indices stay valid.
          if (readPos <= writePos) {
            Array.Copy(buffer, readPos, grown, readPos, writePos - readPos);
          } else {
            // Example, old 2049-byte buffer, readPos 2000, writePos 100: the 49 tail bytes go to
            // 0..48 and the 100 head bytes to 49..148, giving readPos 0 and writePos 149; scanPos
            // restarts at 0, so searching repeats over the moved data.
            int tailLength = buffer.Length - readPos;
            Array.Copy(buffer, readPos, grown, 0, tailLength);
            Array.Copy(buffer, 0, grown, tailLength, writePos);
            readPos = 0;
            scanPos = 0;
            writePos += tailLength;
          }
          buffer = grown;
        }
        try {
          // Writes at writePos, up to eg() bytes, with the socket as state so e can ignore
          // completions from an earlier socket.
          socket.bn(buffer, writePos, eg(), (System.Net.Sockets.SocketFlags) 0, receiveCallback, (System.Object) socket);
        }        catch(Exception e) {
          // A failure to post is reported through av, and the connection is closed through
          // iz(false, false), which calls at(null); errors while closing are ignored.
          av(new ipw61bn((System.Exception)e));
          try {
            iz(false, false);
          }          catch {}

        }

      }
    }

    /// <summary>
    /// A positive count advances writePos with wrapping, re-enables es and runs el to deliver and
    /// post again. Zero bytes or an error ends the connection: d0(ipw61bp.b) first runs el over the
    /// buffered data, which posts no new receive because ac is still false, and then, if the socket
    /// is unchanged, it closes and calls at.
    /// </summary>
    internal void e(IAsyncResult ar) {
      nsoftware.core.j2cs.ipw61g.d(base.s);
      try {
        if (ar.AsyncState != socket) return;
        int received = 0;
        ipw61bn error = null;
        try {
          received = socket.bo(ar);
        }        catch(Exception e) {
          // An existing ipw61bn is kept and other exceptions are wrapped; received stays 0, so the
          // close branch runs and at gets this error, while a plain zero-byte read passes null.
          error = (e is ipw61bn) ? (ipw61bn) e : new ipw61bn((System.Exception)e);
        }

        try {
          if (received > 0) {
            writePos = hk(writePos, received);
            ac = true;
            el();
          } else {
            d0(ipw61bp.b);
            if (ar.AsyncState == socket) {
              CloseSocket();
              at(error);
            }
          }
        }        catch {}

      } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
    }

    /// <summary>
    /// Shuts down only when the linger flag is set, then calls bt; errors from either go to av
    /// without stopping the rest. socket is nulled in every case, which makes pending callbacks'
    /// AsyncState checks fail and makes ei() false.
    /// </summary>
    private void CloseSocket() {
      if (socket == null) return;
      try {
        if (linger)
          socket.bs(SocketShutdown.Both);

      }      catch(Exception e) {
        av(new ipw61bn((System.Exception)e));
      }

      try {
        socket.bt();
      }      catch(Exception e) {
        av(new ipw61bn((System.Exception)e));
      }

      socket = null;
    }

    /// <summary>
    /// Bytes written by the last bu call, including partial progress before an exception.
    /// </summary>
    internal int ej() {
      int result = bytesSent;
      return result;
    }

    internal void dz(byte[] data) {
      bu(data, 0, data.Length);
    }

    /// <summary>
    /// Checks for a socket, and when an earlier send left canSend false, polls bz(1000,
    /// SelectWrite), throwing ipw61cr(135) if the result is still false. It then sends through io
    /// when owner.e is 0, or through ip otherwise, always with mode 1, so ax is not called from
    /// here.
    /// </summary>
    internal void bu(byte[] data, int offset, int count) {
      {
        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (socket == null)
            throw new ipw61cr(1117);

          bytesSent = 0;
          if (!canSend) {
            if (!(canSend = socket.bz(1000, SelectMode.SelectWrite)))
              throw new ipw61cr(135);

          }
          try {
            if (owner.e == 0)
              io(data, offset, count, 1);
            else
              ip(data, offset, count, 1);

          }          catch(ipw61bn e) {
            // Errors with code 135 leave the connection open; any other error on a socket whose
            // bw() is true closes it and reports through at before rethrowing.
            if (e.b() != 135 && socket != null && socket.bw()) {
              CloseSocket();
              at(e);
            }
            throw e;
          }

        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Writes in a loop without waiting. Socket error code 10035 sets canSend false, queues
    /// WaitWritable on the thread pool and throws ipw61cr(135), and bytesSent then holds what went
    /// out before. Example: count 1000, the first write takes 600 and the second gets 10035, so
    /// bytesSent is 600.
    /// </summary>
    internal void io(byte[] data, int offset, int count, int mode) {
      {
        callMode = 1;
        int start = offset;
        int length = count;
        int result = 0;
        try {
          if (socket == null)
            throw new ipw61cr(1117);

          Object current = socket;
          while (length > 0) {
            // A close or reconnect from another thread during the loop shows up as a different
            // socket object and ends the send with 1117.
            if (socket != current)
              throw new ipw61cr(1117);

            try {
              result = socket.bp(data, start, length, (System.Net.Sockets.SocketFlags) 0);
              owner.dw(bytesSent);
              // For modes other than 1, ax gets the count together with a copied slice when result
              // is smaller than data.Length, or with data itself otherwise.
              if (mode != 1) {
                byte[] sentData;
                if (result < data.Length) {
                  sentData = new byte[result];
                  Array.Copy(data, start, sentData, 0, result);
                } else
                  sentData = data;

                ax(result, sentData);
              }
              start += result;
              length -= result;
            }            catch(Exception e) {
              if (e is SocketException && ((SocketException) e).ErrorCode == 10035) {
                canSend = false;
              } else
                throw new ipw61bn((System.Exception)e);

            }
            if (!canSend)
              ThreadPool.QueueUserWorkItem(waitWritableCallback, socket);

            if (!canSend)
              throw new ipw61cr(135);

          }
        } finally {bytesSent = start - offset;}
      }
    }

    /// <summary>
    /// Waiting send: after a partial write or error code 10035, it posts a zero-length bq with
    /// sendReadyCallback and loops on owner.hc() until a sets canSend, repeating until remaining is
    /// 0. callMode is 0 during the call and reset to 1 in the finally.
    /// </summary>
    internal void ip(byte[] data, int offset, int count, int mode) {
      {
        callMode = 0;
        int start = offset;
        int remaining = count;
        int sent = 0;
        try {
          if (socket == null)
            throw new ipw61cr(1117);

          Object current = socket;
          for(;;) {
            if (socket != current)
              throw new ipw61cr(1117);

            try {
              sent = socket.bp(data, start, remaining, (System.Net.Sockets.SocketFlags) 0);
              owner.dw(bytesSent);
              if (mode != 1) {
                byte[] sentData;
                if (sent < data.Length) {
                  sentData = new byte[sent];
                  Array.Copy(data, start, sentData, 0, sent);
                } else
                  sentData = data;

                ax(sent, sentData);
              }
              start += sent;
              remaining -= sent;
            }            catch(Exception e) {
              if (!(e is SocketException) || ((SocketException) e).ErrorCode != 10035) {
                throw new ipw61bn((System.Exception)e);
              }
            }
            if (remaining == 0)
              break;

            if (socket != current)
              throw new ipw61cr(1117);

            // canSend must go false before bq is posted, or a fast completion setting it true
            // could be overwritten and the wait below would never end.
            canSend = false;
            try {
              socket.bq(ipw61bp.b, 0, 0, (System.Net.Sockets.SocketFlags) 0, sendReadyCallback, (System.Object) socket);
            }            catch(Exception e) {
              throw new ipw61bn((System.Exception)e);
            }

            while (!canSend)
              owner.hc();
          }
        } finally {
          bytesSent = start - offset;
          callMode = 1;
        }
      }
    }

    /// <summary>
    /// Runs on the thread pool after io hit 10035 and polls bz(10000, SelectWrite) until it returns
    /// true. If socket becomes null meanwhile, the call throws NullReferenceException, which is
    /// caught, and the second stale check returns. Otherwise it sets canSend, and in callMode 1 aw
    /// tells the subclass it may send again.
    /// </summary>
    private void WaitWritable(Object state) {
      {
        if (state != socket) return;
        try {
          do {
            }          while (!socket.bz(10000, SelectMode.SelectWrite));
        }        catch(Exception e) {
        }

        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (state != socket) return;
          canSend = true;
          // callMode 0 means a caller is inside ip, so ipw61g.b on base.s is called instead of aw.
          if (callMode == 0)
            nsoftware.core.j2cs.ipw61g.b(base.s);
          else {
            try {
              aw();
            }            catch {}

          }
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Completion of ip's zero-length bq: it ends the operation through br, ignoring errors, waits
    /// on bz(10000, SelectWrite) like WaitWritable, and sets canSend, which ends ip's wait loop.
    /// </summary>
    internal void a(IAsyncResult ar) {
      {
        if (ar.AsyncState != socket) return;
        try {
          socket.br(ar);
        }        catch(Exception e) {
        }

        try {
          do {
            }          while (!socket.bz(10000, SelectMode.SelectWrite));
        }        catch(Exception e) {
        }

        nsoftware.core.j2cs.ipw61g.d(base.s);
        try {
          if (ar.AsyncState != socket) return;
          canSend = true;
          if (callMode == 0)
            nsoftware.core.j2cs.ipw61g.b(base.s);
          else {
            try {
              aw();
            }            catch {}

          }
        } finally {nsoftware.core.j2cs.ipw61g.c(base.s);}
      }
    }

    /// <summary>
    /// Applies the stored options to the socket eh just created, each in its own try so one refusal
    /// does not skip the rest. NoDelay is first set to 1 regardless of the noDelay field. When
    /// setting KeepAlive or Linger fails, the field is read back from the socket through bx.
    /// </summary>
    internal void kq(ipw61ax sock, bool skipOptions) {
      {
        if (!skipOptions) {
          try {
            sock.b0(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, 1);
          }          catch {}

          try {
            sock.b0(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, keepAlive ? 1 : 0);
          }          catch {
            try {
              keepAlive = (bool) sock.bx(SocketOptionLevel.Socket, SocketOptionName.KeepAlive);
            }            catch {}

          }
          try {
            if (receiveBufferSize > 2048)
              sock.b0(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, receiveBufferSize);

          }          catch {}

          try {
            if (sendBufferSize > 2048)
              sock.b0(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, sendBufferSize);

          }          catch {}

          try {
            if (noDelay)
              sock.b1(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, true);

          }          catch {}

          try {
            if (keepAlive)
              sock.b1(SocketOptionLevel.Tcp, SocketOptionName.KeepAlive, true);

          }          catch {}

          try {
            sock.b1(SocketOptionLevel.Socket, SocketOptionName.Linger, new LingerOption(true, linger ? 100 : 0));
          }          catch {
            try {
              linger = (bool) sock.bx(SocketOptionLevel.Socket, SocketOptionName.Linger);
            }            catch {}

          }
        }
      }
    }

    /* notification methods */
    internal void ek() {
      // Runs on connect success: with callMode 0 it calls ipw61g.b on base.s, then calls
      // owner.dw(0) and @as(null), and calls aw only if no @as handler closed the socket.
      if (callMode == 0)
        nsoftware.core.j2cs.ipw61g.b(base.s);

      owner.dw(0);
      @as(null);
      if (socket != null)
        aw();

    }

    internal void j(ipw61bn error) {
      {
        if (callMode == 0) {
          owner.n(error);
        }
        @as(error);
        nsoftware.core.j2cs.ipw61g.b(base.s);
      }
    }

    /// <summary>
    /// Called once per connect outcome, with null from ek on success or the error from j on
    /// failure; the default does nothing.
    /// </summary>
    public virtual void @as(ipw61bn error) {
      {
      }
    }

    /// <summary>
    /// Called after the connection closes, with null from iz(false, ...) or a zero-byte receive,
    /// and with the exception after a failed receive or send.
    /// </summary>
    public virtual void at(ipw61bn error) {
      {
      }
    }

    /// <summary>
    /// Receives each chunk from el; terminated is true for lines and terminator records (the
    /// terminator is excluded) and false for eo chunks.
    /// </summary>
    public virtual void au(byte[] data, bool terminated) {
      {
      }
    }

    /// <summary>
    /// Receives errors that do not stop processing: shutdown or close failures, and a failure to
    /// post a receive.
    /// </summary>
    public virtual void av(ipw61bn error) {
      {
      }
    }

    /// <summary>
    /// Called after a connect (from ek), and in callMode 1 when sending may resume after a blocked
    /// send (from WaitWritable or a).
    /// </summary>
    public virtual void aw() {
      {
      }
    }

    /// <summary>
    /// Called after each write in io or ip when mode is not 1.
    /// </summary>
    public virtual void ax(int count, byte[] data) {
      {
      }
    }

  }

}
