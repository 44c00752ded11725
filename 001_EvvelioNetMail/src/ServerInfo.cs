namespace Evvelio.Net.Mail
{
    /// <summary>Where a mail server is and how the connection to it is secured.</summary>
    public class ServerInfo
    {
        public enum SecurityMode
        {
            /// <summary>Plain connection.</summary>
            None,
            /// <summary>TLS from the first byte (IMAPS, POP3S, SMTPS).</summary>
            Ssl,
            /// <summary>Plain connection upgraded by STARTTLS when the server offers it.</summary>
            STARTTLS
        }

        public string Host { get; set; }

        public int Port { get; set; }

        public SecurityMode Security { get; set; }
    }
}
