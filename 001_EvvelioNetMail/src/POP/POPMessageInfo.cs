/*
 * Holds header values for one POP message: single-valued fields as strings, address-like fields as
 * string arrays. The setters are internal, so only code in this assembly fills them and outside
 * callers can only read them.
 */
namespace Evvelio.Net.Mail.POP
{
	public class POPMessageInfo
	{

		#region Properties

		/// <summary>
		/// Every property stays null until code in the assembly assigns it.
		/// </summary>
		public string Message
		{
			get;
			internal set;
		}

		public string Date
		{
			get;
			internal set;
		}

		public string Subject
		{
			get;
			internal set;
		}

		public string[] From
		{
			get;
			internal set;
		}

		public string[] Sender
		{
			get;
			internal set;
		}

		public string[] ReplyTo
		{
			get;
			internal set;
		}

		public string[] To
		{
			get;
			internal set;
		}

		public string[] CC
		{
			get;
			internal set;
		}

		public string[] BCC
		{
			get;
			internal set;
		}

		public string MessageID
		{
			get;
			internal set;
		}

		public string[] InReplyTo
		{
			get;
			internal set;
		}

		#endregion

	}
}
