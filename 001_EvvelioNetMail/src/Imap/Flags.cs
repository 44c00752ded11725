using System;

namespace Evvelio.Net.Mail.Imap
{
    /// <summary>Message flags (system flags of RFC 3501 and the "Forwarded" keyword).</summary>
    [Flags]
    public enum Flags
    {
        None = 0,
        Seen = 1,
        Answered = 2,
        Flagged = 4,
        Deleted = 8,
        Draft = 16,
        Recent = 32,
        Forwarded = 64
    }
}
