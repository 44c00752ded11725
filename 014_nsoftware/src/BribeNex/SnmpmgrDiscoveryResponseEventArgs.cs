/*
 * Has the same engine and source fields as the discovery request args but nothing writable, so a
 * handler can only read them. EngineId is derived from EngineIdB through ipw61p.b each time it is
 * read.
 */
namespace nsoftware.BribeNex
{
    using System;
    using nsoftware.core;
    using nsoftware.core.j2cs;
    
    public class SnmpmgrDiscoveryResponseEventArgs : EventArgs
    {
        internal byte[] _EngineIdB;
        public byte[] EngineIdB { get { return _EngineIdB; } }
        public String EngineId { get { return ipw61p.b(EngineIdB); } }
        internal int _EngineBoots;
        public int EngineBoots { get { return _EngineBoots; } }
        internal int _EngineTime;
        public int EngineTime { get { return _EngineTime; } }
        internal String _User;
        public String User { get { return _User; } }
        internal int _SecurityLevel;
        public int SecurityLevel { get { return _SecurityLevel; } }
        internal String _SourceAddress;
        public String SourceAddress { get { return _SourceAddress; } }
        internal int _SourcePort;
        public int SourcePort { get { return _SourcePort; } }

        public SnmpmgrDiscoveryResponseEventArgs()
		{
		}
    }
}
