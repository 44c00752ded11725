using System;
using nsoftware;
using nsoftware.core;
using System.ComponentModel;
namespace nsoftware.BribeNex {
  /// <summary>Provides data for the <b>OnSearchPage</b> event of Ldap component.</summary>
  public   class LdapSearchPageEventArgs : EventArgs {
    /// <summary>
    /// Filled in by Ldap for each page of a paged search.
    /// </summary>
    internal int _MessageId;
    internal string _DN;
    internal int _ResultCode;
    internal string _Description;
    /// <summary>
    /// Starts at the value the core object passed in and is copied back to the core object after
    /// handlers run.
    /// </summary>
    internal bool _CancelSearch;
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
    
    /// <summary>If set to true, the search operation stops.</summary>
    public bool CancelSearch {
      get { 
        bool val = _CancelSearch;
        return val;
      } 
      // This is the only writable member; setting true stops the search once the handlers return.
      set { 
      	_CancelSearch = value;
      } 
    }
  
    public LdapSearchPageEventArgs() {
    }

  }
}
