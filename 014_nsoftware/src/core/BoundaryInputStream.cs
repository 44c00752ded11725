/*
 * Wraps another stream and returns its bytes in segments that stop at each occurrence of a
 * boundary byte sequence, returning -2 where the boundary sits and then stepping past it. Unread
 * bytes sit in buffer between position and end. FindBoundary records the next boundary offset and
 * scanLimit, which is one past the last offset where a whole boundary still fits. u and v stop at
 * that offset, or call Refill or Grow and then FindBoundary when data runs short. Once the inner
 * stream ends, boundaries are no longer reported and the buffered rest is returned.
 */
using System.IO;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Class to monitor input stream for a Multipart boundary.
	/// </summary>
	internal class BoundaryInputStream : nsoftware.core.j2cs.ipw61q
	{
		private nsoftware.core.j2cs.ipw61q inner = null;
		private bool moreInput;
		private byte[] boundary;
		private int bufferSize;
		private int totalRead;
		private int position = 0;
		/// <summary>
		/// Buffer offset where u and v return -2, or end + 1 when the search result was -1, which
		/// lies past every buffered byte.
		/// </summary>
		private int boundaryPosition;
		private int scanLimit;
		private int end;
		private byte[] buffer;
		/// <summary>
		/// Set when Refill or Grow catches an IOException; u and v throw it on their next call.
		/// </summary>
		internal System.IO.IOException error = null;

		/// <summary>Reads input up to each occurrence of boundary (see SetBoundary).</summary>
		internal BoundaryInputStream(nsoftware.core.j2cs.ipw61q input, byte[] boundary)
		{
			this.inner = input;
			this.bufferSize = 20000;
			this.buffer = new byte[this.bufferSize];
			this.moreInput = true;
			this.SetBoundary(boundary);
		}

		private void FindBoundary()
		{
			// With end 20000 and a 40-byte boundary, scanLimit is 19961; a boundary starting at or
			// after it could be cut off by the end of the buffered data.
			this.scanLimit = this.end - this.boundary.Length + 1;
			int found = ipw61j.q(this.buffer, this.boundary, this.position, this.end);
			this.boundaryPosition = found != -1 ? found : (this.end + 1);
		}

		internal void SetBoundary(byte[] value)
		{
			this.boundary = value;
			// Fewer than value.Length unread bytes cannot hold a whole boundary, so more input is
			// pulled in before the first search.
			if ((this.position + value.Length) > this.end)
			{
				this.Refill();
			}
			this.FindBoundary();
		}

		private void Refill()
		{
			// With position 15000 and end 20000, remaining is 5000. Position resets to 0, and
			// inner.v is passed offset 5000 and length bufferSize - 5000, so end becomes 5000 +
			// count.
			int remaining = this.end - this.position;
			ipw61v.b(this.buffer, this.position, this.buffer, 0, remaining);
			this.scanLimit -= this.position;
			this.position = 0;
			try
			{
				int count = this.inner.v(this.buffer, remaining, this.bufferSize - remaining);
				// A -1 from inner clears moreInput and counts as zero bytes, so end stays at
				// remaining.
				if (!(this.moreInput = (count != -1)))
				{
					count = 0;
				}
				this.end = remaining + count;
				this.totalRead += count;
			}
			catch (IOException ex)
			{
				this.error = ex;
			}
		}

		private void Grow(int size)
		{
			// Same as Refill, but with a new buffer of the given size, so v can return a request
			// longer than the old buffer.
			int remaining = this.end - this.position;
			byte[] oldBuffer = this.buffer;
			this.buffer = new byte[size];
			this.bufferSize = size;
			ipw61v.b(oldBuffer, this.position, this.buffer, 0, remaining);
			this.position = 0;
			try
			{
				int count = this.inner.v(this.buffer, remaining, size - remaining);
				if (!(this.moreInput = (count != -1)))
				{
					count = 0;
				}
				this.end = remaining + count;
				this.totalRead += count;
			}
			catch (IOException ex)
			{
				this.error = ex;
			}
		}

		public override int u()
		{
			if (this.error != null)
			{
				throw this.error;
			}
			int result;
			if (!this.moreInput)
			{
				result = ((this.position >= this.end) ? -1 : this.buffer[this.position++]);
			}
			else
				if (this.position == this.boundaryPosition)
				{
					this.position += this.boundary.Length;
					this.FindBoundary();
					result = -2;
				}
				else
					if (this.position == this.scanLimit)
					{
						// At scanLimit a boundary may be split across reads, so the buffer is
						// refilled and searched again before the call repeats.
						this.Refill();
						this.FindBoundary();
						result = this.u();
					}
					else
					{
						result = this.buffer[this.position++];
					}
			return result;
		}

		public override int v(byte[] target, int offset, int length)
		{
			if (this.error != null)
			{
				throw this.error;
			}
			int result;
			if (!this.moreInput)
			{
				// After the input ends, v returns the smaller of length and the unread count, and
				// -1 when nothing is left.
				result = ((length >= (this.end - this.position)) ? (this.end - this.position) : length);
				if (result == 0)
				{
					result = -1;
				}
				else
				{
					ipw61v.b(this.buffer, this.position, target, offset, result);
					this.position += result;
				}
			}
			else
				if (this.position == this.boundaryPosition)
				{
					this.position += this.boundary.Length;
					this.FindBoundary();
					result = -2;
				}
				else
					if (((this.position + length) >= this.boundaryPosition) && (this.boundaryPosition < this.end))
					{
						int count = this.boundaryPosition - this.position;
						ipw61v.b(this.buffer, this.position, target, offset, count);
						this.position = this.boundaryPosition;
						result = count;
					}
					else
						if ((this.position + length + this.boundary.Length) > this.end)
						{
							// A request for 30000 bytes with a 40-byte boundary grows the buffer
							// to 30040, so the search can see a boundary right after the requested
							// bytes.
							this.Grow(length + this.boundary.Length);
							this.FindBoundary();
							result = this.v(target, offset, length);
						}
						else
							if ((this.position + length) > this.scanLimit)
							{
								this.Refill();
								this.FindBoundary();
								result = this.v(target, offset, length);
							}
							else
							{
								ipw61v.b(this.buffer, this.position, target, offset, length);
								this.position += length;
								result = length;
							}
			return result;
		}

		internal ipw61s ReadToEnd(nsoftware.core.ipw61b2 decoder)
		{
			byte[] chunk = new byte[20000];
			ipw61j collected = new ipw61j();
			try
			{
				int count;
				while ((count = this.a(chunk)) >= 0)
				{
					collected.e(chunk, 0, count);
				}
				return decoder.l(collected.ab());
			}
			catch (IOException ex)
			{
				throw new ipw61bn(ex);
			}
		}

		internal long GetBytesConsumed()
		{
			// With totalRead 50000, end 20000 and position 12000, consumed is 50000 - 8000 =
			// 42000.
			long consumed = this.totalRead - (this.end - this.position);
			return consumed;
		}

		internal bool SkipToBoundary()
		{
			byte[] chunk = new byte[20000];
			int count;
			try
			{
				do
				{
				}
				while ((count = this.a(chunk)) >= 0);
			}
			catch (IOException)
			{
				throw new nsoftware.core.ipw61e5(305, ipw61s.e(@"Could not read file."));
			}
			// The loop stops on any negative result; only -2, the value u and v give at a
			// boundary, counts as found.
			bool foundBoundary = (count == -2);
			return foundBoundary;
		}

		public override void w()
		{
			this.inner.w();
		}

	} /* End of BoundaryInputStream */
}
