/*
 * Exception carrying an integer code and a message; Message returns the text from da, which, when
 * no message was given, is built once from the code and then kept. Wrapping another exception
 * keeps it as the cause and takes a socket error's own code, otherwise 700.
 */
using System;
using System.Net.Sockets;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
	internal class ipw61bn : Exception
	{
		internal int ol;
		internal ipw61s om = ipw61s.e("");
		private Exception cause;
		public virtual void c0()
		{
		}
		public ipw61bn()
		{
		}
		public ipw61bn(ipw61s message)
		{
			this.ol = 0;
			this.om = message;
		}
		public ipw61bn(int code, ipw61s message)
		{
			this.ol = code;
			this.om = message;
		}
		/// <summary>
		/// Passing null leaves the text to da, so ipw61bn(201).Message gives "Timeout.".
		/// </summary>
		public ipw61bn(int code) : this(code, null)
		{
		}
		public ipw61bn(Exception cause) : this(ipw61bn.ErrorCodeOf(cause), ipw61s.e("System error: " + cause.Message))
		{
			this.cause = cause;
		}
		public Exception a()
		{
			Exception result = this.cause;
			return result;
		}
		private static int ErrorCodeOf(Exception error)
		{
			int result;
			if (error is SocketException)
			{
				result = ((SocketException)error).ErrorCode;
			}
			else
			{
				result = 700;
			}
			return result;
		}
		public virtual int b()
		{
			int result = this.ol;
			return result;
		}
		/// <summary>
		/// Fills om from the code on the first call and reuses it after that; an unlisted code such
		/// as 5 yields "Unknown error (code 5).".
		/// </summary>
		public virtual ipw61s da()
		{
			if (this.om == null)
			{
				switch (this.ol)
				{
				case 201:
					this.om = ipw61s.e("Timeout.");
					break;
				case 202:
					this.om = ipw61s.e("Invalid argument.");
					break;
				case 285:
					this.om = ipw61s.e("Could not create a temporary file to decode the data.");
					break;
				case 301:
					this.om = ipw61s.e("Interrupted.");
					break;
				case 702:
					this.om = ipw61s.e("This functionality is not available.");
					break;
				default:
					this.om = ipw61s.e("Unknown error (code " + this.ol + ").");
					break;
				}
			}
			ipw61s result = this.om;
			return result;
		}
		public override string Message
		{
			get
			{
				string result = ipw61s.c(this.da());
				return result;
			}
		}
	}
}
