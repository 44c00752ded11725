/*
 * Runs one file transfer at a time over its ipw61ew base, using "C" control lines. ee starts a
 * download into the file named by l(), ef an upload of the file named by base field g, and ea
 * calls cy instead. Download marks the transfer in fCurrentlyPerforming. During a download, cz
 * writes incoming data to fOutFile and counts fFileLength down. Events go to an optional ipw61bd
 * client, and replies arriving at cp collect in fReplyBuffer for error text.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61ef : ipw61ew
	{
		private ipw61u fOutFile;
		private ipw61bd fOutFileSync;
		private ipw61s fFileMode = ipw61s.e("0600");
		/// <summary>
		/// Holds -1 while no file data is expected. In that state cz hands data to the base until
		/// the download reply supplies a byte count.
		/// </summary>
		private int fFileLength = 0;
		private ipw61s fRemoteFile = ipw61s.e("");
		private ipw61j fReplyBuffer = new ipw61j();
		private int fDownloadMode = 0;
		/// <summary>
		/// Holds 0 when idle, otherwise the command code (1 or 2) of the running transfer; d8
		/// reports whether it is 0.
		/// </summary>
		private int fCurrentlyPerforming = 0;
				
		public ipw61ef(object iClientRet, object iSyncObject):
			base(iSyncObject)
		{
			if(iClientRet is ipw61bd)
			{
				fOutFileSync = ((ipw61bd)iClientRet);
			}


		}
			
		public void ee()
		{
			cv(1);

		}

		public void ea()
		{
			cv(0);

		}

		public void ef()
		{
        
			cv(2);

		}
        
		public ipw61s ed()
		{
			ipw61s rval;

			rval = fFileMode;

			return rval;
		}
    
		public void r(ipw61s value)
		{
			fFileMode = ((value == null)?ipw61bp.d:value);
        
		}
    
		public ipw61s d9()
		{
			ipw61s rval;

			rval = fRemoteFile;

			return rval;
		}
    
		public void o(ipw61s value)
		{
			fRemoteFile = ((value == null)?ipw61bp.d:value);
        
		}
    
		public ipw61s eg()
		{
			ipw61s rval;

			rval = eo();

			return rval;
		}
    
		public void p(ipw61s value)
		{
			v(value);
        
		}
    
		public ipw61s ec()
		{
			ipw61s rval;

			rval = ei();

			return rval;
		}
    
		public void q(ipw61s value)
		{
			s(value);
        
		}
    
		public int eb()
		{
			int rval;

			rval = fDownloadMode;

			return rval;
		}
    
		/// <summary>
		/// Only 0 and 1 are accepted, mapping to dv(512) and dv(514). Other values throw code 202
		/// and leave fDownloadMode unchanged.
		/// </summary>
		public void cu(int value)
		{
			int v = value;

			switch(v)
			{
        
				case 0: dv(512); break;
        
				case 1: dv(514); break;
        
				default: 
				{ 
					throw new ipw61bn(202);
            
				}
			}
        
			fDownloadMode = value;
        
		}
    
		public bool d8()
		{
			bool rval;

			rval = (fCurrentlyPerforming == 0);

			return rval;
		}
    
        public void cv(int value)
		{
			this.Download(value);
			return;
		}
    
		private void Download(int iCmdCode)
		{
			if(iCmdCode == 0)
			{
				cy(); return;
            
			}
        
			ipw61g.d(((ipw61bp)this).s);
        
			try
			{
				// The check and the set both happen between ipw61g.d and ipw61g.c on s. A second
				// call while a transfer runs therefore fails with 305, "Busy performing current
				// action".
				if(fCurrentlyPerforming != 0)
				{
					throw new ipw61ai(305);
            
				}
            
				e6();
				fCurrentlyPerforming = iCmdCode;
            
			}
			finally
			{
				ipw61g.c(((ipw61bp)this).s);
			}
        
			ipw61bn lException = null;
        
			try
			{
				// Codes 306 and 307 are raised when l() or fRemoteFile has s() of 0. They go
				// through the catch below, so they reach the finally block's cleanup like any
				// other failure.
				if(l().s() == 0)
				{
					throw new ipw61ai(306);
            
				}
            
				if(fRemoteFile.s() == 0)
				{
					throw new ipw61ai(307);
            
				}
            
				fReplyBuffer.y();
				d7(ipw61bp.j);
				// Reset on every run so that cz treats replies as protocol text until a length is
				// parsed.
				fFileLength = -1;
            
				switch(iCmdCode)
				{
            
					// begin download to file
            
					case 1: 
					{
						kg(ipw61s.l(ipw61s.e(""), fRemoteFile), false);
                    
						d4(ipw61ew.b);

						if(base.f.k("D"))
						{
							d4(ipw61ew.b);
                        
						}
                    
						if(!base.f.k("C"))
						{
							throw new ipw61ai(9311, ipw61s.l(ipw61s.e("RCP protocol error. "), ((base.f.k(ipw61s.c(ipw61ew.oq)))? base.f: fReplyBuffer.w())));
						}
                    
						int rval1;
						int rval2;
                    
						// The length is the d slice starting one past x(' ') and ending at b(' ',
						// ...). Anything int.Parse rejects becomes 9311 with a fixed message.
						rval1 = base.f.x(' ') + 1;
						rval2 = base.f.b(' ', rval1);
                    
						try
						{
							fFileLength = int.Parse(base.f.d(rval1, rval2));
                        
						}
						catch(Exception)
						{
							throw new ipw61ai(9311, ipw61s.e("RCP protocol error. Invalid server response"));
                        
						}
                    
						try
						{
							// The output file is opened only after the length is parsed; an
							// IOException here becomes 304.
							fOutFile = new ipw61u(ipw61s.c(l()));
						}
						catch(System.IO.IOException)
						{
							throw new ipw61e5(304, ipw61s.l(ipw61s.l(ipw61s.e("Cannot write to file \""), l()), ipw61s.e("\".")));
                        
						}
                    
						d7(ipw61bp.b);
                    
						d5(ipw61ew.b);
						cj(true);
                    
						gk();
                    
						break;
                
					}
 
					// begin upload from file
                
					case 2: 
					{
						kg(ipw61s.l(ipw61s.e(""), fRemoteFile), false);
                    
						ipw61t fileToWrite = new ipw61t(ipw61s.c(base.g));
                    
						if(fileToWrite == null)
						{
							throw new ipw61e5(305, ipw61s.l(ipw61s.l(ipw61s.e("Could not open file \""), base.g), ipw61s.e("\".")));
                        
						}
                        
						d7(ipw61ew.b);
                    
						// The line is built from "C", fFileMode, a space, fileToWrite.l()
						// formatted by ipw61s.q, a space, fRemoteFile and ipw61bp.f. If f has s()
						// above 0 afterwards, a 9311 error is raised.
						d4(ipw61b2.t(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("C"), fFileMode), ipw61s.e(" ")), ipw61s.e(ipw61s.q((object)fileToWrite.l()))), ipw61s.e(" ")), fRemoteFile), ipw61bp.f)));
                        
						if(base.f.s() > 0)
						{
							throw new ipw61ai(9311, ipw61s.l(ipw61s.l(ipw61s.e("RCP protocol error. "), base.f), ipw61s.e(".")));
                        
						}
                                
						dp(1);
						ch(false);
                    
						break;
                
					}
            
				}
            
			}
			catch(ipw61bn e)
			{
				// Errors are handed to n instead of being thrown here. The finally block later
				// reads ((ipw61b6)this).a and rethrows it if set.
				n(e);

			}
			finally
			{
				if(base.o.s() > 0)
				{
					n(new ipw61ai(311, ipw61s.l(ipw61s.l(ipw61s.e("RCP protocol error. "), base.o), ipw61s.e("."))));

				}

				ipw61g.d(((ipw61bp)this).s);
            
				try
				{
					if(fOutFile != null)
					{
						try
						{
							fOutFile.w();
                        
						}
						catch(System.IO.IOException)
						{
							n(new ipw61e5(304, ipw61s.e("Cannot write to local file.")));
                        
						}
					}
                
					lException = ((ipw61b6)this).a;
                
					iz(false, false);
                
					// Cleared before the rethrow, so a failed transfer does not leave the object
					// busy.
					fCurrentlyPerforming = 0;
					f8();
                
					if(lException != null)
					{
						throw lException;
					} 
                
				}
				finally
				{
					ipw61g.c(((ipw61bp)this).s);
				}
			}
		}

		public override void dc(int param1, ipw61s param2)
		{
			if(fOutFileSync != null)
			{
				    fOutFileSync.b1(param1, param2);
			}
		}
    
		public override void db(ipw61s param1, int param2, ipw61s param3, ipw61s param4)
		{
			if(fOutFileSync != null)
			{
				    fOutFileSync.b1(param1, param2, param3);
			}
		}
    
		public override void dd(int param1, ipw61s param2)
		{
			if(fOutFileSync != null) 
			{
				if((object)((ipw61b6)this).f != null)
				{
					fOutFileSync.b2(param1, param2);
				}
			}
		}
    
		public override void cz(byte[] param1, bool param2)
		{
			// While fFileLength is -1, data is treated as protocol text and goes to the base.
			if(fFileLength == -1)
			{
				base.cz(param1, param2);
			}
			else
			{
				try
				{
					fOutFile.l(param1);
				}
				catch(System.IO.IOException)
				{
					n(new ipw61e5(304, ipw61s.e("Cannot write to file.")));
                
					try
					{
						iz(false, false);
					}
					catch(ipw61bn)
					{
                    
					}
                
					return;
                
				}
            
				// Each chunk counts down the expected bytes. With 1000 expected, chunks of 600 and
				// 400 leave 400 and then 0. At 0 or below, d5 and ch run with their errors
				// ignored.
				fFileLength -= param1.Length;
            
				if(fFileLength <= 0)
				{
					try
					{
						d5(ipw61ew.b);
					}
					catch(ipw61bn)
					{
                    
					}
					try
					{
						ch(false);
					}
					catch(ipw61bn)
					{
                    
					}
				}
			}
		}
    
		public override void cp(byte[] param1, bool param2)
		{
			// Replies collect here so that case 1 can quote them in its 9311 error.
			fReplyBuffer.v(param1);
		}
	}
}
