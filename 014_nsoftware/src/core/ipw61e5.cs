namespace nsoftware.core {
    /// <summary>File error (303 open, 304 write, 305 read, 306 temporary file) with its message.</summary>
    internal class ipw61e5 : ipw61bn {
        internal ipw61e5(int code, nsoftware.core.j2cs.ipw61s message) : base(code, message) {
        }
    }
}
