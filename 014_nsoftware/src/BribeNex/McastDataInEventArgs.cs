using System;
using nsoftware;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnDataIn</b> event of Mcast component.</summary>
  public   class McastDataInEventArgs : EventArgs {
    /// <summary>
    /// Set by the Mcast component before OnDataIn is raised.
    /// </summary>
    internal byte[] _DatagramB;
    internal string _SourceAddress;
    internal int _SourcePort;
    /// <summary>Contains the packet that has been received.</summary>
    public byte[] DatagramB { 
      get { 
        byte[] val = _DatagramB;
        return val;
      } 
    }
    /// <summary>Contains the packet that has been received.</summary>
    public string Datagram { 
      get { 
        // Decoded from DatagramB on every read, so each call creates a new string.
        string val = ipw61p.b(DatagramB);
        return val;
      } 
    }
    
    /// <summary>Contains the source address from where the datagram originated.</summary>
    public string SourceAddress { 
      get { 
        string val = _SourceAddress;
        return val;
      } 
    }
    
    /// <summary>Contains the port number from where the datagram originated</summary>
    public int SourcePort { 
      get { 
        int val = _SourcePort;
        return val;
      } 
    }
  
    public McastDataInEventArgs() {
    }

  }
}
