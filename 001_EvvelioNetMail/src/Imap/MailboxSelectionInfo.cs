namespace Evvelio.Net.Mail.Imap
{
	/// <summary>
	/// Stores information about the current mailbox that was selected.
	/// </summary>
	public class MailboxSelectionInfo
	{
		public MailboxSelectionInfo()
		{
			this.Recent = 0;
			this.MessageCount = 0;
			this.Unseen = 0;
			this.HasUnseen = false;
			this.Flags = Evvelio.Net.Mail.Imap.Flags.None;
			this.PermanentFlags = this.Flags;
			this.NextUID = 0;
			this.HasNextUID = false;
			this.UIDValidity = 0;
			this.HasUIDValidity = false;
		}

		#region Properties
		/// <summary>
		/// Public getter that returns the total number of messages available in the current mailbox.
		/// </summary>
		public int MessageCount { get; internal set; }

		/// <summary>
		/// Public getter that returns the number of recent messages in the current mailbox.
		/// </summary>
		public int Recent { get; internal set; }

		/// <summary>
		/// Public getter that returns the number of unseen messages in the current mailbox.
		/// </summary>
		public int Unseen { get; internal set; }

		/// <summary>
		/// Boolean type that indicates if the mailbox has unseen messages.
		/// </summary>
		public bool HasUnseen { get; internal set; }

		/// <summary>
		/// Public getter that returns the the available mailbox flags.
		/// </summary>
		public Flags Flags { get; internal set; }

		/// <summary>
		/// Public getter that returns the customized mailbox flags.
		/// </summary>
		public Flags PermanentFlags { get; internal set; }

		/// <summary>
		/// Public getter that returns the next UID this session can use for uniquely
		/// indetifying this mailbox.
		/// </summary>
		public int NextUID { get; internal set; }

		/// <summary>
		/// Boolean type that indicates if the mailbox has a NextUID.
		/// </summary>
		public bool HasNextUID { get; internal set; }

		/// <summary>
		/// Public getter that returns the unique indentifier for this instance.
		/// </summary>
		public int UIDValidity { get; internal set; }

		/// <summary>
		/// Boolean type that indicates if the mailbox has a UIDValidity.
		/// </summary>
		public bool HasUIDValidity { get; internal set; }
		#endregion

		public override string ToString()
		{
			return string.Format( "C:{0} R:{1} F:{2}", MessageCount, Recent, Flags );
		} // ToString
	} // class MailboxSelectionInfo
} // namespace Evvelio.Net.Mail.Imap
