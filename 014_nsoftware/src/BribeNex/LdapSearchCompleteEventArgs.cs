using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnSearchComplete</b> event of Ldap component.</summary>
  public   class LdapSearchCompleteEventArgs : EventArgs {
    /// <summary>
    /// Assigned by Ldap when the search ends.
    /// </summary>
    internal int _MessageId;
    internal string _DN;
    /// <summary>
    /// Carries the final status for the search, including one ended by CancelSearch.
    /// </summary>
    internal int _ResultCode;
    internal string _Description;
    /// <summary>Returns the message Id of the search.</summary>
    public int MessageId { 
      get { 
        int val = _MessageId;
        return val;
      } 
    }
    
    /// <summary>Returns the DN of the response.</summary>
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
    
    /// <summary>Returns an error message</summary>
    public string Description { 
      get { 
        string val = _Description;
        return val;
      } 
    }
  
    public LdapSearchCompleteEventArgs() {
    }

  }
}
