/*
 * Runs blocking socket connect, send and receive calls that complete an async result by setting
 * its fields and invoking its callback, and drives a hop-by-hop route trace. The route trace sends
 * numbered probes, matches replies back to hops by an id carried in the probe bytes, reports each
 * hop and can resolve hop addresses to names on background callbacks. The trace section wraps
 * sockets according to a semicolon-separated option string. In record modes a wrapper logs every
 * socket call plus the raw bytes to a file. In replay mode the file is read back into data chunks,
 * or uploaded to a trace server that connections are then redirected to.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Threading;
using System.IO;
using System.Text;

namespace nsoftware.core
{
	#region Supporting types

	internal class ipw61cn : ipw61bb
	{
		ipw61m asyncResult;
		EndPoint remoteEndPoint;

		/// <summary>
		/// Connects the stored socket and stores any exception in the result instead of throwing,
		/// so the callback still runs and the caller learns of the failure from the result.
		/// </summary>
		internal void a()
		{
			try
			{
				base.m_pListenSocket.Connect(remoteEndPoint);
			}
			catch ( Exception ex )
			{
				asyncResult.exc = ex;
			}

			// The completion flag is set before the callback is invoked, so code inside the
			// callback already sees the operation as finished.
			asyncResult.c = true;
			base.m_pListenCallback.Invoke(asyncResult);
		}


		internal ipw61cn(Socket socket, EndPoint remoteEndPoint, AsyncCallback callback, ipw61m asyncResult) : base( socket, callback )
		{
			this.asyncResult = asyncResult;
			this.remoteEndPoint = remoteEndPoint;
		}
	}

	internal class ipw61ap : ipw61bb
	{
		ipw61ca asyncResult;
		byte[] buffer;
		int offset, count;
		SocketFlags socketFlags;

		internal void a()
		{
			try
			{
				// Stores the byte count that Socket.Send reports, which can be less than count.
				asyncResult.num = base.m_pListenSocket.Send( buffer, offset, count, socketFlags );
			}
			catch ( Exception ex )
			{
				asyncResult.exc = ex;
			}

			asyncResult.c = true;
			base.m_pListenCallback.Invoke( asyncResult );
		}


		internal ipw61ap(Socket socket, byte[] buffer, int offset, int count, SocketFlags socketFlags, AsyncCallback callback, ipw61ca asyncResult) : base( socket, callback )
		{
			this.asyncResult = asyncResult;
			this.buffer = buffer;
			this.offset = offset;
			this.count = count;
			this.socketFlags = socketFlags;
		}
	}

	internal class ipw61ep : ipw61bb
	{
		ipw61ar asyncResult;
		byte[] buffer;
		int offset, count;
		SocketFlags socketFlags;

		internal void a()
		{
			try
			{
				// Socket.Receive returns 0 when the peer has closed the connection, so num is 0 in
				// that case rather than an exception.
				asyncResult.num = base.m_pListenSocket.Receive( buffer, offset, count, socketFlags );
			}
			catch ( Exception ex )
			{
				asyncResult.exc = ex;
			}

			asyncResult.c = true;
			base.m_pListenCallback.Invoke( asyncResult );
		}


		internal ipw61ep(Socket socket, byte[] buffer, int offset, int count, SocketFlags socketFlags, AsyncCallback callback, ipw61ar asyncResult) : base( socket, callback )
		{
			this.asyncResult = asyncResult;
			this.buffer = buffer;
			this.offset = offset;
			this.count = count;
			this.socketFlags = socketFlags;
		}
	}

	internal class ipw61c6 : ipw61e0
	{
		/// <summary>
		/// Per-hop arrays hold 256 entries, so any hop index echoed back in a single reply byte (0
		/// to 255) is a valid position. Status values are 0 for waiting, 1, 2 and 3 for reply codes
		/// 0, 3 and 11, and 4 for a timeout.
		/// </summary>
		int[] hopStatus = new int[256];
		int[] hopTimes = new int[256];
		string[] hopAddresses = new String[256];
		int hopLimit, hopCount, timeout, pingId;
		bool resolveNames;
		AsyncCallback resolveCallback;
		/// <summary>
		/// Holds each hop's pending name lookup by hop minus one; OnResolved updates a name only
		/// when its result is the one stored here.
		/// </summary>
		IAsyncResult[] resolveResults = new IAsyncResult[256];
		/// <summary>
		/// Gets one empty entry per reported hop in ky, so position i always belongs to hop i+1
		/// before a resolved name replaces it.
		/// </summary>
		ArrayList hostNames;
		/// <summary>
		/// Incremented from DNS callback threads through Interlocked; b1 waits until it reaches
		/// hopCount before clearing busy.
		/// </summary>
		int resolvedCount = 0;
		ipw61dk events;

		/// <summary>
		/// Whole-second time at which the current probe was sent; both the timeout check and the
		/// reply handler subtract it.
		/// </summary>
		long sendTime;
		bool busy;
		long reserved = 0;

		public void ed()
		{
			cy();
		}

		long Seconds()  //Current tick count in seconds.
		{
			// Integer division truncates, so a tick count of 12,999 ms gives 12; hop times are
			// whole seconds and a reply within the same second reports 0.
			long tc = System.Environment.TickCount/1000;
			return  tc;
		}

		/// <summary>
		/// Clears all 256 slots, not only the first hopCount, so a shorter trace never shows
		/// leftovers from a longer earlier one.
		/// </summary>
		void ResetHops()
		{
			hopCount = 0;
			for( int i=0; i<256; i++ )
			{
				hopTimes[i] = 0;
				hopAddresses[i] = "";
				hopStatus[i] = 0;
			}
			hostNames.Clear();
		}

		bool IsValidIndex( int sortIndex )
		{
			// Indices are 1-based: 0, negatives and values past hopCount are rejected, and the
			// getters then return "" or 0.
			return sortIndex > 0 && sortIndex <= hopCount;
		}

		internal int ec()
		{
			return hopCount;
		}

		internal string cy( int sortIndex )
		{
			// For example, sortIndex 1 reads hopAddresses[0].
			return IsValidIndex( sortIndex ) ? hopAddresses[sortIndex - 1] : "";
		}

		internal string cu( int sortIndex )
		{
			return IsValidIndex( sortIndex ) ? (string) hostNames[sortIndex - 1] : "";
		}

		internal int cv( int sortIndex )
		{
			return IsValidIndex( sortIndex ) ? hopTimes[sortIndex - 1] : 0;
		}

		internal int ee()
		{
			return hopLimit;
		}

		internal void cw( int v )
		{
			// Values below 1 are raised to 1, so 0 or -5 still let the loop attempt one probe.
			hopLimit = v;
			if( hopLimit<1 )
				hopLimit = 1;

		}

		internal int eb()
		{
			return timeout;
		}

		internal void cx( int v )
		{
			// Seconds, with no clamping; 0 times a hop out as soon as the second count advances
			// past sendTime.
			timeout = v;
		}

		void SetBusy( bool v )
		{
			// cg is called only when the state actually changes, so repeated calls fire it at most
			// once per transition.
			if( busy == v )
				return;
			busy = v;
			cg( v );
		}

		bool IsBusy()
		{
			return busy;
		}

		internal void b1( string hostsText )
		{
			// Empty or null input calls cg(false) and returns without tracing or touching busy.
			if( hostsText == null || hostsText.Length == 0 )
			{
				cg( false );
				return;
			}

			if( IsBusy() )
				throw new ipw61bn(17312, j2cs.ipw61s.e("Busy performing current action."));

			e6();
			SetBusy( true );
			ResetHops();
			t( j2cs.ipw61s.e(hostsText) );
			c1( 8 );
			c0( 0 );

			// The id is the low 24 bits of the current second, stored little-endian in bytes 1 to
			// 3; for example, id 0x123456 becomes bytes 0x56, 0x34, 0x12.
			pingId = (int) (Seconds() & 0xffffff);
			// Probe layout is byte 0 for the hop index, bytes 1 to 3 for the id and bytes 4 to 19
			// for filler; byte 20 stays zero.
			byte[] buffer = new byte[21];
			buffer[1] = (byte) pingId;
			buffer[2] = (byte) (pingId >> 8);
			buffer[3] = (byte) (pingId >> 16);
			for( int i=4; i<20; i++ )
				buffer[i] = (byte) 0x2a;

			try
			{
				resolvedCount = 0;
				// hopCount doubles as the loop variable, so during the loop it names the hop being
				// probed, which the reply handler uses by default. After the loop it is the number
				// of hops attempted, the range the getters accept.
				for( hopCount=0; hopCount<hopLimit; hopCount++ )
				{
					if( !base.c2() )
						break;
					// The index is truncated to a byte; replies echo it back at data[0] or
					// data[28].
					buffer[0] = (byte) hopCount;

					ao(hopCount + 1);

					sendTime = Seconds();
					// A send failure with code 135 waits once through hc(), restarts the timer and
					// resends; any other code is rethrown and ends the trace.
					for( ;; )
					{
						try
						{
							dy(buffer);
							break;
						}
						catch( ipw61bn ex )
						{
							if( ex.b() != 135 )
								throw ex;
							j2cs.ipw61g.d(s);
							try
							{
								hc();
							}
							finally
							{
								j2cs.ipw61g.c(s);
							}
							sendTime = Seconds();
						}
					}
						
					j2cs.ipw61g.d(s);
					try
					{
						// Polls hc() until the reply handler sets a status for this hop or
						// base.c2() turns false.
						while( hopStatus[hopCount] == 0 && base.c2() )
						{
							// sendTime and the limit are both in seconds. For example, a timeout
							// of 10 waits 10 seconds.
							if( Seconds() > (sendTime + timeout) )
							{
								// A timed-out hop keeps an empty address, so ky counts it as
								// resolved without starting a lookup.
								hopTimes[hopCount] = (int)(Seconds() - sendTime);
								hopStatus[hopCount] = 4;
								break;
							}
							else
								hc();
						}
						// Reports exactly one hop per loop iteration, timeouts included, which is
						// what keeps hostNames positions aligned with hop numbers.
						ky( hopCount + 1, hopAddresses[hopCount], hopTimes[hopCount] );
					}
					finally
					{
						j2cs.ipw61g.c(s);
					}
				}
			}
			finally
			{
				try
				{
					// With resolving on, the trace does not finish until every reported hop has
					// been counted by ky or OnResolved.
					if( resolveNames )
					{
						j2cs.ipw61g.d(s);
						try
						{
							while( resolvedCount < hopCount && IsBusy() )
								hc();
						}
						finally
						{
							j2cs.ipw61g.c(s); 
						}
					}
				}
				finally
				{
					// Inner finally, so busy is cleared even if the wait for lookups throws.
					SetBusy( false );
				}
			}
		}

		internal bool ef()
		{
			return resolveNames;
		}

		internal void cf( bool v )
		{
			resolveNames = v;
		}

		internal void b0( string addr )
		{
			b1( addr );
		}

		internal void ky( int sortIndex, String address, int ping )
		{
			// The placeholder is added first so OnResolved can write hostNames[sortIndex - 1]; the
			// lock guards against callback threads writing at the same time.
			lock( hostNames ) hostNames.Add( "" );
			// Hops with no address, such as timeouts, are never sent for resolving, so they are
			// counted here instead.
			if( resolveNames && address != string.Empty )
				resolveResults[sortIndex - 1] = Dns.BeginResolve( address, resolveCallback, sortIndex );
			else if( resolveNames )
				Interlocked.Increment( ref resolvedCount );
			// The hop event fires with the raw address; a resolved name arrives later through k0.
			kz( sortIndex, address, ping );
		}

		internal ipw61c6(Object cfObj, Object lockObj) : base(null, lockObj)
		{
			if( cfObj is ipw61dk )
				events = (ipw61dk) cfObj;

			hostNames = new ArrayList();

			// Defaults are a 64-hop limit, a 10-second timeout and no name resolving.
			a2( 60 );
			cq( true );
			hopLimit = 64;
			timeout = 10;
			resolveNames = false;
			pingId = 0;
			
			this.resolveCallback = new AsyncCallback( OnResolved );
			reserved = 0;
		}


		public override void a1( int iRet, int index, byte[] data, bool hasData, String description )
		{

			// Defaults to the hop currently being probed; when nl is false the index is taken from
			// the echoed reply bytes instead.
			int _index = hopCount;
			
			switch( iRet )
			{
				case 8:
					// Code 8 is accepted only when nl is set; otherwise it is ignored.
					if( !nl )
						return;
					break;

				case 0:
					if( !nl )
					{ 
						if( data.Length < 4 )
							return;

						// Rebuilds the id from bytes 1 to 3, the inverse of the layout written in
						// b1, so replies to other tracers or earlier runs are dropped.
						int _id = data[1] | data[2] << 8 | data[3] << 16;

						//ignore other pingers, or delayed responses from previous pingers
						if( _id != pingId )
							return;

						_index = data[0];
					}

					// The reply code 0 path is the only one that calls cg(false).
					hopStatus[_index] = 1;
					
					cg( false );
					break;

				case 3:
					if( !nl )
					{
						// Code 3 replies must be at least 32 bytes; the echoed probe starts at
						// byte 28, holding the hop index there and the id at bytes 29 to 31.
						if( data.Length < 32 )
							return;

						// Addition binds tighter than OR, but the shifted bytes do not overlap, so
						// bytes 0x56, 0x34, 0x12 still give 0x56 | (0x3400 + 0x120000) = 0x123456.
						int _id = data[29] | (data[30] << 8) + (data[31] << 16);

						//ignore other pingers, or delayed requests from previous pingers
						if( _id != pingId )
							return;
						_index = data[28];
					}

					hopStatus[_index] = 2;
				     break;
					
					
				case 11:
					// Same layout and checks as code 3, but records status 3.
					if( !nl )
					{ 
						if( data.Length < 32 )
							return;

						int _id = data[29] | (data[30] << 8) + (data[31] << 16);

						//ignore other pingers, or delayed requests from previous pingers
						if( _id != pingId )
							return;
						_index = data[28];
					}

					hopStatus[_index] = 3;
				     break;
					
				default:
					// Other codes leave the hop untouched, so the wait loop keeps polling until a
					// known reply or the timeout.
					return;
			}

			// Every accepted reply records its description as the hop address and the elapsed
			// whole seconds since the probe was sent.
			hopAddresses[_index] = description;
			hopTimes[_index] = (int)(Seconds() - sendTime);

			j2cs.ipw61g.b(s);
		}

		public override void c8( int errcode, j2cs.ipw61s description )
		{
			if (events != null)
			{
				events.ah( errcode, description );
			}
		}

		public virtual void kz( int sortIndex, String address, int ping )
		{
			if (events != null)
			{
				events.ah( sortIndex, j2cs.ipw61s.e(address), ping );
			}
		}

		public virtual void k0( int sortIndex, int typeVal, String description )
		{
			if (events != null)
			{
				events.ah( sortIndex, typeVal, j2cs.ipw61s.e(description) );
			}
		}

		void OnResolved( IAsyncResult ar )
		{
			// The async state is the 1-based hop number passed to BeginResolve, so subtracting one
			// gives the hostNames position.
			int i = (int) ar.AsyncState - 1;
			// Counted before the match check and whether the lookup succeeds or fails, so the wait
			// in b1 can finish.
			Interlocked.Increment( ref resolvedCount );

			if( resolveResults[i] == ar )
			{
				try
				{
					IPHostEntry se = Dns.EndResolve(ar);
					lock( hostNames ) hostNames[i] = se.HostName;
				}
				catch( Exception ex ) 
				{
					// A failed lookup stores a readable message in place of the name, so the event
					// below still fires for that hop.
					lock( hostNames ) hostNames[i] = "Address could not be resolved. " + ex.Message;
				}

				// Name events use type 0 and carry either the resolved host name or the failure
				// message.
				k0( i+1, 0, (String)hostNames[i] );
			}
		}
	}

	/// <summary>
	/// Forwards both callbacks to the object given at construction when it is an ipw61bz; otherwise
	/// they are dropped.
	/// </summary>
	internal class ipw61r : ipw61dy
	{
		ipw61bz target;
	
		public override void c7( byte[] t, nsoftware.core.j2cs.ipw61s psParams, int ec )
		{
			if (target != null)
			{
				target.k( t, psParams, ec );
			}
		}

		public override void c8( int errcode, nsoftware.core.j2cs.ipw61s description )
		{
			if (target != null)
			{
				target.k( errcode, description );
			}
		}


		internal ipw61r(Object cfObj, Object lockObj) : base(lockObj)
		{
			if( cfObj is ipw61bz )
				target = (ipw61bz) cfObj;
		}
	}

	#endregion

	#region Trace support

	internal class ipw61ed : IDisposable
	{
		internal int oy;
		internal string b;
		/// <summary>
		/// Zero writes every socket to one file; nonzero is a counter appended to the path and
		/// advanced for each wrapped socket.
		/// </summary>
		internal int d;
		internal string f;
		internal string[] g;
		internal bool h;
		internal ipw61c2 i;
		internal ipw61aj j;
		internal ipw61e8 k;
		/// <summary>
		/// Truncate marks that no mode was chosen yet and is replaced by a real mode.
		/// </summary>
		internal FileMode c = FileMode.Truncate;
		internal bool e = true;
		ArrayList writers = new ArrayList();

		internal ipw61ed( string traceArgs  )
		{
			// The first field is always the file path; later fields are options matched without
			// regard to case. For example, "trace.txt;onefileperconnection;append" gives
			// per-connection files opened for appending.
			g = traceArgs.Split(';');
			b = System.IO.Path.GetFullPath( g[0] );
			foreach( string arg in g ) switch( arg.ToLower() )
			{
				case "onefileperconnection":
					d = 1;										break;
				case "dontchecksentbytes":
					e = false;									break;

				case "replay":
					c = FileMode.Open;							break;
				case "overwrite":
					c = FileMode.Create;						break;
				case "append":
					c = FileMode.Append;						break;
				case "record":
					// record only applies when no mode has been set so far, so "overwrite;record"
					// stays Create; among overwrite, append and replay the last one wins.
					if( c == FileMode.Truncate )
						c = FileMode.CreateNew;					break;

				default:
					if( arg.ToLower().StartsWith("serveraddress:") )
						f = arg.Substring("serveraddress:".Length).Trim();
					break;

			}
			// Without any mode the constructor throws, so a built instance always has a usable
			// FileMode.
			if( c == FileMode.Truncate )
			{
				c = FileMode.CreateNew;
				throw new Exception( "Please specify tracing mode {overwrite, append, record, replay}" );
			}
		}

		internal ipw61ax a( ipw61ax realSocket )
		{
			String fileName = null;
			// With per-connection files the first socket uses "path1", the next "path2", and so
			// on.
			if( d != 0 )
				fileName = this.b + d++;
			else
				fileName = this.b;

			if( c == FileMode.Open )
			{
				//
				// set-up trace server redirection
				//
				if( f != null )
				{
					// The trace server connection is made once and reused; in per-connection mode
					// each new trace file is uploaded to it before the redirect is made.
					if( k == null )
					{
						k = new ipw61e8( f, g );
						Stream traceFile = new FileStream(fileName, c, FileAccess.Read);
						k.a( traceFile );
					}
					else if( d != 0 )
					{
						Stream traceFile = new FileStream( fileName, c, FileAccess.Read );
						k.a( traceFile );
					}

					// ipw61cm reads the endpoint from the server when constructed, so the upload
					// above must finish first.
					return new ipw61cm( realSocket, k );
				}

				//
				// set-up trace file reader
				//
				if( j == null || d != 0 )
				{
					Stream traceFile = new FileStream(fileName, c, FileAccess.Read);
					if( j != null )
						j.b();
					j = new ipw61ak( traceFile );
				}
				return new ipw61dh( (ipw61ak) j, e );
			}

			if( i == null || d != 0 )
			{
				//
				// set-up trace file writer
				//
				Stream traceFile = new FileStream(fileName, c, FileAccess.Write);
				// Earlier writers are kept so Dispose can close them.
				if( i != null )
					writers.Add( i );
				i = new ipw61c2( traceFile );
			}
			return new ipw61ea( realSocket, i );

		}

		/// <summary>
		/// Closes every writer and reader and swallows all errors, including those from i or j
		/// never having been created.
		/// </summary>
		public void Dispose()
		{
			foreach( ipw61c2 w in writers )
			{
				try
				{
					w.c();
				}
				catch
				{;}
			}
			try
			{
				i.c();
			}
			catch
			{;}
			try
			{
				j.b();
			}
			catch
			{;}
		}
	}

	/// <summary>
	/// Owns a stream that contains trace info and provides a service to write lines to it
	/// </summary>
	internal class ipw61c2
	{
		Stream stream;
		StreamWriter writer;
		readonly String[] noPairs = new String[0];

		/// <summary>
		/// Indicates we have finished with the file
		/// </summary>
		internal void c()
		{
			stream.Close();
		}

		internal ipw61c2( Stream stream )
		{
			this.stream = stream;
			writer = new StreamWriter( stream );
			// AutoFlush keeps the text lines ahead of the raw bytes that d writes straight to the
			// stream, so a record's header precedes its data in the file.
			writer.AutoFlush = true;
		}

		/// <summary>
		/// Write a trace line for a call without parameters
		/// </summary>
		/// <param name="method">Name of the method</param>
		internal void a(String method)
		{
			e(method, noPairs);
		}

		/// <summary>
		/// Write a trace line for a call
		/// </summary>
		/// <param name="method">Name of the method</param>
		/// <param name="nameValuePairs">pairs of name-value pairs of the parameters to the call</param>
		internal void e(String method, String[] nameValuePairs)
		{
			StringBuilder line = new StringBuilder();
			line.Append( "Time=" ).Append( DateTime.Now ).
				Append( "|ThreadId=" ).Append( Thread.CurrentThread.GetHashCode() ).
				Append( "|Method=" ).Append( method );
			
			// The array alternates names and values, consuming two per step; for example,
			// {"Return","5"} appends "|Return=5".
			for( int i=0; i<nameValuePairs.Length; )
				line.Append( '|' ).Append( nameValuePairs[i++] ).Append( '=' ).Append( nameValuePairs[i++] );

			writer.WriteLine( line.ToString() );
		}

		/// <summary>
		/// Write a trace line for a succesful call without parameters
		/// </summary>
		/// <param name="method">Name of the method</param>
		internal void b(String method)
		{
			this.g(method, null, noPairs);
		}

		internal void f( String method, String[] nameValuePairs )
		{
			this.g( method, null, nameValuePairs );
		}

		internal void h(String method, Exception ex)
		{
			this.g( method, ex, noPairs );
		}

		/// <summary>
		/// Write a trace line for the result of a call
		/// </summary>
		/// <param name="method">Name of the method</param>
		/// <param name="nameValuePairs">pairs of name-value pairs of the parameters to the call</param>
		internal void g(String method, Exception ex, String[] nameValuePairs)
		{
			StringBuilder line = new StringBuilder();
			line.Append( "Time=" ).Append( DateTime.Now ).
				Append( "|ThreadId=" ).Append( Thread.CurrentThread.GetHashCode() ).
				Append( "|Method=" ).Append( method );
			// Success writes "Exception=null"; a SocketException adds its code, for example
			// "Exception=System.Net.Sockets.SocketException:10054".
			line.Append( "|Exception=" ).Append( ex == null ? "null" : ex.GetType().ToString() );
			if( ex is SocketException )
				line.Append( ':' ).Append( ((SocketException) ex).ErrorCode );

			for( int i=0; i<nameValuePairs.Length; )
				line.Append( '|' ).Append( nameValuePairs[i++] ).Append( '=' ).Append( nameValuePairs[i++] );

			writer.WriteLine( line.ToString() );
		}

		/// <summary>
		/// Write a trace record for network data to be transferred on a socket.
		/// Records are proceeded by a Send or Receive call record for which they're data.
		/// </summary>
		/// <param name="buffer">Array of bytes transferred</param>
		/// <param name="offset">Index in array of the first element transferred</param>
		/// <param name="size">Number of bytes transferred</param>
		internal void d( byte[] buffer, int offset, int size)
		{
			stream.Write( buffer, offset, size );
			// The newline after the raw bytes is what the reader skips with its two-byte seek.
			writer.WriteLine();
		}
	}

	/// <summary>
	/// Decorates a socket providing trace services
	/// </summary>
	internal class ipw61ea : ipw61ax
	{
		/// <summary>
		/// A non-null buffer means a receive is pending, which allows only one outstanding receive
		/// at a time; its arguments are kept so EndReceive can log the received bytes.
		/// </summary>
		byte[] receiveBuffer = null;
		int receiveOffset = 0, receiveSize = 0;			// BeginReceive parms
		/// <summary>
		/// Same role for sends: set by BeginSend and cleared by EndSend.
		/// </summary>
		byte[] sendBuffer = null;
		int sendOffset = 0, sendSize = 0;			// BeginSend parms
		internal ipw61ax a;
		ipw61c2 writer;

		internal ipw61ea(ipw61ax s, ipw61c2 w) : base(s)
		{
			a = s;
			writer = w;
		}

		public override void bk( EndPoint localEP )
		{
			// Each traced call writes a call line, then a result line with Exception=null or the
			// exception type, and rethrows on failure.
			writer.a("Bind");
			try
			{
				a.bk( localEP );
				writer.b("Bind");
			}
			catch (Exception ex)
			{
				writer.h("Bind", ex);
				throw ex;
			}
		}

		public override IAsyncResult bl( EndPoint end, AsyncCallback callback, object state )
		{
			writer.a("BeginConnect");
			try
			{
				IAsyncResult ar = a.bl(end, callback, state);
				writer.b("BeginConnect");

				return ar;
			}
			catch ( Exception ex )
			{
				writer.h("BeginConnect", ex);
				throw ex;
			}
		}

		public override void bm( IAsyncResult ar )
		{
			writer.a("EndConnect");
			try
			{
				a.bm( ar );
				writer.b("EndConnect");
			}
			catch ( Exception ex )
			{
				writer.h("EndConnect", ex);
				throw ex;
			}
		}

		public override IAsyncResult bn(byte[] buffer, int offset, int size, SocketFlags socketFlags, AsyncCallback callback, object state)
		{
			if( this.receiveBuffer != null )
				throw new Exception( "Call out of sequence [BeginReceive]." );

			writer.a("BeginReceive");
			try
			{
				receiveBuffer = buffer;
				receiveOffset = offset;
				receiveSize = size;

				IAsyncResult ar = a.bn(buffer, offset, size, socketFlags, callback, state);
				writer.b("BeginReceive");

				return ar;
			}
			catch ( Exception ex )
			{
				this.receiveBuffer = null;
				writer.h("BeginReceive", ex);
				throw ex;
			}
		}

		public override int bo(IAsyncResult ar)
		{
			if( this.receiveBuffer == null )
				throw new Exception( "Call out of sequence [EndReceive]." );

			writer.a("EndReceive");
			try
			{
				int ec = a.bo( ar );
				// Return and DataChunkSize both carry the received count; 0 bytes logs an empty
				// chunk.
				writer.f( "EndReceive", new String[] { "Return", ec.ToString(), "DataChunkSize", ec.ToString() } );
				writer.d( receiveBuffer, receiveOffset, ec );

				return ec;
			}
			catch ( Exception ex )
			{
				writer.h("EndReceive", ex);
				throw ex;
			}
			finally
			{
				// Cleared even on failure, so a later BeginReceive is not rejected.
				receiveBuffer = null;
			}
		}

		public override int bp(byte[] data, int offset, int size, SocketFlags socketFlags)
		{
			writer.a("Send");
			try
			{
				int ec = a.bp( data, offset, size, socketFlags );
				// Logs the count actually sent, not the size requested.
				writer.f( "Send", new String[] { "Return", ec.ToString(), "DataChunkSize", ec.ToString() } );
				writer.d( data, offset, ec );

				return ec;
			}
			catch (Exception ex)
			{
				writer.h("Send", ex);
				throw ex;
			}
		}

		public override IAsyncResult bq(byte[] data, int offset, int size, SocketFlags socketFlags, AsyncCallback callback, object state)
		{
			if( this.sendBuffer != null )
				throw new Exception( "Call out of sequence [BeginSend]." );

			writer.a("BeginSend");
			try
			{
				sendBuffer = data;
				sendOffset = offset;
				sendSize = size;

				IAsyncResult ar = a.bq(data, offset, size, socketFlags, callback, state);
				writer.b("BeginSend");

				return ar;
			}
			catch ( Exception ex )
			{
				sendBuffer = null;
				writer.h("BeginSend", ex);
				throw ex;
			}
		}

		public override void br(IAsyncResult ar)
		{
			if( this.sendBuffer == null )
				throw new Exception( "Call out of sequence [EndSend]." );

			writer.a("EndSend");
			try
			{
				try
				{
					a.br( ar );
					// EndSend returns no count, so the requested size is logged as sent.
					writer.f( "EndSend", new String[] { "DataChunkSize", sendSize.ToString() } );
					writer.d( sendBuffer, sendOffset, sendSize );
				}
				catch ( Exception ex )
				{
					writer.h("EndSend", ex);
					throw ex;
				}
			}
			finally
			{
				sendBuffer = null;
			}
		}

		public override void bs( SocketShutdown how )
		{
			writer.a("Shutdown");
			try
			{
				a.bs( how );
				writer.b("Shutdown");
			}
			catch ( Exception ex )
			{
				writer.h("Shutdown", ex);
				throw ex;
			}
		}

		public override void bt()
		{
			writer.a("Close");
			try
			{
				a.bt();
				writer.b("Close");
			}
			catch ( Exception ex )
			{
				writer.h("Close", ex);
				throw ex;
			}
		}

		public override bool bu()
		{
			// The remaining overrides pass straight through without writing trace lines.
			bool u = a.bu();
			return u;
		}

		public override void bv( bool value )
		{
			a.bv( value );
		}

		public override bool bw()
		{
			bool u = a.bw();
			return u;
		}

		public override object bx( SocketOptionLevel optionLevel, SocketOptionName optionName )
		{
			object u = a.bx( optionLevel, optionName );
			return u;
		}

		public override EndPoint by()
		{
			EndPoint u = a.by();
			return u;
		}

		public override bool bz( int microSeconds, SelectMode mode )
		{
			bool u = a.bz( microSeconds, mode );
			return u;
		}

		public override void b0( SocketOptionLevel optionLevel, SocketOptionName optionName, int optionValue )
		{
			a.b0( optionLevel, optionName, optionValue );
		}

		public override void b1( SocketOptionLevel optionLevel, SocketOptionName optionName, object optionValue )
		{
			a.b1( optionLevel, optionName, optionValue );
		}
	}

	/// <summary>
	/// Provides a service to open streams (file or associated socket) for writting/transmitting trace data
	/// </summary>
	internal class ipw61e8
	{
		Socket socket;
		String[] traceParams;
		internal IPEndPoint c;

		internal ipw61e8(String server, String[] traceEq)
		{
			IPAddress addr = null;
			try
			{
				// A literal address is used directly; otherwise the first DNS result is taken.
				addr = IPAddress.Parse(server);
			}
			catch
			{;}
			if(addr == null)
				addr = Dns.Resolve(server).AddressList[0];

			socket = new Socket( AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp );
			try
			{
				// The connect failure is swallowed; it shows up when a() tries to send on the
				// socket.
				socket.Connect( new IPEndPoint(addr, 55555) );
			}
			catch( Exception )
			{;}
			traceParams = traceEq;
		}

		/// <summary>
		/// Send the trace data to the trace server and read back the end point to connect to
		/// </summary>
		internal void a( Stream f )
		{
			try
			{
				// Sends a header with the options except serveraddress, then Content-Length, a
				// blank line and the whole trace file.
				StringBuilder tp = new StringBuilder( "SocketTraceParams=" );
				foreach( String ek in traceParams )
					if( !ek.ToLower().StartsWith( "serveraddress:" ) )
						tp.Append( ek ).Append( ";" );
				
				socket.Send( Encoding.ASCII.GetBytes( new StringBuilder().Append( "SocketTraceParams: " ).Append( tp.ToString() ).Append( "\r\n" ).Append( "Content-Length: " ).Append( f.Length ).Append( "\r\n" ).Append( "\r\n" ).ToString() ) );

				byte[] buffer = new byte[f.Length];
				f.Read( buffer, 0, buffer.Length );
				socket.Send( buffer );

				String result = null;
				String ipAddress = null;
				int port = 0;

				buffer = new byte[4096];
				// Reads replies until a result: line arrives; lines are split on CR and LF, and
				// ipaddress: and ipport: values are picked up along the way.
				while( result==null )
				{
					int cb = socket.Receive(buffer);
					if( cb == 0 )
						throw new Exception( "Connection closed by the trace server." );
					String[] il = Encoding.ASCII.GetString( buffer, 0, cb ).Split( "\r\n".ToCharArray() );
					foreach( String device in il )
					{
						String devicePart = device.ToLower();
						if( devicePart.StartsWith( "ipaddress:" ) )
							ipAddress = device.Substring("ipaddress:".Length).Trim();
						else if( devicePart.StartsWith( "ipport:" ) )
							port = int.Parse( device.Substring("ipport:".Length).Trim() );
						else if( devicePart.StartsWith( "result:" ) )
							result = device.Substring("result:".Length).Trim();
					}
				}
				// This endpoint is what ipw61cm redirects connections to.
				c = new IPEndPoint( IPAddress.Parse(ipAddress), port );
			}
			finally
			{
				try
				{
					if( f != null )
						f.Close();
				}
				catch
				{;}
			}
		}
	}

	/// <summary>
	/// Decorates a socket redirecting all IO to a trace server
	/// </summary>
	internal class ipw61cm : ipw61ax
	{
		IPEndPoint traceServer;                  // trace server port
		IPEndPoint original;            // real remote port

		public override IAsyncResult bl(EndPoint remoteEndPoint, AsyncCallback callback, object state)
		{
			// The real target is kept while the connection actually goes to the trace server's
			// endpoint.
			this.original = (IPEndPoint) remoteEndPoint;
			IAsyncResult u = base.bl( this.traceServer, callback, state );
			return u;
		}

		internal ipw61cm(ipw61ax socket, ipw61e8 pipe) : base(socket)
		{
			this.traceServer = pipe.c;
		}
	}


	internal class ipw61de
	{
		/// <summary>
		/// 1 for data from EndReceive records and 2 for all other data records.
		/// </summary>
		internal int a;
		internal byte[] b;

		internal ipw61de(int v, byte[] data)
		{
			a = v;
			b = data;
		}
	}

	internal class ipw61bg
	{
		Stream stream;

		/// <summary>
		/// Reads bytes up to a CR, discards the following byte and returns the text. For example,
		/// "abc\r\n" gives "abc"; at end of stream it returns the partial text, or null if nothing
		/// was read.
		/// </summary>
		internal string a()
		{
			StringBuilder sb = new StringBuilder();
			for(;;)
			{
				int ch = this.stream.ReadByte();
				if( ch == -1 )
					return (sb.Length != 0) ? sb.ToString() : null;
				if( ch == 13 )
				{
					this.stream.ReadByte();
					return sb.ToString();
				}
				// Each byte becomes one char, with no multi-byte decoding.
				sb.Append( (char) ch );
			}
		}

		internal ipw61bg(Stream file)
		{
			this.stream = file;
		}
	}

	internal class ipw61aj
	{
		internal Stream a;
		internal ipw61bg pe;

		internal void b()
		{
			a.Close();
		}

		/// <summary>
		/// Returns the value after "tag="; for example, "Method" over {"Time=x","Method=Send"}
		/// gives "Send", and null when no field matches.
		/// </summary>
		internal static String c(String tag, String[] ccLine)
		{
			tag += '=';
			foreach( String entry in ccLine )
				if( entry.StartsWith( tag ) )
					return entry.Substring(tag.Length);
			return null;
		}

		internal ipw61aj(Stream file)
		{
			this.a = file;
			pe = new ipw61bg(file);
		}
	}

	internal class ipw61ak : ipw61aj
	{
		readonly Char[] separator = "|".ToCharArray();
		bool allowConnectFailure = true;

		/// <summary>
		/// Line reads and data reads share one stream position, so each record's raw bytes are
		/// taken right after its header line.
		/// </summary>
		internal ArrayList a()
		{
			ArrayList al = new ArrayList();
			for(;;)
			{
				String line = this.pe.a();
				if( line == null )
					break;
				
				String[] fields = line.Split(separator);
				String method = ipw61aj.c("Method", fields);
				// A single failed connect in the log is allowed; a second one stops reading there.
				if( method.Equals("Connect") || method.Equals("BeginConnect") )
					if( ipw61aj.c("Exception", fields) != null && !"null".Equals( ipw61aj.c("Exception", fields) ) )
					{
						if( !this.allowConnectFailure )
							break;
						this.allowConnectFailure = false;
					}
				
				String chunkSize = ipw61aj.c( "DataChunkSize", fields);
				if( chunkSize != null )
				{
					// For example, "Method=EndReceive|...|DataChunkSize=5" reads 5 bytes, skips
					// the two newline bytes and adds a chunk of type 1.
					byte[] buffer = new byte[int.Parse(chunkSize)];
					base.a.Read( buffer, 0, buffer.Length );
					base.a.Seek( 2, SeekOrigin.Current );
					al.Add( new ipw61de( "EndReceive".Equals(method) ? 1 : 2, buffer ) );
				}
			}
			return al;
		}

		internal ipw61ak(Stream file) : base(file)
		{;}
	}

	#endregion
}
