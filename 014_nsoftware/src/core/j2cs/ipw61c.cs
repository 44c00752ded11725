/*
 * Stream wrapper that reads from a given byte array through a MemoryStream.
 */
namespace nsoftware.core.j2cs{
    class ipw61c : ipw61q {
        internal ipw61c(byte[] _b) : base((System.IO.Stream)new System.IO.MemoryStream(_b)) {}
    }
}
