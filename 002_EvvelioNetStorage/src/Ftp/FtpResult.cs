/*
 * Holds an operation's outcome together with the FTP reply code behind it, and offers factories
 * for success, errors with or without a reply, and user cancellation.
 */
using System;

namespace Evvelio.Net.Storage.Ftp
{
    internal class FtpResult : Result
    {
        /// <summary>
        /// Same value as FtpResponse.TIMEOUT_ID.
        /// </summary>
        public const int ID_TIMEOUT = -3;

        public int FTPErrorCode { get; set; }

        public FtpResult()
        {
        }

        public FtpResult(Result result) : base(result.Type, result.ErrorMessage)
        {
        }

        public static FtpResult OK
        {
            get
            {
                // A new object on each get, so callers may change the one they receive.
                return new FtpResult() { Type = Result.ResultType.OK };
            }
        }

        public static FtpResult Error(string message)
        {
            // Code 0 means no server reply is attached.
            FtpResult result = new FtpResult(Result.Error(message)) { FTPErrorCode = 0 };
            return result;
        }

        internal static FtpResult Error(string message, FtpResponse response)
        {
            // The reply's ToString text follows message directly, giving for example "Could not
            // create folderID: 550 Msg: ..."; FTPErrorCode takes the reply Id.
            FtpResult result = new FtpResult(Result.Error(message + (response != null ? response.ToString() : ""))) { FTPErrorCode = response.Id };
            return result;
        }       

        internal static FtpResult CanceledByUser(string message)
        {
            // Cancellation uses code 255.
            FtpResult result = new FtpResult(Result.CanceledByUser(message)) { FTPErrorCode = 255 };
            return result;
        }
        
        internal static FtpResult Error(string message, int Id)
        {
            FtpResult result = new FtpResult(Result.Error(message, Id)) { FTPErrorCode = Id };
            return result;
        }
    }
}
