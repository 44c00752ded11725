using System;
using System.IO;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core {
/// <summary> Non-visual component for sending and receiving files using TFTP.
/// 
/// <p>The NetCmnTftpClient class implements a TFTP client. TFTP (Trivial File
/// Transfer Protocol) is used to transfer files from a remote location to a 
/// local file, or vice versa. As indicated by its name, TFTP is vey 
/// <font face="Courier New">trivial</font> as compared to other file transfer
/// protocols. For example, unlike FTP, TFTP does not support a directory 
/// structure, nor does it allow browsing a list of files - it simply transfers 
/// a file without any listing capabilities. TFTP is also a very basic protocol 
/// in how it implements file transfers: it uses UDP, and operates in lockstep.
/// It is designed to operate on embedded systems, perhaps on top of a small OS 
/// or operating system kernel. Thus, the TFTP protocol is suitable for bootstrap 
/// loaders, etc.</p> 
/// 
/// <p>TFTP transfers data in blocks - each datagram carries one block, and for 
/// each block, the recipient must respond with an acknowledgment for that block.
/// Once all the data has been transferred, the connection is closed.</p>
/// </summary>
internal class ipw61bc : ipw61r {
	private int sendLength;
	private int receiveLength;
	private int serverPort;
	private ipw61bf owner;
	private int operation=0;
	/// <summary>
	/// 516 bytes is the largest datagram: a 4-byte header plus a 512-byte data block.
	/// </summary>
	private byte[] receiveBuffer=new byte[516];
	private byte[] sendBuffer=new byte[516];
	private ipw61s localFile=ipw61s.e("");
	private ipw61s remoteFile=ipw61s.e("");
	private ipw61s remoteAddress=ipw61s.e("");
	//Default values for Communication-Module Properties.
	private int retryCount=3;
	private int remotePort=69;
	private int timeout=5;
	private int opcode=0;
	private bool responseReceived;
	private int blockNumber;
	// TFTP command constants.
	private static byte RRQ=1;
	private static byte WRQ=2;
	private static byte DATA=3;
	private static byte ACK=4;
	private static byte ERROR=5;
	//=====================================//
	//            Methods                  //
	//=====================================//

/// <summary> The constructor.</summary>
	public ipw61bc(Object component, Object parameter) : base(component,parameter) {
		if (component is ipw61bf) owner=(ipw61bf)component;
		a2(60);
	}

/// <summary> This method is used to perform a read operation.
/// 
/// <p>The remote file is requested from the server. The received data is written to
/// the local file, if one is set, and reported through the transfer event.
/// </p>
/// </summary>
	public void ed()
	 {
		cx(1);
	}

	public void eg()
	 {
		cx(0);
	}

/// <summary> This method is used to perform a write operation.
/// 
/// <p>To perform a write operation, set the local file to the path of the file 
/// to be transferred. The TFTP client will read the file off the disk and send
/// it to the remote file.
/// </p>
/// </summary>
	public void ei()
	 {
		cx(2);
	}

/// <summary> Local file.</summary>
	public void q(ipw61s file)
	 {
		// A null value is replaced by a shared default, so the length checks used later never see
		// null.
		localFile=file!=null ? file : ipw61bp.d;
	}

	public ipw61s ec()
	 {
		ipw61s value=localFile;
		return value;
	}

/// <summary> Remote file.</summary>
	public void p(ipw61s file)
	 {
		remoteFile=file!=null ? file : ipw61bp.d;
	}

	public ipw61s d9()
	 {
		ipw61s value=remoteFile;
		return value;
	}

/// <summary> Remote host.</summary>
	public void o(ipw61s host)
	 {
		t(host);
		try {
			remoteAddress=ipw61s.e(ipw61h.b(host).ToString());
		}
		catch (ipw61b) {
			throw new ipw61bn(102);
		}
	}

	public ipw61s eh()
	 {
		ipw61s value=ipw61s.e(fi());
		return value;
	}

/// <summary> Retransmit count.</summary>
	public void cu(int count)
	 {
		// A negative count is stored as 0, and then ce makes only the first send and does not
		// retransmit.
		retryCount=count>0 ? count : 0;
	}

	public int ee()
	 {
		int value=retryCount;
		return value;
	}

/// <summary> Timeout in seconds.</summary>
	public void cw(int seconds)
	 {
		timeout=seconds;
	}

	public int ef()
	 {
		int value=timeout;
		return value;
	}

/// <summary> Remote port.</summary>
	public void cv(int port)
	 {
		remotePort=port;
	}

	public int eb()
	 {
		int value=remotePort;
		return value;
	}

/// <summary> Idle status.
/// 
/// When <b>True</b>, the component is inactive, completed it's task or never even
/// tried. When <b>False</b>, the component is actively connected and working on a
/// task.</summary>
	public bool d8()
	 {
		bool value=operation==0;
		return value;
	}

/// <summary> This method runs the operation given by its mode.
/// </summary>
	public void cx(int mode)
	 {
		runOperation(mode);
	}

	private void runOperation(int mode)
	 {
		if (mode==0) cy();
		else {
			ipw61g.d(s);
			try {
				// Only one transfer may run at a time; a second call fails with error 130 until
				// operation returns to 0.
				if (operation!=0) throw new ipw61dv(130);
				e6();
				operation=mode;
			}
			finally {
				ipw61g.c(s);
			}

			if (mode!=0) {
				// Binds to local port 0 and sends to the well-known port; c7 then switches to the
				// port the server replies from.
				dq(0);
				dn(remotePort);
				cg(true);
			}

			ipw61q outputFile=null;
			ipw61q inputFile=null;
			try {
				byte[] data;
				int dataLength;
				int readTotal;
				int readCount;
				byte[] block;
				switch (mode) {
					case 1 : 
						serverPort=0;
						if (localFile.s()>0) {
							try {
								outputFile=new ipw61u(ipw61s.c(localFile));
							}
							catch (IOException) {
								throw new ipw61dv(8127);
							}

						}

						// On a read, the first expected DATA block is 1, and c7 accepts only a
						// reply whose block number matches.
						blockNumber=1;
						kh(RRQ);
						if (opcode!=DATA) throw new ipw61dv(123);
						ea();
						for (; ; ) {
							if (base.e==0L) break;
							// The data is the datagram minus its 4-byte header; a block shorter
							// than 512 bytes, 0 included, ends the transfer.
							dataLength=receiveLength-4;
							if (outputFile!=null) {
								try {
									outputFile.j(receiveBuffer,4,dataLength);
									data=ipw61bp.b;
								}
								catch (IOException) {
									throw new ipw61dv(128);
								}

							}
							else {
								data=new byte[dataLength];
								ipw61v.b(receiveBuffer,4,data,0,data.Length);
							}

							// The position is the running byte count; block 3 with 200 bytes gives
							// 2*512+200 = 1224.
							h5((blockNumber-1)*512+dataLength,data);
							if (dataLength<512) {
								// The last ACK is sent without waiting, because the server sends
								// no reply to it.
								cf(false);
								break;
							}
							else {
								cf(true);
								if (opcode!=DATA) throw new ipw61dv(123);
							}
						}

						ej();
						break;
					case 2 : 
						if (localFile.s()==0) throw new ipw61dv(126);
						serverPort=0;
						try {
							inputFile=new ipw61l(ipw61s.c(localFile));
						}
						catch (IOException) {
							throw new ipw61dv(8127);
						}

						blockNumber=0;
						kh(WRQ);
						// A write request is accepted only by ACK 0, so blockNumber is 0 while
						// waiting for it.
						if (opcode!=ACK||(receiveBuffer[2]*256+receiveBuffer[3])!=0) throw new ipw61dv(125);
						ea();
						sendBuffer[0]=0;
						sendBuffer[1]=DATA;
						readTotal=512;
						blockNumber=1;
						while (readTotal==512) {
							sendBuffer[2]=(byte)(blockNumber/256);
							sendBuffer[3]=(byte)(blockNumber%256);
							try {
								readTotal=0;
								// The loop fills a whole 512-byte block unless end of file is
								// reached, so only the last block is short; a file whose size is a
								// multiple of 512 ends with an empty block.
								while (readTotal!=512) {
									readCount=inputFile.v(sendBuffer,4+readTotal,512-readTotal);
									if (readCount==(-1)) break;
									readTotal+=readCount;
								}
							}
							catch (IOException) {
								throw new ipw61dv(129);
							}

							sendLength=4+readTotal;
							ce(true);
							if (opcode!=ACK) throw new ipw61dv(125);
							block=new byte[readTotal];
							ipw61v.b(sendBuffer,4,block,0,block.Length);
							h5((blockNumber-1)*512+readTotal,block);
							x(0);
							blockNumber++;
						}

						ej();
						break;
				}

			}
			finally {
				ipw61dv closeError=null;
				if (outputFile!=null) {
					try {
						outputFile.w();
					}
					catch (IOException) {
						// A failure while closing the output file is reported, because buffered
						// data may not have been written.
						closeError=new ipw61dv(128);
					}

				}

				if (inputFile!=null) {
					try {
						inputFile.w();
					}
					catch (IOException) {
					}

				}

				cg(false);
				ipw61g.d(s);
				try {
					// The busy flag is cleared even on failure; any error stored from the receive
					// side is raised here.
					operation=0;
					if (closeError!=null) throw closeError;
					if (a!=null) throw a;
				}
				finally {
					ipw61g.c(s);
				}

			}
		}
	}

	internal void kh(byte request)
	 {
		byte[] fileName,mode;
		int errorCode;
		// RRQ/WRQ layout: 0, opcode, file name, 0, "octet", 0; a name longer than the buffer
		// overflows it.
		sendLength=0;
		sendBuffer[sendLength++]=0;
		sendBuffer[sendLength++]=request;
		fileName=ipw61b2.t(remoteFile);
		ipw61v.b(fileName,0,sendBuffer,sendLength,fileName.Length);
		sendLength+=fileName.Length;
		sendBuffer[sendLength++]=0;
		mode=ipw61b2.t(ipw61s.e("octet"));
		ipw61v.b(mode,0,sendBuffer,sendLength,mode.Length);
		sendLength+=mode.Length;
		sendBuffer[sendLength++]=0;
		ce(true);
		if (opcode==ERROR) {
			errorCode=ipw61b2.a1(receiveBuffer,2,2);
			throw new ipw61dv(124,ipw61s.l(ipw61s.l(ipw61s.e("Server error. ["+errorCode+"] "),ipw61b2.ax(receiveBuffer,4,receiveLength-4-1)),ipw61s.e(".")));
		}

	}

	internal void cf(bool waitForReply)
	 {
		int errorCode;
		sendLength=0;
		sendBuffer[sendLength++]=0;
		sendBuffer[sendLength++]=ACK;
		sendBuffer[sendLength++]=(byte)(blockNumber/256);
		sendBuffer[sendLength++]=(byte)(blockNumber%256);
		// The counter moves on after the ACK is built, so c7 waits for the next DATA block.
		blockNumber++;
		ce(waitForReply);
		if (waitForReply&&opcode==ERROR) {
			errorCode=ipw61b2.a1(receiveBuffer,2,2);
			throw new ipw61dv(124,ipw61s.l(ipw61s.l(ipw61s.e("Server error. ["+errorCode+"] "),ipw61b2.ax(receiveBuffer,4,receiveLength-4)),ipw61s.e(".")));
		}

	}

	internal void ce(bool waitForReply)
	 {
		try {
			int retries=retryCount;
			responseReceived=false;
			bw(sendBuffer,0,sendLength);
			ck(true);
			if (responseReceived) x(1);
			if (!waitForReply) return;
			// Each wait covers timeout seconds; after that the same packet is sent again, up to
			// retryCount times.
			long deadline=ipw61v.a()+timeout*1000;
			while (!responseReceived&&retries>=0) {
				if (a!=null) throw a;
				ipw61g.d(s);
				try {
					x(timeout*1000+1);
				}
				finally {
					ipw61g.c(s);
				}

				if (ipw61v.a()>=deadline) {
					if (retries>0) bw(sendBuffer,0,sendLength);
					deadline=ipw61v.a()+timeout*1000;
					retries--;
				}
			}

			if (!responseReceived) throw new ipw61bn(201);
		}
		finally {
			ck(false);
		}
	}

/// <summary> This method handles a received datagram.  Packets from the remote
/// host are copied into the receive buffer.
/// </summary>
	public override void c7(byte[] packet, ipw61s sourceAddress, int sourcePort)
	 {
		// Datagrams from other hosts are ignored.
		if (!sourceAddress.g(ipw61s.c(remoteAddress))) return;
		if (packet.Length>516) c8(122,ipw61s.e("Packet too large."));
		else {
			// The first reply sets the server's transfer port; later packets from other ports are
			// dropped.
			if (serverPort!=sourcePort) {
				if (serverPort!=0) return;
				serverPort=sourcePort;
				try {
					dn(serverPort);
				}
				catch (ipw61bn) {
				}

			}

			receiveLength=packet.Length;
			ipw61v.b(packet,0,receiveBuffer,0,receiveLength);
			opcode=ipw61b2.a1(receiveBuffer,0,2);
			// Only an ERROR or a packet for the expected block wakes the waiting sender;
			// duplicates are kept but ignored.
			responseReceived=opcode==ERROR||blockNumber==ipw61b2.a1(receiveBuffer,2,2);
			if (responseReceived) {
				ck(false);
				ipw61g.b(s);
			}

		}
	}

	public virtual void ea()
	 {
		ipw61g.d(s);
		try {
			if (a==null&&owner!=null) owner.ac();
		}
		finally {
			ipw61g.c(s);
		}

	}

	public virtual void h5(int position, byte[] data)
	 {
		ipw61g.d(s);
		try {
			if (a==null&&owner!=null) owner.ab(position,data);
		}
		finally {
			ipw61g.c(s);
		}

	}

	public virtual void ej()
	 {
		ipw61g.d(s);
		try {
			if (a==null&&owner!=null) owner.ab();
		}
		finally {
			ipw61g.c(s);
		}

	}

	public override void c8(int code, ipw61s description)
	 {
		ipw61g.d(s);
		try {
			if (a==null&&owner!=null) owner.ab(code,description);
		}
		finally {
			ipw61g.c(s);
		}

	}

}

}
