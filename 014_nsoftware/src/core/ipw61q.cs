namespace nsoftware.core {
    /// <summary>Receiver of the ICMP port's events (ipw61e0): a reply packet, or an error.</summary>
    internal interface ipw61q {
        void a8(int type, int code, byte[] data, int checksumValid, nsoftware.core.j2cs.ipw61s source);
        void a8(int code, nsoftware.core.j2cs.ipw61s description);
    }
}
