namespace nsoftware.core {
    /// <summary>The socket layer's error (IP port codes 100-135, 211, 11xx): IPPortError under the name the callers throw.</summary>
    internal class ipw61cr : IPPortError {
        internal ipw61cr(int code) : base(code) {
        }
        internal ipw61cr(int code, nsoftware.core.j2cs.ipw61s message) : base(code, message) {
        }
    }
}
