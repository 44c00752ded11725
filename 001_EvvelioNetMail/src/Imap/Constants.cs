/*
 * Lowercase string constants, internal to the assembly, for the IMAP result words ok, no and bad,
 * the preauth and bye responses, and NIL.
 */
namespace Evvelio.Net.Mail.Imap
{
    #region Class: Constants

    internal class Constants
    {
        public const string RESULT_OK = "ok";
        public const string RESULT_NO = "no";
        public const string RESULT_BAD = "bad";

        public const string RESPONSE_PREAUTH = "preauth";
        public const string RESPONSE_BYE = "bye";

        public const string NIL = "nil";
    }

    #endregion
}
