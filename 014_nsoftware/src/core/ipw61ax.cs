/*
 * Wraps one Socket and passes most calls straight to it. Connect, receive and send come in
 * Begin/End pairs (bl/bm, bn/bo, bq/br). With _simulateasync true they map to the socket's own
 * Begin and End methods. Otherwise each Begin starts a new thread around a worker that holds the
 * socket, the arguments, the callback and a result object. The matching End call reads the
 * worker's exception or byte count from that result object. The thread path allows one pending
 * call of each kind, tracked by per-wrapper flags that only the End calls clear.
 */
namespace nsoftware.core
{
	using System;
	using System.Net.Sockets;
	using System.Net;
	using System.Threading;
	
	/// <summary>
	/// Socket wrapper; with _simulateasync false each Begin call runs on its own thread instead of
	/// using the socket's async methods.
	/// </summary>
	internal class ipw61ax
	{
		/// <summary>
		/// Public and shared: a wrapper built from another wrapper uses the same Socket instance,
		/// so closing or reconfiguring one affects both.
		/// </summary>
		public System.Net.Sockets.Socket m_sock;
		
		/// <summary>
		/// _simulateasync defaults to true, the socket's own async path; the three pending flags
		/// only matter when it is false.
		/// </summary>
		private bool _respending = false, _recvpending = false, _sendpending = false, _simulateasync = true;
		
		
		/// <summary>
		/// Accepts either another wrapper, whose socket and mode are taken over while its pending
		/// flags are not, or a Socket; any other non-null object fails the cast with
		/// InvalidCastException.
		/// </summary>
		public ipw61ax(System.Object o)
		{
			if (o is ipw61ax)
			{
				this.m_sock = ((ipw61ax) o).m_sock;
				this._simulateasync = ((ipw61ax) o)._simulateasync;
			}
			else
				this.m_sock = (System.Net.Sockets.Socket) o;
		}
		
		/// <summary>
		/// Runs the copying constructor first, then overrides whatever mode it took from o.
		/// </summary>
		public ipw61ax(System.Object o, bool simulateasync):this(o)
		{
			this._simulateasync = simulateasync;
		}
		

		
		public virtual System.IAsyncResult bl(System.Net.EndPoint remoteEP, System.AsyncCallback callback, System.Object state)
		{
			if (_simulateasync)
			{
				return m_sock.BeginConnect(remoteEP, callback, state);
			}
			else
			{
				// Only one call of each kind may be pending on the thread-based path.
				if (_respending)
					throw new System.Exception("An unknown error was thrown.");
				_respending = true;
				
				// The same result object goes to the worker and back to the caller, and bm later
				// casts what it receives to ipw61m, so only this object may be passed there.
				ipw61m tr = new ipw61m(state);
				System.Threading.Thread thr = new System.Threading.Thread(new System.Threading.ThreadStart(new ipw61cn(this.m_sock, 
                    remoteEP, 
                    callback, 
                    tr).a));
				// Returns without waiting for the started thread.
				thr.Start();
				return tr;
			}
		}
		

		public virtual System.IAsyncResult bn(byte[] buffer, int offset, int size, System.Net.Sockets.SocketFlags socketFlags, System.AsyncCallback callback, System.Object state)
		{
			if (_simulateasync)
			{
				return m_sock.BeginReceive(buffer, offset, size, socketFlags, callback, state);
			}
			else
			{
				if (_recvpending)
					throw new System.Exception("An unknown error was thrown.");
				_recvpending = true;
				
				// bo reads exc and num from this object, so the caller must hand exactly this
				// instance back to bo.
				ipw61ar tr = new ipw61ar(state);
				System.Threading.Thread thr = new System.Threading.Thread(new System.Threading.ThreadStart(new ipw61ep(this.m_sock, 
                    buffer, 
                    offset, 
                    size, 
                    socketFlags, 
                    callback, 
                    tr).a));
				thr.Start();
				return tr;
			}
		}
		

		public virtual System.IAsyncResult bq(byte[] buffer, int offset, int size, System.Net.Sockets.SocketFlags socketFlags, System.AsyncCallback callback, System.Object state)
		{
			if (_simulateasync)
			{
				return m_sock.BeginSend(buffer, offset, size, socketFlags, callback, state);
			}
			else
			{
				if (_sendpending)
					throw new System.Exception("An unknown error was thrown.");
				_sendpending = true;
				
				// br casts its argument back to ipw61ca and reads only exc from it.
				ipw61ca tr = new ipw61ca(state);
				System.Threading.Thread thr = new System.Threading.Thread(new System.Threading.ThreadStart(new ipw61ap(this.m_sock, 
                    buffer, 
                    offset, 
                    size, 
                    socketFlags, 
                    callback, 
                    tr).a));
				thr.Start();
				return tr;
			}
		}
		
		public virtual void bk(System.Net.EndPoint localEP)
		{
			m_sock.Bind(localEP);
		}
		
		public virtual bool bu()
		{
			bool retval = m_sock.Blocking;
			return retval;
		}
		
		public virtual void bv(bool value)
		{
			// Turning blocking off only works in async mode; on the thread-based path the socket
			// stays blocking.
			m_sock.Blocking = value?value:(!_simulateasync);
		}

		private void Close()
		{
			m_sock.Close();
		}

		/// <summary>
		/// Closes on another thread so the caller is not held up by a blocked socket call.
		/// </summary>
		public virtual void bt()
		{
			(new System.Threading.Thread(new System.Threading.ThreadStart(Close))).Start();
		}
		
		public virtual bool bw()
		{
			bool retval = m_sock.Connected;
			return retval;
		}
		
		public virtual System.Object bx(System.Net.Sockets.SocketOptionLevel optionLevel, System.Net.Sockets.SocketOptionName optionName)
		{
			System.Object retval = m_sock.GetSocketOption(optionLevel, optionName);
			return retval;
		}
		
		public virtual System.Net.EndPoint by()
		{
			System.Net.EndPoint retval = m_sock.LocalEndPoint;
			return retval;
		}
		
		/// <summary>
		/// Socket.Poll waits up to microSeconds; a negative value waits without limit.
		/// </summary>
		public virtual bool bz(int microSeconds, System.Net.Sockets.SelectMode mode)
		{
			bool retval = m_sock.Poll(microSeconds, mode);
			return retval;
		}
		
		public virtual int bp(byte[] buffer, int offset, int size, System.Net.Sockets.SocketFlags socketFlags)
		{
			int retval = m_sock.Send(buffer, offset, size, socketFlags);
			return retval;
		}
		
		public virtual void b0(System.Net.Sockets.SocketOptionLevel optionLevel, System.Net.Sockets.SocketOptionName optionName, int optionValue)
		{
			m_sock.SetSocketOption(optionLevel, optionName, optionValue);
		}
		
		public virtual void b1(System.Net.Sockets.SocketOptionLevel optionLevel, System.Net.Sockets.SocketOptionName optionName, System.Object optionValue)
		{
			m_sock.SetSocketOption(optionLevel, optionName, optionValue);
		}
		
		public virtual void bm(System.IAsyncResult asyncResult)
		{
			if (_simulateasync)
			{
				m_sock.EndConnect(asyncResult);
			}
			else
			{
				// Clears the pending flag before rethrowing, so a failed connect allows a new one.
				_respending = false;
				// The cast fails if asyncResult did not come from bl's thread path.
				System.Exception ex = ((ipw61m) asyncResult).exc;
				if (ex != null)
					throw ex;
			}
		}
		
		/// <summary>
		/// Returns the byte count either from EndReceive or from the count the worker stored in
		/// ipw61ar.num, which is 0 unless set.
		/// </summary>
		public virtual int bo(System.IAsyncResult asyncResult)
		{
			int retval;
			if (_simulateasync)
			{
				retval = m_sock.EndReceive(asyncResult);
			}
			else
			{
				_recvpending = false;
				// A failure on the worker thread is rethrown here on the caller's thread.
				System.Exception ex = ((ipw61ar) asyncResult).exc;
				if (ex != null)
					throw ex;
				retval = ((ipw61ar) asyncResult).num;
			}
			return retval;
		}
		
		public virtual void br(System.IAsyncResult asyncResult)
		{
			if (_simulateasync)
			{
				m_sock.EndSend(asyncResult);
			}
			else
			{
				_sendpending = false;
				System.Exception ex = ((ipw61ca) asyncResult).exc;
				if (ex != null)
					throw ex;
			}
		}
		
		public virtual void bs(System.Net.Sockets.SocketShutdown how)
		{
			m_sock.Shutdown(how);
		}
	}
	
	/// <summary>
	/// Result object of a thread-based connect: exc is null unless set, and bm rethrows it when
	/// set.
	/// </summary>
	internal class ipw61m:ipw61ev
	{
		internal System.Exception exc = null;
		
		internal ipw61m(System.Object state):base(state)
		{
		}
	}
	
	internal class ipw61ca:ipw61ev
	{
		internal int num = 0;
		
		internal System.Exception exc = null;
		
		internal ipw61ca(System.Object state):base(state)
		{
		}
	}
	
	/// <summary>
	/// Result object of a thread-based receive: bo rethrows exc when set and otherwise returns num.
	/// </summary>
	internal class ipw61ar:ipw61ev
	{
		internal int num = 0;
		
		internal System.Exception exc = null;
		
		internal ipw61ar(System.Object state):base(state)
		{
		}
	}
	
	/// <summary>
	/// Holds a listening socket together with a callback; neither field is changed after
	/// construction here.
	/// </summary>
	internal class ipw61bb
	{
		internal System.Net.Sockets.Socket m_pListenSocket;
		internal System.AsyncCallback m_pListenCallback;
		internal ipw61bb(System.Net.Sockets.Socket pListenSocket, System.AsyncCallback pListenCallback)
		{
			m_pListenSocket = pListenSocket;
			m_pListenCallback = pListenCallback;
		}
	}
}
