/*
 * Runs a remote command over the inherited connection. SentFile connects from a local port range,
 * optionally opens a second listening port, sends the port, user, password and command, and can
 * wait for the command to finish. The first byte of the first reply packet is read as a status,
 * and a nonzero status turns the rest into ErrorMessage. A connection accepted on the second port
 * is wrapped in ln, whose data reaches StartBufferingOutput only while it remains the current
 * outputListener. cy tears both connections down, and c9 exposes the port and mode settings as
 * named keys.
 */
namespace nsoftware.core
{
	using System;
	using nsoftware.core;
	using System.Net.Sockets;
	using System.Net;
	
	internal class ipw61ew:nsoftware.core.ipw61bw
	{
		/// <summary>
		/// Handles the connection accepted on the second port; its events are dropped unless it is
		/// still owner.outputListener, so a replaced or cleared listener cannot feed stale data.
		/// </summary>
		private class ln:nsoftware.core.ipw61a9
		{
			
			internal ipw61ew owner;
			internal ln(System.Net.Sockets.Socket writeSocket, System.Object control, ipw61ew parent):base(null, writeSocket, control)
			{
				owner = parent;
				d7(parent.CommandSeparator);
			}
			
			public override void cz(byte[] packet, bool isLast)
			{
				if (owner.outputListener == this)
				{
					owner.StartBufferingOutput(packet, isLast);
				}
			}
			
			public override void dd(int errorCode, nsoftware.core.j2cs.ipw61s description)
			{
				if (owner.outputListener == this)
				{
					owner.StartBufferingOutput(nsoftware.core.ipw61ew.Terminator, true);
				}
			}
		}

		
		private byte[] CommandSeparator = ipw61bp.j;
		
		private nsoftware.core.ipw61ew.ln outputListener        = null;
		private          object            outputListenerSocket   = null;
		private          bool              haveDataConnection     = false;
		private          int               dataConnectionPortNum  = - 1;
		/// <summary>
		/// Decides whether SentFile opens a listener for a second connection; EnableStdErr and the
		/// EnableStderr key set it.
		/// </summary>
		private          bool              passiveMode            = true;
		private          int               passivePortRangeStart  = 512;
		private          int               passivePortRangeEnd    = 1000;
		private          bool              passiveModeAutodiscover = true;
		
		protected internal nsoftware.core.j2cs.ipw61s RemoteFile = nsoftware.core.j2cs.ipw61s.e("");
		protected internal nsoftware.core.j2cs.ipw61s RemoteUser = nsoftware.core.j2cs.ipw61s.e("");
		protected internal nsoftware.core.j2cs.ipw61s RemotePassword = nsoftware.core.j2cs.ipw61s.e("");
		protected internal nsoftware.core.j2cs.ipw61s ErrorMessage = nsoftware.core.j2cs.ipw61s.e("");
		protected static nsoftware.core.j2cs.ipw61s LineTerminator = new nsoftware.core.j2cs.ipw61s("\0");
		protected static byte[] Terminator = ipw61b2.t(LineTerminator);

		internal ipw61ew(System.Object cSource):base(null, cSource) 
		{
			d7(CommandSeparator);
			cp(false);
			cr(false);
		}
		
		protected internal override nsoftware.core.j2cs.ipw61s c9(ipw61en key)
		{
			
			nsoftware.core.j2cs.ipw61s ret;
			
			// For each known key, key.b() picks between returning the current value as text and
			// applying the key's value, which returns ipw61bp.d; other keys fall through to
			// base.c9.
			if (key.a(nsoftware.core.j2cs.ipw61s.e("EnableStderr")))
			{
				
				if (key.b())
				{
					ret = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + (IsStdErrEnabled()));
				}
				else
				{
					EnableStdErr(key.e());
					ret = ipw61bp.d;
				}
				
			}
			else if (key.a(nsoftware.core.j2cs.ipw61s.e("StderrPort")))
			{
				
				if (key.b())
				{
					ret = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + (StdErrPort()));
				}
				else
				{
					StdErrPort(key.c());
					ret = ipw61bp.d;
				}
			}
			else if (key.a(nsoftware.core.j2cs.ipw61s.e("LocalPortRange")))
			{
				if (key.b())
				{
					ret = nsoftware.core.j2cs.ipw61s.e(LocalPortRange());
				}
				else
				{
					
					LocalPortRange(nsoftware.core.j2cs.ipw61s.c(key.d()));
					ret = ipw61bp.d;
				}
			}
			else if (key.a(nsoftware.core.j2cs.ipw61s.e("AttemptAutoConnect")))
			{
				if (key.b())
				{
					ret = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + passiveModeAutodiscover);
				}
				else
				{
					passiveModeAutodiscover = key.e();
					ret = ipw61bp.d;
				}
			}
			else
			{
				ret = base.c9(key);
			}
			
			return ret;
		}
		
		internal void ResetCommand()
		{
			SentFile(null);
		}
		
		internal void Execute(nsoftware.core.j2cs.ipw61s command)
		{
			SentFile(command);
		}
		
		internal void Send(byte[] value)
		{
			Stdin(value);
		}
		
		internal string LocalPortRange()
		{
			// Prints one number when start equals end, else start-end; for example, 1024 and 2048
			// give "1024-2048".
			string ret = passivePortRangeStart + ((passivePortRangeEnd == passivePortRangeStart)?"":"-" + passivePortRangeEnd);
			return ret;
		}
		
		internal void LocalPortRange(string portrange)
		{
			// Text without a dash sets both ends to one number; "1024-2048" splits at the dash.
			// Int32.Parse throws on text that is not a number.
			int dashpos = portrange.IndexOf("-");
			if (dashpos == - 1)
			{
				passivePortRangeStart = passivePortRangeEnd = System.Int32.Parse(portrange);
			}
			else
			{
				passivePortRangeStart = System.Int32.Parse(portrange.Substring(0, (dashpos) - (0)));
				passivePortRangeEnd = System.Int32.Parse(portrange.Substring(dashpos + 1));
			}
		}
		
		internal void EnableStdErr(bool value)
		{
			passiveMode = value;
			// Turning it off also sets the port to 0, which SentFile then sends as the port
			// number.
			if (!value)
			{
				//need to set StdErrPort to 0
				dataConnectionPortNum = 0;
			}
		}
		
		internal bool IsStdErrEnabled()
		{
			bool ret = passiveMode;
			return ret;
		}
		
		internal void StdErrPort(int value)
		{
			
			dataConnectionPortNum = value;
		}
		
		internal int StdErrPort()
		{
			int ret = dataConnectionPortNum;
			return ret;
		}
		
		private void ConnectFromPortRange()
		{

			// For ranges wider than 200 ports, start up to 299 ports in, so repeated connections
			// do not all try the same low ports first; the offset always stays before the range end.
			int startOffset = (passivePortRangeEnd > passivePortRangeStart + 200) ? (int) (nsoftware.core.j2cs.ipw61v.a() % System.Math.Min(300L, (long) (passivePortRangeEnd - passivePortRangeStart))) : 0;

			for (int attempt = passivePortRangeStart + startOffset; attempt < passivePortRangeEnd; attempt++) { 
				du(attempt);
				try { 
					WaitForOperation();
				} catch( nsoftware.core.ipw61bn exc ) {
					// Errors 201 and 301 end the search at once and propagate; other errors reset
					// through dw(0) before the next port.
					if( ( exc.ol == 201) || (exc.ol == 301)) {
						throw exc;
					}
					dw(0);
					if( !this.passiveModeAutodiscover ) {
						break;
					}
					continue;
				}

				// Success
				return; 
			}

			throw new nsoftware.core.ipw61eg(5001);
		}

		private nsoftware.core.j2cs.ipw61n ListenOnNextAvailablePort()
		{

			// A port set beforehand is the only one tried; a failure there is swallowed and
			// reported as 5001 below.
			if( dataConnectionPortNum > 0)
			{

				try {
					return AcceptConnection( dataConnectionPortNum );
				} catch (System.Exception t) {
				}
			} 
			else
			{
				// Without a preset port, ports 512 to 999 are scanned; the field keeps the port
				// that worked, which SentFile puts in the command.
				dataConnectionPortNum = 512;
				for(; dataConnectionPortNum < 1000 ; dataConnectionPortNum++) {
					try {
						return AcceptConnection(dataConnectionPortNum);
					} catch (System.Exception t) {
						continue;
					}
				}
			}

			throw new ipw61eg(5001);
		}

		private nsoftware.core.j2cs.ipw61n AcceptConnection (int portNumber)
		{
			string srcHost = System.Net.Dns.GetHostName();
			nsoftware.core.j2cs.ipw61n s;
			try {
				// Tries the three-argument constructor with srcHost first and falls back to the
				// port alone if it throws.
				s = new nsoftware.core.j2cs.ipw61n(portNumber, 10, srcHost);
			} catch (System.Exception ex) {
				s = new nsoftware.core.j2cs.ipw61n(portNumber);
			}
		
			try {
				// Passes AsyncAcceptCompleted with the listener itself as the state object, so the
				// callback can tell which listener fired; on any failure the listener is closed
				// with c() before rethrowing.
				s.f(new System.AsyncCallback(this.AsyncAcceptCompleted ), s);
				s.b(100);
			} catch (System.Exception tt) {       
				s.c();
				throw tt;
			}
    
			return s;
		} 

		internal override void cy()
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				base.cy();
				if (outputListener != null)
				{
					try
					{
						outputListener.iz(false, false);
						outputListener = null;
					}
					catch (nsoftware.core.ipw61bn e)
					{
					}
				}
				RemoteFile = nsoftware.core.j2cs.ipw61s.e("");
				dataConnectionPortNum = 0;
				// Clearing this makes any accept that completes later fail the identity check in
				// AsyncAcceptCompleted.
				outputListenerSocket = null;
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		internal nsoftware.core.j2cs.ipw61s SentFile()
		{
			return RemoteFile;
		}
		
		internal void SentFile(nsoftware.core.j2cs.ipw61s value)
		{
			SentFile(value, false);
		}
		
		internal void SentFile(nsoftware.core.j2cs.ipw61s value, bool waitforcompletion)
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				// Null or empty text tears the session down through cy instead of running
				// anything; ResetCommand relies on this.
				if (value == null || value.s() == 0)
				{
					cy();
					return ;
				}
				if (f5())
				{
					throw new nsoftware.core.ipw61eg(5002);
				}
				AssemblePacket();
				RemoteFile = value;
				// Cleared so the next cz treats its first packet as carrying a status byte.
				haveDataConnection = false;
				ErrorMessage = nsoftware.core.j2cs.ipw61s.e("");
				int stderrportorig = dataConnectionPortNum; //set this back to original in finally block
				try
				{
					try
					{
						ConnectFromPortRange();
						if (passiveMode)
						{
							// The listener is remembered so AsyncAcceptCompleted acts only on it;
							// the port it picked stays in dataConnectionPortNum for the command
							// below.
							nsoftware.core.j2cs.ipw61n listener = ListenOnNextAvailablePort();
							outputListenerSocket = listener;
						}
						
						cj(true);
						
						// The command text holds the port number, RemoteUser, RemotePassword and
						// the command, each followed by "\0"; with EnableStdErr(false) the port
						// part is 0.
						SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(dataConnectionPortNum + "\0"), RemoteUser), nsoftware.core.j2cs.ipw61s.e("\0")),
								RemotePassword), nsoftware.core.j2cs.ipw61s.e("\0")), value), nsoftware.core.j2cs.ipw61s.e("\0")));
						if (waitforcompletion)
						{
							WaitForLineFeed();
							RemoteFile = nsoftware.core.j2cs.ipw61s.e("");
						}
					}
					catch (nsoftware.core.ipw61bn e)
					{
						if (((ipw61b6)this).a == null)
						{
							((ipw61b6)this).a = e;
						}
					}
				}
				finally
				{
					// Restores the port saved before any scan changed it, then rethrows any stored
					// error, going through cy first when its code is 201.
					dataConnectionPortNum = stderrportorig;
					if (((ipw61b6)this).a != null)
					{
						if (((ipw61b6)this).a.b() == 201)
						{
							cy();
						}
						
						throw ((ipw61b6)this).a;
					}
				}
				if (((ipw61b6)this).f != null)
				{
					f8();
				}
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		internal nsoftware.core.j2cs.ipw61s User()
		{
			nsoftware.core.j2cs.ipw61s retval = RemoteUser;
			return retval;
		}
		
		internal void User(nsoftware.core.j2cs.ipw61s value)
		{
			RemoteUser = value != null ? value : nsoftware.core.j2cs.ipw61s.e("");
		}
		
		internal nsoftware.core.j2cs.ipw61s Password()
		{
			nsoftware.core.j2cs.ipw61s retval = RemotePassword;
			return retval;
		}
		
		internal void Password(nsoftware.core.j2cs.ipw61s value)
		{
			RemotePassword = value != null ? value : nsoftware.core.j2cs.ipw61s.e("");
		}

		internal void Stdin(byte[] value)
		{
			d5(value);
		}
		
		internal void Stdin(byte[] value, int ofs, int byteCount)
		{
			bw(value, ofs, byteCount);
		}
		
		internal nsoftware.core.j2cs.ipw61s MessageError()
		{
			nsoftware.core.j2cs.ipw61s retval = ErrorMessage;
			return retval;
		}
		
		internal byte[] EOL()
		{
			byte[] retVal = CommandSeparator;
			return retVal;
		}
		
		internal void EOL(byte[] value)
		{
			EOL(value, 0, value == null ? 0 : value.Length);
		}
		
		internal void EOL(byte[] value, int ofs, int byteCount)
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				if (value == null)
				{
					// Null selects ipw61bp.b; otherwise a copy is taken, so later changes to the
					// caller's array do not reach the separator.
					CommandSeparator = ipw61bp.b;
				}
				else
				{
					CommandSeparator = new byte[byteCount];
					System.Array.Copy(value, ofs, CommandSeparator, 0, byteCount);
				}
				
				if (outputListener != null)
				{
					outputListener.d7(CommandSeparator);
				}
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		public override void cz(byte[] packet, bool isLast)
		{
			if (!haveDataConnection)
			{
				haveDataConnection = true;
				// For the first packet after SentFile, byte 0 is a status and is removed, and a
				// nonzero status turns the rest into ErrorMessage; for example, {1, 'n', 'o'}
				// leaves {'n', 'o'}, stored as the message.
				int pos = packet.Length;
				if (pos > 0)
				{
					byte[] tmpBuf = packet;
					packet = new byte[pos - 1];
					System.Array.Copy(tmpBuf, 1, packet, 0, (pos - 1) - (0));
					if (tmpBuf[0] != 0)
					{
						ErrorMessage = ipw61b2.h(packet);
					}
				}
			}
			// base.cz assembles messages from the stripped bytes, and the cj(true) afterwards
			// undoes the cj(false) that base.cz makes when a message completes.
			base.cz(packet, isLast);
			StartOutput(packet, isLast);
			cj(true);
		}
		
		public virtual void StartOutput(byte[] tmpbuf, bool isLast)
		{
		}
		
		public virtual void StartBufferingOutput(byte[] tmpbuf, bool isLast)
		{
		}
		
		private void AsyncAcceptCompleted(System.IAsyncResult ar)
		{
			try
			{
				nsoftware.core.j2cs.ipw61n lSocket = (nsoftware.core.j2cs.ipw61n) (ar.AsyncState);
				System.Net.Sockets.Socket cSock = lSocket.a(ar);
				nsoftware.core.j2cs.ipw61g.d(s);
				try
				{
					// Only the listener SentFile last recorded gets an ln; a callback from an
					// older or cleared listener just closes its socket.
					if (outputListenerSocket == ar.AsyncState)
					{
						outputListener = new nsoftware.core.ipw61ew.ln(cSock, s, this);
						try
						{
							outputListener.ch(true);
						}
						catch (nsoftware.core.ipw61bn e)
						{
						}
					}
				}
				finally
				{
					nsoftware.core.j2cs.ipw61g.c(s);
				}
				lSocket.c();
			}
			catch (System.IO.IOException e1)
			{
			}
		}
	}
}
