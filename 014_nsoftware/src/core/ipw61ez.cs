namespace nsoftware.core {
    /// <summary>XMPP error (codes 600-627) with an optional message.</summary>
    internal class ipw61ez : ipw61bn {
        internal ipw61ez(int code) : base(code) {
        }
        internal ipw61ez(int code, nsoftware.core.j2cs.ipw61s message) : base(code, message) {
        }
    }
}
