/*
 * IPv4 TCP listener. The constructor binds to an address and port and starts listening. Accepts
 * happen either synchronously under a timeout or through the BeginAccept/EndAccept pair. A host
 * string is resolved through ipw61h, with an empty string meaning the local host.
 */
using System.Net;
using System.Net.Sockets;

namespace nsoftware.core.j2cs{
	class ipw61n {

		private Socket    socket	= new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
		private int             timeout	= 0;

		internal ipw61n(int _port, int _bl, IPAddress _addr) {
            socket.Bind(new IPEndPoint(_addr, _port));

            socket.Listen(5);
		}

		internal ipw61n(int _port, int _bl, string _addr) : this(_port, _bl, ipw61h.b(ipw61s.e(_addr))){}
	
		internal ipw61n(int _port) : this(_port, 50, ipw61h.c()) {}
	
		internal void b(int _i) {
			timeout = _i;
		}
	
		/// <summary>
		/// Reports the port actually bound, which gives the number the system chose when the
		/// listener was bound to port 0.
		/// </summary>
		internal int d() {
            int databag = ((IPEndPoint)socket.LocalEndPoint).Port;
            return databag;
		}
	
	
		internal Socket e() {
            Socket databag;

            // Poll takes microseconds, so timeout is in milliseconds. With the default of 0, the
            // call throws ipw61m unless a connection is already waiting.
            if (socket.Poll(timeout * 1000, SelectMode.SelectRead)) {
                databag = socket.Accept();
            } else {
                throw new ipw61m();
            }

			return databag;
		}

        internal System.IAsyncResult f(System.AsyncCallback _callback, object _obj) {
            System.IAsyncResult ar = socket.BeginAccept(_callback, _obj);
			return ar;
		}

		internal Socket a(System.IAsyncResult _result) {
            Socket databag = socket.EndAccept(_result);
			return databag;
		}
	
		internal void c() {
            socket.Close();
		}
	}
}
