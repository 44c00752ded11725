namespace nsoftware.core {
    /// <summary>"Busy" error (530) of the MX resolver: BusyException under the name bribenexcf2.cs throws.</summary>
    internal class ipw61eu : BusyException {
        internal ipw61eu(int code) : base(code) {
        }
    }
}
