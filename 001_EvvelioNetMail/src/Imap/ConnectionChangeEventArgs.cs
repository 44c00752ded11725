namespace Evvelio.Net.Mail.Imap
{
	using System;

	/// <summary>
	/// Stores the information to be used when firing the connection change event.
	/// </summary>
	public class ConnectionChangeEventArgs : EventArgs
	{
		public ConnectionState State { get; set; }
	}
}
