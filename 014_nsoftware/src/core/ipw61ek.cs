/*
 * Passes the events of its ipw61ew base on to the client object when that object is an ipw61bl.
 * The accessor pairs d9/o and d8/p map onto the base's eo/v and ei/s.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61ek : ipw61ew
	{
		private ipw61bl oper = null;

		// constructor
		public ipw61ek(object clientRet, object iSyncObject):
			base( iSyncObject)
		{
			if(clientRet is ipw61bl)
			{
				oper =(ipw61bl) clientRet;
			}

			try
			{
				// ipw61ef.cu makes the same dv(514) call for download mode 1. An ipw61bn thrown
				// here is ignored.
				dv(514);
			}
			catch(ipw61bn)
			{

			}

		}

		public ipw61s d8()
		{
			ipw61s rval;

			rval = ei();

			return rval;
		}


		public void p(ipw61s value)
		{
			// When d9() has s() of 0, setting p also sets o first, so both hold the same value
			// until o is set on its own.
			if(d9().s() == 0)
			{
                this.o(value);
			}
			s(value);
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

		public override void dc(int param1, ipw61s param2)
		{
			if(oper != null)
			{ 
				oper.aq(param1, param2);
			} 
		}

		public override void db(ipw61s param1, int param2, ipw61s param3, ipw61s param4)
		{
			if(oper != null) 
			{
				oper.aq(param1, param2, param3); 
			}
		}

		public override void dd(int param1, ipw61s param2)
		{
			// Forwarded only while the base field f is not null.
			if(oper != null && (object)((ipw61b6)this).f != null)
			{ 
				oper.ar(param1, param2);
			}
		}

		public override void co(byte[] param1, bool param2)
		{
			if(oper != null)
			{
				oper.ar(param1, param2);
			}
		}

		public override void cp(byte[] param1, bool param2)
		{
			if(oper != null)
			{
				oper.aq(param1, param2);
			}
		}

		public override void de(ipw61bn param1)
		{
			if(oper != null) 
			{ 
				oper.@as(param1.b(), param1.da()); 
			}
		}
	}
}
