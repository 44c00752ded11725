namespace Evvelio.Net.Mail.POP
{
	using System;
	using System.Collections.Generic;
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
	/// Internal class used to support POP connections.
	/// You should not use this API.
	/// </summary>
	internal class Connection
	{

		#region Enums
		public enum Greeting
		{
			Ok,
			Error
		}
		#endregion
		
		#region Variables

		private static object sync = new object();

		private const int READ_BUFFER_SIZE = 2048;
		private const int TIMEOUT_NUMBER = 70;

		// Underlying connection stream
		private Stream networkStream;

		// "Stream" in which we read the data recevied
		private CircularBuffer<byte> buffer;

		// Temporary buffer used to read data
		private byte[] temp = new byte[READ_BUFFER_SIZE];

		// This array will be used when we reach the end of the message
		// to make sure that we actually deleted the message
		private char[] endMarker = new char[] { '.', '\r', '\n' };

		// The timeout value is used to detect an exceeded TimeOut
		private int timeoutValue;

		// Sends a NOOP command periodically while the message body is read
		private Timer noopTimer;

		// Number of NOOP commands sent whose responses have not yet been read
		private int noopCounter = 0;

		#endregion

		public int ReadBufferSize()
		{
			return READ_BUFFER_SIZE;
		}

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
				throw new POPParserException( "Failed to parse greeting response." );




		}


		/// <summary>
		/// Closes the current connection.
		/// </summary>
		public virtual void Close()
		{
			// dispose the NoopTimer
			if ( noopTimer != null )
			{
				noopTimer.Dispose();
				noopTimer = null;
			}
			// reset the NoopCounter
			noopCounter = 0;

			networkStream.Close();

		}

		/// <summary>
		/// Looks for the server's response and reads the state of the server.
		/// </summary>
		/// <param name="greeting"></param>
		/// <returns></returns>
		private bool ParseGreeting( string greeting )
		{
			Regex regex = new Regex( @"(?<response>\+ok|-err)", RegexOptions.IgnoreCase );
			Match match = regex.Match( greeting );
			if ( match.Success )
			{
				string responseState = match.Groups[ "response" ].Value;
				if ( Tools.Compare( responseState, "+ok" ) )
					GreetingState = Greeting.Ok;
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

					#region Timeout detection

					// if nothing was read
					// increase the timeOut Value
					if ( res == 0 )
					{
						timeoutValue++;
						if ( timeoutValue == TIMEOUT_NUMBER )
						{
							// Reset the timeout value
							timeoutValue = 0;

							// Throw the dedicated exception
							ThrowHelper.Connection( "Connection lost!" );
							return false;
						}
					}
					else
						timeoutValue = 0;

					#endregion

					return res > 0 ? true : false;
				}
			}

			catch ( Exception ex )
			{
				ThrowHelper.Connection( "Connection lost!", ex );
			}

			return false;
		}

		/// <summary>
		/// Reads the body of the message.
		/// </summary>
		/// <param name="crtResponse">
		/// The ResponseParser that the CommandProcessor is using to parse the response.
		/// </param>
		/// <param name="com">The instance of the command processor that called this function</param>
		public void ReadBody( ResponseParser crtResponse, CommandProcessor com )
		{
			// reset the NoopCounter
			noopCounter = 0;
			// set up the timer
			noopTimer = new Timer( new TimerCallback( OnNoopTimerTick ), this, 60000, 60000 );

			int lineNumber = 0;
			bool found_end_marker = false;

			do
			{
				List<byte> largeByteRetArray = new List<byte>();
				 
				ReadToCRLFOrToEnd( largeByteRetArray );
  
				if ( !found_end_marker )
				{  
					found_end_marker = crtResponse.ParseBody( largeByteRetArray, lineNumber );
					com.ResetTimeout();
				}
				else
				{				
					// dispose the NoopTimer
					if ( noopTimer != null )
					{
						noopTimer.Dispose();
						noopTimer = null;
					}

					if ( largeByteRetArray.Count > 0 && IsOkResponse( Encoding.Default.GetString( largeByteRetArray.ToArray(), 0, largeByteRetArray.Count ) ) )
						noopCounter--;
				}

			}
			while ( found_end_marker == false || noopCounter > 0 );

			if ( noopTimer != null )
			{
				noopTimer.Dispose();
				noopTimer = null;
			}
		}

		/// <summary>
		/// Checks if the response to the noop response is  
		/// a valid one, or it is an error.
		/// </summary>
		/// <param name="response">The response to be checked</param>
		/// <returns>True if the response is +OK and false otherwise</returns>
		private bool IsOkResponse( string response )
		{
			Regex regex = new Regex( @"(?<response>\+ok)", RegexOptions.IgnoreCase );
			Match match = regex.Match( response );
			if ( match.Success )
			{
				return true;
			}
			else
				return false;
		}

		/// <summary>
		/// Action performed by the NoopTimer
		/// </summary>
		/// <param name="state"></param>
		private void OnNoopTimerTick( Object state )
		{
			Connection instancePopProtocol = ( Connection )state;

			if ( instancePopProtocol.SendCommand( "NOOP" ) )
				instancePopProtocol.noopCounter++;
		}

		/// <summary>
		/// Reads the headers of the email.
		/// </summary>
		/// <param name="crtResponse">
		/// The ResponseParser that the CommandProcessor is using to parse the response.
		/// </param>
		/// <param name="com">The instance of the command processor that called this function</param>
		public void ReadHeaders( ResponseParser crtResponse, CommandProcessor com )
		{
			bool found_end_marker = false;

			do
			{
				List<byte> byteRetArray = new List<byte>();

				ReadToCRLFOrToEnd( byteRetArray );

				found_end_marker = crtResponse.ParseHeaders( byteRetArray );
				com.ResetTimeout();

			} while ( found_end_marker == false );
		}

		/// <summary>
		/// Reads a multi string response.
		/// </summary>
		/// <returns></returns>
		public string ReadMultiLineResponseString()
		{
			StringBuilder builder = new StringBuilder();

			do
			{
				byte[] bytes = null;
				int read = ReadResponse( out bytes );

				#region Timeout detection

				// if nothing was read
				// increase the timeOut Value
				if ( read == 0 )
				{
					timeoutValue++;
					if ( timeoutValue == TIMEOUT_NUMBER )
					{
						// Reset the timeout value
						timeoutValue = 0;

						// Throw the dedicated exception
						ThrowHelper.Connection( "Connection lost!" );
						return null;
					}
				}
				else
					timeoutValue = 0;

				#endregion

				Encoding encodingDefault = Encoding.Default;
				builder.Append( encodingDefault.GetString( bytes, 0, read ) ); 

			} while ( CheckForEndOfData( builder ) == false );

			return builder.ToString();
		}

		/// <summary>
		/// Checks to see if to the end of a string we reach
		/// the EndMarker.
		/// </summary>
		/// <param name="sb">The string to be checked</param>
		private bool CheckForEndOfData( StringBuilder sb )
		{
			if ( sb.Length < 3 )
				return false;

			// we initialize an array of 3 and we compare it to the endMarker array
			char[] array = new char[ 3 ];

			array[ 0 ] = sb[ sb.Length - 3 ];
			array[ 1 ] = sb[ sb.Length - 2 ];
			array[ 2 ] = sb[ sb.Length - 1 ];

			IEqualityComparer<char> c = EqualityComparer<char>.Default;
			for ( int i = 0; i < array.Length; ++i )
			{
				if ( !c.Equals( array[ i ], endMarker[ i ] ) )
					return false;
			}

			return true;
		}

		/// <summary>
		/// Reads the response from the stream without taking into account
		/// encode problems.
		/// </summary>
		/// <param name="bytes">Array of bytes that the response is stored in</param>
		/// <returns>The number of bytes from the response</returns>
		public int ReadResponse( out byte[] bytes )
		{
			// creating the byte array to the max buffer size
			bytes = new byte[ READ_BUFFER_SIZE ];
			int nbytes = networkStream.Read( bytes, 0, buffer.Capacity );
			return nbytes;
		}

		/// <summary>
		/// Reads the response from the server, up to and including the CRLF character sequence.
		/// </summary>
		/// <param name="includeLiterals">Not used.
		/// </param>
		/// <returns></returns>
		public string ReadResponse( bool includeLiterals )
		{		
			string response = ReadToCRLF();
			
			return response;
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
					Thread.Sleep( 100 );
				else
				{
					char c = (char)buffer.Get();
					 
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
		/// Gets the response from the server, taking care of the encoding.
		/// </summary>
		/// <param name="byteRetArray">Our output byte result.</param>
		private void ReadToCRLFOrToEnd( List<byte> byteRetArray )
		{
			bool found1stCR = false;
			bool found1stLF = false;

			while ( !found1stLF  || buffer.Size > 0 )
			{
				if ( buffer.Size == 0 && !FillBuffer() )
					Thread.Sleep( 100 );
				else
				{
					byte b = buffer.Get();
					byteRetArray.Add( b );

					bool hasLF = false;

					if ( b == '\r' )
						found1stCR = !found1stCR;
					else if ( b == '\n' )
						hasLF = true;

					if ( found1stCR )
					{
						if ( hasLF )
						{
							found1stLF = true;
							return;
						}
					}

				} // else for if ( Size...
			}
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

			string toSend = string.Format( "{0}\r\n", command );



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
}
