namespace Evvelio.Net.Mail.Imap
{
	/// <summary>
	/// Class that allows IMAP users to send commands that are only available when it comes to authentication.
	/// </summary>
	internal sealed class ConnectedState : ServerState
	{

		public override string StartTLS()
		{
			return "STARTTLS";
		}

		public override string Authenticate()
		{
			ThrowHelper.NotImplemented();

			// this solution should be OK, because ThrowHelper.NotImplemented() is a noreturn, static method,
			// so it actually never returns, but the compiler doesn't know this
			return null;
		}

		public override string Login(string username, string password)
		{
			if (string.IsNullOrEmpty(username))
				ThrowHelper.ArgumentNull("username");

			if (string.IsNullOrEmpty(password))
				ThrowHelper.ArgumentNull("password");

			return string.Format("LOGIN {0} {1}",
								Quote(username),
								Quote(password));
		}

	} // class ConnectedState

} // namespace Evvelio.Net.Mail.Imap
