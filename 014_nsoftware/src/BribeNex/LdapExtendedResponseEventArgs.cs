using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnExtendedResponse</b> event of Ldap component.</summary>
  public   class LdapExtendedResponseEventArgs : EventArgs {
    /// <summary>
    /// Filled in by Ldap before OnExtendedResponse is raised; MessageId matches the value that
    /// Abandon accepts.
    /// </summary>
    internal int _MessageId;
    internal string _DN;
    internal int _ResultCode;
    internal string _Description;
    internal string _ResponseName;
    /// <summary>
    /// Holds the caller's array directly, so changes made to it are visible to every reader.
    /// </summary>
    internal byte[] _ResponseValueB;
    /// <summary>Returns the message Id of the response.</summary>
    public int MessageId { 
      get { 
        int val = _MessageId;
        return val;
      } 
    }
    
    /// <summary>Returns the Distinguished Name of the response.</summary>
    public string DN { 
      get { 
        string val = _DN;
        return val;
      } 
    }
    
    /// <summary>Returns the result code of the response.</summary>
    public int ResultCode { 
      get { 
        int val = _ResultCode;
        return val;
      } 
    }
    
    /// <summary>Returns an error message if any.</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
    
    /// <summary>Returns the name of the returned extended response.</summary>
    public string ResponseName { 
      get { 
        string val = _ResponseName;
        return val;
      } 
    }
    /// <summary>
    /// Returns the stored array itself; a handler that modifies it changes what other handlers see.
    /// </summary>
    public byte[] ResponseValueB { 
      get { 
        byte[] val = _ResponseValueB;
        return val;
      } 
    }
  
    public LdapExtendedResponseEventArgs() {
    }

  }
}
