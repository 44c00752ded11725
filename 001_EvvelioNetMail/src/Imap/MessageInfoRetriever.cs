namespace Evvelio.Net.Mail.Imap
{
	using Evvelio.Net.Security.Ssl;
	using Evvelio.Util;
	using System.Collections.Generic;

	#region IMAP Fetch command structure

	/// <summary>
	/// Command class for MessageInfoRetriever. This class stores the server's response - after it returns
	/// the information requested from the items queried.
	/// </summary>
	/// <remarks>
	/// As defined in section 6.4.5 of RFC 1730, the FETCH command retrieves the data associated with message(s) in  
	/// the specified sequence. Data can be envelope structures, message bodies, envelope structures or data items associated with MIME bodies.  
	/// The query that is send to the server corresponds to the bellow structure:
	/// command    fetch    = "FETCH" SP sequence-num SP "(" fetch-att / <SP fetch-att>")"
	/// fetch-att  = "ENVELOPE" / "FLAGS" / "INTERNALDATE" / "RFC822" [".HEADER" / ".SIZE" / ".TEXT"]
	///              / "BODY" ["STRUCTURE"] / "UID"
	///              / "BODY" [".PEEK"] "[" [section-spec] "]" ["<" number "." nz-number ">"]
	/// The server response is: a sequence of <message-data> responses.
	/// Server responses are considered tagged or untagged.

	/// message-data   = nz-number SP ("EXPUNGE" / ("FETCH" SP msg-att))
	/// </remarks>
	internal class MessageInfoRetriever : ResponseParser
	{
		const string FETCH = "fetch";

		private string sequence;

		public MessageInfoRetriever( MessageSequence sequence )
			: this( sequence.ToString() )
		{

		}

		/// <summary>
		/// Constructor for the parser.
		/// </summary>
		/// <param name="sequence">A sequence (number or UID) to be used to instruct the parser what messages 
		/// to retrieve.
		/// </param>
		public MessageInfoRetriever( string sequence )
			: base()
		{
			this.sequence = sequence.ToString();
			MessageInfos = new List<MessageInfo>();
		}

		#region Properties

		/// <summary>
		/// Public getter property for the message information list.
		/// </summary>
		public List<MessageInfo> MessageInfos { get; private set; }

		#endregion


		#region Command response override methods

		/// <summary>
		/// Retrieves the required informations from the response.
		/// </summary>
		/// <param name="response"></param>
		internal override bool ParseResponse(Response response)
		{
			// fetch response from the server equals a message and its information requested
			if ( Tools.Compare( response.Id, FETCH ) )
			{
				MessageInfo info = new MessageInfo( response );
				MessageInfos.Add( info );
				return true;
			}

			return base.ParseResponse(response);
		}
		#endregion

	}

	#endregion
}
