using System;
using System.ComponentModel;

namespace nsoftware.BribeNex
{
    /// <summary>
    ///  The event arguments of Mx.OnError.
    /// </summary>
    ///<remarks>
    ///  The component uses this event to provide notification of errors during resolution of mx
    ///  records for the specified domain name. The error event is fired with the <i>ErrorCode</i>
    ///  parameter specifying the type of error that has occurred, and the <i>Description</i> of the
    ///  error.
    /// </remarks>
    public class MxErrorEventArgs : System.EventArgs
    {

        /// <summary>
        /// These fields are filled by the component before the event is raised; handlers only read
        /// them.
        /// </summary>
        internal int _ErrorCode;
        /// <summary>
        ///  The error code.
        /// </summary>
        ///<remarks>
        ///  This is the error code associated with the failure.
        /// </remarks>
		public int ErrorCode 
		{
            get 
			{
				// The code is passed through exactly as the component supplies it.
				int x = _ErrorCode;
                return x;
            }
        }
        
        /// <summary>
        /// This description goes with ErrorCode from the same failure.
        /// </summary>
        internal string _Description;
        /// <summary>
        ///  A textual description of the error.
        /// </summary>
        ///<remarks>
        ///  This is the description of the failure.
        /// </remarks>
		public string Description 
		{
            get 
			{
				string x = _Description;
                return x;
            }
        }
    }
}
