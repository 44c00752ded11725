using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnError</b> event of Mcast component.</summary>
  public   class McastErrorEventArgs : EventArgs {
    /// <summary>
    /// Assigned by the Mcast component before OnError is raised.
    /// </summary>
    internal int _ErrorCode;
    internal string _Description;
    /// <summary>The error code.</summary>
    public int ErrorCode { 
      get { 
        int val = _ErrorCode;
        return val;
      } 
    }
    
    /// <summary>A textual description of the message.</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
  
    /// <summary>
    /// Populated by the Mcast component.
    /// </summary>
    public McastErrorEventArgs() {
    }

  }
}
