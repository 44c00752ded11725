/*
 * Sends commands and assembles replies over one connection. Every SendCommand overload funnels
 * into the five-argument one, and incoming chunks reach cz, wait in readbuffer, and are cut into
 * CurrentMessage by FinalizePacket. PollOnce clears CurrentMessage and first tries to finish a
 * message from bytes already buffered; otherwise it reads until cz sets one or an error ends the
 * wait. File transfer shares the send path: SendFileData pushes a stream in g1()-sized chunks,
 * while StartFileWrite, WriteToFile and EndFileWrite manage one output stream on LocalFile.
 * Several members run between ipw61g.d(s) and an ipw61g.c(s) placed in finally.
 */
namespace nsoftware.core
{
	using System;
	using System.Net.Sockets;
	
	internal class ipw61bw:nsoftware.core.ipw61a9
	{
		
		internal ipw61bw(System.Object parentStub, System.Object cSource):this(parentStub, (System.Net.Sockets.Socket)null, cSource)
		{
		}
		
		/// <summary>
		/// Grows in ac by each traced count, and SendFileBytes hands it to g on the file it opens,
		/// so the two must stay in step.
		/// </summary>
		internal long op = 0; //number of bytes sent
		
		/// <summary>
		/// Holds received bytes that cz could not yet turn into a whole message; FinalizePacket
		/// removes each message it cuts out.
		/// </summary>
		private ipw61j readbuffer = new ipw61j();
		
		protected internal nsoftware.core.j2cs.ipw61s CurrentMessage = null; //last received message
		protected internal nsoftware.core.j2cs.ipw61s LocalFile = nsoftware.core.j2cs.ipw61s.e(""); //local file being read or written
		protected internal nsoftware.core.j2cs.ipw61s SendFile = nsoftware.core.j2cs.ipw61s.e(""); //local file or data being sent
		private nsoftware.core.j2cs.ipw61k outputfilestream = null; //file being written
		/// <summary>
		/// Picks the conversion for incoming bytes: q.a3 or q.l when true, ipw61b2.ax or ipw61b2.g
		/// when false.
		/// </summary>
		protected internal bool FileRead = false;
		
		protected internal int _IdleTimeout = 0;
		
		internal ipw61bw(System.Object parentStub, Socket socket, System.Object cSource):base(parentStub, socket, cSource)
		{
			// Goes through the a2 override below, so 60 passes its clamping rules before reaching
			// the base.
			this.a2(60);
			cp(true);
		}
		
		
		internal static nsoftware.core.j2cs.ipw61s GetHeaderValue(nsoftware.core.j2cs.ipw61s Headers, nsoftware.core.j2cs.ipw61s HeaderName)
		{
			
			nsoftware.core.j2cs.ipw61r sd;
			nsoftware.core.j2cs.ipw61s modHeaders = nsoftware.core.j2cs.ipw61s.e(Headers.t());
			HeaderName = nsoftware.core.j2cs.ipw61s.l(HeaderName, nsoftware.core.j2cs.ipw61s.e(": "));
			
			// A match at the very start gives 0. Otherwise the index comes from j on ipw61bp.g
			// with HeaderName, and the +2 matches the two-character step used after each separator
			// in the loop below. A miss there gives -1 + 2 = 1, which is why 1 is checked as not
			// found.
			int colon = modHeaders.k(nsoftware.core.j2cs.ipw61s.c(HeaderName))?0:modHeaders.j(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(ipw61bp.g, HeaderName))) + 2;

			if (colon == - 1 || colon == 1)
			{
				return ipw61bp.d;
			}

			colon += HeaderName.s();

			int next;

			sd = new nsoftware.core.j2cs.ipw61r();

			// Collects the value piece by piece: each pass takes text up to the next separator, or
			// to the end, then steps two characters past it.
			for (next = colon; ; )
			{
				next = modHeaders.n(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g), colon);

				sd.i(next == - 1?Headers.o(colon):Headers.d(colon, next));
				colon = next + 2;
				// Continues only while the next line starts with a space or tab, so a value folded
				// across lines is joined; no further separator, or one at the very end, stops it.
				if (next == - 1 || next + 2 >= Headers.s() || (Headers.p(next + 2) != ' ' && Headers.p(next + 2) != '\t'))
					break;
			}
			return sd.g();
		}
		
		
		public override void a2(int value)
		{
			// Clamps around Int32.MaxValue / 1000 = 2147483: larger values become 2147482, 0
			// becomes the sentinel 2147483, and -1 becomes 0; so a2(0) stores 2147483.
			if (value >= (((int)(Int32.MaxValue / 1000))))
				value = (((int)(Int32.MaxValue / 1000))) - 1;
			else if (value == 0)
				value = (((int)(Int32.MaxValue / 1000)));
			else if (value == - 1)
				value = 0;
			
			base.a2(value);
		}
		
		
		public override int ab()
		{
			// Undoes the sentinel from a2: a stored 2147483 reads back as 0, and any other value
			// comes from base.c.
			int retval = (base.ab() == (((int)(Int32.MaxValue / 1000))))?0:base.c;
			return retval;
		}
		
		public int IdleTimeout()
		{
			int retval = _IdleTimeout;
			return retval;
		}
		
		public void IdleTimeout(int value)
		{
			_IdleTimeout = value;
		}
		
		public nsoftware.core.j2cs.ipw61s MultiLineMessage()
		{
			nsoftware.core.j2cs.ipw61s retval = CurrentMessage;
			return retval;
		}
		
		public virtual nsoftware.core.j2cs.ipw61s SourceFile()
		{
			nsoftware.core.j2cs.ipw61s retval = LocalFile;
			return retval;
		}
		
		
		public virtual void SourceFile(nsoftware.core.j2cs.ipw61s value)
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				LocalFile = ipw61b2.x(value);
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		
		public nsoftware.core.j2cs.ipw61s TargetFile()
		{
			nsoftware.core.j2cs.ipw61s retval = SendFile;
			return retval;
		}
		
		
		public void TargetFile(nsoftware.core.j2cs.ipw61s value)
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				SendFile = (value != null)?value:ipw61bp.d;
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		internal void AssemblePacket()
		{
			base.e6();
		}
		
		/// <summary>
		/// Sends with suppressTrace 1, then blocks in PollOnce until a reply message is assembled
		/// or an error is thrown.
		/// </summary>
		internal void SendCommandAndWait(byte[] command)
		{
			SendCommand(command, 1);
			PollOnce();
		}
		
		internal void SendCommandAndWait(nsoftware.core.j2cs.ipw61s command, nsoftware.core.j2cs.ipw61s arg1)
		{
			if (command != null)
			{
				SendCommand(nsoftware.core.j2cs.ipw61s.l(command, arg1));
			}
			PollOnce();
		}
		
		internal void SendCommand(nsoftware.core.j2cs.ipw61s command)
		{
			SendCommand(command, null);
		}
		
		internal void SendCommand(nsoftware.core.j2cs.ipw61s command, nsoftware.core.j2cs.ipw61q strmSource)
		{
			SendCommand(q.z(command), 1, strmSource);
		}
		
		internal void SendCommand(byte[] command)
		{			
			SendCommand(command, 1);
		}
		
		private void SendCommand(byte[] command, int suppressTrace)
		{
			SendCommand(command, 0, command.Length, suppressTrace, null);
		}
		
		internal void SendCommand(byte[] commandBytes, int suppressTrace, nsoftware.core.j2cs.ipw61q strmSource)
		{
			SendCommand(commandBytes, 0, commandBytes.Length, suppressTrace, strmSource);
		}
		
		/// <summary>
		/// Every SendCommand overload ends here. With a stream, the bytes go through strmSource.j
		/// and are counted through ac only when suppressTrace is not 1, and an IOException becomes
		/// ipw61e5 code 304; without a stream, io does the sending.
		/// </summary>
		internal void SendCommand(byte[] bytes, int indx, int count, int suppressTrace, nsoftware.core.j2cs.ipw61q strmSource)
		{
			if (strmSource != null)
			{
				try
				{
					strmSource.j(bytes, indx, count);
					if (suppressTrace != 1)
					{
						ac(count, bytes);
					}
				}
				catch (System.IO.IOException e)
				{
					throw new ipw61e5(304, nsoftware.core.j2cs.ipw61s.e(e.Message));
				}
			}
			else
			{
				io(bytes, indx, count, suppressTrace);
			}
		}
		
		internal void WaitForOperation()
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				if (f5())
				{
					return ;
				}
				cj(false);
				
				readbuffer.y();
				iz(true, true);
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		
		internal void WaitForLineFeed()
		{
			nsoftware.core.j2cs.ipw61g.d(s); 
			try
			{
				cj(true);
				do 
					hc();
				while (f5());
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		
		protected internal static nsoftware.core.j2cs.ipw61s ExtractMessage(nsoftware.core.j2cs.ipw61s buf)
		{
			
			nsoftware.core.j2cs.ipw61s msg;
			int pos;
			nsoftware.core.j2cs.ipw61s ret;
			if (buf == null || buf.s() == 0)
			{
				ret = ipw61bp.d;
			}
			else
			{
				// Either suffix gives the search on the next line a \r\n\r\n at the end of msg to
				// find, so pos is not -1 there.
				msg = buf.f("\r")?nsoftware.core.j2cs.ipw61s.l(buf, nsoftware.core.j2cs.ipw61s.e("\n\r\n")):nsoftware.core.j2cs.ipw61s.l(buf, nsoftware.core.j2cs.ipw61s.e("\r\n\r\n"));
				
				pos = msg.j("\r\n\r\n");
				
				// pos + 2 keeps the first \r\n of the match; for "A\r\nB", msg is
				// "A\r\nB\r\n\r\n", pos is 4 and the result is "A\r\nB\r\n".
				ret = nsoftware.core.j2cs.ipw61s.e(msg.d(0, pos + 2));
			}
			return ret;
		}
		
		
		internal byte[] GenerateMD5Authentication(byte[] Context, nsoftware.core.j2cs.ipw61s AuthCmd, nsoftware.core.j2cs.ipw61s Password)
		{
			
			nsoftware.core.j2cs.ipw61s hexChallenge;
			nsoftware.core.j2cs.ipw61s response;
			int i;
			ipw61c3 hashstream = new ipw61c3(null, s);
			
			hashstream.k = 1;
			
			hashstream.dz(Context);
			hashstream.eg();
			// The output of ipw61ei, built from Password's bytes, over hashstream's first result
			// is what the loop below turns into text.
			byte[] hash = new ipw61ei(ipw61b2.t(Password)).c(hashstream.e0());
			
			hexChallenge = ipw61bp.d;
			for (i = 0; i < hash.Length; i++)
			{
				response = nsoftware.core.j2cs.ipw61s.e(ipw61b2.n(hash[i] & 0xFF).t());
				// A one-character result gets a leading "0", so every byte adds exactly two
				// characters and the text is twice hash.Length long.
				hexChallenge = nsoftware.core.j2cs.ipw61s.l(hexChallenge, response.s() == 1?nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("0"), response):response);
			}
			
			
			// The second input to hashstream is AuthCmd, a space and that text; ed() then supplies
			// the returned bytes.
			hashstream.dy(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(AuthCmd, nsoftware.core.j2cs.ipw61s.e(" ")), hexChallenge).u());
			hashstream.en();
			byte[] ret = hashstream.ed();
			return ret;
		}
		
		
		protected internal virtual void StartFileWrite(long size)
		{
			try
			{
				outputfilestream = new nsoftware.core.j2cs.ipw61k(LocalFile, nsoftware.core.j2cs.ipw61s.e("w"));
				outputfilestream.g(size);
				outputfilestream.f(size);
			}
			catch (System.IO.IOException e)
			{
				throw new ipw61e5(304, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Cannot open/write file \""), LocalFile), nsoftware.core.j2cs.ipw61s.e("\".")));
			}
		}
		
		
		protected internal void WriteToFile(byte[] buffer, byte[] lastData)
		{
			// Does nothing before StartFileWrite or after EndFileWrite; lastData must not be null,
			// and an empty one is skipped.
			if (outputfilestream != null)
			{
				try
				{
					outputfilestream.a(buffer);
					if (lastData.Length > 0)
						outputfilestream.a(lastData);
				}
				catch (System.IO.IOException e)
				{
					EndFileWrite();
					throw new ipw61e5(304, 
                        nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Cannot write file \""), LocalFile), nsoftware.core.j2cs.ipw61s.e("\".")));
				}
			}
		}
		
		
		internal void SendFileBytes(int suppressTrace)
		{
			SendFileBytes(suppressTrace, false);
		}
		
		
		internal void SendFileBytes(int suppressTrace, bool reserved)
		{
			try
			{
				nsoftware.core.j2cs.ipw61k inputfilestream;
				inputfilestream = new nsoftware.core.j2cs.ipw61k(LocalFile, nsoftware.core.j2cs.ipw61s.e("r"));
				// Hands op, the count kept by ac, to the new stream before sending; an open
				// failure becomes code 303.
				inputfilestream.g(op);
				SendFileData(inputfilestream, suppressTrace, null);
			}
			catch (System.IO.IOException e)
			{
				throw new ipw61e5(303, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Cannot open file \""), LocalFile), nsoftware.core.j2cs.ipw61s.e("\".")));
			}
		}
		
		
		private void SendFileData(nsoftware.core.j2cs.ipw61k inputfilestream, int suppressTrace, nsoftware.core.j2cs.ipw61u progress)
		{
			int len;
			byte[] buffer = new byte[g1()];
			
			try
			{
				for (; ; )
				{
					try
					{
						len = inputfilestream.b9(buffer, 0, buffer.Length);
					}
					catch (System.IO.IOException e)
					{
						throw new ipw61e5(305, nsoftware.core.j2cs.ipw61s.e(e.Message));
					}
					
					if (len == - 1)
						break;
					
					SendCommand(buffer, 0, len, suppressTrace, progress);
					
					nsoftware.core.j2cs.ipw61g.d(s);
					try
					{
						x(0);
					}
					finally
					{
						nsoftware.core.j2cs.ipw61g.c(s);
					}
				}
			}
			finally
			{
				try
				{
					// The input stream is closed in every case, and a close failure is ignored so
					// it cannot replace an error from the loop.
					inputfilestream.b();
				}
				catch (System.IO.IOException e)
				{
				}
			}
		}
		
		
		protected internal void StoreSendFileData(bool isFile, int suppressTrace)
		{
			Store(isFile, suppressTrace, null);
		}
		
		
		protected internal void Store(bool isFile, int suppressTrace, nsoftware.core.j2cs.ipw61u progress)
		{
			try
			{
				// With isFile false, TargetFile's text itself is wrapped in ipw61ec and read like
				// a file, so SendFileData handles both sources alike.
				nsoftware.core.j2cs.ipw61k inputfilestream = isFile?new nsoftware.core.j2cs.ipw61k(TargetFile(), nsoftware.core.j2cs.ipw61s.e("r")):((nsoftware.core.j2cs.ipw61k)(new ipw61ec(nsoftware.core.j2cs.ipw61s.c(TargetFile()))));
				SendFileData(inputfilestream, suppressTrace, progress);
			}
			catch (System.IO.IOException e)
			{
				throw new ipw61e5(303, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Could not open file \""), TargetFile()), nsoftware.core.j2cs.ipw61s.e("\".")));
			}
		}
		
		
		
		protected internal void EndFileWrite()
		{
			if (outputfilestream != null)
			{
				try
				{
					outputfilestream.b();
				}
				catch (System.IO.IOException e)
				{
				}
			}
			outputfilestream = null;
		}
		
		
		internal bool FinalizePacket()
		{
			int dataLen = - 1;
			int initLen = 0;
			// With a nonempty gv() packet, readbuffer.u gives the message length and initLen adds
			// the packet's own length; otherwise exactly g2() bytes make a message once at least
			// that many are buffered.
			byte[] packet = gv();
			if (packet.Length > 0)
			{
				dataLen = readbuffer.u(packet);
				initLen = packet.Length;
			}
			else if (g2() <= readbuffer.x())
			{
				dataLen = g2();
			}
			
			
			if (dataLen != - 1)
			{
				byte[] data = readbuffer.aa();
				if (FileRead)
				{
					CurrentMessage = q.a3(data, 0, dataLen);
				}
				else
				{
					CurrentMessage = ipw61b2.ax(data, 0, dataLen);
				}
				// Removes the message and the packet after it; for example, u giving 5 with a
				// 2-byte packet removes 7 bytes, leaving any following data at the front.
				readbuffer.c(0, dataLen + initLen);
				return true;
			}
			return false;
		}
		
		
		internal virtual void PollOnce()
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				if (base.a != null)
				{
					throw base.a;
				}
				
				CurrentMessage = null;
				if (readbuffer.x() > 0 && FinalizePacket())
				{
					return ;
				}
				
				cj(true);
				
				// cz sets CurrentMessage; until then hc keeps reading, and the loop ends with
				// base.a, or ipw61cr(32000) when none is stored, once f5() stops holding.
				while (CurrentMessage == null)
				{
					if (!f5())
						throw base.a == null?new nsoftware.core.ipw61cr(32000):base.a;
					hc();
				}
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		
		internal virtual void Poll()
		{
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				if (base.a != null)
				{
					throw base.a;
				}
				
				CurrentMessage = null;
				if (readbuffer.x() > 0 && FinalizePacket())
				{
					return ;
				}
				
				cj(true);
				
				// Unlike PollOnce, runs x(0) only once and then cj(false), so CurrentMessage can
				// still be null on return.
				x(0);
				cj(false);
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		
		
		public override void cz(byte[] tmpbuf, bool isLast)
		{
			if (readbuffer.x() == 0 && isLast)
			{
				
				if (FileRead)
				{
					CurrentMessage = q.l(tmpbuf);
				}
				else
				{
					CurrentMessage = ipw61b2.g(tmpbuf);
				}
			}
			else
			{
				readbuffer.t(tmpbuf);
				if (isLast)
				{
					readbuffer.v(ipw61bp.k);
				}
				
				// Without a complete message it returns early, skipping cj(false) and ipw61g.b, so
				// a PollOnce caller keeps reading.
				if (!FinalizePacket())
				{
					return ;
				}
			}
			cj(false);
			nsoftware.core.j2cs.ipw61g.b(s);
		}
		
		
		public override void ac(int count, byte[] buffer)
		{
			// While an error is stored nothing is counted, so op and TraceData reflect only bytes
			// sent before the failure.
			if (base.a == null)
			{
				op += count;
				TraceData(op, buffer);
			}
		}
		
		
		public override void a3()
		{
			nsoftware.core.j2cs.ipw61g.b(s);
		}
		
		
		public override void de(ipw61bn ex)
		{
		}
		
		
		public virtual void TraceData(long offset, byte[] buffer)
		{
		}
		
		protected internal static byte[] COMMAND_SPACE = ipw61b2.s(nsoftware.core.j2cs.ipw61s.e(" "));
		
		protected internal static byte[] COMMAND_DASH = ipw61b2.s(nsoftware.core.j2cs.ipw61s.e("-"));
		
		protected internal static bool DO_NOT_SUPPRESS = true;

		protected internal static bool SUPPRESS = false;
	}
}
