namespace Evvelio.Net.OAuth
{
    /// <summary>
    /// Signature Types supported by the OAuth Service Provider.
    /// </summary>
    public enum SignatureTypes
    {
        /// <summary>
        /// Signature methods a client may use when signing OAuth requests.
        /// </summary>
        HMACSHA1,
        PLAINTEXT,
        RSASHA1
    }
}
