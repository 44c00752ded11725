/*
 * Keeps auto power-off from triggering: a background thread resets AppManager's counter every
 * three seconds while On calls outnumber Off calls.
 */
using System.Threading;
using Pronto;

namespace QuaneRexSSViewer
{
	public class KeepAwake
	{
		AppManager	AppManager;
		int			Count;
		Thread		KeepAwakeThread;
		
		AutoResetEvent DoneEvent;
		
		public KeepAwake(AppManager appManager)
		{
			AppManager = appManager;
			
			DoneEvent = new AutoResetEvent (false);
		}
		
		private void Run ()
		{
			// WaitOne returns false each time 3000 ms pass unsignalled, so the loop keeps
			// resetting; Off's Set ends it.
			while (!DoneEvent.WaitOne (3000, false))
				if (AppManager != null)
					AppManager.AutoPowerOff_ResetCounter ();
		}
		
		public void On ()
		{
			if (Count == 0 && KeepAwakeThread == null)
			{
				KeepAwakeThread = new Thread (new ThreadStart (Run));
				
				KeepAwakeThread.Start ();
			}
				
			Count += 1;
		}
		
		public void Off ()
		{
			Count -= 1;
			
			if (Count <= 0)
			{
				if (DoneEvent != null && KeepAwakeThread != null)
					DoneEvent.Set ();
		
				if (KeepAwakeThread != null)
					KeepAwakeThread.Join ();

				KeepAwakeThread = null;

				// Clamps surplus Off calls so the next On restarts the thread.
				Count = 0;
			}
		}
	}
}
