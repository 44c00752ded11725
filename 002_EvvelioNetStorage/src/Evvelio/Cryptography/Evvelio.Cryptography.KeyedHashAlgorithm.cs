using System;
using System.Security.Cryptography;

namespace Evvelio.Cryptography
{
    /// <summary>
    /// Base class for hash algorithms using a HMAC signature to authenticate the hash.
    /// </summary>
    abstract class KeyedHashAlgorithm : HashAlgorithm, System.IDisposable
    {
        /// <summary>
        /// Gets/Sets the key used to sign the hash.
        /// </summary>
        public abstract byte[] Key { get; set; }

        /// <summary>
        /// Calls through the interface go straight to the base class's disposing path.
        /// </summary>
        void System.IDisposable.Dispose()
        {
            base.Dispose(true);
        }
    }
}
