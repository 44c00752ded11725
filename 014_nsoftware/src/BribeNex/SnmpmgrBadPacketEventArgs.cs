/*
 * Carries the details of a bad packet to a handler: the raw bytes and a string view of them, the
 * source address and port, and an error code and description. Report is the only settable value,
 * so code holding _Report can read the handler's choice back.
 */
namespace nsoftware.BribeNex
{
    using System;
    using nsoftware.core;
    using nsoftware.core.j2cs;
    
    public class SnmpmgrBadPacketEventArgs : EventArgs
    {
        internal byte[] _PacketB;
        public byte[] PacketB { get { return _PacketB; } }
        /// <summary>
        /// Recomputed from PacketB through ipw61p.b on every read.
        /// </summary>
        public String Packet { get { return ipw61p.b(PacketB); } }
        internal String _SourceAddress;
        public String SourceAddress { get { return _SourceAddress; } }
        internal int _SourcePort;
        public int SourcePort { get { return _SourcePort; } }
        internal int _ErrorCode;
        public int ErrorCode { get { return _ErrorCode; } }
        internal String _ErrorDescription;
        public String ErrorDescription { get { return _ErrorDescription; } }
        internal bool _Report;
        public bool Report { get { return _Report; } set { _Report = value; } }

        public SnmpmgrBadPacketEventArgs()
		{
		}
    }
}
