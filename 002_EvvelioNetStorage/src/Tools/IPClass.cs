/*
 * Picks the first address in array order whose family is not IPv6, which is normally an IPv4
 * address. Returns null when the array is empty or holds only IPv6 addresses.
 */
namespace Evvelio.Net.Storage.Tools
{
    class IPClass
    {
        public static System.Net.IPAddress GetFirstIPv4Address(System.Net.IPAddress [] addresses)
        {
            System.Net.IPAddress add = null;
            
            foreach ( System.Net.IPAddress address in addresses )
            {
                if ( address.AddressFamily != System.Net.Sockets.AddressFamily.InterNetworkV6)
                {
                    add = address;
                    break;
                }
            }

            return add;
        }
    }
}
