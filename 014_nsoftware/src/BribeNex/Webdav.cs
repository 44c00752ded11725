using System;
using System.ComponentModel;
using nsoftware.BribeNex;
using nsoftware.core;

namespace nsoftware.BribeNex
{
  /// <summary>
  ///   The Webdav component provides complete access to Web Distributed Authoring and Versioning resources.
  ///
  /// <p><b>Remarks:</b></p> 
  /// 
  /// <p>The Webdav component implements the protocol for access of WebDAV resources, which includes an HTTP connection with WebDAV extensions. The component allows you to upload and download files, create remote directories, apply/remove locks, and exercise other features of the WebDAV protocol. The Timeout property determines for how long the component will wait during a communication operation before returning control to the application.</p> 
  /// 
  /// <p>To do a Resource Put, use the PutResource method. Similarly, to do a Resource Get, use the GetResource method. To post data to a resource. i.e. process a web form, use the PostToResource method.</p> 
  /// 
  /// <p>To connect through a WebDAV-aware proxy, specify the <b>FirewallHost</b> to be the IP address of the proxy, and specify the <b>FirewallPort</b>. If proxy authentication is required, set the <b>FirewallUser</b> and <b>FirewallPassword</b> properties.</p> 
  /// 
  /// <p>Valid values for the <b>AuthScheme</b> property are:</p> 
  /// 
  /// <table border="1" cellpadding="5">
  /// 	<tr bgcolor="#E0E0E0"><td><p>asBasic (0)</p></td><td><p><b>HTTP Basic</b></p><p>Cleartext Basic authentication is enabled. Note that when using this scheme, login and password information are sent in the clear.</p></td></tr> 
  /// 	<tr bgcolor="#E0E0E0"><td><p>asDigest (1)</p></td><td><p><b>HTTP Digest</b></p><p>Digest authentication is enabled.</p></td></tr> 
  /// 	<tr bgcolor="#E0E0E0"><td><p>asProprietary (4)</p></td><td><p><b>Proprietary</b></p><p>Microsoft NTLM authentication is enabled.</p></td></tr> 
  /// </table>
  /// 
  /// <p>NTLM authentication only works in the synchronous event model, which is the default. Digest authentication is known to work with Windows 2003, but there are reports that it does not work with the older IIS.</p> 
  /// </summary>
  public class Webdav : System.ComponentModel.Component, nsoftware.core.ipw61ey
  {

    /// <summary>
    /// The name of a cookie.
    /// </summary>
    public class CookieNameIndexer {
      /// <summary>
      /// Every indexer below follows the same pattern: strings are converted to and from ipw61s
      /// with e and c, and core ipw61bn exceptions are rethrown as BribeNexWebdavException, so
      /// callers only ever see the component's own exception type.
      /// </summary>
      private nsoftware.core.ipw61az obj;
      internal CookieNameIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        get {
          try {
            // Which indexes are valid depends on CookieCount; the range check is left to the core
            // object.
            return nsoftware.core.j2cs.ipw61s.c(obj.dk(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            obj.im(index,nsoftware.core.j2cs.ipw61s.e(value));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The value of a cookie.
    /// </summary>
    public class CookieValueIndexer {
      private nsoftware.core.ipw61az obj;
      internal CookieValueIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        get {
          try {
            return nsoftware.core.j2cs.ipw61s.c(obj.dj(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            obj.il(index,nsoftware.core.j2cs.ipw61s.e(value));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The set of prefixes which may be used to create namespaces.
    /// </summary>
    public class NamespacePrefixesIndexer {
      private nsoftware.core.ipw61az obj;
      internal NamespacePrefixesIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        get {
          try {
            return nsoftware.core.j2cs.ipw61s.c(obj.c5(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            obj.ic(index,nsoftware.core.j2cs.ipw61s.e(value));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The set of namespaces associated with the property names.
    /// </summary>
    public class NamespacesIndexer {
      private nsoftware.core.ipw61az obj;
      internal NamespacesIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        get {
          try {
            return nsoftware.core.j2cs.ipw61s.c(obj.cy(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            obj.h8(index,nsoftware.core.j2cs.ipw61s.e(value));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The set of property names.
    /// </summary>
    public class PropertyNameIndexer {
      private nsoftware.core.ipw61az obj;
      internal PropertyNameIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        get {
          try {
            return nsoftware.core.j2cs.ipw61s.c(obj.c4(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            obj.ia(index,nsoftware.core.j2cs.ipw61s.e(value));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The set of operations to apply to properties on each resource.
    /// </summary>
    public class PropertyOperationIndexer {
      private nsoftware.core.ipw61az obj;
      internal PropertyOperationIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public nsoftware.BribeNex.WebdavPropertyOperations this[int index]  {
        get {
          try {
            // The core stores the operation as an int, and the cast does not check it against the
            // enum's defined values.
            return (WebdavPropertyOperations)obj.cx(index);
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            // The enum is written as its int value, so any int cast to WebdavPropertyOperations
            // reaches the core unchanged.
            obj.hk(index,(int)value);
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The status of processing the property on each resource.
    /// </summary>
    public class PropertyStatusIndexer {
      private nsoftware.core.ipw61az obj;
      internal PropertyStatusIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        // Read only: statuses come from the server's reply, so there is no setter.
        get {
          try {
            return nsoftware.core.j2cs.ipw61s.c(obj.cv(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }
    
    /// <summary>
    /// The set of property values.
    /// </summary>
    public class PropertyValueIndexer {
      private nsoftware.core.ipw61az obj;
      internal PropertyValueIndexer(Object obj) {
        this.obj = (nsoftware.core.ipw61az)obj;
      }
      /// <returns>The value of the item in the collection.</returns>
      public string this[int index]  {
        get {
          try {
            return nsoftware.core.j2cs.ipw61s.c(obj.c0(index));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
        set {
          try {
            obj.ib(index,nsoftware.core.j2cs.ipw61s.e(value));
          }
          catch (nsoftware.core.ipw61bn e) {
            throw new BribeNexWebdavException(e);
          }
        }
      }
    }

    internal nsoftware.core.ipw61az obj;
    private Webdav.CookieNameIndexer _CookieName;
    private Webdav.CookieValueIndexer _CookieValue;
    private Webdav.NamespacePrefixesIndexer _NamespacePrefixes;
    private Webdav.NamespacesIndexer _Namespaces;
    private Webdav.PropertyNameIndexer _PropertyName;
    private Webdav.PropertyOperationIndexer _PropertyOperation;
    private Webdav.PropertyStatusIndexer _PropertyStatus;
    private Webdav.PropertyValueIndexer _PropertyValue;

    public Webdav() : this(null, null) {
    }
    
    public Webdav(System.ComponentModel.IContainer container) : this(container, null) {
    }
    
    public Webdav(string initstr)  : this(null, initstr) {
    }
    
    public Webdav(System.ComponentModel.IContainer container, string initstr) {
      if (container != null) container.Add(this);
      string __initstr = initstr;
      try {
        // The core object receives this instance twice, and Webdav implements ipw61ey, whose
        // members below turn core callbacks into the public events. It must exist before any
        // indexer is created, because each indexer keeps its own reference to it.
        obj = new nsoftware.core.ipw61az(this, this);
        // Every indexer wraps the same core object, so reading or writing through them reads or
        // writes the state behind the matching Count property.
        CookieName = new CookieNameIndexer(obj);
        CookieValue = new CookieValueIndexer(obj);
        NamespacePrefixes = new NamespacePrefixesIndexer(obj);
        Namespaces = new NamespacesIndexer(obj);
        PropertyName = new PropertyNameIndexer(obj);
        PropertyOperation = new PropertyOperationIndexer(obj);
        PropertyStatus = new PropertyStatusIndexer(obj);
        PropertyValue = new PropertyValueIndexer(obj);
        // The defaults below are pushed through the same setters the public properties use: empty
        // strings for text settings and zero for numeric and enum settings.
        obj.az(nsoftware.core.j2cs.ipw61s.e(""));
        obj.dn((int)0);
        obj.cz((int)0);
        obj.br(nsoftware.core.j2cs.ipw61s.e(""));
        obj.bn(nsoftware.core.j2cs.ipw61s.e(""));
        obj.dr((int)0);
        obj.dt((int)0);
        obj.bm(nsoftware.core.j2cs.ipw61s.e(""));
        obj.de((int)0);
        obj.m(nsoftware.core.j2cs.ipw61s.e(""));
        obj.ac(nsoftware.core.j2cs.ipw61s.e(""));
        obj.ab(nsoftware.core.j2cs.ipw61s.e(""));
        obj.cw((int)0);
        obj.r(nsoftware.core.j2cs.ipw61s.e(""));
        obj.v(nsoftware.core.j2cs.ipw61s.e(""));
        obj.ba(nsoftware.core.j2cs.ipw61s.e(""));
        ((nsoftware.core.ipw61b6)obj).a2(60);
        obj.a8(nsoftware.core.j2cs.ipw61s.e(""));
      } catch (nsoftware.core.ipw61bn e) {
      }
      // The product id 61 and the init string are handed to ipw61c8.y after the core object is
      // built; a null init string is passed as an empty string, so the call always receives a
      // non-null value.
      if (__initstr != null) {
        nsoftware.core.ipw61c8.checkLicense((int)61, typeof(Webdav), __initstr);
      } else {
        nsoftware.core.ipw61c8.checkLicense((int)61, typeof(Webdav), "");
      }
    }
    /// <summary>
    /// Always returns null here, so GetHttpContext can only yield null.
    /// </summary>
    private static object GetHttpContextBase() { 
      object context = null;
      return context;
    }

    /// <summary>
    /// Any exception from the base call is turned into a null result, so callers never see an
    /// exception from this method.
    /// </summary>
    private static object GetHttpContext() {
      try {
        return GetHttpContextBase(); 
      } catch {
        return null;
      }
    }

    /// <summary>
    /// Always returns false here.
    /// </summary>
    private static bool FromLocalHostBase() { 
      bool __retval = false;
      return __retval; 
    }

    /// <summary>
    /// An exception from the base call is turned into false, so callers never see one.
    /// </summary>
    private static bool FromLocalHost() {
      try {
        return FromLocalHostBase(); 
      } catch {
        return false;
      }
    }

    /// <summary>
    /// Disposes only the core object; the indexers hold references to it and must not be used after
    /// this point.
    /// </summary>
    private void MyDispose() {
      obj.Dispose();
    }
    
    /// <summary>
    /// The core object is disposed first; the finally block makes sure the base Component is
    /// disposed even if that throws.
    /// </summary>
    protected override void Dispose(bool disposing) {
      try {
        MyDispose();
      } finally {
        base.Dispose(disposing);
      }
    }
    
    /// <summary>
    /// The getter always returns an empty string and the setter discards its value.
    /// </summary>
    public string About {
      get {
        string __result = "";
        return __result;
      }
      set {
      }
    }
   #region Events
    
    /// <summary>
    /// Declared here but not referenced anywhere in this class.
    /// </summary>
    private static readonly Object licenseManagerLock = new Object();
    
    /// <summary>
    ///   This event is fired immediately after a connection completes (successfully or not).
    /// </summary>
    
    public delegate void OnConnectedHandler(object sender, WebdavConnectedEventArgs e);
    public event OnConnectedHandler OnConnected;
    
    /// <summary>
    /// ipw61ey has several members named bs and bt, told apart only by their parameter lists, so
    /// the signature decides which event a callback raises.
    /// </summary>
    void nsoftware.core.ipw61ey.bs(int statusCode, nsoftware.core.j2cs.ipw61s description) {
      if (!(OnConnected == null)) {
        WebdavConnectedEventArgs __e = new WebdavConnectedEventArgs();
        __e._StatusCode = statusCode;
        __e._Description = nsoftware.core.j2cs.ipw61s.c(description);
        try {
          OnConnected(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          // A handler exception is wrapped in ipw61bn and rethrown only when obj.hh() returns
          // false; when it returns true, the exception is dropped and the operation carries on.
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired to indicates changes in the connection state.
    /// </summary>
    
    public delegate void OnConnectionStatusHandler(object sender, WebdavConnectionStatusEventArgs e);
    public event OnConnectionStatusHandler OnConnectionStatus;
    
    void nsoftware.core.ipw61ey.bs(nsoftware.core.j2cs.ipw61s connectionEvent, int statusCode, nsoftware.core.j2cs.ipw61s description) {
      if (!(OnConnectionStatus == null)) {
        WebdavConnectionStatusEventArgs __e = new WebdavConnectionStatusEventArgs();
        __e._ConnectionEvent = nsoftware.core.j2cs.ipw61s.c(connectionEvent);
        __e._StatusCode = statusCode;
        __e._Description = nsoftware.core.j2cs.ipw61s.c(description);
        try {
          OnConnectionStatus(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired once for each resource contained in a directory listing.
    /// </summary>
    
    public delegate void OnDirListHandler(object sender, WebdavDirListEventArgs e);
    public event OnDirListHandler OnDirList;
    
    void nsoftware.core.ipw61ey.bs(nsoftware.core.j2cs.ipw61s resourceURI, nsoftware.core.j2cs.ipw61s displayName, nsoftware.core.j2cs.ipw61s contentLanguage, nsoftware.core.j2cs.ipw61s contentLength, nsoftware.core.j2cs.ipw61s contentType, nsoftware.core.j2cs.ipw61s lastModified) {
      if (!(OnDirList == null)) {
        WebdavDirListEventArgs __e = new WebdavDirListEventArgs();
        __e._ResourceURI = nsoftware.core.j2cs.ipw61s.c(resourceURI);
        __e._DisplayName = nsoftware.core.j2cs.ipw61s.c(displayName);
        __e._ContentLanguage = nsoftware.core.j2cs.ipw61s.c(contentLanguage);
        __e._ContentLength = nsoftware.core.j2cs.ipw61s.c(contentLength);
        __e._ContentType = nsoftware.core.j2cs.ipw61s.c(contentType);
        __e._LastModified = nsoftware.core.j2cs.ipw61s.c(lastModified);
        try {
          OnDirList(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired when a WebDAV connection is terminated.
    /// </summary>
    
    public delegate void OnDisconnectedHandler(object sender, WebdavDisconnectedEventArgs e);
    public event OnDisconnectedHandler OnDisconnected;
    
    void nsoftware.core.ipw61ey.bt(int statusCode, nsoftware.core.j2cs.ipw61s description) {
      if (!(OnDisconnected == null)) {
        WebdavDisconnectedEventArgs __e = new WebdavDisconnectedEventArgs();
        __e._StatusCode = statusCode;
        __e._Description = nsoftware.core.j2cs.ipw61s.c(description);
        try {
          OnDisconnected(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired when a WebDAV transfer ends.
    /// </summary>
    
    public delegate void OnEndTransferHandler(object sender, WebdavEndTransferEventArgs e);
    public event OnEndTransferHandler OnEndTransfer;
    
    void nsoftware.core.ipw61ey.bs() {
      if (!(OnEndTransfer == null)) {
        WebdavEndTransferEventArgs __e = new WebdavEndTransferEventArgs();
        try {
          OnEndTransfer(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired when information about errors during HTTP transfer is available.
    /// </summary>
    
    public delegate void OnErrorHandler(object sender, WebdavErrorEventArgs e);
    public event OnErrorHandler OnError;
    
    void nsoftware.core.ipw61ey.bu(int errorCode, nsoftware.core.j2cs.ipw61s description) {
      if (!(OnError == null)) {
        WebdavErrorEventArgs __e = new WebdavErrorEventArgs();
        __e._ErrorCode = errorCode;
        __e._Description = nsoftware.core.j2cs.ipw61s.c(description);
        try {
          OnError(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired every time a header line comes in.
    /// </summary>
    
    public delegate void OnHeaderHandler(object sender, WebdavHeaderEventArgs e);
    public event OnHeaderHandler OnHeader;
    
    void nsoftware.core.ipw61ey.bs(nsoftware.core.j2cs.ipw61s field, nsoftware.core.j2cs.ipw61s value) {
      if (!(OnHeader == null)) {
        WebdavHeaderEventArgs __e = new WebdavHeaderEventArgs();
        __e._Field = nsoftware.core.j2cs.ipw61s.c(field);
        __e._Value = nsoftware.core.j2cs.ipw61s.c(value);
        try {
          OnHeader(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired when a redirect from a URL to another is requested by the server.
    /// </summary>
    
    public delegate void OnRedirectHandler(object sender, WebdavRedirectEventArgs e);
    public event OnRedirectHandler OnRedirect;
    
    void nsoftware.core.ipw61ey.bs(nsoftware.core.j2cs.ipw61s location, bool[] accept) {
      if (!(OnRedirect == null)) {
        WebdavRedirectEventArgs __e = new WebdavRedirectEventArgs();
        __e._Location = nsoftware.core.j2cs.ipw61s.c(location);
        // The accept flag travels in a one-element array so the handler's choice can be written
        // back to the caller; only element 0 is read or written.
        __e._Accept = accept[0];
        try {
          OnRedirect(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
        // The value is copied back even when the handler threw and the exception was dropped, so a
        // handler that set Accept before failing still has its choice applied.
        accept[0] = __e._Accept;
      }
    }
    
    /// <summary>
    ///   This event is fired for each set of properties after an operation such as <b>FindProperties</b>. 
    /// </summary>
    
    public delegate void OnResourcePropertiesHandler(object sender, WebdavResourcePropertiesEventArgs e);
    public event OnResourcePropertiesHandler OnResourceProperties;
    
    void nsoftware.core.ipw61ey.bt(nsoftware.core.j2cs.ipw61s resourceURI, nsoftware.core.j2cs.ipw61s resourceProperties) {
      if (!(OnResourceProperties == null)) {
        WebdavResourcePropertiesEventArgs __e = new WebdavResourcePropertiesEventArgs();
        __e._ResourceURI = nsoftware.core.j2cs.ipw61s.c(resourceURI);
        __e._ResourceProperties = nsoftware.core.j2cs.ipw61s.c(resourceProperties);
        try {
          OnResourceProperties(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   Fires when the server requests that the client store cookie information.
    /// </summary>
    
    public delegate void OnSetCookieHandler(object sender, WebdavSetCookieEventArgs e);
    public event OnSetCookieHandler OnSetCookie;
    
    void nsoftware.core.ipw61ey.bs(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, nsoftware.core.j2cs.ipw61s expires, nsoftware.core.j2cs.ipw61s domain, nsoftware.core.j2cs.ipw61s path, bool secure) {
      if (!(OnSetCookie == null)) {
        WebdavSetCookieEventArgs __e = new WebdavSetCookieEventArgs();
        __e._Name = nsoftware.core.j2cs.ipw61s.c(name);
        __e._Value = nsoftware.core.j2cs.ipw61s.c(value);
        __e._Expires = nsoftware.core.j2cs.ipw61s.c(expires);
        __e._Domain = nsoftware.core.j2cs.ipw61s.c(domain);
        __e._Path = nsoftware.core.j2cs.ipw61s.c(path);
        __e._Secure = secure;
        try {
          OnSetCookie(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired when a WebDAV transfer starts.
    /// </summary>
    
    public delegate void OnStartTransferHandler(object sender, WebdavStartTransferEventArgs e);
    public event OnStartTransferHandler OnStartTransfer;
    
    void nsoftware.core.ipw61ey.bt() {
      if (!(OnStartTransfer == null)) {
        WebdavStartTransferEventArgs __e = new WebdavStartTransferEventArgs();
        try {
          OnStartTransfer(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired every time a status line comes in.
    /// </summary>
    
    public delegate void OnStatusHandler(object sender, WebdavStatusEventArgs e);
    public event OnStatusHandler OnStatus;
    
    void nsoftware.core.ipw61ey.bt(nsoftware.core.j2cs.ipw61s HTTPVersion, int statusCode, nsoftware.core.j2cs.ipw61s description) {
      if (!(OnStatus == null)) {
        WebdavStatusEventArgs __e = new WebdavStatusEventArgs();
        __e._HTTPVersion = nsoftware.core.j2cs.ipw61s.c(HTTPVersion);
        __e._StatusCode = statusCode;
        __e._Description = nsoftware.core.j2cs.ipw61s.c(description);
        try {
          OnStatus(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    
    /// <summary>
    ///   This event is fired during a WebDAV transfer.
    /// </summary>
    
    public delegate void OnTransferHandler(object sender, WebdavTransferEventArgs e);
    public event OnTransferHandler OnTransfer;
    
    /// <summary>
    /// Fired for each chunk of a transfer; bytesTransferred is the running count reported by the
    /// core.
    /// </summary>
    void nsoftware.core.ipw61ey.bs(long bytesTransferred, byte[] text) {
      if (!(OnTransfer == null)) {
        WebdavTransferEventArgs __e = new WebdavTransferEventArgs();
        __e._BytesTransferred = bytesTransferred;
        // The byte array is handed to the event args as is, with no copy, so a handler sees the
        // same buffer the core passed in.
        __e._TextB = text;
        try {
          OnTransfer(this, __e);
        }
        catch (Exception e) {
          nsoftware.core.ipw61bn __cfex = new nsoftware.core.ipw61bn(e);
          if (!obj.hh())
            throw __cfex;            
        }
      }
    }
    #endregion
    
    #region Properties
    /// <summary>
    ///   The values to accept from the HTTP server for the Accept header.
    /// </summary>
    ///
    /// <remarks>
    ///   The string specifies the order of preference by listing any number of media types in order from most to least preferred. An example is shown below.
    ///   <pre>
    /// 	text&#47;xml;q=0.9, text&#47;html;q=0.3
    ///   </pre>
    ///   In the value above, the media types have different quality values assigned for preference and a set of parameters can also be provided. The "q" is the quality factor and 0.9 and 0.3 are chosen as the examples for the preference value. The last parameter, the version number, is omitted here.
    /// </remarks>
    [DefaultValue("")]
    public string Accept {
      get {
        // Property getters call the core without catching ipw61bn, unlike the setters, so a
        // failing read would surface as the core exception type.
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.fy());
        return __result;
      }
      set {
        try {
          obj.az(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   Determines the type of authentication to perform when connecting to an HTTP server.
    /// </summary>
    ///
    /// <remarks>
    /// 
    /// Valid values for the <b>AuthScheme</b> property are:
    /// 
    /// <table border="1" cellpadding="5">
    /// <tr bgcolor="#E0E0E0"><td>asBasic (0)</td><td>
    /// <p><b>HTTP Basic</b></p>
    /// <p>Cleartext Basic authentication is enabled. Note that when using this scheme, login and password information are sent in the clear.</p>
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>asDigest (1)</td><td>
    /// <p><b>HTTP Digest</b></p>
    /// <p>Digest authentication is enabled.</p>
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>asProprietary (4)</td><td>
    /// <p><b>Proprietary</b></p>
    /// <p>Microsoft NTLM authentication is enabled.</p>
    /// </td></tr>
    /// </table>
    /// 
    /// NTLM authentication only works in the synchronous event model, which is the default. Digest authentication is known to work with Windows 2003, but there are reports that it does not work with the older IIS.
    /// 
    /// </remarks>
    [DefaultValue(0)]
    public WebdavAuthSchemes AuthScheme {
      get {
        WebdavAuthSchemes __result = (WebdavAuthSchemes)obj.fo();
        return __result;
      }
      set {
        try {
          obj.dn((int)value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The number of records in the Cookie arrays.
    /// </summary>
    ///
    /// <remarks>
    ///   This property controls the size of the following arrays:
    ///   <ul>
    ///   <li> CookieName</li>
    ///   <li> CookieValue</li>
    ///   </ul>
    ///   
    ///   <p> This property tells the component how many cookie items are stored in each of the arrays listed above. The user can add cookies to be accompanied with the next communication with the server by increasing this property beyond 0 and setting the corresponding cookie values in the indexed arrays. This property should be set to 0 before making a new method call to neglect the sending of the same cookie.</p>
    /// </remarks>
    [DefaultValue(0)]
    public int CookieCount {
      get {
        int __result = obj.e9();
        return __result;
      }
      // Setting the count resizes both the CookieName and CookieValue arrays together; entries
      // beyond the new count are no longer sent.
      set {
        try {
          obj.dl(value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The name of a cookie.
    /// </summary>
    public Webdav.CookieNameIndexer CookieName {
      get {
        Webdav.CookieNameIndexer __result = _CookieName;
        return __result;
      }
      // Replacing the indexer only swaps this wrapper; the data held by the core object is left
      // untouched, and a null value would make later indexing throw NullReferenceException.
      set {
        _CookieName = value;
      }
    }

    /// <summary>
    ///   The value of a cookie.
    /// </summary>
    public Webdav.CookieValueIndexer CookieValue {
      get {
        Webdav.CookieValueIndexer __result = _CookieValue;
        return __result;
      }
      set {
        _CookieValue = value;
      }
    }

    /// <summary>
    ///   The depth of the request. Set this property to control exactly what will be selected through a <b>FindProperties</b>, <b>ListDirectory</b>, or <b>DeleteResource</b> method, or what will be locked through <b>LockResource</b>.
    /// </summary>
    ///
    /// <remarks>Valid values for the <b>Depth</b> property are:
    /// 
    /// <table border="1" cellpadding="5">
    /// <tr bgcolor="#E0E0E0"><td>drZero (0)</td><td>
    /// Apply to the requested resource only.
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>drOne (1)</td><td>
    /// Apply to the directory and all its immediate files only.
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>drInfinity (2)</td><td>
    /// Apply to the directory and all its immediate files, its subdirectories, and all those subdirectories' immediate files(i.e.the entire submap of the request URI).
    /// </td></tr>
    /// </table>
    /// </remarks>
    [DefaultValue(0)]
    public nsoftware.BribeNex.WebdavDepths Depth {
      get {
        WebdavDepths __result = (WebdavDepths)obj.ee();
        return __result;
      }
      set {
        try {
          obj.cz((int)value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   Name or IP address of firewall (optional).
    /// </summary>
    [DefaultValue("")]
    public string FirewallHost {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.gz());
        return __result;
      }
      set {
        try {
          obj.br(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   Password for firewall (optional).
    /// </summary>
    [DefaultValue("")]
    public string FirewallPassword {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.g6());
        return __result;
      }
      set {
        try {
          obj.bn(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   TCP port for the FirewallHost.
    /// </summary>
    [DefaultValue(0)]
    public int FirewallPort {
      get {
        int __result = obj.g3();
        return __result;
      }
      set {
        try {
          obj.dr(value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   Determines the type of the firewall to connect through.
    /// </summary>
    ///
    /// <remarks>The following are possible values.
    /// 
    /// <table border="1" cellpadding="5"><tr bgcolor="#E0E0E0"><td>ftNone (0)</td><td>No firewall system should be used.</td></tr><tr bgcolor="#E0E0E0"><td>ftTunnel (1)</td><td>SOCKS version 4 Tunneling. </td></tr><tr bgcolor="#E0E0E0"><td>ftSOCK4 (2)</td><td>SOCKS version 4.</td></tr><tr bgcolor="#E0E0E0"><td>ftSOCK5 (3)</td><td>SOCKS version 5, RFC 1928.</td></tr><tr bgcolor="#E0E0E0"><td>ftPseudoTunnel (5)</td><td>Used for connecting through proxy servers based on pseudo tunneling (also known as "PersistentConnection"). This model allows firewall access (sending) of communication data only if HTTP requests are used to encapsulate the data. This mode is usually supported only by proxy servers.</td></tr></table>
    /// </remarks>
    [DefaultValue(0)]
    public nsoftware.BribeNex.WebdavFirewallTypes FirewallType {
      get {
        WebdavFirewallTypes __result = (WebdavFirewallTypes)obj.g9();
        return __result;
      }
      set {
        try {
          obj.dt((int)value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   User for firewall (optional).
    /// </summary>
    [DefaultValue("")]
    public string FirewallUser {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.gp());
        return __result;
      }
      set {
        try {
          obj.bm(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The component's behavior in the case it encounters a directive to redirect the request to another resource.
    /// </summary>
    ///
    /// <remarks>When the component encounters a directive to redirect the request to another resource (usually indicated by a 3xx status code from the server), this property determines its response. The following are possible values for <b>FollowRedirects</b>. Unless otherwise noted, the component will automatically reformat a POST request as a GET request, and generate an appropriate Host header, per the latest HTTP specifications (RFC2616) governing these situations.
    /// 
    /// <table border="1" cellpadding="5">
    /// <tr bgcolor="#E0E0E0"><td>frNever (0)</td><td>
    /// Redirects are never followed. The component calls its <b>OnRedirect</b> event, with the relevant URL encoded, and completes.
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>frAutomatic (1)</td><td>
    /// Automatic redirection. This corresponds to the normal operation of Web browsers.
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>frAlways (2)</td><td>
    /// Redirects are always followed. This is the only setting that will direct the component to follow redirects that cause automatic reformatting of POST requests; however, this reformat is in violation of RFC 2616, unless the user has confirmed the action.
    /// </td></tr>
    /// <tr bgcolor="#E0E0E0"><td>frConfirm (3)</td><td>
    /// Redirects are followed with user confirmation. This setting causes the component to pause whenever a redirect is encountered, to call its <b>OnRedirect</b> event, and to wait for a response. The component returns an error in the case that no response is returned by the client.
    /// </td></tr>
    /// </table>
    /// </remarks>
    [DefaultValue(0)]
    public nsoftware.BribeNex.WebdavFollowRedirects FollowRedirects {
      get {
        WebdavFollowRedirects __result = (WebdavFollowRedirects)obj.fl();
        return __result;
      }
      set {
        try {
          obj.de((int)value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   Whether the component is waiting for a response.
    /// </summary>
    [DefaultValue(true)]
    public bool Idle {
      // Read only; there is no setter, so the state can only be changed by the core.
      get {
        bool __result = obj.e3();
        return __result;
      }
    }
    
    /// <summary>
    ///   A file to GET or POST from, or the file that will be generated as a <b>FindProperties</b> result.
    /// </summary>
    ///
    /// <remarks>This is the path and filename of a local file that is to be one of the following:
    /// <ul>
    /// <li>A file to upload to the server in response to a <b>PutResource</b> request or as POST data (with the <b>PostToResource</b> method).</li>
    /// <li>A file where data is to be saved as it is downloaded via a GET request (the <b>GetResource</b> method).</li>
    /// <li>A file to save the output to from a <b>FindProperties</b> request. This causes data to be written to the file and not to the <b>OnTransfer</b> event. Note that by default, this property is not set, causing data to come through OnTransfer.</li>
    /// </ul>
    /// </remarks>
    [DefaultValue("")]
    public string LocalFile {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.l());
        return __result;
      }
      set {
        try {
          obj.m(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The owner field of the lock request.
    /// </summary>
    [DefaultValue("")]
    public string LockOwner {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.ek());
        return __result;
      }
      set {
        try {
          obj.ac(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The scope of the lock request.
    /// </summary>
    ///
    /// <remarks>The following are possible values:
    /// <table border="1" cellpadding="5">
    /// <tr><td>exclusive</td></tr>
    /// <tr><td>shared.</td></tr>
    /// </table>
    /// </remarks>
    [DefaultValue("")]
    public string LockScope {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.eh());
        return __result;
      }
      set {
        try {
          obj.ab(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The seconds remaining in the lock's timeout.
    /// </summary>
    [DefaultValue(0)]
    public int LockTimeout {
      get {
        int __result = obj.ed();
        return __result;
      }
      set {
        try {
          obj.cw(value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   A list of one or more tokens (delimited by a space character " ") that will be used in the lock request.
    /// </summary>
    ///
    /// <remarks>Each lock token is unique and indicates independent locks that apply to the resource. Every token provided to the server is provided with all subsequent requests during WebDAV operation. The <b>LockTokens</b> may be obtained from the HREF tag in the response to a WebDAV discovery request.
    /// 
    /// If the lock request were made with no tokens (omit the <b>LockTokens</b>), the server will lock the resource and issue a token.
    /// </remarks>
    [DefaultValue("")]
    public string LockTokens {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.ej());
        return __result;
      }
      set {
        try {
          obj.r(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The type field of the lock request.
    /// </summary>
    [DefaultValue("")]
    public string LockType {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.em());
        return __result;
      }
      set {
        try {
          obj.v(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The number of records in the Namespace arrays.
    /// </summary>
    ///
    /// <remarks>This property controls the size of the following arrays:
    /// <ul>
    /// <li> NamespacePrefixes</li>
    /// <li> Namespaces</li>
    /// </ul><p>This property tells the component how many namespaces are stored in each of the arrays listed above. The user can add namespaces that will be used with the next PROPFIND operation by increasing this property beyond 0 and setting the corresponding values in the indexed arrays. This property should be set to 0 before making a new method call to neglect the sending of the prefix, namespace pair more than once.</p></remarks>
    [DefaultValue(0)]
    public int NamespaceCount {
      // Setting the count resizes both the NamespacePrefixes and Namespaces arrays together.
      get {
        int __result = obj.eg();
        return __result;
      }
      set {
        try {
          obj.c1(value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The set of prefixes which may be used to create namespaces.
    /// </summary>
    public Webdav.NamespacePrefixesIndexer NamespacePrefixes {
      get {
        Webdav.NamespacePrefixesIndexer __result = _NamespacePrefixes;
        return __result;
      }
      set {
        _NamespacePrefixes = value;
      }
    }

    /// <summary>
    ///   The set of namespaces associated with the property names.
    /// </summary>
    public Webdav.NamespacesIndexer Namespaces {
      get {
        Webdav.NamespacesIndexer __result = _Namespaces;
        return __result;
      }
      set {
        _Namespaces = value;
      }
    }

    /// <summary>
    ///   Can be used to specify additional headers in an HTTP request.
    /// </summary>
    ///
    /// <remarks>The user can add any number of HTTP headers during an HTTP request. This is accomplished by providing a list of headers in this property. Each header is to be separated by a newline (\r\n) characters. For example:
    /// <pre>
    /// 	"X_Header1: value1\r\nX_Header2: value2\r\n"
    ///   </pre></remarks>
    [DefaultValue("")]
    public string OtherHeaders {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.e1());
        return __result;
      }
      set {
        try {
          obj.af(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   A password if Microsoft native NTLM authentication is being used.
    /// </summary>
    ///
    /// <remarks>This property should be set to a valid Windows password when using Windows NT/2000 security settings.</remarks>
    [DefaultValue("")]
    public string Password {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.fh());
        return __result;
      }
      set {
        try {
          obj.ba(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The number of records in the Property arrays.
    /// </summary>
    ///
    /// <remarks>This property controls the size of the following arrays:
    /// <ul>
    /// <li> PropertyName</li>
    /// <li> PropertyValue</li>
    /// <li> PropertyOperation</li>
    /// <li> PropertyStatus</li>
    /// </ul>
    /// 
    /// <p> This property tells the component how many properties are stored in each of the arrays listed above. The user can add properties that will be used with the next PROPPATCH and PROPFIND methods by increasing this property beyond 0 and setting the corresponding values in the indexed arrays. This property should be set to 0 before making a new method call to neglect the sending of the same property. Also, namespace/name pairs should not be repeated here and in the Namespace arrays.</p></remarks>
    [DefaultValue(0)]
    public int PropertyCount {
      // Setting the count resizes the PropertyName, PropertyValue, PropertyOperation and
      // PropertyStatus arrays together.
      get {
        int __result = obj.ef();
        return __result;
      }
      set {
        try {
          obj.c3(value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   The names of the set of properties.
    /// </summary>
    public Webdav.PropertyNameIndexer PropertyName {
      get {
        Webdav.PropertyNameIndexer __result = _PropertyName;
        return __result;
      }
      set {
        _PropertyName = value;
      }
    }

    /// <summary>
    ///   The set of operations to apply to properties on each resource.
    /// </summary>
    public Webdav.PropertyOperationIndexer PropertyOperation {
      get {
        Webdav.PropertyOperationIndexer __result = _PropertyOperation;
        return __result;
      }
      set {
        _PropertyOperation = value;
      }
    }

    /// <summary>
    ///   The status of processing the property on each resource.
    /// </summary>
    public Webdav.PropertyStatusIndexer PropertyStatus {
      get {
        Webdav.PropertyStatusIndexer __result = _PropertyStatus;
        return __result;
      }
      set {
        _PropertyStatus = value;
      }
    }

    /// <summary>
    ///   The set of property values.
    /// </summary>
    public Webdav.PropertyValueIndexer PropertyValue {
      get {
        Webdav.PropertyValueIndexer __result = _PropertyValue;
        return __result;
      }
      set {
        _PropertyValue = value;
      }
    }

    /// <summary>
    ///   The stored headline in the WebDAV reply.
    /// </summary>
    ///
    /// <remarks>This property contains the first line of the WebDAV response which is generally in the form, HTTP-Version, Status-Code, Reason-Phrase (e.g. HTTP/1.1 200 OK).</remarks>
    [DefaultValue("")]
    public string StatusLine {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.fa());
        return __result;
      }
    }
    
    /// <summary>
    ///   A timeout for the component.
    /// </summary>
    ///
    /// <remarks>This property indicates the timeout value in seconds for the component. The component will restart the timer whenever any communication occurs. For example, if the component receives a 100 Continue message from the Web server, it will reset the timer. If the <b>Timeout</b> property is set to 0, all operations will run until completion without returning control to the caller.</remarks>
    [DefaultValue(60)]
    public int Timeout {
      get {
        // The getter reads through obj.ab(), while the setter writes through ipw61b6.a2; the two
        // are separate paths on the same object.
        int __result = obj.ab();
        return __result;
      }
      set {
        try {
          ((nsoftware.core.ipw61b6)obj).a2(value);
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    
    /// <summary>
    ///   Holds transferred data in its binary form.
    /// </summary>
    ///
    /// <remarks>This property holds transferred WebDAV result in its binary form, meaning that it is suitable for receiving any type of data, including binary files. This is in contrast to the <b>TransferredData</b> property, which is a string and will bear only a valid string.
    /// 
    /// Note that if the <b>LocalFile</b> property is set, no data will be written to the property because the transferred information will be stored in the specified local file.</remarks>
    public byte[] TransferredDataB {
      get {
        // Returns whatever array the core hands back, with no copy made.
        byte[] __result = obj.fq();
        return __result;
      }
    }
    
    /// <summary>
    ///   Holds transferred data as a string.
    /// </summary>
    ///
    /// <remarks>This property holds transferred WebDAV results as a string. This property bears textual data and is not compatible with binary data due to limitation of string processing routines; thus, the <b>TransferredDataB</b> property must be used. 
    /// 
    /// Note that if the <b>LocalFile</b> property is set, no data will be written to the property because the transferred information will be stored in the specified local file.</remarks>
    public string TransferredData {
      get {
        // Builds the string from the same bytes TransferredDataB returns, using ipw61p.b; binary
        // content may not survive this conversion.
        string __result = nsoftware.core.j2cs.ipw61p.b(obj.fq());
        return __result;
      }
    }
    
    /// <summary>
    ///   The transferred headers from the WebDAV response.
    /// </summary>
    [DefaultValue("")]
    public string TransferredHeaders {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.f3());
        return __result;
      }
    }
    
    /// <summary>
    ///   A user name if Microsoft native NTLM authentication is being used.
    /// </summary>
    ///
    /// <remarks>This property should be set to a valid Windows user name when using Microsoft NT/2000 security settings.</remarks>
    [DefaultValue("")]
    public string User {
      get {
        string __result = nsoftware.core.j2cs.ipw61s.c(obj.f0());
        return __result;
      }
      set {
        try {
          obj.a8(nsoftware.core.j2cs.ipw61s.e(value));
        }
        catch (nsoftware.core.ipw61bn e) {
          throw new BribeNexWebdavException(e);
        }
      }
    }
    #endregion



    /// <summary>
    /// Sets or retrieves the value of a component configuration setting.
    /// </summary>
    /// <remarks>
    /// <para>Use Config to set or retrieve the values of 
    /// properties not otherwise exposed.  <i>configurationString</i> is the property name, optionally followed by an equal 
    /// sign ("="), then the value to set.  Config always returns a  
    /// string.
    /// <br><strong>Syntax</strong></br>
    /// <br><b><i>object</i></b>.Config (<b>"</b><i>configSetting</i>=<i>newValue</i><b>"</b>)</br>
    /// <br>where <i>configSetting</i> is the configuration setting to set or retrieve,
    /// and <i>newValue</i> is the value to set.  The method returns the value (as a string) if the configSetting
    /// is read (write-only configSettings will return an empty string).</br>
    /// <br>Example:</br>
    /// <code>
    ///    string configVal = obj.Config("ConfigSetting1");
    ///    string configVal = obj.Config("ConfigSetting2=100");
    /// </code>
    /// </para>
    /// </remarks>
    public string Config(string configurationString) {
      try {
        // A single string carries both reads and writes: "name" reads a setting, "name=value"
        // writes one, for example "ConfigSetting2=100".
        return nsoftware.core.j2cs.ipw61s.c(obj.bt(nsoftware.core.j2cs.ipw61s.e(configurationString)));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }

    /// <summary>
    ///   Add an HTTP cookie to the list of cookies that will be uploaded to the server.
    /// </summary>
    public void AddCookie(string cookieName, string cookieValue) {
      try {
        // Adds one name/value pair; how that changes CookieCount is up to the core.
        obj.hs(nsoftware.core.j2cs.ipw61s.e(cookieName),nsoftware.core.j2cs.ipw61s.e(cookieValue));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Creates a namespace that may be used in operations.
    /// </summary>
    /// <remarks>A namespace is a string that identifies the schema to which a property belongs. Using a namespace ensures that a property's meaning does not conflict with other properties. (Be aware that namespaces are case-sensitive.)
    /// 
    /// A namespace is set up with a prefix that must be specified in <b>NamespacePrefixes[I]</b>. When a property is used from this namespace, the <b>Namespaces[I]</b> property is set to the prefix and the property name is in <b>PropertyName[I]</b>.
    /// </remarks>
    public void AddNamespace(string prefix, string namespaceURI) {
      try {
        // Adds one prefix and namespace pair to the Namespace arrays kept by the core.
        obj.hq(nsoftware.core.j2cs.ipw61s.e(prefix),nsoftware.core.j2cs.ipw61s.e(namespaceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Copies a resource, collection, or hierarchy to a single destination.
    /// </summary>
    /// <remarks><b>CopyResource</b> copies a file or collection between locations. The <b>Depth</b> property determines whether the copy affects only the collection or both the collection and all its child resources.
    /// 
    /// It is worth noting that copying will preserve dead properties, but live properties that are specifically relevant to the location or context of the original resource may (and probably should) not be preserved with the new copy of the resource.
    /// </remarks>
    public void CopyResource(string sourceResourceURI, string destinationResourceURI) {
      try {
        obj.hp(nsoftware.core.j2cs.ipw61s.e(sourceResourceURI),nsoftware.core.j2cs.ipw61s.e(destinationResourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Deletes a resource (including all its child resources, possibly) from the server.
    /// </summary>
    /// <remarks>Unlike UNIX® semantics, distributed web content management systems often specify deletion as recursive by default; that is, a delete of a resource will attempt to remove all files and subdirectories in that directory.
    /// 
    /// In webDAV, the Depth header may be used with a Delete method to alter the behavior of the default deletion behavior. This is set using the <b>Depth</b> property.</remarks>
    public void DeleteResource(string resourceURI) {
      try {
        obj.aa(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Processes events from the internal message queue.
    /// </summary>
    public void DoEvents() {
      try {
        // Handles queued core events on the calling thread.
        obj.ha();
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Lists the properties of a particular resource.
    /// </summary>
    /// <remarks>A "property" is an attribute of a resource that may be reflected in an extensible markup language document. The depth of a <b>FindProperties</b> request determines what resources will be selected.
    /// 
    /// The properties requested are taken from the <b>PropertyName</b> array and the namespaces defined with <b>AddNamespace</b> or the <b>NamespaceCount</b>, <b>NamespacePrefixes</b> and <b>Namespaces</b> properties.</remarks>
    public void FindProperties(string resourceURI) {
      try {
        obj.t(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Lists the property names available with the queried resource.
    /// </summary>
    public void FindPropertyNames(string resourceURI) {
      try {
        obj.z(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Get the value of a particular property from a resource.
    /// </summary>
    /// <remarks>A "property" is an attribute of a resource that may be reflected in an extensible markup language document. The namespace that is most commonly used is "DAV", meaning that the property is associated with the base webDAV schema. An example of an attribute associated with DAV is "getcontentlength". A namespace attribute pair can be qualified into a single property reference by using a semicolon, e.g. "DAV;getcontentlength".
    /// 
    /// If namespaces have been defined with the <b>AddNamespace</b> method or the <b>NamespaceCount</b> and <b>Namespaces</b> properties, then the property name may optionally also be prefaced by:
    /// <pre>
    /// 	[NamespacePrefix]:
    ///   </pre>
    /// </remarks>
    public string GetProperty(string propertyName) {
      try {
        // Looks the name up in the core object and returns the value as a string.
        return nsoftware.core.j2cs.ipw61s.c(obj.w(nsoftware.core.j2cs.ipw61s.e(propertyName)));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Gets a resource from the server.
    /// </summary>
    public void GetResource(string resourceURI) {
      try {
        obj.x(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Interrupts the current action.
    /// </summary>
    public void Interrupt() {
      try {
        // Stops the operation in progress inside the core object.
        obj.ei();
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Lists all the resources contained within a resource directory.
    /// </summary>
    /// <remarks>For each resource in the directory listed in the Uniform Resource Identifier, <b>OnDirList</b> shall return a condensed view of the attributes for that resource. The depth of a <b>ListDirectory</b> request determines what resources will be selected.
    /// </remarks>
    public void ListDirectory(string resourceURI) {
      try {
        obj.s(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Locks a resource.
    /// </summary>
    /// <remarks>The lock is requested using the <b>LockScope</b>, <b>LockType</b>, <b>LockOwner</b>, <b>LockTimeout</b> and <b>LockTokens</b> properties. The <b>Depth</b> property determines whether the lock affects only the mentioned resource or also the collection (if any) and all its child resources.
    /// </remarks>
    public void LockResource(string resourceURI) {
      try {
        obj.q(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Makes a new web directory.
    /// </summary>
    public void MakeDirectory(string resourceURI) {
      try {
        obj.p(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Moves a resource, collection, or hierarchy to a single destination.
    /// </summary>
    /// <remarks><b>MoveResource</b> moves a resource or collection between locations. The <b>Depth</b> property determines whether the move affects only the mentioned resource, or also the collection (if any) and all its child resources.
    /// 
    /// A successful move removes the mentioned resource. Live properties that are specifically relevant to the location or context of the original resource may (and probably should) not be preserved with the new copy of the resource.</remarks>
    public void MoveResource(string sourceResourceURI, string destinationResourceURI) {
      try {
        obj.hn(nsoftware.core.j2cs.ipw61s.e(sourceResourceURI),nsoftware.core.j2cs.ipw61s.e(destinationResourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Applies any queried changes to the properties of a resource.
    /// </summary>
    /// <remarks>Each distributed webDAV resource may have multiple properties associated with it. A property consists of the namespace it was generated from, its name, and a value. <b>PatchProperties</b> applies the operation in <b>PropertyOperation</b> to each property set in the <b>PropertyName</b> and <b>PropertyValue</b> arrays.</remarks>
    public void PatchProperties(string resourceURI) {
      try {
        obj.ad(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Posts given data to the HTTP server.
    /// </summary>
    /// <remarks>This performs a HTTP POST operation.  This is used to send information to the server, such as the response to a formsubmit.</remarks>
    public void PostToResource(string resourceURI, byte[] postData) {
      try {
        // The post bytes go to the core as the caller passed them, with no copy made.
        obj.kb(nsoftware.core.j2cs.ipw61s.e(resourceURI),postData);
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Writes a resource to the server.
    /// </summary>
    public void PutResource(string resourceURI) {
      try {
        obj.u(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Resets the component to its initial state.
    /// </summary>
    public void Reset() {
      try {
        // Resets the core object's state; the indexer wrappers are kept and still refer to the
        // same core object.
        obj.el();
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Sets the value of a particular property on the server side.
    /// </summary>
    /// <remarks>If namespaces have been defined with the <b>AddNamespace</b> method or the <b>NamespaceCount</b> and <b>Namespaces</b> properties, then the property name may optionally also be prefaced by its corresponding namespace:
    /// 
    /// 	&lt;namespace&gt;:
    /// </remarks>
    public void SetProperty(string propertyName, string propertyValue) {
      try {
        // Sets one property by name and value on the resource.
        obj.ho(nsoftware.core.j2cs.ipw61s.e(propertyName),nsoftware.core.j2cs.ipw61s.e(propertyValue));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
    /// <summary>
    ///   Unlocks a resource.
    /// </summary>
    public void UnLockResource(string resourceURI) {
      try {
        obj.y(nsoftware.core.j2cs.ipw61s.e(resourceURI));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexWebdavException(e);
      }
    }
    
  }
}
