/*
 * Filter whose t method decides acceptance from the name tested against ".queued"; directory is
 * ignored.
 */
using nsoftware.core.j2cs;
namespace nsoftware.core
{
	internal class QueuedFileFilter : nsoftware.core.j2cs.ipw61j
	{
		public bool t(nsoftware.core.j2cs.ipw61t directory, nsoftware.core.j2cs.ipw61s name)
		{
			bool accepted = name.f(".queued");
			return accepted;
		}

		public QueuedFileFilter()
		{
		}
	}
}
