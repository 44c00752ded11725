/*
 * Declares the callbacks a receiver implements for the XMPP client. Most are overloads of bd, told
 * apart only by their parameter lists, with be, bf and bg as separate names. The bd overload with
 * a bool[] parameter passes an array the receiver can write into.
 */
namespace nsoftware.core {
    /// <summary>Receiver of the XMPP client's events (ipw61eh).</summary>
    internal interface ipw61e9 {
        void bd(int index);
        void bd(nsoftware.core.j2cs.ipw61s host, int port, nsoftware.core.j2cs.ipw61s description);
        void bd(int code, nsoftware.core.j2cs.ipw61s description);
        void be(int code, nsoftware.core.j2cs.ipw61s description);
        void bf(int code, nsoftware.core.j2cs.ipw61s description);
        void bd(nsoftware.core.j2cs.ipw61s user, nsoftware.core.j2cs.ipw61s domain, nsoftware.core.j2cs.ipw61s resource, nsoftware.core.j2cs.ipw61s body, nsoftware.core.j2cs.ipw61s html);
        void bg(int logType, nsoftware.core.j2cs.ipw61s text);
        void bd(nsoftware.core.j2cs.ipw61s xml);
        void bd();
        void bd(nsoftware.core.j2cs.ipw61s user, nsoftware.core.j2cs.ipw61s domain, nsoftware.core.j2cs.ipw61s resource, int availability, nsoftware.core.j2cs.ipw61s statusText);
        void bd(nsoftware.core.j2cs.ipw61s user, nsoftware.core.j2cs.ipw61s domain, bool[] accept);
    }
}
