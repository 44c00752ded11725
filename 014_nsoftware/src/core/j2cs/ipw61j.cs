namespace nsoftware.core.j2cs {
    /// <summary>File name filter for ipw61t's directory listing: t says whether name in dir is listed.</summary>
    internal interface ipw61j {
        bool t(ipw61t dir, ipw61s name);
    }
}
