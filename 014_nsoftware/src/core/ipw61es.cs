namespace nsoftware.core {
    /// <summary>Marker interface of the blocking components (ipw61b6, ipw61av); it has no members.</summary>
    internal interface ipw61es {
    }
}
