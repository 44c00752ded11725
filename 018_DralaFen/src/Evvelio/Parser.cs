/*
 * Turns a stream of received bytes into InfoBlock objects with a state machine. An ESC byte starts
 * a block and the next byte picks its type. Variable-length types then read two length bytes.
 * Payload bytes follow, where an ESC is sent doubled. Every finished block is raised through
 * InfoBlockAvailable, and the state returns to waiting for ESC. crtIB and state persist between
 * ProcessData calls, so a block may span several reads.
 */
using System;

namespace DralaFen.Evvelio
{
	internal class Parser
	{
		public event Action<InfoBlock> InfoBlockAvailable;

		public Parser()
		{
			state = State.IBStart;
		}

		public State Reset()
		{
			state = State.IBStart;
			crtIB = null;
			return state;
		}

		public void ProcessData(byte[] data)	// new received data	
		{
			if(data == null)
				return;

			foreach(byte b in data)
			{
				switch(state)
				{
					case State.IBStart:
						state = IBStart(b);
						break;
					case State.IBValidation:
						state = IBValidation(b);
						break;
					case State.IBLength:
						state = IBLength(b);
						break;
					case State.IBDiscardEsc:
						state = IBDiscardESC(b);
						break;
					case State.IBData:
						state = IBProcess(b);
						break;
				}
			}

			// if we're inside an info block, wake up to check if we 
			// didn't have an ESC char inside an info block : example is the IB of cells count
			// == 0x1B that is transported unaltered ==> no ESC char doubling
			if(crtIB != null && state != State.IBLength)
				state = ProcessCompleteInfoBlock();
		}

		private State IBStart(byte b)
		{
			return b.IsEsc() ? State.IBValidation : State.IBStart;
		}

		private State IBValidation(byte b)
		{
			// A second ESC here leaves the state unchanged, so the next byte is again read as a
			// type.
			State next = state;
			if(!b.IsEsc())
			{
				crtIB = InfoBlock.Create((InfoBlock.InfoType)b);
				if(crtIB == null)
					return Reset();

				// A fixed-length block with no payload is complete at once and is raised right
				// away.
				if(crtIB.IsFixedLength)
					next = crtIB.HasData ? State.IBData : ProcessCompleteInfoBlock();
				else
					next = State.IBLength;
			}
			
			return next;
		}

		private State IBLength(byte b)
		{
			State next = state;
			if(crtIB.ProcessLengthByte(b))
				next = State.IBData;

			return next;
		}

		/// <summary>
		/// The preceding ESC was already stored. A second ESC is the doubled copy and is dropped.
		/// Any other byte means that ESC began a new block, so this byte is handled as its type.
		/// </summary>
		private State IBDiscardESC(byte b)
		{
			State next = State.IBData;

			if(!b.IsEsc())
				next = IBValidation(b);

			return next;
		}

		private State IBProcess(byte b)
		{
			State next = state;
			crtIB.Data.Add(b);
			// An ESC that fills the block ends it, so no doubled copy is waited for.
			next = b.IsEsc() && !crtIB.Complete ? State.IBDiscardEsc : ProcessCompleteInfoBlock();
			return next;
		}

		private State ProcessCompleteInfoBlock()
		{
			State next = state;
			if(crtIB.Complete)
			{
				if(InfoBlockAvailable != null)
					InfoBlockAvailable(crtIB);

				next = Reset();
			}

			return next;
		}

		private InfoBlock crtIB;
		private State state;
	}
}
