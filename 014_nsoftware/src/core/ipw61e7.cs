/*
 * Runs SNPP client actions on top of ipw61bw, sending its events to an ipw61ab owner. The public
 * action methods pass a code to cv, which dispatches it through ct. Code 1 connects and 2
 * disconnects. Code 3 connects and sends a page, 4 clears the fields and 5 sends a raw command.
 * currentAction allows only one action at a time. s sends each command line and reads reply lines
 * until it gets a final reply.
 */
namespace nsoftware.core {
	using nsoftware.core.j2cs;

	internal class ipw61e7 : ipw61bw
	{
		private int currentAction = 0;
		private ipw61s rawCommand;
		private ipw61s callerId;
		private ipw61s messageText;
		private ipw61s pagerId;
		private ipw61ab events = null;

		public ipw61e7(object owner, object context) : base(owner, context)
		{
			// Events and log lines are dropped when the owner is not an ipw61ab.
			if (owner is ipw61ab)
			{
				this.events = (ipw61ab) owner;
			}

			d7(ipw61bp.k);
			cl(true);

			// A failure from dv(444) is ignored, so construction still ends with the fields
			// cleared.
			try
			{
				dv(444);
			}
			catch (ipw61bn )
			{
			}

			ea();
		}

		public void eg()
		{
			cv(1);
		}

		public void e2()
		{
			cv(2);
		}

		public void ee()
		{
			cv(0);
		}

		public void el()
		{
			cv(4);
		}

		public void ed()
		{
			cv(3);
		}

		internal void s(ipw61s line)
		{
			bool failed;

			// A null line sends nothing and only reads replies, which is how d9 reads the server's
			// greeting.
			if (line != null)
			{
				h8(0, line);
			}

			ht(line, ipw61bp.g);
			failed = false;

			while (true)
			{
				h8(1, base.f);
				int length = base.f.s();

				if (length > 0)
				{
					// Replies starting with '1' and 214 replies read another line. Other replies
					// starting with '2', and those starting with '3', '8' or '9', end the
					// exchange. Any other reply, or an empty line, throws 321 with the reply text.
					// For example, "250 OK" returns.
					switch (base.f.p(0))
					{
						case '1':
							break;

						case '2':
							if (base.f.k("214"))
							{
								break;
							}

							return;

						case '3':
						case '8':
						case '9':
							return;

						default:
							failed = true;
							break;
					}
				}
				else
				{
					failed = true;
				}

				if (failed)
				{
					throw new ipw61bo(321, ipw61s.l(ipw61s.l(ipw61s.e("SNPP protocol error. "), base.f), ipw61s.e(".")));
				}

				bj();
			}
		}

		private void eb()
		{
			// An empty pager id throws 324 before anything is sent.
			if (this.pagerId.s() == 0)
			{
				throw new ipw61bo(324);
			}

			s(ipw61s.l(ipw61s.e("PAGE "), this.pagerId));
			s(ipw61s.e("DATA"));
			// The message ends with CRLF and a lone "." line, which closes the DATA block.
			s(ipw61s.l(this.messageText, ipw61s.e("\r\n.")));
			s(ipw61s.e("SEND"));
		}

		private void ea()
		{
			this.rawCommand = this.callerId = this.messageText = this.pagerId = ipw61s.e("");
		}

		private void d9()
		{
			// When f5() is true, no connection step is done. The CALL line is sent only for a
			// non-empty caller id.
			if (!f5())
			{
				h8(2, ipw61s.e("Connecting to SNPP server."));
				gm();

				try
				{
					s(null);

					if (this.callerId.s() > 0)
					{
						s(ipw61s.l(ipw61s.e("CALL "), this.callerId));
					}
				}
				catch (ipw61bn ex)
				{
					// On failure, d8 is tried and its own error is swallowed, so the original
					// error is the one rethrown.
					try
					{
						d8();
					}
					catch (ipw61bn )
					{
					}

					throw ex;
				}
			}
		}

		private void d8()
		{
			if (f5())
			{
				try
				{
					h8(2, ipw61s.e("Forcing disconnection from SNPP server."));
					s(ipw61s.e("QUIT"));
				}
				finally
				{
					// ch(false) runs even if sending QUIT throws.
					ch(false);
				}
			}
		}

		public bool ec()
		{
			bool idle = this.currentAction == 0;
			return idle;
		}

		public void cv(int action)
		{
			ct(action);
		}

		private void ct(int action)
		{
			if (action == 0)
			{
				// Action 0 calls cy() directly and skips the busy check.
				cy();
			}
			else
			{
				// The busy check and the setting of currentAction happen between ipw61g.d and
				// ipw61g.c on base.s. If another action is running, this throws 323.
				nsoftware.core.j2cs.ipw61g.d(base.s);

				try
				{
					if (this.currentAction != 0)
					{
						throw new ipw61bo(323);
					}

					e6();
					this.currentAction = action;
				}
				finally
				{
					nsoftware.core.j2cs.ipw61g.c(base.s);
				}

				try
				{
					switch (action)
					{
						case 3:
							d9();
							eb();
							break;

						case 1:
							d9();
							break;

						case 2:
							d8();
							break;

						case 4:
							ea();
							break;

						case 5:
							if (this.rawCommand.s() > 0)
							{
								s(this.rawCommand);
							}

							break;
					}
				}
				catch (ipw61bn ex)
				{
					// The error goes to n. The finally block then throws base.a if it is set,
					// calling iz(false, false) first for code 201. It resets currentAction to 0
					// and calls f8 in every case.
					n(ex);
				}
				finally
				{
					nsoftware.core.j2cs.ipw61g.d(base.s);

					try
					{
						try
						{
							if (base.a != null)
							{
								if (base.a.b() == 201)
								{
									try
									{
										iz(false, false);
									}
									catch (ipw61bn )
									{
									}
								}

								throw base.a;
							}
						}
						finally
						{
							this.currentAction = 0;
							f8();
						}
					}
					finally
					{
						nsoftware.core.j2cs.ipw61g.c(base.s);
					}
				}
			}
		}

		public ipw61s ef()
		{
			ipw61s result = f6();
			return result;
		}

		public void r(ipw61s value)
		{
			try
			{
				bq(value);
			}
			catch (ipw61bn ex)
			{
				throw ex;
			}
		}

		public int ek()
		{
			int result = f7();
			return result;
		}

		public void cu(int value)
		{
			dv(value);
		}

		public ipw61s ej()
		{
			ipw61s result = this.pagerId;
			return result;
		}

		public void p(ipw61s value)
		{
			// Null is stored as ipw61bp.d, as in the other setters.
			this.pagerId = value != null ? value : ipw61bp.d;
		}

		public ipw61s eh()
		{
			ipw61s result = this.messageText;
			return result;
		}

		public void t(ipw61s value)
		{
			this.messageText = value != null ? value : ipw61bp.d;
		}

		public ipw61s ei()
		{
			ipw61s result = this.callerId;
			return result;
		}

		public void o(ipw61s value)
		{
			this.callerId = value != null ? value : ipw61bp.d;
		}

		public void q(ipw61s value)
		{
			this.rawCommand = value != null ? value : ipw61bp.d;
			// Setting a raw command runs it at once; an empty command sends nothing.
			ct(5);
		}

		public override void db(ipw61s first, int code, ipw61s second, ipw61s third)
		{
			if (this.events != null)
			{
				this.events.u(first, code, second);
			}
		}

		public override void dc(int code, ipw61s text)
		{
			if (code == 0)
			{
				h8(2, ipw61s.e("Connected."));
			}
			else
			{
				// A nonzero connect code is reported as error 322 through de.
				de(new ipw61bo(322));
			}
		}

		public override void dd(int code, ipw61s text)
		{
			// Disconnect results are reported only while base.f is set.
			if (base.f != null)
			{
				if (code == 0)
				{
					h8(2, ipw61s.e("Disconnected."));
				}
				else
				{
					de(new ipw61bo(322));
				}
			}
		}

		public virtual void h8(int level, ipw61s text)
		{
			if (this.events != null)
			{
				this.events.v(level, text);
			}
		}

		public override void de(ipw61bn error)
		{
			if (this.events != null)
			{
				this.events.u(error.b(), error.da());
			}
		}
	}
}
