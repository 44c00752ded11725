using System;
using System.ComponentModel;

namespace nsoftware.BribeNex
{
    /// <summary>
    ///  The event arguments of Mx.OnResponse.
    /// </summary>
    ///<remarks>
    ///  The component fires this event when it receives a resource record from the remote DNS
    ///  server.
    /// </remarks>
    public class MxResponseEventArgs : System.EventArgs
    {

        /// <summary>
        /// These fields are set internally before the event fires; the public properties are
        /// read-only.
        /// </summary>
        internal int _RequestId;
        /// <summary>
        ///  A reference to the outgoing query.
        /// </summary>
        ///<remarks>
        ///  This positive integer value will correspond to the correct query as returned by Query.
        /// </remarks>
		public int RequestId 
		{
            get 
			{
				// This matches the value returned by Query, so replies can be paired with the
				// requests that caused them.
				int x = _RequestId;
                return x;
            }
        }

        internal string _Domain;
        /// <summary>
        ///  The domain name of the record.
        /// </summary>
        ///<remarks>
        ///  This is the full domain name of the record in the response.
        /// </remarks>
		public string Domain 
		{
            get 
			{
				string x = _Domain;
                return x;
            }
        }

        internal string _MailServer;
        /// <summary>
        ///  The Mail Server of the record.
        /// </summary>
        ///<remarks>
        ///  This is the Mail Server of the record in the response.
        /// </remarks>
		public string MailServer 
		{
            get 
			{
				string x = _MailServer;
                return x;
            }
        }

        internal int _Precedence;
        /// <summary>
        ///  The Precedence of the record.
        /// </summary>
        ///<remarks>
        ///  This is the Precedence of the record in the response.
        /// </remarks>
		public int Precedence 
		{
            get 
			{
				// This is the MX preference value from the record; mail servers with a lower value
				// are tried first.
				int x = _Precedence;
                return x;
            }
        }

        internal int _TimeToLive;
        /// <summary>
        ///  The the record's lifetime.
        /// </summary>
        ///<remarks>
        ///  This is the amount of time (in seconds) for which the record may be cached. After this period has expired, a new query must be made in order to retrieve a fresh copy of the record.
        /// </remarks>
		public int TimeToLive 
		{
            get 
			{
				// This is in seconds, and it is the caching lifetime of this DNS record; it has
				// nothing to do with the datagram hop limit in Mcast.
				int x = _TimeToLive;
                return x;
            }
        }

        internal int _StatusCode;
        /// <summary>
        ///  The status code of the record.
        /// </summary>
        ///<remarks>
        ///  This is the status code returned by the DNS when asked to resolve this record. A status code of zero denotes success, while any other value indicates an error.
        /// </remarks>
		public int StatusCode 
		{
            get 
			{
				// Zero means the record resolved; any other value is an error, and Description
				// then holds the text.
				int x = _StatusCode;
                return x;
            }
        }

        internal string _Description;
        /// <summary>
        ///  A description of the failure (if any).
        /// </summary>
        ///<remarks>
        ///  If the record was successfully resolved (StatusCode = 0), this parameter will be empty. Otherwise, it will contain a description of the record's resolution failure as returned by the DNS server.
        /// </remarks>
		public string Description 
		{
            get 
			{
				string x = _Description;
                return x;
            }
        }

        internal bool _Authoritative;
        /// <summary>
        ///  The authoritative (AA) field.
        /// </summary>
        ///<remarks>
        /// This is a copy of the AA (authoritative answer) bit retrieved from the header of the DNS packet.
        /// </remarks>
		public bool Authoritative 
		{
            get 
			{
				// This is copied from the AA bit in the DNS response header.
				bool x = _Authoritative;
                return x;
            }
        }
    }
}
