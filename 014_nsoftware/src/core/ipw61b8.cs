/*
 * Collects form variables and file uploads in parallel 1-based lists and turns them into
 * multipart/form-data parts for a POST through the ipw61am base, forwarding the base's callbacks
 * to an ipw61dx handler. hn and ho each append one entry, c1 and cz resize the lists, and the
 * paired setters and getters index them. Every public action goes through c2 to ct, which refuses
 * to start while another action is running. Action 1 loads every variable and file into f, then
 * passes a temporary file's path to both f and bl. Afterwards the temporary file is deleted, the
 * busy flag is cleared and any pending a is rethrown.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61b8 : ipw61am
	{
		/*
		 *	Protected Members
		 */

		protected internal ipw61i f;

		/*
		 *	Private Members
		 */

		private int busyAction = 0;

		/// <summary>
		/// Divisor for the upload percentage in cr; set by each POST, so cr's percentages refer to
		/// the most recent POST.
		/// </summary>
		private long uploadSize;

		/* POST variables: */


		private ipw61s[] varNames = new ipw61s[0];

		/// <summary>
		/// varNames and varValues are parallel: cz always reallocates both to the same length, so
		/// index i in one pairs with index i in the other.
		/// </summary>
		private ipw61s[] varValues = new ipw61s[0];

		/// <summary>
		/// fileFieldNames and filePaths follow the same pairing rule, kept by c1.
		/// </summary>
		private ipw61s[] fileFieldNames = new ipw61s[0];

		private ipw61s[] filePaths = new ipw61s[0];

		/**
		* The object that will be notified of calls to event handlers
		*/
		private ipw61dx eventHandler;

		/// <summary>
		/// eventHandler is set only when sender is an ipw61dx, so every event method below does
		/// nothing for any other sender.
		/// </summary>
		public ipw61b8(object sender, object ctl)
			: base(sender, ctl)
		{
			if (sender is ipw61dx)
			{
				eventHandler = (ipw61dx)sender;
			}
			f = new ipw61i(null, ctl);
			f.ce(false);
		}

		/*
		 * Public Methods
		 */

		public void hn(ipw61s header, ipw61s value)
		{
			// Grows the file lists by one and fills the new last slot; d9() + 1 is both the new
			// length and the new slot's 1-based index.
			int count = d9() + 1;
			c1(count);
			this.h8(count, header);
			ib(count, value);
		}

		public void ho(ipw61s paramName, ipw61s paramData)
		{
			int count = d8() + 1;
			cz(count);
			h9(count, paramName);
			ia(count, paramData);
		}

		public void ei()
		{
			c2(0);
		}
		public void ea()
		{
			c2(2);
		}
		public void eb()
		{
			c2(1);
		}
		/// <summary>
		/// Stores the URI with ax before posting, so a failing action still leaves the new URI in
		/// place.
		/// </summary>
		public void o(ipw61s uri)
		{
			ax(uri);
			c2(1);
		}

		/*
		 * Private Methods
		 */
		private void CheckFileIndex(int index)
		{
			if (index < 0 || index >= fileFieldNames.Length)
				throw new ipw61a0(158);
		}
		public void c1(int count)
		{
			// A negative count is treated as 0, which empties both lists.
			int folded = count < 0 ? 0 : count;
			ipw61s[] tmpfile = fileFieldNames;
			ipw61s[] tmpfn = filePaths;
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				fileFieldNames = new ipw61s[folded];
				filePaths = new ipw61s[folded];
				// Only entries that fit are copied. With 3 entries, c1(5) copies all 3 and leaves
				// slots 4 and 5 null, while c1(1) keeps only the first.
				if ((long)folded > (long)((long)tmpfile.Length))
				{
					folded = tmpfile.Length;
				}
				while (folded-- > 0)
				{
					fileFieldNames[folded] = tmpfile[folded];
					filePaths[folded] = tmpfn[folded];
				}
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		public int d9()
		{
			int retVal = fileFieldNames.Length;
			return retVal;
		}
		public void h8(int index, ipw61s value)
		{
			// Callers pass 1-based indexes. Index 0 becomes -1 and fails CheckFileIndex with
			// ipw61a0(158).
			index--;
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				CheckFileIndex(index);
				fileFieldNames[index] = value;
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		/// <summary>
		/// Unlike the setters, the getters read without the ipw61g.d/ipw61g.c pair.
		/// </summary>
		public ipw61s cw(int index)
		{
			index--;
			CheckFileIndex(index);
			ipw61s retVal = fileFieldNames[index];
			return retVal;
		}
		public void ib(int index, ipw61s value)
		{
			index--;
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				CheckFileIndex(index);
				filePaths[index] = value;
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		public ipw61s cx(int index)
		{
			index--;
			CheckFileIndex(index);
			ipw61s retVal = filePaths[index];
			return retVal;
		}
		private void CheckVarIndex(int index)
		{
			if (index < 0 || index >= varNames.Length)
				throw new ipw61a0(159);
		}
		public void cz(int count)
		{
			int folded = count < 0 ? 0 : count;
			ipw61s[] tmpfile = varNames;
			ipw61s[] tmpfn = varValues;
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				varNames = new ipw61s[folded];
				varValues = new ipw61s[folded];
				if ((long)folded > (long)((long)tmpfile.Length))
				{
					folded = tmpfile.Length;
				}
				while (folded-- > 0)
				{
					varNames[folded] = tmpfile[folded];
					varValues[folded] = tmpfn[folded];
				}
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		public int d8()
		{
			int retVal = varNames.Length;
			return retVal;
		}
		public void h9(int index, ipw61s value)
		{
			index--;
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				CheckVarIndex(index);
				varNames[index] = value;
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		public ipw61s cy(int index)
		{
			index--;
			CheckVarIndex(index);
			ipw61s retVal = varNames[index];
			return retVal;
		}
		public void ia(int index, ipw61s value)
		{
			index--;
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				CheckVarIndex(index);
				varValues[index] = value;
			}
			finally
			{
				nsoftware.core.j2cs.ipw61g.c(s);
			}
		}
		public ipw61s c0(int index)
		{
			index--;
			CheckVarIndex(index);
			ipw61s retVal = varValues[index];
			return retVal;
		}

		/*
		 * Action Methods
		 */

		public void c2(int intAction)
		{
			ct(intAction);
		}

		/// <summary>
		/// Actions: 0 runs cy(), 1 builds and sends the POST, and 2 clears both lists before
		/// calling base.c2(4). Any other value still marks the object busy but does nothing else in
		/// the switch.
		/// </summary>
		private void ct(int intAction)
		{
			/*
			 * 0 = Clean Up
			 * 1 = POST
			 * 2 = POSTHEADER
			 */

			if (intAction == 0)
			{
				/*
				 * Clean up.
				 */
				cy();
				// Action 0 returns before the busy check, so it runs even while another action is
				// in progress.
				return;
			}

			/**
			 * Connect and set state.
			 */
			nsoftware.core.j2cs.ipw61g.d(s);
			try
			{
				// The busy test and the setting of busyAction happen inside the same d/c pair. A
				// second call made during an action throws ipw61bn(532).
				if (busyAction != 0)
				{
					/*Busy performing action.*/
					throw new ipw61bn(532, ipw61s.e("Busy performing current action."));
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

			ipw61t tmp_file = null;
			try
			{
				switch (intAction)
				{
					case 2:
						cz(0);
						c1(0);
						base.c2(4);
						break;
					case 1:
						{
							f.dd(5);
							int qsc, mpc;
							qsc = d8();
							mpc = d9();
							// f uses 0-based parts. Variables take 0 to qsc-1 and files follow at
							// qsc+k; with 2 variables and 1 file, f.de gets 3 and the file goes to
							// part 2.
							f.de(qsc + mpc);

							int k;
							for (k = 0; k < qsc; ++k)
							{
								f.h5(k, ipw61b2.t(varValues[k]));
								f.hl(k, 0);
								// Each variable part's header is a Content-Disposition line naming
								// the variable, ended by ipw61bp.g.
								f.h9(k, ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("Content-Disposition: form-data; name=\""), varNames[k]), ipw61s.e("\"")), ipw61bp.g));
							}

							for (k = 0; k < mpc; ++k)
							{
								f.ia(qsc + k, filePaths[k]);
								f.h8(qsc + k, ipw61s.e("form-data"));
								f.ic(qsc + k, ipw61s.e("application/octet-stream"));
								f.hl(qsc + k, 4);
								f.h9(qsc + k, ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("Content-Disposition: form-data; name=\""), fileFieldNames[k]), ipw61s.e("\"; filename=\"")), filePaths[k]), ipw61s.e("\"")), ipw61bp.g), ipw61s.e("Content-Type: application/octet-stream")), ipw61bp.g));
							}

							// With no variables and no files, no temporary file is made and
							// neither a1 nor bl is called.
							if(qsc + mpc > 0) {
								tmp_file = ipw61t.a("ipw", "tmp");
								f.dy(ipw61b2.t(ipw61s.e(tmp_file.k())));
								f.dd(3);
								a1(ipw61s.l(ipw61s.l(ipw61s.e("multipart/form-data; boundary=\""), f.ef()), ipw61s.e("\"")));
								bl(ipw61s.e(tmp_file.k()));
							}
							// The result is at least 1 when no parts exist. Otherwise it is one
							// more than tmp_file.l().
							uploadSize = (tmp_file == null) ? 1 : tmp_file.l() + 1;

							base.c2(2);
							break;
						}
				}
			}
			catch (ipw61bn e)
			{
				// ipw61bn errors are handed to n instead of propagating directly; the finally
				// block decides whether a is rethrown.
				n(e);
			}
			finally
			{
				// The temporary file's g() is always called once the file exists. A failure there
				// is reported through de as code 304 and never thrown.
				if (tmp_file != null)
				{
					try
					{
						tmp_file.g();
					}
					catch (Exception ex)
					{
						de(new ipw61e5(304, ipw61s.l(ipw61s.l(ipw61s.e("Could not delete temporary file \""), tmp_file.f()), ipw61s.e("\"."))));
					}
				}

				nsoftware.core.j2cs.ipw61g.d(s);
				try
				{
					try
					{
						// When a.b() is 201, iz(false, false) runs first and any ipw61bn it raises
						// is discarded before a is rethrown.
						if (a != null)
						{
							if (a.b() == 201)
							{
								try
								{
									iz(false, false);
								}
								catch (ipw61bn e2)
								{
								}
							}
							throw a;
						}
					}
					finally
					{
						// busyAction is cleared and f8 runs in the inner finally, so both happen
						// even while a is being rethrown.
						busyAction = 0;
						f8();
					}
				}
				finally
				{
					nsoftware.core.j2cs.ipw61g.c(s);
				}
			}
	}

		/*
		 * Event Methods
		 */

		public override void dc(int Progress, ipw61s LocalFile)
		{
			if (eventHandler != null)
			{
				eventHandler.b5(Progress, LocalFile);
			}
		}

		public override void db(ipw61s RemoteHost, int Port, ipw61s Reason, ipw61s Description)
		{
			if (eventHandler != null)
			{
				eventHandler.b5(RemoteHost, Port, Reason);
			}
		}

		public override void cu(ipw61s sBuffer, bool[] tmp)
		{
			if (eventHandler != null)
			{
				eventHandler.b5(sBuffer, tmp);
			}
		}

		public override void dd(int icode, ipw61s stext)
		{
			base.dd(icode, stext);
			// The base handler always runs; the handler is notified only when base.f is also
			// non-null.
			if (eventHandler != null && base.f != null)
			{
				eventHandler.b6(icode, stext);
			}
		}

		public override void de(ipw61bn e)
		{
			if (eventHandler != null)
			{
				eventHandler.b7(e.b(), e.da());
			}
		}

		public override void ct(ipw61s Direction, ipw61s Message)
		{
			if (eventHandler != null)
			{
				eventHandler.b5(Direction, Message);
			}
		}

		public override void cv(ipw61s Http_Version, ipw61s Status, ipw61s Description, ipw61s CgiHeaders, ipw61s ReqBody, bool Cancel)
		{
			if (eventHandler != null)
			{
				eventHandler.b5(Http_Version, Status, Description, CgiHeaders, ReqBody, Cancel);
			}
		}

		public override void cq(int Direction)
		{
			// Direction 0 maps to b5(0) and direction 1 to b6(). Both are suppressed while a is
			// set.
			if (Direction == 0 && eventHandler != null && a == null)
			{
				eventHandler.b5(0);
			}
			if (Direction == 1 && eventHandler != null && a == null)
			{
				eventHandler.b6();
			}
		}

		public override void cr(int Direction, long Progress, byte[] Text)
		{
			if (Direction == 0 && eventHandler != null && a == null)
			{
				// Worked case: with uploadSize 201 and Progress 100, the percentage is 10000 / 201
				// = 49. Long arithmetic keeps Progress * 100 from overflowing int.
				eventHandler.b5((int)((Progress * 100) / uploadSize));
			}
			if (Direction == 1 && eventHandler != null && a == null)
			{
				eventHandler.b5(Progress, Text);
			}
		}

		public override void cs(int Direction)
		{
			if (Direction == 0 && eventHandler != null && a == null)
			{
				eventHandler.b5(100);
			}
			if (Direction == 1 && eventHandler != null && a == null)
			{
				eventHandler.b5();
			}
		}
	}
}
