/*
 * Passes the events of its ipw61ew base on to the client object when that object is an ipw61bq,
 * and drops them otherwise. The accessor pairs d9/o and d8/p map straight onto the base's eo/v and
 * ei/s.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61a3 : ipw61ew
	{
		private ipw61bq oper = null;

		public ipw61a3(object clientRet, object iSyncObject):
			base( iSyncObject)
		{
			if(clientRet is ipw61bq)
			{
				oper =(ipw61bq) clientRet;
			}

			try
			{
				// ipw61ef.cu makes the same dv(512) call for download mode 0. Any ipw61bn thrown
				// here is swallowed, so it does not abort construction.
				dv(512);
			}
			catch(ipw61bn)
			{

			}
		}

		public ipw61s d9()
		{
			ipw61s rval;

			rval = eo();

			return rval;
		}


		public void o(ipw61s value)
		{
			v(value);
		}

		public ipw61s d8()
		{
			ipw61s rval;

			rval = ei();

			return rval;
		}


		public void p(ipw61s value)
		{
			s(value);
		}

		public override void dc(int param1, ipw61s param2)
		{
			if(oper != null) 
			{ 
				oper.a(param1, param2); 
			}
		}

		/// <summary>
		/// Only the first three arguments are passed on; param4 is dropped.
		/// </summary>
		public override void db(ipw61s param1, int param2, ipw61s param3, ipw61s param4)
		{
			if(oper != null) 
			{ 
				oper.a(param1, param2, param3); 
			}
		}

		public override void dd(int param1, ipw61s param2)
		{
			// Forwarded only while the base field f, read through ipw61b6, is not null.
			if(oper != null  && (object)((ipw61b6)this).f  != null) 
			{ 
				oper.b(param1, param2); 
			}
		}

		public override void co(byte[] param1, bool param2)
		{
			if(oper != null)
			{
				oper.b(param1, param2);
			}
		}

		public override void cp(byte[] param1, bool param2)
		{
			if(oper != null)
			{
				oper.a(param1, param2);
			}
		}

		public override void de(ipw61bn param1)
		{
			if(oper != null) 
			{ 
				oper.c(param1.b(), param1.da()); 
			}
		}
	}
}
