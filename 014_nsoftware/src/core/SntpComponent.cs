using System;
using nsoftware.Sys.Internal.Private;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Synchronizes time with a time server using the TIME protocol or SNTP.
	/// </summary>
	internal class SntpComponent : ipw61r
	{
		private static ipw61s DefaultServer = ipw61s.e(@"clock.psu.edu");
		private bool useSntp = false;
		private int action = 0;
		private ipw61s utcTime = ipw61s.e(@"");
		private ipw61s localTime = ipw61s.e(@"");
		private ipw61ct events;

		public SntpComponent(Object owner, Object context) : base(owner, context)
		{
			if (owner is ipw61ct)
			{
				this.events = (ipw61ct)owner;
			}
			try
			{
				this.dn(37);
				this.t(SntpComponent.DefaultServer);
			}
			catch (ipw61bn)
			{
			}
		}

		public void ee()
		{
			this.cu(0);
		}

		public void ed()
		{
			this.cu(2);
		}

		public void ec()
		{
			this.cu(1);
		}

		internal void e6()
		{
			this.utcTime = (this.localTime = ipw61s.e(@""));
			base.e6();
		}

		internal override void cy()
		{
			ipw61g.d(this.s);
			try
			{
				base.cy();
				this.utcTime = (this.localTime = ipw61s.e(@""));
				ipw61g.b(this.s);
			}
			finally
			{
				ipw61g.c(this.s);
			}
		}

		/// <summary>
		/// Tells whether the class is idle, i.e. no time synchronization action is taking place.
		/// </summary>
		public bool d8()
		{
			bool idle = this.action == 0;
			return idle;
		}

		/// <summary>
		/// Synchronizes the time with the SNTP server specified by ServerName.
		/// </summary>
		public void cu(int requestedAction)
		{
			this.Synchronize(requestedAction);
		}

		private void Synchronize(int requestedAction)
		{
			if (requestedAction == 0)
			{
				this.cy();
				return;
			}
			ipw61g.d(this.s);
			try
			{
				if (this.action != 0)
				{
					throw new SntpException(1000, ipw61s.e(@"Control is busy performing current action."));
				}
				this.e6();
				this.action = requestedAction;
			}
			finally
			{
				ipw61g.c(this.s);
			}
			ipw61j request = new ipw61j();
			try
			{
				if (this.useSntp)
				{
					request.a(27);
					for (int index = 1; index < 48; ++index)
					{
						request.a(0);
					}
				}
				else
				{
					request.v(ipw61b2.s(ipw61s.e(@"time?")));
				}
				this.cg(true);
				this.dy(request.ab());
				ipw61g.d(this.s);
				try
				{
					while (this.utcTime.s() == 0)
					{
						this.hc();
					}
				}
				finally
				{
					ipw61g.c(this.s);
				}
			}
			finally
			{
				this.action = 0;
				this.cg(false);
			}
		}

		public ipw61s eb()
		{
			ipw61s result = this.localTime;
			return result;
		}

		public ipw61s ef()
		{
			ipw61s result = this.utcTime;
			return result;
		}

		/// <summary>
		/// Returns the port number of the time server.
		/// </summary>
		public int d9()
		{
			int port = this.e9();
			return port;
		}

		/// <summary>
		/// Sets the port number of the time server.
		/// </summary>
		public void cv(int port)
		{
			this.dn(port);
		}

		/// <summary>
		/// Returns the SNTP server to be used for synchronization.
		/// </summary>
		public ipw61s ea()
		{
			ipw61s server = ipw61s.e(this.fi());
			return server;
		}

		/// <summary>
		/// Sets the SNTP server to be used for synchronization.
		/// </summary>
		public void o(ipw61s server)
		{
			this.t(server);
		}

		override public void c8(int code, ipw61s description)
		{
			if (this.events != null)
			{
				this.events.i(code, description);
			}
		}

		override public void c7(byte[] data, ipw61s source, int sourcePort)
		{
			try
			{
				this.cg(false);
			}
			catch (ipw61bn)
			{
			}
			int offset = 0;
			if (this.useSntp)
			{
				offset = 40;
			}
			long seconds = ipw61b2.a0(data, offset, 4) & 4294967295L;
			System.Globalization.CultureInfo culture = new System.Globalization.CultureInfo(@"en-US", false);
			DateTime utc = new System.DateTime(1900, 1, 1, 0, 0, 0, 0, culture.Calendar);
			utc = utc.AddMilliseconds(seconds * 1000L);
			DateTime local = utc.ToLocalTime();
			try
			{
				if (this.action == 2)
				{
					CSystemTime.SetSystemTime(utc);
				}
			}
			catch (Exception ex)
			{
				this.n(new ipw61bn(700, ipw61s.e(ex.Message)));
			}
			this.utcTime = ipw61s.e(utc.ToString(@"MM/dd/yyyy HH:mm:ss"));
			this.localTime = ipw61s.e(local.ToString(@"MM/dd/yyyy HH:mm:ss"));
		}

		override protected internal ipw61s c9(ipw61en setting)
		{
			ipw61s result;
			if (setting.a(ipw61s.e(@"UseSNTP")))
			{
				if (setting.b())
				{
					result = ipw61s.e(this.useSntp ? (@"True") : (@"False"));
				}
				else
				{
					this.useSntp = setting.e();
					if (this.useSntp)
					{
						this.cv(123);
					}
					else
					{
						this.cv(37);
					}
					result = ipw61s.e(@"");
				}
			}
			else
			{
				result = base.c9(setting);
			}
			return result;
		}

	} /* End of SntpComponent */
}
