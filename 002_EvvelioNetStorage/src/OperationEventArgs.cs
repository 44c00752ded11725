/*
 * Event data for storage operations. The base carries the Operation, and the error variant adds an
 * error code and a message, which start as Error.NoError and an empty string.
 */
namespace Evvelio.Net.Storage
{
    using System;

    public class OperationEventArgs : EventArgs
    {
        public Operation Operation { get; set; }
    }

    public class OperationErrorEventArgs : OperationEventArgs
    {
        public OperationErrorEventArgs()
        {
            this.Error = Error.NoError;
            this.Message = String.Empty;
        }
        
        public Error Error { get; set; }

        public String Message { get; set; }

        public override string ToString()
        {
            return String.Format("Error: {0}\nmessage: {1}", this.Error, this.Message);
        }
    }
}
