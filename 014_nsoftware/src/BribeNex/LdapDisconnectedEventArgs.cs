using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnDisconnected</b> event of Ldap component.</summary>
  public   class LdapDisconnectedEventArgs : EventArgs {
    /// <summary>
    /// Set by Ldap before OnDisconnected is raised; a value of zero is not interpreted here.
    /// </summary>
    internal int _StatusCode;
    internal string _Description;
    /// <summary>The code that indicates why the disconnection occurred.</summary>
    public int StatusCode { 
      get { 
        int val = _StatusCode;
        return val;
      } 
    }
    
    /// <summary>The disconnection description.</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
  
    public LdapDisconnectedEventArgs() {
    }

  }
}
