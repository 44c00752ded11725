using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnConnected</b> event of Ldap component.</summary>
  public   class LdapConnectedEventArgs : EventArgs {
    /// <summary>
    /// Filled in by Ldap before the event is raised.
    /// </summary>
    internal int _StatusCode;
    internal string _Description;
    /// <summary>Returns the status code associated with the connection attempt.</summary>
    public int StatusCode { 
      get { 
        int val = _StatusCode;
        return val;
      } 
    }
    
    /// <summary>Returns a description of the status code.</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
  
    /// <summary>
    /// Fields are set internally after construction.
    /// </summary>
    public LdapConnectedEventArgs() {
    }

  }
}
