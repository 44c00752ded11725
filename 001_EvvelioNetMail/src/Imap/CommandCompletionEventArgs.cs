/*
 * Event data carrying a CompletionStatus Result, which starts at that type's default and can only
 * be set from within this assembly.
 */
using System;

namespace Evvelio.Net.Mail
{
    public sealed class CommandCompletionEventArgs : EventArgs
    {
        #region Method: CommandCompletionEventArgs constructor

        public CommandCompletionEventArgs()
        {
        }

        #endregion

        public CompletionStatus Result { get; internal set; }
    }
}
