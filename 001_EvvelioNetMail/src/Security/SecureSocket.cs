using System;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;

namespace Evvelio.Net.Security.Ssl
{
    // The TLS layer the mail clients use: a socket that knows which security to use and a stream
    // over it that can start TLS at once or later (STARTTLS). The TLS work is the framework's
    // SslStream.

    public enum SecureProtocol
    {
        None,
        TLS1
    }

    public class SecurityOptions
    {
        public SecurityOptions(SecureProtocol protocol)
        {
            Protocol = protocol;
        }

        public SecureProtocol Protocol { get; set; }

        /// <summary>Server name the certificate must carry (the host the user gave).</summary>
        public string CommonName { get; set; }
    }

    public class SecureSocket : Socket
    {
        public SecureSocket(AddressFamily addressFamily, SocketType socketType, ProtocolType protocolType, SecurityOptions options)
            : base(addressFamily, socketType, protocolType)
        {
            Options = options ?? new SecurityOptions(SecureProtocol.None);
        }

        public SecurityOptions Options { get; private set; }
    }

    /// <summary>
    /// Stream over a connected SecureSocket. With TLS1 the TLS handshake runs at construction;
    /// ChangeSecurityProtocol starts TLS on a plain connection. The server certificate must be
    /// valid for CommonName; a program may set its own policy through
    /// ServicePointManager.ServerCertificateValidationCallback, which is then asked instead.
    /// </summary>
    public class SecureNetworkStream : Stream
    {
        private readonly SecureSocket socket;
        private readonly NetworkStream plain;
        private Stream inner;

        public SecureNetworkStream(SecureSocket socket, bool ownsSocket)
        {
            if (socket == null)
                throw new ArgumentNullException("socket");
            this.socket = socket;
            // a server that stops answering (e.g. a plain connection to a TLS port) ends a read with an IOException
            if (socket.ReceiveTimeout == 0)
                socket.ReceiveTimeout = 60000;
            plain = new NetworkStream(socket, ownsSocket);
            inner = plain;
            if (socket.Options.Protocol == SecureProtocol.TLS1)
                ChangeSecurityProtocol(socket.Options);
        }

        public bool IsSecure { get { return inner is SslStream; } }

        /// <summary>True when received data is waiting to be read.</summary>
        public bool DataAvailable
        {
            get { return socket.Available > 0; }
        }

        public void ChangeSecurityProtocol(SecurityOptions options)
        {
            if (options == null)
                throw new ArgumentNullException("options");
            if (options.Protocol != SecureProtocol.TLS1 || IsSecure)
                return;

            string host = options.CommonName ?? socket.Options.CommonName;
            if (string.IsNullOrEmpty(host))
                host = ((IPEndPoint)socket.RemoteEndPoint).Address.ToString();

            SslStream ssl = new SslStream(plain, true, ValidateServerCertificate);
            ssl.AuthenticateAsClient(host, null, SslProtocols.Tls12 | SslProtocols.Tls11 | SslProtocols.Tls, false);
            inner = ssl;
        }

        private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors errors)
        {
            RemoteCertificateValidationCallback policy = ServicePointManager.ServerCertificateValidationCallback;
            if (policy != null)
                return policy(sender, certificate, chain, errors);
            return errors == SslPolicyErrors.None;
        }

        public override bool CanRead { get { return inner.CanRead; } }
        public override bool CanWrite { get { return inner.CanWrite; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanTimeout { get { return true; } }
        public override long Length { get { throw new NotSupportedException(); } }
        public override long Position
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }

        public override int ReadTimeout
        {
            get { return plain.ReadTimeout; }
            set { plain.ReadTimeout = value; }
        }

        public override int WriteTimeout
        {
            get { return plain.WriteTimeout; }
            set { plain.WriteTimeout = value; }
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            return inner.Read(buffer, offset, count);
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            inner.Write(buffer, offset, count);
        }

        public override void Flush()
        {
            inner.Flush();
        }

        public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }

        public override void SetLength(long value) { throw new NotSupportedException(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (inner != plain)
                    inner.Dispose();
                plain.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
