using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnConnectionStatus</b> event of Ldap component.</summary>
  public   class LdapConnectionStatusEventArgs : EventArgs {
    /// <summary>
    /// Filled in by Ldap from the core callback before the event is raised.
    /// </summary>
    internal string _ConnectionEvent;
    internal int _StatusCode;
    internal string _Description;
    /// <summary>The connection event.</summary>
    public string ConnectionEvent { 
      get { 
        string val = _ConnectionEvent;
        return val;
      } 
    }
    
    /// <summary>The status code.</summary>
    public int StatusCode { 
      get { 
        int val = _StatusCode;
        return val;
      } 
    }
    
    /// <summary>The human-readable message.</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
  
    /// <summary>
    /// Instances are populated by Ldap only; the public properties are read-only.
    /// </summary>
    public LdapConnectionStatusEventArgs() {
    }

  }
}
