using System.IO;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Input stream wrapper that stops after a given number of bytes.
	/// </summary>
	internal class LimitedInputStream : nsoftware.core.j2cs.ipw61q
	{
		private nsoftware.core.j2cs.ipw61q inner = null;
		private long remaining;
		private IOException error = null;

		/// <summary>Reads length bytes of input after skipping offset bytes (length -1: to the end).</summary>
		internal LimitedInputStream(nsoftware.core.j2cs.ipw61q input, long offset, long length)
		{
			this.inner = input;
			try
			{
				while (offset > 0 && input.u() != -1) offset--;
			}
			catch (IOException ex)
			{
				this.error = ex;
			}
			this.remaining = length;
		}

		public override int v(byte[] buffer, int offset, int length)
		{
			if ((offset + length) > buffer.Length)
			{
				length = buffer.Length - offset;
			}
			int count = 0;
			int value;
			for (; count < length; count++)
			{
				value = this.u();
				if (value == -1)
				{
					break;
				}
				buffer[offset++] = (byte)value;
			}
			int result = count;
			return result;
		}

		public override int u()
		{
			if (this.error != null)
			{
				throw this.error;
			}
			int value;
			if (this.remaining == (long)( - 1))
			{
				value = this.inner.u();
			}
			else
				if (this.remaining > 0)
				{
					this.remaining--;
					value = this.inner.u();
				}
				else
				{
					value = -1;
				}
			return value;
		}

		public override void w()
		{
			this.inner.w();
		}

	} /* End of LimitedInputStream */
}
