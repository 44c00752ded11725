/*
 * Forwards protocol callbacks from its base class ipw61dg to an owner of type ipw61y, passing each
 * state's fields to one of the owner's bk overloads. Nothing is forwarded when the owner is
 * another type. The constructor sets am to 1 and calls ce(true). Several callbacks split the
 * 64-bit state field zi into two ints. i passes two values by reference so the owner can change
 * them.
 */
namespace nsoftware.core {
	using nsoftware.core.j2cs;

	internal class ipw61ae : ipw61dg
	{
		private ipw61y sink;

		public ipw61ae(object owner, object context) : base(owner, context)
		{
			// The sink is set only for an ipw61y owner; otherwise every forwarding method below
			// returns without doing anything.
			if (owner is ipw61y)
			{
				this.sink = (ipw61y) owner;
			}

			this.am = 1;
			ce(true);
		}

		protected internal override ipw61s c9(ipw61en value)
		{
			ipw61s result = base.c9(value);
			return result;
		}

		public override void a7(byte[] data, int offset, ipw61s text, int length)
		{
			if (this.sink != null)
			{
				this.sink.bk(data, offset, text, length);
			}
		}

		public override void  a8(ipw61a state)
		{
			// The state is updated only when ipw61j.i accepts its zj against yx; otherwise it is
			// left unchanged.
			if (ipw61j.i(state.zj, this.yx))
			{
				state.zp = this.yy;
				state.zq = this.x;
				state.zo = this.y;
			}
		}

		public override void g(ipw61a state, bool[] flags)
		{
			if (this.sink != null)
			{
				// zi is split into its upper and lower 32 bits, so zi = 0x0000000500000007 is
				// passed as 5 and 7.
				this.sink.bk(state.zh, (int) (state.zi >> 32), (int) (state.zi & 0xFFFFFFFFL), state.zk, state.aq, state.zb, state.zc);
			}
		}

		public override void h(ipw61a state, bool[] flags)
		{
			if (this.sink != null)
			{
				this.sink.bk(state.zh, (int) (state.zi >> 32), (int) (state.zi & 0xFFFFFFFFL), state.zk, state.aq, state.zb, state.zc);
			}
		}

		public override void c8(int code, ipw61s text)
		{
			if (this.sink != null)
			{
				this.sink.bk(code, text);
			}
		}

		public override void bd(ipw61a state, bool[] flags)
		{
			if (this.sink != null)
			{
				this.sink.bk(state.t, state.zb, state.zc, state.@as.b(), state.@as.da(), flags);
			}
		}

		public override void i(ipw61a state)
		{
			if (this.sink != null)
			{
				int[] firstValue;
				int[] secondValue;
				ipw61s description;
				int[] holder = new int[]{
					state.aa
				};
				firstValue = holder;
				holder = new int[]{
					state.z
				};
				secondValue = holder;
				// The description is computed from z before the sink gets the chance to change z.
				description = ipw61dg.c0(state.z);
				this.sink.bk(state.y, state.k(), state.ab, state.zk, state.aq, state.zb, state.zc, firstValue, secondValue, description);
				state.aa = firstValue[0];
				state.z = secondValue[0];
			}
		}

		public override void j(ipw61a state)
		{
			if (this.sink != null)
			{
				this.sink.bk(state.y, state.k(), state.ab, state.zk, state.aq, state.zb, state.zc, state.aa, state.z, ipw61dg.c0(state.z));
			}
		}

		public override void k(ipw61a state)
		{
			if (this.sink != null)
			{
				this.sink.bk(state.y, state.k(), state.ab, state.zk, state.aq, state.d(), state.g(), state.zb, state.zc);
			}
		}

		public override void be(ipw61a state, bool[] flags)
		{
			if (this.sink != null)
			{
				this.sink.bk(state.zh, (int) (state.zi >> 32), (int) (state.zi & 0xFFFFFFFFL), state.zk, state.aq, state.zb, state.zc, flags);
			}
		}

		public override void bf(ipw61a state, bool[] flags)
		{
			if (this.sink != null)
			{
				this.sink.bk(state.zh, (int) (state.zi >> 32), (int) (state.zi & 0xFFFFFFFFL), state.zk, state.aq, state.zb, state.zc, flags);
			}
		}
	}
}
