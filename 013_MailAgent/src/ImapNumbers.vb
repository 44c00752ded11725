''' <summary>
''' The numbers the agent reads IMAP flags and mailbox attributes by. A flag travels from the client
''' as a number (SetFlagsForMessage) and is cast to Evvelio.Net.Mail.Imap.Flags, so the values are
''' that enum's; Noselect is the value of Evvelio.Net.Mail.Imap.Mailbox.MailboxFlags.NoSelect.
''' </summary>
Public Enum ImapFlagsNumericChars As Byte
    Seen = 1
    Flagged = 4
End Enum

Public Enum MailboxAttributes
    Noselect = 2
End Enum
