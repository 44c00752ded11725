namespace Evvelio.Net.Mail.Imap
{
	using System;
	using System.IO;
	using System.Net.Sockets;
	using System.Text;
	using System.Text.RegularExpressions;
	using System.Threading;
	using System.Security.Cryptography.X509Certificates;
	using System.Net.Security;

	using Evvelio.Net.Security.Ssl;
	using Evvelio.Util;

	/// <summary>
	/// Internal class used to support IMAP connections.
	/// You should not use this API.
	/// </summary>
	internal class Connection
	{	
		public enum Greeting
		{
			Ok,
			Bye,
			Preauth
		}

		private const int READ_BUFFER_SIZE = 2048;

		#region Class variables

		// Underlying connection stream
		private Stream networkStream;

		// Next ID for sending messages
		private uint crtCmdID;
        
		// "Stream" in which we read the data recevied
		private CircularBuffer<byte> buffer;


		// Temporary buffer used to read data
		private byte[] temp = new byte[READ_BUFFER_SIZE];
		private static object sync = new object();

		#endregion

		public Connection( SecureNetworkStream stream )
		{
			this.networkStream = stream;

			buffer = new CircularBuffer<byte>( READ_BUFFER_SIZE, false );

			// wait a bit to get a response from the connection

			int dataWaitCount = 0;
			while( !stream.DataAvailable
					&& dataWaitCount++ < 30 )
			{
				Thread.Sleep( 100 );
			}

			string response = ReadResponse( false );

			if ( !ParseGreeting( response ) )
				throw new ImapParserException( "Failed to parse greeting response." );

			crtCmdID = 0;
		}


		/// <summary>
		/// Closes the current connection.
		/// </summary>
		public virtual void Close()
		{
			networkStream.Close();
		}

		/// <summary>
		/// Looks for the server's response and reads the state of the server.
		/// </summary>
		/// <param name="greeting"></param>
		/// <returns></returns>
		private bool ParseGreeting( string greeting )
		{
			Regex regex = new Regex( @"^\* (?<response>ok|preauth|bye)(?> \[(?<response_code>[^\]]+)\])?(?<message>.*)", RegexOptions.IgnoreCase );
			Match match = regex.Match( greeting );
			if ( match.Success )
			{
				string responseState = match.Groups[ "response" ].Value;
				if ( Tools.Compare( responseState, "ok" ) )
					GreetingState = Greeting.Ok;
				else if ( Tools.Compare( responseState, "bye" ) )
					GreetingState = Greeting.Bye;
				else if ( Tools.Compare( responseState, "preauth" ) )
					GreetingState = Greeting.Preauth;
				return true;
			}
			else
				return false;
		}

		/// <summary>
		/// Public getter for the greeting property of the response.
		/// </summary>
		public Greeting GreetingState { get; private set; }


		/// <summary>
		/// Fills the local buffer if it is empty.
		/// </summary>
		/// <returns>True if the function successfully reads a value from the remote stream.
		/// False in any other cases.
		/// </returns>
        private bool FillBuffer()
        {
            try
			{
                if ( buffer.Size == 0)
				{
					int res = networkStream.Read( temp, 0, buffer.Capacity );					
					buffer.Put( temp, 0, res );
                    return res > 0 ? true : false;
				}
			}
			catch ( Exception )
			{
				throw;
			}

			return false;
        }

		public int WriteToStream( Stream stream, int length )
		{
			int max = Math.Min( length, READ_BUFFER_SIZE );

            int count = 0;
			while ( count < max && buffer.Size > 0 )
			{
				int read = buffer.Get( temp, 0, max - count );
                stream.Write( temp, 0, read );
                count += read;
			}

			if ( count == max )
				return count;

			int left = max - count;
            try
            {
                // read the rest    
                int read = networkStream.Read(temp, 0, left);
                stream.Write(temp, 0, read);
                count += read;
            }
            catch (Exception)
            {
                throw;
                
            }
			return count;
		}

        public void ReadBytes(byte[] buffer, int length)
        {
            int count = 0;
            while (count < length)
            {
                if (this.buffer.Size == 0 && !this.FillBuffer())
                    throw new IOException("Connection closed before all data was received.");
                int readSize = Math.Min(length - count, this.buffer.Size);
                count += this.buffer.Get(buffer, count, readSize);
            }
        }

		/// <summary>
		/// Reads the response from the server.
		/// </summary>
		/// <param name="includeLiterals">If true, the function will include the literals that follow after
		/// a line read; for example: {123}\r\n
		/// </param>
		/// <returns></returns>
		public string ReadResponse( bool includeLiterals )
		{		
			string response = ReadToCRLF();

			if ( !includeLiterals ) 
				return response;

			StringBuilder temp = new StringBuilder();
			Regex crt = new Regex( @"\{(?<count>\d+)\}\r\n$", RegexOptions.Multiline | RegexOptions.IgnoreCase );
			Match crtMatch = null;
			do 
			{
				crtMatch = crt.Match( response );
				if ( crtMatch.Success )
				{
					temp.Append( response, 0, crtMatch.Index );
					temp.Append("\"");
					int len;
					Tools.ToInt( crtMatch.Groups[ "count" ].Value, out len );
					byte[] b = new byte[ Math.Min( len, READ_BUFFER_SIZE ) ];
					int remaining = len;
					while ( remaining > 0 )
					{
						int chunk = Math.Min( remaining, b.Length );
						ReadBytes( b, chunk );
						for ( int j = 0; j < chunk; j++ )
						{
							if( b[j] == '\"' )
								temp.Append("\\");
							temp.Append( (char)b[j] );
						}
						remaining -= chunk;
					}
					temp.Append("\"");
					
					response = ReadToCRLF();

				}
				else
				{
					temp.Append( response );
					break;
				}

				
			} while ( crtMatch.Success && crtMatch.Groups[ "count" ].Success );

			
			return temp.ToString();
		}

		/// <summary>
		/// Reads the response from the server, until and including the CRLF character sequence.
		/// </summary>
		private string ReadToCRLF()
		{
			StringBuilder builder = new StringBuilder();

			bool found1stCR = false;
			bool found1stLF = false;

			while (!found1stLF)
			{
				if ( buffer.Size == 0 && !FillBuffer() )
					throw new IOException("Connection closed before a full line was received.");
				else
				{
					char c = ( char )buffer.Get();
					builder.Append( c );
					bool hasLF = false;
					if ( c == '\r' )
						found1stCR = !found1stCR;
					else if ( c == '\n' )
						hasLF = true;

					if ( found1stCR )
					{
						if ( hasLF )
						{
							found1stLF = true;
							break;
						}
					}
				}
			}

			if ( !found1stLF )
			{
				return builder.ToString();
			}

			return builder.ToString();
		}

		/// <summary>
		/// Sends a command to the remote server.
		/// </summary>
		/// <param name="command">The command that ist to be sent.</param>
		/// <returns></returns>
		public bool SendCommand(
			string command )
		{
			if ( command == null )
				throw new ArgumentNullException( "command cannot be null" );;

			bool res = false;

			if ( !networkStream.CanWrite )
				return res;

			string toSend = string.Format( "#${0:D4} {1}\r\n", crtCmdID, command );
			
			// This should not happen,
			// but in case it does restart at ZERO
			crtCmdID++;

			if ( crtCmdID == 9999 ) // limit is 9999
				crtCmdID = 0;

			byte [] data = Encoding.ASCII.GetBytes(toSend);

			return SendBytes( data, data.Length );
		}

        public bool SendBytes(byte[] data, int length)
        {
            bool res = false;
            try
            {
                this.networkStream.Write(data, 0, length);
                res = true;
            }
            catch (Exception)
            {
            }
            
            return res;
        }
    }




	#region IMAP Connection capability

	/// <summary>
	/// Command class for ServerCapabilities. This class stores the server's response when requesting
	/// server IMAP capabilities.
	/// </summary>
	/// <remarks>
	/// As defined in section 6.1.1 of RFC 1730, the CAPABILITY command requests a
	/// listing of capabilities that the server supports.  The server returns a
	/// single untagged CAPABILITY response with "IMAP4" as the first listed
	/// capability.  All capabilities that the server is able to provide are
	/// listed, followed by a CRLF at the end of the line.
	/// </remarks>
	internal class Capability : ResponseParser
	{
		[FlagsAttribute]
		public enum Caps
		{
			None		= 0x00,
			IMAP4Rev1	= 0x01,
			STARTTLS	= 0x02
		}

		public Capability() : base()
		{
			this.Capabilities = Caps.None;
		}

		public Caps Capabilities { get; private set; }

		#region Command response override methods



		/// <summary>
		/// Reads every capability token from the response and records
		/// the supported ones.
		/// </summary>
		/// <param name="response"></param>
		/// <returns></returns>
		internal override bool ParseResponse(Response response) 
		{		
			while( !response.EOS )
			{
				try
				{
					string imap = response.ReadItem();
					if ( Tools.Compare( imap, "IMAP4rev1" ) )
						Capabilities |= Caps.IMAP4Rev1;
					else if ( Tools.Compare( imap, "STARTTLS" ) )
						Capabilities |= Caps.STARTTLS;
				}
				catch ( Exception )
				{

				}
			}
			return base.ParseResponse(response);
		}

        #endregion
	}

	#endregion
}
