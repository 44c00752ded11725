/*
 * Wraps one internal engine object, obj of type ipw61er, in a System.ComponentModel component
 * whose properties, methods and events carry news article, group, firewall and connection data.
 * Property accessors and public methods call the engine and turn any ipw61bn it throws into
 * BribeNexNntpException, so callers see one exception type. Data flows back through the explicit
 * ipw61b0 implementations: the engine calls them, each fills an event-args object and raises the
 * matching public event if anyone subscribed. Disposal disposes obj first and then the base
 * component. The file ends with an exception type and two event-argument types for a ping
 * component in the same namespace.
 */
using System;
using System.ComponentModel;
using nsoftware.core;
using nsoftware.core.j2cs;
using System.Runtime.CompilerServices;

namespace nsoftware.BribeNex {
   /// <summary>
   /// Implements ipw61b0 so this instance, which the constructor hands to ipw61er, can receive
   /// engine callbacks; each of those callbacks raises one of the public events declared below.
   /// </summary>
   public class Nntp : Component, core.ipw61b0 {

      /// <summary>
      /// The single engine instance behind the whole class. Every property, every method and
      /// disposal go through it, and the event callbacks call its hh() to decide whether a
      /// handler's exception is rethrown.
      /// </summary>
      internal ipw61er obj;

      /// <summary>
      /// Each delegate takes the sender, which the callbacks below always pass as this component,
      /// and an event-specific args object whose fields are filled before the handler runs.
      /// </summary>
      public delegate void OnConnectionStatusHandler(object sender, NntpConnectionStatusEventArgs e);
      public delegate void OnEndTransferHandler(object sender, NntpEndTransferEventArgs e);
      public delegate void OnErrorHandler(object sender, NntpErrorEventArgs e);
      public delegate void OnGroupListHandler(object sender, NntpGroupListEventArgs e);
      public delegate void OnGroupOverviewHandler(object sender, NntpGroupOverviewEventArgs e);
      public delegate void OnGroupSearchHandler(object sender, NntpGroupSearchEventArgs e);
      public delegate void OnHeaderHandler(object sender, NntpHeaderEventArgs e);
      public delegate void OnPITrailHandler(object sender, NntpPITrailEventArgs e);
      public delegate void OnStartTransferHandler(object sender, NntpStartTransferEventArgs e);
      public delegate void OnTransferHandler(object sender, NntpTransferEventArgs e);

      #region HTTPContext accessor

      private static object GetHttpContextBase() {
        object ctx = null;

        return ctx;
      }

      private static object GetHttpContext() {
        try {
          return GetHttpContextBase();
        }
        catch {
          return null;
        }
      }

      #endregion

      #region LocalHost accessor
      private static bool FromLocalHostBase() {
        bool ret = false;
        return ret;
      }

      private static bool FromLocalHost() {
        bool ret;
        try {
          ret = FromLocalHostBase();
        }
        catch {
          ret = false;
        }
        return ret;
      }

      #endregion




        /// <summary>
        /// The three shorter constructors all chain to the two-argument one, passing null for
        /// whichever of container or init string they lack, so setup lives in a single place.
        /// </summary>
        public Nntp() : this(null, null)
      {
      }
      
      public Nntp(System.ComponentModel.IContainer container) : this(container, null)
      {
      }
      
      public Nntp(string initstr) : this(null, initstr)
      {
      }
      
      public Nntp(System.ComponentModel.IContainer container, string initstr)
      {
         // Adding itself to a non-null container lets the container dispose this component along
         // with its others, which runs Dispose(bool) below; with a null container the caller must
         // dispose it.
         if (container != null) container.Add(this);
         string ini = initstr;
         try {
            // Starting values are written through the same engine calls the public setters make:
            // aa is what CurrentArticle's setter calls, ah CurrentGroup's, br, bn, dr, dt and bm
            // the five firewall setters', ac NewsServer's, ag Password's, a2 Timeout's and ae
            // User's.
            obj = new ipw61er(this, this);
            obj.aa(ipw61s.e(""));
            obj.ah(ipw61s.e(""));
            obj.br(ipw61s.e(""));
            obj.bn(ipw61s.e(""));
            obj.dr((int)0);
            obj.dt((int)0);
            obj.bm(ipw61s.e(""));
            obj.ac(ipw61s.e(""));
            obj.ag(ipw61s.e(""));
            // The 60 written here matches Timeout's DefaultValue(60), and the 0 given to dt above
            // matches FirewallType's DefaultValue(0), so a new instance agrees with what a
            // designer shows for those two.
            obj.a2((int)60);
            obj.ae(ipw61s.e(""));
         }
         catch (ipw61bn) {
         }
         
         // A null init string becomes an empty string, so checkLicense never receives null. It
         // runs after the engine has been created and given its starting values.
         if (ini != null)
            ipw61c8.checkLicense(25, typeof(Nntp), ini);
         else
            ipw61c8.checkLicense(25, typeof(Nntp), "");
      }
      
      private static readonly object licenseManagerLock = new object();


      /// <summary>
      /// Disposes the engine; Dispose(bool) calls it before letting the base component clean up.
      /// </summary>
      private void MyDispose()
      {
        obj.Dispose();
      }

      /// <summary>
      /// The finally block makes base.Dispose run even when disposing the engine throws, so the
      /// component still leaves its container. The engine is disposed whether disposing is true or
      /// false.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
          try
          {
              MyDispose();
          }
          finally
          {
              base.Dispose(disposing);
          }
      }
      
      public string About {
         get {
            
            string ret = "";
            return ret;
         }
         set {
         }
      }
      




        /// <summary>
        /// The accessors are marked Synchronized, which for instance members locks on this
        /// component, so two threads subscribing or unsubscribing at once cannot lose each other's
        /// delegate while the multicast list is rebuilt. The other nine events follow the same
        /// pattern.
        /// </summary>
        public event OnConnectionStatusHandler OnConnectionStatus
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                connectionStatusHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                connectionStatusHandler -= value;
            }
        }
        /// <summary>
        /// Backing delegate read by the matching ipw61b0 callback. Null means no subscribers, and
        /// the callback then skips building event args entirely.
        /// </summary>
        private OnConnectionStatusHandler connectionStatusHandler;
        public event OnEndTransferHandler OnEndTransfer
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                endTransferHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                endTransferHandler -= value;
            }
        }
        private OnEndTransferHandler endTransferHandler;
        public event OnErrorHandler OnError
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                errorHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                errorHandler -= value;
            }
        }
        private OnErrorHandler errorHandler;
        public event OnGroupListHandler OnGroupList
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                groupListHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                groupListHandler -= value;
            }
        }
        private OnGroupListHandler groupListHandler;
        public event OnGroupOverviewHandler OnGroupOverview
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                groupOverviewHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                groupOverviewHandler -= value;
            }
        }
        private OnGroupOverviewHandler groupOverviewHandler;
        public event OnGroupSearchHandler OnGroupSearch
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                groupSearchHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                groupSearchHandler -= value;
            }
        }
        private OnGroupSearchHandler groupSearchHandler;
        public event OnHeaderHandler OnHeader
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                headerHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                headerHandler -= value;
            }
        }
        private OnHeaderHandler headerHandler;
        public event OnPITrailHandler OnPITrail
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                piTrailHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                piTrailHandler -= value;
            }
        }
        private OnPITrailHandler piTrailHandler;
        public event OnStartTransferHandler OnStartTransfer
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                startTransferHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                startTransferHandler -= value;
            }
        }
        private OnStartTransferHandler startTransferHandler;
        public event OnTransferHandler OnTransfer
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                transferHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                transferHandler -= value;
            }
        }
        private OnTransferHandler transferHandler;

      /// <summary>
      /// Raises OnConnectionStatus. The two ipw61s arguments go through ipw61s.c before landing in
      /// string fields, while statusCode is copied unchanged. If a handler throws, the exception is
      /// wrapped in ipw61bn and thrown back into the engine unless obj.hh() returns true, in which
      /// case it is dropped here. Every callback below uses this same guard, conversion and rethrow
      /// pattern.
      /// </summary>
      void core.ipw61b0.x(ipw61s connectionEvent, int statusCode, ipw61s description)
      {
        if (connectionStatusHandler != null) {
          NntpConnectionStatusEventArgs e = new NntpConnectionStatusEventArgs();
          e._ConnectionEvent = ipw61s.c(connectionEvent);
          e._StatusCode = statusCode;
          e._Description = ipw61s.c(description);
          try { connectionStatusHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// The parameterless callbacks differ only by name: x() raises OnEndTransfer and y() raises
      /// OnStartTransfer. Neither args object carries any data.
      /// </summary>
      void core.ipw61b0.x()
      {
        if (endTransferHandler != null) {
          NntpEndTransferEventArgs e = new NntpEndTransferEventArgs();
          try { endTransferHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnError. Its first parameter is an int, which is the only thing separating it from
      /// the header callback x(ipw61s, ipw61s) further down.
      /// </summary>
      void core.ipw61b0.x(int errorCode, ipw61s description)
      {
        if (errorHandler != null) {
          NntpErrorEventArgs e = new NntpErrorEventArgs();
          e._ErrorCode = errorCode;
          e._Description = ipw61s.c(description);
          try { errorHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnGroupList once per engine call. firstArticle, lastArticle and canPost are copied
      /// as given, so whatever values or order the engine passes reach the handler unchecked.
      /// </summary>
      void core.ipw61b0.x(ipw61s group, int firstArticle, int lastArticle, bool canPost)
      {
        if (groupListHandler != null) {
          NntpGroupListEventArgs e = new NntpGroupListEventArgs();
          e._Group = ipw61s.c(group);
          e._FirstArticle = firstArticle;
          e._LastArticle = lastArticle;
          e._CanPost = canPost;
          try { groupListHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnGroupOverview. Of the nine values, six ipw61s ones are converted with ipw61s.c
      /// and three ints (article number, size and line count) are copied directly into the args
      /// fields.
      /// </summary>
      void core.ipw61b0.x(int articleNumber, ipw61s subject, ipw61s from, ipw61s articleDate, ipw61s messageId, ipw61s references, int articleSize, int articleLines, ipw61s otherHeaders)
      {
        if (groupOverviewHandler != null) {
          NntpGroupOverviewEventArgs e = new NntpGroupOverviewEventArgs();
          e._ArticleNumber = articleNumber;
          e._Subject = ipw61s.c(subject);
          e._From = ipw61s.c(from);
          e._ArticleDate = ipw61s.c(articleDate);
          e._MessageId = ipw61s.c(messageId);
          e._References = ipw61s.c(references);
          e._ArticleSize = articleSize;
          e._ArticleLines = articleLines;
          e._OtherHeaders = ipw61s.c(otherHeaders);
          try { groupOverviewHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnGroupSearch. It has the same parameter types as the error callback x(int,
      /// ipw61s), so only the method name y keeps the two apart; renaming one would send search
      /// results to OnError or errors to OnGroupSearch.
      /// </summary>
      void core.ipw61b0.y(int articleNumber, ipw61s header)
      {
        if (groupSearchHandler != null) {
          NntpGroupSearchEventArgs e = new NntpGroupSearchEventArgs();
          e._ArticleNumber = articleNumber;
          e._Header = ipw61s.c(header);
          try { groupSearchHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnHeader with one field name and value pair per call, both converted with ipw61s.c.
      /// </summary>
      void core.ipw61b0.x(ipw61s field, ipw61s value)
      {
        if (headerHandler != null) {
          NntpHeaderEventArgs e = new NntpHeaderEventArgs();
          e._Field = ipw61s.c(field);
          e._Value = ipw61s.c(value);
          try { headerHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// A third callback taking (int, ipw61s), told apart from the error and search callbacks by
      /// its name z; it raises OnPITrail. direction is passed on as a raw int and is not mapped to
      /// any enum.
      /// </summary>
      void core.ipw61b0.z(int direction, ipw61s message)
      {
        if (piTrailHandler != null) {
          NntpPITrailEventArgs e = new NntpPITrailEventArgs();
          e._Direction = direction;
          e._Message = ipw61s.c(message);
          try { piTrailHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnStartTransfer, the parameterless callback named y; its args object carries no
      /// data.
      /// </summary>
      void core.ipw61b0.y()
      {
        if (startTransferHandler != null) {
          NntpStartTransferEventArgs e = new NntpStartTransferEventArgs();
          try { startTransferHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }

      /// <summary>
      /// Raises OnTransfer. text is assigned to _TextB by reference and is not copied here, so the
      /// handler sees the engine's own array. bytesTransferred is a long, so counts above int range
      /// pass through intact. This is the one callback that does no ipw61s conversion.
      /// </summary>
      void core.ipw61b0.x(long bytesTransferred, byte[] text, bool EOL)
      {
        if (transferHandler != null) {
          NntpTransferEventArgs e = new NntpTransferEventArgs();
          e._BytesTransferred = bytesTransferred;
          e._TextB = text;
          e._EOL = EOL;
          try { transferHandler(this, e); }
          catch (System.Exception ex) {
            ipw61bn _ex = new ipw61bn(ex);
            if (!obj.hh())
              throw _ex; 
          }
        }
      }
   
      
      
      /* Properties */
      
      [DefaultValue(0)]
      public int ArticleCount {
         // Read-only values like this one are fetched from the engine on every read and are not
         // cached in this class. The DefaultValue attributes are designer metadata only and set
         // nothing; starting values come from the constructor or the engine.
         get {
            int ret = obj.fj();
            return ret;
         }
      }
      
      [DefaultValue("")]
      public string ArticleDate {
         get {
            // String getters pass the engine's result through ipw61s.c, the same call the event
            // callbacks use on their ipw61s arguments.
            string ret = ipw61s.c(obj.ek());
            return ret;
         }
      }
      
      [DefaultValue("")]
      public string ArticleFrom {
         get {
            string ret = ipw61s.c(obj.ex());
            return ret;
         }
         // Every setter converts with ipw61s.e and rethrows an ipw61bn as BribeNexNntpException,
         // so callers only ever see that exception type from this class.
         set {
            try {
               obj.w(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string ArticleHeaders {
         get {
            string ret = ipw61s.c(obj.e0());
            return ret;
         }
      }
      
      [DefaultValue("")]
      public string ArticleId {
         get {
            string ret = ipw61s.c(obj.ew());
            return ret;
         }
      }
      
      [DefaultValue("")]
      public string ArticleReferences {
         get {
            string ret = ipw61s.c(obj.eq());
            return ret;
         }
         set {
            try {
               obj.ab(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string ArticleReplyTo {
         get {
            string ret = ipw61s.c(obj.fa());
            return ret;
         }
         set {
            try {
               obj.x(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string ArticleSubject {
         get {
            string ret = ipw61s.c(obj.ff());
            return ret;
         }
         set {
            try {
               obj.af(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string ArticleText {
         get {
            string ret = ipw61s.c(obj.fe());
            return ret;
         }
         set {
            try {
               obj.al(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string AttachedFile {
         get {
            string ret = ipw61s.c(obj.gj());
            return ret;
         }
         set {
            try {
               obj.bl(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("000101 000000")]
      public string CheckDate {
         get {
            // The constructor never writes CheckDate, so its starting value is whatever the engine
            // holds, not the text in the DefaultValue attribute.
            string ret = ipw61s.c(obj.fb());
            return ret;
         }
         set {
            try {
               obj.y(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string Command {
         // Write-only: there is no getter, so a command set here cannot be read back through this
         // class.
         set {
            try {
               obj.u(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(false)]
      public bool Connected {
         get {
            // Reading and writing Connected go through two different engine calls, f5 and ch, and
            // this class keeps no copy of the flag.
            bool ret = obj.f5();
            return ret;
         }
         set {
            try {
               obj.ch(value);
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string CurrentArticle {
         get {
            string ret = ipw61s.c(obj.et());
            return ret;
         }
         set {
            try {
               // obj.aa is also the call the constructor makes with an empty value, so
               // CurrentArticle starts from that same setter.
               obj.aa(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string CurrentGroup {
         get {
            string ret = ipw61s.c(obj.ef());
            return ret;
         }
         set {
            try {
               // obj.ah is also called by the constructor, so CurrentGroup starts from the same
               // setter path.
               obj.ah(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string FirewallHost {
         get {
            string ret = ipw61s.c(obj.gz());
            return ret;
         }
         set {
            try {
               obj.br(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string FirewallPassword {
         get {
            string ret = ipw61s.c(obj.g6());
            return ret;
         }
         set {
            try {
               obj.bn(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(0)]
      public int FirewallPort {
         get {
            int ret = obj.g3();
            return ret;
         }
         set {
            try {
               obj.dr(value);
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(0)]
      public NntpFirewallTypes FirewallType {
         get {
            // The engine's int is cast straight to NntpFirewallTypes. C# allows values that match
            // no named member, so a caller may get an undefined enum value here.
            NntpFirewallTypes ret = (NntpFirewallTypes) obj.g9();
            return ret;
         }
         set {
            try {
               // Casting back to int lets any enum value, named or not, reach the engine; no range
               // check happens in this class.
               obj.dt((int) value);
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string FirewallUser {
         get {
            string ret = ipw61s.c(obj.gp());
            return ret;
         }
         set {
            try {
               obj.bm(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(0)]
      public int FirstArticle {
         get {
            int ret = obj.fh();
            return ret;
         }
      }
      
      [DefaultValue(true)]
      public bool Idle {
         get {
            // The DefaultValue(true) is metadata only; the value returned always comes from the
            // engine's es().
            bool ret = obj.es();
            return ret;
         }
      }
      
      [DefaultValue(0)]
      public int LastArticle {
         get {
            int ret = obj.ev();
            return ret;
         }
      }
      
      [DefaultValue("")]
      public string LastReply {
         get {
            string ret = ipw61s.c(obj.gi());
            return ret;
         }
      }
      
      [DefaultValue("")]
      public string LocalHost {
         get {
            string ret = ipw61s.c(obj.gq());
            return ret;
         }
         set {
            try {
               // Unlike the firewall and server settings, LocalHost is not written by the
               // constructor, so its setter bo runs only when a caller sets it.
               obj.bo(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(0)]
      public int MaxLines {
         get {
            int ret = obj.ep();
            return ret;
         }
         set {
            try {
               obj.cw(value);
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string Newsgroups {
         get {
            string ret = ipw61s.c(obj.en());
            return ret;
         }
         set {
            try {
               obj.ai(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(119)]
      public int NewsPort {
         // DefaultValue(119) is designer metadata only. The constructor never calls the port
         // setter cy, so 119 is not written by this class and the starting port is whatever the
         // engine holds.
         get {
            int ret = obj.er();
            return ret;
         }
         set {
            try {
               obj.cy(value);
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string NewsServer {
         get {
            string ret = ipw61s.c(obj.ej());
            return ret;
         }
         set {
            try {
               obj.ac(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string Organization {
         get {
            string ret = ipw61s.c(obj.ez());
            return ret;
         }
         set {
            try {
               obj.v(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string OtherHeaders {
         get {
            string ret = ipw61s.c(obj.el());
            return ret;
         }
         set {
            try {
               obj.z(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("-")]
      public string OverviewRange {
         get {
            // The "-" in the DefaultValue attribute is metadata only; the constructor does not
            // write OverviewRange, and the same holds for SearchRange below.
            string ret = ipw61s.c(obj.e8());
            return ret;
         }
         set {
            try {
               obj.aj(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string Password {
         get {
            string ret = ipw61s.c(obj.ei());
            return ret;
         }
         set {
            try {
               obj.ag(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string SearchHeader {
         get {
            string ret = ipw61s.c(obj.fd());
            return ret;
         }
         set {
            try {
               obj.s(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string SearchPattern {
         get {
            string ret = ipw61s.c(obj.e4());
            return ret;
         }
         set {
            try {
               obj.t(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("-")]
      public string SearchRange {
         get {
            string ret = ipw61s.c(obj.em());
            return ret;
         }
         set {
            try {
               obj.ad(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue(60)]
      public int Timeout {
         get {
            // The constructor writes 60 through a2, the same call this setter makes, so a fresh
            // instance returns 60 here, matching the attribute.
            int ret = obj.ab();
            return ret;
         }
         set {
            try {
               obj.a2(value);
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      [DefaultValue("")]
      public string User {
         get {
            string ret = ipw61s.c(obj.fg());
            return ret;
         }
         set {
            try {
               obj.ae(ipw61s.e(value));
            }
            catch (ipw61bn e) {
               throw new BribeNexNntpException(e);
            }
         }
      }
      
      /* Methods */
      
      public string Config(string configurationString) {
         // Config returns a value, unlike most methods here: the argument goes through ipw61s.e,
         // the engine's result comes back through ipw61s.c, and an ipw61bn becomes
         // BribeNexNntpException.
         try {
            return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      /// <summary>
      /// Every method below is a thin pass-through: it calls one engine method and turns ipw61bn
      /// into BribeNexNntpException. Argument checks, state checks and blocking behavior belong to
      /// the engine.
      /// </summary>
      public void Connect()
      {
         try {
            // Connect calls obj.fk, a different engine call from the one the Connected setter
            // makes.
            obj.fk();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void Disconnect()
      {
         try {
            obj.e2();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void DoEvents()
      {
         try {
            obj.ha();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void FetchArticle()
      {
         try {
            obj.eo();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void FetchArticleBody()
      {
         try {
            obj.e9();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void FetchArticleHeaders()
      {
         try {
            obj.e5();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void GroupOverview()
      {
         try {
            obj.eu();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void GroupSearch()
      {
         try {
            obj.e3();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void Interrupt()
      {
         try {
            obj.fc();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void ListGroups()
      {
         try {
            obj.e7();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void ListNewGroups()
      {
         try {
            obj.eh();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public string LocalizeDate(string dateTime) {
         try {
            // Uses the same conversion as Config: the argument goes through ipw61s.e, the result
            // back through ipw61s.c, and ipw61bn is rethrown as BribeNexNntpException.
            return ipw61s.c(obj.ak(ipw61s.e(dateTime)));
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void PostArticle()
      {
         try {
            obj.e1();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
      public void ResetHeaders()
      {
         try {
            obj.eg();
         }
         catch (ipw61bn e) {
            throw new BribeNexNntpException(e);
         }
      }
      
   }

    /// <summary>
    /// Companion ping component's exception. The internal constructor wraps an ipw61bn the same way
    /// BribeNexNntpException does for Nntp.
    /// </summary>
    public class BribeNexPingException : BribeNexException {
        /// <summary>
        /// The three public constructors only forward to BribeNexException's matching ones, so
        /// message and inner exception behave exactly as in the base class.
        /// </summary>
        public BribeNexPingException() : base() {
        }

        public BribeNexPingException(string msg) : base(msg) {
        }

        public BribeNexPingException(string msg, System.Exception e) : base(msg, e) {
        }

        internal BribeNexPingException(ipw61bn e) : base(e) {
        }
    }

    /// <summary>
    /// The fields are internal, so only code in this assembly can fill them, and public callers get
    /// read-only properties. This is the same arrangement the Nntp callbacks rely on when they fill
    /// their args before raising.
    /// </summary>
    public class PingErrorEventArgs : System.EventArgs {
        internal int _ErrorCode;
        internal string _Description;

        public int ErrorCode {
            get { return _ErrorCode; }
        }

        public string Description {
            get { return _Description; }
        }

        public PingErrorEventArgs() {
        }
    }

    /// <summary>
    /// Carries four response values that are read-only outside the assembly. A new instance holds 0
    /// for the ints and null for the strings until the raising code sets the fields.
    /// </summary>
    public class PingResponseEventArgs : System.EventArgs {
        internal int _RequestId;
        internal string _ResponseSource;
        internal string _ResponseStatus;
        internal int _ResponseTime;

        public int RequestId {
            get { return _RequestId; }
        }

        public string ResponseSource {
            get { return _ResponseSource; }
        }

        public string ResponseStatus {
            get { return _ResponseStatus; }
        }

        public int ResponseTime {
            get { return _ResponseTime; }
        }

        public PingResponseEventArgs() {
        }
    }

}
