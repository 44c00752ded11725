namespace Evvelio.Net.Mail.Imap
{
    /// <summary>State of the connection to the IMAP server.</summary>
    public enum ConnectionState
    {
        Idle,
        Connected,
        /// <summary>The same state as Connected: connected, whether or not logged in.</summary>
        NonAuthenticated = Connected
    }

    public delegate void OnConnectionChanged(object sender, ConnectionChangeEventArgs args);

    public delegate void OnDataTrace(object sender, DataTraceEventArgs args);

    internal delegate void OnMailboxRenamed(object sender, MailboxRenameEventArgs args);
}
