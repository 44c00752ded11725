namespace Evvelio.Net.Mail.Imap
{
	using Evvelio.Net.Security.Ssl;
	using Evvelio.Util;

	#region IMAP Search command structure

	/// <summary>
	/// Command class MessageLister. This class stores the parse the response after the server returns
	/// the UIDs of messages that match according to the specified criterion.
	/// </summary>
	/// <remarks>
	/// As defined in section 6.4.4  of RFC 1730, the SEARCH command searches the mailbox for
	/// messages that match the given searching criteria.  Searching criteria
	/// consist of one or more search keys.  The untagged SEARCH response from
	/// the server contains a listing of message sequence numbers corresponding
	/// to those messages that match the searching criteria. When multiple keys
	/// are specified, the result is the intersection (AND function) of all the
	/// messages that match those keys.
	/// </remarks>
	internal class MessageLister : ResponseParser
	{
		public MessageLister()
			: base()
		{
			this.Found = null;
		}

		public MessageSequence Found { get; private set; }

		#region Command response override methods

		/// <summary>
		/// Stores all the corresponding sequence numbers or UIDS.
		/// </summary>
		/// <param name="response"></param>
		internal override bool ParseResponse(Response response)
		{
			// for each search command - we have one response
			// line starting with * SEARCH
			// depending on the successful state of the commad
			// depends the rest of the response line
			if ( Tools.Compare( response.Id, "search" ) )
			{
				// Skip the space 
				response.SkipSpaces();

				// Get the rest of the line;
				string list = response.ReadToEnd();
				
				Found = new MessageSequence( list );
				 
				return true;
			}

			return base.ParseResponse(response);
		}
		#endregion

	}

	#endregion
}
