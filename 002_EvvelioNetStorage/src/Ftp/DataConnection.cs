/*
 * Wraps one IPv4 TCP socket for an FTP data connection. The endpoint is fixed at construction,
 * from a host name and port or from a parsed PASV reply, and Open connects to it. Reads draw from
 * an internal byte queue that FillBuffer refills from the socket, waiting with a poll timeout.
 * Read, ReadLine and ReadAvailableData therefore consume bytes in arrival order, and Close throws
 * away any bytes still queued.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Evvelio.Net.Storage.Tools;
namespace Evvelio.Net.Storage.Ftp {
	/// <summary>
	/// Utility class for opening and maintaining a data connection
	/// </summary>
	internal class DataConnection {
		/// <summary>
		/// Largest number of bytes FillBuffer takes in one receive, and the queue size above which
		/// spare queue capacity is trimmed.
		/// </summary>
		private const int BUFFER_SIZE = 8192;// 8kB buffer
		/// <summary>
		/// Socket.Poll takes microseconds, so 20,000,000 means a 20-second wait for each refill in
		/// Read.
		/// </summary>
		protected const int TIMEOUT = 20000000;//20s
		private Queue<byte> internalBuffer;
		private byte[] tempBuf;

		/// <summary>
		/// Empty default ctor.
		/// </summary>
		private DataConnection() {
			this.Socket = null;
			this.Encoding = Encoding.Default;
			this.internalBuffer = new Queue<byte>(BUFFER_SIZE);
			this.tempBuf = new byte[BUFFER_SIZE];
		}

		/// <summary>
		/// Sets the endpoint from the given TCP/IP hostname and port.
		/// </summary>
		/// <param name="hostname">TCP/IP hostname</param>
		/// <param name="port">TCP/IP port</param>
		public DataConnection(string hostname, int port) : this() {
			IPHostEntry ipHostEntry = System.Net.Dns.GetHostEntry(hostname);
			IPAddress hostIpAddress = IPClass.GetFirstIPv4Address(ipHostEntry.AddressList);
			EndPoint = new IPEndPoint(hostIpAddress, port);
		}

		/// <summary>
		/// Sets endPoint of Connection. Used for setting endpoint after PASSIVE response from server.
		/// </summary>
		/// <param name="endPoint">Connection/Socket endpoint</param>
		public DataConnection(IPEndPoint endPoint) : this() {
			if(endPoint == null) {
				throw new ArgumentNullException("endPoint is null");
			}
			EndPoint = endPoint;
		}

		public Socket Socket {
			get;
			private set;
		}

		public IPEndPoint EndPoint {
			get;
			private set;
		}

		public Encoding Encoding {
			get;
			set;
		}

		/// <summary>
		/// Throws if a socket already exists; Close must clear it before Open can be called again.
		/// </summary>
		public virtual void Open() {
			if(Socket != null) {
				throw new InvalidOperationException("Already connected.");
			}
			Socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
			lock(Socket) {
				try {
					Socket.Connect(EndPoint);
				} catch(Exception) {
					throw;
				}
			}
		}

		/// <summary>
		/// Returns at once when the connection is not open, so repeated calls do nothing. Socket
		/// errors on close are ignored.
		/// </summary>
		public void Close() {
			if(Socket == null) {
				return;
			}
			lock(Socket) {
				try {
					Socket.Close();
				} catch(SocketException) { }
			}
			this.internalBuffer.Clear();
			Socket = null;
		}

		/// <summary>
		/// Queued bytes are returned first, then whatever the socket delivers, until the connection
		/// stops supplying data.
		/// </summary>
		public string ReadAvailableData() {
			List<byte> responseBytes = new List<byte>(BUFFER_SIZE);
			lock(Socket) {
				while(this.internalBuffer.Count > 0) {
					responseBytes.Add(this.internalBuffer.Dequeue());
				}
				while(true) {
					try {
						if(Socket.Available > 0) {
							byte[] buffer = new byte[Socket.Available];
							int bytesReceived = Socket.Receive(buffer, buffer.Length, SocketFlags.None);
							if(bytesReceived > 0) {
								responseBytes.AddRange(buffer);
								continue;
							}
						}
						// With a timeout of -1 the poll waits indefinitely. A socket also reports
						// readable when the peer has closed it, so zero available bytes after the
						// wait ends the loop.
						Socket.Poll(-1, SelectMode.SelectRead);
						if(Socket.Available == 0) break;
					} catch(Exception) {
						// let's consider we won't be able to read anymore data
						break;
					}
				}
			}
			return Encoding.GetString(responseBytes.ToArray(), 0, responseBytes.Count);

		}

		/// <summary>
		/// Returns the number of bytes copied, which can be less than count, or 0 when no data
		/// arrives within TIMEOUT, the peer closes the connection or a socket error occurs.
		/// </summary>
		public int Read(byte[] buffer, int offset, int count) {
			if(buffer == null) {
				throw new ArgumentNullException("buffer");
			}
			if(offset < 0 || offset > buffer.Length) {
				throw new ArgumentOutOfRangeException("offset");
			}
			if(count < 0 || count > buffer.Length - offset) {
				throw new ArgumentOutOfRangeException("count");
			}
			int remaining = count;
			while(remaining > 0) {
				if(this.internalBuffer.Count > 0) {
					buffer[offset++] = this.internalBuffer.Dequeue();
					remaining--;
				} else {
					if(!FillBuffer(DataConnection.TIMEOUT))
						break;
				}
			}
			return count - remaining;
		}

		public void Write(byte[] buffer, int offset, int count) {
			if(buffer == null) {
				throw new ArgumentNullException("buffer");
			}
			if(offset < 0 || offset > buffer.Length) {
				throw new ArgumentOutOfRangeException("offset");
			}
			if(count < 0 || count > buffer.Length - offset) {
				throw new ArgumentOutOfRangeException("count");
			}
			lock(Socket) {
				Socket.Send(buffer, offset, count, SocketFlags.None);
			}
		}

		/// <summary>
		/// Returns false on a poll timeout, on a readable socket with zero available bytes, or on
		/// any exception. Callers treat each of these as the end of available data.
		/// </summary>
		private bool FillBuffer(int timeout) {
			bool hasvalues = false;
			lock(Socket) {
				try {
					bool getData = Socket.Poll(timeout, SelectMode.SelectRead);
					if(getData) {
						int bytes = System.Math.Min(Socket.Available, DataConnection.BUFFER_SIZE);
						if(bytes > 0) {
							hasvalues = true;
							int received = Socket.Receive(tempBuf, bytes, SocketFlags.None);
							for(int i = 0; i < received; i++) {
								internalBuffer.Enqueue(tempBuf[i]);
							}

							if(internalBuffer.Count > DataConnection.BUFFER_SIZE) {
								internalBuffer.TrimExcess();
							}
						}
					}
				} catch(Exception) { 
					hasvalues = false;
				}
			}
			return hasvalues;
		}

		/// <summary>
		/// Reads up to and including the first CR immediately followed by LF, so the returned text
		/// keeps its CRLF. On timeout, timedOut is set and the bytes read so far are returned.
		/// </summary>
		public string ReadLine(int timeout, out bool timedOut) {
			List<byte> responseBytes = new List<byte>();
			timedOut = false;

			bool hasTerminator = false;
			while(true) {
				if(this.internalBuffer.Count > 0) {
					byte b = this.internalBuffer.Dequeue();
					responseBytes.Add(b);

					if(b == '\r')
						hasTerminator = true;
					else {
						if(b == '\n')
							if(hasTerminator)
								break;
						// A byte other than CR, including a lone LF, clears the pending CR. A
						// repeated CR keeps it pending.
						hasTerminator = false;
					}
				} else {
					if(!this.FillBuffer(timeout)) {
						timedOut = true;
						break;
					}
				}
			}
			string line = Encoding.GetString(responseBytes.ToArray(), 0, responseBytes.Count);
			return line;
		}

		public void WriteLine(string line) {
			byte[] buffer = Encoding.GetBytes((line.EndsWith("\r\n")) ? line : line + "\r\n");
			this.Write(buffer, 0, buffer.Length);
		}

		protected static IPEndPoint GetEndPointFromPassiveResponse(string pasvResponse) {
			
			Match m = Regex.Match(pasvResponse, @"(?:\((?<ip0>\d+),(?<ip1>\d+),(?<ip2>\d+),(?<ip3>\d+),"
				+ @"(?<port_high>\d+),(?<port_low>\d+)\))");
			if(!m.Success) {
				throw new FormatException(pasvResponse);
			}
			string ipAddress = string.Format("{0}.{1}.{2}.{3}",
				m.Groups["ip0"].Value, m.Groups["ip1"].Value,
				m.Groups["ip2"].Value, m.Groups["ip3"].Value);
			int port;
			try {
				int high = int.Parse(m.Groups["port_high"].Value);
				int low = int.Parse(m.Groups["port_low"].Value);
				port = (high << 8) + low;
			} catch(Exception e) {
				throw new FormatException("Error parsing PASV response", e);
			}
			return GetEndpoint(ipAddress, port);
		}

		/// <summary>
		/// Creates IPEndPoint instance from given host name (either IP string ("127.0.0.1") or
		/// host name ("localhost" -> 127.0.0.1)).
		/// </summary>
		/// <param name="hostname">IP or host name</param>
		/// <param name="port">Port number</param>
		/// <returns>IPEndPoint instance</returns>
		private static IPEndPoint GetEndpoint(string hostname, int port) {
			// A literal IP address is used directly. Anything else is looked up in DNS and the
			// first returned address is taken.
			IPEndPoint localEndPoint = null;
			try {
				IPAddress ip = IPAddress.Parse(hostname);
				localEndPoint = new IPEndPoint(ip, port);
			} catch(FormatException) {
				try {
					IPAddress ip = System.Net.Dns.GetHostEntry(hostname).AddressList[0];
					localEndPoint = new IPEndPoint(ip, port);
				} catch(SocketException) {
					throw;
				}
			}
			return localEndPoint;
		}
	}
}
