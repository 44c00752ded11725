using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnResult</b> event of Ldap component.</summary>
  public   class LdapResultEventArgs : EventArgs {
    /// <summary>
    /// Filled in by Ldap before OnResult is raised.
    /// </summary>
    internal int _MessageId;
    internal string _DN;
    /// <summary>
    /// This matches the ResultCode of the reply to the MessageId request.
    /// </summary>
    internal int _ResultCode;
    internal string _Description;
    /// <summary>Returns the message Id of the result.</summary>
    public int MessageId { 
      get { 
        int val = _MessageId;
        return val;
      } 
    }
    
    /// <summary>Returns the DN of the result.</summary>
    public string DN { 
      get { 
        string val = _DN;
        return val;
      } 
    }
    
    /// <summary>Returns the result code.</summary>
    public int ResultCode { 
      get { 
        int val = _ResultCode;
        return val;
      } 
    }
    
    /// <summary>Returns an error message</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
  
    public LdapResultEventArgs() {
    }

  }
}
