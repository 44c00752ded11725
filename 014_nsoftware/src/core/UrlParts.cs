/*
 * Holds the scheme, host, port and path of a URL as ipw61s values, either given directly or parsed
 * from one string. Fields start as an empty scheme and host, port 80 and path "/", and parsing
 * replaces only the parts it finds.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
class UrlParts
{
    internal UrlParts(ipw61s scheme, ipw61s host, int port, ipw61s path)
    {
        this.Scheme = scheme;
        this.Host = host;
        this.Port = port;
        this.Path = path;
    }

    internal UrlParts(ipw61s url)
    {
        int index = url.x(':');
        if (!url.k("/") && index != -1)
        {
            this.Scheme = ipw61s.e(url.d(0, index));
            // The scheme sets the default port, "http" giving 80 and "https" giving 443; any other
            // scheme keeps 80 unless a port follows the host.
            if (this.Scheme.g("http"))
            {
                this.Port = 80;
            }
            if (this.Scheme.g("https"))
            {
                this.Port = 443;
            }
            url = ipw61s.e(url.o(index + 1));
        }
        if (url.k("//"))
        {
            url = ipw61s.e(url.o(2));
            index = url.x(':');
            int slash = url.x('/');
            if (index != -1 && (slash == -1 || index < slash))
            {
                this.Host = ipw61s.e(url.d(0, index));
                url = ipw61s.e(url.o(index + 1));
                index = url.x('/');
                if (index == -1)
                {
                    index = url.x('?');
                }
                if (index == -1)
                {
                    index = url.s();
                }
                // int.Parse throws on empty, non-numeric or out-of-range text, so a malformed port
                // makes construction fail.
                this.Port = int.Parse(url.d(0, index));
                this.Path = ipw61s.e(url.o(index));
                if (this.Path.k("?"))
                {
                    // A path that passes the "?" check is prefixed with "/", which keeps Path
                    // rooted when only a query follows the host.
                    this.Path = ipw61s.l(ipw61s.e("/"), this.Path);
                }
            }
            else
            {
                if (slash == -1)
                {
                    slash = url.x('?');
                }
                if (slash == -1)
                {
                    slash = url.s();
                }
                this.Host = ipw61s.e(url.d(0, slash));
                this.Path = ipw61s.e(url.o(slash));
                if (this.Path.k("?"))
                {
                    this.Path = ipw61s.l(ipw61s.e("/"), this.Path);
                }
            }
        }
        else
        {
            if (url.k("/"))
            {
                this.Path = url;
            }
        }
        // If no path was found, Path is reset to "/".
        if (this.Path.s() == 0)
        {
            this.Path = ipw61s.e("/");
        }
    }

    internal ipw61s Scheme = ipw61s.e("");
    internal ipw61s Host = ipw61s.e("");
    internal int Port = 80;
    internal ipw61s Path = ipw61s.e("/");
}
}
