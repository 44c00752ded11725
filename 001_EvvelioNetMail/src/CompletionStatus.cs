namespace Evvelio.Net.Mail
{
    /// <summary>How a command sent to an IMAP or POP server ended.</summary>
    public enum CompletionStatus
    {
        None,
        Ok,
        Error,
        /// <summary>The server asks for more data (IMAP "+" continuation).</summary>
        Continue,
        Timeout,
        ConnectionError
    }

    public delegate void OnCommandCompleted(object sender, CommandCompletionEventArgs args);
}
