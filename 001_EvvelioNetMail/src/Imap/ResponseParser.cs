using System;
using System.IO;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>
    /// Reads the responses to one command. The base class records how the command ended (tagged
    /// OK, NO/BAD, or a "+" continuation); command classes override ParseResponse for the untagged
    /// data they collect and hand the rest on to it.
    /// </summary>
    internal class ResponseParser
    {
        public event OnCommandCompleted CommandCompleted;

        public ResponseParser()
        {
            Status = CompletionStatus.None;
            Completed = false;
            IncludeLiterals = true;
            BytesTransfered = 0;
        }

        /// <summary>When false, literals are written to GetStream() instead of into the response text.</summary>
        public bool IncludeLiterals { get; protected set; }

        public virtual bool WriteToFile { get { return false; } }

        public int BytesTransfered { get; set; }

        public CompletionStatus Status { get; private set; }

        public string Message { get; private set; }

        public bool Completed { get; private set; }

        public Exception InnerException { get; private set; }

        public bool CompletedOK
        {
            get { return Completed && (Status == CompletionStatus.Ok || Status == CompletionStatus.Continue); }
        }

        internal void OnCommandCompleted()
        {
            Completed = true;
            if (CommandCompleted != null)
                CommandCompleted(this, new CommandCompletionEventArgs { Result = Status });
        }

        internal void OnTimeout()
        {
            Status = CompletionStatus.Timeout;
            Message = "Time out";
            OnCommandCompleted();
        }

        internal void OnConnectionError(Exception ex)
        {
            Status = CompletionStatus.ConnectionError;
            Message = ex.Message;
            InnerException = ex;
            OnCommandCompleted();
        }

        internal virtual Stream GetStream()
        {
            return null;
        }

        /// <summary>Returns true when the response was taken.</summary>
        internal virtual bool ParseResponse(Response response)
        {
            switch (response.Type)
            {
                case Response.ResponseType.TAGGED:
                    Status = response.Status == Response.ResponseStatus.Ok ? CompletionStatus.Ok : CompletionStatus.Error;
                    Message = response.Id + " " + response.Message;
                    OnCommandCompleted();
                    return true;
                case Response.ResponseType.COMMAND_CONTINUATION:
                    Status = CompletionStatus.Continue;
                    Message = response.Message;
                    OnCommandCompleted();
                    return true;
                default:
                    return false;
            }
        }
    }
}
