/*
 * Accepts TCP connections on one listening socket and keeps each accepted socket as an ipw61bk in
 * array c, addressed by a slot index from 1 up to the configured maximum. cg(true) creates the
 * socket, applies options through j1, binds, and starts an asynchronous accept loop. OnAccept
 * re-arms that loop, then AddConnection picks a free slot, asks the owner through j2 whether to
 * keep the socket, and copies the current socket settings onto the new connection. Per-index
 * methods check the slot with CheckIndex and forward to the connection, while the virtual
 * callbacks i9, i8, j6, c2 and j3 pass connection events to the owner and keep the counter n.
 * Settings such as MaxConnections, buffer sizes and Blocking can also be read or written by name
 * through c9.
 */
using System;

using System.Net;
using System.Net.Sockets;
using melrania;
using nsoftware.core.j2cs;
namespace nsoftware.core {
internal class ipw61av : ipw61b6, ipw61es {

  private ipw61b9        owner        = null;
  private Socket listener        = null;
  /// <summary>
  /// Connection table where slot 0 is never used, so a limit of N gives N + 1 entries and valid
  /// indexes 1..N. It stays null until cv runs, either from the MaxConnections setting or from
  /// cg(true) with 10000.
  /// </summary>
  internal  ipw61bk[]  c      = null;
  private ipw61s    localHost        = ipw61s.e("");
  private int    localPort           = 0;
  private int   inBufferSize            = 2048;
  private int   outBufferSize            = 2048;
  private int   maxLineLength            = 2048;
  private bool  linger            = true;
  private bool  keepAlive            = false;
  private bool  tcpNoDelay            = false;
  private int   backlog            = 100;
  /// <summary>
  /// Slot where AddConnection starts its search for a free entry; it is left at the last slot
  /// filled, so later searches continue from there rather than from 1.
  /// </summary>
  private int   nextSlot            = 1;
  /// <summary>
  /// Count of connections that i9 marked established (e set) and that i8 has not yet removed; ed
  /// resets it to 0.
  /// </summary>
  internal int  n            = 0;
  internal bool nn           = false;
  private bool     blocking      = false;
  private AsyncCallback acceptCallback = null;
  /// <summary>
  /// owner is kept only when it is an ipw61b9; otherwise every owner callback below is skipped. The
  /// accept delegate is created once so each BeginAccept reuses it.
  /// </summary>
  internal ipw61av(Object owner, Object context) : base(context) {
    if(owner is ipw61b9) {
      this.owner = (ipw61b9)owner;
    }
    acceptCallback = new AsyncCallback(OnAccept);
  }
  /// <summary>
  /// Capped at 100000. Can succeed only once per instance: a second call, including one after
  /// cg(true) has applied the 10000 default, throws ipw61cr 108.
  /// </summary>
  public void cv(int maxConnections) {
    if(maxConnections > 100000) {
      maxConnections = 100000;
    }
    ipw61g.d(s);
    try {
      if(c != null) {
        throw new ipw61cr(108, ipw61s.e("MaxConnections can only be set once for a given instance."));
      }
      c = new ipw61bk[maxConnections + 1];
    } finally {
      ipw61g.c(s);
    }
  }

  public int ei() {
    // Before the table exists this reports 10000, the size cg(true) will use; afterwards it is the
    // table length minus the unused slot 0.
    int count = (c == null ? 10000 : c.Length - 1);
    return count;
  }

  /// <summary>
  /// When setting.b() is false, the value from c() or e() is applied and ipw61bp.d is returned;
  /// when it is true, the current value is appended to ipw61bp.d as text. Names not matched here go
  /// to the base class.
  /// </summary>
  protected internal override ipw61s c9(ipw61en setting) {
    ipw61s result;

    if (setting.a(ipw61s.e("MaxConnections"))) {
      if (!setting.b()) {
        cv(setting.c());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + ei());
      }
    } else if (setting.a(ipw61s.e("MaxLineLength"))) {
      if (!setting.b()) {
        cw(setting.c());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + ee());
      }
    } else if (setting.a(ipw61s.e("InBufferSize"))) {
      if (!setting.b()) {
        c8(setting.c());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + ea());
      }
    } else if (setting.a(ipw61s.e("OutBufferSize"))) {
      if (!setting.b()) {
        c4(setting.c());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + eh());
      }
    } else if (setting.a(ipw61s.e("TcpNoDelay"))) {
      if (!setting.b()) {
        cf(setting.e());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + ef());
      }
    } else if (setting.a(ipw61s.e("Blocking"))) {
      if (setting.b()) {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + blocking);
      } else {
        blocking = setting.e();
        result = ipw61bp.d;
      }
    } else {
      result = base.c9(setting);
    }
    return result;
  }
  internal void ct(int index) {
    hw(index, false);
  }
  internal void h8(int index, ipw61s text) {
    CheckIndex(index, true);
    // The text is combined with ipw61bp.g through ipw61s.l and converted by base.q.z before being
    // handed to the connection's d5.
    c[index].d5(base.q.z(ipw61s.l(text, ipw61bp.g)));
  }
  internal override void cy() {
    ipw61g.d(s);
    try {
      base.cy();
      ed();
    } finally {
      ipw61g.c(s);
    }
  }
  /// <summary>
  /// Stops listening, then calls iz(false, false) on each occupied slot; the slots themselves are
  /// not cleared here. n and nextSlot return to their starting values, so a later listen starts its
  /// count and slot search afresh.
  /// </summary>
  internal void ed() {
    ipw61g.d(s);
    try {
      cg(false);
      if(c != null) {
        for(int index = 1; index < c.Length; index++) {
          if(c[index] != null) {
            c[index].iz(false, false);
          }
        }
      }
      n = 0;
      nextSlot = 1;
    } finally {
      ipw61g.c(s);
    }
  }
  internal void h7(int index, byte[] data) {
    h5(index, data);
  }
  /// <summary>
  /// true opens the listener and false closes it. Opening when a listener already exists throws
  /// ipw61cb 105.
  /// </summary>
  internal void cg(bool listen) {
    ipw61g.d(s);
    try {
      if(listen) {
        if(listener != null) {
          throw new ipw61cb(105);
        }
        if(c == null) {
          cv(10000);
        }
        try {
          listener = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
          // Options from j1 are applied to the listening socket before Bind and Listen.
          j1(listener);
          IPAddress address = IPAddress.Any;
          // An empty localHost or the name localhost binds to IPAddress.Any; any other name is
          // resolved through Dns.
          if(localHost.s() > 0 && !localHost.i("localhost")) {
            IPHostEntry entry = Dns.GetHostByName(ipw61s.c(localHost));
            if (entry.AddressList.Length > 0) {
              // Takes the first resolved address whose Address value is positive.
              // IPAddress.Address throws SocketException for IPv6 entries, which is caught so the
              // loop moves on. If no entry breaks the loop, the last one in the list is used.
              for(int index = 0; index < entry.AddressList.Length; index++) {
                address = entry.AddressList[index];
                try {
                  if (address.Address > 0) {
                    break;
                  }
                } catch (SocketException) {
                }
              }
            }
          }
          // With localPort 0 the system picks a port, and d9 then reads it from LocalEndPoint.
          listener.Bind(new IPEndPoint(address, localPort));
          listener.Listen(backlog);
          listener.BeginAccept(acceptCallback, listener);
        } catch(SocketException ex) {
          // listener is reset so that ek reports not listening and a later cg(true) does not hit
          // error 105. The socket error code and message are carried into ipw61bn.
          listener = null;
          throw new ipw61bn(ex.ErrorCode, ipw61s.e(ex.Message));
        }
      } else {
       if(listener != null) {
          try {
            // Shutdown and Close errors are ignored, so closing always ends with listener null.
            // Closing completes the pending BeginAccept, and OnAccept then does nothing because ek
            // is false or the state no longer matches listener.
            listener.Shutdown(SocketShutdown.Both);
          } catch {
          }
          try {
            listener.Close();
          } catch {
          }
          listener = null;
        }
      }
    } finally {
      ipw61g.c(s);
    }
  }
  internal bool ek() {
    ipw61g.d(s);
    try {
      return listener != null;
    } finally {
      ipw61g.c(s);
    }
  }

  internal int eg() {
    int count = n;
    return count;
  }

  internal int ec() {
    int result = backlog;
    return result;
  }

  internal void cy(int value) {
    // Negative values are stored as 0; the value takes effect at the next Listen in cg(true).
    backlog = (value > 0 ? value : 0);
  }

  internal void o(ipw61s host) {
    ipw61g.d(s);
    try {
      // The local host can only change while not listening; otherwise error 107 is thrown.
      if(listener != null) {
        throw new ipw61cb(107);
      }
      localHost = (host != null ? host : ipw61s.e(""));
    } finally {
      ipw61g.c(s);
    }
  }

  internal ipw61s d8() {
    ipw61g.d(s);
    try {
      // Returns the configured name, or the machine's host name from Dns when none is set.
      if(localHost.s() > 0) {
        return localHost;
      }
      return ipw61s.e(Dns.GetHostName());
    } finally {
      ipw61g.c(s);
    }
  }
  /// <summary>
  /// Returns false when the table is full or the owner refuses the socket, and OnAccept then closes
  /// that socket.
  /// </summary>
  private bool AddConnection(Socket socket) {
    int slot = nextSlot;
    // Circular search from nextSlot that wraps from the end back to 1, never 0. Example with 3
    // slots (c.Length 4), nextSlot 2, and slots 2 and 3 taken: the search moves to 3, then 4 wraps
    // to 1, and slot 1 is used if it is free. If the search comes back round to 2, every slot is
    // full.
    while(c[slot] != null) {
      slot++;
      if(slot == c.Length) {
        slot = 1;
      }
      if(slot == nextSlot) {
        return false;
      }
    }
    bool[] accept;
    // A one-element array lets j2, and the owner through it, change the answer. It starts as true,
    // so with no owner every socket is kept.
    bool[] flags = new bool[1];
    flags[0] = true;
    accept = flags;
    j2(accept);
    if(!accept[0]) {
      return false;
    }
    nextSlot = slot;
    // The new connection receives the listener's current buffer, line length, linger, keep-alive,
    // no-delay, nn and blocking values. Changing those fields later does not affect connections
    // already created.
    ipw61bk connection = new ipw61bk(nextSlot, socket, this);
    try {
      connection.bh(inBufferSize);
      connection.bi(outBufferSize);
      connection.ds(maxLineLength);
      connection.cm(linger);
      connection.ci(keepAlive);
      connection.cn(tcpNoDelay);
      connection.r.af = nn;
      connection.co(blocking);
      // The slot is stored before iz(true, true), so it is already occupied when the connection
      // starts. An ipw61bn thrown in this block is swallowed and the method still returns true.
      c[nextSlot] = connection;
      connection.iz(true, true);
    } catch(ipw61bn) {
    }
    return true;
  }
  private void CheckIndex(int index, bool mustExist) {
    // Valid indexes are 1 to c.Length - 1; with mustExist the slot must also hold a connection.
    // Any failure, including a table not yet created, throws ipw61cb 126.
    if(c == null || index < 1 || index >= c.Length || (mustExist && c[index] == null)) {
      throw new ipw61cb(126);
    }
  }
  internal void hw(int index, bool invalid) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      // invalid set to true always ends in error 126, after the slot check has passed.
      if(invalid) {
        throw new ipw61cb(126);
      }
      c[index].iz(false, false);
    } finally {
      ipw61g.c(s);
    }
  }
  internal bool c0(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, false);
      // Only the range is checked here, so an empty slot returns false instead of throwing.
      return (c[index] != null && c[index].f5());
    } finally {
      ipw61g.c(s);
    }
  }
  internal void hy(int index, bool value) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      c[index].cj(value);
    } finally {
      ipw61g.c(s);
    }
  }
  internal bool cu(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      return c[index].go();
    } finally {
      ipw61g.c(s);
    }
  }
  internal void j4(int index, byte[] data, int offset, int length) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      c[index].bw(data, offset, length);
    } finally {
      ipw61g.c(s);
    }
  }
  internal void h5(int index, byte[] data) {
    // A null array becomes a zero-length send from offset 0.
    j4(index, data, 0, (data == null ? 0 : data.Length));
  }
  internal int c1(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      return c[index].gx();
    } finally {
      ipw61g.c(s);
    }
  }
  internal void j5(int index, byte[] data, int offset, int length) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      c[index].d7(data);
    } finally {
      ipw61g.c(s);
    }
  }
  internal void h6(int index, byte[] data) {
    j5(index, data, 0, (data == null ? 0 : data.Length));
  }
  internal byte[] cz(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      return c[index].gv();
    } finally {
      ipw61g.c(s);
    }
  }

  internal void cw(int value) {
    // Zero or negative values are ignored, and the current limit is kept.
    if(value <= 0) {
      return;
    } else {
      maxLineLength = value;
    }
  }
  internal int ee() {
    int result = maxLineLength;
    return result;
  }
  internal void ce(bool value) {
    linger = value;
  }
  internal bool ej() {
    bool result = linger;
    return result;
  }
  internal void ch(bool value) {
    keepAlive = value;
  }
  internal bool eb() {
    bool result = keepAlive;
    return result;
  }
  internal void c8(int value) {
    // Values below 2048 are raised to 2048, so the stored size never falls below the default.
    inBufferSize = (value < 2048 ? 2048 : value);
  }
  internal int ea() {
    int result = inBufferSize;
    return result;
  }
  internal void c4(int value) {
   outBufferSize = (value < 2048 ? 2048 : value);
  }
  internal int eh() {
    int result = outBufferSize;
    return result;
  }
  public void cf(bool value) {
    tcpNoDelay =value;
  }
  public bool ef() {
    bool result = tcpNoDelay;
    return result;
  }

  internal ipw61s c7(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      return c[index].gq();
    } finally {
      ipw61g.c(s);
    }
  }
  internal void cx(int port) {
    ipw61g.d(s);
    try {
      if(listener != null) {
        throw new ipw61cb(106);
      }
      localPort = port;
    } finally {
      ipw61g.c(s);
    }
  }
  internal int d9() {
    ipw61g.d(s);
    try {
      // While listening, this reports the port actually bound, which differs from localPort when
      // that was 0.
      return (listener != null ? ((IPEndPoint)listener.LocalEndPoint).Port : localPort);
    } finally {
      ipw61g.c(s);
    }
  }
  internal ipw61s c3(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      return c[index].f6();
    } finally {
      ipw61g.c(s);
    }
  }
  internal int c5(int index) {
    ipw61g.d(s);
    try {
      CheckIndex(index, true);
      return c[index].f7();
    } finally {
      ipw61g.c(s);
    }
  }
  /// <summary>
  /// Unlike most index accessors here, c6 and hx do not call ipw61g.d and ipw61g.c.
  /// </summary>
  internal bool c6(int index) {
    CheckIndex(index, true);
    bool result = c[index].g7();
    return result;
  }
  internal void hx(int index, bool value) {
    CheckIndex(index, true);
    c[index].cl(value);
  }
  /// <summary>
  /// The owner decides acceptance by writing accept[0]; without an owner, the true set by
  /// AddConnection stands.
  /// </summary>
  internal virtual void j2(bool[] accept) {
    if(owner != null) {
      owner.cx(accept);
    }
  }
  /// <summary>
  /// A nonzero code only clears the slot. With code 0 but no listener, the slot is cleared and the
  /// connection closed, with errors ignored. Otherwise the connection is marked established, n goes
  /// up, and the owner is told. ipw61g.b(s) is called on every path.
  /// </summary>
  internal virtual void i9(int index, int code, ipw61s description) {
    // Read before any change, so the connection can still be closed after its slot is cleared.
    ipw61bk connection = c[index];
    if(code != 0) {
      c[index] = null;
    } else if(!ek()) {
      try {
        c[index] = null;
        connection.iz(false, false);
      } catch(ipw61bn) {
      }
    } else {
      if(code == 0) {
        connection.e = true;
        n++;
      }
      if(owner != null) {
        owner.cx(index, code, description);
      }
    }
    ipw61g.b(s);
  }
  internal virtual void j6(int index, byte[] data, bool endOfLine) {
    if(owner != null) {
      owner.cx(index, data, endOfLine);
    }
  }
  /// <summary>
  /// n drops only for connections that i9 marked established, so refused ones do not affect the
  /// count. The owner is notified before the slot is freed, and an empty slot is ignored.
  /// </summary>
  internal virtual void i8(int index, int code, ipw61s description) {
    ipw61bk connection = c[index];
    if(connection != null) {
      if(connection.e) {
        n--;
      }
      if(owner != null) {
        owner.cy(index, code, description);
      }
      c[index] = null;
      ipw61g.b(s);
    }
  }
  internal virtual void c2(int index) {
    if(owner != null) {
      owner.cx(index);
    }
  }
  /// <summary>
  /// With an error, the owner gets its code, then its text followed by a space and the index;
  /// without one, code 0 and "OK " plus the index.
  /// </summary>
  internal virtual void j3(int index, ipw61bn error) {
    if(owner != null) {
      if(error != null) {
        owner.cx(error.b(), ipw61s.e(ipw61s.c(ipw61s.l(error.da(), ipw61s.e(" "))) + index));
      } else {
        owner.cx(0, ipw61s.e("OK " + index));
      }
    }
  }

  /// <summary>
  /// Ignores callbacks from a closed or replaced listener by checking ek() and comparing AsyncState
  /// with the current listener.
  /// </summary>
  private void OnAccept(IAsyncResult result) {
    if(ek() && result.AsyncState == listener) {
      Socket socket = null;
      try {
        // A failed EndAccept leaves socket null, so nothing is added, but the loop is still
        // re-armed below.
        socket = listener.EndAccept(result);
      } catch {
      }
      if(ek()) {
        // The next accept is queued before this socket is set up, so new clients are not held back
        // by AddConnection or the owner's callback.
        listener.BeginAccept(acceptCallback, listener);
      }
      ipw61g.d(s);
      try {
        if(socket != null && !AddConnection(socket)) {
          try {
            socket.Shutdown(SocketShutdown.Both);
          } catch {
          }
          try {
            socket.Close();
          } catch {
          }
        }
      } finally {
        ipw61g.c(s);
      }
    }
  }

  /// <summary>
  /// Each option is set in its own try block, so one failing option does not stop the rest.
  /// </summary>
  internal void j1(Socket socket) {
    try {
      socket.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, 1);
    } catch {
    }
    try {
      socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, (keepAlive ? 1 : 0));
    } catch(SocketException) {
      // If keep-alive cannot be set, the socket's current value is read back into keepAlive, with
      // any read error ignored.
      try {
        keepAlive = (bool)socket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive);
      } catch {
      }
    }
    try {
      // Buffer sizes are applied only above 2048, so the default leaves the system buffer sizes
      // unchanged.
      if(inBufferSize > 2048) {
        socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, inBufferSize);
      }
    } catch {
    }
    try {
      if(outBufferSize > 2048) {
        socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, outBufferSize);    
      }
    } catch {
    }
    try {
      if (tcpNoDelay) {
        socket.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, true);
      }
    } catch {
    }
    try {
      if (keepAlive) {
        socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, true);
      }
    } catch {
    }
    try {
      // Lingering is always enabled, with 100 seconds when linger is true and 0 when it is false.
      // A zero linger timeout makes Close drop unsent data and reset the connection.
      socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Linger, new LingerOption(true, (linger ? 100 : 0)));
    } catch(SocketException) {
      try {
        linger = (bool)socket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Linger);
      } catch {
      }
    }
  }
}
}
