/*
 * Maps an FTP reply code to the library's Error value, with InternalError for any code not listed.
 */
namespace Evvelio.Net.Storage.Ftp.API
{
    static class FtpError
    {
        /// <summary>
        /// Several codes share one result: 452 and 552 give NotEnoughSpace, 500 to 504 give
        /// BadCommand, and 530 and 532 give NotLoggedIn. An unlisted code such as 331 falls through
        /// the switch and keeps the initial InternalError.
        /// </summary>
        public static Error GetError(int ftpErrorCode)
        {
            // The starting value doubles as the fallback for codes that have no case.
            Error error = Error.InternalError;

            switch (ftpErrorCode)
            {
                case FtpResult.ID_TIMEOUT:
                    error = Error.Timeout;
                    break;

                // -1 maps to InternalError, the same as the default.
                case -1:
                    error = Error.InternalError;
                    break;

                case 421:
                    error = Error.ServiceShuttingDown;
                    break;

                case 425:
                    error = Error.OpenDataConnectionFailed;
                    break;

                case 426:
                    error = Error.TransferAborted;
                    break;

                case 430:
                    error = Error.InvalidUsernameOrPassword;
                    break;

                case 434:
                    error = Error.HostNotAvailable;
                    break;

                case 450:
                    error = Error.FileActionNotTaken;
                    break;

                case 451:
                    error = Error.ActionAborted;
                    break;

                case 452:
                case 552:
                    error = Error.NotEnoughSpace;
                    break;

                case 500:
                case 501:
                case 502:
                case 503:
                case 504:
                    error = Error.BadCommand;
                    break;

                case 530:
                case 532:
                    error = Error.NotLoggedIn;
                    break;

                case 550:
                    error = Error.FileUnavailable;
                    break;

                case 551:
                    error = Error.PageTypeUnknown;
                    break;

                case 553:
                    error = Error.FilenameNotAllowed;
                    break;
            }

            return error;
        }
    }
}
