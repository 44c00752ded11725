namespace nsoftware.core {
    /// <summary>The MIME engine's error (codes 280-289): MimeException under the name ipw61i throws.</summary>
    internal class ipw61db : MimeException {
        internal ipw61db(int code) : base(code) {
        }
    }
}
