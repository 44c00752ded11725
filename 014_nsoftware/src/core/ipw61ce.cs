using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61ce : ipw61am
	{

		private ipw61f eventHandler;
		private ipw61i dataFormatter;

		private int busyAction = 0;

		private int dataFormat = 0;

		private ipw61o paramNames = new ipw61o();
		private ipw61o paramValues = new ipw61o();

		public ipw61ce(System.Object sender, System.Object ctl)
			: base(sender, ctl)
		{
			if (sender is ipw61f)
			{
				eventHandler = (ipw61f)sender;
			}
			/* initialize form data encoder */
			dataFormatter = new ipw61i(null, ctl);
		}

		/*
		 * Public Methods
		 */

		public void hn(ipw61s header, ipw61s value)
		{
			paramNames.q(header);
			paramValues.q(value);
		}

		public void ei()
		{
			c2(0);
		}
		public void ec()
		{
			c2(2);
		}
		public void eb()
		{
			c2(1);
		}

		public void o(ipw61s uri)
		{
			ax(uri);
			c2(1);
		}

		private ipw61s BuildQuery()
		{
			j2cs.ipw61r tmpstr = new j2cs.ipw61r();
			for (int ctr = 0; ctr < paramNames.g(); ctr++)
			{
				tmpstr.i(nsoftware.core.j2cs.ipw61i.a(ipw61s.c(cu(ctr + 1))));
				tmpstr.a('=');
				tmpstr.i(nsoftware.core.j2cs.ipw61i.a(ipw61s.c(cw(ctr + 1))));
				if (ctr < paramNames.g() - 1)
				{
					tmpstr.a('&');
				}
			}
			ipw61s retVal = tmpstr.g();
			return retVal;
		}

		/*
		 *	Action Methods
		 */

		public void c2(int intAction)
		{
			ct(intAction);
		}

		private void ct(int intAction)
		{
			/*
			 *	0 = Clean Up
			 *	1 = POST
			 *	2 = POSTHEADER
			 */

			switch (intAction)
			{
				case 0:
					//// CLEAN UP ////
					cy();
					break;
				default:
					//// CONNECT ////
					nsoftware.core.j2cs.ipw61g.d(s);
					try
					{
						if (busyAction != 0)
						{
							//// busy connecting ////
							throw new ipw61bh(143);
						}

						/* Check Initialized. */
						e6();

						/* Connection Attempt in Progress. */
						busyAction = intAction;
					}
					finally
					{
						nsoftware.core.j2cs.ipw61g.c(s);
					}

					try
					{
						switch (intAction)
						{
							case 2:
								cv(0);
								cx(0);
								base.c2(4);
								break;
							default:
								switch (dataFormat)
								{
									case 0:
										/* Turn form into URLencoded string. */
										dz(ipw61b2.t(BuildQuery()));
										base.c2(2);
										break;
									case 1:
										/* Setup boundarys. */
										dataFormatter.dd(5);
										dataFormatter.de(d9());
										for (int ctr = 0; ctr < paramNames.g(); ctr++)
										{
											dataFormatter.h5(ctr, ipw61b2.t(cw(ctr + 1)));
											dataFormatter.hl(ctr, 0);
											dataFormatter.h9(ctr, ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("Content-Disposition: form-data; name=\""), cu(ctr + 1)), ipw61s.e("\"")), ipw61bp.g));
										}
										if (dataFormatter.eg() < 2)
											dataFormatter.de(2);
										dataFormatter.dd(4);
										a1(ipw61s.l(ipw61s.l(ipw61s.e("multipart/form-data; boundary=\""), dataFormatter.ef()), ipw61s.e("\"")));
										dz(dataFormatter.ee());
										base.c2(2);
										break;
									case 2:
										//// GET PARAMETERS ////
										ax(ipw61s.l(ipw61s.l(fe(), ipw61s.e("?")), BuildQuery()));
										base.c2(1);
										break;
								}
								break;

						}
					}
					catch (ipw61bn e)
					{
						n(e);
					}
					finally
					{
						nsoftware.core.j2cs.ipw61g.d(s);
						try
						{
							busyAction = 0;

							f8();

							if (!ReferenceEquals(a,null))
							{
								throw a;
							}
						}
						finally
						{
							nsoftware.core.j2cs.ipw61g.c(s);
						}
					}
					break;
			}
		}



		/**
	   * Sets the DataFormat type of the post.
	   * @param fmt DataFormat.
	   * Possible values are:
	   * <PRE>
	   * 	ipwcore.mip_dfUrlEncoded	0 - The data is URL encoded.
	   * 	ipwcore.mip_dfMultipart		1 - The data is in the multipart/form-data format.
	   * 	ipwcore.mip_dfCustom		2 - The data is custom.
	   * </PRE>
	   */
		public void cx(int fmt)
		{
			dataFormat = fmt;
			switch (dataFormat)
			{
				case 0:
					a1(ipw61s.e("application/x-www-form-urlencoded"));
					break;
				case 1:
					a1(ipw61s.e("multipart/form-data"));
					break;
				case 2:
					a1(ipw61s.e(""));
					break;
			}
		}

		/**
 * Returns the DataFormat type of the post.
 * @return DataFormat.
 * Possible values are:
 * <PRE>
 * 	ipwcore.mip_dfUrlEncoded	0 - The data is URL encoded.
 * 	ipwcore.mip_dfMultipart		1 - The data is in the multipart/form-data format.
 * 	ipwcore.mip_dfCustom		2 - The data is custom.
 * </PRE>
 */
		public int ea()
		{
			int retval = dataFormat;
			return retval;
		}

		/**
	   * Sets the number of POST parameters; 0 clears them.
	   * @param count int.
	   */
		public void cv(int count)
		{
			paramNames.c(count);
			paramValues.c(count);
		}

		/**
	   * Returns the total number of parameters to be POSTed.
	   * @return int.
	   */
		public int d9()
		{
			int retVal = paramNames.g();
			return retVal;
		}

		/**
		 * Sets the name of the parameter specified by Index.
		 * @param index int.
		 * @param value ipw61s.
		 */
		public void h8(int index, ipw61s value)
		{
			paramNames.j(value, index - 1);
		}

		/**
	   * Returns the name of the parameter specified by Index.
	   * @param index int.
	   * @return ipw61s.
	   */
		public ipw61s cu(int index)
		{
			ipw61s retVal = (ipw61s)paramNames.b(index - 1);
			return retVal;
		}

		/**
	   * Specifies the Value associated with the POST parameter specified by Index.
	   * @param index int.
	   * @param value ipw61s.
	   */
		public void h9(int index, ipw61s value)
		{
			paramValues.j(value, index - 1);
		}

		/**
		 * Specifies the Value associated with the POST parameter specified by Index.
		 * @param index int.
		 * @return ipw61s.
		 */
		public ipw61s cw(int index)
		{
			ipw61s retVal = (ipw61s)paramValues.b(index - 1);
			return retVal;
		}

		/*
		 *	Event Methods
		 */

		public override void dc(int Progress, ipw61s LocalFile)
		{
			if (eventHandler != null)
			{
				eventHandler.p(Progress, LocalFile);
			}
		}

		public override void db(ipw61s RemoteHost, int Port, ipw61s Reason, ipw61s Description)
		{
			if (eventHandler != null)
			{
				eventHandler.p(RemoteHost, Port, Reason);
			}
		}

		public override void cu(ipw61s sBuffer, bool[] tmp)
		{
			if (eventHandler != null)
			{
				eventHandler.p(sBuffer, tmp);
			}
		}

		public override void dd(int icode, ipw61s stext)
		{
			base.dd(icode, stext);
			if (eventHandler != null && f != null)
			{
				eventHandler.q(icode, stext);
			}
		}

		public override void de(ipw61bn e)
		{
			if (eventHandler != null)
			{
				eventHandler.r(e.b(), e.da());
			}
		}

		public override void ct(ipw61s Direction, ipw61s Message)
		{
			if (eventHandler != null)
			{
				eventHandler.p(Direction, Message);
			}
		}

		public override void cv(ipw61s Http_Version, ipw61s Status, ipw61s Description, ipw61s CgiHeaders, ipw61s ReqBody, bool Cancel)
		{
			if (eventHandler != null)
			{
				eventHandler.p(Http_Version, Status, Description, CgiHeaders, ReqBody, Cancel);
			}
		}

		public override void cq(int Direction)
		{
			if (Direction == 1 && eventHandler != null && a == null)
			{
				eventHandler.q();
			}
		}

		public override void cr(int Direction, long Progress, byte[] Text)
		{
			if (Direction == 1 && eventHandler != null && a == null)
			{
				eventHandler.p(Progress, Text);
			}
		}

		public override void cs(int Direction)
		{
			if (Direction == 1 && eventHandler != null && a == null)
			{
				eventHandler.p();
			}
		}
	}
}
