/*
 * Runs a POP mail session in which each public operation becomes an action code that DoAction
 * performs one at a time. The actions send login, retrieve, list, UID, status, delete, reset and
 * quit commands through SendCommand, which rejects any reply not starting with "+". Multi-line
 * replies are pulled in by ReadUntilDone while cz, fed one received line per call, parses headers,
 * un-stuffs body lines or splits LIST/UIDL entries according to readState. Results go to the owner
 * through the h9, hn, ek, j6, ev and de helpers, which stay silent while ipw61b6 field a holds an
 * error. Shared fields are touched between ipw61g.d and ipw61g.c calls on base.s, always paired by
 * try/finally.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class  ipw61dt:ipw61bw
	{
		protected internal static byte[] a = ipw61b2.s(ipw61s.e("+"));

		protected internal static byte[] b = ipw61b2.s(ipw61s.l(ipw61s.e("STLS"), ipw61bp.g));

		/// <summary>
		/// Action codes passed to cw and DoAction; ActionNone doubles as the value of currentAction
		/// while nothing runs, which is what ee tests.
		/// </summary>
		private const int ActionNone = 0;
		private const int ActionConnect = 1;
		private const int ActionDisconnect = 2;
		private const int ActionRetrieve = 3;
		private const int ActionDelete = 4;
		private const int ActionReset = 5;
		private const int ActionCommand = 6;
		private const int ActionList = 7;
		private const int ActionListUids = 8;
		private const int ActionStat = 9;
		private const int ActionMessageSize = 10;
		private const int ActionMessageUid = 11;

		/// <summary>
		/// Values of readState: cz dispatches on it, and ReadUntilDone keeps reading until cz sets
		/// it back to StateIdle.
		/// </summary>
		private const int StateIdle = 0;
		private const int StateHeaders = 1;
		private const int StateBody = 2;
		private const int StateList = 3;
		private const int StateUidList = 4;

		/// <summary>
		/// Compared with base.k during connect to choose the login command sequence.
		/// </summary>
		private const int AuthUserPass = 0;
		private const int AuthCramMd5 = 1;
		private const int AuthApop = 2;

		/// <summary>
		/// First argument of h9, tagging a trail line as sent text, a server reply or informational
		/// text.
		/// </summary>
		private const int TrailClient = 0;
		private const int TrailServer = 1;
		private const int TrailInfo = 2;

		/// <summary>
		/// 0 retrieves with RETR, a positive N with TOP n N, and -1 (set only briefly by ep) with
		/// TOP n 0; cv turns negatives into 0.
		/// </summary>
		private int topLines;
		/// <summary>
		/// Body bytes handed out in the current retrieve, plus 2 per completed line; reset before
		/// each retrieve.
		/// </summary>
		private int bytesReceived;
		private j2cs.ipw61r headers;
		private ipw61j message;
		/// <summary>
		/// True when the next body chunk starts a line, the only place a leading '.' is stuffing or
		/// the terminator.
		/// </summary>
		private bool atLineStart;
		private bool sessionFlag;
		private ipw61ao owner;
		private int currentAction = 0;
		private int readState = 0;
		private int messageCount = 0;
		private int mailboxSize = 0;
		/// <summary>
		/// One-based; cu never stores less than 1.
		/// </summary>
		private int messageNumber = 1;
		private ipw61s command = ipw61s.e("");
		private ipw61s user = ipw61s.e("");
		private ipw61s password = ipw61s.e("");
		private ipw61s lastHeader = ipw61s.e("");
		/// <summary>
		/// Cached size of the current message; 0 means not yet asked, so e4 queries the server.
		/// </summary>
		private int messageSize = 0;

		/// <summary>
		/// Events only reach an owner when obj is an ipw61ao; ipw61bn errors from the setup calls
		/// are swallowed.
		/// </summary>
		public ipw61dt(object obj, object obj2) : base(obj, obj2)
		{
			if (obj is ipw61ao)
				owner = (ipw61ao)obj;

			d7(ipw61bp.k);
			try {
				bh(20000);
				ds(20000);
				dv(110);
			} catch (ipw61bn)
			{}
		}

		/// <summary>
		/// Only "MaxLineLength" is handled here: when hash.b() is false the value hash.c() goes to
		/// ds and ipw61bp.d is returned, otherwise ipw61bp.d joined with g2() is returned; other
		/// keys go to the base.
		/// </summary>
		protected internal override ipw61s c9(ipw61en hash)
		{
			ipw61s r;
			if (hash.a(ipw61s.e("MaxLineLength")))
			{
				if (!hash.b())
				{
					ds(hash.c());
					r = ipw61bp.d;
				}
				else
					r = ipw61s.e(ipw61s.c(ipw61bp.d) + g2());
			}
			else
				r = base.c9(hash);
			return r;
		}

		public void  eq()
		{
			cw(ActionConnect);
		}

		public void  ei()
		{
			cw(ActionDelete);
		}

		public void  e2()
		{
			cw(ActionDisconnect);
		}

		public void  e0()
		{
			cw(ActionNone);
		}

		public void  e5()
		{
			cw(ActionReset);
		}

		public void  eo()
		{
			cw(ActionRetrieve);
		}

		public void  ep()
		{
			// topLines is swapped to -1 so the retrieve sends TOP n 0; the finally restores it
			// even if retrieval throws.
			int f = topLines;
			topLines = -1;
			try
			{
				cw(ActionRetrieve);
			}
			finally
			{
				topLines = f;
			}
		}

		public void  ej()
		{
			cw(ActionList);
		}

		public void  en()
		{
			cw(ActionListUids);
		}

		public ipw61s t(ipw61s a)
		{
			ipw61s r = ipw61a7.a(a);
			return r;
		}

		/// <summary>
		/// A null command logs no client line; connect uses this right after gm() so the reply in
		/// base.f is still checked. PASS lines are masked in the trail.
		/// </summary>
		private void  SendCommand(ipw61s a)
		{
			if (a != null)
			{
				if (a.k("PASS "))
					h9(TrailClient, ipw61s.e("PASS ********"));
				else
					h9(TrailClient, a);
			}
			ht(a, ipw61bp.g);
			h9(TrailServer, base.f);
			// Every reply is left in base.f for callers such as RetrieveStat, ey and e4 to parse.
			if (!base.f.k("+"))
				throw new ipw61bj(ipw61bj.ProtocolError, ipw61s.l(ipw61s.l(ipw61s.e("POP protocol error. "), base.f), ipw61s.e(".")));
		}

		private void  ResetMessageBuffers()
		{
			// Clearing lastHeader keeps continuation lines from attaching to the previous
			// message's header.
			lastHeader = ipw61bp.d;
			// With base.e equal to 0 no header or message copy is kept, so ed and ew return
			// ipw61bp.d.
			if (base.e == 0L)
			{
				headers = null;
				message = null;
			}
			else
			{
				headers = new j2cs.ipw61r();
				message = new ipw61j();
			}
		}

		private void  ReadUntilDone()
		{
			ipw61g.d(base.s);
			try
			{
				cj(true);
				while (readState != StateIdle)
					hc();
			}
			finally
			{
				ipw61g.c(base.s);
			}
			// This cj(false) sits outside the finally, so it runs only when the loop ends
			// normally.
			cj(false);
		}

		private void  RetrieveStat()
		{
			SendCommand(ipw61s.e("STAT"));
			// The count lies between index 4 and the first space found from index 5, the size
			// after that space; "+OK 3 1200" gives 3 and 1200.
			int i = base.f.b(' ', 5);
			ipw61s v21 = ipw61s.e(base.f.d(4, i));
			messageCount = int.Parse(ipw61s.c(v21));
			v21 = ipw61s.e(base.f.o(i + 1));
			mailboxSize = int.Parse(ipw61s.c(v21));
		}

		internal void  e6()
		{
			base.e6();
			base.q.ae();
		}

		public bool ee()
		{
			bool r = currentAction == ActionNone;
			return r;
		}

		public void  cw(int i)
		{
			DoAction(i);
		}

		/// <summary>
		/// ActionNone goes straight to cy() without the busy check.
		/// </summary>
		private void  DoAction(int action)
		{
			if (action == ActionNone)
			{
				cy();
				return;
			}

			ipw61g.d(base.s);
			try
			{
				// The busy check and setting currentAction share one guarded block, so two callers
				// cannot both start an action.
				if (currentAction != ActionNone)
					throw new ipw61bj(ipw61bj.Busy);
				e6();
				currentAction = action;
			}
			finally
			{
				ipw61g.c(base.s);
			}

			try
			{
				try
				{
					switch (action)
					{
						case ActionConnect:
							// Counters, message number and buffers reset, and the greeting
							// checked, only when f5() is false; login runs either way.
							if (!f5())
							{
								mailboxSize = 0;
								messageCount = 0;
								h9(TrailInfo, ipw61s.e("Connecting to mail server."));
								sessionFlag = false;
								gm();
								cu(1);
								SendCommand(null);
							}
							switch (base.k)
							{
								case AuthUserPass:
									SendCommand(ipw61s.l(ipw61s.e("USER "), user));
									SendCommand(ipw61s.l(ipw61s.e("PASS "), password));
									break;

								case AuthCramMd5:
								{
									SendCommand(ipw61s.e("AUTH CRAM-MD5"));
									// The challenge is the reply text after its first space; jh
									// builds the answer from it plus user and password.
									ipw61s v93 = ipw61s.e(base.f.o(base.f.j(" ") + 1));
									ipw61s v94 = new ipw61s(jh(ipw61b2.t(v93), user, password));
									SendCommand(v94);
									break;
								}

								case AuthApop:
									// ApopDigest reads the timestamp from base.f, which holds the
									// greeting only when the connect branch above just ran.
									SendCommand(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("APOP "), user), ipw61s.e(" ")), ApopDigest()));
									break;
							}
							break;

						case ActionDisconnect:
							if (f5())
							{
								try
								{
									h9(TrailInfo, ipw61s.e("Forcing disconnection from POP server."));
									SendCommand(ipw61s.e("QUIT"));
								}
								finally
								{
									// ch(false) sits in finally so it runs even when QUIT fails or
									// is rejected.
									ch(false);
								}
							}
							break;

						case ActionReset:
							SendCommand(ipw61s.e("RSET"));
							break;

						case ActionDelete:
							SendCommand(ipw61s.e("DELE " + messageNumber));
							break;

						case ActionRetrieve:
						{
							ipw61s v99;
							// With messageNumber 2, topLines 5 gives "TOP 2 5", 0 gives "RETR 2",
							// -1 gives "TOP 2 0".
							ipw61g.d(base.s);
							try
							{
								ResetMessageBuffers();
								switch (topLines)
								{
									case -1:
										v99 = ipw61s.e("TOP " + messageNumber + " 0");
										break;

									case 0:
										v99 = ipw61s.e("RETR " + messageNumber);
										break;

									default:
										v99 = ipw61s.e("TOP " + messageNumber + " " + topLines);
										break;
								}
							}
							finally
							{
								ipw61g.c(base.s);
							}
							SendCommand(v99);
							// readState is set only after the command is accepted, so a rejected
							// one never enters the read loop.
							readState = StateHeaders;
							bytesReceived = 0;
							ReadUntilDone();
							break;
						}

						case ActionList:
							SendCommand(ipw61s.e("LIST"));
							readState = StateList;
							ReadUntilDone();
							break;

						case ActionListUids:
							SendCommand(ipw61s.e("UIDL"));
							readState = StateUidList;
							ReadUntilDone();
							break;

						case ActionStat:
							RetrieveStat();
							break;

						case ActionMessageSize:
							SendCommand(ipw61s.e("LIST " + messageNumber));
							break;

						case ActionMessageUid:
							SendCommand(ipw61s.e("UIDL " + messageNumber));
							break;

						case ActionCommand:
							// An empty command sends nothing.
							if (command.s() > 0)
								SendCommand(command);
							break;
					}
				}
				catch (ipw61bn ex)
				{
					// ipw61bn errors go to n; the finally below then throws whatever ipw61b6 field
					// a holds, first calling iz(false, true) when its code is 201.
					n(ex);
				}
			}
			finally
			{
				ipw61g.d(base.s);
				try
				{
					try
					{
						if ((object)((ipw61b6)this).a != null)
						{
							if (((ipw61b6)this).a.b() == 201)
							{
								try
								{
									iz(false, true);
								}
								catch (ipw61bn)
								{
								}
							}
							throw ((ipw61b6)this).a;
						}
					}
					finally
					{
						// Always reset, so the next action is not refused as Busy after a failure.
						currentAction = ActionNone;
						f8();
					}
				}
				finally
				{
					ipw61g.c(base.s);
				}
			}
		}

		private ipw61s ApopDigest()
		{
			// Everything from the first '<' to the end of the reply, joined with the password, is
			// hashed; without '<' ApopTimestampNotFound is thrown.
			int a = base.f.j("<");
			if (a == -1)
				throw new ipw61bj(ipw61bj.ApopTimestampNotFound);
			ipw61s v106 = ipw61s.e(base.f.o(a));

			ipw61c3 v109 = new ipw61c3(null, base.s);
			v109.dy(ipw61b2.s(ipw61s.l(v106, password)));
			v109.cy(6);
			v109.en();
			// The output of the first ipw61c3 pass is fed back in before the second; the second
			// result is the digest text.
			v109.dy(v109.ed());
			v109.cy(8);
			v109.en();

			ipw61s v112 = new ipw61s(v109.ed());
			return v112;
		}

		public ipw61s eu()
		{
			ipw61s r = f6();
			return r;
		}

		public void s(ipw61s a)
		{
			bq(a);
		}

		public int ez()
		{
			int r = f7();
			return r;
		}

		public void cx(int a)
		{
			dv(a);
		}

		public ipw61s eg()
		{
			ipw61s r = user;
			return r;
		}

		public void p(ipw61s a)
		{
			// Null becomes ipw61bp.d, so the login concatenations never see null.
			user = (a == null ? ipw61bp.d : a);
		}

		public ipw61s el()
		{
			ipw61s r = password;
			return r;
		}

		public void r(ipw61s a)
		{
			password = (a == null ? ipw61bp.d : a);
		}

		public ipw61s ey()
		{
			ipw61s r;
			if (!(f5()))
			{
				r = ipw61s.e("");
			}
			else
			{
				try
				{
					DoAction(ActionMessageUid);
					// Text after the first space from index 4 is the UID: "+OK 2 abc" gives "abc".
					// Not connected or any failure gives "".
					r = ipw61s.e(base.f.o(base.f.b(' ', 4) + 1));
				}
				catch (System.Exception)
				{
					r = ipw61s.e("");
				}
			}
			return r;
		}

		public int et()
		{
			try
			{
				// STAT errors are swallowed, so the last stored count (0 after connect) is
				// returned.
				DoAction(ActionStat);
			}
			catch (System.Exception)
			{
			}
			int r = messageCount;
			return r;
		}

		public int ec()
		{
			try
			{
				// Same as et: on failure the previous mailbox size is returned.
				DoAction(ActionStat);
			}
			catch (System.Exception)
			{
			}
			int r = mailboxSize;
			return r;
		}

		public int ef()
		{
			int r = messageNumber;
			return r;
		}

		public void cu(int i)
		{
			ipw61g.d(base.s);
			try
			{
				// 0 or negatives become 1; cached headers, message and size are dropped so getters
				// don't report the previous message.
				messageNumber = (i < 1 ? 1 : i);
				headers = null;
				message = null;
				messageSize = 0;
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public int e4()
		{
			int r;
			if (!(f5()))
			{
				r = 0;
			}
			else
			{
				if (messageSize == 0)
				{
					try
					{
						DoAction(ActionMessageSize);
						// Parse failures leave messageSize at 0, so the next call asks again.
						messageSize = int.Parse(base.f.o(base.f.b(' ', 4) + 1));
					}
					catch (System.Exception)
					{
					}
				}
				r = messageSize;
			}
			return r;
		}

		public int er()
		{
			int r = topLines;
			return r;
		}

		public void cv(int i)
		{
			topLines = (i > 0 ? i : 0);
		}

		public void q(ipw61s a)
		{
			// The reply is only available in base.f.
			command = (a != null ? a : ipw61bp.d);
			DoAction(ActionCommand);
		}

		public ipw61s ed()
		{
			ipw61g.d(base.s);
			try
			{
				return headers != null ? headers.g() : ipw61bp.d;
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public ipw61s ew()
		{
			ipw61g.d(base.s);
			try
			{
				if (message == null)
					return ipw61bp.d;
				try
				{
					return message.w();
				}
				catch (ipw61bn)
				{
					// Falls back to message.z() when w() raises ipw61bn.
					return message.z();
				}
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public ipw61s e3()
		{
			// Subject, from and reply-to pass through base.q.ab; date, cc and to are returned as
			// found.
			ipw61s r = base.q.ab(ipw61bw.hn(ed(), ipw61s.e("subject")));
			return r;
		}

		public ipw61s es()
		{
			ipw61s r = base.q.ab(ipw61bw.hn(ed(), ipw61s.e("from")));
			return r;
		}

		public ipw61s ex()
		{
			ipw61s r = ipw61bw.hn(ed(), ipw61s.e("date"));
			return r;
		}

		public ipw61s e1()
		{
			ipw61s r = ipw61bw.hn(ed(), ipw61s.e("cc"));
			return r;
		}

		public ipw61s em()
		{
			ipw61s r = base.q.ab(ipw61bw.hn(ed(), ipw61s.e("reply-to")));
			return r;
		}

		public ipw61s eh()
		{
			ipw61s r = ipw61bw.hn(ed(), ipw61s.e("to"));
			return r;
		}

		public  override void  db(ipw61s a, int i, ipw61s s1, ipw61s s2)
		{
			// s2 is not forwarded.
			if (owner != null)
				owner.cf(a, i, s1);
		}

		public  override void  dc(int i, ipw61s s)
		{
			if (i == 0)
				h9(TrailInfo, ipw61s.e("Connected."));
			else
				de(new ipw61bj(ipw61bj.CommunicationError));
		}

		public  override void  dd(int i, ipw61s s)
		{
			if ((object)((ipw61b6)this).f != null)
			{
				if (i == 0)
					h9(TrailInfo, ipw61s.e("Disconnected."));
				else
					de(new ipw61bj(ipw61bj.CommunicationError));
			}
		}

		public override void cz(byte[] data, bool eol)
		{
			switch (readState)
			{
				case StateIdle:
					base.cz(data, eol);
					break;

				case StateHeaders:
					if (eol)
					{
						// An empty line or a lone '.' ends the headers; the lone '.' is fed again
						// in StateBody so a headers-only reply finishes at once.
						if (data.Length == 0 || (data.Length == 1 && data[0] == 46))
						{
							if (base.g.s() > 0)
							{
								try
								{
									jb(0L);
								}
								catch (ipw61bn v39)
								{
									n(v39);
									de(v39);
								}
							}

							atLineStart = true;
							readState = StateBody;
							ek();

							if (data.Length == 1 && data[0] == 46)
								cz(data, eol);
						}
						else
						{
							// An empty name marks a continuation line: its value is appended as "
							// value" under lastHeader, while a new header starts "Name:".
							ipw61s line = ipw61b2.g(data);

							ipw61s name = ipw61br.b(line);
							ipw61s value = ipw61br.a(line);

							this.hn(name, value);

							if (name.s() > 0)
								lastHeader = name;

							if (headers != null)
							{
								if (name.s() > 0)
									headers.i(ipw61s.c(name)).i(":");

								headers.i(" ").i(ipw61s.c(value)).i(ipw61s.c(ipw61bp.g));
							}

							// Tested on lastHeader so Content-Type continuation lines also reach
							// base.q.y.
							if (lastHeader.i("Content-Type"))
							{
								base.q.y(value);
								if (message != null)
									message.b(base.q.af());
							}
						}
					}
					break;

				case StateBody:
				{
					int i = data.Length;

					// Dot-unstuffing: ".." becomes "." and a line that is just "." ends the
					// message, fires ev and returns to StateIdle.
					if (atLineStart && (i > 0) && data[0] == 46)
					{
						i--;

						if (i == 0)
						{
							gl();
							ev();
							readState = StateIdle;
							ipw61g.b(base.s);
							break;
						}

						byte[] temp = data;
						data = new byte[i];
						ipw61v.b(temp, 1, data, 0, i);
					}

					atLineStart = eol;
					// A 10-byte line with eol adds 12, counting the line ending.
					bytesReceived += i;

					if (eol)
						bytesReceived += 2;

					try
					{
						jf(data, eol ? ipw61bp.k : ipw61bp.b);
					}
					catch (ipw61bn v47)
					{
						// Errors from jf are reported, but the body keeps being read.
						n(v47);
						de(v47);
					}

					if (message != null)
						message.t(data).v(eol ? ipw61bp.k : ipw61bp.b);

					j6(bytesReceived, data, eol);
					break;
				}

				case StateList:
				{
					// "1 1200" calls hk(1, 1200); a line that fails to parse, such as the closing
					// ".", sets StateIdle and ends ReadUntilDone.
					ipw61s s = new ipw61s(data);
					int j = s.x(' ');

					try
					{
						int b1 = int.Parse(s.d(0, j));
						int b2 = int.Parse(s.o(j + 1));

						hk(b1, b2);
					}
					catch (System.Exception)
					{
						readState = StateIdle;
					}
					break;
				}

				case StateUidList:
				{
					// "1 abc" calls h8(1, "abc"); a parse failure ends the listing as in
					// StateList.
					ipw61s s = new ipw61s(data);
					int j = s.x(' ');

					try
					{
						int ju = int.Parse(s.d(0, j));
						ipw61s si = ipw61s.e(s.o(j + 1));

						h8(ju, si);
					}
					catch (System.Exception)
					{
						readState = StateIdle;
					}
					break;
				}
			}
		}

		public virtual void hk(int i, int i2)
		{
			if (owner != null)
				owner.cf(i, ipw61bp.d, i2);
		}

		public virtual void h8(int i, ipw61s ipw)
		{
			if (owner != null)
				owner.cf(i, ipw, 0);
		}

		public virtual void h9(int i, ipw61s ipw)
		{
			ipw61g.d(base.s);
			try
			{
				// Like the helpers below, reports nothing once ipw61b6 field a holds an error or
				// no owner is set.
				if ((object)((ipw61b6)this).a == null && owner != null)
					owner.cg(i, ipw);
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public virtual void hn(ipw61s ipw1, ipw61s ipw2)
		{
			if ((object)((ipw61b6)this).a == null && owner != null)
				owner.cf(ipw1, ipw2);
		}

		public virtual void ek()
		{
			ipw61g.d(base.s);
			try
			{
				if ((object)((ipw61b6)this).a == null && owner != null)
					owner.cg();
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public virtual void j6(int i, byte[] ba, bool b)
		{
			if ((object)((ipw61b6)this).a == null && owner != null)
				owner.cf((long)i, ba, b);
		}

		public virtual void ev()
		{
			ipw61g.d(base.s);
			try
			{
				if ((object)((ipw61b6)this).a == null && owner != null)
					owner.cf();
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public override void de(ipw61bn b)
		{
			if ((object)((ipw61b6)this).a == null && owner != null)
				owner.cf(b.b(), b.da());
		}
	}

	/// <summary>
	/// Error type whose da fills om once with fixed text for its own codes, leaving other codes to
	/// base.da().
	/// </summary>
	internal class ipw61bj : ipw61bn
	{
		internal const int ProtocolError = 171;
		internal const int CommunicationError = 172;
		internal const int InvalidMailServer = 173;
		internal const int Busy = 174;
		internal const int ApopTimestampNotFound = 10000;

		internal ipw61bj(int i) : base(i, (ipw61s)null)
		{
		}

		internal ipw61bj(int i, ipw61s s) : base(i, s)
		{
		}

		public override ipw61s da()
		{
			if (om == null)
			{
				switch (ol)
				{
					case ProtocolError:
						om = ipw61s.e("POP protocol error.");
						break;

					case CommunicationError:
						om = ipw61s.e("Error communicating with server.");
						break;

					case InvalidMailServer:
						om = ipw61s.e("Please specify a valid MailServer");
						break;

					case Busy:
						om = ipw61s.e("Busy performing current action.");
						break;

					case ApopTimestampNotFound:
						om = ipw61s.e("APOP timestamp not found.");
						break;

					default:
						base.da();
						break;
				}
			}

			ipw61s d = om;
			return d;
		}
	}
}
