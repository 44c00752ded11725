/*
 * Multicast settings for the socket the base class holds as nf: loopback, send and receive
 * interfaces, group membership and time to live are cached in fields and, when nf exists, also
 * read from or written to it. Most accessors hold the lock on s through ipw61g.d and ipw61g.c, and
 * socket failures on writes become ipw61ds errors with code 700. Received data and errors are
 * forwarded to an ipw61dw owner when one was given.
 */
using nsoftware.core.j2cs;
using System;
using System.Net;
using System.Net.Sockets;
namespace nsoftware.core
{
	internal class ipw61cu : ipw61dy
	{
		private ipw61dw owner;
		private bool loopback = false;
		private string receiveInterface = "";
		private string sendInterface = "";
		private string multicastGroup = "";
		internal ipw61cu(object events, object parent) : base(parent)
		{
			if (events is ipw61dw)
			{
				this.owner = (ipw61dw)events;
			}
			base.a2(10);
		}
		/// <summary>
		/// A failed read is ignored and the cached value returned.
		/// </summary>
		internal bool d9()
		{
			ipw61g.d(this.s);
			bool result;
			try
			{
				if (base.nf != null)
				{
					try
					{
						this.loopback = (bool)base.nf.GetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastLoopback);
					}
					catch (Exception)
					{
					}
				}
				result = this.loopback;
			}
			finally
			{
				ipw61g.c(this.s);
			}
			return result;
		}
		/// <summary>
		/// The cached value changes before the socket call, so it stays updated even when that call
		/// throws.
		/// </summary>
		internal void ce(bool value)
		{
			ipw61g.d(this.s);
			try
			{
				this.loopback = value;
				if (base.nf != null)
				{
					try
					{
						base.nf.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastLoopback, value);
					}
					catch (Exception ex)
					{
						throw new ipw61ds(700, ipw61s.e("Could not set Loopback [" + ex.ToString() + "]."));
					}
				}
			}
			finally
			{
				ipw61g.c(this.s);
			}
		}
		/// <summary>
		/// Reapplies the send interface before the base step; any error is swallowed so a bad name
		/// cannot stop base.am.
		/// </summary>
		protected override void am()
		{
			try
			{
				this.b1(this.sendInterface);
			}
			catch
			{
			}
			base.am();
		}
		internal void b0(string value)
		{
			ipw61g.d(this.s);
			try
			{
				this.receiveInterface = value;
			}
			finally
			{
				ipw61g.c(this.s);
			}
		}
		internal string eb()
		{
			ipw61g.d(this.s);
			string result;
			try
			{
				result = this.receiveInterface;
			}
			finally
			{
				ipw61g.c(this.s);
			}
			return result;
		}
		internal void b1(string value)
		{
			ipw61g.d(this.s);
			try
			{
				this.sendInterface = value;
				if (base.nf != null)
				{
					try
					{
						// The host name is resolved and only its first address is used.
						byte[] optionValue = ipw61h.d(Dns.Resolve(value).AddressList[0]);
						base.nf.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface, optionValue);
					}
					catch (Exception ex)
					{
						throw new ipw61ds(700, ipw61s.e("Could not set SendInterface [" + ex.ToString() + "]."));
					}
				}
			}
			finally
			{
				ipw61g.c(this.s);
			}
		}
		internal string ea()
		{
			ipw61g.d(this.s);
			string result;
			try
			{
				if (base.nf != null)
				{
					try
					{
						this.sendInterface = (string)base.nf.GetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface);
					}
					catch (Exception)
					{
					}
				}
				result = this.sendInterface;
			}
			finally
			{
				ipw61g.c(this.s);
			}
			return result;
		}
		internal void o(ipw61s group)
		{
			ipw61g.d(this.s);
			try
			{
				if (group == null || group.s() == 0)
				{
					this.multicastGroup = "";
				}
				else
				{
					if (base.nf == null)
					{
						throw new ipw61ds(109);
					}
					int offset = 0;
					int action = 1;
					if (group.p(0) == '-')
					{
						offset = 1;
						action = 2;
					}
					else if (group.p(0) == '+')
					{
						offset = 1;
					}
					IPAddress groupAddress = IPAddress.Parse(group.o(offset));
					try
					{
						if (action == 1)
						{
							try
							{
								IPAddress interfaceAddress = Dns.Resolve(this.receiveInterface).AddressList[0];
								base.nf.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, new MulticastOption(groupAddress, interfaceAddress));
							}
							catch
							{
								// If joining on receiveInterface fails for any reason, the join
								// falls back to the default interface and the stored interface is
								// cleared.
								base.nf.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, new MulticastOption(groupAddress));
								this.receiveInterface = "";
							}
						}
						else
						{
							base.nf.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.DropMembership, new MulticastOption(groupAddress));
						}
					}
					catch (Exception ex)
					{
						throw new ipw61ds(700, ipw61s.e("Could not modify Membership socket option [" + ex.ToString() + "]."));
					}
					// Stored only after the socket call succeeded.
					this.multicastGroup = group.o(offset);
				}
			}
			finally
			{
				ipw61g.c(this.s);
			}
		}
		internal string d8()
		{
			string result = this.multicastGroup;
			return result;
		}
		/// <summary>
		/// Refreshes ne from the socket; a failed read keeps the last stored value.
		/// </summary>
		internal override int an()
		{
			if (base.nf != null)
			{
				try
				{
					this.ne = (int)base.nf.GetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive);
				}
				catch (Exception)
				{
				}
			}
			int result = this.ne;
			return result;
		}
		/// <summary>
		/// Zero or less is stored as 255; ao(0) leaves the socket as it is, while ao(32) stores 32
		/// and sets it.
		/// </summary>
		internal override void ao(int value)
		{
			this.ne = ((value > 0) ? value : 255);
			if (base.nf != null && value != 0)
			{
				try
				{
					base.nf.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive, value);
				}
				catch (Exception ex)
				{
					throw new ipw61ds(700, ipw61s.e("Could not set TimeToLive [" + ex.ToString() + "]."));
				}
			}
		}
		public override void c7(byte[] data, ipw61s remoteHost, int remotePort)
		{
			if (this.owner != null)
			{
				this.owner.a6(data, remoteHost, remotePort);
			}
		}
		public override void c8(int code, ipw61s description)
		{
			if (this.owner != null)
			{
				this.owner.a6(code, description);
			}
		}
	}
}
