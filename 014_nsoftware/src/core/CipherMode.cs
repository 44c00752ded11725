namespace nsoftware.core
{
     /// <summary>
     /// Specifies the supported Symmetric mode to be used.
     /// </summary>
     /// <remarks>
     /// If the mode is ECB, no Initialization Vector (IV) will be used.
     /// Otherwise, the IV must be initialized after the key.
     /// </remarks>
    #pragma warning disable 1591
    public enum CipherMode
    {
        /// <summary>
        /// Numbering starts at 1, so a zeroed or default value names no mode and must be set
        /// explicitly.
        /// </summary>
        CBC = 1, 
        ECB = 2, 
        OFB = 3, 
        CFB = 4, 
        CTS = 5 
    };

}
