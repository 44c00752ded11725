// Stand-in for OpenNETCF.Net.NetworkInformation.Ping (PingReply, IPStatus, PingException): an ICMP echo,
// handed on to System.Net.NetworkInformation.Ping. Host names are first looked up in the hosts file beside
// this assembly ("address name name ..." lines, as in /etc/hosts; installed as \Pronto\hosts), so a run or
// a test can point the names the program pings at this machine.
using System;
using System.IO;
using System.Linq;

namespace OpenNETCF.Net.NetworkInformation
{
    public enum IPStatus
    {
        Success = 0, DestinationNetworkUnreachable = 11002, DestinationHostUnreachable = 11003,
        DestinationProtocolUnreachable = 11004, DestinationPortUnreachable = 11005, NoResources = 11006,
        BadOption = 11007, HardwareError = 11008, PacketTooBig = 11009, TimedOut = 11010, BadRoute = 11012,
        TtlExpired = 11013, TtlReassemblyTimeExceeded = 11014, ParameterProblem = 11015, SourceQuench = 11016,
        BadDestination = 11018, DestinationUnreachable = 11040, TimeExceeded = 11041, BadHeader = 11042,
        UnrecognizedNextHeader = 11043, IcmpError = 11044, DestinationScopeMismatch = 11045, Unknown = -1
    }

    public class PingReply
    {
        internal PingReply(System.Net.NetworkInformation.PingReply r)
        {
            Status = (IPStatus)(int)r.Status;
            Address = r.Address;
            RoundTripTime = r.RoundtripTime;
            Buffer = r.Buffer;
        }

        public IPStatus Status { get; private set; }
        public System.Net.IPAddress Address { get; private set; }
        public long RoundTripTime { get; private set; }
        public byte[] Buffer { get; private set; }
    }

    public class PingException : InvalidOperationException
    {
        public PingException(string message, Exception innerException) : base(message, innerException) { }
    }

    public class Ping : IDisposable
    {
        /// <summary>The address the hosts file gives for a name, or the name itself.</summary>
        internal static string Resolve(string host)
        {
            string file = Path.Combine(Path.GetDirectoryName(typeof(Ping).Assembly.Location), "hosts");
            if (!File.Exists(file)) return host;
            foreach (string line in File.ReadAllLines(file))
            {
                string[] f = line.Split('#')[0].Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length > 1 && f.Skip(1).Any(n => string.Equals(n, host, StringComparison.OrdinalIgnoreCase))) return f[0];
            }
            return host;
        }

        public PingReply Send(string hostNameOrAddress) { return Send(hostNameOrAddress, 5000); }

        public PingReply Send(string hostNameOrAddress, int timeout)
        {
            try
            {
                using (var p = new System.Net.NetworkInformation.Ping())
                    return new PingReply(p.Send(Resolve(hostNameOrAddress), timeout));
            }
            catch (System.Net.NetworkInformation.PingException e)
            {
                throw new PingException(e.Message, e.InnerException ?? e);
            }
            catch (System.Net.Sockets.SocketException e)
            {
                throw new PingException(e.Message, e);
            }
        }

        public void Dispose() { }
    }
}
