/*
 * Holds at most one deferred call to an ipw61a9 component. Each setter records its arguments and a
 * state of 4, 7 or 5, which selects a0, i2 or k. callDirect() makes that call and resets state to
 * 0, which is what ready() tests. A second setter call before callDirect() replaces the first.
 */
using System;
using nsoftware.core.j2cs;

#pragma warning disable 162
#pragma warning disable 168
#pragma warning disable 219
#pragma warning disable 1591

namespace nsoftware.core {

	internal class PendingEvent
	{
      private ipw61a9 me;
      private int state = 0;
		private ipw61bn ex;
      private ipw61s data;
		private System.IAsyncResult aio = null;
		internal PendingEvent(ipw61a9 component)
		{
			me = component;
		}
		internal void setEvent(ipw61bn item)
		{
         state = 4;
			ex = item;
		}
		internal void setEvent(ipw61s value, ipw61bn item)
		{
         state = 7;
			data = value;
			ex = item;
		}
		internal void setExceptionEvent(ipw61bn item)
		{
         state = 5;
			ex = item;
		}
		internal void callDirect()
		{
			switch (state) {
			case 4:
				me.a0(ex);
				break;
			case 7:
				me.i2(data, ex);
				break;
			case 5:
				me.k(ex);
				break;
			}
         state = 0;
		}

		internal bool ready()
		{
			return state == 0;
		}

	}
}
