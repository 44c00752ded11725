/*
 * Models one device information block: a type byte, the payload length it expects and the payload
 * bytes collected so far. Create looks the type up in a fixed table to get its length.
 * Variable-length types start at -1 and receive their real length from two later bytes through
 * ProcessLengthByte. Complete compares the collected byte count with that length.
 */
using System.Collections.Generic;

namespace DralaFen.Evvelio
{
	public class InfoBlock
	{
		public enum InfoType : byte { CELL_CNT = 0x01, VERSION = 0x05, DISP_KEYS = 0x24,
			SENS_KEYS_ALT = 0x22, SENS_KEYS = 0x27, BRL_KEYS = 0x33,
			JOY_KEYS = 0x34, DEV_ID = 0x84, SER_NO = 0x8A,
			TEXT_OUT = 0x02, DOTS_OUT = 0x03 }

		private struct ITL
		{
			public const int VARIABLE_LENGTH = -1;

			public InfoType Id;
			public int Length;
		}

		/// <summary>
		/// Only the types listed here can be created; for example VERSION and SENS_KEYS_ALT are
		/// declared in the enum but have no entry here.
		/// </summary>
		private static ITL[] InfoTypes = new ITL[]
		{
			new ITL{ Id = InfoType.CELL_CNT, Length = 1 },
			new ITL{ Id = InfoType.DEV_ID, Length = 16 },
			new ITL{ Id = InfoType.SER_NO, Length = 8 },
			new ITL{ Id = InfoType.BRL_KEYS, Length = 2 },
			new ITL{ Id = InfoType.DISP_KEYS, Length = 1},
			new ITL{ Id = InfoType.JOY_KEYS, Length = 1},
			new ITL{ Id = InfoType.SENS_KEYS, Length = 1},
			new ITL{ Id = InfoType.DOTS_OUT, Length = ITL.VARIABLE_LENGTH},
			new ITL{ Id = InfoType.TEXT_OUT, Length = ITL.VARIABLE_LENGTH }
		};

		private InfoBlock(ITL itl)
		{
			Id = itl.Id;
			Length = itl.Length;
		}

		/// <summary>
		/// Returns null for any type missing from InfoTypes, so callers must check the result.
		/// </summary>
		public static InfoBlock Create(InfoType Id)
		{
			InfoBlock ib = null;
			foreach(ITL itl in InfoTypes)
				if(itl.Id == Id)
				{
					ib = new InfoBlock(itl);
					break;
				}

			return ib;
		}

		/// <summary>
		/// Builds a big-endian length from two calls: the first byte sets the high part, the second
		/// ORs in the low part and returns true. For example 0x01 then 0x02 gives 258.
		/// </summary>
		public bool ProcessLengthByte(byte b)
		{
			bool finish = false;
			if(lengthPC == 0)
			{
				Length = 0;
				Length |= (b << 8);
				finish = false;
			}
			else
			{
				Length |= b;
				finish = true;
			}

			lengthPC++;
			return finish;
		}

		public InfoType Id { get; private set; }
		public int Length { get; private set; }

		public List<byte> Data = new List<byte>(100);
		private int lengthPC = 0;

		public bool IsFixedLength
		{
			get
			{
				return Length != ITL.VARIABLE_LENGTH;
			}
		}

		public bool HasData
		{
			get
			{
				return Length > 0;
			}
		}

		public bool Complete
		{
			get
			{
				// For a variable-length block still at -1 this stays false, since a count is never
				// negative.
				return Data.Count == Length;
			}
		}
	}
}
