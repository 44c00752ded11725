/*
 * Holds the engine ID, boots and time, user, security level and source endpoint for a discovery
 * request handler. Only Respond is writable, so the handler's decision can be read back from
 * _Respond after it returns.
 */
namespace nsoftware.BribeNex
{
    using System;
    using nsoftware.core;
    using nsoftware.core.j2cs;
    
    public class SnmpmgrDiscoveryRequestEventArgs : EventArgs
    {
        internal byte[] _EngineIdB;
        public byte[] EngineIdB { get { return _EngineIdB; } }
        /// <summary>
        /// Built from EngineIdB through ipw61p.b on each read.
        /// </summary>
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
        internal bool _Respond;
        public bool Respond { get { return _Respond; } set { _Respond = value; } }

        public SnmpmgrDiscoveryRequestEventArgs()
		{
		}
    }
}
