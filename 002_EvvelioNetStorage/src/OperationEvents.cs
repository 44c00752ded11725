namespace Evvelio.Net.Storage
{
    public class OperationProgressEventArgs : OperationEventArgs
    {
        /// <summary>
        /// The percent of the transfered size
        /// </summary>
        public int Percent { get; set; }
        /// <summary>
        /// The total byte count
        /// </summary>
        public long TotalBytes { get; set; }
        /// <summary>
        /// The bytes transfered
        /// </summary>
        public long Bytes { get; set; }
        /// <summary>
        /// Cancel
        /// </summary>
        public bool Cancel { get; set; }
    }
    /// <summary>
    /// Shared cancel flag between the UI-side progress callback and the transfer loop on the worker
    /// thread.
    /// </summary>
    internal class OperationControl
    {
        private bool cancel;
        public OperationControl()
        {
            cancel = false;
        }
        public bool Cancel
        {
            get 
            {
                return cancel;
            }
            set
            {
                // Only the setter locks; the getter reads the field without the lock.
                lock (this)
                {
                    cancel = value;
                }
            }
        }
    }

    public class OperationEntryEventArgs : OperationEventArgs
    {
        /// <summary>
        /// The entry the operation was performed on
        /// </summary>
        public Entry Entry { get; set; }
    }
}
