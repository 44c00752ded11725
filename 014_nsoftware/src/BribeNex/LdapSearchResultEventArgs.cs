using System;
using nsoftware;
using nsoftware.core;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnSearchResult</b> event of Ldap component.</summary>
  public   class LdapSearchResultEventArgs : EventArgs {
    /// <summary>
    /// Raised once for each entry found.
    /// </summary>
    internal int _MessageId;
    /// <summary>
    /// Assigned by Ldap before raising OnSearchResult.
    /// </summary>
    internal string _DN;
    /// <summary>Returns the message Id of the returned search result.</summary>
    public int MessageId { 
      get { 
        int val = _MessageId;
        return val;
      } 
    }
    
    /// <summary>Returns the DN of the search result.</summary>
    public string DN { 
      get { 
        string val = _DN;
        return val;
      } 
    }
  
    public LdapSearchResultEventArgs() {
    }

  }
}
