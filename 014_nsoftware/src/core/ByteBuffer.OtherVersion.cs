/*
 * Appends zero bytes, byte ranges, big-endian integers, zero-terminated ipw61s values and
 * tag-length records to one array, and reads integers and zero-terminated values back through a
 * separate position. Growth allocates exactly the needed size, so the array length always equals
 * the written length.
 */
using nsoftware.core.j2cs;
namespace nsoftware.core
{
	internal class ByteBuffer
	{
		private byte[] data;

		private int length = 0;

		private int position = 0;

		public static byte[] Empty = new byte[0];

		public ByteBuffer()
		{
			this.data = nsoftware.core.ByteBuffer.Empty;
		}

		public ByteBuffer(byte[] source)
		{
			// The array is 16 bytes shorter than source, and 16 is the source offset handed on
			// with it; a source under 16 bytes gives a negative size and throws.
			this.data = new byte[source.Length - 16];
			nsoftware.core.j2cs.ipw61v.b(source, 16, this.data, 0, this.data.Length);
			this.length = this.data.Length;
		}

		private void EnsureCapacity(int extra)
		{
			if (this.length + extra > this.data.Length)
			{
				byte[] old = this.data;
				this.data = new byte[this.length + extra];
				nsoftware.core.j2cs.ipw61v.b(old, 0, this.data, 0, this.length);
			}
		}

		public void WriteZero()
		{
			this.EnsureCapacity(1);
			byte[] buffer = this.data;
			int index;
			this.length = (index = this.length) + 1;
			buffer[index] = 0;
		}

		public void Write(byte[] source, int offset, int count)
		{
			this.EnsureCapacity(count);
			nsoftware.core.j2cs.ipw61v.b(source, offset, this.data, this.length, count);
			this.length += count;
		}

		public void WriteInt(int value, int size)
		{
			this.EnsureCapacity(size);
			nsoftware.core.ByteBuffer.PutInt(value, this.data, this.length, size);
			this.length += size;
		}

		public int ReadInt(int size)
		{
			// Position moves first, so the value comes from the size bytes just before the new
			// position.
			this.position += size;
			int value = nsoftware.core.ByteBuffer.GetInt(this.data, this.position - size, size);
			return value;
		}

		public void WriteLengthPrefixed(byte[] bytes)
		{
			// One byte holds the length: PutInt keeps only the low eight bits, so a 300-byte array
			// gets the prefix 44.
			this.WriteInt(bytes.Length, 1);
			this.Write(bytes, 0, bytes.Length);
		}

		public void WriteString(nsoftware.core.j2cs.ipw61s text)
		{
			this.Write(text.u(), 0, text.s());
			this.WriteZero();
		}

		public nsoftware.core.j2cs.ipw61s ReadString()
		{
			int start = this.position;
			nsoftware.core.j2cs.ipw61s result;

			int index;
			byte[] buffer;
			do
			{
				if (this.position >= this.data.Length)
				{
					break;
				}
				buffer = this.data;
				this.position = (index = this.position) + 1;
			}
			while (buffer[index] != 0);
			// The length leaves out the final consumed byte, the terminator: for a, b, 0 read from
			// start 0, position ends at 3 and the length is 2.
			result = new nsoftware.core.j2cs.ipw61s(this.data, start, this.position - start - 1);
			return result;
		}

		public void WriteTagged(int tag, byte[] bytes)
		{
			this.WriteInt(tag, 2);
			this.WriteInt(bytes.Length, 2);
			this.Write(bytes, 0, bytes.Length);
		}

		public byte[] GetBuffer()
		{
			byte[] buffer = this.data;
			return buffer;
		}

		internal static void PutInt(int value, byte[] target, int offset, int size)
		{
			// Fills from the last byte backwards, giving big-endian order: PutInt(258, t, 0, 2)
			// writes 1 to t[0] and 2 to t[1]; bits beyond size bytes are dropped.
			int index = offset + size - 1;
			while (index >= offset)
			{
				target[index] = System.Convert.ToByte(value & 255);
				index--;
				value >>= 8;
			}
		}

		internal static int GetInt(byte[] source, int offset, int size)
		{
			int value = 0;
			int index;
			for (index = offset; index < offset + size; index++)
			{
				value <<= 8;
				value += source[index] & 255;
			}
			int result = value;
			return result;
		}
	}
}
