/*
 * Passes every read through to an inner stream while adding each result to bytesRead. When enough
 * bytes have arrived since the last report, ReportProgress maps the count onto the
 * startPercent–endPercent range. It passes that value to owner.dj, between ipw61g.d and ipw61g.c
 * on syncRoot.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	/// <summary>
	/// Input stream wrapper that reports read progress to its owner.
	/// </summary>
	internal class ProgressInputStream : nsoftware.core.j2cs.ipw61q
	{
		private nsoftware.core.j2cs.ipw61q inner = null;
		private long totalLength;
		private int startPercent;
		private int endPercent;
		private long bytesRead = (long)0;
		private long lastReported = (long)0;
		private long reportInterval;
		private Object syncRoot;
		private nsoftware.core.ipw61i owner;

		/// <summary>
		/// Passes input through and reports progress to owner, from startPercent to endPercent over
		/// totalLength bytes, at most once per percent.
		/// </summary>
		internal ProgressInputStream(nsoftware.core.j2cs.ipw61q input, long totalLength, int startPercent, int endPercent, nsoftware.core.ipw61i owner, Object syncRoot)
		{
			this.inner = input;
			// A zero or negative length becomes 1, which keeps the division in ReportProgress from
			// dividing by zero.
			this.totalLength = totalLength > 0 ? totalLength : 1;
			this.startPercent = startPercent;
			this.endPercent = endPercent;
			this.owner = owner;
			this.syncRoot = syncRoot;
			// For totalLength 50000 the interval is 500, so a report needs more than 500 bytes
			// since the last one.
			this.reportInterval = this.totalLength / 100;
		}

		private void ReportProgress(int count)
		{
			this.bytesRead += (long)count;
			if ((this.bytesRead - this.lastReported) > this.reportInterval)
			{
				ipw61g.d(this.syncRoot);
				try
				{
					// With startPercent 10, endPercent 90 and 25000 of 50000 bytes read, the value
					// is 10 + 25000 * 80 / 50000 = 50.
					this.owner.dj(this.startPercent + (int)(this.bytesRead * (long)(this.endPercent - this.startPercent) / this.totalLength));
					this.lastReported = this.bytesRead;
				}
				finally
				{
					ipw61g.c(this.syncRoot);
				}
			}
		}

		public override int u()
		{
			int value = this.inner.u();
			this.ReportProgress(1);
			return value;
		}

		public override int a(byte[] buffer)
		{
			int count = this.inner.a(buffer);
			this.ReportProgress(count);
			return count;
		}

		public override int v(byte[] buffer, int offset, int length)
		{
			int count = this.inner.v(buffer, offset, length);
			this.ReportProgress(count);
			return count;
		}

		public override long b(long count)
		{
			long skipped = base.b(count);
			this.bytesRead += count;
			return skipped;
		}

		public override void w()
		{
			this.inner.w();
		}

	} /* End of ProgressInputStream */
}
