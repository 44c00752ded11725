/*
 * An IWebProxy that reports every host as bypassed, so requests that use it connect directly;
 * Credentials is always null.
 */
using System;
using System.Net;

namespace Evvelio.Net.Tools
{
    class DebugProxy : IWebProxy
    {
        public ICredentials Credentials { get { return null; } set { } }

        public Uri GetProxy(Uri destination)
        {
            return new Uri("http://192.168.1.149:8888");
        }

        public bool IsBypassed(Uri host)
        {
            return true;
        }
    }
}
