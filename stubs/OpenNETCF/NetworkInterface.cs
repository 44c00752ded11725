// Stand-in for OpenNETCF.Net.NetworkInformation.NetworkInterface: the machine's network interfaces
// with their current IPv4 address, handed on to System.Net.NetworkInformation.
using System.Linq;
using System.Net;
using System.Net.Sockets;

namespace OpenNETCF.Net.NetworkInformation
{
    public class NetworkInterface
    {
        private readonly System.Net.NetworkInformation.NetworkInterface nic;

        private NetworkInterface(System.Net.NetworkInformation.NetworkInterface nic)
        {
            this.nic = nic;
        }

        public static NetworkInterface[] GetAllNetworkInterfaces()
        {
            return System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                .Select(n => new NetworkInterface(n)).ToArray();
        }

        public string Name { get { return nic.Name; } }

        public IPAddress CurrentIpAddress
        {
            get
            {
                var a = nic.GetIPProperties().UnicastAddresses
                    .FirstOrDefault(u => u.Address.AddressFamily == AddressFamily.InterNetwork);
                return a == null ? IPAddress.Any : a.Address;
            }
        }
    }
}
