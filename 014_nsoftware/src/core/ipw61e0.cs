/*
 * Sends and receives ICMP messages either through a raw IPv4 ICMP socket managed by the base class
 * or, when nl is true (the constructor's default), through the Windows IcmpSendEcho helper reached
 * via CICMPDLL. On the raw path, bw builds a 4-byte ICMP header with type, code and a Checksum
 * result. c7 skips a 20-byte IP header on each received packet, verifies the checksum and splits
 * out the payload. On the helper path, SendEcho sends the data and walks the returned reply
 * structures, mapping error statuses to ICMP types. Both paths deliver messages through a1, and
 * errors through c8, to the owner when one was given.
 */
using System;
using System.Net;
using System.Net.Sockets;
using melrania;
using nsoftware.Sys.Internal.Private;
using nsoftware.core.j2cs;

namespace nsoftware.core {
internal class ipw61e0 : ipw61dy {
  private ipw61q owner;
  protected bool nl = false;
  private byte icmpType = (byte)0;
  private byte   icmpCode = (byte)0;
  /// <summary>
  /// Handle from IcmpCreateFile, IntPtr.Zero when closed; it is used only while nl is true.
  /// </summary>
  private IntPtr icmpHandle = IntPtr.Zero;

  public ipw61e0(Object owner, Object context) : base(context) {
    if (owner is ipw61q) {
      this.owner = (ipw61q)owner;
    }
    a2(1000);
    nl = true;
  }

  protected internal override ipw61s c9(ipw61en setting) {
    ipw61s result;
    if (setting.a(ipw61s.e(""))) {
      if(!setting.b()) {
        nl = setting.e();
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(nl + "");
      }
    } else if (setting.a(ipw61s.e("MaxMessageSize"))) {
      if (!setting.b()) {
        cz(setting.c());
        result = ipw61bp.d;
      } else {
        result = ipw61s.e(ipw61s.c(ipw61bp.d) + eg());
      }
    } else {
      result = base.c9(setting);
    }
    return result;
  }

  /// <summary>
  /// Internet checksum: the bytes are read as 16-bit words in BitConverter order, and a trailing
  /// odd byte is padded with zero. The words are summed, carries above 16 bits are folded back
  /// twice, and the result is complemented.
  /// </summary>
  private ushort Checksum(byte[] buffer, int offset, int length) {
    int wordCount = length / 2 + length % 2;
    ushort[] words = new ushort[wordCount];
    int position = 0;
    int index = 0;
    for (index = 0; index < length / 2; index++) {
      words[index] = BitConverter.ToUInt16(buffer, position + offset); 
      position += 2;
    }
    if (position < length) {
      words[index] = BitConverter.ToUInt16(new byte[]{buffer[position + offset],Convert.ToByte(0)}, 0);
    }

    int sum;
    int i;

    sum = 0;
    for (i = 0; i < words.Length; i++) {
      sum += Convert.ToInt32(words[i]);
     }
    // Example: words 0xFFFF and 0x0002 sum to 0x10001. Folding gives 0x0001 + 0x0001 = 0x0002, the
    // second fold adds nothing, and the complement keeps 0xFFFD.
    sum = (int)(((uint)sum >> 16) + (sum & 0xFFFF));
    sum += (int)((uint)sum >> 16);
    ushort checksum = (ushort)~sum;

    return checksum;
  }
  /// <summary>
  /// Type and code setters keep only the low 8 bits, so c1(256) stores 0; the getters return
  /// 0..255.
  /// </summary>
  internal void c1(int value) {
    icmpType = (byte)value;
  }
  internal int eh() {
    int result = ((int)(icmpType & 0xff));
    return result;
  }
  internal void c0(int value) {
    icmpCode = (byte)value;
  }
  internal int ei() {
    int result = ((int)(icmpCode & 0xff));
    return result;
  }
  protected override string c1() {
    string hostName = System.Net.Dns.GetHostName();
    return hostName;
  }


  /// <summary>
  /// In helper mode the object counts as open when the ICMP handle exists; otherwise the base class
  /// decides.
  /// </summary>
  internal override bool c2() {
    ipw61g.d(s);
    try {
      return nl ? icmpHandle != IntPtr.Zero : base.c2();
    } finally {
      ipw61g.c(s);
    }
  }
  protected override void c3() {
    // A raw IPv4 ICMP socket, so each received packet begins with the IP header that c7 skips.
    udpSocket = new System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Icmp);
  }
  protected override void c4() {
    // The destination is built from remoteAddress and e9() the first time; with no address this
    // throws ipw61cr 102.
    if(remoteEndPoint == null) {
      if(remoteAddress == null) {
        throw new ipw61cr(102);
      }
      remoteEndPoint = new IPEndPoint(remoteAddress, e9());
    }
  }

  protected override void c5() {
    if(nl) {
      // The handle is created once and reused; failing to get one throws ipw61bn.
      if(icmpHandle == IntPtr.Zero) {
        icmpHandle = CICMPDLL.IcmpCreateFile();
      }
      if (icmpHandle == IntPtr.Zero) {
        throw new ipw61bn();
      }
    } else {
      base.c5();
    }
  }

  protected override void c6() {
    if(nl) {
      // The handle is reset to zero after closing, so c2 reports closed.
      CICMPDLL.IcmpCloseHandle(icmpHandle);
      icmpHandle = IntPtr.Zero;
    } else {
      base.c6();
    }
  }
  internal void dy(byte[] data) {

    // Null or empty input sends nothing.
    if (data == null || data.Length == 0) {
      return;
    }
    bw(data, 0, data.Length);
  }
  internal void bw(byte[] data, int offset, int length) {
    if (data == null || length == 0) {
      return;
    }
    ipw61g.d(s);
    try {
      if (nl) {
        SendEcho(data, offset, length);
        return;
      }
      // The raw socket must exist (error 109), and the data may not exceed ff() (error 118).
      if(udpSocket == null) {
        throw new ipw61ds(109);
      }
      if(length > ff()) {
        throw new ipw61ds(118);
      }
      // The header holds type, code and a 2-byte checksum, and the total length is rounded up to
      // even. Example: 5 data bytes give 9, padded to 10 with a trailing zero.
      int packetSize = length + 4;
      if(packetSize % 2 == 1) {
        packetSize++;
      }
      byte[] packet = new byte[packetSize];

      packet[0] = icmpType;
      packet[1] = icmpCode;
      // The checksum field is zero while the sum is computed. It is then overwritten with the
      // result in the same byte order Checksum read with, which keeps the Internet checksum
      // correct on any host byte order.
      Array.Copy(BitConverter.GetBytes((ushort)0), 0, packet, 2, 2);
      Array.Copy(data, offset, packet, 4, length);

      ushort checksum = Checksum(packet, 0, packet.Length);
      byte[] checksumBytes = BitConverter.GetBytes(checksum);
      Array.Copy(checksumBytes, 0, packet, 2, 2);
      base.dy(packet);
    } finally {
      ipw61g.c(s);
    }
  }
  
  private void SendEcho(byte[] data, int offset, int length) {
    if (icmpHandle == IntPtr.Zero) {
      throw new ipw61ds(109);
    }
    byte[] source;
    // A partial range is copied into a new array, because IcmpSendEcho receives the whole array.
    if (offset > 0 || length < data.Length) { 
      source = data;
      data = new byte[length];

      Array.Copy(source, offset, data, 0, length);
    }

    // The payload must fit in eg() with 20 bytes to spare, otherwise error 118 is thrown.
    if(length > eg() - 20) {
      throw new ipw61ds(118);
    }
    ip_option_information options;
    options = default(ip_option_information);
    // TTL comes from an(), or is 255 when that is zero or less; the ICMP type value goes into the
    // TOS field.
    options.Ttl = (byte)(an() > 0 ? an() : 255);
    options.Tos = icmpType;
    options.Flags = 0;
    options.OptionsSize = 0;
    options.OptionsData = IntPtr.Zero;
    if(!absoluteTimeout) {
      az();
    }
    // The reply buffer is eg() bytes of unmanaged memory, freed in finally. The timeout is ab()
    // times 1000, since IcmpSendEcho takes milliseconds.
    int replySize = eg();
    IntPtr replyBuffer = CSystem.AllocHLocal(replySize);
    try {
      int replyCount = CICMPDLL.IcmpSendEcho(icmpHandle, (uint)remoteAddress.Address, data, (short)data.Length, ref options, replyBuffer, replySize, ab() * 1000);
      int error;
      // With no replies, status 11010 becomes ipw61cr 201 and any other last error a
      // CSystemException.
      if (replyCount == 0) {
        error = CSystem.GetLastError();
        if (error == 11010) {
          throw new ipw61cr(201);
        } 
        throw new CSystemException(error);
      }

      long replyAddress = replyBuffer.ToInt64();

      int replyStructSize = System.Runtime.InteropServices.Marshal.SizeOf(typeof(icmp_echo_reply));

      // Replies lie back to back, so the address advances by the marshalled struct size each time.
      for(int replyIndex = 0; replyIndex < replyCount; replyIndex++) {

        icmp_echo_reply reply = (icmp_echo_reply)System.Runtime.InteropServices.Marshal.PtrToStructure((IntPtr)replyAddress, typeof(icmp_echo_reply));

        if (reply.Status == 11010) { // IP_REQ_TIMED_OUT
          break;
        }

        int type = 0;
        // Unreachable statuses are reported as ICMP type 3 and TTL-expired ones as type 11;
        // anything else, including a normal reply, as type 0. On this path the code is always 0
        // and the checksum flag false.
        switch (reply.Status) {
          case 11002: // IP_DEST_NET_UNREACHABLE
          case 11003: // IP_DEST_HOST_UNREACHABLE
          case 11004: // IP_DEST_PROT_UNREACHABLE
          case 11005: // IP_DEST_PORT_UNREACHABLE
            type = 3;
            break;
          case 11013: // IP_TTL_EXPIRED_TRANSIT
          case 11014: // IP_TTL_EXPIRED_REASSEM
            type = 11;
            break;
          default:
            break;
        }

        byte[] payload = CSystem.PtrToByteArray(reply.Data, reply.DataSize);

        a1(type, 0, payload, false, new IPAddress(reply.Address).ToString());
        replyAddress += replyStructSize;
      }
    } finally {
      CSystem.FreeHLocal(ref replyBuffer);
    }
  }

  internal void cz(int size) {
    // Capped at 65516, so the size plus 20 passed to dl is at most 65536; eg subtracts the same 20
    // from ff().
    if(size > 65516) {
      size = 65516;
    }

    dl(size + 20);
  }
  internal int eg() {
    int result = ff() - 20;
    return result;
  }
  public override void c7(byte[] packet, ipw61s sourceAddress, int port) {
    // Assumes a 20-byte IP header with no options, so the ICMP message starts at byte 20 and its
    // checksum sits at bytes 22-23.
    int length = packet.Length - 20;
    // Packets with no ICMP bytes are dropped silently; fewer than 8 ICMP bytes are reported to c8
    // as error 119.
    if (length <= 0) {
      return;
    }
    if (length < 8) {
      ipw61bn error = new ipw61ds(119);
      c8(error.b(), error.da());
      return;
    }
    ushort receivedChecksum = BitConverter.ToUInt16(packet,22);
    // The checksum field is zeroed in the caller's array before recomputing, as the sender did,
    // and the result is compared with the received value.
    Array.Copy(BitConverter.GetBytes((ushort)0), 0, packet, 22, 2);
    ushort computedChecksum = Checksum(packet, 20, length);
    int type = packet[20];
    int code = packet[21];
    // The payload is everything after type, code and checksum. Example: a 28-byte packet gives
    // length 8 and a 4-byte payload.
    int headerSize = 4;

    byte[] payload = new byte[length - headerSize];

    Array.Copy(packet, 20 + headerSize, payload, 0, payload.Length);
    a1(type, code, payload, receivedChecksum == computedChecksum, ipw61s.c(sourceAddress));
  }

  /// <summary>
  /// Forwards each message to the owner, passing the checksum result as 1 or 0.
  /// </summary>
  public virtual void a1(int type, int code, byte[] data, bool checksumValid, String sourceAddress) {

    if(owner != null) {
      owner.a8(type, code, data, (checksumValid ? 1 : 0), ipw61s.e(sourceAddress));
    }
  }

  public override void c8(int errorCode, ipw61s description) {
    if(owner != null) {
      owner.a8(errorCode, description);
    }
  }
  
}
}
