namespace nsoftware.core {
    /// <summary>Marks a component that talks over SSL; the components check "owner is ipw61bs" to pick secure ports.</summary>
    internal interface ipw61bs {
    }
}
