using System;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core {
/// <summary> Non-visual component for sending and receiving data over Telnet.
/// 
/// <p>NetTntTelnet implements the Telnet protocol for BribeNex CF. Telnet is a 
/// session-based client/server protocol used for remotely connecting to an 
/// interactive command interpreter.</p>
/// 
/// <p>TheTelnet client uses TCP as its transport.  It can use Secure Sockets 
/// Layer (SSL) to encrypt its communications.</p>
/// </summary>
internal class ipw61da : ipw61bw {
  /// <summary> Telnet command constants.</summary>
	private static byte IAC=255;
	/// <summary>
	/// These values are the standard Telnet command bytes.
	/// </summary>
	private static byte DO=253;
	private static byte DONT=254;
	private static byte WILL=251;
	private static byte WONT=252;
	private static byte SB=250;
	private static byte SE=240;
	/// <summary> Telnet state.</summary>
	private int state=1;
	/// <summary> Data mode.</summary>
	private bool dataMode=false;
	/// <summary> Start of the pending data in the receive buffer.</summary>
	private int dataStart;
	private int dataLength;
	private byte[] pending;
	private byte[] receiveBuffer;
	private ipw61e3 owner=null;
	//-----------------------------------//
	//             Methods               //
	//-----------------------------------//

  public ipw61da(Object component, Object parameter) : base(component,parameter) {
		if (component is ipw61e3) owner=(ipw61e3)component;
    try {
      // Perform initial configuration of the base component
		  dv(component is ipw61bs ? 992 : 23);
    }
    catch (ipw61bn e) {
    }
  }

	/// <summary>This method opens a connection with the server.</summary>
	public void o(ipw61s host)
	 {
		bq(host);
		ch(true);
	}

	public void bu(byte[] data, int offset, int length)
	 {
	}

/// <summary> This method sends the two bytes prefixed with IAC.
/// 
/// </summary>
	public void iv(byte command, byte option)
	 {
		// A negotiation is sent as three bytes: IAC, the verb, and the option.
		byte[] message=new byte[] { IAC,command,option };
		d5(message);
	}

	public void ce(bool value)
	 {
		dataMode=value;
	}

	public bool d9()
	 {
		bool value=dataMode;
		return value;
	}

	public void d2(byte[] data)
	 {
		d5(data);
	}

	public void c0(int command)
	 {
		// A bare command is sent as two bytes, IAC and the command code.
		byte[] message=new byte[] { IAC,(byte)command };
		d5(message);
	}

	public void c3(int option)
	 {
		iv(DO,(byte)option);
	}

	public void c2(int option)
	 {
		iv(DONT,(byte)option);
	}

	public void c1(int option)
	 {
		iv(WILL,(byte)option);
	}

	public void cz(int option)
	 {
		iv(WONT,(byte)option);
	}

	public void dz(byte[] data)
	 {
		bv(data,0,data.Length);
	}

/// <summary> This method sends data as a subnegotiation.  It first sends IAC SB, then
/// sends the data and closes the subnegotiation with IAC SE.
/// 
/// </summary>
	public void bv(byte[] data, int offset, int length)
	 {
		byte[] begin,end;
		begin=new byte[] { IAC,SB };
		d5(begin);
		bw(data,offset,length);
		end=new byte[] { IAC,SE };
		d5(end);
	}

/// <summary> This method appends the pending bytes of the receive buffer to the
/// pending data, leaving room for extra bytes.
/// 
/// </summary>
	private void appendPending(int extra)
	 {
		byte[] combined=null;
		if (pending!=null) {
			// Extra bytes are reserved at the end so that the caller can append an escaped IAC
			// byte.
			combined=new byte[(pending.Length+dataLength+extra)];
			ipw61v.b(pending,0,combined,0,pending.Length);
			ipw61v.b(receiveBuffer,dataStart,combined,pending.Length,dataLength);
		}
		else if ((dataLength+extra)>0) {
			combined=new byte[(dataLength+extra)];
			ipw61v.b(receiveBuffer,dataStart,combined,0,dataLength);
		}
		pending=combined;
	}

/// <summary> This method processes the data in the current buffer.
/// 
/// </summary>
	private void flushPending()
	 {
		appendPending(0);
		if (pending!=null) {
			d1(pending);
			pending=null;
		}
	}

/// <summary> This method handles received data, separating Telnet commands
/// from plain data.
/// 
/// </summary>
	public override void cz(byte[] data, bool flag)
	 {
		int index;
		byte[] rest;
		byte current;
		// Each call resets the pending data unless a subnegotiation is still open; state carries
		// over between calls, so a command split across two reads keeps its progress.
		dataLength=0;
		dataStart=(state==3) ? -2 : 0;
		if (state!=3 && state!=4) pending=null;
		receiveBuffer=data;
		for (index=0; index<data.Length; index++) {
			// Once data mode is on, everything from dataStart onward is passed through raw without
			// Telnet parsing.
			if (dataMode) {
				rest=new byte[data.Length-dataStart];
				ipw61v.b(data,dataStart,rest,0,rest.Length);
				d1(rest);
				return;
			}

			current=data[index];
			switch (state) {
				case 1 : 
					// State 1 is plain data: bytes are only counted here, and they are copied out
					// later when a command arrives or the buffer ends.
					if (current==IAC) state=2;
					else dataLength++;
					continue;
				case 2 : 
					// IAC IAC is an escaped 255 byte; the data before it plus one 255 byte go into
					// pending.
					if (current==IAC) {
						appendPending(1);
						pending[pending.Length-1]=IAC;
						dataStart=index+1;
						dataLength=0;
						state=1;
					}
					else {
						// Data received before a command is delivered first, so the order of data
						// and commands is kept.
						flushPending();
						dataStart=index-1;
						dataLength=0;
						if (current==DO) state=5;
						else if (current==DONT) state=6;
						else if (current==WILL) state=7;
						else if (current==WONT) state=8;
						else if (current==SB) state=3;
						else {
							cv(current);
							dataStart=index+1;
							dataLength=0;
							state=1;
						}

					}

					continue;
				case 5 : 
					cx(current);
					dataStart=index+1;
					dataLength=0;
					state=1;
					continue;
				case 6 : 
					cy(current);
					dataStart=index+1;
					dataLength=0;
					state=1;
					continue;
				case 7 : 
					cu(current);
					dataStart=index+1;
					dataLength=0;
					state=1;
					continue;
				case 8 : 
					cw(current);
					dataStart=index+1;
					dataLength=0;
					state=1;
					continue;
				case 3 : 
					if (current==IAC) {
						// dataStart moves past the IAC SB pair so that the subnegotiation payload
						// starts right after SB.
						dataStart+=2;
						state=4;
					}
					else dataLength++;
					continue;
				case 4 : 
					if (current==IAC) {
						appendPending(1);
						pending[pending.Length-1]=IAC;
						dataStart=index-1;
						dataLength=0;
						state=3;
					}
					else if (current==SE) {
						appendPending(0);
						if (pending!=null) {
							dy(pending);
							pending=null;
						}

						dataStart=index+1;
						dataLength=0;
						state=1;
					}
					else {
						// Inside a subnegotiation, IAC may only be followed by IAC or SE; any
						// other byte stops parsing of this buffer.
						de(new ipw61bn(4001,ipw61s.e("Invalid server response.")));
						return;
					}

					continue;
			}

		}

		// Plain data still counted at the end of the buffer is delivered now; a partial
		// subnegotiation is kept in pending until the next buffer.
		if (state==3 || state==4) {
			if (state==3) dataStart+=2;
			appendPending(0);
		}
		else flushPending();
	}

	public virtual void cv(int command)
	 {
    if (owner!=null) owner.c0(command);
	}

 	public override void dc(int code, ipw61s text)
	 {
    if (owner!=null) owner.c0(code,text);
	}

	public override void db(ipw61s host, int port, ipw61s text, ipw61s detail)
	 {
    if (owner!=null) owner.c0(host,port,text);
	}

	public override void dd(int code, ipw61s text)
	 {
    if (owner!=null) owner.c1(code,text);
	}

	public virtual void d1(byte[] data)
	 {
    if (owner!=null) owner.c0(data);
	}

	public virtual void cx(int option)
	 {
    if (owner!=null) owner.c1(option);
	}

	public virtual void cy(int option)
	 {
    if (owner!=null) owner.c2(option);
	}

	public override void de(ipw61bn error)
	 {
    if (owner!=null) owner.c2(error.b(),error.da());
	}

	public override void a3()
	 {
		base.a3();
		if (owner!=null) owner.c0();
	}

	public virtual void dy(byte[] data)
	 {
    if (owner!=null) owner.c1(data);
	}

	public virtual void cu(int option)
	 {
    if (owner!=null) owner.c3(option);
	}

	public virtual void cw(int option)
	 {
		if (owner!=null) owner.c4(option);
	}

}

}
