using System;

namespace nsoftware.BribeNex
{
    /// <summary>
    ///  The event arguments of Mime.OnProgress.
    /// </summary>
    ///<remarks>
    ///  This event fires during a Mime operation to provide progress information.
    /// </remarks>
    public class MimeProgressEventArgs : System.EventArgs
    {

        /// <summary>
        /// The value is set by the component before the handler runs; callers only read it.
        /// </summary>
        internal int _PercentDone;
        /// <summary>
        ///  Percent of operation completed.
        /// </summary>
        ///<remarks>
        ///  This parameter shows the percent completion of the part currently being decoded or encoded. The event
        ///  value is between 0 and 100.
        /// </remarks>
		public int PercentDone 
		{
            get 
			{
				// The value lies between 0 and 100 and applies to the current part, not to the
				// whole message.
				int x = _PercentDone;
                return x;
            }
        }
    }
}
