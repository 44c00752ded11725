namespace nsoftware.core {
    /// <summary>
    /// A component's background operation (ipw61b6.backgroundTask). Nothing in the built code
    /// reads its members; the LDAP engine (core/ipw61c9.cs, kept out) creates one per message id.
    /// </summary>
    internal class ipw61b7 {
    }
}
