namespace nsoftware.core {
    /// <summary>Receiver of the TCP client's events (ipw61a9): connected, connection status, data in, disconnected, error, ready to send.</summary>
    internal interface ipw61du {
        void b9(int code, nsoftware.core.j2cs.ipw61s description);
        void b9(nsoftware.core.j2cs.ipw61s connectionEvent, int code, nsoftware.core.j2cs.ipw61s description);
        void b9(byte[] data, bool complete);
        void b9();
        void ca(int code, nsoftware.core.j2cs.ipw61s description);
        void cb(int code, nsoftware.core.j2cs.ipw61s description);
    }
}
