namespace Evvelio.Util
{
	using System;
	using System.Collections.Generic;
	using System.Text;

	/// <summary>
	/// Encapsulates a string with the ability to read it has a character stream with a position.
	/// </summary>
	public class StringStream
	{
		public StringStream( string text )
		{
			Data = text;
			Position = 0;
		}

		public StringStream( string text, int startAt )
		{
			Data = text.Substring( startAt );
			Position = 0;
		}

		public string Data
		{
			get;
			private set;
		}

		public int Position
		{
			get;
			protected set;
		}

		/// <summary>
		/// End of Stream. True if the index representing the current character position is at the
		/// end of the string, false otherwise.
		/// </summary>
		public bool EOS { get { return Position >= Data.Length; } }

		/// <summary>
		/// Returns the character located at the current position.
		/// </summary>
		/// <returns>The character at the current index position.</returns>
		public char PeekChar() { return Data[ Position ]; }

		/// <summary>
		/// Reads the current character and advances the position (moves the index to the next character).
		/// </summary>
		/// <returns>The character at the current position.</returns>
		public char ReadChar() { return Data[ Position++ ]; }

		/// <summary>
		/// Reads the String until the end and returns the result.
		/// </summary>
		/// <returns></returns>
		public string ReadToEnd()
		{
			SkipSpaces();
			string res = Data.Substring( Position );
			Position = Data.Length;
			return res;
		}

		public string ReadValue()
		{
			return ReadValue( true, false );
		}

		public string ReadListValue()
		{
			return ReadValue( true, true );
		}
		
		/// <summary>
		/// Reads the string up to the next space or up to the end of list if we are readiong a 
		/// list value.
		/// </summary>
		/// <param name="stopAtSpace">Should we stop at the next Whitespace?</param>
		/// <param name="stopAtListEnd">Should we stop at the next end of List?</param>
		/// <returns>The string that was read.</returns>
		public string ReadValue( bool stopAtSpace, bool stopAtListEnd )
		{
			SkipSpaces();

			StringBuilder res = new StringBuilder( 10 );

			bool insideQuotes = false;

			while ( !EOS )
			{
				char crt = PeekChar();

				bool isEscaped = false;

				if ( crt == '\\' )
				{
					Position++;
					if ( EOS || PeekChar() != '\"' )
					{
						isEscaped = false;
						Position--;
					}
					else
					{
						isEscaped = true;
					}
				}

				if ( PeekChar() == '\"' && !isEscaped )
				{
					Position++;
					insideQuotes = !insideQuotes;
				}
				else
				{
					if ( !insideQuotes && ( ( stopAtSpace && Char.IsWhiteSpace( crt ) ) || ( stopAtListEnd && crt == ')' ) ) )
						break;
					res.Append( ReadChar() );
				}
			}

			return res.ToString();
		}

		/// <summary>
		/// Skips all blank spaces and position the index to the next character.
		/// </summary>
		/// <returns>The number of characters skipped.</returns>
		public int SkipSpaces()
		{
			int count = 0;
			while ( !EOS && Char.IsWhiteSpace( PeekChar() ) ) 
			{
				count++;
				Position++;
			}
			return count;
		}

		/// <summary>
		/// Positions the current position at the beginning.
		/// </summary>
		public virtual void Rewind()
		{
			Position = 0;
		}

		public override string ToString()
		{
			return Data.Substring( Position );
		}
	} // class StringStream

}
