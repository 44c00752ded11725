/*
 * Wraps an ipw61d3 instance as a designer Component: each public property and method passes string
 * arguments through ipw61s.e into obj and passes string results back through ipw61s.c. The
 * constructor creates obj, writes starting values and then runs the license check. obj reports
 * activity through the explicit ipw61u methods, and each of those calls a Fire method that builds
 * an event-args object and raises the matching public event. Dispose releases obj before the base
 * Component.
 */
namespace nsoftware.BribeNex;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using nsoftware.core;
using nsoftware.core.j2cs;

/// <summary>
/// Public members forward to obj. Setters and methods turn an ipw61bn from obj into
/// BribeNexFtpException, while getters have no try block and let whatever obj throws pass unchanged.
/// </summary>
public class Ftp : Component, ipw61u {



  /// <summary>
  /// Set only in the constructor and used by every member; it stays null if the ipw61d3 constructor
  /// throws ipw61bn, because the constructor catches that exception.
  /// </summary>
  internal ipw61d3 obj;

  /// <summary>
  /// Chains with no container and no init string, so the license check receives an empty string.
  /// </summary>
  public Ftp() : this(null, null) {
  }

  public Ftp(IContainer container) : this(container, null) {
  }

  public Ftp(string initstr) : this(null, initstr) {
  }

  public Ftp(IContainer container, string initstr) {
  // Adding the component to a non-null container ties it to that container's lifetime, so
  // disposing the container disposes this component too.
  if (container != null) container.Add(this);
  string str = initstr;

  try {
  // this fills both parameters; Ftp implements ipw61u, whose methods raise the public events.
  obj = new ipw61d3(this, this);
  // These calls match the setters of Account, FirewallHost, FirewallPassword, FirewallPort,
  // FirewallType, FirewallUser, LocalFile, Overwrite, Passive, Password, RemoteFile, RemoteHost,
  // RemotePath, Timeout, TransferMode and User, in that order. An ipw61bn from any call skips the
  // rest, and construction still goes on to the license check.
  obj.t(ipw61s.e(""));
  obj.br(ipw61s.e(""));
  obj.bn(ipw61s.e(""));
  obj.dr(0);
  obj.dt(0);
  obj.bm(ipw61s.e(""));
  obj.m(ipw61s.e(""));
  obj.cf(false);
  obj.cg(false);
  obj.ad(ipw61s.e(""));
  obj.y(ipw61s.e(""));
  obj.bq(ipw61s.e(""));
  obj.aa(ipw61s.e(""));
  // Timeout starts at 60, matching its DefaultValue; every other value written here is an empty
  // string, zero or false.
  obj.cw(60);
  obj.cy(0);
  obj.ab(ipw61s.e(""));
  } catch (ipw61bn e) {
  }


  // A null init string is replaced by an empty string, so checkLicense always gets a non-null
  // string.
  if (str != null) {
  ipw61c8.checkLicense(17, typeof(Ftp), str);
  } else {
  ipw61c8.checkLicense(17, typeof(Ftp), "");
  }
  }

  static readonly object licenseManagerLock = new object();

  private static object GetHttpContextBase() {
  object httpContext = null;

  return httpContext;
  }
  private static object GetHttpContext() {
  try {
  return GetHttpContextBase();
  } catch {
  return null;
  }
  }

  private static bool FromLocalHostBase() {
  bool fromLocal = false;

  return fromLocal;
  }

  private static bool FromLocalHost() {
  bool fromLocal;

  try {
  fromLocal = FromLocalHostBase();
  } catch {
  fromLocal = false;
  }

  return fromLocal;
  }

  private void MyDispose() {
  obj.Dispose();
  }
  /// <summary>
  /// obj is disposed whether disposing is true or false; the finally runs base.Dispose even when
  /// obj.Dispose throws, and that exception then propagates.
  /// </summary>
  protected override void Dispose(bool disposing) {
  try {
  MyDispose();
  } finally {
  base.Dispose(disposing);
  }
  }

  public delegate void OnConnectionStatusHandler(object sender, FtpConnectionStatusEventArgs e);
  public event OnConnectionStatusHandler OnConnectionStatus;

  /// <summary>
  /// Returns before building any args when nobody has subscribed. A handler exception is wrapped in
  /// ipw61bn and thrown to the caller of the ipw61u method, unless obj.hh() returns true, in which
  /// case it is dropped and the call returns normally.
  /// </summary>
  private void FireConnectionStatus(ipw61s connectionEvent, int statusCode, ipw61s description) {
  if (OnConnectionStatus == null) {
  return;
  }

  var e = new FtpConnectionStatusEventArgs();
  e._ConnectionEvent = ipw61s.c(connectionEvent);
  e._StatusCode = statusCode;
  e._Description = ipw61s.c(description);

  try {
  OnConnectionStatus(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  /// <summary>
  /// The ae and af overloads differ only in their parameter lists; this (ipw61s, int, ipw61s) form
  /// is the one that raises ConnectionStatus.
  /// </summary>
  void ipw61u.ae(ipw61s connectionEvent, int statusCode, ipw61s description) {
  FireConnectionStatus(connectionEvent, statusCode, description);
  }

  public delegate void OnDirListHandler(object sender, FtpDirListEventArgs e);
  public event OnDirListHandler OnDirList;

  private void FireDirList(ipw61s dirEntry, ipw61s fileName, bool isDir, long fileSize, ipw61s fileTime) {
  if (OnDirList == null) {
  return;
  }

  var e = new FtpDirListEventArgs();
  e._DirEntry = ipw61s.c(dirEntry);
  e._FileName = ipw61s.c(fileName);
  e._IsDir = isDir;
  e._FileSize = fileSize;
  e._FileTime = ipw61s.c(fileTime);

  try {
  OnDirList(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  /// <summary>
  /// The five-argument ae overload; isDir and fileSize pass through unconverted, and only the
  /// strings go through ipw61s.c.
  /// </summary>
  void ipw61u.ae(ipw61s dirEntry, ipw61s fileName, bool isDir, long fileSize, ipw61s fileTime) {
  FireDirList(dirEntry, fileName, isDir, fileSize, fileTime);
  }

  public delegate void OnEndTransferHandler(object sender, FtpEndTransferEventArgs e);
  public event OnEndTransferHandler OnEndTransfer;

  private void FireEndTransfer() {
  if (OnEndTransfer == null) {
  return;
  }

  var e = new FtpEndTransferEventArgs();

  try {
  OnEndTransfer(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  /// <summary>
  /// Parameterless ae raises EndTransfer, while parameterless af raises StartTransfer, so the
  /// method name alone does not decide the event.
  /// </summary>
  void ipw61u.ae() {
  FireEndTransfer();
  }

  public delegate void OnErrorHandler(object sender, FtpErrorEventArgs e);
  public event OnErrorHandler OnError;

  private void FireError(int errorCode, ipw61s description) {
  if (OnError == null) {
  return;
  }

  var e = new FtpErrorEventArgs();
  e._ErrorCode = errorCode;
  e._Description = ipw61s.c(description);

  try {
  OnError(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  /// <summary>
  /// (int, ipw61s) ae raises Error; the PITrail callback has the same parameter types but is
  /// reached through af instead.
  /// </summary>
  void ipw61u.ae(int errorCode, ipw61s description) {
  FireError(errorCode, description);
  }

  public delegate void OnPITrailHandler(object sender, FtpPITrailEventArgs e);
  public event OnPITrailHandler OnPITrail;

  private void FirePITrail(int direction, ipw61s message) {
  if (OnPITrail == null) {
  return;
  }

  var e = new FtpPITrailEventArgs();
  e._Direction = direction;
  e._Message = ipw61s.c(message);

  try {
  OnPITrail(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  void ipw61u.af(int direction, ipw61s message) {
  FirePITrail(direction, message); 
  }

  public delegate void OnStartTransferHandler(object sender, FtpStartTransferEventArgs e);
  public event OnStartTransferHandler OnStartTransfer;

  private void FireStartTransfer() {
  if (OnStartTransfer == null) {
  return;
  }

  var e = new FtpStartTransferEventArgs();

  try {
  OnStartTransfer(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  void ipw61u.af() {
  FireStartTransfer();
  }

  public delegate void OnTransferHandler(object sender, FtpTransferEventArgs e);
  public event OnTransferHandler OnTransfer;

  private void FireTransfer(long bytesTransferred, byte[] text) {
  if (OnTransfer == null) {
  return;
  }

  var e = new FtpTransferEventArgs();
  e._BytesTransferred = bytesTransferred;
  // Unlike the string arguments of the other events, text is stored as given and does not pass
  // through ipw61s.c.
  e._TextB = text;

  try {
  OnTransfer(this, e);
  } catch (Exception ex) {
  var ex2 = new ipw61bn(ex);
  if (!obj.hh()) {
  throw ex2;
  }
  }


  }

  void ipw61u.ae(long bytesTransferred, byte[] text) {
  FireTransfer(bytesTransferred, text);
  }

  /// <summary>
  /// The getter always returns an empty string, and the setter discards its value.
  /// </summary>
  public string About {
  get {
  string sAbout = "";

  return sAbout;
  }
  set {
  }
  }

  /// <summary>
  /// DefaultValue is only read by designers and serializers; the constructor is what actually
  /// writes an empty Account to obj.
  /// </summary>
  [DefaultValue("")]
  public string Account {
  get {
  string sValue = ipw61s.c(obj.eu());
  return sValue;
  }
  set {
  try {
  obj.t(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string Command {
  set {
  try {
  obj.u(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(false)]
  public bool Connected {
  get {
  bool bValue = obj.f5();
  return bValue;
  }
  set {
  try {
  obj.ch(value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  /// <summary>
  /// FileSize and FileTime are read-only and come straight from obj.
  /// </summary>
  [DefaultValue(0)]
  public long FileSize {
  get {
  long iValue = obj.e4();
  return iValue;
  }
  }

  [DefaultValue("")]
  public string FileTime {
  get {
  string sValue = ipw61s.c(obj.ey());
  return sValue;
  }
  }

  [DefaultValue("")]
  public string FirewallHost {
  get {
  string sValue = ipw61s.c(obj.gz());
  return sValue;
  }
  set {
  try {
  obj.br(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string FirewallPassword {
  get {
  string sValue = ipw61s.c(obj.g6());
  return sValue;
  }
  set {
  try {
  obj.bn(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(0)]
  public int FirewallPort {
  get {
  int iValue = obj.g3();
  return iValue;
  }
  set {
  try {
  obj.dr(value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(0)]
  public FtpFirewallTypes FirewallType {
  get {
  // The int from obj is cast without a range check, so an undefined number still comes back as an
  // FtpFirewallTypes value; the setter casts back to int.
  FtpFirewallTypes iValue = (FtpFirewallTypes) obj.g9();
  return iValue;
  }
  set {
  try {
  obj.dt((int) value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string FirewallUser {
  get {
  string sValue = ipw61s.c(obj.gp());
  return sValue;
  }
  set {
  try {
  obj.bm(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  /// <summary>
  /// Read-only, with a designer default of true.
  /// </summary>
  [DefaultValue(true)]
  public bool Idle {
  get {
  bool bValue = obj.ef();
  return bValue;
  }
  }

  [DefaultValue("")]
  public string LastReply {
  get {
  string sValue = ipw61s.c(obj.gi());
  return sValue;
  }
  }

  [DefaultValue("")]
  public string LocalFile {
  get {
  string sValue = ipw61s.c(obj.l());
  return sValue;
  }
  set {
  try {
  obj.m(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  /// <summary>
  /// LocalHost, RemotePort and StartByte are settable but not written by the constructor.
  /// </summary>
  [DefaultValue("")]
  public string LocalHost {
  get {
  string sValue = ipw61s.c(obj.gq());
  return sValue;
  }
  set {
  try {
  obj.bo(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(false)]
  public bool Overwrite {
  get {
  bool bValue = obj.er();
  return bValue;
  }
  set {
  try {
  obj.cf(value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(false)]
  public bool Passive {
  get {
  bool bValue = obj.eo();
  return bValue;
  }
  set {
  try {
  obj.cg(value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string Password {
  get {
  string sValue = ipw61s.c(obj.e0());
  return sValue;
  }
  set {
  try {
  obj.ad(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string RemoteFile {
  get {
  string sValue = ipw61s.c(obj.eh());
  return sValue;
  }
  set {
  try {
  obj.y(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string RemoteHost {
  get {
  string sValue = ipw61s.c(obj.f6());
  return sValue;
  }
  set {
  try {
  obj.bq(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string RemotePath {
  get {
  string sValue = ipw61s.c(obj.en());
  return sValue;
  }
  set {
  try {
  obj.aa(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(21)]
  public int RemotePort {
  get {
  int iValue = obj.f7();
  return iValue;
  }
  set {
  try {
  obj.dv(value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  /// <summary>
  /// StartByte is exchanged as a string, e.g. the default "0", not as a number.
  /// </summary>
  [DefaultValue("0")]
  public string StartByte {
  get {
  string sValue = ipw61s.c(obj.el());
  return sValue;
  }
  set {
  try {
  obj.x(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(60)]
  public int Timeout {
  get {
  // obj.ab() with no argument returns the timeout; the User setter calls an ab overload that takes
  // a string.
  int iValue = obj.ab();
  return iValue;
  }
  set {
  try {
  obj.cw(value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue(0)]
  public FtpTransferModes TransferMode {
  get {
  // Cast from obj's int the same way as FirewallType; any integer is accepted as an
  // FtpTransferModes value.
  FtpTransferModes iValue = (FtpTransferModes) obj.ev();
  return iValue;
  }
  set {
  try {
  obj.cy((int) value);
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  [DefaultValue("")]
  public string User {
  get {
  string sValue = ipw61s.c(obj.ei());
  return sValue;
  }
  set {
  try {
  obj.ab(ipw61s.e(value));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
  }

  /// <summary>
  /// obj's reply goes through ipw61s.c, the same conversion the string getters use.
  /// </summary>
  public string Config(string configurationString) {
  try {
  return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  /// <summary>
  /// This and each method below forward to a single obj call and rewrap ipw61bn; string arguments
  /// go through ipw61s.e first.
  /// </summary>
  public void Abort() {
  try {
  obj.ez();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void Append() {
  try {
  obj.ex();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void DeleteFile(string fileName) {
  try {
  obj.z(ipw61s.e(fileName));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void DoEvents() {
  try {
  obj.ha();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void Download() {
  try {
  obj.et();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void Interrupt() {
  try {
  obj.ew();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void ListDirectory() {
  try {
  obj.ej();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void ListDirectoryLong() {
  try {
  obj.ep();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void Logoff() {
  try {
  obj.eg();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void Logon() {
  try {
  obj.eq();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void MakeDirectory(string newDir) {
  try {
  obj.ac(ipw61s.e(newDir));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void RemoveDirectory(string dirName) {
  try {
  obj.v(ipw61s.e(dirName));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  /// <summary>
  /// Only the new name is passed in; no current name is given to this call.
  /// </summary>
  public void RenameFile(string newName) {
  try {
  obj.w(ipw61s.e(newName));
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void StoreUnique() {
  try {
  obj.e3();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }

  public void Upload() {
  try {
  obj.em();
  } catch (ipw61bn e) {
  throw new BribeNexFtpException(e);
  }
  }
}
